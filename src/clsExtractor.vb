' Unzip extracts the archive at fullZip into the folder that holds it, and the caller must set
' fullZip and nameZip first. It first reads the archive as a System.IO.Packaging package and
' copies each part to disk in chunks. If that throws or copies nothing, it falls back to
' DotNetZip. The fallback checks every entry path, then tries two passwords in turn. On success
' the archive is deleted. The list delegate is called before and after. Failures go through
' sendMail, which fMail gates, and the Finally block removes any leftover [Content_Types].xml.
Imports System.Net.Mail
Imports System.IO.Packaging
Imports System.IO
Imports Ionic.Zip

Public Class clsExtractor

    Friend fullZip As String
    Friend nameZip As String
    ''' <summary>
    ''' When False, sendMail does nothing, so failures are reported only through the list delegate.
    ''' </summary>
    Friend fMail As Boolean

    Private _DelMoveList As fMain.DelMoveList = AddressOf fMain.MoveListItem

    ''' <summary>
    ''' Both passwords are only read here, tried in order by the fallback; nothing in this class
    ''' assigns them.
    ''' </summary>
    Private PassSubmit As String
    Private PassError As String

    Public Sub Unzip()
        ' Keeps the trailing backslash, e.g. "C:\in\a.zip" gives "C:\in\"; with no backslash
        ' LastIndexOf is -1 and folder becomes "".
        Dim folder As String = fullZip.Substring(0, fullZip.LastIndexOf("\") + 1)
        Dim zip As ZipFile = Nothing
        Try
            Dim cnt As Int16 = 0

            _DelMoveList(True, True, nameZip, "zip")

            Try
                Using zipPackage As Package = Package.Open(fullZip, FileMode.Open, FileAccess.Read)
                    For Each part As PackagePart In zipPackage.GetParts()
                        ' Part URIs begin with "/", so "/data/x.csv" becomes "data/x.csv" before
                        ' combining with folder.
                        Dim relativeName As String = part.Uri.OriginalString.Substring(1)
                        ' Here an escaping part is silently skipped, whereas the fallback below
                        ' rejects the whole archive.
                        If Not IsInsideFolder(folder, relativeName) Then
                            Continue For
                        End If
                        cnt += 1
                        Dim name As String = System.IO.Path.Combine(folder, relativeName)
                        Using outputStream As New FileStream(name, FileMode.Create)
                            Using partStream As Stream = part.GetStream()
                                Dim buffer As Byte()
                                Dim len As Long
                                ' The buffer is at most 4096 bytes; a zero-length part gets an
                                ' empty array, Read returns 0 and an empty file is created.
                                len = (If((partStream.Length < 4096), partStream.Length, 4096))
                                buffer = New Byte(CInt(len - 1)) {}

                                Dim assigned As Int32 = partStream.Read(buffer, 0, buffer.Length)

                                While assigned <> 0
                                    outputStream.Write(buffer, 0, assigned)
                                    assigned = partStream.Read(buffer, 0, buffer.Length)
                                End While
                            End Using
                        End Using
                    Next
                    zipPackage.Close()
                End Using
            Catch
                ' Any package failure forces the fallback; files already written stay on disk and
                ' are overwritten by ExtractAll.
                cnt = 0
            End Try

            ' Also true when the package opened but no part lay inside folder.
            If cnt = 0 Then
                zip = ZipFile.Read(fullZip)

                ' The whole archive is checked before anything is extracted, so one bad entry
                ' stops all extraction.
                For Each entry As ZipEntry In zip.Entries
                    If Not IsInsideFolder(folder, entry.FileName) Then
                        Throw New IOException("Zip entry '" & entry.FileName & "' resolves outside the extraction folder.")
                    End If
                Next

                ' If the second password also fails, the exception reaches the outer Catch.
                Try
                    zip.Password = PassSubmit
                    zip.ExtractAll(folder, True)
                Catch
                    zip.Password = PassError
                    zip.ExtractAll(folder, True)
                End Try

                Try
                    ' The open ZipFile holds the archive, so it is disposed before the delete and
                    ' set to Nothing so the outer Catch does not dispose it again.
                    zip.Dispose()
                    zip = Nothing
                    File.Delete(fullZip)
                Catch ex As Exception
                    sendMail("Zip Not Deleted", "Files were extracted but unable to delete the zip Package." & vbCrLf & vbCrLf & "PLEASE DELETE MANUALLY!", folder)
                End Try
            Else
                Try
                    File.Delete(fullZip)
                Catch ex As Exception
                    sendMail("Zip Not Deleted", "Files extracted but unable to delete the zip Package." & vbCrLf & vbCrLf & "PLEASE DELETE MANUALLY!", folder)
                End Try
            End If

            _DelMoveList(False, True, nameZip, "zip")
        Catch ex As Exception
            ' A ZipFile left open by a failed check or extraction is released before the move.
            If zip IsNot Nothing Then zip.Dispose()
            If ex.Message.ToLower.Contains("root element is missing") Then
                sendMail("Zip Extraction Error - Package not created by Grabber", ex.Message & vbCrLf & vbCrLf & "PLEASE TRY TO EXTRACT MANUALLY!", folder)
            Else
                sendMail("Zip Extraction Error", ex.Message & vbCrLf & vbCrLf & "PLEASE TRY TO EXTRACT MANUALLY!", folder)
            End If

            ' The failure call passes nameZip as the last argument where the success path passes
            ' "zip".
            _DelMoveList(False, False, nameZip, nameZip)
        Finally
            Try
                ' Runs on every path, including after a failure.
                If File.Exists(folder & "[Content_Types].xml") Then
                    File.Delete(folder & "[Content_Types].xml")
                End If
            Catch

            End Try
        End Try
    End Sub

    Private Shared Function IsInsideFolder(ByVal folder As String, ByVal relativeName As String) As Boolean
        ' An empty folder resolves to the current directory; the added separator stops "C:\in"
        ' from matching "C:\inbox\x" as a prefix.
        Dim basePath As String = Path.GetFullPath(If(folder = "", ".", folder))
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString) Then
            basePath &= Path.DirectorySeparatorChar
        End If
        Dim targetPath As String = Path.GetFullPath(Path.Combine(basePath, relativeName))
        ' Comparison ignores case, matching Windows path rules.
        Return targetPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub sendMail(ByVal mSubject As String, ByVal mBody As String, ByVal fPth As String)
        If fMail Then
            Dim Email As Boolean = False

            Dim em As New MailMessage

            Try
                em.From = New MailAddress("warehouse.auto@education.example", "Data Warehouse")
                em.ReplyToList.Add(New MailAddress("no_replies@education.example", "No Reply"))

                em.Subject = mSubject

                ' Every row whose DC column is "%" becomes a recipient; if none match, the default
                ' alert address is used instead.
                For Each dr As DataRow In dtWatchers.Rows
                    If dr("DC") = "%" Then
                        em.To.Add(New MailAddress(dr("EMail"), dr("Watcher")))
                        Email = True
                    End If
                Next

                If Email = False Then
                    em.To.Add(New MailAddress("warehouse.alerts@education.example", "Data Office"))
                End If

                em.Body &= "MONTH:    " & Tmonth.ToString & vbCrLf & vbCrLf
                em.Body &= "FILE:     " & nameZip & vbCrLf & vbCrLf

                If fPth <> "" Then
                    em.Body &= "PATH:     " & fPth & vbCrLf & vbCrLf & vbCrLf
                End If

                em.Body &= "MESSAGES: " & vbLf & vbLf & mBody

                em.Priority = MailPriority.Normal

                ' Declared as Object, so the property sets and Send below are late-bound.
                Dim smtp As Object = New SmtpClient(My.Settings.stSMTP)
                smtp.UseDefaultCredentials = False
                smtp.Credentials = New System.Net.NetworkCredential("SMTP_USER", My.Settings.stSMTPPass)
                ' Send errors are swallowed, so a mail failure never interrupts Unzip's error
                ' handling.
                smtp.Send(em)
            Catch
            End Try
        End If
    End Sub

End Class
