''' <summary>
''' Shows a popup of colored labels whose tooltips name folders from the shared fldr values, and
''' closes it on any click on its labels, panel or button. Two timers share the fOut and fTime
''' fields: timerFade waits out a delay, then starts timerFocus, which changes the opacity. Moving
''' the mouse onto the form cancels the delay and fades it in. Leaving restarts the delay, after
''' which the form fades out and closes.
''' </summary>
Public Class dColors
    ''' <summary>
    ''' True makes timerFocus fade the form out and close it. Because it starts True, a form the
    ''' mouse never enters closes by itself after the delay.
    ''' </summary>
    Dim fOut As Boolean = True
    ''' <summary>
    ''' Counts timerFade ticks of the delay. It is reset on mouse enter and when the delay ends.
    ''' </summary>
    Dim fTime As Int16 = 0
    Private Sub dColors_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick, TableLayoutPanel2.MouseClick
        Me.Close()
    End Sub

    Private Sub lbl_Click(sender As Object, e As EventArgs) Handles lblC1.Click, lblC2.Click, lblC3.Click, lblC4.Click, lblC5.Click, lblC6.Click, lblC7.Click, lblD1.Click, lblD2.Click, lblD3.Click, lblD4.Click, lblD5.Click, lblD6.Click, lblD7.Click, btnClose.Click, lblC8.Click, lblC9.Click, lblD8.Click, lblD9.Click
        Me.Close()
    End Sub

    Private Sub dColors_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ttLocs.SetToolTip(lblD1, "Root Directory")
        ttLocs.SetToolTip(lblD2, fldrErrors & " Directory")
        ttLocs.SetToolTip(lblD3, fldrUploadedPrev & " Directory")
        ttLocs.SetToolTip(lblD4, fldrUploaded & " Directory")
        ttLocs.SetToolTip(lblD5, fldrUploaded & " Directory")
        ttLocs.SetToolTip(lblD6, fldrUploadErrors & " Directory")
        ttLocs.SetToolTip(lblD7, fldrUploaded & " Directory")

        ttLocs.SetToolTip(lblC1, "Root Directory")
        ttLocs.SetToolTip(lblC2, fldrErrors & " Directory")
        ttLocs.SetToolTip(lblC3, fldrUploadedPrev & " Directory")
        ttLocs.SetToolTip(lblC4, fldrUploaded & " Directory")
        ttLocs.SetToolTip(lblC5, fldrUploaded & " Directory")
        ttLocs.SetToolTip(lblC6, fldrUploadErrors & " Directory")
        ttLocs.SetToolTip(lblC7, fldrUploaded & " Directory")
        timerFade.Enabled = True
    End Sub

    Private Sub pC_MouseLeave(sender As Object, e As EventArgs) Handles pC.MouseLeave, MyBase.MouseLeave, TableLayoutPanel2.MouseLeave
        fOut = True
        ' Stopping timerFocus holds the current opacity during the delay instead of fading
        ' straight away.
        timerFocus.Stop()
        timerFade.Enabled = True
    End Sub

    Private Sub pC_MouseEnter(sender As Object, e As EventArgs) Handles pC.MouseEnter, MyBase.MouseEnter, TableLayoutPanel2.MouseEnter, lblC6.MouseEnter, lblD6.MouseEnter, lblC3.MouseEnter, lblC1.MouseEnter, lblC4.MouseEnter, lblC2.MouseEnter, lblC5.MouseEnter, lblD1.MouseEnter, lblD4.MouseEnter, lblD2.MouseEnter, lblD5.MouseEnter, lblD3.MouseEnter, lblD7.MouseEnter, lblC7.MouseEnter, btnClose.MouseEnter
        timerFade.Stop()
        fTime = 0
        fOut = False
        timerFocus.Enabled = True
    End Sub

    Private Sub timerFocus_Tick(sender As Object, e As EventArgs) Handles timerFocus.Tick
        Try
            If fOut Then
                ' At 0.01 per tick, a form at 0.85 takes about 85 ticks to reach 0 and close.
                If Me.Opacity > 0 Then Me.Opacity = Me.Opacity - 0.01 Else Me.Close()
            Else
                If Me.Opacity < 0.85 Then Me.Opacity = Me.Opacity + 0.12
            End If
        Catch
        End Try
    End Sub

    Private Sub timerFade_Tick(sender As Object, e As EventArgs) Handles timerFade.Tick
        Try
            ' After 80 ticks the delay ends and timerFocus takes over.
            If fTime < 80 Then
                fTime = fTime + 1
            Else
                Me.timerFocus.Enabled = True
                Me.timerFade.Stop()
                fTime = 0
            End If
        Catch
        End Try
    End Sub
End Class
