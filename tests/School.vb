Imports Mono.Data.Sqlite

''' <summary>Makes school databases as the Jet stand-in reads them (SQLite with Jet type names).</summary>
Public Module School
    ''' <summary>
    ''' Deletes any existing file at the path and creates a SQLite database with Jet type names. It
    ''' holds General_Info, Learner_Info and an empty MSysObjects, then returns the path.
    ''' </summary>
    Public Function Make(path As String, emis As String, name As String, Optional extraSql As String = "") As String
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        If File.Exists(path) Then File.Delete(path)
        Using c As New SqliteConnection("Data Source=" & path)
            c.Open()
            Using cmd = c.CreateCommand()
                ' extraSql runs in the same command after the base statements, so it may add
                ' several ';'-separated tables or rows.
                cmd.CommandText = "CREATE TABLE General_Info (EmisCode TEXT(15), SchoolName TEXT(100), DateCreated DATETIME);" &
                    "CREATE TABLE Learner_Info (ID INTEGER, Surname TEXT(50), Address1 TEXT(50), Address2 TEXT(50), Address3 TEXT(50));" &
                    "CREATE TABLE MSysObjects (Name TEXT(50));" &
                    "INSERT INTO General_Info VALUES (@e, @n, '2026-01-05 00:00:00');" &
                    "INSERT INTO Learner_Info VALUES (1, 'Mokoena', 'a', 'b', 'c');" & extraSql
                ' @e and @n bind only to the General_Info insert. DateCreated is a fixed literal.
                cmd.Parameters.AddWithValue("@e", emis)
                cmd.Parameters.AddWithValue("@n", name)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return path
    End Function

    Public Function TempDir(name As String) As String
        ' The folder lives under the system temp path and is deleted with its contents and
        ' recreated, so every call returns an empty folder. Two tests using the same name would
        ' wipe each other's files.
        Dim d = IO.Path.Combine(IO.Path.GetTempPath(), "caltatra-tests", name)
        If Directory.Exists(d) Then Directory.Delete(d, True)
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module
