' Stand-in for SQL Server: TDS 7.4 data types (TYPE_INFO and values) as SqlClient sends and reads them.
Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text

''' <summary>Reads a TDS message body (little-endian).</summary>
Friend Class TdsReader
    Public Buf As Byte(), Pos As Integer
    Public Sub New(b As Byte())
        Buf = b
    End Sub
    Public ReadOnly Property Left As Integer
        Get
            Return Buf.Length - Pos
        End Get
    End Property
    Public Function U8() As Byte
        Pos += 1 : Return Buf(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(Buf, Pos - 2)
    End Function
    Public Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(Buf, Pos - 4)
    End Function
    Public Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(Buf, Pos - 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Buf, Pos, b, 0, n) : Pos += n : Return b
    End Function
    Public Function Str(chars As Integer) As String
        Pos += chars * 2 : Return Encoding.Unicode.GetString(Buf, Pos - chars * 2, chars * 2)
    End Function
    Public Function BVarChar() As String
        Return Str(U8())
    End Function
    ''' <summary>Skips ALL_HEADERS (TDS 7.2+) when present.</summary>
    Public Sub SkipHeaders()
        Dim n = BitConverter.ToInt32(Buf, 0)
        If n >= 4 AndAlso n <= Buf.Length Then Pos = n
    End Sub
    ''' <summary>A PLP value: Nothing for NULL.</summary>
    Public Function Plp() As Byte()
        If I64() = -1 Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim n = I32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(Buf, Pos, n) : Pos += n
        Loop
    End Function
End Class

''' <summary>Writes a token stream (little-endian).</summary>
Friend Class TdsWriter
    Inherits BinaryWriter
    Public Sub New()
        MyBase.New(New MemoryStream())
    End Sub
    Public Function ToArray() As Byte()
        Flush() : Return CType(BaseStream, MemoryStream).ToArray()
    End Function
    Public Sub UStr(s As String)
        Write(Encoding.Unicode.GetBytes(s))
    End Sub
    Public Sub BVar(s As String)
        If s.Length > 255 Then s = s.Substring(0, 255)
        Write(CByte(s.Length)) : UStr(s)
    End Sub
    Public Sub Done(token As Byte, status As Integer, cmd As Integer, count As Long)
        Write(token) : Write(CUShort(status)) : Write(CUShort(cmd)) : Write(count)
    End Sub
    Public Sub EnvStr(type As Byte, nw As String, old As String)
        Write(CByte(&HE3)) : Write(CUShort(3 + 2 * (nw.Length + old.Length))) : Write(type) : BVar(nw) : BVar(old)
    End Sub
    Public Sub EnvBin(type As Byte, nw As Byte(), old As Byte())
        Write(CByte(&HE3)) : Write(CUShort(3 + nw.Length + old.Length)) : Write(type)
        Write(CByte(nw.Length)) : Write(nw) : Write(CByte(old.Length)) : Write(old)
    End Sub
End Class

