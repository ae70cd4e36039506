''' <summary>Update the archive's tables and columns, Archive all data (or delete without archiving).</summary>
Public Class ArchiveTests
    ''' <summary>
    ''' Runs the query on the named database and returns the first column of every row as text, in
    ''' the order the query gives.
    ''' </summary>
    Private Shared Function Col(d As String, sql As String) As String()
        Return Db.Table(d, sql).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToArray
    End Function

    ''' <summary>
    ''' Checks the comma-joined ImportMonth lists of both tables: w for the warehouse and, when
    ''' given, a for the archive; leaving a out skips the archive, which matters while it has no
    ''' tables.
    ''' </summary>
    Private Shared Sub AssertMonths(wh As String, arch As String, w As String, Optional a As String = Nothing)
        For Each t In {"General_Info", "Learner_Info"}
            Assert.Equal(w, String.Join(",", Col(wh, "SELECT ImportMonth FROM " & t & " ORDER BY 1")))
            If a IsNot Nothing Then Assert.Equal(a, String.Join(",", Col(arch, "SELECT ImportMonth FROM " & t & " ORDER BY 1")))
        Next
    End Sub

    <Fact>
    Public Sub UpdateArchiveAddsTablesThenNewAndWiderColumns()
        Dim arch = Db.NewDatabase("Arc")
        Dim wh = ImportTests.Warehouse(ImportTests.MakeSchool("arc1"), arch)
        ' Joins tables added, columns added, columns altered, the two counters, the progress value
        ' and the action text, so one string checks a whole Update Archive run.
        Dim labels = Function(f As CaltaTra.fMain) String.Join(" ", f.lbltAdded.Text, f.lblcAdded.Text, f.lblcAltered.Text, f.lblT1.Text, f.lblT2.Text, f.pbArch.Value, f.lblAction.Text)
        ' On an empty archive the run adds 4 tables and no columns, and the counters and bar reach
        ' 4.
        Assert.Equal("4 0 0 4 4 4 Done", UI.Ask(Function()
                                                    UI.Click(MainTests.Main().btnArchive)
                                                    Return labels(MainTests.Main())
                                                End Function))
        ' One line per column as table.column type max_length; max_length counts bytes, so
        ' nvarchar(100) shows as 200 and a MAX column as -1.
        Dim cols = "SELECT OBJECT_NAME(c.object_id) + '.' + c.name + ' ' + t.name + ' ' + CAST(c.max_length AS varchar(9)) FROM sys.columns c JOIN sys.types t ON " &
            "c.user_type_id = t.user_type_id WHERE OBJECT_NAME(c.object_id) IN ('AbsenteeStatistics', 'Databases_Imported', 'General_Info', 'Learner_Info') ORDER BY 1"
        ' The archive must end with exactly the tables spLIA_TableNames lists, and the same column
        ' types and lengths.
        Assert.Equal(Col(wh, "EXEC spLIA_TableNames"), Col(arch, "SELECT name FROM sys.tables ORDER BY name"))
        Assert.Equal(Col(wh, cols), Col(arch, cols))
        ' A column the warehouse widened, a fixed-length one, an archive MAX column that stays, one that Add Tables adds,
        ' then Add Tables' offer to update the archive.
        Db.Exec(wh, "ALTER TABLE Learner_Info ALTER COLUMN Surname nvarchar(100) ALTER TABLE Learner_Info ADD Code nchar(3)")
        Db.Exec(arch, "ALTER TABLE Learner_Info ALTER COLUMN Address1 nvarchar(max)")
        ' The Yes answers the offer to update the archive, so Update Archive runs again from
        ' inside Add Tables.
        ImportTests.AddTables(ImportTests.MakeSchool("arc1b", "ALTER TABLE Learner_Info ADD Grade TEXT(5);"), DialogResult.Yes)
        Assert.Equal("Update Archive: Finished Altering the Warehouse Database, would you like to update the Archive Database aswell?", UI.Messages.Single)
        ' The second run adds 2 columns and alters 1, the widened Surname; the archive's MAX
        ' Address1 is not narrowed back to 100 bytes.
        Assert.Equal("4 2 1 4 4 4 Done", UI.Ask(Function() labels(MainTests.Main())))
        Assert.Equal(Col(wh, cols).Except({"Learner_Info.Address1 nvarchar 100"}), Col(arch, cols).Except({"Learner_Info.Address1 nvarchar -1"}))
        Assert.Contains("Learner_Info.Surname nvarchar 200", Col(arch, cols))
        Assert.Contains("Learner_Info.Address1 nvarchar -1", Col(arch, cols))
    End Sub

    <Fact>
    Public Sub ArchiveAllMovesOlderImportsOrDeletesThemWithoutArchiving()
        Dim s = ImportTests.MakeSchool("arc2")
        Dim arch = Db.NewDatabase("Arc")
        Dim wh = ImportTests.Warehouse(s, arch)
        ' Two months give Archive All an older month (2) to move and a newest one (3) to keep.
        ImportTests.Transfer(s, 2, 2025)
        ImportTests.Transfer(s, 3, 2025)
        ' The archive has no tables yet: nothing moves.
        UI.Run(Sub() UI.Click(MainTests.Main().btnArchData))
        Assert.Equal("Archive All Failure: Aborting Archive - At least one table(AbsenteeStatistics) was found not to exist in the Archive Database" & vbCrLf, UI.Messages.Single)
        ' The abort moved nothing, and the archive is not read since it has no tables.
        AssertMonths(wh, arch, "2,3")
        ' Signing in again goes through FreshMain, so the main window is loaded anew.
        Db.SignIn(wh, arch)
        UI.Run(Sub()
                   UI.Click(MainTests.Main().btnArchive)
                   UI.Click(MainTests.Main().btnArchData)
               End Sub)
        Assert.Equal("Archive All Complete: Archive Complete - The archiving is done!" & vbCrLf, UI.Messages.Single)
        ' Only the newest month stays in the warehouse and month 2 is in the archive, while
        ' Databases_Imported still lists both.
        AssertMonths(wh, arch, "3", "2")
        Assert.Equal("2,3", String.Join(",", Col(wh, "SELECT ImportMonth FROM Databases_Imported ORDER BY 1")))
        ' The window is unlocked again: the user goes on to the Import Database tab and imports.
        Assert.True(UI.Ask(Function()
                               ' Picks whichever tab is not showing, so the switch is a real
                               ' change.
                               Dim m = MainTests.Main(), t = m.TabControl1, other = If(t.SelectedIndex = 0, 1, 0)
                               t.SelectedIndex = other
                               Return t.SelectedIndex = other AndAlso m.ddbMonth.Enabled
                           End Function))
        ' An older month imported again and archived again replaces the archive's copy.
        ImportTests.Transfer(s, 2, 2025, DialogResult.Yes)
        UI.Run(Sub() UI.Click(MainTests.Main().btnArchData))
        Assert.Contains("Previously Archived - There is already data backed up in the Learner_Info table", UI.Messages.Single)
        Assert.EndsWith("Archive Complete - The archiving is done!" & vbCrLf, UI.Messages.Single)
        ' The archive holds month 2 once, "2" and not "2,2", so the new copy replaced the old.
        AssertMonths(wh, arch, "3", "2")
        ImportTests.Transfer(s, 1, 2025, DialogResult.Yes)
        ' Deleting without archiving warns first; No leaves archiving on.
        UI.Run(Sub() MainTests.Main().cbArchDelData.Checked = True, DialogResult.No)
        Assert.Equal("WARNING: This will delete the old data in your Warehouse without Archiving!" & vbNewLine & vbNewLine & "Are your sure you want to disable Archiving?", UI.Messages.Single)
        ' No to the warning must put the check box back off.
        Assert.False(UI.Ask(Function() MainTests.Main().cbArchDelData.Checked))
        UI.Run(Sub()
                   MainTests.Main().cbArchDelData.Checked = True
                   UI.Click(MainTests.Main().btnArchData)
               End Sub, DialogResult.Yes)
        ' The warning comes first here, so the completion is checked as the last message.
        Assert.Equal("Archive All Complete: Archive Complete - The archiving is done!" & vbCrLf, UI.Messages.Last)
        ' Month 1 left the warehouse without reaching the archive.
        AssertMonths(wh, arch, "3", "2")
        ' An archive table whose columns differ from the warehouse's stops the archiving.
        ImportTests.Transfer(s, 1, 2025, DialogResult.Yes)
        Db.Exec(arch, "ALTER TABLE Learner_Info ADD Extra int")
        UI.Run(Sub()
                   ' Archiving is back on, so Archive All compares the tables before moving
                   ' anything.
                   MainTests.Main().cbArchDelData.Checked = False
                   UI.Click(MainTests.Main().btnArchData)
               End Sub)
        Assert.Equal("Archive All Failure: Aborting Archive - The Fields for the table Learner_Info do not match in both databases." & vbCrLf, UI.Messages.Single)
        ' The abort leaves months 1 and 3 in the warehouse and 2 in the archive.
        AssertMonths(wh, arch, "1,3", "2")
    End Sub
End Class
