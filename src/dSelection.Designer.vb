<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dSelection
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rbWatcher = New System.Windows.Forms.RadioButton()
        Me.rbImport = New System.Windows.Forms.RadioButton()
        Me.rbErrors = New System.Windows.Forms.RadioButton()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.dtpStart = New System.Windows.Forms.DateTimePicker()
        Me.lblEnd = New System.Windows.Forms.Label()
        Me.dtpEnd = New System.Windows.Forms.DateTimePicker()
        Me.lblEMIS = New System.Windows.Forms.Label()
        Me.txtEMIS = New System.Windows.Forms.TextBox()
        Me.lblYear = New System.Windows.Forms.Label()
        Me.txtYear = New System.Windows.Forms.TextBox()
        Me.lblMonth = New System.Windows.Forms.Label()
        Me.nudMonth = New System.Windows.Forms.NumericUpDown()
        Me.cbOwn = New System.Windows.Forms.CheckBox()
        Me.cbSuccess = New System.Windows.Forms.CheckBox()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.nudMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.rbWatcher.Checked = True
        Me.rbWatcher.Location = New System.Drawing.Point(12, 10)
        Me.rbWatcher.Size = New System.Drawing.Size(110, 20)
        Me.rbWatcher.Text = "Watcher Log"
        Me.rbImport.Location = New System.Drawing.Point(128, 10)
        Me.rbImport.Size = New System.Drawing.Size(100, 20)
        Me.rbImport.Text = "Import Log"
        Me.rbErrors.Location = New System.Drawing.Point(234, 10)
        Me.rbErrors.Size = New System.Drawing.Size(110, 20)
        Me.rbErrors.Text = "Import Errors"
        Me.lblStart.Location = New System.Drawing.Point(12, 42)
        Me.lblStart.Size = New System.Drawing.Size(80, 20)
        Me.lblStart.Text = "Start"
        Me.dtpStart.CustomFormat = "yyyy/MM/dd HH:mm"
        Me.dtpStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStart.Location = New System.Drawing.Point(98, 40)
        Me.dtpStart.Size = New System.Drawing.Size(150, 20)
        Me.lblEnd.Location = New System.Drawing.Point(12, 68)
        Me.lblEnd.Size = New System.Drawing.Size(80, 20)
        Me.lblEnd.Text = "End"
        Me.dtpEnd.CustomFormat = "yyyy/MM/dd HH:mm"
        Me.dtpEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpEnd.Location = New System.Drawing.Point(98, 66)
        Me.dtpEnd.Size = New System.Drawing.Size(150, 20)
        Me.lblEMIS.Location = New System.Drawing.Point(12, 94)
        Me.lblEMIS.Size = New System.Drawing.Size(80, 20)
        Me.lblEMIS.Text = "EMIS"
        Me.txtEMIS.Location = New System.Drawing.Point(98, 92)
        Me.txtEMIS.Size = New System.Drawing.Size(150, 20)
        Me.txtEMIS.Text = "%"
        Me.lblYear.Location = New System.Drawing.Point(12, 120)
        Me.lblYear.Size = New System.Drawing.Size(80, 20)
        Me.lblYear.Text = "Year"
        Me.txtYear.Location = New System.Drawing.Point(98, 118)
        Me.txtYear.Size = New System.Drawing.Size(60, 20)
        Me.txtYear.Text = "%"
        Me.lblMonth.Location = New System.Drawing.Point(12, 146)
        Me.lblMonth.Size = New System.Drawing.Size(80, 20)
        Me.lblMonth.Text = "Month (0 = All)"
        Me.nudMonth.Location = New System.Drawing.Point(98, 144)
        Me.nudMonth.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.nudMonth.Size = New System.Drawing.Size(60, 20)
        Me.cbOwn.Location = New System.Drawing.Point(12, 172)
        Me.cbOwn.Size = New System.Drawing.Size(200, 20)
        Me.cbOwn.Text = "Only my entries"
        Me.cbSuccess.Checked = True
        Me.cbSuccess.Location = New System.Drawing.Point(12, 196)
        Me.cbSuccess.Size = New System.Drawing.Size(250, 20)
        Me.cbSuccess.Text = "Include successful uploads"
        Me.btnPrint.Location = New System.Drawing.Point(188, 226)
        Me.btnPrint.Size = New System.Drawing.Size(75, 25)
        Me.btnPrint.Text = "&Print"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(269, 226)
        Me.btnCancel.Size = New System.Drawing.Size(75, 25)
        Me.btnCancel.Text = "&Cancel"
        Me.AcceptButton = Me.btnPrint
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(356, 262)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.rbWatcher, Me.rbImport, Me.rbErrors, Me.lblStart, Me.dtpStart, Me.lblEnd, Me.dtpEnd, Me.lblEMIS, Me.txtEMIS, Me.lblYear, Me.txtYear, Me.lblMonth, Me.nudMonth, Me.cbOwn, Me.cbSuccess, Me.btnPrint, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dSelection"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print Logs"
        CType(Me.nudMonth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents rbWatcher As System.Windows.Forms.RadioButton
    Friend WithEvents rbImport As System.Windows.Forms.RadioButton
    Friend WithEvents rbErrors As System.Windows.Forms.RadioButton
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents dtpStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblEnd As System.Windows.Forms.Label
    Friend WithEvents dtpEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblEMIS As System.Windows.Forms.Label
    Friend WithEvents txtEMIS As System.Windows.Forms.TextBox
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents txtYear As System.Windows.Forms.TextBox
    Friend WithEvents lblMonth As System.Windows.Forms.Label
    Friend WithEvents nudMonth As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbOwn As System.Windows.Forms.CheckBox
    Friend WithEvents cbSuccess As System.Windows.Forms.CheckBox
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
