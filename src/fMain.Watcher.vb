' Finds Access databases (.mdb) and zip archives in up to five configured directories, queues them
' in lvSource and pushes them through recompile, unzip and upload worker threads. Files reach
' lvSource from two places: a full scan in getFiles, and the FileSystemWatcher handlers that call
' fswChanges. tmUpdate starts clsWatcher and clsExtractor threads for source items, and tmUpload
' starts clsUploader threads for items in lvDest, gated by tmPause while replication is busy.
' MoveListItem and MoveDListItem marshal their calls onto the UI thread and move items from
' lvSource to lvDest or lvUploaded. An item's BackColor holds its state, and its ImageIndex holds
' the 1-based directory slot that lstDirs(ImageIndex - 1) turns back into a folder.
Imports System.IO
Imports System.Threading
Imports System.Text.RegularExpressions
Imports CaltaTra.dgvExtensions

Partial Public Class fMain

    ''' <summary>
    ''' Switches the watcher tab between its stopped look (reddish, button reads Start) and its
    ''' running look (green, button reads Stop). The button's hover and press colours preview the
    ''' state a click would switch to.
    ''' </summary>
    Private Sub colorize(ByVal starting As Boolean)
        If starting = False Then
            btnStartDir.Text = "&Start"
            tpAuto.BackColor = Color.RosyBrown
            btnStartDir.FlatAppearance.MouseDownBackColor = Color.Chartreuse
            btnStartDir.FlatAppearance.MouseOverBackColor = Color.LimeGreen
            btnStartDir.BackColor = Color.IndianRed
            brnBrowseDir.BackColor = Color.IndianRed
        Else
            btnStartDir.Text = "&Stop"
            tpAuto.BackColor = Color.DarkSeaGreen
            btnStartDir.FlatAppearance.MouseDownBackColor = Color.Red
            btnStartDir.FlatAppearance.MouseOverBackColor = Color.Firebrick
            btnStartDir.BackColor = Color.ForestGreen
            brnBrowseDir.BackColor = Color.ForestGreen
        End If
    End Sub
    ''' <summary>
    ''' Scans directory slots for new files and adds them to lvSource. Called with oneDir False and
    ''' ti 0, it rescans every slot. The scan is skipped entirely while the error dialog is showing.
    ''' </summary>
    Private Sub getFiles(ByVal oneDir As Boolean, Optional ByVal ti As Integer = 0)
        Try
            ' By default the loop runs to the last slot. With oneDir the upper bound is pulled
            ' down to ti, so only that slot is scanned. Example: oneDir True and ti 2 scans slot 2
            ' only, and its files get image index 3.
            Dim lstNo As Integer = lstDirs.Count - 1
            If dMsgBox.Visible = False Then    ' checks for either file system watcher errors OR network failure
                If oneDir = True Then
                    lstNo = ti
                End If
                For ti = ti To lstNo   ' one dir or all of them
                    ' A slot whose text is "none" in any case, or is empty, is unused and skipped.
                    If lstDirs.Item(ti).Text.ToLower <> "none" And lstDirs.Item(ti).Text <> "" Then
                        ' Zips are queued in MediumPurple, the colour TimerUpdate_Tick uses to
                        ' send an item to extraction. A zip already in lvSource or lvUploaded is
                        ' not queued again. FindItemWithText matches the first item whose text
                        ' begins with the given string.
                        For Each fileName In Directory.GetFiles(lstDirs.Item(ti).Text, "*.zip", SearchOption.TopDirectoryOnly)
                            Dim fileNameDB As String = Path.GetFileName(fileName)
                            If lvSource.FindItemWithText(fileNameDB) Is Nothing AndAlso lvUploaded.FindItemWithText(fileNameDB) Is Nothing Then
                                lvSource.Items.Add(fileNameDB, ti + 1).BackColor = Color.MediumPurple
                            End If
                        Next
                        ' Databases whose full path contains "_Temp" are left out. A database
                        ' already waiting in lvSource or lvDest is not added twice, and these
                        ' items keep the list's default colour.
                        For Each fileName In Directory.GetFiles(lstDirs.Item(ti).Text, "*.mdb", SearchOption.TopDirectoryOnly)
                            If Not fileName.Contains("_Temp") Then
                                Dim fileNameDB As String = Path.GetFileName(fileName)
                                If lvSource.FindItemWithText(fileNameDB) Is Nothing And lvDest.FindItemWithText(fileNameDB) Is Nothing Then
                                    lvSource.Items.Add(fileNameDB, ti + 1)
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            ' The count label is refreshed even when the scan was skipped because the dialog was
            ' visible.
            lblSource.Text = lvSource.Items.Count
        Catch ex As Exception
            ' Any failure, such as a slot pointing at a missing folder, ends the scan at that
            ' point and is shown to the user. Items added before the failure stay queued.
            MessageBox.Show(ex.Message, "An Error Occured!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub
    ''' <summary>
    ''' Warns when the configured directory paths do not contain the selected month or year text
    ''' (case-insensitive). Returns True to let the watcher start, either when the text is found or
    ''' when the user confirms anyway.
    ''' </summary>
    Private Function DirMonth() As Boolean
        Dim tMon As String = ""
        Try
            For Each mDir In lstDirs
                ' Once tMon reaches "Month & Year" there is nothing left to learn, so the
                ' remaining directories are skipped.
                If mDir.Text.ToLower <> "none" And tMon <> "Month & Year" And mDir.Text <> "" Then
                    ' tMon climbs from "" to "Month" or "Year", then to "Month & Year". Example:
                    ' one path lacks the month and a later path lacks the year; tMon goes "" to
                    ' "Month" to "Month & Year", and the prompt names both.
                    If mDir.Text.ToLower.Contains(ddbMonth.SelectedItem.ToString.ToLower) = False Then
                        If tMon = "" Then
                            tMon = "Month"
                        ElseIf tMon = "Year" Then
                            tMon = "Month & Year"
                        End If
                    End If
                    If mDir.Text.ToLower.Contains(ddbYear.SelectedItem.ToString.ToLower) = False Then
                        If tMon = "" Then
                            tMon = "Year"
                        ElseIf tMon = "Month" Then
                            tMon = "Month & Year"
                        End If
                    End If
                End If
            Next
            ' Returns True without asking only when every used path contains both texts.
            If tMon = "" Then
                Return True
            Else
                If MessageBox.Show("The " & tMon & " is not in the directory paths." & vbCrLf & vbCrLf & _
                            "If the chosen Directories and selected " & tMon & " is correct: " & vbCrLf & _
                            "Please click YES to Start the Watcher." & vbCrLf & _
                            "Otherwise click NO to Cancel", "Are the Directories, " & tMon & " Correct?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            ' Any exception, such as no month or year being selected so that SelectedItem is
            ' Nothing, counts as not confirmed.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The five watcher handlers differ only in the number they pass. Watcher n is therefore tied
    ''' to lstDirs(n - 1), and the items it adds get image index n.
    ''' </summary>
    Private Sub fsw1_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fsw1.Changed
        fswChanges(e.Name, 1)
    End Sub
    Private Sub fsw2_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fsw2.Changed
        fswChanges(e.Name, 2)
    End Sub
    Private Sub fsw3_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fsw3.Changed
        fswChanges(e.Name, 3)
    End Sub
    Private Sub fsw4_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fsw4.Changed
        fswChanges(e.Name, 4)
    End Sub
    Private Sub fsw5_Changed(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs) Handles fsw5.Changed
        fswChanges(e.Name, 5)
    End Sub
    ''' <summary>
    ''' Queues a single changed file reported by a watcher, applying the same duplicate rules as
    ''' getFiles but to one name. Names containing "_Temp" are ignored.
    ''' </summary>
    Private Sub fswChanges(ByVal nm As String, ByVal iIndx As Int16)
        If nm.Contains("_Temp") = False Then
            ' The pattern matches ".mdb" or ".zip" anywhere in the name, not only at its end,
            ' ignoring case.
            If Regex.IsMatch(nm, "\.mdb|\.zip", RegexOptions.IgnoreCase) Then
                If lvSource.FindItemWithText(nm) Is Nothing Then
                    ' Databases are checked against the destination queue, and anything else that
                    ' matched is treated as a zip, skipped if already uploaded.
                    If Regex.IsMatch(nm, "\.mdb", RegexOptions.IgnoreCase) Then
                        If lvDest.FindItemWithText(nm) Is Nothing Then   ' makes sure the file is not in the destination ready to be uploaded already    
                            lvSource.Items.Add(nm, iIndx)
                            lblSource.Text = lvSource.Items.Count.ToString
                        End If
                    ElseIf lvUploaded.FindItemWithText(nm) Is Nothing Then
                        lvSource.Items.Add(nm, iIndx).BackColor = Color.MediumPurple
                        lblSource.Text = lvSource.Items.Count.ToString
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows a marquee on one of two progress bars for a span sized from a setting. The tick
    ''' handlers call it directly with a string as sender. "TimerUpload" selects pbAU, and any other
    ''' text selects pbCR.
    ''' </summary>
    Private Sub bw1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bw1.DoWork
        Dim proBar As ProgressBar
        Dim ttTime As Integer
        If sender.ToString = "TimerUpload" Then
            proBar = pbAU
            ttTime = ListUTime * 40
        Else
            proBar = pbCR
            ttTime = ListTime * 50
        End If
        Try
            proBar.Style = ProgressBarStyle.Marquee
            proBar.Maximum = ttTime
            ' Example: ListUTime 5 gives Maximum 200, so the loop raises Value 200 times before
            ' returning.
            For t = 1 To proBar.Maximum
                proBar.Value += 1
            Next
            Exit Sub
        Catch
            Exit Sub
        Finally
            ' The Finally block runs on both exit paths, so the bar always returns to block style.
            proBar.Style = ProgressBarStyle.Blocks
            Refresh()
        End Try
    End Sub
    ''' <summary>
    ''' Only requests cancellation after the work has already finished; nothing else happens on
    ''' completion.
    ''' </summary>
    Private Sub bw1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw1.RunWorkerCompleted
        ' this is called when the background worker has completed.
        bw1.CancelAsync()
    End Sub

    ''' <summary>
    ''' On each tick, dispatches recompile threads for usable White items and one unzip thread for
    ''' purple items in lvSource. When the queue is empty or the error dialog is up, it instead
    ''' re-arms the watchers and rescans.
    ''' </summary>
    Private Sub TimerUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmUpdate.Tick
        pbCR.Value = 0
        If lvSource.Items.Count > 0 And dMsgBox.Visible = False Then
            pbCR.Maximum = lvSource.Items.Count
            For Each l As ListViewItem In lvSource.Items
                pbCR.Value += 1
                ' The directory text and the file name are joined with no separator, so each
                ' directory entry must end in a path separator for this path to resolve.
                Dim fullDB As String = lstDirs(l.ImageIndex - 1).Text + l.Text
                If l.BackColor = Color.White Then
                    ' A file that is locked or missing is skipped. CanUse also drops a missing
                    ' file from lvSource.
                    If CanUse(fullDB, l.Text, True) = True Then
                        If lvDest.FindItemWithText(l.Text) Is Nothing Then
                            ' Takes the first free slot in theThreads, so each item starts at most
                            ' one recompile thread per tick. If every slot is busy, the item waits
                            ' for a later tick.
                            For i = 0 To theThreads.Length - 1
                                If theThreads(i) Is Nothing Then
                                    goThread = True
                                ElseIf theThreads(i).ThreadState = ThreadState.Unstarted Or theThreads(i).ThreadState = ThreadState.Stopped Or theThreads(i).ThreadState = ThreadState.Aborted Then
                                    goThread = True
                                Else
                                    goThread = False
                                End If
                                If goThread = True Then
                                    Dim fileData As New clsWatcher
                                    theThreads(i) = New Thread(AddressOf fileData.ReComp)
                                    theThreads(i).Name = i
                                    fileData.fullDB = fullDB
                                    fileData.nameDB = l.Text
                                    fileData.Fix = cbFix.Checked
                                    fileData.Ren = cbRen.Checked
                                    fileData.Rep = cbRep.Checked
                                    fileData.fMail = cbFMail.Checked
                                    fileData.dbPass = vPwd
                                    ' With stopIT set, the new Thread is stored but never started.
                                    ' Because Unstarted counts as free, the slot is simply reused
                                    ' on a later tick.
                                    If stopIT = True Then
                                        Exit For
                                    Else
                                        theThreads(i).Start()
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                ElseIf l.BackColor = Color.MediumPurple Then
                    ' Zips share the single theZThread, so only one extraction runs at a time.
                    ' Other purple items wait until it has stopped.
                    If theZThread Is Nothing Then
                        goThread = True
                    ElseIf theZThread.ThreadState = ThreadState.Unstarted Or theZThread.ThreadState = ThreadState.Stopped Or theZThread.ThreadState = ThreadState.Aborted Then
                        goThread = True
                    Else
                        goThread = False
                    End If
                    If goThread = True Then
                        If stopIT = False Then
                            ' The file's usability is checked only once a free extraction thread
                            ' exists.
                            If CanUse(fullDB, l.Text, True) = True Then
                                Dim extractIt As New clsExtractor
                                theZThread = New Thread(AddressOf extractIt.Unzip)
                                extractIt.fullZip = fullDB
                                extractIt.nameZip = l.Text
                                extractIt.fMail = cbFMail.Checked
                                theZThread.Start()
                            End If
                        End If
                    End If
                End If
            Next
        Else
            ' Reached when lvSource is empty or the error dialog is showing.
            Try
                switchWatchers(False, True)
            Catch ex As Exception
                ' The dialog's visibility halts the work of both timers until it closes.
                ' ShowDialog is modal, so this tick blocks here meanwhile.
                dMsgBox.netWork = True
                dMsgBox.lblTitle.Text = "File System Watcher Error"
                dMsgBox.lblText.Text = ex.Message
                If dMsgBox.Visible = False Then
                    dMsgBox.ShowDialog()
                End If
            End Try
            ' getFiles does nothing while the dialog is visible, so the full rescan takes effect
            ' once it is closed.
            getFiles(False, 0)
            ' Runs the pbCR marquee synchronously on the UI thread before the tick ends.
            bw1_DoWork("Timer", Nothing)
        End If
        pbCR.Value = 0
    End Sub
    ''' <summary>
    ''' When cbUpload is checked, starts clsUploader threads for White items in lvDest, up to the
    ''' nudUploads limit and only while no replication pause is running.
    ''' </summary>
    Private Sub TimerUpload_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmUpload.Tick
        ' Set when all three slots are found busy, so the remaining White items are not even tried
        ' on this tick.
        Dim onThree As Boolean = False
        If cbUpload.Checked = True Then
            pbAU.Value = 0
            If lvDest.Items.Count > 0 And dMsgBox.Visible = False Then
                pbAU.Maximum = lvDest.Items.Count
                For Each l As ListViewItem In lvDest.Items
                    pbAU.Value += 1
                    Dim fullDB As String = lstDirs(l.ImageIndex - 1).Text + l.Text
                    If l.BackColor = Color.White And onThree = False Then
                        For i = 0 To theUThreads.Length - 1
                            ' Slots past the nudUploads limit are never used. Example: with a
                            ' limit of 2, only slots 0 and 1 are considered.
                            If i + 1 > nudUploads.Value Then
                                Exit For
                            Else
                                ' When pausing is enabled, busy replication starts tmPause and
                                ' resets its elapsed time. Idle replication resets the accumulated
                                ' pause time instead.
                                If cbPause.Checked Then
                                    If tmPause.Enabled = False Then
                                        If repRunning(False) = True Then
                                            ptTime = 0
                                            tmPause.Start()
                                        Else
                                            pmtTime = 0
                                        End If
                                    End If
                                End If
                                ' No upload starts while tmPause is running.
                                If tmPause.Enabled = False Then
                                    If CanUse(fullDB, l.Text, False) = True Then
                                        ' Lowering the limit waits for the higher slots to drain
                                        ' first. With a limit of 2, nothing starts until slot 2 is
                                        ' free. With a limit of 1, slots 1 and 2 must both be
                                        ' free. Example: limit 1 with slot 2 still busy leaves
                                        ' goUThread False.
                                        If nudUploads.Value = 3 Then
                                            goUThread = tAvail(theUThreads(i))
                                        ElseIf nudUploads.Value = 2 And tAvail(theUThreads(2)) = True Then
                                            goUThread = tAvail(theUThreads(i))
                                        ElseIf nudUploads.Value = 1 And tAvail(theUThreads(1)) = True And tAvail(theUThreads(2)) = True Then
                                            goUThread = tAvail(theUThreads(i))
                                        Else
                                            goUThread = False
                                        End If
                                        If goUThread = True Then
                                            Dim upSertData As New clsUploader
                                            theUThreads(i) = New Thread(AddressOf upSertData.UploadIt)
                                            theUThreads(i).Name = i
                                            upSertData.connToU.ConnectionString = SAMSL.ConnToString
                                            upSertData.fromThread = True
                                            upSertData.uFS = cbFreestate.Checked
                                            upSertData.uSpec = cbSpecial.Checked
                                            upSertData.uPath = fullDB
                                            upSertData.uDb = l.Text
                                            upSertData.uArc = cbArc.Checked
                                            upSertData.uLock = cbLock.Checked
                                            upSertData.uOver = cbOver.Checked
                                            upSertData.uOlder = cbOld.Checked
                                            upSertData.uFMail = cbFMail.Checked
                                            upSertData.uEO = cbEO.Checked
                                            ' Apostrophes are stripped from the version text
                                            ' before it is handed to the uploader.
                                            upSertData.uVer = Login.lVersion.Text.ToString.Replace("'", "")
                                            upSertData.udbPass = vPwd
                                            If stopIT = True Then
                                                ' With stopIT set, no upload starts, and the
                                                ' Start/Stop button handler is run instead.
                                                btnStartDir_Click(sender, e)
                                            Else
                                                theUThreads(i).Start()
                                                ' Khaki marks the item as being uploaded. Only White
                                                ' items are dispatched, so later ticks skip it.
                                                l.BackColor = Color.Khaki
                                                l.Focused = True
                                            End If
                                            ' goUThread is shared form state, reset so the next
                                            ' decision starts from False.
                                            goUThread = False
                                            Exit For
                                        Else
                                            ' Only reachable with a limit of 3, where it means
                                            ' every slot was busy.
                                            If i + 1 = 3 Then
                                                onThree = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            Else
                ' Refreshes the import view and error directories when doView is set.
                If doView = True Then
                    dtLatestImport.Rows.Clear()
                    loadView(True, False, "%")
                    checkErrorDirectories(True)
                End If
                bw1_DoWork("TimerUpload", Nothing)
                ' Once both queues are empty, the database connections are closed unless some
                ' upload thread's state equals Running.
                If lvSource.Items.Count = 0 Then
                    Dim i As Integer
                    For i = 0 To theUThreads.Length - 1
                        If theUThreads(i) IsNot Nothing Then
                            If theUThreads(i).ThreadState = ThreadState.Running Then
                                Exit For
                            End If
                        End If
                    Next
                    ' When a VB For loop runs to completion, the counter is left at the end value
                    ' plus one, while Exit For leaves it lower. Example: with three slots and none
                    ' Running, i ends at 3 and both connections close.
                    If i = theUThreads.Length Then
                        If connTo.State <> ConnectionState.Closed Then connTo.Close()
                        If connToArchived.State <> ConnectionState.Closed Then connToArchived.Close()
                    End If
                End If
            End If
            pbAU.Value = 0
        End If
    End Sub
    ''' <summary>
    ''' Treats a slot as free when it has no thread or its thread is Unstarted, Stopped or Aborted.
    ''' </summary>
    Public Function tAvail(ByVal tr As Thread) As Boolean
        If tr IsNot Nothing Then
            If tr.ThreadState = ThreadState.Unstarted Or tr.ThreadState = ThreadState.Stopped Or tr.ThreadState = ThreadState.Aborted Then
                Return True
            Else : Return False
            End If
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Counts pause time in minutes. ptTime limits the current pause, and pmtTime limits total busy
    ''' time across pauses.
    ''' </summary>
    Private Sub TimerPause_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmPause.Tick
        ' Interval is in milliseconds, so each tick adds Interval / 60000 minutes. Example: an
        ' Interval of 15000 adds 0.25, so a PauseTime of 5 is reached after 20 ticks.
        ptTime = ptTime + (tmPause.Interval / 60000)  ' Used in determining PauseTime variable
        pmtTime = pmtTime + (tmPause.Interval / 60000)
        If ptTime >= PauseTime Then
            ' Stopping the timer lets the next upload tick start uploads again, or check
            ' replication once more.
            tmPause.Stop()
        End If
        ' pmtTime is reset when replication is seen idle, so it builds up across repeated
        ' pauses until it hits the limit; reaching it stops the pause and starts the count again.
        If pmtTime >= PauseMaxTime Then
            tmPause.Stop()
            pmtTime = 0
            ' Stops the recompile and upload threads before telling the user.
            killIT()
            KillUpload(False)
            MessageBox.Show("Replication has been busy for more than " & PauseMaxTime & " Minutes." & vbCrLf & _
                            "All active watcher processes have been stopped." & vbCrLf & _
                            "Please try again later.", "Replication Pause Limit Reached", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Reports whether fileName can be opened for reading. A missing file or folder also removes
    ''' fileNameDB from lvSource (lvS True) or from lvDest.
    ''' </summary>
    Public Function CanUse(ByVal fileName As String, ByVal fileNameDB As String, ByVal lvS As Boolean) As Boolean
        Try
            ' FileShare.Read makes the open fail while another process holds the file for writing,
            ' so a file still being copied waits for a later tick.
            Dim fs As FileStream = System.IO.File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            If fs IsNot Nothing Then
                fs.Close()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            If TypeOf ex Is FileNotFoundException Or TypeOf ex Is DirectoryNotFoundException Then
                Try
                    If lvS = True Then
                        ' The inner Try ignores the case where the name is no longer listed.
                        lvSource.FindItemWithText(fileNameDB).Remove() : lblSource.Text = lvSource.Items.Count.ToString
                    Else
                        lvDest.FindItemWithText(fileNameDB).Remove() : lblDest.Text = lvDest.Items.Count.ToString
                    End If
                Catch
                End Try
            End If
            ' Every other error also returns False but leaves the item queued for a retry.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Updates a source item after processing, either recolouring it in place or moving it on.
    ''' Calls made from another thread are re-sent to the UI thread through Invoke.
    ''' </summary>
    Public Sub MoveListItem(ByVal justBack As Boolean, ByVal NoProb As Boolean, ByVal iOldName As String, Optional ByVal iNewName As String = "")
        If lvSource.InvokeRequired Then
            lvSource.Invoke(New DelMoveList(AddressOf MoveListItem), New Object() {justBack, NoProb, iOldName, iNewName})
        Else
            Dim iIndx As Int16 = 0
            Dim itemS As ListViewItem = lvSource.FindItemWithText(iOldName)
            If itemS IsNot Nothing Then
                iIndx = itemS.ImageIndex
                If justBack = True Then
                    If NoProb = True Then
                        ' When justBack is True, iNewName carries a colour keyword: "white" makes
                        ' the item eligible for recompiling again, "zip" turns it Goldenrod, and
                        ' anything else turns it Khaki.
                        If iNewName = "white" Then
                            itemS.BackColor = Color.White
                        ElseIf iNewName = "zip" Then
                            itemS.BackColor = Color.Goldenrod
                            itemS.Focused = True
                        Else
                            itemS.BackColor = Color.Khaki
                            itemS.Focused = True
                        End If
                    Else
                        itemS.BackColor = Color.IndianRed
                    End If
                    itemS.ToolTipText = DateTime.Now.ToString
                Else
                    ' When justBack is False, the item leaves lvSource. iNewName then names the
                    ' resulting file, which keeps the source item's directory slot.
                    itemS.Remove() : lblSource.Text = lvSource.Items.Count.ToString
                    If NoProb = True Then
                        ' A file already in lvDest, or the name "zip", adds nothing new.
                        If lvDest.FindItemWithText(iNewName) Is Nothing And iNewName <> "zip" Then  ' makes sure the file is not already in the destination ready for uploading
                            ' The sorter is detached while the item and its date subitem are
                            ' added. Setting it again re-sorts the list by column 1.
                            lvDest.ListViewItemSorter = Nothing
                            lvDest.Items.Add(iNewName, iIndx)
                            Dim pri As Integer = lvDest.FindItemWithText(iNewName).Index
                            ' The file is looked up in the same directory as the source item,
                            ' through the carried image index.
                            Dim fInfo As FileInfo = New FileInfo(lstDirs(iIndx - 1).Text & iNewName)
                            lvDest.Items(pri).SubItems.Add(fInfo.LastWriteTime)
                            lvDest.Items(pri).ToolTipText = DateTime.Now.ToString
                            lvDest.ListViewItemSorter = New ListViewItemDateComparer(1)
                        End If
                        lblDest.Text = lvDest.Items.Count.ToString
                    Else
                        ' On failure the name goes to lvUploaded in Orange instead of lvDest.
                        If (lvUploaded.FindItemWithText(iNewName)) Is Nothing Then
                            lvUploaded.Items.Add(iNewName, iIndx)
                        End If
                        lvUploaded.FindItemWithText(iNewName).BackColor = Color.Orange
                        lvUploaded.FindItemWithText(iNewName).Focused = True
                        lvUploaded.FindItemWithText(iNewName).ToolTipText = DateTime.Now.ToString
                        lblUploaded.Text = lvUploaded.Items.Count.ToString
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub fMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Saves settings and stops the recompile and upload threads before the form closes.
        saveTheSettings()
        killIT()
        KillUpload(True)
    End Sub
    Private Sub fMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closes the Login form as well.
        Login.Close()
    End Sub
    ''' <summary>
    ''' Enables or disables the upload options to match cbUpload. Turning it on while tmUpload runs
    ''' first requires the view load and the table-name lookups to succeed.
    ''' </summary>
    Private Sub cbUpload_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUpload.CheckedChanged
        If cbUpload.Checked = False Then
            cbArc.Enabled = False
            cbLock.Enabled = False
            cbOver.Enabled = False
            cbOld.Enabled = False
            cbPause.Enabled = False
            nudUploads.Enabled = False
            nudTimeout.Enabled = False
        Else
            If tmUpload.Enabled = True Then
                If loadView(False, False, "%") = True Then
                    If getTables("Warehouse") = False Then
                        MsgBox("Unable to retrieve Warehouse table/field names", MsgBoxStyle.Information, "Tables/Fields")
                        ' Unchecking raises CheckedChanged again, which disables the options
                        ' before Exit Sub returns here.
                        cbUpload.Checked = False
                        Exit Sub
                    End If
                    If Login.pArchived.Enabled = True Then
                        If getTables("Archive") = False Then
                            MsgBox("Unable to retrieve Archive table/field names", MsgBoxStyle.Information, "Tables/Fields")
                            cbUpload.Checked = False
                            Exit Sub
                        End If
                    End If
                Else
                    cbUpload.Checked = False
                End If
            End If
            If cbUpload.Checked = True Then
                cbArc.Enabled = True
                cbLock.Enabled = True
                cbOver.Enabled = True
                cbOld.Enabled = True
                ' Pausing is offered only when cbFreestate is checked.
                cbPause.Enabled = cbFreestate.Checked
                nudUploads.Enabled = True
                nudTimeout.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the text of a table-name label, marshalling to the UI thread if needed. tNum 2 and 3
    ''' pick their own labels; any other number uses TableName.
    ''' </summary>
    Public Sub ChangeTableNames(ByVal tTxt As String, ByVal tNum As Integer)
        Dim lab As Label
        Select Case tNum
            Case 2
                lab = TableName2
            Case 3
                lab = TableName3
            Case Else
                lab = TableName
        End Select
        If lab.InvokeRequired Then
            lab.Invoke(New DelTableNames(AddressOf ChangeTableNames), New Object() {tTxt, tNum})
        Else
            lab.Text = tTxt
            lab.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Sets a status-strip progress bar from any thread. pbN 2 and 3 pick pb2 and pb3; any other
    ''' value uses pb.
    ''' </summary>
    Public Sub ChangeProgress(ByVal pbN As Int16, ByVal valPB As Integer)
        Dim prb As ToolStripProgressBar
        Select Case pbN
            Case 2
                prb = pb2
            Case 3
                prb = pb3
            Case Else
                prb = pb
        End Select
        If sStrip1.InvokeRequired Then
            sStrip1.Invoke(New DelProgressBar(AddressOf ChangeProgress), New Object() {pbN, valPB})
        Else
            prb.Value = valPB
            sStrip1.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Sets a status-strip label from any thread. 2 and 3 pick their own labels; any other value
    ''' uses lblstatus1.
    ''' </summary>
    Public Sub ChangeStatus(ByVal statusLbl As Int16, ByVal statusTxt As String)
        Dim stl As ToolStripLabel
        Select Case statusLbl
            Case 2
                stl = lblstatus2
            Case 3
                stl = lblstatus3
            Case Else
                stl = lblstatus1
        End Select
        If sStrip1.InvokeRequired Then
            sStrip1.Invoke(New DelStatus(AddressOf ChangeStatus), New Object() {statusLbl, statusTxt})
        Else
            stl.Text = statusTxt
            sStrip1.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Updates the archive panel from any thread. A Nothing argument leaves its control unchanged,
    ''' so callers can update one part alone.
    ''' </summary>
    Public Sub ChangeArchiveAllStatus(ByVal statusTxt As String, ByVal valPB As String, ByVal valTBL As String)
        If gbArchiveData.InvokeRequired Then
            gbArchiveData.Invoke(New ArchAllStatus(AddressOf ChangeArchiveAllStatus), New Object() {statusTxt, valPB, valTBL})
        Else
            If statusTxt IsNot Nothing Then lblArchiveTable.Text = statusTxt
            If valPB IsNot Nothing Then pbArchiveData.Value = valPB
            If valTBL IsNot Nothing Then lblTA1.Text = valTBL
            gbArchiveData.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Blocks every tab switch while ddbMonth is disabled.
    ''' </summary>
    Private Sub TabControl1_Selecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Selecting
        If ddbMonth.Enabled = False Then
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Updates a destination item after an upload attempt, either recolouring it in place or moving
    ''' it to lvUploaded, on the UI thread.
    ''' </summary>
    Public Sub MoveDListItem(ByVal justBack As Boolean, ByVal Archiving As Boolean, ByVal NoProb As Boolean, ByVal iName As String)
        If lvDest.InvokeRequired Then
            lvDest.Invoke(New DelMoveDList(AddressOf MoveDListItem), New Object() {justBack, Archiving, NoProb, iName})
        Else
            Dim iIndx As Int16 = 0
            Dim itemD As ListViewItem = lvDest.FindItemWithText(iName)
            If itemD IsNot Nothing Then
                iIndx = itemD.ImageIndex
                If lvDest.Items.Count > 0 Then
                    If justBack = True Then
                        If Archiving = True Then
                            itemD.BackColor = Color.LightBlue
                        ElseIf NoProb = True Then
                            itemD.BackColor = Color.Khaki
                        Else
                            ' White returns the item to the upload queue, since the upload tick
                            ' only dispatches White items.
                            itemD.BackColor = Color.White
                        End If
                        itemD.ToolTipText = DateTime.Now.ToString
                    Else
                        ' Moved items are coloured by outcome: success is LightGreen when
                        ' archiving and DarkKhaki otherwise; failure is Plum when archiving and
                        ' IndianRed otherwise.
                        itemD.Remove() : lblDest.Text = lvDest.Items.Count.ToString
                        If (lvUploaded.FindItemWithText(iName)) Is Nothing Then
                            lvUploaded.Items.Add(iName, iIndx)
                        End If
                        If NoProb = True Then
                            If Archiving = True Then
                                lvUploaded.FindItemWithText(iName).BackColor = Color.LightGreen
                            Else
                                lvUploaded.FindItemWithText(iName).BackColor = Color.DarkKhaki
                            End If
                        Else
                            If Archiving = True Then
                                lvUploaded.FindItemWithText(iName).BackColor = Color.Plum
                            Else
                                lvUploaded.FindItemWithText(iName).BackColor = Color.IndianRed
                            End If
                        End If
                        lvUploaded.FindItemWithText(iName).Focused = True
                        lvUploaded.FindItemWithText(iName).ToolTipText = DateTime.Now.ToString
                        lblUploaded.Text = lvUploaded.Items.Count.ToString
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub WatcherImportLogToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WatcherImportLogToolStripMenuItem.Click
        ' Shows the import-log selection dialog modally.
        dSelection.ShowDialog()
    End Sub
    Private Sub pbHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbHelp.Click
        ' The help icon opens the colour legend dialog modally.
        dColors.ShowDialog()
    End Sub
End Class
