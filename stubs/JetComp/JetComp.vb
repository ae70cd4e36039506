' Stand-in for JetComp.exe (Access compact and repair): -src:"a" -dest:"b" -w"pwd" writes a
' compacted copy of database a (a SQLite file here) into b with VACUUM INTO. The password is not checked.
Imports Mono.Data.Sqlite

Module JetCompMain
    Function Main(args As String()) As Integer
        Dim src As String = Nothing, dest As String = Nothing
        For Each a In args
            If a.StartsWith("-src:", StringComparison.OrdinalIgnoreCase) Then src = a.Substring(5)
            If a.StartsWith("-dest:", StringComparison.OrdinalIgnoreCase) Then dest = a.Substring(6)
        Next
        If src Is Nothing OrElse dest Is Nothing Then
            Console.Error.WriteLine("Usage: JetComp -src:""source.mdb"" -dest:""destination.mdb"" [-w""password""]")
            Return 2
        End If
        src = src.Trim(""""c).Replace("\"c, "/"c)
        dest = dest.Trim(""""c).Replace("\"c, "/"c)
        Try
            If Not IO.File.Exists(src) Then Throw New IO.FileNotFoundException("Could not find file '" & src & "'.")
            Using cn As New SqliteConnection("Data Source=" & src)
                cn.Open()
                Using cmd As New SqliteCommand("VACUUM INTO @dest", cn)
                    cmd.Parameters.AddWithValue("@dest", dest)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function
End Module
