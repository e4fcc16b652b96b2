' Restores the form's saved state from the user's registry, keeps the shared list of chosen paths
' in step with the add and remove actions, and handles icon painting, help and the about box.
' LoadSettings walks the control tree recursively, reading each value under AppRegKey\Settings\
' followed by the control's name. Closing writes the settings back through SaveSettings and then
' removes the Files subkey. Both add buttons and the Delete key change the shared arguments array,
' then call LoadFiles only while canLoad is set. The two buffer-size combo boxes mirror each
' other's selection.
Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Partial Public Class frmMain

#Region " Settings, Icon, Help and About "
    ''' <summary>
    ''' The Select matches the runtime type's full name, so subclasses of these controls and other
    ''' forms fall through without being restored. Each case swallows its own read or conversion
    ''' error, so a value that can't be read leaves the control as the designer set it.
    ''' </summary>
    Private Sub LoadSettings(ByVal parent As Control)
        Dim child As Control
        Select Case parent.GetType.ToString
            Case "TormeRix.FileBarricader2004.frmMain"
                Try
                    Dim frm As Form = parent
                    ' All five window values share one Try, so a failure on any of them skips the
                    ' ones after it.
                    frm.WindowState = System.Convert.ToInt32(ReadUserRegValue(AppRegKey & "\Settings\" & frm.Name, "WindowState"))
                    frm.Width = Convert.ToInt32(ReadUserRegValue(AppRegKey & "\Settings\" & frm.Name, "Width"))
                    frm.Height = Convert.ToInt32(ReadUserRegValue(AppRegKey & "\Settings\" & frm.Name, "Height"))
                    frm.Top = Convert.ToInt32(ReadUserRegValue(AppRegKey & "\Settings\" & frm.Name, "Top"))
                    frm.Left = Convert.ToInt32(ReadUserRegValue(AppRegKey & "\Settings\" & frm.Name, "Left"))
                Catch ex As Exception
                End Try
            Case "System.Windows.Forms.CheckBox"
                Try
                    Dim chk As CheckBox = parent
                    chk.Checked = Convert.ToBoolean(ReadUserRegValue(AppRegKey & "\Settings\" & chk.Name, "Checked"))
                Catch ex As Exception
                End Try
            Case "System.Windows.Forms.RadioButton"
                Try
                    Dim rdo As RadioButton = parent
                    rdo.Checked = Convert.ToBoolean(ReadUserRegValue(AppRegKey & "\Settings\" & rdo.Name, "Checked"))
                Catch ex As Exception
                End Try
            Case "System.Windows.Forms.ListView"
                Try
                    Dim lvw As ListView = parent
                    For Each column As ColumnHeader In lvw.Columns
                        ' Each column's width sits under its own subkey named by the column index,
                        ' such as Columns\0 or Columns\1.
                        column.Width = Convert.ToInt32(ReadUserRegValue(AppRegKey & "\Settings\" & lvw.Name & "\Columns\" & column.Index, "Width"))
                    Next
                Catch ex As Exception
                End Try
            Case "System.Windows.Forms.ComboBox"
                Try
                    Dim cmb As ComboBox = parent
                    ' The value is read from the cmbBufferSize key whatever this combo box is
                    ' named, so every ComboBox reached here gets the same saved selection.
                    cmb.SelectedItem = ReadUserRegValue(AppRegKey & "\Settings\cmbBufferSize", "Text")
                    ' A missing value reads as "", which selects nothing; the encryption loops
                    ' need a buffer, so that takes the "32" default too.
                    If cmb.SelectedIndex = -1 Then cmb.SelectedItem = "32"
                Catch ex As Exception
                    ' A failed read also falls back to the "32" buffer size.
                    Dim cmb As ComboBox = parent
                    cmb.SelectedItem = "32"
                End Try
        End Select
        ' Recursion runs for every control, matched or not, so controls nested inside containers
        ' are reached too.
        For Each child In parent.Controls
            LoadSettings(child)
        Next
    End Sub

    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SaveSettings(Me)
        DeleteUserRegKey(AppRegKey & "\Files")
    End Sub

    Private Sub picIcon_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picIcon.Paint
        'draw fileicon
        If fileName <> "" Then
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            ' Clearing first keeps an earlier icon from showing through; a path that is neither a
            ' file nor a folder is left as a blank box.
            e.Graphics.Clear(SystemColors.Control)
            If File.Exists(fileName) Then
                ' The icon is looked up on every paint, and Unknown.ico in the startup folder is
                ' the fallback when no associated icon is found.
                fileIcon = GetAssociatedFileIconAsIcon(fileName, True)
                If fileIcon Is Nothing Then fileIcon = _
                    New Icon(Application.StartupPath & "\Unknown.ico")
                e.Graphics.DrawIcon(fileIcon, 8, 8)
            ElseIf Directory.Exists(fileName) Then
                fileIcon = GetAssociatedFolderIconAsIcon(fileName, True)
                If fileIcon Is Nothing Then fileIcon = _
                    New Icon(Application.StartupPath & "\Unknown.ico")
                e.Graphics.DrawIcon(fileIcon, 8, 8)
            End If
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Try
            ' The help file is opened through its shell association, and any failure is shown to
            ' the user instead of being thrown.
            Dim psi As New ProcessStartInfo(Application.StartupPath & "\Help\FB2004.chm")
            psi.WindowStyle = ProcessWindowStyle.Maximized
            Process.Start(psi)
        Catch ex As Exception
            MessageBox.Show("Help is unavailable: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        Dim aboutForm As New frmAbout
        aboutForm.ShowDialog()
        ' ShowDialog does not dispose a form when it closes, so it is released here.
        aboutForm.Dispose()
    End Sub

#End Region

#Region " Buttons "
    Private Sub chkIncludeHiddenSystemFiles_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncludeHiddenSystemFiles.CheckedChanged
        If canLoad Then LoadFiles()
    End Sub

    Private Sub cmbDeleteBufferSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDeleteBufferSize.SelectedIndexChanged
        ' Setting the same item again leaves the index unchanged and raises no further event, so
        ' the two handlers stop after a single bounce.
        cmbSecurityBufferSize.SelectedItem = cmbDeleteBufferSize.SelectedItem
    End Sub

    Private Sub cmbSecurityBufferSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSecurityBufferSize.SelectedIndexChanged
        cmbDeleteBufferSize.SelectedItem = cmbSecurityBufferSize.SelectedItem
    End Sub

    Private Sub btnAddFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddFiles.Click
        Dim ofd As OpenFileDialog = New OpenFileDialog
        With ofd
            .Filter = "All files (*.*)|*.*"
            .Multiselect = True
            .Title = "Select the files you want to " & action & ":"
            If .ShowDialog = DialogResult.OK Then
                For i As Integer = 0 To .FileNames.Length - 1
                    ' Paths already in arguments are skipped; the string comparison is exact and
                    ' case-sensitive, so the same path with different casing is added again.
                    If Array.IndexOf(arguments, .FileNames(i)) = -1 Then
                        ' An upper bound of -1 means arguments exists but is empty.
                        If arguments.GetUpperBound(0) = -1 Then
                            ReDim arguments(0)
                        Else
                            ' The array grows by one slot for each new path, so three entries
                            ' (upper bound 2) become four and the new path lands at index 3.
                            ReDim Preserve arguments(arguments.GetUpperBound(0) + 1)
                        End If
                        arguments(arguments.GetUpperBound(0)) = .FileNames(i)
                    End If
                Next
                ' Sorting once after all the appends keeps the list ordered for LoadFiles, and
                ' entries cleared by the Delete key (Nothing) sort to the front.
                Array.Sort(arguments)
                If canLoad Then LoadFiles()
            End If
        End With
        ofd.Dispose()
        ofd = Nothing
    End Sub

    Private Sub btnAddFolders_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddFolders.Click
        Dim fbd As FolderBrowserDialog = New FolderBrowserDialog
        With fbd
            .Description = "Select the folder you want to " & action & ":"
            .RootFolder = Environment.SpecialFolder.Desktop
            .ShowNewFolderButton = True
            If .ShowDialog = DialogResult.OK Then
                If Array.IndexOf(arguments, .SelectedPath) = -1 Then
                    If arguments.GetUpperBound(0) = -1 Then
                        ReDim arguments(0)
                    Else
                        ReDim Preserve arguments(arguments.GetUpperBound(0) + 1)
                    End If
                    arguments(arguments.GetUpperBound(0)) = .SelectedPath
                    Array.Sort(arguments)
                    If canLoad Then LoadFiles()
                End If
            End If
        End With
        fbd.Dispose()
        fbd = Nothing
    End Sub

    Private Sub tvwFiles_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwFiles.KeyUp
        If e.KeyCode = Keys.Delete Then
            ' Only top-level nodes can be removed, and the node's text has to match a stored path.
            ' The entry is set to Nothing rather than taken out, so the array keeps its length.
            If tvwFiles.SelectedNode IsNot Nothing AndAlso tvwFiles.SelectedNode.Parent Is Nothing Then
                arguments.SetValue(Nothing, Array.IndexOf(arguments, tvwFiles.SelectedNode.Text))
                If canLoad Then LoadFiles()
            End If
        End If
    End Sub

    Private Sub frmMain_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        ' Information is refreshed whenever the form regains focus while a path is selected.
        If fileName <> "" Then GetInformation()
    End Sub
#End Region

End Class
