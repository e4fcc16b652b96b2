Option Strict On
Option Explicit On
Imports System.IO
Imports System.Security.Cryptography

Partial Public Class frmDecrypt

    ''' <summary>
    ''' Text block kept whole from the file: its last four characters pick the algorithm and the key
    ''' size, characters 88 to 111 hold the Base64 IV, and its Length is part of the offset where
    ''' the encrypted data begins.
    ''' </summary>
    Private header As String
    ''' <summary>
    ''' Raw password bytes. Only the leading key.Length bytes are used, so the array must be at
    ''' least as long as the key size the header picks, which is at most 32 bytes.
    ''' </summary>
    Private password() As Byte
    ''' <summary>
    ''' Decrypt sizes this from the header before it calls any decryptor, and the decryptor then
    ''' fills it from password.
    ''' </summary>
    Private key() As Byte
    Private IV() As Byte
    ''' <summary>
    ''' Whether to launch the decrypted file afterwards. A decryptor clears it when the user
    ''' cancels, and Decrypt reads it after that decryptor returns.
    ''' </summary>
    Private runIt As Boolean

    ''' <summary>
    ''' Only stores state. The work starts from the Load handler, so header and password must be
    ''' complete when the form is built.
    ''' </summary>
    Public Sub New(ByVal header As String, ByVal password() As Byte, ByVal runIt As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.header = header
        Me.password = password
        Me.runIt = runIt

    End Sub

    ''' <summary>
    ''' Parses the header, runs one decryptor, then launches the output if runIt still holds and
    ''' closes the form. This is the whole run, because Load calls it synchronously.
    ''' </summary>
    Private Sub Decrypt()
        Dim algorithm As String

        ' The last two characters give the key length
        Select Case header.Substring(header.Length - 2, 2)
            ' Key sizes in bytes: "01" is 8, "02" is 16, "03" is 24 and "04" is 32. For example, a
            ' header ending in "0302" means algorithm "03" (Rijndael) with a 16-byte key.
            Case "01"
                key = New Byte(7) {}
            Case "02"
                key = New Byte(15) {}
            Case "03"
                key = New Byte(23) {}
            Case "04"
                key = New Byte(31) {}
        End Select

        ' The two before them give the algorithm
        algorithm = header.Substring(header.Length - 4, 2)
        ' Algorithm codes: "01" is DES, "02" is RC2, "03" is Rijndael and "04" is TripleDES. Each
        ' decryptor uses the key array sized above.
        If algorithm = "01" Then
            DecryptDES()
        ElseIf algorithm = "02" Then
            DecryptRC2()
        ElseIf algorithm = "03" Then
            DecryptRijndael()
        ElseIf algorithm = "04" Then
            DecryptTDES()
        End If

        ' Repeats the drive test each decryptor made, so the path launched is the one the output
        ' was written to: the temp folder for unknown or CD-ROM drives, otherwise beside the
        ' executable.
        If modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_UNKNOWN OrElse _
            modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_CDROM Then
            If runIt Then
                ' Temp folder plus the executable's file name minus its last four characters,
                ' wrapped in double quotes. For example, "report.pdf.exe" launches "report.pdf"
                ' from the temp folder.
                Call Process.Start("""" & Path.GetTempPath & Path.GetFileName(Application.ExecutablePath).Substring(0, Path.GetFileName(Application.ExecutablePath).Length - 4) & """")
            End If
        Else
            If runIt Then
                ' The full executable path minus its last four characters, so "...\report.pdf.exe"
                ' starts "...\report.pdf" through Process.Start.
                Call Process.Start("""" & Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4) & """")
            End If
        End If
        ' Closes the form from inside Decrypt, which runs during Load, so the window stays open
        ' only while decryption runs.
        Close()

    End Sub

    ''' <summary>
    ''' Decrypts with DES. It first asks where to write and whether to overwrite, then builds the
    ''' key and IV and streams the bytes that follow the executable stub and header through a
    ''' decrypting CryptoStream into the output file. Progress controls update after each 32 KB
    ''' chunk. The RC2, Rijndael and TripleDES methods below follow the same steps with a different
    ''' algorithm object.
    ''' </summary>
    Private Sub DecryptDES()
        Dim startTime As Date
        Dim endTime As Date
        Dim FileEncrypted As FileStream
        Dim currentKB As Double
        Dim totalBytes As Long
        Dim timeLeft As TimeSpan
        Dim FileDecrypted As FileStream
        Dim Length As Integer
        Dim Buffer() As Byte
        Dim CryptoStream As System.Security.Cryptography.CryptoStream
        Dim bytesRead As Long
        Dim bytesLeft As Long

        ' Start time for the KB/s rate shown in the label.
        startTime = Now
        Dim DES As New DESCryptoServiceProvider
        ' Only the file name is kept. It labels the progress and builds the temp-folder output
        ' name.
        Dim exeFile As FileInfo = New FileInfo(Application.ExecutablePath)
        Dim FileName As String = exeFile.Name
        exeFile = Nothing

        ' On unknown or CD-ROM drives the output goes to the temp folder instead of beside the
        ' executable, and the user may refuse.
        If modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_UNKNOWN OrElse _
            modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_CDROM Then
            If MessageBox.Show(Me, "This file is located on a non writable medium and will be" & _
                                            " decrypted to your temp folder." & vbCrLf & _
                                            "If this is not acceptable click 'Cancel', copy the file to a writable" & _
                                            " medium and run it again.", "Location", _
                                            MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                ' Cancelling clears runIt so Decrypt launches nothing. This returns before any
                ' file is opened.
                runIt = False
                Exit Sub
            End If
            ' The output name is the executable's name without its last four characters, the
            ' length of ".exe", so "notes.txt.exe" becomes "notes.txt".
            If File.Exists(Path.GetTempPath & FileName.Substring(0, FileName.Length - 4)) Then
                If MessageBox.Show("The target file already exists. Do you want to overwrite it?", _
                                    "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    runIt = False
                    Exit Sub
                End If
            End If
        Else
            ' The same stripping is applied to the full path when writing next to the executable.
            If File.Exists(Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4)) Then
                If MessageBox.Show("The target file already exists. Do you want to overwrite it?", _
                                        "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    runIt = False
                    Exit Sub
                End If
            End If
        End If

        ' Takes the first key.Length bytes of password. With key code "01" that is the first 8
        ' bytes, the key size DES requires.
        Array.Copy(password, key, key.Length)
        DES.Key = key
        ' Characters 88 to 111 of header hold the Base64 IV. Trim drops surrounding whitespace, so
        ' a value shorter than 24 characters can sit in the slot, such as the 12 characters an
        ' 8-byte DES IV encodes to.
        DES.IV = Convert.FromBase64String(header.Substring(88, 24).Trim)

        ' The running executable is the input; the encrypted data sits after its stub and header.
        FileEncrypted = New FileStream(Application.ExecutablePath, FileMode.Open, FileAccess.Read)
        ' Whole file length, with the stub and header included, so the totals and percentages
        ' below count those bytes too.
        totalBytes = FileEncrypted.Length

        ' Skips exeLength bytes of stub plus header.Length to reach the first encrypted byte. A
        ' 40,000 stub and a 120-character header put the start at offset 40,120.
        FileEncrypted.Position = exeLength + header.Length

        ' Counting starts at that offset, so the bar starts partly filled and reaches totalBytes
        ' at the end of the file.
        bytesRead = exeLength + header.Length

        If modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_UNKNOWN OrElse _
            modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_CDROM Then
            ' FileMode.Create replaces any existing file, which the overwrite prompt above has
            ' allowed.
            FileDecrypted = New FileStream(Path.GetTempPath & FileName.Substring(0, FileName.Length - 4), FileMode.Create, FileAccess.Write)
        Else
            FileDecrypted = New FileStream(Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4), FileMode.Create, FileAccess.Write)
        End If

        FileDecrypted.SetLength(0)
        ' Write mode: ciphertext written into CryptoStream comes out as plaintext in
        ' FileDecrypted.
        CryptoStream = New CryptoStream(FileDecrypted, DES.CreateDecryptor, CryptoStreamMode.Write)
        Buffer = New Byte(32767) {}

        ' ProgressBar.Maximum is an Integer, so files over 2,147,483,647 bytes are tracked in KB.
        ' A 3 GB file of 3,221,225,472 bytes gets a Maximum of 3,145,728.
        If totalBytes > Int32.MaxValue Then
            pgbFile.Maximum = CInt(totalBytes / 1024)
        Else
            pgbFile.Maximum = CInt(totalBytes)
        End If

        ' Each Read returns up to 32,768 bytes, fewer on the last chunk. The loop ends once the
        ' count reaches the file length.
        While bytesRead < totalBytes
            Length = FileEncrypted.Read(Buffer, 0, Buffer.Length)
            ' Only Length bytes are passed, so a short final read does not push leftover buffer
            ' contents into the decryptor.
            CryptoStream.Write(Buffer, 0, Length)

            bytesRead = bytesRead + Length

            ' Uses the same scaling as Maximum so that Value stays in range.
            If totalBytes > Int32.MaxValue Then
                pgbFile.Value = CInt(bytesRead / 1024)
            Else
                pgbFile.Value = CInt(bytesRead)
            End If

            endTime = Now

            ' Average rate since the start in KB/s, rounded to two places. For example, 5,120 KB
            ' after 2 seconds gives 2,560. bytesRead includes the skipped stub and header, so
            ' those bytes count as done.
            currentKB = Math.Round(bytesRead / 1024 / endTime.Subtract(startTime).TotalSeconds, 2)
            ' A zero rate would divide by zero in the time-left step, so it is raised to 1.
            If currentKB = 0 Then
                currentKB = 1
            End If

            bytesLeft = totalBytes - bytesRead

            ' Remaining KB divided by the rate. For example, 10,240 KB left at 2,560 KB/s gives 4
            ' seconds.
            timeLeft = TimeSpan.FromSeconds(Math.Round(bytesLeft / 1024 / currentKB))
            ' The unit follows the total size: bytes up to 1,024, then KB up to 1,024 KB, MB up to
            ' 1,024 MB and GB up to 1,024 GB. A larger total leaves the label unchanged.
            If totalBytes <= 1024 Then
                ' The first eight characters of the TimeSpan text give hh:mm:ss for times under a
                ' day.
                lblFileProgress.Text = "Decrypting " & FileName & ". " & bytesRead & " of " & totalBytes & " bytes done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            Else
                If (totalBytes / 1024) <= 1024 Then
                    lblFileProgress.Text = "Decrypting " & FileName & ". " & (bytesRead / 1024).ToString("#,##0.00") & " of " & (totalBytes / 1024).ToString("#,##0.00") & " KB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                Else
                    If ((totalBytes / 1024) / 1024) <= 1024 Then
                        lblFileProgress.Text = "Decrypting " & FileName & ". " & ((bytesRead / 1024) / 1024).ToString("#,##0.00") & " of " & ((totalBytes / 1024) / 1024).ToString("#,##0.00") & " MB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                    Else
                        If (((totalBytes / 1024) / 1024) / 1024) <= 1024 Then
                            lblFileProgress.Text = "Decrypting " & FileName & ". " & (((bytesRead / 1024) / 1024) / 1024).ToString("#,##0.00") & " of " & (((totalBytes / 1024) / 1024) / 1024).ToString("#,##0.00") & " GB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                        End If
                    End If
                End If
            End If

            ' The loop runs on the UI thread, so this lets the bar and label repaint and the
            ' window respond between chunks.
            Application.DoEvents()
        End While

        ' Writes the last block and strips the padding. A wrong key or IV can raise
        ' CryptographicException here.
        CryptoStream.FlushFinalBlock()
        ' Closes the crypto stream first, then the output file, then the executable.
        CryptoStream.Close()
        FileDecrypted.Close()
        FileEncrypted.Close()
        ' Releases the provider's resources, including its key material.
        DES.Clear()
        endTime = Now

    End Sub
    ''' <summary>
    ''' RC2 version of DecryptDES: the same prompts, offsets, buffer and progress reporting, with an
    ''' RC2CryptoServiceProvider doing the decryption.
    ''' </summary>
    Private Sub DecryptRC2()
        Dim startTime As Date
        Dim endTime As Date
        Dim FileEncrypted As FileStream
        Dim currentKB As Double
        Dim totalBytes As Long
        Dim timeLeft As TimeSpan
        Dim FileDecrypted As FileStream
        Dim Length As Integer
        Dim Buffer() As Byte
        Dim CryptoStream As System.Security.Cryptography.CryptoStream
        Dim bytesRead As Long
        Dim bytesLeft As Long

        startTime = Now
        Dim RC2 As New RC2CryptoServiceProvider
        Dim exeFile As FileInfo = New FileInfo(Application.ExecutablePath)
        Dim FileName As String = exeFile.Name
        exeFile = Nothing

        ' Same location and overwrite prompts as DecryptDES. Any refusal clears runIt and returns
        ' before any stream is opened.
        If modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_UNKNOWN OrElse _
            modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_CDROM Then
            If MessageBox.Show(Me, "This file is located on a non writable medium and will be" & _
                                            " decrypted to your temp folder." & vbCrLf & _
                                            "If this is not acceptable click 'Cancel', copy the file to a writable" & _
                                            " medium and run it again.", "Location", _
                                            MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                runIt = False
                Exit Sub
            End If
            If File.Exists(Path.GetTempPath & FileName.Substring(0, FileName.Length - 4)) Then
                If MessageBox.Show("The target file already exists. Do you want to overwrite it?", _
                                    "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    runIt = False
                    Exit Sub
                End If
            End If
        Else
            If File.Exists(Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4)) Then
                If MessageBox.Show("The target file already exists. Do you want to overwrite it?", _
                                        "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    runIt = False
                    Exit Sub
                End If
            End If
        End If

        ' The key is the leading bytes of password, as many as the header's key code sized the
        ' array for.
        Array.Copy(password, key, key.Length)
        RC2.Key = key
        ' The IV comes from the same Base64 slot at characters 88 to 111 of header.
        RC2.IV = Convert.FromBase64String(header.Substring(88, 24).Trim)

        FileEncrypted = New FileStream(Application.ExecutablePath, FileMode.Open, FileAccess.Read)
        totalBytes = FileEncrypted.Length

        ' The payload starts after exeLength bytes of stub plus the header, as in DecryptDES.
        FileEncrypted.Position = exeLength + header.Length

        bytesRead = exeLength + header.Length

        If modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_UNKNOWN OrElse _
            modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_CDROM Then
            FileDecrypted = New FileStream(Path.GetTempPath & FileName.Substring(0, FileName.Length - 4), FileMode.Create, FileAccess.Write)
        Else
            FileDecrypted = New FileStream(Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4), FileMode.Create, FileAccess.Write)
        End If

        ' CryptoStream in write mode decrypts whatever is written to it into the emptied output
        ' file.
        FileDecrypted.SetLength(0)
        CryptoStream = New CryptoStream(FileDecrypted, RC2.CreateDecryptor, CryptoStreamMode.Write)
        Buffer = New Byte(32767) {}
        ' Files past Int32.MaxValue bytes are tracked in KB so that Maximum fits an Integer.
        If totalBytes > Int32.MaxValue Then
            pgbFile.Maximum = CInt(totalBytes / 1024)
        Else
            pgbFile.Maximum = CInt(totalBytes)
        End If

        ' The same 32 KB read-decrypt-write loop. Only the bytes actually read are written each
        ' pass.
        While bytesRead < totalBytes
            Length = FileEncrypted.Read(Buffer, 0, Buffer.Length)
            CryptoStream.Write(Buffer, 0, Length)

            bytesRead = bytesRead + Length

            If totalBytes > Int32.MaxValue Then
                pgbFile.Value = CInt(bytesRead / 1024)
            Else
                pgbFile.Value = CInt(bytesRead)
            End If

            endTime = Now

            ' Average KB/s since the start, raised to 1 when zero, so the time-left division never
            ' divides by zero.
            currentKB = Math.Round(bytesRead / 1024 / endTime.Subtract(startTime).TotalSeconds, 2)
            If currentKB = 0 Then
                currentKB = 1
            End If

            bytesLeft = totalBytes - bytesRead

            timeLeft = TimeSpan.FromSeconds(Math.Round(bytesLeft / 1024 / currentKB))

            ' Same unit choice as DecryptDES: bytes, KB, MB or GB by total size. Nothing is shown
            ' past 1,024 GB.
            If totalBytes <= 1024 Then
                lblFileProgress.Text = "Decrypting " & FileName & ". " & bytesRead & " of " & totalBytes & " bytes done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            Else
                If (totalBytes / 1024) <= 1024 Then
                    lblFileProgress.Text = "Decrypting " & FileName & ". " & (bytesRead / 1024).ToString("#,##0.00") & " of " & (totalBytes / 1024).ToString("#,##0.00") & " KB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                Else
                    If ((totalBytes / 1024) / 1024) <= 1024 Then
                        lblFileProgress.Text = "Decrypting " & FileName & ". " & ((bytesRead / 1024) / 1024).ToString("#,##0.00") & " of " & ((totalBytes / 1024) / 1024).ToString("#,##0.00") & " MB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                    Else
                        If (((totalBytes / 1024) / 1024) / 1024) <= 1024 Then
                            lblFileProgress.Text = "Decrypting " & FileName & ". " & (((bytesRead / 1024) / 1024) / 1024).ToString("#,##0.00") & " of " & (((totalBytes / 1024) / 1024) / 1024).ToString("#,##0.00") & " GB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                        End If
                    End If
                End If
            End If

            ' Pumps window messages so progress repaints between chunks.
            Application.DoEvents()
        End While
        ' Flushes the final block and padding before the streams close; a wrong key can fail here.
        CryptoStream.FlushFinalBlock()
        CryptoStream.Close()
        FileDecrypted.Close()
        FileEncrypted.Close()
        RC2.Clear()
        endTime = Now

    End Sub
    ''' <summary>
    ''' Rijndael version, using RijndaelManaged. Its key must be 16, 24 or 32 bytes, which means key
    ''' codes "02" to "04".
    ''' </summary>
    Private Sub DecryptRijndael()
        Dim startTime As Date
        Dim endTime As Date
        Dim FileEncrypted As FileStream
        Dim currentKB As Double
        Dim totalBytes As Long
        Dim timeLeft As TimeSpan
        Dim fileDecrypted As FileStream
        Dim Length As Integer
        Dim Buffer() As Byte
        Dim CryptoStream As System.Security.Cryptography.CryptoStream
        Dim bytesRead As Long
        Dim bytesLeft As Long

        startTime = Now
        Dim Rijndael As New RijndaelManaged
        Dim exeFile As FileInfo = New FileInfo(Application.ExecutablePath)
        Dim FileName As String = exeFile.Name
        exeFile = Nothing

        ' Same location and overwrite prompts. Cancelling clears runIt and returns without
        ' writing.
        If modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_UNKNOWN OrElse _
            modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_CDROM Then
            If MessageBox.Show(Me, "This file is located on a non writable medium and will be" & _
                                            " decrypted to your temp folder." & vbCrLf & _
                                            "If this is not acceptable click 'Cancel', copy the file to a writable" & _
                                            " medium and run it again.", "Location", _
                                            MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                runIt = False
                Exit Sub
            End If
            If File.Exists(Path.GetTempPath & FileName.Substring(0, FileName.Length - 4)) Then
                If MessageBox.Show("The target file already exists. Do you want to overwrite it?", _
                                    "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    runIt = False
                    Exit Sub
                End If
            End If
        Else
            If File.Exists(Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4)) Then
                If MessageBox.Show("The target file already exists. Do you want to overwrite it?", _
                                        "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    runIt = False
                    Exit Sub
                End If
            End If
        End If

        Array.Copy(password, key, key.Length)
        Rijndael.Key = key
        ' A 16-byte IV, the default block size of RijndaelManaged, encodes to exactly 24 Base64
        ' characters and fills the slot.
        Rijndael.IV = Convert.FromBase64String(header.Substring(88, 24).Trim)

        FileEncrypted = New FileStream(Application.ExecutablePath, FileMode.Open, FileAccess.Read)
        totalBytes = FileEncrypted.Length

        ' The stub and the header are skipped, and the count starts there, as in the other
        ' decryptors.
        FileEncrypted.Position = exeLength + header.Length
        bytesRead = exeLength + header.Length

        If modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_UNKNOWN OrElse _
            modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_CDROM Then
            fileDecrypted = New FileStream(Path.GetTempPath & FileName.Substring(0, FileName.Length - 4), FileMode.Create, FileAccess.Write)
        Else
            fileDecrypted = New FileStream(Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4), FileMode.Create, FileAccess.Write)
        End If

        ' The output is truncated before the decrypting stream is attached.
        fileDecrypted.SetLength(0)
        CryptoStream = New CryptoStream(fileDecrypted, Rijndael.CreateDecryptor, CryptoStreamMode.Write)
        Buffer = New Byte(32767) {}
        ' Scales to KB above Int32.MaxValue bytes so the bar values fit an Integer.
        If totalBytes > Int32.MaxValue Then
            pgbFile.Maximum = CInt(totalBytes / 1024)
        Else
            pgbFile.Maximum = CInt(totalBytes)
        End If

        ' Reads up to 32,768 bytes per pass until the count reaches the file length.
        While bytesRead < totalBytes
            Length = FileEncrypted.Read(Buffer, 0, Buffer.Length)
            CryptoStream.Write(Buffer, 0, Length)

            bytesRead = bytesRead + Length

            If totalBytes > Int32.MaxValue Then
                pgbFile.Value = CInt(bytesRead / 1024)
            Else
                pgbFile.Value = CInt(bytesRead)
            End If

            endTime = Now

            ' Rate and time left are computed as in DecryptDES; the zero-rate floor avoids
            ' division by zero.
            currentKB = Math.Round(bytesRead / 1024 / endTime.Subtract(startTime).TotalSeconds, 2)
            If currentKB = 0 Then
                currentKB = 1
            End If

            bytesLeft = totalBytes - bytesRead

            timeLeft = TimeSpan.FromSeconds(Math.Round(bytesLeft / 1024 / currentKB))

            ' The unit is chosen by total size, as in the other decryptors.
            If totalBytes <= 1024 Then
                lblFileProgress.Text = "Decrypting " & FileName & ". " & bytesRead & " of " & totalBytes & " bytes done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            Else
                If (totalBytes / 1024) <= 1024 Then
                    lblFileProgress.Text = "Decrypting " & FileName & ". " & (bytesRead / 1024).ToString("#,##0.00") & " of " & (totalBytes / 1024).ToString("#,##0.00") & " KB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                Else
                    If ((totalBytes / 1024) / 1024) <= 1024 Then
                        lblFileProgress.Text = "Decrypting " & FileName & ". " & ((bytesRead / 1024) / 1024).ToString("#,##0.00") & " of " & ((totalBytes / 1024) / 1024).ToString("#,##0.00") & " MB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                    Else
                        If (((totalBytes / 1024) / 1024) / 1024) <= 1024 Then
                            lblFileProgress.Text = "Decrypting " & FileName & ". " & (((bytesRead / 1024) / 1024) / 1024).ToString("#,##0.00") & " of " & (((totalBytes / 1024) / 1024) / 1024).ToString("#,##0.00") & " GB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                        End If
                    End If
                End If
            End If

            ' Keeps the form responsive while this loop holds the UI thread.
            Application.DoEvents()
        End While
        ' Final block and padding, then the streams close and the provider is cleared.
        CryptoStream.FlushFinalBlock()
        CryptoStream.Close()
        fileDecrypted.Close()
        FileEncrypted.Close()
        Rijndael.Clear()
        endTime = Now

    End Sub
    ''' <summary>
    ''' TripleDES version, using TripleDESCryptoServiceProvider. Its key must be 16 or 24 bytes,
    ''' which means key codes "02" or "03".
    ''' </summary>
    Private Sub DecryptTDES()
        Dim startTime As Date
        Dim endTime As Date
        Dim FileEncrypted As FileStream
        Dim currentKB As Double
        Dim totalBytes As Long
        Dim timeLeft As TimeSpan
        Dim FileDecrypted As FileStream
        Dim Length As Integer
        Dim Buffer() As Byte
        Dim CryptoStream As System.Security.Cryptography.CryptoStream
        Dim bytesRead As Long
        Dim bytesLeft As Long

        startTime = Now
        Dim TDES As New TripleDESCryptoServiceProvider
        Dim exeFile As FileInfo = New FileInfo(Application.ExecutablePath)
        Dim FileName As String = exeFile.Name
        exeFile = Nothing

        ' Same location and overwrite prompts as the other decryptors. A refusal clears runIt.
        If modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_UNKNOWN OrElse _
            modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_CDROM Then
            If MessageBox.Show(Me, "This file is located on a non writable medium and will be" & _
                                            " decrypted to your temp folder." & vbCrLf & _
                                            "If this is not acceptable click 'Cancel', copy the file to a writable" & _
                                            " medium and run it again.", "Location", _
                                            MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                runIt = False
                Exit Sub
            End If
            If File.Exists(Path.GetTempPath & FileName.Substring(0, FileName.Length - 4)) Then
                If MessageBox.Show("The target file already exists. Do you want to overwrite it?", _
                                    "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    runIt = False
                    Exit Sub
                End If
            End If
        Else
            If File.Exists(Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4)) Then
                If MessageBox.Show("The target file already exists. Do you want to overwrite it?", _
                                        "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    runIt = False
                    Exit Sub
                End If
            End If
        End If

        ' The leading password bytes form the key, 16 or 24 of them as the header's key code sets.
        Array.Copy(password, key, key.Length)
        TDES.Key = key
        ' An 8-byte TripleDES IV encodes to 12 Base64 characters, and Trim removes the slack left
        ' in the 24-character slot.
        TDES.IV = Convert.FromBase64String(header.Substring(88, 24).Trim)

        FileEncrypted = New FileStream(Application.ExecutablePath, FileMode.Open, FileAccess.Read)
        totalBytes = FileEncrypted.Length

        ' Seeks past the stub and header to the first encrypted byte.
        FileEncrypted.Position = exeLength + header.Length

        bytesRead = exeLength + header.Length

        If modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_UNKNOWN OrElse _
            modAPI.GetDriveType(Path.GetPathRoot(Application.ExecutablePath)) = modAPI.DriveTypes.DRIVE_CDROM Then
            FileDecrypted = New FileStream(Path.GetTempPath & FileName.Substring(0, FileName.Length - 4), FileMode.Create, FileAccess.Write)
        Else
            FileDecrypted = New FileStream(Application.ExecutablePath.Substring(0, Application.ExecutablePath.Length - 4), FileMode.Create, FileAccess.Write)
        End If

        ' The output is emptied before decrypted bytes are written through the CryptoStream.
        FileDecrypted.SetLength(0)
        CryptoStream = New CryptoStream(FileDecrypted, TDES.CreateDecryptor, CryptoStreamMode.Write)
        Buffer = New Byte(32767) {}
        ' KB scaling applies for files larger than Int32.MaxValue bytes.
        If totalBytes > Int32.MaxValue Then
            pgbFile.Maximum = CInt(totalBytes / 1024)
        Else
            pgbFile.Maximum = CInt(totalBytes)
        End If

        ' Same chunked loop: read, decrypt into the output, then update progress.
        While bytesRead < totalBytes
            Length = FileEncrypted.Read(Buffer, 0, Buffer.Length)
            CryptoStream.Write(Buffer, 0, Length)

            bytesRead = bytesRead + Length

            If totalBytes > Int32.MaxValue Then
                pgbFile.Value = CInt(bytesRead / 1024)
            Else
                pgbFile.Value = CInt(bytesRead)
            End If

            endTime = Now

            ' Average KB/s since the start, raised to 1 when zero so the time-left step can divide
            ' by it.
            currentKB = Math.Round(bytesRead / 1024 / endTime.Subtract(startTime).TotalSeconds, 2)
            If currentKB = 0 Then
                currentKB = 1
            End If

            bytesLeft = totalBytes - bytesRead

            timeLeft = TimeSpan.FromSeconds(Math.Round(bytesLeft / 1024 / currentKB))

            ' The label unit follows the total size, from bytes up to GB.
            If totalBytes <= 1024 Then
                lblFileProgress.Text = "Decrypting " & FileName & ". " & bytesRead & " of " & totalBytes & " bytes done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
            Else
                If (totalBytes / 1024) <= 1024 Then
                    lblFileProgress.Text = "Decrypting " & FileName & ". " & (bytesRead / 1024).ToString("#,##0.00") & " of " & (totalBytes / 1024).ToString("#,##0.00") & " KB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                Else
                    If ((totalBytes / 1024) / 1024) <= 1024 Then
                        lblFileProgress.Text = "Decrypting " & FileName & ". " & ((bytesRead / 1024) / 1024).ToString("#,##0.00") & " of " & ((totalBytes / 1024) / 1024).ToString("#,##0.00") & " MB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                    Else
                        If (((totalBytes / 1024) / 1024) / 1024) <= 1024 Then
                            lblFileProgress.Text = "Decrypting " & FileName & ". " & (((bytesRead / 1024) / 1024) / 1024).ToString("#,##0.00") & " of " & (((totalBytes / 1024) / 1024) / 1024).ToString("#,##0.00") & " GB done (" & CDbl(bytesRead / totalBytes * 100).ToString("##0.00") & " %) @ " & currentKB.ToString("#,##0.00") & " KB/s - Time left: " & timeLeft.ToString.Substring(0, 8) & "."
                        End If
                    End If
                End If
            End If

            ' Lets the progress controls repaint during the loop.
            Application.DoEvents()
        End While
        ' Completes decryption with the final padded block, then releases streams and the
        ' provider.
        CryptoStream.FlushFinalBlock()
        CryptoStream.Close()
        FileDecrypted.Close()
        FileEncrypted.Close()
        TDES.Clear()
        endTime = Now

    End Sub

    ''' <summary>
    ''' Shows the form and pumps messages so the window is painted before Decrypt blocks the UI
    ''' thread. Decrypt closes the form when it finishes.
    ''' </summary>
    Private Sub frmDecrypt_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' The caption shows the full path of the executable being decrypted.
        Text = "Decrypting " & Application.ExecutablePath & "!"
        Show()
        Application.DoEvents()

        Decrypt()

    End Sub

End Class
