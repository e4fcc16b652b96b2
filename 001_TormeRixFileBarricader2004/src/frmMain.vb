Imports TormeRix
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds the form. InitializeComponent creates the controls and assigns them to the fields
    ''' below, so until it returns every one of those fields is Nothing; code that touches a control
    ''' must come after that call.
    ''' </summary>
    Public Sub New()
        ' Runs the Form base constructor first, so the underlying form exists before any child
        ' controls are created and added.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed members are released only when disposing is True, meaning Dispose was called
        ' explicitly. On the finalizer path (False), other managed objects may already have been
        ' finalized and must not be touched.
        If disposing Then
            ' The Nothing check stops Dispose from throwing if the components container was never
            ' created.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base class is disposed on both paths, which also releases the window handle and
        ' disposes the child controls.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The Windows Forms designer maintains these fields and may overwrite hand edits here when the
    ''' form is next saved. Add, rename or remove controls through the designer instead.
    ''' </summary>
    Friend WithEvents chkSecurityDelete As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' A WithEvents field lets Handles clauses attach event handlers to it. Assigning a different
    ''' control to the field moves those handlers to the new control, and setting it to Nothing
    ''' detaches them.
    ''' </summary>
    Friend WithEvents grpProgress As System.Windows.Forms.GroupBox
    Friend WithEvents btnProgressFinish As System.Windows.Forms.Button
    Friend WithEvents btnProgressCancel As System.Windows.Forms.Button
    Friend WithEvents btnProgressPrevious As System.Windows.Forms.Button
    Friend WithEvents pgbFiles As System.Windows.Forms.ProgressBar
    Friend WithEvents lblFilesProgress As System.Windows.Forms.Label
    Friend WithEvents lvwStatus As System.Windows.Forms.ListView
    ''' <summary>
    ''' A ListView shows its columns in the order they were added to its Columns collection, not in
    ''' the order the fields are declared. So ColumnHeader3, declared further down, may appear in
    ''' any position.
    ''' </summary>
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents grpDelete As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents chkDeleteResetFileAttributes As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' RadioButtons with AutoCheck on are mutually exclusive only among siblings of the same parent
    ''' container. The 1, 2 and 3 pass options form a single choice only if they share a container.
    ''' </summary>
    Friend WithEvents rbnDelete3Pass As System.Windows.Forms.RadioButton
    Friend WithEvents rbnDelete2Pass As System.Windows.Forms.RadioButton
    Friend WithEvents rbnDelete1Pass As System.Windows.Forms.RadioButton
    Friend WithEvents chkDeleteOverwrite As System.Windows.Forms.CheckBox
    Friend WithEvents btnDeleteNext As System.Windows.Forms.Button
    Friend WithEvents btnDeletePrevious As System.Windows.Forms.Button
    Friend WithEvents btnDeleteCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtDeleteInformation As System.Windows.Forms.TextBox
    Friend WithEvents picDeleteInfo As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents chkDeleteFolders As System.Windows.Forms.CheckBox
    Friend WithEvents grpStrength As System.Windows.Forms.GroupBox
    Friend WithEvents grpAlgorithm As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' This field's type is the project's own DoubleBufferLabel rather than a standard Label. The
    ''' designer can only open the form if that type builds and loads.
    ''' </summary>
    Friend WithEvents lblFileInformation As TormeRix.FileBarricader2004.DoubleBufferLabel
    Friend WithEvents picSecurityInfo As System.Windows.Forms.PictureBox
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblFileProgress As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    ''' <summary>
    ''' When the ComboBox lets the user type, SelectedItem can be Nothing even though Text holds a
    ''' value. Code should read whichever property matches the box's style.
    ''' </summary>
    Friend WithEvents cmbSecurityBufferSize As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDeleteBufferSize As System.Windows.Forms.ComboBox
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnAbout As System.Windows.Forms.Button
    ''' <summary>
    ''' A ProgressBar's Value must stay between Minimum and Maximum, or the setter throws
    ''' ArgumentOutOfRangeException. With the default range of 0 to 100, setting 101 throws, so
    ''' percentages need clamping.
    ''' </summary>
    Friend WithEvents pgbFile As System.Windows.Forms.ProgressBar
    Friend WithEvents lblFilesStatus As System.Windows.Forms.Label
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chkShutdown As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Checked is True for both Checked and Indeterminate states. Code that must tell the two apart
    ''' has to read CheckState, which matters if ThreeState is turned on.
    ''' </summary>
    Friend WithEvents chkIncludeHiddenSystemFiles As System.Windows.Forms.CheckBox
    Friend WithEvents lblFileSystem As System.Windows.Forms.Label
    Friend WithEvents btnAddFiles As System.Windows.Forms.Button
    Friend WithEvents btnAddFolders As System.Windows.Forms.Button
    Friend WithEvents picBanner As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSecurityPrevious As System.Windows.Forms.Button
    Friend WithEvents txtPasswordConfirm As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' The key-size buttons and the algorithm buttons declared below are only two independent
    ''' choices if each set has its own parent. If all eight shared one container, checking an
    ''' algorithm would clear the key size.
    ''' </summary>
    Friend WithEvents rbn256Bit As System.Windows.Forms.RadioButton
    Friend WithEvents rbn192Bit As System.Windows.Forms.RadioButton
    Friend WithEvents rbn128Bit As System.Windows.Forms.RadioButton
    Friend WithEvents rbn64Bit As System.Windows.Forms.RadioButton
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents grpFileInformation As System.Windows.Forms.GroupBox
    Friend WithEvents grpSecurity As System.Windows.Forms.GroupBox
    Friend WithEvents btnSecurityCancel As System.Windows.Forms.Button
    Friend WithEvents btnSecurityNext As System.Windows.Forms.Button
    Friend WithEvents rbnDES As System.Windows.Forms.RadioButton
    Friend WithEvents rbnRC2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbnRijndael As System.Windows.Forms.RadioButton
    Friend WithEvents rbnTripleDES As System.Windows.Forms.RadioButton
    Friend WithEvents chkSecurityResetFileAttributes As System.Windows.Forms.CheckBox
    Friend WithEvents rbnSecurity3Pass As System.Windows.Forms.RadioButton
    Friend WithEvents rbnSecurity2Pass As System.Windows.Forms.RadioButton
    Friend WithEvents rbnSecurity1Pass As System.Windows.Forms.RadioButton
    Friend WithEvents chkSecurityOverwrite As System.Windows.Forms.CheckBox
    Friend WithEvents grpFiles As System.Windows.Forms.GroupBox
    Friend WithEvents btnFilesNext As System.Windows.Forms.Button
    ''' <summary>
    ''' A TreeView holds its nodes as a hierarchy. Visiting every node means recursing through each
    ''' node's own Nodes collection, because the control's top-level Nodes collection lists only the
    ''' root nodes.
    ''' </summary>
    Friend WithEvents tvwFiles As System.Windows.Forms.TreeView
    Friend WithEvents btnFilesCancel As System.Windows.Forms.Button
#End Region


End Class