''' <summary>One TDS type: TYPE_INFO and the values of that type.</summary>
Friend Class TdsType
    Public Code As Byte, Len As Integer, Prec As Byte, Scale As Byte, SqlName As String
    ''' <summary>A NOT NULL column of a fixed-length type goes as SQL Server sends it (INT4, BIT,
    ''' DATETIME ...): no length in TYPE_INFO or in the values.</summary>
    Public NotNull As Boolean
    ''' <summary>SQL_Latin1_General_CP1_CI_AS.</summary>
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, 0, &H34}
    Public Shared ReadOnly Ansi As Encoding = GetAnsi()
    Private Shared ReadOnly Day0 As New DateTime(1900, 1, 1)

    Private Shared Function GetAnsi() As Encoding
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Return Encoding.GetEncoding(1252)
    End Function

    Private ReadOnly Property UShortLen As Boolean
        Get
            Return Code = &HA5 OrElse Code = &HA7 OrElse Code = &HAD OrElse Code = &HAF OrElse Code = &HE7 OrElse Code = &HEF
        End Get
    End Property
    Private ReadOnly Property Plp As Boolean
        Get
            Return UShortLen AndAlso Len = &HFFFF
        End Get
    End Property
    Private ReadOnly Property HasCollation As Boolean
        Get
            Return Code = &HA7 OrElse Code = &HAF OrElse Code = &HE7 OrElse Code = &HEF OrElse Code = &H23 OrElse Code = &H63 OrElse Code = &H27 OrElse Code = &H2F
        End Get
    End Property

    ''' <summary>The wire type for a result column.</summary>
    Public Shared Function FromColumn(c As ResultColumn) As TdsType
        Dim t As New TdsType With {.SqlName = c.SqlType}
        Dim l = c.Length
        Select Case c.SqlType
            Case "int" : t.Code = &H26 : t.Len = 4
            Case "smallint" : t.Code = &H26 : t.Len = 2
            Case "tinyint" : t.Code = &H26 : t.Len = 1
            Case "bigint" : t.Code = &H26 : t.Len = 8
            Case "bit" : t.Code = &H68 : t.Len = 1
            ' date and datetime2 both go as an 8-byte DATETIMN here, unlike SQL Server, which
            ' sends date and datetime2 as their own types (0x28, 0x2A), so a date column comes
            ' back with a midnight time and datetime2 keeps only datetime precision.
            Case "datetime", "datetime2", "date" : t.Code = &H6F : t.Len = 8
            Case "smalldatetime" : t.Code = &H6F : t.Len = 4
            Case "money" : t.Code = &H6E : t.Len = 8
            Case "smallmoney" : t.Code = &H6E : t.Len = 4
            Case "real" : t.Code = &H6D : t.Len = 4
            Case "float" : t.Code = &H6D : t.Len = 8
            Case "uniqueidentifier" : t.Code = &H24 : t.Len = 16
            Case "decimal", "numeric"
                t.Code = &H6A : t.Len = 17 : t.Prec = If(c.Precision = 0, CByte(18), c.Precision) : t.Scale = c.Scale
            ' char goes as varchar and binary as varbinary, and text and image become the MAX
            ' types when no length fits; SQL Server instead sends char and binary as their fixed
            ' types, and text and image as TEXT and IMAGE with a text pointer in each value.
            Case "varchar", "char", "text" : t.Code = &HA7 : t.Len = If(l > 0 AndAlso l <= 8000, l, &HFFFF)
            Case "varbinary", "binary", "image" : t.Code = &HA5 : t.Len = If(l > 0 AndAlso l <= 8000, l, &HFFFF)
            ' ntext, time, datetimeoffset and any other name not listed fall here and go as
            ' nvarchar, unlike SQL Server, which sends each of these as its own type.
            Case Else : t.Code = &HE7 : t.Len = If(l > 0 AndAlso l <= 4000, l * 2, &HFFFF)
        End Select
        t.NotNull = Not c.Nullable AndAlso FixedCode(t.Code, t.Len) <> 0
        Return t
    End Function

    Private Shared Function FixedCode(code As Byte, len As Integer) As Byte
        Select Case code
            Case &H26 : Return If(len = 1, &H30, If(len = 2, &H34, If(len = 4, &H38, &H7F)))
            Case &H68 : Return &H32
            Case &H6D : Return If(len = 4, &H3B, &H3E)
            Case &H6E : Return If(len = 4, &H7A, &H3C)
            Case &H6F : Return If(len = 4, &H3A, &H3D)
        End Select
        Return 0
    End Function

    Public Sub WriteInfo(w As TdsWriter)
        If NotNull Then w.Write(FixedCode(Code, Len)) : Return
        w.Write(Code)
        If UShortLen Then
            w.Write(CUShort(Len))
        Else
            w.Write(CByte(Len))
            If Code = &H6A Then w.Write(Prec) : w.Write(Scale)
        End If
        ' Every character column gets the same fixed collation, unlike SQL Server, which sends
        ' each column's own collation.
        If HasCollation Then w.Write(Collation)
    End Sub

    Public Sub WriteValue(w As TdsWriter, v As Object)
        Dim ci = CultureInfo.InvariantCulture
        If v Is Nothing OrElse IsDBNull(v) Then
            If Plp Then w.Write(ULong.MaxValue) Else If UShortLen Then w.Write(UShort.MaxValue) Else w.Write(CByte(0))
            Return
        End If
        If UShortLen Then
            Dim b = If(TypeOf v Is Byte(), CType(v, Byte()), If(Code = &HE7, Encoding.Unicode, Ansi).GetBytes(Convert.ToString(v, ci)))
            If Plp Then
                w.Write(CLng(b.Length))
                If b.Length > 0 Then w.Write(b.Length) : w.Write(b)
                w.Write(0)
            Else
                w.Write(CUShort(b.Length)) : w.Write(b)
            End If
            Return
        End If
        If Not NotNull Then w.Write(CByte(Len))
        Select Case Code
            Case &H26
                Select Case Len
                    Case 1 : w.Write(Convert.ToByte(v, ci))
                    Case 2 : w.Write(Convert.ToInt16(v, ci))
                    Case 4 : w.Write(Convert.ToInt32(v, ci))
                    Case Else : w.Write(Convert.ToInt64(v, ci))
                End Select
            Case &H68 : w.Write(CByte(If(Convert.ToBoolean(v, ci), 1, 0)))
            Case &H6D : If Len = 4 Then w.Write(Convert.ToSingle(v, ci)) Else w.Write(Convert.ToDouble(v, ci))
            Case &H6E
                Dim m = CLng(Math.Round(Convert.ToDecimal(v, ci) * 10000D))
                If Len = 4 Then w.Write(CInt(m)) Else w.Write(CInt(m >> 32)) : w.Write(CUInt(m And &HFFFFFFFFL))
            Case &H6F
                Dim d = Convert.ToDateTime(v, ci)
                Dim days = CInt(Math.Floor((d.Date - Day0).TotalDays))
                If Len = 4 Then
                    Dim mins = CInt(Math.Round(d.TimeOfDay.TotalMinutes))
                    If mins >= 1440 Then mins = 0 : days += 1
                    w.Write(CUShort(days)) : w.Write(CUShort(mins))
                Else
                    Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0))
                    If ticks >= 25920000 Then ticks = 0 : days += 1
                    w.Write(days) : w.Write(CUInt(ticks))
                End If
            Case &H6A
                Dim dv = Math.Round(Convert.ToDecimal(v, ci), Math.Min(CInt(Scale), 28))
                Dim bits = Decimal.GetBits(dv), mb(11) As Byte
                For i = 0 To 2 : BitConverter.GetBytes(bits(i)).CopyTo(mb, i * 4) : Next
                Dim mag = Unsigned(mb) * BigInteger.Pow(10, Scale - ((bits(3) >> 16) And &HFF))
                Dim o(Len - 2) As Byte
                Dim mbytes = mag.ToByteArray(isUnsigned:=True)
                Array.Copy(mbytes, o, Math.Min(mbytes.Length, o.Length))
                w.Write(CByte(If(dv < 0, 0, 1))) : w.Write(o)
            Case &H24 : w.Write(CType(v, Guid).ToByteArray())
        End Select
    End Sub

    Private Shared Function Unsigned(le As Byte()) As BigInteger
        Return New BigInteger(le.Concat({CByte(0)}).ToArray())
    End Function

    Private Shared ReadOnly Fixed As New Dictionary(Of Byte, Integer) From {
        {&H1F, 0}, {&H30, 1}, {&H32, 1}, {&H34, 2}, {&H38, 4}, {&H3A, 4}, {&H3B, 4}, {&H3C, 8}, {&H3D, 8}, {&H3E, 8}, {&H7A, 4}, {&H7F, 8}}

    ''' <summary>Reads TYPE_INFO (RPC parameters, bulk load metadata).</summary>
    Public Shared Function Read(r As TdsReader) As TdsType
        Dim t As New TdsType With {.Code = r.U8()}
        Select Case t.Code
            Case &H1F, &H30, &H32, &H34, &H38, &H3A, &H3B, &H3C, &H3D, &H3E, &H7A, &H7F : t.Len = Fixed(t.Code)
            Case &H6A, &H6C, &H37, &H3F : t.Len = r.U8() : t.Prec = r.U8() : t.Scale = r.U8()
            Case &H28 : t.Len = 3
            Case &H29, &H2A, &H2B : t.Scale = r.U8()
            Case &HA5, &HA7, &HAD, &HAF, &HE7, &HEF : t.Len = r.U16()
            Case &H22, &H23, &H63 : t.Len = r.I32()
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F, &H25, &H27, &H2D, &H2F : t.Len = r.U8()
            Case Else : Throw New SqlServerException(8009, $"The incoming TDS stream has an unsupported data type 0x{t.Code:X2}.")
        End Select
        If t.HasCollation Then r.Pos += 5
        t.SqlName = SqlNameOf(t.Code, t.Len)
        Return t
    End Function

    Private Shared Function SqlNameOf(code As Byte, len As Integer) As String
        Select Case code
            Case &H30 : Return "tinyint"
            Case &H34 : Return "smallint"
            Case &H38 : Return "int"
            Case &H7F : Return "bigint"
            Case &H26 : Return If(len = 1, "tinyint", If(len = 2, "smallint", If(len = 4, "int", "bigint")))
            Case &H32, &H68 : Return "bit"
            Case &H3B : Return "real"
            Case &H3E : Return "float"
            Case &H6D : Return If(len = 4, "real", "float")
            Case &H3C : Return "money"
            Case &H7A : Return "smallmoney"
            Case &H6E : Return If(len = 4, "smallmoney", "money")
            Case &H3A : Return "smalldatetime"
            Case &H3D : Return "datetime"
            Case &H6F : Return If(len = 4, "smalldatetime", "datetime")
            Case &H6A, &H6C, &H37, &H3F : Return "decimal"
            Case &H24 : Return "uniqueidentifier"
            Case &H28 : Return "date"
            Case &H29 : Return "time"
            Case &H2A : Return "datetime2"
            Case &H2B : Return "datetimeoffset"
            Case &HA7, &H27 : Return "varchar"
            Case &HAF, &H2F : Return "char"
            Case &H23 : Return "text"
            Case &HE7 : Return "nvarchar"
            Case &HEF : Return "nchar"
            Case &H63 : Return "ntext"
            Case &HA5, &H25 : Return "varbinary"
            Case &HAD, &H2D : Return "binary"
            Case &H22 : Return "image"
        End Select
        Return Nothing
    End Function

    ''' <summary>Reads a value of this type; bulk: text/ntext/image come with a text pointer.</summary>
    Public Function ReadValue(r As TdsReader, bulk As Boolean) As Object
        Dim b As Byte()
        If Fixed.ContainsKey(Code) Then
            b = r.Bytes(Len)
        ElseIf Plp Then
            b = r.Plp()
        ElseIf UShortLen Then
            Dim n = r.U16()
            b = If(n = &HFFFF, Nothing, r.Bytes(n))
        ElseIf Code = &H22 OrElse Code = &H23 OrElse Code = &H63 Then
            If bulk Then
                Dim tp = r.U8()
                If tp = 0 Then Return DBNull.Value
                r.Pos += tp + 8
            End If
            Dim n = r.I32()
            b = If(n = -1, Nothing, r.Bytes(n))
        Else
            Dim n = r.U8()
            b = If(n = 0, Nothing, r.Bytes(n))
        End If
        If b Is Nothing OrElse Code = &H1F Then Return DBNull.Value
        Select Case SqlName
            Case "tinyint", "smallint", "int", "bigint"
                Select Case b.Length
                    Case 1 : Return b(0)
                    Case 2 : Return BitConverter.ToInt16(b, 0)
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case "bit" : Return b(0) <> 0
            Case "real", "float" : Return If(b.Length = 4, CObj(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case "money", "smallmoney"
                If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
            Case "datetime", "smalldatetime"
                If b.Length = 4 Then Return Day0.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return Day0.AddDays(BitConverter.ToInt32(b, 0)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(b, 4) * 100000.0 / 3)))
            Case "decimal"
                Dim mag = Unsigned(b.Skip(1).ToArray())
                Dim d As Decimal
                If Scale <= 28 AndAlso mag < BigInteger.Pow(2, 96) Then
                    Dim mb(11) As Byte
                    mag.ToByteArray(isUnsigned:=True).CopyTo(mb, 0)
                    d = New Decimal(BitConverter.ToInt32(mb, 0), BitConverter.ToInt32(mb, 4), BitConverter.ToInt32(mb, 8), False, Scale)
                Else
                    d = CDec(CDbl(mag) / Math.Pow(10, Scale))
                End If
                Return If(b(0) = 0, -d, d)
            Case "uniqueidentifier" : Return New Guid(b)
            ' varchar values are decoded with code page 1252 whatever collation TYPE_INFO carried,
            ' unlike SQL Server, which uses the collation's code page.
            Case "varchar", "char", "text" : Return Ansi.GetString(b)
            Case "nvarchar", "nchar", "ntext" : Return Encoding.Unicode.GetString(b)
            Case "date", "time", "datetime2", "datetimeoffset"
                Dim tl = If(Code = &H28, 0, If(Scale <= 2, 3, If(Scale <= 4, 4, 5))), dt As New DateTime(1, 1, 1)
                Dim tm As Long = 0
                For i = tl - 1 To 0 Step -1 : tm = tm * 256 + b(i) : Next
                Dim ts = TimeSpan.FromTicks(tm * CLng(Math.Pow(10, 7 - Scale)))
                If Code = &H29 Then Return ts
                Return dt.AddDays(b(tl) + b(tl + 1) * 256 + b(tl + 2) * 65536).Add(ts)
        End Select
        Return b
    End Function
End Class
