Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged, txtPasswordConfirm.TextChanged
        If txtPassword.Text = txtPasswordConfirm.Text Then
            If Not txtPassword.Text = "" Or Not txtPasswordConfirm.Text = "" Then
                btnOK.Enabled = True
                Me.AcceptButton = btnOK
                Exit Sub
            End If
        End If

        btnOK.Enabled = False
        Me.AcceptButton = Nothing

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Dim intStrLen As Integer = 116

        Dim DestinationStream As New System.IO.FileStream(Application.ExecutablePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)

        DestinationStream.Position = exeLength

        Dim bytArray(intStrLen - 1) As Byte

        DestinationStream.Read(bytArray, 0, intStrLen)
        DestinationStream.Close()
        DestinationStream = Nothing

        Dim strPassword As String = System.Text.Encoding.ASCII.GetString(bytArray)

        Array.Clear(bytArray, 0, bytArray.Length)

        If Not strPassword.Substring(0, 88) = HashSHA512ToBase64String(HashSHA512ToBase64String(Me.txtPassword.Text) & strPassword.Substring(88, 24).Trim) Then
            MessageBox.Show("The password you entered is not correct. Please try again.", "Password", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else
            Me.Enabled = False
            Dim frmCrypto As New frmDecrypt(strPassword, HashSHA512ToByteArray(Me.txtPassword.Text), Me.chkOpen.Checked)
            frmCrypto.ShowDialog()
            ' Mono does not close a disabled form, so the form is enabled again to close.
            Me.Enabled = True
            Me.Close()
        End If

    End Sub


    Private Sub llblTormeRix_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblTormeRix.LinkClicked
        System.Diagnostics.Process.Start("http://www.tormerix.example/?FileBarricader2004SD")
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If System.Environment.OSVersion.Version.Major < 5 Then
            Me.txtPassword.PasswordChar = System.Convert.ToChar("*")
            Me.txtPasswordConfirm.PasswordChar = System.Convert.ToChar("*")
        End If
    End Sub
End Class
