''' <summary>
''' Shares program-wide mutable fields; the uninitialized strings stay Nothing until other code
''' assigns them.
''' </summary>
Module SAMSL
    Public tv As String = ""
    Public tvS As Boolean = False
    Public Serverip As String
    Public sArchiveDatabaseName As String
    Public Sdatabasename As String
    Public Susername As String
    Public Spassword As String
    Public ConnToString As String
End Module
