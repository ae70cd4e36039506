''' <summary>
''' Print Logs dialog: picks the watcher log, the import log or the import errors with their
''' filters and prints the report through modWatcher. "%" in EMIS or year and month 0 mean all.
''' </summary>
Public Class dSelection

    Private Sub rbWatcher_CheckedChanged(sender As Object, e As EventArgs) Handles rbWatcher.CheckedChanged
        ' Successful uploads are a filter of the watcher log only.
        cbSuccess.Enabled = rbWatcher.Checked
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Dim pStart As String = dtpStart.Value.ToString("yyyy-MM-dd HH:mm:ss")
        Dim pEnd As String = dtpEnd.Value.ToString("yyyy-MM-dd HH:mm:ss")
        Dim eMs As String = If(txtEMIS.Text.Trim = "", "%", txtEMIS.Text.Trim)
        Dim iY As String = If(txtYear.Text.Trim = "", "%", txtYear.Text.Trim)
        If rbWatcher.Checked Then
            PrintWatcher(cbOwn.Checked, cbSuccess.Checked, pStart, pEnd, eMs, iY, CShort(nudMonth.Value))
        Else
            PrintLogError(cbOwn.Checked, rbErrors.Checked, pStart, pEnd, eMs, iY, CShort(nudMonth.Value))
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub dSelection_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        dtpStart.Value = Today
        dtpEnd.Value = Today.AddDays(1).AddSeconds(-1)
    End Sub
End Class
