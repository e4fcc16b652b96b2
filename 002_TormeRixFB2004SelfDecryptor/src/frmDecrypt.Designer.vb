Partial Class frmDecrypt
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pgbFile As System.Windows.Forms.ProgressBar
    Friend WithEvents lblFileProgress As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmDecrypt))
        Me.pgbFile = New System.Windows.Forms.ProgressBar
        Me.lblFileProgress = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'pgbFile
        '
        Me.pgbFile.Location = New System.Drawing.Point(4, 48)
        Me.pgbFile.Name = "pgbFile"
        Me.pgbFile.Size = New System.Drawing.Size(592, 23)
        Me.pgbFile.TabIndex = 11
        '
        'lblFileProgress
        '
        Me.lblFileProgress.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblFileProgress.Location = New System.Drawing.Point(8, 8)
        Me.lblFileProgress.Name = "lblFileProgress"
        Me.lblFileProgress.Size = New System.Drawing.Size(588, 34)
        Me.lblFileProgress.TabIndex = 12
        '
        'frmDecrypt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(602, 76)
        Me.Controls.Add(Me.pgbFile)
        Me.Controls.Add(Me.lblFileProgress)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDecrypt"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmDecrypt"
        Me.ResumeLayout(False)

    End Sub
End Class
