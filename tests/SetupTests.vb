Imports System.Diagnostics
Imports System.Drawing
Imports CaltaTra.My.MyProject

Public Class SetupTests
    ' A user who reads the offer answers after SqlClient's 5 s pause on a failed pool; a quick Yes
    ' finds the new archive's collation unreadable and so reported as a mismatch.
    <Theory, InlineData(DialogResult.Yes, 5500), InlineData(DialogResult.Yes, 0), InlineData(DialogResult.No, 0)>
    Public Sub AnArchiveThatCannotBeOpenedIsCreatedOnYesAndTheSignInRetried(answer As DialogResult, readMs As Integer)
        ' The time stamp down to milliseconds gives an archive name the server does not have yet.
        Dim wh = Db.NewWarehouse("NewArcW"), arch = "NewArcA" & DateTime.Now.ToString("HHmmssfff")
        ' Sets how long the message box answer waits. It is reset in Finally so later tests answer
        ' at once.
        UI.AnswerDelay = readMs
        Try
            ' The single answer goes to the offer to create the missing archive.
            Db.SignIn(wh, archive:=arch, answers:={answer})
        Finally
            UI.AnswerDelay = 0
        End Try
        Assert.StartsWith("Archive Connection Problem: Please ensure that the name of the archived database is correct", UI.Messages(0))
        ' Reads the archive's row in master. The result is empty when the database was not
        ' created.
        Dim r = Db.Table("master", "SELECT snapshot_isolation_state_desc, is_read_committed_snapshot_on FROM sys.databases WHERE name = @p0", arch).Rows
        If answer = DialogResult.No Then
            Assert.Single(UI.Messages) : Assert.Empty(r)
        Else
            ' A created archive must have snapshot isolation and read committed snapshot switched
            ' on.
            Assert.Equal("ON", r(0)(0)) : Assert.True(CBool(r(0)(1)))
            Assert.Equal(2, UI.Messages.Count)
        End If
        ' With a quick answer, Login stays open and ucArchTables stays False. After Yes, the
        ' second message reports a collation mismatch.
        If readMs = 0 Then
            If answer = DialogResult.Yes Then Assert.StartsWith("Database Created - Collation Mismatch: The Archive Database has been Created.", UI.Messages(1))
            Assert.True(UI.Ask(Function() Forms.Login.Visible)) : Assert.False(CaltaTra.modLURITS.ucArchTables)
            Return
        End If
        ' With the slow Yes, creation is reported and sign-in goes on. The main window opens on
        ' its third tab with the archive connection open.
        Assert.Equal("Archive Database " & arch & " Created!: Remember to Update/Create the tables and fields before Archiving any information.", UI.Messages(1))
        UI.Run(Sub()
                   Assert.True(Forms.fMain.Visible AndAlso Not Forms.Login.Visible)
                   Assert.Equal(2, Forms.fMain.TabControl1.SelectedIndex)
                   Assert.Equal(ConnectionState.Open, CaltaTra.modLURITS.connToArchived.State)
               End Sub)
        ' Clears the shared flag so the next test starts from False.
        CaltaTra.modLURITS.ucArchTables = False
    End Sub

    <Fact>
    Public Sub ResetSettingsRestoresTheDefaultsOnlyOnYes()
        ' The shared settings object. Save writes the user file and Reload reads it back.
        Dim s = CaltaTra.My.MySettings.Default
        ' No is tried first, then Yes. Each time the same question must be the only message.
        For Each answer In {DialogResult.No, DialogResult.Yes}
            UI.Run(Sub()
                       Dim l = Forms.Login
                       If Not l.Visible Then l.Show()
                       ' Non-default values are saved before every click, so after No they must
                       ' still be there.
                       s.stlServer = "srvX" : s.stlDB = "dbX" : s.stlArch = False : s.stlSQL = True : s.stTimeOut = 60 : s.Save()
                       UI.Click(l.btnReset)
                   End Sub, answer)
            Assert.Equal({"Restore Defaults: Do you want to Reset your User Settings to their Default Values?"}, UI.Messages)
            ' Reload proves that No left the saved file alone.
            If answer = DialogResult.No Then s.Reload() : Assert.Equal("srvX", s.stlServer) : Assert.False(s.stlArch)
        Next
        ' After Yes the defaults are back: empty server and database, archiving on, SQL
        ' authentication off and a timeout of 30. The Login controls show the same.
        s.Reload()
        Assert.True(String.IsNullOrEmpty(s.stlServer) AndAlso String.IsNullOrEmpty(s.stlDB))
        Assert.True(s.stlArch) : Assert.False(s.stlSQL) : Assert.Equal(30D, s.stTimeOut)
        UI.Run(Sub()
                   Assert.Equal("", Forms.Login.txtServerName.Text)
                   Assert.True(Forms.Login.pArchived.Enabled)
                   Assert.False(Forms.Login.pSQLAuthentication.Enabled)
               End Sub)
    End Sub

    ''' <summary>
    ''' Waits for xdotool to exit and returns its output lines with empty lines removed.
    ''' </summary>
    Private Shared Function Xdo(args As String) As String()
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim o = p.StandardOutput.ReadToEnd() : p.WaitForExit()
            Return o.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

    <Fact>
    Public Sub ExitEndsTheProgram()
        ' Where Exit sits in the Login window, measured on this program's own Login form.
        Dim pt = UI.Ask(Function()
                            ' The form is shown so it is laid out and then hidden. The button
                            ' centre is taken relative to the outer window, frame included.
                            Dim l = Forms.Login, b = l.btnExit
                            If Not l.Visible Then l.Show()
                            l.Hide()
                            Dim s = b.PointToScreen(New Point(b.Width \ 2, b.Height \ 2))
                            Return New Point(s.X - l.Left, s.Y - l.Top)
                        End Function)
        ' Searching without --onlyvisible lists every existing Login window, this process's hidden
        ' one included, so none of them can be mistaken for the child's.
        Dim before = Xdo("search --name ^Login$")
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CaltaTra.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(exe)}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(psi)
            Dim w As String = Nothing
            ' 60 tries 500 ms apart allow 30 s for the child's Login window to appear.
            For i = 1 To 60
                w = Xdo("search --onlyvisible --name ^Login$").Except(before).FirstOrDefault()
                If w IsNot Nothing Then Exit For
                Threading.Thread.Sleep(500)
            Next
            Assert.NotNull(w)
            Xdo("mousemove --window " & w & " " & pt.X & " " & pt.Y & " click 1")
            ' The child is killed before the assertion so a failed wait does not leave it running.
            Dim ended = p.WaitForExit(15000)
            If Not ended Then p.Kill()
            Assert.True(ended)
        End Using
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub ReportsListThisMonthsSchoolsAndTheirCurrentLearners(learnersFirst As Boolean)
        Dim wh = Db.NewWarehouse("RepW")
        ' Worked data: school 100 was imported in months 2 and 3, school 200 in month 3 and school
        ' 300 in month 2 only. In month 3, school 100 has learners 1 and 2 with status C and
        ' learner 3 with status L.
        Db.Exec(wh, "CREATE TABLE General_Info (EmisCode varchar(9), SchoolName nvarchar(100), District nvarchar(50), ImportDate smalldatetime, ImportYear nvarchar(4), ImportMonth int)" &
                " CREATE TABLE Learner_Info (EmisCode varchar(9), LearnerId int, Status nvarchar(1), ImportYear nvarchar(4), ImportMonth int)")
        Db.Exec(wh, "INSERT INTO General_Info VALUES ('100', 'Beta High', 'East', '2025-03-04', '2025', 3), ('100', 'Beta High', 'East', '2025-02-04', '2025', 2), ('200', 'Alpha Primary', 'West', '2025-03-05', '2025', 3), ('300', 'Gamma', 'West', '2025-02-05', '2025', 2)" &
                " INSERT INTO Learner_Info VALUES ('100', 1, 'C', '2025', 3), ('100', 2, 'C', '2025', 3), ('100', 3, 'L', '2025', 3), ('100', 6, 'C', '2025', 2), ('200', 4, 'C', '2025', 3), ('300', 5, 'C', '2025', 2)")
        ' Used at the end to browse a database between reports.
        Dim mdb = School.Make(Path.Combine(School.TempDir("reports"), "school.mdb"), "500100300", "Other School")
        Db.SignIn(wh)
        UI.OnDialog = AddressOf UI.CancelFileDialogs
        UI.Run(Sub()
                   Dim f = Forms.fMain
                   CaltaTra.modLURITS.ds.Tables.Clear() ' as a new start of the program finds it
                   ' The period the last Transfer Data or watcher Start chose.
                   CaltaTra.modLURITS.YearSelector("2025") : CaltaTra.modLURITS.MonthSelector("March")
                   Dim grid = Function() f.dgReport.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) r.Cells) ' the rows the grid shows
                   Dim columns = Function() String.Join(",", f.dgReport.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.DataPropertyName))
                   ' The theory runs both orders, so each report is checked as the first one shown
                   ' and after the other.
                   For Each learners In {learnersFirst, Not learnersFirst}
                       If learners Then
                           f.NumberOfToolStripMenuItem.PerformClick()
                           Assert.Equal("Number of Current Learners per school", f.lblR.Text)
                           Assert.Equal("district,EmisCode,SchoolName,Number_of_Learners", columns())
                           ' Only status C learners of the selected month count: 100 has 2, since
                           ' learner 3 (L) and learner 6 (month 2) drop out, and 200 has 1. Alpha
                           ' Primary sorts before Beta High.
                           Assert.Equal({"200:1", "100:2"}, grid().Select(Function(r) r("EmisCode").Value & ":" & r("Number_of_Learners").Value)) ' by school name
                       Else
                           f.SchoolsImportedThisMonthToolStripMenuItem.PerformClick()
                           Assert.Equal("List of Schools imported for this month", f.lblR.Text)
                           Assert.Equal("EmisCode,SchoolName,ImportDate", columns())
                           ' School 300 is missing because it was imported only in month 2.
                           Assert.Equal({"100 Beta High", "200 Alpha Primary"}, grid().Select(Function(r) r("EmisCode").Value & " " & r("SchoolName").Value).OrderBy(Function(x) x))
                       End If
                       Assert.True(f.btnExport.Enabled AndAlso f.dgReport.Enabled)
                   Next
                   ' Browse Database empties the shared data set; the report fills it again.
                   f.OpenFile1.FileName = mdb : UI.Click(f.btnBrowseDb)
                   f.SchoolsImportedThisMonthToolStripMenuItem.PerformClick()
                   Assert.Equal(2, grid().Count)
               End Sub)
        Assert.Empty(UI.Messages)
    End Sub

    ''' <summary>
    ''' Lists a table's columns as "name type max_length" in column order. max_length is in bytes,
    ''' so nvarchar(15) shows 30 and nvarchar(max) shows -1.
    ''' </summary>
    Private Shared Function Cols(database As String, table As String) As String
        Return String.Join(",", Db.Table(database, "SELECT c.name, t.name, c.max_length FROM sys.columns c JOIN sys.types t ON c.user_type_id = t.user_type_id " &
                                         "WHERE OBJECT_NAME(c.object_id) = @p0 ORDER BY c.column_id", table).Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1) & " " & r(2)))
    End Function

    <Fact>
    Public Sub AddTablesDynamicAddsSupportLogAndEveryMissingTableAndColumn()
        ' The archive is a separate, empty database.
        Dim wh = Db.NewWarehouse("AddW"), arch = Db.NewDatabase("AddA")
        ' Learner_Info already exists with Surname nvarchar(20). It is asserted unchanged at 40
        ' bytes even though the school file declares TEXT(50), while the missing Address columns
        ' are added.
        Db.Exec(wh, "CREATE TABLE Learner_Info (EmisCode varchar(9) NOT NULL, ImportDate smalldatetime, ImportYear nvarchar(4) NOT NULL, ImportMonth int NOT NULL, ID int, Surname nvarchar(20))")
        ' Educators covers most Jet types. Tie_Stats and Grades_Old_2019 must not be created in
        ' the warehouse, and TransactionFiles is created without its x column.
        Dim mdb = School.Make(Path.Combine(School.TempDir("addtables"), "school.mdb"), "500100200", "Hill School",
            "CREATE TABLE Educators (ID COUNTER, Surname TEXT(40), Notes MEMO, Active YESNO, Salary CURRENCY, Rating SINGLE, Score DOUBLE, Grade BYTE, Kids SHORT, Amount DECIMAL, Photo OLEOBJECT, Joined DATETIME);" &
            "CREATE TABLE Tie_Stats (x INTEGER); CREATE TABLE Grades_Old_2019 (x INTEGER); CREATE TABLE TransactionFiles (x INTEGER);")
        Db.SignIn(wh, archive:=arch)
        UI.OnDialog = AddressOf UI.CancelFileDialogs
        UI.Run(Sub()
                   Assert.True(Forms.fMain.gbArch.Enabled)
                   Forms.fMain.OpenFile1.FileName = mdb
                   UI.Click(Forms.fMain.btnAddTableDynamic)
               End Sub, DialogResult.OK, DialogResult.No)
        Assert.Equal({"WarehouseExcludeTables Table Added", "Update Archive"}, UI.Messages.Select(Function(m) m.Split(":"c)(0)))
        Dim tables = Db.Table(wh, "SELECT name FROM sys.tables").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)).ToLower).OrderBy(Function(x) x)
        ' The warehouse ends with eleven tables: the support and log tables plus the copied school
        ' tables.
        Assert.Equal({"currentextractionperiod", "databases_imported", "educators", "general_info", "learner_info", "transactionfiles", "warehouseexcludetables",
                      "warehouseimporterrors", "warehouseimportlog", "warehouseuploadversion", "warehousewatcherlog"}, tables)
        Assert.Equal(10, Db.Scalar(wh, "SELECT COUNT(*) FROM WarehouseExcludeTables"))
        ' The import columns come first. EmisCode TEXT(15) becomes nvarchar holding 30 bytes.
        Assert.Equal("ImportDate smalldatetime 4,ImportYear nvarchar 8,ImportMonth int 4,EmisCode nvarchar 30,SchoolName nvarchar 200,DateCreated datetime 8", Cols(wh, "General_Info"))
        Assert.Equal("EmisCode varchar 9,ImportDate smalldatetime 4,ImportYear nvarchar 8,ImportMonth int 4,ID int 4,Surname nvarchar 40,Address1 nvarchar 100,Address2 nvarchar 100,Address3 nvarchar 100", Cols(wh, "Learner_Info"))
        ' Type mapping traced: MEMO to nvarchar(max), YESNO to bit, CURRENCY to money, SINGLE to
        ' real, DOUBLE to float, BYTE to tinyint, SHORT to smallint, COUNTER to int. The OLEOBJECT
        ' column Photo is left out.
        Assert.Equal("EmisCode varchar 9,ImportDate smalldatetime 4,ImportYear nvarchar 8,ImportMonth int 4,ID int 4,Surname nvarchar 80,Notes nvarchar -1,Active bit 1,Salary money 8," &
                     "Rating real 4,Score float 8,Grade tinyint 1,Kids smallint 2,Amount decimal 9,Joined datetime 8", Cols(wh, "Educators"))
        Assert.DoesNotContain("x int", Cols(wh, "TransactionFiles"))
        Assert.Equal(0, Db.Scalar(arch, "SELECT COUNT(*) FROM sys.tables"))
        ' A database that cannot be opened changes nothing and is logged in the error table made above.
        UI.Run(Sub()
                   Forms.fMain.OpenFile1.FileName = mdb & ".gone"
                   UI.Click(Forms.fMain.btnAddTableDynamic)
               End Sub)
        Assert.StartsWith("CALDEMEX to EMIS Warehouse: Please consult the system Administrator with this database.", UI.Messages.Single)
        ' The failure is written to WarehouseImportErrors with the missing file's name, and the
        ' table count stays at eleven.
        Assert.Contains(".gone", CStr(Db.Scalar(wh, "SELECT ErrorMessage FROM WarehouseImportErrors")))
        Assert.Equal(11, Db.Scalar(wh, "SELECT COUNT(*) FROM sys.tables"))
    End Sub
End Class
