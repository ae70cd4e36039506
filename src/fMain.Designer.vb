Partial Class fMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fMain))
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.OpenFile1 = New System.Windows.Forms.OpenFileDialog()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.sStrip1 = New System.Windows.Forms.StatusStrip()
        Me.pb = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblstatus1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pb2 = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblstatus2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pb3 = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblstatus3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TableName = New System.Windows.Forms.Label()
        Me.mStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SchoolsImportedThisMonthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NumberOfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WatcherImportLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblReport = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tpAuto = New System.Windows.Forms.TabPage()
        Me.lvUploaded = New System.Windows.Forms.ListView()
        Me.ilDir = New System.Windows.Forms.ImageList(Me.components)
        Me.btnClearAll = New System.Windows.Forms.Button()
        Me.tcDirs = New System.Windows.Forms.TabControl()
        Me.tpD1 = New System.Windows.Forms.TabPage()
        Me.btnC1 = New System.Windows.Forms.Button()
        Me.lblDir1 = New System.Windows.Forms.Label()
        Me.tpD2 = New System.Windows.Forms.TabPage()
        Me.btnC2 = New System.Windows.Forms.Button()
        Me.lblDir2 = New System.Windows.Forms.Label()
        Me.tpD3 = New System.Windows.Forms.TabPage()
        Me.btnC3 = New System.Windows.Forms.Button()
        Me.lblDir3 = New System.Windows.Forms.Label()
        Me.tpD4 = New System.Windows.Forms.TabPage()
        Me.btnC4 = New System.Windows.Forms.Button()
        Me.lblDir4 = New System.Windows.Forms.Label()
        Me.tpD5 = New System.Windows.Forms.TabPage()
        Me.btnC5 = New System.Windows.Forms.Button()
        Me.lblDir5 = New System.Windows.Forms.Label()
        Me.lblUploaded = New System.Windows.Forms.Label()
        Me.lblDest = New System.Windows.Forms.Label()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.gbOpt = New System.Windows.Forms.GroupBox()
        Me.cbRen = New System.Windows.Forms.CheckBox()
        Me.cbFix = New System.Windows.Forms.CheckBox()
        Me.cbRep = New System.Windows.Forms.CheckBox()
        Me.pbHelp = New System.Windows.Forms.PictureBox()
        Me.gbOptUpload = New System.Windows.Forms.GroupBox()
        Me.cbEO = New System.Windows.Forms.CheckBox()
        Me.cbFMail = New System.Windows.Forms.CheckBox()
        Me.pbRep = New System.Windows.Forms.PictureBox()
        Me.cbPause = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.nudTimeout = New System.Windows.Forms.NumericUpDown()
        Me.lblSimUpl = New System.Windows.Forms.Label()
        Me.nudUploads = New System.Windows.Forms.NumericUpDown()
        Me.cbOld = New System.Windows.Forms.CheckBox()
        Me.cbOver = New System.Windows.Forms.CheckBox()
        Me.cbUpload = New System.Windows.Forms.CheckBox()
        Me.cbArc = New System.Windows.Forms.CheckBox()
        Me.cbLock = New System.Windows.Forms.CheckBox()
        Me.pbAU = New System.Windows.Forms.ProgressBar()
        Me.pbCR = New System.Windows.Forms.ProgressBar()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lvDest = New System.Windows.Forms.ListView()
        Me.Database = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DataModified = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lvSource = New System.Windows.Forms.ListView()
        Me.btnStartDir = New System.Windows.Forms.Button()
        Me.brnBrowseDir = New System.Windows.Forms.Button()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnTransferData = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.btnBrowseDb = New System.Windows.Forms.Button()
        Me.lstTables = New System.Windows.Forms.CheckedListBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.gbArchiveData = New System.Windows.Forms.GroupBox()
        Me.cbArchDelData = New System.Windows.Forms.CheckBox()
        Me.lblArchiveTable = New System.Windows.Forms.Label()
        Me.btnArchData = New System.Windows.Forms.Button()
        Me.lblTA2 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.lblTA1 = New System.Windows.Forms.Label()
        Me.pbArchiveData = New System.Windows.Forms.ProgressBar()
        Me.gbWTC = New System.Windows.Forms.GroupBox()
        Me.btnAddTableDynamic = New System.Windows.Forms.Button()
        Me.btnAddTableStatic = New System.Windows.Forms.Button()
        Me.gbProc = New System.Windows.Forms.GroupBox()
        Me.cbSP_LatestAttC = New System.Windows.Forms.CheckBox()
        Me.cbSP_LatestMarkC = New System.Windows.Forms.CheckBox()
        Me.cbSP_LatestAtt = New System.Windows.Forms.CheckBox()
        Me.cbVW_TsColumns = New System.Windows.Forms.CheckBox()
        Me.cbVW_LatestAll = New System.Windows.Forms.CheckBox()
        Me.cbVW_NotLatest = New System.Windows.Forms.CheckBox()
        Me.cbSP_NotLatest = New System.Windows.Forms.CheckBox()
        Me.cbSP_TColumns = New System.Windows.Forms.CheckBox()
        Me.rbOther = New System.Windows.Forms.RadioButton()
        Me.rbFS = New System.Windows.Forms.RadioButton()
        Me.cbSP_TNames = New System.Windows.Forms.CheckBox()
        Me.btnProc = New System.Windows.Forms.Button()
        Me.gbArch = New System.Windows.Forms.GroupBox()
        Me.lblAction = New System.Windows.Forms.Label()
        Me.lblTable = New System.Windows.Forms.Label()
        Me.btnArchive = New System.Windows.Forms.Button()
        Me.lblT2 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblT1 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblcAdded = New System.Windows.Forms.Label()
        Me.lblcAltered = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lbltAdded = New System.Windows.Forms.Label()
        Me.pbArch = New System.Windows.Forms.ProgressBar()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnDelFrag = New System.Windows.Forms.Button()
        Me.BBD = New System.Windows.Forms.Button()
        Me.lblR = New System.Windows.Forms.Label()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.dgReport = New System.Windows.Forms.DataGridView()
        Me.cbFreestate = New System.Windows.Forms.CheckBox()
        Me.cbSpecial = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ddbYear = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ddbMonth = New System.Windows.Forms.ComboBox()
        Me.lVersion = New System.Windows.Forms.Label()
        Me.fbd1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.fsw1 = New System.IO.FileSystemWatcher()
        Me.bw1 = New System.ComponentModel.BackgroundWorker()
        Me.tmUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.tmUpload = New System.Windows.Forms.Timer(Me.components)
        Me.TableName2 = New System.Windows.Forms.Label()
        Me.TableName3 = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.pbFS = New System.Windows.Forms.PictureBox()
        Me.tmPause = New System.Windows.Forms.Timer(Me.components)
        Me.fsw2 = New System.IO.FileSystemWatcher()
        Me.fsw3 = New System.IO.FileSystemWatcher()
        Me.fsw4 = New System.IO.FileSystemWatcher()
        Me.fsw5 = New System.IO.FileSystemWatcher()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tt = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.sStrip1.SuspendLayout()
        Me.mStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tpAuto.SuspendLayout()
        Me.tcDirs.SuspendLayout()
        Me.tpD1.SuspendLayout()
        Me.tpD2.SuspendLayout()
        Me.tpD3.SuspendLayout()
        Me.tpD4.SuspendLayout()
        Me.tpD5.SuspendLayout()
        Me.gbOpt.SuspendLayout()
        CType(Me.pbHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbOptUpload.SuspendLayout()
        CType(Me.pbRep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudUploads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.gbArchiveData.SuspendLayout()
        Me.gbWTC.SuspendLayout()
        Me.gbProc.SuspendLayout()
        Me.gbArch.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.dgReport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fsw1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbFS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fsw2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fsw3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fsw4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fsw5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'OpenFile1
        Me.OpenFile1.FileName = "OpenFileDialog1"
        'DataGridView1
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.Location = New System.Drawing.Point(684, 382)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(2)
        Me.DataGridView1.Name = "DataGridView1"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DataGridView1.RowTemplate.Height = 24
        Me.DataGridView1.Size = New System.Drawing.Size(120, 30)
        Me.DataGridView1.TabIndex = 7
        Me.DataGridView1.Visible = False
        'CheckBox1
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(708, 417)
        Me.CheckBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(81, 17)
        Me.CheckBox1.TabIndex = 11
        Me.CheckBox1.Text = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        Me.CheckBox1.Visible = False
        'sStrip1
        Me.sStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.pb, Me.lblstatus1, Me.pb2, Me.lblstatus2, Me.pb3, Me.lblstatus3})
        Me.sStrip1.Location = New System.Drawing.Point(0, 663)
        Me.sStrip1.Name = "sStrip1"
        Me.sStrip1.Padding = New System.Windows.Forms.Padding(1, 0, 10, 0)
        Me.sStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.sStrip1.Size = New System.Drawing.Size(810, 22)
        Me.sStrip1.SizingGrip = False
        Me.sStrip1.TabIndex = 14
        Me.sStrip1.Text = "StatusStrip1"
        'pb
        Me.pb.Name = "pb"
        Me.pb.Size = New System.Drawing.Size(87, 16)
        'lblstatus1
        Me.lblstatus1.AutoSize = False
        Me.lblstatus1.BackColor = System.Drawing.Color.White
        Me.lblstatus1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblstatus1.Font = New System.Drawing.Font("Segoe UI", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblstatus1.Name = "lblstatus1"
        Me.lblstatus1.Size = New System.Drawing.Size(180, 17)
        Me.lblstatus1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'pb2
        Me.pb2.Name = "pb2"
        Me.pb2.Size = New System.Drawing.Size(87, 16)
        'lblstatus2
        Me.lblstatus2.AutoSize = False
        Me.lblstatus2.BackColor = System.Drawing.Color.White
        Me.lblstatus2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblstatus2.Font = New System.Drawing.Font("Segoe UI", 7.0!)
        Me.lblstatus2.Name = "lblstatus2"
        Me.lblstatus2.Size = New System.Drawing.Size(180, 17)
        Me.lblstatus2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'pb3
        Me.pb3.Name = "pb3"
        Me.pb3.Size = New System.Drawing.Size(87, 16)
        'lblstatus3
        Me.lblstatus3.AutoSize = False
        Me.lblstatus3.BackColor = System.Drawing.Color.White
        Me.lblstatus3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblstatus3.Font = New System.Drawing.Font("Segoe UI", 7.0!)
        Me.lblstatus3.Name = "lblstatus3"
        Me.lblstatus3.Size = New System.Drawing.Size(180, 17)
        Me.lblstatus3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'TableName
        Me.TableName.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableName.Location = New System.Drawing.Point(152, 548)
        Me.TableName.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.TableName.Name = "TableName"
        Me.TableName.Size = New System.Drawing.Size(0, 13)
        Me.TableName.TabIndex = 15
        'mStrip1
        Me.mStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ReportsToolStripMenuItem})
        Me.mStrip1.Location = New System.Drawing.Point(0, 0)
        Me.mStrip1.Name = "mStrip1"
        Me.mStrip1.Padding = New System.Windows.Forms.Padding(4, 2, 0, 2)
        Me.mStrip1.Size = New System.Drawing.Size(810, 24)
        Me.mStrip1.TabIndex = 18
        Me.mStrip1.Text = "MenuStrip1"
        'FileToolStripMenuItem
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        'ExitToolStripMenuItem
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(92, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        'ReportsToolStripMenuItem
        Me.ReportsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SchoolsImportedThisMonthToolStripMenuItem, Me.NumberOfToolStripMenuItem, Me.WatcherImportLogToolStripMenuItem})
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        Me.ReportsToolStripMenuItem.Size = New System.Drawing.Size(59, 20)
        Me.ReportsToolStripMenuItem.Text = "&Reports"
        'SchoolsImportedThisMonthToolStripMenuItem
        Me.SchoolsImportedThisMonthToolStripMenuItem.Name = "SchoolsImportedThisMonthToolStripMenuItem"
        Me.SchoolsImportedThisMonthToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.SchoolsImportedThisMonthToolStripMenuItem.Text = "&Schools Imported this Month"
        'NumberOfToolStripMenuItem
        Me.NumberOfToolStripMenuItem.Name = "NumberOfToolStripMenuItem"
        Me.NumberOfToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.NumberOfToolStripMenuItem.Text = "&Number of Learner per School"
        'WatcherImportLogToolStripMenuItem
        Me.WatcherImportLogToolStripMenuItem.ForeColor = System.Drawing.Color.DarkOliveGreen
        Me.WatcherImportLogToolStripMenuItem.Name = "WatcherImportLogToolStripMenuItem"
        Me.WatcherImportLogToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.WatcherImportLogToolStripMenuItem.Text = "&Print Logs"
        'lblReport
        Me.lblReport.AutoSize = True
        Me.lblReport.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReport.Location = New System.Drawing.Point(334, 94)
        Me.lblReport.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblReport.Name = "lblReport"
        Me.lblReport.Size = New System.Drawing.Size(0, 13)
        Me.lblReport.TabIndex = 22
        'TabControl1
        Me.TabControl1.Controls.Add(Me.tpAuto)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(22, 84)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(652, 577)
        Me.TabControl1.TabIndex = 4
        'tpAuto
        Me.tpAuto.BackColor = System.Drawing.Color.RosyBrown
        Me.tpAuto.Controls.Add(Me.lvUploaded)
        Me.tpAuto.Controls.Add(Me.btnClearAll)
        Me.tpAuto.Controls.Add(Me.tcDirs)
        Me.tpAuto.Controls.Add(Me.lblUploaded)
        Me.tpAuto.Controls.Add(Me.lblDest)
        Me.tpAuto.Controls.Add(Me.lblSource)
        Me.tpAuto.Controls.Add(Me.gbOpt)
        Me.tpAuto.Controls.Add(Me.pbHelp)
        Me.tpAuto.Controls.Add(Me.gbOptUpload)
        Me.tpAuto.Controls.Add(Me.pbAU)
        Me.tpAuto.Controls.Add(Me.pbCR)
        Me.tpAuto.Controls.Add(Me.Label3)
        Me.tpAuto.Controls.Add(Me.lvDest)
        Me.tpAuto.Controls.Add(Me.lvSource)
        Me.tpAuto.Controls.Add(Me.btnStartDir)
        Me.tpAuto.Controls.Add(Me.brnBrowseDir)
        Me.tpAuto.Location = New System.Drawing.Point(4, 22)
        Me.tpAuto.Name = "tpAuto"
        Me.tpAuto.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAuto.Size = New System.Drawing.Size(644, 551)
        Me.tpAuto.TabIndex = 2
        Me.tpAuto.Text = "Auto Import Watcher"
        'lvUploaded
        Me.lvUploaded.BackColor = System.Drawing.Color.White
        Me.lvUploaded.FullRowSelect = True
        Me.lvUploaded.GridLines = True
        Me.lvUploaded.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvUploaded.LargeImageList = Me.ilDir
        Me.lvUploaded.Location = New System.Drawing.Point(5, 310)
        Me.lvUploaded.Name = "lvUploaded"
        Me.lvUploaded.Size = New System.Drawing.Size(635, 129)
        Me.lvUploaded.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvUploaded.TabIndex = 25
        Me.lvUploaded.TabStop = False
        Me.lvUploaded.TileSize = New System.Drawing.Size(300, 15)
        Me.tt.SetToolTip(Me.lvUploaded, "Finished Databases")
        Me.lvUploaded.UseCompatibleStateImageBehavior = False
        Me.lvUploaded.View = System.Windows.Forms.View.Tile
        'ilDir
        Me.ilDir.ImageStream = CType(resources.GetObject("ilDir.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilDir.TransparentColor = System.Drawing.Color.Transparent
        Me.ilDir.Images.SetKeyName(0, "ok_0.png")
        Me.ilDir.Images.SetKeyName(1, "ok_1.png")
        Me.ilDir.Images.SetKeyName(2, "ok_2.png")
        Me.ilDir.Images.SetKeyName(3, "ok_3.png")
        Me.ilDir.Images.SetKeyName(4, "ok_4.png")
        Me.ilDir.Images.SetKeyName(5, "ok_5.png")
        'btnClearAll
        Me.btnClearAll.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnClearAll.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gainsboro
        Me.btnClearAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.btnClearAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClearAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearAll.Location = New System.Drawing.Point(226, 21)
        Me.btnClearAll.Name = "btnClearAll"
        Me.btnClearAll.Size = New System.Drawing.Size(88, 19)
        Me.btnClearAll.TabIndex = 48
        Me.btnClearAll.Text = "Clear &All Directories"
        Me.btnClearAll.UseVisualStyleBackColor = False
        'tcDirs
        Me.tcDirs.Controls.Add(Me.tpD1)
        Me.tcDirs.Controls.Add(Me.tpD2)
        Me.tcDirs.Controls.Add(Me.tpD3)
        Me.tcDirs.Controls.Add(Me.tpD4)
        Me.tcDirs.Controls.Add(Me.tpD5)
        Me.tcDirs.ImageList = Me.ilDir
        Me.tcDirs.Location = New System.Drawing.Point(5, 20)
        Me.tcDirs.Name = "tcDirs"
        Me.tcDirs.SelectedIndex = 0
        Me.tcDirs.Size = New System.Drawing.Size(633, 50)
        Me.tcDirs.TabIndex = 46
        Me.tt.SetToolTip(Me.tcDirs, "Directories")
        'tpD1
        Me.tpD1.BackColor = System.Drawing.Color.Transparent
        Me.tpD1.Controls.Add(Me.btnC1)
        Me.tpD1.Controls.Add(Me.lblDir1)
        Me.tpD1.ImageIndex = 0
        Me.tpD1.Location = New System.Drawing.Point(4, 22)
        Me.tpD1.Name = "tpD1"
        Me.tpD1.Padding = New System.Windows.Forms.Padding(3)
        Me.tpD1.Size = New System.Drawing.Size(625, 24)
        Me.tpD1.TabIndex = 0
        Me.tpD1.Text = "1"
        Me.tpD1.ToolTipText = "Directory 1"
        Me.tpD1.UseVisualStyleBackColor = True
        'btnC1
        Me.btnC1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnC1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gainsboro
        Me.btnC1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.btnC1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnC1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC1.Location = New System.Drawing.Point(587, 3)
        Me.btnC1.Name = "btnC1"
        Me.btnC1.Size = New System.Drawing.Size(38, 19)
        Me.btnC1.TabIndex = 47
        Me.btnC1.Text = "&Clear"
        Me.btnC1.UseVisualStyleBackColor = False
        'lblDir1
        Me.lblDir1.AutoSize = True
        Me.lblDir1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDir1.ForeColor = System.Drawing.Color.Black
        Me.lblDir1.Location = New System.Drawing.Point(4, 5)
        Me.lblDir1.MaximumSize = New System.Drawing.Size(573, 17)
        Me.lblDir1.Name = "lblDir1"
        Me.lblDir1.Size = New System.Drawing.Size(33, 13)
        Me.lblDir1.TabIndex = 44
        Me.lblDir1.Text = My.MySettings.Default.stDir1
        'tpD2
        Me.tpD2.Controls.Add(Me.btnC2)
        Me.tpD2.Controls.Add(Me.lblDir2)
        Me.tpD2.ImageIndex = 0
        Me.tpD2.Location = New System.Drawing.Point(4, 22)
        Me.tpD2.Name = "tpD2"
        Me.tpD2.Padding = New System.Windows.Forms.Padding(3)
        Me.tpD2.Size = New System.Drawing.Size(625, 24)
        Me.tpD2.TabIndex = 1
        Me.tpD2.Text = "2"
        Me.tpD2.ToolTipText = "Directory 2"
        Me.tpD2.UseVisualStyleBackColor = True
        'btnC2
        Me.btnC2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnC2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gainsboro
        Me.btnC2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.btnC2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnC2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC2.Location = New System.Drawing.Point(587, 3)
        Me.btnC2.Name = "btnC2"
        Me.btnC2.Size = New System.Drawing.Size(38, 19)
        Me.btnC2.TabIndex = 48
        Me.btnC2.Text = "&Clear"
        Me.btnC2.UseVisualStyleBackColor = False
        'lblDir2
        Me.lblDir2.AutoSize = True
        Me.lblDir2.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "stDir2", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.lblDir2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDir2.ForeColor = System.Drawing.Color.Black
        Me.lblDir2.Location = New System.Drawing.Point(4, 5)
        Me.lblDir2.MaximumSize = New System.Drawing.Size(573, 17)
        Me.lblDir2.Name = "lblDir2"
        Me.lblDir2.Size = New System.Drawing.Size(33, 13)
        Me.lblDir2.TabIndex = 45
        Me.lblDir2.Text = My.MySettings.Default.stDir2
        'tpD3
        Me.tpD3.Controls.Add(Me.btnC3)
        Me.tpD3.Controls.Add(Me.lblDir3)
        Me.tpD3.ImageIndex = 0
        Me.tpD3.Location = New System.Drawing.Point(4, 22)
        Me.tpD3.Name = "tpD3"
        Me.tpD3.Size = New System.Drawing.Size(625, 24)
        Me.tpD3.TabIndex = 2
        Me.tpD3.Text = "3"
        Me.tpD3.ToolTipText = "Directory 3"
        Me.tpD3.UseVisualStyleBackColor = True
        'btnC3
        Me.btnC3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnC3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gainsboro
        Me.btnC3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.btnC3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnC3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC3.Location = New System.Drawing.Point(587, 3)
        Me.btnC3.Name = "btnC3"
        Me.btnC3.Size = New System.Drawing.Size(38, 19)
        Me.btnC3.TabIndex = 48
        Me.btnC3.Text = "&Clear"
        Me.btnC3.UseVisualStyleBackColor = False
        'lblDir3
        Me.lblDir3.AutoSize = True
        Me.lblDir3.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "stDir3", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.lblDir3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDir3.ForeColor = System.Drawing.Color.Black
        Me.lblDir3.Location = New System.Drawing.Point(4, 5)
        Me.lblDir3.MaximumSize = New System.Drawing.Size(573, 17)
        Me.lblDir3.Name = "lblDir3"
        Me.lblDir3.Size = New System.Drawing.Size(33, 13)
        Me.lblDir3.TabIndex = 46
        Me.lblDir3.Text = My.MySettings.Default.stDir3
        'tpD4
        Me.tpD4.Controls.Add(Me.btnC4)
        Me.tpD4.Controls.Add(Me.lblDir4)
        Me.tpD4.ImageIndex = 0
        Me.tpD4.Location = New System.Drawing.Point(4, 22)
        Me.tpD4.Name = "tpD4"
        Me.tpD4.Size = New System.Drawing.Size(625, 24)
        Me.tpD4.TabIndex = 3
        Me.tpD4.Text = "4"
        Me.tpD4.ToolTipText = "Directory 4"
        Me.tpD4.UseVisualStyleBackColor = True
        'btnC4
        Me.btnC4.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnC4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gainsboro
        Me.btnC4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.btnC4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnC4.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC4.Location = New System.Drawing.Point(587, 3)
        Me.btnC4.Name = "btnC4"
        Me.btnC4.Size = New System.Drawing.Size(38, 19)
        Me.btnC4.TabIndex = 48
        Me.btnC4.Text = "&Clear"
        Me.btnC4.UseVisualStyleBackColor = False
        'lblDir4
        Me.lblDir4.AutoSize = True
        Me.lblDir4.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "stDir4", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.lblDir4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDir4.ForeColor = System.Drawing.Color.Black
        Me.lblDir4.Location = New System.Drawing.Point(4, 5)
        Me.lblDir4.MaximumSize = New System.Drawing.Size(573, 17)
        Me.lblDir4.Name = "lblDir4"
        Me.lblDir4.Size = New System.Drawing.Size(33, 13)
        Me.lblDir4.TabIndex = 46
        Me.lblDir4.Text = My.MySettings.Default.stDir4
        'tpD5
        Me.tpD5.Controls.Add(Me.btnC5)
        Me.tpD5.Controls.Add(Me.lblDir5)
        Me.tpD5.ImageIndex = 0
        Me.tpD5.Location = New System.Drawing.Point(4, 22)
        Me.tpD5.Name = "tpD5"
        Me.tpD5.Size = New System.Drawing.Size(625, 24)
        Me.tpD5.TabIndex = 4
        Me.tpD5.Text = "5"
        Me.tpD5.ToolTipText = "Directory 5"
        Me.tpD5.UseVisualStyleBackColor = True
        'btnC5
        Me.btnC5.BackColor = System.Drawing.Color.WhiteSmoke
        Me.btnC5.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnC5.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Gainsboro
        Me.btnC5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.btnC5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnC5.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnC5.Location = New System.Drawing.Point(587, 3)
        Me.btnC5.Name = "btnC5"
        Me.btnC5.Size = New System.Drawing.Size(38, 19)
        Me.btnC5.TabIndex = 48
        Me.btnC5.Text = "&Clear"
        Me.btnC5.UseVisualStyleBackColor = False
        'lblDir5
        Me.lblDir5.AutoSize = True
        Me.lblDir5.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "stDir5", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.lblDir5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDir5.ForeColor = System.Drawing.Color.Black
        Me.lblDir5.Location = New System.Drawing.Point(4, 5)
        Me.lblDir5.MaximumSize = New System.Drawing.Size(573, 17)
        Me.lblDir5.Name = "lblDir5"
        Me.lblDir5.Size = New System.Drawing.Size(33, 13)
        Me.lblDir5.TabIndex = 46
        Me.lblDir5.Text = My.MySettings.Default.stDir5
        'lblUploaded
        Me.lblUploaded.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUploaded.Location = New System.Drawing.Point(615, 438)
        Me.lblUploaded.Name = "lblUploaded"
        Me.lblUploaded.Size = New System.Drawing.Size(25, 12)
        Me.lblUploaded.TabIndex = 33
        Me.lblUploaded.Text = "0"
        Me.lblUploaded.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'lblDest
        Me.lblDest.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDest.Location = New System.Drawing.Point(619, 290)
        Me.lblDest.Name = "lblDest"
        Me.lblDest.Size = New System.Drawing.Size(21, 12)
        Me.lblDest.TabIndex = 32
        Me.lblDest.Text = "0"
        Me.lblDest.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'lblSource
        Me.lblSource.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSource.Location = New System.Drawing.Point(617, 142)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(23, 12)
        Me.lblSource.TabIndex = 31
        Me.lblSource.Text = "0"
        Me.lblSource.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        'gbOpt
        Me.gbOpt.BackColor = System.Drawing.Color.Transparent
        Me.gbOpt.Controls.Add(Me.cbRen)
        Me.gbOpt.Controls.Add(Me.cbFix)
        Me.gbOpt.Controls.Add(Me.cbRep)
        Me.gbOpt.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gbOpt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbOpt.Location = New System.Drawing.Point(409, 449)
        Me.gbOpt.Name = "gbOpt"
        Me.gbOpt.Size = New System.Drawing.Size(229, 56)
        Me.gbOpt.TabIndex = 6
        Me.gbOpt.TabStop = False
        Me.gbOpt.Text = "Update Options"
        'cbRen
        Me.cbRen.AutoSize = True
        Me.cbRen.Checked = My.MySettings.Default.stCBDBRen
        Me.cbRen.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbRen.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBDBRen", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbRen.Enabled = False
        Me.cbRen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRen.Location = New System.Drawing.Point(139, 15)
        Me.cbRen.Name = "cbRen"
        Me.cbRen.Size = New System.Drawing.Size(84, 17)
        Me.cbRen.TabIndex = 10
        Me.cbRen.Text = "Rename DB"
        Me.tt.SetToolTip(Me.cbRen, "Rename Database")
        Me.cbRen.UseVisualStyleBackColor = True
        'cbFix
        Me.cbFix.AutoSize = True
        Me.cbFix.Checked = My.MySettings.Default.stCBFixAdd
        Me.cbFix.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbFix.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBFixAdd", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbFix.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbFix.Location = New System.Drawing.Point(13, 32)
        Me.cbFix.Name = "cbFix"
        Me.cbFix.Size = New System.Drawing.Size(91, 17)
        Me.cbFix.TabIndex = 11
        Me.cbFix.Text = "Fix Addresses"
        Me.tt.SetToolTip(Me.cbFix, "Remove Newline Characters")
        Me.cbFix.UseVisualStyleBackColor = True
        'cbRep
        Me.cbRep.AutoSize = True
        Me.cbRep.Checked = My.MySettings.Default.stCBCompact
        Me.cbRep.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbRep.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBCompact", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbRep.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRep.Location = New System.Drawing.Point(13, 15)
        Me.cbRep.Name = "cbRep"
        Me.cbRep.Size = New System.Drawing.Size(123, 17)
        Me.cbRep.TabIndex = 9
        Me.cbRep.Text = "Compact and Repair"
        Me.tt.SetToolTip(Me.cbRep, "Compact and repair the Database")
        Me.cbRep.UseVisualStyleBackColor = True
        'pbHelp
        Me.pbHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbHelp.Image = My.Resources.Res.Help
        Me.pbHelp.Location = New System.Drawing.Point(621, 2)
        Me.pbHelp.Name = "pbHelp"
        Me.pbHelp.Size = New System.Drawing.Size(19, 19)
        Me.pbHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbHelp.TabIndex = 30
        Me.pbHelp.TabStop = False
        Me.tt.SetToolTip(Me.pbHelp, "Colour Codes")
        'gbOptUpload
        Me.gbOptUpload.Controls.Add(Me.cbEO)
        Me.gbOptUpload.Controls.Add(Me.cbFMail)
        Me.gbOptUpload.Controls.Add(Me.pbRep)
        Me.gbOptUpload.Controls.Add(Me.cbPause)
        Me.gbOptUpload.Controls.Add(Me.Label4)
        Me.gbOptUpload.Controls.Add(Me.nudTimeout)
        Me.gbOptUpload.Controls.Add(Me.lblSimUpl)
        Me.gbOptUpload.Controls.Add(Me.nudUploads)
        Me.gbOptUpload.Controls.Add(Me.cbOld)
        Me.gbOptUpload.Controls.Add(Me.cbOver)
        Me.gbOptUpload.Controls.Add(Me.cbUpload)
        Me.gbOptUpload.Controls.Add(Me.cbArc)
        Me.gbOptUpload.Controls.Add(Me.cbLock)
        Me.gbOptUpload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gbOptUpload.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbOptUpload.Location = New System.Drawing.Point(9, 449)
        Me.gbOptUpload.Name = "gbOptUpload"
        Me.gbOptUpload.Size = New System.Drawing.Size(394, 94)
        Me.gbOptUpload.TabIndex = 1
        Me.gbOptUpload.TabStop = False
        Me.gbOptUpload.Text = "Upload Options"
        'cbEO
        Me.cbEO.AutoSize = True
        Me.cbEO.Checked = My.MySettings.Default.stCBEO
        Me.cbEO.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBEO", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbEO.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbEO.Location = New System.Drawing.Point(281, 51)
        Me.cbEO.Name = "cbEO"
        Me.cbEO.Size = New System.Drawing.Size(69, 17)
        Me.cbEO.TabIndex = 34
        Me.cbEO.Text = "Send EO"
        Me.tt.SetToolTip(Me.cbEO, "E-Mail Error & Omission Reports to school when the database has uploaded.  Errors" & _
        " & Omissions v2.0.4 or newer has to be installed.")
        Me.cbEO.UseVisualStyleBackColor = True
        'cbFMail
        Me.cbFMail.AutoSize = True
        Me.cbFMail.Checked = My.MySettings.Default.stCBFMail
        Me.cbFMail.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBFMail", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbFMail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbFMail.Location = New System.Drawing.Point(281, 33)
        Me.cbFMail.Name = "cbFMail"
        Me.cbFMail.Size = New System.Drawing.Size(97, 17)
        Me.cbFMail.TabIndex = 33
        Me.cbFMail.Text = "Send Fail-Mails"
        Me.tt.SetToolTip(Me.cbFMail, "Send Mails when Upload give Error or is Aborted or when a problem occurs with Com" & _
        "pact & Repair")
        Me.cbFMail.UseVisualStyleBackColor = True
        'pbRep
        Me.pbRep.Enabled = False
        Me.pbRep.Image = My.Resources.Res.okGrey
        Me.pbRep.Location = New System.Drawing.Point(262, 52)
        Me.pbRep.Name = "pbRep"
        Me.pbRep.Size = New System.Drawing.Size(10, 10)
        Me.pbRep.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbRep.TabIndex = 32
        Me.pbRep.TabStop = False
        'cbPause
        Me.cbPause.AutoSize = True
        Me.cbPause.Checked = My.MySettings.Default.stCBRepl
        Me.cbPause.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBRepl", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbPause.Enabled = False
        Me.cbPause.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbPause.Location = New System.Drawing.Point(13, 49)
        Me.cbPause.Name = "cbPause"
        Me.cbPause.Size = New System.Drawing.Size(251, 17)
        Me.cbPause.TabIndex = 6
        Me.cbPause.Text = "Don't Start Uploads when Replication is running"
        Me.tt.SetToolTip(Me.cbPause, "Do not start any new upload if replication is running.")
        Me.cbPause.UseVisualStyleBackColor = True
        'Label4
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(202, 75)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(149, 13)
        Me.Label4.TabIndex = 30
        Me.Label4.Text = "Minute Limit for Timeout Errors"
        'nudTimeout
        Me.nudTimeout.BackColor = System.Drawing.SystemColors.Window
        Me.nudTimeout.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.nudTimeout.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "stTimeOut", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.nudTimeout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudTimeout.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.nudTimeout.Location = New System.Drawing.Point(166, 72)
        Me.nudTimeout.Maximum = New Decimal(New Integer() {75, 0, 0, 0})
        Me.nudTimeout.Minimum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.nudTimeout.Name = "nudTimeout"
        Me.nudTimeout.Size = New System.Drawing.Size(30, 16)
        Me.nudTimeout.TabIndex = 8
        Me.nudTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.tt.SetToolTip(Me.nudTimeout, "Timeout Limit for Errors.")
        Me.nudTimeout.Value = My.MySettings.Default.stTimeOut
        'lblSimUpl
        Me.lblSimUpl.AutoSize = True
        Me.lblSimUpl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSimUpl.Location = New System.Drawing.Point(42, 75)
        Me.lblSimUpl.Name = "lblSimUpl"
        Me.lblSimUpl.Size = New System.Drawing.Size(112, 13)
        Me.lblSimUpl.TabIndex = 28
        Me.lblSimUpl.Text = "Simultaneous Uploads"
        'nudUploads
        Me.nudUploads.BackColor = System.Drawing.SystemColors.Window
        Me.nudUploads.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.nudUploads.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.MySettings.Default, "stSimUpload", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.nudUploads.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nudUploads.Location = New System.Drawing.Point(13, 72)
        Me.nudUploads.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.nudUploads.Name = "nudUploads"
        Me.nudUploads.Size = New System.Drawing.Size(25, 16)
        Me.nudUploads.TabIndex = 7
        Me.nudUploads.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.tt.SetToolTip(Me.nudUploads, "Maximum number of simultaneous uploads.")
        Me.nudUploads.Value = My.MySettings.Default.stSimUpload
        'cbOld
        Me.cbOld.AutoSize = True
        Me.cbOld.Checked = My.MySettings.Default.stCBOlder
        Me.cbOld.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBOlder", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbOld.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbOld.Location = New System.Drawing.Point(166, 32)
        Me.cbOld.Name = "cbOld"
        Me.cbOld.Size = New System.Drawing.Size(109, 17)
        Me.cbOld.TabIndex = 5
        Me.cbOld.Text = "Import Older Data"
        Me.tt.SetToolTip(Me.cbOld, "Allow older month imports when there is newer data in warehouse (Do not use archi" & _
        "ve with this setting)")
        Me.cbOld.UseVisualStyleBackColor = True
        'cbOver
        Me.cbOver.AutoSize = True
        Me.cbOver.Checked = My.MySettings.Default.stCBOver
        Me.cbOver.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbOver.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBOver", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbOver.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbOver.Location = New System.Drawing.Point(13, 32)
        Me.cbOver.Name = "cbOver"
        Me.cbOver.Size = New System.Drawing.Size(152, 17)
        Me.cbOver.TabIndex = 4
        Me.cbOver.Text = "Overwrite Previous Imports"
        Me.tt.SetToolTip(Me.cbOver, "Overwrite previous import for the month if it exists.")
        Me.cbOver.UseVisualStyleBackColor = True
        'cbUpload
        Me.cbUpload.AutoSize = True
        Me.cbUpload.Checked = My.MySettings.Default.stCBUpload
        Me.cbUpload.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbUpload.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBUpload", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbUpload.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbUpload.Location = New System.Drawing.Point(13, 15)
        Me.cbUpload.Name = "cbUpload"
        Me.cbUpload.Size = New System.Drawing.Size(130, 17)
        Me.cbUpload.TabIndex = 1
        Me.cbUpload.Text = "Upload to Warehouse"
        Me.tt.SetToolTip(Me.cbUpload, "Upload databases")
        Me.cbUpload.UseVisualStyleBackColor = True
        'cbArc
        Me.cbArc.AutoSize = True
        Me.cbArc.Checked = My.MySettings.Default.stCBArch
        Me.cbArc.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBArch", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbArc.Enabled = False
        Me.cbArc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbArc.Location = New System.Drawing.Point(281, 15)
        Me.cbArc.Name = "cbArc"
        Me.cbArc.Size = New System.Drawing.Size(107, 17)
        Me.cbArc.TabIndex = 3
        Me.cbArc.Text = "Archive Old Data"
        Me.tt.SetToolTip(Me.cbArc, "Archive old data for each school upon successfull upload.")
        Me.cbArc.UseVisualStyleBackColor = True
        'cbLock
        Me.cbLock.AutoSize = True
        Me.cbLock.Checked = My.MySettings.Default.stCBLock
        Me.cbLock.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbLock.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "stCBLock", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.cbLock.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbLock.Location = New System.Drawing.Point(166, 15)
        Me.cbLock.Name = "cbLock"
        Me.cbLock.Size = New System.Drawing.Size(114, 17)
        Me.cbLock.TabIndex = 2
        Me.cbLock.Text = "Lock Transactions"
        Me.tt.SetToolTip(Me.cbLock, "Lock Transactions to enable rollbacks when errors occur.")
        Me.cbLock.UseVisualStyleBackColor = True
        'pbAU
        Me.pbAU.Location = New System.Drawing.Point(5, 290)
        Me.pbAU.Name = "pbAU"
        Me.pbAU.Size = New System.Drawing.Size(614, 12)
        Me.pbAU.TabIndex = 29
        'pbCR
        Me.pbCR.Location = New System.Drawing.Point(5, 142)
        Me.pbCR.Name = "pbCR"
        Me.pbCR.Size = New System.Drawing.Size(614, 12)
        Me.pbCR.TabIndex = 28
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 13)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Directories:"
        'lvDest
        Me.lvDest.BackColor = System.Drawing.Color.White
        Me.lvDest.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Database, Me.DataModified})
        Me.lvDest.FullRowSelect = True
        Me.lvDest.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvDest.LargeImageList = Me.ilDir
        Me.lvDest.Location = New System.Drawing.Point(5, 157)
        Me.lvDest.Name = "lvDest"
        Me.lvDest.ShowItemToolTips = True
        Me.lvDest.Size = New System.Drawing.Size(635, 134)
        Me.lvDest.SmallImageList = Me.ilDir
        Me.lvDest.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvDest.TabIndex = 24
        Me.lvDest.TabStop = False
        Me.lvDest.TileSize = New System.Drawing.Size(300, 30)
        Me.tt.SetToolTip(Me.lvDest, "Databases currently being or still to be Uploaded/Archived")
        Me.lvDest.UseCompatibleStateImageBehavior = False
        Me.lvDest.View = System.Windows.Forms.View.Tile
        'Database
        Me.Database.Text = "Database"
        Me.Database.Width = 315
        'DataModified
        Me.DataModified.Text = "Modified Date"
        Me.DataModified.Width = 315
        'lvSource
        Me.lvSource.BackColor = System.Drawing.Color.White
        Me.lvSource.FullRowSelect = True
        Me.lvSource.GridLines = True
        Me.lvSource.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvSource.LargeImageList = Me.ilDir
        Me.lvSource.Location = New System.Drawing.Point(5, 74)
        Me.lvSource.MultiSelect = False
        Me.lvSource.Name = "lvSource"
        Me.lvSource.Size = New System.Drawing.Size(635, 70)
        Me.lvSource.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvSource.TabIndex = 23
        Me.lvSource.TabStop = False
        Me.lvSource.TileSize = New System.Drawing.Size(300, 15)
        Me.tt.SetToolTip(Me.lvSource, "Databases currently being or still to be Renamed or Compacted/Repaired")
        Me.lvSource.UseCompatibleStateImageBehavior = False
        Me.lvSource.View = System.Windows.Forms.View.Tile
        'btnStartDir
        Me.btnStartDir.BackColor = System.Drawing.Color.IndianRed
        Me.btnStartDir.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Chartreuse
        Me.btnStartDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LimeGreen
        Me.btnStartDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnStartDir.Location = New System.Drawing.Point(531, 515)
        Me.btnStartDir.Name = "btnStartDir"
        Me.btnStartDir.Size = New System.Drawing.Size(104, 28)
        Me.btnStartDir.TabIndex = 13
        Me.btnStartDir.Text = "&Start"
        Me.tt.SetToolTip(Me.btnStartDir, "Start/Stop the Watcher")
        Me.btnStartDir.UseVisualStyleBackColor = False
        'brnBrowseDir
        Me.brnBrowseDir.BackColor = System.Drawing.Color.IndianRed
        Me.brnBrowseDir.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Orange
        Me.brnBrowseDir.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkOrange
        Me.brnBrowseDir.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.brnBrowseDir.Location = New System.Drawing.Point(412, 515)
        Me.brnBrowseDir.Name = "brnBrowseDir"
        Me.brnBrowseDir.Size = New System.Drawing.Size(104, 28)
        Me.brnBrowseDir.TabIndex = 12
        Me.brnBrowseDir.Text = "&Browse"
        Me.tt.SetToolTip(Me.brnBrowseDir, "Browse for a Directory to Watch.")
        Me.brnBrowseDir.UseVisualStyleBackColor = False
        'TabPage1
        Me.TabPage1.BackColor = System.Drawing.Color.FromArgb(CType(CType(178, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(178, Byte), Integer))
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.btnTransferData)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.lblPath)
        Me.TabPage1.Controls.Add(Me.btnBrowseDb)
        Me.TabPage1.Controls.Add(Me.lstTables)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage1.Size = New System.Drawing.Size(644, 551)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Import Database"
        'Button1
        Me.Button1.Location = New System.Drawing.Point(522, 467)
        Me.Button1.Margin = New System.Windows.Forms.Padding(2)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(118, 75)
        Me.Button1.TabIndex = 35
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        'Label6
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 487)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(43, 13)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "School:"
        'btnTransferData
        Me.btnTransferData.BackColor = System.Drawing.Color.FromArgb(CType(CType(125, Byte), Integer), CType(CType(166, Byte), Integer), CType(CType(125, Byte), Integer))
        Me.btnTransferData.Enabled = False
        Me.btnTransferData.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(195, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.btnTransferData.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(66, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(66, Byte), Integer))
        Me.btnTransferData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTransferData.Location = New System.Drawing.Point(160, 509)
        Me.btnTransferData.Margin = New System.Windows.Forms.Padding(2)
        Me.btnTransferData.Name = "btnTransferData"
        Me.btnTransferData.Size = New System.Drawing.Size(100, 29)
        Me.btnTransferData.TabIndex = 3
        Me.btnTransferData.Text = "&Transfer Data"
        Me.btnTransferData.UseVisualStyleBackColor = False
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(96, 487)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Label2"
        Me.Label2.Visible = False
        'Label1
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 467)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Database Path:"
        'lblPath
        Me.lblPath.AutoSize = True
        Me.lblPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPath.Location = New System.Drawing.Point(96, 362)
        Me.lblPath.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(0, 13)
        Me.lblPath.TabIndex = 26
        'btnBrowseDb
        Me.btnBrowseDb.BackColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(148, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.btnBrowseDb.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(195, Byte), Integer), CType(CType(95, Byte), Integer))
        Me.btnBrowseDb.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(66, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(66, Byte), Integer))
        Me.btnBrowseDb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrowseDb.Location = New System.Drawing.Point(12, 509)
        Me.btnBrowseDb.Margin = New System.Windows.Forms.Padding(2)
        Me.btnBrowseDb.Name = "btnBrowseDb"
        Me.btnBrowseDb.Size = New System.Drawing.Size(112, 28)
        Me.btnBrowseDb.TabIndex = 2
        Me.btnBrowseDb.Text = "&Browse Database"
        Me.btnBrowseDb.UseVisualStyleBackColor = False
        'lstTables
        Me.lstTables.FormattingEnabled = True
        Me.lstTables.Location = New System.Drawing.Point(12, 11)
        Me.lstTables.Margin = New System.Windows.Forms.Padding(2)
        Me.lstTables.Name = "lstTables"
        Me.lstTables.Size = New System.Drawing.Size(628, 439)
        Me.lstTables.TabIndex = 1
        'TabPage3
        Me.TabPage3.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(210, Byte), Integer))
        Me.TabPage3.Controls.Add(Me.gbArchiveData)
        Me.TabPage3.Controls.Add(Me.gbWTC)
        Me.TabPage3.Controls.Add(Me.gbProc)
        Me.TabPage3.Controls.Add(Me.gbArch)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(644, 551)
        Me.TabPage3.TabIndex = 3
        Me.TabPage3.Text = "Update Tables/Columns & Warehouse Procedures"
        'gbArchiveData
        Me.gbArchiveData.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(211, Byte), Integer))
        Me.gbArchiveData.Controls.Add(Me.cbArchDelData)
        Me.gbArchiveData.Controls.Add(Me.lblArchiveTable)
        Me.gbArchiveData.Controls.Add(Me.btnArchData)
        Me.gbArchiveData.Controls.Add(Me.lblTA2)
        Me.gbArchiveData.Controls.Add(Me.Label18)
        Me.gbArchiveData.Controls.Add(Me.Label19)
        Me.gbArchiveData.Controls.Add(Me.lblTA1)
        Me.gbArchiveData.Controls.Add(Me.pbArchiveData)
        Me.gbArchiveData.Enabled = False
        Me.gbArchiveData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbArchiveData.Location = New System.Drawing.Point(18, 433)
        Me.gbArchiveData.Name = "gbArchiveData"
        Me.gbArchiveData.Size = New System.Drawing.Size(595, 99)
        Me.gbArchiveData.TabIndex = 11
        Me.gbArchiveData.TabStop = False
        Me.gbArchiveData.Text = "Archive Data"
        'cbArchDelData
        Me.cbArchDelData.AutoSize = True
        Me.cbArchDelData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbArchDelData.ForeColor = System.Drawing.Color.Maroon
        Me.cbArchDelData.Location = New System.Drawing.Point(400, 64)
        Me.cbArchDelData.Name = "cbArchDelData"
        Me.cbArchDelData.Size = New System.Drawing.Size(154, 17)
        Me.cbArchDelData.TabIndex = 42
        Me.cbArchDelData.Text = "Only Delete (Don't Archive)"
        Me.cbArchDelData.UseVisualStyleBackColor = True
        'lblArchiveTable
        Me.lblArchiveTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArchiveTable.Location = New System.Drawing.Point(6, 85)
        Me.lblArchiveTable.Name = "lblArchiveTable"
        Me.lblArchiveTable.Size = New System.Drawing.Size(583, 9)
        Me.lblArchiveTable.TabIndex = 41
        Me.lblArchiveTable.Text = "No Table"
        'btnArchData
        Me.btnArchData.BackColor = System.Drawing.Color.Plum
        Me.btnArchData.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Purple
        Me.btnArchData.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.btnArchData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnArchData.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnArchData.Location = New System.Drawing.Point(370, 24)
        Me.btnArchData.Name = "btnArchData"
        Me.btnArchData.Size = New System.Drawing.Size(218, 28)
        Me.btnArchData.TabIndex = 11
        Me.btnArchData.Text = "Archive Warehouse Data"
        Me.btnArchData.UseVisualStyleBackColor = False
        'lblTA2
        Me.lblTA2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTA2.Location = New System.Drawing.Point(103, 30)
        Me.lblTA2.Name = "lblTA2"
        Me.lblTA2.Size = New System.Drawing.Size(31, 13)
        Me.lblTA2.TabIndex = 40
        Me.lblTA2.Text = "0"
        'Label18
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(78, 30)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(16, 13)
        Me.Label18.TabIndex = 39
        Me.Label18.Text = "of"
        'Label19
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(12, 30)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(37, 13)
        Me.Label19.TabIndex = 37
        Me.Label19.Text = "Table "
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblTA1
        Me.lblTA1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTA1.Location = New System.Drawing.Point(55, 30)
        Me.lblTA1.Name = "lblTA1"
        Me.lblTA1.Size = New System.Drawing.Size(26, 13)
        Me.lblTA1.TabIndex = 38
        Me.lblTA1.Text = "0"
        'pbArchiveData
        Me.pbArchiveData.Location = New System.Drawing.Point(6, 60)
        Me.pbArchiveData.Name = "pbArchiveData"
        Me.pbArchiveData.Size = New System.Drawing.Size(365, 22)
        Me.pbArchiveData.TabIndex = 29
        'gbWTC
        Me.gbWTC.Controls.Add(Me.btnAddTableDynamic)
        Me.gbWTC.Controls.Add(Me.btnAddTableStatic)
        Me.gbWTC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbWTC.Location = New System.Drawing.Point(18, 15)
        Me.gbWTC.Name = "gbWTC"
        Me.gbWTC.Size = New System.Drawing.Size(595, 72)
        Me.gbWTC.TabIndex = 1
        Me.gbWTC.TabStop = False
        Me.gbWTC.Text = "Add Tables and Columns to Warehouse"
        'btnAddTableDynamic
        Me.btnAddTableDynamic.BackColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnAddTableDynamic.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(182, Byte), Integer), CType(CType(189, Byte), Integer), CType(CType(121, Byte), Integer))
        Me.btnAddTableDynamic.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.btnAddTableDynamic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddTableDynamic.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddTableDynamic.Location = New System.Drawing.Point(370, 25)
        Me.btnAddTableDynamic.Margin = New System.Windows.Forms.Padding(2)
        Me.btnAddTableDynamic.Name = "btnAddTableDynamic"
        Me.btnAddTableDynamic.Size = New System.Drawing.Size(219, 28)
        Me.btnAddTableDynamic.TabIndex = 2
        Me.btnAddTableDynamic.Text = "Add Tables and Table Columns: Dynamic"
        Me.btnAddTableDynamic.UseVisualStyleBackColor = False
        'btnAddTableStatic
        Me.btnAddTableStatic.BackColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnAddTableStatic.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(182, Byte), Integer), CType(CType(189, Byte), Integer), CType(CType(121, Byte), Integer))
        Me.btnAddTableStatic.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.btnAddTableStatic.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddTableStatic.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddTableStatic.Location = New System.Drawing.Point(21, 23)
        Me.btnAddTableStatic.Margin = New System.Windows.Forms.Padding(2)
        Me.btnAddTableStatic.Name = "btnAddTableStatic"
        Me.btnAddTableStatic.Size = New System.Drawing.Size(219, 28)
        Me.btnAddTableStatic.TabIndex = 1
        Me.btnAddTableStatic.Text = "Add Table Columns: Static "
        Me.btnAddTableStatic.UseVisualStyleBackColor = False
        Me.btnAddTableStatic.Visible = False
        'gbProc
        Me.gbProc.BackColor = System.Drawing.Color.Transparent
        Me.gbProc.Controls.Add(Me.cbSP_LatestAttC)
        Me.gbProc.Controls.Add(Me.cbSP_LatestMarkC)
        Me.gbProc.Controls.Add(Me.cbSP_LatestAtt)
        Me.gbProc.Controls.Add(Me.cbVW_TsColumns)
        Me.gbProc.Controls.Add(Me.cbVW_LatestAll)
        Me.gbProc.Controls.Add(Me.cbVW_NotLatest)
        Me.gbProc.Controls.Add(Me.cbSP_NotLatest)
        Me.gbProc.Controls.Add(Me.cbSP_TColumns)
        Me.gbProc.Controls.Add(Me.rbOther)
        Me.gbProc.Controls.Add(Me.rbFS)
        Me.gbProc.Controls.Add(Me.cbSP_TNames)
        Me.gbProc.Controls.Add(Me.btnProc)
        Me.gbProc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.gbProc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbProc.Location = New System.Drawing.Point(18, 112)
        Me.gbProc.Name = "gbProc"
        Me.gbProc.Size = New System.Drawing.Size(595, 145)
        Me.gbProc.TabIndex = 3
        Me.gbProc.TabStop = False
        Me.gbProc.Text = "Add Stored Procedures and Views To Warehouse"
        'cbSP_LatestAttC
        Me.cbSP_LatestAttC.AutoSize = True
        Me.cbSP_LatestAttC.Checked = True
        Me.cbSP_LatestAttC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSP_LatestAttC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSP_LatestAttC.ForeColor = System.Drawing.Color.Maroon
        Me.cbSP_LatestAttC.Location = New System.Drawing.Point(370, 62)
        Me.cbSP_LatestAttC.Name = "cbSP_LatestAttC"
        Me.cbSP_LatestAttC.Size = New System.Drawing.Size(201, 17)
        Me.cbSP_LatestAttC.TabIndex = 12
        Me.cbSP_LatestAttC.Text = "sp_LatestAttendanceCount (FS Only)"
        Me.cbSP_LatestAttC.UseVisualStyleBackColor = True
        'cbSP_LatestMarkC
        Me.cbSP_LatestMarkC.AutoSize = True
        Me.cbSP_LatestMarkC.Checked = True
        Me.cbSP_LatestMarkC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSP_LatestMarkC.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSP_LatestMarkC.ForeColor = System.Drawing.Color.Maroon
        Me.cbSP_LatestMarkC.Location = New System.Drawing.Point(370, 88)
        Me.cbSP_LatestMarkC.Name = "cbSP_LatestMarkC"
        Me.cbSP_LatestMarkC.Size = New System.Drawing.Size(170, 17)
        Me.cbSP_LatestMarkC.TabIndex = 10
        Me.cbSP_LatestMarkC.Text = "sp_LatestMarkCount (FS Only)"
        Me.cbSP_LatestMarkC.UseVisualStyleBackColor = True
        'cbSP_LatestAtt
        Me.cbSP_LatestAtt.AutoSize = True
        Me.cbSP_LatestAtt.Checked = True
        Me.cbSP_LatestAtt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSP_LatestAtt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSP_LatestAtt.ForeColor = System.Drawing.Color.Maroon
        Me.cbSP_LatestAtt.Location = New System.Drawing.Point(370, 114)
        Me.cbSP_LatestAtt.Name = "cbSP_LatestAtt"
        Me.cbSP_LatestAtt.Size = New System.Drawing.Size(173, 17)
        Me.cbSP_LatestAtt.TabIndex = 11
        Me.cbSP_LatestAtt.Text = "sp_LatestAttendance (FS Only)"
        Me.cbSP_LatestAtt.UseVisualStyleBackColor = True
        'cbVW_TsColumns
        Me.cbVW_TsColumns.AutoSize = True
        Me.cbVW_TsColumns.Checked = True
        Me.cbVW_TsColumns.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbVW_TsColumns.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbVW_TsColumns.ForeColor = System.Drawing.Color.Maroon
        Me.cbVW_TsColumns.Location = New System.Drawing.Point(15, 88)
        Me.cbVW_TsColumns.Name = "cbVW_TsColumns"
        Me.cbVW_TsColumns.Size = New System.Drawing.Size(134, 17)
        Me.cbVW_TsColumns.TabIndex = 6
        Me.cbVW_TsColumns.Text = "vwLIA_TablesColumns"
        Me.cbVW_TsColumns.UseVisualStyleBackColor = True
        'cbVW_LatestAll
        Me.cbVW_LatestAll.AutoSize = True
        Me.cbVW_LatestAll.Checked = True
        Me.cbVW_LatestAll.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbVW_LatestAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbVW_LatestAll.ForeColor = System.Drawing.Color.Maroon
        Me.cbVW_LatestAll.Location = New System.Drawing.Point(188, 62)
        Me.cbVW_LatestAll.Name = "cbVW_LatestAll"
        Me.cbVW_LatestAll.Size = New System.Drawing.Size(142, 17)
        Me.cbVW_LatestAll.TabIndex = 7
        Me.cbVW_LatestAll.Text = "vw_LatestImportAllYears"
        Me.cbVW_LatestAll.UseVisualStyleBackColor = True
        'cbVW_NotLatest
        Me.cbVW_NotLatest.AutoSize = True
        Me.cbVW_NotLatest.Checked = True
        Me.cbVW_NotLatest.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbVW_NotLatest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbVW_NotLatest.ForeColor = System.Drawing.Color.Maroon
        Me.cbVW_NotLatest.Location = New System.Drawing.Point(15, 114)
        Me.cbVW_NotLatest.Name = "cbVW_NotLatest"
        Me.cbVW_NotLatest.Size = New System.Drawing.Size(148, 17)
        Me.cbVW_NotLatest.TabIndex = 8
        Me.cbVW_NotLatest.Text = "vwLIA_NotLatestImportAll"
        Me.cbVW_NotLatest.UseVisualStyleBackColor = True
        'cbSP_NotLatest
        Me.cbSP_NotLatest.AutoSize = True
        Me.cbSP_NotLatest.Enabled = False
        Me.cbSP_NotLatest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSP_NotLatest.Location = New System.Drawing.Point(188, 114)
        Me.cbSP_NotLatest.Name = "cbSP_NotLatest"
        Me.cbSP_NotLatest.Size = New System.Drawing.Size(167, 17)
        Me.cbSP_NotLatest.TabIndex = 8
        Me.cbSP_NotLatest.Text = "spLIA_NotLatestImportSchool"
        Me.cbSP_NotLatest.UseVisualStyleBackColor = True
        Me.cbSP_NotLatest.Visible = False
        'cbSP_TColumns
        Me.cbSP_TColumns.AutoSize = True
        Me.cbSP_TColumns.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSP_TColumns.Location = New System.Drawing.Point(188, 88)
        Me.cbSP_TColumns.Name = "cbSP_TColumns"
        Me.cbSP_TColumns.Size = New System.Drawing.Size(126, 17)
        Me.cbSP_TColumns.TabIndex = 5
        Me.cbSP_TColumns.Text = "spLIA_TableColumns"
        Me.cbSP_TColumns.UseVisualStyleBackColor = True
        Me.cbSP_TColumns.Visible = False
        'rbOther
        Me.rbOther.AutoSize = True
        Me.rbOther.BackColor = System.Drawing.Color.Transparent
        Me.rbOther.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbOther.Location = New System.Drawing.Point(144, 22)
        Me.rbOther.Name = "rbOther"
        Me.rbOther.Size = New System.Drawing.Size(96, 17)
        Me.rbOther.TabIndex = 4
        Me.rbOther.Text = "Other Province"
        Me.rbOther.UseVisualStyleBackColor = False
        'rbFS
        Me.rbFS.AutoSize = True
        Me.rbFS.Checked = True
        Me.rbFS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbFS.Location = New System.Drawing.Point(13, 22)
        Me.rbFS.Name = "rbFS"
        Me.rbFS.Size = New System.Drawing.Size(119, 17)
        Me.rbFS.TabIndex = 3
        Me.rbFS.TabStop = True
        Me.rbFS.Text = "Free State Province"
        Me.rbFS.UseVisualStyleBackColor = True
        'cbSP_TNames
        Me.cbSP_TNames.AutoSize = True
        Me.cbSP_TNames.Checked = True
        Me.cbSP_TNames.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbSP_TNames.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSP_TNames.ForeColor = System.Drawing.Color.Maroon
        Me.cbSP_TNames.Location = New System.Drawing.Point(15, 62)
        Me.cbSP_TNames.Name = "cbSP_TNames"
        Me.cbSP_TNames.Size = New System.Drawing.Size(119, 17)
        Me.cbSP_TNames.TabIndex = 5
        Me.cbSP_TNames.Text = "spLIA_TableNames"
        Me.cbSP_TNames.UseVisualStyleBackColor = True
        'btnProc
        Me.btnProc.BackColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnProc.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(182, Byte), Integer), CType(CType(189, Byte), Integer), CType(CType(121, Byte), Integer))
        Me.btnProc.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.btnProc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnProc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnProc.Location = New System.Drawing.Point(370, 22)
        Me.btnProc.Name = "btnProc"
        Me.btnProc.Size = New System.Drawing.Size(218, 28)
        Me.btnProc.TabIndex = 9
        Me.btnProc.Text = "Add Procedures and Views"
        Me.btnProc.UseVisualStyleBackColor = False
        'gbArch
        Me.gbArch.Controls.Add(Me.lblAction)
        Me.gbArch.Controls.Add(Me.lblTable)
        Me.gbArch.Controls.Add(Me.btnArchive)
        Me.gbArch.Controls.Add(Me.lblT2)
        Me.gbArch.Controls.Add(Me.Label10)
        Me.gbArch.Controls.Add(Me.Label11)
        Me.gbArch.Controls.Add(Me.lblT1)
        Me.gbArch.Controls.Add(Me.Label12)
        Me.gbArch.Controls.Add(Me.Label13)
        Me.gbArch.Controls.Add(Me.lblcAdded)
        Me.gbArch.Controls.Add(Me.lblcAltered)
        Me.gbArch.Controls.Add(Me.Label14)
        Me.gbArch.Controls.Add(Me.lbltAdded)
        Me.gbArch.Controls.Add(Me.pbArch)
        Me.gbArch.Enabled = False
        Me.gbArch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbArch.Location = New System.Drawing.Point(18, 283)
        Me.gbArch.Name = "gbArch"
        Me.gbArch.Size = New System.Drawing.Size(595, 128)
        Me.gbArch.TabIndex = 10
        Me.gbArch.TabStop = False
        Me.gbArch.Text = "Update Tables in Archive Database"
        'lblAction
        Me.lblAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAction.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAction.Location = New System.Drawing.Point(6, 68)
        Me.lblAction.Name = "lblAction"
        Me.lblAction.Size = New System.Drawing.Size(583, 17)
        Me.lblAction.TabIndex = 42
        Me.lblAction.Text = "..."
        'lblTable
        Me.lblTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTable.Location = New System.Drawing.Point(6, 113)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.Size = New System.Drawing.Size(583, 9)
        Me.lblTable.TabIndex = 41
        Me.lblTable.Text = "No Table"
        'btnArchive
        Me.btnArchive.BackColor = System.Drawing.Color.FromArgb(CType(CType(194, Byte), Integer), CType(CType(198, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnArchive.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(182, Byte), Integer), CType(CType(189, Byte), Integer), CType(CType(121, Byte), Integer))
        Me.btnArchive.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.btnArchive.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnArchive.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnArchive.Location = New System.Drawing.Point(370, 25)
        Me.btnArchive.Name = "btnArchive"
        Me.btnArchive.Size = New System.Drawing.Size(218, 28)
        Me.btnArchive.TabIndex = 11
        Me.btnArchive.Text = "Update Archive Tables and Fields"
        Me.btnArchive.UseVisualStyleBackColor = False
        'lblT2
        Me.lblT2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblT2.Location = New System.Drawing.Point(233, 49)
        Me.lblT2.Name = "lblT2"
        Me.lblT2.Size = New System.Drawing.Size(31, 13)
        Me.lblT2.TabIndex = 40
        Me.lblT2.Text = "0"
        'Label10
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(208, 49)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(16, 13)
        Me.Label10.TabIndex = 39
        Me.Label10.Text = "of"
        'Label11
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(142, 49)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(37, 13)
        Me.Label11.TabIndex = 37
        Me.Label11.Text = "Table "
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblT1
        Me.lblT1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblT1.Location = New System.Drawing.Point(185, 49)
        Me.lblT1.Name = "lblT1"
        Me.lblT1.Size = New System.Drawing.Size(26, 13)
        Me.lblT1.TabIndex = 38
        Me.lblT1.Text = "0"
        'Label12
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(12, 25)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(89, 13)
        Me.Label12.TabIndex = 33
        Me.Label12.Text = "Columns Altered: "
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'Label13
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(143, 25)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(87, 13)
        Me.Label13.TabIndex = 31
        Me.Label13.Text = "Columns Added: "
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lblcAdded
        Me.lblcAdded.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcAdded.Location = New System.Drawing.Point(233, 25)
        Me.lblcAdded.Name = "lblcAdded"
        Me.lblcAdded.Size = New System.Drawing.Size(31, 13)
        Me.lblcAdded.TabIndex = 32
        Me.lblcAdded.Text = "0"
        'lblcAltered
        Me.lblcAltered.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcAltered.Location = New System.Drawing.Point(101, 25)
        Me.lblcAltered.Name = "lblcAltered"
        Me.lblcAltered.Size = New System.Drawing.Size(31, 13)
        Me.lblcAltered.TabIndex = 34
        Me.lblcAltered.Text = "0"
        'Label14
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(12, 49)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(79, 13)
        Me.Label14.TabIndex = 35
        Me.Label14.Text = "Tables Added: "
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'lbltAdded
        Me.lbltAdded.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbltAdded.Location = New System.Drawing.Point(101, 49)
        Me.lbltAdded.Name = "lbltAdded"
        Me.lbltAdded.Size = New System.Drawing.Size(31, 13)
        Me.lbltAdded.TabIndex = 36
        Me.lbltAdded.Text = "0"
        'pbArch
        Me.pbArch.Location = New System.Drawing.Point(6, 88)
        Me.pbArch.Name = "pbArch"
        Me.pbArch.Size = New System.Drawing.Size(583, 22)
        Me.pbArch.TabIndex = 29
        'TabPage2
        Me.TabPage2.BackColor = System.Drawing.Color.FromArgb(CType(CType(209, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.Panel1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(2)
        Me.TabPage2.Size = New System.Drawing.Size(644, 551)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "View Reports"
        'Label7
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Red
        Me.Label7.Location = New System.Drawing.Point(12, 15)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(317, 13)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "NB: To see the current month's reports click on the Reports Menu"
        'Panel1
        Me.Panel1.Controls.Add(Me.btnDelFrag)
        Me.Panel1.Controls.Add(Me.BBD)
        Me.Panel1.Controls.Add(Me.lblR)
        Me.Panel1.Controls.Add(Me.btnExport)
        Me.Panel1.Controls.Add(Me.dgReport)
        Me.Panel1.Location = New System.Drawing.Point(14, 32)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(625, 505)
        Me.Panel1.TabIndex = 26
        'btnDelFrag
        Me.btnDelFrag.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.btnDelFrag.Location = New System.Drawing.Point(140, 463)
        Me.btnDelFrag.Name = "btnDelFrag"
        Me.btnDelFrag.Size = New System.Drawing.Size(220, 23)
        Me.btnDelFrag.TabIndex = 26
        Me.btnDelFrag.Text = "Delete Fragmented Data"
        Me.btnDelFrag.UseVisualStyleBackColor = False
        'BBD
        Me.BBD.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.BBD.Enabled = False
        Me.BBD.Location = New System.Drawing.Point(22, 463)
        Me.BBD.Name = "BBD"
        Me.BBD.Size = New System.Drawing.Size(75, 23)
        Me.BBD.TabIndex = 25
        Me.BBD.Text = "BBD"
        Me.BBD.UseVisualStyleBackColor = False
        Me.BBD.Visible = False
        'lblR
        Me.lblR.AutoSize = True
        Me.lblR.Location = New System.Drawing.Point(2, 9)
        Me.lblR.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblR.Name = "lblR"
        Me.lblR.Size = New System.Drawing.Size(10, 13)
        Me.lblR.TabIndex = 24
        Me.lblR.Text = "."
        'btnExport
        Me.btnExport.BackColor = System.Drawing.Color.FromArgb(CType(CType(162, Byte), Integer), CType(CType(201, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.btnExport.Enabled = False
        Me.btnExport.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.btnExport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(107, Byte), Integer), CType(CType(159, Byte), Integer), CType(CType(167, Byte), Integer))
        Me.btnExport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExport.Location = New System.Drawing.Point(497, 463)
        Me.btnExport.Margin = New System.Windows.Forms.Padding(2)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(125, 28)
        Me.btnExport.TabIndex = 20
        Me.btnExport.Text = "Export Report to Excel"
        Me.btnExport.UseVisualStyleBackColor = False
        'dgReport
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgReport.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgReport.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgReport.DefaultCellStyle = DataGridViewCellStyle6
        Me.dgReport.Enabled = False
        Me.dgReport.Location = New System.Drawing.Point(2, 17)
        Me.dgReport.Margin = New System.Windows.Forms.Padding(2)
        Me.dgReport.Name = "dgReport"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgReport.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.dgReport.RowTemplate.Height = 24
        Me.dgReport.Size = New System.Drawing.Size(621, 430)
        Me.dgReport.TabIndex = 19
        Me.dgReport.TabStop = False
        'cbFreestate
        Me.cbFreestate.AutoSize = True
        Me.cbFreestate.Checked = True
        Me.cbFreestate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbFreestate.Location = New System.Drawing.Point(686, 296)
        Me.cbFreestate.Margin = New System.Windows.Forms.Padding(2)
        Me.cbFreestate.Name = "cbFreestate"
        Me.cbFreestate.Size = New System.Drawing.Size(120, 17)
        Me.cbFreestate.TabIndex = 4
        Me.cbFreestate.Text = "Free State Province"
        Me.tt.SetToolTip(Me.cbFreestate, "ONLY Select when importing for CalvaLix")
        Me.cbFreestate.UseVisualStyleBackColor = True
        'cbSpecial
        Me.cbSpecial.AutoSize = True
        Me.cbSpecial.Location = New System.Drawing.Point(686, 275)
        Me.cbSpecial.Margin = New System.Windows.Forms.Padding(2)
        Me.cbSpecial.Name = "cbSpecial"
        Me.cbSpecial.Size = New System.Drawing.Size(93, 17)
        Me.cbSpecial.TabIndex = 3
        Me.cbSpecial.Text = "Special Import"
        Me.cbSpecial.UseVisualStyleBackColor = True
        Me.cbSpecial.Visible = False
        'Label9
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(675, 155)
        Me.Label9.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(118, 13)
        Me.Label9.TabIndex = 34
        Me.Label9.Text = "Select a year for import:"
        'ddbYear
        Me.ddbYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddbYear.FormattingEnabled = True
        Me.ddbYear.Location = New System.Drawing.Point(678, 172)
        Me.ddbYear.Margin = New System.Windows.Forms.Padding(2)
        Me.ddbYear.Name = "ddbYear"
        Me.ddbYear.Size = New System.Drawing.Size(111, 21)
        Me.ddbYear.TabIndex = 1
        Me.tt.SetToolTip(Me.ddbYear, "For what Year is this Import?")
        'Label8
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(675, 208)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(127, 13)
        Me.Label8.TabIndex = 32
        Me.Label8.Text = "Select a month for import:"
        'ddbMonth
        Me.ddbMonth.BackColor = System.Drawing.SystemColors.Window
        Me.ddbMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddbMonth.FormattingEnabled = True
        Me.ddbMonth.Items.AddRange(New Object() {"January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December"})
        Me.ddbMonth.Location = New System.Drawing.Point(678, 225)
        Me.ddbMonth.Margin = New System.Windows.Forms.Padding(2)
        Me.ddbMonth.Name = "ddbMonth"
        Me.ddbMonth.Size = New System.Drawing.Size(128, 21)
        Me.ddbMonth.TabIndex = 2
        Me.tt.SetToolTip(Me.ddbMonth, "For what Month is this Import?")
        'lVersion
        Me.lVersion.AutoSize = True
        Me.lVersion.Location = New System.Drawing.Point(592, 71)
        Me.lVersion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lVersion.Name = "lVersion"
        Me.lVersion.Size = New System.Drawing.Size(14, 13)
        Me.lVersion.TabIndex = 28
        Me.lVersion.Text = "#"
        'fsw1
        Me.fsw1.EnableRaisingEvents = True
        Me.fsw1.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fsw1.SynchronizingObject = Me
        'bw1
        Me.bw1.WorkerSupportsCancellation = True
        'tmUpdate
        Me.tmUpdate.Interval = 30000
        'tmUpload
        Me.tmUpload.Interval = 25000
        'TableName2
        Me.TableName2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableName2.Location = New System.Drawing.Point(432, 548)
        Me.TableName2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.TableName2.Name = "TableName2"
        Me.TableName2.Size = New System.Drawing.Size(0, 13)
        Me.TableName2.TabIndex = 35
        'TableName3
        Me.TableName3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TableName3.Location = New System.Drawing.Point(687, 552)
        Me.TableName3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.TableName3.Name = "TableName3"
        Me.TableName3.Size = New System.Drawing.Size(0, 13)
        Me.TableName3.TabIndex = 36
        'btnExit
        Me.btnExit.BackColor = System.Drawing.SystemColors.Control
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.Location = New System.Drawing.Point(679, 553)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(123, 57)
        Me.btnExit.TabIndex = 5
        Me.btnExit.Text = "&Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        'PictureBox2
        Me.PictureBox2.Image = My.Resources.Res.WarehouseSans
        Me.PictureBox2.Location = New System.Drawing.Point(80, 24)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(523, 48)
        Me.PictureBox2.TabIndex = 39
        Me.PictureBox2.TabStop = False
        'pbFS
        Me.pbFS.Image = My.Resources.Res.Provlogo
        Me.pbFS.Location = New System.Drawing.Point(674, 27)
        Me.pbFS.Margin = New System.Windows.Forms.Padding(2)
        Me.pbFS.Name = "pbFS"
        Me.pbFS.Size = New System.Drawing.Size(132, 125)
        Me.pbFS.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbFS.TabIndex = 16
        Me.pbFS.TabStop = False
        'tmPause
        Me.tmPause.Interval = 60000
        'fsw2
        Me.fsw2.EnableRaisingEvents = True
        Me.fsw2.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fsw2.SynchronizingObject = Me
        'fsw3
        Me.fsw3.EnableRaisingEvents = True
        Me.fsw3.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fsw3.SynchronizingObject = Me
        'fsw4
        Me.fsw4.EnableRaisingEvents = True
        Me.fsw4.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fsw4.SynchronizingObject = Me
        'fsw5
        Me.fsw5.EnableRaisingEvents = True
        Me.fsw5.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.fsw5.SynchronizingObject = Me
        'Label5
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(552, 71)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(42, 13)
        Me.Label5.TabIndex = 40
        Me.Label5.Text = "Version"
        'tt
        Me.tt.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.tt.ToolTipTitle = "Details:"
        'fMain
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnExit
        Me.ClientSize = New System.Drawing.Size(810, 685)
        Me.Controls.Add(Me.lVersion)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.cbSpecial)
        Me.Controls.Add(Me.cbFreestate)
        Me.Controls.Add(Me.TableName3)
        Me.Controls.Add(Me.TableName2)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ddbMonth)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.ddbYear)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.lblReport)
        Me.Controls.Add(Me.pbFS)
        Me.Controls.Add(Me.TableName)
        Me.Controls.Add(Me.sStrip1)
        Me.Controls.Add(Me.mStrip1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.DataGridView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mStrip1
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.Name = "fMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SA-CaltaTra"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.sStrip1.ResumeLayout(False)
        Me.sStrip1.PerformLayout()
        Me.mStrip1.ResumeLayout(False)
        Me.mStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.tpAuto.ResumeLayout(False)
        Me.tpAuto.PerformLayout()
        Me.tcDirs.ResumeLayout(False)
        Me.tpD1.ResumeLayout(False)
        Me.tpD1.PerformLayout()
        Me.tpD2.ResumeLayout(False)
        Me.tpD2.PerformLayout()
        Me.tpD3.ResumeLayout(False)
        Me.tpD3.PerformLayout()
        Me.tpD4.ResumeLayout(False)
        Me.tpD4.PerformLayout()
        Me.tpD5.ResumeLayout(False)
        Me.tpD5.PerformLayout()
        Me.gbOpt.ResumeLayout(False)
        Me.gbOpt.PerformLayout()
        CType(Me.pbHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbOptUpload.ResumeLayout(False)
        Me.gbOptUpload.PerformLayout()
        CType(Me.pbRep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudUploads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.gbArchiveData.ResumeLayout(False)
        Me.gbArchiveData.PerformLayout()
        Me.gbWTC.ResumeLayout(False)
        Me.gbProc.ResumeLayout(False)
        Me.gbProc.PerformLayout()
        Me.gbArch.ResumeLayout(False)
        Me.gbArch.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.dgReport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fsw1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbFS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fsw2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fsw3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fsw4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fsw5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
