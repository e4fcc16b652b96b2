Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Text
Imports TormeRix.ShellExtensions.ComDefs

' <summary>
' Base class for Icon Handler derived classes
' </summary>
' <remarks>
' Icon Handlers allow you to define icons for the 
' types of files you create with your application.
' </remarks>
Public MustInherit Class IconHandlerBase
    Implements ComDefs.IExtractIconA
    Implements ComDefs.IExtractIconW
    Implements UCOMIPersistFile

    ' <summary>
    ' The name of the file
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private m_FileName As String      ' selected file

    ' <summary>
    ' Provides the location of the icons 
    ' for retrieved by invoking the ExtractIcon method
    ' </summary>
    ' <param name="flags">Describes the type of icon being sought</param>
    ' <param name="iconFile">String containing the pathname of the file</param>
    ' <param name="iconIndex">Address of the requested icon.</param>
    ' <returns>Flags indicating the location of the icons</returns>
    Public MustOverride Function OnGetIconLocation(ByRef iconFile As String, _
                                                   ByRef iconIndex As Int32, _
                                                   ByVal flags As IconHandlerFlags) _
                                                   As IconHandlerReturnFlags

    ' <summary>
    ' Gets the icons for the specified file
    ' </summary>
    ' <param name="iconFile">String containing the pathname of the file</param>
    ' <param name="iconIndex">Address of the requested icon.</param>
    ' <param name="largeIcon">Large icon</param>
    ' <param name="smallIcon">Small icon</param>
    ' <param name="largeSize">Requested large icon width</param>
    ' <param name="smallSize">Requested small icon width</param>
    Public MustOverride Sub OnExtractIcon(ByVal iconFile As String, _
                                          ByVal iconIndex As Int32, _
                                          ByRef largeIcon As IntPtr, _
                                          ByRef smallIcon As IntPtr, _
                                          ByVal largeSize As Int32, _
                                          ByVal smallSize As Int32)


    ' <summary>
    ' The name of the file
    ' </summary>
    Public ReadOnly Property Filename() As String
        Get
            Return m_FileName
        End Get
    End Property ' Filename

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub GetClassID(ByRef pClassID As System.Guid) Implements UCOMIPersistFile.GetClassID
    End Sub ' IPersistFile.GetClassID

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub GetCurFile(ByRef ppszFileName As String) Implements UCOMIPersistFile.GetCurFile
    End Sub ' IPersistFile.GetCurFile

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function IsDirty() As Integer Implements UCOMIPersistFile.IsDirty
    End Function ' IPersistFile.IsDirty

    ''' <summary>
    ''' The shell calls Load with the file path before asking for its icon, and Filename reads
    ''' this value. dwMode is not used.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub IPersistFile_Load(ByVal pszFileName As String, _
                                  ByVal dwMode As Integer) Implements UCOMIPersistFile.Load
        ' pszFileName contains the path to the icon
        m_FileName = pszFileName
    End Sub ' IPersistFile.Load

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub Save(ByVal pszFileName As String, ByVal fRemember As Boolean) Implements UCOMIPersistFile.Save
    End Sub ' IPersistFile.Save

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub SaveCompleted(ByVal pszFileName As String) Implements UCOMIPersistFile.SaveCompleted
    End Sub ' IPersistFile.SaveCompleted

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub Extract(ByVal pszFile As String, _
                        ByVal nIconIndex As Int32, _
                        ByRef phiconLarge As IntPtr, _
                        ByRef phiconSmall As IntPtr, _
                        ByVal nIconSize As Int32) _
                        Implements ComDefs.IExtractIconA.Extract
        ' The low word is the large icon size and the high word the small one. For example,
        ' &H00100020 gives largeSize 32 and smallSize 16.
        Dim cx As Int32 = nIconSize And &HFFFF
        Dim cy As Int32 = nIconSize \ &H10000

        OnExtractIcon(pszFile, nIconIndex, phiconLarge, phiconSmall, cx, cy)
    End Sub ' IExtractIconA.Extract

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function GetIconLocation(ByVal uFlags As IconHandlerFlags, _
                                     ByVal szIconFile As IntPtr, _
                                     ByVal cchMax As Int32, _
                                     ByRef piIndex As Int32) _
                                     As IconHandlerReturnFlags _
                                     Implements ComDefs.IExtractIconA.GetIconLocation
        Dim s As String = Nothing
        Try
            ' Buffer overruns or failures for any reason will prevent 
            ' registration of the shell icon handlers and force a return 
            ' to generic file icons. 
            '
            ' Therefore, catch all exceptions and return a specific value
            ' to the ExtractIcon method in the shell. The one specified 
            ' should bypass the IExtractIcon::Extract method so that the 
            ' shell can provide a default icon.
            GetIconLocation = OnGetIconLocation(s, piIndex, uFlags)
            ' With no location, NotFilename is added to the derived class's flags and the
            ' buffer is left untouched.
            If s Is Nothing OrElse s.Length = 0 Then
                GetIconLocation = GetIconLocation Or IconHandlerReturnFlags.NotFilename
                Return GetIconLocation
            End If

            ' copies the string into the buffer 
            ' at the location specified by szIconFile. 
            '
            ' The buffer must include the terminating null 
            ' character. Therefore, if the input string is 
            ' length 250, the buffer must be 251.
            '
            ' Append a null character.
            s = s & Chr(0)
            ' cchMax counts bytes here, and the length includes the appended null. For
            ' example, "C:\a.ico" plus the null is 9, so 9 bytes are copied into a 260-byte
            ' buffer. The ANSI interface takes the system code page, and a path cut at the
            ' buffer's size still ends in a null.
            Dim bytes() As Byte = Encoding.Default.GetBytes(s)
            If bytes.Length < cchMax Then cchMax = bytes.Length

            ' fill the buffer 
            Marshal.Copy(bytes, 0, szIconFile, cchMax)
            Marshal.WriteByte(szIconFile, cchMax - 1, 0)
        Catch ex As Exception
            ' return specific values that indicate failure 
            Return IconHandlerReturnFlags.DontCache Or _
                   IconHandlerReturnFlags.NotFilename Or _
                   IconHandlerReturnFlags.PerInstance
        End Try
    End Function ' IExtractIconA.GetIconLocation

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Sub ExtractW(ByVal pszFile As String, _
                         ByVal nIconIndex As Int32, _
                         ByRef phiconLarge As IntPtr, _
                         ByRef phiconSmall As IntPtr, _
                         ByVal nIconSize As Int32) _
                         Implements ComDefs.IExtractIconW.Extract
        ' The size is split the same way as in Extract.
        Dim cx As Int32 = nIconSize And &HFFFF
        Dim cy As Int32 = nIconSize \ &H10000

        OnExtractIcon(pszFile, nIconIndex, phiconLarge, phiconSmall, cx, cy)
    End Sub ' IExtractIconW.Extract

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Private Function GetIconLocationW(ByVal uFlags As IconHandlerFlags, _
                                      ByVal szIconFile As IntPtr, _
                                      ByVal cchMax As Int32, _
                                      ByRef piIndex As Int32) _
                                      As IconHandlerReturnFlags _
                                      Implements ComDefs.IExtractIconW.GetIconLocation
        Dim s As String = Nothing

        Try
            ' Buffer overruns or failures for any reason will prevent 
            ' registration of the shell icon handlers and force a return 
            ' to generic file icons. 
            '
            ' Therefore, catch all exceptions and return a specific value
            ' to the ExtractIcon method in the shell. The one specified 
            ' should bypass the IExtractIcon::Extract method so that the 
            ' shell can provide a default icon.
            GetIconLocationW = OnGetIconLocation(s, piIndex, uFlags)
            ' Only Nothing takes this path. An empty string is copied as a lone null
            ' character.
            If s Is Nothing Then
                GetIconLocationW = GetIconLocationW Or IconHandlerReturnFlags.NotFilename
                Return GetIconLocationW
            End If

            ' copies the string into the buffer 
            ' at the location specified by szIconFile. 
            '
            ' The buffer must include the terminating null 
            ' character. Therefore, if the input string is 
            ' length 250, the buffer must be 251.
            '
            ' Append a null character.
            s = s & Chr(0)
            ' cchMax counts characters here. Each char is written as 2 bytes, so "C:\a.ico"
            ' plus the null fills 18 bytes. A path cut at the buffer's size still ends in a null.
            If s.Length < cchMax Then cchMax = s.Length

            ' fill the buffer 
            Marshal.Copy(s.ToCharArray(), 0, szIconFile, cchMax)
            Marshal.WriteInt16(szIconFile, (cchMax - 1) * 2, 0)
        Catch ex As Exception
            ' return specific values that indicate failure 
            Return IconHandlerReturnFlags.DontCache Or _
                   IconHandlerReturnFlags.NotFilename Or _
                   IconHandlerReturnFlags.PerInstance
        End Try
    End Function ' IExtractIconW.GetIconLocation

    ' <summary>
    ' Register the component as a Icon Handler
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), ComRegisterFunction()> _
    Private Shared Sub ComReg(ByVal t As Type)
        ' Every derived class registers under the same fixed key, not a per-type key.
        Common.RegisterExtension(t, "IconHandler")
    End Sub ' ComReg

    ' <summary< 
    ' Unregister the component as a Icon Handler
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), ComUnregisterFunction()> _
    Private Shared Sub ComUnreg(ByVal t As Type)
        Common.UnregisterExtension(t, "IconHandler")
    End Sub ' ComUnreg
End Class ' IconHandlerBase
