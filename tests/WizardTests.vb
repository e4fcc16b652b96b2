Imports System.Text
Imports Microsoft.Win32
Imports TormeRix.FileBarricader2004

''' <summary>
''' FileBarricader 2004's wizard (001), through frmMain as Main creates it.
''' </summary>
Public Class WizardTests
    Inherits FolderTests

    Private Function Header(ByVal fbx As String) As String
        ' Reads the fixed 116-byte header at the start of an .fbx as ASCII text, so that
        ' Substring(112) gives its last four characters, which the round-trip test compares with
        ' the code paired with each algorithm and strength.
        Dim bytes(115) As Byte
        Using stream As New FileStream(fbx, FileMode.Open, FileAccess.Read)
            stream.Read(bytes, 0, 116)
        End Using
        Return Encoding.ASCII.GetString(bytes)
    End Function

    ''' <summary>
    ''' Encrypts one file with the algorithm and strength buttons named, keeping the original.
    ''' </summary>
    Private Function Encrypt(ByVal file As String, Optional ByVal algorithm As String = "rbnRijndael", Optional ByVal strength As String = "rbn256Bit") As frmMain
        ' Takes the radio button names as strings so the round-trip table can drive it, and finds
        ' each one anywhere in the form with Controls.Find(…, True); a name that matches nothing
        ' throws on (0). Unchecking chkSecurityDelete leaves the source file next to its new .fbx,
        ' and the form comes back closed, for callers that only need the encrypted file.
        Dim wizard As frmMain = StartWizard("encrypt", file)
        CType(wizard.Controls.Find(algorithm, True)(0), RadioButton).Checked = True
        CType(wizard.Controls.Find(strength, True)(0), RadioButton).Checked = True
        wizard.chkSecurityDelete.Checked = False
        Finish(wizard)
        wizard.Close()
        Return wizard
    End Function

    <Fact> Public Sub LoadFilesListsTheEntriesAndCountsWhatIsChecked()
        ' Two visible files, 10 + 300 = 310 bytes, under two folders (the top folder and "sub"),
        ' so the counts below read 2, 2 and 310.
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        WriteFile(Path.Combine(folder, "a.txt"), 10)
        WriteFile(Path.Combine(folder, "sub", "b.bin"), 300)
        WriteFile(Path.Combine(folder, ".hidden"), 5)
        Dim wizard As frmMain = StartWizard("encrypt", folder)
        Dim top As TreeNode = wizard.tvwFiles.Nodes(0)
        Assert.Equal(folder, top.Text)
        Assert.IsType(Of DirectoryInfo)(top.Tag)
        ' Folders are listed before files, so "sub" comes first even though "a.txt" sorts earlier
        ' by name.
        Assert.Equal({"sub", "a.txt"}, top.Nodes.Cast(Of TreeNode).Select(Function(node) node.Text))
        Assert.IsType(Of FileInfo)(top.Nodes(1).Tag)
        Assert.Equal(2, totalFiles)
        Assert.Equal(2, totalDirectories)
        Assert.Equal(310L, allFilesLength)
        Assert.Equal("2 file(s) and 2 folder(s) selected, 310 bytes.", wizard.lblFilesStatus.Text)
        Assert.StartsWith("File system: ", wizard.lblFileSystem.Text)
        Assert.True(wizard.btnFilesNext.Enabled)
        ' Hidden files count only with the box checked.
        wizard.chkIncludeHiddenSystemFiles.Checked = True
        ' Adding the 5-byte ".hidden" raises the totals to 3 files and 310 + 5 = 315 bytes.
        Assert.Equal(3, totalFiles)
        Assert.Equal(315L, allFilesLength)
        ' Unchecking a folder unchecks its contents, and then there is nothing to process.
        wizard.tvwFiles.Nodes(0).Checked = False
        Assert.Equal(0, totalFiles + totalDirectories)
        Assert.False(wizard.btnFilesNext.Enabled)
        ' Selecting an entry shows its information; the Delete key removes a top-level entry.
        wizard.tvwFiles.SelectedNode = wizard.tvwFiles.Nodes(0)
        Assert.Contains("Location: " & folder, wizard.lblFileInformation.Text)
        ' OnKeyUp is protected, so it is invoked through reflection on the tree view to act as a
        ' real Delete key press.
        GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(wizard.tvwFiles, New Object() {New KeyEventArgs(Keys.Delete)})
        Assert.Empty(wizard.tvwFiles.Nodes)
        ' Removing the only top-level entry also clears the matching slot in arguments.
        Assert.Null(arguments(0))
        wizard.Close()
    End Sub

    <Fact> Public Sub ADecryptReadsTheFilesKeyAndListsOnlyFbxFiles()
        Dim fbx As String = Path.Combine(folder, "a.txt.fbx")
        Dim plain As String = Path.Combine(folder, "b.txt")
        WriteFile(fbx, 200)
        WriteFile(plain, 20)
        ' Each value name under the Files key is a path for the wizard to open; the values
        ' themselves are empty.
        Dim files As RegistryKey = Registry.CurrentUser.CreateSubKey(AppRegKey & "\Files")
        files.SetValue(fbx, "")
        files.SetValue(plain, "")
        files.Close()
        Dim wizard As frmMain = StartWizard("decrypt", Nothing)
        ' Both registry entries reach arguments, but only the .fbx one becomes a tree node in
        ' decrypt mode.
        Assert.Equal(2, arguments.Length)
        Assert.Equal({fbx}, wizard.tvwFiles.Nodes.Cast(Of TreeNode).Select(Function(node) node.Text))
        Assert.False(wizard.grpAlgorithm.Enabled)
        wizard.Close()
        ' Closing the wizard is expected to remove the Files key, so a later start does not pick
        ' up the same list again.
        Assert.Null(Registry.CurrentUser.OpenSubKey(AppRegKey & "\Files"))
    End Sub

    <Fact> Public Sub NextPreviousAndCancelWalkThePages()
        Dim file As String = Path.Combine(folder, "a.txt")
        WriteFile(file, 10)
        Dim wizard As frmMain = StartWizard("encrypt", file)
        Assert.Equal(1, currentStep)
        Assert.Equal("Select the files to encrypt...", bannerText)
        wizard.btnFilesNext.PerformClick()
        Assert.True(wizard.grpSecurity.Visible)
        Assert.False(wizard.grpFiles.Visible)
        Assert.Equal(2, currentStep)
        ' Next waits for the same password in both boxes.
        Assert.False(wizard.btnSecurityNext.Enabled)
        wizard.txtPassword.Text = "x"
        Assert.False(wizard.btnSecurityNext.Enabled)
        wizard.txtPasswordConfirm.Text = "x"
        Assert.True(wizard.btnSecurityNext.Enabled)
        wizard.btnSecurityNext.PerformClick()
        Assert.True(wizard.grpProgress.Visible)
        Assert.Equal("Click 'Finish' to start encryption...", bannerText)
        wizard.btnProgressPrevious.PerformClick()
        Assert.True(wizard.grpSecurity.Visible)
        wizard.btnSecurityPrevious.PerformClick()
        Assert.True(wizard.grpFiles.Visible AndAlso Not wizard.grpSecurity.Visible)
        Assert.Equal(1, currentStep)
        ' The reply is queued before the click, and the titles returned show that exactly one
        ' prompt was raised, titled "Cancel".
        Dim titles As List(Of String) = Answer("Yes")
        wizard.btnFilesCancel.PerformClick()
        Assert.Equal({"Cancel"}, titles)
        Assert.True(wizard.IsDisposed)

        ' A delete's second page is the delete options; its Cancel answered No stays.
        wizard = StartWizard("delete", file)
        wizard.btnFilesNext.PerformClick()
        Assert.True(wizard.grpDelete.Visible)
        Assert.Equal("Select security options for deletion...", bannerText)
        wizard.btnDeleteNext.PerformClick()
        Assert.True(wizard.grpProgress.Visible)
        wizard.btnProgressPrevious.PerformClick()
        Assert.True(wizard.grpDelete.Visible)
        ' Answering No to the cancel prompt keeps the wizard open; only the later Yes disposes it.
        Answer("No")
        wizard.btnDeleteCancel.PerformClick()
        Assert.False(wizard.IsDisposed)
        Answer("Yes")
        wizard.btnDeleteCancel.PerformClick()
        Assert.True(wizard.IsDisposed)
    End Sub

    <Fact> Public Sub EachAlgorithmOffersOnlyTheKeySizesItTakes()
        Dim file As String = Path.Combine(folder, "a.txt")
        WriteFile(file, 10)
        Dim wizard As frmMain = StartWizard("encrypt", file)
        Dim offered As Func(Of Boolean()) = Function() {wizard.rbn64Bit.Enabled, wizard.rbn128Bit.Enabled, wizard.rbn192Bit.Enabled, wizard.rbn256Bit.Enabled}
        ' Rijndael is the default, with its strongest key; the first start has a 32 KB buffer.
        Assert.Equal({False, True, True, True}, offered())
        Assert.Equal("0304", cryptUsed & strengthUsed)
        ' The key length in bytes is the strength divided by eight: 256 bits give 32 bytes, 128
        ' give 16 and 64 give 8.
        Assert.Equal(32, key.Length)
        Assert.Equal("32", wizard.cmbSecurityBufferSize.SelectedItem)
        wizard.rbnTripleDES.Checked = True
        Assert.Equal({False, True, True, False}, offered())
        ' TripleDES has no 256-bit key, so switching to it moves the strength to its own largest
        ' size, 192 bits, which is code 03.
        Assert.Equal("0403", cryptUsed & strengthUsed)
        wizard.rbn128Bit.Checked = True
        Assert.Equal(16, key.Length)
        wizard.rbnRC2.Checked = True
        Assert.Equal({True, True, False, False}, offered())
        ' RC2 tops out at 128 bits (02), and DES has only 64 bits (01), as the next two steps
        ' show.
        Assert.Equal("0202", cryptUsed & strengthUsed)
        wizard.rbnDES.Checked = True
        Assert.Equal({True, False, False, False}, offered())
        Assert.Equal("0101", cryptUsed & strengthUsed)
        Assert.Equal(8, key.Length)
        wizard.Close()
    End Sub

    <Fact> Public Sub EachAlgorithmAndStrengthEncryptsAndDecryptsBack()
        ' Each entry pairs an algorithm button and a strength button with the four characters
        ' expected at the end of the .fbx header; it covers every key size each algorithm offers.
        Dim combinations() As String = {"rbnDES rbn64Bit 0101", "rbnRC2 rbn64Bit 0201", "rbnRC2 rbn128Bit 0202", _
            "rbnRijndael rbn128Bit 0302", "rbnRijndael rbn192Bit 0303", "rbnRijndael rbn256Bit 0304", _
            "rbnTripleDES rbn128Bit 0402", "rbnTripleDES rbn192Bit 0403"}
        For Each combination As String In combinations
            Dim parts() As String = combination.Split(" "c)
            Dim file As String = Path.Combine(folder, parts(2) & ".bin")
            ' 70001 bytes is not a whole number of cipher blocks, and with a 32 KB buffer it takes
            ' two full 32768-byte reads plus a last one of 4465 bytes.
            Dim data() As Byte = WriteFile(file, 70001)
            Encrypt(file, parts(0), parts(1))
            Assert.Equal(parts(2), Header(file & ".fbx").Substring(112))
            ' The source is deleted before decrypting so that the file read back later can only be
            ' the decrypted output.
            IO.File.Delete(file)
            Dim wizard As frmMain = StartWizard("decrypt", file & ".fbx")
            ' A decrypt reads the algorithm and strength from the file, so the strength choices
            ' are disabled.
            Assert.False(wizard.grpStrength.Enabled)
            wizard.chkSecurityDelete.Checked = False
            Finish(wizard)
            Assert.Equal(wizard.pgbFiles.Maximum, wizard.pgbFiles.Value)
            wizard.Close()
            Assert.Equal(data, IO.File.ReadAllBytes(file))
        Next
    End Sub

    <Fact> Public Sub EncryptingAFolderOverwritesAndDeletesTheOriginalsWhenAsked()
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        Dim first As String = Path.Combine(folder, "sub", "a.txt")
        WriteFile(first, 5000)
        WriteFile(Path.Combine(folder, "b.txt"), 100)
        ' The read-only file is expected to be deleted as well, with
        ' chkSecurityResetFileAttributes checked.
        IO.File.SetAttributes(first, FileAttributes.ReadOnly)
        Dim wizard As frmMain = StartWizard("encrypt", folder)
        wizard.rbnSecurity2Pass.Checked = True
        wizard.chkSecurityResetFileAttributes.Checked = True
        Finish(wizard)
        Assert.Equal({Path.Combine(folder, "b.txt.fbx")}, Directory.GetFiles(folder))
        Assert.Equal({first & ".fbx"}, Directory.GetFiles(Path.Combine(folder, "sub")))
        Dim log As String = Actions(wizard)
        ' Splitting on the message and subtracting one counts how often it appears: two passes
        ' write it twice, which splits the log into three pieces.
        Assert.Equal(2, log.Split(New String() {"Overwriting a.txt: Done!"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Deleting file a.txt: Done!", log)
        Assert.Equal(wizard.pgbFiles.Maximum, wizard.pgbFiles.Value)
        wizard.Close()
    End Sub

    <Fact> Public Sub AnExistingFbxIsReplacedOnlyAsTheUserAnswers()
        ' Each of the three files already has an .fbx holding only "old", so each one raises an
        ' overwrite question.
        Dim files(2) As String
        For index As Integer = 0 To 2
            files(index) = Path.Combine(folder, index & ".txt")
            WriteFile(files(index), 50)
            IO.File.WriteAllText(files(index) & ".fbx", "old")
        Next
        ' No keeps the first, Yes replaces the second, None keeps it and every later one.
        Dim titles As List(Of String) = Answer("No", "Yes", "None")
        Dim wizard As frmMain = StartWizard("encrypt", files)
        wizard.chkSecurityDelete.Checked = False
        Finish(wizard)
        wizard.Close()
        Assert.Equal({"Overwrite", "Overwrite", "Overwrite"}, titles)
        ' Any .fbx whose text is no longer "old" was replaced, whatever it now holds.
        Assert.Equal({"old", "new", "old"}, files.Select(Function(file) If(IO.File.ReadAllText(file & ".fbx") = "old", "old", "new")))
        ' All replaces every one without asking again.
        titles = Answer("All")
        wizard = StartWizard("encrypt", files(0), files(2))
        wizard.chkSecurityDelete.Checked = False
        Finish(wizard)
        wizard.Close()
        Assert.Single(titles)
        ' The replaced .fbx is the 116-byte header plus the 50 bytes of data rounded up to whole
        ' cipher blocks, 64 bytes; the kept 3-byte "old" file would be much shorter.
        Assert.Equal(116 + 64, New FileInfo(files(2) & ".fbx").Length)
    End Sub

    <Fact> Public Sub AWrongPasswordOrADamagedFileIsReportedAndWritesNothing()
        Dim file As String = Path.Combine(folder, "a.txt")
        WriteFile(file, 1000)
        Encrypt(file)
        IO.File.Delete(file)
        Dim wizard As frmMain = StartWizard("decrypt", file & ".fbx")
        ' With the wrong password the log reports the error, and no plaintext file is created, as
        ' the next asserts check.
        Finish(wizard, "wrong")
        Assert.Contains("Incorrect password supplied!", Actions(wizard))
        wizard.Close()
        Assert.False(IO.File.Exists(file))
        Assert.True(IO.File.Exists(file & ".fbx"))
        ' A .fbx cut short fails on its last block: the error is reported, the partial plaintext
        ' is removed and the .fbx is closed again.
        Using fbx As New FileStream(file & ".fbx", FileMode.Open)
            ' Dropping one byte leaves the ciphertext short of a whole block, so the password
            ' check still passes and only the final block fails.
            fbx.SetLength(fbx.Length - 1)
        End Using
        wizard = StartWizard("decrypt", file & ".fbx")
        wizard.chkSecurityDelete.Checked = False
        Finish(wizard)
        Assert.Contains("Decrypting a.txt.fbx with Rijndael (AES): An error has occurred!", Actions(wizard))
        Assert.Equal("Close", wizard.btnProgressFinish.Text)
        wizard.Close()
        Assert.Equal({file & ".fbx"}, Directory.GetFiles(folder))
        ' Opening with FileShare.None throws if the wizard still holds a handle on the .fbx, so
        ' getting through this empty Using shows the file was released.
        Using unshared As New FileStream(file & ".fbx", FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
    End Sub

    <Fact> Public Sub AnOutputThatCannotBeCreatedKeepsTheOriginal()
        Dim file As String = Path.Combine(folder, "a.txt")
        WriteFile(file, 1000)
        ' A folder with the output's name stops the .fbx from being created as a file.
        Directory.CreateDirectory(file & ".fbx")
        Dim wizard As frmMain = StartWizard("encrypt", file)
        Finish(wizard)
        Dim log As String = Actions(wizard)
        Assert.Contains("Unable to create output file!", log)
        Assert.Contains("Encryption unsuccessful. Skipping deletion.", log)
        wizard.Close()
        ' The failed encryption skips the delete step, so the source must still be there.
        Assert.True(IO.File.Exists(file))
    End Sub

    <Fact> Public Sub DeleteOverwritesAndRemovesFilesAndEmptyFolders()
        ' The target folder is deleted along with its contents, so the test folder is expected to
        ' end up empty.
        Dim target As String = Path.Combine(folder, "target")
        Directory.CreateDirectory(Path.Combine(target, "sub"))
        WriteFile(Path.Combine(target, "sub", "x.bin"), 40000)
        WriteFile(Path.Combine(target, "y.txt"), 10)
        Dim wizard As frmMain = StartWizard("delete", target)
        wizard.rbnDelete1Pass.Checked = True
        Finish(wizard)
        Dim log As String = Actions(wizard)
        Assert.Contains("Overwriting x.bin: Done!", log)
        Assert.Contains("Deleting file x.bin: Done!", log)
        Assert.Contains("Deleting folder sub: Done!", log)
        Assert.Equal(wizard.pgbFiles.Maximum, wizard.pgbFiles.Value)
        wizard.Close()
        Assert.Empty(Directory.GetFileSystemEntries(folder))
    End Sub

    <Fact> Public Sub TempDecryptOpensACopyThenOverwritesAndDeletesIt()
        ' A unique name keeps the decrypted copy in the shared temp folder from clashing with any
        ' file already there.
        Dim name As String = Guid.NewGuid.ToString("N") & ".txt"
        Dim file As String = Path.Combine(folder, name)
        WriteFile(file, 3000)
        Encrypt(file)
        IO.File.Delete(file)
        Dim wizard As frmMain = StartWizard("decrypt", file & ".fbx")
        ' Set after StartWizard and before Finish, so this run decrypts into the temp folder
        ' rather than beside the .fbx.
        tempDecrypt = True
        Finish(wizard)
        Dim log As String = Actions(wizard)
        Assert.Contains("Decrypting " & name & ".fbx with Rijndael (AES): Done!", log)
        Assert.Contains("Deleting file " & name & ": Done!", log)
        wizard.Close()
        ' The temp copy is overwritten and deleted after it is opened, while the .fbx stays in
        ' place.
        Assert.False(IO.File.Exists(Path.Combine(Path.GetTempPath, name)))
        Assert.True(IO.File.Exists(file & ".fbx"))
        ' A copy that can't be written in the temp folder leaves the .fbx as it was.
        Dim fbx() As Byte = IO.File.ReadAllBytes(file & ".fbx")
        ' A folder with the copy's name in the temp folder stops the copy from being written
        ' there.
        Directory.CreateDirectory(Path.Combine(Path.GetTempPath, name))
        Try
            wizard = StartWizard("decrypt", file & ".fbx")
            tempDecrypt = True
            Finish(wizard)
            Assert.Contains("Unable to create output file!", Actions(wizard))
            wizard.Close()
        Finally
            ' Removes the blocking folder even if an assert fails, so other tests can use that
            ' temp path.
            Directory.Delete(Path.Combine(Path.GetTempPath, name))
        End Try
        Assert.Equal(fbx, IO.File.ReadAllBytes(file & ".fbx"))
    End Sub

    <Fact> Public Sub CancelWhileRunningStopsAfterTheCurrentBlock()
        Dim file As String = Path.Combine(folder, "big.bin")
        ' 8,000,000 bytes with a 4 KB buffer is 1954 blocks (1953 full ones and a partial one), so
        ' the run lasts long enough for the timer to cancel it partway.
        Dim data() As Byte = WriteFile(file, 8000000)
        Dim wizard As frmMain = StartWizard("encrypt", file)
        wizard.cmbSecurityBufferSize.SelectedItem = "4"
        ' Cancel once the encryption is under way: its file bar has moved.
        Dim cancelling As New Timer With {.Interval = 10}
        AddHandler cancelling.Tick, Sub()
                                        ' Polls every 10 ms and waits until the file progress bar
                                        ' has moved, so that Cancel arrives while the file is
                                        ' being encrypted rather than before it starts.
                                        If wizard.pgbFile.Value = 0 Then Exit Sub
                                        cancelling.Stop()
                                        Answer("Yes")
                                        wizard.btnProgressCancel.PerformClick()
                                    End Sub
        cancelling.Start()
        Finish(wizard)
        Assert.Contains("Encrypting big.bin with Rijndael (AES): Cancelled!", Actions(wizard))
        wizard.Close()
        ' A cancelled encryption leaves no .fbx behind, and the source is unchanged byte for byte.
        Assert.Equal({file}, Directory.GetFiles(folder))
        Assert.Equal(data, IO.File.ReadAllBytes(file))
    End Sub

    <Fact> Public Sub StringEncryptionGivesBackEveryCharacter()
        ' Accented Latin letters and CJK characters check that text round-trips through each
        ' cipher and Base64 without losing any character.
        Dim text As String = "Grüße, 世界"
        Assert.Equal(text, DecryptDESFromBase64String(EncryptDESToBase64String(text, "pw"), "pw"))
        Assert.Equal(text, DecryptRC2FromBase64String(EncryptRC2ToBase64String(text, "pw"), "pw"))
        Assert.Equal(text, DecryptRijndaelFromBase64String(EncryptRijndaelToBase64String(text, "pw"), "pw"))
        Assert.Equal(text, DecryptTripleDESFromBase64String(EncryptTripleDESToBase64String(text, "pw"), "pw"))
    End Sub

    <Fact> Public Sub SettingsComeBackOnTheNextStart()
        Dim file As String = Path.Combine(folder, "a.txt")
        WriteFile(file, 10)
        Dim wizard As frmMain = StartWizard("encrypt", file)
        wizard.rbnTripleDES.Checked = True
        wizard.cmbSecurityBufferSize.SelectedItem = "256"
        wizard.chkIncludeHiddenSystemFiles.Checked = True
        wizard.Close()
        ' A fresh form has to restore the saved choices on its own, since this instance never went
        ' through StartWizard.
        wizard = New frmMain
        wizard.Show()
        Assert.True(wizard.rbnTripleDES.Checked)
        ' TripleDES comes back with its largest key, 192 bits.
        Assert.True(wizard.rbn192Bit.Checked)
        ' The buffer size set on the security page shows up on the delete page, so both combo
        ' boxes share one saved value.
        Assert.Equal("256", wizard.cmbDeleteBufferSize.SelectedItem)
        Assert.True(wizard.chkIncludeHiddenSystemFiles.Checked)
        wizard.Close()
    End Sub

    <Fact> Public Sub AboutAndHelpOpenTheirDialogs()
        Dim wizard As frmMain = StartWizard("encrypt")
        ' About shows its version number in full, within its label, and closes on OK.
        Dim product As Label = Nothing
        Dim needed As Integer
        ' The About dialog is found by a timer that polls Application.OpenForms; the tick reads
        ' the label, measures it and presses OK so that PerformClick can return.
        Dim reading As New Timer With {.Interval = 100}
        AddHandler reading.Tick, Sub()
                                     Dim about As frmAbout = Application.OpenForms.OfType(Of frmAbout).FirstOrDefault
                                     If about Is Nothing Then Exit Sub
                                     reading.Stop()
                                     product = about.lblProduct
                                     ' Measuring with the label's width and WordBreak gives the
                                     ' height the wrapped text needs, which must fit within the
                                     ' label's own height.
                                     needed = TextRenderer.MeasureText(product.Text, product.Font, New Drawing.Size(product.Width, 0), TextFormatFlags.WordBreak).Height
                                     about.btnOK.PerformClick()
                                 End Sub
        reading.Start()
        wizard.btnAbout.PerformClick()
        Assert.Matches("^FileBarricader 2004\r\nVersion \d+(\.\d+)+$", product.Text)
        Assert.InRange(needed, 1, product.Height)
        ' This host hands no document to a viewer, so Help says it is unavailable.
        Dim titles As List(Of String) = Answer("OK")
        wizard.btnHelp.PerformClick()
        Assert.Equal({"Error"}, titles)
        wizard.Close()
    End Sub

End Class
