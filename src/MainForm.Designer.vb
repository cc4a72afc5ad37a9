Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.StatusStripStatus = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabelStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LabelName = New System.Windows.Forms.Label()
        Me.DataGridViewParams = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PictureBoxIcon = New System.Windows.Forms.PictureBox()
        Me.MenuStripTool = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReloadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenLocationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReadmeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HomepageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DonateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HideImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.CheckForUpdateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyLinksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveResultsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExtraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SingleStructureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AskForPassToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExtractPackageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CheckIntegrityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.PropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainerSingleMode = New System.Windows.Forms.SplitContainer()
        Me.TreeViewDirs = New System.Windows.Forms.TreeView()
        Me.ImageListIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.LabelLoading = New System.Windows.Forms.Label()
        Me.ListViewFiles = New System.Windows.Forms.ListView()
        Me.ColumnFiles = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnSize = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStripExtract = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ExtractToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExtractToToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelList = New System.Windows.Forms.Panel()
        Me.TextBoxExFind = New PS4PKGViewerNS.TextBoxEx()
        Me.ManualCheckToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.MergeSplitPackageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MergePackageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitPackageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStripStatus.SuspendLayout()
        CType(Me.DataGridViewParams, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBoxIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStripTool.SuspendLayout()
        CType(Me.SplitContainerSingleMode, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerSingleMode.Panel1.SuspendLayout()
        Me.SplitContainerSingleMode.Panel2.SuspendLayout()
        Me.SplitContainerSingleMode.SuspendLayout()
        Me.ContextMenuStripExtract.SuspendLayout()
        Me.PanelList.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStripStatus
        '
        Me.StatusStripStatus.AutoSize = False
        Me.StatusStripStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelStatus, Me.ToolStripStatusLabel1})
        Me.StatusStripStatus.Location = New System.Drawing.Point(0, 364)
        Me.StatusStripStatus.Name = "StatusStripStatus"
        Me.StatusStripStatus.Size = New System.Drawing.Size(764, 22)
        Me.StatusStripStatus.TabIndex = 47
        '
        'ToolStripStatusLabelStatus
        '
        Me.ToolStripStatusLabelStatus.Name = "ToolStripStatusLabelStatus"
        Me.ToolStripStatusLabelStatus.Size = New System.Drawing.Size(16, 17)
        Me.ToolStripStatusLabelStatus.Text = "..."
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(733, 17)
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.Text = "By QUABETOR"
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelName
        '
        Me.LabelName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelName.AutoEllipsis = True
        Me.LabelName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelName.Location = New System.Drawing.Point(12, 300)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(256, 50)
        Me.LabelName.TabIndex = 46
        Me.LabelName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DataGridViewParams
        '
        Me.DataGridViewParams.AllowDrop = True
        Me.DataGridViewParams.AllowUserToAddRows = False
        Me.DataGridViewParams.AllowUserToDeleteRows = False
        Me.DataGridViewParams.AllowUserToResizeColumns = False
        Me.DataGridViewParams.AllowUserToResizeRows = False
        Me.DataGridViewParams.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewParams.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridViewParams.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(254, Byte), Integer), CType(CType(254, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.DataGridViewParams.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DataGridViewParams.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.DataGridViewParams.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.InactiveCaption
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewParams.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewParams.ColumnHeadersHeight = 26
        Me.DataGridViewParams.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridViewParams.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.InactiveCaption
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewParams.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewParams.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DataGridViewParams.GridColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.DataGridViewParams.Location = New System.Drawing.Point(275, 39)
        Me.DataGridViewParams.Name = "DataGridViewParams"
        Me.DataGridViewParams.ReadOnly = True
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Tahoma", 8.0!)
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.InactiveCaption
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewParams.RowHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.DataGridViewParams.RowHeadersVisible = False
        Me.DataGridViewParams.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DataGridViewParams.RowTemplate.Height = 20
        Me.DataGridViewParams.RowTemplate.ReadOnly = True
        Me.DataGridViewParams.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridViewParams.ShowEditingIcon = False
        Me.DataGridViewParams.ShowRowErrors = False
        Me.DataGridViewParams.Size = New System.Drawing.Size(477, 311)
        Me.DataGridViewParams.TabIndex = 45
        '
        'Column1
        '
        Me.Column1.HeaderText = "Param"
        Me.Column1.MinimumWidth = 220
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        '
        'Column2
        '
        Me.Column2.FillWeight = 200.0!
        Me.Column2.HeaderText = "Value"
        Me.Column2.MinimumWidth = 150
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        '
        'PictureBoxIcon
        '
        Me.PictureBoxIcon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxIcon.ErrorImage = Nothing
        Me.PictureBoxIcon.Image = CType(resources.GetObject("PictureBoxIcon.Image"), System.Drawing.Image)
        Me.PictureBoxIcon.InitialImage = Nothing
        Me.PictureBoxIcon.Location = New System.Drawing.Point(12, 39)
        Me.PictureBoxIcon.Name = "PictureBoxIcon"
        Me.PictureBoxIcon.Size = New System.Drawing.Size(256, 256)
        Me.PictureBoxIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBoxIcon.TabIndex = 44
        Me.PictureBoxIcon.TabStop = False
        '
        'MenuStripTool
        '
        Me.MenuStripTool.BackColor = System.Drawing.SystemColors.Control
        Me.MenuStripTool.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.ExtraToolStripMenuItem})
        Me.MenuStripTool.Location = New System.Drawing.Point(0, 0)
        Me.MenuStripTool.Name = "MenuStripTool"
        Me.MenuStripTool.Padding = New System.Windows.Forms.Padding(5, 5, 5, 2)
        Me.MenuStripTool.Size = New System.Drawing.Size(764, 30)
        Me.MenuStripTool.TabIndex = 43
        Me.MenuStripTool.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.PasteToolStripMenuItem, Me.ReloadToolStripMenuItem, Me.ClearToolStripMenuItem, Me.OpenLocationToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Padding = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(39, 23)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(120, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(120, 22)
        Me.PasteToolStripMenuItem.Text = "Paste"
        '
        'ReloadToolStripMenuItem
        '
        Me.ReloadToolStripMenuItem.Name = "ReloadToolStripMenuItem"
        Me.ReloadToolStripMenuItem.Size = New System.Drawing.Size(120, 22)
        Me.ReloadToolStripMenuItem.Text = "Reload"
        '
        'ClearToolStripMenuItem
        '
        Me.ClearToolStripMenuItem.Enabled = False
        Me.ClearToolStripMenuItem.Name = "ClearToolStripMenuItem"
        Me.ClearToolStripMenuItem.Size = New System.Drawing.Size(120, 22)
        Me.ClearToolStripMenuItem.Text = "Clear"
        '
        'OpenLocationToolStripMenuItem
        '
        Me.OpenLocationToolStripMenuItem.Enabled = False
        Me.OpenLocationToolStripMenuItem.Name = "OpenLocationToolStripMenuItem"
        Me.OpenLocationToolStripMenuItem.Size = New System.Drawing.Size(120, 22)
        Me.OpenLocationToolStripMenuItem.Text = "Location"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(120, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReadmeToolStripMenuItem, Me.HomepageToolStripMenuItem, Me.DonateToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Padding = New System.Windows.Forms.Padding(5, 2, 5, 2)
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(46, 23)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'ReadmeToolStripMenuItem
        '
        Me.ReadmeToolStripMenuItem.Name = "ReadmeToolStripMenuItem"
        Me.ReadmeToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.ReadmeToolStripMenuItem.Text = "Readme"
        '
        'HomepageToolStripMenuItem
        '
        Me.HomepageToolStripMenuItem.Name = "HomepageToolStripMenuItem"
        Me.HomepageToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.HomepageToolStripMenuItem.Text = "Homepage"
        '
        'DonateToolStripMenuItem
        '
        Me.DonateToolStripMenuItem.Name = "DonateToolStripMenuItem"
        Me.DonateToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.DonateToolStripMenuItem.Text = "Donate"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HideImageToolStripMenuItem, Me.ToolStripSeparator7, Me.CheckForUpdateToolStripMenuItem, Me.ToolStripSeparator1, Me.MergeSplitPackageToolStripMenuItem, Me.ToolStripSeparator2, Me.ExportFilesToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(48, 23)
        Me.ToolsToolStripMenuItem.Text = "Tools"
        '
        'HideImageToolStripMenuItem
        '
        Me.HideImageToolStripMenuItem.CheckOnClick = True
        Me.HideImageToolStripMenuItem.Name = "HideImageToolStripMenuItem"
        Me.HideImageToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.HideImageToolStripMenuItem.Text = "Hide Image"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(156, 6)
        '
        'CheckForUpdateToolStripMenuItem
        '
        Me.CheckForUpdateToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckToolStripMenuItem, Me.ToolStripSeparator5, Me.CopyLinksToolStripMenuItem, Me.ToolStripSeparator8, Me.ManualCheckToolStripMenuItem, Me.ToolStripSeparator9, Me.SaveResultsToolStripMenuItem})
        Me.CheckForUpdateToolStripMenuItem.Name = "CheckForUpdateToolStripMenuItem"
        Me.CheckForUpdateToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.CheckForUpdateToolStripMenuItem.Text = "Package Update"
        '
        'CheckToolStripMenuItem
        '
        Me.CheckToolStripMenuItem.Enabled = False
        Me.CheckToolStripMenuItem.Name = "CheckToolStripMenuItem"
        Me.CheckToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CheckToolStripMenuItem.Text = "Check"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(149, 6)
        '
        'CopyLinksToolStripMenuItem
        '
        Me.CopyLinksToolStripMenuItem.Enabled = False
        Me.CopyLinksToolStripMenuItem.Name = "CopyLinksToolStripMenuItem"
        Me.CopyLinksToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CopyLinksToolStripMenuItem.Text = "Copy Links"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(149, 6)
        '
        'SaveResultsToolStripMenuItem
        '
        Me.SaveResultsToolStripMenuItem.CheckOnClick = True
        Me.SaveResultsToolStripMenuItem.Name = "SaveResultsToolStripMenuItem"
        Me.SaveResultsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SaveResultsToolStripMenuItem.Text = "Save Updates"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(156, 6)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(156, 6)
        '
        'ExportFilesToolStripMenuItem
        '
        Me.ExportFilesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AllToolStripMenuItem})
        Me.ExportFilesToolStripMenuItem.Enabled = False
        Me.ExportFilesToolStripMenuItem.Name = "ExportFilesToolStripMenuItem"
        Me.ExportFilesToolStripMenuItem.Size = New System.Drawing.Size(197, 22)
        Me.ExportFilesToolStripMenuItem.Text = "Export Unecrypted Files"
        '
        'AllToolStripMenuItem
        '
        Me.AllToolStripMenuItem.Name = "AllToolStripMenuItem"
        Me.AllToolStripMenuItem.Size = New System.Drawing.Size(88, 22)
        Me.AllToolStripMenuItem.Text = "All"
        '
        'ExtraToolStripMenuItem
        '
        Me.ExtraToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ListContentsToolStripMenuItem, Me.SingleStructureToolStripMenuItem, Me.AskForPassToolStripMenuItem, Me.ToolStripSeparator4, Me.ExtractPackageToolStripMenuItem, Me.ToolStripSeparator3, Me.CheckIntegrityToolStripMenuItem, Me.ToolStripSeparator6, Me.PropertiesToolStripMenuItem})
        Me.ExtraToolStripMenuItem.Name = "ExtraToolStripMenuItem"
        Me.ExtraToolStripMenuItem.Size = New System.Drawing.Size(44, 23)
        Me.ExtraToolStripMenuItem.Text = "Extra"
        '
        'ListContentsToolStripMenuItem
        '
        Me.ListContentsToolStripMenuItem.CheckOnClick = True
        Me.ListContentsToolStripMenuItem.Name = "ListContentsToolStripMenuItem"
        Me.ListContentsToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.ListContentsToolStripMenuItem.Text = "List Contents"
        '
        'SingleStructureToolStripMenuItem
        '
        Me.SingleStructureToolStripMenuItem.CheckOnClick = True
        Me.SingleStructureToolStripMenuItem.Name = "SingleStructureToolStripMenuItem"
        Me.SingleStructureToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.SingleStructureToolStripMenuItem.Text = "Single Structure"
        '
        'AskForPassToolStripMenuItem
        '
        Me.AskForPassToolStripMenuItem.CheckOnClick = True
        Me.AskForPassToolStripMenuItem.Name = "AskForPassToolStripMenuItem"
        Me.AskForPassToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.AskForPassToolStripMenuItem.Text = "Ask for Passcode"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(160, 6)
        '
        'ExtractPackageToolStripMenuItem
        '
        Me.ExtractPackageToolStripMenuItem.Enabled = False
        Me.ExtractPackageToolStripMenuItem.Name = "ExtractPackageToolStripMenuItem"
        Me.ExtractPackageToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.ExtractPackageToolStripMenuItem.Text = "Extract Package"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(160, 6)
        '
        'CheckIntegrityToolStripMenuItem
        '
        Me.CheckIntegrityToolStripMenuItem.Enabled = False
        Me.CheckIntegrityToolStripMenuItem.Name = "CheckIntegrityToolStripMenuItem"
        Me.CheckIntegrityToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.CheckIntegrityToolStripMenuItem.Text = "Check Integrity"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(160, 6)
        '
        'PropertiesToolStripMenuItem
        '
        Me.PropertiesToolStripMenuItem.Enabled = False
        Me.PropertiesToolStripMenuItem.Name = "PropertiesToolStripMenuItem"
        Me.PropertiesToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.PropertiesToolStripMenuItem.Text = "Properties"
        '
        'SplitContainerSingleMode
        '
        Me.SplitContainerSingleMode.AllowDrop = True
        Me.SplitContainerSingleMode.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainerSingleMode.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainerSingleMode.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerSingleMode.Name = "SplitContainerSingleMode"
        '
        'SplitContainerSingleMode.Panel1
        '
        Me.SplitContainerSingleMode.Panel1.AllowDrop = True
        Me.SplitContainerSingleMode.Panel1.Controls.Add(Me.TreeViewDirs)
        '
        'SplitContainerSingleMode.Panel2
        '
        Me.SplitContainerSingleMode.Panel2.AllowDrop = True
        Me.SplitContainerSingleMode.Panel2.Controls.Add(Me.LabelLoading)
        Me.SplitContainerSingleMode.Panel2.Controls.Add(Me.ListViewFiles)
        Me.SplitContainerSingleMode.Size = New System.Drawing.Size(477, 286)
        Me.SplitContainerSingleMode.SplitterDistance = 145
        Me.SplitContainerSingleMode.TabIndex = 48
        '
        'TreeViewDirs
        '
        Me.TreeViewDirs.AllowDrop = True
        Me.TreeViewDirs.BackColor = System.Drawing.Color.FromArgb(CType(CType(254, Byte), Integer), CType(CType(254, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.TreeViewDirs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeViewDirs.ForeColor = System.Drawing.Color.Black
        Me.TreeViewDirs.FullRowSelect = True
        Me.TreeViewDirs.HideSelection = False
        Me.TreeViewDirs.HotTracking = True
        Me.TreeViewDirs.ImageIndex = 0
        Me.TreeViewDirs.ImageList = Me.ImageListIcons
        Me.TreeViewDirs.Indent = 19
        Me.TreeViewDirs.ItemHeight = 18
        Me.TreeViewDirs.Location = New System.Drawing.Point(0, 0)
        Me.TreeViewDirs.Name = "TreeViewDirs"
        Me.TreeViewDirs.PathSeparator = "/"
        Me.TreeViewDirs.SelectedImageIndex = 0
        Me.TreeViewDirs.ShowLines = False
        Me.TreeViewDirs.ShowRootLines = False
        Me.TreeViewDirs.Size = New System.Drawing.Size(145, 286)
        Me.TreeViewDirs.TabIndex = 0
        '
        'ImageListIcons
        '
        Me.ImageListIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIcons.ImageSize = New System.Drawing.Size(18, 18)
        Me.ImageListIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'LabelLoading
        '
        Me.LabelLoading.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelLoading.BackColor = System.Drawing.Color.FromArgb(CType(CType(254, Byte), Integer), CType(CType(254, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.LabelLoading.Location = New System.Drawing.Point(81, 96)
        Me.LabelLoading.Name = "LabelLoading"
        Me.LabelLoading.Size = New System.Drawing.Size(170, 84)
        Me.LabelLoading.TabIndex = 1
        Me.LabelLoading.Text = "Loading..."
        Me.LabelLoading.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelLoading.Visible = False
        '
        'ListViewFiles
        '
        Me.ListViewFiles.AllowDrop = True
        Me.ListViewFiles.BackColor = System.Drawing.Color.FromArgb(CType(CType(254, Byte), Integer), CType(CType(254, Byte), Integer), CType(CType(254, Byte), Integer))
        Me.ListViewFiles.BackgroundImageTiled = True
        Me.ListViewFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnFiles, Me.ColumnSize})
        Me.ListViewFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListViewFiles.ForeColor = System.Drawing.Color.Black
        Me.ListViewFiles.FullRowSelect = True
        Me.ListViewFiles.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewFiles.HideSelection = False
        Me.ListViewFiles.LabelWrap = False
        Me.ListViewFiles.LargeImageList = Me.ImageListIcons
        Me.ListViewFiles.Location = New System.Drawing.Point(0, 0)
        Me.ListViewFiles.Name = "ListViewFiles"
        Me.ListViewFiles.Size = New System.Drawing.Size(328, 286)
        Me.ListViewFiles.SmallImageList = Me.ImageListIcons
        Me.ListViewFiles.TabIndex = 0
        Me.ListViewFiles.UseCompatibleStateImageBehavior = False
        Me.ListViewFiles.View = System.Windows.Forms.View.Details
        '
        'ColumnFiles
        '
        Me.ColumnFiles.Text = "Files"
        Me.ColumnFiles.Width = 209
        '
        'ColumnSize
        '
        Me.ColumnSize.Text = "Size"
        Me.ColumnSize.Width = 110
        '
        'ContextMenuStripExtract
        '
        Me.ContextMenuStripExtract.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExtractToolStripMenuItem, Me.ExtractToToolStripMenuItem})
        Me.ContextMenuStripExtract.Name = "ContextMenuStripExtract"
        Me.ContextMenuStripExtract.Size = New System.Drawing.Size(133, 48)
        '
        'ExtractToolStripMenuItem
        '
        Me.ExtractToolStripMenuItem.Image = CType(resources.GetObject("ExtractToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ExtractToolStripMenuItem.Name = "ExtractToolStripMenuItem"
        Me.ExtractToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.ExtractToolStripMenuItem.Text = "Extract..."
        '
        'ExtractToToolStripMenuItem
        '
        Me.ExtractToToolStripMenuItem.Image = CType(resources.GetObject("ExtractToToolStripMenuItem.Image"), System.Drawing.Image)
        Me.ExtractToToolStripMenuItem.Name = "ExtractToToolStripMenuItem"
        Me.ExtractToToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.ExtractToToolStripMenuItem.Text = "Extract to..."
        '
        'PanelList
        '
        Me.PanelList.AllowDrop = True
        Me.PanelList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelList.Controls.Add(Me.SplitContainerSingleMode)
        Me.PanelList.Controls.Add(Me.TextBoxExFind)
        Me.PanelList.Enabled = False
        Me.PanelList.Location = New System.Drawing.Point(275, 39)
        Me.PanelList.Name = "PanelList"
        Me.PanelList.Size = New System.Drawing.Size(477, 311)
        Me.PanelList.TabIndex = 49
        Me.PanelList.Visible = False
        '
        'TextBoxExFind
        '
        Me.TextBoxExFind.ButtonEnabled = True
        Me.TextBoxExFind.ButtonHoverColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBoxExFind.ButtonImage = CType(resources.GetObject("TextBoxExFind.ButtonImage"), System.Drawing.Image)
        Me.TextBoxExFind.Cue = "Type any text here then press Enter or the Magnifying Glass button to find it..."
        Me.TextBoxExFind.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TextBoxExFind.Location = New System.Drawing.Point(0, 291)
        Me.TextBoxExFind.Name = "TextBoxExFind"
        Me.TextBoxExFind.Size = New System.Drawing.Size(477, 20)
        Me.TextBoxExFind.TabIndex = 49
        '
        'ManualCheckToolStripMenuItem
        '
        Me.ManualCheckToolStripMenuItem.Name = "ManualCheckToolStripMenuItem"
        Me.ManualCheckToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ManualCheckToolStripMenuItem.Text = "Manual Check"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(149, 6)
        '
        'MergeSplitPackageToolStripMenuItem
        '
        Me.MergeSplitPackageToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MergePackageToolStripMenuItem, Me.SplitPackageToolStripMenuItem})
        Me.MergeSplitPackageToolStripMenuItem.Name = "MergeSplitPackageToolStripMenuItem"
        Me.MergeSplitPackageToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
        Me.MergeSplitPackageToolStripMenuItem.Text = "Merge-Split Package"
        '
        'MergePackageToolStripMenuItem
        '
        Me.MergePackageToolStripMenuItem.Name = "MergePackageToolStripMenuItem"
        Me.MergePackageToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.MergePackageToolStripMenuItem.Text = "Merge Package"
        '
        'SplitPackageToolStripMenuItem
        '
        Me.SplitPackageToolStripMenuItem.Name = "SplitPackageToolStripMenuItem"
        Me.SplitPackageToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.SplitPackageToolStripMenuItem.Text = "Split Package"
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(764, 386)
        Me.Controls.Add(Me.PanelList)
        Me.Controls.Add(Me.StatusStripStatus)
        Me.Controls.Add(Me.LabelName)
        Me.Controls.Add(Me.DataGridViewParams)
        Me.Controls.Add(Me.PictureBoxIcon)
        Me.Controls.Add(Me.MenuStripTool)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(780, 425)
        Me.Name = "MainForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PS4 Package Viewer"
        Me.StatusStripStatus.ResumeLayout(False)
        Me.StatusStripStatus.PerformLayout()
        CType(Me.DataGridViewParams, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBoxIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStripTool.ResumeLayout(False)
        Me.MenuStripTool.PerformLayout()
        Me.SplitContainerSingleMode.Panel1.ResumeLayout(False)
        Me.SplitContainerSingleMode.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerSingleMode, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerSingleMode.ResumeLayout(False)
        Me.ContextMenuStripExtract.ResumeLayout(False)
        Me.PanelList.ResumeLayout(False)
        Me.PanelList.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


End Class
