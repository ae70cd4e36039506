' Stand-in for SQL Server's T-SQL parser: a tokenizer, a statement splitter and a translator of
' T-SQL text into PostgreSQL text (not a full parser).
Imports System.Globalization
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

Friend Class Tok
    Public K As Char   ' w word, q quoted name, s string, n number, v @variable, o operator
    Public T As String
    Public P As Integer, E As Integer
    Public ReadOnly Property U As String
        Get
            Return If(K = "w"c, T.ToUpperInvariant(), "")
        End Get
    End Property
    Public Function Iz(s As String) As Boolean
        Return If(K = "o"c, T = s, K = "w"c AndAlso String.Equals(T, s, StringComparison.OrdinalIgnoreCase))
    End Function
    Public ReadOnly Property IsName As Boolean
        Get
            Return K = "q"c OrElse (K = "w"c AndAlso Not Sql.Kw.Contains(U))
        End Get
    End Property
End Class

''' <summary>A T-SQL column type as the catalog keeps it.</summary>
Friend Class ColType
    Public Name As String, Len As Integer, Prec As Integer, Scale As Integer
    Public ReadOnly Property MaxLength As Integer
        Get
            Select Case Name
                Case "nvarchar", "nchar" : Return If(Len < 0, -1, Len * 2)
                Case "varchar", "char", "varbinary", "binary" : Return Len
                Case "int", "real", "smalldatetime", "smallmoney" : Return 4
                Case "smallint" : Return 2
                Case "tinyint", "bit" : Return 1
                Case "decimal", "numeric" : Return If(Prec <= 9, 5, If(Prec <= 19, 9, If(Prec <= 28, 13, 17)))
                Case "uniqueidentifier", "text", "ntext", "image" : Return 16
                Case "date" : Return 3
                ' time and xml land here and report 8, whereas SQL Server's catalog gives 5 for
                ' time at its default scale and -1 for xml.
                Case Else : Return 8
            End Select
        End Get
    End Property
End Class

Friend Module Sql
    Friend ReadOnly Kw As New HashSet(Of String)(("SELECT FROM WHERE AND OR NOT AS ON JOIN INNER LEFT RIGHT OUTER FULL CROSS GROUP BY ORDER " &
        "HAVING ASC DESC INSERT INTO VALUES UPDATE SET DELETE NULL IS IN LIKE BETWEEN CASE WHEN THEN ELSE END DISTINCT " &
        "UNION ALL EXISTS ANY SOME TOP PERCENT WITH OVER PARTITION ESCAPE COLLATE CREATE DROP ALTER TABLE VIEW PROCEDURE " &
        "PROC EXEC EXECUTE DATABASE USE BEGIN COMMIT ROLLBACK RETURN DECLARE PRINT TRUNCATE PRIMARY KEY CONSTRAINT " &
        "CLUSTERED NONCLUSTERED DEFAULT IDENTITY UNIQUE FOREIGN REFERENCES CHECK ADD COLUMN INTERSECT EXCEPT IF GO").Split(" "c))
    Private ReadOnly StmtKw As New HashSet(Of String)(("INSERT UPDATE DELETE CREATE DROP ALTER EXEC EXECUTE DECLARE BEGIN COMMIT " &
        "ROLLBACK RETURN PRINT USE TRUNCATE").Split(" "c))
    Friend ReadOnly Funcs As New Dictionary(Of String, String) From {{"ISNULL", "coalesce"}, {"NOW", "getdate"}}

    Function Lex(s As String) As List(Of Tok)
        Dim r As New List(Of Tok), i = 0, n = s.Length
        While i < n
            Dim c = s(i), st = i, k = "o"c, v As String = Nothing
            If Char.IsWhiteSpace(c) Then i += 1 : Continue While
            If c = "-"c AndAlso i + 1 < n AndAlso s(i + 1) = "-"c Then
                While i < n AndAlso s(i) <> vbLf(0) : i += 1 : End While
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso s(i + 1) = "*"c Then
                Dim e = s.IndexOf("*/", i + 2) : i = If(e < 0, n, e + 2) : Continue While
            End If
            ' The N prefix is dropped, so N'x' and 'x' give the same string token, whereas in SQL
            ' Server N makes the literal nvarchar.
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso s(i + 1) = "'"c Then i += 1 : c = "'"c
            If c = "'"c OrElse c = "["c OrElse c = """"c Then
                Dim cl = If(c = "["c, "]"c, c), sb As New StringBuilder : i += 1
                While i < n
                    If s(i) = cl Then
                        If i + 1 < n AndAlso s(i + 1) = cl Then sb.Append(cl) : i += 2 : Continue While
                        Exit While
                    End If
                    sb.Append(s(i)) : i += 1
                End While
                If i >= n Then Throw New SqlServerException(105, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.", 15)
                i += 1 : k = If(c = "'"c, "s"c, "q"c) : v = sb.ToString()
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(s(i + 1))) Then
                While i < n AndAlso (Char.IsDigit(s(i)) OrElse s(i) = "."c) : i += 1 : End While
                If i < n AndAlso (s(i) = "e"c OrElse s(i) = "E"c) Then
                    i += 1
                    If i < n AndAlso (s(i) = "+"c OrElse s(i) = "-"c) Then i += 1
                    While i < n AndAlso Char.IsDigit(s(i)) : i += 1 : End While
                End If
                k = "n"c
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "@"c Then
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_#$@".IndexOf(s(i)) >= 0) : i += 1 : End While
                k = If(c = "@"c, "v"c, "w"c)
            Else
                Dim two = If(i + 1 < n, s.Substring(i, 2), "")
                i += If(two = "<>" OrElse two = "!=" OrElse two = ">=" OrElse two = "<=", 2, 1)
            End If
            r.Add(New Tok With {.K = k, .T = If(v, s.Substring(st, i - st)), .P = st, .E = i})
        End While
        Return r
    End Function

    ''' <summary>Splits tokens a..b-1 into statements: at ";" and at statement keywords at the top level;
    ''' CREATE VIEW/PROCEDURE take the rest of the batch.</summary>
    Function SplitStmts(t As List(Of Tok), a As Integer, b As Integer) As List(Of Integer())
        Dim res As New List(Of Integer()), st = a, depth = 0, first = "", sawSel = False, sawSet = False, rest = False
        For i = a To b
            Dim brk = (i = b)
            If Not brk Then
                Dim k = t(i)
                If k.Iz("(") Then depth += 1
                If k.Iz(")") Then depth -= 1
                If depth = 0 AndAlso Not rest Then
                    If k.Iz(";") Then
                        If i > st Then res.Add({st, i})
                        st = i + 1 : Continue For
                    End If
                    If k.K = "w"c Then
                        Dim u = k.U
                        If i = st Then
                            first = u : sawSel = (u = "SELECT") : sawSet = (u = "SET")
                            If u = "CREATE" AndAlso i + 1 < b AndAlso "VIEW PROC PROCEDURE FUNCTION TRIGGER".Split(" "c).Contains(t(i + 1).U) Then rest = True
                            Continue For
                        End If
                        Dim pu = If(i > a, t(i - 1).U, "")
                        If u = "VALUES" Then sawSel = True
                        If u = "SELECT" Then
                            brk = Not ((first = "INSERT" AndAlso Not sawSel) OrElse pu = "UNION" OrElse pu = "ALL" OrElse pu = "EXCEPT" OrElse pu = "INTERSECT")
                            sawSel = True
                        ElseIf u = "SET" Then
                            brk = Not ((first = "UPDATE" OrElse first = "ALTER") AndAlso Not sawSet)
                            sawSet = True
                        Else
                            brk = StmtKw.Contains(u) AndAlso Not (i + 1 < b AndAlso (t(i + 1).Iz("COLUMN") OrElse t(i + 1).Iz("CONSTRAINT")))
                        End If
                        If brk Then res.Add({st, i}) : st = i : first = u : sawSel = (u = "SELECT") : sawSet = (u = "SET")
                        If brk AndAlso u = "CREATE" AndAlso i + 1 < b AndAlso "VIEW PROC PROCEDURE FUNCTION TRIGGER".Split(" "c).Contains(t(i + 1).U) Then rest = True
                        Continue For
                    End If
                End If
                Continue For
            End If
            If i > st Then res.Add({st, i})
        Next
        Return res
    End Function

    ''' <summary>Top-level comma-separated ranges of tokens a..b-1.</summary>
    Function Commas(t As List(Of Tok), a As Integer, b As Integer) As List(Of Integer())
        Dim res As New List(Of Integer()), st = a, d = 0
        For i = a To b - 1
            If t(i).Iz("(") Then d += 1
            If t(i).Iz(")") Then d -= 1
            If d = 0 AndAlso t(i).Iz(",") Then res.Add({st, i}) : st = i + 1
        Next
        res.Add({st, b})
        Return res
    End Function

    Function Q(name As String) As String
        Return """" & name.ToLowerInvariant().Replace("""", """""") & """"
    End Function

    Function Lit(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    ''' <summary>T-SQL name parts to the parts PostgreSQL sees: server and dbo dropped, db.sys.x is sys.x.</summary>
    Function Canon(parts As List(Of String)) As List(Of String)
        Dim p = parts.ToList()
        Dim si = p.FindIndex(Function(x) x.Equals("sys", StringComparison.OrdinalIgnoreCase))
        If si > 0 AndAlso si < p.Count - 1 Then p.RemoveRange(0, si)
        If p.Count = 4 Then p.RemoveAt(0)
        Dim r As New List(Of String)
        For j = 0 To p.Count - 1
            If p(j) = "" OrElse (j < p.Count - 1 AndAlso p(j).Equals("dbo", StringComparison.OrdinalIgnoreCase)) Then Continue For
            r.Add(p(j))
        Next
        Return r
    End Function

    ''' <summary>Reads a name chain (a.b.c, a..c, a.*) at i; returns the index after it.</summary>
    Function ReadChain(t As List(Of Tok), i As Integer, b As Integer, parts As List(Of String), ByRef star As Boolean) As Integer
        star = False
        If t(i).Iz(".") Then parts.Add("") Else parts.Add(t(i).T) : i += 1
        While i < b AndAlso t(i).Iz(".")
            If i + 1 < b AndAlso t(i + 1).Iz(".") Then
                parts.Add("") : i += 1
            ElseIf i + 1 < b AndAlso (t(i + 1).K = "w"c OrElse t(i + 1).K = "q"c) Then
                parts.Add(t(i + 1).T) : i += 2
            ElseIf i + 1 < b AndAlso t(i + 1).Iz("*") Then
                star = True : i += 2 : Exit While
            Else
                Exit While
            End If
        End While
        Return i
    End Function

    ''' <summary>Parses a T-SQL type at i (name with optional (n|max[,m])); returns the index after it.</summary>
    Function ReadType(t As List(Of Tok), i As Integer, b As Integer, ByRef ct As ColType, forCast As Boolean) As Integer
        Dim nm = t(i).T.ToLowerInvariant() : i += 1
        Dim a1 = -2, a2 = -2
        If i < b AndAlso t(i).Iz("(") Then
            a1 = If(t(i + 1).Iz("max"), -1, CInt(t(i + 1).T)) : i += 2
            If t(i).Iz(",") Then a2 = CInt(t(i + 1).T) : i += 2
            i += 1
        End If
        If nm = "sysname" Then nm = "nvarchar" : a1 = 128
        If nm = "numeric" Then nm = "decimal"
        If nm = "integer" Then nm = "int"
        ct = New ColType With {.Name = nm}
        Select Case nm
            Case "nvarchar", "varchar", "nchar", "char", "varbinary", "binary"
                ct.Len = If(a1 = -2, If(forCast, 30, 1), a1)
            Case "decimal" : ct.Prec = If(a1 < 0, 18, a1) : ct.Scale = If(a2 < 0, 0, a2)
            Case "money" : ct.Prec = 19 : ct.Scale = 4
            Case "smallmoney" : ct.Prec = 10 : ct.Scale = 4
            Case "float" : If a1 > 0 AndAlso a1 <= 24 Then ct.Name = "real"
            Case "int", "smallint", "tinyint", "bigint", "bit", "datetime", "smalldatetime", "real", "date", "time", "datetime2",
                 "uniqueidentifier", "text", "ntext", "image", "xml"
            ' Types SQL Server accepts, such as datetimeoffset and sql_variant, also land here and
            ' raise 2715.
            Case Else : Throw New SqlServerException(2715, "Column, parameter, or variable #1: Cannot find data type " & t(i - 1).T & ".")
        End Select
        Select Case ct.Name
            Case "int" : ct.Prec = 10
            Case "smallint" : ct.Prec = 5
            Case "tinyint" : ct.Prec = 3
            Case "bigint" : ct.Prec = 19
            Case "bit" : ct.Prec = 1
            Case "real" : ct.Prec = 24
            Case "float" : ct.Prec = 53
            Case "datetime" : ct.Prec = 23 : ct.Scale = 3
            Case "smalldatetime" : ct.Prec = 16
            Case "text", "ntext", "xml" : ct.Len = -1
        End Select
        Return i
    End Function

    ''' <summary>The PostgreSQL type for a T-SQL type (string lengths through tsql.vc_n domains).</summary>
    Function PgType(ct As ColType, forCast As Boolean) As String
        Select Case ct.Name
            Case "nvarchar", "varchar", "nchar", "char"
                If ct.Len < 0 Then Return "tsql.citext"
                If forCast Then Return "varchar(" & ct.Len & ")"
                Engine.EnsureDomain(ct.Len) : Return "tsql.vc_" & ct.Len
            Case "text", "ntext", "xml" : Return "tsql.citext"
            Case "int" : Return "integer"
            Case "smallint", "bigint", "real", "date", "time" : Return ct.Name
            Case "tinyint" : Return If(forCast, "smallint", "tsql.tinyint")
            Case "bit" : Return "boolean"
            Case "datetime", "smalldatetime" : Return "timestamp(3)"
            Case "datetime2" : Return "timestamp"
            Case "money", "smallmoney", "decimal" : Return "numeric(" & ct.Prec & "," & ct.Scale & ")"
            Case "float" : Return "double precision"
            Case "uniqueidentifier" : Return "uuid"
            Case Else : Return "bytea"
        End Select
    End Function
End Module

''' <summary>Translates one statement's tokens to PostgreSQL, binding @variables as positional parameters.</summary>
Friend Class Tx
    Public T As List(Of Tok)
    Public S As Session
    Public Prm As Dictionary(Of String, Object)
    Public Args As New List(Of NpgsqlParameter)
    Public Names As New Dictionary(Of String, String)   ' lower-case name → as written
    Public Objs As New Dictionary(Of String, String)    ' pg name (unquoted) → name as written
    Public Target As String                             ' first table named, for messages
    Public Src As String

    Sub New(toks As List(Of Tok), s As Session, prm As Dictionary(Of String, Object))
        T = toks : Me.S = s : Me.Prm = prm
    End Sub

    Function Bind(v As Object) As String
        Dim p As New NpgsqlParameter With {.NpgsqlDbType = NpgsqlDbType.Unknown}
        If v Is Nothing OrElse TypeOf v Is DBNull Then
            p.Value = DBNull.Value
        ElseIf TypeOf v Is Byte() Then
            p.NpgsqlDbType = NpgsqlDbType.Bytea : p.Value = v
        Else
            p.Value = Engine.TextOf(v, False)
        End If
        Args.Add(p)
        Return "$" & Args.Count
    End Function

    Function Var(name As String) As String
        Select Case name.ToUpperInvariant()
            ' Gives 1 for any open transaction whatever its nesting, while SQL Server counts each
            ' nested BEGIN TRANSACTION; other @@ functions such as @@ROWCOUNT raise 137 here.
            Case "@@TRANCOUNT" : Return If(S.InTransaction, "1", "0")
        End Select
        Dim v As Object = Nothing
        If Prm Is Nothing OrElse Not Prm.TryGetValue(name, v) Then Throw New SqlServerException(137, "Must declare the scalar variable """ & name & """.", 15)
        Return Bind(v)
    End Function

    ''' <summary>Emits a name chain at i as quoted lower-case PostgreSQL names.</summary>
    Function Chain(i As Integer, b As Integer, sb As StringBuilder, Optional lastOnly As Boolean = False) As Integer
        Dim parts As New List(Of String), star As Boolean, pu = If(i > 0, T(i - 1).U, "")
        i = ReadChain(T, i, b, parts, star)
        Dim c = Canon(parts)
        If lastOnly AndAlso c.Count > 1 Then c.RemoveRange(0, c.Count - 1)
        If c.Count > 0 Then Names(c.Last().ToLowerInvariant()) = c.Last()
        If Target Is Nothing AndAlso c.Count > 0 AndAlso "INSERT INTO FROM JOIN UPDATE TABLE DELETE".Split(" "c).Contains(pu) Then Target = c.Last()
        Dim key = String.Join(".", c).ToLowerInvariant(), written = String.Join(".", parts.Where(Function(x) x <> ""))
        If Not Objs.ContainsKey(key) Then Objs(key) = written
        If c.Count > 0 AndAlso Not Objs.ContainsKey(c.Last().ToLowerInvariant()) Then Objs(c.Last().ToLowerInvariant()) = written
        sb.Append(" ").Append(String.Join(".", c.Select(Function(x) Q(x))))
        If star Then sb.Append(If(c.Count > 0, ".*", "*"))
        Return i
    End Function

    ''' <summary>Translates tokens a..b-1.</summary>
    Function Tr(a As Integer, b As Integer) As String
        Dim sb As New StringBuilder, lim As New Dictionary(Of Integer, String), casts As New Stack(Of Boolean), depth = 0, i = a
        While i < b
            Dim k = T(i)
            Select Case k.K
                Case "s"c : sb.Append(" ").Append(Lit(k.T))
                Case "n"c : sb.Append(" ").Append(k.T)
                Case "v"c : sb.Append(" ").Append(Var(k.T))
                Case "q"c : i = Chain(i, b, sb) : Continue While
                Case "o"c
                    Select Case k.T
                        Case "{" : If i + 1 < b AndAlso T(i + 1).Iz("fn") Then i += 1
                        Case "}", ";"
                        Case "("
                            depth += 1 : casts.Push(i > a AndAlso T(i - 1).Iz("CAST")) : sb.Append(" (")
                        Case ")"
                            If lim.ContainsKey(depth) Then sb.Append(" LIMIT " & lim(depth)) : lim.Remove(depth)
                            depth -= 1 : If casts.Count > 0 Then casts.Pop()
                            sb.Append(" )")
                        Case "!=" : sb.Append(" <>")
                        Case Else : sb.Append(" ").Append(k.T)
                    End Select
                Case "w"c
                    Dim u = k.U, isCall = i + 1 < b AndAlso T(i + 1).Iz("(")
                    Dim pu = If(i > a, T(i - 1).U, "")
                    If u = "TOP" Then
                        Dim paren = T(i + 1).Iz("("), n = T(i + If(paren, 2, 1)).T
                        i += If(paren, 4, 2)
                        ' With PERCENT no LIMIT is recorded, so every row comes back, whereas SQL
                        ' Server returns that share of the rows.
                        If i < b AndAlso T(i).Iz("PERCENT") Then i += 1 Else lim(depth) = n
                        Continue While
                    ElseIf u = "AS" AndAlso casts.Count > 0 AndAlso casts.Peek() Then
                        Dim ct As ColType = Nothing
                        i = ReadType(T, i + 1, b, ct, True)
                        sb.Append(" AS ").Append(PgType(ct, True)) : Continue While
                    ElseIf Kw.Contains(u) AndAlso Not (isCall AndAlso (u = "LEFT" OrElse u = "RIGHT")) Then
                        ' LIKE always becomes case-insensitive ILIKE, whereas SQL Server's LIKE
                        ' follows the collation.
                        sb.Append(" ").Append(If(u = "LIKE", "ILIKE", u))
                    ElseIf isCall AndAlso Not "INTO FROM JOIN UPDATE TABLE".Split(" "c).Contains(pu) Then
                        sb.Append(" ").Append(If(Funcs.ContainsKey(u), Funcs(u), u.ToLowerInvariant()))
                    Else
                        i = Chain(i, b, sb) : Continue While
                    End If
            End Select
            i += 1
        End While
        If lim.ContainsKey(0) Then sb.Append(" LIMIT " & lim(0))
        Return sb.ToString()
    End Function

    ''' <summary>Result column names of the SELECT in a..b-1 as SQL Server names them; Nothing marks a *.</summary>
    Function SelectNames(a As Integer, b As Integer) As List(Of String)
        Dim i = a
        While i < b AndAlso Not T(i).Iz("SELECT") : i += 1 : End While
        If i >= b Then Return Nothing
        i += 1
        If i < b AndAlso (T(i).Iz("DISTINCT") OrElse T(i).Iz("ALL")) Then i += 1
        If i < b AndAlso T(i).Iz("TOP") Then
            i += If(T(i + 1).Iz("("), 4, 2)
            If i < b AndAlso T(i).Iz("PERCENT") Then i += 1
        End If
        Dim res As New List(Of String), st = i, depth = 0
        For j = i To b
            Dim done = j = b
            If Not done Then
                If T(j).Iz("(") Then depth += 1
                If T(j).Iz(")") Then depth -= 1
                done = depth = 0 AndAlso ("FROM INTO WHERE GROUP ORDER HAVING UNION".Split(" "c).Contains(T(j).U) OrElse T(j).Iz(","))
                If depth < 0 Then done = True
            End If
            If Not done Then Continue For
            Dim x = st, y = j, L = T(y - 1), nm = ""
            If L.Iz("*") Then
                nm = Nothing
            ElseIf y - x > 2 AndAlso T(x + 1).Iz("=") AndAlso T(x).IsName Then
                nm = T(x).T
            ElseIf L.IsName OrElse L.K = "s"c Then
                Dim pv = If(y - x > 1, T(y - 2), Nothing)
                If pv Is Nothing Then
                    nm = If(L.K = "s"c, "", L.T)
                ElseIf pv.Iz("AS") OrElse (pv.Iz(".") AndAlso L.IsName) OrElse Not (pv.K = "o"c AndAlso Not pv.Iz(")")) Then
                    nm = L.T
                End If
            End If
            res.Add(nm) : st = j + 1
            If j = b OrElse Not T(j).Iz(",") Then Exit For
        Next
        Return res
    End Function
End Class
