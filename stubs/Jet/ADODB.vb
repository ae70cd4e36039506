' Stand-in for ADODB (ActiveX Data Objects) over the Jet stand-in (Jet.vb): Connection, Recordset,
' Fields and the enums the program uses.
Imports System.Data.OleDb

Namespace Global.ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum SchemaEnum
        adSchemaTables = 20
    End Enum

    Public Class Connection
        Friend ReadOnly Ole As New OleDbConnection

        Public Property ConnectionString As String
            Get
                Return Ole.ConnectionString
            End Get
            Set(value As String)
                Ole.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As Integer
            Get
                Return If(Ole.State = ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Public Sub Open(Optional ConnectionString As String = "")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Ole.Open()
        End Sub

        Public Sub Close()
            Ole.Close()
        End Sub

        ' adSchemaTables: TABLE_NAME and TABLE_TYPE of every table and view.
        Public Function OpenSchema(Schema As SchemaEnum) As Recordset
            ' Schema is ignored, so every call gives the table list, whereas ADO returns the
            ' rowset of the schema asked for.
            Return New Recordset With {.t = Ole.GetSchema("Tables", Nothing)}
        End Function
    End Class

    Public Class Recordset
        Friend t As DataTable
        Friend pos As Integer

        ' Source is the SQL text; ActiveConnection an open Connection.
        Public Sub Open(Source As Object, ActiveConnection As Object)
            ' ActiveConnection must be a Connection object here; ADO also takes a connection
            ' string, which this cast rejects with InvalidCastException. All rows are read at
            ' Open.
            t = New OleDbCommand(CStr(Source), DirectCast(ActiveConnection, Connection).Ole).Table("Open")
            pos = 0
        End Sub

        Public Sub Close()
            t = Nothing
        End Sub

        Public ReadOnly Property State As Integer
            Get
                Return If(t Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return pos >= Table.Rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            pos += 1
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields With {.rs = Me, .cols = Table.Columns}
            End Get
        End Property

        Private ReadOnly Property Table As DataTable
            Get
                If t Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
                Return t
            End Get
        End Property
    End Class

    Public Class Fields
        Friend rs As Recordset
        Friend cols As DataColumnCollection

        Public ReadOnly Property Count As Integer
            Get
                Return cols.Count
            End Get
        End Property

        ' By ordinal or by name (any case).
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Dim c = If(TypeOf Index Is String, cols(CStr(Index)), If(CInt(Index) >= 0 AndAlso CInt(Index) < cols.Count, cols(CInt(Index)), Nothing))
                If c Is Nothing Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
                Return New Field With {.rs = rs, .col = c}
            End Get
        End Property
    End Class

    Public Class Field
        Friend rs As Recordset
        Friend col As DataColumn

        Public ReadOnly Property Name As String
            Get
                Return col.ColumnName
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                If rs.EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
                Return rs.t.Rows(rs.pos)(col)
            End Get
        End Property
    End Class
End Namespace
