Imports System.Data.SqlClient
Imports CaltaTra.My.MyProject

''' <summary>The SQL Server stand-in as the tests reach it, and signing in through the Login form.</summary>
Public Module Db
    Public Const Server As String = "127.0.0.1"
    Public Const User As String = "sa"
    Public Const Password As String = "Caltatra1"

    Public Function Conn(database As String) As String
        Return "Server=" & Server & ";Database=" & database & ";User ID=" & User & ";Password=" & Password & ";"
    End Function

    ''' <summary>Runs T-SQL with @p0, @p1 ... parameters.</summary>
    Public Sub Exec(database As String, sql As String, ParamArray values() As Object)
        Using c As New SqlConnection(Conn(database)), cmd As New SqlCommand(sql, c)
            For i = 0 To values.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, values(i)) : Next
            c.Open() : cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Table(database As String, sql As String, ParamArray values() As Object) As DataTable
        Dim t As New DataTable
        Using c As New SqlConnection(Conn(database)), cmd As New SqlCommand(sql, c), da As New SqlDataAdapter(cmd)
            For i = 0 To values.Length - 1 : cmd.Parameters.AddWithValue("@p" & i, values(i)) : Next
            da.Fill(t)
        End Using
        Return t
    End Function

    Public Function Scalar(database As String, sql As String, ParamArray values() As Object) As Object
        Dim t = Table(database, sql, values)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    ''' <summary>A new, empty warehouse database with a unique name.</summary>
    Public Function NewDatabase(prefix As String) As String
        Dim name = prefix & DateTime.Now.ToString("HHmmssfff")
        Exec("master", "CREATE DATABASE [" & name & "]")
        Return name
    End Function

    ''' <summary>A new warehouse holding the version table with the program's version.</summary>
    Public Function NewWarehouse(prefix As String) As String
        Dim name = NewDatabase(prefix)
        Exec(name, "CREATE TABLE WarehouseUploadVersion ([Version] nvarchar(10))")
        Exec(name, "INSERT INTO WarehouseUploadVersion VALUES (@p0)", UI.Ask(Function()
                                                                                    Forms.Login.Show() ' Login_Load sets the version text
                                                                                    Return Forms.Login.lVersion.Text
                                                                                End Function))
        Return name
    End Function

    ''' <summary>Closes the main window's default instance and the connections a sign-in left open, as a new
    ''' start of the program finds them, so the next sign-in loads the window anew.</summary>
    Public Sub FreshMain()
        UI.Run(Sub()
                   If Forms.m_fMain IsNot Nothing Then
                       Dim m = Forms.fMain ' its folder watchers each hold an inotify instance
                       For Each w In {m.fsw1, m.fsw2, m.fsw3, m.fsw4, m.fsw5} : w.Dispose() : Next
                       m.Hide() : Forms.fMain = Nothing
                   End If
                   CaltaTra.modMultiDir.lstDirs.Clear() : CaltaTra.modMultiDir.lstFSWs.Clear()
                   CaltaTra.modLURITS.connTo.Close() : CaltaTra.modLURITS.connToArchived.Close()
                   CaltaTra.modWatcher.dsWTF.Tables.Clear() : CaltaTra.modWatcher.dsATF.Tables.Clear() : CaltaTra.modWatcher.dtLatestImport.Reset()
               End Sub)
        ' Each test's databases keep pooled sessions (one PostgreSQL session each) until closed here.
        System.Data.SqlClient.SqlConnection.ClearAllPools()
    End Sub

    ''' <summary>Fills the Login form and presses Continue (SQL Server authentication).</summary>
    Public Sub SignIn(database As String, Optional archive As String = Nothing, Optional pwd As String = Password, Optional server As String = Server, Optional answers As DialogResult() = Nothing)
        FreshMain()
        UI.Run(Sub()
                   Dim l = Forms.Login
                   If Not l.Visible Then l.Show()
                   If l.pArchived.Enabled <> (archive IsNot Nothing) Then l.pbArch_Click(Nothing, Nothing)
                   If Not l.pSQLAuthentication.Enabled Then l.pbSQL_Click(Nothing, Nothing)
                   l.txtServerName.Text = server : l.txtDatabaseName.Text = database
                   l.txtArchiveDatabase.Text = If(archive, "")
                   l.txtUserName.Text = User : l.txtPassword.Text = pwd
                   UI.Click(l.btnEnter)
               End Sub, If(answers, {}))
    End Sub
End Module
