Imports Microsoft.Win32

''' <summary>
''' Helpers for HKEY_CURRENT_USER, HKEY_LOCAL_MACHINE and HKEY_CLASSES_ROOT. Each one catches
''' every exception and reports only through its return value (False or ""). Callers cannot tell
''' a missing key apart from denied access.
''' </summary>
Module modRegistry

#Region " Key Variables "

    ''' <summary>
    ''' Gets the right key to allow filecypt options to run on startup.
    ''' </summary>
    Friend ReadOnly Property RunRegKey() As String
        Get
            ' These paths are relative to a hive, so the same string works with both the user
            ' and the system helpers.
            Return "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
        End Get
    End Property

    ''' <summary>
    ''' Gets the right key for finding information on the OS.
    ''' </summary>
    Friend ReadOnly Property OSInfoRegKey() As String
        Get
            Return "SOFTWARE\Microsoft\Windows NT\CurrentVersion"
        End Get
    End Property

    ''' <summary>
    ''' Gets the registry key for Windows User Shell Folders.
    ''' </summary>
    Friend ReadOnly Property ShellFoldersRegKey() As String
        Get
            Return "Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders"
        End Get
    End Property

    ''' <summary>
    ''' Gets the main registry key.
    ''' </summary>
    Friend ReadOnly Property AppRegKey() As String
        Get
            ' Root of this program's settings under HKEY_CURRENT_USER. Main reads its Files
            ' subkey to start self-decrypt mode.
            Return "Software\FileBarricader 2004"
        End Get
    End Property

#End Region

#Region " Registry Manipulation "

    ''' <summary>
    ''' Writes to a registry value in HKEY_CURRENT_USER.
    ''' </summary>
    Friend Function WriteUserRegValue(ByVal sKey As String, ByVal sItem As String, _
        ByVal sValue As String) As Boolean
        Dim regKey As RegistryKey
        Try
            ' CreateSubKey opens the key if it exists or creates the whole path, and returns
            ' it writable. A String value is stored as REG_SZ.
            regKey = Registry.CurrentUser.CreateSubKey(sKey)
            regKey.SetValue(sItem, sValue)
        Catch
            Return False
        Finally
            If Not regKey Is Nothing Then regKey.Close()
            regKey = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads from a registry value in HKEY_CURRENT_USER.
    ''' </summary>
    Friend Function ReadUserRegValue(ByVal sKey As String, ByVal sItem As String) As String
        Dim regKey As RegistryKey
        Dim sReturn As String
        Try
            regKey = Registry.CurrentUser.OpenSubKey(sKey)
            ' A missing key makes OpenSubKey return Nothing. GetValue then throws, and the
            ' catch returns "". A missing value gives Nothing, which Convert.ToString turns
            ' into "". A DWORD 1 comes back as "1".
            sReturn = Convert.ToString(regKey.GetValue(sItem))
        Catch
            Return ""
        Finally
            If Not regKey Is Nothing Then regKey.Close()
            regKey = Nothing
        End Try
        If sReturn Is Nothing Then Return ""
        Return sReturn
    End Function

    ''' <summary>
    ''' Writes to a registry value in HKEY_LOCAL_MACHINE.
    ''' </summary>
    Friend Function WriteSystemRegValue(ByVal sKey As String, ByVal sItem As String, _
        ByVal sValue As String) As Boolean
        Dim regKey As RegistryKey
        Try
            ' Writing under HKEY_LOCAL_MACHINE needs administrative rights; without them this
            ' returns False.
            regKey = Registry.LocalMachine.CreateSubKey(sKey)
            regKey.SetValue(sItem, sValue)
        Catch
            Return False
        Finally
            If Not regKey Is Nothing Then regKey.Close()
            regKey = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads from a registry value in HKEY_LOCAL_MACHINE.
    ''' </summary>
    Friend Function ReadSystemRegValue(ByVal sKey As String, ByVal sItem As String) As String
        Dim regKey As RegistryKey
        Dim sReturn As String
        Try
            regKey = Registry.LocalMachine.OpenSubKey(sKey)
            sReturn = Convert.ToString(regKey.GetValue(sItem))
        Catch
            Return ""
        Finally
            If Not regKey Is Nothing Then regKey.Close()
            regKey = Nothing
        End Try
        If sReturn Is Nothing Then Return ""
        Return sReturn
    End Function

    ''' <summary>
    ''' Deletes a registry value from HKEY_CURRENT_USER.
    ''' </summary>
    Friend Function DeleteUserRegValue(ByVal sKey As String, ByVal sItem As String) As Boolean
        Dim regKey As RegistryKey
        Try
            ' The key is opened writable because DeleteValue needs it. DeleteValue throws if
            ' the value is absent, so a missing value also returns False.
            regKey = Registry.CurrentUser.OpenSubKey(sKey, True)
            regKey.DeleteValue(sItem)
        Catch
            Return False
        Finally
            If Not regKey Is Nothing Then regKey.Close()
            regKey = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Deletes a registry value from HKEY_LOCAL_MACHINE.
    ''' </summary>
    Friend Function DeleteSystemRegValue(ByVal sKey As String, ByVal sItem As String) As Boolean
        Dim regKey As RegistryKey
        Try
            regKey = Registry.LocalMachine.OpenSubKey(sKey, True)
            regKey.DeleteValue(sItem)
        Catch
            Return False
        Finally
            If Not regKey Is Nothing Then regKey.Close()
            regKey = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Deletes a registry key from HKEY_CURRENT_USER.
    ''' </summary>
    Friend Function DeleteUserRegKey(ByVal sKey As String) As Boolean
        Try
            ' DeleteSubKey throws when the key has subkeys or does not exist, so only an
            ' existing leaf key can be removed and return True.
            Registry.CurrentUser.DeleteSubKey(sKey)
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Deletes a registry key from HKEY_LOCAL_MACHINE.
    ''' </summary>
    Friend Function DeleteSystemRegKey(ByVal sKey As String) As Boolean
        Try
            Registry.LocalMachine.DeleteSubKey(sKey)
        Catch
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes to a registry value in HKEY_CLASSES_ROOT.
    ''' </summary>
    Friend Function WriteClassesRegValue(ByVal sKey As String, ByVal sItem As String, _
        ByVal sValue As String) As Boolean
        Dim regKey As RegistryKey
        Try
            ' Main calls this at startup and ignores the result.
            regKey = Registry.ClassesRoot.CreateSubKey(sKey)
            regKey.SetValue(sItem, sValue)
        Catch
            Return False
        Finally
            If Not regKey Is Nothing Then regKey.Close()
            regKey = Nothing
        End Try
        Return True
    End Function

#End Region

End Module
