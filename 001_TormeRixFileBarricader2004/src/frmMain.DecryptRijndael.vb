' Decrypts one file whose contents follow a text header, writing the plaintext beside it (the name
' with its last four characters removed) or into the user's temp folder. DecryptRijndael works
' through form-level fields: it reads fileName, password, key and the overwrite and temp flags,
' passes the data through a Rijndael CryptoStream in chunks, and updates both progress bars and
' labels after each chunk. Callers learn the outcome from success and, in temp mode, from
' fileName, which is repointed at the written file. Cancellation arrives through the cancel field,
' which the loop checks after each chunk.
Imports System
Imports System.IO
Imports System.Security
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Windows.Forms

Partial Public Class frmMain

#Region " DecryptRijndael "

    ''' <summary>
    ''' header is the text already read from the start of fileName; its length is used as the count
    ''' of bytes to skip, and the IV is taken from inside it. success is cleared first so that every
    ''' early Exit Sub reports failure; only the last line sets it True.
    ''' </summary>
    Private Sub DecryptRijndael(ByVal header As String)

        ' New success
        success = False

        ' New start time
        fileStartTime = Now

        ' Create RijndaelManaged object
        rijndael = New RijndaelManaged

        ' Get file name
        Dim fi As FileInfo = New FileInfo(fileName)
        ' The short name feeds status messages and, in temp mode, the output name; e.g.
        ' "C:\a\notes.txt.abc" gives "notes.txt.abc" and a temp output named "notes.txt".
        Dim shortName As String = fi.Name
        fi = Nothing

        ' Update status
        AddAction("Decrypting " & shortName & " with Rijndael (AES):", ActionType.Info, fileName)

        ' Check if output file exists and don't overwrite
        If File.Exists(fileName.Substring(0, fileName.Length - 4)) AndAlso overwriteNone Then
            ' overwriteNone stays set across files once the user answers None, so later
            ' conflicting files fail here without asking.
            UpdateAction("Decrypting " & shortName & " with Rijndael (AES):", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End If

        ' Check to overwrite
        If File.Exists(fileName.Substring(0, fileName.Length - 4)) AndAlso (Not overwriteAll) AndAlso (Not tempDecrypt) Then

            ' Show dialog
            Dim overwriteDialog As New frmDialog("The file '" & shortName.Substring(0, shortName.Length - 4) & "' already exists. Do you want to overwrite it?", "Overwrite")
            ' The prompt is skipped in temp mode and after an All answer; in those cases an
            ' existing output is truncated and rewritten below.
            overwriteDialog.ShowDialog()
            ' The reply is read before Dispose, because the dialog is not used after it is
            ' disposed.
            Dim reply As frmDialog.TheDialogResult = overwriteDialog.Result
            overwriteDialog.Dispose()

            ' Check reply
            Select Case reply
                ' All accepts this file and every later one by setting the shared overwriteAll
                ' flag; Yes falls through for this file only.
                Case frmDialog.TheDialogResult.All
                    overwriteAll = True
                Case frmDialog.TheDialogResult.Yes
                Case frmDialog.TheDialogResult.No
                    UpdateAction("Decrypting " & shortName & " with Rijndael (AES):", ActionType.Error)
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub
                ' None acts like No for this file and also sets overwriteNone, so the earlier
                ' check rejects later conflicts.
                Case frmDialog.TheDialogResult.None
                    overwriteNone = True
                    UpdateAction("Decrypting " & shortName & " with Rijndael (AES):", ActionType.Error)
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub
            End Select

        End If

        ' Copy password from global variable
        System.Array.Copy(password, key, key.Length)

        ' Init Rijndael
        rijndael.Key = key
        ' The key is the first key.Length bytes of password, so password must be at least that
        ' long; the IV is Base64 text held in the 24 header characters starting at index 88,
        ' trimmed before decoding.
        rijndael.IV = Convert.FromBase64String(header.Substring(88, 24).Trim)

        ' Try to init file stream
        Try
            inStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Catch ex As Exception
            UpdateAction("Decrypting " & shortName & " with Rijndael (AES):", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to open file for reading! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try
        ' Position skips the header so only ciphertext reaches the decryptor, while the counters
        ' start at header.Length so they can be compared directly with totalFileLength, which
        ' includes the header.
        totalFileLength = inStream.Length
        inStream.Position = header.Length

        ' Initial value
        totalBytesWritten = header.Length
        ' Add to all bytes written
        allBytesWritten += header.Length

        ' Try to init file stream
        Try
            If tempDecrypt Then
                ' GetTempPath ends with a directory separator, so the short name minus its last
                ' four characters can be appended directly.
                outStream = New FileStream(System.IO.Path.GetTempPath & shortName.Substring(0, shortName.Length - 4), FileMode.OpenOrCreate, FileAccess.Write)
            Else
                outStream = New FileStream(fileName.Substring(0, fileName.Length - 4), FileMode.OpenOrCreate, FileAccess.Write)
            End If
        Catch ex As Exception
            inStream.Close()
            UpdateAction("Decrypting " & shortName & " with Rijndael (AES):", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to create output file! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try
        ' FileMode.OpenOrCreate does not truncate; without SetLength(0), a longer existing file
        ' would keep stale trailing bytes after the plaintext.
        outStream.SetLength(0)

        ' Try to init file stream
        Try
            ' In Write mode the CryptoStream decrypts the ciphertext written into it and passes
            ' plaintext on to outStream; closing it also closes outStream.
            encStream = New CryptoStream(outStream, rijndael.CreateDecryptor, CryptoStreamMode.Write)
        Catch ex As Exception
            outStream.Close()
            inStream.Close()
            UpdateAction("Decrypting " & shortName & " with Rijndael (AES):", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to create decryption stream! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try

        ' The buffer is reallocated only when the selected size changes; e.g. choosing 64 gives 64
        ' * 1024 = 65536 bytes, indices 0 to 65535.
        If storage.Length - 1 <> Convert.ToInt32(cmbSecurityBufferSize.SelectedItem) * 1024 - 1 Then ReDim storage(Convert.ToInt32(cmbSecurityBufferSize.SelectedItem) * 1024 - 1)

        ' ProgressBar.Maximum is an Int32, so files above Int32.MaxValue bytes are tracked in KB;
        ' a 3 GB file (3,221,225,472 bytes) gives a maximum of 3,145,728, and the value updates
        ' below use the same rule.
        If totalFileLength > Int32.MaxValue Then
            pgbFile.Maximum = Convert.ToInt32(totalFileLength / 1024)
        Else
            pgbFile.Maximum = Convert.ToInt32(totalFileLength)
        End If

        While totalBytesWritten < totalFileLength

            ' Read from stream
            Try
                ' Read may return fewer bytes than the buffer holds on the last chunk, so only
                ' packageSize bytes are passed on.
                packageSize = inStream.Read(storage, 0, storage.Length)

                encStream.Write(storage, 0, packageSize)
            Catch ex As Exception
                ' Read or decryption errors are handed to AbortFile together with the Rijndael
                ' object and the action text.
                AbortFile(rijndael, "Decrypting " & shortName & " with Rijndael (AES):", ex)
                Exit Sub
            End Try
            totalBytesWritten += packageSize
            allBytesWritten += packageSize

            ' Set progress
            If totalFileLength > Int32.MaxValue Then
                pgbFile.Value = Convert.ToInt32(totalBytesWritten / 1024)
            Else
                pgbFile.Value = Convert.ToInt32(totalBytesWritten)
            End If
            ' The overall bar applies the same KB scaling, decided by allFilesLength.
            If allFilesLength > Int32.MaxValue Then
                pgbFiles.Value = Convert.ToInt32(allBytesWritten / 1024)
            Else
                pgbFiles.Value = Convert.ToInt32(allBytesWritten)
            End If

            ' Get local times
            fileEndTime = Now
            ' Speed is KB done per elapsed second, rounded to two decimals; e.g. 2048 KB after 4 s
            ' gives 512 KB/s, and 1024 KB left then gives 2 s remaining. A rounded speed of 0 is
            ' replaced by 1 so the time-left division cannot be by zero.
            kiloBytesPerSecond = Math.Round((totalBytesWritten / 1024) / fileEndTime.Subtract(fileStartTime).TotalSeconds, 2)
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            timeLeft = System.TimeSpan.FromSeconds(Math.Round((totalFileLength - totalBytesWritten) / 1024 / kiloBytesPerSecond))
            If totalFileLength <= 1024 Then
                ' The unit follows the total size: up to 1024 bytes in bytes, up to 1024 KB in KB,
                ' and so on; e.g. 500,000 bytes shows as 488.28 KB. The first eight characters of
                ' timeLeft are its hh:mm:ss part for spans under a day.
                lblFileProgress.Text = "Decrypting " & shortName & ". " & totalBytesWritten & " of " & totalFileLength & " bytes done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf (totalFileLength / 1024) <= 1024 Then
                lblFileProgress.Text = "Decrypting " & shortName & ". " & (totalBytesWritten / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024).ToString("#,##0.00") & " KB done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf (totalFileLength / 1024 / 1024) <= 1024 Then
                lblFileProgress.Text = "Decrypting " & shortName & ". " & (totalBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024).ToString("#,##0.00") & " MB done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf (totalFileLength / 1024 / 1024 / 1024) <= 1024 Then
                lblFileProgress.Text = "Decrypting " & shortName & ". " & (totalBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " GB done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            End If

            ' Get total times
            kiloBytesPerSecond = Math.Round((allBytesWritten / 1024) / fileEndTime.Subtract(processStartTime).TotalSeconds, 2)
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            timeLeft = System.TimeSpan.FromSeconds(Math.Round((allFilesLength - allBytesWritten) / 1024 / kiloBytesPerSecond))
            If allFilesLength <= 1024 Then
                lblFilesProgress.Text = allBytesWritten & " of " & allFilesLength & " total bytes done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf (allFilesLength / 1024) <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024).ToString("#,##0.00") & " total KB done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf (allFilesLength / 1024 / 1024) <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024).ToString("#,##0.00") & " total MB done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf (allFilesLength / 1024 / 1024 / 1024) <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " total GB done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            End If

            ' Check for cancel
            If cancel Then
                ' Closing the CryptoStream mid-file finalizes an incomplete block and can throw,
                ' so errors there are ignored to reach the other Close calls.
                Try
                    encStream.Close()
                Catch
                End Try
                outStream.Close()
                inStream.Close()
                rijndael.Clear()
                If tempDecrypt Then
                    ' fileName is repointed at the partly written output before OverwriteFile and
                    ' DeleteFile run, so those calls on the shared field act on the output rather
                    ' than the encrypted source.
                    fileName = System.IO.Path.GetTempPath & shortName.Substring(0, shortName.Length - 4)
                Else
                    fileName = fileName.Substring(0, fileName.Length - 4)
                End If
                UpdateAction("Decrypting " & shortName & " with Rijndael (AES):", ActionType.Error)
                fileEndTime = Now
                UpdateStatus("Cancelled! " & fileEndTime.Subtract(fileStartTime).ToString)
                OverwriteFile()
                DeleteFile()
                Exit Sub
            End If

            ' DoEvents lets the form handle clicks and repaint during the loop, which is how
            ' cancel can become True between chunks.
            Application.DoEvents()

        End While

        Try
            ' FlushFinalBlock decrypts the last block and removes padding; a wrong key usually
            ' surfaces here as a padding error, which goes to AbortFile.
            encStream.FlushFinalBlock()
            encStream.Close()
        Catch ex As Exception
            AbortFile(rijndael, "Decrypting " & shortName & " with Rijndael (AES):", ex)
            Exit Sub
        End Try
        outStream.Close()
        inStream.Close()
        ' Clear wipes the key and IV held by the Rijndael object once both streams are closed.
        rijndael.Clear()
        fileEndTime = Now
        UpdateStatus("Done! " & fileEndTime.Subtract(fileStartTime).ToString)
        ' In temp mode fileName is left pointing at the decrypted temp copy for the caller;
        ' otherwise it still names the encrypted input.
        If tempDecrypt Then fileName = System.IO.Path.GetTempPath & shortName.Substring(0, shortName.Length - 4)
        success = True

    End Sub

#End Region

End Class
