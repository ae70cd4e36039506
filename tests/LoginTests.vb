Imports CaltaTra.My.MyProject

Public Class LoginTests
    ''' <summary>
    ''' Returns the default Login form, showing it first if it is hidden. Callers run it on the UI
    ''' thread.
    ''' </summary>
    Private Shared Function Login() As CaltaTra.Login
        If Not Forms.Login.Visible Then Forms.Login.Show()
        Return Forms.Login
    End Function

    <Fact>
    Public Sub SwitchesToggleArchivingAndSqlAuthentication()
        UI.Run(Sub()
                   Dim l = Login()
                   ' Captures whatever state earlier tests left, so the assertions work in any
                   ' order.
                   Dim arch = l.pArchived.Enabled, sql = l.pSQLAuthentication.Enabled
                   ' The click handlers are called directly with no sender or arguments. Each call
                   ' flips its panel, and a second pair of calls restores the start state.
                   l.pbArch_Click(Nothing, Nothing)
                   l.pbSQL_Click(Nothing, Nothing)
                   Assert.Equal(Not arch, l.pArchived.Enabled)
                   Assert.Equal(Not sql, l.pSQLAuthentication.Enabled)
                   ' An archive panel that was disabled and is now enabled gets the 3D border, and
                   ' one now disabled gets none.
                   Assert.Equal(If(arch, BorderStyle.Fixed3D, BorderStyle.None), l.pArchived.BorderStyle)
                   l.pbArch_Click(Nothing, Nothing)
                   l.pbSQL_Click(Nothing, Nothing)
                   Assert.Equal(arch, l.pArchived.Enabled)
                   Assert.Equal(sql, l.pSQLAuthentication.Enabled)
               End Sub)
    End Sub

    <Theory>
    <InlineData("", "db", "arch", "u", "p", "Server")>
    <InlineData(" ", "db", "arch", "u", "p", "Server")>
    <InlineData("srv", "", "arch", "u", "p", "Database")>
    <InlineData("srv", "db", "", "u", "p", "Archive Database name Empty")>
    <InlineData("srv", "db", "db", "u", "p", "Main Database and Archive Database can not have the same name")>
    <InlineData("srv", "db", "arch", " ", "p", "UserName")>
    <InlineData("srv", "db", "arch", "u", "", "Password")>
    Public Sub ContinueNamesTheFirstEmptyField(server As String, db As String, arch As String, user As String, pwd As String, expected As String)
        UI.Run(Sub()
                   Dim l = Login()
                   ' Both panels are forced on so the archive name and the SQL user and password
                   ' are checked too.
                   If Not l.pArchived.Enabled Then l.pbArch_Click(Nothing, Nothing)
                   If Not l.pSQLAuthentication.Enabled Then l.pbSQL_Click(Nothing, Nothing)
                   l.txtServerName.Text = server : l.txtDatabaseName.Text = db : l.txtArchiveDatabase.Text = arch
                   l.txtUserName.Text = user : l.txtPassword.Text = pwd
                   l.btnEnter.PerformClick()
               End Sub)
        ' Only the first failing field is reported. A lone space counts as empty for server and
        ' user, and an archive name equal to the database name gets its own message.
        Assert.Equal({"CaltaTra: " & expected}, UI.Messages)
    End Sub
End Class
