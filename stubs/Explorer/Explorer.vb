' Stand-in for Windows Explorer's folder window (explorer.exe): prints the entries of the folder it
' is given, one per line, folders first.
Module ExplorerMain
    Function Main(args As String()) As Integer
        Dim dir = String.Join(" ", args).Trim(""""c).Replace("\"c, "/"c)
        If Not IO.Directory.Exists(dir) Then
            Console.Error.WriteLine("'" & dir & "' is unavailable.")
            Return 1
        End If
        For Each d In IO.Directory.GetDirectories(dir)
            Console.WriteLine(IO.Path.GetFileName(d) & "/")
        Next
        For Each f In IO.Directory.GetFiles(dir)
            Console.WriteLine(IO.Path.GetFileName(f))
        Next
        Return 0
    End Function
End Module
