' Hooks ShellExecute calls through both the ANSI and Unicode hook interfaces. Each Execute copies
' the native SHELLEXECUTEINFO_ into a managed ShellExecuteInfo and decodes its string pointers
' with the matching character set. It then asks the derived OnExecute whether to take the call.
' Registration adds the class's CLSID to the Approved and ShellExecuteHooks keys under HKLM, and
' unregistration removes it from both.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace TormeRix.ShellExtensions
''' <summary>
''' Values mirror the SEE_MASK flags. Some include others: ClassKey &amp;H3 contains the ClassName
''' bit &amp;H1, and InvokeIdList &amp;HC contains the IdList bit &amp;H4.
''' </summary>
<Flags()> Public Enum ShellExecuteHookFlags
    ClassName = &H1
    ClassKey = &H3
    IdList = &H4
    InvokeIdList = &HC
    Icon = &H10
    HotKey = &H20
    NoCloseProcess = &H40
    ConnectNetDrv = &H80
    DdeWait = &H100
    DoEnvSubst = &H200
    NoUI = &H400
    Unicode = &H4000
    NoConsole = &H8000
    AsynOK = &H100000
    hMonitor = &H200000
End Enum

''' <summary>
''' A managed copy handed to OnExecute. Changing it does not change what the Shell sees, since only
''' hInstApp and hProcess are written back to pei.
''' </summary>
Public Structure ShellExecuteInfo
    Public Mask As ShellExecuteHookFlags
    Public hWnd As System.IntPtr ' A Handle to a window
    Public Verb As String
    Public File As String
    Public Parameters As String
    Public Directory As String
    Public ShowMode As Integer
    Public hInstApp As System.IntPtr
    Public IDList As IntPtr
    Public [Class] As String
    Public hKeyClass As System.IntPtr
    Public HotKey As Int32
    Public hIcon As System.IntPtr ' A Handle to an Icon
    Public hProcess As System.IntPtr ' A Handle to a Process
End Structure

''' <summary>
''' ShellExecuteHookBase
''' </summary>
Public MustInherit Class ShellExecuteHookBase
    Implements ComDefs.IShellExecuteHookA, ComDefs.IShellExecuteHookW

    ''' <summary>
    ''' Return True to take over the execution; False lets the Shell carry on with its normal
    ''' handling.
    ''' </summary>
    Public MustOverride Function OnExecute(ByVal execInfo As ShellExecuteInfo) As Boolean

#Region "ShellExecuteHook Interface Functionality"

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Function ExecuteA(ByRef pei As ComDefs.SHELLEXECUTEINFO_) As Integer Implements ComDefs.IShellExecuteHookA.Execute
        Dim shInfo As ShellExecuteInfo = Nothing
        ' The one native field holds either an icon or a monitor handle. Mask tells which one
        ' applies.
        shInfo.hIcon = pei.hIcon_hMonitor
        shInfo.hInstApp = pei.hInstApp
        shInfo.hKeyClass = pei.hKeyClass
        shInfo.HotKey = pei.dwHotKey
        shInfo.hWnd = pei.hWnd
        shInfo.Mask = pei.fMask
        shInfo.ShowMode = pei.nShow
        shInfo.IDList = pei.lpIDList
        ' PtrToStringAnsi gives Nothing for a null pointer, so any string field the caller left
        ' unset arrives as Nothing.
        shInfo.Class = Marshal.PtrToStringAnsi(pei.lpClass)
        shInfo.File = Marshal.PtrToStringAnsi(pei.lpFile)
        shInfo.Directory = Marshal.PtrToStringAnsi(pei.lpDirectory)
        shInfo.Parameters = Marshal.PtrToStringAnsi(pei.lpParameters)
        shInfo.Verb = Marshal.PtrToStringAnsi(pei.lpVerb)

        If OnExecute(shInfo) Then
            ' No process was started: hInstApp above 32 reports success, and hProcess stays null.
            pei.hInstApp = New IntPtr(33)
            pei.hProcess = IntPtr.Zero
            ' S_OK tells the Shell the hook handled the call. The 1 below is S_FALSE, meaning the
            ' Shell should continue.
            Return 0
        Else
            Return 1
        End If
    End Function

    <EditorBrowsableAttribute(EditorBrowsableState.Never)> _
    Private Function ExecuteW(ByRef pei As ComDefs.SHELLEXECUTEINFO_) As Integer Implements ComDefs.IShellExecuteHookW.Execute
        Dim shInfo As ShellExecuteInfo = Nothing
        shInfo.hIcon = pei.hIcon_hMonitor
        shInfo.hInstApp = pei.hInstApp
        shInfo.hKeyClass = pei.hKeyClass
        shInfo.HotKey = pei.dwHotKey
        shInfo.hWnd = pei.hWnd
        shInfo.Mask = pei.fMask
        shInfo.ShowMode = pei.nShow
        shInfo.IDList = pei.lpIDList
        shInfo.Class = Marshal.PtrToStringUni(pei.lpClass)
        shInfo.File = Marshal.PtrToStringUni(pei.lpFile)
        shInfo.Directory = Marshal.PtrToStringUni(pei.lpDirectory)
        shInfo.Parameters = Marshal.PtrToStringUni(pei.lpParameters)
        shInfo.Verb = Marshal.PtrToStringUni(pei.lpVerb)

        If OnExecute(shInfo) Then
            ' No process was started: hInstApp above 32 reports success, and hProcess stays null.
            pei.hInstApp = New IntPtr(33)
            pei.hProcess = IntPtr.Zero
            Return 0
        Else
            Return 1
        End If
    End Function

#End Region

#Region "COM Registration Functions"

    <EditorBrowsableAttribute(EditorBrowsableState.Never), ComRegisterFunction()> _
    Private Shared Sub ComReg(ByVal t As Type)
        ' Both keys map this CLSID to the class name. Approved lists extensions Explorer may load,
        ' and ShellExecuteHooks makes it load this hook. Writing under HKLM needs administrative
        ' rights, and CreateSubKey creates either key if it is missing.
        Dim CLSID As String = Common.GetClassID(t)
        Dim reg As Microsoft.Win32.RegistryKey

        reg = Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved")
        reg.SetValue(CLSID, t.Name)
        reg.Close()
        reg = Nothing
        reg = Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\ShellExecuteHooks")
        reg.SetValue(CLSID, t.Name)
        reg.Close()
        reg = Nothing
    End Sub

    <EditorBrowsableAttribute(EditorBrowsableState.Never), ComUnregisterFunction()> _
    Private Shared Sub ComUnreg(ByVal t As Type)
        Dim CLSID As String = Common.GetClassID(t)
        Dim reg As Microsoft.Win32.RegistryKey

        ' OpenSubKey returns Nothing when the key is missing, and a value that is absent is
        ' skipped, so unregistering twice or after a failed registration still clears both keys.
        reg = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved", True)
        If Not reg Is Nothing Then
            reg.DeleteValue(CLSID, False)
            reg.Close()
        End If
        reg = Nothing
        reg = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\ShellExecuteHooks", True)
        If Not reg Is Nothing Then
            reg.DeleteValue(CLSID, False)
            reg.Close()
        End If
        reg = Nothing
    End Sub

#End Region

End Class
End Namespace
