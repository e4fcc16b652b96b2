Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Partial Public Class frmMain

#Region " Encrypt TripleDES "

    ''' <summary>
    ''' Encrypts fileName into fileName + ".fbx" with TripleDES, step for step as the Rijndael path
    ''' does. It differs in the key sizes, the 8-byte IV and the spaces padding the header. success
    ''' stays False on every early exit and is set True only after the final block is written.
    ''' </summary>
    Private Sub EncryptTDes()
        success = False
        fileStartTime = Now
        tdes = New TripleDESCryptoServiceProvider()
        Dim fi As FileInfo = New FileInfo(fileName)
        Dim fileShortName As String = fi.Name
        fi = Nothing
        AddAction("Encrypting " + fileShortName + " with TripleDES:", ActionType.Info, fileName)
        ' After a None answer, overwriteNone makes any existing .fbx be skipped without showing
        ' the dialog.
        If File.Exists(fileName + ".fbx") AndAlso overwriteNone Then
            UpdateAction("Encrypting " + fileShortName + " with TripleDES:", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Overwriting not allowed! " + fileEndTime.Subtract(fileStartTime).ToString())
            Exit Sub
        End If
        ' The cases only test reply, so their order is free. All and Yes go on to encryption; No
        ' and None exit, and None also sets overwriteNone for later files.
        If File.Exists(fileName + ".fbx") AndAlso Not overwriteAll Then
            Dim overwriteDialog As frmDialog = New frmDialog("The file '" + fileShortName + ".fbx' already exists. Do you want to overwrite it?", "Overwrite")
            overwriteDialog.ShowDialog()
            Dim reply As frmDialog.TheDialogResult = overwriteDialog.Result
            overwriteDialog.Dispose()
            Select Case reply
                Case frmDialog.TheDialogResult.All
                    overwriteAll = True
                Case frmDialog.TheDialogResult.Yes
                Case frmDialog.TheDialogResult.No
                    UpdateAction("Encrypting " + fileShortName + " with TripleDES:", ActionType.Error)
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " + fileEndTime.Subtract(fileStartTime).ToString())
                    Exit Sub
                Case frmDialog.TheDialogResult.None
                    overwriteNone = True
                    UpdateAction("Encrypting " + fileShortName + " with TripleDES:", ActionType.Error)
                    fileEndTime = Now
                    UpdateStatus("Overwriting not allowed! " + fileEndTime.Subtract(fileStartTime).ToString())
                    Exit Sub
            End Select
        End If
        ' For TripleDES only 128 and 192 bits can be selected, so key is 16 or 24 bytes, the two
        ' sizes the provider takes, filled from the start of password. The Key setter throws
        ' CryptographicException for a weak key, such as one whose first two 8-byte parts are
        ' equal.
        Array.Copy(password, key, key.Length)
        tdes.Key = key
        ' TripleDES has an 8-byte block, so the IV is 8 bytes, which is 12 characters in Base64.
        tdes.GenerateIV()
        Dim header As String = HashSHA512ToBase64String(txtPassword.Text)
        header = HashSHA512ToBase64String(header + Convert.ToBase64String(tdes.IV))
        ' Twelve spaces after the 12 IV characters make the IV field 24 characters wide, the width
        ' of a 16-byte Rijndael IV in Base64.
        header = header + Convert.ToBase64String(tdes.IV) + "            "
        ' cryptUsed is "04" here, and strengthUsed is "02" or "03" for 128 or 192 bits.
        header = header + cryptUsed + strengthUsed
        Try
            ' A failure here exits before the output is opened, so no .fbx is created or changed.
            inStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Catch ex As Exception
            UpdateAction("Encrypting " + fileShortName + " with TripleDES:", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to open file for reading! " + ex.Message + " - " + fileEndTime.Subtract(fileStartTime).ToString())
            Exit Sub
        End Try
        totalFileLength = inStream.Length
        Try
            ' OpenOrCreate does not shorten an existing file. SetLength(0) below does, so no bytes
            ' of an older, longer .fbx remain after the new data.
            outStream = New FileStream(fileName + ".fbx", FileMode.OpenOrCreate, FileAccess.Write)
        Catch ex As Exception
            inStream.Close()
            UpdateAction("Encrypting " + fileShortName + " with TripleDES:", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to create output file! " + ex.Message + " - " + fileEndTime.Subtract(fileStartTime).ToString())
            Exit Sub
        End Try
        ' Counting starts at the header size and the total includes it. A 5,000-byte file with an
        ' H-byte header runs from H to 5,000 + H, so the loop ends once every source byte has been
        ' read.
        totalBytesWritten = Encoding.ASCII.GetBytes(header).Length
        totalFileLength += totalBytesWritten
        outStream.SetLength(0)
        ' The header goes out before the CryptoStream exists, so it is stored unencrypted and its
        ' IV and codes can be read before decrypting.
        outStream.Write(Encoding.ASCII.GetBytes(header), 0, Encoding.ASCII.GetBytes(header).Length)
        Try
            ' The provider's defaults are CBC with PKCS7 padding, so the body grows to the next
            ' multiple of 8. A 5,000-byte file is already a multiple of 8, so it gains a whole
            ' padding block and becomes 5,008 bytes.
            encStream = New CryptoStream(outStream, tdes.CreateEncryptor(), CryptoStreamMode.Write)
        Catch ex As Exception
            UpdateAction("Encrypting " + fileShortName + " with TripleDES:", ActionType.Error)
            fileEndTime = Now
            UpdateStatus("Unable to create encryption stream! " + ex.Message + " - " + fileEndTime.Subtract(fileStartTime).ToString())
            Exit Sub
        End Try
        ' The buffer survives between files and is rebuilt only when the KB setting differs. For
        ' example, 32 gives 32,768 bytes, indices 0 to 32,767.
        If storage.Length - 1 <> (Convert.ToInt32(cmbSecurityBufferSize.SelectedItem) * 1024) - 1 Then
            ReDim storage(Convert.ToInt32(cmbSecurityBufferSize.SelectedItem) * 1024 - 1)
        End If
        ' Maximum and Value are Integers, so a file over Integer.MaxValue bytes is tracked in KB
        ' on both.
        If totalFileLength > Integer.MaxValue Then
            pgbFile.Maximum = Convert.ToInt32(totalFileLength / 1024)
        Else
            pgbFile.Maximum = Convert.ToInt32(totalFileLength)
        End If
        While totalBytesWritten < totalFileLength
            Try
                ' The last Read returns fewer than storage.Length bytes. Writing only packageSize
                ' bytes keeps the rest of the buffer out of the ciphertext.
                packageSize = inStream.Read(storage, 0, storage.Length)
                encStream.Write(storage, 0, packageSize)
            Catch ex As Exception
                AbortFile(tdes, "Encrypting " + fileShortName + " with TripleDES:", ex)
                Exit Sub
            End Try
            totalBytesWritten += packageSize
            ' This counter excludes the header, as CountFiles leaves headers out of
            ' allFilesLength, so the overall bar ends at its total.
            allBytesWritten += packageSize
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
            fileEndTime = Now
            ' KB/s since this file began. For example, 1,536,000 bytes in 3 seconds gives 1,500 /
            ' 3 = 500.
            kiloBytesPerSecond = Math.Round((totalBytesWritten / 1024) / fileEndTime.Subtract(fileStartTime).TotalSeconds, 2)
            ' A speed that rounds to 0 is replaced by 1, so the time left is never infinite, which
            ' TimeSpan.FromSeconds would reject.
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            timeLeft = TimeSpan.FromSeconds(Math.Round(((totalFileLength - totalBytesWritten) / 1024) / kiloBytesPerSecond))
            ' The unit is bytes, KB, MB or GB, whichever keeps the total at most 1024. For
            ' example, 800 bytes shows as bytes and 500,000 bytes shows 488.28 KB. A total above
            ' 1024 GB updates nothing. Substring(0, 8) keeps the hh:mm:ss of a span under a day.
            If totalFileLength <= 1024 Then
                lblFileProgress.Text = "Encrypting " + _
                fileShortName + ". " + _
                totalBytesWritten.ToString() + " of " + _
                totalFileLength.ToString() + " bytes done (" + _
                (totalBytesWritten / totalFileLength * 100).ToString("##0.00") + " %) @ " + _
                kiloBytesPerSecond.ToString("#,##0.00") + " KB/s - Time left: " + _
                timeLeft.ToString.Substring(0, 8) + "."
            ElseIf totalFileLength / 1024 <= 1024 Then
                lblFileProgress.Text = "Encrypting " + _
                fileShortName + ". " + _
                (totalBytesWritten / 1024).ToString("#,##0.00") + " of " + _
                (totalFileLength / 1024).ToString("#,##0.00") + " KB done (" + _
                (totalBytesWritten / totalFileLength * 100).ToString("##0.00") + " %) @ " + _
                kiloBytesPerSecond.ToString("#,##0.00") + " KB/s - Time left: " + _
                timeLeft.ToString.Substring(0, 8) + "."
            ElseIf totalFileLength / 1024 / 1024 <= 1024 Then
                lblFileProgress.Text = "Encrypting " + _
                fileShortName + ". " + _
                (totalBytesWritten / 1024 / 1024).ToString("#,##0.00") + " of " + _
                (totalFileLength / 1024 / 1024).ToString("#,##0.00") + " MB done (" + _
                (totalBytesWritten / totalFileLength * 100).ToString("##0.00") + " %) @ " + _
                kiloBytesPerSecond.ToString("#,##0.00") + " KB/s - Time left: " + _
                timeLeft.ToString.Substring(0, 8) + "."
            ElseIf totalFileLength / 1024 / 1024 / 1024 <= 1024 Then
                lblFileProgress.Text = "Encrypting " + _
                fileShortName + ". " + _
                (totalBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") + " of " + _
                (totalFileLength / 1024 / 1024 / 1024).ToString("#,##0.00") + " GB done (" + _
                (totalBytesWritten / totalFileLength * 100).ToString("##0.00") + " %) @ " + _
                kiloBytesPerSecond.ToString("#,##0.00") + " KB/s - Time left: " + _
                timeLeft.ToString.Substring(0, 8) + "."
            End If
            ' The overall figures start from processStartTime and use allBytesWritten, so they
            ' span all files processed so far.
            kiloBytesPerSecond = Math.Round((allBytesWritten / 1024) / fileEndTime.Subtract(processStartTime).TotalSeconds, 2)
            If kiloBytesPerSecond = 0 Then kiloBytesPerSecond = 1
            timeLeft = TimeSpan.FromSeconds(Math.Round(((allFilesLength - allBytesWritten) / 1024) / kiloBytesPerSecond))
            If allFilesLength <= 1024 Then
                lblFilesProgress.Text = allBytesWritten.ToString() + " of " + _
                allFilesLength.ToString() + " total bytes done (" + _
                (allBytesWritten / allFilesLength * 100).ToString("##0.00") + " %) @ " + _
                kiloBytesPerSecond.ToString("#,##0.00") + " KB/s - Time left: " + _
                timeLeft.ToString.Substring(0, 8) + ". "
            ElseIf allFilesLength / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024).ToString("#,##0.00") + " of " + _
                (allFilesLength / 1024).ToString("#,##0.00") + " total KB done (" + _
                (allBytesWritten / allFilesLength * 100).ToString("##0.00") + " %) @ " + _
                kiloBytesPerSecond.ToString("#,##0.00") + " KB/s - Time left: " + _
                timeLeft.ToString.Substring(0, 8) + ". "
            ElseIf allFilesLength / 1024 / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024).ToString("#,##0.00") + " of " + _
                (allFilesLength / 1024 / 1024).ToString("#,##0.00") + " total MB done (" + _
                (allBytesWritten / allFilesLength * 100).ToString("##0.00") + " %) @ " + _
                kiloBytesPerSecond.ToString("#,##0.00") + " KB/s - Time left: " + _
                timeLeft.ToString.Substring(0, 8) + ". "
            ElseIf allFilesLength / 1024 / 1024 / 1024 <= 1024 Then
                lblFilesProgress.Text = (allBytesWritten / 1024 / 1024 / 1024).ToString("#,##0.00") + " of " + _
                (allFilesLength / 1024 / 1024 / 1024).ToString("#,##0.00") + " total GB done (" + _
                (allBytesWritten / allFilesLength * 100).ToString("##0.00") + " %) @ " + _
                kiloBytesPerSecond.ToString("#,##0.00") + " KB/s - Time left: " + _
                timeLeft.ToString.Substring(0, 8) + ". "
            End If
            ' cancel is checked once per chunk; on cancel the partial .fbx is removed instead of
            ' completed.
            If cancel Then
                Try
                    ' The CryptoStream closes outStream with it. A failure while writing its last
                    ' block is swallowed, since the file is about to be deleted.
                    encStream.Close()
                Catch
                End Try
                outStream.Close()
                inStream.Close()
                tdes.Clear()
                ' From here fileName holds the .fbx path, not the source path, when DeleteFile
                ' runs.
                fileName += ".fbx"
                UpdateAction("Encrypting " + fileShortName + " with TripleDES:", ActionType.Error)
                fileEndTime = Now
                UpdateStatus("Cancelled! " + fileEndTime.Subtract(fileStartTime).ToString())
                DeleteFile()
                Exit Sub
            End If
            ' Lets the form repaint and handle clicks between chunks.
            Application.DoEvents()
        End While
        Try
            ' Without FlushFinalBlock the padded last block would never be written and the output
            ' would end short.
            encStream.FlushFinalBlock()
            encStream.Close()
        Catch ex As Exception
            AbortFile(tdes, "Encrypting " + fileShortName + " with TripleDES:", ex)
            Exit Sub
        End Try
        outStream.Close()
        inStream.Close()
        ' Clear releases the provider and its key; the next file creates a new one.
        tdes.Clear()
        fileEndTime = Now
        UpdateStatus("Done! " + fileEndTime.Subtract(fileStartTime).ToString())
        success = True
    End Sub

#End Region

End Class
