Imports System.Reflection
Imports CaltaTra.My.MyProject
Imports CaltaTra.modWatcher

' Watcher uploads, mails, replication pause, Stop and its report.
Public Class WatcherUploadTests
    Implements IDisposable
    ' Upload period: last month, never December (December needs the promotions table).
    Shared ReadOnly Mon As Date = Now.AddMonths(If(Now.AddMonths(-1).Month = 12, -2, -1))
    ''' <summary>
    ''' Each name in Cols becomes a General_Info column in Mdb: names that start with TS are INTEGER
    ''' and the rest are TEXT(50).
    ''' </summary>
    Const Cols = "District,District5,Address3,TelCode1,Telephone1,FaxCode,Fax,ExamCentreNumber,EMail,EmailAlt,TSSchoolStatus" ' what the views read
    Const FS = "dbserver1.example", Running = "Watcher Cancelled: Replication is currently running, please try again later."
    ''' <summary>
    ''' Sixty x characters, one string shared by the tests that need a failing upload.
    ''' </summary>
    Shared ReadOnly Bad As New String("x"c, 60) ' too long for Learner_Info.Surname: the upload fails
    ''' <summary>
    ''' Returns the default instance, which is kept per thread, so this is only meaningful on the UI
    ''' thread.
    ''' </summary>
    Shared Function F() As CaltaTra.fMain
        Return Forms.fMain
    End Function
    Shared Function C(name As String) As Object ' a control of the main window (most are Private)
        Return GetType(CaltaTra.fMain).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(F())
    End Function

    Shared Sub Mdb(dir As String, emis As String, Optional surname As String = "Mokoena")
        ' The extra SQL adds the columns, sets District to DC19 (which the mail test matches
        ' against the watchers) and sets every learner's surname. For example TSSchoolStatus
        ' becomes ALTER TABLE General_Info ADD TSSchoolStatus INTEGER.
        School.Make(Path.Combine(dir, emis & ".mdb"), emis, "School " & emis, String.Concat(Cols.Split(","c).Select(Function(c) "ALTER TABLE General_Info ADD " & c & If(c.StartsWith("TS"), " INTEGER;", " TEXT(50);"))) &
            "UPDATE General_Info SET District = 'DC19';UPDATE Learner_Info SET Surname = '" & surname & "';" & ImportTests.Attendance & "CREATE TABLE ReportMarks (Datayear TEXT(4));")
    End Sub

    Shared Function Folder(name As String) As String ' its path holds the month and year
        ' The path is the temp folder, then the month and year of Mon in invariant culture, then
        ' in.
        Return Directory.CreateDirectory(Path.Combine(School.TempDir(name), Mon.ToString("MMMM yyyy", Globalization.CultureInfo.InvariantCulture), "in")).FullName
    End Function

    ' Signs in to a new warehouse; Add Tables, Create Procedures (and Update Archive) make the rest.
    Shared Function Warehouse(Optional archive As Boolean = False, Optional server As String = Db.Server) As String
        Dim wh = Db.NewWarehouse("Wu"), src = School.TempDir("wu-src")
        UI.Run(Sub()
            ' Both tables are replaced with empty ones, and the mail and replication settings are
            ' saved off, before each sign-in.
            dtWatchers = New DataTable : dtWatchersCircuit = New DataTable ' loaded once per run of the program
            CaltaTra.My.MySettings.Default.stCBFMail = False : CaltaTra.My.MySettings.Default.stCBRepl = False
        End Sub)
        ' An archive database is made and passed only when archive is True; otherwise Nothing is
        ' passed.
        Db.SignIn(wh, If(archive, Db.NewDatabase("Wa"), Nothing), server:=server)
        Mdb(src, "400000000")
        ' The two message boxes that AddTables raises get OK and then No.
        ImportTests.AddTables(Path.Combine(src, "400000000.mdb"), DialogResult.OK, DialogResult.No)
        ' The messages are copied now because the next UI call clears the list.
        Dim msgs = UI.Messages.ToList
        ImportTests.Procedures(server = FS)
        msgs.AddRange(UI.Messages)
        If archive Then UI.Run(Sub() UI.Click(F().btnArchive)) : msgs.AddRange(UI.Messages)
        ' Exactly three messages are expected across the table, procedure and archive steps. On
        ' failure the assertion text joins them with bars.
        Assert.True(3 = msgs.Count, String.Join(" | ", msgs))
        Return wh
    End Function

    ''' <summary>
    ''' Inserts one General_Info, one Learner_Info and one Databases_Imported row for the EMIS,
    ''' dated months from Mon. For example, -1 gives the month before Mon.
    ''' </summary>
    Shared Sub Seed(wh As String, emis As String, months As Integer, Optional mail As String = "") ' an import months from the upload period
        Dim d = Mon.AddMonths(months)
        Const K = "EmisCode, ImportDate, ImportYear, ImportMonth"
        ' The year goes in as a string (@p2) and the month as a number (@p3); @p4 is the school's
        ' mail address.
        Db.Exec(wh, "INSERT INTO General_Info (" & K & ", SchoolName, EMail) VALUES (@p0, @p1, @p2, @p3, 'Old', @p4) INSERT INTO Learner_Info (" & K & ", ID) VALUES (@p0, @p1, @p2, @p3, 1) " &
                "INSERT INTO Databases_Imported (" & K & ") VALUES (@p0, @p1, @p2, @p3)", emis, d, d.Year.ToString, d.Month, mail)
    End Sub

    ' Browse, month, year, options, Start.
    Shared Sub Start(dir As String, uploads As Integer, arc As Boolean, lock As Boolean, over As Boolean, older As Boolean, Optional fs As Boolean = False, Optional pause As Boolean = False)
        ' Common dialogs are answered OK. Any other modal form is closed and counted as handled.
        UI.OnDialog = Function(d)
            If d.GetType.Name = "DialogForm" Then d.DialogResult = DialogResult.OK Else d.Close()
            Return True
        End Function
        UI.Run(Sub()
            Dim m = F()
            m.TabControl1.SelectedTab = m.tpAuto
            C("tcDirs").SelectedIndex = 0 : C("fbd1").SelectedPath = dir
            UI.Click(C("brnBrowseDir"))
            ' ddbMonth is zero-based, so for example May (5) is index 4.
            m.ddbYear.SelectedItem = Mon.Year : m.ddbMonth.SelectedIndex = Mon.Month - 1 : m.cbFreestate.Checked = fs
            ' Rename, repair, fix and Errors and Omissions are turned off, so only the upload
            ' rules under test act.
            For Each b In {"cbRen", "cbRep", "cbFix", "cbEO"} : C(b).Checked = False : Next
            C("cbUpload").Checked = True : C("nudUploads").Value = uploads
            C("cbOld").Checked = older : C("cbArc").Checked = arc : C("cbLock").Checked = lock : C("cbOver").Checked = over : C("cbPause").Checked = pause
            UI.Click(C("btnStartDir"))
        End Sub)
    End Sub

    Shared Sub WaitFor(cond As Func(Of Boolean), seconds As Integer) ' the UI thread runs timers and the workers' Invoke calls meanwhile
        UI.Run(Sub()
            Dim t = Now.AddSeconds(seconds)
            While Not cond() AndAlso Now < t : Application.DoEvents() : Threading.Thread.Sleep(50) : End While
        End Sub)
    End Sub

    Shared Sub Tick(t As String) ' raises the Tick of tmUpdate, tmUpload or tmPause
        ' Calls the private handler by name with its own timer as sender. For example, Upload
        ' calls TimerUpload_Tick with tmUpload.
        GetType(CaltaTra.fMain).GetMethod("Timer" & t & "_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(F(), {C("tm" & t), EventArgs.Empty})
    End Sub

    Shared Sub Queue(n As Integer) ' checks the listed files until n wait for upload
        UI.Run(Sub() Tick("Update"))
        ' One update tick scans the folder, then the test waits up to 30 seconds for n rows.
        WaitFor(Function() C("lvDest").Items.Count = n, 30)
    End Sub

    Shared Function Where(dir As String, ParamArray files() As String) As String()
        ' Reports where each file went by finding which of the five places holds the EMIS file,
        ' with an empty string meaning it is still in dir. Single throws if none or more than one
        ' holds it.
        Return files.Select(Function(f) {"", "Uploaded", "UploadedPreviously", "UploadErrors", "Errors"}.Single(Function(s) IO.File.Exists(Path.Combine(dir, s, f & ".mdb")))).ToArray
    End Function

    Shared Function Busy() As Integer ' uploads running
        ' Only rows whose BackColor is Khaki are counted.
        Return CType(C("lvDest"), ListView).Items.Cast(Of ListViewItem).Count(Function(i) i.BackColor = Drawing.Color.Khaki)
    End Function

    ''' <summary>
    ''' xUnit disposes the class after each test. This stops the three timers, clears the
    ''' saved-setting boxes and the folders, then resets through Db.FreshMain.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        UI.Run(Sub()
            ' If the main window was never created, there is nothing to reset.
            If Forms.m_fMain Is Nothing Then Return
            F().tmUpdate.Stop() : F().tmUpload.Stop() : F().tmPause.Stop()
            C("cbFMail").Checked = False : C("cbPause").Checked = False ' both bound to saved settings
            C("tcDirs").SelectedIndex = 0 : UI.Click(C("btnClearAll"))
        End Sub)
        Db.FreshMain()
    End Sub

    <Fact>
    Public Sub UploadsOnThreadsArchiveTheEarlierPeriodAndStopPrintsTheReport()
        Dim wh = Warehouse(archive:=True), dir = Folder("wu-run"), gi = "SELECT ImportMonth FROM General_Info WHERE EmisCode = '411111111'"
        Dim arch = UI.Ask(Function() CaltaTra.modLURITS.connToArchived.Database)
        Seed(wh, "411111111", -1)
        ' The archive already holds last month's rows for this school. The later counts of 1 show
        ' they are replaced, not added again.
        Seed(arch, "411111111", -1) ' archived before: replaced, not doubled
        ' The files end up Uploaded, UploadedPreviously and UploadErrors, in that order; the third
        ' fails on its overlong surname.
        Mdb(dir, "411111111") : Mdb(dir, "12345") : Mdb(dir, "433333333", Bad)
        Start(dir, 3, arc:=True, lock:=True, over:=False, older:=False)
        ' The program's own timers drive the run. The wait also needs every upload thread free, so
        ' each ended thread has written its log row.
        WaitFor(Function() C("lvUploaded").Items.Count = 3 AndAlso theUThreads.All(AddressOf F().tAvail), 90) ' the program's own timers; an ended thread has written its log row
        Assert.Equal({"Uploaded", "UploadedPreviously", "UploadErrors"}, Where(dir, "411111111", "12345", "433333333"))
        ' Only 411111111 is logged as uploaded and archived.
        Assert.Equal({"12345:False:False", "411111111:True:True", "433333333:False:False"}, Db.Table(wh, "SELECT EmisCode, Uploaded, Archived FROM WarehouseWatcherLog ORDER BY EmisCode").Rows.Cast(Of DataRow).Select(Function(r) r(0) & ":" & r(1) & ":" & r(2)))
        ' The archive keeps the seeded month before Mon, and the warehouse now holds Mon.
        Assert.Equal({Mon.AddMonths(-1).Month, Mon.Month}, {Db.Scalar(arch, gi), Db.Scalar(wh, gi)})
        Assert.Equal({1, 1}, {Db.Scalar(arch, "SELECT COUNT(*) FROM Learner_Info WHERE EmisCode = '411111111'"), Db.Scalar(arch, "SELECT COUNT(*) FROM General_Info WHERE EmisCode = '411111111'")})
        Assert.Equal(0, Db.Scalar(wh, "SELECT COUNT(*) FROM General_Info WHERE EmisCode = '433333333'"))
        ' The report's range ends now; Ended is kept to the minute (smalldatetime), so let the clock pass it.
        Dim ended = CDate(Db.Scalar(wh, "SELECT MAX(Ended) FROM WarehouseWatcherLog"))
        ' The report's range must reach past the last Ended minute. Waiting until one second after
        ' it makes every log row fall inside.
        WaitFor(Function() Now > ended.AddSeconds(1), 40)
        Dim rows = -1
        ' The report viewer's grid rows are counted, then the viewer is closed so the Stop click
        ' can return.
        UI.OnDialog = Function(d)
            If TypeOf d IsNot CaltaTra.fViewer Then Return False
            rows = CType(d, CaltaTra.fViewer).crv1.Grid.Rows.Count : d.Close() : Return True
        End Function
        ' Yes answers the warning shown when the watcher is stopped, so it stops and prints the
        ' report.
        UI.Run(Sub() UI.Click(C("btnStartDir")), DialogResult.Yes)
        Assert.StartsWith("Are you sure?: WARNING", UI.Messages.Single)
        Assert.Equal(3, rows)
        Assert.Equal("&Start", UI.Ask(Function() C("btnStartDir").Text))
        ' Desktop.ini is expected in UploadErrors and UploadedPreviously, but not in Uploaded.
        Assert.Equal({True, True, False}, {"UploadErrors", "UploadedPreviously", "Uploaded"}.Select(Function(s) IO.File.Exists(Path.Combine(dir, s, "Desktop.ini"))))
    End Sub

    <Theory>
    <InlineData(1, False, False, False)>
    <InlineData(3, True, True, True)>
    Public Sub UploadsRunOnUpToNThreadsAndOverwriteOlderAndLockDecideTheOutcome(uploads As Integer, over As Boolean, older As Boolean, lock As Boolean)
        Dim wh = Warehouse(), dir = Folder("wu-rules")
        ' 421111111 was already imported for Mon, and 422222222 has a newer import one month
        ' later.
        Seed(wh, "421111111", 0) : Seed(wh, "422222222", 1) ' imported this month already; a newer import
        Mdb(dir, "421111111") : Mdb(dir, "422222222") : Mdb(dir, "423333333", Bad)
        Start(dir, uploads, arc:=False, lock:=lock, over:=over, older:=older)
        Queue(3)
        ' A single upload tick starts as many uploads as nudUploads allows: 1 or 3 here.
        UI.Run(Sub()
            Tick("Upload")
            Assert.Equal(uploads, Busy())
        End Sub)
        WaitFor(Function()
            ' With one thread, each finished upload leaves nothing running, so the wait ticks
            ' again to start the next file.
            If Busy() = 0 Then Tick("Upload")
            Return C("lvUploaded").Items.Count = 3 AndAlso theUThreads.All(AddressOf F().tAvail) ' an ended thread has written its log row
        End Function, 60)
        ' Overwrite decides the school imported this month, Older decides the school with a newer
        ' import, and the failing file always lands in UploadErrors.
        Assert.Equal({If(over, "Uploaded", "UploadedPreviously"), If(older, "Uploaded", "UploadedPreviously"), "UploadErrors"}, Where(dir, "421111111", "422222222", "423333333"))
        Assert.Equal(If(over, "School 421111111", "Old"), Db.Scalar(wh, "SELECT SchoolName FROM General_Info WHERE EmisCode = '421111111' AND ImportMonth = @p0", Mon.Month))
        ' With Lock on, the failed school leaves no General_Info row; with Lock off, one row
        ' remains.
        Assert.Equal(If(lock, 0, 1), Db.Scalar(wh, "SELECT COUNT(*) FROM General_Info WHERE EmisCode = '423333333'")) ' Lock rolls a failed upload back
        ' All three log rows carry the option flags that Start set.
        Assert.Equal(3, Db.Scalar(wh, "SELECT COUNT(*) FROM WarehouseWatcherLog WHERE Lock = @p0 AND Overwrite = @p1 AND Older = @p2", lock, over, older))
    End Sub

    Shared Function FreeState() As String ' Free State options are offered only for the server names applySettings names
        If Not IO.File.ReadAllText("/etc/hosts").Contains(" " & FS) Then IO.File.AppendAllText("/etc/hosts", "127.0.0.1 " & FS & vbLf)
        Return Warehouse(server:=FS)
    End Function

    <Fact>
    Public Sub MailsGoToTheDistrictWatchersAndTheSchool()
        ' The time digits make the EMIS codes unique per run. good starts with 5 and fail with 6.
        Dim wh = FreeState(), id = Now.ToString("HHmmssff"), good = "5" & id, fail = "6" & id, dir = Folder("wu-dc19")
        Seed(wh, good, -1, "office@" & good & ".example")
        Db.Exec(wh, CaltaTra.modSQL.sp_WatchersCreate())
        ' Two watchers are added: one for district DC19 and one whose district is %. Both take @p0
        ' True and @p1 False.
        Db.Exec(wh, "INSERT INTO WarehouseWatchers VALUES ('Thabo', 'Dlamini', '', 'thabo@dc19.example', 'DC19', @p0, @p1), ('Head', 'Office', '', 'head@office.example', '%', @p0, @p1)", True, False)
        UI.Run(Sub()
            F().cbFreestate.Checked = True : C("cbFMail").Checked = True
            Assert.True(C("cbFMail").Checked)
        End Sub)
        Mdb(dir, good) : Mdb(dir, fail, Bad)
        Start(dir, 3, False, False, False, False, fs:=True)
        ' Start's messages are kept now because Queue's UI calls clear the list.
        Dim loaded = UI.Messages.ToList
        Queue(2)
        UI.Run(Sub() Tick("Upload"))
        WaitFor(Function() C("lvUploaded").Items.Count = 2, 60)
        ' This tick, made while nothing is waiting, is expected to add no message beyond the
        ' attendance note.
        UI.Run(Sub() Tick("Upload")) ' idle: a failed load of the Free State procedures is retried, and shown, on every tick
        ' Only the first line of each message is compared, and the attendance note is the only one
        ' expected.
        Assert.Equal({"Please Note: No " & Mon.Year & " Latest Attendance Count found"}, loaded.Concat(UI.Messages).Select(Function(m) m.Split(ControlChars.Cr)(0)))
        ' The mail log path is relative to the test's base directory, and messages are split at
        ' each MESSAGE FOLLOWS marker.
        Dim mails = IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.run/mail.log")).Split({"MESSAGE FOLLOWS"}, StringSplitOptions.None)
        ' The failure mail goes to the DC19 watcher and is copied to the watcher for %.
        Dim failed = mails.Single(Function(m) m.Contains("Subject: UPLOAD FAILED (" & fail & ")")) ' the path names the district
        Assert.Matches("To: .*thabo@dc19.example", failed)
        Assert.Matches("Cc: .*head@office.example", failed)
        Assert.Matches("To: .*office@" & good & ".example", mails.Single(Function(m) m.Contains("Subject: CALDEMEX Submission Uploaded (" & good & ")")))
    End Sub

    <Fact>
    Public Sub PauseWaitsWhileReplicationRunsAndStopsTheWatcherAtItsLimit()
        ' Replication state is read from PublisherStatus in the distribution database. The test
        ' sets its status value between steps.
        Dim wh = FreeState(), dir = Folder("wu-pause"), pub = "distribution", st = "UPDATE PublisherStatus SET status = @p0"
        Mdb(dir, "431111111") : Mdb(dir, "432222222")
        Db.Exec(pub, "DELETE FROM PublisherStatus")
        Try
            ' With no publisher row, checking the box unchecks it again.
            UI.Run(Sub() C("cbPause").Checked = True) ' no replication set up: the box unchecks itself
            Assert.False(UI.Ask(Function() C("cbPause").Checked))
            ' Status 3 makes Start refuse with the Running message.
            Db.Exec(pub, "INSERT INTO PublisherStatus (publisher, status) VALUES ('dbserver1', 3)")
            Start(dir, 1, False, False, False, False, fs:=True, pause:=True)
            Assert.Equal(Running, UI.Messages.Last)
            ' Status 6 counts as running only while a publication session works on the warehouse (sp_who2).
            Db.Exec(pub, st, 6)
            ' A session named Repl publication on the warehouse makes status 6 count as running.
            ' Pooling is off, so End Using really closes it.
            Using s As New SqlClient.SqlConnection(Db.Conn(wh) & "Application Name=Repl publication;Pooling=False")
                s.Open()
                UI.Run(Sub() UI.Click(C("btnStartDir")))
                Assert.Equal(Running, UI.Messages.Last)
            End Using
            ' With the session closed, status 6 no longer blocks, and Start switches the button to
            ' Stop.
            UI.Run(Sub() UI.Click(C("btnStartDir")))
            Assert.Equal("&Stop", UI.Ask(Function() C("btnStartDir").Text))
            Queue(2)
            ' Running: no upload starts while the pause timer runs its PauseTime minutes; idle again: an upload starts.
            Db.Exec(pub, st, 3)
            UI.Run(Sub()
                Tick("Upload")
                Assert.Equal(0, Busy())
                ' Each Upload tick that finds replication busy runs the pause timer; here it runs
                ' for PauseTime ticks and then turns itself off.
                For i = 1 To PauseTime : Assert.True(F().tmPause.Enabled) : Tick("Pause") : Next
                Assert.False(F().tmPause.Enabled)
            End Sub)
            ' Status 2 lets the next tick start an upload.
            Db.Exec(pub, st, 2)
            UI.Run(Sub() Tick("Upload"))
            WaitFor(Function() C("lvUploaded").Items.Count = 1, 30)
            ' Busy again: pauses add up until PauseMaxTime minutes stop everything.
            Db.Exec(pub, st, 3)
            Dim minutes = 0
            UI.Run(Sub()
                ' Upload ticks repeat until the upload timer turns off. Each one starts a pause
                ' whose ticks are counted, and the total must reach PauseMaxTime.
                While F().tmUpload.Enabled
                    Tick("Upload")
                    While F().tmPause.Enabled : Tick("Pause") : minutes += 1 : End While
                End While
            End Sub)
            Assert.Equal(PauseMaxTime, minutes)
            ' The limit message states 420 minutes.
            Assert.StartsWith("Replication Pause Limit Reached: Replication has been busy for more than 420 Minutes.", UI.Messages.Last)
            Assert.False(UI.Ask(Function() F().tmUpdate.Enabled))
            Assert.Equal(1, UI.Ask(Function() C("lvUploaded").Items.Count))
            ' Started again: the busy minutes count from zero, so the first pause minute stops nothing.
            Db.Exec(pub, st, 2)
            UI.Run(Sub()
                ' The second click starts the watcher again with the busy minutes back at zero.
                UI.Click(C("btnStartDir")) ' it still reads Stop: the first click only resets it
                UI.Click(C("btnStartDir"))
            End Sub)
            Queue(1)
            Db.Exec(pub, st, 3)
            UI.Run(Sub()
                Tick("Upload")
                ' One pause minute after the restart raises no message and leaves the upload timer
                ' on.
                Tick("Pause")
            End Sub)
            Assert.Empty(UI.Messages)
            Assert.True(UI.Ask(Function() F().tmUpload.Enabled))
        Finally
            ' Finally empties PublisherStatus so the replication rows do not reach other tests.
            Db.Exec(pub, "DELETE FROM PublisherStatus")
        End Try
    End Sub
End Class
