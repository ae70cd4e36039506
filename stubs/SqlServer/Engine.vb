' Stand-in for SQL Server's engine: logins, databases, the catalog, sessions and transactions,
' running the program's T-SQL on PostgreSQL through Npgsql. Each database is a PostgreSQL schema.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

Public Module Engine
    Friend PgConnString As String
    Friend ReadOnly Logins As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Friend ReadOnly Sessions As New ConcurrentDictionary(Of Integer, Session)
    Private ReadOnly Domains As New ConcurrentDictionary(Of Integer, Boolean)
    Friend SpidSeq As Integer = 50
    Friend Const Collation As String = "SQL_Latin1_General_CP1_CI_AS"

    ''' <summary>--pg "Npgsql connection string" (or SQLSTUB_PG), --login name:password, repeatable (or
    ''' SQLSTUB_LOGINS=name:pw,name:pw; default sa:sa), --data path of data.sql (or SQLSTUB_DATA).</summary>
    Public Sub Configure(args As String())
        Dim pg = Environment.GetEnvironmentVariable("SQLSTUB_PG"), dataFile = Environment.GetEnvironmentVariable("SQLSTUB_DATA")
        Dim lg As New List(Of String)(If(Environment.GetEnvironmentVariable("SQLSTUB_LOGINS"), "").Split(","c, StringSplitOptions.RemoveEmptyEntries))
        For i = 0 To args.Length - 1
            Dim a = args(i), v = If(i + 1 < args.Length, args(i + 1), "")
            If a.StartsWith("--") AndAlso a.Contains("="c) Then v = a.Substring(a.IndexOf("="c) + 1) : a = a.Substring(0, a.IndexOf("="c))
            Select Case a.ToLowerInvariant()
                Case "--pg" : pg = v
                Case "--login" : lg.Add(v)
                Case "--data" : dataFile = v
            End Select
        Next
        If lg.Count = 0 Then lg.Add("sa:sa")
        For Each l In lg
            If l.IndexOf(":"c) > 0 Then Logins(l.Substring(0, l.IndexOf(":"c))) = l.Substring(l.IndexOf(":"c) + 1)
        Next
        Dim b As New NpgsqlConnectionStringBuilder(If(String.IsNullOrEmpty(pg), "Host=127.0.0.1;Port=5432;Username=sqlstub;Password=sqlstub;Database=sqlstub", pg))
        b.CommandTimeout = 0 : b.IncludeErrorDetail = True
        If TimeZoneInfo.Local.Id.Contains("/"c) OrElse TimeZoneInfo.Local.Id = "UTC" Then b.Timezone = TimeZoneInfo.Local.Id
        PgConnString = b.ConnectionString
        Dim hasData As Boolean
        Try
            hasData = Setup()
        Catch ex As PostgresException When ex.SqlState = "3D000"
            Dim m As New NpgsqlConnectionStringBuilder(PgConnString) With {.Database = "postgres"}
            Using c As New NpgsqlConnection(m.ConnectionString)
                c.Open()
                PgExec(c, "CREATE DATABASE """ & b.Database & """")
            End Using
            hasData = Setup()
        End Try
        If Not hasData Then RunScript(dataFile)
    End Sub

    Private Function Setup() As Boolean
        Using c As New NpgsqlConnection(PgConnString)
            c.Open()
            If CBool(New NpgsqlCommand("SELECT to_regclass('sys.dbs') IS NULL", c).ExecuteScalar()) Then PgExec(c, Bootstrap()) : c.ReloadTypes()
            Return CLng(New NpgsqlCommand("SELECT count(*) FROM sys.dbs WHERE lname = 'data'", c).ExecuteScalar()) > 0
        End Using
    End Function

    Friend Sub PgExec(c As NpgsqlConnection, sql As String)
        Using cmd As New NpgsqlCommand(sql, c)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs data.sql (batches separated by GO lines): the outside databases data and distribution.</summary>
    Private Sub RunScript(file As String)
        If String.IsNullOrEmpty(file) Then
            Dim d = New DirectoryInfo(AppContext.BaseDirectory)
            While d IsNot Nothing AndAlso Not IO.File.Exists(Path.Combine(d.FullName, "data.sql"))
                d = d.Parent
            End While
            If d Is Nothing Then Console.Error.WriteLine("data.sql not found: databases data and distribution not created") : Return
            file = Path.Combine(d.FullName, "data.sql")
        End If
        Dim s As New Session("sa", "", "setup")
        s.Open("master")
        Try
            For Each bt In Regex.Split(IO.File.ReadAllText(file), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                If bt.Trim() <> "" Then s.ExecuteBatch(bt, Nothing)
            Next
        Finally
            s.Close()
        End Try
    End Sub

    Public Function Login(user As String, password As String, database As String, hostName As String, programName As String) As ISession
        Dim pw As String = Nothing
        If user Is Nothing OrElse Not Logins.TryGetValue(user, pw) OrElse pw <> password Then
            Throw New SqlServerException(18456, "Login failed for user '" & user & "'.", 14)
        End If
        Dim s As New Session(user, hostName, programName)
        Try
            s.Open(If(String.IsNullOrEmpty(database), "master", database))
        Catch ex As SqlServerException
            s.Close()
            Throw New SqlServerException(4060, "Cannot open database """ & database & """ requested by the login. The login failed.", 11)
        End Try
        Return s
    End Function

    ''' <summary>A CHECK domain tsql.vc_n over citext: case-insensitive text of at most n characters.</summary>
    Friend Sub EnsureDomain(n As Integer)
        If Domains.ContainsKey(n) Then Return
        Using c As New NpgsqlConnection(PgConnString)
            c.Open()
            PgExec(c, "DO $$BEGIN CREATE DOMAIN tsql.vc_" & n & " AS tsql.citext CHECK (length(VALUE) <= " & n & "); " &
                   "EXCEPTION WHEN duplicate_object OR unique_violation THEN NULL; END$$")
        End Using
        Domains(n) = True
    End Sub

    ''' <summary>A value as PostgreSQL input text (copy: COPY text format for booleans and bytea).</summary>
    Friend Function TextOf(v As Object, copy As Boolean) As String
        If TypeOf v Is String Then Return CStr(v)
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fffffff", CultureInfo.InvariantCulture)
        If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).ToString("yyyy-MM-dd HH:mm:ss.fffffffzzz", CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), If(copy, "t", "1"), If(copy, "f", "0"))
        If TypeOf v Is Byte() Then Return "\x" & Convert.ToHexString(CType(v, Byte()))
        If TypeOf v Is Double OrElse TypeOf v Is Single Then Return CType(v, IFormattable).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is IFormattable Then Return CType(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Return v.ToString()
    End Function

    Private Function Bootstrap() As String
        ' The catalog built here reports fixed values where SQL Server reports real ones. Every
        ' database and character column gets SQL_Latin1_General_CP1_CI_AS. sys.objects gives
        ' schema_id 1, principal_id NULL and parent_object_id 0 for every object, and sys.columns
        ' gives is_identity false. schema_name knows only dbo (id 1). getdate keeps whole
        ' milliseconds, whereas SQL Server's datetime rounds to .000, .003 or .007 seconds.
        Dim sb As New StringBuilder(
"CREATE SCHEMA tsql; CREATE SCHEMA sys; CREATE SCHEMA master;
CREATE EXTENSION IF NOT EXISTS citext SCHEMA tsql;
CREATE DOMAIN tsql.tinyint AS smallint CHECK (VALUE BETWEEN 0 AND 255);
CREATE TABLE sys.dbs(lname text PRIMARY KEY, name tsql.citext, snap boolean DEFAULT false, rcsi boolean DEFAULT false, id serial);
INSERT INTO sys.dbs(lname, name) VALUES ('master', 'master');
CREATE TABLE sys.objs(object_id serial PRIMARY KEY, db text, lname text, name tsql.citext, type text, parent text, params text, body text,
  created timestamp(3) DEFAULT localtimestamp, UNIQUE (db, lname));
CREATE TABLE sys.cols(object_id int REFERENCES sys.objs ON DELETE CASCADE, column_id int, lname text, name tsql.citext, type text,
  max_length int, ""precision"" int, scale int, is_nullable boolean, PRIMARY KEY (object_id, lname));
CREATE TABLE sys.types(name tsql.citext, system_type_id int, user_type_id int, max_length int, ""precision"" int, scale int);
INSERT INTO sys.types VALUES ('image',34,34,16,0,0),('text',35,35,16,0,0),('uniqueidentifier',36,36,16,0,0),('date',40,40,3,10,0),
  ('time',41,41,5,16,7),('datetime2',42,42,8,27,7),('tinyint',48,48,1,3,0),('smallint',52,52,2,5,0),('int',56,56,4,10,0),
  ('smalldatetime',58,58,4,16,0),('real',59,59,4,24,0),('money',60,60,8,19,4),('datetime',61,61,8,23,3),('float',62,62,8,53,0),
  ('ntext',99,99,16,0,0),('bit',104,104,1,1,0),('decimal',106,106,17,38,38),('numeric',108,108,17,38,38),('smallmoney',122,122,4,10,4),
  ('bigint',127,127,8,19,0),('varbinary',165,165,8000,0,0),('varchar',167,167,8000,0,0),('binary',173,173,8000,0,0),
  ('char',175,175,8000,0,0),('nvarchar',231,231,8000,0,0),('nchar',239,239,8000,0,0),('xml',241,241,-1,0,0);
CREATE VIEW sys.databases AS SELECT name, id AS database_id, 'SQL_Latin1_General_CP1_CI_AS'::tsql.citext AS collation_name,
  CASE WHEN snap THEN 1 ELSE 0 END AS snapshot_isolation_state, (CASE WHEN snap THEN 'ON' ELSE 'OFF' END)::tsql.citext AS snapshot_isolation_state_desc,
  rcsi AS is_read_committed_snapshot_on, 'ONLINE'::tsql.citext AS state_desc FROM sys.dbs;
CREATE VIEW sys.objects AS SELECT name, object_id, NULL::int AS principal_id, 1 AS schema_id, 0 AS parent_object_id, type::tsql.citext AS type,
  created AS create_date, created AS modify_date FROM sys.objs WHERE db = current_schema();
CREATE VIEW sys.tables AS SELECT * FROM sys.objects WHERE type = 'U';
CREATE VIEW sys.views AS SELECT * FROM sys.objects WHERE type = 'V';
CREATE VIEW sys.procedures AS SELECT * FROM sys.objects WHERE type = 'P';
CREATE VIEW sys.columns AS SELECT c.object_id, c.name, c.column_id, t.system_type_id, t.user_type_id, c.max_length, c.""precision"", c.scale,
  CASE WHEN t.system_type_id IN (35,99,167,175,231,239) THEN 'SQL_Latin1_General_CP1_CI_AS'::tsql.citext END AS collation_name, c.is_nullable,
  false AS is_identity FROM sys.cols c JOIN sys.objs o ON o.object_id = c.object_id JOIN sys.types t ON t.name = c.type WHERE o.db = current_schema();
CREATE FUNCTION tsql.getdate() RETURNS timestamp(3) LANGUAGE sql STABLE AS 'SELECT statement_timestamp()::timestamp(3)';
CREATE FUNCTION tsql.year(timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS 'SELECT extract(year FROM $1)::int';
CREATE FUNCTION tsql.object_name(int) RETURNS tsql.citext LANGUAGE sql STABLE AS 'SELECT name FROM sys.objs WHERE object_id = $1';
CREATE FUNCTION tsql.schema_name(int DEFAULT 1) RETURNS tsql.citext LANGUAGE sql IMMUTABLE AS 'SELECT CASE $1 WHEN 1 THEN ''dbo''::tsql.citext END';
CREATE FUNCTION tsql.databasepropertyex(text, text) RETURNS tsql.citext LANGUAGE sql STABLE AS
  'SELECT (CASE lower($2) WHEN ''collation'' THEN ''SQL_Latin1_General_CP1_CI_AS'' WHEN ''status'' THEN ''ONLINE'' END)::tsql.citext FROM sys.dbs WHERE lname = lower($1)';
")
        ' + concatenates text and adds numbers (int + varchar converts the varchar); text/int comparisons
        ' convert the text; bit compares with int.
        Dim ops As New List(Of String()) From {
            New String() {"+", "text", "text", "$1 || $2", "text"}, New String() {"+", "integer", "text", "$1 + $2::integer", "integer"},
            New String() {"+", "text", "integer", "$1::integer + $2", "integer"}}
        For Each o In {"=", "<>", "<", ">", "<=", ">="}
            ops.Add({o, "text", "integer", "$1::integer " & o & " $2", "boolean"})
            ops.Add({o, "integer", "text", "$1 " & o & " $2::integer", "boolean"})
        Next
        For Each o In {"=", "<>"}
            ops.Add({o, "boolean", "integer", "$1 " & o & " ($2 <> 0)", "boolean"})
            ops.Add({o, "integer", "boolean", "($1 <> 0) " & o & " $2", "boolean"})
        Next
        For i = 0 To ops.Count - 1
            Dim o = ops(i)
            sb.AppendLine($"CREATE FUNCTION tsql.op_{i}({o(1)}, {o(2)}) RETURNS {o(4)} LANGUAGE sql IMMUTABLE AS 'SELECT {o(3)}';")
            sb.AppendLine($"CREATE OPERATOR tsql.{o(0)} (LEFTARG = {o(1)}, RIGHTARG = {o(2)}, FUNCTION = tsql.op_{i});")
        Next
        Return sb.ToString()
    End Function
End Module

''' <summary>One client connection: its own PostgreSQL connection, current database and transaction.</summary>
Public Class Session
    Implements ISession
    Friend Conn As NpgsqlConnection
    Private PTx As NpgsqlTransaction
    Private userTx, noCount, fmtOnly, snapPending As Boolean
    Private iso As Integer = 2
    Private retVal As Integer?
    Private _spid As Integer
    Private _db As String, dbl As String
    Friend LoginName, Host, Prog As String, Command As String = "AWAITING COMMAND", LastBatch As DateTime = DateTime.Now
    Friend LastCount As Long

    Sub New(login As String, host As String, prog As String)
        LoginName = login : Me.Host = host : Me.Prog = prog
        _spid = Threading.Interlocked.Increment(SpidSeq)
    End Sub

    Friend Sub Open(db As String)
        Conn = New NpgsqlConnection(PgConnString)
        Conn.Open()
        UseDb(db)
        Sessions(_spid) = Me
    End Sub

    Public ReadOnly Property Spid As Integer Implements ISession.Spid
        Get
            Return _spid
        End Get
    End Property
    Public ReadOnly Property Database As String Implements ISession.Database
        Get
            Return _db
        End Get
    End Property
    Public ReadOnly Property InTransaction As Boolean Implements ISession.InTransaction
        Get
            Return userTx
        End Get
    End Property

    Private Sub UseDb(name As String)
        Dim r = Row1("SELECT name::text, lname FROM sys.dbs WHERE lname = $1", name.ToLowerInvariant())
        If r Is Nothing Then Throw New SqlServerException(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
        _db = CStr(r(0)) : dbl = CStr(r(1))
        SetPath()
    End Sub

    Private Sub SetPath()
        NonQ("SET search_path = " & Q(dbl) & ", tsql")
    End Sub

#Region "PostgreSQL helpers"
    Private Function PCmd(sql As String, vals As Object()) As NpgsqlCommand
        Dim c As New NpgsqlCommand(sql, Conn, PTx)
        For Each v In vals
            c.Parameters.Add(New NpgsqlParameter With {.Value = If(v, DBNull.Value)})
        Next
        Return c
    End Function
    Friend Function NonQ(sql As String, ParamArray vals() As Object) As Integer
        Using c = PCmd(sql, vals)
            Return c.ExecuteNonQuery()
        End Using
    End Function
    Friend Function PgRows(sql As String, ParamArray vals() As Object) As List(Of Object())
        Dim l As New List(Of Object())
        Using c = PCmd(sql, vals), r = c.ExecuteReader()
            While r.Read()
                Dim v(r.FieldCount - 1) As Object
                r.GetValues(v) : l.Add(v)
            End While
        End Using
        Return l
    End Function
    Friend Function Row1(sql As String, ParamArray vals() As Object) As Object()
        Return PgRows(sql, vals).FirstOrDefault()
    End Function

    ''' <summary>Runs f as one statement: in the user's transaction under a savepoint (an error undoes only
    ''' the statement, as SQL Server does), else in a transaction of its own.</summary>
    Private Function Guard(Of T)(f As Func(Of T), x As Tx) As T
        Dim own = PTx Is Nothing
        ' A statement outside a user transaction always runs under PostgreSQL read committed. The
        ' level kept in iso by SET TRANSACTION ISOLATION LEVEL therefore reaches only transactions
        ' opened by BeginTransaction, whereas SQL Server applies the session's level to every
        ' statement.
        If own Then PTx = Conn.BeginTransaction(IsolationLevel.ReadCommitted) Else NonQ("SAVEPOINT s")
        Try
            Dim r = f()
            If own Then PTx.Commit() : PTx = Nothing Else NonQ("RELEASE SAVEPOINT s")
            Return r
        Catch ex As Exception
            Dim pe = TryCast(ex, PostgresException)
            If own OrElse (pe IsNot Nothing AndAlso (pe.SqlState = "40P01" OrElse pe.SqlState = "40001")) Then
                Try : PTx.Rollback() : Catch : End Try
                PTx = Nothing : userTx = False
                SetPath()
            Else
                Try : NonQ("ROLLBACK TO SAVEPOINT s") : NonQ("RELEASE SAVEPOINT s") : Catch : End Try
            End If
            If pe IsNot Nothing Then Throw MapErr(pe, x)
            Throw
        End Try
    End Function
#End Region

#Region "ISession"
    Public Function ExecuteBatch(sql As String, params As IList(Of SqlParam)) As List(Of StatementResult) Implements ISession.ExecuteBatch
        Return Entry(Function() Batch(sql, Lex(sql), 0, -1, ToDict(params), True))
    End Function

    Public Function ExecuteProcedure(name As String, params As IList(Of SqlParam)) As List(Of StatementResult) Implements ISession.ExecuteProcedure
        Dim parts As New List(Of String), st As Boolean, t = Lex(name)
        ReadChain(t, 0, t.Count, parts, st)
        Return Entry(Function() ExecProc(parts.Last(), ToDict(params), New List(Of Object)))
    End Function

    Private Function Entry(f As Func(Of List(Of StatementResult))) As List(Of StatementResult)
        LastBatch = DateTime.Now : Command = "EXECUTE"
        Try
            Return f()
        Catch ex As SqlServerException
            Throw
        Catch ex As Exception
            Throw New SqlServerException(50000, ex.Message)
        Finally
            Command = "AWAITING COMMAND"
        End Try
    End Function

    Private Shared Function ToDict(params As IList(Of SqlParam)) As Dictionary(Of String, Object)
        Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        If params IsNot Nothing Then
            For Each p In params
                d(If(p.Name.StartsWith("@"), p.Name, "@" & p.Name)) = p.Value
            Next
        End If
        Return d
    End Function

    Public Sub BeginTransaction(isolation As Integer) Implements ISession.BeginTransaction
        If userTx Then Return
        Dim lv = If(isolation = 0, iso, isolation)
        ' Read uncommitted (1) runs as read committed, so dirty reads never happen as they can in
        ' SQL Server. Repeatable read (3) and snapshot (5) both become PostgreSQL repeatable read,
        ' which reads from a snapshot instead of holding shared locks as SQL Server's repeatable
        ' read does. Serialization failures under either level come back as 3960, not as lock
        ' waits.
        PTx = Conn.BeginTransaction(If(lv = 4, IsolationLevel.Serializable, If(lv >= 3, IsolationLevel.RepeatableRead, IsolationLevel.ReadCommitted)))
        userTx = True : snapPending = (lv = 5)
    End Sub

    Public Sub CommitTransaction() Implements ISession.CommitTransaction
        If Not userTx Then Throw New SqlServerException(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        Try
            PTx.Commit()
        Catch ex As PostgresException
            Throw MapErr(ex, Nothing)
        Finally
            PTx = Nothing : userTx = False
        End Try
    End Sub

    Public Sub RollbackTransaction() Implements ISession.RollbackTransaction
        If Not userTx Then Throw New SqlServerException(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        Try
            PTx.Rollback()
        Finally
            PTx = Nothing : userTx = False
            SetPath()
        End Try
    End Sub

    Public Function BulkInsert(table As String, columns As IList(Of String), rows As IList(Of Object())) As Long Implements ISession.BulkInsert
        Dim t = Lex(table), parts As New List(Of String), st As Boolean
        ReadChain(t, 0, t.Count, parts, st)
        Dim c = Canon(parts), sch = If(c.Count > 1, c(0).ToLowerInvariant(), dbl), nm = c.Last()
        Dim x As New Tx(t, Me, Nothing) With {.Target = nm}
        x.Objs(nm.ToLowerInvariant()) = nm
        Dim res = Entry(Function()
                            If ObjOf(sch, nm, "U") Is Nothing Then Throw New SqlServerException(208, "Invalid object name '" & table.Replace("[", "").Replace("]", "") & "'.")
                            Return New List(Of StatementResult) From {Guard(Function() CopyRows(sch, nm, columns, rows), x)}
                        End Function)
        Return res(0).RowCount
    End Function

    Private Function CopyRows(sch As String, nm As String, columns As IList(Of String), rows As IList(Of Object())) As StatementResult
        Using w = Conn.BeginTextImport("COPY " & Q(sch) & "." & Q(nm) & " (" & String.Join(",", columns.Select(Function(n) Q(n))) & ") FROM STDIN")
            For Each r In rows
                w.Write(String.Join(vbTab, r.Select(Function(v) If(v Is Nothing OrElse TypeOf v Is DBNull, "\N",
                    TextOf(v, True).Replace("\", "\\").Replace(vbTab, "\t").Replace(vbLf, "\n").Replace(vbCr, "\r")))) & vbLf)
            Next
        End Using
        LastCount = rows.Count
        Return New StatementResult With {.RowCount = rows.Count}
    End Function

    Public Sub Close() Implements ISession.Close
        Sessions.TryRemove(_spid, Nothing)
        Try
            If PTx IsNot Nothing Then PTx.Rollback()
        Catch
        End Try
        PTx = Nothing : userTx = False
        If Conn IsNot Nothing Then Conn.Dispose()
    End Sub
#End Region

#Region "Statements"
    ''' <summary>Runs the statements of tokens a..b-1 (b = -1: all). Errors that SQL Server ends only the
    ''' statement with let the batch go on and are thrown at its end; others end the batch.</summary>
    Private Function Batch(src As String, t As List(Of Tok), a As Integer, b As Integer, prm As Dictionary(Of String, Object), first As Boolean) As List(Of StatementResult)
        Dim res As New List(Of StatementResult), err As SqlServerException = Nothing
        retVal = Nothing
        For Each r In SplitStmts(t, a, If(b < 0, t.Count, b))
            Try
                If Not Stmt(src, t, r(0), r(1), prm, res, first AndAlso r(0) = a) Then Exit For
            Catch ex As SqlServerException When {2627, 2601, 515, 8152, 547, 220}.Contains(ex.Number)
                If err Is Nothing Then err = ex
            End Try
        Next
        If err IsNot Nothing Then Throw err
        Return res
    End Function

    Private Function Stmt(src As String, t As List(Of Tok), a As Integer, b As Integer, prm As Dictionary(Of String, Object), res As List(Of StatementResult), first As Boolean) As Boolean
        Dim k = t(a), u = k.U, x As New Tx(t, Me, prm) With {.Src = src}
        If u = "SET" Then SetStmt(t, a, b) : Return True
        If fmtOnly AndAlso u <> "SELECT" Then Return True
        If snapPending AndAlso u <> "BEGIN" AndAlso u <> "COMMIT" AndAlso u <> "ROLLBACK" Then
            If Not CBool(Row1("SELECT snap FROM sys.dbs WHERE lname = $1", dbl)(0)) Then
                Throw New SqlServerException(3952, "Snapshot isolation transaction failed accessing database '" & _db & "' because snapshot isolation is not allowed in this database. Use ALTER DATABASE to allow snapshot isolation.")
            End If
            snapPending = False
        End If
        Select Case u
            Case "SELECT", "WITH" : res.Add(Guard(Function() Fetch(x.Tr(a, b), x.Args, x.SelectNames(a, b), x.Names, fmtOnly), x))
            Case "INSERT", "UPDATE", "DELETE" : res.Add(Guard(Function() Dml(x, a, b), x))
            Case "CREATE", "DROP", "ALTER"
                If userTx AndAlso t(a + 1).Iz("DATABASE") Then Throw New SqlServerException(226, u & " DATABASE statement not allowed within multi-statement transaction.")
                res.Add(Guard(Function() Ddl(x, a, b), x))
            Case "USE" : UseDb(t(a + 1).T)
            Case "EXEC", "EXECUTE" : res.AddRange(ExecText(t, a + 1, b, prm))
            Case "RETURN"
                ' Only a numeric literal after RETURN is read, through Val of the joined token
                ' text. RETURN @rc or any other expression yields 0 here, because Val stops at the
                ' first non-numeric character, whereas SQL Server returns the expression's value.
                retVal = If(a + 1 < b, CInt(Val(String.Concat(t.Skip(a + 1).Take(b - a - 1).Select(Function(z) z.T)))), 0)
                Return False
            Case Else
                ' Statements not listed above, among them DECLARE, IF, WHILE, PRINT, BEGIN
                ' TRANSACTION, COMMIT and ROLLBACK, are not run as SQL Server runs them. A first
                ' statement whose token is a name is called as a procedure of that name, and any
                ' other gets error 102.
                If first AndAlso k.IsName Then res.AddRange(ExecText(t, a, b, prm)) Else Throw Syntax(k.T)
        End Select
        Return True
    End Function

    Private Shared Function Syntax(near As String) As SqlServerException
        Return New SqlServerException(102, "Incorrect syntax near '" & near & "'.", 15)
    End Function

    Private Sub SetStmt(t As List(Of Tok), a As Integer, b As Integer)
        Dim isOn = b > a + 2 AndAlso t(b - 1).Iz("ON")
        ' Only NOCOUNT, FMTONLY and TRANSACTION ISOLATION LEVEL take effect. Every other SET, such
        ' as XACT_ABORT, DATEFORMAT, ANSI options or SET @variable, is accepted and ignored, where
        ' SQL Server applies it. An isolation name not matched below falls back to read committed
        ' (2) rather than raising an error as SQL Server does.
        Select Case t(a + 1).U
            Case "NOCOUNT" : noCount = isOn
            Case "FMTONLY" : fmtOnly = isOn
            Case "TRANSACTION"
                Dim lv = String.Join(" ", t.Skip(a + 4).Take(b - a - 4).Select(Function(z) z.U))
                iso = If(lv = "READ UNCOMMITTED", 1, If(lv = "REPEATABLE READ", 3, If(lv = "SERIALIZABLE", 4, If(lv = "SNAPSHOT", 5, 2))))
        End Select
    End Sub

    Private Function Dml(x As Tx, a As Integer, b As Integer) As StatementResult
        Dim sql As String, u = x.T(a).U, i = a + 1
        If u = "INSERT" Then
            If x.T(i).Iz("INTO") Then i += 1
            Dim sb As New StringBuilder("INSERT INTO")
            i = x.Chain(i, b, sb)
            If i < b AndAlso x.T(i).Iz("(") AndAlso Not x.T(i + 1).Iz("SELECT") Then
                sb.Append(" (") : i += 1
                While Not x.T(i).Iz(")")
                    If x.T(i).Iz(",") Then sb.Append(",") : i += 1 Else i = x.Chain(i, b, sb, True)
                End While
                sb.Append(")") : i += 1
            End If
            sql = sb.ToString() & x.Tr(i, b)
        ElseIf u = "DELETE" OrElse u = "TRUNCATE" Then
            If x.T(i).Iz("FROM") OrElse x.T(i).Iz("TABLE") Then i += 1
            Dim sb As New StringBuilder("DELETE FROM"), parts As New List(Of String), st As Boolean
            ReadChain(x.T, i, b, parts, st)
            i = x.Chain(i, b, sb)
            If i < b AndAlso x.T(i).Iz("FROM") Then
                sql = sb.ToString() & " WHERE ctid IN (SELECT " & Q(Canon(parts).Last()) & ".ctid FROM" & x.Tr(i + 1, b) & ")"
            Else
                sql = sb.ToString() & x.Tr(i, b)
            End If
        Else
            sql = x.Tr(a, b)
        End If
        Using c As New NpgsqlCommand(sql, Conn, PTx)
            c.Parameters.AddRange(x.Args.ToArray())
            LastCount = c.ExecuteNonQuery()
        End Using
        Return New StatementResult With {.RowCount = If(noCount, -1, LastCount)}
    End Function

    ''' <summary>Runs a query and describes its columns with T-SQL names and types: names as the select list
    ''' writes them, or for * the catalog's names; types from the catalog when a column is a table's.</summary>
    Friend Function Fetch(sql As String, args As List(Of NpgsqlParameter), names As List(Of String), nameMap As Dictionary(Of String, String), schemaOnly As Boolean) As StatementResult
        Dim rows As New List(Of Object()), cols As IList(Of Npgsql.Schema.NpgsqlDbColumn)
        Using c As New NpgsqlCommand(sql, Conn, PTx)
            c.Parameters.AddRange(args.ToArray())
            Using r = c.ExecuteReader(If(schemaOnly, CommandBehavior.SchemaOnly, CommandBehavior.Default))
                cols = r.GetColumnSchema()
                While r.Read()
                    Dim v(r.FieldCount - 1) As Object
                    r.GetValues(v) : rows.Add(v)
                End While
            End Using
        End Using
        Dim org As New Dictionary(Of String, Object())
        Dim oids = cols.Where(Function(z) z.TableOID > 0).Select(Function(z) z.TableOID.ToString()).Distinct().ToList()
        If oids.Count > 0 Then
            For Each o In PgRows("SELECT r.oid::bigint, a.attnum::int, c.name::text, c.type, c.max_length, c.""precision"", c.scale, c.is_nullable " &
                "FROM pg_class r JOIN pg_namespace n ON n.oid = r.relnamespace JOIN pg_attribute a ON a.attrelid = r.oid " &
                "JOIN sys.objs o ON o.db = n.nspname AND o.lname = r.relname JOIN sys.cols c ON c.object_id = o.object_id AND c.lname = a.attname " &
                "WHERE r.oid IN (" & String.Join(",", oids) & ")")
                org(o(0) & ":" & o(1)) = o
            Next
        End If
        Dim star = names Is Nothing OrElse names.Contains(Nothing) OrElse names.Count <> cols.Count
        Dim res As New StatementResult With {.Columns = New List(Of ResultColumn), .Rows = rows, .RowCount = rows.Count}
        For i = 0 To cols.Count - 1
            Dim col = cols(i), o As Object() = Nothing, rc As New ResultColumn
            org.TryGetValue(col.TableOID & ":" & col.ColumnAttributeNumber, o)
            If Not star Then
                rc.Name = names(i)
            ElseIf o IsNot Nothing Then
                rc.Name = CStr(o(2))
            Else
                rc.Name = If(nameMap IsNot Nothing AndAlso nameMap.ContainsKey(col.ColumnName), nameMap(col.ColumnName), If(col.ColumnName = "?column?", "", col.ColumnName))
            End If
            If o IsNot Nothing Then
                rc.SqlType = CStr(o(3)) : rc.Precision = CByte(o(5)) : rc.Scale = CByte(o(6)) : rc.Nullable = CBool(o(7))
                Dim ml = CInt(o(4))
                Select Case rc.SqlType
                    Case "nvarchar", "nchar" : rc.Length = If(ml < 0, -1, ml \ 2) : rc.SqlType = "nvarchar"
                    Case "varchar", "char", "varbinary", "binary" : rc.Length = ml : rc.SqlType = If(rc.SqlType = "binary", "varbinary", If(rc.SqlType = "char", "varchar", rc.SqlType))
                    Case "text", "ntext", "xml", "uniqueidentifier", "time" : rc.SqlType = "nvarchar" : rc.Length = -1
                    Case "image" : rc.SqlType = "varbinary" : rc.Length = -1
                    ' date and datetime2 columns are described as datetime, and text, ntext, xml,
                    ' uniqueidentifier and time as nvarchar(max), where SQL Server describes each
                    ' column's own type. The values are then converted to the reported type by
                    ' Conv.
                    Case "date", "datetime2" : rc.SqlType = "datetime"
                    Case "smallmoney" : rc.SqlType = "money"
                End Select
            Else
                PgToSql(col, rows, i, rc)
            End If
            For Each row In rows
                row(i) = Conv(row(i), rc.SqlType)
            Next
            res.Columns.Add(rc)
        Next
        Return res
    End Function

    Private Shared Sub PgToSql(col As Npgsql.Schema.NpgsqlDbColumn, rows As List(Of Object()), i As Integer, rc As ResultColumn)
        Select Case col.DataTypeName
            ' A computed bigint or oid value is described as int and converted with
            ' Convert.ToInt32, where SQL Server would describe a bigint expression as bigint.
            Case "integer", "bigint", "oid" : rc.SqlType = "int" : rc.Precision = 10
            Case "smallint" : rc.SqlType = "smallint" : rc.Precision = 5
            Case "boolean" : rc.SqlType = "bit"
            Case "real" : rc.SqlType = "real" : rc.Precision = 24
            Case "double precision" : rc.SqlType = "float" : rc.Precision = 53
            Case "timestamp without time zone", "timestamp with time zone", "date" : rc.SqlType = "datetime" : rc.Precision = 23 : rc.Scale = 3
            Case "bytea" : rc.SqlType = "varbinary" : rc.Length = -1
            Case "numeric"
                rc.SqlType = "decimal" : rc.Precision = CByte(Math.Min(38, col.NumericPrecision.GetValueOrDefault(38)))
                rc.Scale = CByte(If(col.NumericScale.HasValue, col.NumericScale.Value,
                    rows.Select(Function(r) If(TypeOf r(i) Is Decimal, (Decimal.GetBits(CDec(r(i)))(3) >> 16) And 255, 0)).DefaultIfEmpty(0).Max()))
            Case Else
                rc.SqlType = "nvarchar"
                rc.Length = If(col.ColumnSize.GetValueOrDefault() > 0, col.ColumnSize.Value,
                    If(rows.All(Function(r) Not TypeOf r(i) Is String OrElse CStr(r(i)).Length <= 4000), 4000, -1))
        End Select
    End Sub

    Private Shared Function Conv(v As Object, t As String) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        Select Case t
            Case "int" : Return Convert.ToInt32(v)
            Case "smallint" : Return Convert.ToInt16(v)
            Case "tinyint" : Return Convert.ToByte(v)
            Case "bigint" : Return Convert.ToInt64(v)
            Case "bit" : Return Convert.ToBoolean(v)
            Case "decimal", "money" : Return Convert.ToDecimal(v)
            Case "real" : Return Convert.ToSingle(v)
            Case "float" : Return Convert.ToDouble(v)
            Case "datetime", "smalldatetime"
                If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).LocalDateTime
                Return Convert.ToDateTime(v)
            Case "varbinary" : Return v
            Case Else : Return If(TypeOf v Is String, v, TextOf(v, False))
        End Select
    End Function
#End Region

#Region "DDL and catalog"
    Private Function ObjOf(sch As String, name As String, Optional type As String = Nothing) As Object()
        Dim r = Row1("SELECT object_id, type, name::text FROM sys.objs WHERE db = $1 AND lname = $2", sch, name.ToLowerInvariant())
        Return If(r IsNot Nothing AndAlso (type Is Nothing OrElse CStr(r(1)) = type), r, Nothing)
    End Function

    ''' <summary>Reads a name chain at i: schema (database), name as written; returns the index after it.</summary>
    Private Function NameAt(t As List(Of Tok), i As Integer, b As Integer, ByRef sch As String, ByRef nm As String) As Integer
        Dim parts As New List(Of String), st As Boolean
        i = ReadChain(t, i, b, parts, st)
        Dim c = Canon(parts)
        sch = If(c.Count > 1, c(0).ToLowerInvariant(), dbl) : nm = c.Last()
        Return i
    End Function

    ''' <summary>Top-level comma-separated items from i (just after "(") to the matching ")".</summary>
    Private Shared Function Items(t As List(Of Tok), i As Integer, ByRef after As Integer) As List(Of Integer())
        Dim res As New List(Of Integer()), st = i, d = 0
        While i < t.Count
            If t(i).Iz("(") Then d += 1
            If t(i).Iz(")") Then d -= 1
            If d < 0 OrElse (d = 0 AndAlso t(i).Iz(",")) Then
                res.Add({st, i}) : st = i + 1
                If d < 0 Then Exit While
            End If
            i += 1
        End While
        after = i + 1
        Return res
    End Function

    Private Function Ddl(x As Tx, a As Integer, b As Integer) As StatementResult
        Dim t = x.T, u = t(a).U, what = t(a + 1).U, sch As String = Nothing, nm As String = Nothing
        If what = "DATABASE" Then
            nm = t(a + 2).T
            Dim exists = Row1("SELECT 1 FROM sys.dbs WHERE lname = $1", nm.ToLowerInvariant()) IsNot Nothing
            If u = "CREATE" Then
                If exists Then Throw New SqlServerException(1801, "Database '" & nm & "' already exists. Choose a different database name.")
                NonQ("CREATE SCHEMA " & Q(nm))
                NonQ("INSERT INTO sys.dbs(lname, name) VALUES ($1, $2)", nm.ToLowerInvariant(), nm)
            ElseIf u = "ALTER" Then
                If Not exists Then Throw New SqlServerException(5011, "User does not have permission to alter database '" & nm & "', the database does not exist, or the database is not in a state that allows access checks.", 14)
                If t(a + 3).Iz("SET") Then
                    Dim col = If(t(a + 4).Iz("ALLOW_SNAPSHOT_ISOLATION"), "snap", If(t(a + 4).Iz("READ_COMMITTED_SNAPSHOT"), "rcsi", Nothing))
                    ' Only ALLOW_SNAPSHOT_ISOLATION and READ_COMMITTED_SNAPSHOT are recorded. Any
                    ' other ALTER DATABASE SET option, and any ALTER DATABASE without SET,
                    ' succeeds with no effect, whereas SQL Server applies or rejects it.
                    ' READ_COMMITTED_SNAPSHOT is only stored and shown in sys.databases, and it
                    ' does not change how read committed reads here.
                    If col IsNot Nothing Then NonQ("UPDATE sys.dbs SET " & col & " = $1 WHERE lname = $2", t(a + 5).Iz("ON"), nm.ToLowerInvariant())
                End If
            Else
                ' DROP DATABASE reaches this branch and fails with error 102, whereas SQL Server
                ' drops the database.
                Throw Syntax(t(a + 1).T)
            End If
            Return New StatementResult
        End If
        If what = "PROC" Then what = "PROCEDURE"
        Dim i = a + 2
        If u = "DROP" AndAlso t(i).Iz("IF") Then i += 2
        i = NameAt(t, i, b, sch, nm)
        Dim pg = Q(sch) & "." & Q(nm), ob = ObjOf(sch, nm)
        If u = "CREATE" AndAlso ob IsNot Nothing Then Throw New SqlServerException(2714, "There is already an object named '" & nm & "' in the database.")
        x.Target = nm
        Select Case u & " " & what
            Case "CREATE TABLE" : CreateTable(x, i, b, sch, nm, pg)
            Case "CREATE VIEW"
                If Not t(i).Iz("AS") Then Throw Syntax(t(i).T)
                If SplitStmts(t, i + 1, b).Count > 1 Then Throw New SqlServerException(111, "'CREATE VIEW' must be the first statement in a query batch.", 15)
                Dim sql = x.Tr(i + 1, b), r = Fetch(sql, x.Args, x.SelectNames(i + 1, b), x.Names, True)
                For c = 0 To r.Columns.Count - 1
                    If r.Columns(c).Name = "" Then Throw New SqlServerException(4511, "Create View or Function failed because no column name was specified for column " & (c + 1) & ".")
                Next
                NonQ("CREATE VIEW " & pg & " (" & String.Join(",", r.Columns.Select(Function(z) Q(z.Name))) & ") AS " & sql)
                Dim id = AddObj(sch, nm, "V", Nothing, Nothing, Nothing)
                For c = 0 To r.Columns.Count - 1
                    Dim rc = r.Columns(c)
                    AddCol(id, c + 1, rc.Name, New ColType With {.Name = rc.SqlType, .Len = rc.Length, .Prec = rc.Precision, .Scale = rc.Scale}, rc.Nullable)
                Next
            Case "CREATE PROCEDURE"
                Dim j = i
                While j < b AndAlso Not t(j).Iz("AS") : j += 1 : End While
                If j >= b - 1 Then Throw Syntax(t(b - 1).T)
                Dim prms = If(j > i, x.Src.Substring(t(i).P, t(j - 1).E - t(i).P), "")
                CheckBody(x.Src.Substring(t(j + 1).P, t(b - 1).E - t(j + 1).P), prms)
                AddObj(sch, nm, "P", Nothing, prms, x.Src.Substring(t(j + 1).P, t(b - 1).E - t(j + 1).P))
            Case "DROP TABLE", "DROP VIEW", "DROP PROCEDURE"
                Dim ty = If(what = "TABLE", "U", If(what = "VIEW", "V", "P"))
                If ob Is Nothing OrElse CStr(ob(1)) <> ty Then
                    If t(a + 2).Iz("IF") Then Return New StatementResult
                    Throw New SqlServerException(3701, "Cannot drop the " & what.ToLowerInvariant() & " '" & nm & "', because it does not exist or you do not have permission.", 11)
                End If
                If ty <> "P" Then NonQ("DROP " & what & " " & pg)
                If ty = "U" Then NonQ("DROP FUNCTION IF EXISTS tsql.sdt_" & CInt(ob(0)) & "()")
                NonQ("DELETE FROM sys.objs WHERE object_id = $1 OR (db = $2 AND type = 'PK' AND parent = $3)", ob(0), sch, nm.ToLowerInvariant())
            Case "ALTER TABLE"
                If ob Is Nothing OrElse CStr(ob(1)) <> "U" Then Throw New SqlServerException(4902, "Cannot find the object """ & nm & """ because it does not exist or you do not have permissions.")
                AlterTable(x, i, b, CInt(ob(0)), CStr(ob(2)), pg)
            ' ALTER VIEW, ALTER PROCEDURE and any other combination not listed fail with error 102
            ' here, while SQL Server supports altering views and procedures.
            Case Else : Throw Syntax(t(a + 1).T)
        End Select
        Return New StatementResult
    End Function

    ''' <summary>CREATE PROCEDURE binds its queries as SQL Server does: a missing column of an existing table or
    ''' view is error 207; a missing table waits until the procedure runs (deferred name resolution).</summary>
    Private Sub CheckBody(body As String, prms As String)
        Dim p As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), bt = Lex(body), e = bt.Count, a = 0, f = fmtOnly
        For Each k In Lex(prms).Where(Function(z) z.K = "v"c) : p(k.T) = DBNull.Value : Next
        If e > 1 AndAlso bt(0).Iz("BEGIN") AndAlso bt(e - 1).Iz("END") Then a = 1 : e -= 1
        fmtOnly = True
        Try
            Batch(body, bt, a, e, p, False)
        Catch ex As SqlServerException When ex.Number <> 207
        Finally
            fmtOnly = f
        End Try
    End Sub

    Private Function AddObj(sch As String, nm As String, type As String, parent As String, prms As String, body As String) As Integer
        Return CInt(Row1("INSERT INTO sys.objs(db, lname, name, type, parent, params, body) VALUES ($1,$2,$3,$4,$5,$6,$7) RETURNING object_id",
                         sch, nm.ToLowerInvariant(), nm, type, parent, prms, body)(0))
    End Function

    Private Sub AddCol(id As Integer, cid As Integer, name As String, ct As ColType, nullable As Boolean)
        NonQ("INSERT INTO sys.cols VALUES ($1,$2,$3,$4,$5,$6,$7,$8,$9)", id, cid, name.ToLowerInvariant(), name, ct.Name, ct.MaxLength, ct.Prec, ct.Scale, nullable)
    End Sub

    ''' <summary>Column definition at i..e-1: name type [NULL | NOT NULL] [PRIMARY KEY] ...</summary>
    Private Function ColDef(x As Tx, i As Integer, e As Integer, ByRef ct As ColType, ByRef notNull As Boolean, ByRef pk As Boolean) As String
        Dim t = x.T
        i = ReadType(t, i + 1, e, ct, False)
        notNull = False : pk = False
        While i < e
            Dim w = t(i).U
            If w = "NOT" Then
                notNull = True : i += 2
            ElseIf w = "PRIMARY" Then
                pk = True : notNull = True : i += 2
            ElseIf w = "CONSTRAINT" OrElse w = "COLLATE" Then
                i += 2
            Else
                ' Words not handled above are skipped one at a time, so DEFAULT with its value,
                ' IDENTITY, UNIQUE, CHECK and REFERENCES add nothing to the PostgreSQL column.
                ' Inserts get NULL instead of a default or identity value, and those constraints
                ' are not enforced, unlike SQL Server.
                i += 1
            End If
        End While
        Return PgType(ct, False) & If(notNull, " NOT NULL", "")
    End Function

    Private Sub CreateTable(x As Tx, i As Integer, b As Integer, sch As String, nm As String, pg As String)
        Dim t = x.T, defs As New List(Of String), pkCols As New List(Of String), pkName As String = Nothing, after As Integer
        Dim cols As New List(Of Tuple(Of String, ColType, Boolean))
        If Not t(i).Iz("(") Then Throw Syntax(t(i).T)
        Dim its = Items(t, i + 1, after)
        If after > b Then Throw Syntax(t(b - 1).T)
        For Each it In its
            Dim j = it(0), fu = t(j).U
            If fu = "CONSTRAINT" OrElse fu = "PRIMARY" Then
                If fu = "CONSTRAINT" Then pkName = t(j + 1).T : j += 2
                If Not t(j).Iz("PRIMARY") Then Throw Syntax(t(j).T)
                While Not t(j).Iz("(") : j += 1 : End While
                j += 1
                While Not t(j).Iz(")")
                    If t(j).K = "q"c OrElse (t(j).K = "w"c AndAlso t(j).U <> "ASC" AndAlso t(j).U <> "DESC") Then pkCols.Add(t(j).T)
                    j += 1
                End While
                Continue For
            End If
            Dim ct As ColType = Nothing, nn, pk As Boolean
            defs.Add(Q(t(j).T) & " " & ColDef(x, j, it(1), ct, nn, pk))
            If pk Then pkCols.Add(t(j).T)
            cols.Add(Tuple.Create(t(j).T, ct, Not nn))
        Next
        If pkCols.Count > 0 Then
            If pkName Is Nothing Then pkName = "PK__" & nm
            defs.Add("CONSTRAINT " & Q(pkName) & " PRIMARY KEY (" & String.Join(",", pkCols.Select(Function(c) Q(c))) & ")")
        End If
        NonQ("CREATE TABLE " & pg & " (" & String.Join(", ", defs) & ")")
        Dim id = AddObj(sch, nm, "U", Nothing, Nothing, Nothing)
        For c = 0 To cols.Count - 1
            Dim cn = cols(c).Item1, inPk = pkCols.Any(Function(p) p.Equals(cn, StringComparison.OrdinalIgnoreCase))
            AddCol(id, c + 1, cols(c).Item1, cols(c).Item2, cols(c).Item3 AndAlso Not inPk)
        Next
        If pkName IsNot Nothing Then AddObj(sch, pkName, "PK", nm.ToLowerInvariant(), Nothing, Nothing)
        Sdt(id, pg)
    End Sub

    Private Sub AlterTable(x As Tx, i As Integer, b As Integer, id As Integer, tname As String, pg As String)
        Dim t = x.T, op = t(i).U
        If op = "ADD" Then
            If t(i + 1).Iz("COLUMN") Then i += 1
            For Each it In Commas(t, i + 1, b)
                Dim cn = t(it(0)).T, ct As ColType = Nothing, nn, pk As Boolean
                If Row1("SELECT 1 FROM sys.cols WHERE object_id = $1 AND lname = $2", id, cn.ToLowerInvariant()) IsNot Nothing Then
                    Throw New SqlServerException(2705, "Column names in each table must be unique. Column name '" & cn & "' in table '" & tname & "' is specified more than once.")
                End If
                NonQ("ALTER TABLE " & pg & " ADD COLUMN " & Q(cn) & " " & ColDef(x, it(0), it(1), ct, nn, pk))
                AddCol(id, CInt(Row1("SELECT coalesce(max(column_id), 0) + 1 FROM sys.cols WHERE object_id = $1", id)(0)), cn, ct, Not nn)
            Next
        ElseIf op = "ALTER" AndAlso t(i + 1).Iz("COLUMN") Then
            Dim cn = t(i + 2).T, ct As ColType = Nothing, nn, pk As Boolean
            Dim cur = Row1("SELECT name::text FROM sys.cols WHERE object_id = $1 AND lname = $2", id, cn.ToLowerInvariant())
            If cur Is Nothing Then Throw New SqlServerException(4924, "ALTER TABLE ALTER COLUMN failed because column '" & cn & "' does not exist in table '" & tname & "'.")
            Dim def = ColDef(x, i + 2, b, ct, nn, pk), ty = PgType(ct, False)
            NonQ("ALTER TABLE " & pg & " ALTER COLUMN " & Q(cn) & " TYPE " & ty & " USING " & Q(cn) & "::" & ty & ", ALTER COLUMN " & Q(cn) & If(nn, " SET", " DROP") & " NOT NULL")
            NonQ("UPDATE sys.cols SET type = $3, max_length = $4, ""precision"" = $5, scale = $6, is_nullable = $7 WHERE object_id = $1 AND lname = $2",
                 id, cn.ToLowerInvariant(), ct.Name, ct.MaxLength, ct.Prec, ct.Scale, Not nn)
        Else
            Throw Syntax(t(i).T)
        End If
        Sdt(id, pg)
    End Sub

    ''' <summary>smalldatetime keeps minutes: a trigger rounds those columns as SQL Server does.</summary>
    Private Sub Sdt(id As Integer, pg As String)
        Dim sd = PgRows("SELECT lname FROM sys.cols WHERE object_id = $1 AND type = 'smalldatetime'", id)
        NonQ("DROP TRIGGER IF EXISTS sdt ON " & pg)
        If sd.Count = 0 Then Return
        Dim body = String.Concat(sd.Select(Function(r) "NEW." & Q(CStr(r(0))) & " := date_trunc('minute', NEW." & Q(CStr(r(0))) & " + interval '30.001 seconds'); "))
        NonQ("CREATE OR REPLACE FUNCTION tsql.sdt_" & id & "() RETURNS trigger LANGUAGE plpgsql AS $f$BEGIN " & body & "RETURN NEW; END$f$")
        NonQ("CREATE TRIGGER sdt BEFORE INSERT OR UPDATE ON " & pg & " FOR EACH ROW EXECUTE FUNCTION tsql.sdt_" & id & "()")
    End Sub
#End Region

#Region "Procedures"
    Private Function ExecText(t As List(Of Tok), i As Integer, b As Integer, prm As Dictionary(Of String, Object)) As List(Of StatementResult)
        If t(i).K = "v"c AndAlso t(i + 1).Iz("=") Then i += 2
        Dim parts As New List(Of String), st As Boolean
        i = ReadChain(t, i, b, parts, st)
        Dim named As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), pos As New List(Of Object)
        While i < b
            Dim pn As String = Nothing, v As Object = Nothing
            If t(i).K = "v"c AndAlso i + 1 < b AndAlso t(i + 1).Iz("=") Then pn = t(i).T : i += 2
            Dim k = t(i)
            If k.K = "v"c Then
                If prm Is Nothing OrElse Not prm.TryGetValue(k.T, v) Then Throw New SqlServerException(137, "Must declare the scalar variable """ & k.T & """.", 15)
            ElseIf k.Iz("NULL") Then
                v = DBNull.Value
            ElseIf k.Iz("-") Then
                i += 1 : v = "-" & t(i).T
            Else
                v = k.T
            End If
            i += 1
            ' OUTPUT is skipped. The procedure gets the value, but nothing is written back to the
            ' caller's variable or sent to the client, unlike SQL Server's output parameters.
            If i < b AndAlso (t(i).Iz("OUTPUT") OrElse t(i).Iz("OUT")) Then i += 1
            If pn Is Nothing Then pos.Add(v) Else named(pn) = v
            If i < b AndAlso t(i).Iz(",") Then i += 1
        End While
        ' Only the last part of the name is used, so a database or schema qualifier is ignored.
        ' The procedure is looked up in the current database, or in master for sp_ names, whereas
        ' SQL Server looks in the database the name gives.
        Return ExecProc(parts.Last(), named, pos)
    End Function

    Private Function ExecProc(name As String, named As Dictionary(Of String, Object), pos As List(Of Object)) As List(Of StatementResult)
        Dim res As List(Of StatementResult)
        Select Case name.ToLowerInvariant()
            Case "sp_who2" : res = New List(Of StatementResult) From {Who2()}
            Case "sp_tablecollations_100", "sp_tablecollations_90"
                res = New List(Of StatementResult) From {Collations(CStr(If(pos.FirstOrDefault(), named.Values.FirstOrDefault())))}
            Case Else
                Dim row = Row1("SELECT params, body, name::text FROM sys.objs WHERE db = $1 AND lname = $2 AND type = 'P'", dbl, name.ToLowerInvariant())
                If row Is Nothing AndAlso name.StartsWith("sp_", StringComparison.OrdinalIgnoreCase) Then
                    row = Row1("SELECT params, body, name::text FROM sys.objs WHERE db = 'master' AND lname = $1 AND type = 'P'", name.ToLowerInvariant())
                End If
                If row Is Nothing Then Throw New SqlServerException(2812, "Could not find stored procedure '" & name & "'.")
                Dim prm As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), pt = Lex(If(TryCast(row(0), String), "")), n = 0
                For j = 0 To pt.Count - 1
                    If pt(j).K <> "v"c Then Continue For
                    Dim pn = pt(j).T, v As Object = Nothing, k = j + 1
                    While k < pt.Count AndAlso Not pt(k).Iz("=") AndAlso Not pt(k).Iz(",") : k += 1 : End While
                    If named.ContainsKey(pn) Then
                        v = named(pn)
                    ElseIf n < pos.Count Then
                        v = pos(n)
                    ElseIf k < pt.Count AndAlso pt(k).Iz("=") Then
                        v = If(pt(k + 1).Iz("NULL"), DBNull.Value, CObj(pt(k + 1).T))
                    Else
                        Throw New SqlServerException(201, "Procedure or function '" & CStr(row(2)) & "' expects parameter '" & pn & "', which was not supplied.")
                    End If
                    ' Arguments bind as given, with no conversion to the types declared in the
                    ' parameter list, and a default is the text of its token. SQL Server converts
                    ' each argument to its parameter's type.
                    prm(pn) = v : n += 1
                Next
                For Each k In named.Keys
                    If Not prm.ContainsKey(k) Then Throw New SqlServerException(8145, k & " is not a parameter for procedure " & CStr(row(2)) & ".")
                Next
                If pos.Count > n Then Throw New SqlServerException(8144, "Procedure or function " & CStr(row(2)) & " has too many arguments specified.")
                Dim src = CStr(row(1)), bt = Lex(src), e = bt.Count, a = 0
                If e > 1 AndAlso bt(0).Iz("BEGIN") AndAlso bt(e - 1).Iz("END") Then a = 1 : e -= 1
                Dim nc = noCount
                Try
                    res = Batch(src, bt, a, e, prm, False)
                Finally
                    noCount = nc
                End Try
        End Select
        res.Add(New StatementResult With {.ReturnStatus = If(retVal, 0)})
        retVal = Nothing
        Return res
    End Function

    Private Shared Function MkCols(spec As String) As List(Of ResultColumn)
        Return spec.Split(","c).Select(Function(s)
                                           Dim p = s.Split(":"c)
                                           Return New ResultColumn With {.Name = p(0), .SqlType = p(1), .Length = If(p.Length > 2, CInt(p(2)), 0), .Precision = If(p(1) = "int", 10, 0)}
                                       End Function).ToList()
    End Function

    Private Function Who2() As StatementResult
        Dim r As New StatementResult With {.Columns = MkCols("SPID:nvarchar:5,Status:nvarchar:30,Login:nvarchar:128,HostName:nvarchar:128,BlkBy:nvarchar:5," &
            "DBName:nvarchar:128,Command:nvarchar:16,CPUTime:int,DiskIO:int,LastBatch:nvarchar:30,ProgramName:nvarchar:128,SPID:nvarchar:5,REQUESTID:int")}
        For Each s In Sessions.Values.OrderBy(Function(z) z.Spid)
            Dim sp = s.Spid.ToString().PadLeft(5)
            ' BlkBy, CPUTime, DiskIO and REQUESTID are fixed ('  .', 0, 0 and 0), where SQL
            ' Server's sp_who2 reports blocking, usage and request ids. Status is RUNNABLE for the
            ' caller and sleeping for every other session, whatever that session is doing.
            r.Rows.Add(New Object() {sp, If(s Is Me, "RUNNABLE", "sleeping"), s.LoginName, If(s.Host, ""), "  .", s.Database,
                       If(s Is Me, "SELECT INTO", s.Command), 0, 0, s.LastBatch.ToString("MM/dd HH:mm:ss", CultureInfo.InvariantCulture), If(s.Prog, ""), sp, 0})
        Next
        r.RowCount = r.Rows.Count
        Return r
    End Function

    ''' <summary>SqlBulkCopy's sp_tablecollations_100 N'[dbo].[T]': one row per column, in column order.</summary>
    Private Function Collations(arg As String) As StatementResult
        Dim t = Lex(If(arg, "")), parts = t.Where(Function(z) z.K = "q"c OrElse z.K = "w"c).Select(Function(z) z.T).ToList()
        Dim r As New StatementResult With {.Columns = MkCols("colid:int,name:nvarchar:128,tds_collation_100:varbinary:5,collation_name:nvarchar:128")}
        Dim c = Canon(parts)
        Dim ob = If(c.Count = 0, Nothing, ObjOf(If(c.Count > 1, c(0).ToLowerInvariant(), dbl), c.Last()))
        If ob IsNot Nothing Then
            For Each col In PgRows("SELECT column_id, name::text, type FROM sys.cols WHERE object_id = $1 ORDER BY column_id", ob(0))
                Dim ch = {"nvarchar", "varchar", "nchar", "char", "text", "ntext"}.Contains(CStr(col(2)))
                ' Every character column gets the same collation bytes and name, the stub's single
                ' collation, whereas SQL Server reports each column's own collation.
                r.Rows.Add(New Object() {col(0), col(1), If(ch, CObj(New Byte() {9, 4, &HD0, 0, &H34}), DBNull.Value), If(ch, CObj(Collation), DBNull.Value)})
            Next
        End If
        r.RowCount = r.Rows.Count
        Return r
    End Function
#End Region

#Region "Errors"
    ''' <summary>PostgreSQL errors as SQL Server's numbers and words.</summary>
    Private Function MapErr(ex As PostgresException, x As Tx) As SqlServerException
        Dim m = ex.MessageText, q1 = Regex.Match(m, """([^""]*)""").Groups(1).Value
        Dim objName = Function(n As String) If(x IsNot Nothing AndAlso x.Objs.ContainsKey(n), x.Objs(n), n)
        Dim colName = Function(n As String) If(x IsNot Nothing AndAlso x.Names.ContainsKey(n), x.Names(n), n)
        Dim catName = Function(sch As String, n As String)
                          Dim o = If(sch Is Nothing OrElse n Is Nothing, Nothing, ObjOf(sch, n))
                          Return If(o Is Nothing, n, CStr(o(2)))
                      End Function
        Select Case ex.SqlState
            Case "42P01" : Return New SqlServerException(208, "Invalid object name '" & objName(q1) & "'.")
            Case "42703"
                Dim c = Regex.Match(m, "column (?:""?[^"" ]*""?\.)?""?([^"" ]+)""? does not exist").Groups(1).Value
                Return New SqlServerException(207, "Invalid column name '" & colName(c) & "'.")
            Case "42702" : Return New SqlServerException(209, "Ambiguous column name '" & colName(q1) & "'.")
            Case "23505"
                Dim kv = Regex.Match(If(ex.Detail, ""), "\)=\((.*)\) already exists").Groups(1).Value
                Return New SqlServerException(2627, "Violation of PRIMARY KEY constraint '" & catName(ex.SchemaName, ex.ConstraintName) &
                    "'. Cannot insert duplicate key in object 'dbo." & catName(ex.SchemaName, ex.TableName) & "'. The duplicate key value is (" & kv & ").", 14)
            Case "23502"
                Dim o = If(ex.SchemaName Is Nothing, Nothing, ObjOf(ex.SchemaName, ex.TableName)), cn = ex.ColumnName
                If o IsNot Nothing Then cn = CStr(Row1("SELECT name::text FROM sys.cols WHERE object_id = $1 AND lname = $2", o(0), ex.ColumnName)?(0))
                Dim dbn = CStr(Row1("SELECT name::text FROM sys.dbs WHERE lname = $1", If(ex.SchemaName, dbl))?(0))
                Return New SqlServerException(515, "Cannot insert the value NULL into column '" & cn & "', table '" & dbn & ".dbo." &
                    catName(ex.SchemaName, ex.TableName) & "'; column does not allow nulls. " & If(x IsNot Nothing AndAlso x.T.Count > 0 AndAlso x.T(0).Iz("UPDATE"), "UPDATE", "INSERT") & " fails.")
            Case "22001" : Return New SqlServerException(8152, "String or binary data would be truncated.")
            Case "23514"
                If If(ex.ConstraintName, "").StartsWith("tinyint") Then Return New SqlServerException(220, "Arithmetic overflow error for data type tinyint.")
                Return New SqlServerException(8152, "String or binary data would be truncated.")
            Case "22P02"
                Dim mm = Regex.Match(m, "type (.+?): ""(.*)""$")
                Dim ty = mm.Groups(1).Value
                Select Case ty
                    Case "integer" : ty = "int"
                    Case "boolean" : ty = "bit"
                    Case "double precision" : ty = "float"
                    Case "uuid" : ty = "uniqueidentifier"
                End Select
                If ty.StartsWith("timestamp") OrElse ty = "date" Then Return New SqlServerException(241, "Conversion failed when converting date and/or time from character string.")
                Return New SqlServerException(245, "Conversion failed when converting the nvarchar value '" & mm.Groups(2).Value & "' to data type " & ty & ".")
            Case "22007" : Return New SqlServerException(241, "Conversion failed when converting date and/or time from character string.")
            Case "22008" : Return New SqlServerException(242, "The conversion of a nvarchar data type to a datetime data type resulted in an out-of-range value.")
            ' Every numeric overflow names data type int, whatever the target type was, where SQL
            ' Server names the actual type.
            Case "22003" : Return New SqlServerException(8115, "Arithmetic overflow error converting expression to data type int.")
            Case "22012" : Return New SqlServerException(8134, "Divide by zero error encountered.")
            Case "40P01"
                Return New SqlServerException(1205, "Transaction (Process ID " & Spid & ") was deadlocked on lock resources with another process and has been chosen as the deadlock victim. Rerun the transaction.", 13)
            Case "40001"
                Return New SqlServerException(3960, "Snapshot isolation transaction aborted due to update conflict. You cannot use snapshot isolation to access table 'dbo." &
                    If(x?.Target, "") & "' directly or indirectly in database '" & _db & "' to update, delete, or insert the row that has been modified or deleted by another transaction. Retry or change the isolation level for the update and delete statements.")
            Case "42P07" : Return New SqlServerException(2714, "There is already an object named '" & objName(q1) & "' in the database.")
            Case "42701" : Return New SqlServerException(4506, "Column names in each view or function must be unique. Column name '" & colName(q1) & "' in view or function '" & x?.Target & "' is specified more than once.")
            Case "42601" : Return New SqlServerException(102, "Incorrect syntax near '" & q1 & "'.", 15)
            Case "42883"
                Dim f = Regex.Match(m, "function ([\w.]+)\(")
                If f.Success Then Return New SqlServerException(195, "'" & f.Groups(1).Value & "' is not a recognized built-in function name.", 15)
                Return New SqlServerException(402, "The data types are incompatible in the operator (" & m & ").")
            Case "42803" : Return New SqlServerException(8120, "Column '" & objName(q1) & "' is invalid in the select list because it is not contained in either an aggregate function or the GROUP BY clause.")
            ' PostgreSQL errors with no mapping above come back as number 50000 with PostgreSQL's
            ' own message, as do other exceptions caught in Entry. SQL Server uses 50000 for user
            ' RAISERROR messages, not for its engine errors.
            Case Else : Return New SqlServerException(50000, m)
        End Select
    End Function
#End Region
End Class
