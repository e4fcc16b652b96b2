Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Stand-in for Explorer, which can't run here, and for RegAsm and the installer. It does their
''' part for FileBarricader 2004's shell extension and no more:
'''   register                        calls the handlers' ComRegisterFunction methods and sets
'''                                   HKLM\Software\FileBarricader 2004\Executable
'''   menu HANDLER VERB PATH...       hands ContextMenu or FBXContextMenu the paths as a CF_HDROP
'''                                   data object, prints its menu and help texts, invokes VERB
'''   tip PATH                        loads PATH into ToolTip and prints its infotip
''' </summary>
Public Module Explorer

    ''' <summary>
    ''' The HANDLER argument of "menu" must match one of these class names exactly, case included,
    ''' because Main finds the type by comparing Type.Name with args(1).
    ''' </summary>
    Public ReadOnly Handlers() As Type = {GetType(ContextMenu), GetType(FBXContextMenu), GetType(ToolTip)}

    ''' <summary>
    ''' The exit code is 0 on success, 1 when the handler rejects VERB, and 2 from Usage for a
    ''' missing or malformed command.
    ''' </summary>
    Public Function Main(ByVal args() As String) As Integer
        ' With no arguments the empty string matches no case, so Case Else prints the usage.
        Select Case If(args.Length > 0, args(0), "")
            Case "register"
                For Each handler As Type In Handlers
                    Register(handler)
                    Console.WriteLine("Registered " & handler.Name & " " & handler.GUID.ToString("B").ToUpper)
                Next
                ' The Executable value is written only after every handler has been registered. It
                ' points beside this program's own base directory.
                Dim program As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TormeRixFileBarricader2004.exe")
                Registry.LocalMachine.CreateSubKey("Software\FileBarricader 2004").SetValue("Executable", program)
                Console.WriteLine("Executable: " & program)
            Case "menu"
                If args.Length < 4 Then Return Usage()
                ' Arguments are HANDLER at 1, VERB at 2 and the paths from 3 on.
                Dim handler As Object = Activator.CreateInstance(Array.Find(Handlers, Function(t As Type) t.Name = args(1)))
                ' The upper bound args.Length - 4 gives args.Length - 3 slots. For example, "menu
                ' ContextMenu open a.txt b.txt" is 5 arguments, so paths gets 2 slots, filled from
                ' args(3).
                Dim paths(args.Length - 4) As String
                Array.Copy(args, 3, paths, 0, paths.Length)
                Return ShowMenu(handler, args(2), paths)
            Case "tip"
                If args.Length <> 2 Then Return Usage()
                Console.WriteLine(GetTip(args(1)))
            Case Else
                Return Usage()
        End Select
        Return 0
    End Function

    Private Function Usage() As Integer
        Console.Error.WriteLine("usage: ExplorerExample.exe register | menu ContextMenu|FBXContextMenu VERB PATH... | tip PATH")
        Return 2
    End Function

    ''' <summary>
    ''' As RegAsm does: every ComRegisterFunction of the type and its bases, called with the type.
    ''' </summary>
    Public Sub Register(ByVal handler As Type)
        ' The walk climbs from the handler type through each base class. DeclaredOnly makes each
        ' method appear only at the level that declares it, so none is called twice.
        Dim level As Type = handler
        While level IsNot Nothing
            For Each method As MethodInfo In level.GetMethods(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                ' The derived handler type, not the level being scanned, is passed, so a base
                ' class's function registers the concrete class.
                If method.IsDefined(GetType(ComRegisterFunctionAttribute), False) Then method.Invoke(Nothing, New Object() {handler})
            Next
            level = level.BaseType
        End While
    End Sub

    ''' <summary>
    ''' Initializes the handler with the paths, has it fill a menu, prints the menu and each
    ''' command's help text, then invokes the command whose verb is verb.
    ''' </summary>
    Public Function ShowMenu(ByVal handler As Object, ByVal verb As String, ByVal paths() As String) As Integer
        ' Initialize must come first, because the handler reads the selected paths from this data
        ' object before it can build its menu.
        CType(handler, ComDefs.IShellExtInit).Initialize(0, New DropFiles(paths), 0)
        Dim menu As ComDefs.IContextMenu = CType(handler, ComDefs.IContextMenu)
        Dim hMenu As IntPtr = CreatePopupMenu()
        ' Command IDs run from 1 to &H7FFF. The raw success HRESULT is used directly as the count
        ' of commands added, since a success code with no severity or facility equals that count.
        Dim commands As Integer = menu.QueryContextMenu(hMenu, 0, 1, &H7FFF, 0)
        PrintMenu(hMenu, "")
        ' 1024 bytes hold 512 UTF-16 characters, the cchMax passed to GetCommandString.
        Dim buffer As IntPtr = Marshal.AllocHGlobal(1024)
        For offset As Integer = 0 To commands - 1
            ' The loop passes offsets from idCmdFirst, not absolute IDs. The verb is read into
            ' name before the help-text call overwrites the same buffer.
            menu.GetCommandString(offset, 4, IntPtr.Zero, buffer, 512) ' GCS_VERBW
            Dim name As String = Marshal.PtrToStringUni(buffer)
            menu.GetCommandString(offset, 5, IntPtr.Zero, buffer, 512) ' GCS_HELPTEXTW
            Console.WriteLine(name & ": " & Marshal.PtrToStringUni(buffer))
        Next
        Marshal.FreeHGlobal(buffer)
        Dim info As New ComDefs.CMINVOKECOMMANDINFO
        info.cbSize = Marshal.SizeOf(info)
        ' lpVerb holds a pointer to an ANSI verb string rather than a command offset, so the
        ' handler must resolve the command by name.
        info.lpVerb = Marshal.StringToHGlobalAnsi(verb)
        ' Any nonzero HRESULT is reported as "no such command" and gives exit code 1.
        Dim result As Integer = menu.InvokeCommand(info)
        Marshal.FreeHGlobal(info.lpVerb)
        Console.WriteLine("Invoked " & verb & ": " & If(result = 0, "done", "no such command"))
        Return If(result = 0, 0, 1)
    End Function

    ''' <summary>
    ''' The menu is printed recursively. For an item without a submenu, GetSubMenu returns zero,
    ''' GetMenuItemCount then returns -1, and the loop runs no times.
    ''' </summary>
    Private Sub PrintMenu(ByVal hMenu As IntPtr, ByVal indent As String)
        For position As Integer = 0 To GetMenuItemCount(hMenu) - 1
            Dim text As New StringBuilder(256)
            ' &H400 is MF_BYPOSITION, so position is an index rather than a command ID. Texts
            ' longer than 255 characters are cut short.
            GetMenuStringW(hMenu, position, text, text.Capacity, &H400)
            Console.WriteLine(indent & text.ToString)
            PrintMenu(GetSubMenu(hMenu, position), indent & "    ")
        Next
    End Sub

    Public Function GetTip(ByVal path As String) As String
        Dim tip As New ToolTip
        ' The file is loaded through IPersistFile with mode 0 before the tip is asked for, as the
        ' shell does.
        CType(tip, UCOMIPersistFile).Load(path, 0)
        Dim text As IntPtr
        ' The tip comes back as a CoTaskMem string owned by the caller. It is copied to a managed
        ' string first and then freed.
        CType(tip, ComDefs.IQueryInfo).GetInfoTip(QueryInfoFlags.Default, text)
        GetTip = Marshal.PtrToStringUni(text)
        Marshal.FreeCoTaskMem(text)
    End Function

    <DllImport("user32.dll")> Private Function CreatePopupMenu() As IntPtr
    End Function
    <DllImport("user32.dll")> Private Function GetMenuItemCount(ByVal hMenu As IntPtr) As Integer
    End Function
    <DllImport("user32.dll")> Private Function GetSubMenu(ByVal hMenu As IntPtr, ByVal nPos As Integer) As IntPtr
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Unicode)> Private Function GetMenuStringW(ByVal hMenu As IntPtr, ByVal uIDItem As Integer, _
        ByVal lpString As StringBuilder, ByVal nMaxCount As Integer, ByVal uFlag As Integer) As Integer
    End Function

