Option Explicit On
Option Strict On

Friend Module modAPI

    '////////////////////////////////////////////////////////////////////////////////
    '// Kernel32 API Types
    '////////////////////////////////////////////////////////////////////////////////

    Friend Enum DriveTypes

        ''' <summary>
        ''' Values returned by GetDriveType below, which declares this enum as its return type; each
        ''' value is a distinct kind of drive, not a bit flag.
        ''' </summary>
        DRIVE_UNKNOWN = 0
        DRIVE_NO_ROOT_DIR = 1
        DRIVE_REMOVABLE = 2
        DRIVE_FIXED = 3
        DRIVE_REMOTE = 4
        DRIVE_CDROM = 5
        DRIVE_RAMDISK = 6

    End Enum

    ''' <summary>
    ''' Access bits for CreateFile's dwDesiredAccess, combined with Or; GENERIC_READ sets the top
    ''' bit, so as an Integer it is negative.
    ''' </summary>
    Public Enum FileAccessA As Integer
        GENERIC_READ = &H80000000
        GENERIC_WRITE = &H40000000
        GENERIC_EXECUTE = &H20000000
        GENERIC_ALL = &H10000000
    End Enum

    ''' <summary>
    ''' ReadWrite is the Or of the first two members, &amp;H1 Or &amp;H2 = &amp;H3, letting other
    ''' opens read and write the file at the same time.
    ''' </summary>
    Public Enum FileSharing As Integer
        FILE_SHARE_READ = &H1
        FILE_SHARE_WRITE = &H2
        FILE_SHARE_DELETE = &H4
        ReadWrite = FILE_SHARE_READ Or FILE_SHARE_WRITE
    End Enum

    ''' <summary>
    ''' Exactly one of these is passed as dwCreationDisposition; they are sequential codes, so
    ''' combining them with Or gives a different code rather than both behaviours.
    ''' </summary>
    Public Enum CreationDisposition As Integer
        CREATE_NEW = 1
        CREATE_ALWAYS = 2
        OPEN_EXISTING = 3
        OPEN_ALWAYS = 4
        TRUNCATE_EXISTING = 5
    End Enum

    ''' <summary>
    ''' Flags for CreateFile's dwFlagsAndAttributes, combined with Or; each occupies its own high
    ''' bit.
    ''' </summary>
    Public Enum FlagsAndAttributes As Integer
        FILE_FLAG_WRITE_THROUGH = &H80000000
        FILE_FLAG_OVERLAPPED = &H40000000
        FILE_FLAG_NO_BUFFERING = &H20000000
        FILE_FLAG_RANDOM_ACCESS = &H10000000
        FILE_FLAG_SEQUENTIAL_SCAN = &H8000000
        FILE_FLAG_DELETE_ON_CLOSE = &H4000000
        FILE_FLAG_BACKUP_SEMANTICS = &H2000000
        FILE_FLAG_POSIX_SEMANTICS = &H1000000
        FILE_FLAG_OPEN_REPARSE_POINT = &H200000
        FILE_FLAG_OPEN_NO_RECALL = &H100000
    End Enum

    ''' <summary>
    ''' Single-bit masks in the form of the FileSystemFlags value that GetVolumeInformation fills; a
    ''' feature is present when Flags And mask is non-zero.
    ''' </summary>
    Friend Enum FileSystemInfo

        FS_CASE_IS_PRESERVED = &H2
        FS_CASE_SENSITIVE = &H1
        FS_UNICODE_STORED_ON_DISK = &H4
        FS_PERSISTENT_ACLS = &H8
        FS_FILE_COMPRESSION = &H10
        FS_VOLUME_IS_COMPRESSED = &H8000
        FILE_SUPPORTS_ENCRYPTION = &H20000
        FILE_SUPPORTS_OBJECT_IDS = &H10000
        FILE_SUPPORTS_REPARSE_POINTS = &H80
        FILE_SUPPORTS_SPARSE_FILES = &H40
        FILE_VOLUME_QUOTAS = &H20
        FILE_NAMED_STREAMS = &H40000

    End Enum

    '////////////////////////////////////////////////////////////////////////////////
    '// Advapi32 API Types
    '////////////////////////////////////////////////////////////////////////////////

    Friend Const SE_PRIVILEGE_ENABLED As Integer = &H2
    ''' <summary>
    ''' ExitWin opens its token with TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY, giving &amp;H28.
    ''' </summary>
    Friend Const TOKEN_QUERY As Integer = &H8
    Friend Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
    ''' <summary>
    ''' Privilege name that ExitWin passes to LookupPrivilegeValue to obtain the LUID it then
    ''' enables.
    ''' </summary>
    Friend Const SE_SHUTDOWN_NAME As String = "SeShutdownPrivilege"

    '////////////////////////////////////////////////////////////////////////////////
    '// ExitWindowsEx API Types
    '////////////////////////////////////////////////////////////////////////////////

    Friend Const EWX_LOGOFF As Integer = &H0
    ''' <summary>
    ''' Values for ExitWin's flg, combined with Or; for example EWX_REBOOT Or EWX_FORCE gives
    ''' &amp;H6.
    ''' </summary>
    Friend Const EWX_SHUTDOWN As Integer = &H1
    Friend Const EWX_REBOOT As Integer = &H2
    Friend Const EWX_FORCE As Integer = &H4
    Friend Const EWX_POWEROFF As Integer = &H8
    Friend Const EWX_FORCEIFHUNG As Integer = &H10

    '////////////////////////////////////////////////////////////////////////////////
    '// SetWindowLong API Types
    '////////////////////////////////////////////////////////////////////////////////

    Friend Const GWL_STYLE As Integer = (-16)      ' Sets a new windows style
    ''' <summary>
    ''' Negative indexes passed as nIndex to GetWindowLong and SetWindowLong to select a window's
    ''' style or extended style value.
    ''' </summary>
    Friend Const GWL_EXSTYLE As Integer = (-20)    ' Sets a new extended windows style

    '////////////////////////////////////////////////////////////////////////////////
    '// ListView Control API Types
    '////////////////////////////////////////////////////////////////////////////////

    Friend Enum LVM As Integer
        ''' <summary>
        ''' Message numbers are offsets from LVM_FIRST: &amp;H1000 + 54 = &amp;H1036 to set and
        ''' &amp;H1000 + 55 = &amp;H1037 to get extended styles, sent through SendMessage.
        ''' </summary>
        LVM_FIRST = &H1000
        LVM_SETEXTENDEDLISTVIEWSTYLE = LVM_FIRST + 54
        LVM_GETEXTENDEDLISTVIEWSTYLE = LVM_FIRST + 55
    End Enum

    Friend Enum LVS_EX As Integer
        ''' <summary>
        ''' Extended ListView style bits, combined with Or into the integer sent or read with the
        ''' LVM messages above.
        ''' </summary>
        LVS_EX_GRIDLINES = &H1
        LVS_EX_SUBITEMIMAGES = &H2
        LVS_EX_CHECKBOXES = &H4
        LVS_EX_TRACKSELECT = &H8
        LVS_EX_HEADERDRAGDROP = &H10
        LVS_EX_FULLROWSELECT = &H20
        LVS_EX_ONECLICKACTIVATE = &H40
        LVS_EX_TWOCLICKACTIVATE = &H80
        LVS_EX_FLATSB = &H100
        LVS_EX_REGIONAL = &H200
        LVS_EX_INFOTIP = &H400
        LVS_EX_UNDERLINEHOT = &H800
        LVS_EX_UNDERLINECOLD = &H1000
        LVS_EX_MULTIWORKAREAS = &H2000
        LVS_EX_LABELTIP = &H4000
        LVS_EX_BORDERSELECT = &H8000
        LVS_EX_DOUBLEBUFFER = &H10000
        LVS_EX_HIDELABELS = &H20000
        LVS_EX_SINGLEROW = &H40000
        LVS_EX_SNAPTOGRID = &H80000
        LVS_EX_SIMPLESELECT = &H100000

    End Enum

    '////////////////////////////////////////////////////////////////////////////////
    '// TreeView Control API Types
    '////////////////////////////////////////////////////////////////////////////////

    Friend Enum TVS As Integer
        ''' <summary>
        ''' TreeView style bits held in the window's GWL_STYLE value rather than sent as messages.
        ''' </summary>
        TVS_CHECKBOXES = &H100
        TVS_DISABLEDRAGDROP = &H10
        TVS_EDITLABELS = &H8
        TVS_FULLROWSELECT = &H1000
        TVS_HASBUTTONS = &H1
        TVS_HASLINES = &H2
        TVS_INFOTIP = &H800
        TVS_LINESATROOT = &H4
        TVS_NOSCROLL = &H2000
        TVS_NOTOOLTIPS = &H80
        TVS_SHOWSELALWAYS = &H20
        TVS_SINGLEEXPAND = &H400
        TVS_TRACKSELECT = &H200
        TVS_NONEVENHEIGHT = &H4000
        TVS_NOHSCROLL = &H8000
    End Enum

    '////////////////////////////////////////////////////////////////////////////////
    '// Kernel32 API Functions
    '////////////////////////////////////////////////////////////////////////////////

    <System.Runtime.InteropServices.DllImport("Kernel32.dll", _
        CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Friend Function CreateFile(ByVal lpFileName As String, _
                        ByVal dwDesiredAccess As FileAccessA, _
                        ByVal dwShareMode As FileSharing, _
                        ByVal lpSecurityAttributes As Integer, _
                        ByVal dwCreationDisposition As CreationDisposition, _
                        ByVal dwFlagsAndAttributes As FlagsAndAttributes, _
                        ByVal hTemplateFile As Integer) As IntPtr
    End Function

    ''' <summary>
    ''' Releases a handle such as the IntPtr from CreateFile; ExitWin uses it to close the process
    ''' token.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Kernel32.dll", _
    CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Friend Function CloseHandle(ByVal hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Takes a root path such as "C:\" and maps the result straight onto DriveTypes.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32.dll")> _
    Friend Function GetDriveType(ByVal lpRootPathName As String) As DriveTypes
    End Function

    ''' <summary>
    ''' Private, so within this module only GetVolumeFileSystemName calls it; the ByRef UInt32
    ''' arguments receive serial number, maximum component length and flags, and the two
    ''' StringBuilders receive the volume and file system names up to the sizes given.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32.dll")> _
    Private Function GetVolumeInformation(ByVal PathName As String, _
                                           ByVal VolumeNameBuffer As System.Text.StringBuilder, _
                                           ByVal VolumeNameSize As UInt32, _
                                           ByRef VolumeSerialNumber As UInt32, _
                                           ByRef MaximumComponentLength As UInt32, _
                                           ByRef FileSystemFlags As UInt32, _
                                           ByVal FileSystemNameBuffer As System.Text.StringBuilder, _
                                           ByVal FileSystemNameSize As UInt32) As Int64
    End Function

    ''' <summary>
    ''' Normalises the path to end in a backslash, queries the volume and returns only the file
    ''' system name text; an empty DriveLetter makes Substring(-1) throw
    ''' ArgumentOutOfRangeException, and the query's return value is not examined, so the result is
    ''' whatever the buffer holds afterwards.
    ''' </summary>
    Friend Function GetVolumeFileSystemName(ByVal DriveLetter As String) As String

        ' The builder's capacity of 256 is what is reported as the buffer size, so the call never
        ' writes past it.
        Dim VolumeNameBuffer As New System.Text.StringBuilder(256)
        Dim VolumeSerialNumber As UInt32 = New UInt32
        Dim MaximumComponentLength As New UInt32
        Dim FileSystemFlags As New UInt32
        Dim FileSystemNameBuffer As New System.Text.StringBuilder(256)

        ' Parsed as (last character = "\") = False, so "D:" becomes "D:\" while "D:\" is left as
        ' is.
        If DriveLetter.Substring(DriveLetter.Length - 1) = "\" = False Then
            DriveLetter &= "\"
        End If

        ' Serial number, component length and flags are filled here but never returned; only
        ' FileSystemNameBuffer reaches the caller.
        GetVolumeInformation(DriveLetter, _
                             VolumeNameBuffer, _
                             Convert.ToUInt32(VolumeNameBuffer.Capacity), _
                             VolumeSerialNumber, _
                             MaximumComponentLength, _
                             FileSystemFlags, _
                             FileSystemNameBuffer, _
                             Convert.ToUInt32(FileSystemNameBuffer.Capacity))

        Return FileSystemNameBuffer.ToString
    End Function

    '////////////////////////////////////////////////////////////////////////////////
    '// Advapi32 API Types and Functions
    '////////////////////////////////////////////////////////////////////////////////

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, _
        Pack:=1)> _
    Friend Structure TokPriv1Luid
        ''' <summary>
        ''' With Pack 1 the fields lie at offsets 0, 4 and 12 with no padding, matching a privilege
        ''' list of one entry: count, 8-byte LUID, then attributes.
        ''' </summary>
        Public Count As Integer
        Public Luid As Long
        Public Attr As Integer
    End Structure

    <System.Runtime.InteropServices.DllImport("kernel32.dll", _
        ExactSpelling:=True)> _
    Friend Function GetCurrentProcess() As IntPtr
    End Function

    ''' <summary>
    ''' The process handle is taken as Integer, so ExitWin converts its IntPtr with ToInt32 before
    ''' passing it.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("advapi32.dll", _
        ExactSpelling:=True, _
        SetLastError:=True)> _
    Friend Function OpenProcessToken(ByVal h As Integer, _
        ByVal acc As Integer, _
        ByRef phtok As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Writes the privilege's LUID into pluid; ExitWin passes tokp.Luid directly so the structure
    ''' is filled in place.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("advapi32.dll", _
        SetLastError:=True)> _
    Friend Function LookupPrivilegeValue(ByVal host As String, _
        ByVal name As String, _
        ByRef pluid As Long) As Boolean
    End Function

    ''' <summary>
    ''' With disall False, the entry in newst is applied; len 0 and two zero pointers mean no
    ''' previous state is copied back.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("advapi32.dll", _
        ExactSpelling:=True, _
        SetLastError:=True)> _
    Friend Function AdjustTokenPrivileges(ByVal htok As IntPtr, _
        ByVal disall As Boolean, _
        ByRef newst As TokPriv1Luid, _
        ByVal len As Integer, _
        ByVal prev As IntPtr, _
        ByVal relen As IntPtr) As Boolean
    End Function

    ' User32 API Functions

    <System.Runtime.InteropServices.DllImport("user32.dll", _
        ExactSpelling:=True, _
        SetLastError:=True)> _
    Friend Function ExitWindowsEx(ByVal flg As Integer, _
        ByVal rea As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Enables the shutdown privilege on this process's token, then asks Windows to end the session
    ''' with the EWX flags in flg; none of the Boolean results are checked, so ExitWindowsEx runs
    ''' regardless of whether the earlier steps succeeded.
    ''' </summary>
    Friend Sub ExitWin(ByVal flg As Integer)

        Dim hndProc As IntPtr = modAPI.GetCurrentProcess
        Dim hndTok As IntPtr = IntPtr.Zero
        ' The token must be opened with adjust rights before AdjustTokenPrivileges can change it,
        ' and with query rights alongside.
        modAPI.OpenProcessToken(hndProc.ToInt32, modAPI.TOKEN_ADJUST_PRIVILEGES Or modAPI.TOKEN_QUERY, hndTok)
        Dim tokp As modAPI.TokPriv1Luid

        ' One privilege entry, marked enabled; Luid starts at 0 and is overwritten by the lookup
        ' that follows.
        tokp.Count = 1
        tokp.Luid = 0
        tokp.Attr = modAPI.SE_PRIVILEGE_ENABLED
        modAPI.LookupPrivilegeValue("", modAPI.SE_SHUTDOWN_NAME, tokp.Luid)

        ' The token handle is closed right after adjusting, before the shutdown request is made.
        modAPI.AdjustTokenPrivileges(hndTok, False, tokp, 0, IntPtr.Zero, IntPtr.Zero)
        modAPI.CloseHandle(hndTok)

        ' The second argument, 0, is passed as the reason code.
        modAPI.ExitWindowsEx(flg, 0)

    End Sub

    ''' <summary>
    ''' Sends a message synchronously and returns its result; both message parameters are declared
    ''' as Integer, as used with the LVM codes above.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("User32.Dll")> _
        Friend Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    ''' <summary>
    ''' Reads the window value selected by nIndex, such as GWL_STYLE, as an Integer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("User32.dll")> _
    Friend Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' Replaces that value; reading it with GetWindowLong, Or-ing a bit such as TVS_CHECKBOXES
    ''' (&amp;H100) and writing it back keeps the other style bits.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("User32.dll")> _
    Friend Function SetWindowLong(ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    End Function

End Module
