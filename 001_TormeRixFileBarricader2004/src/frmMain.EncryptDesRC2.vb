Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Partial Public Class frmMain

#Region " Encrypt DES and RC2 "

    ''' <summary>
    ''' Each call builds a new RC2 provider; its key, IV, streams and Clear are all handled by
    ''' EncryptWith.
    ''' </summary>
    Private Sub EncryptRC2()
        rc2 = New RC2CryptoServiceProvider
        EncryptWith(rc2, "RC2")
    End Sub

    ''' <summary>
    ''' Each call builds a new DES provider, handled the same way by EncryptWith.
    ''' </summary>
    Private Sub EncryptDes()
        des = New DESCryptoServiceProvider
        EncryptWith(des, "DES")
    End Sub

    ''' <summary>
    ''' Encrypts fileName with the provider, whose IV is 8 bytes (12 Base64 characters, padded to
    ''' 24 in the header). EncryptRC2 and EncryptDes share it.
    ''' </summary>
    Private Sub EncryptWith(ByVal provider As SymmetricAlgorithm, ByVal algorithmName As String)
        ' success stays False on every early exit and turns True only after the final block is
        ' written and the streams are closed.
        success = False

        fileStartTime = Now
        Dim fi As New FileInfo(fileName)
        Dim fiName As String = fi.Name
        fi = Nothing
        AddAction("Encrypting " & fiName & " with " & algorithmName & ":", ActionType.Info, fileName)

        ' The output is the source name plus ".fbx", so report.doc becomes report.doc.fbx. Once a
        ' None answer has set overwriteNone, any existing output is refused here without a prompt.
        If File.Exists(fileName & ".fbx") AndAlso overwriteNone Then
            UpdateAction("Encrypting " & fiName & " with " & algorithmName & ":", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End If

        ' The answers work as in decryption: All sets overwriteAll for later files, Yes goes on
        ' for this file, No refuses this file, and None refuses it and sets overwriteNone.
        If File.Exists(fileName & ".fbx") AndAlso Not overwriteAll Then
            Dim overwriteDialog As New frmDialog("The file '" & fiName & ".fbx' already exists. Do you want to overwrite it?", "Overwrite")
            overwriteDialog.ShowDialog()
            Dim reply As frmDialog.TheDialogResult = overwriteDialog.Result
            overwriteDialog.Dispose()
            Select Case reply
                Case frmDialog.TheDialogResult.All
                    overwriteAll = True
                Case frmDialog.TheDialogResult.Yes
                Case frmDialog.TheDialogResult.No
                    UpdateAction("Encrypting " & fiName & " with " & algorithmName & ":", ActionType.Error)
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub
                Case frmDialog.TheDialogResult.None
                    overwriteNone = True
                    UpdateAction("Encrypting " & fiName & " with " & algorithmName & ":", ActionType.Error)
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " & fileEndTime.Subtract(fileStartTime).ToString)
                    Exit Sub
            End Select
        End If

        'begin encrypting
        Array.Copy(password, key, key.Length) ' Set key to the provider's Key
        ' The same key array serves every provider here, so its length must be a key size each
        ' provider in use accepts, or setting Key throws.
        provider.Key = key

        provider.GenerateIV() ' This needs to be done for each file!!! This generates a new IV for each file.
        ' The header starts with the hash of the password text, hashed again together with the
        ' IV's Base64 text so the check value differs per file. The IV field and the cryptUsed and
        ' strengthUsed markers follow it. Decryption reads the IV field at character 88, so this
        ' hash text must be exactly 88 characters.
        Dim header As String = HashSHA512ToBase64String(txtPassword.Text)
        header = HashSHA512ToBase64String(header & Convert.ToBase64String(provider.IV))
        header &= Convert.ToBase64String(provider.IV) & "            " & cryptUsed & strengthUsed

        Try
            inStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Catch ex As Exception
            UpdateAction("Encrypting " & fiName & " with " & algorithmName & ":", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to open file for reading! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try
        ' This is the plaintext size; the header length is added below so the loop bound and the
        ' file bar cover everything written.
        totalFileLength = inStream.Length
        Try
            outStream = New FileStream(fileName & ".fbx", FileMode.Create, FileAccess.Write)
        Catch ex As Exception
            inStream.Close()
            UpdateAction("Encrypting " & fiName & " with " & algorithmName & ":", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to create output file! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try
        ' The header counts as already written and is added to the total, so the loop ends once
        ' the whole input has been read. For example, a 5,000-byte input with an H-byte header
        ' stops when totalBytesWritten reaches 5,000 + H.
        totalBytesWritten = Encoding.ASCII.GetBytes(header).Length
        totalFileLength += totalBytesWritten
        outStream.SetLength(0)
        ' The header goes straight to outStream before the CryptoStream exists, so it stays
        ' plaintext; decryption reads it back and seeks past it.
        outStream.Write(Encoding.ASCII.GetBytes(header), 0, Encoding.ASCII.GetBytes(header).Length)

        Try
            ' The encryptor turns each write into ciphertext that lands in outStream right after
            ' the header.
            encStream = New CryptoStream(outStream, provider.CreateEncryptor, CryptoStreamMode.Write)
        Catch ex As Exception
            outStream.Close()
            inStream.Close()
            UpdateAction("Encrypting " & fiName & " with " & algorithmName & ":", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to create encryption stream! " & ex.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
            Exit Sub
        End Try

        ' The buffer is shared across files and reallocated only when the size chosen in KB
        ' changes, for example 64 giving 65,536 bytes.
        If storage.Length - 1 <> ((CInt(cmbSecurityBufferSize.SelectedItem) * 1024) - 1) Then
            ReDim storage((CInt(cmbSecurityBufferSize.SelectedItem) * 1024) - 1)
        End If

        ' ProgressBar values are Int32, so a file above Integer.MaxValue is tracked in KB:
        ' 3,221,225,472 bytes gives a maximum of 3,145,728.
        If totalFileLength > Integer.MaxValue Then 'greater than 2 GB
            pgbFile.Maximum = totalFileLength / 1024
        Else
            pgbFile.Maximum = totalFileLength
        End If
        Do While totalBytesWritten < totalFileLength
            Try
                ' Read may return fewer bytes than storage holds near the end of the input; only
                ' packageSize bytes are encrypted.
                packageSize = inStream.Read(storage, 0, storage.Length)

                encStream.Write(storage, 0, packageSize)
            Catch ex As Exception
                AbortFile(provider, "Encrypting " & fiName & " with " & algorithmName & ":", ex)
                Exit Sub
            End Try

            totalBytesWritten += packageSize
            allBytesWritten += packageSize
            If totalFileLength > Integer.MaxValue Then 'greater than 2 GB
                pgbFile.Value = totalBytesWritten / 1024
            Else
                pgbFile.Value = totalBytesWritten
            End If
            If allFilesLength > Integer.MaxValue Then 'greater than 2 GB
                pgbFiles.Value = allBytesWritten / 1024
            Else
                pgbFiles.Value = allBytesWritten
            End If
            fileEndTime = Now
            ' Speed is measured since fileStartTime; a rounded result of 0 becomes 1 so the
            ' time-left division never divides by zero. For example, 256 KB after 2 s gives 128
            ' KB/s, and 512 KB left then gives 4 s.
            kiloBytesPerSecond = totalBytesWritten / 1024 / fileEndTime.Subtract(fileStartTime).TotalSeconds
            kiloBytesPerSecond = Math.Round(kiloBytesPerSecond, 2)
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            timeLeft = TimeSpan.FromSeconds(Math.Round(((totalFileLength - totalBytesWritten) / 1024) / kiloBytesPerSecond))
            ' The unit follows the total size: bytes up to 1,024, then KB, MB and GB, each up to
            ' 1,024 of the unit; above 1 TB the label keeps its old text. Substring(0, 8) keeps
            ' hh:mm:ss while the time left is under a day.
            If totalFileLength <= 1024 Then
                lblFileProgress.Text = "Encrypting " & fiName & ". " & totalBytesWritten & " of " & totalFileLength & " bytes done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf totalFileLength / 1024 <= 1024 Then
                lblFileProgress.Text = "Encrypting " & fiName & ". " & (totalBytesWritten / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024).ToString("#,##0.00") & " KB done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf totalFileLength / 1024 / 1024 <= 1024 Then
                lblFileProgress.Text = "Encrypting " & fiName & ". " & (totalBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024).ToString("#,##0.00") & " MB done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            ElseIf totalFileLength / 1024 / 1024 / 1024 <= 1024 Then
                lblFileProgress.Text = "Encrypting " & fiName & ". " & (totalBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (totalFileLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " GB done (" & (totalBytesWritten / totalFileLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            End If
            ' The batch figures are timed from processStartTime and measured against
            ' allFilesLength.
            Dim processTime As TimeSpan = fileEndTime.Subtract(processStartTime)
            kiloBytesPerSecond = allBytesWritten / 1024 / processTime.TotalSeconds
            kiloBytesPerSecond = Math.Round(kiloBytesPerSecond, 2)
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            timeLeft = TimeSpan.FromSeconds(Math.Round(((allFilesLength - allBytesWritten) / 1024) / kiloBytesPerSecond))
            If allFilesLength <= 1024 Then
                lblFilesProgress.Text = allBytesWritten & " of " & allFilesLength & " total bytes done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf allFilesLength / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024).ToString("#,##0.00") & " total KB done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf allFilesLength / 1024 / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024).ToString("#,##0.00") & " total MB done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            ElseIf allFilesLength / 1024 / 1024 / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") & " of " & (allFilesLength / 1024 / 1024 / 1024).ToString("#,##0.00") & " total GB done (" & (allBytesWritten / allFilesLength * 100).ToString("##0.00") & " %) @ " & kiloBytesPerSecond.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & ". "
            End If
            ' Closing the CryptoStream writes a final padded block and may throw, so the error is
            ' ignored. fileName is then repointed to the partial .fbx output before DeleteFile
            ' runs; unlike decryption, no OverwriteFile call comes first.
            If cancel Then
                Try
                    encStream.Close()
                Catch
                End Try
                outStream.Close()
                inStream.Close()
                provider.Clear()
                fileName &= ".fbx"
                UpdateAction("Encrypting " & fiName & " with " & algorithmName & ":", ActionType.Error)
                fileEndTime = Now
                UpdateStatus("Cancelled! " & fileEndTime.Subtract(fileStartTime).ToString)
                DeleteFile()
                Exit Sub
            End If
            ' This pumps pending window messages so the form repaints and stays responsive; cancel
            ' is checked once per buffer.
            Application.DoEvents()
        Loop

        Try
            ' Pads and writes the last block; without it the tail of the input and the padding
            ' would be missing from the output.
            encStream.FlushFinalBlock()
            encStream.Close()
        Catch ex As Exception
            AbortFile(provider, "Encrypting " & fiName & " with " & algorithmName & ":", ex)
            Exit Sub
        End Try
        outStream.Close()
        inStream.Close()
        ' Clear runs only after the CryptoStream has finished with the provider's encryptor.
        provider.Clear()

        fileEndTime = Now
        UpdateStatus("Done! " & fileEndTime.Subtract(fileStartTime).ToString)

        success = True
    End Sub

    ''' <summary>
    ''' Ends the current file after a read or write error, or a damaged file's last block, in an
    ''' encryption or decryption: closes the streams, reports the error and removes the partial
    ''' output as a cancel does (a partial plaintext is overwritten first). success stays False.
    ''' </summary>
    Private Sub AbortFile(ByVal provider As SymmetricAlgorithm, ByVal actionText As String, ByVal fileError As Exception)
        ' Closing the CryptoStream flushes its final block and can fail with the same error again,
        ' so failures are swallowed and the cleanup after it still runs.
        Try
            encStream.Close()
        Catch
        End Try
        Try
            outStream.Close()
        Catch
        End Try
        inStream.Close()
        provider.Clear()
        UpdateAction(actionText, ActionType.Error)
        fileEndTime = Now
        UpdateStatus("An error has occurred! " & fileError.Message & " - " & fileEndTime.Subtract(fileStartTime).ToString)
        ' action picks the partial output to remove. For "encrypt" it is fileName plus ".fbx".
        ' Otherwise it is fileName minus its last four characters, or that name in the temp folder
        ' for a temp decryption, matching the paths DecryptTdes opened.
        If action = "encrypt" Then
            fileName &= ".fbx"
        Else
            fileName = fileName.Substring(0, fileName.Length - 4)
            If tempDecrypt Then fileName = Path.GetTempPath & Path.GetFileName(fileName)
            ' The overwrite is work the total did not count, so the files bar makes room for it.
            allFilesLength += New FileInfo(fileName).Length
            ' This uses the same KB scaling as the loops, so the bar's maximum fits an Int32.
            If allFilesLength > Integer.MaxValue Then pgbFiles.Maximum = allFilesLength / 1024 Else pgbFiles.Maximum = allFilesLength
            OverwriteFile()
        End If
        ' DeleteFile runs in both branches; in the decryption branch it comes after OverwriteFile.
        DeleteFile()
        ' success is set False here, and both callers also set it False on entry, so an aborted
        ' file always reports failure.
        success = False
    End Sub
#End Region

End Class
