' Stand-in for SQL Server: one client connection speaking TDS 7.4 (PRELOGIN, LOGIN7, SQL batch, RPC,
' transaction manager, attention, bulk load) on top of an engine ISession.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Friend Class TdsConnection
    Private Const DONE As Byte = &HFD, DONEPROC As Byte = &HFE, DONEINPROC As Byte = &HFF
    Private ReadOnly client As TcpClient
    Private ns As NetworkStream
    Private session As ISession
    Private packetSize As Integer = 4096, spid As Integer, tranId As Long
    Private Shared tranCounter As Long
    Private bulkTable As String, bulkCols As List(Of String)

    Public Sub New(c As TcpClient)
        client = c
    End Sub

    Public Sub Run()
        Try
            ns = client.GetStream()
            Do
                Dim type As Byte, status As Byte
                Dim m = ReadMessage(type, status)
                If m Is Nothing Then Exit Do
                ' Either reset bit (0x08 reset, 0x10 reset but keep the transaction) only rolls
                ' back an open transaction here. SQL Server resets the whole session state on a
                ' reset, and with 0x10 it keeps the transaction open.
                If (status And &H18) <> 0 AndAlso session IsNot Nothing AndAlso session.InTransaction Then session.RollbackTransaction()
                If type <> 7 AndAlso type <> 1 Then bulkTable = Nothing
                Dim w As New TdsWriter()
                Select Case type
                    Case &H12 : PreLogin(w)
                    Case &H10
                        Dim ok = Login(m, w)
                        Send(w, 4096)
                        If Not ok Then Exit Do
                        Continue Do
                    Case 1 : Batch(m, w)
                    Case 3 : Rpc(m, w)
                    Case 6 : w.Done(DONE, &H20, 0, 0)
                    Case 7 : Bulk(m, w)
                    Case 14 : TransactionManager(m, w)
                    Case Else : Exit Do
                End Select
                Send(w, packetSize)
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        Finally
            Try
                If session IsNot Nothing Then session.Close()
            Catch ex As Exception
                Console.Error.WriteLine(ex)
            End Try
            client.Close()
        End Try
    End Sub

    Private Function ReadExact(n As Integer) As Byte()
        Dim b(n - 1) As Byte, got = 0
        While got < n
            Dim k = ns.Read(b, got, n - got)
            If k = 0 Then Return Nothing
            got += k
        End While
        Return b
    End Function

    ''' <summary>One message: its packets' bodies up to the one with END OF MESSAGE.</summary>
    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream, first = True
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            If first Then type = h(0) : status = h(1) : first = False
            Dim body = ReadExact(h(2) * 256 + h(3) - 8)
            If body Is Nothing Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    ''' <summary>Sends a tabular result message split into packets of the negotiated size.</summary>
    Private Sub Send(w As TdsWriter, size As Integer)
        Dim data = w.ToArray(), off = 0, id = 1
        Do
            Dim n = Math.Min(size - 8, data.Length - off), last = off + n >= data.Length
            Dim p(n + 7) As Byte
            p(0) = 4 : p(1) = If(last, 1, 0) : p(2) = (n + 8) >> 8 : p(3) = (n + 8) And 255
            p(4) = (spid >> 8) And 255 : p(5) = spid And 255 : p(6) = id And 255
            Array.Copy(data, off, p, 8, n)
            ns.Write(p, 0, p.Length)
            off += n : id += 1
            If last Then Exit Do
        Loop
    End Sub

    Private Sub PreLogin(w As TdsWriter)
        ' VERSION 14.0.2000, ENCRYPTION NOT_SUP, INSTOPT 0, THREADID (empty), MARS off
        Dim opts = {(0, New Byte() {14, 0, 7, &HD0, 0, 0}), (1, New Byte() {2}), (2, New Byte() {0}), (3, New Byte() {}), (4, New Byte() {0})}
        Dim off = opts.Length * 5 + 1
        For Each o In opts
            w.Write(CByte(o.Item1)) : w.Write(CByte(off >> 8)) : w.Write(CByte(off And 255))
            w.Write(CByte(0)) : w.Write(CByte(o.Item2.Length)) : off += o.Item2.Length
        Next
        w.Write(CByte(&HFF))
        For Each o In opts : w.Write(o.Item2) : Next
    End Sub

    Private Function Login(m As Byte(), w As TdsWriter) As Boolean
        Dim f = Function(at As Integer) Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, at), BitConverter.ToUInt16(m, at + 2) * 2)
        Dim size = BitConverter.ToInt32(m, 8)
        Dim pwOff = BitConverter.ToUInt16(m, 44), pw(BitConverter.ToUInt16(m, 46) * 2 - 1) As Byte
        For i = 0 To pw.Length - 1
            Dim b = m(pwOff + i) Xor &HA5
            pw(i) = CByte(((b << 4) Or (b >> 4)) And 255)
        Next
        Dim user = f(40)
        Try
            session = Engine.Login(user, Encoding.Unicode.GetString(pw), f(68), f(36), f(48))
        Catch ex As Exception
            WriteError(w, ex)
            w.Done(DONE, 2, 0, 0)
            Return False
        End Try
        spid = session.Spid
        If size >= 512 AndAlso size <= 32767 Then packetSize = size
        w.EnvStr(1, session.Database, "master")
        ' The collation ENVCHANGE carries an empty new value here, where SQL Server sends the
        ' five-byte collation of the database.
        w.EnvBin(7, TdsType.Collation, {})
        Dim prog = "Microsoft SQL Server"
        w.Write(CByte(&HAD)) : w.Write(CUShort(10 + prog.Length * 2)) : w.Write(CByte(1))
        ' LOGINACK always reports TDS 7.4, whatever version LOGIN7 asked for. SQL Server answers
        ' with the version it agreed on with the client.
        w.Write(New Byte() {&H74, 0, 0, 4}) : w.BVar(prog) : w.Write(New Byte() {14, 0, 7, &HD0})
        w.EnvStr(4, packetSize.ToString(), "4096")
        w.Done(DONE, 0, 0, 0)
        Return True
    End Function

    Private Sub WriteError(w As TdsWriter, ex As Exception)
        Dim se = TryCast(ex, SqlServerException)
        If se Is Nothing Then Console.Error.WriteLine(ex) : se = New SqlServerException(50000, ex.Message)
        Dim msg = If(se.Message.Length > 4000, se.Message.Substring(0, 4000), se.Message)
        Dim server = Environment.MachineName
        w.Write(CByte(&HAA)) : w.Write(CUShort(14 + 2 * (msg.Length + server.Length)))
        w.Write(se.Number) : w.Write(se.State) : w.Write(se.Severity)
        ' The line number is always 1 and the procedure name always empty. SQL Server reports the
        ' line and procedure where the error was raised.
        w.Write(CUShort(msg.Length)) : w.UStr(msg) : w.BVar(server) : w.BVar("") : w.Write(1)
    End Sub

    ''' <summary>ENVCHANGE for a transaction the statements began or ended.</summary>
    Private Sub TransactionChange(w As TdsWriter, was As Boolean, failed As Boolean)
        Dim now = session.InTransaction
        If now = was Then Return
        If now Then
            tranId = Threading.Interlocked.Increment(tranCounter)
            w.EnvBin(8, BitConverter.GetBytes(tranId), {})
        Else
            w.EnvBin(If(failed, 10, 9), {}, BitConverter.GetBytes(tranId))
        End If
    End Sub

    ''' <summary>Runs statements and writes their results: DONE tokens in a batch, DONEINPROC then
    ''' RETURNSTATUS and DONEPROC in an RPC.</summary>
    Private Sub Execute(w As TdsWriter, inProc As Boolean, more As Boolean, run As Func(Of List(Of StatementResult)))
        Dim was = session.InTransaction, results As List(Of StatementResult)
        Try
            results = run()
        Catch ex As Exception
            WriteError(w, ex)
            TransactionChange(w, was, True)
            w.Done(If(inProc, DONEPROC, DONE), 2 Or If(more, 1, 0), 0, 0)
            Return
        End Try
        TransactionChange(w, was, False)
        For i = 0 To results.Count - 1
            Dim res = results(i), rows = res.Columns IsNot Nothing AndAlso res.Columns.Count > 0
            Dim count = res.RowCount
            If rows Then
                WriteRows(w, res)
                If count < 0 Then count = res.Rows.Count
            End If
            Dim st = If(count >= 0, &H10, 0) Or If(inProc OrElse more OrElse i < results.Count - 1, 1, 0)
            w.Done(If(inProc, DONEINPROC, DONE), st, If(rows, &HC1, &HC3), Math.Max(count, 0))
        Next
        If inProc Then
            Dim rs = results.Where(Function(x) x.ReturnStatus.HasValue).Select(Function(x) x.ReturnStatus.Value).LastOrDefault()
            w.Write(CByte(&H79)) : w.Write(rs)
            w.Done(DONEPROC, If(more, 1, 0), 0, 0)
        ElseIf results.Count = 0 Then
            w.Done(DONE, If(more, 1, 0), 0, 0)
        End If
    End Sub

    Private Sub WriteRows(w As TdsWriter, res As StatementResult)
        Dim types = res.Columns.Select(Function(c) TdsType.FromColumn(c)).ToList()
        w.Write(CByte(&H81)) : w.Write(CUShort(types.Count))
        For i = 0 To types.Count - 1
            w.Write(0) : w.Write(CUShort(If(res.Columns(i).Nullable, 9, 8)))
            types(i).WriteInfo(w) : w.BVar(If(res.Columns(i).Name, ""))
        Next
        For Each row In res.Rows
            w.Write(CByte(&HD1))
            For i = 0 To types.Count - 1 : types(i).WriteValue(w, row(i)) : Next
        Next
    End Sub

    Private Sub Batch(m As Byte(), w As TdsWriter)
        Dim r As New TdsReader(m)
        r.SkipHeaders()
        Dim sql = r.Str(r.Left \ 2)
        Dim ib = Regex.Match(sql, "^\s*insert\s+bulk\s+", RegexOptions.IgnoreCase)
        If ib.Success Then
            Try
                ParseInsertBulk(sql, ib.Length)
                w.Done(DONE, 0, 0, 0)
            Catch ex As Exception
                WriteError(w, ex) : w.Done(DONE, 2, 0, 0)
            End Try
            Return
        End If
        bulkTable = Nothing
        Execute(w, False, False, Function() session.ExecuteBatch(sql, New List(Of SqlParam)))
    End Sub

    ''' <summary>One identifier of a T-SQL name: [bracketed], "quoted" or plain; raw keeps its quotes.</summary>
    Private Shared Function Ident(s As String, ByRef i As Integer, raw As Boolean) As String
        Dim sb As New StringBuilder
        If s(i) = "["c OrElse s(i) = """"c Then
            Dim close = If(s(i) = "["c, "]"c, """"c), start = i
            i += 1
            Do
                If s(i) = close Then
                    If i + 1 < s.Length AndAlso s(i + 1) = close Then sb.Append(close) : i += 2 : Continue Do
                    i += 1 : Exit Do
                End If
                sb.Append(s(i)) : i += 1
            Loop
            Return If(raw, s.Substring(start, i - start), sb.ToString())
        End If
        While i < s.Length AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_#@$".Contains(s(i))) : sb.Append(s(i)) : i += 1 : End While
        Return sb.ToString()
    End Function

    ''' <summary>insert bulk table ([col] type [COLLATE x], ...) [with (...)]: remembers the table and columns.</summary>
    Private Sub ParseInsertBulk(sql As String, i As Integer)
        Dim table As New StringBuilder(Ident(sql, i, True))
        While i < sql.Length AndAlso sql(i) = "."c
            i += 1 : table.Append("."c).Append(Ident(sql, i, True))
        End While
        bulkCols = New List(Of String)
        While i < sql.Length AndAlso Char.IsWhiteSpace(sql(i)) : i += 1 : End While
        If i < sql.Length AndAlso sql(i) = "("c Then
            i += 1
            Do
                While Char.IsWhiteSpace(sql(i)) : i += 1 : End While
                bulkCols.Add(Ident(sql, i, False))
                Dim depth = 0
                While depth > 0 OrElse (sql(i) <> ","c AndAlso sql(i) <> ")"c)
                    If sql(i) = "("c Then depth += 1 Else If sql(i) = ")"c Then depth -= 1
                    i += 1
                End While
                i += 1
            Loop Until sql(i - 1) = ")"c
        End If
        ' Anything after the column list is never read, such as a WITH clause naming TABLOCK,
        ' CHECK_CONSTRAINTS or FIRE_TRIGGERS, and the declared column types are skipped. SQL
        ' Server honours those options.
        bulkTable = table.ToString()
    End Sub

    ''' <summary>BULK LOAD: COLMETADATA, ROWs and DONE for the table named by the preceding insert bulk.</summary>
    Private Sub Bulk(m As Byte(), w As TdsWriter)
        Try
            If bulkTable Is Nothing Then Throw New SqlServerException(4804, "While reading current row from host, a premature end-of-message was encountered--an incoming data stream was interrupted when the server expected to see more data.")
            Dim r As New TdsReader(m), types As New List(Of TdsType), names As New List(Of String), rows As New List(Of Object())
            Do While r.Left > 0
                Select Case r.U8()
                    Case &H81
                        Dim n = r.U16()
                        For c = 1 To If(n = &HFFFF, 0, n)
                            r.I32() : r.U16()
                            Dim t = TdsType.Read(r)
                            If t.Code = &H22 OrElse t.Code = &H23 OrElse t.Code = &H63 Then r.Str(r.U16())
                            types.Add(t) : names.Add(r.BVarChar())
                        Next
                    Case &HD1 : rows.Add(types.Select(Function(t) t.ReadValue(r, True)).ToArray())
                    Case Else : Exit Do
                End Select
            Loop
            Dim cols = If(bulkCols.Count = names.Count, bulkCols, names)
            Dim was = session.InTransaction
            Dim count = session.BulkInsert(bulkTable, cols, rows)
            TransactionChange(w, was, False)
            w.Done(DONE, &H10, 0, count)
        Catch ex As Exception
            WriteError(w, ex) : w.Done(DONE, 2, 0, 0)
        Finally
            bulkTable = Nothing
        End Try
    End Sub

    Private Sub Rpc(m As Byte(), w As TdsWriter)
        Dim r As New TdsReader(m)
        r.SkipHeaders()
        Do
            Dim nl = r.U16(), name As String = Nothing, procId = 0
            If nl = &HFFFF Then procId = r.U16() Else name = r.Str(nl)
            ' The RPC option flags, such as WithRecompile and NoMetaData, are read and ignored
            ' here, unlike SQL Server.
            r.U16()
            Dim ps As New List(Of SqlParam)
            While r.Left > 0 AndAlso r.Buf(r.Pos) < &HFE
                Dim p As New SqlParam With {.Name = r.BVarChar()}
                ' The parameter status flags are read and dropped, so output parameters get no
                ' RETURNVALUE token back. SQL Server returns one for each output parameter.
                r.U8()
                Dim t = TdsType.Read(r)
                p.SqlType = t.SqlName : p.Value = t.ReadValue(r, False)
                ps.Add(p)
            End While
            Dim more = r.Left > 0
            If more Then r.U8()
            Dim bare = If(name, "").Split("."c).Last().Trim("["c, "]"c).ToLowerInvariant()
            If procId = 10 OrElse bare = "sp_executesql" Then
                Dim sql = CStr(ps(0).Value), args = ps.Skip(2).ToList()
                Execute(w, True, more, Function() session.ExecuteBatch(sql, args))
            ElseIf bare = "sp_reset_connection" Then
                If session.InTransaction Then session.RollbackTransaction()
                Execute(w, True, more, Function() New List(Of StatementResult))
            ElseIf name Is Nothing Then
                Execute(w, True, more, Function()
                                           Throw New SqlServerException(2812, $"Could not find stored procedure with id {procId}.")
                                       End Function)
            Else
                Execute(w, True, more, Function() session.ExecuteProcedure(name, ps))
            End If
            If Not more Then Exit Do
        Loop
    End Sub

    ''' <summary>Transaction manager request: begin (with isolation level), commit, rollback.</summary>
    Private Sub TransactionManager(m As Byte(), w As TdsWriter)
        Dim r As New TdsReader(m)
        r.SkipHeaders()
        Try
            ' Only begin, commit and rollback requests are handled, and any other request type
            ' gets a plain DONE with no error. The begin-new-transaction flag of commit and
            ' rollback and the transaction name of begin are ignored, unlike SQL Server.
            Select Case r.U16()
                Case 5
                    session.BeginTransaction(r.U8())
                    tranId = Threading.Interlocked.Increment(tranCounter)
                    w.EnvBin(8, BitConverter.GetBytes(tranId), {})
                Case 7
                    session.CommitTransaction()
                    w.EnvBin(9, {}, BitConverter.GetBytes(tranId))
                Case 8
                    If session.InTransaction Then session.RollbackTransaction()
                    w.EnvBin(10, {}, BitConverter.GetBytes(tranId))
            End Select
            w.Done(DONE, 0, 0, 0)
        Catch ex As Exception
            WriteError(w, ex) : w.Done(DONE, 2, 0, 0)
        End Try
    End Sub
End Class
