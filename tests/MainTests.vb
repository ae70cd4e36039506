Imports CaltaTra.My.MyProject

Public Class MainTests
    ''' <summary>
    ''' Returns the default fMain, showing it first if it is hidden. It is meant to run on the UI
    ''' thread.
    ''' </summary>
    Friend Shared Function Main() As CaltaTra.fMain
        If Not Forms.fMain.Visible Then Forms.fMain.Show()
        Return Forms.fMain
    End Function

    <Fact>
    Public Sub BrowseDatabaseListsUserTablesAndTheSchool()
        Dim db = School.Make(Path.Combine(School.TempDir("browse"), "school.mdb"), "500123456", "Green Valley Primary")
        UI.OnDialog = AddressOf UI.CancelFileDialogs
        UI.Run(Sub()
                   Dim f = Main()
                   f.cbFreestate.Checked = True
                   f.OpenFile1.FileName = db
                   UI.Click(f.btnBrowseDb)
                   ' The "Select" entry sorts first through an empty key and the tables follow by
                   ' name. MSysObjects, which exists in the file, must not be listed.
                   Assert.Equal({"Select All Tables", "General_Info", "Learner_Info"}, f.lstTables.Items.Cast(Of String).OrderBy(Function(x) If(x.StartsWith("Select"), "", x)))
                   ' All three entries start checked and the list is disabled.
                   Assert.Equal(3, f.lstTables.CheckedItems.Count)
                   Assert.False(f.lstTables.Enabled)
                   ' The label shows the school's name, then its EMIS code.
                   Assert.Equal("Green Valley Primary: 500123456", f.Label2.Text)
               End Sub)
        Assert.Empty(UI.Messages)
    End Sub

    <Fact>
    Public Sub HelpImageOpensTheColourLegend()
        Dim shown As Boolean
        UI.OnDialog = Function(d)
                          ' Sets shown and closes the dialog only for the colour legend. Returning
                          ' shown claims only that dialog.
                          If TypeOf d Is CaltaTra.dColors Then shown = True : d.Close()
                          Return shown
                      End Function
        UI.Run(Sub() UI.Click(Main().pbHelp))
        Assert.True(shown)
    End Sub
End Class
