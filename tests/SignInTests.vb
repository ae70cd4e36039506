Imports CaltaTra.My.MyProject

''' <summary>
''' Each test signs in through Db.SignIn and then reads UI.Messages, the caption and text of each
''' message box answered so far. UI.Run clears that list when it starts, so the list must be read
''' before the next UI call.
''' </summary>
Public Class SignInTests
    <Fact>
    Public Sub SignInOpensTheMainWindowAndTurnsSnapshotIsolationOn()
        Dim wh = Db.NewWarehouse("Wh")
        Db.SignIn(wh)
        Assert.Empty(UI.Messages)
        ' This check comes after the Messages check because UI.Ask goes through UI.Run, which
        ' empties the list.
        Assert.True(UI.Ask(Function() Forms.fMain.Visible AndAlso Not Forms.Login.Visible))
        ' Looks up the warehouse's snapshot isolation setting in master, matching the database by
        ' name through @p0.
        Assert.Equal("ON", Db.Scalar("master", "SELECT snapshot_isolation_state_desc FROM sys.databases WHERE name = @p0", wh))
        Assert.Contains("Database=" & wh, CaltaTra.SAMSL.ConnToString)
    End Sub

    <Fact>
    Public Sub WithoutTheVersionTableTheMainWindowOpensLockedOnItsThirdTab()
        Dim wh = Db.NewDatabase("NoT")
        Db.SignIn(wh)
        ' A bare database has no version table, so sign-in shows two boxes in this order: the
        ' failed version check, then the missing-objects notice.
        Assert.Equal({"CaltaTra: Unable to check the upload version. " & vbNewLine & "Please ensure the the database tables exist.",
                      "Missing: Please add the missing Tables/Columns/Procedures & try to log in again."}, UI.Messages)
        UI.Run(Sub()
                   Assert.Equal(2, Forms.fMain.TabControl1.SelectedIndex)
                   Assert.False(Forms.fMain.ddbMonth.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub AnotherVersionStopsTheSignInUntilThreeCtrlPressesSkipTheCheck()
        Dim wh = Db.NewWarehouse("Ver")
        ' Writing 0.1 into the version table makes the database's version differ from the tool's,
        ' and that stops the sign-in.
        Db.Exec(wh, "UPDATE WarehouseUploadVersion SET [Version] = '0.1'")
        Db.SignIn(wh)
        Assert.StartsWith("CaltaTra: The selected database uses another version (v0.1) of this upload tool. ", UI.Messages.Single)
        Assert.Contains("Please update your upload tool", UI.Messages.Single)
        UI.Run(Sub()
                   Dim l = Forms.Login
                   Assert.True(l.Visible)
                   ' Three Ctrl key presses go to the login form's private KeyDown handler through
                   ' reflection. The assertion after the loop shows that they set SAMSL.tvS.
                   For i = 1 To 3
                       l.GetType.GetMethod("btnEnter_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l, {l.btnEnter, New KeyEventArgs(Keys.ControlKey)})
                   Next
               End Sub)
        Assert.True(CaltaTra.SAMSL.tvS)
        Db.SignIn(wh)
        Assert.Contains("Skipping version check.", UI.Messages.Single)
        Assert.True(UI.Ask(Function() Forms.fMain.Visible))
        ' tvS is shared program state, so it is cleared here to keep the version check on for
        ' later tests.
        CaltaTra.SAMSL.tvS = False
    End Sub

    <Theory>
    <InlineData("Wh", "wrong", "127.0.0.1", "Please ensure that the User name and Password is correct.")>
    <InlineData("NoSuchDb", Db.Password, "127.0.0.1", "Please ensure that Database name is correct.")>
    Public Sub AFailedSignInNamesWhatToCheck(database As String, pwd As String, server As String, hint As String)
        ' For the Wh row a real warehouse is made, so the wrong password is the only fault; the
        ' NoSuchDb row names a database that is never created.
        Db.SignIn(If(database = "Wh", Db.NewWarehouse("Wh"), database), pwd:=pwd, server:=server)
        Assert.Equal({"CALDEMEX_to_Lurits: " & hint}, UI.Messages)
    End Sub
End Class
