' Base for Explorer thumbnail extractors. The Shell calls IPersistFile.Load with the file path,
' which is the only IPersistFile member that stores anything. It then calls GetLocation, which
' records the requested size, colour depth and flags before it reports the location string and
' priority. Extract then calls the derived GetImage and returns a GDI bitmap handle. GetDateStamp_
' turns GetDateStamp into a FILETIME for IExtractImage2.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices

Namespace TormeRix.ShellExtensions
''' <summary>
''' Values mirror the IEIFLAG flags exchanged with the Shell in GetLocation.
''' </summary>
<Flags()> Public Enum ThumbnailFlags
    Async = &H1
    Cache = &H2
    Aspect = &H4
    OffLine = &H8
    Gleam = &H10
    Screen = &H20
    OrigSize = &H40
End Enum

Public MustInherit Class ThumbnailHandlerBase
    Implements ComDefs.IExtractImage, ComDefs.IExtractImage2, UCOMIPersistFile

    ''' <summary>
    ''' Filled by Load and GetLocation. Before those calls, Filename is Nothing and the recommended
    ''' size is empty.
    ''' </summary>
    <EditorBrowsableAttribute(EditorBrowsableState.Never)> Private m_FileName As String
    <EditorBrowsableAttribute(EditorBrowsableState.Never)> Private m_Size As Size
    <EditorBrowsableAttribute(EditorBrowsableState.Never)> Private m_ColorDepth As Integer
    <EditorBrowsableAttribute(EditorBrowsableState.Never)> Private m_Flags As ThumbnailFlags

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Read once per Extract, which disposes the bitmap afterwards, so each read must return a new
    ''' bitmap.
    ''' </summary>
    Public MustOverride ReadOnly Property GetImage() As Bitmap

    Public ReadOnly Property Filename() As String
        Get
            Return m_FileName
        End Get
    End Property
    ''' <summary>
    ''' Setting this from inside GetThumbnailLocation changes the flags that GetLocation reports
    ''' back, because they are copied out after that call.
    ''' </summary>
    Public Property Flags() As ThumbnailFlags
        Get
            Return m_Flags
        End Get
        Set(ByVal Value As ThumbnailFlags)
            m_Flags = Value
        End Set
    End Property
    Public ReadOnly Property RecomendedColorDepth() As Integer
        Get
            Return m_ColorDepth
        End Get
    End Property
    Public ReadOnly Property RecomendedSize() As Size
        Get
            Return m_Size
        End Get
    End Property

    ''' <summary>
    ''' Date.Now gives a different stamp on every call.
    ''' </summary>
    Public Overridable ReadOnly Property GetDateStamp() As Date
        Get
            Return Date.Now()
        End Get
    End Property
    Public Overridable ReadOnly Property GetThumbnailLocation() As String
        Get
            Return Filename
        End Get
    End Property
    Public Overridable ReadOnly Property GetPriority() As Int32
        Get
            Return 0
        End Get
    End Property

#Region "IPersistFile Interface Functionality"

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Sub GetClassID(ByRef pClassID As System.Guid) Implements UCOMIPersistFile.GetClassID

    End Sub

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Sub GetCurFile(ByRef ppszFileName As String) Implements UCOMIPersistFile.GetCurFile

    End Sub

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Function IsDirty() As Integer Implements UCOMIPersistFile.IsDirty

    End Function

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Sub Load(ByVal pszFileName As String, ByVal dwMode As Integer) Implements UCOMIPersistFile.Load
        ' Only the path is kept; dwMode is ignored.
        m_FileName = pszFileName
    End Sub

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Sub Save(ByVal pszFileName As String, ByVal fRemember As Boolean) Implements UCOMIPersistFile.Save

    End Sub

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Sub SaveCompleted(ByVal pszFileName As String) Implements UCOMIPersistFile.SaveCompleted

    End Sub

#End Region

#Region "IExtractImage Interface Functionality"
    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Function Extract() As Int32 Implements ComDefs.IExtractImage.Extract
        Dim bmp As Bitmap = GetImage
        ' GetHbitmap makes a separate GDI bitmap that the caller receives, so the managed bitmap
        ' can be disposed right away.
        Extract = bmp.GetHbitmap.ToInt32
        bmp.Dispose()
    End Function

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Sub GetLocation(ByVal pszPathBuffer As Int32, ByVal cch As Int32, _
        ByRef pdwPriority As Int32, ByRef prgSize As ComDefs.SIZE, _
        ByVal dwRecClrDepth As Int32, ByRef pdwFlags As ThumbnailFlags) Implements ComDefs.IExtractImage.GetLocation

        ' Stored first, so RecomendedSize, RecomendedColorDepth and Flags already hold the request
        ' when GetThumbnailLocation and later GetImage run.
        m_Size.Width = prgSize.cx
        m_Size.Height = prgSize.cy
        m_ColorDepth = dwRecClrDepth
        m_Flags = pdwFlags

        ' Any exception, including a Nothing location, is swallowed, so GetLocation returns
        ' normally and the buffer may be left unwritten.
        Try
            Dim location() As Char = GetThumbnailLocation.ToCharArray
            pdwFlags = m_Flags
            pdwPriority = GetPriority
            ' cch counts characters, the terminating null included. A 300-character location with a
            ' 260-character buffer copies 259 and the null.
            If location.Length < cch Then cch = location.Length + 1
            Marshal.Copy(location, 0, New IntPtr(pszPathBuffer), cch - 1)
            ' The null is a 16-bit zero at byte offset (cch - 1) * 2, since characters are UTF-16.
            ' A 10-character location in a 260-character buffer sets cch to 11, copies 10
            ' characters and writes the null at byte 20.
            Marshal.WriteInt16(New IntPtr(pszPathBuffer), (cch - 1) * 2, 0)
        Catch
        End Try
    End Sub

#End Region

#Region "IExtractImage2 Interface Functionality"
    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Function GetDateStamp_() As Long Implements ComDefs.IExtractImage2.GetDateStamp
        ' ToFileTime converts local time to 100-nanosecond ticks since 1601 UTC, the FILETIME
        ' format the interface returns.
        Return GetDateStamp.ToFileTime
    End Function

#End Region

#Region "COM Registration Functions"
    <EditorBrowsableAttribute(EditorBrowsableState.Never), ComRegisterFunction()> _
    Private Shared Sub ComReg(ByVal t As Type)
        ' Each derived type is registered under this shell extension GUID key through
        ' Common.RegisterExtension.
        Common.RegisterExtension(t, "{BB2E617C-0920-11d1-9A0B-00C04FC2D6C1}")
    End Sub
    <EditorBrowsableAttribute(EditorBrowsableState.Never), ComUnregisterFunction()> _
    Private Shared Sub ComUnreg(ByVal t As Type)
        Common.UnregisterExtension(t, "{BB2E617C-0920-11d1-9A0B-00C04FC2D6C1}")
    End Sub
#End Region

End Class
End Namespace
