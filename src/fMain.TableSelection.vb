' Part of the main form: it declares the form's controls, overrides the window class style, and
' manages the lstTables checklist. Checking the first entry checks every entry and sets the form's
' TableSelected field. A helper reports through a ByRef argument whether any entry is checked.
Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    Private WithEvents cbOld As System.Windows.Forms.CheckBox
    Public WithEvents lvSource As System.Windows.Forms.ListView
    Private WithEvents btnExit As System.Windows.Forms.Button
    Public WithEvents lblSimUpl As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents cbPause As System.Windows.Forms.CheckBox
    Public WithEvents lvDest As System.Windows.Forms.ListView
    Public WithEvents lblDir1 As System.Windows.Forms.Label
    Public WithEvents lblDir2 As System.Windows.Forms.Label
    Public WithEvents lblDir3 As System.Windows.Forms.Label
    Public WithEvents lblDir4 As System.Windows.Forms.Label
    Public WithEvents lblDir5 As System.Windows.Forms.Label
    Public WithEvents fsw1 As System.IO.FileSystemWatcher
    Public WithEvents fsw2 As System.IO.FileSystemWatcher
    Public WithEvents fsw3 As System.IO.FileSystemWatcher
    Public WithEvents fsw4 As System.IO.FileSystemWatcher
    Public WithEvents fsw5 As System.IO.FileSystemWatcher
    Private WithEvents btnC1 As System.Windows.Forms.Button
    Private WithEvents btnC2 As System.Windows.Forms.Button
    Private WithEvents btnC3 As System.Windows.Forms.Button
    Private WithEvents btnC4 As System.Windows.Forms.Button
    Private WithEvents btnC5 As System.Windows.Forms.Button
    Public WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents cbFMail As System.Windows.Forms.CheckBox
    Private WithEvents cbEO As System.Windows.Forms.CheckBox
    Private WithEvents btnClearAll As System.Windows.Forms.Button

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams

            cp = MyBase.CreateParams
            ' The value is assigned rather than combined with the base value, so it replaces any
            ' class style bits the base form set.
            cp.ClassStyle = &H208
            Return cp
        End Get
    End Property

    Private Sub lstTables_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        ' Only a checked first entry has an effect; unchecking it leaves the other entries as they
        ' are. Index 0 is read before any count check, so the list must hold at least one item.
        If lstTables.GetItemCheckState(0) = CheckState.Checked Then
            ' i starts at 0, so the first entry is set again along with the rest.
            While i < lstTables.Items.Count
                lstTables.SetItemChecked(i, True)
                TableSelected = True
                i += 1
            End While
        End If
    End Sub

    ''' <summary>
    ''' Sets the argument to True at the first checked item and otherwise leaves it unchanged, so a
    ''' caller must reset it beforehand to detect that nothing is selected. For items unchecked,
    ''' checked, checked, cnt goes from 0 to 1, the match sets True, and cnt jumps to 3, which ends
    ''' the loop.
    ''' </summary>
    Private Sub CheckTableSelection(ByRef tableselected As Object)
        Dim cnt As Integer = 0
        While cnt < lstTables.Items.Count
            If lstTables.GetItemChecked(cnt) Then
                tableselected = True
                cnt = lstTables.Items.Count
            Else
                cnt += 1
            End If

        End While

    End Sub

    Private Sub fMain_GotFocus(sender As System.Object, e As System.EventArgs) Handles Me.GotFocus
    End Sub

End Class
