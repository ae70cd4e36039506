''' <summary>
''' A message dialog with two modes chosen by netWork, which must be set before the form is shown.
''' With netWork off, clicking the close button or any label closes it. With netWork on, the close
''' button is hidden and the panel counts down from the minutes in lblTryMin, one second per timer
''' tick. The dialog closes itself when that count runs out.
''' </summary>
Public Class dMsgBox
    Public netWork As Boolean

    Private tnMaxSec As Integer
    Private tnValue As Integer = 0

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click, lblTitle.Click, _
        lblTryMin.Click, lblTry.Click, lblText.Click
        ' In countdown mode clicks do nothing, so only the timer can close the dialog.
        If Not netWork Then Me.Close()
    End Sub

    Private Sub dMsgBox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            If netWork Then
                Me.btnClose.Visible = False
                Me.pnlTry.Visible = True
                ' A non-numeric minutes label throws here; the handler reports it and stops the
                ' timer.
                Me.tnMaxSec = CInt(Me.lblTryMin.Text) * 60
                Me.TimerNetwork.Interval = 1000
                Me.TimerNetwork.Start()
            Else
                Me.btnClose.Visible = True
                Me.pnlTry.Visible = False
            End If
        Catch ms As Exception
            MessageBox.Show(ms.Message, "An Error Occured", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                            MessageBoxDefaultButton.Button1)
            Me.TimerNetwork.Enabled = False
        End Try
    End Sub

    Private Sub TimerNetwork_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerNetwork.Tick
        Try
            Dim min As String = Me.lblTryMin.Text
            Dim sec As String = Me.lblTrySec.Text

            ' A minute step happens only when tnValue is a multiple of 60, including the very
            ' first tick, and sets the seconds to "59"; every other tick steps the seconds.
            If Me.tnValue Mod 60 <> 0 Then
                If Me.lblTrySec.Text = "00" Then
                    sec = "59"
                Else
                    sec = CStr(CInt(Me.lblTrySec.Text) - 1)
                    ' Pads to two digits because the "00" checks compare text, not numbers.
                    If sec.Length = 1 Then sec = "0" & sec
                End If
            Else
                If Me.lblTryMin.Text = "00" Then
                    Me.TimerNetwork.Enabled = False
                    ' For "02", tnValue 0 gives 01:59, 60 gives 00:59, and 120 closes, about 120
                    ' seconds.
                    Me.Close()
                Else
                    min = CStr(CInt(Me.lblTryMin.Text) - 1)
                    If min.Length = 1 Then min = "0" & min
                    sec = "59"
                End If
            End If

            Me.lblTryMin.Text = min
            Me.lblTrySec.Text = sec
            Me.pnlTry.Refresh()
        Catch
        Finally
            ' Runs even when a tick fails, so the minute step stays every 60 ticks.
            tnValue += 1
        End Try
    End Sub

End Class
