Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Win32
Imports System.Drawing

''' <summary>
''' Wraps shell32's SHGetFileInfo to get shell icons, icon indexes and system image list handles
''' for files, folders and list or tree view controls.
''' </summary>
Friend Module modFileIcons

#Region " API "

    Private Declare Function SHGetFileInfo Lib "shell32.dll" _
         (ByVal pszPath As String, ByVal dwFileAttributes As Integer, _
         ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, _
         ByVal uFlags As Integer) As Integer

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As Integer) As Integer
    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

#End Region

#Region " Constants "

    Private Const MAX_PATH As Integer = 260
    Private Const LVM_FIRST As Integer = &H1000
    ''' <summary>
    ''' Works out to &amp;H1003.
    ''' </summary>
    Private Const LVM_SETIMAGELIST As Integer = LVM_FIRST + 3
    ''' <summary>
    ''' 4361 is &amp;H1109, which is TVM_FIRST (&amp;H1100) plus 9.
    ''' </summary>
    Private Const TVM_SETIMAGELIST As Integer = 4361

#End Region

#Region " Enumerations "

    Private Enum SHGFI
        ATTRIBUTES = &H800
        DISPLAYNAME = &H200
        EXETYPE = &H2000
        ICON = &H100
        ICONLOCATION = &H1000
        LARGEICON = &H0
        LINKOVERLAY = &H8000
        OPENICON = &H2
        PIDL = &H8
        SELECTED = &H10000
        SHELLICONSIZE = &H4
        SMALLICON = &H1
        SYSICONINDEX = &H4000
        TYPENAME = &H400
        USEFILEATTRIBUTES = &H10
    End Enum

#End Region

