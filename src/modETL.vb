Module modETL
    ''' <summary>
    ''' The school database picked for Add Tables and Table Columns: Dynamic.
    ''' </summary>
    Public sDir As String
End Module
