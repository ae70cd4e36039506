' SQL Server stand-in: the contract between the TDS protocol layer (Tds*.vb) and the engine that
' runs T-SQL on PostgreSQL (Engine*.vb). The protocol layer owns sockets and tokens; the engine
' owns sessions, SQL translation, the catalog and PostgreSQL.
' Engine.Configure(args As String()) is called once by Program.Main before listening

''' <summary>A column of a result set, described with its T-SQL type.</summary>
Public Class ResultColumn
    Public Name As String
    ''' <summary>T-SQL type name in lower case: int, smallint, tinyint, bigint, bit, nvarchar, varchar,
    ''' datetime, smalldatetime, decimal, money, real, float, varbinary.</summary>
    Public SqlType As String
    ''' <summary>Characters for nvarchar/varchar (-1 for max), bytes for varbinary.</summary>
    Public Length As Integer
    Public Precision As Byte
    Public Scale As Byte
    Public Nullable As Boolean = True
End Class

''' <summary>One result of a statement: rows (Columns not Nothing) and/or a row count.</summary>
Public Class StatementResult
    ''' <summary>Nothing when the statement returns no rows (INSERT, DDL ...).</summary>
    Public Columns As List(Of ResultColumn)
    ''' <summary>Values are .NET values (Integer, Short, Byte, Long, Boolean, String, DateTime,
    ''' Decimal, Single, Double, Byte()) or DBNull.Value.</summary>
    Public Rows As New List(Of Object())
    ''' <summary>Rows affected or returned; -1 when there is no count to report.</summary>
    Public RowCount As Long = -1
    ''' <summary>Set for the result of a procedure call: its RETURN value.</summary>
    Public ReturnStatus As Integer? = Nothing
End Class

''' <summary>A parameter from RPC (sp_executesql or a procedure called by name).</summary>
Public Class SqlParam
    ''' <summary>With its "@".</summary>
    Public Name As String
    Public SqlType As String
    Public Value As Object
End Class

''' <summary>An error that goes back to the client as an ERROR token.</summary>
Public Class SqlServerException
    Inherits Exception
    Public Number As Integer
    Public State As Byte = 1
    Public Severity As Byte = 16
    Public Sub New(number As Integer, message As String, Optional severity As Byte = 16)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
    End Sub
End Class

''' <summary>The engine side of one client connection. The protocol layer creates one per LOGIN7
''' through Engine.Login(login, password, database, hostName, programName) As ISession, which
''' throws SqlServerException 18456 or 4060; it calls a session from that connection's thread only.
''' SqlBulkCopy's metadata batch (select @@trancount; SET FMTONLY ON select * from [T] ...;
''' exec ..sp_tablecollations_100 ...) is an ordinary batch for ExecuteBatch.</summary>
Public Interface ISession
    ReadOnly Property Spid As Integer
    ''' <summary>The current database (ENVCHANGE database).</summary>
    ReadOnly Property Database As String
    ''' <summary>Runs a SQL batch (with sp_executesql's parameters when params is not empty).
    ''' Results are returned in order; an error throws SqlServerException after rolling back what
    ''' SQL Server would roll back.</summary>
    Function ExecuteBatch(sql As String, params As IList(Of SqlParam)) As List(Of StatementResult)
    ''' <summary>Runs a stored procedure called by name through RPC.</summary>
    Function ExecuteProcedure(name As String, params As IList(Of SqlParam)) As List(Of StatementResult)
    ''' <summary>isolation: TDS transaction manager level (1 read uncommitted, 2 read committed,
    ''' 3 repeatable read, 4 serializable, 5 snapshot; 0 unchanged).</summary>
    Sub BeginTransaction(isolation As Integer)
    Sub CommitTransaction()
    Sub RollbackTransaction()
    ReadOnly Property InTransaction As Boolean
    Function BulkInsert(table As String, columns As IList(Of String), rows As IList(Of Object())) As Long
    Sub Close()
End Interface

' Engine notes: Engine.Configure reads --pg "<Npgsql connection string>" (or SQLSTUB_PG;
' default Host=127.0.0.1;Username=sqlstub;Password=sqlstub;Database=sqlstub, created when missing),
' --login name:password, repeatable (or SQLSTUB_LOGINS=name:pw,...; default sa:sa) and --data <data.sql>
' (or SQLSTUB_DATA; else data.sql found beside the program or in a parent folder).
' A procedure's results (RPC or EXEC in a batch) end with a StatementResult whose ReturnStatus is set
' (Columns Nothing, RowCount -1). InTransaction turns False by itself when a statement fails with 1205
' (deadlock) or 3960 (snapshot conflict): the transaction was rolled back. Database changes after USE.
