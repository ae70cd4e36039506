' Manages the options area of the main form. Most handlers keep related check boxes and radio
' buttons in step by setting Checked on each other, so one click can set off a chain: cbFreestate,
' rbFS/rbOther and cbVW_LatestAll all feed into each other. repRunning checks replication in the
' distribution database, sets the pbRep status picture and tells the pause option whether it may
' stay on. btnProc_Click creates views and procedures on connTo, and it asks ReplaceSPView first
' about any object that already exists. applySettings restores saved settings into the controls,
' and it relies on settingsApplied still being False so that cbFMail does not load watchers too
' early.
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.IO
Imports ADODB
Imports System.ComponentModel
Imports Microsoft.Win32
Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    Private Sub nudTimeout_ValueChanged(sender As System.Object, e As System.EventArgs) Handles nudTimeout.ValueChanged
        ' nudTimeout is in minutes and connTimeout is in seconds, so a value of 3 gives 180.
        ' repRunning uses connTimeout as its command timeout.
        connTimeout = CInt(nudTimeout.Value * 60)
    End Sub

    ''' <summary>
    ''' Returns True when there are no publisher rows, when the check throws, when the status is
    ''' neither 2 nor 6, or when a status 6 scan finds a matching session. With testUser, any
    ''' publisher row returns False without reading status. Callers use True to turn the pause
    ''' option off.
    ''' </summary>
    Public Function repRunning(Optional ByVal testUser As Boolean = False) As Boolean
        Dim repConn As New SqlConnection
        Dim repCommand As New SqlCommand
        Dim repRead As SqlDataReader = Nothing

        Try
            repConn.ConnectionString = connDistribution
            If repConn.State <> ConnectionState.Open Then repConn.Open()
            repCommand.CommandText = "sp_replmonitorhelppublisher"
            repCommand.Connection = repConn
            repCommand.CommandTimeout = connTimeout
            repRead = repCommand.ExecuteReader

            ' An empty result covers both cases in the message below. Clearing stCBRepl stops
            ' applySettings from running this check on the next start. Unchecking cbPause runs its
            ' handler, which stops tmPause.
            If Not repRead.Read Then
                'No Replication
                If My.Settings.stCBRepl Then
                    My.Settings.stCBRepl = False
                    My.Settings.Save()
                End If
                pbRep.Image = My.Resources.Res.okGrey
                If cbPause.Checked Then cbPause.Checked = False
                ' repChecked is False until the first call's Finally block runs, so the first
                ' check never shows a dialog.
                If repChecked Then
                    dMsgBox.netWork = False
                    dMsgBox.lblTitle.Text = "Replication Check Problem"
                    dMsgBox.lblText.Text = "No Replication Set Up" & vbNewLine & vbNewLine & "OR" & vbNewLine & vbNewLine & _
                    "The User is not mapped as a Member of the Replication Monitors in the System's Distribution Database"
                    If dMsgBox.Visible = False Then dMsgBox.ShowDialog()
                End If

                Return True
            Else
                'Replication Exists
                If testUser Then Exit Try
                Dim replicationState As Int16 = repRead.Item("status")
                ' The reader must be closed before the same command runs sp_who2 on this
                ' connection, because a SqlConnection allows only one open reader by default.
                repRead.Close()

                If replicationState = 2 Then
                    pbRep.Image = My.Resources.Res.ok
                    Return False

                ElseIf replicationState = 6 Then
                    ' Lists server sessions. A row counts as a match when its database equals
                    ' Sdatabasename and its program name contains "publication". It also counts
                    ' when its database is "distribution" and its program name contains the
                    ' database name. All comparisons ignore case, so with Sdatabasename "Sales", a
                    ' distribution row whose program name contains "sales" returns True.
                    repCommand.CommandText = "sp_who2"
                    repRead = repCommand.ExecuteReader
                    While repRead.Read
                        If repRead.Item("DBName").ToString.ToLower = Sdatabasename.ToLower Then
                            If repRead.Item("ProgramName").ToString.ToLower.Contains("publication") Then
                                pbRep.Image = My.Resources.Res.okNotOrange
                                Return True
                            End If

                        ElseIf repRead.Item("DBName").ToString.ToLower = "distribution" AndAlso repRead.Item("ProgramName").ToString.ToLower.Contains(Sdatabasename.ToLower) Then
                            pbRep.Image = My.Resources.Res.okNotOrange
                            Return True
                        End If
                    End While
                    pbRep.Image = My.Resources.Res.ok
                    Return False
                Else
                    ' Any status other than 2 or 6 is treated as running.
                    pbRep.Image = My.Resources.Res.okNotOrange
                    Return True
                End If
            End If
        Catch ex As Exception
            If repChecked Then
                ' Only the login-failure case gets a fixed message. Any other failure shows the
                ' raw exception text.
                If ex.Message.Contains("Login failed for user") Then
                    dMsgBox.lblTitle.Text = "Unable to check Replication"
                    dMsgBox.lblText.Text = "Login failed, the User does not have appropriate rights."
                Else
                    dMsgBox.lblTitle.Text = "Error while checking Replication"
                    dMsgBox.lblText.Text = ex.Message
                End If
                dMsgBox.netWork = False
                If dMsgBox.Visible = False Then dMsgBox.ShowDialog()
            End If
            pbRep.Image = My.Resources.Res.okNot
            Return True
        Finally
            ' Errors while closing are swallowed so they cannot replace the value already chosen
            ' for Return. repChecked is set on every path, including failures.
            Try
                If repRead IsNot Nothing AndAlso Not repRead.IsClosed Then repRead.Close()
                If Not repConn.State = ConnectionState.Closed Then repConn.Close()
            Catch
            End Try
            repChecked = True
        End Try
        ' Reached only through the testUser Exit Try.
        Return False
    End Function

    Private Sub btnArchive_Click(sender As Object, e As EventArgs) Handles btnArchive.Click
        ' The shared connToArchived and connTo are opened before the updater runs and closed in
        ' Finally whether it succeeds or throws. dsWTF and dsATF are emptied first so no tables
        ' from an earlier run remain.
        Try
            If connToArchived.State <> ConnectionState.Open Then connToArchived.Open()
            If connTo.State <> ConnectionState.Open Then connTo.Open()

            dsWTF.Tables.Clear() : dsATF.Tables.Clear()
            Dim objArchiveUpdater = New clsArchiveUpdater
            objArchiveUpdater.updateArchive()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Archive Problem")
        Finally
            If connToArchived.State = ConnectionState.Open Then connToArchived.Close()
            If connTo.State = ConnectionState.Open Then connTo.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Checking sets rbFS, whose handler sets cbFreestate again with no further event. Unchecking
    ''' sets rbOther, whose handler clears and hides the three procedure boxes.
    ''' </summary>
    Private Sub cbFreestate_CheckedChanged(sender As Object, e As EventArgs) Handles cbFreestate.CheckedChanged
        If cbFreestate.Checked Then
            rbFS.Checked = True
            cbFMail.Enabled = True
            cbEO.Enabled = True
            cbPause.Enabled = True
            pbFS.Visible = True
        Else
            pbFS.Visible = False
            rbOther.Checked = True
            cbFMail.Checked = False
            cbFMail.Enabled = False
            cbEO.Enabled = False
            cbEO.Checked = False
            ' Clearing cbPause also runs its handler, which stops tmPause and greys pbRep.
            cbPause.Checked = False
            cbPause.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' For each checked box, the create script goes into the one reused command, and it runs only
    ''' if ReplaceSPView returns True. That happens when the object is absent or the user agreed to
    ''' drop it. ReplaceSPView uses its own command, so the script text set just before the call is
    ''' still in place afterwards. The first exception skips every remaining object.
    ''' </summary>
    Private Sub btnProc_Click(sender As Object, e As EventArgs) Handles btnProc.Click
        Try
            Dim procedureCommand = New SqlCommand
            procedureCommand.CommandType = CommandType.Text
            procedureCommand.Connection = connTo

            If connTo.State <> ConnectionState.Open Then connTo.Open()

            If cbSP_TNames.Checked Then
                procedureCommand.CommandText = spLIA_TableNames(True)
                If ReplaceSPView(False, "spLIA_TableNames") Then procedureCommand.ExecuteNonQuery()
            End If

            If cbSP_TColumns.Checked Then
                procedureCommand.CommandText = spLIA_TableColumns(True)
                If ReplaceSPView(False, "spLIA_TableColumns") Then procedureCommand.ExecuteNonQuery()
            End If

            If cbVW_TsColumns.Checked Then
                procedureCommand.CommandText = vwLIA_TablesColumns(True)
                If ReplaceSPView(True, "vwLIA_TablesColumns") Then procedureCommand.ExecuteNonQuery()
            End If

            If cbVW_NotLatest.Checked Then
                procedureCommand.CommandText = vwLIA_NotLatestImportAll_NotFS(True)
                ' The object name comes from the sqlLIA field, not from a literal.
                If ReplaceSPView(True, sqlLIA) Then procedureCommand.ExecuteNonQuery()
            End If

            ' With rbFS, the all-years view is built from vw_LatestImportAllYears and the three
            ' procedures are offered. Otherwise, the _NotFS script is created under the same view
            ' name. The NoDetail view is attempted unconditionally in this branch, but only after
            ' the main view was created in the other branch.
            If rbFS.Checked Then
                If cbVW_LatestAll.Checked Then
                    procedureCommand.CommandText = vw_LatestImportAllYears(True)
                    If ReplaceSPView(True, "vw_LatestImportAllYears") Then procedureCommand.ExecuteNonQuery()
                    procedureCommand.CommandText = vw_LatestImportNoDetail()
                    If ReplaceSPView(True, "vw_LatestImportAllYears_NoDetail") Then procedureCommand.ExecuteNonQuery()
                End If

                If cbSP_LatestMarkC.Checked Then
                    procedureCommand.CommandText = sp_LatestMarkCount()
                    If ReplaceSPView(False, "sp_LatestMarkCount") Then procedureCommand.ExecuteNonQuery()
                End If

                If cbSP_LatestAtt.Checked Then
                    procedureCommand.CommandText = sp_LatestAttendance()
                    If ReplaceSPView(False, "sp_LatestAttendance") Then procedureCommand.ExecuteNonQuery()
                End If

                If cbSP_LatestAttC.Checked Then
                    procedureCommand.CommandText = sp_LatestAttendanceCount()
                    If ReplaceSPView(False, "sp_LatestAttendanceCount") Then procedureCommand.ExecuteNonQuery()
                End If

            ElseIf cbVW_LatestAll.Checked Then
                procedureCommand.CommandText = vw_LatestImportAllYears_NotFS(True)
                If ReplaceSPView(True, "vw_LatestImportAllYears") Then
                    procedureCommand.ExecuteNonQuery()

                    procedureCommand.CommandText = vw_LatestImportNoDetail()
                    If ReplaceSPView(True, "vw_LatestImportAllYears_NoDetail") Then procedureCommand.ExecuteNonQuery()
                End If
            End If
            ' Shown after any run that does not throw, even if every drop was declined.
            MessageBox.Show("Completed", "Done", MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error While Creating Procedures!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If connTo.State = ConnectionState.Open Then connTo.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, so switching fires it twice. It reads rbFS.Checked
    ''' rather than the sender, so both runs do the same thing. Setting cbFreestate runs that box's
    ''' handler, which sets rbFS again with no change.
    ''' </summary>
    Private Sub rb_CheckedChanged(sender As Object, e As EventArgs) Handles rbOther.CheckedChanged, rbFS.CheckedChanged
        If rbFS.Checked Then
            cbFreestate.Checked = True
            ' The three procedure boxes are checked and enabled only when cbVW_LatestAll is on.
            ' They become visible either way.
            If cbVW_LatestAll.Checked Then
                cbSP_LatestAttC.Checked = True
                cbSP_LatestAtt.Checked = True
                cbSP_LatestMarkC.Checked = True

                cbSP_LatestMarkC.Enabled = True
                cbSP_LatestAtt.Enabled = True
                cbSP_LatestAttC.Enabled = True
            End If
            cbSP_LatestMarkC.Visible = True
            cbSP_LatestAtt.Visible = True
            cbSP_LatestAttC.Visible = True
        Else
            cbFreestate.Checked = False
            cbSP_LatestAtt.Checked = False
            cbSP_LatestMarkC.Checked = False
            cbSP_LatestAttC.Checked = False
            cbSP_LatestMarkC.Visible = False
            cbSP_LatestAtt.Visible = False
            cbSP_LatestAttC.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the caller may run its create script: the object is absent, or it existed
    ''' and the user chose to drop it. Returns False on refusal or error.
    ''' </summary>
    Private Function ReplaceSPView(sqlView As Boolean, vsp As String) As Boolean
        Dim checkCmd = New SqlCommand
        Dim SPView As String = If(sqlView = True, "View", "Procedure")

        Try
            checkCmd.Connection = connTo
            checkCmd.CommandType = CommandType.Text
            If sqlView Then
                checkCmd.CommandText = "select * FROM sys.views where name = @name"
            Else
                checkCmd.CommandText = "select * FROM sys.procedures where name = @name"
            End If
            checkCmd.Parameters.AddWithValue("@name", If(vsp, ""))

            If connTo.State <> ConnectionState.Open Then connTo.Open()
            ' ExecuteScalar returns the first column of the first row, which is the name. With no
            ' row it returns Nothing, which VB's string comparison treats as equal to "", so no
            ' prompt appears and the method returns True.
            If checkCmd.ExecuteScalar <> "" Then
                If MessageBox.Show(vsp & " already exists, recreate it?", "Drop it", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    ' The name is bracket-quoted with each "]" doubled, so a]b becomes [a]]b].
                    checkCmd.CommandText = "DROP " & SPView & " [" & vsp.Replace("]", "]]") & "]"
                    checkCmd.ExecuteNonQuery()
                    Return True
                Else
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            ' Any failure, including a failed drop, returns False so the caller skips its create.
            MessageBox.Show(ex.Message, "Unable to Check " & SPView & ": " & vsp, MessageBoxButtons.OK)
            Return False
        End Try

    End Function

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        btnExit_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Checking asks repRunning(True). On True, the box is unchecked again, which re-enters this
    ''' handler, stops tmPause and greys pbRep. Checking never starts tmPause here.
    ''' </summary>
    Private Sub cbPause_CheckedChanged(sender As Object, e As EventArgs) Handles cbPause.CheckedChanged
        If cbPause.Checked = False Then
            tmPause.Stop()
            pbRep.Image = My.Resources.Res.okGrey
        Else
            If repRunning(True) Then cbPause.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' One handler serves the five per-tab clear buttons and btnClearAll. Buttons are told apart by
    ''' ToString, which for a button includes its Text. Nothing happens when the selected tab's
    ''' label already reads "None", even for Clear All.
    ''' </summary>
    Private Sub btnsC_Click(sender As System.Object, e As System.EventArgs) Handles btnC1.Click, btnC2.Click, btnC3.Click, btnC4.Click, btnC5.Click, btnClearAll.Click
        If lstDirs(tcDirs.SelectedIndex).Text.ToLower <> "none" Then
            ' With neither timer running, labels are cleared at once. Otherwise the user must
            ' confirm stopping all watcher work first.
            If tmUpdate.Enabled = False And tmUpload.Enabled = False Then
                If sender.ToString <> btnClearAll.ToString Then
                    lstDirs(tcDirs.SelectedIndex).Text = "None"
                    tcDirs.SelectedTab.ImageIndex = 0

                ElseIf tcDirs.TabCount = lstDirs.Count Then
                    For i = 0 To tcDirs.TabCount - 1
                        lstDirs(i).Text = "None"
                        tcDirs.SelectTab(i)
                        tcDirs.SelectedTab.ImageIndex = 0
                    Next
                    tcDirs.SelectTab(0)
                End If
            Else
                If MessageBox.Show("WARNING: This action will stop the watcher along with all it's active processes.", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    killIT()
                    KillUpload(False)
                    ' Both move lists are reset to one-element arrays.
                    toMoveS = New String(0) {}
                    toMoveD = New String(0) {}
                    If sender.ToString <> btnClearAll.ToString Then
                        ' Tab i uses image index i+1, as applySettings assigns it, and 0 means no
                        ' directory. So clearing tab 2 (index 1) removes lvDest items with image
                        ' 2. Clear All leaves lvDest untouched.
                        remDestItems(tcDirs.SelectedIndex + 1)
                        lstDirs(tcDirs.SelectedIndex).Text = "None"
                        tcDirs.SelectedTab.ImageIndex = 0

                    ElseIf tcDirs.TabCount = lstDirs.Count Then
                        For i = 0 To tcDirs.TabCount - 1
                            lstDirs(i).Text = "None"
                            tcDirs.SelectTab(i)
                            tcDirs.SelectedTab.ImageIndex = 0
                        Next
                        tcDirs.SelectTab(0)
                    End If
                    colorize(False)

                    ' Output is written only when uploads are listed. started is reset afterwards
                    ' either way.
                    If lvUploaded.Items.Count > 0 Then PrintWatcher(True, True, started, "", "%", "%", 0)
                    started = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the destination items tagged with one tab's image index, then shows the remaining
    ''' count in lblDest.
    ''' </summary>
    Private Sub remDestItems(theIndex As Int16)
        For Each item As ListViewItem In lvDest.Items
            If item.ImageIndex = theIndex Then
                item.Remove()
            End If
        Next
        lblDest.Text = lvDest.Items.Count
    End Sub

    ''' <summary>
    ''' A label holding a path is styled as a link on hover. Labels reading "None" are left
    ''' unchanged by these handlers.
    ''' </summary>
    Private Sub lblDir_MouseEnter(sender As System.Object, e As System.EventArgs) Handles lblDir1.MouseEnter, lblDir2.MouseEnter, lblDir3.MouseEnter, lblDir4.MouseEnter, lblDir5.MouseEnter
        Dim lbl As Label = CType(sender, Label)
        If lbl.Text.ToLower <> "none" Then
            Try
                lbl.ForeColor = Color.Blue
                lbl.Font = lnkFontEnter
                lbl.Cursor = Cursors.Hand
            Catch
            End Try
        End If
    End Sub

    Private Sub lblDir_MouseLeave(sender As System.Object, e As System.EventArgs) Handles lblDir1.MouseLeave, lblDir2.MouseLeave, lblDir3.MouseLeave, lblDir4.MouseLeave, lblDir5.MouseLeave
        Dim lbl As Label = CType(sender, Label)
        If lbl.Text.ToLower <> "none" Then
            Try
                lbl.ForeColor = Color.Black
                lbl.Font = lnkFontLeave
                lbl.Cursor = Cursors.Arrow
            Catch
            End Try
        End If
    End Sub

    Private Sub lblDir_Click(sender As System.Object, e As System.EventArgs) Handles lblDir1.Click, lblDir2.Click, lblDir3.Click, lblDir4.Click, lblDir5.Click
        Dim lbl As Label = CType(sender, Label)
        If lbl.Text.ToLower <> "none" Then
            Try
                ' Trailing backslashes are trimmed before Explorer opens the folder, so "C:\Data\"
                ' becomes "C:\Data". Failures are ignored.
                System.Diagnostics.Process.Start("explorer.exe", lbl.Text.TrimEnd("\"c))
            Catch
            End Try
        End If
    End Sub

    Private Sub lblDir_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblDir1.MouseDown, lblDir2.MouseDown, lblDir3.MouseDown, lblDir4.MouseDown, lblDir5.MouseDown
        Dim lbl As Label = CType(sender, Label)
        ' The pressed colour lasts until MouseUp sets the hover blue again.
        If lbl.Text.ToLower <> "none" Then lbl.ForeColor = Color.OrangeRed
    End Sub

    Private Sub lblDir_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblDir1.MouseUp, lblDir2.MouseUp, lblDir3.MouseUp, lblDir4.MouseUp, lblDir5.MouseUp
        Dim lbl As Label = CType(sender, Label)
        If lbl.Text.ToLower <> "none" Then lbl.ForeColor = Color.Blue
    End Sub

    Public Sub applySettings()
        Try
            ' The saved period is restored only when the year is not "1901" and the month is not
            ' 13. The month is used directly as the ddbMonth index, and only once a matching year
            ' is found.
            If My.Settings.stYear <> "1901" And My.Settings.stMonth <> 13 Then
                For i = 0 To ddbYear.Items.Count - 1
                    If ddbYear.Items(i).ToString = My.Settings.stYear Then
                        ddbYear.SelectedIndex = i
                        ddbMonth.SelectedIndex = My.Settings.stMonth
                        Exit For
                    End If
                Next
            End If

            If Login.pArchived.Enabled Then
                cbArc.Enabled = True
                ' Only the exact pair "1901" and 13 forces cbArc on. Otherwise, the saved archive
                ' choice is used.
                If My.Settings.stYear = "1901" And My.Settings.stMonth = 13 Then
                    cbArc.Checked = True
                Else
                    cbArc.Checked = My.Settings.stCBArch
                End If
                gbArch.Enabled = True
                gbArchiveData.Enabled = True
            Else
                cbArc.Checked = False
            End If

            ' The renaming, pause, mail and other options are enabled only for the server names
            ' and address prefix listed here. Any other server clears them and falls back to
            ' rbOther.
            If Login.txtServerName.Text.ToLower = "dbserver1.example" Or Login.txtServerName.Text.ToLower = "dbserver2.example" Or Login.txtServerName.Text.Contains("10.225.96") Then
                cbRen.Enabled = True
                cbRen.Checked = My.Settings.stCBDBRen

                ' The pause box is restored only when replication was saved as on. It ends up
                ' checked when repRunning(True) returns False.
                If My.Settings.stCBRepl Then cbPause.Checked = Not repRunning(True)
                cbFMail.Enabled = True
                cbFMail.Checked = My.Settings.stCBFMail
                ' On the first run, settingsApplied is still False, so setting cbFMail from the
                ' settings loads nothing. Turning it off, setting the flag and turning it back on
                ' makes cbFMail's handler call loadWatchers, whose result decides the final state.
                If cbFMail.Checked = True Then
                    cbFMail.Checked = False
                    settingsApplied = True
                    cbFMail.Checked = True
                End If
                cbEO.Enabled = True
                cbEO.Checked = My.Settings.stCBEO
            Else
                cbFreestate.Checked = False
                cbRen.Checked = False
                cbPause.Checked = False
                cbPause.Enabled = False
                cbFMail.Checked = False
                cbEO.Checked = False

                rbFS.Checked = False
                If pbFS.Visible Then
                    pbFS.Visible = False
                End If
                rbOther.Checked = True
            End If

            cbUpload.Checked = My.Settings.stCBUpload
            cbOver.Checked = My.Settings.stCBOver
            cbOld.Checked = My.Settings.stCBOlder
            nudUploads.Value = My.Settings.stSimUpload
            nudTimeout.Value = My.Settings.stTimeOut
            cbFix.Checked = My.Settings.stCBFixAdd
            cbRep.Checked = My.Settings.stCBCompact

            ' Directories are applied from 5 down to 1 so that the lowest existing tab ends up
            ' selected. A saved path that no longer exists leaves its tab unchanged.
            If Directory.Exists(My.Settings.stDir5) Then
                lblDir5.Text = My.Settings.stDir5
                tcDirs.SelectedIndex = 4
                tcDirs.SelectedTab.ImageIndex = 5
            End If

            If Directory.Exists(My.Settings.stDir4) Then
                lblDir4.Text = My.Settings.stDir4
                tcDirs.SelectedIndex = 3
                tcDirs.SelectedTab.ImageIndex = 4
            End If

            If Directory.Exists(My.Settings.stDir3) Then
                lblDir3.Text = My.Settings.stDir3
                tcDirs.SelectedIndex = 2
                tcDirs.SelectedTab.ImageIndex = 3
            End If

            If Directory.Exists(My.Settings.stDir2) Then
                lblDir2.Text = My.Settings.stDir2
                tcDirs.SelectedIndex = 1
                tcDirs.SelectedTab.ImageIndex = 2
            End If

            If Directory.Exists(My.Settings.stDir1) Then
                lblDir1.Text = My.Settings.stDir1
                tcDirs.SelectedIndex = 0
                tcDirs.SelectedTab.ImageIndex = 1
            End If

            If settingsApplied = False Then settingsApplied = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Applying Settings", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub cbOld_CheckedChanged(sender As Object, e As EventArgs) Handles cbOld.CheckedChanged
        ' Checking cbOld clears cbArc. Unchecking it leaves cbArc as it is.
        If cbOld.Checked = True AndAlso cbArc.Checked = True Then
            cbArc.Checked = False
        End If
    End Sub

    Private Sub cbVW_LatestAll_CheckedChanged(sender As Object, e As EventArgs) Handles cbVW_LatestAll.CheckedChanged
        ' The three procedure boxes are auto-checked only with cbFreestate on, but are enabled
        ' either way.
        If cbVW_LatestAll.Checked Then
            If cbFreestate.Checked Then
                cbSP_LatestMarkC.Checked = True
                cbSP_LatestAtt.Checked = True
                cbSP_LatestAttC.Checked = True
            End If
            cbSP_LatestMarkC.Enabled = True
            cbSP_LatestAtt.Enabled = True
            cbSP_LatestAttC.Enabled = True
        Else
            cbSP_LatestMarkC.Checked = False
            cbSP_LatestAtt.Checked = False
            cbSP_LatestAttC.Checked = False
            cbSP_LatestMarkC.Enabled = False
            cbSP_LatestAtt.Enabled = False
            cbSP_LatestAttC.Enabled = False
        End If
    End Sub

    Private Sub cbFMail_CheckedChanged(sender As Object, e As EventArgs) Handles cbFMail.CheckedChanged
        ' Before settingsApplied is set, checking the box loads nothing. Afterwards, a False
        ' result from loadWatchers unchecks it, which re-enters this handler and does nothing
        ' more.
        If cbFMail.Checked And settingsApplied Then cbFMail.Checked = loadWatchers()
    End Sub

    Private Sub cbEO_CheckedChanged(sender As Object, e As EventArgs) Handles cbEO.CheckedChanged
        ' Looks the program up only while ErrorsOmissionsPath is empty. Once a path is found it is
        ' kept, and later checks skip the lookup.
        Try
            If cbEO.Checked Then
                If ErrorsOmissionsPath = "" Then
                    Dim key As RegistryKey
                    key = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall", False)
                    If Not key Is Nothing Then

                        Dim subkeyName As String
                        For Each subkeyName In key.GetSubKeyNames()
                            ' Matches the uninstall entry by its exact display name.
                            If key.OpenSubKey(subkeyName).GetValue("DisplayName") = "ErrorsOmissionsSubmissions" Then
                                Dim displayVersion As String = key.OpenSubKey(subkeyName).GetValue("DisplayVersion")
                                ' Dots are removed from the version before comparing: "2.0.4"
                                ' gives 204 and passes, while "2.0.3" gives 203 and leaves the
                                ' loop, leading to the message below.
                                Dim version = CInt(Replace(displayVersion, ".", ""))
                                If version < 204 Then
                                    Exit For
                                End If
                                ' The 32-bit Program Files folder is tried before the plain one.
                                If Directory.Exists("C:\Program Files (x86)\EMIS\ErrorsOmissions") Then
                                    ErrorsOmissionsPath = "C:\Program Files (x86)\EMIS\ErrorsOmissions\ErrorsAndOmissions.exe"
                                    Return
                                ElseIf Directory.Exists("C:\Program Files\EMIS\ErrorsOmissions") Then
                                    ErrorsOmissionsPath = "C:\Program Files\EMIS\ErrorsOmissions\ErrorsAndOmissions.exe"
                                    Return
                                Else
                                    MessageBox.Show("Unable to find the Errors and Omissions Program", "Errors and Omissions Missing", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                                    cbEO.Checked = False
                                    Return
                                End If
                            End If
                        Next
                        ' Also reached when no entry matched at all.
                        If ErrorsOmissionsPath = "" Then
                            MessageBox.Show("The Errors and Omissions Program v2.0.4 or greater is required for this feature.", "Errors and Submissions", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                            cbEO.Checked = False
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a missing or non-numeric version, unchecks the box.
            MessageBox.Show(ex.Message, "Errors and Omissions Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            cbEO.Checked = False
        End Try
    End Sub

    Private Sub cbDelData_CheckedChanged(sender As Object, e As EventArgs) Handles cbArchDelData.CheckedChanged
        ' Only checking prompts, and the default button is No. Unchecking runs silently.
        If cbArchDelData.Checked Then
            Dim result As DialogResult = MessageBox.Show("This will delete the old data in your Warehouse without Archiving!" & vbNewLine & vbNewLine & _
                                         "Are your sure you want to disable Archiving?", "WARNING", MessageBoxButtons.YesNo, _
                                         MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)

            ' Setting True again raises no event; setting False re-enters with the box unchecked,
            ' so there is no second prompt.
            If result = DialogResult.Yes Then
                cbArchDelData.Checked = True
            Else
                cbArchDelData.Checked = False
            End If
        End If
    End Sub

End Class
