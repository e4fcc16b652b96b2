Imports System.ComponentModel
Imports System.Security.Cryptography
Imports System.IO
Imports TormeRix.FileBarricader2004.modAPI
Imports TormeRix.FileBarricader2004.modVars
Imports TormeRix.FileBarricader2004.modCrypto

Partial Public Class frmMain

#Region " Overwrite Procedures "

#Region " File Overwriting "

    ''' <summary>
    ''' Overwrites the whole file at fileName in place with random bytes, one buffer-sized block at
    ''' a time. It sets success to True only when every byte has been written and the stream closed.
    ''' Each call is one pass, so callers run it once, twice or three times and check success before
    ''' deleting. After every block it updates the per-file and overall progress bars and labels
    ''' through the shared counters totalBytesWritten, allBytesWritten and allFilesLength.
    ''' </summary>
    Private Sub OverwriteFile()
        success = False
        fileStartTime = Now
        Dim shortName As String
        ' A new random generator is created for each pass and kept in the shared field used by the
        ' loop below.
        randomNumberGenerator = RandomNumberGenerator.Create()
        Dim fileHandle As IntPtr
        Dim fileInformation As FileInfo
        fileInformation = New FileInfo(fileName)
        ' Only the bare name is kept, for the status messages; the FileInfo is dropped at once.
        shortName = fileInformation.Name
        fileInformation = Nothing
        AddAction("Overwriting " & shortName & ":", ActionType.Info, fileName)
        ' The file is opened through the Win32 CreateFile with write-through, so each write goes
        ' to the disk rather than staying in the system cache. OPEN_EXISTING makes a missing file
        ' fail here instead of creating an empty one.
        fileHandle = CreateFile(fileName, FileAccessA.GENERIC_WRITE, FileSharing.ReadWrite, 0, CreationDisposition.OPEN_EXISTING, FlagsAndAttributes.FILE_FLAG_WRITE_THROUGH, 0)
        ' CreateFile reports failure as INVALID_HANDLE_VALUE (-1), which this test catches along
        ' with a zero handle.
        If fileHandle.ToInt32 < 1 Then
            UpdateAction("The file could not be opened for overwriting!", ActionType.Error)
            Exit Sub
        End If
        Try
            ' Wrapping the raw handle in a FileStream provides the managed Write and Flush used in
            ' the loop. The handle itself is still released separately with CloseHandle.
            outStream = New FileStream(fileHandle, FileAccess.ReadWrite)
        Catch fileError As Exception
            UpdateAction("Overwriting " & shortName & ":", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("The file could not be opened for overwriting! " & fileError.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try
        ' The length is read from the open stream, so the loop covers exactly the bytes the file
        ' holds now.
        totalFileLength = outStream.Length
        totalBytesWritten = 0
        ' The shared buffer is sized from cmbDeleteBufferSize, which is given in KB: 64 gives
        ' 65,536 bytes, upper bound 65,535. The last block of an earlier file may have left it
        ' shorter.
        If storage.Length - 1 <> (Convert.ToInt32(cmbDeleteBufferSize.SelectedItem) * 1024) - 1 Then
            ReDim storage(Convert.ToInt32(cmbDeleteBufferSize.SelectedItem) * 1024 - 1)
        End If
        ' ProgressBar.Maximum is an Int32, so files longer than Int32.MaxValue bytes are tracked
        ' in KB. The same scale is used when setting Value below.
        If totalFileLength > Int32.MaxValue Then
            pgbFile.Maximum = Convert.ToInt32(totalFileLength / 1024)
        Else
            pgbFile.Maximum = Convert.ToInt32(totalFileLength)
        End If
        While totalBytesWritten < totalFileLength
            ' The last block is cut to exactly the bytes left, so the write never extends the
            ' file. For a 100,000-byte file and a 65,536-byte buffer, the first block writes
            ' 65,536 bytes. The second finds 34,464 left, so storage becomes 34,464 bytes.
            If totalFileLength - totalBytesWritten < storage.Length Then
                ReDim storage(Convert.ToInt32(totalFileLength - totalBytesWritten - 1))
            End If
            ' Fresh random bytes are drawn for every block, so blocks within a pass do not repeat
            ' one buffer's content.
            randomNumberGenerator.GetNonZeroBytes(storage)
            ' Flushing each block makes a failed write show here, not in the Close below.
            Try
                outStream.Write(storage, 0, storage.Length)
                outStream.Flush()
            Catch fileError As Exception
                Try
                    outStream.Close()
                Catch
                End Try
                CloseHandle(fileHandle)
                UpdateAction("Overwriting " & shortName & ":", ActionType.Error)
                fileEndTime = Now
                UpdateStatus("The file could not be overwritten! " & fileError.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
                Exit Sub
            End Try
            totalBytesWritten += storage.Length
            ' Once cancel is set, the overall counter stops growing. The total bar and overall
            ' label then freeze while the current pass runs on.
            If Not cancel Then
                allBytesWritten += storage.Length
            End If
            If totalFileLength > Int32.MaxValue Then
                pgbFile.Value = Convert.ToInt32(totalBytesWritten / 1024)
            Else
                pgbFile.Value = Convert.ToInt32(totalBytesWritten)
            End If
            If allFilesLength > Int32.MaxValue Then
                pgbFiles.Value = Convert.ToInt32(allBytesWritten / 1024)
            Else
                pgbFiles.Value = Convert.ToInt32(allBytesWritten)
            End If
            fileEndTime = Now
            ' The per-file rate is KB written divided by the seconds since fileStartTime, rounded
            ' to two places. A zero result is raised to 1 so the time-left division below has a
            ' non-zero divisor.
            kiloBytesPerSecond = Math.Round((totalBytesWritten / 1024) / fileEndTime.Subtract(fileStartTime).TotalSeconds, 2)
            If kiloBytesPerSecond = 0 Then
                kiloBytesPerSecond = 1
            End If
            ' Time left is remaining KB over the current rate: 2,048 KB left at 512 KB/s gives 4
            ' seconds, shown as 00:00:04.
            timeLeft = TimeSpan.FromSeconds(Math.Round(((totalFileLength - totalBytesWritten) / 1024) / kiloBytesPerSecond))
            ' The unit follows the file size: up to 1,024 bytes the label shows bytes, up to 1,024
            ' KB it shows KB, then MB, then GB. A 5,000,000-byte file is 4,882.8 KB, which is over
            ' 1,024, so it takes the MB branch and shows 4.77 MB. Above 1,024 GB no branch matches
            ' and the label keeps its last text. The time is cut to its first eight characters,
            ' which are hh:mm:ss for spans under a day.
            If totalFileLength <= 1024 Then
                lblFileProgress.Text = "Overwriting " & shortName & ". " & totalBytesWritten & " of " & totalFileLength & " bytes done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf (totalFileLength / 1024) <= 1024 Then
                lblFileProgress.Text = "Overwriting " & shortName & ". " & (totalBytesWritten / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024).ToString("#,##0.00") & " KB done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf (totalFileLength / 1024 / 1024) <= 1024 Then
                lblFileProgress.Text = "Overwriting " & shortName & ". " & (totalBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024).ToString("#,##0.00") & " MB done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf (totalFileLength / 1024 / 1024 / 1024) <= 1024 Then
                lblFileProgress.Text = "Overwriting " & shortName & ". " & (totalBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " GB done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            End If
            If Not cancel Then
                ' The overall rate and time left use allBytesWritten and allFilesLength measured
                ' from processStartTime. They therefore span every file and pass of the run, not
                ' this file alone.
                kiloBytesPerSecond = Math.Round((allBytesWritten / 1024) / fileEndTime.Subtract(processStartTime).TotalSeconds, 2)
                If kiloBytesPerSecond = 0 Then
                    kiloBytesPerSecond = 1
                End If
                timeLeft = TimeSpan.FromSeconds(Math.Round(((allFilesLength - allBytesWritten) / 1024) / kiloBytesPerSecond))
                If allFilesLength <= 1024 Then
                    lblFilesProgress.Text = allBytesWritten & " of " & allFilesLength & " total bytes done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
                ElseIf (allFilesLength / 1024) <= 1024 Then
                    lblFilesProgress.Text = (allBytesWritten / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024).ToString("#,##0.00") & " total KB done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
                ElseIf (allFilesLength / 1024 / 1024) <= 1024 Then
                    lblFilesProgress.Text = (allBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024).ToString("#,##0.00") & " total MB done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
                ElseIf (allFilesLength / 1024 / 1024 / 1024) <= 1024 Then
                    lblFilesProgress.Text = (allBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " total GB done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
                End If
            End If
            ' A cancel stops a pass partway only when deleting plain files. During encryption or
            ' decryption, or while wiping a temporary decrypted copy, the pass runs to the end of
            ' the file. The early exit leaves success False, so callers skip the deletion.
            If cancel AndAlso Not tempDecrypt AndAlso action = "delete" Then
                outStream.Close()
                CloseHandle(fileHandle)
                UpdateAction("Overwriting " & shortName & ":", ActionType.Info)
                fileEndTime = Now
                UpdateStatus("Cancelled! " & fileEndTime.Subtract(fileStartTime).ToString)
                ' The buffer goes back to its configured size before leaving, since the last block
                ' may have shrunk it.
                If storage.Length - 1 <> (Convert.ToInt32(cmbDeleteBufferSize.SelectedItem) * 1024) - 1 Then
                    ReDim storage(Convert.ToInt32(cmbDeleteBufferSize.SelectedItem) * 1024 - 1)
                End If
                Exit Sub
            End If
            ' Pumping messages keeps the form responsive. It is also what lets a click on the
            ' cancel button set cancel while this loop runs.
            Application.DoEvents()
        End While
        ' The last block usually shrinks the buffer, so it is restored before the next pass or
        ' file uses it.
        If storage.Length - 1 <> (Convert.ToInt32(cmbDeleteBufferSize.SelectedItem) * 1024) - 1 Then
            ReDim storage(Convert.ToInt32(cmbDeleteBufferSize.SelectedItem) * 1024 - 1)
        End If
        ' Closing the stream flushes its remaining data before the handle is released with
        ' CloseHandle.
        outStream.Close()
        CloseHandle(fileHandle)
        fileEndTime = Now
        UpdateStatus("Done! " & fileEndTime.Subtract(fileStartTime).ToString)
        success = True
    End Sub

    ''' <summary>
    ''' Renames the file at fileName to random names of the same length, then deletes it, so the
    ''' final directory entry does not carry the original name. fileName follows each successful
    ''' rename, and success is True only if the final delete succeeds.
    ''' </summary>
    Private Sub DeleteFile()
        success = False
        Dim fileInformation As FileInfo
        Dim shortName As String
        Dim randomName As String
        Dim randomNumberGenerator As RandomNumberGenerator
        Dim storage() As Byte
        Dim i As Integer
        Dim maxNumber As Integer
        fileInformation = New FileInfo(fileName)
        shortName = fileInformation.Name
        randomNumberGenerator = randomNumberGenerator.Create
        ' The random input has as many bytes as the name has characters. Its hash, not the bytes
        ' themselves, becomes the new name.
        ReDim storage(fileInformation.Name.Length - 1)
        AddAction("Deleting file " & fileInformation.Name & ":", ActionType.Info, fileName)
        fileInformation = Nothing
        ' NTFS volumes get 26 rename attempts; any other file system gets a single one.
        maxNumber = 26
        Dim volume As String
        volume = GetVolumeFileSystemName(IO.Path.GetPathRoot(fileName))
        If volume.Trim.ToUpper <> "NTFS" Then
            maxNumber = 1
        End If
        For i = 1 To maxNumber
            fileInformation = New FileInfo(fileName)
            '############################################################################################################################################
            'Randomize the filename before deleting it.
            '############################################################################################################################################
            randomNumberGenerator.GetNonZeroBytes(storage)
            ' The random bytes are Base64-encoded and hashed, and then characters Windows forbids
            ' in file names are stripped from the result.
            randomName = HashSHA512ToBase64String(Convert.ToBase64String(storage))
            randomName = randomName.Replace("/", "")
            randomName = randomName.Replace("\", "")
            randomName = randomName.Replace(":", "")
            randomName = randomName.Replace("*", "")
            randomName = randomName.Replace("?", "")
            randomName = randomName.Replace("""", "")
            randomName = randomName.Replace("<", "")
            randomName = randomName.Replace(">", "")
            ' The new name is cut to the current name's length, so the 10-character report.txt
            ' becomes 10 random characters. A shorter result is kept as it is.
            If randomName.Length > fileInformation.Name.Length Then
                randomName = randomName.Substring(0, fileInformation.Name.Length)
            End If
            Try
                ' fileName moves to the new path only after Rename succeeds. A failed rename
                ' therefore leaves the next attempt and the final delete pointing at the name that
                ' still exists.
                Rename(fileName, fileInformation.DirectoryName & "\" & randomName)
                fileName = fileInformation.DirectoryName & "\" & randomName
            Catch
                UpdateAction("Unable to rename " & shortName & "!", ActionType.Warning)
            End Try
            fileInformation = Nothing
        Next i
        fileInformation = New FileInfo(fileName)
        Try
            fileInformation.Delete()
            success = True
        Catch
            UpdateAction("Unable to delete " & shortName & "! Please do so manually.", ActionType.Error)
        End Try
        fileInformation = Nothing
        randomNumberGenerator = Nothing
        UpdateStatus("Done!")
    End Sub

    ''' <summary>
    ''' Applies the same rename-then-delete sequence to a folder, building each new name under the
    ''' folder's parent. DirectoryInfo.Delete without the recursive flag throws on a folder that is
    ''' not empty, so its contents must be gone first. That failure is logged and success stays
    ''' False.
    ''' </summary>
    Private Sub DeleteFolder(ByVal folderName As String)
        success = False
        Dim dirInformation As DirectoryInfo
        Dim randomName As String
        Dim randomNumberGenerator As RandomNumberGenerator
        Dim storage() As Byte
        Dim i As Integer
        Dim maxNumber As Integer
        dirInformation = New DirectoryInfo(folderName)
        randomNumberGenerator = randomNumberGenerator.Create
        ReDim storage(dirInformation.Name.Length - 1)
        AddAction("Deleting folder " & dirInformation.Name & ":", ActionType.Info, folderName)
        dirInformation = Nothing
        maxNumber = 26
        Dim volume As String
        volume = GetVolumeFileSystemName(IO.Path.GetPathRoot(folderName))
        If volume.Trim.ToUpper <> "NTFS" Then
            maxNumber = 1
        End If
        For i = 1 To maxNumber
            dirInformation = New DirectoryInfo(folderName)
            '############################################################################################################################################
            'Randomize the folder name before deleting it.
            '############################################################################################################################################
            randomNumberGenerator.GetNonZeroBytes(storage)
            randomName = HashSHA512ToBase64String(Convert.ToBase64String(storage))
            randomName = randomName.Replace("/", "")
            randomName = randomName.Replace("\", "")
            randomName = randomName.Replace(":", "")
            randomName = randomName.Replace("*", "")
            randomName = randomName.Replace("?", "")
            randomName = randomName.Replace("""", "")
            randomName = randomName.Replace("<", "")
            randomName = randomName.Replace(">", "")
            If randomName.Length > dirInformation.Name.Length Then
                randomName = randomName.Substring(0, dirInformation.Name.Length)
            End If
            Try
                Rename(folderName, dirInformation.Parent.FullName & "\" & randomName)
                folderName = dirInformation.Parent.FullName & "\" & randomName
            Catch fileError As Exception
                ' The warning gives the current path, the attempted target and the exception text.
                UpdateAction("Unable to rename " & folderName & " to " & dirInformation.Parent.FullName & "\" & randomName & "! " & fileError.Message, ActionType.Warning)
            End Try
            dirInformation = Nothing
        Next i
        dirInformation = New DirectoryInfo(folderName)
        Try
            ' Resetting to Archive clears attributes such as read-only before the delete.
            If chkDeleteResetFileAttributes.Checked Then
                dirInformation.Attributes = FileAttributes.Archive
            End If
            dirInformation.Delete()
            success = True
        Catch fileError As Exception
            UpdateAction("Unable to delete folder! " & fileError.Message, ActionType.Error)
        End Try
        dirInformation = Nothing
        randomNumberGenerator = Nothing
        UpdateStatus("Done!")
    End Sub

#End Region

#Region " Folder Overwrite "

    ''' <summary>
    ''' Walks the tree depth-first and deletes child folders before their parent, so a parent can be
    ''' empty by its own turn. DeleteThisFolder carries each node's checked state: an unchecked
    ''' folder is kept, but its checked children are still visited. A folder is deleted only when it
    ''' holds no files and no subfolders, so anything left inside, such as an unchecked file, keeps
    ''' it. An exception shows a message box and ends the walk of that subtree.
    ''' </summary>
    Private Sub DeleteFolders(ByVal node As TreeNode, ByVal DeleteThisFolder As Boolean)
        Try
            Dim index As Integer
            Dim childNode As TreeNode
            Dim dirInfo As DirectoryInfo
            For index = 0 To node.GetNodeCount(False) - 1
                childNode = node.Nodes(index)
                ' Only folder nodes recurse; files were already handled by DeleteFiles.
                If TypeOf childNode.Tag Is DirectoryInfo Then
                    DeleteFolders(childNode, childNode.Checked)
                End If
                If cancel Then Exit For
            Next index
            If Not DeleteThisFolder Then Exit Sub
            dirInfo = CType(node.Tag, DirectoryInfo)
            If chkDeleteResetFileAttributes.Checked Then
                ' The Directory flag is kept while read-only and similar flags are cleared.
                dirInfo.Attributes = FileAttributes.Directory Or FileAttributes.Archive
            End If
            ' The contents are read fresh here, after the children have had their turn.
            If dirInfo.GetFiles.Length = 0 AndAlso dirInfo.GetDirectories.Length = 0 Then
                DeleteFolder(dirInfo.FullName)
            End If
        Catch fileError As Exception
            MessageBox.Show(fileError.Message)
        End Try
    End Sub

#End Region

#End Region

#Region " Form control Procedures "

    ''' <summary>
    ''' Cancel only sets the shared cancel flag, which the running loops check between steps and
    ''' blocks. When nothing is running, the form closes at once. Otherwise the Finish button, now
    ''' captioned Close, is used once the work stops.
    ''' </summary>
    Private Sub btnProgressCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProgressCancel.Click
        If MessageBox.Show("Are you sure you want to cancel?", "Cancel", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            cancel = True
            btnProgressCancel.Enabled = False
            btnProgressFinish.Text = "Close"
            btnProgressPrevious.Enabled = False
            If Not running Then
                Close()
            End If
        End If
    End Sub

    Private Sub btnSecurityNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSecurityNext.Click
        grpFileInformation.Visible = True
        grpProgress.Visible = True
        grpSecurity.Visible = False
        ' action is "encrypt" or "decrypt" on this page, so appending "ion" gives encryption or
        ' decryption.
        SetBanner(3, "Click 'Finish' to start " & action & "ion...")
        AcceptButton = btnProgressFinish
        btnProgressFinish.Focus()
        CancelButton = btnProgressCancel
    End Sub

    Private Sub btnProgressPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProgressPrevious.Click
        grpProgress.Visible = False
        grpFileInformation.Visible = False
        ' Going back returns to the options page that belongs to the current action.
        Select Case action
            Case "encrypt", "decrypt"
                SetBanner(2, "Select security options for " & action & "ion...")
                grpSecurity.Visible = True
                AcceptButton = btnSecurityNext
                btnSecurityNext.Focus()
                CancelButton = btnSecurityCancel
            Case "delete"
                ' "delete" loses its final e before "ion" is added, giving deletion.
                SetBanner(2, "Select security options for " & action.Substring(0, action.Length - 1) & "ion...")
                grpDelete.Visible = True
                AcceptButton = btnDeleteNext
                btnDeleteNext.Focus()
                CancelButton = btnDeleteCancel
        End Select
    End Sub

#End Region

#Region " Encrypt File Procedures "

#Region " Folder Encryption Procedures "

    ''' <summary>
    ''' Encrypts every checked file under the node, recursing into folder nodes. fileName is the
    ''' shared field that GetInformation, the encryption routines, OverwriteFile and DeleteFile all
    ''' act on, so it is set before those calls. After a successful encryption with deletion chosen,
    ''' the file is optionally reset, overwritten by the chosen number of passes and then deleted.
    ''' </summary>
    Private Sub EncryptFiles(ByVal parent As TreeNode)
        If parent Is Nothing Then Exit Sub
        If TypeOf parent.Tag Is FileInfo Then
            fileName = CType(parent.Tag, FileInfo).FullName
        Else
            fileName = CType(parent.Tag, DirectoryInfo).FullName
        End If
        ' A node whose path is an existing file is handled as a file. Any other node is treated as
        ' a folder and its children are visited.
        If File.Exists(fileName) Then
            If parent.Checked Then
                GetInformation()
                If rbnDES.Checked Then
                    If Not cancel Then
                        EncryptDes()
                    End If
                ElseIf rbnRC2.Checked Then
                    If Not cancel Then
                        EncryptRC2()
                    End If
                ElseIf rbnRijndael.Checked Then
                    If Not cancel Then
                        EncryptRijndael()
                    End If
                ElseIf rbnTripleDES.Checked Then
                    If Not cancel Then
                        EncryptTDes()
                    End If
                End If
                ' success here is as left by the encryption call.
                If success Then
                    If chkSecurityDelete.Checked Then
                        If chkSecurityResetFileAttributes.Checked AndAlso Not cancel Then
                            Dim tempInfo As FileInfo = New FileInfo(fileName)
                            ' Setting only Archive clears read-only and similar flags that could
                            ' block the overwrite and the delete.
                            tempInfo.Attributes = FileAttributes.Archive
                            tempInfo = Nothing
                        End If
                        ' Each pass is a full OverwriteFile call that re-checks cancel before it
                        ' starts. success after the last pass decides the deletion.
                        If chkSecurityOverwrite.Checked Then
                            If rbnSecurity1Pass.Checked Then
                                If Not cancel Then
                                    OverwriteFile()
                                End If
                            ElseIf rbnSecurity2Pass.Checked Then
                                If Not cancel Then
                                    OverwriteFile()
                                End If
                                If Not cancel Then
                                    OverwriteFile()
                                End If
                            ElseIf rbnSecurity3Pass.Checked Then
                                If Not cancel Then
                                    OverwriteFile()
                                End If
                                If Not cancel Then
                                    OverwriteFile()
                                End If
                                If Not cancel Then
                                    OverwriteFile()
                                End If
                            End If
                        End If
                        ' With overwriting off, success still reflects the encryption, so the file
                        ' goes straight to DeleteFile.
                        If success Then
                            If Not cancel Then
                                DeleteFile()
                            End If
                        Else
                            AddAction("Overwriting unsuccessful. Skipping deletion.", ActionType.Error, fileName)
                        End If
                    End If
                Else
                    If chkSecurityDelete.Checked Then
                        AddAction("Encryption unsuccessful. Skipping deletion.", ActionType.Error, fileName)
                    End If
                End If
            End If
            Application.DoEvents()
        Else
            Dim i As Integer
            ' Children are visited in tree order, and the loop ends as soon as one visit leaves
            ' cancel set.
            For i = 0 To parent.GetNodeCount(False) - 1
                If Not cancel Then
                    EncryptFiles(parent.Nodes(i))
                End If
                If cancel Then Exit For
            Next
        End If
    End Sub

#End Region

#End Region

End Class
