' Moves one EMIS code's data from the warehouse database to the archive database, table by table,
' for the import periods listed in sqlLIA. ArchiveIt walks the warehouse table list and checks
' that each table exists in the archive with the same columns. For each such table it clears rows
' archived before for the same periods, inserts the warehouse rows into the archive, then deletes
' them from the warehouse. General_Info is held back and moved last by GenInfo. When uLockA is
' set, all archive and warehouse writes share two snapshot transactions that are committed only at
' the end or rolled back by rollIt.
Imports System.Data.SqlClient

Public Class clsArchiver
    ''' <summary>
    ''' connAA reaches the archive database and connAW the warehouse; both take their connection
    ''' strings at the start of ArchiveIt.
    ''' </summary>
    Dim connAA As New SqlConnection
    Dim connAW As New SqlConnection
    Dim sqlAMaintrans As SqlTransaction
    Dim sqlWMaintrans As SqlTransaction
    Dim sqlUncoTrans As SqlTransaction
    Friend sEMIS, msgA, tVarA As String
    ''' <summary>
    ''' When True, archive and warehouse writes run inside the main transactions and any failure
    ''' aborts and rolls back; when False, failures are logged and the run goes on.
    ''' </summary>
    Friend uLockA As Boolean
    Friend _DelStatus As fMain.DelStatus
    Friend _DelProgressBar As fMain.DelProgressBar

    Public Function ArchiveIt() As Boolean
        Dim wrfT As DataRow
        Dim genInfoMatched As Boolean
        Dim eTable As String
        Try
            connAW.ConnectionString = connTo.ConnectionString
            connAA.ConnectionString = connToArchived.ConnectionString
            Dim progCount As Integer = 0
            genInfoMatched = False
            Dim genIfields As String = ""

            _DelStatus.Invoke(tVarA, "ARCHIVING...")
            Dim data_columnA(1) As DataColumn
            data_columnA(0) = dsATF.Tables("Tables").Columns("table_name")
            ' Keying the archive table list on table_name lets Rows.Find look up each warehouse
            ' table by name.
            dsATF.Tables("Tables").PrimaryKey = data_columnA
            If connAA.State <> ConnectionState.Open Then
                connAA.Open()
            End If
            If connAW.State <> ConnectionState.Open Then
                connAW.Open()
            End If
            If uLockA Then
                sqlAMaintrans = connAA.BeginTransaction(IsolationLevel.Snapshot)
            End If
            If uLockA Then
                sqlWMaintrans = connAW.BeginTransaction(IsolationLevel.Snapshot)
            End If

            For Each wrfT In dsWTF.Tables("Tables").Rows
                progCount += 1
                ' The VB "/" operator divides as Double; for example, row 3 of 12 reports 25 and
                ' row 1 of 3 reports 33.33.
                _DelProgressBar.Invoke(tVarA, ((progCount * 100) / dsWTF.Tables("Tables").Rows.Count))
                Dim wTable As String = wrfT("table_name").ToString
                Dim aTRow As DataRow = dsATF.Tables("Tables").Rows.Find(wTable)
                If aTRow IsNot Nothing Then
                    eTable = aTRow("table_name").ToString
                    Dim wFields As String = ""
                    Dim aFields As String = ""
                    ' Column lists come from the Fields tables of both datasets; rowguid is
                    ' skipped so it is neither compared nor copied.
                    Dim wRFields() As DataRow = dsWTF.Tables("Fields").Select("TableName = '" & wTable & "'")
                    Dim aRFields() As DataRow = dsATF.Tables("Fields").Select("TableName = '" & eTable & "'")
                    For Each wRField As DataRow In wRFields
                        If wRField("ColumnName").ToString.ToLower = ("rowguid") Then
                        Else
                            ' For table T with columns Id, rowguid and Name this builds
                            ' "[T].[Id],[T].[Name]," and the trailing comma is cut later.
                            wFields += "[" & wTable & "].[" & wRField("ColumnName") & "],"
                        End If
                    Next
                    For Each aRField As DataRow In aRFields
                        If aRField("ColumnName").ToString.ToLower = ("rowguid") Then
                        Else
                            aFields += "[" & eTable & "].[" & aRField("ColumnName") & "],"
                        End If
                    Next

                    ' The comparison is over the whole text, so both databases must list the same
                    ' columns in the same order. Tables with no columns, and the four special
                    ' tables, go to the branches below.
                    If wFields = aFields And (wFields + aFields).Length <> 0 And Not (wTable = "General_Info" Or wTable = "Databases_Imported" Or wTable = "TransactionFiles" Or wTable = "CurrentExtractionPeriod") Then
                        _DelStatus.Invoke(tVarA, "Exporting " & wTable)
                        Dim inSQL As String = ""
                        wFields = wFields.Substring(0, wFields.Length - 1)
                        aFields = aFields.Substring(0, aFields.Length - 1)
                        ' This probes the archive for rows of this EMIS code whose import month
                        ' and year match a row of sqlLIA in the warehouse database. executeA
                        ' returns True if the query yields any row.
                        inSQL = "SELECT " & aFields & " FROM " & connToArchived.Database.ToString & ".dbo.[" & eTable & "] INNER JOIN " & connTo.Database.ToString & ".dbo.[" & sqlLIA & "] AS NotLI ON " & eTable & ".EmisCode = NotLI.Computer AND " & eTable & ".ImportMonth = NotLI.ImportMonth AND " & eTable & ".ImportYear = NotLI.ImportYear WHERE " & eTable & ".EmisCode=@EmisCode"
                        If executeA(inSQL, False) Then
                            msgA += "Previously Archived - There is already data backed up in the " & eTable & " table for this(" & Tmonth & ") month." & vbNewLine
                            ' DeleteQ leaves its target table unqualified, so when run through
                            ' executeA on the archive connection it removes the earlier archived
                            ' copy for those periods.
                            If Not executeA(DeleteQ(wTable), True) Then
                                If uLockA Then
                                    msgA += "Aborting Archive - " & wTable & "'s previously archived data for month/s could not be deleted." & vbNewLine
                                    rollIt()
                                    Return False
                                Else
                                    msgA += wTable & "'s previously archived data for the month/s could not be deleted." & vbNewLine
                                    ' Without uLockA the table is skipped, so its warehouse rows
                                    ' stay in place and are not exported twice.
                                    Continue For
                                End If
                            End If
                        End If

                        ' The insert runs on the warehouse connection and writes to the archive by
                        ' database-qualified name. executeW reports success whenever no exception
                        ' occurs, even if no row was copied.
                        If executeW(InsertQ(eTable, aFields, wTable, wFields), True) Then
                            _DelStatus.Invoke(tVarA, "Archiving " & wTable)
                            ' Warehouse rows are deleted only after the copy succeeded. Here
                            ' DeleteQ runs on the warehouse connection.
                            If Not executeW(DeleteQ(wTable), True) Then
                                If uLockA Then
                                    msgA += "Aborting Archive - " & wTable & "'s Data could not be archived." & vbNewLine
                                    rollIt()
                                    Return False
                                Else
                                    msgA += wTable & "'s Data was exported but could not be archived." & vbNewLine
                                End If
                            End If
                        Else
                            If uLockA Then
                                msgA += "Aborting Archive - " & wTable & "'s Data could not be exported." & vbNewLine
                                rollIt()
                                Return False
                            Else
                                msgA += wTable & "'s Data could not be exported and will not be archived" & vbNewLine
                            End If
                        End If
                    ElseIf wTable = "General_Info" And aFields = wFields Then
                        genIfields = aFields.Substring(0, aFields.Length - 1)
                        genInfoMatched = True
                    ElseIf wTable = "Databases_Imported" Or wTable = "TransactionFiles" Or wTable = "CurrentExtractionPeriod" Then
                    Else
                        msgA += "Aborting Archive - The Fields for the table " & eTable & " do not match in both databases." & vbNewLine
                        rollIt()
                        Return False
                    End If
                Else
                    msgA += "Aborting Archive - At least one table(" & wTable & ") was found not to exist in the Archive Database" & vbNewLine
                    ' This return bypasses rollIt. The Finally block still disposes both
                    ' transactions.
                    Return False
                End If
            Next
            ' If no General_Info row matched, nothing is committed and the function falls through
            ' to Boolean's default, False.
            If genInfoMatched Then
                If GenInfo(genIfields) Then
                    If uLockA Then
                        ' The two transactions are separate and are committed one after the other,
                        ' archive first.
                        sqlAMaintrans.Commit()
                        sqlWMaintrans.Commit()
                    End If
                    Return True
                Else
                    rollIt()
                    Return False
                End If
            End If
        Catch es As Exception
            msgA += es.Message & vbNewLine
            rollIt()
            Return False
        Finally
            ' Cleanup errors are swallowed so that they cannot replace the result already
            ' returned. The status text and progress bar are reset on every exit path.
            Try
                If sqlAMaintrans IsNot Nothing Then
                    sqlAMaintrans.Dispose()
                End If
                If sqlWMaintrans IsNot Nothing Then
                    sqlWMaintrans.Dispose()
                End If
                If connAA.State <> ConnectionState.Closed Then connAA.Close()
                If connAW.State <> ConnectionState.Closed Then connAW.Close()
                _DelStatus.Invoke(tVarA, "")
                _DelProgressBar.Invoke(tVarA, 0)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' This only acts when uLockA is set. Otherwise no transactions exist, and every statement
    ''' already run stays applied. A rollback failure is appended to msgA rather than thrown.
    ''' </summary>
    Private Sub rollIt()
        Try
            If uLockA Then
                If sqlAMaintrans IsNot Nothing Then
                    sqlAMaintrans.Rollback()
                End If
                If sqlWMaintrans IsNot Nothing Then
                    sqlWMaintrans.Rollback()
                End If
            End If
        Catch es As Exception
            msgA += "Rolling Error - " & es.Message & vbNewLine
        End Try
    End Sub

    ''' <summary>
    ''' Deletes with isDelete True run on connAA and, under uLockA, in the main archive transaction.
    ''' Probes use ExecuteScalar; under uLockA they move to a separate connection with a
    ''' read-uncommitted transaction.
    ''' </summary>
    Private Function executeA(ByVal comm As String, ByVal isDelete As Boolean) As Boolean
        Dim cmd As New SqlClient.SqlCommand(comm, connAA)
        ' This extra connection is created and disposed on every call but is opened only for
        ' probes under uLockA.
        Dim connAAU As New SqlClient.SqlConnection(connToArchived.ConnectionString)
        Try
            cmd.CommandType = CommandType.Text
            cmd.CommandTimeout = connTimeout
            cmd.Parameters.AddWithValue("@EmisCode", If(sEMIS, ""))
            If uLockA Then
                If isDelete = False Then
                    cmd.Connection = connAAU
                    If connAAU.State <> ConnectionState.Open Then
                        connAAU.Open()
                    End If

                    sqlUncoTrans = connAAU.BeginTransaction(IsolationLevel.ReadUncommitted)
                    cmd.Transaction = sqlUncoTrans
                Else
                    cmd.Transaction = sqlAMaintrans
                End If
            End If
            ' A select counts the rows it returns, up to one. ExecuteNonQuery returns -1 when no
            ' row count is reported. Here both -1 and 0 count as failure.
            Dim rowsAffected As Integer = If(isDelete, cmd.ExecuteNonQuery, If(cmd.ExecuteScalar Is Nothing, 0, 1))
            If rowsAffected = 0 Or rowsAffected = -1 Then
                Return False
            Else
                Return True
            End If
        Catch es As Exception
            msgA += "ExecuteA Error - " & es.Message & vbNewLine
            Return False
        Finally
            ' The read-uncommitted transaction only reads, so committing it just ends it before
            ' its connection is closed.
            If uLockA And isDelete = False Then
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

    Private Function executeW(ByVal comm As String, ByVal text As Boolean) As Boolean
        'Execution for Warehouse
        Dim cmd As New SqlClient.SqlCommand(comm, connAW)
        If text Then
            cmd.CommandType = CommandType.Text
            cmd.Parameters.AddWithValue("@EmisCode", If(sEMIS, ""))
        Else
            cmd.CommandType = CommandType.StoredProcedure
        End If
        cmd.CommandTimeout = connTimeout
        If uLockA Then
            cmd.Transaction = sqlWMaintrans
        End If
        Try
            cmd.ExecuteNonQuery()
            Return True
        Catch es As Exception
            msgA += "ExecuteW Error - " & es.Message & vbNewLine
            Return False
        End Try
    End Function

    Private Function InsertQ(ByVal aTable As String, ByVal intoA As String, ByVal wTable As String, ByVal selW As String) As String
        ' The target table is qualified with the archive database name. sqlLIA is left
        ' unqualified, so it resolves in the warehouse database the command runs against. Rows
        ' match sqlLIA on ImportYear, ImportMonth, and EmisCode to Computer.
        Return "INSERT INTO " & connToArchived.Database.ToString & ".dbo.[" & aTable & "] (" & intoA & ") SELECT " & selW & " FROM [" & wTable & "] INNER JOIN " & sqlLIA & " ON [" & wTable & "].ImportYear = [" & sqlLIA & "].ImportYear AND [" & wTable & "].ImportMonth = [" & sqlLIA & "].ImportMonth AND [" & wTable & "].EmisCode = [" & sqlLIA & "].Computer WHERE [" & wTable & "].EmisCode = @EmisCode"
    End Function

    Private Function DeleteQ(ByVal wTable As String) As String
        ' T-SQL DELETE with a FROM join removes only the target table's rows that match sqlLIA in
        ' the warehouse database. Because the target is unqualified, the same text clears the
        ' archive or the warehouse depending on the connection that runs it.
        Return "DELETE FROM [" & wTable & "] FROM [" & wTable & "] INNER JOIN " & connTo.Database.ToString & ".dbo.[" & sqlLIA & "] AS [vaLIA] ON [" & wTable & "].EmisCode = [vaLIA].[Computer] AND [" & wTable & "].ImportMonth = [vaLIA].ImportMonth AND [" & wTable & "].ImportYear = [vaLIA].ImportYear WHERE [" & wTable & "].EmisCode = @EmisCode"
    End Function

    Private Function GenInfo(ByVal qFields As String) As Boolean
        _DelStatus.Invoke(tVarA, "Exporting General_Info")
        ' Same order as other tables: rows archived before for the same period are replaced,
        ' then the copy goes in, and the warehouse rows are deleted only after it succeeds.
        executeA(DeleteQ("General_Info"), True)
        If executeW(InsertQ("General_Info", qFields, "General_Info", qFields), True) Then
            _DelStatus.Invoke(tVarA, "Archiving General_Info")
            If executeW(DeleteQ("General_Info"), True) Then
                msgA += "Archive Complete - The archiving is done!" & vbNewLine
                Return True
            Else
                msgA += "Aborting Archive - General_Info was Exported but not archived" & vbNewLine
                Return False
            End If
        Else
            msgA += "Aborting Archive - General_Info was not Exported and Archived" & vbNewLine
            Return False
        End If
    End Function
End Class
