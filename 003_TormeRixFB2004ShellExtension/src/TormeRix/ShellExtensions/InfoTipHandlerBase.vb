Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports TormeRix.ShellExtensions.ComDefs

Namespace TormeRix.ShellExtensions

' <summary>
' Base class for Infotip Handler derived classes
' </summary>
' <remarks>
' An infotip handler extends the tooltips functionality 
' not only for file objects but also for any shell object.
' </remarks>
Public MustInherit Class InfoTipHandlerBase
    Implements ComDefs.IQueryInfo
    Implements UCOMIPersistFile

    ' <summary>
    ' The name of the file
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_FileName As String      ' selected file
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_Size As Size
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_ColorDepth As Int32 ' in bits
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_Flags As ThumbnailFlags

    ' <summary>
    ' Gets the infotip for the specified file
    ' </summary>
    ' <param name="flags"></param>
    ' <returns>String containing the infotip</returns>
    ' <remarks>
    '  The infotip that is returned can be a single line of text
    '  or a multiline message separated by newline characters. The 
    '  text messages should be brief so that they display correctly 
    '  on different resolution monitors.
    ' </remarks>
    Public MustOverride Function OnGetInfoTip(ByVal flags As QueryInfoFlags) As String

    ' <summary>
    ' The name of the file
    ' </summary>
    Public ReadOnly Property Filename() As String
        Get
            Return m_FileName
        End Get
    End Property ' Filename

    ' <summary>
    ' Gets the Info flags
    ' </summary>
    ' <returns>Infofolder flags</returns>
    Public Function OnGetInfoFlags() As InfoFlags
        ' This is not Overridable, so GetInfoFlags always reports 0 whatever the derived class
        ' does.
        Return 0
    End Function ' OnGetInfoFlags

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub IPersistFile_GetClassID(ByRef pClassID As System.Guid) Implements UCOMIPersistFile.GetClassID
    End Sub ' IPersistFile.GetClassID

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub IPersistFile_GetCurFile(ByRef ppszFileName As String) Implements UCOMIPersistFile.GetCurFile
    End Sub ' IPersistFile.GetCurFile

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function IPersistFile_IsDirty() As Integer Implements UCOMIPersistFile.IsDirty
    End Function ' IPersistFile.IsDirty

    ''' <summary>
    ''' The shell calls Load with the file path before asking for the tip, and Filename reads
    ''' this value.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub IPersistFile_Load(ByVal pszFileName As String, _
                                  ByVal dwMode As Integer) Implements UCOMIPersistFile.Load
        ' pszFileName contains the path to the file
        m_FileName = pszFileName
    End Sub ' IPersistFile.Load

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub IPersistFile_Save(ByVal pszFileName As String, _
                                  ByVal fRemember As Boolean) Implements UCOMIPersistFile.Save
    End Sub ' IPersistFile.Save

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub IPersistFile_SaveCompleted(ByVal pszFileName As String) Implements UCOMIPersistFile.SaveCompleted
    End Sub ' IPersistFile.SaveCompleted

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub GetInfoTip(ByVal Flags As QueryInfoFlags, _
                           ByRef Tip As IntPtr) _
                           Implements ComDefs.IQueryInfo.GetInfoTip
        ' The tip is returned in COM task memory and the caller frees it. A tip of Nothing
        ' yields IntPtr.Zero.
        Dim tipText As String
        ' get infotip from derived class
        tipText = OnGetInfoTip(Flags)
        ' return value to the explorer
        Tip = Marshal.StringToCoTaskMemUni(tipText)
    End Sub ' GetInfoTip

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function GetInfoFlags() As InfoFlags Implements ComDefs.IQueryInfo.GetInfoFlags
        Return OnGetInfoFlags()
    End Function ' IQueryInfo.GetInfoFlags

    ' <summary>
    ' Register the component as an Infotip Handler
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), ComRegisterFunction()> _
    Private Shared Sub ComReg(ByVal t As Type)
        ' The key is fixed, so every derived class registers under the same name.
        Common.RegisterExtension(t, "{00021500-0000-0000-C000-000000000046}")
    End Sub ' ComReg

    ' <summary>
    ' Unregister the component as an Infotip Handler
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), ComUnregisterFunction()> _
    Private Shared Sub ComUnreg(ByVal t As Type)
        Common.UnregisterExtension(t, "{00021500-0000-0000-C000-000000000046}")
    End Sub ' ComUnreg
End Class ' InfoTipHandlerBase
End Namespace
