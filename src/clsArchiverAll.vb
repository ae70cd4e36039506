' Moves the rows for the periods listed in sqlLIA from warehouse tables into same-named archive
' tables, then deletes them from the warehouse. ArchiveItAll checks each table's columns against
' the archive and replaces rows archived earlier for those periods. It copies with InsertQ and
' deletes with DeleteQ and DeleteQFrag, leaving General_Info for GenInfo at the end. With uLockA,
' one snapshot transaction on each of two private connections spans the whole run and is committed
' only after General_Info succeeds; with uDelD, copying is skipped and only deletion runs.
' Progress goes to the _aaStatus callback, and outcomes are appended to msgA.
Imports System.data.sqlClient

Public Class clsArchiverAll
    Private connAA As New SqlConnection
    Private connAW As New SqlConnection
    Private sqlAMaintrans As SqlTransaction
    Private sqlWMaintrans As SqlTransaction
    ''' <summary>
    ''' sqlUncoTrans belongs to the short-lived read connection in executeA and is replaced on each
    ''' read under locking.
    ''' </summary>
    Private sqlUncoTrans As SqlTransaction
    ''' <summary>
    ''' Used as the command timeout for every command here and converted to a number when assigned.
    ''' </summary>
    Private connArcTimeout As String
    ''' <summary>
    ''' The caller shares these: the two flags are only read here, and msgA only grows, one
    ''' vbCrLf-ended line per event.
    ''' </summary>
    Friend msgA As String
    Friend uLockA As Boolean
    Friend uDelD As Boolean
    Friend _aaStatus As fMain.ArchAllStatus

    Public Function ArchiveItAll() As Boolean
        Try
            ' Private connections are built from the shared connection strings, while the queries
            ' below still take database names from connTo and connToArchived.
            connAW.ConnectionString = modLURITS.connTo.ConnectionString
            connAA.ConnectionString = modLURITS.connToArchived.ConnectionString

            Dim progCount As Integer = 0
            Dim genTF As Boolean = False
            Dim exported As Boolean = False
            Dim inGF As String = ""

            _aaStatus("PREPARING FOR ARCHIVING...", "0", "0")

            Dim tablePKs(1) As DataColumn
            tablePKs(0) = dsATF.Tables("Tables").Columns("table_name")
            ' Keying table_name lets Rows.Find below look up archive tables by the warehouse name.
            dsATF.Tables("Tables").PrimaryKey = tablePKs

            If connAA.State <> ConnectionState.Open Then connAA.Open()
            If connAW.State <> ConnectionState.Open Then connAW.Open()

            ' Both transactions stay open across every table until General_Info finishes, and
            ' while they are open every command on these connections has to enlist in them.
            If uLockA Then sqlAMaintrans = connAA.BeginTransaction(IsolationLevel.Snapshot)
            If uLockA Then sqlWMaintrans = connAW.BeginTransaction(IsolationLevel.Snapshot)

            For Each wTable As DataRow In dsWTF.Tables("Tables").Rows
                progCount += 1
                Dim wTableName As String = wTable.Item("table_name").ToString
                Dim aTable As DataRow = dsATF.Tables("Tables").Rows.Find(wTableName)

                If Not aTable Is Nothing Then
                    Dim aTableName As String = aTable.Item("table_name").ToString
                    Dim wColumns As String = ""
                    Dim aColumns As String = ""
                    Dim wFields() As DataRow = dsWTF.Tables("Fields").Select("TableName = '" & wTableName & "'")
                    Dim aFields() As DataRow = dsATF.Tables("Fields").Select("TableName = '" & aTableName & "'")

                    For Each wField As DataRow In wFields
                        If wField.Item("ColumnName").ToString.ToLower <> "rowguid" Then
                            wColumns += "[" & wTableName & "].[" & wField.Item("ColumnName") & "],"
                        End If
                    Next
                    For Each aField As DataRow In aFields
                        If aField.Item("ColumnName").ToString.ToLower <> "rowguid" Then
                            aColumns += "[" & aTableName & "].[" & aField.Item("ColumnName") & "],"
                        End If
                    Next

                    ' Both lists carry the same table name, so they are equal only when the
                    ' warehouse and archive columns have the same names in the same order. At
                    ' least one column is required. The four named tables go to the branches below
                    ' instead.
                    If wColumns = aColumns And (wColumns + aColumns).Length <> 0 And wTableName <> "General_Info" And wTableName <> "Databases_Imported" And _
                    wTableName <> "TransactionFiles" And wTableName <> "CurrentExtractionPeriod" Then
                        Dim updateAData As String = ""

                        wColumns = wColumns.Substring(0, wColumns.Length - 1)
                        aColumns = aColumns.Substring(0, aColumns.Length - 1)

                        If Not uDelD Then

                            ' Progress steps within each table: for the third, archiving shows
                            ' 2.5, then deleting shows 2.75 and 3; with uDelD the archiving step
                            ' is skipped and deleting starts at 2.5.
                            _aaStatus(wTableName & " - ARCHIVING", progCount - 0.5, progCount)

                            ' The SELECT finds archive rows that already hold any period listed in
                            ' sqlLIA; executeA reports True when it returns at least one row.
                            updateAData = "SELECT " & aColumns & " FROM " & connToArchived.Database.ToString & ".dbo.[" & aTableName & "] " & _
                            "INNER JOIN " & connTo.Database.ToString & ".dbo.[" & sqlLIA & "] AS NotLI ON " & aTableName & ".EmisCode = NotLI.Computer " & _
                            "AND " & aTableName & ".ImportMonth = NotLI.ImportMonth AND " & aTableName & ".ImportYear = NotLI.ImportYear "


                            If executeA(updateAData, False) Then
                                msgA += "Previously Archived - There is already data backed up in the " & aTableName & " table for this(" & _
                                Tmonth & ") month." & vbCrLf

                                ' Run on the archive connection, DeleteQ's unqualified table
                                ' resolves to the archive copy while sqlLIA is named through the
                                ' warehouse database, so earlier archive rows for these periods
                                ' are removed before the new copy.
                                If Not executeA(DeleteQ(wTableName), True) Then
                                    msgA += "Aborting Archive - " & wTableName & "'s previously archived data for month/s could not be deleted." & vbCrLf
                                    ' Under locking, this and the other early returns skip rollIt;
                                    ' Finally disposes the pending transactions, which rolls them
                                    ' back.
                                    Return False
                                End If
                            End If
                            ' The insert runs on the warehouse connection, inside its transaction
                            ' under locking, and reaches the archive through a three-part name, so
                            ' both databases must be on the same server.
                            exported = executeW(InsertQ(aTableName, aColumns, wTableName, wColumns), True)
                        Else
                            exported = True
                        End If

                        If exported Then
                            If uDelD Then
                                _aaStatus(wTableName & " - DELETING", progCount - 0.5, progCount)
                            Else
                                _aaStatus(wTableName & " - DELETING", progCount - 0.25, progCount)
                            End If

                            updateAData = DeleteQ(wTableName)

                            If Not executeW(updateAData, True) Then
                                msgA += "Aborting Archive - " & wTableName & "'s Data could not be Deleted." & vbCrLf
                                Return False
                            Else
                                ' DeleteQFrag then removes warehouse rows whose period has no
                                ' General_Info row; a failure here is only noted and does not stop
                                ' the run.
                                updateAData = DeleteQFrag(wTableName)

                                _aaStatus(wTableName & " - DELETING", progCount, progCount)

                                If Not executeW(updateAData, True) Then
                                    msgA += wTableName & "'s fragmented data could not be deleted." & vbCrLf
                                End If


                            End If

                        Else
                            msgA += "Aborting Archive - " & wTableName & "'s Data could not be exported." & vbCrLf
                            Return False
                        End If

                    ElseIf wTableName = "General_Info" And wColumns = aColumns Then
                        inGF = wColumns.Substring(0, wColumns.Length - 1)
                        genTF = True
                    ElseIf wTableName = "Databases_Imported" Or wTableName = "TransactionFiles" Or wTableName = "CurrentExtractionPeriod" Then
                        ' Do nothing at all with these 3 tables for the archive utility,since their data should not get deleted at all!
                    Else
                        msgA += "Aborting Archive - The Fields for the table " & aTableName & " do not match in both databases." & vbCrLf
                        Return False
                    End If

                Else
                    msgA += "Aborting Archive - At least one table(" & wTableName & ") was found not to exist in the Archive Database" & vbCrLf
                    Return False
                End If
            Next

            ' If no General_Info table matched, genTF stays False and control reaches End
            ' Function, which returns the default False without committing.
            If genTF Then
                Dim trcount As String = dsWTF.Tables("Tables").Rows.Count.ToString

                If GenInfo(inGF, trcount) Then
                    If uLockA Then
                        sqlAMaintrans.Commit()
                        sqlWMaintrans.Commit()
                    End If

                    Return True
                Else
                    If uLockA Then rollIt()
                    Return False
                End If
            End If
        Catch ex As Exception
            ' Under locking the error rolls back both transactions; Finally then disposes them and
            ' closes both private connections, ignoring any error there.
            msgA += ex.Message & vbCrLf
            If uLockA Then rollIt()
            Return False
        Finally
            Try
                If uLockA Then
                    If sqlAMaintrans IsNot Nothing Then sqlAMaintrans.Dispose()
                    If sqlWMaintrans IsNot Nothing Then sqlWMaintrans.Dispose()
                End If
                If connAA.State <> ConnectionState.Closed Then connAA.Close()
                If connAW.State <> ConnectionState.Closed Then connAW.Close()
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Rolls back both main transactions, archive first, and records a rollback error in msgA
    ''' instead of throwing it.
    ''' </summary>
    Private Sub rollIt()
        Try
            If uLockA Then
                If sqlAMaintrans IsNot Nothing Then sqlAMaintrans.Rollback()
                If sqlWMaintrans IsNot Nothing Then sqlWMaintrans.Rollback()

            End If

        Catch ex As Exception
            msgA += "Rolling Error - " & ex.Message & vbCrLf
        End Try
    End Sub

    ''' <summary>
    ''' A delete returns True only when it reports rows affected; a select, when it returns a
    ''' row. Under locking, deletes join the archive transaction. Other commands run on their own
    ''' connection in a read-uncommitted transaction, which is committed in Finally.
    ''' </summary>
    Private Function executeA(ByVal comm As String, ByVal isDelete As Boolean) As Boolean
        Dim cmd As New SqlCommand(comm, connAA)
        ' This connection is created and disposed on every call, but it is opened only for reads
        ' under locking.
        Dim connAAU As New SqlConnection(connToArchived.ConnectionString)

        Try
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = connArcTimeout

            ' Under locking, connAA carries sqlAMaintrans, and SqlClient rejects a command on it
            ' that is not enlisted, so reads move to connAAU while deletes join the main
            ' transaction.
            If uLockA Then
                If Not isDelete Then
                    cmd.Connection = connAAU
                    If connAAU.State <> ConnectionState.Open Then connAAU.Open()
                    sqlUncoTrans = connAAU.BeginTransaction(IsolationLevel.ReadUncommitted)
                    cmd.Transaction = sqlUncoTrans
                Else
                    cmd.Transaction = sqlAMaintrans
                End If
            End If

            ' ExecuteScalar yields Nothing when the SELECT returns no rows, which maps to 0; a
            ' delete keeps its row count, and -1 also counts as failure.
            Dim ra As Integer = If(isDelete, cmd.ExecuteNonQuery(), If(cmd.ExecuteScalar() Is Nothing, 0, 1))

            If ra = 0 Or ra = -1 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            msgA += "ExecuteA Error - " & ex.Message & vbCrLf
            Return False
        Finally
            ' Commits the read transaction and closes its connection; errors in this cleanup are
            ' ignored.
            If uLockA And Not isDelete Then
                Try
                    sqlUncoTrans.Commit()
                    sqlUncoTrans.Dispose()
                    If connAAU.State = ConnectionState.Open Then connAAU.Close()
                Catch
                End Try
            End If
            connAAU.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Unlike executeA, success means only that no exception occurred, so a statement affecting
    ''' zero rows still returns True.
    ''' </summary>
    Private Function executeW(ByVal comm As String, ByVal text As Boolean) As Boolean
        Dim cmd As New SqlCommand(comm, connAW)
        If text Then
            cmd.CommandType = CommandType.Text
        Else
            cmd.CommandType = CommandType.StoredProcedure
        End If
        cmd.CommandTimeout = connArcTimeout

        If uLockA Then
            cmd.Transaction = sqlWMaintrans
        End If

        Try
            cmd.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            msgA += "ExecuteW Error - " & ex.Message & vbCrLf
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies only warehouse rows whose ImportYear, ImportMonth and EmisCode match a sqlLIA row's
    ''' ImportYear, ImportMonth and Computer; sqlLIA is unqualified, so it resolves in the database
    ''' of the running connection.
    ''' </summary>
    Private Function InsertQ(aTable As String, intoA As String, wTable As String, selW As String) As String
        Return "INSERT INTO " & connToArchived.Database.ToString & ".dbo.[" & aTable & "] (" & intoA & ") SELECT " & selW & " FROM [" & wTable & _
        "] INNER JOIN " & sqlLIA & " ON [" & wTable & "].ImportYear = [" & sqlLIA & "].ImportYear AND [" & wTable & _
        "].ImportMonth = [" & sqlLIA & "].ImportMonth AND [" & wTable & "].EmisCode = [" & sqlLIA & "].Computer "
    End Function

    ''' <summary>
    ''' The second FROM limits the delete to rows of wTable that join to sqlLIA in the warehouse
    ''' database on those three columns; wTable itself resolves in the database of the running
    ''' connection.
    ''' </summary>
    Private Function DeleteQ(wTable As String) As String
        Return "DELETE FROM [" & wTable & "] FROM [" & wTable & "] " & _
               "INNER JOIN " & connTo.Database.ToString & ".dbo.[" & sqlLIA & "] AS [vaLIA] " & _
               "ON [" & wTable & "].EmisCode = [vaLIA].[Computer] AND [" & wTable & "].ImportMonth = [vaLIA].ImportMonth AND " & _
               "[" & wTable & "].ImportYear = [vaLIA].ImportYear "
    End Function

    ''' <summary>
    ''' The LEFT JOIN leaves GI null for rows with no General_Info row for their EmisCode,
    ''' ImportMonth and ImportYear, and exactly those rows are deleted.
    ''' </summary>
    Private Function DeleteQFrag(wTable As String) As String
        Return "DELETE FROM [" & wTable & "] FROM [" & wTable & "] " & _
               "LEFT JOIN " & connTo.Database.ToString & ".dbo.[General_Info] AS [GI] ON [" & wTable & "].EmisCode = [GI].[EmisCode] AND " & _
               "[" & wTable & "].ImportMonth = [GI].ImportMonth AND [" & wTable & "].ImportYear = [GI].ImportYear " & _
               "WHERE [GI].EMISCode IS NULL"
    End Function

    ''' <summary>
    ''' Copies and then deletes General_Info in the same way as the other tables, uses tCount as its
    ''' progress position, and writes the final success or failure line to msgA.
    ''' </summary>
    Private Function GenInfo(ByVal qFields As String, ByVal tCount As String) As Boolean
        Dim exported As Boolean = False

        If Not uDelD Then
            _aaStatus("General_Info - EXPORTING", CDbl(tCount) - 0.5, tCount)
            ' Rows archived before for the same period are replaced, as for the other tables.
            executeA(DeleteQ("General_Info"), True)
            ' The result of the delete before this is not checked, since it reports False whenever
            ' nothing was archived before; only the insert decides whether to go on.
            exported = executeW(InsertQ("General_Info", qFields, "General_Info", qFields), True)
        Else
            exported = True
        End If
        If exported Then
            _aaStatus("General_Info - DELETING", tCount, Nothing)

            ' General_Info leaves the warehouse last, after each other table's DeleteQFrag has
            ' used it.
            If executeW(DeleteQ("General_Info"), True) Then
                msgA += "Archive Complete - The archiving is done!" & vbCrLf
                Return True
            Else
                If Not uDelD Then
                    msgA += "Aborting Archive - General_Info was Archived but not Deleted" & vbCrLf
                Else
                    msgA += "Aborting Archive - Unable to DELETE General_Info Data" & vbCrLf
                End If
                Return False
            End If
        Else
            msgA += "Aborting Archive - General_Info was not Archived and Deleted" & vbCrLf
            Return False
        End If
    End Function
End Class
