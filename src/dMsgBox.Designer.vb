<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dMsgBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblText = New System.Windows.Forms.Label()
        Me.lblTry = New System.Windows.Forms.Label()
        Me.lblTryMin = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.TimerNetwork = New System.Windows.Forms.Timer(Me.components)
        Me.lblTrySec = New System.Windows.Forms.Label()
        Me.lblTryDot = New System.Windows.Forms.Label()
        Me.pnlTry = New System.Windows.Forms.Panel()
        Me.pnlTry.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Gainsboro
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(-2, -1)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(435, 23)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Title"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblText
        '
        Me.lblText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblText.Location = New System.Drawing.Point(4, 27)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(419, 136)
        Me.lblText.TabIndex = 1
        Me.lblText.Text = "Message"
        Me.lblText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTry
        '
        Me.lblTry.AutoSize = True
        Me.lblTry.Location = New System.Drawing.Point(3, 17)
        Me.lblTry.Name = "lblTry"
        Me.lblTry.Size = New System.Drawing.Size(76, 13)
        Me.lblTry.TabIndex = 2
        Me.lblTry.Text = "Trying again in"
        '
        'lblTryMin
        '
        Me.lblTryMin.AutoSize = True
        Me.lblTryMin.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTryMin.Location = New System.Drawing.Point(80, 14)
        Me.lblTryMin.Name = "lblTryMin"
        Me.lblTryMin.Size = New System.Drawing.Size(29, 20)
        Me.lblTryMin.TabIndex = 3
        Me.lblTryMin.Text = "02"
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.Gainsboro
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.btnClose.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkGray
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Location = New System.Drawing.Point(366, 172)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(60, 25)
        Me.btnClose.TabIndex = 14
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = False
        Me.btnClose.Visible = False
        '
        'TimerNetwork
        '
        Me.TimerNetwork.Interval = 1000
        '
        'lblTrySec
        '
        Me.lblTrySec.AutoSize = True
        Me.lblTrySec.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrySec.Location = New System.Drawing.Point(115, 14)
        Me.lblTrySec.Name = "lblTrySec"
        Me.lblTrySec.Size = New System.Drawing.Size(29, 20)
        Me.lblTrySec.TabIndex = 15
        Me.lblTrySec.Text = "00"
        '
        'lblTryDot
        '
        Me.lblTryDot.AutoSize = True
        Me.lblTryDot.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTryDot.Location = New System.Drawing.Point(104, 13)
        Me.lblTryDot.Name = "lblTryDot"
        Me.lblTryDot.Size = New System.Drawing.Size(14, 20)
        Me.lblTryDot.TabIndex = 16
        Me.lblTryDot.Text = ":"
        '
        'pnlTry
        '
        Me.pnlTry.Controls.Add(Me.lblTry)
        Me.pnlTry.Controls.Add(Me.lblTryDot)
        Me.pnlTry.Controls.Add(Me.lblTryMin)
        Me.pnlTry.Controls.Add(Me.lblTrySec)
        Me.pnlTry.Location = New System.Drawing.Point(142, 163)
        Me.pnlTry.Name = "pnlTry"
        Me.pnlTry.Size = New System.Drawing.Size(147, 37)
        Me.pnlTry.TabIndex = 17
        Me.pnlTry.Visible = False
        '
        'dMsgBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(432, 203)
        Me.Controls.Add(Me.pnlTry)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dMsgBox"
        Me.Opacity = 0.85R
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Colors"
        Me.pnlTry.ResumeLayout(False)
        Me.pnlTry.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents lblTry As System.Windows.Forms.Label
    Friend WithEvents lblTryMin As System.Windows.Forms.Label
    Private WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents TimerNetwork As System.Windows.Forms.Timer
    Friend WithEvents lblTrySec As System.Windows.Forms.Label
    Friend WithEvents lblTryDot As System.Windows.Forms.Label
    Friend WithEvents pnlTry As System.Windows.Forms.Panel
End Class
