Partial Public Class frmMain

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.picBanner = New System.Windows.Forms.PictureBox()
        Me.grpFiles = New System.Windows.Forms.GroupBox()
        Me.btnAddFolders = New System.Windows.Forms.Button()
        Me.btnAddFiles = New System.Windows.Forms.Button()
        Me.lblFileSystem = New System.Windows.Forms.Label()
        Me.chkIncludeHiddenSystemFiles = New System.Windows.Forms.CheckBox()
        Me.lblFilesStatus = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.tvwFiles = New System.Windows.Forms.TreeView()
        Me.btnFilesNext = New System.Windows.Forms.Button()
        Me.btnFilesCancel = New System.Windows.Forms.Button()
        Me.grpFileInformation = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.lblFileInformation = New DoubleBufferLabel()
        Me.grpSecurity = New System.Windows.Forms.GroupBox()
        Me.btnSecurityNext = New System.Windows.Forms.Button()
        Me.btnSecurityPrevious = New System.Windows.Forms.Button()
        Me.btnSecurityCancel = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.cmbSecurityBufferSize = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.picSecurityInfo = New System.Windows.Forms.PictureBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkSecurityResetFileAttributes = New System.Windows.Forms.CheckBox()
        Me.rbnSecurity3Pass = New System.Windows.Forms.RadioButton()
        Me.rbnSecurity2Pass = New System.Windows.Forms.RadioButton()
        Me.rbnSecurity1Pass = New System.Windows.Forms.RadioButton()
        Me.chkSecurityOverwrite = New System.Windows.Forms.CheckBox()
        Me.chkSecurityDelete = New System.Windows.Forms.CheckBox()
        Me.grpStrength = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rbn256Bit = New System.Windows.Forms.RadioButton()
        Me.rbn192Bit = New System.Windows.Forms.RadioButton()
        Me.rbn128Bit = New System.Windows.Forms.RadioButton()
        Me.rbn64Bit = New System.Windows.Forms.RadioButton()
        Me.grpAlgorithm = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.rbnTripleDES = New System.Windows.Forms.RadioButton()
        Me.rbnRijndael = New System.Windows.Forms.RadioButton()
        Me.rbnRC2 = New System.Windows.Forms.RadioButton()
        Me.rbnDES = New System.Windows.Forms.RadioButton()
        Me.txtPasswordConfirm = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpProgress = New System.Windows.Forms.GroupBox()
        Me.chkShutdown = New System.Windows.Forms.CheckBox()
        Me.pgbFile = New System.Windows.Forms.ProgressBar()
        Me.lblFileProgress = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.pgbFiles = New System.Windows.Forms.ProgressBar()
        Me.lvwStatus = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblFilesProgress = New System.Windows.Forms.Label()
        Me.btnProgressPrevious = New System.Windows.Forms.Button()
        Me.btnProgressFinish = New System.Windows.Forms.Button()
        Me.btnProgressCancel = New System.Windows.Forms.Button()
        Me.grpDelete = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.cmbDeleteBufferSize = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.picDeleteInfo = New System.Windows.Forms.PictureBox()
        Me.txtDeleteInformation = New System.Windows.Forms.TextBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkDeleteFolders = New System.Windows.Forms.CheckBox()
        Me.chkDeleteResetFileAttributes = New System.Windows.Forms.CheckBox()
        Me.rbnDelete3Pass = New System.Windows.Forms.RadioButton()
        Me.rbnDelete2Pass = New System.Windows.Forms.RadioButton()
        Me.rbnDelete1Pass = New System.Windows.Forms.RadioButton()
        Me.chkDeleteOverwrite = New System.Windows.Forms.CheckBox()
        Me.btnDeleteNext = New System.Windows.Forms.Button()
        Me.btnDeletePrevious = New System.Windows.Forms.Button()
        Me.btnDeleteCancel = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnAbout = New System.Windows.Forms.Button()
        Me.grpFiles.SuspendLayout()
        Me.grpFileInformation.SuspendLayout()
        Me.grpSecurity.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.grpStrength.SuspendLayout()
        Me.grpAlgorithm.SuspendLayout()
        Me.grpProgress.SuspendLayout()
        Me.grpDelete.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'picBanner
        '
        Me.picBanner.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picBanner.Dock = System.Windows.Forms.DockStyle.Top
        Me.picBanner.Location = New System.Drawing.Point(0, 0)
        Me.picBanner.Name = "picBanner"
        Me.picBanner.Size = New System.Drawing.Size(648, 50)
        Me.picBanner.TabIndex = 0
        Me.picBanner.TabStop = False
        '
        'grpFiles
        '
        Me.grpFiles.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.grpFiles.Controls.Add(Me.btnAddFolders)
        Me.grpFiles.Controls.Add(Me.btnAddFiles)
        Me.grpFiles.Controls.Add(Me.lblFileSystem)
        Me.grpFiles.Controls.Add(Me.chkIncludeHiddenSystemFiles)
        Me.grpFiles.Controls.Add(Me.lblFilesStatus)
        Me.grpFiles.Controls.Add(Me.Label11)
        Me.grpFiles.Controls.Add(Me.tvwFiles)
        Me.grpFiles.Controls.Add(Me.btnFilesNext)
        Me.grpFiles.Controls.Add(Me.btnFilesCancel)
        Me.grpFiles.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpFiles.Location = New System.Drawing.Point(4, 52)
        Me.grpFiles.Name = "grpFiles"
        Me.grpFiles.Size = New System.Drawing.Size(640, 400)
        Me.grpFiles.TabIndex = 1
        Me.grpFiles.TabStop = False
        '
        'btnAddFolders
        '
        Me.btnAddFolders.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnAddFolders.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddFolders.Location = New System.Drawing.Point(536, 75)
        Me.btnAddFolders.Name = "btnAddFolders"
        Me.btnAddFolders.Size = New System.Drawing.Size(96, 23)
        Me.btnAddFolders.TabIndex = 8
        Me.btnAddFolders.Text = "Add Folders"
        '
        'btnAddFiles
        '
        Me.btnAddFiles.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnAddFiles.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAddFiles.Location = New System.Drawing.Point(536, 47)
        Me.btnAddFiles.Name = "btnAddFiles"
        Me.btnAddFiles.Size = New System.Drawing.Size(96, 23)
        Me.btnAddFiles.TabIndex = 7
        Me.btnAddFiles.Text = "Add Files"
        '
        'lblFileSystem
        '
        Me.lblFileSystem.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lblFileSystem.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblFileSystem.Location = New System.Drawing.Point(8, 27)
        Me.lblFileSystem.Name = "lblFileSystem"
        Me.lblFileSystem.Size = New System.Drawing.Size(624, 16)
        Me.lblFileSystem.TabIndex = 6
        Me.lblFileSystem.Text = "Label17"
        '
        'chkIncludeHiddenSystemFiles
        '
        Me.chkIncludeHiddenSystemFiles.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.chkIncludeHiddenSystemFiles.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkIncludeHiddenSystemFiles.Location = New System.Drawing.Point(8, 368)
        Me.chkIncludeHiddenSystemFiles.Name = "chkIncludeHiddenSystemFiles"
        Me.chkIncludeHiddenSystemFiles.Size = New System.Drawing.Size(452, 24)
        Me.chkIncludeHiddenSystemFiles.TabIndex = 5
        Me.chkIncludeHiddenSystemFiles.Text = "Include hidden && system files && folders"
        '
        'lblFilesStatus
        '
        Me.lblFilesStatus.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lblFilesStatus.Location = New System.Drawing.Point(8, 344)
        Me.lblFilesStatus.Name = "lblFilesStatus"
        Me.lblFilesStatus.Size = New System.Drawing.Size(624, 16)
        Me.lblFilesStatus.TabIndex = 4
        Me.lblFilesStatus.Text = "Label17"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.Blue
        Me.Label11.Location = New System.Drawing.Point(8, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(73, 17)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "Select Files:"
        '
        'tvwFiles
        '
        Me.tvwFiles.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.tvwFiles.CheckBoxes = True
        Me.tvwFiles.FullRowSelect = True
        Me.tvwFiles.ImageIndex = -1
        Me.tvwFiles.Location = New System.Drawing.Point(4, 47)
        Me.tvwFiles.Name = "tvwFiles"
        Me.tvwFiles.SelectedImageIndex = -1
        Me.tvwFiles.Size = New System.Drawing.Size(524, 289)
        Me.tvwFiles.TabIndex = 2
        '
        'btnFilesNext
        '
        Me.btnFilesNext.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnFilesNext.Enabled = False
        Me.btnFilesNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFilesNext.Location = New System.Drawing.Point(552, 368)
        Me.btnFilesNext.Name = "btnFilesNext"
        Me.btnFilesNext.Size = New System.Drawing.Size(80, 23)
        Me.btnFilesNext.TabIndex = 1
        Me.btnFilesNext.Text = "Next ->"
        '
        'btnFilesCancel
        '
        Me.btnFilesCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnFilesCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnFilesCancel.Location = New System.Drawing.Point(468, 368)
        Me.btnFilesCancel.Name = "btnFilesCancel"
        Me.btnFilesCancel.Size = New System.Drawing.Size(80, 23)
        Me.btnFilesCancel.TabIndex = 0
        Me.btnFilesCancel.Text = "Cancel"
        '
        'grpFileInformation
        '
        Me.grpFileInformation.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.grpFileInformation.Controls.Add(Me.Label5)
        Me.grpFileInformation.Controls.Add(Me.picIcon)
        Me.grpFileInformation.Controls.Add(Me.lblFileInformation)
        Me.grpFileInformation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpFileInformation.Location = New System.Drawing.Point(4, 452)
        Me.grpFileInformation.Name = "grpFileInformation"
        Me.grpFileInformation.Size = New System.Drawing.Size(640, 108)
        Me.grpFileInformation.TabIndex = 14
        Me.grpFileInformation.TabStop = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.Blue
        Me.Label5.Location = New System.Drawing.Point(8, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(140, 17)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "File/Folder Information:"
        '
        'picIcon
        '
        Me.picIcon.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.picIcon.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picIcon.Location = New System.Drawing.Point(16, 32)
        Me.picIcon.Name = "picIcon"
        Me.picIcon.Size = New System.Drawing.Size(48, 48)
        Me.picIcon.TabIndex = 19
        Me.picIcon.TabStop = False
        '
        'lblFileInformation
        '
        Me.lblFileInformation.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lblFileInformation.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblFileInformation.Location = New System.Drawing.Point(80, 20)
        Me.lblFileInformation.Name = "lblFileInformation"
        Me.lblFileInformation.Size = New System.Drawing.Size(556, 81)
        Me.lblFileInformation.TabIndex = 2
        '
        'grpSecurity
        '
        Me.grpSecurity.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.grpSecurity.Controls.Add(Me.btnSecurityNext)
        Me.grpSecurity.Controls.Add(Me.btnSecurityPrevious)
        Me.grpSecurity.Controls.Add(Me.btnSecurityCancel)
        Me.grpSecurity.Controls.Add(Me.GroupBox1)
        Me.grpSecurity.Controls.Add(Me.Label12)
        Me.grpSecurity.Controls.Add(Me.GroupBox6)
        Me.grpSecurity.Controls.Add(Me.GroupBox3)
        Me.grpSecurity.Controls.Add(Me.grpStrength)
        Me.grpSecurity.Controls.Add(Me.grpAlgorithm)
        Me.grpSecurity.Controls.Add(Me.txtPasswordConfirm)
        Me.grpSecurity.Controls.Add(Me.Label2)
        Me.grpSecurity.Controls.Add(Me.txtPassword)
        Me.grpSecurity.Controls.Add(Me.Label1)
        Me.grpSecurity.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpSecurity.Location = New System.Drawing.Point(4, 52)
        Me.grpSecurity.Name = "grpSecurity"
        Me.grpSecurity.Size = New System.Drawing.Size(640, 508)
        Me.grpSecurity.TabIndex = 15
        Me.grpSecurity.TabStop = False
        Me.grpSecurity.Visible = False
        '
        'btnSecurityNext
        '
        Me.btnSecurityNext.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnSecurityNext.Enabled = False
        Me.btnSecurityNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSecurityNext.Location = New System.Drawing.Point(552, 476)
        Me.btnSecurityNext.Name = "btnSecurityNext"
        Me.btnSecurityNext.Size = New System.Drawing.Size(80, 23)
        Me.btnSecurityNext.TabIndex = 18
        Me.btnSecurityNext.Text = "Next ->"
        '
        'btnSecurityPrevious
        '
        Me.btnSecurityPrevious.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnSecurityPrevious.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSecurityPrevious.Location = New System.Drawing.Point(468, 476)
        Me.btnSecurityPrevious.Name = "btnSecurityPrevious"
        Me.btnSecurityPrevious.Size = New System.Drawing.Size(80, 23)
        Me.btnSecurityPrevious.TabIndex = 17
        Me.btnSecurityPrevious.Text = "<- Previous"
        '
        'btnSecurityCancel
        '
        Me.btnSecurityCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnSecurityCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSecurityCancel.Location = New System.Drawing.Point(384, 476)
        Me.btnSecurityCancel.Name = "btnSecurityCancel"
        Me.btnSecurityCancel.Size = New System.Drawing.Size(80, 23)
        Me.btnSecurityCancel.TabIndex = 16
        Me.btnSecurityCancel.Text = "Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.GroupBox1.Controls.Add(Me.TextBox2)
        Me.GroupBox1.Controls.Add(Me.cmbSecurityBufferSize)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 260)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(624, 104)
        Me.GroupBox1.TabIndex = 30
        Me.GroupBox1.TabStop = False
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.TextBox2.Location = New System.Drawing.Point(192, 36)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox2.Size = New System.Drawing.Size(424, 60)
        Me.TextBox2.TabIndex = 3
        Me.TextBox2.TabStop = False
        Me.TextBox2.Text = "The buffer size affects how quickly files will be encrypted, decrypted or overwri" & _
            "tten. Generally a buffer of 32 KB will work fine. For higher end machines a sett" & _
            "ing of 256 KB may work better. You will have to experiment."
        '
        'cmbSecurityBufferSize
        '
        Me.cmbSecurityBufferSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSecurityBufferSize.Items.AddRange(New Object() {"4", "8", "16", "32", "64", "128", "256", "512", "1024", "2048", "4096"})
        Me.cmbSecurityBufferSize.Location = New System.Drawing.Point(12, 36)
        Me.cmbSecurityBufferSize.Name = "cmbSecurityBufferSize"
        Me.cmbSecurityBufferSize.Size = New System.Drawing.Size(176, 21)
        Me.cmbSecurityBufferSize.TabIndex = 1
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(8, 20)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(71, 17)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Buffer Size:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.Color.Blue
        Me.Label13.Location = New System.Drawing.Point(8, 0)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(65, 17)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Advanced:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.Color.Blue
        Me.Label12.Location = New System.Drawing.Point(8, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(107, 17)
        Me.Label12.TabIndex = 29
        Me.Label12.Text = "Security Settings:"
        '
        'GroupBox6
        '
        Me.GroupBox6.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.GroupBox6.Controls.Add(Me.Label10)
        Me.GroupBox6.Controls.Add(Me.picSecurityInfo)
        Me.GroupBox6.Controls.Add(Me.TextBox1)
        Me.GroupBox6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox6.Location = New System.Drawing.Point(8, 368)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(624, 84)
        Me.GroupBox6.TabIndex = 28
        Me.GroupBox6.TabStop = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Verdana", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Red
        Me.Label10.Location = New System.Drawing.Point(8, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(86, 17)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Information:"
        '
        'picSecurityInfo
        '
        Me.picSecurityInfo.Image = CType(resources.GetObject("picSecurityInfo.Image"), System.Drawing.Image)
        Me.picSecurityInfo.Location = New System.Drawing.Point(12, 28)
        Me.picSecurityInfo.Name = "picSecurityInfo"
        Me.picSecurityInfo.Size = New System.Drawing.Size(48, 48)
        Me.picSecurityInfo.TabIndex = 1
        Me.picSecurityInfo.TabStop = False
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.TextBox1.ForeColor = System.Drawing.Color.Red
        Me.TextBox1.Location = New System.Drawing.Point(68, 28)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(548, 48)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.TabStop = False
        Me.TextBox1.Text = "Do not forget the password you use to encrypt files. The aim of this application " & _
            "is to secure your files and once a file has been encrypted it can not be decrypt" & _
            "ed without the correct password!"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.chkSecurityResetFileAttributes)
        Me.GroupBox3.Controls.Add(Me.rbnSecurity3Pass)
        Me.GroupBox3.Controls.Add(Me.rbnSecurity2Pass)
        Me.GroupBox3.Controls.Add(Me.rbnSecurity1Pass)
        Me.GroupBox3.Controls.Add(Me.chkSecurityOverwrite)
        Me.GroupBox3.Controls.Add(Me.chkSecurityDelete)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(272, 120)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(360, 136)
        Me.GroupBox3.TabIndex = 26
        Me.GroupBox3.TabStop = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.Blue
        Me.Label9.Location = New System.Drawing.Point(8, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(116, 17)
        Me.Label9.TabIndex = 32
        Me.Label9.Text = "Additional Security:"
        '
        'chkSecurityResetFileAttributes
        '
        Me.chkSecurityResetFileAttributes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSecurityResetFileAttributes.Location = New System.Drawing.Point(8, 108)
        Me.chkSecurityResetFileAttributes.Name = "chkSecurityResetFileAttributes"
        Me.chkSecurityResetFileAttributes.Size = New System.Drawing.Size(312, 24)
        Me.chkSecurityResetFileAttributes.TabIndex = 31
        Me.chkSecurityResetFileAttributes.Text = "Remove read-only attribute before processing"
        '
        'rbnSecurity3Pass
        '
        Me.rbnSecurity3Pass.Checked = True
        Me.rbnSecurity3Pass.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnSecurity3Pass.Location = New System.Drawing.Point(136, 80)
        Me.rbnSecurity3Pass.Name = "rbnSecurity3Pass"
        Me.rbnSecurity3Pass.Size = New System.Drawing.Size(60, 24)
        Me.rbnSecurity3Pass.TabIndex = 30
        Me.rbnSecurity3Pass.TabStop = True
        Me.rbnSecurity3Pass.Text = "3 Pass"
        '
        'rbnSecurity2Pass
        '
        Me.rbnSecurity2Pass.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnSecurity2Pass.Location = New System.Drawing.Point(72, 80)
        Me.rbnSecurity2Pass.Name = "rbnSecurity2Pass"
        Me.rbnSecurity2Pass.Size = New System.Drawing.Size(60, 24)
        Me.rbnSecurity2Pass.TabIndex = 29
        Me.rbnSecurity2Pass.Text = "2 Pass"
        '
        'rbnSecurity1Pass
        '
        Me.rbnSecurity1Pass.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnSecurity1Pass.Location = New System.Drawing.Point(8, 80)
        Me.rbnSecurity1Pass.Name = "rbnSecurity1Pass"
        Me.rbnSecurity1Pass.Size = New System.Drawing.Size(60, 24)
        Me.rbnSecurity1Pass.TabIndex = 28
        Me.rbnSecurity1Pass.Text = "1 Pass"
        '
        'chkSecurityOverwrite
        '
        Me.chkSecurityOverwrite.Checked = True
        Me.chkSecurityOverwrite.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSecurityOverwrite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSecurityOverwrite.Location = New System.Drawing.Point(8, 52)
        Me.chkSecurityOverwrite.Name = "chkSecurityOverwrite"
        Me.chkSecurityOverwrite.Size = New System.Drawing.Size(312, 24)
        Me.chkSecurityOverwrite.TabIndex = 27
        Me.chkSecurityOverwrite.Text = "Overwrite before deleting"
        '
        'chkSecurityDelete
        '
        Me.chkSecurityDelete.Checked = True
        Me.chkSecurityDelete.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSecurityDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSecurityDelete.Location = New System.Drawing.Point(8, 24)
        Me.chkSecurityDelete.Name = "chkSecurityDelete"
        Me.chkSecurityDelete.Size = New System.Drawing.Size(312, 24)
        Me.chkSecurityDelete.TabIndex = 26
        Me.chkSecurityDelete.Text = "Delete original files after processing"
        '
        'grpStrength
        '
        Me.grpStrength.Controls.Add(Me.Label8)
        Me.grpStrength.Controls.Add(Me.rbn256Bit)
        Me.grpStrength.Controls.Add(Me.rbn192Bit)
        Me.grpStrength.Controls.Add(Me.rbn128Bit)
        Me.grpStrength.Controls.Add(Me.rbn64Bit)
        Me.grpStrength.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpStrength.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpStrength.Location = New System.Drawing.Point(144, 120)
        Me.grpStrength.Name = "grpStrength"
        Me.grpStrength.Size = New System.Drawing.Size(124, 136)
        Me.grpStrength.TabIndex = 24
        Me.grpStrength.TabStop = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.Blue
        Me.Label8.Location = New System.Drawing.Point(8, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(98, 17)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Select Strength:"
        '
        'rbn256Bit
        '
        Me.rbn256Bit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbn256Bit.Location = New System.Drawing.Point(8, 108)
        Me.rbn256Bit.Name = "rbn256Bit"
        Me.rbn256Bit.Size = New System.Drawing.Size(100, 24)
        Me.rbn256Bit.TabIndex = 3
        Me.rbn256Bit.Text = "256 Bit"
        '
        'rbn192Bit
        '
        Me.rbn192Bit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbn192Bit.Location = New System.Drawing.Point(8, 80)
        Me.rbn192Bit.Name = "rbn192Bit"
        Me.rbn192Bit.Size = New System.Drawing.Size(100, 24)
        Me.rbn192Bit.TabIndex = 2
        Me.rbn192Bit.Text = "192 Bit"
        '
        'rbn128Bit
        '
        Me.rbn128Bit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbn128Bit.Location = New System.Drawing.Point(8, 52)
        Me.rbn128Bit.Name = "rbn128Bit"
        Me.rbn128Bit.Size = New System.Drawing.Size(100, 24)
        Me.rbn128Bit.TabIndex = 1
        Me.rbn128Bit.Text = "128 Bit"
        '
        'rbn64Bit
        '
        Me.rbn64Bit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbn64Bit.Location = New System.Drawing.Point(8, 24)
        Me.rbn64Bit.Name = "rbn64Bit"
        Me.rbn64Bit.Size = New System.Drawing.Size(100, 24)
        Me.rbn64Bit.TabIndex = 0
        Me.rbn64Bit.Text = "64 Bit"
        '
        'grpAlgorithm
        '
        Me.grpAlgorithm.Controls.Add(Me.Label7)
        Me.grpAlgorithm.Controls.Add(Me.rbnTripleDES)
        Me.grpAlgorithm.Controls.Add(Me.rbnRijndael)
        Me.grpAlgorithm.Controls.Add(Me.rbnRC2)
        Me.grpAlgorithm.Controls.Add(Me.rbnDES)
        Me.grpAlgorithm.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpAlgorithm.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAlgorithm.Location = New System.Drawing.Point(8, 120)
        Me.grpAlgorithm.Name = "grpAlgorithm"
        Me.grpAlgorithm.Size = New System.Drawing.Size(132, 136)
        Me.grpAlgorithm.TabIndex = 23
        Me.grpAlgorithm.TabStop = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Blue
        Me.Label7.Location = New System.Drawing.Point(8, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(103, 17)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Select Algorithm:"
        '
        'rbnTripleDES
        '
        Me.rbnTripleDES.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnTripleDES.Location = New System.Drawing.Point(8, 108)
        Me.rbnTripleDES.Name = "rbnTripleDES"
        Me.rbnTripleDES.Size = New System.Drawing.Size(116, 24)
        Me.rbnTripleDES.TabIndex = 3
        Me.rbnTripleDES.Text = "TripleDES"
        '
        'rbnRijndael
        '
        Me.rbnRijndael.Checked = True
        Me.rbnRijndael.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnRijndael.Location = New System.Drawing.Point(8, 80)
        Me.rbnRijndael.Name = "rbnRijndael"
        Me.rbnRijndael.Size = New System.Drawing.Size(116, 24)
        Me.rbnRijndael.TabIndex = 2
        Me.rbnRijndael.TabStop = True
        Me.rbnRijndael.Text = "Rijndael (AES)"
        '
        'rbnRC2
        '
        Me.rbnRC2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnRC2.Location = New System.Drawing.Point(8, 52)
        Me.rbnRC2.Name = "rbnRC2"
        Me.rbnRC2.Size = New System.Drawing.Size(116, 24)
        Me.rbnRC2.TabIndex = 1
        Me.rbnRC2.Text = "RC2"
        '
        'rbnDES
        '
        Me.rbnDES.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnDES.Location = New System.Drawing.Point(8, 24)
        Me.rbnDES.Name = "rbnDES"
        Me.rbnDES.Size = New System.Drawing.Size(116, 24)
        Me.rbnDES.TabIndex = 0
        Me.rbnDES.Text = "DES"
        '
        'txtPasswordConfirm
        '
        Me.txtPasswordConfirm.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPasswordConfirm.Location = New System.Drawing.Point(12, 88)
        Me.txtPasswordConfirm.Name = "txtPasswordConfirm"
        Me.txtPasswordConfirm.PasswordChar = Global.Microsoft.VisualBasic.ChrW(8226)
        Me.txtPasswordConfirm.Size = New System.Drawing.Size(212, 21)
        Me.txtPasswordConfirm.TabIndex = 22
        Me.txtPasswordConfirm.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 17)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "Confirm Password:"
        '
        'txtPassword
        '
        Me.txtPassword.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.Location = New System.Drawing.Point(12, 40)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(8226)
        Me.txtPassword.Size = New System.Drawing.Size(212, 21)
        Me.txtPassword.TabIndex = 20
        Me.txtPassword.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 17)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Password:"
        '
        'grpProgress
        '
        Me.grpProgress.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.grpProgress.Controls.Add(Me.chkShutdown)
        Me.grpProgress.Controls.Add(Me.pgbFile)
        Me.grpProgress.Controls.Add(Me.lblFileProgress)
        Me.grpProgress.Controls.Add(Me.Label6)
        Me.grpProgress.Controls.Add(Me.pgbFiles)
        Me.grpProgress.Controls.Add(Me.lvwStatus)
        Me.grpProgress.Controls.Add(Me.lblFilesProgress)
        Me.grpProgress.Controls.Add(Me.btnProgressPrevious)
        Me.grpProgress.Controls.Add(Me.btnProgressFinish)
        Me.grpProgress.Controls.Add(Me.btnProgressCancel)
        Me.grpProgress.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpProgress.Location = New System.Drawing.Point(4, 52)
        Me.grpProgress.Name = "grpProgress"
        Me.grpProgress.Size = New System.Drawing.Size(640, 400)
        Me.grpProgress.TabIndex = 16
        Me.grpProgress.TabStop = False
        Me.grpProgress.Visible = False
        '
        'chkShutdown
        '
        Me.chkShutdown.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.chkShutdown.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkShutdown.Location = New System.Drawing.Point(12, 368)
        Me.chkShutdown.Name = "chkShutdown"
        Me.chkShutdown.Size = New System.Drawing.Size(216, 24)
        Me.chkShutdown.TabIndex = 11
        Me.chkShutdown.Text = "Shutdown Windows when done"
        '
        'pgbFile
        '
        Me.pgbFile.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.pgbFile.Location = New System.Drawing.Point(12, 288)
        Me.pgbFile.Name = "pgbFile"
        Me.pgbFile.Size = New System.Drawing.Size(620, 23)
        Me.pgbFile.TabIndex = 8
        Me.pgbFile.Visible = False
        '
        'lblFileProgress
        '
        Me.lblFileProgress.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lblFileProgress.Location = New System.Drawing.Point(8, 268)
        Me.lblFileProgress.Name = "lblFileProgress"
        Me.lblFileProgress.Size = New System.Drawing.Size(624, 17)
        Me.lblFileProgress.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Blue
        Me.Label6.Location = New System.Drawing.Point(8, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(58, 17)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Progress:"
        '
        'pgbFiles
        '
        Me.pgbFiles.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.pgbFiles.Location = New System.Drawing.Point(12, 336)
        Me.pgbFiles.Name = "pgbFiles"
        Me.pgbFiles.Size = New System.Drawing.Size(620, 23)
        Me.pgbFiles.TabIndex = 4
        Me.pgbFiles.Visible = False
        '
        'lvwStatus
        '
        Me.lvwStatus.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lvwStatus.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lvwStatus.FullRowSelect = True
        Me.lvwStatus.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwStatus.Location = New System.Drawing.Point(12, 23)
        Me.lvwStatus.Name = "lvwStatus"
        Me.lvwStatus.Size = New System.Drawing.Size(620, 241)
        Me.lvwStatus.TabIndex = 7
        Me.lvwStatus.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Action:"
        Me.ColumnHeader1.Width = 225
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Status:"
        Me.ColumnHeader2.Width = 220
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "File:"
        Me.ColumnHeader3.Width = 157
        '
        'lblFilesProgress
        '
        Me.lblFilesProgress.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lblFilesProgress.Location = New System.Drawing.Point(8, 316)
        Me.lblFilesProgress.Name = "lblFilesProgress"
        Me.lblFilesProgress.Size = New System.Drawing.Size(624, 17)
        Me.lblFilesProgress.TabIndex = 6
        '
        'btnProgressPrevious
        '
        Me.btnProgressPrevious.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnProgressPrevious.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnProgressPrevious.Location = New System.Drawing.Point(468, 368)
        Me.btnProgressPrevious.Name = "btnProgressPrevious"
        Me.btnProgressPrevious.Size = New System.Drawing.Size(80, 23)
        Me.btnProgressPrevious.TabIndex = 2
        Me.btnProgressPrevious.Text = "<- Previous"
        '
        'btnProgressFinish
        '
        Me.btnProgressFinish.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnProgressFinish.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnProgressFinish.Location = New System.Drawing.Point(552, 368)
        Me.btnProgressFinish.Name = "btnProgressFinish"
        Me.btnProgressFinish.Size = New System.Drawing.Size(80, 23)
        Me.btnProgressFinish.TabIndex = 1
        Me.btnProgressFinish.Text = "Finish"
        '
        'btnProgressCancel
        '
        Me.btnProgressCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnProgressCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnProgressCancel.Location = New System.Drawing.Point(384, 368)
        Me.btnProgressCancel.Name = "btnProgressCancel"
        Me.btnProgressCancel.Size = New System.Drawing.Size(80, 23)
        Me.btnProgressCancel.TabIndex = 0
        Me.btnProgressCancel.Text = "Cancel"
        '
        'grpDelete
        '
        Me.grpDelete.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.grpDelete.Controls.Add(Me.GroupBox2)
        Me.grpDelete.Controls.Add(Me.GroupBox4)
        Me.grpDelete.Controls.Add(Me.GroupBox5)
        Me.grpDelete.Controls.Add(Me.btnDeleteNext)
        Me.grpDelete.Controls.Add(Me.btnDeletePrevious)
        Me.grpDelete.Controls.Add(Me.btnDeleteCancel)
        Me.grpDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDelete.Location = New System.Drawing.Point(4, 52)
        Me.grpDelete.Name = "grpDelete"
        Me.grpDelete.Size = New System.Drawing.Size(640, 508)
        Me.grpDelete.TabIndex = 17
        Me.grpDelete.TabStop = False
        Me.grpDelete.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.GroupBox2.Controls.Add(Me.TextBox3)
        Me.GroupBox2.Controls.Add(Me.cmbDeleteBufferSize)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 159)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(624, 104)
        Me.GroupBox2.TabIndex = 31
        Me.GroupBox2.TabStop = False
        '
        'TextBox3
        '
        Me.TextBox3.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.TextBox3.Location = New System.Drawing.Point(192, 36)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox3.Size = New System.Drawing.Size(424, 60)
        Me.TextBox3.TabIndex = 3
        Me.TextBox3.TabStop = False
        Me.TextBox3.Text = "The buffer size affects how quickly files will be encrypted, decrypted or overwri" & _
            "tten. Generally a buffer of 32 KB will work fine. For higher end machines a sett" & _
            "ing of 256 KB may work better. You will have to experiment."
        '
        'cmbDeleteBufferSize
        '
        Me.cmbDeleteBufferSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDeleteBufferSize.Items.AddRange(New Object() {"4", "8", "16", "32", "64", "128", "256", "512", "1024", "2048", "4096"})
        Me.cmbDeleteBufferSize.Location = New System.Drawing.Point(12, 36)
        Me.cmbDeleteBufferSize.Name = "cmbDeleteBufferSize"
        Me.cmbDeleteBufferSize.Size = New System.Drawing.Size(176, 21)
        Me.cmbDeleteBufferSize.TabIndex = 1
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(8, 20)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(71, 17)
        Me.Label15.TabIndex = 2
        Me.Label15.Text = "Buffer Size:"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ForeColor = System.Drawing.Color.Blue
        Me.Label16.Location = New System.Drawing.Point(8, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(65, 17)
        Me.Label16.TabIndex = 0
        Me.Label16.Text = "Advanced:"
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.picDeleteInfo)
        Me.GroupBox4.Controls.Add(Me.txtDeleteInformation)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox4.Location = New System.Drawing.Point(8, 267)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(624, 84)
        Me.GroupBox4.TabIndex = 27
        Me.GroupBox4.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Red
        Me.Label4.Location = New System.Drawing.Point(8, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 17)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Information:"
        '
        'picDeleteInfo
        '
        Me.picDeleteInfo.Image = CType(resources.GetObject("picDeleteInfo.Image"), System.Drawing.Image)
        Me.picDeleteInfo.Location = New System.Drawing.Point(12, 28)
        Me.picDeleteInfo.Name = "picDeleteInfo"
        Me.picDeleteInfo.Size = New System.Drawing.Size(48, 48)
        Me.picDeleteInfo.TabIndex = 1
        Me.picDeleteInfo.TabStop = False
        '
        'txtDeleteInformation
        '
        Me.txtDeleteInformation.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.txtDeleteInformation.ForeColor = System.Drawing.Color.Red
        Me.txtDeleteInformation.Location = New System.Drawing.Point(68, 28)
        Me.txtDeleteInformation.Multiline = True
        Me.txtDeleteInformation.Name = "txtDeleteInformation"
        Me.txtDeleteInformation.ReadOnly = True
        Me.txtDeleteInformation.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDeleteInformation.Size = New System.Drawing.Size(548, 48)
        Me.txtDeleteInformation.TabIndex = 0
        Me.txtDeleteInformation.TabStop = False
        Me.txtDeleteInformation.Text = "Overwriting and deleting a file cannot be cancelled and cannot be undone. Once t" & _
            "he contents of a file has been overwritten or partially overwritten the file can" & _
            "not be recovered, unless you have a backup somewhere."
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.GroupBox5.Controls.Add(Me.Label3)
        Me.GroupBox5.Controls.Add(Me.chkDeleteFolders)
        Me.GroupBox5.Controls.Add(Me.chkDeleteResetFileAttributes)
        Me.GroupBox5.Controls.Add(Me.rbnDelete3Pass)
        Me.GroupBox5.Controls.Add(Me.rbnDelete2Pass)
        Me.GroupBox5.Controls.Add(Me.rbnDelete1Pass)
        Me.GroupBox5.Controls.Add(Me.chkDeleteOverwrite)
        Me.GroupBox5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(8, 19)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(624, 136)
        Me.GroupBox5.TabIndex = 26
        Me.GroupBox5.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Blue
        Me.Label3.Location = New System.Drawing.Point(8, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 17)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Options:"
        '
        'chkDeleteFolders
        '
        Me.chkDeleteFolders.Checked = True
        Me.chkDeleteFolders.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDeleteFolders.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDeleteFolders.Location = New System.Drawing.Point(8, 108)
        Me.chkDeleteFolders.Name = "chkDeleteFolders"
        Me.chkDeleteFolders.Size = New System.Drawing.Size(312, 24)
        Me.chkDeleteFolders.TabIndex = 32
        Me.chkDeleteFolders.Text = "Delete empty folders"
        '
        'chkDeleteResetFileAttributes
        '
        Me.chkDeleteResetFileAttributes.Checked = True
        Me.chkDeleteResetFileAttributes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDeleteResetFileAttributes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDeleteResetFileAttributes.Location = New System.Drawing.Point(8, 80)
        Me.chkDeleteResetFileAttributes.Name = "chkDeleteResetFileAttributes"
        Me.chkDeleteResetFileAttributes.Size = New System.Drawing.Size(312, 24)
        Me.chkDeleteResetFileAttributes.TabIndex = 31
        Me.chkDeleteResetFileAttributes.Text = "Remove read-only attribute before processing"
        '
        'rbnDelete3Pass
        '
        Me.rbnDelete3Pass.Checked = True
        Me.rbnDelete3Pass.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnDelete3Pass.Location = New System.Drawing.Point(136, 52)
        Me.rbnDelete3Pass.Name = "rbnDelete3Pass"
        Me.rbnDelete3Pass.Size = New System.Drawing.Size(60, 24)
        Me.rbnDelete3Pass.TabIndex = 30
        Me.rbnDelete3Pass.TabStop = True
        Me.rbnDelete3Pass.Text = "3 Pass"
        '
        'rbnDelete2Pass
        '
        Me.rbnDelete2Pass.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnDelete2Pass.Location = New System.Drawing.Point(72, 52)
        Me.rbnDelete2Pass.Name = "rbnDelete2Pass"
        Me.rbnDelete2Pass.Size = New System.Drawing.Size(60, 24)
        Me.rbnDelete2Pass.TabIndex = 29
        Me.rbnDelete2Pass.Text = "2 Pass"
        '
        'rbnDelete1Pass
        '
        Me.rbnDelete1Pass.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbnDelete1Pass.Location = New System.Drawing.Point(8, 52)
        Me.rbnDelete1Pass.Name = "rbnDelete1Pass"
        Me.rbnDelete1Pass.Size = New System.Drawing.Size(60, 24)
        Me.rbnDelete1Pass.TabIndex = 28
        Me.rbnDelete1Pass.Text = "1 Pass"
        '
        'chkDeleteOverwrite
        '
        Me.chkDeleteOverwrite.Checked = True
        Me.chkDeleteOverwrite.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDeleteOverwrite.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDeleteOverwrite.Location = New System.Drawing.Point(8, 24)
        Me.chkDeleteOverwrite.Name = "chkDeleteOverwrite"
        Me.chkDeleteOverwrite.Size = New System.Drawing.Size(312, 24)
        Me.chkDeleteOverwrite.TabIndex = 27
        Me.chkDeleteOverwrite.Text = "Overwrite before deleting"
        '
        'btnDeleteNext
        '
        Me.btnDeleteNext.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnDeleteNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDeleteNext.Location = New System.Drawing.Point(552, 476)
        Me.btnDeleteNext.Name = "btnDeleteNext"
        Me.btnDeleteNext.Size = New System.Drawing.Size(80, 23)
        Me.btnDeleteNext.TabIndex = 18
        Me.btnDeleteNext.Text = "Next ->"
        '
        'btnDeletePrevious
        '
        Me.btnDeletePrevious.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnDeletePrevious.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDeletePrevious.Location = New System.Drawing.Point(468, 476)
        Me.btnDeletePrevious.Name = "btnDeletePrevious"
        Me.btnDeletePrevious.Size = New System.Drawing.Size(80, 23)
        Me.btnDeletePrevious.TabIndex = 17
        Me.btnDeletePrevious.Text = "<- Previous"
        '
        'btnDeleteCancel
        '
        Me.btnDeleteCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnDeleteCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDeleteCancel.Location = New System.Drawing.Point(384, 476)
        Me.btnDeleteCancel.Name = "btnDeleteCancel"
        Me.btnDeleteCancel.Size = New System.Drawing.Size(80, 23)
        Me.btnDeleteCancel.TabIndex = 16
        Me.btnDeleteCancel.Text = "Cancel"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(488, 12)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.TabIndex = 18
        Me.btnHelp.Text = "Help"
        '
        'btnAbout
        '
        Me.btnAbout.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.btnAbout.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAbout.Location = New System.Drawing.Point(568, 12)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.TabIndex = 19
        Me.btnAbout.Text = "About"
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(648, 562)
        Me.Controls.Add(Me.grpSecurity)
        Me.Controls.Add(Me.grpFiles)
        Me.Controls.Add(Me.grpFileInformation)
        Me.Controls.Add(Me.grpDelete)
        Me.Controls.Add(Me.grpProgress)
        Me.Controls.Add(Me.btnAbout)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.picBanner)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FileBarricader 2004"
        Me.grpFiles.ResumeLayout(False)
        Me.grpFileInformation.ResumeLayout(False)
        Me.grpSecurity.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.grpStrength.ResumeLayout(False)
        Me.grpAlgorithm.ResumeLayout(False)
        Me.grpProgress.ResumeLayout(False)
        Me.grpDelete.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
