' Runs the main form's import and warehouse-maintenance actions. A manual import builds a
' clsUploader from the chosen Access file, checks the table selection and the period, and loads
' the main table. It then opens a snapshot transaction, bulk-loads each checked table, and commits
' only when bCommit is still True. The schema sync reads the Access schema and adds missing tables
' and columns to the SQL Server warehouse, after creating bookkeeping and log tables. The watcher
' region starts and stops the tmUpdate and tmUpload timers. These handlers share module-level
' state such as ds, dsWTF, dtLatestImport, connTo, TableSelected and stopIT.
Imports System.Data.SqlClient

Imports CaltaTra.modSQL
Imports CaltaTra.modLURITS
Imports CaltaTra.modETL
Imports CaltaTra.modWatcher


Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    Private Sub btnTransferData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransferData.Click
        Dim upload As New clsUploader
        Try

            ' slash is the index just after the last backslash. For "C:\data\school.mdb",
            ' LastIndexOf gives 7, so slash is 8 and uDb becomes "school.mdb". With no backslash,
            ' LastIndexOf gives -1, slash is 0, and uDb is the whole text.
            Dim slash As Integer = lblPath.Text.LastIndexOf("\") + 1
            upload.connToU.ConnectionString = SAMSL.ConnToString
            upload.fromThread = False
            upload.uFS = cbFreestate.Checked
            upload.uSpec = cbFreestate.Checked
            upload.uPath = lblPath.Text
            upload.uDb = Me.lblPath.Text.Substring(slash, lblPath.Text.Length - slash)
            upload.udbPass = vPwd

            ' The SQL connection must be open before BeginTransaction is called further down.
            If upload.connToU.State <> ConnectionState.Open Then upload.connToU.Open()

            ' The selectors run before CheckValidDate, which judges the chosen month and year
            ' against the present, as its failure message states.
            MonthSelector(Me.ddbMonth.SelectedItem.ToString)
            YearSelector(Me.ddbYear.SelectedItem.ToString)
            Dim l As Integer = 0
            Dim success As Boolean = False
            ' TableSelected is reset here and handed to CheckTableSelection, and the branch below
            ' reads it afterwards.
            TableSelected = False
            ' A stop left by the watcher (stopIT) is not meant for an import by hand.
            stopIT = False
            CheckTableSelection(TableSelected)
            If TableSelected Then
                If CheckValidDate() Then
                    ' LoadMainTable fills ds and returns the school code. The next line reads row
                    ' 0 of GeneralSchoolInfo, so an empty table throws and lands in the outer
                    ' Catch.
                    SchoolEmis = upload.LoadMainTable(ds)
                    Me.Label2.Text = ds.Tables("GeneralSchoolInfo").Rows(0)("EmisCode")

                    'Load warehouse tables/fields
                    dsWTF.Tables.Clear()
                    dtLatestImport.Rows.Clear()
                    ' When loadView returns False, the getTables refresh is skipped and the import
                    ' carries on.
                    If loadView(False, True, SchoolEmis) Then
                        If Not getTables("Warehouse") Then
                            MsgBox("Unable to retrieve Warehouse table/field names", MsgBoxStyle.Information, "Tables/Fields")
                            Exit Sub
                        End If
                    End If

                    ' When CheckIfOlder returns True, nothing is imported and success stays False,
                    ' so the commit block below is skipped.
                    If Not upload.CheckIfOlder(SchoolEmis) Then
                        ' bCommit starts True here. The table loop stops once it is no longer
                        ' True, and the block after the branches chooses Commit or Rollback from
                        ' it.
                        upload.sqlUMaintrans = upload.connToU.BeginTransaction(IsolationLevel.Snapshot)
                        upload.bCommit = True
                        upload.CheckIfImported(success, SchoolEmis, ds)

                        If success Then
                            ' The loop walks item indices in list order and imports only the
                            ' checked ones. Once bCommit turns False, the remaining tables are not
                            ' attempted.
                            While l < lstTables.Items.Count And upload.bCommit = True
                                If Me.lstTables.GetItemChecked(l) = True Then
                                    upload.SelectTableBulk(lstTables.Items(l), SchoolEmis, ds)
                                End If
                                l = l + 1
                            End While

                        Else
                            MsgBox("No import was made.", MsgBoxStyle.Information, "Data Import")
                            ' This rolls back the transaction opened above, because
                            ' CheckIfImported did not report success.
                            upload.sqlUMaintrans.Rollback()
                        End If
                    Else
                        MsgBox("Nothing was Imported", MsgBoxStyle.Information, "Data Import")
                    End If
                Else
                    success = False
                    MsgBox("Your month and year can not be in the future. Please select other values", MsgBoxStyle.Information, "Wrong Import date")
                End If
            Else
                MsgBox("Please select at least one table from the list box to import.", MsgBoxStyle.Information, "Table selection")
            End If
            ' success is True only when CheckIfImported reported it, so a commit or rollback here
            ' always has a transaction from the snapshot step.
            If success Then
                If upload.bCommit Then
                    upload.sqlUMaintrans.Commit()
                    MsgBox("Transfer is done", MsgBoxStyle.Information, "Database Transfer")
                Else
                    upload.sqlUMaintrans.Rollback()
                    MsgBox("An error occurred. Nothing has been imported.  Please reimport again", MsgBoxStyle.Information, "Database Transfer")
                End If
                sStrip1.Refresh()
                lblstatus1.Text = ""
                pb.Value = 0
            End If

            ' After any run with tables selected, the transfer button is disabled and the two ds
            ' tables are emptied. The inner Try ignores a table that does not exist.
            If TableSelected Then
                Try
                    Me.btnTransferData.Enabled = False
                    Me.btnTransferData.BackColor = Color.FromArgb(125, 166, 125)
                    ds.Tables("GeneralSchoolInfo").Clear()
                    ds.Tables("General").Clear()
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
            ' The rollback happens only when a transaction was started. The error is then shown
            ' and logged with the current SchoolEmis.
            If Not upload.sqlUMaintrans Is Nothing Then upload.sqlUMaintrans.Rollback()
            MsgBox(ex.Message)
            upload.WriteErrorLog(ex.Message, SchoolEmis)
        Finally
            ' Close errors are swallowed so they do not replace the message already shown.
            Try
                ' Each of the SQL, OLE DB and ADO connections is closed only when it is open.
                If upload.connToU.State = ConnectionState.Open Then upload.connToU.Close()
                If upload.connAccOLE.State = ConnectionState.Open Then upload.connAccOLE.Close()
                If upload.connAccADO.State = ADODB.ObjectStateEnum.adStateOpen Then upload.connAccADO.Close()
            Catch : End Try
        End Try
    End Sub

    ''' <summary>
    ''' Item 0 acts as "select all": checking it checks every item, and unchecking it clears every
    ''' item. Any other item is toggled, and clearing one also clears item 0 so "all" never stays
    ''' checked beside an unchecked item. TableSelected becomes False only when no item is checked.
    ''' </summary>
    Private Sub lstTables_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTables.SelectedIndexChanged
        Try
            Dim i As Integer

            If Me.lstTables.SelectedIndex = 0 Then
                If lstTables.GetItemCheckState(0) = CheckState.Checked Then
                    While i < lstTables.Items.Count
                        lstTables.SetItemChecked(i, True)
                        i = i + 1
                    End While
                    TableSelected = True
                Else
                    While i < lstTables.Items.Count
                        lstTables.SetItemChecked(i, False)
                        i = i + 1
                    End While
                    TableSelected = False
                End If
            Else
                If Me.lstTables.GetItemCheckState(lstTables.SelectedIndex) = CheckState.Unchecked Then
                    lstTables.SetItemChecked(lstTables.SelectedIndex, True)
                    TableSelected = True
                Else
                    lstTables.SetItemChecked(lstTables.SelectedIndex, False)
                    If lstTables.GetItemCheckState(0) = CheckState.Checked Then lstTables.SetItemChecked(0, False)
                    If lstTables.CheckedItems.Count = 0 Then TableSelected = False
                End If
            End If
        Catch ex As Exception
            MsgBox("Please consult the system Administrator when perfoming this action.", MsgBoxStyle.Information, "CALDEMEX to EMIS Warehouse")
        End Try
    End Sub

    ''' <summary>
    ''' Syncs the warehouse schema with the Access file the user picks, adding tables and columns
    ''' the warehouse lacks.
    ''' </summary>
    Private Sub btnAddTableDynamic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTableDynamic.Click
        Try

            OpenFile1.Filter = "Access Application(*.mdb)|*.mdb"
            OpenFile1.ShowDialog()
            sDir = OpenFile1.FileName

            If connFrom.State <> ConnectionState.Closed Then connFrom.Close()
            connFrom.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & sDir & ";Jet OLEDB:Database Password=" + vPwd + ""

            ' If opening with vPwd fails, passwordSwitch(vPwd) is called and the open is retried
            ' once. A second failure goes to the outer Catch.
            Try
                connFrom.Open()
            Catch ex As Exception
                passwordSwitch(vPwd)
                connFrom.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & sDir & ";Jet OLEDB:Database Password=" + vPwd + ""
                connFrom.Open()
            End Try

            If connTo.State <> ConnectionState.Open Then connTo.Open()

            Dim sqlComm As New SqlCommand
            Dim i As Integer = 0
            Dim stable As String = ""
            Dim ctr As Integer = 0
            Dim success As Boolean = False

            Dim tables As DataTable
            Dim columns As DataTable

            ' The tables schema is restricted to table type "TABLE". The columns schema holds the
            ' columns of every table and is filtered per table in the loop.
            tables = connFrom.GetSchema("Tables", {Nothing, Nothing, Nothing, "TABLE"})
            columns = connFrom.GetSchema("Columns", {Nothing, Nothing})

            Try
                ' Each probe selects one row to test whether the table exists. Only an error
                ' starting with "Invalid object name" triggers the CREATE TABLE; any other error
                ' is ignored, and the sync continues.
                sqlComm.CommandText = "select Top 1 * from  Databases_Imported"
                sqlComm.Connection = connTo
                sqlComm.ExecuteNonQuery()
            Catch ex As Exception
                If ex.Message.Substring(0, 19) = "Invalid object name" Then
                    ' The primary key on EmisCode, ImportYear and ImportMonth allows one row per
                    ' school per import period.
                    sqlComm.CommandText = "Create Table Databases_Imported (EmisCode varchar(15) NOT NULL," & vbTab & "ImportDate smalldatetime NOT NULL,ImportYear nvarchar(4) NOT NULL,ImportMonth int NOT NULL, " & _
                        "DateExtracted smalldatetime NULL,DateFeedBackReceived smalldatetime NULL, CONSTRAINT PK_Databases_Imported PRIMARY KEY CLUSTERED (EmisCode ASC,ImportYear ASC,ImportMonth Asc ))"
                    sqlComm.Connection = connTo
                    If connTo.State <> ConnectionState.Open Then connTo.Open()
                    sqlComm.ExecuteNonQuery()
                End If
            End Try
            Try
                sqlComm.CommandText = "select Top 1 * from  CurrentExtractionPeriod"
                sqlComm.Connection = connTo
                sqlComm.ExecuteNonQuery()
            Catch ex As Exception
                If ex.Message.Substring(0, 19) = "Invalid object name" Then
                    sqlComm.CommandText = "Create Table CurrentExtractionPeriod(ExtractionMonth int NULL,ExtractionYear int NULL,ExtractionRunDate datetime NULL )"
                    sqlComm.Connection = connTo
                    If connTo.State <> ConnectionState.Open Then connTo.Open()
                    sqlComm.ExecuteNonQuery()
                End If
            End Try
            Try
                sqlComm.CommandText = "select Top 1 * from  TransactionFiles"
                sqlComm.Connection = connTo
                sqlComm.ExecuteNonQuery()
            Catch ex As Exception
                If ex.Message.Substring(0, 19) = "Invalid object name" Then
                    sqlComm.CommandText = "Create Table TransactionFiles( TransactionFileID int NULL,TransactionFileCode nvarchar(250) NULL,TransactionFileName nvarchar(250) NULL,TransactionFileSeqNo int NULL,EmisCode varchar(15) NULL )"
                    sqlComm.Connection = connTo
                    If connTo.State <> ConnectionState.Open Then connTo.Open()
                    sqlComm.ExecuteNonQuery()
                End If
            End Try

            ' CreateLogTables runs before loadExclude and the table loop, so the warehouse log and
            ' exclude tables exist by then.
            CreateLogTables(connTo)
            loadExclude()
            While i < tables.Rows.Count
                sStrip1.Refresh()
                stable = tables.Rows(i)("Table_Name")
                ' success is reused here to mean "table not excluded".
                success = Not ExcludeTable(stable)
                If success Then
                    ' The column check below compares against ds.Tables("sqltable") after this
                    ' call.
                    SQLTable(stable)
                    ' This picks this table's column rows out of the full column schema.
                    Dim dr() As DataRow = columns.Select("TABLE_NAME='" & stable & "'")
                    sStrip1.Refresh()
                    lblstatus1.Text = "Altering Table: " & stable
                    Dim columnIsContained As Boolean = False
                    For Each row As DataRow In dr
                        columnIsContained = ds.Tables("sqltable").Columns.Contains(row("COLUMN_NAME").ToString)
                        If Not columnIsContained Then
                            ' Only absent columns are added, passing the Access DATA_TYPE and
                            ' maximum length as text. Existing columns are never altered or
                            ' dropped.
                            AddField(stable, row("COLUMN_NAME").ToString, row("DATA_TYPE").ToString, row("CHARACTER_MAXIMUM_LENGTH").ToString)
                        End If
                    Next
                End If
                i = i + 1
                ' The progress uses ctr before it is incremented. With 4 tables the bar shows 0,
                ' 25, 50 and 75 inside the loop, and it is reset to 0 at the end.
                pb.Value = CInt((ctr * 100) / tables.Rows.Count)
                ctr = ctr + 1
            End While

            ' ds is emptied so the next import or sync reloads its tables.
            ds.Tables.Clear()
            ds.Clear()
            lblstatus1.Text = ""
            sStrip1.Refresh()

            ' The archive update is offered only when gbArch is enabled. Yes runs btnArchive_Click
            ' with the same sender and arguments.
            If gbArch.Enabled Then
                'Option to add new tables to archive
                If MessageBox.Show("Finished Altering the Warehouse Database, would you like to update the Archive Database aswell?", "Update Archive", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    btnArchive_Click(sender, e)
                End If
            Else
                MsgBox("Finished Altering the Database", MsgBoxStyle.Information, "CALDEMEX to EMIS Warehouse")
            End If
            pb.Value = 0
        Catch ex As Exception
            ' This takes the 11 characters ending two before the message end. For a message ending
            ' "'MSysObjects'.", the last 13 characters start at "MSysObjects", so the test
            ' matches.
            If ex.Message.Substring(ex.Message.Length - 13, 11) = "MSysObjects" Then
                MsgBox("The system tables are still disabled in the database you have selected." & vbNewLine & "Please open the database, enable the system tables and give Read rights to MSysObjects.", MsgBoxStyle.Information, "CALDEMEX to EMIS Warehouse")
            ElseIf ex.Message = "The ConnectionString property has not been initialized." Then
                MsgBox("Please browse the database from the Import Database tab first.", MsgBoxStyle.Information, "CALDEMEX to EMIS Warehouse")
            Else
                MsgBox("Please consult the system Administrator with this database." & vbNewLine & "Error message: " + ex.Message, MsgBoxStyle.Information, "CALDEMEX to EMIS Warehouse")
                ' A fresh clsUploader is created only to reach WriteErrorLog.
                Dim upload As New clsUploader
                upload.WriteErrorLog(ex.Message, SchoolEmis)
            End If
        Finally
            If connFrom.State = ConnectionState.Open Then connFrom.Close()
            If connTo.State = ConnectionState.Open Then connTo.Close()
        End Try
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        ' The export is delegated entirely to the grid's ExportToExcel.
        dgReport.ExportToExcel()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' While the watcher runs, the button reads "&Stop". Exit is then routed through
        ' btnStartDir_Click with the string "Exit" as sender. That handler closes the form only
        ' when stopIT is True after its confirmation.
        If btnStartDir.Text = "&Stop" Then
            btnStartDir_Click("Exit", e) : Exit Sub
        End If

        ' Close is followed by End, so the process terminates even if other forms or timers
        ' remain.
        Me.Close()
        End

    End Sub

    ''' <summary>
    ''' Deletes rows with a fixed ImportYear value from every table listed in connDatabase's
    ''' sys.tables.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        ' This toggles the connection state. The open check that follows then ensures it is open
        ' either way.
        If connTo.State <> ConnectionState.Open Then
            connTo.Open()
        Else
            connTo.Close()
        End If

        Dim dsNames As New DataSet
        Dim sqlComm As SqlCommand
        Dim dadpTableNames As New SqlDataAdapter
        Dim drchldTable As DataRow
        Dim TablenameD As String

        If connTo.State <> ConnectionState.Open Then connTo.Open()

        sqlComm = New SqlCommand
        sqlComm.CommandText = "SELECT [name] FROM " & connDatabase & ".sys.tables order by [name]"
        sqlComm.Connection = connTo
        dadpTableNames.SelectCommand = sqlComm
        dadpTableNames.Fill(dsNames, "TableNames")
        sqlComm.CommandTimeout = 1300

        For Each drchldTable In dsNames.Tables("TableNames").Rows
            TablenameD = drchldTable(0)
            sStrip1.Refresh()
            lblstatus1.Text = "Altering Table: " & TablenameD
            sStrip1.Refresh()
            ' Closing brackets in the table name are doubled so the bracketed identifier stays
            ' intact.
            sqlComm.CommandText = "Delete  from [" & TablenameD.Replace("]", "]]") & "] where Importyear = '2008' "
            Try
                ' A failing table, such as one without an Importyear column, shows its error, and
                ' the loop moves on to the next table.
                sqlComm.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        Next
        connTo.Close()
        MsgBox("GREAT SUCCESS!!!!", MsgBoxStyle.Information, "CALDEMEX to EMIS Warehouse")
    End Sub

    ''' <summary>
    ''' Creates any of the five warehouse log tables that do not exist yet, using the CREATE
    ''' statements held in modSQL. The arrays declared with upper bound 4 hold five entries.
    ''' </summary>
    Private Sub CreateLogTables(ByVal connTo As SqlConnection)
        Dim comm As New SqlCommand
        Dim i As Integer = 0
        Dim tableNames(4) As String
        Dim tableSQL(4) As String

        Try
            comm.Connection = connTo
            If connTo.State <> ConnectionState.Open Then connTo.Open()

            tableNames(0) = "WarehouseImportLog"
            tableSQL(0) = modSQL.create_ImportLog

            tableNames(1) = "WarehouseImportErrors"
            tableSQL(1) = modSQL.create_ImporErrors

            tableNames(2) = "WarehouseUploadVersion"
            tableSQL(2) = modSQL.create_UploadVersion

            tableNames(3) = "WarehouseWatcherLog"
            tableSQL(3) = modSQL.create_WatcherLog

            tableNames(4) = "WarehouseExcludeTables"
            tableSQL(4) = modSQL.create_ExcludeTables

            For i = 0 To tableNames.Length - 1
                Try
                    ' The probe uses the same "Invalid object name" test as the schema sync. The
                    ' CREATE runs only for a missing table, and other errors are ignored.
                    comm.CommandText = "SELECT TOP 1 * FROM  " & tableNames(i)
                    comm.ExecuteNonQuery()
                Catch ex As Exception
                    If ex.Message.Substring(0, 19) = "Invalid object name" Then
                        comm.CommandText = tableSQL(i)
                        comm.ExecuteNonQuery()
                        ' This notice is shown only when the exclude table was just created.
                        If tableNames(i) = "WarehouseExcludeTables" Then MessageBox.Show("WarehouseExcludeTables Table & default values added to warehouse, remember to edit values as required." & ControlChars.NewLine & ControlChars.NewLine & "Now proceeding check for additional tables to create.", "WarehouseExcludeTables Table Added", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Try
            Next
        Catch ex As Exception
            ' The outer Catch covers failures opening the connection or running a CREATE
            ' statement, and it ends the remaining checks.
            MessageBox.Show(ex.Message, "Log Table Creation Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#Region "Watcher Stuff"
    ''' <summary>
    ''' Assigns a folder to the selected directory tab while rejecting a folder already used by
    ''' another tab.
    ''' </summary>
    Private Sub btnBrowseDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles brnBrowseDir.Click
        ' If this slot already has a path, btnStartDir_Click receives "Browse". That skips the
        ' start branch and takes the stop branch, which asks whether to stop a running watcher.
        If lstDirs.Item(tcDirs.SelectedIndex).Text.ToLower <> "none" Then btnStartDir_Click("Browse", e)
        ' The folder dialog opens only when both timers are off afterwards or the slot is still
        ' "none".
        If (tmUpdate.Enabled = False And tmUpload.Enabled = False) Or lstDirs.Item(tcDirs.SelectedIndex).Text.ToLower = "none" Then
            If fbd1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                'Added to check for selecting the same directory twice... 
                For mi = 0 To lstDirs.Count - 1
                    If lstDirs.Item(mi).Name <> lstDirs.Item(tcDirs.SelectedIndex).Name Then
                        ' Stored paths carry a trailing backslash, so the selected path is
                        ' compared with "\" appended.
                        If lstDirs.Item(mi).Text = fbd1.SelectedPath + "\" Then
                            MessageBox.Show("Directory [" & mi + 1 & "] already has this path selected, please select another path.", "Aleady Selected!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    End If
                Next
                lstDirs.Item(tcDirs.SelectedIndex).Text = fbd1.SelectedPath + "\"
                ' The tab image index is the slot index plus 1.
                tcDirs.SelectedTab.ImageIndex = tcDirs.SelectedIndex + 1
                ' The file list is refreshed right away when tmUpdate is still running, which can
                ' happen only for a slot that was "none".
                If tmUpdate.Enabled Then getFiles(True, tcDirs.SelectedIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The button text chooses the branch. "&amp;Start" runs the checks, loads the lists and starts
    ''' the timers. Any other text, or a "Browse"/"Exit" sender, takes the stop path.
    ''' </summary>
    Private Sub btnStartDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartDir.Click
        Dim repDelay As Boolean = False
        pbRep.Image = My.Resources.Res.okGrey
        Try
            ' The timeout is given in minutes and stored in seconds, so 5 becomes 300.
            connTimeout = nudTimeout.Value * 60

            If btnStartDir.Text = "&Start" And sender.ToString <> "Browse" Then
                If checkDirs() Then
                    If DirMonth() Then
                        lvSource.Items.Clear()
                        lblSource.Text = "0"

                        lvUploaded.Items.Clear()
                        lblUploaded.Text = "0"

                        getFiles(False)

                        lblSource.Text = lvSource.Items.Count.ToString

                        YearSelector(ddbYear.SelectedItem.ToString)
                        MonthSelector(ddbMonth.SelectedItem.ToString)

                        If cbFreestate.Checked Then
                            ' The year and month are saved to the application's registry settings
                            ' only when cbFreestate is checked.
                            SaveSetting("EMISWarehouse", "ErrorsOmissions", "Year", Tyear)
                            SaveSetting("EMISWarehouse", "ErrorsOmissions", "Month", Tmonth)
                        End If

                        If CheckValidDate() Then
                            If cbUpload.Checked Then
                                ' When cbPause is checked, a True result from repRunning cancels
                                ' the start while replication runs.
                                If cbPause.Checked Then repDelay = repRunning(False)
                                If Not repDelay Then
                                    'Load watcher tables/fields
                                    dsWTF.Tables.Clear()
                                    dsATF.Tables.Clear()
                                    dtLatestImport.Rows.Clear()

                                    ' "%" is passed where the manual import passes a single
                                    ' school's code.
                                    If loadView(False, False, "%") Then
                                        loadExclude()
                                        If Not getTables("Warehouse") Then
                                            MsgBox("Unable to retrieve Warehouse table/field names", MsgBoxStyle.Information, "Tables/Fields")
                                            tmUpload.Stop()
                                            Exit Sub
                                        End If
                                        ' Archive table names are loaded only when Login.pArchived
                                        ' is enabled.
                                        If Login.pArchived.Enabled Then
                                            If Not getTables("Archive") Then
                                                MsgBox("Unable to retrieve Archive table/field names", MsgBoxStyle.Information, "Tables/Fields")
                                                tmUpload.Stop()
                                                Exit Sub
                                            End If
                                        End If
                                    Else
                                        tmUpload.Stop()
                                        Exit Sub
                                    End If
                                Else
                                    tmUpload.Stop()
                                    MessageBox.Show("Replication is currently running, please try again later.", "Watcher Cancelled", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Exit Sub
                                End If
                            End If

                            started = Now()
                            ' The interval is in seconds and converted to milliseconds, so a
                            ' ListUTime of 30 gives 30000.
                            tmUpload.Interval = ListUTime * 1000
                            tmUpload.Start()
                        Else
                            MsgBox("Your month and year can not be in the future. Please select other values", MsgBoxStyle.Information, "Wrong Import date")
                            Exit Sub
                        End If

                        ' tmUpdate starts whether or not cbUpload is checked; only tmUpload
                        ' depends on cbUpload.
                        tmUpdate.Interval = ListTime * 1000
                        tmUpdate.Start()
                        ' stopIT is cleared after the timers start, so a leftover stop request
                        ' does not halt the new run.
                        stopIT = False
                        switchWatchers(True, True)

                        colorize(True)
                        LockStuff()

                        createDirectories()
                        checkErrorDirectories(True)
                    End If
                Else
                    MessageBox.Show("Please select a Directory first.", "No Directory Selected!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                ' On Yes, the running processes are killed and the move lists are reduced to one
                ' empty slot each. The watcher report is printed only when something was uploaded.
                ' On No, stopIT is cleared so the Exit check below does not close the form.
                If tmUpdate.Enabled Or tmUpload.Enabled Then
                    If MessageBox.Show("WARNING: This action will stop the watcher along with all it's active processes.", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        killIT()
                        KillUpload()
                        ReDim toMoveS(0)
                        ReDim toMoveD(0)
                        If lvUploaded.Items.Count > 0 Then Call PrintWatcher(True, True, started)
                        started = ""
                    Else
                        stopIT = False
                    End If
                End If

                ' The colours are reset only when both timers are stopped.
                If tmUpdate.Enabled = False And tmUpload.Enabled = False Then colorize(False)
                ' The form closes only for an "Exit" sender while stopIT is True.
                If sender.ToString = "Exit" And stopIT Then Me.Close() : End
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "An Error Occured!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        Finally
            ' The tab and the button are redrawn whichever branch ran and whether it failed or
            ' not.
            Me.tpAuto.Refresh()
            Me.btnStartDir.Refresh()
        End Try
    End Sub
#End Region

End Class
