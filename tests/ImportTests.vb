''' <summary>Transfer Data and Create Procedures, on warehouses the program makes (Add Tables: Dynamic, Create Procedures).</summary>
Public Class ImportTests
    ''' <summary>
    ''' Emis is the code MakeSchool gives the school, matched against EmisCode by AssertCounts; Done
    ''' is the last message of a transfer that went through.
    ''' </summary>
    Friend Const Emis As String = "500123456", Done As String = "Database Transfer: Transfer is done"
    ''' <summary>
    ''' Written in the school database's own DDL (TEXT(n), DOUBLE) and appended by MakeSchool to
    ''' every school.
    ''' </summary>
    Friend Const Attendance As String = "CREATE TABLE AbsenteeStatistics (Id INTEGER, WeekId DATETIME, Grade TEXT(5), Class TEXT(5), Gender TEXT(1), TotalAbsent INTEGER, " &
        "TotalAttended INTEGER, PossAttended INTEGER, Days INTEGER, AveAttended DOUBLE, Enrolment INTEGER, Datayear TEXT(4));"

    ''' <summary>A school database with the General_Info columns the views and the upload read.</summary>
    Friend Shared Function MakeSchool(name As String, Optional extra As String = "") As String
        ' Ten TEXT(50) columns, one ALTER TABLE statement each, concatenated ahead of the two
        ' typed columns and the attendance table.
        Dim cols = "District,District5,Address3,TelCode1,Telephone1,FaxCode,Fax,ExamCentreNumber,EMail,EmailAlt".Split(","c).Select(Function(c) "ALTER TABLE General_Info ADD " & c & " TEXT(50);")
        ' extra goes last, after the attendance table, so it may use any table made before it.
        Return School.Make(Path.Combine(School.TempDir(name), "school.mdb"), Emis, "Green Valley Primary", String.Concat(cols) &
            "ALTER TABLE General_Info ADD TSSchoolStatus SMALLINT;ALTER TABLE General_Info ADD SpecialReport BIT;" & Attendance & extra)
    End Function

    ''' <summary>Runs a click on the main window with the file dialog's FileName set.</summary>
    Private Shared Sub Click(file As String, act As Action(Of CaltaTra.fMain), answers() As DialogResult)
        UI.OnDialog = AddressOf UI.CancelFileDialogs
        UI.Run(Sub()
                   Dim f = MainTests.Main()
                   ' The path is set before the action runs, so the click finds it already in
                   ' OpenFile1.FileName.
                   f.OpenFile1.FileName = file
                   act(f)
               End Sub, answers)
    End Sub

    Friend Shared Sub AddTables(school As String, ParamArray answers() As DialogResult)
        ' The answers go to the messages Add Tables shows, in the order they come.
        Click(school, Sub(f) UI.Click(f.btnAddTableDynamic), answers)
    End Sub

    ''' <summary>Create Procedures with every box checked, the FS or the Other choice.</summary>
    Friend Shared Sub Procedures(fs As Boolean, ParamArray answers() As DialogResult)
        ' No file path is set, since Create Procedures reads none; fs picks FS over Other.
        Click("", Sub(f)
                      If fs Then f.rbFS.Checked = True Else f.rbOther.Checked = True
                      For Each c In {f.cbSP_TNames, f.cbSP_TColumns, f.cbVW_TsColumns, f.cbVW_NotLatest, f.cbVW_LatestAll} : c.Checked = True : Next
                      UI.Click(f.btnProc)
                  End Sub, answers)
    End Sub

    ''' <summary>
    ''' Makes a versioned warehouse, signs in (with the archive when given), adds the school's
    ''' tables and creates the procedures with the Other choice: the setup most tests here start
    ''' from.
    ''' </summary>
    Friend Shared Function Warehouse(school As String, Optional archive As String = Nothing) As String
        Dim wh = Db.NewWarehouse("Imp")
        Db.SignIn(wh, archive)
        ' The No declines the offer to update the archive, so a passed archive stays without
        ' tables until Update Archive runs, which the Archive All test relies on.
        AddTables(school, DialogResult.OK, DialogResult.No)
        Procedures(False)
        ' Create Procedures must end with exactly one message.
        Assert.Equal("Done: Completed", UI.Messages.Single)
        Return wh
    End Function

    ''' <summary>Browse Database, every table, month and year (a later year is added to try a future date in December), Transfer Data.</summary>
    Friend Shared Sub Transfer(school As String, month As Integer, year As Integer, ParamArray answers() As DialogResult)
        Click(school, Sub(f)
                          UI.Click(f.btnBrowseDb)
                          For i = 0 To f.lstTables.Items.Count - 1 : f.lstTables.SetItemChecked(i, True) : Next
                          ' Months are indexed from January at 0, so month 3 selects index 2.
                          f.ddbMonth.SelectedIndex = month - 1
                          ' A year the drop-down lacks, such as next year when next month falls in
                          ' January, is added before selecting it.
                          If Not f.ddbYear.Items.Contains(year) Then f.ddbYear.Items.Add(year)
                          f.ddbYear.SelectedItem = year
                          UI.Click(f.btnTransferData)
                      End Sub, answers)
    End Sub

    ''' <summary>
    ''' Each of the four tables must hold exactly n rows with this school's code, the year passed as
    ''' text and the month; the table name is the failure text.
    ''' </summary>
    Private Shared Sub AssertCounts(wh As String, month As Integer, n As Integer, Optional year As Integer = 2025)
        For Each t In {"General_Info", "Databases_Imported", "WarehouseImportLog", "Learner_Info"}
            Assert.True(n = CInt(Db.Scalar(wh, "SELECT COUNT(*) FROM " & t & " WHERE EmisCode = @p0 AND ImportYear = @p1 AND ImportMonth = @p2", Emis, year.ToString, month)), t)
        Next
    End Sub

    <Fact>
    Public Sub TransferDataImportsTheSchoolOncePerMonth()
        Dim s = MakeSchool("imp1")
        Dim wh = Warehouse(s)
        CaltaTra.modWatcher.stopIT = True ' as stopping the watcher leaves it
        Transfer(s, 3, 2025)
        ' A first import of a month gives only the first-time notice and then Done.
        Assert.Equal({"CaltaTra: This is the first time import of this school's data for the selected month", Done}, UI.Messages)
        AssertCounts(wh, 3, 1)
        ' A joined General_Info and Learner_Info row: status 9, an empty SpecialReport (hence two
        ' spaces) and the learner's surname.
        Assert.Equal("Green Valley Primary 9  Mokoena", String.Join(" ", Db.Table(wh, "SELECT SchoolName, TSSchoolStatus, SpecialReport, Surname FROM General_Info, Learner_Info").Rows(0).ItemArray))
        ' Transfer Data is disabled once a transfer finishes.
        Assert.False(UI.Ask(Function() MainTests.Main().btnTransferData.Enabled))
        ' The same month again asks: No keeps the first import, Yes replaces it.
        Transfer(s, 3, 2025, DialogResult.No)
        Assert.StartsWith("Imported School: The school info was imported/updated on ", UI.Messages(0))
        Assert.Equal("Data Import: No import was made.", UI.Messages(1))
        ' Marks the stored rows so the Yes import below can be seen replacing them.
        Db.Exec(wh, "UPDATE Learner_Info SET Surname = 'old'")
        Transfer(s, 3, 2025, DialogResult.Yes)
        Assert.Equal(Done, UI.Messages.Last)
        ' Still one row per table: the Yes import replaced the first instead of adding to it.
        AssertCounts(wh, 3, 1)
        Assert.Equal("Mokoena", Db.Scalar(wh, "SELECT Surname FROM Learner_Info"))
        ' Extracted to LURITS without feedback: it cannot be overwritten.
        Db.Exec(wh, "UPDATE Databases_Imported SET DateExtracted = GetDate()")
        Transfer(s, 3, 2025, DialogResult.Yes)
        Assert.Equal({"Cannot Import: This schools has already been extracted to LURITS and can not be overwritten", "Data Import: No import was made."}, UI.Messages.Skip(1))
        ' An older month than the newest import asks first.
        Transfer(s, 2, 2025, DialogResult.No)
        ' With No the month-2 import is refused after the newer-import question.
        Assert.Equal({"Imported School: There is a newer import for this school on 2025/3. Do you want to continue with the export?", "Data Import: Nothing was Imported"}, UI.Messages)
        AssertCounts(wh, 2, 0)
        ' Yes imports it; a month before the current extraction period gets status 7.
        Db.Exec(wh, "INSERT INTO CurrentExtractionPeriod VALUES (3, 2025, GetDate())")
        Transfer(s, 2, 2025, DialogResult.Yes)
        Assert.Equal(Done, UI.Messages.Last)
        AssertCounts(wh, 2, 1)
        ' Status 7 here, against 9 for the month-3 import above.
        Assert.Equal("7", Db.Scalar(wh, "SELECT TSSchoolStatus FROM General_Info WHERE ImportMonth = 2").ToString)
    End Sub

    <Fact>
    Public Sub SelectAllTablesChecksEveryTableAndTransferNeedsOne()
        Db.SignIn(Db.NewWarehouse("Sel"))
        Click(MakeSchool("imp0"), Sub(f)
                                      UI.Click(f.btnBrowseDb)
                                      Dim l = f.lstTables, n = l.Items.Count
                                      ' Checking and selecting item 0 checks every item, so item 0
                                      ' acts as select-all.
                                      l.SetItemChecked(0, True) : l.SelectedIndex = 0
                                      Assert.Equal(n, l.CheckedItems.Count)
                                      ' Selecting item 2 unchecks it and item 0, leaving n - 2
                                      ' checked.
                                      l.SelectedIndex = 2
                                      Assert.False(l.GetItemChecked(0) OrElse l.GetItemChecked(2))
                                      Assert.Equal(n - 2, l.CheckedItems.Count)
                                      ' Selecting item 0 again, now unchecked, clears every check.
                                      l.SelectedIndex = 0
                                      Assert.Equal(0, l.CheckedItems.Count)
                                      ' With nothing checked the transfer must stop with the one
                                      ' selection message.
                                      UI.Click(f.btnTransferData)
                                  End Sub, {})
        Assert.Equal("Table selection: Please select at least one table from the list box to import.", UI.Messages.Single)
    End Sub

    <Fact>
    Public Sub AFailingTableRollsTheWholeImportBack()
        ' A Learner_Info row with a 60-character value, which this test expects to make the
        ' Learner_Info import fail.
        Dim s = MakeSchool("imp2", "INSERT INTO Learner_Info VALUES (2, '" & New String("x"c, 60) & "', 'a', 'b', 'c');")
        Dim wh = Warehouse(s)
        Transfer(s, 3, 2025)
        Assert.Contains("There was an ERROR importing Learner_Info. ", UI.Messages(1))
        Assert.Equal("Database Transfer: An error occurred. Nothing has been imported.  Please reimport again", UI.Messages(2))
        ' None of the four tables keeps month-3 rows, although only Learner_Info failed.
        AssertCounts(wh, 3, 0)
        ' The error text is still in WarehouseImportErrors after the rollback.
        Assert.Contains("There was an ERROR importing Learner_Info", CStr(Db.Scalar(wh, "SELECT ErrorMessage FROM WarehouseImportErrors")))
    End Sub

    <Fact>
    Public Sub ATableTheWarehouseLacksIsSkipped()
        Dim wh = Warehouse(MakeSchool("imp6"))
        ' The second school has a [Paste Errors] table the warehouse was never given, yet the
        ' transfer ends with Done.
        Transfer(MakeSchool("imp7", "CREATE TABLE [Paste Errors] (x INTEGER);INSERT INTO [Paste Errors] VALUES (1);"), 3, 2025)
        Assert.Equal(Done, UI.Messages.Last)
        AssertCounts(wh, 3, 1)
    End Sub

    <Fact>
    Public Sub AFutureMonthIsImportedOnlyWhenConfirmed()
        Dim s = MakeSchool("imp3")
        Dim wh = Warehouse(s)
        ' Next month from now, which in December falls in the next year; Transfer adds that year
        ' to the drop-down.
        Dim m = Now.AddMonths(1)
        ' No to the future-date warning gives the wrong-date message and imports nothing.
        Transfer(s, m.Month, m.Year, DialogResult.No)
        Assert.Equal({"Are you sure you want to import for a date in the future?: WARNING: The Import Month/Year is in the future.",
                      "Wrong Import date: Your month and year can not be in the future. Please select other values"}, UI.Messages)
        AssertCounts(wh, m.Month, 0, m.Year)
        Transfer(s, m.Month, m.Year, DialogResult.Yes)
        AssertCounts(wh, m.Month, 1, m.Year)
    End Sub

    <Fact>
    Public Sub CreateProceduresAsksBeforeDroppingAndMakesTheFreeStateProcedures()
        Dim s = MakeSchool("imp5")
        Dim wh = Warehouse(s)
        Dim names = Function(kind As String) Db.Table(wh, "SELECT name FROM sys." & kind & " ORDER BY name").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)))
        ' Warehouse ran Create Procedures with the Other choice, which made two procedures and
        ' four views.
        Assert.Equal({"spLIA_TableColumns", "spLIA_TableNames"}, names("procedures"))
        Assert.Equal({"vw_LatestImportAllYears", "vw_LatestImportAllYears_NoDetail", "vwLIA_NotLatestImportAll", "vwLIA_TablesColumns"}, names("views"))
        ' The recorded creation time and the 20 ms pause let the check below tell that
        ' vwLIA_TablesColumns was really recreated.
        Dim created = CDate(Db.Scalar(wh, "SELECT create_date FROM sys.views WHERE name = 'vwLIA_TablesColumns'"))
        Threading.Thread.Sleep(20)
        ' FS: each existing object asks first (Yes for vwLIA_TablesColumns and both latest-import views).
        Procedures(True, DialogResult.No, DialogResult.No, DialogResult.Yes, DialogResult.No, DialogResult.Yes, DialogResult.Yes)
        Assert.Equal({"spLIA_TableNames", "spLIA_TableColumns", "vwLIA_TablesColumns", "vwLIA_NotLatestImportAll", "vw_LatestImportAllYears", "vw_LatestImportAllYears_NoDetail"}.
                     Select(Function(n) "Drop it: " & n & " already exists, recreate it?").Append("Done: Completed"), UI.Messages)
        ' The FS choice adds the three sp_Latest procedures; the view names stay the same.
        Assert.Equal({"sp_LatestAttendance", "sp_LatestAttendanceCount", "sp_LatestMarkCount", "spLIA_TableColumns", "spLIA_TableNames"}, names("procedures"))
        Assert.Equal({"vw_LatestImportAllYears", "vw_LatestImportAllYears_NoDetail", "vwLIA_NotLatestImportAll", "vwLIA_TablesColumns"}, names("views"))
        ' The query only runs if the recreated view has a SubDC column, and it has no rows yet.
        Assert.Equal(0, Db.Scalar(wh, "SELECT COUNT(SubDC) FROM vw_LatestImportAllYears")) ' the Free State view, on the province's school list
        ' Recreated after Yes, so its creation time is later than the one recorded before.
        Assert.True(CDate(Db.Scalar(wh, "SELECT create_date FROM sys.views WHERE name = 'vwLIA_TablesColumns'")) > created)
        ' A Free State import marks the school special: status 7.
        Transfer(s, 3, 2025)
        Assert.Equal(Done, UI.Messages.Last)
        ' Status 7 and SpecialReport True, against 9 and an empty SpecialReport after an Other
        ' import.
        Assert.Equal("7 True", String.Join(" ", Db.Table(wh, "SELECT TSSchoolStatus, SpecialReport FROM General_Info").Rows(0).ItemArray))
    End Sub
End Class
