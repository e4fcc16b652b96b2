Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports TormeRix.ShellExtensions.ComDefs
Imports Microsoft.Win32

' <summary>
' Base class for Shell Execute Hook derived classes
' </summary>
' <remarks>
' A shell execute hook allows you to perform custom processing, 
' such as auditing or checking security, for any operation that 
' is carried out through the shell's ShellExecute function.
' </remarks>
Public MustInherit Class ShellExecuteHookBase
    Implements ComDefs.IShellExecuteHookA
    Implements ComDefs.IShellExecuteHookW

    ' Whenever a program calls ShellExecute, the operating system 
    ' offers each shell execute hook a chance to intercept the call. 
    '
    ' Return a value that indicates whether or not the hook handled 
    ' the call. 
    '
    ' Return a value of false if the hook did not handle the call and 
    ' want ShellExecute to proceed with the default processing. 
    '
    ' If the hook processes the call and ShellExecute should 
    ' no longer process the event, then the hook should return true.
    '
    ' When the hook is called, the SHELLEXECUTEINFO structure contains the 
    ' same values that were passed to the ShellExecuteEx function.
    '
    ' Only the lpFile, lpDirectory, and lpParameters properties can be
    ' modified. Any changes will be processed by the ShellExecute command
    ' even after returning flase. For example, a redirection to a differnt
    ' file could changed while this method is called. If a hook processes
    ' the call, the hook is responsible for any error reporting.
    Public MustOverride Function OnExecute(ByVal execInfo As ShellExecuteInfo) As Boolean

    ' <summary>
    ' Notifies the hook of an attempt to execute a file in the shell.
    ' </summary>
    ' <remarks>
    ' The method calls OnExecute to get the result value of the hook.
    ' </remarks>
    <EditorBrowsable(EditorBrowsableState.Never)> _
        Private Function Execute(ByRef pei As SHELLEXECUTEINFO_) As Integer _
        Implements ComDefs.IShellExecuteHookA.Execute

        ' create execute info from struct 
        Dim sei As ShellExecuteInfo
        ' Both Execute methods copy the same fields. Only the string decoding differs: ANSI
        ' here, Unicode in ExecuteW. A null string pointer arrives as Nothing.
        sei.hIcon = pei.hIcon_hMonitor
        sei.hInstApp = pei.hInstApp
        sei.hKeyClass = pei.hKeyClass
        sei.HotKey = pei.dwHotKey
        sei.hWnd = pei.hWnd
        sei.Mask = pei.fMask
        sei.ShowMode = pei.nShow
        sei.IDList = pei.lpIDList
        sei.Class = Marshal.PtrToStringAnsi(pei.lpClass)
        sei.File = Marshal.PtrToStringAnsi(pei.lpFile)
        sei.Directory = Marshal.PtrToStringAnsi(pei.lpDirectory)
        sei.Parameters = Marshal.PtrToStringAnsi(pei.lpParameters)
        sei.Verb = Marshal.PtrToStringAnsi(pei.lpVerb)
        ' check for result and prevent windows to start a process
        If OnExecute(sei) Then
            ' No process was started: hInstApp above 32 reports success, and hProcess stays null.
            pei.hInstApp = New IntPtr(33)
            pei.hProcess = IntPtr.Zero

            ' 0 (S_OK) tells ShellExecute that the hook handled the call. 1 (S_FALSE) lets
            ' default processing continue.
            Return 0

        Else
            ' the hook did not handle the call
            Return 1
        End If
    End Function ' Execute

    ''' <summary>
    ''' This is the Unicode counterpart of Execute and must stay in step with it.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
        Private Function ExecuteW(ByRef pei As SHELLEXECUTEINFO_) As Integer _
        Implements ComDefs.IShellExecuteHookW.Execute

        ' create execute info from struct 
        Dim sei As ShellExecuteInfo
        sei.hIcon = pei.hIcon_hMonitor
        sei.hInstApp = pei.hInstApp
        sei.hKeyClass = pei.hKeyClass
        sei.HotKey = pei.dwHotKey
        sei.hWnd = pei.hWnd
        sei.Mask = pei.fMask
        sei.ShowMode = pei.nShow
        sei.IDList = pei.lpIDList
        sei.Class = Marshal.PtrToStringUni(pei.lpClass)
        sei.File = Marshal.PtrToStringUni(pei.lpFile)
        sei.Directory = Marshal.PtrToStringUni(pei.lpDirectory)
        sei.Parameters = Marshal.PtrToStringUni(pei.lpParameters)
        sei.Verb = Marshal.PtrToStringUni(pei.lpVerb)
        ' check for result and prevent windows to start a process
        If OnExecute(sei) Then
            ' No process was started: hInstApp above 32 reports success, and hProcess stays null.
            pei.hInstApp = New IntPtr(33)
            pei.hProcess = IntPtr.Zero

            Return 0

        Else
            ' the hook did not handle the call
            Return 1
        End If
    End Function ' ExecuteW

    ' <summary>
    ' Register the component as a Shell Execute Hook
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), _
     ComRegisterFunction()> _
     Private Shared Sub ComReg(ByVal t As Type)
        ' The class ID becomes the value name and the type name the value data. It is written
        ' both to the approved extensions list and to the hooks list, and both keys need write
        ' access to HKLM. CreateSubKey creates a key that does not yet exist.
        Dim strClsid As String = Common.GetClassID(t)
        Dim regKey As RegistryKey
        Dim regKey1 As RegistryKey
        ' allow it
        regKey = _
           Registry.LocalMachine.CreateSubKey( _
                      "Software\Microsoft" + _
                      "\Windows\CurrentVersion" + _
                      "\Shell Extensions" + _
                      "\Approved")

        regKey.SetValue(strClsid, t.Name)
        regKey.Close()
        regKey = Nothing
        ' add it as a hook
        regKey1 = _
           Registry.LocalMachine.CreateSubKey( _
                      "Software\Microsoft" + _
                      "\Windows\CurrentVersion" + _
                      "\Explorer\ShellExecuteHooks")

        regKey1.SetValue(strClsid, t.Name)
        regKey1.Close()
        regKey1 = Nothing
    End Sub ' ComReg

    ' <summary>
    ' Unregister the component as a Execute Hook
    ' </summary>
    <EditorBrowsable(EditorBrowsableState.Never), _
     ComUnregisterFunction()> _
     Private Shared Sub ComUnreg(ByVal t As Type)
        ' OpenSubKey returns Nothing when a key is missing, and an absent value is skipped, so
        ' unregistering twice or after a failed registration still clears both keys.
        Dim strClsid As String = Common.GetClassID(t)
        Dim regKey As RegistryKey
        Dim regKey1 As RegistryKey
        ' remove the approval
        regKey = _
           Registry.LocalMachine.OpenSubKey( _
                      "Software\Microsoft" + _
                      "\Windows\CurrentVersion" + _
                      "\Shell Extensions" + _
                      "\Approved", True)

        If Not (regKey Is Nothing) Then
            regKey.DeleteValue(strClsid, False)
            regKey.Close()
        End If
        regKey = Nothing
        ' remove it as a hook
        regKey1 = _
           Registry.LocalMachine.OpenSubKey( _
                      "Software\Microsoft" + _
                      "\Windows\CurrentVersion" + _
                      "\Explorer\ShellExecuteHooks", True)

        If Not (regKey1 Is Nothing) Then
            regKey1.DeleteValue(strClsid, False)
            regKey1.Close()
        End If
        regKey1 = Nothing
    End Sub ' ComUnreg
End Class ' ShellExecuteHookBase