End Module

''' <summary>
''' The data object Explorer hands a handler: the selected paths as CF_HDROP, a DROPFILES block
''' with wide paths, in memory the receiver frees with ReleaseStgMedium.
''' </summary>
Public Class DropFiles
    Implements ComDefs.IDataObject

    Private ReadOnly m_Paths() As String

    Public Sub New(ByVal paths() As String)
        m_Paths = paths
    End Sub

    Public Function GetData(ByRef pformatetcIn As ComDefs.FORMATETC, ByRef pmedium As ComDefs.STGMEDIUM) As Integer Implements ComDefs.IDataObject.GetData
        ' Only CF_HDROP (15) with the TYMED_HGLOBAL bit (1) set is served. Any other request gets
        ' DV_E_FORMATETC.
        If pformatetcIn.cfFormat <> 15 OrElse (pformatetcIn.tymed And 1) = 0 Then Return &H80040064 ' DV_E_FORMATETC
        ' Each path ends in a null and one extra null ends the list. For {"a", "b"} this gives
        ' "a\0b\0\0": 5 characters, 10 bytes, and a 30-byte block.
        Dim list() As Byte = Encoding.Unicode.GetBytes(String.Join(vbNullChar, m_Paths) & vbNullChar & vbNullChar)
        ' The 20-byte DROPFILES header holds pFiles (4 bytes), pt (8 bytes), fNC (4 bytes) and
        ' fWide (4 bytes). The list follows at offset 20, which pFiles records.
        Dim block As IntPtr = Marshal.AllocHGlobal(20 + list.Length)
        Marshal.WriteInt32(block, 0, 20) ' pFiles
        Marshal.WriteInt64(block, 4, 0) ' pt
        Marshal.WriteInt32(block, 12, 0) ' fNC
        Marshal.WriteInt32(block, 16, 1) ' fWide
        Marshal.Copy(list, 0, block + 20, list.Length)
        pmedium.tymed = 1
        pmedium.hGlobal = block
        ' With no release object, the receiver frees hGlobal itself. Every GetData call therefore
        ' allocates a fresh block.
        pmedium.pUnkForRelease = IntPtr.Zero
        Return 0
    End Function

    Public Function GetDataHere(ByRef pformatetc As ComDefs.FORMATETC, ByRef pmedium As ComDefs.STGMEDIUM) As Integer Implements ComDefs.IDataObject.GetDataHere
        ' Only GetData and QueryGetData do anything, since a handler needs nothing else to read
        ' the selection.
        Return &H80004001 ' E_NOTIMPL
    End Function
    Public Function QueryGetData(ByRef pformatetc As ComDefs.FORMATETC) As Integer Implements ComDefs.IDataObject.QueryGetData
        ' Only the format is checked here, not tymed.
        Return If(pformatetc.cfFormat = 15, 0, &H80040064)
    End Function
    Public Function GetCanonicalFormatEtc(ByRef pformatectIn As ComDefs.FORMATETC, ByRef pformatetcOut As ComDefs.FORMATETC) As Integer Implements ComDefs.IDataObject.GetCanonicalFormatEtc
        Return &H80004001
    End Function
    Public Function SetData(ByRef pformatetc As ComDefs.FORMATETC, ByRef pmedium As ComDefs.STGMEDIUM, ByVal fRelease As Boolean) As Integer Implements ComDefs.IDataObject.SetData
        Return &H80004001
    End Function
    Public Function EnumFormatEtc(ByVal dwDirection As ComDefs.DATADIR, ByRef ppenumFormatEtc As IntPtr) As Integer Implements ComDefs.IDataObject.EnumFormatEtc
        Return &H80004001
    End Function
    Public Function DAdvise(ByRef pformatetc As ComDefs.FORMATETC, ByVal advf As Integer, ByVal pAdvSink As IntPtr, ByRef pdwConnection As Integer) As Integer Implements ComDefs.IDataObject.DAdvise
        Return &H80004001
    End Function
    Public Function DUnadvise(ByVal dwConnection As Integer) As Integer Implements ComDefs.IDataObject.DUnadvise
        Return &H80004001
    End Function
    Public Function EnumDAdvise(ByRef ppenumAdvise As IntPtr) As Integer Implements ComDefs.IDataObject.EnumDAdvise
        Return &H80004001
    End Function
End Class
