Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32
Imports TormeRix.ExplorerExample
Imports TormeRix.FileBarricader2004
Imports TormeRix.FB2004ShellExtension.TormeRix.ShellExtensions

''' <summary>
''' The shell extension (003) through its COM interfaces, as the example that plays Explorer
''' calls them.
''' </summary>
Public Class ShellExtensionTests
    Inherits FolderTests

    <Fact> Public Sub RegistrationWritesTheHandlerKeysForEachFileType()
        For Each handler As Type In Explorer.Handlers
            Explorer.Register(handler)
        Next
        ' Each entry is a key path, a space, then the expected class id; the key names hold no
        ' spaces, so the split yields exactly those two parts.
        Dim keys() As String = {"*\shellex\ContextMenuHandlers\ContextMenu {4675C4B6-CE13-48F8-925F-4C5BF6E8080A}", _
            "folder\shellex\ContextMenuHandlers\ContextMenu {4675C4B6-CE13-48F8-925F-4C5BF6E8080A}", _
            "FBXFile\shellex\ContextMenuHandlers\FBXContextMenu {4C83D39F-6808-4A1B-B04C-9E75D340DED7}", _
            ".fbx\shellex\{00021500-0000-0000-C000-000000000046} {2A3DF8AD-8B4F-4792-9BB0-E76D31166200}"}
        Dim approved As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Shell Extensions\Approved")
        For Each entry As String In keys
            Dim parts() As String = entry.Split(" "c)
            ' The default value must equal the brace-formatted, upper-cased class id that
            ' registration writes.
            Assert.Equal(parts(1), Registry.ClassesRoot.OpenSubKey(parts(0)).GetValue(""))
            ' Only the presence of the Approved value is checked, not its data.
            Assert.NotNull(approved.GetValue(parts(1)))
        Next
    End Sub

    <Fact> Public Sub AVerbWritesTheSelectionAndStartsTheProgram()
        Dim started As String = Path.Combine(folder, "started")
        Dim program As String = Path.Combine(folder, "program.sh")
        ' The script writes its arguments as one line to the started file, so the test can see
        ' which action the verb ran.
        IO.File.WriteAllText(program, "#!/bin/sh" & vbLf & "echo ""$@"" > '" & started & "'" & vbLf)
        Process.Start("chmod", "+x " & program).WaitForExit()
        Dim settings As RegistryKey = Registry.LocalMachine.CreateSubKey(AppRegKey)
        ' The earlier value is kept so the Finally block can restore it.
        Dim installed As Object = settings.GetValue("Executable")
        settings.SetValue("Executable", program)
        Try
            ' A name with a space and a folder check that each path arrives unchanged.
            Dim paths() As String = {Path.Combine(folder, "a b.txt.fbx"), folder}
            Dim menu As New TormeRix.FB2004ShellExtension.ContextMenu
            Assert.Equal(0, Explorer.ShowMenu(menu, "Delete...", paths))
            Assert.Equal(paths, menu.Files)
            ' The selection is handed over as value names under the Files key, whose order is not
            ' fixed, so both sides are sorted.
            Assert.Equal(paths.OrderBy(Function(name) name), Registry.CurrentUser.OpenSubKey(AppRegKey & "\Files").GetValueNames.OrderBy(Function(name) name))
            ' The program runs as a separate process, so the test polls; echo ends the line with a
            ' line feed.
            WaitFor(Function() IO.File.Exists(started) AndAlso IO.File.ReadAllText(started) = "delete" & vbLf)
            ' Explorer's status bar asks each command for its help text.
            Dim text As IntPtr = Marshal.AllocHGlobal(200)
            ' idCmd 1 with flags 1 (help text, no Unicode bit) makes GetCommandString write ANSI,
            ' so it is read back with PtrToStringAnsi; cchMax 100 fits the 200-byte buffer.
            CType(menu, ComDefs.IContextMenu).GetCommandString(1, 1, IntPtr.Zero, text, 100)
            Assert.Equal("Encrypts Selected Unprotected Files", Marshal.PtrToStringAnsi(text))
            Marshal.FreeHGlobal(text)
            ' A verb the menu doesn't hold runs nothing.
            Assert.Equal(1, Explorer.ShowMenu(New TormeRix.FB2004ShellExtension.ContextMenu, "Format...", paths))
            ' Create Self Decrypting EXE File hands only the first file to "sd".
            IO.File.Delete(started)
            Assert.Equal(0, Explorer.ShowMenu(New TormeRix.FB2004ShellExtension.FBXContextMenu, "Create Self Decrypting EXE File", paths))
            ' Only the first path remains under Files, showing the rest of the selection was not
            ' handed over.
            Assert.Equal({paths(0)}, Registry.CurrentUser.OpenSubKey(AppRegKey & "\Files").GetValueNames)
            WaitFor(Function() IO.File.Exists(started) AndAlso IO.File.ReadAllText(started) = "sd" & vbLf)
        Finally
            ' The machine's setting is put back, or removed if there was none, even when an
            ' assertion fails.
            If installed Is Nothing Then settings.DeleteValue("Executable") Else settings.SetValue("Executable", installed)
            ' False keeps the cleanup from throwing when the key was never created.
            Registry.CurrentUser.DeleteSubKey(AppRegKey & "\Files", False)
        End Try
    End Sub

    <Fact> Public Sub TheTipNamesTheAlgorithmStrengthAndSize()
        Dim fbx As String = Path.Combine(folder, "a.fbx")
        ' 112 + 4 + 1932 = 2048 bytes, which the tip shows as 2.00 KB.
        IO.File.WriteAllText(fbx, New String("x"c, 112) & "0402" & New String("y"c, 1932))
        Assert.Equal("Protected by FileBarricader 2004" & vbCrLf & "Algorithm: TripleDES" & vbCrLf & _
            "Strength: 128 Bits" & vbCrLf & "File size: 2.00 KB", Explorer.GetTip(fbx))
        ' A file too short for a header gets no algorithm or strength line.
        IO.File.WriteAllText(fbx, "abc")
        ' A 3-byte file is reported in bytes rather than KB.
        Assert.Equal("Protected by FileBarricader 2004" & vbCrLf & "File size: 3 bytes", Explorer.GetTip(fbx))
    End Sub

End Class
