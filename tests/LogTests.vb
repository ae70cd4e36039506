Imports System.Diagnostics
Imports System.Drawing
Imports System.Reflection
Imports CaltaTra.My.MyProject

''' <summary>Export, Delete Fragmented Data, Print Logs, Exit.</summary>
Public Class LogTests
    ''' <summary>
    ''' Name of the Windows account running the tests. Rows written with it as Capturer count as the
    ''' user's own entries. Rows written with "OTHER\clerk" do not, so the Own filter has two groups
    ''' to tell apart.
    ''' </summary>
    Private Shared ReadOnly Myself As String = Security.Principal.WindowsIdentity.GetCurrent.Name
    ''' <summary>
    ''' Shared by every test in the class. It stays Nothing until the first Main call, so the
    ''' warehouse is created and seeded once per test process and every later call reuses it.
    ''' </summary>
    Private Shared wh As String

    ''' <summary>Signs in to a warehouse with schools and log rows; log tables from CreateLogTables, views and
    ''' procedures from Create Procedures (Other).</summary>
    Private Shared Function Main() As CaltaTra.fMain
        ' Only the first call creates and seeds data. Later calls only sign in again, so the row
        ' sets the print and export tests assert on are never inserted twice.
        Dim first = wh Is Nothing
        If first Then
            wh = Db.NewWarehouse("Log")
            ' General_Info and Learner_Info carry EmisCode, ImportYear and ImportMonth, but
            ' Partial_Info has no ImportMonth. The Delete Fragmented Data test expects DELETE
            ' statements for the first two tables only.
            Db.Exec(wh, "CREATE TABLE General_Info (EmisCode varchar(15), SchoolName nvarchar(100), District nvarchar(50), Address3 nvarchar(50), ExamCentreNumber nvarchar(10), ImportDate smalldatetime, ImportYear nvarchar(4), ImportMonth int, TelCode1 nvarchar(5), Telephone1 nvarchar(10), FaxCode nvarchar(5), Fax nvarchar(10), EMail nvarchar(50), EmailAlt nvarchar(50))
                CREATE TABLE Learner_Info (EmisCode varchar(15), ImportYear nvarchar(4), ImportMonth int, Surname nvarchar(50))
                CREATE TABLE Partial_Info (EmisCode varchar(15), ImportYear nvarchar(4))")
            ' Each entry is EMIS|name|month. Alpha's name holds a comma so the CSV export must
            ' quote it. Delta is the only month-4 school, so a March report lists the other three.
            For Each s In {"500000001|Alpha, Primary|3", "500000002|Beta High|3", "500000003|Gamma|3", "500000004|Delta|4"}
                Dim v = s.Split("|"c)
                ' ImportDate is the 5th of the school's month, and ImportMonth repeats that month
                ' as an integer.
                Db.Exec(wh, "INSERT INTO General_Info (EmisCode, SchoolName, ImportDate, ImportYear, ImportMonth) VALUES (@p0, @p1, @p2, '2025', @p3)", v(0), v(1), New Date(2025, CInt(v(2)), 5), CInt(v(2)))
            Next
        End If
        Db.SignIn(wh)
        ' Ask runs the lambda on the UI thread and hands back the default fMain instance.
        Dim f = UI.Ask(Function() Forms.fMain)
        If first Then
            UI.Run(Sub()
                       ' CreateLogTables is private, so it is reached by reflection with the
                       ' module's open warehouse connection. The Other option with cbVW_NotLatest
                       ' cleared then makes btnProc create the views and procedures, confirmed by
                       ' the "Done: Completed" message.
                       f.GetType.GetMethod("CreateLogTables", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {CaltaTra.modLURITS.connTo})
                       f.rbOther.Checked = True
                       f.cbVW_NotLatest.Checked = False
                       UI.Click(f.btnProc)
                   End Sub)
            Assert.Equal("Done: Completed", UI.Messages.Last)
            ' Midnight today. All log times below are hour offsets from it.
            Dim t = Today
            ' EMIS, year, month, own entry, hour started (ended 6 minutes later, never for hour 12), uploaded
            For Each r In {"1 2025 3 1 9 1", "2 2025 4 1 10 0", "3 2024 3 0 11 0", "4 2025 3 1 -10 0", "5 2025 3 1 12 0"}.Select(Function(x) x.Split(" "c))
                ' CObj gives both branches of If the type Object, so the NULL and the date can
                ' share one parameter.
                Db.Exec(wh, "INSERT INTO WarehouseWatcherLog (EmisCode, ImportYear, ImportMonth, Capturer, Started, Ended, Uploaded) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                        "50000000" & r(0), r(1), CInt(r(2)), If(r(3) = "1", Myself, "OTHER\clerk"), t.AddHours(CInt(r(4))), If(r(4) = "12", DBNull.Value, CObj(t.AddHours(CInt(r(4)) + 0.1))), r(5) = "1")
            Next
            ' Table, EMIS, hour, year, month, own entry
            For Each r In {"Log 1 9 2025 3 1", "Log 2 10 2025 4 0", "Log 3 -10 2025 3 1", "Errors 2 10 2025 4 1", "Errors 4 11 2024 2 0"}.Select(Function(x) x.Split(" "c))
                ' The table name is concatenated because SQL parameters cannot name a table; it
                ' only ever comes from the literal list above.
                Db.Exec(wh, "INSERT INTO WarehouseImport" & r(0) & " (EmisCode, ImportDate, ImportYear, ImportMonth, Capturer) VALUES (@p0, @p1, @p2, @p3, @p4)",
                        "50000000" & r(1), t.AddHours(CInt(r(2))), r(3), CInt(r(4)), If(r(5) = "1", Myself, "OTHER\clerk"))
            Next
        End If
        Return f
    End Function

    ''' <summary>Opens Print Logs from the menu and prints once per setting; gives each viewer's title and rows.</summary>
    Private Shared Function Print(ParamArray settings As Action(Of CaltaTra.dSelection)()) As List(Of String)
        ' got receives one "title: rows" string per viewer. opened makes sure only the first
        ' selection dialog is driven.
        Dim got As New List(Of String), opened = False
        ' Returns True for the dialogs this handler takes over and False for any other, which it
        ' leaves alone.
        UI.OnDialog = Function(d)
                          If TypeOf d Is CaltaTra.fViewer Then
                              Dim v = DirectCast(d, CaltaTra.fViewer).crv1
                              ' Each grid row becomes "EMIS name", and Trim removes the space left
                              ' when a cell is empty.
                              got.Add(v.TitleLabel.Text & ": " & String.Join(", ", v.Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) (r.Cells("EmisCode").Value & " " & r.Cells("SchoolName").Value).Trim)))
                              ' Each viewer is closed so the next print in the loop can go on.
                              d.Close()
                          ElseIf TypeOf d Is CaltaTra.dSelection AndAlso Not opened Then
                              opened = True
                              Dim s = DirectCast(d, CaltaTra.dSelection)
                              ' BeginInvoke defers the loop until after this handler has returned.
                              ' Each setting then sets the dialog's controls and clicks Print, and
                              ' the dialog closes after the last one.
                              s.BeginInvoke(Sub()
                                                For Each a In settings : a(s) : UI.Click(s.btnPrint) : Next
                                                s.Close()
                                            End Sub)
                          Else
                              Return False
                          End If
                          Return True
                      End Function
        ' Main comes first so sign-in and seeding are done before the menu opens the dialog.
        Dim f = Main()
        UI.Run(Sub() f.WatcherImportLogToolStripMenuItem.PerformClick())
        ' Fails the test if the selection dialog never appeared.
        Assert.True(opened)
        Return got
    End Function

    <Fact>
    Public Sub PrintLogsShowsEachLogForTodayInTheViewer()
        ' Prints the watcher, import and error logs with the dialog's default filters, once each.
        Dim got = Print(Sub(s) s.rbWatcher.Checked = True, Sub(s) s.rbImport.Checked = True, Sub(s) s.rbErrors.Checked = True)
        Assert.Empty(UI.Messages)
        ' The viewer title begins with the chosen start time. By default that is midnight today,
        ' so the rows started ten hours earlier are left out.
        Dim from = Today.ToString("yyyy-MM-dd HH:mm:ss") & ": "
        Assert.Equal({from & "500000003 Gamma, 500000001 Alpha, Primary, 500000002 Beta High",
                      from & "500000001 Alpha, Primary, 500000002 Beta High",
                      from & "500000004 Delta, 500000002 Beta High"}, got)
    End Sub

    <Theory>
    <InlineData("W", "%", "%", 0, True, False, 0, "500000002 Beta High")>
    <InlineData("W", "%", "2024", 0, False, True, 0, "500000003 Gamma")>
    <InlineData("W", "%", "%", 4, False, True, 0, "500000002 Beta High")>
    <InlineData("W", "%", "%", 0, False, True, 10, "500000003 Gamma, 500000002 Beta High")>
    <InlineData("I", "%", "%", 0, True, True, 0, "500000001 Alpha, Primary")>
    <InlineData("I", "5000000_2", "%", 0, False, True, 0, "500000002 Beta High")>
    <InlineData("E", "%", "2025", 4, False, True, 0, "500000002 Beta High")>
    Public Sub PrintLogsFilters(log As String, emis As String, year As String, month As Integer, own As Boolean, success As Boolean, fromHour As Integer, expected As String)
        Dim got = Print(Sub(s)
                            ' Each radio button is set from the log letter, so exactly one of them
                            ' ends up checked.
                            s.rbWatcher.Checked = log = "W" : s.rbImport.Checked = log = "I" : s.rbErrors.Checked = log = "E"
                            s.txtEMIS.Text = emis : s.txtYear.Text = year : s.nudMonth.Value = month
                            s.cbOwn.Checked = own : s.cbSuccess.Checked = success
                            s.dtpStart.Value = Today.AddHours(fromHour)
                        End Sub)
        Assert.Empty(UI.Messages)
        ' Single requires exactly one viewer. Substring(21) drops the 19-character timestamp and
        ' the ": " after it.
        Assert.Equal(expected, got.Single.Substring(21))
    End Sub

    <Fact>
    Public Sub ExportWritesTheReportGridToTheChosenCsv()
        ' TempDir empties the folder, so the CSV cannot exist before the export.
        Dim csv = Path.Combine(School.TempDir("export"), "month.csv")
        Dim f = Main()
        ' Acts only on the file dialog window, found by its form type name. It types the path into
        ' the editable combo box and presses the dialog's accept button.
        UI.OnDialog = Function(d)
                          If d.GetType.Name <> "DialogForm" Then Return False
                          d.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = csv
                          DirectCast(d.AcceptButton, Button).PerformClick()
                          Return True
                      End Function
        UI.Run(Sub()
                   CaltaTra.modLURITS.YearSelector("2025") : CaltaTra.modLURITS.MonthSelector("March")
                   ' With the data set emptied, the March report is built fresh from the
                   ' warehouse.
                   CaltaTra.modLURITS.ds.Tables.Clear()
                   f.SchoolsImportedThisMonthToolStripMenuItem.PerformClick()
                   UI.Click(f.btnExport)
               End Sub)
        Assert.Equal({"Export Report: Report exported to " & csv}, UI.Messages)
        Dim lines = File.ReadAllLines(csv)
        Assert.Equal("EmisCode,SchoolName,ImportDate", lines(0))
        ' Everything after the last comma, the ImportDate value, is cut off before comparing.
        ' "Alpha, Primary" must come out quoted because of its comma.
        Assert.Equal({"500000001,""Alpha, Primary"",", "500000002,Beta High,", "500000003,Gamma,"}, lines.Skip(1).Select(Function(l) l.Substring(0, l.LastIndexOf(","c) + 1)))
        ' Cancelling the dialog writes nothing.
        File.Delete(csv)
        ' Every file dialog is cancelled, so the export must neither write the file nor show a
        ' message.
        UI.OnDialog = AddressOf UI.CancelFileDialogs
        UI.Run(Sub() UI.Click(f.btnExport))
        Assert.Empty(UI.Messages)
        Assert.False(File.Exists(csv))
    End Sub

    <Fact>
    Public Sub DeleteFragmentedDataWritesADeleteForEachTableWithEmisYearAndMonth()
        ' Passing "C:" as a path segment makes it an ordinary folder name under the current
        ' directory. Removing the folder first makes the first click fail.
        Dim dir = Path.Combine(Environment.CurrentDirectory, "C:", "delete")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Dim f = Main()
        UI.Run(Sub() UI.Click(f.btnDelFrag)) ' the folder must exist
        Assert.StartsWith("Oeps!: Could not find a part of the path", UI.Messages.Single)
        Directory.CreateDirectory(dir)
        UI.Run(Sub() UI.Click(f.btnDelFrag))
        Assert.Equal({"Ok: Done!"}, UI.Messages)
        ' Builds the expected script block for one table. It deletes rows with no match on EMIS,
        ' month and year in vw_LatestImportAllYears_NoDetail, or whose ImportYear differs from the
        ' year written in the script.
        Dim del = Function(t As String) "DELETE FROM T" & vbLf & " FROM            [" & t & "] AS T LEFT OUTER JOIN" & vbLf & " vw_LatestImportAllYears_NoDetail AS LIAN ON" & vbLf &
                      " T.EmisCode = LIAN.EMISCode AND T.ImportMonth = LIAN.ImportMonth AND T.ImportYear = LIAN.ImportYear" & vbLf & " WHERE        (LIAN.EMISCode IS NULL) or T.ImportYear <> '2016'" & vbLf & "GO" & vbLf & vbLf
        ' CRLF is turned into LF so line endings do not matter. Only General_Info and Learner_Info
        ' may appear; Partial_Info, which has no ImportMonth, must not.
        Assert.Equal("USE [ReportingCALDEMEX_EMIS_Warehouse_2016]" & vbLf & "GO" & vbLf & vbLf & del("General_Info") & del("Learner_Info"),
                     File.ReadAllText(Path.Combine(dir, "FRAG.txt")).Replace(vbCrLf, vbLf))
    End Sub

    ''' <summary>
    ''' Ids of the windows visible before the child process starts; Window skips them.
    ''' </summary>
    Private Shared own As String()
    Private Shared Function Xdo(args As String) As String
        ' Runs xdotool and returns its trimmed standard output. ReadToEnd returns only once the
        ' tool closes that output.
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd().Trim
        End Using
    End Function

    ''' <summary>The first visible window so named that was not there before the child started (waits 20 s).</summary>
    Private Shared Function Window(name As String) As String
        ' 40 tries 500 ms apart add up to the 20 s wait.
        For i = 1 To 40
            ' Except removes every window id seen before the child started, so only windows the
            ' child opened are found.
            Dim w = Xdo("search --onlyvisible --name " & name).Split(ControlChars.Lf).Except(own).FirstOrDefault
            If w IsNot Nothing Then Return w
            Threading.Thread.Sleep(500)
        Next
        Throw New TimeoutException(name)
    End Function

    ''' <summary>Where the centre of r in c sits in c's form window, frame included.</summary>
    Private Shared Function Spot(c As Control, r As Rectangle) As String
        ' Worked example: a 100×30 rectangle at the client origin has its centre at (50, 15).
        ' Subtracting the form's Left and Top, which include the frame, makes the point relative
        ' to the outer window, as mousemove --window expects.
        Dim p = c.PointToScreen(New Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)), f = c.FindForm
        Return (p.X - f.Left) & " " & (p.Y - f.Top)
    End Function

    <Fact>
    Public Sub ExitWithARunningWatcherAsksFirstThenSavesTheSettingsAndEnds()
        Dim f = Main()
        ' Positions are measured on this process's own fMain, laid out the same as the child's:
        ' Start, Exit, then the File menu item.
        Dim spots = UI.Ask(Function()
                               Dim r = {"btnStartDir", "btnExit"}.Select(Function(n) f.Controls.Find(n, True)(0)).Select(Function(c) Spot(c, c.ClientRectangle)).
                                   Append(Spot(f.FileToolStripMenuItem.Owner, f.FileToolStripMenuItem.Bounds)).ToArray
                               f.Hide() ' out of the way of the pointer, which X's focus follows
                               Return r
                           End Function)
        ' InvariantCulture gives English month names, so the folder is named like "March" followed
        ' by the year.
        Dim home = School.TempDir("exit"), watched = Path.Combine(home, Globalization.CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(Now.Month) & Now.Year)
        Directory.CreateDirectory(watched)
        ' The last run's user settings, where Mono keeps them for CaltaTra.exe.
        Dim exe = GetType(CaltaTra.Login).Assembly
        ' SHA-1 of the assembly's escaped code base, written as lowercase two-digit hex per byte
        ' (40 characters). It names the per-assembly settings folder.
        Dim hash = String.Concat(Security.Cryptography.SHA1.Create.ComputeHash(System.Text.Encoding.UTF8.GetBytes(exe.EscapedCodeBase)).Select(Function(b) b.ToString("x2")))
        Dim cfg = Path.Combine(home, "CaltaTra", "CaltaTra.exe_Url_" & hash, "user.config")
        Directory.CreateDirectory(Path.GetDirectoryName(cfg))
        ' Eight name/value pairs in a row. Element 2i is a setting name and element 2i+1 is its
        ' value, which the Range(0, 8) below relies on.
        Dim seed = {"stlServer", Db.Server, "stlDB", wh, "stlSQLUser", Db.User, "stlArch", "False", "stlSQL", "True", "stDir1", watched, "stYear", Now.Year.ToString, "stMonth", (Now.Month - 1).ToString}
        Dim sec = "System.Configuration.{0}, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"
        ' Writes a minimal user.config that declares the userSettings group and the MySettings
        ' section and holds the eight seeded values as strings.
        File.WriteAllText(cfg, "<configuration><configSections><sectionGroup name=""userSettings"" type=""" & String.Format(sec, "UserSettingsGroup") & """><section name=""CaltaTra.My.MySettings"" type=""" &
                          String.Format(sec, "ClientSettingsSection") & """/></sectionGroup></configSections><userSettings><CaltaTra.My.MySettings>" & String.Concat(Enumerable.Range(0, 8).Select(Function(i) "<setting name=""" & seed(2 * i) & """ serializeAs=""String""><value>" & seed(2 * i + 1) & "</value></setting>")) & "</CaltaTra.My.MySettings></userSettings></configuration>")
        ' The seed time lets the end of the test prove that the program rewrote the file.
        Dim seeded = File.GetLastWriteTimeUtc(cfg), exePath = New Uri(exe.CodeBase).LocalPath ' the build's file beside its .config, not a shadow copy
        Dim psi As New ProcessStartInfo("mono", """" & exePath & """") With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(exePath)}
        ' XDG_DATA_HOME points at home, which is why cfg was placed under it. MONO_IOMAP=all lets
        ' Mono match Windows-style paths without regard to case or separators.
        psi.EnvironmentVariables("MONO_IOMAP") = "all" : psi.EnvironmentVariables("XDG_DATA_HOME") = home
        own = Xdo("search --onlyvisible --name .").Split(ControlChars.Lf)
        Using p = Process.Start(psi)
            Try
                ' The pointer is moved into the Login window first because focus follows it.
                ' Typing the password and pressing Return signs in with the seeded server,
                ' database and user.
                Xdo("mousemove --window " & Window("^Login$") & " 300 300 sleep 1 type " & Db.Password)
                Xdo("key Return")
                Dim m = Window("^SA-CaltaTra$")
                ' Gives the main window time to finish drawing before the clicks.
                Threading.Thread.Sleep(1500)
                Xdo("mousemove --window " & m & " " & spots(0) & " click 1 sleep 1 mousemove --window " & m & " " & spots(1) & " click 1") ' Start, then Exit
                Window("sure") : Xdo("key Escape") ' No: the watcher runs on, so the menu's Exit asks again
                ' Opens the File menu. Down selects its first entry and Return runs it.
                Xdo("sleep 1 mousemove --window " & m & " " & spots(2) & " click 1 sleep 0.5 key Down Return")
                Window("sure") : Xdo("key Tab Return") ' Yes
                ' Allows 40 s for the program to end, and it must end with exit code 0.
                Assert.True(p.WaitForExit(40000))
                Assert.Equal(0, p.ExitCode)
            Finally
                ' The child is killed in Finally so a failed step cannot leave it running after
                ' the test.
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
        Assert.True(File.GetLastWriteTimeUtc(cfg) > seeded)
        Dim saved = File.ReadAllText(cfg)
        ' The saved file must include an stDir2 entry, the watched folder and the warehouse name.
        Assert.All({"stDir2", watched, wh}, Sub(x) Assert.Contains(x, saved))
    End Sub
End Class
