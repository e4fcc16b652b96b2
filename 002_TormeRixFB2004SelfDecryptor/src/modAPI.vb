Option Explicit On 
Option Strict On
Imports System.Text
Imports System.Runtime.InteropServices

''' <summary>
''' Win32 declarations for file, volume and token calls, plus two wrappers: GetVolumeFileSystemName
''' reads a volume's file system name, and ExitWin enables the shutdown privilege on the current
''' process before calling ExitWindowsEx.
''' </summary>
Friend Module modAPI

    Public Enum FileAccessA
        ''' <summary>
        ''' Hex literals with the top bit set are negative Integers in VB, so GENERIC_READ is
        ''' -2147483648, keeping the 32-bit flag pattern the native call expects; values combine
        ''' with Or.
        ''' </summary>
        GENERIC_READ = &H80000000
        GENERIC_WRITE = &H40000000
        GENERIC_EXECUTE = &H20000000
        GENERIC_ALL = &H10000000
    End Enum

    Public Enum FileSharing
        FILE_SHARE_READ = 1
        FILE_SHARE_WRITE = 2
        FILE_SHARE_DELETE = 4
    End Enum

    Public Enum CreationDisposition
        CREATE_NEW = 1
        CREATE_ALWAYS = 2
        OPEN_EXISTING = 3
        OPEN_ALWAYS = 4
        TRUNCATE_EXISTING = 5
    End Enum

    Public Enum FlagsAndAttributes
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
    ''' GetDriveType's return value is typed directly as this enum, so a code not listed here still
    ''' arrives as a plain number.
    ''' </summary>
    Friend Enum DriveTypes
        DRIVE_UNKNOWN = 0
        DRIVE_NO_ROOT_DIR = 1
        DRIVE_REMOVABLE = 2
        DRIVE_FIXED = 3
        DRIVE_REMOTE = 4
        DRIVE_CDROM = 5
        DRIVE_RAMDISK = 6
    End Enum

    ''' <summary>
    ''' Bit flags as reported in the FileSystemFlags output of GetVolumeInformation; test one with
    ''' And, e.g. (flags And FILE_SUPPORTS_ENCRYPTION) &lt;&gt; 0.
    ''' </summary>
    Friend Enum FileSystemInfo
        FS_CASE_IS_PRESERVED = &H2
        FS_CASE_SENSITIVE = &H1
        FS_UNICODE_STORED_ON_DISK = &H4
        FS_PERSISTENT_ACLS = &H8
        FS_FILE_COMPRESSION = &H10
        FS_VOLUME_IS_COMPRESSED = &H8000
        FILE_NAMED_STREAMS = &H40000
        FILE_SUPPORTS_ENCRYPTION = &H20000
        FILE_SUPPORTS_OBJECT_IDS = &H10000
        FILE_SUPPORTS_REPARSE_POINTS = &H80
        FILE_SUPPORTS_SPARSE_FILES = &H40
        FILE_VOLUME_QUOTAS = &H20
    End Enum

    'Constants to be used in AdjustTokenPrivileges
    Friend Const SE_PRIVILEGE_ENABLED As Integer = &H2
    ''' <summary>
    ''' ExitWin opens the token with TOKEN_QUERY Or TOKEN_ADJUST_PRIVILEGES, which is &amp;H28.
    ''' </summary>
    Friend Const TOKEN_QUERY As Integer = &H8
    Friend Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20

    'Constant to be used in AdjustTokenPrivileges
    Friend Const SE_SHUTDOWN_NAME As String = "SeShutdownPrivilege"

    'Constants to be used in ExitWindowsEx
    Friend Const EWX_LOGOFF As Integer = &H0
    ''' <summary>
    ''' These flags combine with Or, e.g. EWX_REBOOT Or EWX_FORCE gives 6.
    ''' </summary>
    Friend Const EWX_SHUTDOWN As Integer = &H1
    Friend Const EWX_REBOOT As Integer = &H2
    Friend Const EWX_FORCE As Integer = &H4
    Friend Const EWX_POWEROFF As Integer = &H8
    Friend Const EWX_FORCEIFHUNG As Integer = &H10

    'Structures
    'Structure TokPriv1Luid to be used for single user privilege
    <StructLayout(LayoutKind.Sequential, Pack:=1)> _
    Friend Structure TokPriv1Luid
        ''' <summary>
        ''' With Pack 1 the fields take 4 + 8 + 4 = 16 bytes with no padding, matching a
        ''' TOKEN_PRIVILEGES holding one LUID and its attributes.
        ''' </summary>
        Public Count As Integer
        Public Luid As Long
        Public Attr As Integer
    End Structure

    'Declare section
    'Needed for CreateFile() API call
    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto)> _
    Friend Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As FileAccessA, _
                    ByVal dwShareMode As FileSharing, ByVal lpSecurityAttributes As Integer, _
                    ByVal dwCreationDisposition As CreationDisposition, _
                    ByVal dwFlagsAndAttributes As FlagsAndAttributes, ByVal hTemplateFile As Integer) As IntPtr
    End Function

    'Needed for CloseHandle()
    <DllImport("Kernel32.dll", CharSet:=CharSet.Auto)> _
    Friend Function CloseHandle(ByVal hObject As IntPtr) As Boolean
    End Function


    'Needed for GetDriveType()
    <DllImport("kernel32.dll")> _
    Friend Function GetDriveType(ByVal lpRootPathName As String) As DriveTypes
    End Function


    'Needed for GetVolumeInformation()
    <DllImport("kernel32.dll")> _
    Private Function GetVolumeInformation(ByVal PathName As String, _
                                          ByVal VolumeNameBuffer As StringBuilder, ByVal VolumeNameSize As UInt32, _
                                          ByRef VolumeSerialNumber As UInt32, ByRef MaximumComponentLength As UInt32, _
                                          ByRef FileSystemFlags As UInt32, _
                                          ByVal FileSystemNameBuffer As StringBuilder, _
                                          ByVal FileSystemNameSize As UInt32) As Long
    End Function

    ''' <summary>
    ''' Returns the file system name written into FSName by GetVolumeInformation for the root of
    ''' DriveLetter; the volume name, serial number, maximum component length and flags are fetched
    ''' but not returned.
    ''' </summary>
    Friend Function GetVolumeFileSystemName(ByVal DriveLetter As String) As String

        Dim iVSerNo As UInt32
        Dim iMaxLn As UInt32
        Dim FS As UInt32
        Dim RtnVal As Long

        Dim VolName As New System.Text.StringBuilder(256)
        Dim FSName As New System.Text.StringBuilder(256)


        ' The API wants a root path ending in a backslash, so "C:" becomes "C:\"; an empty
        ' DriveLetter makes Substring throw ArgumentOutOfRangeException.
        If Not DriveLetter.Substring(DriveLetter.Length - 1) = "\" Then
            DriveLetter = DriveLetter & "\"
        End If


        ' Buffer sizes come from the 256-character capacities set above.
        RtnVal = GetVolumeInformation(DriveLetter, VolName, Convert.ToUInt32((VolName.Capacity)), iVSerNo, iMaxLn, FS, FSName, Convert.ToUInt32((FSName.Capacity)))

        Return FSName.ToString

    End Function


    'Needed for GetCurrentProcess and OpenProcessToken
    <DllImport("kernel32.dll", EntryPoint:="GetCurrentProcess", ExactSpelling:=True)> _
    Friend Function GetCurrentProcess() As IntPtr
    End Function


    'Needed for AdjustTokenPrivileges
    <DllImport("advapi32.dll", SetLastError:=True, ExactSpelling:=True)> _
    Friend Function OpenProcessToken(ByVal h As Integer, ByVal acc As Integer, ByRef phtok As IntPtr) As Boolean
    End Function


    'Needed for AdjustTokenPrivileges
    <DllImport("advapi32.dll", SetLastError:=True)> _
    Friend Function LookupPrivilegeValue(ByVal host As String, ByVal name As String, ByRef pluid As Long) As Boolean
    End Function


    'Needed for shutting down/restarting/logging off computer
    <DllImport("advapi32.dll", SetLastError:=True, ExactSpelling:=True)> _
    Friend Function AdjustTokenPrivileges(ByVal htok As IntPtr, ByVal disall As Boolean, _
                    ByRef newst As TokPriv1Luid, ByVal len As Integer, ByVal prev As IntPtr, ByVal relen As IntPtr) As Boolean
    End Function


    'Needed for shutting down/restarting/logging off computer
    <DllImport("user32.dll", SetLastError:=True, ExactSpelling:=True)> _
    Friend Function ExitWindowsEx(ByVal flg As Integer, ByVal rea As Integer) As Boolean
    End Function

    ''' <summary>
    ''' flg is passed unchanged to ExitWindowsEx, e.g. EWX_POWEROFF Or EWX_FORCE = 12; the shutdown
    ''' privilege is enabled first because ExitWindowsEx needs SE_SHUTDOWN_NAME enabled in the
    ''' caller's token to shut down, restart or power off.
    ''' </summary>
    Friend Sub ExitWin(ByVal flg As Integer)
        Dim rtn As Boolean
        ' Receives the current-process pseudo-handle; it is converted with ToInt32 because
        ' OpenProcessToken is declared with an Integer handle.
        Dim tkh As IntPtr
        ' Filled ByRef by OpenProcessToken and closed once the privilege is adjusted.
        Dim htok As IntPtr = IntPtr.Zero
        Dim tkp As TokPriv1Luid

        'Get Current Process
        tkh = GetCurrentProcess()

        'Get the token access to the specified Process
        rtn = OpenProcessToken(tkh.ToInt32, TOKEN_QUERY Or TOKEN_ADJUST_PRIVILEGES, htok)
        ' One privilege is set, matching the single LUID slot in TokPriv1Luid.
        tkp.Count = 1
        ' Placeholder until LookupPrivilegeValue writes the shutdown privilege LUID into this
        ' field ByRef.
        tkp.Luid = 0
        tkp.Attr = SE_PRIVILEGE_ENABLED
        'Retrieves the locally unique identifier (LUID) used on a specific system to locally represent the specified privilege name.
        rtn = LookupPrivilegeValue("", SE_SHUTDOWN_NAME, tkp.Luid)

        'Enables or disables privileges in a specified access token
        rtn = AdjustTokenPrivileges(htok, False, tkp, 0, IntPtr.Zero, IntPtr.Zero)
        ' Closing the token handle does not undo the adjustment, which stays on the process token
        ' for the ExitWindowsEx call.
        CloseHandle(htok)

        'Shut down, restart or log off
        rtn = ExitWindowsEx(flg, 0)
    End Sub

End Module
