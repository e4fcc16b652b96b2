Imports System.Diagnostics
Imports Microsoft.Win32
Imports TormeRix.FileBarricader2004

''' <summary>
''' Self-decrypting programs: made by FileBarricader 2004's "sd" command line from a .fbx of its
''' own encryption, and run (002's FB2004SD.exe head) as a user runs them.
''' </summary>
Public Class SelfDecryptorTests
    Inherits FolderTests

    ''' <summary>
    ''' Encrypts the data with the algorithm through the wizard, then runs "sd" for the .fbx,
    ''' as the shell extension does, and answers its dialogs (Yes to an overwrite, OK when done).
    ''' Returns the program, name.exe beside the .fbx.
    ''' </summary>
    Private Function MakeProgram(ByVal name As String, ByVal algorithm As String, ByVal data() As Byte) As String
        Dim file As String = Path.Combine(folder, name)
        IO.File.WriteAllBytes(file, data)
        Dim wizard As frmMain = StartWizard("encrypt", file)
        CType(wizard.Controls.Find(algorithm, True)(0), RadioButton).Checked = True
        Finish(wizard)
        wizard.Close()
        Assert.False(IO.File.Exists(file))
        Return RunSd(file & ".fbx")
    End Function

    Private Function RunSd(ByVal fbx As String, Optional ByVal overwrite As Boolean = False, Optional ByVal ending As String = "^Done$") As String
        ' Closing the key writes it out, so the program started next reads it (Mono's registry).
        Dim files As RegistryKey = Registry.CurrentUser.CreateSubKey(AppRegKey & "\Files")
        files.SetValue(fbx, "")
        files.Close()
        Using creator As Process = StartProgram(Path.Combine(Programs, "TormeRixFileBarricader2004.exe"), "sd")
            If overwrite Then
                Click(WaitWindow("^Overwrite$"), 10, 10)
                XDo("key Return")
            End If
            Click(WaitWindow(ending), 10, 10)
            XDo("key Return")
            Assert.True(creator.WaitForExit(30000))
        End Using
        Registry.CurrentUser.DeleteSubKey(AppRegKey & "\Files")
        Return fbx.Substring(0, fbx.Length - 4) & ".exe"
    End Function

    ''' <summary>
    ''' Starts the program, types the password in both boxes and presses Enter.
    ''' </summary>
    Private Function RunProgram(ByVal program As String, ByVal password As String) As Process
        Dim run As Process = StartProgram(program, "")
        Click(WaitWindow("Self Decrypting File"), 116, 47)
        XDo("type --delay 20 " & password)
        XDo("key Tab")
        XDo("type --delay 20 " & password)
        XDo("key Return")
        Return run
    End Function

    <Fact> Public Sub EachAlgorithmsProgramDecryptsBesideItselfWhereverItIsCopied()
        Dim head() As Byte = IO.File.ReadAllBytes(Path.Combine(Programs, "FB2004SD.exe"))
        Directory.CreateDirectory(Path.Combine(folder, "copies"))
        For Each algorithm As String In {"rbnDES", "rbnRC2", "rbnRijndael", "rbnTripleDES"}
            Dim data() As Byte = WriteFile(Path.Combine(folder, "data"), 50000 + algorithm.Length)
            Dim program As String = MakeProgram(algorithm & ".txt", algorithm, data)
            Dim fbx() As Byte = IO.File.ReadAllBytes(Path.Combine(folder, algorithm & ".txt.fbx"))
            Assert.Equal(head.Concat(fbx), IO.File.ReadAllBytes(program))
            If algorithm = "rbnDES" Then RunSd(Path.Combine(folder, algorithm & ".txt.fbx"), True)
            Dim copy As String = Path.Combine(folder, "copies", "moved-" & algorithm & ".dat.exe")
            IO.File.Copy(program, copy)
            Using run As Process = RunProgram(copy, "secret")
                Assert.True(run.WaitForExit(60000))
            End Using
            Assert.Equal(data, IO.File.ReadAllBytes(copy.Substring(0, copy.Length - 4)))
        Next
    End Sub

    <Fact> Public Sub ATargetThatCannotBeWrittenIsReported()
        Dim fbx As String = Path.Combine(folder, "t.fbx")
        WriteFile(fbx, 100)
        Directory.CreateDirectory(Path.Combine(folder, "t.exe"))
        ' The error is shown, and the program ends once it is answered.
        RunSd(fbx, False, "^Error$")
        Assert.True(Directory.Exists(Path.Combine(folder, "t.exe")))
    End Sub

    <Fact> Public Sub AWrongPasswordIsRefusedAndCancelCloses()
        Dim program As String = MakeProgram("w.txt", "rbnRijndael", WriteFile(Path.Combine(folder, "data"), 1000))
        Using run As Process = RunProgram(program, "wrong")
            Click(WaitWindow("^Password$"), 10, 10)
            XDo("key Return")
            Assert.False(IO.File.Exists(Path.Combine(folder, "w.txt")))
            Click(WaitWindow("Self Decrypting File"), 116, 47)
            XDo("key Escape")
            Assert.True(run.WaitForExit(30000))
        End Using
        Assert.False(IO.File.Exists(Path.Combine(folder, "w.txt")))
    End Sub

End Class
