' Holds the shared state for a folder-watching import tool: lookup tables loaded from SQL Server,
' thread slots, folder names and a queue of file moves that failed because a file was in use. The
' load functions fill module-level DataTables and key them for lookups. Each one uses the shared
' adapter dasql and the shared transaction field theTrans, so they must run one at a time. MoveIT
' queues locked moves, and killIT retries them after stopping timers, watchers and helper
' processes. The two print procedures run parameterised SQL into Crystal Reports documents and
' show them in the viewer dialog.
Imports ADODB
Imports CrystalDecisions.CrystalReports.Engine
Imports Ionic.Zip
Imports System.IO

Module modWatcher

    Public theZThread As Threading.Thread
    Public theThreads(9) As Threading.Thread
    Public theUThreads(2) As Threading.Thread
    ''' <summary>
    ''' toMoveS and toMoveD are parallel arrays of source and destination paths that MoveIT could
    ''' not move. toMoveS starts with one slot, and the last slot of both stays empty, so readers
    ''' stop one short of the upper bound.
    ''' </summary>
    Public toMoveS(0) As String
    Public toMoveD() As String
    Public fldrUploaded = "Uploaded"
    Public fldrUploadErrors = "UploadErrors"
    Public fldrUploadedPrev = "UploadedPreviously"
    Public fldrErrors = "Errors"
    Public logName As String = "Log.txt"
    Public log2Name As String = "Log2.txt"
    Public cTime As Integer = 1800
    ''' <summary>
    ''' Holds table-name patterns read by loadExclude and tested by ExcludeTable, where a leading or
    ''' trailing % acts as a wildcard.
    ''' </summary>
    Public dtExcludeTables As New DataTable
    Public PauseTime As Integer = 10
    Public PauseMaxTime As Integer = 420
    Public doView As Boolean = True
    Private sleepy As Boolean = False

    Public sqlLIA As String = "vwLIA_NotLatestImportAll"
    ''' <summary>
    ''' dsWTF (Warehouse) and dsATF (Archive) each gain a "Tables" table from getTables and then a
    ''' "Fields" table from getFields. The number of tables in each set tells those functions what
    ''' is still to load.
    ''' </summary>
    Public dsWTF As New DataSet
    Public dsATF As New DataSet
    Public dtLatestImport As New DataTable
    Public dtLatestMarkCount As New DataTable
    Public dtLatestAttendance As New DataTable
    Public dtLatestAttendanceCount As New DataTable
    Public dtWatchers As New DataTable
    Public dtWatchersCircuit As New DataTable
    Public ErrorsOmissionsPath As String = ""
    ''' <summary>
    ''' Every loader in this module shares this field and replaces it on each BeginTransaction, so
    ''' two loads running at once would commit or dispose each other's transaction.
    ''' </summary>
    Public theTrans As SqlClient.SqlTransaction
    Public started As String
    ''' <summary>
    ''' Set to True by killIT as part of stopping the watcher.
    ''' </summary>
    Public stopIT As Boolean
    Public didIt As Boolean

    ''' <summary>
    ''' Integer division truncates: 1536 bytes gives " (1KB)" and 500 bytes gives " (0KB)". Any
    ''' failure, such as a bad path, returns the fallback text instead of throwing.
    ''' </summary>
    Public Function getSize(pth As String) As String
        Try
            Dim fInfo As New IO.FileInfo(pth)
            Return " (" & (fInfo.Length \ 1024).ToString & "KB)"
        Catch
            Return " (Uknown Size)"
        End Try
    End Function

    ''' <summary>
    ''' Fills dtLatestImport from the latest-import query, optionally limited to one EMIS code, and
    ''' keys it by Computer. When the Freestate box is ticked, it also loads the marks and
    ''' attendance tables. Returns True when the query ran, or False after an exception, which is
    ''' shown in a message box.
    ''' </summary>
    Public Function loadView(reloadView As Boolean, Optional aSchool As Boolean = False, Optional aEMIS As String = "%") As Boolean
        Dim loaded As Boolean = False
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim skName(0) As DataColumn
        If connTo.State <> ConnectionState.Open Then connTo.Open()
        theTrans = connTo.BeginTransaction(IsolationLevel.ReadUncommitted)
        Try
            If dtLatestImport.Rows.Count = 0 Then loaded = False
            If loaded = False Then
                sqlCmd.CommandText = vw_LatestImportAllYears_NotFS_ProgOnly()
                If aSchool = True Then
                    ' The school filter is appended to the generated SQL text, while the code
                    ' itself travels as the @EMIS parameter rather than being concatenated in.
                    sqlCmd.CommandText &= " AND [EMISCode] = @EMIS"
                    sqlCmd.Parameters.AddWithValue("EMIS", aEMIS)
                End If
                sqlCmd.Transaction = theTrans
                sqlCmd.Connection = connTo
                dasql.SelectCommand = sqlCmd
                dasql.SelectCommand.CommandTimeout = connTimeout
                dasql.Fill(dtLatestImport)
                ' The key lets callers find a row by computer with Rows.Find. It is set only when
                ' rows came back, so an empty result leaves the table without a key.
                If dtLatestImport.Rows.Count > 0 Then
                    skName(0) = dtLatestImport.Columns("Computer")
                    dtLatestImport.PrimaryKey = skName
                Else
                    ' No message appears when the load is limited to one school or is a reload, so
                    ' only a full first load stops the user.
                    If aSchool = False And reloadView = False Then MessageBox.Show("No Latest Imports Could be found!", "Please Note", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                loaded = True
            End If
            theTrans.Commit()
            ' doView ends up False when the marks and attendance load succeeds or the box is
            ' unticked, and True only when that load hits an exception.
            If fMain.cbFreestate.Checked = True Then doView = Not loadLatestMarksAndAttendance(aEMIS, reloadView) Else doView = False
            Return loaded
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Exception While Loading Latest Import View", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Finally
            ' Errors during clean-up are swallowed so they cannot replace the value already
            ' returned.
            Try
                sqlCmd.Parameters.Clear()
                dasql.Dispose()
                If theTrans IsNot Nothing Then theTrans.Dispose()
            Catch : End Try
        End Try
    End Function

    ''' <summary>
    ''' Reads the exclusion patterns once. While dtExcludeTables has rows, later calls just commit
    ''' an empty transaction and return True. On failure the table stays empty, so ExcludeTable
    ''' matches nothing, as the warning text says.
    ''' </summary>
    Public Function loadExclude() As Boolean
        Dim sqlCmd As New SqlClient.SqlCommand
        If connTo.State <> ConnectionState.Open Then connTo.Open()
        theTrans = connTo.BeginTransaction(IsolationLevel.ReadUncommitted)
        Try
            If dtExcludeTables.Rows.Count = 0 Then
                sqlCmd.CommandText = "SELECT [ExTableName] FROM [dbo].[WarehouseExcludeTables]"
                sqlCmd.Transaction = theTrans
                sqlCmd.Connection = connTo
                dasql.SelectCommand = sqlCmd
                dasql.SelectCommand.CommandTimeout = connTimeout
                dasql.Fill(dtExcludeTables)
            End If
            theTrans.Commit()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "WARNING: NO EXCEPTION TABLES LOADED, ALL TABLES WILL BE USED FOR IMPORT.", _
                            "Exception While Loading Tables to Exclude", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Finally
            Try
                dasql.Dispose()
                If theTrans IsNot Nothing Then theTrans.Dispose()
            Catch : End Try
        End Try
    End Function

    ''' <summary>
    ''' Returns True at the first pattern that matches the table name, comparing case-insensitively.
    ''' </summary>
    Public Function ExcludeTable(ByVal TestTable As String) As Boolean
        Try
            For Each rw As DataRow In dtExcludeTables.Rows
                ' Every % is stripped before comparing. For example, "%log%" matches
                ' "ImportLogOld", "%_bak" matches "Pupils_bak", "tmp%" matches "tmpMarks", and
                ' "Schools" matches only "schools". A lone "%" strips to an empty string, which
                ' Contains finds in every name.
                If rw(0).ToString.ToLower.StartsWith("%") And rw(0).ToString.ToLower.EndsWith("%") Then
                    If TestTable.ToLower.Contains(rw(0).ToString.ToLower.Replace("%", "")) Then Return True
                ElseIf rw(0).ToString.ToLower.StartsWith("%") Then
                    If TestTable.ToLower.EndsWith(rw(0).ToString.ToLower.Replace("%", "")) Then Return True
                ElseIf rw(0).ToString.ToLower.EndsWith("%") Then
                    If TestTable.ToLower.StartsWith(rw(0).ToString.ToLower.Replace("%", "")) Then Return True
                ElseIf TestTable.ToLower = rw(0).ToString.ToLower Then
                    Return True
                End If
            Next
            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs three stored procedures in a fixed order (attendance count, mark count, attendance
    ''' weeks), each inside its own read-uncommitted transaction, and keys each result by EmisCode.
    ''' Empty results are collected into one notice. The function returns False only when an
    ''' exception is thrown.
    ''' </summary>
    Public Function loadLatestMarksAndAttendance(ByVal aEMIS As String, reloadViews As Boolean) As Boolean
        ' Cleared first so rows from an earlier school or month do not stay next to the new ones
        ' after Fill.
        dtLatestAttendance.Clear()
        dtLatestMarkCount.Clear()
        dtLatestAttendanceCount.Clear()
        Dim errText As String = ""
        Dim sqlCmd As New SqlClient.SqlCommand
        sqlCmd.CommandType = CommandType.StoredProcedure
        Dim skName(0) As DataColumn
        If connTo.State <> ConnectionState.Open Then connTo.Open()
        Try
            ' Parameters build up on the one command. The attendance count gets iYear and EMIS,
            ' and iMonth is added before the mark count and kept for the attendance weeks.
            sqlCmd.Parameters.AddWithValue("iYear", Tyear)
            sqlCmd.Parameters.AddWithValue("EMIS", aEMIS)
            theTrans = connTo.BeginTransaction(IsolationLevel.ReadUncommitted)
            sqlCmd.CommandText = "sp_LatestAttendanceCount"
            sqlCmd.Transaction = theTrans
            sqlCmd.Connection = connTo
            dasql.SelectCommand = sqlCmd
            dasql.SelectCommand.CommandTimeout = connTimeout
            dasql.Fill(dtLatestAttendanceCount)
            theTrans.Commit()
            If dtLatestAttendanceCount.Rows.Count > 0 Then
                skName(0) = dtLatestAttendanceCount.Columns("EmisCode")
                dtLatestAttendanceCount.PrimaryKey = skName
            Else
                errText = "No " & Tyear & " Latest Attendance Count found" & vbNewLine
            End If

            sqlCmd.Parameters.AddWithValue("iMonth", Tmonth)
            theTrans = connTo.BeginTransaction(IsolationLevel.ReadUncommitted)
            sqlCmd.CommandText = "sp_LatestMarkCount"
            sqlCmd.Transaction = theTrans
            ' The connection and adapter command set for the first procedure are reused. Only the
            ' text and transaction change.
            dasql.Fill(dtLatestMarkCount)
            theTrans.Commit()
            If dtLatestMarkCount.Rows.Count > 0 Then
                skName(0) = dtLatestMarkCount.Columns("EmisCode")
                dtLatestMarkCount.PrimaryKey = skName
            Else
                errText &= "No Latest Report Marks found for Import Month (" & Tmonth.ToString & ")" & vbNewLine
            End If

            theTrans = connTo.BeginTransaction(IsolationLevel.ReadUncommitted)
            sqlCmd.CommandText = "sp_LatestAttendance"
            sqlCmd.Transaction = theTrans
            dasql.Fill(dtLatestAttendance)
            theTrans.Commit()
            If dtLatestAttendance.Rows.Count > 0 Then
                skName(0) = dtLatestAttendance.Columns("EmisCode")
                dtLatestAttendance.PrimaryKey = skName
            Else
                errText &= "No Latest Attendance Weeks found for Import Month (" & Tmonth.ToString & ")" & vbNewLine
            End If
            ' Missing data is reported in a single box, and only on a non-reload call. It does not
            ' change the True result.
            If errText <> "" And reloadViews = False Then MessageBox.Show(errText, "Please Note", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Exception While Loading Latest Marks and Attendance", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Finally
            Try
                sqlCmd.Parameters.Clear()
                dasql.Dispose()
                If theTrans IsNot Nothing Then theTrans.Dispose()
            Catch : End Try
        End Try
    End Function

    ''' <summary>
    ''' Replaces any file at pDest with pSource. When the move fails because a file is in use and
    ''' killing is False, the pair is queued for killIT. During killIT's retry, killing is True, so
    ''' a second failure is dropped rather than queued again. Other failures are ignored.
    ''' </summary>
    Public Sub MoveIT(pSource As String, pDest As String, killing As Boolean)
        Try
            If IO.File.Exists(pDest) Then
                IO.File.Delete(pDest)
            End If
            IO.File.Move(pSource, pDest)
        Catch ex As Exception
            If ex.Message.Contains("used by another process") And killing = False Then
                ' Example: with the initial one-slot toMoveS, tUpper is 1, both arrays grow to two
                ' slots, and the pair goes in slot 0. The next queued pair makes three slots and
                ' goes in slot 1.
                Dim tUpper As Integer = toMoveS.GetUpperBound(0) + 1
                ReDim Preserve toMoveS(tUpper)
                ReDim Preserve toMoveD(tUpper)
                toMoveS(tUpper - 1) = pSource
                toMoveD(tUpper - 1) = pDest
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shuts the watcher down in order. It stops the timers and file watchers, ends the helper
    ''' processes, retries the queued moves, and then tidies each watched folder and the list items
    ''' that were marked busy.
    ''' </summary>
    Public Sub killIT()
        Try
            With fMain
                .tmUpdate.Stop()
                .tmUpload.Stop()
                .tmPause.Stop()
                .pbRep.Image = My.Resources.Res.okGrey
                For Each xFSW As FileSystemWatcher In lstFSWs
                    xFSW.EnableRaisingEvents = False
                Next
                stopIT = True
                checkErrorDirectories(True)
                ' Ends every process with these names, so instances outside this program are ended
                ' as well.
                Dim mc() As Process = Process.GetProcessesByName("jetcomp")
                For Each p As Process In mc
                    p.Kill()
                    p.Dispose()
                Next
                Dim mc2() As Process = Process.GetProcessesByName("ErrorsAndOmissions")
                For Each p As Process In mc2
                    ' Processes whose name contains vshost are left running.
                    If p.ProcessName.Contains("vshost") Then Continue For
                    p.Kill()
                    p.Dispose()
                Next
                ' The queued moves follow after a five-second pause, giving the ended processes
                ' time to release the files they held.
                Threading.Thread.Sleep(5000)
                ' Stops one short of the upper bound because the last queued slot is always empty.
                ' Passing True keeps failed retries out of the queue.
                For I = 0 To toMoveS.GetUpperBound(0) - 1
                    MoveIT(toMoveS(I), toMoveD(I), True)
                Next
                For mi = 0 To lstDirs.Count - 1
                    If lstDirs(mi).Text.ToLower = "none" Or lstDirs(mi).Text.ToLower = "" Then Continue For
                    ' Folders shown as "none" or blank are skipped. Only the folder's top level is
                    ' searched for *_Temp.mdb files to delete.
                    Dim files() As String = System.IO.Directory.GetFiles(lstDirs(mi).Text, "*_Temp.mdb", IO.SearchOption.TopDirectoryOnly)
                    For Each file As String In files
                        System.IO.File.Delete(file)
                    Next
                    For Each fitem As ListViewItem In .lvSource.Items
                        ' A list item belongs to folder mi when its ImageIndex is mi + 1. For
                        ' example, folder 0 pairs with image 1. Khaki items go back to White only
                        ' if CanUse accepts the file.
                        If fitem.ImageIndex = mi + 1 AndAlso fitem.BackColor = Color.Khaki Then
                            If .CanUse(lstDirs(mi).Text & fitem.Text, fitem.Text, True) Then fitem.BackColor = Color.White
                        End If
                    Next
                    For Each fitem As ListViewItem In .lvDest.Items
                        If fitem.ImageIndex = mi + 1 AndAlso fitem.BackColor = Color.Khaki Then
                            If .CanUse(lstDirs(mi).Text & fitem.Text, fitem.Text, False) Then fitem.BackColor = Color.White
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
            ' Only the first in-use error in the session triggers the ten-second sleep, because
            ' sleepy is never reset here. Later errors of that kind show the message, and neither
            ' branch resumes the remaining steps.
            If ex.Message.Contains("used by another process") And sleepy = False Then
                sleepy = True
                Threading.Thread.Sleep(10000)
            Else
                MessageBox.Show(ex.Message, "An Error Occured While Disposing The Folder Watcher!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Sub

    Public Sub WriteTime(msg As String, Optional dbName As String = "")
    End Sub

    ''' <summary>
    ''' Loads the table-name list for "Warehouse" or "Archive" when that database's DataSet is still
    ''' empty, keys it by table_name, and then loads the field list through getFields.
    ''' </summary>
    Public Function getTables(db As String) As Boolean
        Try
            Dim skName(0) As DataColumn
            ' Once a DataSet holds any table, this block is skipped and the call returns True
            ' without querying.
            If (db = "Warehouse" And dsWTF.Tables.Count = 0) Or (db = "Archive" And dsATF.Tables.Count = 0) Then
                If db = "Warehouse" And dsWTF.Tables.Count = 0 Then
                    If connTo.State <> ConnectionState.Open Then connTo.Open()
                    theTrans = connTo.BeginTransaction(IsolationLevel.ReadUncommitted)
                    Dim cmd As New SqlClient.SqlCommand("spLIA_TableNames", connTo)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = connTimeout
                    cmd.Transaction = theTrans
                    Dim da As New SqlClient.SqlDataAdapter(cmd)
                    da.Fill(dsWTF, "Tables")
                    theTrans.Commit()
                    da.Dispose()
                    skName(0) = dsWTF.Tables("Tables").Columns("table_name")
                    dsWTF.Tables("Tables").PrimaryKey = skName
                    ' getFields' result becomes this function's result, so True means both lists
                    ' are present.
                    Return getFields("Warehouse")
                ElseIf db = "Archive" And dsATF.Tables.Count = 0 Then
                    If connToArchived.State <> ConnectionState.Open Then connToArchived.Open()
                    theTrans = connToArchived.BeginTransaction(IsolationLevel.ReadUncommitted)
                    ' The Archive list comes from SQL text built by spLIA_TableNames(False) over
                    ' the archive connection, not from the stored procedure used for Warehouse.
                    Dim cmd As New SqlClient.SqlCommand(spLIA_TableNames(False), connToArchived)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = connTimeout
                    cmd.Transaction = theTrans
                    Dim da As New SqlClient.SqlDataAdapter(cmd)
                    da.Fill(dsATF, "Tables")
                    theTrans.Commit()
                    da.Dispose()
                    skName(0) = dsATF.Tables("Tables").Columns("table_name")
                    dsATF.Tables("Tables").PrimaryKey = skName
                    Return getFields("Archive")
                Else
                    Return False
                End If
            End If
            ' Reached when the requested list is already loaded, or when db names neither
            ' database.
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Getting " & db & " Table Names", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' Disposes whichever transaction theTrans holds last, including one left uncommitted
            ' by an exception.
            If theTrans IsNot Nothing Then theTrans.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A Tables count of 1 means "Tables" is loaded and "Fields" is not. Once "Fields" is added the
    ''' count is 2 and no reload happens. A failure clears that database's lists, so the next
    ''' getTables loads both again.
    ''' </summary>
    Public Function getFields(db As String) As Boolean
        Try
            Dim skName(1) As DataColumn
            If dsWTF.Tables.Count = 1 Or dsATF.Tables.Count = 1 Then
                If db = "Warehouse" And dsWTF.Tables.Count = 1 Then
                    If connTo.State <> ConnectionState.Open Then connTo.Open()
                    ' Unlike getTables, these reads run without a transaction.
                    Dim cmd As New SqlClient.SqlCommand("SELECT * FROM [vwLIA_TablesColumns] ORDER BY [TableName], [ColumnName]", connTo)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = connTimeout
                    Dim da As New SqlClient.SqlDataAdapter(cmd)
                    da.Fill(dsWTF, "Fields")
                    da.Dispose()
                    ' The two-column key lets Rows.Find take a table name and a column name
                    ' together. If the query returns a duplicate pair, setting the key throws, and
                    ' the catch clears that database's lists.
                    skName(0) = dsWTF.Tables("Fields").Columns("TableName")
                    skName(1) = dsWTF.Tables("Fields").Columns("ColumnName")
                    dsWTF.Tables("Fields").PrimaryKey = skName
                    Return True
                ElseIf db = "Archive" And dsATF.Tables.Count = 1 Then
                    If connToArchived.State <> ConnectionState.Open Then connToArchived.Open()
                    Dim cmd As New SqlClient.SqlCommand(vwLIA_TablesColumns(False), connToArchived)
                    cmd.CommandType = CommandType.Text
                    cmd.CommandTimeout = connTimeout
                    Dim da As New SqlClient.SqlDataAdapter(cmd)
                    da.Fill(dsATF, "Fields")
                    da.Dispose()
                    skName(0) = dsATF.Tables("Fields").Columns("TableName")
                    skName(1) = dsATF.Tables("Fields").Columns("ColumnName")
                    dsATF.Tables("Fields").PrimaryKey = skName
                    Return True
                Else
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Getting " & db & " Field Names", MessageBoxButtons.OK, MessageBoxIcon.Error)
            If db = "Warehouse" Then dsWTF.Tables.Clear() Else dsATF.Tables.Clear()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the watcher log query, filtered by date range, EMIS pattern, year and optionally
    ''' month and current user, and fills the Watched report with the result. The report is then
    ''' shown modally in fViewer. A blank start value shows a warning and runs nothing.
    ''' </summary>
    Public Sub PrintWatcher(ByVal filterCap As Boolean, inclSuc As Boolean, ByVal pStart As String, Optional ByVal pEnd As String = "", Optional eMs As String = "%", Optional iY As String = "%", Optional iM As Short = 0)
        Dim rpt As New Watched
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim cmd As New SqlClient.SqlCommand
        Dim theWatchReport As New DataTable("vw_WatcherLog")
        Try
            If pStart <> "" Then
                ' A blank end defaults to the current date and time, converted to text.
                If pEnd = "" Then pEnd = Now
                cmd.CommandType = CommandType.Text
                ' A month above zero selects the month-filtered SQL and adds its iMonth parameter.
                ' Zero leaves the month out entirely.
                If iM > 0 Then
                    cmd.CommandText = sp_WatcherLog(filterCap, inclSuc, eMs, True, True)
                    cmd.Parameters.AddWithValue("iMonth", iM)
                Else
                    cmd.CommandText = sp_WatcherLog(filterCap, inclSuc, eMs, True, False)
                End If
                cmd.Connection = connTo
                cmd.CommandTimeout = connTimeout
                cmd.Parameters.AddWithValue("Started", pStart)
                cmd.Parameters.AddWithValue("Ended", pEnd)
                cmd.Parameters.AddWithValue("EMS", eMs)
                cmd.Parameters.AddWithValue("iYear", iY)
                ' The Capturer parameter is added only when filterCap is set. Its value is the
                ' current Windows account name, including the domain.
                If filterCap = True Then cmd.Parameters.AddWithValue("Capturer", System.Security.Principal.WindowsIdentity.GetCurrent.Name)
                adapter.SelectCommand = cmd
                If connTo.State = ConnectionState.Closed Then connTo.Open()
                adapter.Fill(theWatchReport)
                rpt.SetDataSource(theWatchReport)
                ' The start and end values are passed to the report through its title and comments
                ' fields.
                rpt.SummaryInfo.ReportTitle = pStart
                rpt.SummaryInfo.ReportComments = pEnd
                fViewer.crv1.ReportSource = rpt
                fViewer.ShowDialog()
            Else
                MessageBox.Show("The start date/time for the watcher report is empty!", "What?", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Watcher Report Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Parameters.Clear()
            adapter.Dispose()
            ' Closes the shared connection after the dialog returns. The loaders in this module
            ' reopen it when they need it.
            If connTo.State = ConnectionState.Open Then connTo.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Has the same flow as PrintWatcher, but uses sp_ImportLog and the Logged report. eLog is
    ''' passed to the SQL builder in place of inclSuc.
    ''' </summary>
    Public Sub PrintLogError(ByVal filterCap As Boolean, eLog As Boolean, ByVal pStart As String, Optional ByVal pEnd As String = "", Optional eMs As String = "%", Optional iY As String = "%", Optional iM As Short = 0)
        Dim rpt As New Logged
        Dim adapter As New SqlClient.SqlDataAdapter
        Dim cmd As New SqlClient.SqlCommand
        Dim theImportLogReport As New DataTable("vw_ImportLog")
        Try
            If pStart <> "" Then
                If pEnd = "" Then pEnd = Now
                cmd.CommandType = CommandType.Text
                If iM > 0 Then
                    cmd.CommandText = sp_ImportLog(filterCap, eLog, eMs, True, True)
                    cmd.Parameters.AddWithValue("iMonth", iM)
                Else
                    cmd.CommandText = sp_ImportLog(filterCap, eLog, eMs, True, False)
                End If
                cmd.Connection = connTo
                cmd.CommandTimeout = connTimeout
                cmd.Parameters.AddWithValue("Started", pStart)
                cmd.Parameters.AddWithValue("Ended", pEnd)
                cmd.Parameters.AddWithValue("EMS", eMs)
                cmd.Parameters.AddWithValue("iYear", iY)
                If filterCap = True Then cmd.Parameters.AddWithValue("Capturer", System.Security.Principal.WindowsIdentity.GetCurrent.Name)
                adapter.SelectCommand = cmd
                If connTo.State = ConnectionState.Closed Then connTo.Open()
                adapter.Fill(theImportLogReport)
                rpt.SetDataSource(theImportLogReport)
                rpt.SummaryInfo.ReportTitle = pStart
                rpt.SummaryInfo.ReportComments = pEnd
                fViewer.crv1.ReportSource = rpt
                fViewer.ShowDialog()
            Else
                MessageBox.Show("The start date/time for the log report is empty!", "What?", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Import Report Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            cmd.Parameters.Clear()
            adapter.Dispose()
            If connTo.State = ConnectionState.Open Then connTo.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the watcher list once. When it has rows and the circuit table is still empty, it also
    ''' loads the circuit table, keyed by EMIS. Returns True when watcher rows exist.
    ''' </summary>
    Public Function loadWatchers() As Boolean
        Dim sqlCmd As New SqlClient.SqlCommand
        If connTo.State <> ConnectionState.Open Then connTo.Open()
        theTrans = connTo.BeginTransaction(IsolationLevel.ReadUncommitted)
        Try
            If dtWatchers.Rows.Count = 0 Then
                sqlCmd.CommandText = sp_Watchers()
                sqlCmd.Transaction = theTrans
                sqlCmd.Connection = connTo
                dasql.SelectCommand = sqlCmd
                dasql.SelectCommand.CommandTimeout = connTimeout
                dasql.Fill(dtWatchers)
            Else
                ' This early return still runs the Finally block, which commits the transaction
                ' begun above.
                Return True
            End If
            If dtWatchers.Rows.Count = 0 Then
                MessageBox.Show("No e-mail addresses in the WarehouseWatchers table", "No Watchers", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' The first transaction is committed and a new one begun, so the circuit query
                ' runs in its own transaction.
                If dtWatchersCircuit.Rows.Count = 0 Then
                    theTrans.Commit()
                    If connTo.State <> ConnectionState.Open Then connTo.Open()
                    theTrans = connTo.BeginTransaction(IsolationLevel.ReadUncommitted)
                    sqlCmd.CommandText = sp_WatchersCircuit()
                    sqlCmd.Transaction = theTrans
                    sqlCmd.Connection = connTo
                    dasql.SelectCommand = sqlCmd
                    dasql.SelectCommand.CommandTimeout = connTimeout
                    dasql.Fill(dtWatchersCircuit)
                    If dtWatchersCircuit.Rows.Count > 0 Then
                        Dim skName(0) As DataColumn
                        skName(0) = dtWatchersCircuit.Columns("EMIS")
                        dtWatchersCircuit.PrimaryKey = skName
                    End If
                End If
            End If
            Return dtWatchers.Rows.Count > 0
        Catch ex As Exception
            ' An "invalid object" error is taken to mean the watchers table is missing. The user
            ' may then run the create script, and the function still returns False.
            If ex.Message.ToLower.Contains("invalid object") Then
                If MessageBox.Show("The WarehouseWatchers Table does not Exist" & vbNewLine & vbNewLine & "Would you like to try and create it now?", "No Table", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Try
                        sqlCmd.CommandText = sp_WatchersCreate()

                        If connTo.State <> ConnectionState.Open Then connTo.Open()
                        sqlCmd.ExecuteNonQuery()
                    Catch exx As Exception
                        MessageBox.Show(exx.Message, "Exception while creating table", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
            Else
                MessageBox.Show(ex.Message, "Exception while getting Watcher e-mail addresses", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            Return False
        Finally
            Try
                ' Commits whichever transaction is current. The inner catch swallows any error
                ' from the commit, for example when it was already committed or never began.
                theTrans.Commit()
                dasql.Dispose()
                If theTrans IsNot Nothing Then theTrans.Dispose()
            Catch : End Try
        End Try
    End Function

End Module