#Region " Structures "

    ''' <summary>
    ''' Field order and the fixed lengths 260 and 80 decide Marshal.SizeOf, which is passed as
    ''' cbFileInfo. They must match the native SHFILEINFO layout, or the size and offsets will
    ''' disagree with what shell32 writes.
    ''' </summary>
    Private Structure SHFILEINFO
        Public hIcon As Integer
        Public iIcon As Integer
        Public dwAttributes As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH), VBFixedString(MAX_PATH)> _
        Public szDisplayName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80), VBFixedString(80)> _
        Public szTypeName As String
    End Structure

#End Region

#Region " File Icons "

    ''' <summary>
    ''' Returns the icon index of the system image list corresponding
    ''' to the specified file.
    ''' </summary>
    Public Function GetAssociatedFileIconIndex( _
        ByVal File As String, _
        ByVal LargeIcon As Boolean) As Integer

        Dim fi As New SHFILEINFO
        Dim FISize As Integer = Marshal.SizeOf(fi)
        Dim Flags As SHGFI

        If LargeIcon = True Then
            ' USEFILEATTRIBUTES makes the shell choose the icon from the name and the given
            ' attributes (0) alone, so the file does not have to exist.
            Flags = SHGFI.ICON Or SHGFI.LARGEICON Or _
                SHGFI.USEFILEATTRIBUTES
        Else
            Flags = SHGFI.ICON Or SHGFI.SMALLICON Or _
                SHGFI.USEFILEATTRIBUTES
        End If

        SHGetFileInfo(File, 0, fi, FISize, Flags)
        ' Asking for ICON makes the shell create an icon handle even when only the index is
        ' used. Destroying it here stops each call from leaking a handle, and iIcon stays
        ' usable afterwards.
        DestroyIcon(fi.hIcon)
        Return fi.iIcon
    End Function

    ''' <summary>
    ''' Returns the icon corresponding to the given file.
    ''' </summary>
    Public Function GetAssociatedFileIconAsIcon( _
        ByVal File As String, _
        ByVal LargeIcon As Boolean) As System.Drawing.Icon

        Dim icon As System.Drawing.Icon
        Dim fi As New SHFILEINFO
        Dim FISize As Integer = Marshal.SizeOf(fi)
        Dim Flags As SHGFI

        If LargeIcon = True Then
            Flags = SHGFI.ICON Or SHGFI.LARGEICON Or _
                SHGFI.USEFILEATTRIBUTES
        Else
            Flags = SHGFI.ICON Or SHGFI.SMALLICON Or _
                SHGFI.USEFILEATTRIBUTES
        End If

        SHGetFileInfo(File, 0, fi, FISize, Flags)

        ' A zero handle means the shell found no icon, and the caller gets Nothing.
        If fi.hIcon = 0 Then
            icon = Nothing
        Else
            Dim ptr As New System.IntPtr(fi.hIcon)
            ' Icon.FromHandle does not take ownership of the handle. Clone makes a separate
            ' copy that stays valid after the DestroyIcon below.
            icon = System.Drawing.Icon.FromHandle(ptr).Clone()
        End If

        DestroyIcon(fi.hIcon)
        Return icon
    End Function

    ''' <summary>
    ''' Returns the icon index of the system image list corresponding
    ''' to the specified folder.
    ''' </summary>
    Public Function GetAssociatedFolderIconIndex( _
        ByVal File As String, _
        ByVal LargeIcon As Boolean) As Integer

        Dim fi As New SHFILEINFO
        Dim FISize As Integer = Marshal.SizeOf(fi)
        Dim Flags As SHGFI

        If LargeIcon = True Then
            ' The folder variants leave out USEFILEATTRIBUTES, so the shell reads the real
            ' path, which must exist. LARGEICON is 0, so ICON alone selects the large icon.
            Flags = SHGFI.ICON
        Else
            Flags = SHGFI.ICON Or SHGFI.SMALLICON
        End If

        SHGetFileInfo(File, 0, fi, FISize, Flags)
        DestroyIcon(fi.hIcon)
        Return fi.iIcon
    End Function

    ''' <summary>
    ''' Returns the icon corresponding to the given folder.
    ''' </summary>
    Public Function GetAssociatedFolderIconAsIcon( _
        ByVal File As String, _
        ByVal LargeIcon As Boolean) As System.Drawing.Icon

        Dim icon As System.Drawing.Icon
        Dim fi As New SHFILEINFO
        Dim FISize As Integer = Marshal.SizeOf(fi)
        Dim Flags As SHGFI

        If LargeIcon = True Then
            Flags = SHGFI.ICON
        Else
            Flags = SHGFI.ICON Or SHGFI.SMALLICON
        End If

        SHGetFileInfo(File, 0, fi, FISize, Flags)

        If fi.hIcon = 0 Then
            icon = Nothing
        Else
            Dim ptr As New System.IntPtr(fi.hIcon)
            icon = System.Drawing.Icon.FromHandle(ptr).Clone()
        End If

        DestroyIcon(fi.hIcon)
        Return icon
    End Function

    ''' <summary>
    ''' Sets the hImgList as System Image list to the ListView.
    ''' </summary>
    Public Function SetListViewImageList( _
        ByVal ListViewHandle As IntPtr, _
        ByVal LargeIcon As Boolean) As Boolean

        Dim hImgList(1) As Integer
        Dim ret As Boolean
        Dim fi As SHFILEINFO = New SHFILEINFO

        Try
            If LargeIcon Then
                ' With SYSICONINDEX and ICON, SHGetFileInfo returns the
                ' system image list handle instead of a success flag. The path is only the
                ' system drive root, for example "C:\" from "C:\Windows\System32".
                hImgList(0) = SHGetFileInfo( _
                    Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder. _
                    System)), 0, fi, Marshal.SizeOf(fi), SHGFI.SYSICONINDEX Or SHGFI.ICON)
                ' wParam 0 sets the normal (large icon) list; 1 sets the small icon list.
                SendMessage(ListViewHandle, LVM_SETIMAGELIST, &H0, hImgList(0))
            Else
                hImgList(1) = SHGetFileInfo( _
                    Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder. _
                    System)), 0, fi, Marshal.SizeOf(fi), SHGFI.SYSICONINDEX Or SHGFI.ICON Or SHGFI.SMALLICON)
                SendMessage(ListViewHandle, LVM_SETIMAGELIST, &H1, hImgList(1))
            End If
            ' ICON makes the shell create an icon handle beside the image list; only the list
            ' is used, so the icon is destroyed as GetAssociatedFileIconIndex does.
            DestroyIcon(fi.hIcon)
            ' True means only that no exception was thrown; the returned image list handle is
            ' not checked.
            ret = True
        Catch
            ret = False
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Sets the hImgList as System Image list to the TreeView.
    ''' </summary>
    Public Function SetTreeViewImageList( _
        ByVal TreeViewHandle As IntPtr, _
        ByVal LargeIcon As Boolean) As Boolean

        Dim hImgList(1) As Integer
        Dim ret As Boolean
        Dim fi As SHFILEINFO = New SHFILEINFO

        Try
            If LargeIcon Then
                hImgList(0) = SHGetFileInfo( _
                    Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder. _
                    System)), 0, fi, Marshal.SizeOf(fi), SHGFI.SYSICONINDEX Or SHGFI.ICON)
                SendMessage(TreeViewHandle, TVM_SETIMAGELIST, &H0, hImgList(0))
            Else
                hImgList(0) = SHGetFileInfo( _
                    Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder. _
                    System)), 0, fi, Marshal.SizeOf(fi), SHGFI.SYSICONINDEX Or SHGFI.ICON Or SHGFI.SMALLICON)
                ' A tree view has one normal image list, so wParam stays 0 and only the
                ' SMALLICON flag changes the icon size.
                SendMessage(TreeViewHandle, TVM_SETIMAGELIST, &H0, hImgList(0))
            End If
            DestroyIcon(fi.hIcon)
            ret = True
        Catch
            ret = False
        End Try

        Return ret
    End Function

#End Region

End Module
