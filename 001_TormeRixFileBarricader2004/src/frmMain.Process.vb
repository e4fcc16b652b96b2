Imports System.IO
Imports System.Text
Imports System.Threading

Partial Public Class frmMain

#Region " Decrypt, Delete and Finish "
  ''' <summary>
  ''' Decrypts every checked file under the node, recursing into folder nodes. Before anything else,
  ''' the password is checked against each file's 116-byte ASCII header, and the header's last four
  ''' characters pick the key length and the algorithm. With tempDecrypt set, the decrypted copy is
  ''' opened in its associated program, then overwritten and deleted once that program exits.
  ''' Otherwise the file may be overwritten and deleted as the security options say.
  ''' </summary>
  Private Sub DecryptFiles(ByVal parent As TreeNode)
    If parent Is Nothing Then Return
    If TypeOf parent.Tag Is FileInfo Then fileName = DirectCast(parent.Tag, FileInfo).FullName Else fileName = DirectCast(parent.Tag, DirectoryInfo).FullName
    If File.Exists(fileName) = True Then
      If parent.Checked = True Then
        GetInformation()
        ' The header is read with sharing set to None, so another process holding the file open
        ' makes this constructor throw.
        Dim headerStream As FileStream = New FileStream( _
          fileName, _
          FileMode.Open, _
          FileAccess.Read, _
          FileShare.None)
        Dim headerBytes(115) As Byte
        headerStream.Read(headerBytes, 0, 116)
        Dim header As String = Encoding.ASCII.GetString(headerBytes)
        headerStream.Close()

        ' The first 88 characters must equal the hash of the password's hash joined to the trimmed
        ' 24 characters that start at offset 88. A mismatch reports a wrong password and leaves
        ' the file untouched.
        If header.Substring(0, 88) = HashSHA512ToBase64String(HashSHA512ToBase64String(txtPassword.Text) & header.Substring(88, 24).Trim) Then
          ' The last two characters give the key length: 01 is 8 bytes, 02 is 16, 03 is 24 and 04
          ' is 32. Any other value leaves key as it was.
          Dim keySizeString As String = header.Substring(header.Length - 2, 2)
          If keySizeString = "01" Then key = New Byte(7) {}
          If keySizeString = "02" Then key = New Byte(15) {}
          If keySizeString = "03" Then key = New Byte(23) {}
          If keySizeString = "04" Then key = New Byte(31) {}
          ' The two characters before them choose the routine: 01 DES, 02 RC2, 03 Rijndael, 04
          ' TripleDES. Each routine receives the whole header.
          Dim cryptoAlgorithmString As String = header.Substring(header.Length - 4, 2)
          If cryptoAlgorithmString = "01" Then If cancel = False Then DecryptDes(header)
          If cryptoAlgorithmString = "02" Then If cancel = False Then DecryptRC2(header)
          If cryptoAlgorithmString = "03" Then If cancel = False Then DecryptRijndael(header)
          If cryptoAlgorithmString = "04" Then If cancel = False Then DecryptTdes(header)

          ' Only a decryption that wrote the temp copy goes on to open, overwrite and delete it:
          ' after a failed one there is no copy, and fileName can still be the .fbx itself.
          If tempDecrypt = True AndAlso cancel = False AndAlso success = True Then
            ' The form is hidden while the user works with the decrypted file.
            Me.Hide()

            Dim openedProcess As Process

            Try
              ' Process.Start opens the file with the program associated with its type.
              openedProcess = Process.Start(fileName)

              ' Process.Start returns Nothing when no new process is started, for example when an
              ' already running program takes the file. There is then nothing to wait on, so the
              ' wipe starts at once.
              If openedProcess Is Nothing = False Then
                ' Polling once a second blocks the UI thread until the opened program exits.
                Do Until openedProcess.HasExited = True
                  Thread.Sleep(1000)
                Loop

                openedProcess.Dispose()
              Else
                AddAction("FileBarricader 2004 can not maintain the hook on the process it created.", ActionType.Error, fileName)
                UpdateStatus("Continuing deletion...")
              End If
            Catch ex As Exception
              AddAction("An error has occurred! " & ex.Message, ActionType.Error, fileName)
              UpdateStatus("Continuing deletion...")
            End Try

            ' The bars and overall counters are reset to cover this one temporary file, scaled to
            ' KB above Int32.MaxValue bytes as in OverwriteFile.
            Dim tempFile As FileInfo = New FileInfo(fileName)
            pgbFile.Value = 0
            If tempFile.Length > Integer.MaxValue Then pgbFile.Maximum = tempFile.Length / 1024 Else pgbFile.Maximum = tempFile.Length
            pgbFiles.Value = 0
            If tempFile.Length > Integer.MaxValue Then pgbFiles.Maximum = tempFile.Length / 1024 Else pgbFiles.Maximum = tempFile.Length
            allBytesWritten = 0
            allFilesLength = tempFile.Length
            Me.Show()
            Me.Activate()

            If rbnSecurity1Pass.Checked = True Then
              OverwriteFile()
            ElseIf rbnSecurity2Pass.Checked = True Then
              ' With two or three passes, the overall total is multiplied by the pass count: a
              ' 3,000-byte file with three passes gives 9,000.
              allFilesLength = allFilesLength * 2
              If allFilesLength > Integer.MaxValue Then pgbFiles.Maximum = allFilesLength / 1024 Else pgbFiles.Maximum = allFilesLength
              OverwriteFile()
              OverwriteFile()
            ElseIf rbnSecurity3Pass.Checked = True Then
              allFilesLength = allFilesLength * 3
              If allFilesLength > Integer.MaxValue Then pgbFiles.Maximum = allFilesLength / 1024 Else pgbFiles.Maximum = allFilesLength
              ' These passes are not gated by cancel, and OverwriteFile stops a pass early only
              ' for a plain delete. A cancel therefore does not cut the wipe of the decrypted copy
              ' short.
              OverwriteFile()
              OverwriteFile()
              OverwriteFile()
            End If

            ' The Return below skips the DoEvents at the end of the method, which runs here
            ' instead.
            If success = True Then DeleteFile() Else AddAction("Overwriting unsuccessful. Skipping deletion.", ActionType.Error, fileName)
            Application.DoEvents()
            Return
          Else
            ' Without tempDecrypt, deletion follows only a successful decryption and acts on
            ' whatever fileName holds afterwards.
            If success = True Then
              If chkSecurityDelete.Checked = True Then
                If chkSecurityResetFileAttributes.Checked = True Then
                  If cancel = False Then
                    Dim fi As New FileInfo(fileName)
                    ' This path resets attributes to Normal, while the encryption path uses
                    ' Archive; both clear read-only.
                    fi.Attributes = FileAttributes.Normal
                    fi = Nothing
                  End If
                End If
                If chkSecurityOverwrite.Checked = True Then

                  If rbnSecurity1Pass.Checked = True Then
                    If cancel = False Then OverwriteFile()
                  ElseIf rbnSecurity2Pass.Checked = True Then
                    If cancel = False Then OverwriteFile()
                    If cancel = False Then OverwriteFile()
                  ElseIf rbnSecurity3Pass.Checked = True Then
                    If cancel = False Then OverwriteFile()
                    If cancel = False Then OverwriteFile()
                    If cancel = False Then OverwriteFile()
                  End If
                End If

                If success = True Then
                  If cancel = False Then DeleteFile()
                Else
                  AddAction("Overwriting unsuccessful. Skipping deletion.", ActionType.Error, fileName)
                End If
              End If
            Else
              If chkSecurityDelete.Checked = True Then AddAction("Decryption unsuccessful. Skipping deletion.", ActionType.Error, fileName)
            End If
          End If
        Else
          AddAction("Incorrect password supplied!", ActionType.Error, fileName)
          Application.DoEvents()
          Return
        End If
      End If
      Application.DoEvents()
    Else
      ' Each child is visited only while cancel is unset, and the loop ends as soon as a visit
      ' sets it.
      For id As Int32 = 0 To parent.GetNodeCount(False) - 1
        If cancel = False Then DecryptFiles(parent.Nodes(id))
        If cancel = True Then Exit For
      Next id
    End If
  End Sub

  ''' <summary>
  ''' Overwrites and deletes every checked file under the node, recursing into folder nodes. The
  ''' folders themselves are left to DeleteFolders.
  ''' </summary>
  Private Sub DeleteFiles(ByVal parent As TreeNode)
    If parent Is Nothing Then Return
    Try
      ' A Tag that is neither FileInfo nor DirectoryInfo makes the cast throw. fileName is then
      ' emptied, File.Exists returns False for it, and the node's children are visited instead.
      If TypeOf parent.Tag Is FileInfo Then fileName = DirectCast(parent.Tag, FileInfo).FullName Else fileName = DirectCast(parent.Tag, DirectoryInfo).FullName
    Catch ex As Exception
      MessageBox.Show("An error has occurred: " & ex.Message, _
        "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
      fileName = ""
    End Try
    If File.Exists(fileName) = True Then
      If parent.Checked = True Then
        GetInformation()
        If chkDeleteResetFileAttributes.Checked = True Then
          If cancel = False Then
            Dim fi As New FileInfo(fileName)
            fi.Attributes = FileAttributes.Normal
            fi = Nothing
          End If
        End If

        If chkDeleteOverwrite.Checked = True Then
          If rbnDelete1Pass.Checked = True Then
            If cancel = False Then OverwriteFile()
          ElseIf rbnDelete2Pass.Checked = True Then
            If cancel = False Then OverwriteFile()
            If cancel = False Then OverwriteFile()
          ElseIf rbnDelete3Pass.Checked = True Then
            If cancel = False Then OverwriteFile()
            If cancel = False Then OverwriteFile()
            If cancel = False Then OverwriteFile()
          End If
        End If

        ' Deletion goes ahead either when overwriting is off, whatever success holds, or when the
        ' last pass succeeded.
        If success = True Or chkDeleteOverwrite.Checked = False Then
          If cancel = False Then DeleteFile()
        Else
          AddAction("Overwriting unsuccessful. Skipping deletion.", ActionType.Error, fileName)
        End If
      End If
      Application.DoEvents()
    Else
      For id As Int32 = 0 To parent.GetNodeCount(False) - 1
        If cancel = False Then DeleteFiles(parent.Nodes(id))
        If cancel = True Then Exit For
      Next
    End If
  End Sub

  ''' <summary>
  ''' The button's caption doubles as its state. Finish starts the chosen process and then becomes
  ''' Close, which closes the form.
  ''' </summary>
  Private Sub btnProgressFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProgressFinish.Click
    pgbFile.Visible = True
    pgbFiles.Visible = True

    Select Case btnProgressFinish.Text
      Case "Finish"
        running = True
        btnProgressPrevious.Enabled = False
        btnProgressFinish.Enabled = False

        Select Case action
          Case "encrypt"
            ' The total covers the encryption plus one, two or three overwrite passes, so the
            ' overall bar can reach its end. For example, 10 MB with three passes becomes 40 MB.
            If chkSecurityDelete.Checked = True Then
              If rbnSecurity1Pass.Checked = True Then
                allFilesLength = allFilesLength * 2
              ElseIf rbnSecurity2Pass.Checked = True Then
                allFilesLength = allFilesLength * 3
              ElseIf rbnSecurity3Pass.Checked = True Then
                allFilesLength = allFilesLength * 4
              End If
            End If
            If allFilesLength > Integer.MaxValue Then pgbFiles.Maximum = allFilesLength / 1024 Else pgbFiles.Maximum = allFilesLength

            SetBanner(currentStep, "Encrypting. Please wait...")
            processStartTime = Now
            AddAction("Process started:", ActionType.Info, "")
            UpdateStatus(processStartTime.ToShortTimeString & " " & processStartTime.ToShortDateString)
            ' The hashed password bytes are kept in the shared password field for the encryption
            ' routines.
            password = HashSHA512ToByteArray(txtPassword.Text)
            For id As Int32 = 0 To tvwFiles.Nodes.Count - 1
              EncryptFiles(tvwFiles.Nodes(id))
              If cancel = True Then Exit For
            Next id
            processEndTime = Now
            AddAction("Process completed:", ActionType.Info, "")
            UpdateStatus(processEndTime.ToShortTimeString & " " & processEndTime.ToShortDateString)
            AddAction("Process duration:", ActionType.Info, "")
            UpdateStatus(processEndTime.Subtract(processStartTime).ToString)
            SetBanner(currentStep, "Encrypting completed.")
          Case "decrypt"
            If chkSecurityDelete.Checked = True Then
              If rbnSecurity1Pass.Checked = True Then
                ' In temporary mode the total is left alone here, because DecryptFiles resets the
                ' totals for each decrypted copy it wipes.
                If tempDecrypt = False Then allFilesLength = allFilesLength * 2
              ElseIf rbnSecurity2Pass.Checked = True Then
                If tempDecrypt = False Then allFilesLength = allFilesLength * 3
              ElseIf rbnSecurity3Pass.Checked = True Then
                If tempDecrypt = False Then allFilesLength = allFilesLength * 4
              End If
            End If
            If allFilesLength > Integer.MaxValue Then pgbFiles.Maximum = allFilesLength / 1024 Else pgbFiles.Maximum = allFilesLength

            SetBanner(currentStep, "Decrypting. Please wait...")
            processStartTime = Now
            AddAction("Process started:", ActionType.Info, "")
            UpdateStatus(processStartTime.ToShortTimeString & " " & processStartTime.ToShortDateString)
            password = HashSHA512ToByteArray(txtPassword.Text)
            For id As Int32 = 0 To tvwFiles.Nodes.Count - 1
              DecryptFiles(tvwFiles.Nodes(id))
              If cancel = True Then Exit For
            Next id
            processEndTime = Now
            AddAction("Process completed:", ActionType.Info, "")
            UpdateStatus(processEndTime.ToShortTimeString & " " & processEndTime.ToShortDateString)
            AddAction("Process duration:", ActionType.Info, "")
            UpdateStatus(processEndTime.Subtract(processStartTime).ToString)
            SetBanner(currentStep, "Decrypting completed.")
          Case "delete"
            If chkDeleteOverwrite.Checked = True Then
              If rbnDelete1Pass.Checked = True Then
                ' Multiplying by 1 keeps one pass; with overwriting off, the total is not scaled
                ' at all.
                allFilesLength = allFilesLength * 1
              ElseIf rbnDelete2Pass.Checked = True Then
                allFilesLength = allFilesLength * 2
              ElseIf rbnDelete3Pass.Checked = True Then
                allFilesLength = allFilesLength * 3
              End If
            End If
            If allFilesLength > Integer.MaxValue Then pgbFiles.Maximum = allFilesLength / 1024 Else pgbFiles.Maximum = allFilesLength

            SetBanner(currentStep, "Deleting. Please wait...")
            processStartTime = Now
            AddAction("Process started:", ActionType.Info, "")
            UpdateStatus(processStartTime.ToShortTimeString & " " & processStartTime.ToShortDateString)
            For id As Int32 = 0 To tvwFiles.Nodes.Count - 1
              DeleteFiles(tvwFiles.Nodes(id))
              ' After its files are processed, a top-level folder node goes to DeleteFolders to
              ' remove emptied folders when that option is on.
              If TypeOf tvwFiles.Nodes(id).Tag Is DirectoryInfo And chkDeleteFolders.Checked = True Then DeleteFolders(tvwFiles.Nodes(id), tvwFiles.Nodes(id).Checked)
              If cancel = True Then Exit For
            Next id
            processEndTime = Now
            AddAction("Process completed:", ActionType.Info, "")
            UpdateStatus(processEndTime.ToShortTimeString & " " & processEndTime.ToShortDateString)
            AddAction("Process duration:", ActionType.Info, "")
            UpdateStatus(processEndTime.Subtract(processStartTime).ToString)
            SetBanner(currentStep, "Deleting completed.")
        End Select
        btnProgressFinish.Text = "Close"
        btnProgressFinish.Enabled = True
        btnProgressFinish.Focus()
        btnProgressCancel.Enabled = False
        ' With the shutdown option checked, Windows is asked to shut down when the run ends,
        ' forcing programs that have stopped responding.
        If chkShutdown.Checked = True Then ExitWin(EWX_SHUTDOWN Or EWX_FORCEIFHUNG)
      Case "Close" : Me.Close()
    End Select
  End Sub
#End Region

#Region " Status Update "
  ''' <summary>
  ''' Appends a row to the status list with the icon and colour for its type, an empty status column
  ''' and the file path. The row and its status cell become statusItem and statusSubItem, which
  ''' UpdateAction and UpdateStatus change later, so AddAction must run before them.
  ''' </summary>
  Private Sub AddAction(ByVal action As String, ByVal icon As ActionType, ByVal file As String)
    statusItem = lvwStatus.Items.Add(action)
    Select Case icon
      ' The icon index is the system icon for an .ico file in the program's folder.
      Case ActionType.Info : statusItem.ImageIndex = GetAssociatedFileIconIndex(Application.StartupPath & "\Info.ico", False) : statusItem.ForeColor = System.Drawing.Color.Blue
      Case ActionType.Error : statusItem.ImageIndex = GetAssociatedFileIconIndex(Application.StartupPath & "\Error.ico", False) : statusItem.ForeColor = System.Drawing.Color.Red
      Case ActionType.Warning : statusItem.ImageIndex = GetAssociatedFileIconIndex(Application.StartupPath & "\Warning.ico", False) : statusItem.ForeColor = System.Drawing.Color.Purple
    End Select
    statusSubItem = statusItem.SubItems.Add("")
    statusItem.SubItems.Add(file)
    statusItem.EnsureVisible()
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Rewrites the text, icon and colour of the latest row instead of adding one, such as when a
  ''' step ends in an error.
  ''' </summary>
  Private Sub UpdateAction(ByVal action As String, ByVal icon As ActionType)
    statusItem.Text = action
    Select Case icon
      Case ActionType.Info : statusItem.ImageIndex = GetAssociatedFileIconIndex(Application.StartupPath & "\Info.ico", False) : statusItem.ForeColor = System.Drawing.Color.Blue
      Case ActionType.Error : statusItem.ImageIndex = GetAssociatedFileIconIndex(Application.StartupPath & "\Error.ico", False) : statusItem.ForeColor = System.Drawing.Color.Red
      Case ActionType.Warning : statusItem.ImageIndex = GetAssociatedFileIconIndex(Application.StartupPath & "\Warning.ico", False) : statusItem.ForeColor = System.Drawing.Color.Purple
    End Select
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Fills the second column of the latest row. DoEvents repaints it during long loops.
  ''' </summary>
  Private Sub UpdateStatus(ByVal status As String)
    statusSubItem.Text = status
    Application.DoEvents()
  End Sub
#End Region

#Region " Buttons "
  ''' <summary>
  ''' This handler is shared by the cancel buttons of the earlier wizard pages. A No answer returns
  ''' and leaves cancel unset.
  ''' </summary>
  Private Sub btnDeleteCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteCancel.Click, btnFilesCancel.Click, btnSecurityCancel.Click
    If MessageBox.Show("Are you sure you want to cancel?", _
      "Cancel", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then cancel = True Else Return
    Me.Close()
  End Sub

  Private Sub btnDeletePrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeletePrevious.Click
    SetBanner(1, "Select the files to " & action & "...")
    grpDelete.Visible = False
    grpFiles.Visible = True
    grpFileInformation.Visible = True
    Me.AcceptButton = btnFilesNext
    btnFilesNext.Focus()
    Me.CancelButton = btnFilesCancel
  End Sub

  Private Sub btnDeleteNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteNext.Click
    grpFileInformation.Visible = True
    grpProgress.Visible = True
    grpDelete.Visible = False
    ' "delete" loses its final e before "ion" is added, giving deletion.
    SetBanner(3, "Click 'Finish' to start " & action.Substring(0, action.Length - 1) & "ion...")
    Me.AcceptButton = btnProgressFinish
    btnProgressFinish.Focus()
    Me.CancelButton = btnProgressCancel
  End Sub
#End Region

#Region " Settings "
  ''' <summary>
  ''' Saves settings for the control and then, recursively, for every child, under
  ''' AppRegKey\Settings\ and the control's name. Controls are matched by exact type name, so a
  ''' subclass of a listed control is not saved, though its children still are. Each write sits in
  ''' its own Try, so a failing write is ignored and the walk continues.
  ''' </summary>
  Private Sub SaveSettings(ByVal parent As Control)
    parent.Enabled = True
    Select Case parent.GetType.ToString
      Case "TormeRix.FileBarricader2004.frmMain"
        Try
          With DirectCast(parent, Form)
            WriteUserRegValue(AppRegKey & "\Settings\" & .Name, "WindowState", CType(.WindowState, Int32).ToString)
            ' Size and position are written only in the Normal state, so a maximized or minimized
            ' window keeps the last normal bounds saved.
            If .WindowState = FormWindowState.Normal Then
              WriteUserRegValue(AppRegKey & "\Settings\" & .Name, "Width", .Width.ToString)
              WriteUserRegValue(AppRegKey & "\Settings\" & .Name, "Height", .Height.ToString)
              WriteUserRegValue(AppRegKey & "\Settings\" & .Name, "Top", .Top.ToString)
              WriteUserRegValue(AppRegKey & "\Settings\" & .Name, "Left", .Left.ToString)
            End If
          End With
        Catch ex As Exception
        End Try
      Case "System.Windows.Forms.CheckBox"
        Try
          With DirectCast(parent, CheckBox)
            WriteUserRegValue(AppRegKey & "\Settings\" & .Name, "Checked", .Checked.ToString)
          End With
        Catch ex As Exception
        End Try
      Case "System.Windows.Forms.RadioButton"
        Try
          With DirectCast(parent, RadioButton)
            WriteUserRegValue(AppRegKey & "\Settings\" & .Name, "Checked", .Checked.ToString)
          End With
        Catch ex As Exception
        End Try
      Case "System.Windows.Forms.ListView"
        Try
          With DirectCast(parent, ListView)
            ' Each column's width goes under a subkey named by its index.
            For Each columnHead As ColumnHeader In .Columns
              WriteUserRegValue(AppRegKey & "\Settings\" & .Name & "\Columns\" & columnHead.Index, "Width", columnHead.Width.ToString)
            Next
          End With
        Catch ex As Exception
        End Try
      Case "System.Windows.Forms.ComboBox"
        Try
          ' Every ComboBox writes the same cmbBufferSize value, taken from the delete or the
          ' security buffer list depending on action. The saved value therefore does not depend on
          ' which combo box is being visited.
          If action = "delete" Then
            WriteUserRegValue(AppRegKey & "\Settings\cmbBufferSize", "Text", cmbDeleteBufferSize.SelectedItem.ToString)
          Else
            WriteUserRegValue(AppRegKey & "\Settings\cmbBufferSize", "Text", cmbSecurityBufferSize.SelectedItem.ToString)
          End If
        Catch ex As Exception
        End Try
    End Select
    For Each ctrl As Control In parent.Controls
      SaveSettings(ctrl)
    Next
  End Sub
#End Region
End Class
