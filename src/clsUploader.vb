' Imports a school's Access database into the SQL Server warehouse for the period held in Tyear
' and Tmonth. UploadIt drives the run. It opens the warehouse connection and two Access
' connections, then reads the school code through LoadMainTable. CheckIfOlder and CheckIfImported
' decide whether the period may be written, and SelectTableBulk then copies each Access table that
' the dsWTF table list knows, inside sqlUMaintrans when uLock is set. Every step appends its
' notices to the shared msg text and clears bCommit on failure, and UploadIt commits or rolls back
' from those fields. Afterwards the file is moved to an uploaded, previous or error folder, mail
' may be sent, archiving may run, and WriteThread records the run.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Principal
Imports ADODB
Imports System.Net.Mail
Imports System.Net

''' <summary>
''' Imports one CALDEMEX Access database into the warehouse. The caller sets the Friend fields (path,
''' password, flags and connections) before calling UploadIt. The outcome is gathered in msg and
''' written to WarehouseWatcherLog.
''' </summary>
Public Class clsUploader
    ''' <summary>
    ''' Delegates bound to shared fMain methods. Every progress, status and table-name update of
    ''' this class goes through them with tVar as the slot number, and two of them are handed on to
    ''' clsArchiver so its progress shows in the same slot.
    ''' </summary>
    Private _DelTableNames As fMain.DelTableNames = AddressOf fMain.ChangeTableNames
    Private _DelProgressBar As fMain.DelProgressBar = AddressOf fMain.ChangeProgress
    Private _DelStatus As fMain.DelStatus = AddressOf fMain.ChangeStatus
    Private _DelMoveDList As fMain.DelMoveDList = AddressOf fMain.MoveDListItem
    ''' <summary>
    ''' Cleared by any write step that fails and by a user stop. UploadIt sets it to True just
    ''' before CheckIfImported and commits only if it is still True after the last table, so one
    ''' failure anywhere blocks the whole import.
    ''' </summary>
    Friend bCommit As Boolean
    ''' <summary>
    ''' When True, notices are appended to msg instead of being shown in dialogs, and tVar comes
    ''' from the thread name. In most write methods commands join sqlUMaintrans only when fromThread
    ''' is False or uLock is True.
    ''' </summary>
    Friend fromThread As Boolean
    ''' <summary>
    ''' Turns on the marks and attendance comparison in checkNewer_MarksAtt and fixes the status
    ''' written by UpdateGenInfoTSSchoolStatus at 7. When uEO is off, it also allows the success
    ''' mail to the school.
    ''' </summary>
    Friend uFS As Boolean
    Friend uSpec As Boolean
    ''' <summary>
    ''' Full path of the Access file. uDb is its file name: MoveITUpload appends it to the
    ''' destination folder, and WriteErrorThread removes it from this path to find the folder.
    ''' </summary>
    Friend uPath As String
    Friend uDb As String
    ''' <summary>
    ''' Run options, all copied into WarehouseWatcherLog by WriteThread. uArc asks for archiving
    ''' after a commit, uLock wraps every warehouse write in one snapshot transaction, uOver allows
    ''' overwriting a period already imported, and uOlder allows importing a period older than the
    ''' latest import.
    ''' </summary>
    Friend uArc As Boolean
    Friend uLock As Boolean
    Friend uOver As Boolean
    Friend uOlder As Boolean
    Friend uPause As Boolean
    Friend uVer As String
    ''' <summary>
    ''' uFMail enables the problem mails from sendMail. uEO runs the program at ErrorsOmissionsPath
    ''' on the uploaded file in place of the success mail.
    ''' </summary>
    Friend uFMail As Boolean
    Friend uEO As Boolean
    ''' <summary>
    ''' Warehouse connection shared by all import writes. UploadIt opens it if needed, while the
    ''' logging and counting methods open connections of their own so their rows do not depend on
    ''' the main transaction.
    ''' </summary>
    Friend connToU As New SqlConnection
    Friend udbPass As String
    ''' <summary>
    ''' Main transaction on connToU, begun only when uLock is set. Write commands and bulk copies
    ''' enlist in it when fromThread is False or uLock is True, and UploadIt commits or rolls it
    ''' back.
    ''' </summary>
    Public sqlUMaintrans As SqlTransaction
    ''' <summary>
    ''' Two connections to the same Access file. The OLE DB one feeds the data adapter and the
    ''' scalar checks; the ADO one supplies field lists and the table schema.
    ''' </summary>
    Public connAccOLE As New OleDb.OleDbConnection
    Public connAccADO As New ADODB.Connection
    ''' <summary>
    ''' Transaction field reused by WriteErrorLog, importedData, CheckIfImported and WriteThread on
    ''' their own connections. After each of those calls it refers to the transaction that call
    ''' began.
    ''' </summary>
    Public theCTrans As SqlClient.SqlTransaction

    ''' <summary>
    ''' msg collects every notice of the run. WriteThread saves it, MoveITUpload mails it, and
    ''' UploadIt and MoveITUpload search it for marker phrases left by earlier steps. sTime holds
    ''' the start time as text.
    ''' </summary>
    Private msg, sTime As String
    ''' <summary>
    ''' succU is True once a table in the warehouse list has been copied with bCommit still set.
    ''' succA is True when archiving succeeded.
    ''' </summary>
    Private succU, succA As Boolean
    ''' <summary>
    ''' Schema rowset of the Access file, walked one row at a time in UploadIt.
    ''' </summary>
    Private rsTables As ADODB.Recordset
    ''' <summary>
    ''' Shared adapter whose SelectCommand is replaced before each Fill. dsU holds the school info
    ''' table and, for the duration of one copy, the table being copied.
    ''' </summary>
    Private daU As New OleDb.OleDbDataAdapter
    Private dsU As New DataSet
    ''' <summary>
    ''' School code read from the first General_Info row. It is empty when that table has no rows,
    ''' and in that case WriteThread logs nothing.
    ''' </summary>
    Private uEMIS As String
    Private recordcounter As Integer
    ''' <summary>
    ''' Slot number passed to the fMain delegates: one more than the numeric thread name, or 1 when
    ''' not threaded.
    ''' </summary>
    Private tVar As Short
    ''' <summary>
    ''' One-element key array reused for Rows.Find on the tables that are keyed by school code.
    ''' </summary>
    Private viewPkEMIS(0) As String
    ''' <summary>
    ''' Result of the newer-data check in the overwrite case. When the overwrite is refused later,
    ''' UploadIt uses it to pick the destination folder.
    ''' </summary>
    Private overNewer As Boolean
    '
    Public Sub UploadIt()
        Dim CheckImported As Boolean
        Dim olderBool As Boolean

        Try
            CheckImported = False
            ' olderBool True means do not import. It starts as Not uOlder and is recomputed by
            ' CheckIfOlder only when uOlder is False, so with uOlder True it stays False and the
            ' age check is skipped.
            olderBool = Not uOlder

            'make sure that the connection is open
            If connToU.State <> ConnectionState.Open Then
                ' The warehouse connection must be open before BeginTransaction below.
                connToU.Open()
            End If
            connAccOLE.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & uPath & ";Jet OLEDB:Database Password=" & udbPass & ";"
            ' If the first open fails, passwordSwitch is called with udbPass and the open is
            ' retried once with a newly built string. A second failure goes to the outer catch.
            Try
                If connAccOLE.State <> ConnectionState.Open Then
                    connAccOLE.Open()
                End If
            Catch ex As Exception
                passwordSwitch(udbPass)
                connAccOLE.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & uPath & ";Jet OLEDB:Database Password=" & udbPass & ";"
                If connAccOLE.State <> ConnectionState.Open Then
                    connAccOLE.Open()
                End If
            End Try

            'set the connection string for the ado connection
            connAccADO.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & uPath & ";Jet OLEDB:Database Password=" & udbPass & ";"
            'Open access connection
            If connAccADO.State <> ADODB.ObjectStateEnum.adStateOpen Then
                ' The ADO string is built after the retry, so it carries udbPass as it stands
                ' after passwordSwitch.
                connAccADO.Open()
            End If
            'delete the previous transaction if any
            If sqlUMaintrans IsNot Nothing Then
                ' A transaction left over from a previous run on this instance is disposed before
                ' a new one is begun.
                sqlUMaintrans.Dispose()
            End If
            'Load the database from CALDEMEX, and set the source EMIS
            uEMIS = LoadMainTable(dsU)

            'check the begin time
            sTime = Date.Now
            'check if there is a newer import
            If uOlder = False Then
                ' CheckIfOlder returns True when a later period is already in the warehouse and
                ' the import was not confirmed.
                olderBool = CheckIfOlder(uEMIS)
            End If

            'If there is no newer import then import
            If olderBool = False Then
                'start the transaction
                If uLock Then
                    ' Both branches start a snapshot transaction. Without uLock no transaction
                    ' exists, and each write commits on its own.
                    If fromThread Then
                        sqlUMaintrans = connToU.BeginTransaction(IsolationLevel.Snapshot)
                    Else
                        sqlUMaintrans = connToU.BeginTransaction(IsolationLevel.Snapshot)
                    End If
                End If
                ' Reset before CheckIfImported so that only failures of this run can block the
                ' commit.
                bCommit = True
                'check if there is a previous import
                CheckIfImported(CheckImported, uEMIS, dsU)

                'if the school was imported before, and the import does not contain older data
                If CheckImported = True Then
                    'reset the table names, update the table tname
                    Dim vArguments(0) As String
                    'get the table names
                    getAccTableNames()

                    ' Each schema row is a table or a view. Only rows of type TABLE that
                    ' ExcludeTable does not exclude are handled, and only while bCommit holds.
                    ' After the first failure the remaining tables are skipped, but the loop still
                    ' runs to the end.
                    While rsTables.EOF = False
                        'organise the parameters
                        If rsTables.Fields("TABLE_TYPE").Value = "TABLE" Then

                            If ExcludeTable(rsTables.Fields("table_name").Value.ToString.ToLower) = False Then
                                If bCommit Then
                                    vArguments(0) = CType(rsTables.Fields("table_name").Value, String)
                                    Dim drTmp As DataRow = Nothing
                                    ' vArguments holds the table name as the key of the warehouse
                                    ' table list. A table found there is bulk-copied; otherwise
                                    ' its absence is reported.
                                    drTmp = dsWTF.Tables("Tables").Rows.Find(vArguments)

                                    If drTmp IsNot Nothing Then
                                        'import the table
                                        SelectTableBulk(rsTables.Fields("table_name").Value, uEMIS, dsU)
                                        ' succU follows bCommit after every copied table. It
                                        ' therefore ends False if the last copy failed, and it
                                        ' keeps its earlier value when no table matched.
                                        succU = bCommit
                                    Else

                                        If fromThread Then

                                            If Not ExcludeTable(rsTables.Fields("table_name").Value.ToString) Then
                                                msg = msg & rsTables.Fields("table_name").Value & " table not found in warehouse" & vbNewLine
                                            End If

                                        Else

                                            ' Outside a thread, each missing table holds the loop
                                            ' on a dialog until it is acknowledged.
                                            MessageBox.Show(rsTables.Fields("table_name").Value & " table not found in warehouse", "Missing Table", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        rsTables.MoveNext()
                    End While
                    'drop access
                    rsTables.Close()

                    ' The Access connections are closed before MoveITUpload moves the file. A file
                    ' that is still in use is only queued in toMoveS.
                    dropAccess()
                    'if the selected tables can be imported commit
                    If bCommit Then
                        'release the imported data
                        If succU = True Then
                            'commit

                            If uLock = True Then
                                ' Committing before the move and before archiving means a later
                                ' failure in mailing or archiving cannot undo the import.
                                sqlUMaintrans.Commit()
                                sqlUMaintrans.Dispose()
                            End If
                            doView = True
                            msg = msg & vbCrLf & "Import Complete - Transfer is done!" & vbCrLf
                            'Move to Upload Folder
                            MoveITUpload(uPath, True)
                            ' With uEO, the external program is started on the file in its new
                            ' uploaded folder, hidden and without waiting, and a failure to start
                            ' it is only noted in msg. The success mail is sent only when uEO is
                            ' off and uFS is on.
                            If uEO Then
                                Try
                                    ' For uPath C:\in\a.mdb and uDb a.mdb, the argument is the
                                    ' quoted path made of C:\in\, fldrUploaded, a backslash and
                                    ' a.mdb.
                                    Shell(ErrorsOmissionsPath & " """ & uPath.Substring(0, uPath.LastIndexOf("\") + 1) & fldrUploaded & "\" & uDb & """", AppWinStyle.Hide, False)
                                Catch ex As Exception
                                    msg = msg & ex.Message & vbCrLf
                                End Try
                            ElseIf uFS Then
                                ' sChl is True here, so this mail goes out even when uFMail is
                                ' off. It is addressed to the school, and the circuit manager is
                                ' copied.
                                sendMail("CALDEMEX Submission Uploaded", "Thank You! " & vbCrLf & vbCrLf & "We have received your SA-CALDEMEX Database & it was successfully uploaded to the Provincial EMIS Warehouse. " & vbCrLf & vbCrLf & "Kind Regards " & vbCrLf & vbCrLf & vbCrLf & "The EMIS Team " & vbCrLf & vbCrLf, "", True, True, False)
                            End If
                            ' importedData counts this school's General_Info rows across all
                            ' periods. Archiving needs more than one such row, and a counting
                            ' error returns 0, which skips archiving.
                            If uArc = True And importedData() > 1 Then
                                _DelMoveDList.Invoke(True, True, True, uDb)
                                Dim tArchiver As New clsArchiver
                                tArchiver.sEMIS = uEMIS
                                tArchiver.tVarA = CType(tVar, String)
                                tArchiver.uLockA = uLock
                                tArchiver._DelStatus = _DelStatus
                                tArchiver._DelProgressBar = _DelProgressBar

                                ' The archive result only changes succA and the list entry; the
                                ' import is already committed.
                                If tArchiver.ArchiveIt() = True Then
                                    succA = True
                                    _DelMoveDList.Invoke(False, True, True, uDb)
                                Else
                                    _DelMoveDList.Invoke(False, True, False, uDb)
                                End If
                                msg = msg & tArchiver.msgA
                            Else
                                _DelMoveDList.Invoke(False, True, True, uDb)
                            End If
                        Else 'If succU = True Then
                            'abort SELECT tables not found
                            msg = msg & vbCrLf & "Problem Getting Schema - Please try to re-import."
                            ' Reached when bCommit held but no table was copied. The run is rolled
                            ' back and the file goes to the error folder with a failure mail that
                            ' does not notify the school.
                            _DelMoveDList.Invoke(False, False, False, uDb)
                            If uLock = True Then
                                sqlUMaintrans.Rollback()
                            End If
                            MoveITUpload(uPath, False)
                        End If
                    Else 'If bCommit = True Then
                        'abort IMPORT
                        If Not stopIT Then
                            ' A user stop is reported without moving the file. Any other failure
                            ' moves the file to the error folder and mails it, notifying the
                            ' school only when msg holds no "no need to contact" reply from
                            ' buildErrorResponse.
                            msg = msg & vbCrLf & "Aborting Import - An error occurred, not imported."
                            _DelMoveDList.Invoke(False, False, False, uDb)
                            MoveITUpload(uPath, False, False, Not msg.ToLower.Contains("no need to contact"))
                        Else
                            msg = msg & vbCrLf & "Aborting Import - Stopped"
                        End If
                        'rollback
                        If uLock Then
                            msg = msg & " Nothing has been imported."
                            ' Rollback happens only under uLock, so without it the rows written
                            ' before the failure stay in the warehouse.
                            sqlUMaintrans.Rollback()
                        End If
                        msg = msg & vbCrLf
                    End If
                Else 'If CheckImported = True Then
                    'abort Was previously imported
                    If msg.Contains("Learner Promotions") And Tmonth = 12 Then
                        ' CheckIfImported refused the import. The reason is chosen from marker
                        ' text that earlier steps left in msg: the promotions notice from
                        ' checkNewer_MarksAtt in December, otherwise the older-data notice unless
                        ' the already-extracted notice from CheckIfImported is present.
                        msg = msg & vbCrLf & "UNPROMOTED DATA CAN NOT BE IMPORTED FOR DECEMBER, A RE-SUBMISSION WITH THE PROMOTED DATA IS REQUIRED." & vbCrLf
                    ElseIf Not msg.Contains("extracted to LURITS") Then
                        msg = msg & vbCrLf & "OLDER / LESS COMPLETE DATA CAN NOT BE IMPORTED, A RE-SUBMISSION WITH THE CORRECT DATABASE OR UPDATED DATA IS REQUIRED." & vbCrLf
                    Else
                        msg = msg & vbCrLf & "DATA ALREADY EXTRACTED TO LURITS CANNOT BE OVERWRITTEN, ONCE FEEDBACK IS RECEIVED FROM DBE THE DATABASE WILL BE RE-UPLOADED BY AN ADMINISTRATOR." & vbCrLf
                    End If
                    msg = msg & vbCrLf & "Aborting Import - No import was made." & vbCrLf
                    If uLock = True Then
                        sqlUMaintrans.Rollback()
                    End If
                    dropAccess()
                    ' When overwriting was not allowed, or was allowed but the data was not judged
                    ' newer, the file goes to the previous-upload folder with the school notified.
                    ' When the data was judged newer and was still refused, for example for an
                    ' invalid code or an extracted period, it goes to the error folder.
                    If uOver = False Or (uOver And overNewer = False) Then
                        _DelMoveDList.Invoke(False, False, True, uDb)
                        MoveITUpload(uPath, False, True, True)
                    Else
                        _DelMoveDList.Invoke(False, False, False, uDb)
                        MoveITUpload(uPath, False, False, True)
                    End If

                End If
            Else 'If CheckOlderBool = False Then
                'abort Newer data is Present
                msg = msg & vbCrLf & "Aborting Import - Not imported." & vbCrLf
                ' A newer period exists, so the file goes to the previous-upload folder without
                ' notifying the school. MoveITUpload sends no mail at all when msg holds the
                ' newer-import notice.
                _DelMoveDList.Invoke(False, False, True, uDb)
                dropAccess()
                MoveITUpload(uPath, False, True, False)
            End If

        Catch ex As Exception
            ' Rollback is attempted only when a transaction was started. A failure of the rollback
            ' itself is ignored, so the original error is the one that gets logged.
            If uLock And sqlUMaintrans IsNot Nothing Then
                _DelMoveDList.Invoke(False, False, False, uDb)
                If sqlUMaintrans IsNot Nothing Then
                    Try
                        sqlUMaintrans.Rollback()
                    Catch

                    End Try
                End If
            End If
            ' A login failure asks the user whether to stop. Answering Yes sets stopIT, which
            ' SelectTableBulk and SelectTable check before writing.
            If ex.Message.Contains("Login failed") Then
                If MessageBox.Show("User Login problem with the server." & vbCrLf & vbCrLf & "Do you want to stop the Uploads?", "Login Failed", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    stopIT = True
                End If
            End If
            ' The error text is kept in msg for the watcher log and also written to
            ' WarehouseImportErrors.
            _DelMoveDList.Invoke(True, False, False, uDb)
            msg = msg & ex.Message & vbCrLf
            WriteErrorLog(ex.Message, uEMIS)
        Finally
            ' Runs on every path: it clears the slot's status and progress, writes the run
            ' summary, and then releases the transaction and the Access connections, ignoring any
            ' errors in the release.
            _DelStatus.Invoke(tVar, "")
            _DelProgressBar.Invoke(tVar, 0)
            ' WriteThread runs after the commit or rollback but before disposal, so the logged msg
            ' already includes the final outcome.
            WriteThread()
            Try
                If sqlUMaintrans IsNot Nothing Then
                    sqlUMaintrans.Dispose()
                End If
                dropAccess()
            Catch
            End Try

        End Try
    End Sub
    ''' <summary>
    ''' Closes each Access connection only if it is open. Calling it again on closed connections
    ''' does nothing, which matters because UploadIt calls it on several paths and again in Finally.
    ''' </summary>
    Private Sub dropAccess()
        'release access
        If connAccADO.State = ADODB.ObjectStateEnum.adStateOpen Then
            connAccADO.Close()
        End If
        If connAccOLE.State = ConnectionState.Open Then
            connAccOLE.Close()
        End If
    End Sub
    ''' <summary>
    ''' Leaves rsTables positioned on the first schema row of the Access file; the caller walks the
    ''' rows and closes the rowset.
    ''' </summary>
    Private Sub getAccTableNames()
        'open access connection
        If connAccADO.State <> ADODB.ObjectStateEnum.adStateOpen Then
            connAccADO.Open()
        End If
        rsTables = connAccADO.OpenSchema(SchemaEnum.adSchemaTables)
    End Sub
    ''' <summary>
    ''' Reads the first General_Info row into ds1 under the name GeneralSchoolInfo and returns its
    ''' EmisCode, or an empty string when the table is empty. Connection strings are filled only if
    ''' they are still empty, so the method also works when called before UploadIt sets them. It
    ''' closes the OLE DB connection afterwards, so later steps reopen it.
    ''' </summary>
    Public Function LoadMainTable(ByRef ds1 As DataSet) As String
        'set the connection string for the ado connection
        If connAccOLE.ConnectionString = "" Then _
            connAccOLE.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & uPath & ";Jet OLEDB:Database Password=" & udbPass & ";"
        If connAccADO.ConnectionString = "" Then _
            connAccADO.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & uPath & ";Jet OLEDB:Database Password=" & udbPass & ";"

        'initilise the tvar
        If fromThread Then
            ' The thread name must parse as an integer. A thread named 0 gives slot 1, and a
            ' non-numeric name throws to the caller.
            tVar = CType(System.Threading.Thread.CurrentThread.Name, Integer) + 1
        Else
            tVar = 1
        End If
        'open access connection
        If connAccOLE.State <> ConnectionState.Open Then
            connAccOLE.Open()
        End If
        'initialize the data adapter
        Dim dacmd As New OleDb.OleDbCommand
        dacmd.CommandText = "Select Top 1 * From [General_Info]"
        dacmd.Connection = connAccOLE
        daU.SelectCommand = dacmd
        'get the datatable
        daU.Fill(ds1, "GeneralSchoolInfo")
        'clean up
        connAccOLE.Close()
        ' Filling into an existing GeneralSchoolInfo table appends rows, but Rows(0) is still the
        ' first row read.
        If ds1.Tables("GeneralSchoolInfo").Rows.Count > 0 Then
            Return ds1.Tables("GeneralSchoolInfo").Rows(0).Item("EmisCode")
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Records one error in WarehouseImportErrors on its own connection and short transaction, so
    ''' the entry remains even when the main transaction is rolled back.
    ''' </summary>
    Public Sub WriteErrorLog(ByVal sMessage As String, ByVal ems As String)

        Dim SqlErrorCon As New SqlConnection
        Try
            SqlErrorCon.ConnectionString = SAMSL.ConnToString
            SqlErrorCon.Open()

            theCTrans = SqlErrorCon.BeginTransaction(IsolationLevel.ReadUncommitted)
            Dim sqlErrorCmd As New SqlClient.SqlCommand
            sqlErrorCmd.Connection = SqlErrorCon
            sqlErrorCmd.Parameters.Clear()
            sqlErrorCmd.Transaction = theCTrans
            sqlErrorCmd.CommandText = " Insert into WarehouseImportErrors(EmisCode, ImportDate,ImportYear,ImportMonth,Capturer,ErrorMessage) values (  @EmisCode,@ImportDate,@ImportYear,@ImportMonth,@Capturer,@ErrorMessage)"
            sqlErrorCmd.Parameters.AddWithValue("EmisCode", ems)
            sqlErrorCmd.Parameters.AddWithValue("ImportDate", Now())
            sqlErrorCmd.Parameters.AddWithValue("ImportMonth", Tmonth)
            sqlErrorCmd.Parameters.AddWithValue("ImportYear", Tyear)
            sqlErrorCmd.Parameters.AddWithValue("Capturer", WindowsIdentity.GetCurrent.Name)
            ' Left keeps at most the first 199 characters of the message.
            sqlErrorCmd.Parameters.AddWithValue("ErrorMessage", Left(sMessage, 199))
            sqlErrorCmd.ExecuteNonQuery()
            theCTrans.Commit()
            sqlErrorCmd.Parameters.Clear()
        Catch ex As Exception
            ' A failure to log is not raised: threaded runs add it to msg, and others show a
            ' dialog.
            Dim errMsg As String = "Cannot write to the errorlog file. Please call the system administrator and quote the following message." & vbCrLf & ex.Message
            If fromThread Then
                msg = msg & errMsg & vbCrLf
            Else
                MsgBox(errMsg, MsgBoxStyle.OkOnly, "ErrorMessage")
            End If
        Finally

            ' theCTrans is the shared field, so this disposes the transaction begun above.
            If theCTrans IsNot Nothing Then
                theCTrans.Dispose()
            End If
            SqlErrorCon.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Counts this school's General_Info rows over all periods on a separate connection. When the
    ''' query fails, it notes the error in msg and returns 0.
    ''' </summary>
    Private Function importedData() As Integer
        Dim conSQL As New SqlConnection
        conSQL.ConnectionString = SAMSL.ConnToString
        Try
            'declare the command
            Dim countCmd As New SqlCommand
            Dim iData As Integer = 0
            'open the connection
            If conSQL.State <> ConnectionState.Open Then
                conSQL.Open()
            End If
            'Begin the transaction
            If fromThread = False Or uLock = True Then
                ' The read transaction is used only when not threaded or when uLock is set, which
                ' is the same rule the write methods use for sqlUMaintrans.
                theCTrans = conSQL.BeginTransaction(IsolationLevel.ReadUncommitted)
                countCmd.Transaction = theCTrans
            End If

            ' COUNT of the concatenation skips rows where any part is null, because a null part
            ' makes the whole expression null.
            countCmd.CommandText = "SELECT COUNT(EmisCode + ImportYear + CAST(ImportMonth AS nvarchar(2))) AS Imports  FROM [General_Info] WHERE [EmisCode] = @EMIS"
            countCmd.Parameters.AddWithValue("EMIS", uEMIS)
            countCmd.Connection = conSQL
            'get the number of imports
            iData = CType(countCmd.ExecuteScalar, Integer)
            'Commit the transaction
            If fromThread = False Or uLock = True Then
                If theCTrans IsNot Nothing Then
                    theCTrans.Commit()
                End If
            End If
            'return the number of imports
            Return iData
        Catch ex As Exception
            msg = msg & "Error while checking archiveable data: " & ex.Message & vbCrLf
            Return 0
        Finally
            If fromThread = False Or uLock = True Then
                If theCTrans IsNot Nothing Then
                    theCTrans.Dispose()
                End If
            End If
            If conSQL.State <> ConnectionState.Closed Then
                conSQL.Close()
            End If
        End Try
    End Function
    'check if the school has been imported before
    Public Sub CheckIfImported(ByRef chkIfImported As Boolean, ByVal vEMIS As String, ByRef dSet As DataSet)
        'define the sql connection
        Dim conSQL1 As New SqlConnection
        ' Decides whether this period may be written and, if it may, writes the school info and
        ' bookkeeping rows; chkIfImported carries the permission back to UploadIt. A prior row for
        ' the same code, year and month means an overwrite, which only the user allows, or in
        ' threaded runs uOver together with, under uFS, checkNewer_MarksAtt. No prior row means a
        ' first import, which under uFS is checked against attendance.
        conSQL1.ConnectionString = SAMSL.ConnToString

        Try
            Dim imdate As String
            'define temporary command
            Dim cmd2 As New SqlCommand
            imdate = ""

            'open the connection
            If conSQL1.State <> ConnectionState.Open Then
                conSQL1.Open()
            End If
            'Begin the transaction
            If fromThread = False Or uLock = True Then
                theCTrans = conSQL1.BeginTransaction(IsolationLevel.ReadUncommitted)
                cmd2.Transaction = theCTrans
            End If

            'check if there is a previous import
            'declare the sql string
            Dim iQuery As String

            ' ExecuteScalar returns Nothing when no row matches. That is turned into an empty
            ' string below, so first imports take the else branch.
            iQuery = "SELECT TOP 1 [ImportDate] FROM dbo.[General_Info] WHERE [EmisCode] = @EMIS AND [ImportYear] = @iYr AND [ImportMonth] = @iMnth"
            cmd2.CommandText = iQuery
            cmd2.Parameters.AddWithValue("EMIS", vEMIS)
            cmd2.Parameters.AddWithValue("iYr", Tyear)
            cmd2.Parameters.AddWithValue("iMnth", Tmonth)
            cmd2.Connection = conSQL1
            'get the importdate
            imdate = CType(cmd2.ExecuteScalar, String)
            'commit the transaction
            If fromThread = False Or uLock = True Then
                If theCTrans IsNot Nothing Then
                    theCTrans.Commit()
                End If
            End If

            If imdate Is Nothing Then imdate = ""
            'if the school had been imported in the selected month then
            If imdate <> "" Then
                'ask so that the user could continue with the upload if the school has been imported before
                Dim askI As Integer

                ' Only the first ten characters of the stored import date are shown.
                If fromThread Then
                    'overwrite
                    msg = msg & "The school info was previously imported/updated on " & imdate.Substring(0, 10) & ". Overwrite: " & uOver.ToString & vbCrLf
                    ' In threaded runs, uOver off gives No, and uOver on without uFS gives Yes.
                    ' uOver on with uFS gives Yes only when checkNewer_MarksAtt finds the new
                    ' marks and attendance not older.
                    If uOver Then
                        If uFS Then
                            overNewer = checkNewer_MarksAtt(vEMIS)
                            If overNewer Then
                                ' Thread runs set the MsgBox result directly so that both paths
                                ' share the code below.
                                askI = MsgBoxResult.Yes
                            Else
                                askI = MsgBoxResult.No
                            End If
                        Else
                            askI = MsgBoxResult.Yes
                        End If
                    Else
                        askI = MsgBoxResult.No
                    End If
                Else
                    askI = MsgBox("The school info was imported/updated on " & imdate.Substring(0, 10) & vbCrLf & "Do you want to continue with the export?", MsgBoxStyle.YesNo, "Imported School")
                End If
                ' An invalid school code overrides any answer, so this check applies to both the
                ' dialog and the threaded path.
                If CheckEmis(vEMIS) = False Then askI = MsgBoxResult.No
                'if the school is going to be imported
                If askI = MsgBoxResult.Yes Then
                    'define the cmmand
                    Dim cmdE As New SqlCommand
                    'begin the transaction
                    If fromThread = False Or uLock = True Then
                        cmdE.Transaction = theCTrans
                    End If
                    ' A row comes back while the period is not yet extracted, or once feedback for
                    ' the extraction has been received. Only then may the period be overwritten.
                    cmdE.CommandText = "SELECT [DateExtracted] FROM  [Databases_Imported]  where  EmisCode = @EmisCode AND [ImportMonth] = @ImportMonth AND [ImportYear] = @ImportYear AND ([DateExtracted] IS Null or [DateFeedBackReceived] IS NOT NULL)"
                    cmdE.Connection = conSQL1
                    cmdE.Parameters.AddWithValue("EmisCode", vEMIS)
                    cmdE.Parameters.AddWithValue("ImportYear", Tyear)
                    cmdE.Parameters.AddWithValue("ImportMonth", Tmonth)

                    Dim cme_dr As SqlDataReader = cmdE.ExecuteReader

                    'if feedback hasn't been received from LURITS
                    If cme_dr.Read = True Then
                        cme_dr.Close()
                        'update the general school info
                        If WriteGeneralSchoolInfo(vEMIS, dSet) Then
                            WriteLURITStable(vEMIS)
                            WriteSpecialImport(vEMIS)
                            WriteLog(vEMIS)
                            chkIfImported = True
                        Else
                            chkIfImported = False
                        End If
                    Else
                        If fromThread Then
                            msg = msg & "This school has already been extracted to LURITS and cannot be overwritten" & vbCrLf
                        Else
                            MsgBox("This schools has already been extracted to LURITS and can not be overwritten", MsgBoxStyle.OkOnly, "Cannot Import")
                        End If
                        chkIfImported = False
                    End If
                    cme_dr.Close()
                Else
                    chkIfImported = False
                End If
            Else
                If fromThread Then
                    msg = msg & "This is the first time import of this school's data for the selected month" & vbCrLf
                Else
                    MsgBox("This is the first time import of this school's data for the selected month", MsgBoxStyle.Information)
                End If
                ' canImport stays True when uFS is off.
                Dim canImport As Boolean = True
                If uFS = True Then
                    ' For a first import of the month, newMonth True makes the check compare
                    ' attendance weeks instead of marks.
                    canImport = checkNewer_MarksAtt(vEMIS, True)
                End If
                If canImport Then
                    If CheckEmis(vEMIS) Then
                        If WriteGeneralSchoolInfo(vEMIS, dSet) Then
                            WriteLURITStable(vEMIS)
                            WriteSpecialImport(vEMIS)
                            WriteLog(vEMIS)
                            chkIfImported = True
                        Else
                            chkIfImported = False
                        End If
                    Else
                        chkIfImported = False
                    End If
                Else
                    chkIfImported = False
                End If

            End If
        Catch ex As Exception
            ' Any exception denies the import; bCommit is left unchanged here.
            chkIfImported = False
            msg = msg & "Error checking Previous Imports: " & ex.Message & vbCrLf
        Finally
            ' theCTrans is shared, so this disposes whichever transaction was most recently
            ' assigned to it.
            If fromThread = False Or uLock = True Then
                If theCTrans IsNot Nothing Then
                    theCTrans.Dispose()
                End If
            End If

            If conSQL1.State <> ConnectionState.Closed Then
                conSQL1.Close()
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Compares the Access file with the latest warehouse figures for this school and returns True
    ''' when the import may go ahead. In December it first requires promotions for Tyear. With
    ''' newMonth it compares counts of attendance weeks; otherwise it compares report-mark counts
    ''' and then the latest attendance week.
    ''' </summary>
    Private Function checkNewer_MarksAtt(ByVal vEMIS As String, Optional ByVal newMonth As Boolean = False) As Boolean
        Dim UpDb As Boolean = False
        Dim markCheck As Boolean = False
        Try
            viewPkEMIS(0) = vEMIS
            If connAccOLE.State <> ConnectionState.Open Then
                connAccOLE.Open()
            End If

            Dim accCmd As New OleDb.OleDbCommand
            ' The single parameter DY is reused by every count query below. OLE DB binds
            ' parameters by position, so the name used in the SQL text does not matter.
            accCmd.Parameters.AddWithValue("DY", Tyear)
            accCmd.Connection = connAccOLE
            ' December imports are refused until promotions for Tyear exist. The notice added to
            ' msg is the text UploadIt looks for when it picks its abort message.
            If Tmonth = 12 Then
                Dim PRc As Integer = 0
                accCmd.CommandText = "SELECT Count(Promotions.YearPromoted) AS YP FROM Promotions WHERE (Promotions.YearPromoted = @DY)"
                PRc = CType(accCmd.ExecuteScalar, Integer)
                If PRc > 0 Then
                    UpDb = True
                Else
                    msg = msg & vbCrLf & "The Learner Promotions for " & Tyear & " have not been processed at [3.19] on SA-CALDEMEX " & vbCrLf
                    Return False
                End If
            Else
                UpDb = True
            End If

            If UpDb Then
                If newMonth Then 'check attendance
                    If dtLatestAttendanceCount.Rows.Count > 0 Then
                        Dim dr As DataRow = Nothing
                        dr = dtLatestAttendanceCount.Rows.Find(viewPkEMIS)
                        If dr IsNot Nothing Then
                            Dim attCheck As Integer = 0
                            accCmd.CommandText = "SELECT COUNT(ASt.WeekId) AS NumberWeeks FROM AbsenteeStatistics AS ASt WHERE (YEAR(ASt.WeekId) = @DY)"
                            attCheck = CType(accCmd.ExecuteScalar, Integer)
                            ' For example, 30 weeks in the file against 28 imported allows the
                            ' import, and equal counts allow it as well. 26 against 28 is refused,
                            ' except in December.
                            If attCheck > dr.Item("NumberWeeks") Then
                                Return True
                            ElseIf attCheck < dr.Item("NumberWeeks") Then

                                msg = msg & "The previously imported " & Tyear & " Attendance of " & dr.Item("ImportYear") & "-" & dr.Item("ImportMonth") & " is more (" & dr.Item("NumberWeeks") & " vs " & attCheck & ") - Flagged as possible older database. " & vbCrLf
                                If Tmonth = 12 Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf attCheck = dr.Item("NumberWeeks") Then
                                msg = msg & "The previously imported " & Tyear & " Attendance of " & dr.Item("ImportYear") & "-" & dr.Item("ImportMonth") & " is the same (" & dr.Item("NumberWeeks") & " Weeks)" & vbCrLf
                                Return True
                            End If
                        Else
                            msg = msg & "No previously imported Attendance for this school to compare" & vbCrLf
                            'this is the first time import of attendance
                            Return True
                        End If
                    Else

                        msg = msg & "No previously imported Attendance to compare" & vbCrLf
                        'this is the first time attendance import
                        Return True
                    End If
                Else
                    If dtLatestMarkCount.Rows.Count > 0 Then
                        ' diffM is the tolerance. With 1000 marks imported before, a file with 960
                        ' passes because 960 + 50 > 1000, while a file with 940 is refused because
                        ' 990 is not greater than 1000.
                        Dim diffM As Short = 50
                        Dim dr As DataRow = Nothing
                        dr = dtLatestMarkCount.Rows.Find(viewPkEMIS)
                        If dr IsNot Nothing Then
                            Dim marksCheck As Integer = 0
                            accCmd.CommandText = "SELECT Count(ReportMarks.Datayear) AS MarksCount FROM ReportMarks HAVING (((ReportMarks.Datayear)=@DY))"
                            marksCheck = CType(accCmd.ExecuteScalar, Integer)
                            If marksCheck > dr.Item("MarksCount") Then
                                msg = msg & "This Months previously imported Report Marks were less (" & dr.Item("MarksCount") & " vs " & marksCheck & ")" & vbCrLf
                                ' The tip is added only when the gain is under 200 rows.
                                If marksCheck - dr.Item("MarksCount") < 200 Then
                                    msg = msg & "Tip: If the correct database was used, confirm that learners who might have changed subjects have marks for their new subjects." & vbCrLf
                                End If
                                Return True
                            ElseIf marksCheck = dr.Item("MarksCount") Then
                                msg = msg & "This Months previously imported Report Marks are the same (" & dr.Item("MarksCount") & " vs " & marksCheck & ")" & vbCrLf
                                Return True
                            ElseIf marksCheck + diffM > dr.Item("MarksCount") Then
                                msg = msg & "This Months previously imported Report Marks are more (" & dr.Item("MarksCount") & " vs " & marksCheck & "), difference not substantial (<" & diffM & " rows) - Import Allowed" & vbCrLf
                                Return True
                            ElseIf marksCheck < dr.Item("MarksCount") Then
                                msg = msg & "This Months previously imported Report Marks are more (" & dr.Item("MarksCount") & " vs " & marksCheck & ")" & vbCrLf
                                Return False
                            End If
                        Else
                            'this is the first time import of marks
                            markCheck = True
                        End If
                    End If
                    ' Reached when the school had no earlier mark count or the mark table was
                    ' empty. It compares the newest attendance week in the file with the one
                    ' imported before.
                    If dtLatestAttendance.Rows.Count > 0 Then
                        Dim dr As DataRow = Nothing
                        dr = dtLatestAttendance.Rows.Find(viewPkEMIS)
                        If dr IsNot Nothing Then
                            If connAccOLE.State <> ConnectionState.Open Then
                                connAccOLE.Open()
                            End If
                            ' Parameters are cleared because this query takes none.
                            accCmd.Parameters.Clear()
                            accCmd.CommandText = "SELECT Max(AbsenteeStatistics.WeekId) AS LatestWeek FROM AbsenteeStatistics"
                            ' An empty AbsenteeStatistics table gives a null maximum, which CDate
                            ' cannot convert, so the catch refuses the import.
                            Dim attCheck As Date = CDate(accCmd.ExecuteScalar)
                            If attCheck > dr.Item("LatestWeek") Then
                                msg = msg & "This Months previously imported Attendance was older (" & dr.Item("LatestWeek") & " vs " & attCheck & ")" & vbCrLf
                                Return True
                            ElseIf attCheck = dr.Item("LatestWeek") Then
                                msg = msg & "This Months previously imported Attendance was the same (" & dr.Item("LatestWeek") & ")" & vbCrLf
                                Return True
                            Else
                                msg = msg & "This Months previously imported Attendance is newer (" & dr.Item("LatestWeek") & " vs " & attCheck & ") - Flagged as possible older database. " & vbCrLf
                                Return False
                            End If
                        Else
                            ' markCheck records that no earlier mark count existed, so the notice
                            ' says that neither marks nor attendance could be compared.
                            If markCheck Then
                                msg = msg & "This Months previously imported Database contained no Marks or Attendance to Compare" & vbCrLf
                            End If
                            'this is the first time import of attendance
                            Return True
                        End If
                    Else
                        Return True
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any error refuses the import.
            msg = msg & "Error checking Access Marks and Attendance: " & ex.Message & vbCrLf
            Return False
        Finally
            ' Closes Access on all paths, including the early returns. The next step that needs
            ' the connection reopens it.
            connAccOLE.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the import should not go ahead because the warehouse already holds a later
    ''' period for this school. With a latest import of 2024/5 and Tyear/Tmonth of 2024/3, the file
    ''' counts as older, and so does any earlier year; the same or a later period counts as not
    ''' older. Threaded runs take the answer from uOlder, others ask the user, and a Yes returns
    ''' False.
    ''' </summary>
    Public Function CheckIfOlder(ByVal vEMIS As String) As Boolean

        Dim oldE As Boolean
        Try
            ' With no latest-import data at all, or no entry for this school, nothing is compared
            ' and the import goes ahead.
            If dtLatestImport.Rows.Count > 0 Then

                Dim nmonth As Integer
                Dim nyear As String

                Dim dr1 As DataRow
                viewPkEMIS(0) = vEMIS
                dr1 = dtLatestImport.Rows.Find(viewPkEMIS)
                If dr1 IsNot Nothing Then
                    nmonth = dr1.Item("ImportMonth")
                    nyear = dr1.Item("ImportYear")
                    dr1 = Nothing
                    'compare the importdate with the date shown
                    If CType(nyear, Integer) > CType(Tyear, Integer) Then
                        oldE = True
                    ElseIf nyear = Tyear And nmonth > Tmonth Then
                        oldE = True
                    Else
                        oldE = False
                    End If
                    Dim answer As Integer
                    If fromThread = True And oldE = True Then
                        If uOlder = True Then
                            answer = MsgBoxResult.Yes
                        Else
                            answer = MsgBoxResult.No
                        End If
                        msg = msg & "There is a newer import for this school on " & nyear.ToString & "/" & nmonth.ToString & ". Older Import: " & uOlder.ToString & vbCrLf
                    Else
                        If oldE = True Then
                            answer = MsgBox("There is a newer import for this school on " & nyear.ToString & "/" & nmonth.ToString & ". Do you want to continue with the export?", MsgBoxStyle.YesNo, "Imported School")
                        Else
                            Return False
                        End If
                    End If
                    If answer = MsgBoxResult.Yes Then
                        Return False
                    Else
                        Return True

                    End If
                Else
                    If fromThread = True Then
                        msg = msg & "This is the first time import for this school in the database" & vbCrLf
                    Else
                        MsgBox("This is the first time import for this school in the database", MsgBoxStyle.Information)
                    End If
                    Return False
                End If
            Else
                If fromThread = True Then
                    msg = msg & "Unable to find any latest imports to compare" & vbCrLf
                End If
                Return False
            End If

        Catch ex As Exception
            If fromThread = True Then
                msg = msg & "Exception while checking previous imports:  " & ex.Message & vbCrLf
            Else
                MessageBox.Show(ex.Message, "Exception While Checking Previous Imports", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' An exception counts as newer data being present, so UploadIt aborts and sends the
            ' file to the previous-upload folder.
            Return True
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Accepts only a code of exactly nine characters; an eight-character code, for example, is
    ''' rejected. The notice asks for the code to be corrected in the source database.
    ''' </summary>
    Private Function CheckEmis(ByVal cEMIS As String) As Boolean
        Dim rValue As Boolean = True
        Dim l As Integer = cEMIS.Length
        If l <> 9 Then
            rValue = False
        End If
        If Left(cEMIS, 2) <> "44" Then
        End If
        If rValue = False Then
            If fromThread Then
                msg = msg & "This school does not have a valid EMIS number. Please Correct it in CALDEMEX" & vbCrLf
            Else
                MsgBox("This school does not have a valid EMIS number. Please Correct it in CALDEMEX")
            End If
        End If

        Return rValue
    End Function
    'update the general school table
    Public Function WriteGeneralSchoolInfo(ByVal vEMIS As String, ByRef dSet As DataSet) As Boolean
        ' Replaces this school's General_Info rows for Tyear/Tmonth with the rows of the Access
        ' table, inserting them one at a time with a parameterised statement built from the Access
        ' field list. Unlike SelectTableBulk, it takes EmisCode from the Access data and adds only
        ' the import date, year and month. On any failure it returns False, clears bCommit and
        ' logs the error.
        Dim rValue As Boolean
        'additional pre-importation formatting

        Try
            Dim vtable As String = "General_Info"
            Dim rQuery As New ADODB.Recordset
            Dim myCommand1 As New SqlCommand
            If fromThread = False Or uLock = True Then
                myCommand1.Transaction = sqlUMaintrans
            End If
            Dim dCmd As New OleDb.OleDbCommand
            Dim r As Integer
            Dim x As DataRow
            Dim insertS, queryT, header, values As String
            _DelTableNames.Invoke(vtable, tVar)

            'get the column names
            queryT = "select * from " & vtable
            If connAccADO.State <> ADODB.ObjectStateEnum.adStateOpen Then
                connAccADO.Open()
            End If
            ' The ADO recordset is opened only to read field names, while the data comes from the
            ' adapter below. Both read select *, so field r of the recordset matches column r of
            ' the filled table.
            rQuery.Open(queryT, connAccADO)
            dCmd.CommandText = "Select * from " & vtable
            dCmd.Connection = connAccOLE
            daU.SelectCommand = dCmd
            daU.Fill(dSet, vtable)
            'try copying the data
            header = "INSERT INTO dbo.[" & vtable & "] ([" '

            ' Example with fields A, PastelCode and B: the loop yields ...([A],[B],[ and cutting
            ' the last two characters leaves ...([A],[B], to which the import columns are then
            ' appended. PastelCode is left out of the insert.
            For r = 0 To rQuery.Fields.Count - 1
                If rQuery.Fields(r).Name <> "PastelCode" Then
                    header = header & rQuery.Fields(r).Name & "],["
                End If

            Next
            r = header.Length - 2
            header = header.Substring(0, r)
            header = header & ",[ImportDate],[ImportYear],[ImportMonth]) "

            values = "VALUES ("
            For r = 0 To rQuery.Fields.Count - 1
                If rQuery.Fields(r).Name <> "PastelCode" Then
                    values = values & "@" & rQuery.Fields(r).Name & ","
                End If

            Next
            ' In the same way, VALUES (@A,@B, loses its trailing comma.
            r = values.Length - 1
            values = values.Substring(0, r)
            values = values & ",@ImportDate,@ImportYear,@ImportMonth)"


            insertS = header & values
            'delete the records that exist
            myCommand1.CommandText = "DELETE from [" & vtable & "] where EmisCode=@EmisCode AND ImportYear=@ImportYear AND ImportMonth=@ImportMonth"
            myCommand1.Parameters.AddWithValue("EmisCode", vEMIS)
            myCommand1.Parameters.AddWithValue("ImportYear", Tyear)
            myCommand1.Parameters.AddWithValue("ImportMonth", Tmonth)
            myCommand1.Connection = connToU
            ' Rows from an earlier import of the same period are deleted before inserting, inside
            ' the same transaction, so an overwrite replaces them instead of duplicating them.
            myCommand1.ExecuteNonQuery()
            myCommand1.CommandText = insertS
            myCommand1.Connection = connToU
            myCommand1.Parameters.Clear()

            recordcounter = 0
            ' Progress is reset but is not advanced while the General_Info rows are written.
            _DelProgressBar.Invoke(tVar, 0)
            For Each x In dSet.Tables(vtable).Rows

                For r = 0 To rQuery.Fields.Count - 1
                    If rQuery.Fields(r).Name <> "PastelCode" Then
                        ' x(r) uses the field position, so skipping PastelCode by name keeps each
                        ' parameter paired with its own column.
                        myCommand1.Parameters.AddWithValue(rQuery.Fields(r).Name, x(r))
                    End If

                Next
                ' Each row gets its own timestamp from Date.Now.
                myCommand1.Parameters.AddWithValue("ImportDate", Date.Now)
                myCommand1.Parameters.AddWithValue("ImportYear", Tyear)
                myCommand1.Parameters.AddWithValue("ImportMonth", Tmonth)
                If connToU.State <> ConnectionState.Open Then
                    connToU.Open()
                End If
                myCommand1.ExecuteNonQuery()
                myCommand1.Parameters.Clear()
                recordcounter += 1
            Next

            'show that general school info was imported successfully
            ' Removing the table lets a later Fill with the same name start empty instead of
            ' appending.
            dSet.Tables.Remove(vtable)
            _DelTableNames.Invoke("", tVar)
            'all done here
            rValue = True
        Catch ex As Exception
            bCommit = False
            ' The partly filled table is removed so that a later Fill starts empty.
            If dSet.Tables.Contains("General_Info") Then dSet.Tables.Remove("General_Info")
            If fromThread Then
                msg = msg & vbCrLf & "General Info Critical Match Error - " & ex.Message & vbCrLf
            Else
                MsgBox(ex.Message)
            End If
            WriteErrorLog(ex.Message, vEMIS)
            rValue = False

        End Try
        Return rValue
    End Function
    'Write to the LURITS Transfer table
    Private Sub WriteLURITStable(ByVal vEMIS As String)
        'delete the previously imported data
        Try

            ' The status is set first, on the General_Info rows just written, using the extraction
            ' history before this period's Databases_Imported row is replaced. An error there
            ' lands in the catch below.
            UpdateGenInfoTSSchoolStatus(vEMIS)
            Dim myCommand1 As New SqlCommand

            If fromThread = False Or uLock = True Then
                myCommand1.Transaction = sqlUMaintrans
            End If
            ' Delete-then-insert keeps one Databases_Imported row per code and period. The new row
            ' has no extraction date, which is the state CheckIfImported requires before it allows
            ' a later overwrite.
            myCommand1.CommandText = "DELETE from [Databases_Imported]  where EmisCode= @EmisCode AND ImportYear= @ImportYear AND ImportMonth= @ImportMonth"
            myCommand1.Connection = connToU
            myCommand1.Parameters.AddWithValue("EmisCode", vEMIS)
            myCommand1.Parameters.AddWithValue("ImportYear", Tyear)
            myCommand1.Parameters.AddWithValue("ImportMonth", Tmonth)
            'open the connection
            If connToU.State <> ConnectionState.Open Then
                connToU.Open()
            End If
            'delete the same transaction before inserting it to combat double entries
            myCommand1.ExecuteNonQuery()
            myCommand1.Parameters.Clear()

            myCommand1.CommandText = "INSERT INTO [Databases_Imported] (EmisCode, ImportDate, ImportYear, ImportMonth)"
            myCommand1.CommandText += " VALUES (@EmisCode,@ImportDate, @ImportYear, @ImportMonth)"
            myCommand1.Connection = connToU
            myCommand1.Parameters.AddWithValue("EmisCode", vEMIS)
            myCommand1.Parameters.AddWithValue("ImportDate", Date.Now)
            myCommand1.Parameters.AddWithValue("ImportYear", Tyear)
            myCommand1.Parameters.AddWithValue("ImportMonth", Tmonth)
            'Insert the extra data
            myCommand1.ExecuteNonQuery()
            myCommand1.Parameters.Clear()
        Catch ex As Exception
            ' A failure here blocks the commit.
            bCommit = False
            Dim msgerr As String = "Please contact you system administrator immediately. You have received the following error: " & ex.Message
            If fromThread Then
                msg = msg & msgerr & vbCrLf
            Else
                MsgBox(msgerr)
            End If
            WriteErrorLog(msgerr, vEMIS)

        End Try
    End Sub
    ''' <summary>
    ''' Chooses the TSSchoolStatus value written to this period's General_Info rows. The value is 7
    ''' by default, or 9 when the period is later than the school's last extracted period. Without
    ''' any extracted period, it compares with the newest CurrentExtractionPeriod row, and it also
    ''' uses 9 when that table is empty. uFS forces 7. The method has no error handling of its own,
    ''' so failures go to the caller.
    ''' </summary>
    Private Sub UpdateGenInfoTSSchoolStatus(ByVal vEMIS As String)
        Dim theCmd1 As New SqlCommand
        theCmd1.CommandTimeout = connTimeout
        theCmd1.Connection = connToU
        If connToU.State <> ConnectionState.Open Then
            connToU.Open()
        End If
        If fromThread = False Or uLock = True Then
            theCmd1.Transaction = sqlUMaintrans
        End If
        'check if there is a newer date in the past
        theCmd1.CommandText = "SELECT EmisCode,ImportYear, ImportMonth FROM  [Databases_Imported]  as T1 where  EmisCode = @EmisCode AND ImportMonth= ( select max(ImportMonth) as Expr1 from Databases_Imported as T2  where EmisCode = T1.Emiscode AND  DateExtracted IS NOT NULL AND   ImportYear = ( select max(ImportYear) as Expr2  from Databases_Imported as T3   where EmisCode = T1.EmisCode And  (DateExtracted IS NOT NULL)	)) AND ImportYear = ( select max(ImportYear) from Databases_Imported as T4 where EmisCode = T1.EmisCode And DateExtracted IS NOT NULL)"
        ' The query above returns the row of the latest year that has an extraction date and,
        ' within that year, the latest month that has one.
        theCmd1.Parameters.AddWithValue("EmisCode", vEMIS)


        Dim dtt_dr As SqlDataReader
        'end date
        dtt_dr = theCmd1.ExecuteReader
        Dim tssDate As Integer
        Dim tvalue As Short = 7
        ' Periods are compared as yyyymm numbers. March 2024 is 202403, so a last extraction of
        ' 202402 gives 9, while a last extraction of 202403 keeps 7.
        Dim endDate As Integer = Tyear * 100 + Tmonth
        If dtt_dr.Read() = True Then
            tssDate = (dtt_dr("ImportYear") * 100) + dtt_dr("ImportMonth")
            dtt_dr.Close()
            If endDate > tssDate Then

                tvalue = 9
            End If
        Else
            dtt_dr.Close()
            theCmd1.CommandText = " SELECT ExtractionMonth, ExtractionYear  FROM [CurrentExtractionPeriod] order by ExtractionRunDate Desc"
            dtt_dr = theCmd1.ExecuteReader
            If dtt_dr.Read() Then
                tssDate = (dtt_dr("ExtractionYear") * 100) + dtt_dr("ExtractionMonth")
                ' Against the current extraction period the test includes equality, so 202403
                ' against 202403 gives 9.
                If endDate >= tssDate Then
                    tvalue = 9
                End If
            Else
                tvalue = 9
            End If
            dtt_dr.Close()
        End If

        If uFS = True Then tvalue = 7
        'Update the schoolstatus in the warehouse
        theCmd1.Parameters.Clear()
        If fromThread = False Or uLock = True Then
            theCmd1.Transaction = sqlUMaintrans
        End If
        theCmd1.CommandText = " Update [General_Info] set TSSchoolStatus = @status where Emiscode=@EmisCode and ImportMonth = @ImportMonth and ImportYear= @ImportYear"
        If fromThread = False Or uLock = True Then
            theCmd1.Transaction = sqlUMaintrans
        End If
        theCmd1.Parameters.AddWithValue("status", tvalue)
        theCmd1.Parameters.AddWithValue("EmisCode", vEMIS)
        theCmd1.Parameters.AddWithValue("ImportMonth", Tmonth)
        theCmd1.Parameters.AddWithValue("ImportYear", Tyear)

        theCmd1.ExecuteNonQuery()
        theCmd1.Parameters.Clear()
    End Sub

    'Write the Special Import info
    Private Sub WriteSpecialImport(ByVal vEMIS As String)
        'Update the schoolstatus in the warehouse
        Dim theCmd3 As New SqlCommand

        Try
            ' Only for special imports: sets status 7 and the SpecialReport flag. Because
            ' CheckIfImported calls this after WriteLURITStable, it overrides the status
            ' UpdateGenInfoTSSchoolStatus has just written.
            If uSpec Then
                If fromThread = False Or uLock = True Then
                    theCmd3.Transaction = sqlUMaintrans
                End If
                theCmd3.Connection = connToU

                If connToU.State <> ConnectionState.Open Then
                    connToU.Open()
                End If

                theCmd3.Parameters.Clear()
                theCmd3.CommandText = " Update [General_Info] set TSSchoolStatus = @status,SpecialReport = @SpecialReport  where Emiscode=@EmisCode and ImportMonth = @ImportMonth and ImportYear= @ImportYear"
                theCmd3.Parameters.AddWithValue("status", 7)
                theCmd3.Parameters.AddWithValue("EmisCode", vEMIS)
                theCmd3.Parameters.AddWithValue("ImportMonth", Tmonth)
                theCmd3.Parameters.AddWithValue("ImportYear", Tyear)
                theCmd3.Parameters.AddWithValue("SpecialReport", 1)
                theCmd3.ExecuteNonQuery()
                theCmd3.Parameters.Clear()

            End If
        Catch ex As Exception
            ' Any failure, including a missing SpecialReport column, clears bCommit.
            bCommit = False
            Dim exc As String
            ' The message is matched on the SQL Server text it starts with; any other wording is
            ' reported raw.
            If ex.Message.StartsWith("Invalid column name 'SpecialReport'.") Then
                exc = "There is no SpecialReport field in the Gen_info table. Please create it first." & vbCrLf & "This school was imported as a normal school. Please update it manually "
            Else
                exc = ex.Message
            End If
            If fromThread Then
                msg = msg & exc & vbCrLf
            Else
                MsgBox(exc, MsgBoxStyle.OkOnly, "ErrorMessage")
            End If
            WriteErrorLog(ex.Message, vEMIS)
        End Try

    End Sub
    'Write the EmisImportLog
    Private Sub WriteLog(ByVal vEMIS As String)
        'Update the schoolstatus in the warehouse
        Dim theCmd3 As New SqlCommand
        ' Keeps one WarehouseImportLog row per code and period by deleting before inserting, both
        ' inside the main transaction. The stored import date comes from the server's GetDate.
        Try
            If fromThread = False Or uLock = True Then
                theCmd3.Transaction = sqlUMaintrans
            End If
            theCmd3.Connection = connToU
            If connToU.State <> ConnectionState.Open Then
                connToU.Open()
            End If

            theCmd3.Parameters.Clear()
            'Remove Earlier imports - in case of Overwrite
            theCmd3.CommandText = " Delete from WarehouseImportLog Where EmisCode = @EmisCode AND ImportYear=@ImportYear And ImportMonth=@ImportMonth"
            theCmd3.Parameters.AddWithValue("EmisCode", vEMIS)
            theCmd3.Parameters.AddWithValue("ImportYear", Tyear)
            theCmd3.Parameters.AddWithValue("ImportMonth", Tmonth)
            theCmd3.ExecuteNonQuery()
            theCmd3.Parameters.Clear()

            theCmd3.CommandText = " Insert into WarehouseImportLog(EmisCode, ImportDate,ImportYear,ImportMonth,Capturer) values (  @EmisCode,GetDate(),@ImportYear,@ImportMonth,@Capturer)"
            theCmd3.Parameters.AddWithValue("EmisCode", vEMIS)
            theCmd3.Parameters.AddWithValue("ImportDate", Now())
            theCmd3.Parameters.AddWithValue("ImportMonth", Tmonth)
            theCmd3.Parameters.AddWithValue("ImportYear", Tyear)
            theCmd3.Parameters.AddWithValue("Capturer", WindowsIdentity.GetCurrent.Name)
            theCmd3.ExecuteNonQuery()
            theCmd3.Parameters.Clear()
        Catch ex As Exception
            bCommit = False
            If fromThread Then

                ' Threaded runs write the details to ERROR.txt beside the file instead of adding
                ' them to msg.
                WriteErrorThread("WriteLog", "EMIS: " & vEMIS & vbCrLf & "Month: " & CType(Tmonth, String) & vbCrLf & "Year: " & Tyear & vbCrLf & "Capturer: " & WindowsIdentity.GetCurrent.Name & vbCrLf & "Cannot write to the log file. Please call the system administrator and quote the following message:" & vbCrLf & ex.Message)
            Else
                MsgBox("Cannot write to the log file. Please call the system administrator and quote the following message." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "ErrorMessage")
            End If
            WriteErrorLog(ex.Message, vEMIS)
        End Try
    End Sub
    ''' <summary>
    ''' Row-by-row counterpart of SelectTableBulk. It replaces this school's rows for the period in
    ''' the warehouse table of the same name with every row of the Access table, adding EmisCode,
    ''' import date, year and month to each row. General_Info, TransactionFiles, the Select All
    ''' Tables entry and names containing _old_ are skipped, and stopIT is checked before each row.
    ''' </summary>
    Public Sub SelectTable(ByVal table_name As String, ByVal vEMIS As String, ByRef dSet As DataSet)
        Try
            If table_name <> "General_Info" And table_name <> "TransactionFiles" And table_name <> "Select All Tables" Then
                If table_name.ToLower.Contains("_old_") = False Then
                    Dim rTable As New ADODB.Recordset 'ince there is no schema in access an adodb recordset is required to get field names and types
                    Dim theCommand As New SqlCommand
                    Dim dCmd As New OleDb.OleDbCommand
                    If fromThread = False Or uLock = True Then
                        theCommand.Transaction = sqlUMaintrans
                    End If

                    theCommand.CommandTimeout = connTimeout
                    Dim coll As String 'colums list
                    Dim value As String 'values list to be inserted
                    Dim insertS As String 'insert statement
                    Dim querySelectT As String
                    Dim r As Integer 'counter
                    Dim x As DataRow


                    coll = ""
                    value = ""
                    _DelTableNames.Invoke(table_name, tVar)

                    _DelStatus.Invoke(tVar, "Writing " & table_name)


                    querySelectT = "select * from [" & table_name & "]"
                    rTable.Open(querySelectT, connAccADO)

                    dCmd.CommandText = "Select * from [" & table_name & "]"
                    dCmd.Connection = connAccOLE
                    daU.SelectCommand = dCmd
                    daU.Fill(dSet, table_name)


                    coll = "INSERT INTO dbo.[" & table_name & "] ([" '
                    For r = 0 To rTable.Fields.Count - 1
                        ' PastelCode and IPicture are left out of the column list, the value list
                        ' and the parameters alike.
                        If rTable.Fields(r).Name <> "PastelCode" And rTable.Fields(r).Name <> "IPicture" Then
                            coll = coll & rTable.Fields(r).Name & "],["
                        End If
                    Next
                    r = coll.Length - 2
                    coll = coll.Substring(0, r)
                    coll = coll & ",[EmisCode],[ImportDate],[ImportYear],[ImportMonth]) "
                    value = "VALUES ("
                    For r = 0 To rTable.Fields.Count - 1
                        If rTable.Fields(r).Name <> "PastelCode" And rTable.Fields(r).Name <> "IPicture" Then
                            value = value & "@" & rTable.Fields(r).Name & ","
                        End If
                    Next
                    r = value.Length - 1
                    value = value.Substring(0, r)
                    value = value & ",@EmisCode,@ImportDate,@ImportYear,@ImportMonth)"
                    insertS = coll & value
                    theCommand.CommandText = "DELETE from [" & table_name & "] where EmisCode=@EmisCode AND ImportYear=@ImportYear AND ImportMonth=@ImportMonth"
                    theCommand.Parameters.AddWithValue("EmisCode", vEMIS)
                    theCommand.Parameters.AddWithValue("ImportYear", Tyear)
                    theCommand.Parameters.AddWithValue("ImportMonth", Tmonth)
                    theCommand.Connection = connToU
                    theCommand.ExecuteNonQuery()
                    theCommand.CommandText = insertS
                    theCommand.Connection = connToU
                    theCommand.Parameters.Clear()
                    recordcounter = 0
                    _DelProgressBar.Invoke(tVar, 0)
                    For Each x In dSet.Tables(table_name).Rows
                        If stopIT = False Then
                            For r = 0 To rTable.Fields.Count - 1
                                If rTable.Fields(r).Name <> "PastelCode" And rTable.Fields(r).Name <> "IPicture" Then
                                    theCommand.Parameters.AddWithValue(rTable.Fields(r).Name, x(r))
                                End If
                            Next
                            theCommand.Parameters.AddWithValue("EmisCode", vEMIS)
                            theCommand.Parameters.AddWithValue("ImportDate", Date.Now)
                            theCommand.Parameters.AddWithValue("ImportYear", Tyear)
                            theCommand.Parameters.AddWithValue("ImportMonth", Tmonth)
                            If connToU.State <> ConnectionState.Open Then
                                connToU.Open()
                            End If
                            theCommand.ExecuteNonQuery()
                            theCommand.Parameters.Clear()
                            recordcounter += 1
                            ' Progress is rows done over total rows: 50 of 200 gives 25.
                            _DelProgressBar.Invoke(tVar, CType(((recordcounter * 100) / dSet.Tables(table_name).Rows.Count), Integer))
                        Else
                            msg = msg & "Stopped by User" & vbCrLf
                            bCommit = False
                            _DelMoveDList.Invoke(True, False, False, uDb)
                            ' On a stop the remaining rows are skipped and bCommit is cleared, and
                            ' the table is still removed from the data set at quitIt.
                            GoTo quitIt
                        End If
                    Next
quitIt:
                    ' The table is dropped from dSet, so between tables the data set holds only
                    ' the school info.
                    dSet.Tables.Remove(table_name)
                    _DelTableNames.Invoke("", tVar)
                End If

            End If
        Catch ex As Exception
            Try
                dSet.Tables.Remove(table_name)
            Catch e As Exception

            End Try
            ' A table that is missing in the warehouse, unreadable in Access, or named in a way
            ' Access cannot parse is skipped silently, and bCommit is left as it was.
            If ex.Message.StartsWith("Invalid object name '" & table_name & "'.") Then
                Exit Sub
            ElseIf ex.Message.StartsWith("Record(s) cannot be read; no read permission on '" & table_name & "'.") Then
                Exit Sub
            ElseIf ex.Message.StartsWith("Syntax error in FROM clause.") Then
                Exit Sub
            End If
            bCommit = False
            Dim fromAbort As String = vbCrLf & vbCrLf & "There was an ERROR importing " & table_name & ". " & vbCrLf & "Errormessage: "
            fromAbort = fromAbort & vbCrLf & ex.Message
            fromAbort = fromAbort & buildErrorResponse(ex.Message)

            If fromThread Then
                msg = msg & fromAbort & vbCrLf
            Else
                MsgBox(fromAbort)
            End If

            WriteErrorLog(fromAbort, vEMIS)

        End Try
    End Sub
    ''' <summary>
    ''' Copies one Access table into the warehouse table of the same name with SqlBulkCopy. It reads
    ''' the table, filtered by buildSelect for the listed names, and adds the code and period
    ''' columns. It then deletes any existing rows for this code and period, maps columns through
    ''' the dsWTF field list and writes all rows in one call. Errors clear bCommit, except the three
    ''' kinds the catch skips.
    ''' </summary>
    Public Sub SelectTableBulk(ByVal table_name As String, ByVal vEMIS As String, ByRef dSet As DataSet)
        Try

            If table_name <> "General_Info" And table_name <> "Select All Tables" Then

                Dim theCommand As New SqlCommand
                Dim dCmd As New OleDb.OleDbCommand

                _DelTableNames.Invoke(table_name, tVar)

                _DelStatus.Invoke(tVar, "Writing " & table_name)


                ' These tables are read through buildSelect, which limits them to recent years,
                ' removes duplicate rows, or keeps only the latest row per learner and subject.
                ' The += appends to an empty command text.
                If table_name = "Absentees" Or table_name = "AbsenteeStatistics" Or table_name = "LearnerCass" _
                    Or table_name = "ReportMarks" Or table_name = "SubjectCriteria" Or table_name = "SubjectCriteriaActivities" _
                    Or table_name = "LearnerCassActivities" Or table_name = "StaffAbsentees" Or table_name = "LearnerSubjects" _
                    Or table_name = "ReportMarksSplits" Or table_name = "SysLogs" Or table_name = "SubjectsOfficial" Then

                    dCmd.CommandText += buildSelect(table_name)
                Else
                    dCmd.CommandText = "Select * from [" & table_name & "]"
                End If


                dCmd.Connection = connAccOLE
                'test for caldemex21.2 change
                If table_name = "Absentees" Then
                    ' Absentees is first probed for a ReasonID column. If the probe fails, the
                    ' variant without ReasonID and ReasonOther is used. The connection is then
                    ' closed again, so Fill opens and closes it itself.
                    dCmd.CommandText = "Select ReasonID from [" & table_name & "]"
                    Try
                        If dCmd.Connection.State <> ConnectionState.Open Then
                            dCmd.Connection.Open()
                        End If
                        dCmd.ExecuteScalar()
                        dCmd.CommandText = Nothing

                        dCmd.CommandText += buildSelect(table_name)
                    Catch
                        dCmd.CommandText = Nothing

                        dCmd.CommandText += buildSelect(table_name & "_nopatch")
                    Finally
                        If dCmd.Connection.State <> ConnectionState.Closed Then
                            dCmd.Connection.Close()
                        End If

                    End Try

                End If
                daU.SelectCommand = dCmd

                daU.Fill(dSet, table_name)

                'create a new column for emis code
                Dim primaryColum As New DataColumn("EmisCode")
                ' A column added with a default value takes that value in every row already
                ' filled, so all rows of the table get the same code, timestamp, year and month.
                ' If the source table already has a column with one of these names, Add throws.
                primaryColum.DefaultValue = vEMIS
                dSet.Tables(table_name).Columns.Add(primaryColum)

                Dim dateColum As New DataColumn("ImportDate")
                dateColum.DefaultValue = Date.Now
                dSet.Tables(table_name).Columns.Add(dateColum)

                Dim yrColum As New DataColumn("ImportYear")
                yrColum.DefaultValue = Tyear
                dSet.Tables(table_name).Columns.Add(yrColum)

                Dim mthColum As New DataColumn("ImportMonth")
                mthColum.DefaultValue = Tmonth
                dSet.Tables(table_name).Columns.Add(mthColum)

                Dim bulkCopy As SqlBulkCopy
                If connToU.State <> ConnectionState.Open Then
                    connToU.Open()
                End If
                If fromThread = False Or uLock = True Then
                    ' The bulk copy joins sqlUMaintrans under the same rule as the other writes,
                    ' and the existence check and delete below use the same transaction.
                    bulkCopy = New SqlBulkCopy(connToU, SqlBulkCopyOptions.Default, sqlUMaintrans)
                Else
                    bulkCopy = New SqlBulkCopy(connToU)
                End If
                bulkCopy.BulkCopyTimeout = connTimeout
                bulkCopy.ColumnMappings.Clear()
                ' The destination is the warehouse table of the same name, in brackets.
                bulkCopy.DestinationTableName = "[" & table_name & "]"
                recordcounter = 0
                _DelProgressBar.Invoke(tVar, 0)
                theCommand.CommandTimeout = connTimeout
                ' The delete runs only when a row for this code and period already exists.
                theCommand.CommandText = "SELECT TOP (1) EmisCode FROM [" & table_name & "] WHERE [EmisCode]=@EmisCode AND ImportYear=@ImportYear AND [ImportMonth]=@ImportMonth"
                theCommand.Parameters.AddWithValue("EmisCode", vEMIS)
                theCommand.Parameters.AddWithValue("ImportYear", Tyear)
                theCommand.Parameters.AddWithValue("ImportMonth", Tmonth)
                theCommand.Connection = connToU
                If fromThread = False Or uLock = True Then
                    theCommand.Transaction = sqlUMaintrans
                End If
                Dim catchEmis As String = ""
                catchEmis = CType(theCommand.ExecuteScalar, String)
                If catchEmis IsNot Nothing Then
                    theCommand.CommandText = "DELETE FROM [" & table_name & "] WHERE [EmisCode]=@EmisCode AND ImportYear=@ImportYear AND [ImportMonth]=@ImportMonth"
                    theCommand.ExecuteNonQuery()
                End If

                ' dra is the two-part key of the warehouse field list, made of the table name and
                ' the column name. The matching row's ColumnName gives the destination column.
                Dim dra(1) As String
                dra(0) = table_name
                For Each y As DataColumn In dSet.Tables(table_name).Columns

                    If y.ColumnName <> "PastelCode" And y.ColumnName <> "IPicture" Then
                        Dim dr As DataRow = Nothing
                        dra(1) = y.ColumnName
                        dr = dsWTF.Tables("Fields").Rows.Find(dra)
                        If dr IsNot Nothing Then
                            ' Once any mapping is added, SqlBulkCopy copies only the mapped
                            ' columns. Source columns missing in the warehouse, together with
                            ' PastelCode and IPicture, are therefore dropped instead of failing
                            ' the copy.
                            bulkCopy.ColumnMappings.Add(y.ColumnName, dr.Item("ColumnName"))
                        Else
                            If fromThread = False Then
                                MessageBox.Show(table_name & ": " & y.ColumnName & " not found in warehouse", "Missing Field", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Else
                                ' Threaded runs do not report missing picture columns.
                                If y.ColumnName.ToLower.Contains("picture") = False Then
                                    msg = msg & table_name & ": " & y.ColumnName & " not found in warehouse" & vbCrLf
                                End If
                            End If
                        End If
                    End If
                    recordcounter += 1
                    ' Progress here counts columns mapped, not rows: column 3 of 12 gives 25.
                    _DelProgressBar.Invoke(tVar, CType(((recordcounter * 100) / dSet.Tables(table_name).Columns.Count), Integer))
                Next

                If stopIT = False Then
                    ' All rows are sent in one WriteToServer call, so a stop only takes effect
                    ' between tables.
                    bulkCopy.WriteToServer(dSet.Tables(table_name))
                Else
                    msg = msg & "Stopped by User" & vbCrLf
                    bCommit = False
                    _DelMoveDList.Invoke(True, False, False, uDb)
                End If


                dSet.Tables.Remove(table_name)
                _DelTableNames.Invoke("", tVar)

            End If
        Catch ex As Exception
            Try
                dSet.Tables.Remove(table_name)
            Catch e As Exception

            End Try
            If ex.Message.StartsWith("Invalid object name '" & table_name & "'.") Then
                Exit Sub
            ElseIf ex.Message.StartsWith("Record(s) cannot be read; no read permission on '" & table_name & "'.") Then
                Exit Sub
            ElseIf ex.Message.StartsWith("Syntax error in FROM clause.") Then
                Exit Sub
            End If
            bCommit = False
            Dim fromAbort As String = vbCrLf & vbCrLf & "There was an ERROR importing " & table_name & ". " & vbCrLf & "Errormessage: "
            fromAbort = fromAbort & vbCrLf & ex.Message
            fromAbort = fromAbort & buildErrorResponse(ex.Message)

            If fromThread Then
                msg = msg & fromAbort & vbCrLf
            Else
                MsgBox(fromAbort)
            End If

            WriteErrorLog(fromAbort, vEMIS)

        End Try
    End Sub
    ''' <summary>
    ''' Returns the Access query for a table, chosen by name. The _nopatch name gives the Absentees
    ''' query without the reason columns, and unlisted names get a plain select *.
    ''' </summary>
    Private Function buildSelect(ByVal tbName As String) As String

        ' dataYear is Tyear, or Tyear - 1 when Tmonth is 1. For Tyear 2024 and Tmonth 1
        ' it is "2023", so Absentees start at 2022/01/01 and LearnerCass reads DataYear 2023. In
        ' February it is "2024", and Absentees start at 2023/01/01.
        Dim dataYear As String = Tyear
        If Tmonth = 1 Then
            dataYear = (CType(Tyear, Integer) - 1).ToString
        End If

        Select Case tbName
            Case "Absentees"
                ' Grouping with MAX(Id) collapses duplicate absence rows for the same learner,
                ' date and class into one row.
                Return String.Format("SELECT DISTINCT MAX(Id) AS Id, Learnerid, DateAbsent, Grade, Class, WeekId, Gender, DataYear, MAX(ReasonID) as ReasonID, Max(ReasonOther) as ReasonOther FROM {0} GROUP BY Learnerid, DateAbsent, Grade, Class, WeekId, Gender, DataYear HAVING (DateAbsent >= #{1}/01/01#)", tbName, CType(dataYear, Double) - 1)
            Case "Absentees_nopatch"
                Return String.Format("SELECT DISTINCT MAX(Id) AS Id, Learnerid, DateAbsent, Grade, Class, WeekId, Gender, DataYear FROM Absentees GROUP BY Learnerid, DateAbsent, Grade, Class, WeekId, Gender, DataYear HAVING (DateAbsent >= #{0}/01/01#)", CType(dataYear, Double) - 1)

            Case "AbsenteeStatistics"
                ' AbsenteeStatistics always starts one year before Tyear, whatever the month.
                Return String.Format("SELECT DISTINCT MAX(Id) AS Id, WeekId, Grade, Class, Gender, TotalAbsent, TotalAttended, PossAttended, Days, AveAttended, Enrolment, Datayear FROM {0} GROUP BY WeekId, Grade, Class, Gender, TotalAbsent, TotalAttended, PossAttended, Days, AveAttended, Enrolment, Datayear HAVING (WeekId >= #{1}/01/01#)", tbName, (CType(Tyear, Integer) - 1).ToString)
            Case "LearnerCass"
                Return String.Format("SELECT * from {0}  WHERE (DataYear = '{1}')", tbName, dataYear)
            Case "LearnerCassActivities"
                Return String.Format("SELECT * from {0}  WHERE (DataYear = '{1}')", tbName, dataYear)
            Case "ReportMarks" 'get year earlier for marks
                ' Report marks cover Tyear and the year before, in every month.
                Return String.Format("SELECT * from {0}  WHERE (DataYear = '{1}') OR (DataYear = '{2}')", tbName, Tyear, CType(Tyear, Integer) - 1)
            Case "SubjectCriteria"
                Return String.Format("SELECT * from {0}  WHERE (DataYear = '{1}')", tbName, dataYear)
            Case "SubjectCriteriaActivities"
                Return String.Format("SELECT * from {0}  WHERE (ActivityDate >= #{1}/01/01#)", tbName, dataYear)
            Case "StaffAbsentees"
                ' Staff absences start two years before Tyear.
                Return String.Format("SELECT DISTINCT MAX(Id) AS Id, Staffid, DateAbsent, WeekId, Gender, Category FROM {0} GROUP BY Staffid, DateAbsent, WeekId, Gender, Category HAVING (DateAbsent >= #{1}/01/01#)", tbName, (CType(Tyear, Integer) - 2).ToString)
            Case "LearnerSubjects"
                ' Keeps only the row with the highest ID for each learner and subject pair.
                Return String.Format("SELECT LearnerSubjects.* FROM LearnerSubjects INNER JOIN (SELECT Max(LearnerSubjects.ID) AS MaxOfID, LearnerSubjects.LearnerId, LearnerSubjects.SubjectId FROM(LearnerSubjects) GROUP BY LearnerSubjects.LearnerId, LearnerSubjects.SubjectId) AS MaxLS  ON (LearnerSubjects.SubjectId = MaxLS.SubjectId) AND (LearnerSubjects.LearnerId = MaxLS.LearnerId) AND (LearnerSubjects.ID = MaxLS.MaxOfID)")
            Case "SysLogs"
                Return String.Format("SELECT * from {0}  WHERE (LogTypeNo = 2003) OR (LogTypeNo = 2005) OR (LogTypeNo = 2004)", tbName)
            Case "ReportMarksSplits"
                Return String.Format("SELECT * from {0}  WHERE (DataYear = '{1}') OR (DataYear = '{2}')", tbName, Tyear, CType(Tyear, Integer) - 1)
            Case "SubjectsOfficial"
                ' Keeps only official subjects that match a local subject by grade and id.
                Return String.Format("SELECT {0}.* from {0}  INNER JOIN subjects ON ({0}.SubjGrade = Subjects.SubjectGrade) AND ({0}.SubjLocalID = Subjects.Id)", tbName)
            Case Else
                Return String.Format("SELECT * from {0}", tbName)
        End Select

    End Function
    Private Function buildErrorResponse(ByVal eMsg As String) As String
        ' The first match wins, so the snapshot-isolation test must stay ahead of the general ones.
        ' The "NO NEED TO CONTACT" replies are the text UploadIt looks for to leave the school out
        ' of the failure mail.
        If eMsg.ToLower.Contains("snapshot isolation") Then
            'works for "An error occurred while starting the transaction. The source of the transaction was not specified. Specify the transaction source argument and try again. Snapshot isolation transactions must specify a source for the transaction."
            Return ("NO NEED TO CONTACT THE SCHOOL AT THIS STAGE!" & vbCrLf & vbCrLf & "Head Office will copy the database back & retry this upload." & vbCrLf & vbCrLf)
        ElseIf eMsg.Contains("STREAM") Then
            ' This test and the next three compare the message as written, so they are
            ' case-sensitive, unlike the tests that lower-case it first.
            Return ("Please check the values of table and column specified in the database. " & vbCrLf & vbCrLf & "THIS HAS TO BE CORRECTED BY THE TRAINER AT SCHOOL LEVEL & A RESUBMISSION OR REQUEST TO RE-UPLOAD IS REQUIRED!")
        ElseIf eMsg.Contains("DBNull.Value") Then
            Return ("Please check the table and column specified in the database. " & vbCrLf & vbCrLf & "THIS HAS TO BE CORRECTED BY THE TRAINER AT SCHOOL LEVEL & A RESUBMISSION OR REQUEST TO RE-UPLOAD IS REQUIRED!THIS CAN BE CORRECTED BY A PREVIOUSLY SUPPLIED EMQ FILE. " & vbCrLf & "IF NO EMQ WAS PREVIOUSLY SUPPLIED, PLEASE REQUEST ONE.")
        ElseIf eMsg.Contains("Violation of PRIMARY KEY") Then
            Return ("Please check the table and column specified in the database. " & vbCrLf & vbCrLf & "THIS HAS TO BE CORRECTED BY THE TRAINER AT SCHOOL LEVEL & A RESUBMISSION OR REQUEST TO RE-UPLOAD IS REQUIRED!THIS CAN BE CORRECTED BY A PREVIOUSLY SUPPLIED EMQ FILE. " & vbCrLf & "IF NO EMQ WAS PREVIOUSLY SUPPLIED, PLEASE REQUEST ONE.")
        ElseIf eMsg.Contains("overflow") Then
            Return ("Please check the data for the table specified in the database. " & vbCrLf & vbCrLf & "THIS HAS TO BE CORRECTED BY THE TRAINER AT SCHOOL LEVEL & A RESUBMISSION OR REQUEST TO RE-UPLOAD IS REQUIRED!")
        ElseIf eMsg.Contains("cannot be converted to type datetime") Then
            Return ("Please check the date values for the table specified in the database. " & vbCrLf & vbCrLf & "THIS HAS TO BE CORRECTED BY THE TRAINER AT SCHOOL LEVEL & A RESUBMISSION OR REQUEST TO RE-UPLOAD IS REQUIRED!")
        ElseIf eMsg.ToLower.Contains("voilation") Then
            Return ("Please check and remove duplicate data for the table specified in the database. " & vbCrLf & vbCrLf & "THIS HAS TO BE CORRECTED BY THE TRAINER AT SCHOOL LEVEL & A RESUBMISSION OR REQUEST TO RE-UPLOAD IS REQUIRED!")
        ElseIf eMsg.ToLower.Contains("deadlocked") Then
            Return ("NO NEED TO CONTACT THE SCHOOL AT THIS STAGE!" & vbCrLf & vbCrLf & "Head Office will copy the database back & retry this upload." & vbCrLf & vbCrLf)
        ElseIf eMsg.ToLower.Contains("timeout expired") Then
            Return ("NO NEED TO CONTACT THE SCHOOL AT THIS STAGE!" & vbCrLf & vbCrLf & "Head Office will copy the database back & retry this upload." & vbCrLf & vbCrLf)
        ElseIf eMsg.ToLower.Contains("string from the data source cannot be converted to type nvarchar") Then
            Return ("NO NEED TO CONTACT THE SCHOOL AT THIS STAGE!" & vbCrLf & vbCrLf & "Head Office will check and notify if the data is invalid, otherwise the warehouse will be adapted & the upload retried." & vbCrLf & vbCrLf)
        ElseIf eMsg.ToLower.Contains("cannot insert the value null into column 'loanid'") Or eMsg.ToLower.Contains("cannot insert the value null into column 'quantityid'") Then
            Return (vbCrLf & "PLEASE INSTALL CALDEMEX Patch v15.3.0 OR LATER!" & vbCrLf & vbCrLf & "Kindly Re-Submit after Patching, Old Unpatched Data can not be imported." & vbCrLf & vbCrLf)
        Else
            Return ("Please try to reimport this database. If the problem occurs again, call the administrator")
        End If
    End Function
    ''' <summary>
    ''' Moves the Access file to a sibling folder chosen by outcome and mails problems. noProb sends
    ''' it to fldrUploaded, OlderOverProb to fldrUploadedPrev, and anything else to
    ''' fldrUploadErrors. The destination keeps the name in uDb, any file already there is replaced,
    ''' and notifySchool is passed to sendMail as its schoolAlso argument.
    ''' </summary>
    Public Sub MoveITUpload(ByVal pSource As String, ByVal noProb As Boolean, Optional ByVal OlderOverProb As Boolean = False, Optional ByVal notifySchool As Boolean = False)

        Dim aDest As String = ""
        If noProb = True Then
            ' For pSource D:\in\a.mdb, the folder part is D:\in\, up to and including the last
            ' backslash, followed by fldrUploaded, a backslash and uDb.
            aDest = pSource.Substring(0, pSource.LastIndexOf("\") + 1) & fldrUploaded & "\" & uDb
        Else
            If OlderOverProb = True Then
                aDest = pSource.Substring(0, pSource.LastIndexOf("\") + 1) & fldrUploadedPrev & "\" & uDb
                ' The previous-upload mail is left out when msg holds the newer-import notice from
                ' CheckIfOlder.
                If msg.ToLower.Contains("there is a newer import") = False Then
                    sendMail("UPLOAD ABORTED", msg, pSource.Substring(0, pSource.LastIndexOf("\") + 1) & fldrUploadedPrev & "\", False, True, notifySchool)
                End If
            Else
                aDest = pSource.Substring(0, pSource.LastIndexOf("\") + 1) & fldrUploadErrors & "\" & uDb
                sendMail("UPLOAD FAILED", msg, pSource.Substring(0, pSource.LastIndexOf("\") + 1) & fldrUploadErrors & "\", False, True, notifySchool)
            End If
        End If

        Try
            'create a new file in the folder
            If File.Exists(aDest) Then File.Delete(aDest)

            File.Move(pSource, aDest)
        Catch ex As Exception
            ' A file that is still locked is queued in the shared toMoveS and toMoveD arrays for a
            ' later move. The arrays grow by one and the pair is stored at the old last index, so
            ' the final slot stays empty. Other move errors are ignored.
            If ex.Message.Contains("used by another process") Then
                Dim aToM As Integer = toMoveS.GetUpperBound(0) + 1
                ReDim Preserve toMoveS(aToM), toMoveD(aToM)
                toMoveS(aToM - 1) = pSource
                toMoveD(aToM - 1) = aDest
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Appends one WarehouseWatcherLog row summarising the run on its own connection: the option
    ''' flags, both success flags, the start and end times, and the full msg. Nothing is written
    ''' when uEMIS is empty, that is, when the school code could not be read.
    ''' </summary>
    Private Sub WriteThread()
        Dim theCon As New SqlConnection

        Try
            If uEMIS <> "" Then


                theCon.ConnectionString = SAMSL.ConnToString
                theCon.Open()

                theCTrans = theCon.BeginTransaction(IsolationLevel.ReadUncommitted)
                Dim theCmd1 As New SqlCommand
                theCmd1.Connection = theCon
                theCmd1.CommandTimeout = connTimeout
                theCmd1.Parameters.Clear()
                theCmd1.Transaction = theCTrans
                theCmd1.CommandText = " INSERT INTO WarehouseWatcherLog([EmisCode],[ImportYear],[ImportMonth],[Capturer],[Started],[Ended],[FS],[Special],[Archive],[Lock],[Overwrite],[Older],[Messages],[Uploaded],[Archived],[Version]) VALUES (  @EmisCode,@ImportYear,@ImportMonth,@Capturer,@Started,@Ended,@FS,@Special,@Archive,@Lock,@Overwrite,@Older,@Messages,@Uploaded,@Archived,@Version)"
                theCmd1.Parameters.AddWithValue("EmisCode", uEMIS)
                theCmd1.Parameters.AddWithValue("ImportMonth", Tmonth)
                theCmd1.Parameters.AddWithValue("ImportYear", Tyear)
                theCmd1.Parameters.AddWithValue("Capturer", WindowsIdentity.GetCurrent.Name)
                theCmd1.Parameters.AddWithValue("Started", sTime)
                theCmd1.Parameters.AddWithValue("Ended", Date.Now)
                theCmd1.Parameters.AddWithValue("FS", uFS)
                theCmd1.Parameters.AddWithValue("Special", uSpec)
                theCmd1.Parameters.AddWithValue("Archive", uArc)
                theCmd1.Parameters.AddWithValue("Lock", uLock)
                theCmd1.Parameters.AddWithValue("Overwrite", uOver)
                theCmd1.Parameters.AddWithValue("Older", uOlder)
                theCmd1.Parameters.AddWithValue("Messages", msg)
                theCmd1.Parameters.AddWithValue("Uploaded", succU)
                theCmd1.Parameters.AddWithValue("Archived", succA)
                theCmd1.Parameters.AddWithValue("Version", uVer)
                theCmd1.ExecuteNonQuery()
                theCmd1.Parameters.Clear()
                'Commit the first transaction
                theCTrans.Commit()


            End If

        Catch ex As Exception
            'Write to error.txt if error occurred

            Dim errMsg As String = "Cannot write to the WatcherLog file. Please call the system administrator and quote the following message:" & vbCrLf & vbCrLf & "Error Message: " & ex.Message & vbCrLf & vbCrLf & "Log Message: " & msg
            ' In threaded runs, the failure and the whole msg are written to ERROR.txt so that the
            ' run summary is not lost.
            If fromThread Then
                msg = msg & errMsg & vbCrLf
                WriteErrorThread("WriteThread", msg)
            Else
                MsgBox(errMsg, MsgBoxStyle.OkOnly, "ErrorMessage")
            End If

        Finally
            If theCTrans IsNot Nothing Then
                theCTrans.Dispose()
            End If
            If theCon.State = ConnectionState.Open Then
                theCon.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Appends an entry to ERROR.txt in the folder of the Access file, found by removing uDb from
    ''' uPath. The file is opened for append with shared read and write. If writing fails, the
    ''' shared dMsgBox dialog shows the error and the text, unless it is already visible.
    ''' </summary>
    Private Sub WriteErrorThread(ByVal whr As String, ByVal eMsg As String)
        Dim errFile As New FileStream(uPath.Replace(uDb, "") & "ERROR.txt", FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
        Dim streamWriter As New StreamWriter(errFile)
        Try
            streamWriter.WriteLine("Error at " & whr & "!")
            streamWriter.Write(eMsg)
            streamWriter.WriteLine()
            streamWriter.Close()
        Catch ex As Exception
            dMsgBox.netWork = ex.Message.Contains("network")
            dMsgBox.lblTitle.Text = "Problem writing error for " & whr
            dMsgBox.lblText.Text = "Exception: " & ex.Message & vbCrLf & vbCrLf & eMsg
            If dMsgBox.Visible = False Then
                dMsgBox.ShowDialog()
            End If
        Finally
            If streamWriter IsNot Nothing Then
                streamWriter.Close()
                streamWriter.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends one mail, and only if uFMail or sChl is set; every failure, including a bad address or
    ''' an SMTP error, is swallowed. Recipients come from dtWatchers, from the school's own address
    ''' in dtLatestImport, and from the school's entry in dtWatchersCircuit. The school code is
    ''' appended to the subject.
    ''' </summary>
    Private Sub sendMail(ByVal mSubject As String, ByVal mBody As String, ByVal fPth As String, Optional ByVal sChl As Boolean = False, Optional ByVal circuitManager As Boolean = False, Optional ByVal schoolAlso As Boolean = False)
        If uFMail = True Or sChl = True Then
            Dim rBool As Boolean = False
            Dim districtDC As String = ""
            Dim zMail As New MailMessage
            Try
                zMail.From = New MailAddress("auto@warehouse-mail.example", "EMIS Warehouse")
                zMail.ReplyToList.Add(New MailAddress("no_replies@warehouse-mail.example", "No Reply"))
                zMail.Subject = mSubject
                zMail.Subject = zMail.Subject & " (" & uEMIS & ")"
                If sChl = False Then
                    ' The district is the first watcher DC value that contains dc and also appears
                    ' in the folder path, ignoring case.
                    For Each dr As DataRow In dtWatchers.Rows
                        If dr.Item("DC").ToString.ToLower.Contains("dc") Then
                            If fPth.ToLower.Contains(dr.Item("DC").ToString.ToLower) Then
                                districtDC = dr.Item("DC")
                                Exit For
                            End If
                        End If
                    Next

                    ' Rows with DC % are general watchers: they are copied when a district was
                    ' found and addressed directly otherwise. The district's own watchers are
                    ' addressed directly.
                    For Each dr As DataRow In dtWatchers.Rows
                        If dr.Item("DC") = "%" Then
                            If districtDC <> "" Then
                                zMail.CC.Add(New MailAddress(dr.Item("EMail"), dr.Item("Watcher")))
                            Else
                                zMail.To.Add(New MailAddress(dr.Item("EMail"), dr.Item("Watcher")))
                                rBool = True
                            End If
                        ElseIf districtDC <> "" Then
                            If dr.Item("DC") = districtDC Then
                                zMail.To.Add(New MailAddress(dr.Item("EMail"), dr.Item("Watcher")))
                                rBool = True
                            End If
                        End If
                    Next
                End If
                ' The school is addressed when the mail is for the school or schoolAlso is set,
                ' and a bad address is skipped. When the school has no entry, a mail whose subject
                ' mentions uploaded is dropped entirely.
                If sChl = True Or schoolAlso = True Then
                    If dtLatestImport.Rows.Count > 0 Then
                        Dim nE As DataRow
                        viewPkEMIS(0) = uEMIS
                        nE = dtLatestImport.Rows.Find(viewPkEMIS)
                        If nE IsNot Nothing Then
                            Try
                                zMail.To.Add(New MailAddress(nE.Item("EMail")))
                                rBool = True
                            Catch

                            End Try
                        Else
                            'no email for school so do not send anything to them
                            If mSubject.ToLower.Contains("uploaded") Then Exit Sub
                        End If
                    End If
                End If
                Try
                    If circuitManager = True Then
                        If dtWatchersCircuit.Rows.Count > 0 Then
                            Dim tEr As String() = New String(0) {}
                            tEr(0) = uEMIS
                            Dim circE As DataRow
                            circE = dtWatchersCircuit.Rows.Find(tEr)
                            If circE IsNot Nothing Then
                                zMail.CC.Add(New MailAddress(circE.Item("EMail")))
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try


                ' If nobody was addressed, the team mailbox receives the mail, so it always has a
                ' recipient.
                If rBool = False Then
                    zMail.To.Add(New MailAddress("emis.team@warehouse-mail.example", "EMIS"))
                End If
                zMail.Body += "MONTH:    " & Tmonth.ToString & vbCrLf & vbCrLf
                zMail.Body += "FILE:     " & uDb & vbCrLf & vbCrLf
                ' The folder path is not shown in mails meant for the school.
                If fPth <> "" And sChl = False Then
                    zMail.Body += "PATH:     " & fPth & vbCrLf & vbCrLf & vbCrLf
                End If


                zMail.Body = zMail.Body & "MESSAGES: " & vbLf & vbLf & mBody
                zMail.Priority = MailPriority.Normal
                ' The SMTP host and password come from application settings.
                Dim SmtpServer As New SmtpClient(My.Settings.stSMTP)
                SmtpServer.UseDefaultCredentials = False
                SmtpServer.Credentials = New System.Net.NetworkCredential("EMIS", My.Settings.stSMTPPass)
                SmtpServer.Send(zMail)

            Catch

            End Try
        End If
    End Sub
End Class
