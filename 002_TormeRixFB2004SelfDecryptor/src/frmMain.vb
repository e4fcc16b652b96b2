''' <summary>
''' Password dialog of a self-decrypting executable: the entered password is checked against a
''' 116-byte header read from the program's own file at offset exeLength, and on a match the header,
''' HashSHA512ToByteArray of the password and the open-after-decrypt choice go to frmDecrypt. OK
''' stays enabled only while both password boxes hold the same non-empty text. Decryption runs in a
''' modal frmDecrypt, after which this form closes.
''' </summary>
Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged, txtPasswordConfirm.TextChanged
        If txtPassword.Text = txtPasswordConfirm.Text Then
            ' Both texts are already equal here, so this passes only for a non-empty password.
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

        ' Header layout used below: chars 0-87 hold the stored check value and chars 88-111 a
        ' space-padded value appended before the outer hash; all 116 chars are passed on to
        ' frmDecrypt.
        Dim headerLength As Integer = 116

        Dim exeStream As New System.IO.FileStream(Application.ExecutablePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)

        exeStream.Position = exeLength

        Dim headerBytes(headerLength - 1) As Byte

        exeStream.Read(headerBytes, 0, headerLength)
        exeStream.Close()
        exeStream = Nothing

        Dim header As String = System.Text.Encoding.ASCII.GetString(headerBytes)

        ' Only the byte copy is wiped; the header string still holds the same data.
        Array.Clear(headerBytes, 0, headerBytes.Length)

        If Not header.Substring(0, 88) = HashSHA512ToBase64String(HashSHA512ToBase64String(Me.txtPassword.Text) & header.Substring(88, 24).Trim) Then
            MessageBox.Show("The password you entered is not correct. Please try again.", "Password", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else
            Me.Enabled = False
            Dim decryptForm As New frmDecrypt(header, HashSHA512ToByteArray(Me.txtPassword.Text), Me.chkOpen.Checked)
            decryptForm.ShowDialog()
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
            Me.txtPassword.PasswordChar = "*"c
            Me.txtPasswordConfirm.PasswordChar = "*"c
        End If
    End Sub
End Class
