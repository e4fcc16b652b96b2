Imports System.IO
Imports System.Security.Cryptography

Partial Public Class frmMain

#Region " Decrypt TripleDES "
    ''' <summary>
    ''' Decrypts fileName, which ends in ".fbx", with TripleDES into the same path minus its last
    ''' four characters, or into the temp folder when tempDecrypt is set. header is the ASCII header
    ''' already read from the file. success turns True only after the last block is flushed, so each
    ''' early Exit Sub leaves it False for the caller.
    ''' </summary>
    Private Sub DecryptTdes(ByVal header As String)
        success = False

        fileStartTime = Now
        ' A fresh provider is made per call; the success and cancel paths Clear it after the
        ' streams close.
        tdes = New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim fi As IO.FileInfo = New IO.FileInfo(fileName)
        Dim shortName As String = fi.Name
        fi = Nothing

        AddAction("Decrypting " & shortName & " with TripleDES:", ActionType.Info, fileName)
        ' The output name drops the last four characters, so report.doc.fbx decrypts to
        ' report.doc. Once a None answer has set overwriteNone, any later file whose output
        ' already exists stops here without a prompt.
        If File.Exists(fileName.Substring(0, fileName.Length - 4)) AndAlso overwriteNone = True Then
            UpdateAction("Decrypting " & shortName & " with TripleDES:", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End If

        ' The prompt is skipped for a temp decryption and after an earlier All answer.
        If File.Exists(fileName.Substring(0, fileName.Length - 4)) AndAlso overwriteAll = False AndAlso tempDecrypt = False Then
            Dim overwriteDialog As New frmDialog("The file '" & shortName.Substring(0, shortName.Length - 4) & "' already exists. Do you want to overwrite it?", "Overwrite")
            overwriteDialog.ShowDialog()
            Dim reply As frmDialog.TheDialogResult = overwriteDialog.Result
            overwriteDialog.Dispose()
            ' All sets overwriteAll so later files overwrite without asking. Yes goes on for this
            ' file only. No refuses this file alone. None refuses it and sets overwriteNone, so
            ' later files are refused by the check above.
            Select Case reply
                Case frmDialog.TheDialogResult.All
                    overwriteAll = True
                Case frmDialog.TheDialogResult.Yes

                Case frmDialog.TheDialogResult.No
                    UpdateAction("Decrypting " & shortName & " with TripleDES:", ActionType.Error)
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub
                Case frmDialog.TheDialogResult.None
                    overwriteNone = True
                    UpdateAction("Decrypting " & shortName & " with TripleDES:", ActionType.Error)
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub
            End Select
        End If

        ' Only the first key.Length bytes of password become the key; a password array shorter
        ' than key makes Array.Copy throw.
        Array.Copy(password, key, key.Length)
        tdes.Key = key
        ' Header characters 88 to 111 hold the IV field. Encryption writes the IV's Base64 text
        ' followed by spaces, and Trim removes that padding before decoding, so the first 88
        ' characters must be the hash text.
        tdes.IV = Convert.FromBase64String(header.Substring(88, 24).Trim)

        Try
            inStream = New System.IO.FileStream(fileName, FileMode.Open, FileAccess.Read)
        Catch ex As Exception
            UpdateAction("Decrypting " & shortName & " with TripleDES:", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to open file for reading! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try

        totalFileLength = inStream.Length
        ' Skips the plaintext header, whose character count equals its byte count because
        ' encryption writes it as ASCII. Counting the header as already written keeps
        ' totalBytesWritten comparable with totalFileLength, which includes the header.
        inStream.Position = header.Length
        totalBytesWritten = header.Length
        allBytesWritten = allBytesWritten + header.Length

        Try
            If tempDecrypt = True Then
                outStream = New System.IO.FileStream(System.IO.Path.GetTempPath & shortName.Substring(0, shortName.Length - 4), FileMode.OpenOrCreate, FileAccess.Write)
            Else
                outStream = New System.IO.FileStream(fileName.Substring(0, fileName.Length - 4), FileMode.OpenOrCreate, FileAccess.Write)
            End If
        Catch ex As Exception
            inStream.Close()
            UpdateAction("Decrypting " & shortName & " with TripleDES:", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to create output file! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try

        ' OpenOrCreate keeps an existing file's bytes, so truncating here stops a shorter
        ' plaintext from leaving the old file's tail behind.
        outStream.SetLength(0)

        Try
            ' In Write mode with a decryptor, ciphertext written into encStream arrives in
            ' outStream as plaintext.
            encStream = New System.Security.Cryptography.CryptoStream(outStream, tdes.CreateDecryptor(), CryptoStreamMode.Write)
        Catch ex As Exception
            UpdateAction("Decrypting " & shortName & " with TripleDES:", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to create decryption stream! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try

        ' The buffer is shared across files and reallocated only when the chosen size changes; for
        ' example, 64 selected gives 65,536 bytes, with an upper bound of 65,535.
        If storage.Length - 1 <> Convert.ToInt32(cmbSecurityBufferSize.SelectedItem) * 1024 - 1 Then
            ReDim storage(Convert.ToInt32(cmbSecurityBufferSize.SelectedItem) * 1024 - 1)
        End If
        ' ProgressBar values are Int32, so above Int32.MaxValue the bar counts KB: a
        ' 3,221,225,472-byte file gets a maximum of 3,145,728.
        If totalFileLength > Int32.MaxValue Then
            pgbFile.Maximum = Convert.ToInt32(totalFileLength / 1024)
        Else
            pgbFile.Maximum = Convert.ToInt32(totalFileLength)
        End If

        Do While totalBytesWritten < totalFileLength
            Try
                ' Read can return fewer bytes than the buffer holds at the end of the file, so
                ' only packageSize bytes are passed on.
                packageSize = inStream.Read(storage, 0, storage.Length)
                encStream.Write(storage, 0, packageSize)
            Catch ex As Exception
                AbortFile(tdes, "Decrypting " & shortName & " with TripleDES:", ex)
                Exit Sub
            End Try
            totalBytesWritten = totalBytesWritten + packageSize
            allBytesWritten = allBytesWritten + packageSize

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
            ' This is the speed for this file since fileStartTime, rounded to two decimals; a zero
            ' result becomes 1 so the time-left division never divides by zero. For example, 512
            ' KB after 2 s gives 256 KB/s, and 1,024 KB left then gives 4 s.
            kiloBytesPerSecond = Math.Round(totalBytesWritten / 1024 / fileEndTime.Subtract(fileStartTime).TotalSeconds, 2)
            If kiloBytesPerSecond = 0 Then
                kiloBytesPerSecond = 1
            End If
            timeLeft = TimeSpan.FromSeconds(Math.Round(((totalFileLength - totalBytesWritten) / 1024) / kiloBytesPerSecond))
            ' The unit follows the file size: bytes up to 1,024 bytes, KB up to 1 MB, MB up to 1
            ' GB and GB up to 1 TB; larger files leave the label unchanged. Substring(0, 8) keeps
            ' hh:mm:ss of the time left while it is under a day.
            If totalFileLength <= 1024 Then
                lblFileProgress.Text = "Decrypting " & shortName & ". " & totalBytesWritten & " of " & totalFileLength & " bytes done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf totalFileLength / 1024 <= 1024 Then
                lblFileProgress.Text = "Decrypting " & shortName & ". " & (totalBytesWritten / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024).ToString("#,##0.00") & " KB done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf totalFileLength / 1024 / 1024 <= 1024 Then
                lblFileProgress.Text = "Decrypting " & shortName & ". " & (totalBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024).ToString("#,##0.00") & " MB done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf totalFileLength / 1024 / 1024 / 1024 <= 1024 Then
                lblFileProgress.Text = "Decrypting " & shortName & ". " & (totalBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " GB done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            End If

            ' The same calculation is done for the whole batch, timed from processStartTime and
            ' measured against allFilesLength.
            kiloBytesPerSecond = Math.Round(allBytesWritten / 1024 / fileEndTime.Subtract(processStartTime).TotalSeconds, 2)
            If kiloBytesPerSecond = 0 Then
                kiloBytesPerSecond = 1
            End If
            timeLeft = TimeSpan.FromSeconds(Math.Round(((allFilesLength - allBytesWritten) / 1024) / kiloBytesPerSecond))
            If allFilesLength <= 1024 Then
                lblFilesProgress.Text = allBytesWritten & " of " & allFilesLength & " total bytes done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf allFilesLength / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024).ToString("#,##0.00") & " total KB done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf allFilesLength / 1024 / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024).ToString("#,##0.00") & " total MB done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf allFilesLength / 1024 / 1024 / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " total GB done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            End If

            ' cancel is read once per buffer, after the labels are updated.
            If cancel = True Then
                ' Closing the CryptoStream flushes a final block, which can throw on a partial
                ' ciphertext; that error is ignored because the partial output is handed to
                ' OverwriteFile and DeleteFile next.
                Try
                    encStream.Close()
                Catch
                End Try
                outStream.Close()
                inStream.Close()
                tdes.Clear()
                ' fileName is repointed from the .fbx source to the partial plaintext before
                ' OverwriteFile and DeleteFile run.
                If tempDecrypt = True Then
                    fileName = System.IO.Path.GetTempPath & shortName.Substring(0, shortName.Length - 4)
                Else
                    fileName = fileName.Substring(0, fileName.Length - 4)
                End If

                UpdateAction("Decrypting " & shortName & " with TripleDES:", ActionType.Error)
                fileEndTime = Now
                UpdateStatus("Cancelled! " & fileEndTime.Subtract(fileStartTime).ToString)
                OverwriteFile()
                DeleteFile()
                Exit Sub
            End If
            ' This pumps pending window messages so the labels repaint and the form keeps
            ' responding while the loop runs on the calling thread.
            Application.DoEvents()
        Loop
        Try
            ' Writes the last block and strips its padding; a wrong key or a damaged file
            ' typically fails here and goes through AbortFile.
            encStream.FlushFinalBlock()
            encStream.Close()
        Catch ex As Exception
            AbortFile(tdes, "Decrypting " & shortName & " with TripleDES:", ex)
            Exit Sub
        End Try
        outStream.Close()
        inStream.Close()
        tdes.Clear()
        fileEndTime = Now
        UpdateStatus("Done! " & fileEndTime.Subtract(fileStartTime).ToString)
        ' After a temp decryption, fileName names the decrypted temp copy instead of the .fbx
        ' source.
        If tempDecrypt = True Then
            fileName = System.IO.Path.GetTempPath & shortName.Substring(0, shortName.Length - 4)
        End If
        success = True
    End Sub
#End Region

End Class
