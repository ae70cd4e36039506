' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0) and System.Data.OleDb: an Access
' database is a SQLite file at the .mdb path, opened with Mono.Data.Sqlite. Make a school database
' with plain SQLite, declaring columns with Jet type names (OLE DB DATA_TYPE and .NET type given):
'   COUNTER, INTEGER, LONG: 3 Integer      SMALLINT, SHORT: 2 Short      BYTE, TINYINT: 17 Byte
'   TEXT(n), VARCHAR(n): 130 String of n (TEXT alone: 255)      LONGTEXT, MEMO: 130 String, length 0
'   DATETIME: 7 Date, stored as text 'yyyy-MM-dd HH:mm:ss'      YESNO, BIT: 11 Boolean, stored -1/0
'   DOUBLE, FLOAT: 5 Double   SINGLE, REAL: 4 Single   CURRENCY: 6 Decimal   DECIMAL: 131 Decimal
'   OLEOBJECT, BINARY: 128 Byte()
' e.g. CREATE TABLE General_Info (EmisCode TEXT(15), SchoolName TEXT(100), DateCreated DATETIME)
' Tables named MSys* are system tables. The database password is not checked.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbMetaDataCollectionNames
        Public Shared ReadOnly Tables As String = "Tables"
        Public Shared ReadOnly Columns As String = "Columns"
    End Class

    Public Class OleDbConnection
        Inherits ComponentModel.Component
        Friend Db As SqliteConnection
        Private cs As String = ""

        Public Sub New()
        End Sub
        Public Sub New(connectionString As String)
            cs = connectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return cs
            End Get
            Set(value As String)
                If Db IsNot Nothing Then Throw New InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.")
                cs = If(value, "")
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Db Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Sub Open()
            If Db IsNot Nothing Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Db = JetDb.Open(cs)
        End Sub

        Public Sub Close()
            If Db IsNot Nothing Then Db.Dispose()
            Db = Nothing
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            Close()
            MyBase.Dispose(disposing)
        End Sub

        ' Restrictions: catalog, schema, then TABLE_NAME and TABLE_TYPE (Tables) or TABLE_NAME and
        ' COLUMN_NAME (Columns).
        Public Function GetSchema(collectionName As String, restrictionValues As String()) As DataTable
            If Db Is Nothing Then Throw New InvalidOperationException("Invalid operation. The connection is closed.")
            Dim r = Function(i As Integer) If(restrictionValues IsNot Nothing AndAlso i < restrictionValues.Length, restrictionValues(i), Nothing)
            Dim tables = JetDb.Tables(Db), t As DataTable
            Select Case collectionName.ToUpperInvariant()
                Case "TABLES"
                    t = tables
                    If r(2) IsNot Nothing Then t = JetDb.Filter(t, "TABLE_NAME", r(2))
                    If r(3) IsNot Nothing Then t = JetDb.Filter(t, "TABLE_TYPE", r(3))
                Case "COLUMNS"
                    ' The real Columns rowset has more fields, such as COLUMN_DEFAULT and
                    ' NUMERIC_PRECISION; only these eight are filled here.
                    t = New DataTable("Columns")
                    t.Columns.Add("TABLE_CATALOG", GetType(String))
                    t.Columns.Add("TABLE_SCHEMA", GetType(String))
                    t.Columns.Add("TABLE_NAME", GetType(String))
                    t.Columns.Add("COLUMN_NAME", GetType(String))
                    t.Columns.Add("ORDINAL_POSITION", GetType(Long))
                    t.Columns.Add("IS_NULLABLE", GetType(Boolean))
                    t.Columns.Add("DATA_TYPE", GetType(Integer))
                    t.Columns.Add("CHARACTER_MAXIMUM_LENGTH", GetType(Long))
                    For Each tr As DataRow In tables.Rows
                        Dim name = CStr(tr("TABLE_NAME"))
                        If r(2) IsNot Nothing AndAlso r(2) <> name Then Continue For
                        Using k As New SqliteCommand("PRAGMA table_info(""" & name.Replace("""", """""") & """)", Db), c = k.ExecuteReader()
                            While c.Read()
                                If r(3) IsNot Nothing AndAlso r(3) <> c.GetString(1) Then Continue While
                                Dim code As Integer, len As Object = Nothing
                                JetDb.JetType(If(c.IsDBNull(2), "", c.GetString(2)), code, len)
                                t.Rows.Add(Nothing, Nothing, name, c.GetString(1), c.GetInt64(0) + 1, c.GetInt64(3) = 0, code, len)
                            End While
                        End Using
                    Next
                ' The real OleDbConnection also answers collections such as MetaDataCollections,
                ' Indexes and Views; here any name but Tables or Columns throws.
                Case Else
                    Throw New ArgumentException("The requested collection (" & collectionName & ") is not defined.")
            End Select
            t.AcceptChanges()
            Return t
        End Function
    End Class

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Inherits ObjectModel.Collection(Of OleDbParameter)
        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            Add(p)
            Return p
        End Function
    End Class

    Public Class OleDbCommand
        Inherits ComponentModel.Component
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub
        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using k = JetDb.Command(Connection, CommandText, Parameters, "ExecuteNonQuery")
                Return k.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteScalar() As Object
            Dim t = Table("ExecuteScalar")
            Return If(t.Rows.Count = 0 OrElse t.Columns.Count = 0, Nothing, t.Rows(0)(0))
        End Function

        Friend Function Table(what As String) As DataTable
            Using k = JetDb.Command(Connection, CommandText, Parameters, what)
                Return JetDb.Load(k)
            End Using
        End Function
    End Class

    Public Class OleDbDataAdapter
        Inherits ComponentModel.Component
        Public Property SelectCommand As OleDbCommand

        Public Sub New()
        End Sub
        Public Sub New(selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        ' As ADO.NET does: a closed connection is opened for the Fill and closed again; rows are
        ' added to the named table (made if missing), new columns appended by name.
        Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
            Dim c = SelectCommand.Connection, opened = c IsNot Nothing AndAlso c.State = ConnectionState.Closed
            If opened Then c.Open()
            Try
                Dim r = SelectCommand.Table("Fill")
                Dim t = If(dataSet.Tables.Contains(srcTable), dataSet.Tables(srcTable), dataSet.Tables.Add(srcTable))
                For Each col As DataColumn In r.Columns
                    If Not t.Columns.Contains(col.ColumnName) Then t.Columns.Add(col.ColumnName, col.DataType)
                Next
                For Each row As DataRow In r.Rows
                    Dim n = t.NewRow()
                    For Each col As DataColumn In r.Columns
                        n(col.ColumnName) = row(col)
                    Next
                    t.Rows.Add(n)
                    n.AcceptChanges()
                Next
                Return r.Rows.Count
            Finally
                If opened Then c.Close()
            End Try
        End Function
    End Class

    ' Jet's YEAR() for SQLite.
    <SqliteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetYear
        Inherits SqliteFunction
        Public Overrides Function Invoke(args As Object()) As Object
            If args(0) Is Nothing OrElse TypeOf args(0) Is DBNull Then Return DBNull.Value
            Return JetDb.ToDate(args(0)).Year
        End Function
    End Class

    Friend NotInheritable Class JetDb
        Private Const RX As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetYear))
        End Sub

        ' Opens the file named by the Jet connection string's Data Source (backslashes mapped to
        ' '/'), failing as Jet does when it is missing or not a database.
        Friend Shared Function Open(cs As String) As SqliteConnection
            If cs = "" Then Throw New InvalidOperationException("The ConnectionString property has not been initialized.")
            Dim src = ""
            ' Only the Data Source key is read, so a string without Provider opens here, while the
            ' real OleDbConnection refuses a connection string that names no provider.
            For Each part In cs.Split(";"c)
                Dim i = part.IndexOf("="c)
                If i > 0 AndAlso part.Substring(0, i).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then src = part.Substring(i + 1).Trim()
            Next
            Dim path = src.Replace("\"c, "/"c)
            ' Jet reports a missing or unreadable file as OleDbException; here
            ' FileNotFoundException and InvalidOperationException come instead, so code catching
            ' OleDbException will not see them.
            If src = "" OrElse Not IO.File.Exists(path) Then Throw New IO.FileNotFoundException("Could not find file '" & src & "'.", src)
            Dim b As New SqliteConnectionStringBuilder With {.DataSource = path, .FailIfMissing = True}
            Dim c As New SqliteConnection(b.ConnectionString)
            Try
                c.Open()
                Using k As New SqliteCommand("SELECT count(*) FROM sqlite_master", c)
                    k.ExecuteScalar()
                End Using
            Catch ex As SqliteException
                c.Dispose()
                Throw New InvalidOperationException("Unrecognized database format '" & src & "'.", ex)
            End Try
            Return c
        End Function

        ' TABLE_NAME and TABLE_TYPE ("TABLE", "SYSTEM TABLE" for MSys*, "VIEW"), sorted by type and name.
        Friend Shared Function Tables(c As SqliteConnection) As DataTable
            ' This table has only four columns here, without the TABLE_GUID, DESCRIPTION,
            ' DATE_CREATED and DATE_MODIFIED fields of the OLE DB Tables rowset.
            Dim t As New DataTable("Tables")
            t.Columns.Add("TABLE_CATALOG", GetType(String))
            t.Columns.Add("TABLE_SCHEMA", GetType(String))
            t.Columns.Add("TABLE_NAME", GetType(String))
            t.Columns.Add("TABLE_TYPE", GetType(String))
            Using k As New SqliteCommand("SELECT name, type FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite\_%' ESCAPE '\'", c), r = k.ExecuteReader()
                While r.Read()
                    Dim n = r.GetString(0)
                    t.Rows.Add(Nothing, Nothing, n, If(r.GetString(1) = "view", "VIEW", If(n.StartsWith("MSys", StringComparison.OrdinalIgnoreCase), "SYSTEM TABLE", "TABLE")))
                End While
            End Using
            t.DefaultView.Sort = "TABLE_TYPE, TABLE_NAME"
            Return t.DefaultView.ToTable()
        End Function

        Friend Shared Function Filter(t As DataTable, col As String, value As String) As DataTable
            Dim r = t.Clone()
            For Each row As DataRow In t.Rows
                If String.Equals(CStr(row(col)), value, StringComparison.OrdinalIgnoreCase) Then r.ImportRow(row)
            Next
            Return r
        End Function

        ' The .NET type Jet gives a declared column type, its OLE DB type code and text length.
        Friend Shared Function JetType(decl As String, ByRef code As Integer, ByRef len As Object) As Type
            Dim m = Regex.Match(decl, "^\s*(\w+)\s*(?:\(\s*(\d+))?")
            len = DBNull.Value
            Select Case m.Groups(1).Value.ToUpperInvariant()
                Case "COUNTER", "AUTOINCREMENT", "INTEGER", "INT", "LONG"
                    code = 3 : Return GetType(Integer)
                Case "SMALLINT", "SHORT"
                    code = 2 : Return GetType(Short)
                Case "BYTE", "TINYINT"
                    code = 17 : Return GetType(Byte)
                Case "TEXT", "VARCHAR", "CHAR", "NVARCHAR"
                    code = 130 : len = If(m.Groups(2).Success, CLng(m.Groups(2).Value), 255L) : Return GetType(String)
                Case "MEMO", "LONGTEXT", "NOTE"
                    code = 130 : len = 0L : Return GetType(String)
                Case "DATETIME", "DATE"
                    code = 7 : Return GetType(Date)
                Case "YESNO", "BIT", "BOOLEAN"
                    code = 11 : Return GetType(Boolean)
                Case "DOUBLE", "FLOAT"
                    code = 5 : Return GetType(Double)
                Case "SINGLE", "REAL"
                    code = 4 : Return GetType(Single)
                Case "CURRENCY", "MONEY"
                    code = 6 : Return GetType(Decimal)
                Case "DECIMAL", "NUMERIC"
                    code = 131 : Return GetType(Decimal)
                Case "OLEOBJECT", "BINARY", "LONGBINARY", "BLOB"
                    code = 128 : Return GetType(Byte())
            End Select
            code = 130 : len = 255L
            Return Nothing
        End Function

        ' Jet SQL to SQLite: string literals and [names] are kept aside, then TOP n, #dates#,
        ' SELECT ... INTO, DELETE * FROM, True/False, Chr(), HAVING without GROUP BY are rewritten
        ' and every ? or @name becomes a positional ?.
        Friend Shared Function Translate(sql As String, ByRef params As Integer) As String
            Dim keep As New List(Of String), n = 0
            ' Any Jet syntax not rewritten below reaches SQLite as written, so Jet's & string
            ' concatenation, for one, is read there as bitwise AND.
            Dim s = Regex.Replace(If(sql, ""), "'(?:[^']|'')*'|\[[^\]]*\]", Function(m)
                                                                          keep.Add(m.Value)
                                                                          Return ChrW(1) & (keep.Count - 1) & ChrW(2)
                                                                      End Function)
            ' Jet reads #...# as a date value; here it becomes text, e.g. #3/7/2020# (month first,
            ' as Jet reads it) turns into '2020-03-07', which as text does not equal a stored
            ' '2020-03-07 00:00:00'.
            s = Regex.Replace(s, "#(\d{4})[/-](\d{1,2})[/-](\d{1,2})#", Function(m) Lit(m.Groups(1), m.Groups(2), m.Groups(3)))
            s = Regex.Replace(s, "#(\d{1,2})/(\d{1,2})/(\d{4})#", Function(m) Lit(m.Groups(3), m.Groups(1), m.Groups(2)))
            s = Regex.Replace(s, "\bTrue\b", "-1", RX)
            s = Regex.Replace(s, "\bFalse\b", "0", RX)
            s = Regex.Replace(s, "\bChr\s*\(", "char(", RX)
            s = Regex.Replace(s, "^\s*DELETE\s+(?:\w+\.)?\*\s+FROM\b", "DELETE FROM", RX)
            If Not Regex.IsMatch(s, "\bGROUP\s+BY\b", RX) Then s = Regex.Replace(s, "\bHAVING\b", "WHERE", RX)
            ' Jet's TOP n with ORDER BY also returns rows tied with the nth, while LIMIT n stops
            ' at n rows: TOP 3 over scores 90, 80, 70, 70 gives four rows in Jet, three here.
            Dim top = Regex.Match(s, "^\s*SELECT\s+(?:DISTINCT\s+)?(TOP\s+(\d+)\s+)", RX)
            If top.Success Then s = s.Remove(top.Groups(1).Index, top.Groups(1).Length).TrimEnd(" "c, ";"c, ChrW(13), ChrW(10), ChrW(9)) & " LIMIT " & top.Groups(2).Value
            Dim into = Regex.Match(s, "^\s*SELECT\s+(.*?)\s+INTO\s+(\S+)\s+(FROM\b.*)$", RX)
            If into.Success Then s = "CREATE TABLE " & into.Groups(2).Value & " AS SELECT " & into.Groups(1).Value & " " & into.Groups(3).Value
            s = Regex.Replace(s, "\?|@\w+", Function(m)
                                               n += 1
                                               Return "?"
                                           End Function)
            params = n
            Return Regex.Replace(s, ChrW(1) & "(\d+)" & ChrW(2), Function(m) keep(CInt(m.Groups(1).Value)))
        End Function

        Private Shared Function Lit(y As Group, m As Group, d As Group) As String
            Return String.Format("'{0:0000}-{1:00}-{2:00}'", CInt(y.Value), CInt(m.Value), CInt(d.Value))
        End Function

        ' A translated SQLite command with the OLE DB parameters bound by position.
        Friend Shared Function Command(c As OleDbConnection, sql As String, pars As IList(Of OleDbParameter), what As String) As SqliteCommand
            If c Is Nothing Then Throw New InvalidOperationException(what & ": Connection property has not been initialized.")
            If c.Db Is Nothing Then Throw New InvalidOperationException(what & " requires an open and available Connection. The connection's current state is closed.")
            If String.IsNullOrEmpty(sql) Then Throw New InvalidOperationException(what & ": CommandText property has not been initialized")
            ' Errors SQLite raises while preparing or running the command come as SqliteException,
            ' not the OleDbException Jet raises.
            Dim n As Integer, k As New SqliteCommand(Translate(sql, n), c.Db)
            If pars.Count < n Then Throw New InvalidOperationException("No value given for one or more required parameters.")
            For i = 0 To n - 1
                k.Parameters.Add(New SqliteParameter With {.Value = Bind(pars(i).Value)})
            Next
            Return k
        End Function

        ' Values as the file holds them: dates as text, Yes/No as -1/0, and a whole number given
        ' as text as a number, so that it compares as Jet compares (text columns turn it back).
        Private Shared Function Bind(v As Object) As Object
            Dim l As Long
            If v Is Nothing Then Return DBNull.Value
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf v Is Boolean Then Return If(CBool(v), -1L, 0L)
            ' OLE DB would send a string parameter as text; here "42" and "-5" go as numbers,
            ' while "007" and "+5" stay text because they do not read back the same.
            If TypeOf v Is String AndAlso Long.TryParse(CStr(v), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, l) AndAlso l.ToString(CultureInfo.InvariantCulture) = CStr(v) Then Return l
            Return v
        End Function

        ' Runs k and returns its rows with the .NET types Jet gives: from the declared column type,
        ' else (expressions) from the values: whole numbers Integer, date-like text Date.
        Friend Shared Function Load(k As SqliteCommand) As DataTable
            Dim t As New DataTable, rows As New List(Of Object())
            Using r = k.ExecuteReader()
                Dim n = r.FieldCount, decl(n - 1) As String, names(n - 1) As String
                For i = 0 To n - 1
                    decl(i) = r.GetDataTypeName(i) : names(i) = r.GetName(i)
                Next
                While r.Read()
                    Dim v(n - 1) As Object
                    r.GetValues(v)
                    rows.Add(v)
                End While
                For i = 0 To n - 1
                    Dim code As Integer, len As Object = Nothing, name = names(i), j = 0
                    Dim ty = JetType(If(decl(i), ""), code, len)
                    If ty Is Nothing Then ty = Guess(rows, i)
                    While t.Columns.Contains(name)
                        j += 1 : name = names(i) & j
                    End While
                    t.Columns.Add(name, ty)
                Next
            End Using
            For Each v In rows
                For i = 0 To v.Length - 1
                    v(i) = Conv(v(i), t.Columns(i).DataType)
                Next
                t.Rows.Add(v)
            Next
            t.AcceptChanges()
            Return t
        End Function

        Private Shared Function Guess(rows As List(Of Object()), i As Integer) As Type
            Dim vals = rows.Select(Function(v) v(i)).Where(Function(v) v IsNot Nothing AndAlso Not TypeOf v Is DBNull).ToList()
            ' An expression column with no rows or only nulls is typed String here, whatever type
            ' Jet would give it.
            If vals.Count = 0 Then Return GetType(String)
            If vals.All(Function(v) TypeOf v Is Long AndAlso CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue) Then Return GetType(Integer)
            If vals.All(Function(v) TypeOf v Is String AndAlso Regex.IsMatch(CStr(v), "^\d{4}-\d\d-\d\d( \d\d:\d\d(:\d\d)?)?$")) Then Return GetType(Date)
            Return If(vals.All(Function(v) v.GetType() Is vals(0).GetType()), vals(0).GetType(), GetType(String))
        End Function

        Private Shared Function Conv(v As Object, t As Type) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            If v.GetType() Is t Then Return v
            If t Is GetType(Date) Then Return ToDate(v)
            If t Is GetType(Byte()) AndAlso TypeOf v Is String Then Return Text.Encoding.UTF8.GetBytes(CStr(v))
            Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
        End Function

        ' Text dates are read in the invariant culture; numbers are Jet's own (OLE Automation) dates.
        Friend Shared Function ToDate(v As Object) As Date
            If TypeOf v Is Date Then Return CDate(v)
            If TypeOf v Is String Then Return Date.Parse(CStr(v), CultureInfo.InvariantCulture)
            Return Date.FromOADate(Convert.ToDouble(v, CultureInfo.InvariantCulture))
        End Function
    End Class
End Namespace
