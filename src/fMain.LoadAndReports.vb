' Sets up the main form and runs the monthly SQL Server reports, the destination-schema helpers
' and the Access source picker. They share the form's connections and DataSet. connTo points at
' SQL Server and connFrom at an Access file through Jet OLE DB; ds, the adapters dasql and da, and
' the ReportB flag are also form-level. Each method reads, adds or removes tables in ds by name.
' The report handlers bind "SchoolInfo" for Tyear/Tmonth to dgReport, and AddField and SQLTable
' alter or probe destination tables on connTo. btnBrowseDb_Click opens the chosen .mdb, lists its
' tables in lstTables and reads the school name and EmisCode from its General_Info.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.IO
Imports System.Net.NetworkInformation

Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    ' Connection to the DB (Access DB to be transfered)

#Region "fsw Instances"

#End Region

    ''' <summary>
    ''' When SAMSL.tv is "NoTables" the destination lacks required objects, so the form opens on tab
    ''' index 2, calls LockStuff and asks the user to fix the database and log in again; otherwise
    ''' settings are applied and the folder lists are built.
    ''' </summary>
    Private Sub fMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lVersion.Text = Login.lVersion.Text
        lblReport.Text = "Sample"
        ' SelectedIndex is zero-based, so in March (month 3) index 2, the third entry, is
        ' selected.
        ddbMonth.SelectedIndex = Now.Month - 1
        ' With Now.Year = Y the list holds Y-1 and Y, and Y is selected; no other years can be
        ' chosen.
        ddbYear.Items.Add(Now.Year - 1)
        ddbYear.Items.Add(Now.Year)
        ddbYear.SelectedItem = Now.Year

        If SAMSL.tv <> "NoTables" Then
            applySettings()

            If ucArchTables Then
                TabControl1.SelectedIndex = 2
            End If

            'Multi-folder System
            lstDirs.Add(lblDir1)
            lstDirs.Add(lblDir2)
            lstDirs.Add(lblDir3)
            lstDirs.Add(lblDir4)
            lstDirs.Add(lblDir5)

            ' lstFSWs is filled in the same order as lstDirs above, so one index pairs fswN with
            ' lblDirN; keep the two Add sequences in step.
            lstFSWs.Add(fsw1)
            lstFSWs.Add(fsw2)
            lstFSWs.Add(fsw3)
            lstFSWs.Add(fsw4)
            lstFSWs.Add(fsw5)

            ' Keeps the first folder label's font as lnkFontLeave.
            lnkFontLeave = lblDir1.Font

        Else
            TabControl1.SelectedIndex = 2
            LockStuff()
            ' For the two named hosts (compared in lower case) or any server text containing
            ' 10.225.96, the Freestate checkbox and option are cleared and rbOther is chosen.
            If Login.txtServerName.Text.ToLower = "dbhost1.example" Or Login.txtServerName.Text.ToLower = "dbhost2.example" Or Login.txtServerName.Text.Contains("10.225.96") Then
                cbFreestate.Checked = False
                rbFS.Checked = False
                rbOther.Checked = True
            End If
            MessageBox.Show("Please add the missing Tables/Columns/Procedures & try to log in again.", "Missing", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub


    Private Sub TestModule()
        Dim cmd As New OleDbCommand
        cmd.CommandText = "select name form mysysobj"
        cmd.Connection = connFrom

    End Sub


    ''' <summary>
    ''' Lists EmisCode, SchoolName and ImportDate from General_Info for the selected Tyear/Tmonth;
    ''' ReportB picks between the first-run path and the replace path.
    ''' </summary>
    Private Sub SchoolsImportedThisMonthToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SchoolsImportedThisMonthToolStripMenuItem.Click
        Try
            ' The first run creates "SchoolInfo" in ds. Later runs replace it.
            If ReportB = False Then

                ' ConnectionString can only be assigned while the connection is closed, hence
                ' Close first; Fill then opens connTo itself and closes it again because it found
                ' it closed.
                connTo.Close()
                connTo.ConnectionString = ConnToString
                dgReport.Refresh()

                Dim SQLCmd As New SqlClient.SqlCommand
                SQLCmd.CommandText = "SELECT EmisCode,SchoolName,ImportDate FROM General_Info where ImportYear=@ImportYear" & " AND ImportMonth=@ImportMonth order by General_Info.SchoolName"
                ' Tyear & "" turns the value into a string (Nothing becomes ""), so AddWithValue
                ' sends both parameters as string values for the server to compare against the
                ' columns.
                SQLCmd.Parameters.AddWithValue("@ImportYear", Tyear & "")
                SQLCmd.Parameters.AddWithValue("@ImportMonth", Tmonth & "")
                SQLCmd.Connection = connTo
                dasql.SelectCommand = SQLCmd
                dasql.SelectCommand.CommandTimeout = connTimeout
                dasql.Fill(ds, "SchoolInfo")
                dgReport.DataSource = ds.Tables("SchoolInfo")
                btnExport.Enabled = True
                dgReport.Enabled = True
                ' ReportB is never reset here, so every later run of either report takes the Else
                ' branch.
                ReportB = True
                lblR.Text = "List of Schools imported for this month"
            Else
                connTo.Close()
                connTo.ConnectionString = ConnToString
                dgReport.Refresh()
                ' The old table goes, so Fill builds a new one with this report's columns.
                dgReport.DataSource = Nothing
                ' Both reports use the table name "SchoolInfo", so this also drops a table left by
                ' the other report.
                If ds.Tables.Contains("SchoolInfo") Then ds.Tables.Remove("SchoolInfo")
                Dim SQlCmd As New SqlClient.SqlCommand
                SQlCmd.CommandText = "SELECT EmisCode,SchoolName,ImportDate FROM General_Info where ImportYear=@ImportYear" & " AND ImportMonth=@ImportMonth"
                SQlCmd.Parameters.AddWithValue("@ImportYear", Tyear & "")
                SQlCmd.Parameters.AddWithValue("@ImportMonth", Tmonth & "")
                SQlCmd.Connection = connTo
                dasql.SelectCommand = SQlCmd
                dasql.SelectCommand.CommandTimeout = connTimeout
                dasql.Fill(ds, "SchoolInfo")
                dgReport.DataSource = ds.Tables("SchoolInfo")
                btnExport.Enabled = True
                dgReport.Enabled = True

                lblR.Text = "List of Schools imported for this month"
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Counts current learners per school for Tyear/Tmonth and binds the result to dgReport, using
    ''' the same ReportB first-run/replace scheme as the schools report.
    ''' </summary>
    Private Sub NumberOfToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumberOfToolStripMenuItem.Click
        Try
            If ReportB = False Then
                connTo.Close()
                connTo.ConnectionString = ConnToString
                dgReport.Refresh()
                Dim SqlCmd As New SqlClient.SqlCommand
                ' An inner join on EmisCode, ImportMonth and ImportYear, keeping only Status 'C';
                ' a school with 3 'C' learners and 1 other shows 3, and a school with none has no
                ' row.
                SqlCmd.CommandText = "SELECT General_Info.district,General_Info.EmisCode,General_Info.SchoolName,count(Learner_Info.LearnerId)as Number_of_Learners" & _
                " FROM Learner_Info, General_Info where General_Info.EmisCode=Learner_Info.Emiscode AND Learner_Info.ImportMonth=General_Info.ImportMonth AND Learner_Info.ImportYear=General_Info.ImportYear AND Learner_Info.Status='C' AND Learner_Info.ImportYear=@ImportYear AND Learner_Info.ImportMonth=@ImportMonth" & _
                " Group by General_Info.district,General_Info.EmisCode,General_Info.SchoolName order by General_Info.SchoolName"
                SqlCmd.Parameters.AddWithValue("@ImportYear", Tyear & "")
                SqlCmd.Parameters.AddWithValue("@ImportMonth", Tmonth & "")
                SqlCmd.Connection = connTo
                dasql.SelectCommand = SqlCmd
                dasql.SelectCommand.CommandTimeout = connTimeout
                dasql.Fill(ds, "SchoolInfo")
                dgReport.DataSource = ds.Tables("SchoolInfo")
                btnExport.Enabled = True
                dgReport.Enabled = True
                ReportB = True
                lblR.Text = "Number of Current Learners per school"

            Else
                connTo.Close()
                connTo.ConnectionString = ConnToString
                dgReport.Refresh()
                dgReport.DataSource = Nothing
                If ds.Tables.Contains("SchoolInfo") Then ds.Tables.Remove("SchoolInfo")
                Dim SqlCmd As New SqlClient.SqlCommand
                SqlCmd.CommandText = "SELECT General_Info.district,General_Info.EmisCode,General_Info.SchoolName,count(Learner_Info.LearnerId)as Number_of_Learners" & _
                " FROM Learner_Info, General_Info where General_Info.EmisCode=Learner_Info.Emiscode AND Learner_Info.ImportMonth=General_Info.ImportMonth AND Learner_Info.ImportYear=General_Info.ImportYear AND Learner_Info.Status='C' AND Learner_Info.ImportYear=@ImportYear AND Learner_Info.ImportMonth=@ImportMonth" & _
                " Group by General_Info.district,General_Info.EmisCode,General_Info.SchoolName order by General_Info.SchoolName"
                SqlCmd.Parameters.AddWithValue("@ImportYear", Tyear & "")
                SqlCmd.Parameters.AddWithValue("@ImportMonth", Tmonth & "")
                SqlCmd.Connection = connTo
                dasql.SelectCommand = SqlCmd
                dasql.SelectCommand.CommandTimeout = connTimeout
                dasql.Fill(ds, "SchoolInfo")
                dgReport.DataSource = ds.Tables("SchoolInfo")
                btnExport.Enabled = True
                dgReport.Enabled = True
                lblR.Text = "Number of Current Learners per school"

            End If
        Catch ex As Exception
            ' The test compares the message's first 20 characters, the exact length of "Cannot
            ' open database".
            Dim msg As String = ex.Message
            ' A failure to open the database goes back to Login. Other errors are shown.
            If msg.Substring(0, 20) = "Cannot open database" Then
                MsgBox("The Database could not be found on the server. Please re-enter the correct database.", MsgBoxStyle.Information, "CALDEMEX_To_Lurits")
                ' This form is hidden, not closed, so its fields such as ReportB and ds keep their
                ' values if it is shown again.
                Login.Show()
                Me.Hide()
            Else
                MsgBox(msg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Comments:
    ''' - Add the Text Field Parameter to allow users to change the size of the data type column to be added
    ''' - Change the value of the Size of the data type to be added to replace garbage value from the database as it has no value 
    ''' </summary>
    ''' <param name="m">The size of the data type </param>
    ''' <remarks>Added a parameter to the function to allow for change of the column size when adding a field </remarks>
    Private Sub AddField(ByVal table_name, ByVal column_name, ByVal fielddata_type, ByVal m)
        ' Builds one ALTER TABLE ... ADD statement from a type code and a size m, then runs it on
        ' connTo; the parameters are untyped, and the Select Case matches the code against string
        ' literals.
        Try
            Dim SqlCmd As New SqlClient.SqlCommand
            Dim SQL As String

            ' & "" turns Nothing into "", and doubling "]" keeps the name inside its brackets: a]b
            ' becomes [a]]b].
            table_name = CStr(table_name & "").Replace("]", "]]")
            column_name = CStr(column_name & "").Replace("]", "]]")

            ' "3" int, "2" smallint, "17" tinyint, "131" decimal, "4" real, "5" float, "6" money,
            ' "7" datetime, "11" bit, "130" nvarchar; any unlisted code gets nvarchar(250).
            Select Case fielddata_type
                Case "3"
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " int"
                Case "130"
                    ' m "0" gives nvarchar(MAX); any other m is pasted in, so
                    ' ("Learners","Grade","130","50") runs ALTER TABLE [Learners] add [Grade]
                    ' nvarchar(50).
                    If m = "0" Then
                        SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " nvarchar(MAX)"
                    Else
                        SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " nvarchar(" & m & ")"
                    End If
                Case "7"
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " datetime"
                Case "11"
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " bit"
                Case "2"
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " smallint"
                Case "17"
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " tinyint"
                Case "131"
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " decimal"
                Case "4"
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " real"
                Case "5"
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " float"
                Case "128"
                Case "6"
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " money"
                Case Else
                    SQL = "ALTER TABLE [" & table_name & "] add [" & column_name & "] " & " nvarchar(250)"
            End Select

            ' The isolation-level statement and the ALTER are sent together as one batch in this
            ' command.
            SqlCmd.CommandText = "SET TRANSACTION ISOLATION LEVEL READ COMMITTED; " & vbCrLf & SQL
            SqlCmd.Connection = connTo
            SqlCmd.CommandTimeout = connTimeout
            ' The connection is opened only when needed and is not closed here, so connTo stays
            ' open after a successful call.
            If connTo.State <> ConnectionState.Open Then
                connTo.Open()
            End If
            SqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            ' The error is shown, then logged through clsUploader.WriteErrorLog with SchoolEmis;
            ' it is not rethrown, so the caller continues.
            MsgBox(table_name & " could not be changed. Please contact the Administrator. Error Message: " & ex.Message, MsgBoxStyle.Information, "CALDEMEX_To_Lurits")
            Dim Uploader As New clsUploader
            Uploader.WriteErrorLog(ex.Message, SchoolEmis)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the first row of a destination table into ds as "SqlTable" so its columns can be read;
    ''' if the table does not exist, it is created with import key columns and read back.
    ''' </summary>
    Private Sub SQLTable(ByVal s_tablename)
        Try
            s_tablename = CStr(s_tablename & "").Replace("]", "]]")

            ' Remove throws when ds has no "SqlTable" yet; the empty Catch lets the first call
            ' continue.
            Try
                ds.Tables.Remove("SqlTable")
            Catch ex As Exception
            End Try

            Dim SqlCmd = New SqlClient.SqlCommand
            ' Only one row is fetched, but Fill still adds every column of the table to SqlTable.
            SqlCmd.CommandText = "select Top 1 * from [" & s_tablename & "]"
            SqlCmd.Connection = connTo
            dasql.SelectCommand = SqlCmd
            dasql.SelectCommand.CommandTimeout = connTimeout
            dasql.Fill(ds, "SqlTable")
        Catch ex As Exception
            Dim msg As String
            msg = ex.Message
            ' Only a message starting with "Invalid object name" (first 19 characters) is handled;
            ' any other error ends the method with nothing in SqlTable.
            If msg.Substring(0, 19) = "Invalid object name" Then
                Dim sqlcmds As New SqlClient.SqlCommand
                ' The name test is case-insensitive; every table except General_Info gets EmisCode
                ' varchar(9) NOT NULL in addition to ImportDate, ImportYear and ImportMonth.
                If s_tablename.ToString.ToUpper <> "GENERAL_INFO" Then
                    sqlcmds.CommandText = "Create Table [" & s_tablename & "] (EmisCode varchar(9) not null, ImportDate smalldatetime, ImportYear nvarchar(4) not null, ImportMonth int not null)"
                Else
                    sqlcmds.CommandText = "Create Table [" & s_tablename & "] (ImportDate smalldatetime, ImportYear nvarchar(4) not null, ImportMonth int not null)"
                End If
                sqlcmds.Connection = connTo
                If connTo.State <> ConnectionState.Open Then
                    connTo.Open()
                End If
                sqlcmds.ExecuteNonQuery()

                ' The new table has no rows, so this Fill yields an empty SqlTable holding just
                ' the created columns.
                sqlcmds.CommandText = "select * from [" & s_tablename & "]"
                sqlcmds.Connection = connTo

                dasql.SelectCommand = sqlcmds
                dasql.SelectCommand.CommandTimeout = connTimeout
                dasql.Fill(ds, "SqlTable")

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick an Access .mdb, opens it with vPwd, fills lstTables with its user tables
    ''' and shows the school in Label2; TestModule plays no part.
    ''' </summary>
    Private Sub btnBrowseDb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseDb.Click
        Try
            ' Every table is removed from ds first, so earlier SchoolInfo, SqlTable and GSI data
            ' is gone before the new file is read.
            ds.Tables.Clear()
            ds.Clear()
            If connFrom.State <> ConnectionState.Closed Then
                connFrom.Close()
            End If
            OpenFile1.Filter = "Access Application(*.mdb)|*.mdb"
            OpenFile1.ShowDialog()
            dbFilePath = OpenFile1.FileName()
            ' Only the exact text "OpenFileDialog1" counts as no selection; any other FileName
            ' goes on to be opened.
            If dbFilePath = "OpenFileDialog1" Then
                MsgBox("You have to select a database to import", MsgBoxStyle.Information, "CALDEMEX Warehouse")
                Exit Sub
            Else
                lblPath.Text = dbFilePath
                connFrom.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dbFilePath & ";Jet OLEDB:Database Password=" & vPwd & ";"
                ' If opening fails, passwordSwitch is called with vPwd and the string is rebuilt
                ' from vPwd; a second failure goes to the outer Catch.
                Try
                    connFrom.Open()
                Catch ex As Exception
                    passwordSwitch(vPwd)
                    connFrom.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dbFilePath & ";Jet OLEDB:Database Password=" & vPwd & ";"
                    connFrom.Open()
                End Try

                Dim dt As DataTable
                Dim row As DataRow

                ' The fourth restriction, "TABLE", limits the schema rows to user tables; names
                ' containing "MSys" are skipped as well below.
                dt = connFrom.GetSchema(OleDbMetaDataCollectionNames.Tables, New String() {Nothing, Nothing, Nothing, "TABLE"})

                lstTables.Items.Clear()

                ' Entry 0 is the "Select All Tables" item, so real tables start at index 1, and
                ' the count in Label2 is one more than the table count: 4 tables give 5.
                lstTables.Items.Add("Select All Tables")

                For Each row In dt.Rows
                    If Not row("Table_Name").ToString.Contains("MSys") Then
                        lstTables.Items.Add(row("Table_Name").ToString)
                    End If
                Next

                ' With cbFreestate checked, every entry, entry 0 included, is ticked and the list
                ' is disabled so the selection cannot change.
                If cbFreestate.Checked = True Then
                    lstTables.Enabled = False
                    For k As Integer = 0 To lstTables.Items.Count - 1
                        lstTables.SetItemChecked(k, True)
                        TableSelected = True
                    Next
                Else
                    lstTables.Enabled = True
                End If


                Label2.Text = lstTables.Items.Count
                ' Closing here does not block the GSI read: OleDbDataAdapter.Fill opens a closed
                ' connection itself and closes it again.
                connFrom.Close()
                btnTransferData.Enabled = True
                btnTransferData.BackColor = Color.FromArgb(95, 148, 95)
                Label2.Visible = True

                ' add code to retrieve schoolname and Emiscode
                Dim SqlCmd1 As New OleDbCommand
                SqlCmd1.CommandText = "Select SchoolName, EmisCode From General_Info"
                SqlCmd1.Connection = connFrom
                da.SelectCommand = SqlCmd1
                ' An .mdb without General_Info makes this Fill throw; the outer Catch then reports
                ' it after the transfer button has already been enabled.
                da.Fill(ds, "GSI")
                If ds.Tables("GSI").Rows.Count > 0 Then
                    Label2.Text = ""
                    ' Columns 0 and 1 follow the SELECT order, so Label2 shows "SchoolName:
                    ' EmisCode" from the first row only.
                    Label2.Text = ds.Tables("GSI").Rows(0)(0) & ": " & ds.Tables("GSI").Rows(0)(1)
                Else
                    Label2.Text = ""
                    ' For a file named abc.mdb this shows "abc's database is empty. ".
                    Label2.Text = Path.GetFileNameWithoutExtension(dbFilePath) & "'s database is empty. "
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Dim Uploader As New clsUploader
            ' The log receives Label2's text as it stands when the error occurs: the table count,
            ' the school line, the empty-database message or whatever was there before.
            Uploader.WriteErrorLog(ex.Message, Label2.Text)
        End Try

    End Sub

End Class
