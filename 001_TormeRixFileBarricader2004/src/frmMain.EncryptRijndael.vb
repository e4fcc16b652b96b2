Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class frmMain

#Region " Encrypt Rijndael"

    ''' <summary>
    ''' Encrypts the file at fileName into fileName &amp; ".fbx": a plaintext header, then the
    ''' source bytes through a Rijndael CryptoStream, refreshing both progress bars and labels after
    ''' each chunk. Every early exit leaves success False; only the last line sets it True.
    ''' </summary>
    Private Sub EncryptRijndael()
        success = False
        fileStartTime = Now()
        rijndael = New RijndaelManaged()

        Dim currentFileInfo As New FileInfo(fileName)
        Dim strCurrentFileName As String = currentFileInfo.Name
        currentFileInfo = Nothing

        Me.AddAction("Encrypting " & strCurrentFileName & " with Rijndael (AES):", ActionType.Info, fileName)
        ' Once a None answer has set overwriteNone, any existing .fbx is skipped without a dialog.
        If File.Exists(fileName & ".fbx") AndAlso overwriteNone Then
            Me.UpdateAction("Encrypting " & strCurrentFileName & " with Rijndael (AES):", ActionType.Error)
            fileEndTime = Now()
            Me.UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End If
        ' Yes overwrites this file only; All sets overwriteAll so later existing outputs are
        ' overwritten unasked; None sets overwriteNone so they are skipped unasked; No skips just
        ' this file.
        If File.Exists(fileName & ".fbx") AndAlso (Not overwriteAll) Then
            Dim overwriteDialog As New frmDialog("The file '" & strCurrentFileName & ".fbx' already exists. Do you want to overwrite it?", "Overwrite")
            overwriteDialog.ShowDialog()
            Dim reply As frmDialog.TheDialogResult = overwriteDialog.Result
            overwriteDialog.Dispose()
            Select Case reply
                Case frmDialog.TheDialogResult.Yes
                Case frmDialog.TheDialogResult.All
                    overwriteAll = True
                Case frmDialog.TheDialogResult.None
                    overwriteNone = True
                    Me.UpdateAction("Encrypting " & strCurrentFileName & " with Rijndael (AES):", ActionType.Error)
                    fileEndTime = Now()
                    Me.UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub
                Case frmDialog.TheDialogResult.No
                    Me.UpdateAction("Encrypting " & strCurrentFileName & " with Rijndael (AES):", ActionType.Error)
                    fileEndTime = Now()
                    Me.UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub
            End Select
        End If

        ' Takes the first key.Length bytes of password. Only 128, 192 and 256 bits can be selected
        ' for Rijndael, so key is 16, 24 or 32 bytes, the sizes RijndaelManaged accepts.
        ' Array.Copy throws if password is shorter than key.
        Array.Copy(password, key, key.Length)
        rijndael.Key = key
        ' A new random IV for each file, so equal plaintexts under one password still give
        ' different output.
        rijndael.GenerateIV()

        ' The header is a hash of the password text, hashed again with the Base64 IV, then the IV
        ' in Base64 and the two-character codes, e.g. "03" and "04" for Rijndael at 256 bits. The
        ' default 128-bit block gives a 16-byte IV, which is 24 Base64 characters.
        Dim header As String = HashSHA512ToBase64String(txtPassword.Text)
        header = HashSHA512ToBase64String(header & Convert.ToBase64String(rijndael.IV))
        header = header & Convert.ToBase64String(rijndael.IV)
        header = header & cryptUsed & strengthUsed

        Try
            inStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Catch ex As Exception
            Me.UpdateAction("Encrypting " & strCurrentFileName & " with Rijndael (AES):", ActionType.Error)
            fileEndTime = Now()
            Me.UpdateStatus("Unable to open file for reading! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try

        totalFileLength = inStream.Length

        Try
            ' OpenOrCreate keeps an existing file's length. SetLength(0) below empties the file;
            ' without it, a longer old .fbx would keep trailing bytes after the new data.
            outStream = New FileStream(fileName & ".fbx", FileMode.OpenOrCreate, FileAccess.Write)
        Catch ex As Exception
            inStream.Close()
            Me.UpdateAction("Encrypting " & strCurrentFileName & " with Rijndael (AES):", ActionType.Error)
            fileEndTime = Now()
            Me.UpdateStatus("Unable to create output file! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try

        ' Both counters include the header. A 1,000-byte file with an H-byte header counts from H
        ' up to 1,000 + H, so the loop stops after the 1,000 source bytes are read. They count
        ' plaintext, not the longer padded output.
        totalBytesWritten = Encoding.ASCII.GetBytes(header).Length
        totalFileLength = totalFileLength + totalBytesWritten

        outStream.SetLength(0)
        ' The header is written straight to outStream before the CryptoStream wraps it, so it
        ' stays plaintext and its IV can be read back for decryption.
        outStream.Write(Encoding.ASCII.GetBytes(header), 0, Encoding.ASCII.GetBytes(header).Length)

        Try
            encStream = New CryptoStream(outStream, rijndael.CreateEncryptor(), CryptoStreamMode.Write)
        Catch ex As Exception
            Me.UpdateAction("Encrypting " & strCurrentFileName & " with Rijndael (AES):", ActionType.Error)
            fileEndTime = Now()
            Me.UpdateStatus("Unable to create encryption stream! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try

        ' storage is reused between files and is reallocated only when the size chosen in KB
        ' changes. For example, 64 gives 65,536 bytes, with an upper bound of 65,535.
        If storage.Length - 1 <> Convert.ToInt32(Me.cmbSecurityBufferSize.SelectedItem) * 1024 - 1 Then
            ReDim storage(Convert.ToInt32(Me.cmbSecurityBufferSize.SelectedItem) * 1024 - 1)
        End If

        ' ProgressBar.Maximum is an Integer, so beyond Integer.MaxValue bytes the bar counts KB. A
        ' 3 GB file gives 3,145,728. Value uses the same scale below.
        If totalFileLength > Integer.MaxValue Then
            pgbFile.Maximum = Convert.ToInt32(totalFileLength / 1024)
        Else
            pgbFile.Maximum = Convert.ToInt32(totalFileLength)
        End If

        Do Until totalBytesWritten >= totalFileLength
            Try
                ' Read fills at most storage.Length bytes, and fewer at the end. Only packageSize
                ' bytes are encrypted, so leftovers from the previous chunk never reach the
                ' output.
                packageSize = inStream.Read(storage, 0, storage.Length)
                encStream.Write(storage, 0, packageSize)
            Catch ex As Exception
                AbortFile(rijndael, "Encrypting " & strCurrentFileName & " with Rijndael (AES):", ex)
                Exit Sub
            End Try
            totalBytesWritten = totalBytesWritten + (packageSize)
            ' Only source bytes are added, not the header, matching allFilesLength, which
            ' CountFiles sums from file lengths alone.
            allBytesWritten = allBytesWritten + (packageSize)

            If totalFileLength > Integer.MaxValue Then
                pgbFile.Value = Convert.ToInt32(totalBytesWritten / 1024)
            Else
                pgbFile.Value = Convert.ToInt32(totalBytesWritten)
            End If
            If allFilesLength > Integer.MaxValue Then
                pgbFiles.Value = Convert.ToInt32(allBytesWritten / 1024)
            Else
                pgbFiles.Value = Convert.ToInt32(allBytesWritten)
            End If

            fileEndTime = Now()
            ' KB/s for this file, rounded to two places. For example, 2,048,000 bytes after 4
            ' seconds is 2,000 / 4 = 500.
            kiloBytesPerSecond = Math.Round(totalBytesWritten / 1024 / fileEndTime.Subtract(fileStartTime).TotalSeconds(), 2)
            ' A rounded speed of 0 becomes 1 so the time left stays finite; an infinite value
            ' would make TimeSpan.FromSeconds throw.
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            ' Remaining KB over the speed. For example, 10,240,000 bytes left at 500 KB/s is
            ' 10,000 / 500 = 20 seconds.
            timeLeft = TimeSpan.FromSeconds(Math.Round((totalFileLength - totalBytesWritten) / 1024 / kiloBytesPerSecond))

            ' Shows the largest unit in which the total is at most 1024. For example, 5,000,000
            ' bytes is 4,882.8 KB, so it reads 4.77 MB. Above 1024 GB no branch matches and the
            ' label keeps its text.
            If totalFileLength <= 1024 Then
                lblFileProgress.Text = "Encrypting " & strCurrentFileName & ". " & totalBytesWritten & " of " & totalFileLength & " bytes done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf (totalFileLength / 1024) <= 1024 Then
                lblFileProgress.Text = "Encrypting " & strCurrentFileName & ". " & (totalBytesWritten / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024).ToString("#,##0.00") & " KB done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf ((totalFileLength / 1024) / 1024) <= 1024 Then
                lblFileProgress.Text = "Encrypting " & strCurrentFileName & ". " & ((totalBytesWritten / 1024) / 1024).ToString("#,##0.00") & " of " & ((totalFileLength / 1024) / 1024).ToString("#,##0.00") & " MB done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf (((totalFileLength / 1024) / 1024) / 1024) <= 1024 Then
                lblFileProgress.Text = "Encrypting " & strCurrentFileName & ". " & (((totalBytesWritten / 1024) / 1024) / 1024).ToString("#,##0.00") & " of " & (((totalFileLength / 1024) / 1024) / 1024).ToString("#,##0.00") & " GB done (" & ((totalBytesWritten / totalFileLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            End If

            ' Measured from processStartTime over allBytesWritten, so the overall speed covers
            ' every file of the run.
            kiloBytesPerSecond = Math.Round((allBytesWritten / 1024 / fileEndTime.Subtract(processStartTime).TotalSeconds()), 2)
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            timeLeft = TimeSpan.FromSeconds(Math.Round((allFilesLength - allBytesWritten) / 1024 / kiloBytesPerSecond))

            If allFilesLength <= 1024 Then
                lblFilesProgress.Text = allBytesWritten & " of " & allFilesLength & " total bytes done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf (allFilesLength / 1024) <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024).ToString("#,##0.00") & " total KB done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf ((allFilesLength / 1024) / 1024) <= 1024 Then
                lblFilesProgress.Text = ((allBytesWritten / 1024) / 1024).ToString("#,##0.00") & " of " & ((allFilesLength / 1024) / 1024).ToString("#,##0.00") & " total MB done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf (((allFilesLength / 1024) / 1024) / 1024) <= 1024 Then
                lblFilesProgress.Text = (((allBytesWritten / 1024) / 1024) / 1024).ToString("#,##0.00") & " of " & (((allFilesLength / 1024) / 1024) / 1024).ToString("#,##0.00") & " total GB done (" & ((allBytesWritten / allFilesLength) * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            End If

            ' cancel is tested once per chunk. The partial output is closed and deleted rather
            ' than finished.
            If cancel Then
                Try
                    ' Closing the CryptoStream also closes outStream. An error while it writes the
                    ' last block is ignored, since the output is deleted.
                    encStream.Close()
                Catch
                End Try
                outStream.Close()
                inStream.Close()

                rijndael.Clear()

                ' fileName names the .fbx output, not the source, when DeleteFile runs.
                fileName = fileName & ".fbx"

                Me.UpdateAction("Encrypting " & strCurrentFileName & " with Rijndael (AES):", ActionType.Error)

                fileEndTime = Now()
                Me.UpdateStatus("Cancelled! " & fileEndTime.Subtract(fileStartTime).ToString)

                DeleteFile()

                Exit Sub
            End If

            Application.DoEvents()
        Loop

        Try
            ' FlushFinalBlock writes the last padded block; without it the end of the file would
            ' be missing from the output.
            encStream.FlushFinalBlock()
            encStream.Close()
        Catch ex As Exception
            AbortFile(rijndael, "Encrypting " & strCurrentFileName & " with Rijndael (AES):", ex)
            Exit Sub
        End Try
        outStream.Close()
        inStream.Close()

        ' Clear releases the algorithm object and its key before the next file makes a new one.
        rijndael.Clear()

        fileEndTime = Now()
        Me.UpdateStatus("Done! " & fileEndTime.Subtract(fileStartTime).ToString)

        success = True

    End Sub

#End Region

End Class
