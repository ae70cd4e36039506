<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Login
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Login))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.btnEnter = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lSQL = New System.Windows.Forms.Label()
        Me.lArchive = New System.Windows.Forms.Label()
        Me.pArchived = New System.Windows.Forms.Panel()
        Me.txtArchiveDatabase = New System.Windows.Forms.TextBox()
        Me.pSQLAuthentication = New System.Windows.Forms.Panel()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.lVersion = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.pbArch = New System.Windows.Forms.Button()
        Me.pbSQL = New System.Windows.Forms.Button()
        Me.tt = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnReset = New System.Windows.Forms.Button()
        Me.txtDatabaseName = New System.Windows.Forms.TextBox()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pArchived.SuspendLayout()
        Me.pSQLAuthentication.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(41, 90)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(111, 17)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Server Name/IP:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(41, 124)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(114, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Database Name:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(2, 16)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(122, 17)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Login User Name:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(2, 51)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(112, 17)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Login Password:"
        '
        'txtPassword
        '
        Me.txtPassword.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPassword.Location = New System.Drawing.Point(125, 46)
        Me.txtPassword.Margin = New System.Windows.Forms.Padding(2)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(410, 24)
        Me.txtPassword.TabIndex = 7
        '
        'btnEnter
        '
        Me.btnEnter.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEnter.Image = Global.CaltaTra.My.Resources.Res.rArrow21
        Me.btnEnter.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnEnter.Location = New System.Drawing.Point(420, 2)
        Me.btnEnter.Margin = New System.Windows.Forms.Padding(2)
        Me.btnEnter.Name = "btnEnter"
        Me.btnEnter.Size = New System.Drawing.Size(205, 28)
        Me.btnEnter.TabIndex = 8
        Me.btnEnter.Text = "&Continue"
        Me.btnEnter.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Image = Global.CaltaTra.My.Resources.Res.SignOut25
        Me.btnExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExit.Location = New System.Drawing.Point(211, 2)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(2)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(205, 28)
        Me.btnExit.TabIndex = 9
        Me.btnExit.Text = "&Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(4, 21)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(165, 17)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Archive Database Name:"
        '
        'lSQL
        '
        Me.lSQL.AutoSize = True
        Me.lSQL.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lSQL.Location = New System.Drawing.Point(60, 235)
        Me.lSQL.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lSQL.Name = "lSQL"
        Me.lSQL.Size = New System.Drawing.Size(201, 17)
        Me.lSQL.TabIndex = 15
        Me.lSQL.Text = "SQL Server Authentication"
        Me.tt.SetToolTip(Me.lSQL, "Use SQL Server Authentication to log on to the Server.  If unchecked, Windows Aut" &
        "hentication will be used.")
        '
        'lArchive
        '
        Me.lArchive.AutoSize = True
        Me.lArchive.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lArchive.Location = New System.Drawing.Point(61, 157)
        Me.lArchive.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lArchive.Name = "lArchive"
        Me.lArchive.Size = New System.Drawing.Size(130, 17)
        Me.lArchive.TabIndex = 18
        Me.lArchive.Text = "Enable Archiving"
        Me.tt.SetToolTip(Me.lArchive, "Enables Dynamic Archiving of older data during upload.  If the Archived Database" &
        " does not exist, it will be created.")
        '
        'pArchived
        '
        Me.pArchived.Controls.Add(Me.txtArchiveDatabase)
        Me.pArchived.Controls.Add(Me.Label6)
        Me.pArchived.Location = New System.Drawing.Point(38, 176)
        Me.pArchived.Margin = New System.Windows.Forms.Padding(2)
        Me.pArchived.Name = "pArchived"
        Me.pArchived.Size = New System.Drawing.Size(560, 55)
        Me.pArchived.TabIndex = 4
        '
        'txtArchiveDatabase
        '
        Me.txtArchiveDatabase.DataBindings.Add(New System.Windows.Forms.Binding("Text", Global.CaltaTra.My.MySettings.Default, "stlDBArch", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtArchiveDatabase.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArchiveDatabase.Location = New System.Drawing.Point(173, 15)
        Me.txtArchiveDatabase.Margin = New System.Windows.Forms.Padding(2)
        Me.txtArchiveDatabase.Name = "txtArchiveDatabase"
        Me.txtArchiveDatabase.Size = New System.Drawing.Size(362, 24)
        Me.txtArchiveDatabase.TabIndex = 4
        Me.txtArchiveDatabase.Text = Global.CaltaTra.My.MySettings.Default.stlDBArch
        '
        'pSQLAuthentication
        '
        Me.pSQLAuthentication.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pSQLAuthentication.Controls.Add(Me.txtUserName)
        Me.pSQLAuthentication.Controls.Add(Me.Label4)
        Me.pSQLAuthentication.Controls.Add(Me.Label5)
        Me.pSQLAuthentication.Controls.Add(Me.txtPassword)
        Me.pSQLAuthentication.Enabled = False
        Me.pSQLAuthentication.Location = New System.Drawing.Point(38, 255)
        Me.pSQLAuthentication.Margin = New System.Windows.Forms.Padding(2)
        Me.pSQLAuthentication.Name = "pSQLAuthentication"
        Me.pSQLAuthentication.Size = New System.Drawing.Size(560, 88)
        Me.pSQLAuthentication.TabIndex = 6
        '
        'txtUserName
        '
        Me.txtUserName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Global.CaltaTra.My.MySettings.Default, "stlSQLUser", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtUserName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserName.Location = New System.Drawing.Point(125, 11)
        Me.txtUserName.Margin = New System.Windows.Forms.Padding(2)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(410, 24)
        Me.txtUserName.TabIndex = 6
        Me.txtUserName.Text = Global.CaltaTra.My.MySettings.Default.stlSQLUser
        '
        'lVersion
        '
        Me.lVersion.AutoSize = True
        Me.lVersion.Location = New System.Drawing.Point(547, 65)
        Me.lVersion.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lVersion.Name = "lVersion"
        Me.lVersion.Size = New System.Drawing.Size(14, 13)
        Me.lVersion.TabIndex = 30
        Me.lVersion.Text = "#"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.CaltaTra.My.Resources.Res.WarehouseSans
        Me.PictureBox1.Location = New System.Drawing.Point(49, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(518, 50)
        Me.PictureBox1.TabIndex = 31
        Me.PictureBox1.TabStop = False
        '
        'pbArch
        '
        Me.pbArch.BackgroundImage = Global.CaltaTra.My.Resources.Res.cb_full
        Me.pbArch.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pbArch.FlatAppearance.BorderColor = System.Drawing.SystemColors.Window
        Me.pbArch.FlatAppearance.BorderSize = 0
        Me.pbArch.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.pbArch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.pbArch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pbArch.Location = New System.Drawing.Point(35, 154)
        Me.pbArch.Name = "pbArch"
        Me.pbArch.Size = New System.Drawing.Size(20, 20)
        Me.pbArch.TabIndex = 3
        Me.pbArch.UseVisualStyleBackColor = True
        '
        'pbSQL
        '
        Me.pbSQL.BackgroundImage = Global.CaltaTra.My.Resources.Res.cb_empty
        Me.pbSQL.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pbSQL.FlatAppearance.BorderColor = System.Drawing.SystemColors.Window
        Me.pbSQL.FlatAppearance.BorderSize = 0
        Me.pbSQL.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.pbSQL.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.pbSQL.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pbSQL.Location = New System.Drawing.Point(35, 233)
        Me.pbSQL.Name = "pbSQL"
        Me.pbSQL.Size = New System.Drawing.Size(20, 20)
        Me.pbSQL.TabIndex = 5
        Me.pbSQL.UseVisualStyleBackColor = True
        '
        'tt
        '
        Me.tt.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.tt.ToolTipTitle = "Information"
        '
        'btnReset
        '
        Me.btnReset.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.Image = Global.CaltaTra.My.Resources.Res.reset25
        Me.btnReset.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReset.Location = New System.Drawing.Point(2, 2)
        Me.btnReset.Margin = New System.Windows.Forms.Padding(2)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(205, 28)
        Me.btnReset.TabIndex = 10
        Me.btnReset.Text = "&Reset Settings"
        Me.tt.SetToolTip(Me.btnReset, "Reset User Settings to Defaults")
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Global.CaltaTra.My.MySettings.Default, "stlDB", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtDatabaseName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatabaseName.Location = New System.Drawing.Point(164, 124)
        Me.txtDatabaseName.Margin = New System.Windows.Forms.Padding(2)
        Me.txtDatabaseName.Name = "txtDatabaseName"
        Me.txtDatabaseName.Size = New System.Drawing.Size(410, 24)
        Me.txtDatabaseName.TabIndex = 2
        Me.txtDatabaseName.Text = Global.CaltaTra.My.MySettings.Default.stlDB
        '
        'txtServerName
        '
        Me.txtServerName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Global.CaltaTra.My.MySettings.Default, "stlServer", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.txtServerName.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServerName.Location = New System.Drawing.Point(165, 90)
        Me.txtServerName.Margin = New System.Windows.Forms.Padding(2)
        Me.txtServerName.Name = "txtServerName"
        Me.txtServerName.Size = New System.Drawing.Size(410, 24)
        Me.txtServerName.TabIndex = 1
        Me.txtServerName.Text = Global.CaltaTra.My.MySettings.Default.stlServer
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.btnReset)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnExit)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnEnter)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(4, 353)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(630, 31)
        Me.FlowLayoutPanel1.TabIndex = 36
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(506, 65)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(42, 13)
        Me.Label1.TabIndex = 37
        Me.Label1.Text = "Version"
        '
        'Login
        '
        Me.AcceptButton = Me.btnEnter
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnExit
        Me.ClientSize = New System.Drawing.Size(634, 389)
        Me.Controls.Add(Me.lVersion)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.pbSQL)
        Me.Controls.Add(Me.pbArch)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.pSQLAuthentication)
        Me.Controls.Add(Me.pArchived)
        Me.Controls.Add(Me.lArchive)
        Me.Controls.Add(Me.lSQL)
        Me.Controls.Add(Me.txtDatabaseName)
        Me.Controls.Add(Me.txtServerName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.Name = "Login"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Login"
        Me.pArchived.ResumeLayout(False)
        Me.pArchived.PerformLayout()
        Me.pSQLAuthentication.ResumeLayout(False)
        Me.pSQLAuthentication.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnEnter As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents txtArchiveDatabase As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lSQL As System.Windows.Forms.Label
    Friend WithEvents lArchive As System.Windows.Forms.Label
    Friend WithEvents pArchived As System.Windows.Forms.Panel
    Friend WithEvents pSQLAuthentication As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents pbArch As System.Windows.Forms.Button
    Friend WithEvents pbSQL As System.Windows.Forms.Button
    Friend WithEvents tt As System.Windows.Forms.ToolTip
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Public WithEvents lVersion As System.Windows.Forms.Label
    Public WithEvents Label1 As Label
End Class
