Imports System.Diagnostics
Imports System.Drawing
Imports System.Reflection
Imports CaltaTra.My.MyProject

''' <summary>M3 Export, M8 Delete Fragmented Data, M10 Print Logs, M12 Exit.</summary>
Public Class LogTests
    Private Shared ReadOnly Myself As String = Security.Principal.WindowsIdentity.GetCurrent.Name
    Private Shared wh As String

    ''' <summary>Signs in to a warehouse holding schools, a table with EmisCode and ImportYear only, and log rows;
    ''' its log tables come from CreateLogTables and its procedures and views from Create Procedures (Other).</summary>
    Private Shared Function Main() As CaltaTra.fMain
        Dim first = wh Is Nothing
        If first Then
            wh = Db.NewWarehouse("Log")
            Db.Exec(wh, "CREATE TABLE General_Info (EmisCode varchar(15), SchoolName nvarchar(100), District nvarchar(50), Address3 nvarchar(50), ExamCentreNumber nvarchar(10), ImportDate smalldatetime, ImportYear nvarchar(4), ImportMonth int, TelCode1 nvarchar(5), Telephone1 nvarchar(10), FaxCode nvarchar(5), Fax nvarchar(10), EMail nvarchar(50), EmailAlt nvarchar(50))
                CREATE TABLE Learner_Info (EmisCode varchar(15), ImportYear nvarchar(4), ImportMonth int, Surname nvarchar(50))
                CREATE TABLE Partial_Info (EmisCode varchar(15), ImportYear nvarchar(4))")
            For Each s In {"500000001|Alpha, Primary|3", "500000002|Beta High|3", "500000003|Gamma|3", "500000004|Delta|4"}
                Dim v = s.Split("|"c)
                Db.Exec(wh, "INSERT INTO General_Info (EmisCode, SchoolName, ImportDate, ImportYear, ImportMonth) VALUES (@p0, @p1, @p2, '2025', @p3)", v(0), v(1), New Date(2025, CInt(v(2)), 5), CInt(v(2)))
            Next
        End If
        Db.SignIn(wh)
        Dim f = UI.Ask(Function() Forms.fMain)
        If first Then
            UI.Run(Sub()
                       f.GetType.GetMethod("CreateLogTables", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {CaltaTra.modLURITS.connTo})
                       f.rbOther.Checked = True
                       f.cbVW_NotLatest.Checked = False
                       UI.Click(f.btnProc)
                   End Sub)
            Assert.Equal("Done: Completed", UI.Messages.Last)
            Dim t = Today
            For Each r In {New Object() {"500000001", "2025", 3, Myself, t.AddHours(9), t.AddHours(9.1), True},
                           New Object() {"500000002", "2025", 4, Myself, t.AddHours(10), t.AddHours(10.1), False},
                           New Object() {"500000003", "2024", 3, "OTHER\clerk", t.AddHours(11), t.AddHours(11.1), False},
                           New Object() {"500000004", "2025", 3, Myself, t.AddHours(-10), t.AddHours(-9), False},
                           New Object() {"500000005", "2025", 3, Myself, t.AddHours(12), DBNull.Value, False}}
                Db.Exec(wh, "INSERT INTO WarehouseWatcherLog (EmisCode, ImportYear, ImportMonth, Capturer, Started, Ended, Uploaded) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", r)
            Next
            For Each r In {New Object() {"WarehouseImportLog", "500000001", t.AddHours(9), "2025", 3, Myself},
                           New Object() {"WarehouseImportLog", "500000002", t.AddHours(10), "2025", 4, "OTHER\clerk"},
                           New Object() {"WarehouseImportLog", "500000003", t.AddHours(-10), "2025", 3, Myself},
                           New Object() {"WarehouseImportErrors", "500000002", t.AddHours(10), "2025", 4, Myself},
                           New Object() {"WarehouseImportErrors", "500000004", t.AddHours(11), "2024", 2, "OTHER\clerk"}}
                Db.Exec(wh, "INSERT INTO " & r(0) & " (EmisCode, ImportDate, ImportYear, ImportMonth, Capturer) VALUES (@p0, @p1, @p2, @p3, @p4)", r.Skip(1).ToArray)
            Next
            Db.Exec(wh, "UPDATE WarehouseImportErrors SET ErrorMessage = 'Bad date'")
        End If
        Return f
    End Function

    ''' <summary>Opens Print Logs from the menu and prints once per setting; gives each shown report's rows as
    ''' "EMIS SchoolName" and the viewer's title.</summary>
    Private Shared Function Print(ParamArray settings As Action(Of CaltaTra.dSelection)()) As List(Of String)
        Dim got As New List(Of String), opened = False
        UI.OnDialog = Function(d)
                          If TypeOf d Is CaltaTra.fViewer Then
                              Dim v = DirectCast(d, CaltaTra.fViewer).crv1
                              got.Add(v.TitleLabel.Text & ": " & String.Join(", ", v.Grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) (r.Cells("EmisCode").Value & " " & r.Cells("SchoolName").Value).Trim)))
                              d.Close()
                          ElseIf TypeOf d Is CaltaTra.dSelection AndAlso Not opened Then
                              opened = True
                              Dim s = DirectCast(d, CaltaTra.dSelection)
                              s.BeginInvoke(Sub()
                                                For Each a In settings : a(s) : UI.Click(s.btnPrint) : Next
                                                s.Close()
                                            End Sub)
                          Else
                              Return False
                          End If
                          Return True
                      End Function
        Dim f = Main()
        UI.Run(Sub() f.WatcherImportLogToolStripMenuItem.PerformClick())
        Assert.True(opened)
        Return got
    End Function

    <Fact>
    Public Sub PrintLogsShowsEachLogForTodayInTheViewer()
        Dim got = Print(Sub(s) s.rbWatcher.Checked = True, Sub(s) s.rbImport.Checked = True, Sub(s) s.rbErrors.Checked = True)
        Assert.Empty(UI.Messages)
        Dim from = Today.ToString("yyyy-MM-dd HH:mm:ss") & ": "
        Assert.Equal({from & "500000003 Gamma, 500000001 Alpha, Primary, 500000002 Beta High",
                      from & "500000001 Alpha, Primary, 500000002 Beta High",
                      from & "500000004 Delta, 500000002 Beta High"}, got)
    End Sub

    <Theory>
    <InlineData("W", "%", "%", 0, True, False, 0, "500000002 Beta High")>
    <InlineData("W", "500000001", "%", 0, False, True, 0, "500000001 Alpha, Primary")>
    <InlineData("W", "%", "2024", 0, False, True, 0, "500000003 Gamma")>
    <InlineData("W", "%", "%", 4, False, True, 0, "500000002 Beta High")>
    <InlineData("W", "%", "%", 0, False, True, 10, "500000003 Gamma, 500000002 Beta High")>
    <InlineData("I", "%", "%", 0, True, True, 0, "500000001 Alpha, Primary")>
    <InlineData("I", "5000000_2", "%", 0, False, True, 0, "500000002 Beta High")>
    <InlineData("E", "%", "2025", 4, False, True, 0, "500000002 Beta High")>
    <InlineData("E", "%", "%", 0, True, True, 0, "500000002 Beta High")>
    Public Sub PrintLogsFilters(log As String, emis As String, year As String, month As Integer, own As Boolean, success As Boolean, fromHour As Integer, expected As String)
        Dim got = Print(Sub(s)
                            s.rbWatcher.Checked = log = "W" : s.rbImport.Checked = log = "I" : s.rbErrors.Checked = log = "E"
                            s.txtEMIS.Text = emis : s.txtYear.Text = year : s.nudMonth.Value = month
                            s.cbOwn.Checked = own : s.cbSuccess.Checked = success
                            s.dtpStart.Value = Today.AddHours(fromHour)
                        End Sub)
        Assert.Empty(UI.Messages)
        Assert.Equal(expected, got.Single.Substring(21))
    End Sub

    <Fact>
    Public Sub ExportWritesTheReportGridToTheChosenCsv()
        Dim csv = Path.Combine(School.TempDir("export"), "month.csv")
        Dim f = Main()
        UI.OnDialog = Function(d)
                          If d.GetType.Name <> "DialogForm" Then Return False
                          d.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = csv
                          DirectCast(d.AcceptButton, Button).PerformClick()
                          Return True
                      End Function
        UI.Run(Sub()
                   CaltaTra.modLURITS.YearSelector("2025") : CaltaTra.modLURITS.MonthSelector("March")
                   CaltaTra.modLURITS.ds.Tables.Clear()
                   f.SchoolsImportedThisMonthToolStripMenuItem.PerformClick()
                   UI.Click(f.btnExport)
               End Sub)
        Assert.Equal({"Export Report: Report exported to " & csv}, UI.Messages)
        Dim lines = File.ReadAllLines(csv)
        Assert.Equal("EmisCode,SchoolName,ImportDate", lines(0))
        Assert.Equal({"500000001,""Alpha, Primary"",", "500000002,Beta High,", "500000003,Gamma,"}, lines.Skip(1).Select(Function(l) l.Substring(0, l.LastIndexOf(","c) + 1)))
        Assert.All(lines.Skip(1), Sub(l) Assert.Equal(New Date(2025, 3, 5), Date.Parse(l.Substring(l.LastIndexOf(","c) + 1))))
        ' Cancelling the dialog writes nothing.
        File.Delete(csv)
        UI.OnDialog = AddressOf UI.CancelFileDialogs
        UI.Run(Sub() UI.Click(f.btnExport))
        Assert.Empty(UI.Messages)
        Assert.False(File.Exists(csv))
    End Sub

    <Fact>
    Public Sub DeleteFragmentedDataWritesADeleteForEachTableWithEmisYearAndMonth()
        Dim dir = Path.Combine(Environment.CurrentDirectory, "C:", "delete")
        Directory.CreateDirectory(dir)
        File.Delete(Path.Combine(dir, "FRAG.txt"))
        Dim f = Main()
        UI.Run(Sub()
                   UI.Click(f.btnDelFrag)
               End Sub)
        Assert.Equal({"Ok: Done!"}, UI.Messages)
        Dim del = Function(t As String) "DELETE FROM T" & vbLf & " FROM            [" & t & "] AS T LEFT OUTER JOIN" & vbLf & " vw_LatestImportAllYears_NoDetail AS LIAN ON" & vbLf &
                      " T.EmisCode = LIAN.EMISCode AND T.ImportMonth = LIAN.ImportMonth AND T.ImportYear = LIAN.ImportYear" & vbLf & " WHERE        (LIAN.EMISCode IS NULL) or T.ImportYear <> '2016'" & vbLf & "GO" & vbLf & vbLf
        Assert.Equal("USE [ReportingCALDEMEX_EMIS_Warehouse_2016]" & vbLf & "GO" & vbLf & vbLf & del("General_Info") & del("Learner_Info"),
                     File.ReadAllText(Path.Combine(dir, "FRAG.txt")).Replace(vbCrLf, vbLf))
    End Sub

    Private Shared Function Xdo(args As String) As String
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim o = p.StandardOutput.ReadToEnd() : p.WaitForExit() : Return o.Trim
        End Using
    End Function

    ''' <summary>The first visible window whose name matches, other than the test's own, within 20 s.</summary>
    Private Shared own As String()
    Private Shared Function Window(name As String) As String
        For i = 1 To 40
            Dim w = Xdo("search --onlyvisible --name " & name).Split(ControlChars.Lf).Except(own).FirstOrDefault
            If w IsNot Nothing Then Return w
            Threading.Thread.Sleep(500)
        Next
        Throw New TimeoutException(name & " own=" & String.Join(",", own) & " now=" & Xdo("search --onlyvisible --name " & name) & " all=" & Xdo("search --name " & name) & " cfg=" & File.ReadAllText(Directory.GetFiles(School.TempDir("x") & "/..", "user.config", SearchOption.AllDirectories)(0)))
    End Function

    ''' <summary>Where the centre of r (c's client area by default) sits in c's form window, frame included.</summary>
    Private Shared Function Spot(c As Control, Optional r As Rectangle = Nothing) As String
        If r.IsEmpty Then r = c.ClientRectangle
        Dim p = c.PointToScreen(New Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)), f = c.FindForm
        Return (p.X - f.Left) & " " & (p.Y - f.Top)
    End Function

    <Fact>
    Public Sub ExitWithARunningWatcherAsksFirstThenSavesTheSettingsAndEnds()
        Dim f = Main()
        Dim spots = UI.Ask(Function()
                               Dim r = {Spot(f.Controls.Find("btnStartDir", True)(0)), Spot(f.Controls.Find("btnExit", True)(0)), Spot(f.FileToolStripMenuItem.Owner, f.FileToolStripMenuItem.Bounds)}
                               f.Hide() ' out of the way of the pointer, which X's focus follows
                               Return r
                           End Function)
        Dim home = School.TempDir("exit"), watched = Path.Combine(home, Globalization.CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(Now.Month) & Now.Year)
        Directory.CreateDirectory(watched)
        ' The user settings of the last run, where Mono's settings provider keeps them for CaltaTra.exe.
        Dim exe = GetType(CaltaTra.Login).Assembly
        Dim hash = String.Concat(Security.Cryptography.SHA1.Create.ComputeHash(System.Text.Encoding.UTF8.GetBytes(exe.EscapedCodeBase)).Select(Function(b) b.ToString("x2")))
        Dim cfg = Path.Combine(home, "CaltaTra", "CaltaTra.exe_Url_" & hash, "user.config")
        Directory.CreateDirectory(Path.GetDirectoryName(cfg))
        Dim seed = {"stlServer", Db.Server, "stlDB", wh, "stlSQLUser", Db.User, "stlArch", "False", "stlSQL", "True", "stDir1", watched, "stYear", Now.Year.ToString, "stMonth", (Now.Month - 1).ToString}
        File.WriteAllText(cfg, "<configuration><userSettings><CaltaTra.My.MySettings>" & String.Concat(Enumerable.Range(0, 8).Select(Function(i) "<setting name=""" & seed(2 * i) & """ serializeAs=""String""><value>" & seed(2 * i + 1) & "</value></setting>")) & "</CaltaTra.My.MySettings></userSettings></configuration>")
        Dim seeded = File.GetLastWriteTimeUtc(cfg)
        Dim psi As New ProcessStartInfo("mono", """" & exe.Location & """") With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(exe.Location)}
        psi.EnvironmentVariables("MONO_IOMAP") = "all" : psi.EnvironmentVariables("XDG_DATA_HOME") = home
        Process.Start("import", "-window root /tmp/m12/d0.png").WaitForExit() 'DBG
        own = Xdo("search --onlyvisible --name .").Split(ControlChars.Lf)
        Using p = Process.Start(psi)
            Try
                Xdo("mousemove --window " & Window("^Login$") & " 300 300 sleep 1 type " & Db.Password)
                Process.Start("import", "-window root /tmp/m12/d1.png").WaitForExit() 'DBG
                Xdo("key Return")
                Dim m = Window("^SA-CaltaTra$")
                Threading.Thread.Sleep(1500)
                Xdo("mousemove --window " & m & " " & spots(0) & " click 1 sleep 1 mousemove --window " & m & " " & spots(1) & " click 1") ' Start, then Exit
                Window("sure") : Xdo("key Escape") ' No: the watcher runs on, so the menu's Exit asks again
                Xdo("sleep 1 mousemove --window " & m & " " & spots(2) & " click 1 sleep 0.5 key Down Return")
                Window("sure") : Xdo("key Tab Return") ' Yes
                Assert.True(p.WaitForExit(40000))
                Assert.Equal(0, p.ExitCode)
            Finally
                Process.Start("import", "-window root /tmp/m12/fail.png").WaitForExit() 'DBG
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
        Assert.True(File.GetLastWriteTimeUtc(cfg) > seeded)
        Dim saved = File.ReadAllText(cfg)
        Assert.All({"stDir2", watched, wh}, Sub(x) Assert.Contains(x, saved))
    End Sub
End Class
