' Builds a self-decrypting program by writing the FB2004SD.exe stub from the startup folder into a
' new .exe, followed by the bytes of the chosen file, placed beside that file. The form is
' constructed with the source path, and Load queues CreateSelfDecryptor through BeginInvoke. Both
' copy loops run on the UI thread and pump messages with DoEvents after each chunk, which lets
' btnCancel set the shared cancel flag that both loops check. Declining the overwrite, cancelling,
' an error and success each end by closing the form.
Imports System.IO

Public Class frmSelfDecryptor
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal file As String)
        MyBase.New()
        InitializeComponent()
        Me.sourceFile = file
    End Sub 'New

#Region " Vars & Delegates "
    Private sourceFile As String
    ''' <summary>
    ''' Set by the Cancel button and read by both copy loops between chunks.
    ''' </summary>
    Private cancel As Boolean

    ''' <summary>
    ''' The delegate is bound when the form is constructed, so Load has it ready to hand to
    ''' BeginInvoke.
    ''' </summary>
    Private createDelegate As Create = AddressOf CreateSelfDecryptor
    Private Delegate Sub Create()

#End Region

#Region " Load "
    Private Sub frmSelfDecryptor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' BeginInvoke runs CreateSelfDecryptor once the dialog shows, on the form's own thread, so
        ' Load returns first; the copy loops keep the dialog painted and Cancel heard.
        Me.BeginInvoke(createDelegate)
    End Sub
#End Region

#Region " Create and Cancel "
    Private Sub CreateSelfDecryptor()
        Dim srcFBX As FileStream
        Dim srcEXE As FileStream
        Dim dstEXE As FileStream
        Dim exe As String
        Dim btWriteBuffer() As Byte
        Dim iByteRead As Integer
        Dim lSize As Long
        ' Both sources are opened before the overwrite prompt and outside the Try, so a missing
        ' stub or source throws from here.
        srcEXE = New FileStream(Application.StartupPath & "\FB2004SD.exe", FileMode.Open, FileAccess.Read)
        srcFBX = New FileStream(sourceFile, FileMode.Open, FileAccess.Read)
        With New FileInfo(sourceFile)
            ' The last four characters of the full name are replaced with ".exe", so C:\d\a.fbx
            ' becomes C:\d\a.exe.
            exe = .FullName.Substring(0, .FullName.Length - 4) & ".exe"
        End With
        If File.Exists(exe) Then
            If MessageBox.Show(Me, "The target file exists. Do you wish to overwrite it?", "Overwrite", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Try
                    srcEXE.Close()
                    srcFBX.Close()
                Catch
                End Try
                Me.Close()
                Exit Sub
            End If
        End If
        Try
            dstEXE = New FileStream(exe, FileMode.Create, FileAccess.Write)
            btWriteBuffer = New Byte(32767) {}
            ' A ProgressBar's Maximum is an Integer, so a source over Integer.MaxValue bytes is
            ' counted in KB for both Maximum and Value. For example, 3,221,225,472 bytes gives a
            ' Maximum of 3,145,728.
            If srcEXE.Length > Integer.MaxValue Then
                pgbProgress.Maximum = Convert.ToInt32(srcEXE.Length / 1024)
            Else
                pgbProgress.Maximum = CInt(srcEXE.Length)
            End If
            pgbProgress.Value = 0
            ' A Read may return fewer bytes than the 32 KB buffer holds, so only iByteRead bytes
            ' are written and added to lSize, until lSize reaches the source length.
            While lSize < srcEXE.Length
                iByteRead = srcEXE.Read(btWriteBuffer, 0, btWriteBuffer.Length)
                dstEXE.Write(btWriteBuffer, 0, iByteRead)
                lSize += iByteRead
                If srcEXE.Length > Integer.MaxValue Then
                    pgbProgress.Value = Convert.ToInt32(lSize / 1024)
                Else
                    pgbProgress.Value = CInt(lSize)
                End If
                ' Copying 16,384 of 65,536 bytes, for example, shows "25.00 %".
                lblProgress.Text = "Adding EXE file: " & (lSize / srcEXE.Length * 100).ToString("##0.00") & " %"
                Application.DoEvents()
                If cancel Then
                    srcEXE.Close()
                    srcFBX.Close()
                    dstEXE.Close()
                    ' All three streams are closed before the partial output is deleted, because a
                    ' file that is still open can't be deleted.
                    File.Delete(exe)
                    btnCancel.Enabled = False
                    MessageBox.Show(Me, "Action cancelled!", "Cancel", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()
                    Exit Sub
                End If
            End While
            ' The counter starts again for the second source, and its bytes land directly after
            ' the stub because dstEXE's position is at the end of the stub.
            lSize = 0
            If srcFBX.Length > Integer.MaxValue Then
                pgbProgress.Maximum = Convert.ToInt32(srcFBX.Length / 1024)
            Else
                pgbProgress.Maximum = CInt(srcFBX.Length)
            End If
            pgbProgress.Value = 0
            While lSize < srcFBX.Length
                iByteRead = srcFBX.Read(btWriteBuffer, 0, btWriteBuffer.Length)
                dstEXE.Write(btWriteBuffer, 0, iByteRead)
                lSize += iByteRead
                If srcFBX.Length > Integer.MaxValue Then
                    pgbProgress.Value = Convert.ToInt32(lSize / 1024)
                Else
                    pgbProgress.Value = CInt(lSize)
                End If
                lblProgress.Text = "Adding FBX file: " & (lSize / srcFBX.Length * 100).ToString("##0.00") & " %"
                Application.DoEvents()
                If cancel Then
                    srcEXE.Close()
                    srcFBX.Close()
                    dstEXE.Close()
                    File.Delete(exe)
                    btnCancel.Enabled = False
                    MessageBox.Show(Me, "Action cancelled!", "Cancel", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()
                    Exit Sub
                End If
            End While
            srcEXE.Close()
            srcFBX.Close()
            dstEXE.Close()
        Catch ex As Exception
            ' A target that can't be created, or a read or write that fails: the files are closed
            ' and a partial program is deleted, as a cancel does.
            srcEXE.Close()
            srcFBX.Close()
            ' dstEXE is still Nothing when creating it failed, and in that case an existing target
            ' is not deleted.
            If Not dstEXE Is Nothing Then
                Try
                    dstEXE.Close()
                Catch
                End Try
                File.Delete(exe)
            End If
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End Try
        ' Reached only after both loops have finished and all streams are closed.
        MessageBox.Show(Me, "Action completed successfully!", "Done", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        cancel = True
    End Sub

#End Region

End Class
