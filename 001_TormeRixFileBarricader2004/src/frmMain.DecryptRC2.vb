Imports System.Security.Cryptography

Partial Public Class frmMain

#Region " Decrypt RC2 "

    ''' <summary>
    ''' Decrypts fileName with RC2, using the IV stored in header and the first key.Length bytes of
    ''' password as the key. The plaintext goes to the same path minus its last four characters or,
    ''' when tempDecrypt is set, to the temp folder. The steps match the other decrypt routines and
    ''' use the same stream, counter and progress fields. success stays False on every early exit.
    ''' </summary>
    Private Sub DecryptRC2(ByVal header As String)

        ' Set flag
        success = False

        ' Get start time of file
        fileStartTime = Now

        ' Create new instance of RC2 algorithm
        rc2 = New RC2CryptoServiceProvider

        ' Get file information
        Dim fileInfo As New IO.FileInfo(fileName)
        Dim name As String = fileInfo.Name
        ' Only the short name is kept. It labels the action list entries and builds the temp
        ' output path.
        fileInfo = Nothing

        ' Update action list
        AddAction("Decrypting " & name & " with RC2:", ActionType.Info, fileName)

        ' Don't overwrite files if user does not want it
        If IO.File.Exists(fileName.Substring(0, fileName.Length - 4)) AndAlso overwriteNone Then

            ' Update action list
            UpdateAction("Decrypting " & name & " with RC2:", ActionType.Error)

            ' Create status message 
            fileEndTime = Now
            ' Each status message, failures included, ends with the time elapsed since
            ' fileStartTime.
            UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub

        ElseIf IO.File.Exists(fileName.Substring(0, fileName.Length - 4)) AndAlso Not overwriteAll AndAlso Not tempDecrypt Then

            ' Prompt user what to do
            Dim overwriteDialog As New frmDialog("The file '" & name.Substring(0, name.Length - 4) & "' already exists. Do you want to overwrite it?", "Overwrite")
            ' ShowDialog blocks until the user answers. The prompt is skipped when All was chosen
            ' earlier or when the output goes to the temp folder.
            overwriteDialog.ShowDialog()
            Dim reply As frmDialog.TheDialogResult = overwriteDialog.Result
            ' Result was copied into reply before Dispose, so the dialog is not touched
            ' afterwards.
            overwriteDialog.Dispose()

            Select Case reply
                ' overwriteAll persists on the form, so the ElseIf above skips the prompt for the
                ' rest of the batch.
                Case frmDialog.TheDialogResult.All
                    ' Set flag
                    overwriteAll = True

                ' This empty case overwrites this one file and leaves the batch flags unchanged.
                Case frmDialog.TheDialogResult.Yes
                    ' Continue 

                Case frmDialog.TheDialogResult.No
                    ' Update action list
                    UpdateAction("Decrypting " & name & " with RC2:", ActionType.Error)

                    ' Create status message and exit sub
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub

                ' overwriteNone persists on the form, so the first If rejects every later existing
                ' output without asking.
                Case frmDialog.TheDialogResult.None
                    ' Set flag
                    overwriteNone = True

                    ' Update action list
                    UpdateAction("Decrypting " & name & " with RC2:", ActionType.Error)

                    ' Create status message and exit sub
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub

            End Select

        End If

        ' Copy password into key
        Array.Copy(password, key, key.Length)

        ' Set properties for RC2
        rc2.Key = key
        ' The 24 header characters from offset 88 are trimmed and Base64-decoded, so header must
        ' hold at least 112 characters. The RC2 block is 8 bytes, and a decoded length that does
        ' not match makes the setter throw.
        rc2.IV = Convert.FromBase64String(header.Substring(88, 24).Trim)

        ' Open input stream
        Try

            ' If the open fails, for example on a locked or missing file, the method reports it
            ' and returns before any output file is created.
            inStream = New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)

        Catch ex As Exception

            ' Update action list
            UpdateAction("Decrypting " & name & " with RC2:", ActionType.Error)

            ' Create status message 
            fileEndTime = Now
            UpdateStatus("Unable to open file for reading! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub

        End Try

        ' Get size of file
        totalFileLength = inStream.Length

        ' Remove header
        inStream.Position = header.Length

        ' Count HEADER towards the TOTALLY WRITTEN data length
        totalBytesWritten = header.Length
        ' allBytesWritten carries over from earlier files, so this file's header is added to it
        ' rather than assigned.
        allBytesWritten += header.Length

        ' Open output stream
        Try
            If tempDecrypt Then
                ' GetTempPath ends with a separator, so plain concatenation with the shortened
                ' short name gives the temp output path.
                outStream = New IO.FileStream(IO.Path.GetTempPath & name.Substring(0, name.Length - 4), IO.FileMode.Create, IO.FileAccess.Write)
            Else
                outStream = New IO.FileStream(fileName.Substring(0, fileName.Length - 4), IO.FileMode.Create, IO.FileAccess.Write)
            End If
        Catch ex As Exception
            ' Only inStream is open at this point, so it is the only stream closed.
            inStream.Close()
            ' Update action list
            UpdateAction("Decrypting " & name & " with RC2:", ActionType.Error)

            ' Create status message 
            fileEndTime = Now
            UpdateStatus("Unable to create output file! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try
        ' FileMode.Create has already emptied any existing file, so this truncation finds a
        ' zero-length stream.
        outStream.SetLength(0)

        ' Create decryption stream
        Try
            ' Bytes written into encStream are decrypted and passed on to outStream.
            encStream = New CryptoStream(outStream, rc2.CreateDecryptor, CryptoStreamMode.Write)
        Catch ex As Exception
            ' Update action list
            UpdateAction("Decrypting " & name & " with RC2:", ActionType.Error)

            ' Create status message 
            fileEndTime = Now
            UpdateStatus("Unable to create decryption stream! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try

        ' Check read/write buffer length, adjust if necessary
        If storage.Length - 1 <> (Convert.ToInt32(cmbSecurityBufferSize.SelectedItem) * 1024) - 1 Then ReDim storage((Convert.ToInt32(cmbSecurityBufferSize.SelectedItem) * 1024) - 1)

        ' Cope with the progress bar's maximum value of 2^31-1
        If totalFileLength > Int32.MaxValue Then
            ' 1 KB = 1024 bytes
            pgbFile.Maximum = Convert.ToInt32(totalFileLength / 1024)
        Else
            ' Below the limit each bar unit is one byte. Above it each unit is 1 KB, so a
            ' 4,294,967,296-byte file gives 4,194,304.
            pgbFile.Maximum = Convert.ToInt32(totalFileLength)
        End If

        ' totalBytesWritten started at header.Length, so it counts input bytes consumed, and the
        ' loop stops once the read reaches the file's end.
        While totalBytesWritten < totalFileLength

            ' Read & write, get length actually read & written
            Try
                ' Read can return fewer bytes than storage holds, so only packageSize bytes are
                ' passed on.
                packageSize = inStream.Read(storage, 0, storage.Length)
                encStream.Write(storage, 0, packageSize)
            Catch ex As Exception
                ' On any read or decrypt failure, the algorithm and the action label go to
                ' AbortFile, and the method returns with success still False.
                AbortFile(rc2, "Decrypting " & name & " with RC2:", ex)
                Exit Sub
            End Try

            ' Add bytes and packages to status
            totalBytesWritten += packageSize
            allBytesWritten += packageSize

            ' Update progress bars
            If totalFileLength > Int32.MaxValue Then
                ' Value uses Maximum's threshold and KB scale, so it stays inside the bar's range.
                pgbFile.Value = Convert.ToInt32(totalBytesWritten / 1024)
            Else
                pgbFile.Value = Convert.ToInt32(totalBytesWritten)
            End If

            ' The overall bar follows the same rule, using allFilesLength as the batch total.
            If allFilesLength > Int32.MaxValue Then
                pgbFiles.Value = Convert.ToInt32(allBytesWritten / 1024)
            Else
                pgbFiles.Value = Convert.ToInt32(allBytesWritten)
            End If

            ' Get current time
            fileEndTime = Now

            ' Calculate KB / s
            kiloBytesPerSecond = Math.Round((totalBytesWritten / 1024) / fileEndTime.Subtract(fileStartTime).TotalSeconds, 2)
            ' Rounding to two decimals can give 0 early on, and 1 is forced so the time-left
            ' division never divides by zero.
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            ' For example, 2,048 KB done in 4 seconds gives 512 KB/s, and with 1,024 KB left the
            ' estimate is 2 seconds.
            timeLeft = TimeSpan.FromSeconds(Math.Round((totalFileLength - totalBytesWritten) / 1024 / kiloBytesPerSecond))

            ' Update status
            If totalFileLength <= 1024 Then
                ' Each branch picks the unit that keeps the file size at or below 1024. For
                ' example, 3,000,000 bytes is 2,929.69 KB, so the MB branch shows 2.86.
                lblFileProgress.Text = "Decrypting " & name & ". " & totalBytesWritten & " of " & totalFileLength & " bytes done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf totalFileLength / 1024 <= 1024 Then
                ' Substring(0, 8) takes the hh:mm:ss part of the TimeSpan text.
                lblFileProgress.Text = "Decrypting " & name & ". " & (totalBytesWritten / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024).ToString("#,##0.00") & " KB done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf totalFileLength / 1024 / 1024 <= 1024 Then
                lblFileProgress.Text = "Decrypting " & name & ". " & (totalBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024).ToString("#,##0.00") & " MB done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf totalFileLength / 1024 / 1024 / 1024 <= 1024 Then
                lblFileProgress.Text = "Decrypting " & name & ". " & (totalBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " GB done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            End If
            ' Calculate KB / s
            kiloBytesPerSecond = Math.Round((allBytesWritten / 1024) / fileEndTime.Subtract(processStartTime).TotalSeconds, 2)
            ' The batch rate divides all bytes so far by the time since processStartTime, so it
            ' spans every file in the run.
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            timeLeft = TimeSpan.FromSeconds(Math.Round((allFilesLength - allBytesWritten) / 1024 / kiloBytesPerSecond))

            ' Update status
            If allFilesLength <= 1024 Then
                ' The percentage is allBytesWritten over allFilesLength times 100, shown to two
                ' decimals. For example, 750 of 1,000 bytes shows 75.00 %.
                lblFilesProgress.Text = allBytesWritten & " of " & allFilesLength & " total bytes done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf allFilesLength / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024).ToString("#,##0.00") & " total KB done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf allFilesLength / 1024 / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024).ToString("#,##0.00") & " total MB done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf allFilesLength / 1024 / 1024 / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " total GB done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            End If

            ' Check to see if user clicked 'Cancel' button
            If cancel Then

                ' Close streams
                Try : encStream.Close() : Catch : End Try
                ' If encStream.Close succeeded, it already closed outStream, and closing a
                ' FileStream again has no further effect.
                outStream.Close()
                inStream.Close()

                ' Destroy the cleartext key
                rc2.Clear()

                ' Rename the file
                If tempDecrypt Then
                    ' fileName now names the partly written output, because OverwriteFile and
                    ' DeleteFile take no path argument.
                    fileName = IO.Path.GetTempPath & name.Substring(0, name.Length - 4)
                Else
                    fileName = fileName.Substring(0, fileName.Length - 4)
                End If

                ' Update action list
                UpdateAction("Decrypting " & name & " with RC2:", ActionType.Error)

                ' Create status message 
                fileEndTime = Now
                UpdateStatus("Cancelled! " & fileEndTime.Subtract(fileStartTime).ToString)

                ' Both calls run only after this method has closed its streams, so the output file
                ' is no longer held open here.
                OverwriteFile()
                DeleteFile()
                Exit Sub

            End If

            ' Allow application to respond to events
            Application.DoEvents()

        End While

        ' Close streams
        Try
            ' FlushFinalBlock decrypts the last block and strips its padding. Bad padding, as from
            ' a wrong key or damaged data, throws here and is passed to AbortFile.
            encStream.FlushFinalBlock()
            encStream.Close()
        Catch ex As Exception
            AbortFile(rc2, "Decrypting " & name & " with RC2:", ex)
            Exit Sub
        End Try
        ' The file streams are closed only after the final block is flushed, or the end of the
        ' plaintext would be lost.
        outStream.Close()
        inStream.Close()

        ' Destroy the cleartext key
        rc2.Clear()

        ' Get current time
        fileEndTime = Now

        ' Create status message 
        UpdateStatus("Done! " & fileEndTime.Subtract(fileStartTime).ToString)

        ' Rename the file
        If tempDecrypt Then
            ' After a temp decrypt, fileName is left on the temp copy for the caller. Otherwise it
            ' still names the encrypted input.
            fileName = IO.Path.GetTempPath & name.Substring(0, name.Length - 4)
        End If

        ' Set flag
        success = True

    End Sub

#End Region

End Class
