Imports System.IO
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32

Partial Public Class frmMain

#Region " Vars "

    ''' <summary>
    ''' The icon and colour of a status line, as AddAction and UpdateAction take them.
    ''' </summary>
    Friend Enum ActionType As Integer
        Info = 0
        [Error] = 1
        Warning = 2
    End Enum

    ''' <summary>
    ''' Set while LoadFiles or a check on a folder sets the tree's check boxes, so AfterCheck
    ''' counts once.
    ''' </summary>
    Private checkingFiles As Boolean

#End Region

#Region " Form Load, Banner and Information "

    ''' <summary>
    ''' LoadSettings runs before the algorithm and delete handlers are called by hand, so cryptUsed,
    ''' the enabled strengths and the delete options follow the check states as they stand after it.
    ''' LoadFiles then builds the tree with those settings in place.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With one argument the selection is the value names under the Files key, which the
        ' shell extension writes; arguments stays an array, possibly empty.
        If arguments Is Nothing Then
            ' OpenSubKey returns Nothing for a missing key. That case leaves an empty array, so
            ' LoadFiles still has something to loop over.
            Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey(AppRegKey & "\Files")
            If regKey Is Nothing Then
                arguments = New String() {}
            Else
                ' The paths are the value names; the values themselves are not read.
                arguments = regKey.GetValueNames
                regKey.Close()
            End If
        End If
        ' A decrypt takes the algorithm and strength from each file's header.
        grpAlgorithm.Enabled = action <> "decrypt"
        grpStrength.Enabled = action <> "decrypt"
        SetListViewImageList(lvwStatus.Handle, False)
        SetTreeViewImageList(tvwFiles.Handle, False)
        LoadSettings(Me)
        rbnAlgorithm_CheckedChanged(Me, e)
        chkSecurityDelete_CheckedChanged(Me, e)
        LoadFiles()
        canLoad = True
        SetBanner(1, "Select the files to " & action & "...")
        ' On this form, Enter clicks Next and Esc clicks Cancel.
        AcceptButton = btnFilesNext
        CancelButton = btnFilesCancel
    End Sub

    ''' <summary>
    ''' Only stores the step and text; Invalidate makes picBanner_Paint draw them.
    ''' </summary>
    Private Sub SetBanner(ByVal stepNumber As Integer, ByVal text As String)
        currentStep = stepNumber
        bannerText = text
        picBanner.Invalidate()
    End Sub

    Private Sub picBanner_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picBanner.Paint
        ' The font, blend and brush are made on the first paint and kept in fields; linearGradient
        ' being Nothing marks that first paint.
        If linearGradient Is Nothing Then
            bannerFont = New Font("Verdana", 12.0!, FontStyle.Bold)
            blend = New ColorBlend(3)
            blend.Colors = New Color() {Color.Navy, Color.RoyalBlue, Color.Navy}
            blend.Positions = New Single() {0.0!, 0.5!, 1.0!}
            ' The brush spans 200 pixels, navy to royal blue and back to navy, and repeats beyond
            ' that width.
            linearGradient = New LinearGradientBrush(New Rectangle(0, 0, 200, 24), Color.Navy, Color.Navy, LinearGradientMode.Horizontal)
            linearGradient.InterpolationColors = blend
        End If
        e.Graphics.Clear(SystemColors.Window)
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        ' The step line is drawn with the gradient brush and the banner text below it in the
        ' form's own font.
        e.Graphics.DrawString("Step " & currentStep & " of 3", bannerFont, linearGradient, 8, 4)
        e.Graphics.DrawString(bannerText, Font, SystemBrushes.WindowText, 10, 28)
    End Sub

    ''' <summary>
    ''' Fills the File/Folder Information panel for fileName; picIcon_Paint draws its icon.
    ''' </summary>
    Private Sub GetInformation()
        If File.Exists(fileName) Then
            Dim fi As New FileInfo(fileName)
            lblFileInformation.Text = "File: " & fi.Name & vbCrLf & "Folder: " & fi.DirectoryName & vbCrLf & _
                "Size: " & fi.Length.ToString("#,##0") & " bytes" & vbCrLf & _
                "Modified: " & fi.LastWriteTime.ToString & vbCrLf & "Attributes: " & fi.Attributes.ToString
        ElseIf Directory.Exists(fileName) Then
            Dim di As New DirectoryInfo(fileName)
            lblFileInformation.Text = "Folder: " & di.Name & vbCrLf & "Location: " & di.FullName & vbCrLf & _
                "Modified: " & di.LastWriteTime.ToString & vbCrLf & "Attributes: " & di.Attributes.ToString
        Else
            lblFileInformation.Text = ""
        End If
        picIcon.Invalidate()
    End Sub

#End Region

#Region " Files "

    ''' <summary>
    ''' Fills tvwFiles from arguments: a file node's Tag is its FileInfo, a folder node's its
    ''' DirectoryInfo, with the folder's contents below it. Top-level nodes show the path as it
    ''' stands in arguments; empty slots are skipped.
    ''' </summary>
    Private Sub LoadFiles()
        checkingFiles = True
        ' BeginUpdate holds redrawing until EndUpdate, so the tree paints once after all nodes are
        ' added.
        tvwFiles.BeginUpdate()
        tvwFiles.Nodes.Clear()
        lblFileSystem.Text = ""
        ' An entry that is neither an existing file nor an existing folder adds no node.
        For Each entry As String In arguments
            If entry Is Nothing Then
            ElseIf File.Exists(entry) Then
                AddFileNode(tvwFiles.Nodes, New FileInfo(entry), entry)
            ElseIf Directory.Exists(entry) Then
                AddFolderNode(tvwFiles.Nodes, New DirectoryInfo(entry), entry)
            End If
            ' The label comes from the first entry that is not Nothing, whether or not it exists.
            ' For example, C:\Docs\a.txt gives the root C:\.
            If lblFileSystem.Text = "" AndAlso entry IsNot Nothing Then
                lblFileSystem.Text = "File system: " & GetVolumeFileSystemName(Path.GetPathRoot(Path.GetFullPath(entry)))
            End If
        Next
        tvwFiles.EndUpdate()
        checkingFiles = False
        CountFiles()
    End Sub

    ''' <summary>
    ''' Example: a file marked Hidden and Archive, masked with Hidden Or System, gives Hidden, which
    ''' is nonzero, so it is listed only when the box is checked.
    ''' </summary>
    Private Function Listed(ByVal info As IO.FileSystemInfo) As Boolean
        Return chkIncludeHiddenSystemFiles.Checked OrElse _
            (info.Attributes And (FileAttributes.Hidden Or FileAttributes.System)) = 0
    End Function

    Private Sub AddFileNode(ByVal nodes As TreeNodeCollection, ByVal fi As FileInfo, ByVal text As String)
        ' DecryptFiles cuts ".fbx" off each name, so a decrypt lists only .fbx files.
        If Not Listed(fi) OrElse (action = "decrypt" AndAlso fi.Extension.ToLower <> ".fbx") Then Exit Sub
        ' Add returns the new node; its Tag is read back by CountNode and tvwFiles_AfterSelect.
        Dim node As TreeNode = nodes.Add(text)
        node.Tag = fi
        node.Checked = True
        node.ImageIndex = GetAssociatedFileIconIndex(fi.FullName, False)
        node.SelectedImageIndex = node.ImageIndex
    End Sub

    Private Sub AddFolderNode(ByVal nodes As TreeNodeCollection, ByVal di As DirectoryInfo, ByVal text As String)
        ' A folder that is not listed drops its whole subtree. A listed folder gets a node even
        ' when empty and counts as a folder.
        If Not Listed(di) Then Exit Sub
        Dim node As TreeNode = nodes.Add(text)
        node.Tag = di
        node.Checked = True
        node.ImageIndex = GetAssociatedFolderIconIndex(di.FullName, False)
        node.SelectedImageIndex = node.ImageIndex
        ' Subfolders are added before files, so they sit above them; the recursion goes as deep as
        ' the folder tree.
        For Each subFolder As DirectoryInfo In di.GetDirectories
            AddFolderNode(node.Nodes, subFolder, subFolder.Name)
        Next
        For Each fi As FileInfo In di.GetFiles
            AddFileNode(node.Nodes, fi, fi.Name)
        Next
    End Sub

    ''' <summary>
    ''' Counts the checked files and folders and their bytes, which size the progress bars.
    ''' </summary>
    Private Sub CountFiles()
        totalFiles = 0
        totalDirectories = 0
        allFilesLength = 0
        ' allBytesWritten is reset with the totals, so overall progress starts from zero after
        ' every recount.
        allBytesWritten = 0
        For Each node As TreeNode In tvwFiles.Nodes
            CountNode(node)
        Next
        lblFilesStatus.Text = totalFiles & " file(s) and " & totalDirectories & " folder(s) selected, " & _
            allFilesLength.ToString("#,##0") & " bytes."
        ' Next needs at least one checked node; an empty folder alone is enough.
        btnFilesNext.Enabled = totalFiles > 0 OrElse totalDirectories > 0
    End Sub

    Private Sub CountNode(ByVal node As TreeNode)
        ' A node's own check decides only whether it counts. Its children are visited anyway, so a
        ' checked file under an unchecked folder still counts.
        If node.Checked Then
            ' Any Tag that is not a FileInfo counts as a folder, and folders add no bytes.
            If TypeOf node.Tag Is FileInfo Then
                totalFiles += 1
                allFilesLength += CType(node.Tag, FileInfo).Length
            Else
                totalDirectories += 1
            End If
        End If
        For Each child As TreeNode In node.Nodes
            CountNode(child)
        Next
    End Sub

    Private Sub CheckChildren(ByVal node As TreeNode)
        For Each child As TreeNode In node.Nodes
            ' Each assignment raises AfterCheck again; the handler returns at once while
            ' checkingFiles is set.
            child.Checked = node.Checked
            CheckChildren(child)
        Next
    End Sub

    Private Sub tvwFiles_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwFiles.AfterCheck
        ' Checks made by code while the flag is set are ignored, so CheckChildren runs once from
        ' the node the user changed and CountFiles runs once after it.
        If checkingFiles Then Exit Sub
        checkingFiles = True
        CheckChildren(e.Node)
        checkingFiles = False
        CountFiles()
    End Sub

    Private Sub tvwFiles_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwFiles.AfterSelect
        ' FileInfo and DirectoryInfo both derive from FileSystemInfo, so either Tag gives a full
        ' path. fileName is the same field the encrypt methods read as their source.
        fileName = CType(e.Node.Tag, IO.FileSystemInfo).FullName
        GetInformation()
    End Sub

#End Region

#Region " Pages "

    ''' <summary>
    ''' Hides the files page and leaves the rest of the page change to btnProgressPrevious_Click.
    ''' </summary>
    Private Sub btnFilesNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilesNext.Click
        grpFiles.Visible = False
        btnProgressPrevious_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Hides the security page and leaves the rest of the page change to btnDeletePrevious_Click.
    ''' </summary>
    Private Sub btnSecurityPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSecurityPrevious.Click
        grpSecurity.Visible = False
        btnDeletePrevious_Click(sender, e)
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged, txtPasswordConfirm.TextChanged
        ' Both boxes share this handler. Next is enabled only for a non-empty password typed the
        ' same in both.
        btnSecurityNext.Enabled = txtPassword.Text <> "" AndAlso txtPassword.Text = txtPasswordConfirm.Text
    End Sub

    Private Sub chkSecurityDelete_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSecurityDelete.CheckedChanged
        chkSecurityOverwrite.Enabled = chkSecurityDelete.Checked
        rbnSecurity1Pass.Enabled = chkSecurityDelete.Checked
        rbnSecurity2Pass.Enabled = chkSecurityDelete.Checked
        rbnSecurity3Pass.Enabled = chkSecurityDelete.Checked
        chkSecurityResetFileAttributes.Enabled = chkSecurityDelete.Checked
    End Sub

    ''' <summary>
    ''' Sets cryptUsed and offers only the key sizes the algorithm's provider takes: DES 64;
    ''' RC2 64, 128; Rijndael 128, 192, 256; TripleDES 128, 192. A strength it does not take
    ''' moves to the strongest one it does.
    ''' </summary>
    Private Sub rbnAlgorithm_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbnDES.CheckedChanged, rbnRC2.CheckedChanged, rbnRijndael.CheckedChanged, rbnTripleDES.CheckedChanged
        ' These codes go into each .fbx header. If no button is checked, cryptUsed keeps its
        ' previous value.
        If rbnDES.Checked Then cryptUsed = "01"
        If rbnRC2.Checked Then cryptUsed = "02"
        If rbnRijndael.Checked Then cryptUsed = "03"
        If rbnTripleDES.Checked Then cryptUsed = "04"
        rbn64Bit.Enabled = rbnDES.Checked OrElse rbnRC2.Checked
        rbn128Bit.Enabled = Not rbnDES.Checked
        rbn192Bit.Enabled = rbnRijndael.Checked OrElse rbnTripleDES.Checked
        rbn256Bit.Enabled = rbnRijndael.Checked
        ' Strongest first. Switching from Rijndael at 256 bits to TripleDES disables 256, so 192
        ' gets checked; switching to DES leaves only 64.
        Dim strengths() As RadioButton = {rbn256Bit, rbn192Bit, rbn128Bit, rbn64Bit}
        For Each strength As RadioButton In strengths
            If strength.Checked AndAlso strength.Enabled Then Exit Sub
        Next
        For Each strength As RadioButton In strengths
            If strength.Enabled Then
                ' Checking a strength raises rbnStrength_CheckedChanged, which resizes key to
                ' match.
                strength.Checked = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets strengthUsed and the key, whose length is the strength: 8, 16, 24 or 32 bytes.
    ''' </summary>
    Private Sub rbnStrength_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbn64Bit.CheckedChanged, rbn128Bit.CheckedChanged, rbn192Bit.CheckedChanged, rbn256Bit.CheckedChanged
        ' CheckedChanged fires for the button being unchecked too, but only the checked one
        ' assigns. In a single-line If, the key assignment after the colon also runs only when the
        ' condition holds. The new key stays all zero until an encrypt method copies password into
        ' it.
        If rbn64Bit.Checked Then strengthUsed = "01" : key = New Byte(7) {}
        If rbn128Bit.Checked Then strengthUsed = "02" : key = New Byte(15) {}
        If rbn192Bit.Checked Then strengthUsed = "03" : key = New Byte(23) {}
        If rbn256Bit.Checked Then strengthUsed = "04" : key = New Byte(31) {}
    End Sub

#End Region

End Class
