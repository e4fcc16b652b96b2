Imports System.Diagnostics
Imports Microsoft.Win32
Imports TormeRix.FileBarricader2004

''' <summary>
''' Starts the programs as a user does and answers the dialogs they open.
''' </summary>
Friend Module Ui

    Friend ReadOnly Programs As String = AppDomain.CurrentDomain.BaseDirectory

    Friend Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath, "fbtest-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Friend Function WriteFile(ByVal file As String, ByVal size As Integer) As Byte()
        Dim data(size - 1) As Byte
        Dim random As New Random(size)
        random.NextBytes(data)
        IO.File.WriteAllBytes(file, data)
        Return data
    End Function

    ''' <summary>
    ''' frmMain as Main creates it for the action and paths (Nothing: the Files key), with no
    ''' saved settings, shown so that its Load runs.
    ''' </summary>
    Friend Function StartWizard(ByVal act As String, ByVal ParamArray paths() As String) As frmMain
        Registry.CurrentUser.DeleteSubKeyTree(AppRegKey & "\Settings", False)
        action = act
        arguments = paths
        tempDecrypt = False
        cancel = False
        overwriteAll = False
        overwriteNone = False
        running = False
        canLoad = False
        fileName = ""
        Dim wizard As New frmMain
        wizard.Show()
        Application.DoEvents()
        Return wizard
    End Function

    ''' <summary>
    ''' Next on each page, with the password typed twice on the security page, then Finish.
    ''' </summary>
    Friend Sub Finish(ByVal wizard As frmMain, Optional ByVal password As String = "secret")
        wizard.btnFilesNext.PerformClick()
        If action = "delete" Then
            wizard.btnDeleteNext.PerformClick()
        Else
            wizard.txtPassword.Text = password
            wizard.txtPasswordConfirm.Text = password
            wizard.btnSecurityNext.PerformClick()
        End If
        wizard.btnProgressFinish.PerformClick()
    End Sub

    Friend Function Actions(ByVal wizard As frmMain) As String
        Dim lines As New Text.StringBuilder
        For Each item As ListViewItem In wizard.lvwStatus.Items
            lines.AppendLine(item.Text & " " & item.SubItems(1).Text)
        Next
        Return lines.ToString
    End Function

    ''' <summary>
    ''' Clicks, in turn, the button with each caption on the next dialog that shows one, and
    ''' notes each dialog's title in the list returned.
    ''' </summary>
    Friend Function Answer(ByVal ParamArray captions() As String) As List(Of String)
        Dim titles As New List(Of String)
        Dim pending As New Queue(Of String)(captions)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       Dim button As Button = FindButton(dialog, pending.Peek)
                                       If TypeOf dialog Is frmMain OrElse button Is Nothing Then Continue For
                                       titles.Add(dialog.Text)
                                       pending.Dequeue()
                                       If pending.Count = 0 Then timer.Stop()
                                       button.PerformClick()
                                       Exit For
                                   Next
                               End Sub
        timer.Start()
        Return titles
    End Function

    Private Function FindButton(ByVal parent As Control, ByVal caption As String) As Button
        For Each child As Control In parent.Controls
            If TypeOf child Is Button AndAlso child.Text.Replace("&", "") = caption Then Return CType(child, Button)
            Dim found As Button = FindButton(child, caption)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Friend Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim deadline As Date = Now.AddSeconds(60)
        Do Until condition() OrElse Now > deadline
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Assert.True(condition(), "timed out")
    End Sub

    ''' <summary>
    ''' Starts one of the programs in bin/ with mono, as the README does.
    ''' </summary>
    Friend Function StartProgram(ByVal program As String, ByVal args As String) As Process
        Dim info As New ProcessStartInfo("mono", """" & program & """ " & args)
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' xdotool: a command on the display the tests run on; returns what it prints.
    ''' </summary>
    Friend Function XDo(ByVal args As String) As String
        Dim info As New ProcessStartInfo("xdotool", args)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Using tool As Process = Process.Start(info)
            Dim output As String = tool.StandardOutput.ReadToEnd
            tool.WaitForExit()
            Return output.Trim
        End Using
    End Function

    ''' <summary>
    ''' Waits for a window whose title matches and returns its id.
    ''' </summary>
    Friend Function WaitWindow(ByVal title As String) As String
        Dim window As String = ""
        WaitFor(Function()
                    window = XDo("search --onlyvisible --name """ & title & """").Split(CChar(vbLf))(0)
                    Return window <> ""
                End Function)
        Return window
    End Function

    ''' <summary>
    ''' Clicks into a window at x, y: there is no window manager, so the pointer gives the
    ''' keyboard focus to what xdotool types next.
    ''' </summary>
    Friend Sub Click(ByVal window As String, ByVal x As Integer, ByVal y As Integer)
        XDo("mousemove --window " & window & " " & x & " " & y & " click 1")
    End Sub

End Module

''' <summary>
''' Tests that work in a folder of their own, removed afterwards.
''' </summary>
Public MustInherit Class FolderTests
    Implements IDisposable

    Protected ReadOnly folder As String = NewFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Sub

End Class
