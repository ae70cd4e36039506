<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dColors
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
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblC9 = New System.Windows.Forms.Label()
        Me.lblC1 = New System.Windows.Forms.Label()
        Me.lblD1 = New System.Windows.Forms.Label()
        Me.lblC2 = New System.Windows.Forms.Label()
        Me.lblD2 = New System.Windows.Forms.Label()
        Me.lblC3 = New System.Windows.Forms.Label()
        Me.lblD3 = New System.Windows.Forms.Label()
        Me.lblC5 = New System.Windows.Forms.Label()
        Me.lblC4 = New System.Windows.Forms.Label()
        Me.lblD5 = New System.Windows.Forms.Label()
        Me.lblD4 = New System.Windows.Forms.Label()
        Me.lblD6 = New System.Windows.Forms.Label()
        Me.lblC6 = New System.Windows.Forms.Label()
        Me.lblC7 = New System.Windows.Forms.Label()
        Me.lblD7 = New System.Windows.Forms.Label()
        Me.lblC8 = New System.Windows.Forms.Label()
        Me.lblD8 = New System.Windows.Forms.Label()
        Me.lblD9 = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.ttLocs = New System.Windows.Forms.ToolTip(Me.components)
        Me.timerFocus = New System.Windows.Forms.Timer(Me.components)
        Me.pC = New System.Windows.Forms.Panel()
        Me.timerFade = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel2.SuspendLayout()
        Me.pC.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 15.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 85.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.lblC9, 0, 9)
        Me.TableLayoutPanel2.Controls.Add(Me.lblC1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblD1, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblC2, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblD2, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblC3, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblD3, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lblC5, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.lblC4, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.lblD5, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.lblD4, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.lblD6, 1, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.lblC6, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.lblC7, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.lblD7, 1, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.lblC8, 0, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.lblD8, 1, 8)
        Me.TableLayoutPanel2.Controls.Add(Me.lblD9, 1, 9)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(9, 8)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 10
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(276, 202)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'lblC9
        '
        Me.lblC9.BackColor = System.Drawing.Color.Goldenrod
        Me.lblC9.Location = New System.Drawing.Point(3, 180)
        Me.lblC9.Name = "lblC9"
        Me.lblC9.Size = New System.Drawing.Size(20, 13)
        Me.lblC9.TabIndex = 17
        '
        'lblC1
        '
        Me.lblC1.BackColor = System.Drawing.Color.Khaki
        Me.lblC1.Location = New System.Drawing.Point(3, 0)
        Me.lblC1.Name = "lblC1"
        Me.lblC1.Size = New System.Drawing.Size(20, 13)
        Me.lblC1.TabIndex = 2
        '
        'lblD1
        '
        Me.lblD1.AutoSize = True
        Me.lblD1.Location = New System.Drawing.Point(44, 0)
        Me.lblD1.Name = "lblD1"
        Me.lblD1.Size = New System.Drawing.Size(30, 13)
        Me.lblD1.TabIndex = 7
        Me.lblD1.Text = "Busy"
        '
        'lblC2
        '
        Me.lblC2.BackColor = System.Drawing.Color.Orange
        Me.lblC2.Location = New System.Drawing.Point(3, 20)
        Me.lblC2.Name = "lblC2"
        Me.lblC2.Size = New System.Drawing.Size(20, 13)
        Me.lblC2.TabIndex = 4
        '
        'lblD2
        '
        Me.lblD2.AutoSize = True
        Me.lblD2.Location = New System.Drawing.Point(44, 20)
        Me.lblD2.Name = "lblD2"
        Me.lblD2.Size = New System.Drawing.Size(157, 13)
        Me.lblD2.TabIndex = 9
        Me.lblD2.Text = "Rename/Compact/Extract Error"
        '
        'lblC3
        '
        Me.lblC3.BackColor = System.Drawing.Color.DarkKhaki
        Me.lblC3.Location = New System.Drawing.Point(3, 40)
        Me.lblC3.Name = "lblC3"
        Me.lblC3.Size = New System.Drawing.Size(20, 13)
        Me.lblC3.TabIndex = 6
        '
        'lblD3
        '
        Me.lblD3.AutoSize = True
        Me.lblD3.Location = New System.Drawing.Point(44, 40)
        Me.lblD3.Name = "lblD3"
        Me.lblD3.Size = New System.Drawing.Size(214, 13)
        Me.lblD3.TabIndex = 11
        Me.lblD3.Text = "Skipped because of Older/Overwrite setting"
        '
        'lblC5
        '
        Me.lblC5.BackColor = System.Drawing.Color.Plum
        Me.lblC5.Location = New System.Drawing.Point(3, 80)
        Me.lblC5.Name = "lblC5"
        Me.lblC5.Size = New System.Drawing.Size(20, 13)
        Me.lblC5.TabIndex = 5
        '
        'lblC4
        '
        Me.lblC4.BackColor = System.Drawing.Color.LightBlue
        Me.lblC4.Location = New System.Drawing.Point(3, 60)
        Me.lblC4.Name = "lblC4"
        Me.lblC4.Size = New System.Drawing.Size(20, 13)
        Me.lblC4.TabIndex = 3
        '
        'lblD5
        '
        Me.lblD5.AutoSize = True
        Me.lblD5.Location = New System.Drawing.Point(44, 80)
        Me.lblD5.Name = "lblD5"
        Me.lblD5.Size = New System.Drawing.Size(68, 13)
        Me.lblD5.TabIndex = 10
        Me.lblD5.Text = "Archive Error"
        '
        'lblD4
        '
        Me.lblD4.AutoSize = True
        Me.lblD4.Location = New System.Drawing.Point(44, 60)
        Me.lblD4.Name = "lblD4"
        Me.lblD4.Size = New System.Drawing.Size(51, 13)
        Me.lblD4.TabIndex = 8
        Me.lblD4.Text = "Archiving"
        '
        'lblD6
        '
        Me.lblD6.AutoSize = True
        Me.lblD6.Location = New System.Drawing.Point(44, 100)
        Me.lblD6.Name = "lblD6"
        Me.lblD6.Size = New System.Drawing.Size(38, 13)
        Me.lblD6.TabIndex = 12
        Me.lblD6.Text = "Failure"
        '
        'lblC6
        '
        Me.lblC6.BackColor = System.Drawing.Color.IndianRed
        Me.lblC6.Location = New System.Drawing.Point(3, 100)
        Me.lblC6.Name = "lblC6"
        Me.lblC6.Size = New System.Drawing.Size(20, 13)
        Me.lblC6.TabIndex = 13
        '
        'lblC7
        '
        Me.lblC7.BackColor = System.Drawing.Color.LightGreen
        Me.lblC7.Location = New System.Drawing.Point(3, 120)
        Me.lblC7.Name = "lblC7"
        Me.lblC7.Size = New System.Drawing.Size(20, 13)
        Me.lblC7.TabIndex = 14
        '
        'lblD7
        '
        Me.lblD7.AutoSize = True
        Me.lblD7.Location = New System.Drawing.Point(44, 120)
        Me.lblD7.Name = "lblD7"
        Me.lblD7.Size = New System.Drawing.Size(48, 13)
        Me.lblD7.TabIndex = 15
        Me.lblD7.Text = "Success"
        '
        'lblC8
        '
        Me.lblC8.BackColor = System.Drawing.Color.MediumPurple
        Me.lblC8.Location = New System.Drawing.Point(3, 160)
        Me.lblC8.Name = "lblC8"
        Me.lblC8.Size = New System.Drawing.Size(20, 13)
        Me.lblC8.TabIndex = 16
        '
        'lblD8
        '
        Me.lblD8.AutoSize = True
        Me.lblD8.Location = New System.Drawing.Point(44, 160)
        Me.lblD8.Name = "lblD8"
        Me.lblD8.Size = New System.Drawing.Size(88, 13)
        Me.lblD8.TabIndex = 18
        Me.lblD8.Text = "Zip File Detected"
        '
        'lblD9
        '
        Me.lblD9.AutoSize = True
        Me.lblD9.Location = New System.Drawing.Point(44, 180)
        Me.lblD9.Name = "lblD9"
        Me.lblD9.Size = New System.Drawing.Size(91, 13)
        Me.lblD9.TabIndex = 19
        Me.lblD9.Text = "Zip File Extracting"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(277, 159)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(10, 10)
        Me.btnClose.TabIndex = 2
        Me.btnClose.UseVisualStyleBackColor = True
        Me.btnClose.Visible = False
        '
        'pC
        '
        Me.pC.Controls.Add(Me.TableLayoutPanel2)
        Me.pC.Location = New System.Drawing.Point(3, 4)
        Me.pC.Name = "pC"
        Me.pC.Size = New System.Drawing.Size(293, 213)
        Me.pC.TabIndex = 3
        '
        'timerFade
        '
        Me.timerFade.Enabled = True
        '
        'dColors
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(301, 220)
        Me.Controls.Add(Me.pC)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dColors"
        Me.Opacity = 0.85R
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Colors"
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.pC.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblC6 As System.Windows.Forms.Label
    Friend WithEvents lblD6 As System.Windows.Forms.Label
    Friend WithEvents lblC3 As System.Windows.Forms.Label
    Friend WithEvents lblC1 As System.Windows.Forms.Label
    Friend WithEvents lblC4 As System.Windows.Forms.Label
    Friend WithEvents lblC2 As System.Windows.Forms.Label
    Friend WithEvents lblC5 As System.Windows.Forms.Label
    Friend WithEvents lblD1 As System.Windows.Forms.Label
    Friend WithEvents lblD4 As System.Windows.Forms.Label
    Friend WithEvents lblD2 As System.Windows.Forms.Label
    Friend WithEvents lblD5 As System.Windows.Forms.Label
    Friend WithEvents lblD3 As System.Windows.Forms.Label
    Friend WithEvents lblD7 As System.Windows.Forms.Label
    Friend WithEvents lblC7 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents ttLocs As System.Windows.Forms.ToolTip
    Friend WithEvents timerFocus As Timer
    Friend WithEvents pC As Panel
    Friend WithEvents timerFade As Timer
    Friend WithEvents lblC9 As Label
    Friend WithEvents lblC8 As Label
    Friend WithEvents lblD8 As Label
    Friend WithEvents lblD9 As Label
End Class
