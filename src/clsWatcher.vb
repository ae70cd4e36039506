' Processes one submitted Access database per ReComp call. It reads the file's EMIS code, can look
' up the official school name on SQL Server, can strip line breaks from address fields, and can
' compact and/or rename the file with JetComp.exe. The caller sets fullDB, nameDB, dbPass and the
' Ren, Fix, Rep and fMail flags first; ReComp then runs GetDBEMIS, GetSchoolInfo, RemRet and
' CompactRenameDB in that order, collecting progress in msg. Files whose EMIS code or school
' lookup fails, or whose compact times out, are moved to the fldrErrors subfolder beside the
' source. Each run ends by appending msg to a log and, on failure, mailing it.
Imports System.IO
Imports System.Timers

Public Class clsWatcher
    ''' <summary>
    ''' Takes the server and credentials from SAMSL.ConnToString but forces the catalog to "data";
    ''' cmdName, openDCon and CloseDCon all share this one connection.
    ''' </summary>
    Private connData As New SqlClient.SqlConnection(New SqlClient.SqlConnectionStringBuilder(SAMSL.ConnToString) With {.InitialCatalog = "data"}.ConnectionString)
    Public cmdName As New SqlClient.SqlCommand("sp_SchoolInfo", connData)
    ''' <summary>
    ''' fullDB is the database's full path and nameDB the text used in messages and as the file name
    ''' in the errors folder; both must be set before ReComp.
    ''' </summary>
    Friend fullDB, nameDB As String
    ''' <summary>
    ''' Ren, Fix and Rep choose which steps ReComp runs: the name lookup with rename, the address
    ''' clean-up, and the JetComp compact.
    ''' </summary>
    Friend Ren, Fix, Rep As Boolean
    Friend msg As String
    Friend fMail As Boolean
    Friend dbPass As String
    ''' <summary>
    ''' fDest and nn hold the target path and file name; siName, siMail and dbEMIS are filled by
    ''' GetSchoolInfo and GetDBEMIS and later read by sendMail.
    ''' </summary>
    Private fDest, nn, dbEMIS, siName, siMail As String
    Private sameName As Boolean
    Dim _DelMoveList As fMain.DelMoveList = AddressOf fMain.MoveListItem
    ''' <summary>
    ''' Runs alongside the JetComp process; compTime_Tick stops it near the time limit, and
    ''' CompactRenameDB reads Enabled to tell a finished compact from a timeout.
    ''' </summary>
    Private compTime As New System.Timers.Timer
    Private iSec As Integer
    Private CRed As Boolean
    ''' <summary>
    ''' GetDBEMIS decides among three branches: "Emis" goes on to lookup, fix and compact; "noEmis"
    ''' or any other text (an exception message) sends the file to the errors folder and flags an
    ''' error mail.
    ''' </summary>
    Sub ReComp()
        Dim sendErrorMail As Boolean = False
        ' Folder part of fullDB including the trailing backslash, e.g. "C:\in\a.mdb" gives
        ' "C:\in\"; the log, the errors folder and the renamed file are all placed relative to it.
        Dim fP As String = fullDB.Substring(0, fullDB.LastIndexOf("\") + 1)
        Dim schOK As Boolean = True

        msg = vbCrLf & Date.Now.ToString
        Dim s = GetDBEMIS(fullDB)
        msg &= "    -  " & nameDB & getSize(fullDB) & vbCrLf
        If s = "Emis" Then 'has EMIS
            fDest = fullDB
            nn = nameDB
            _DelMoveList(True, True, nameDB, "")
            ' Clears a read-only flag so the later update, delete and move steps can write to the
            ' file.
            Dim att = File.GetAttributes(fullDB)
            If (att And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                att = RemoveAttribute(att, FileAttributes.ReadOnly)
                File.SetAttributes(fullDB, att)
            End If
            If Ren Then
                schOK = GetSchoolInfo(dbEMIS)
                If schOK Then
                    ' Target name is the upper-cased school name, a space, the EMIS code and
                    ' ".mdb".
                    nn = siName & " " & dbEMIS & ".mdb"
                    fDest = fP & nn
                    ' Case-insensitive, so a file already carrying its official name sets sameName
                    ' and skips both the fix and the compact.
                    If fullDB.ToLower = fDest.ToLower Then sameName = True
                Else
                    _DelMoveList(True, False, nameDB, "")
                    msg &= "    -  Unable to get official name." & vbCrLf
                End If
            End If
            ' schOK stays True when Ren is off, so without a lookup the fix and compact still run
            ' under the original name.
            If Not sameName Then
                If schOK Then
                    If Fix Then
                        If Not RemRet(fullDB) Then
                            _DelMoveList(True, False, nameDB, "")
                            msg &= "     -   Unable to fix Addresses." & vbCrLf
                        End If
                    End If
                    If Ren Or Rep Then
                        ' Checks stopIT before the compact starts, so a stop request skips the
                        ' long-running step.
                        If Not stopIT Then
                            If Not sameName Then
                                CompactRenameDB()
                                ' CRed becomes True only after a successful compact or rename, so
                                ' any other outcome of CompactRenameDB triggers the error mail.
                                sendErrorMail = Not CRed
                            Else
                                msg &= Date.Now.ToString & "    -  Previously renamed, skipped Compact & Repair"
                                _DelMoveList(False, True, nameDB, nn)
                            End If
                        Else
                            msg &= Date.Now.ToString & "    -  Operation Cancelled by User."
                            _DelMoveList(True, True, nameDB, "white")
                        End If
                    Else
                        msg &= Date.Now.ToString & "    -  Done"
                        _DelMoveList(False, True, nameDB, nn)
                    End If
                Else 'Schoolinfo
                    sendErrorMail = True
                    msg &= "    -  Please first correct the EMIS, skipped Address Fix & Compact/Repair"
                    MoveITinClass(fullDB, fP & fldrErrors & "\" & nameDB)
                    _DelMoveList(False, False, nameDB, nameDB)
                End If 'schInfo (Getting the EMIS)
            Else
                msg &= "    -  Previously renamed, skipped Address Fix & Compact/Repair"
                _DelMoveList(False, True, nameDB, nn)
            End If

        ElseIf s = "noEmis" Then 'no EMIS
            sendErrorMail = True
            _DelMoveList(False, False, nameDB, nameDB)
            MoveITinClass(fullDB, fP & fldrErrors & "\" & nameDB)
            msg &= Date.Now.ToString & "    -  Unable to get EMIS Number." & vbCrLf & vbCrLf
        Else 'Some Error in sourcing EMIS.
            sendErrorMail = True
            _DelMoveList(False, False, nameDB, nameDB)
            MoveITinClass(fullDB, fP & fldrErrors & "\" & nameDB)
            msg &= Date.Now.ToString & "    -  GetDBEMIS: " & s & vbCrLf & vbCrLf
        End If
        ' Written for every outcome, including successes; the mail goes out only for the failure
        ' branches.
        WriteThread(msg, logName, fP)
        If sendErrorMail Then sendMail("COMPACT RENAME ERROR", msg, fP & fldrErrors & "\")
    End Sub
    ''' <summary>
    ''' Bitwise removal, e.g. ReadOnly|Archive (1|32 = 33) with ReadOnly removed gives 33 And Not 1
    ''' = 32.
    ''' </summary>
    Private Shared Function RemoveAttribute(ByVal attributes As FileAttributes, ByVal attributesToRemove As FileAttributes) As FileAttributes
        Return CType(attributes And (Not attributesToRemove), FileAttributes)
    End Function
    ''' <summary>
    ''' Returns "Emis" and sets dbEMIS when General_Info yields a code, "noEmis" when it yields no
    ''' row, or the exception message on any failure; the connection is always closed in Finally.
    ''' </summary>
    Private Function GetDBEMIS(ByVal dbSource As String) As String
        Dim res As String = ""
        Dim oldb As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dbSource & ";Jet OLEDB:Database Password=" & dbPass & ";")
        Dim oCmd As New System.Data.OleDb.OleDbCommand("Select Count(*) from General_Info", oldb)
        Try
            Try
                ' A failed open is retried once after passwordSwitch(dbPass), with the connection
                ' string rebuilt from dbPass; a second failure reaches the outer Catch and its
                ' message becomes the result.
                If oldb.State <> ConnectionState.Open Then oldb.Open()
            Catch ex As Exception
                passwordSwitch(dbPass)
                With oldb
                    .ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dbSource & ";Jet OLEDB:Database Password=" & dbPass & ";"
                    If oldb.State <> ConnectionState.Open Then oldb.Open()
                End With
            End Try
            ' When General_Info holds more than one row, the first row is copied to a scratch
            ' table, the original emptied and refilled from it, leaving exactly one row for the
            ' EmisCode read below.
            If Convert.ToInt16(oCmd.ExecuteScalar) > 1 Then
                With oCmd
                    .CommandText = "SELECT TOP 1 General_Info.* INTO General_Info2 FROM General_Info"
                    .ExecuteNonQuery()
                    .CommandText = "DELETE * FROM General_Info"
                    .ExecuteNonQuery()
                    .CommandText = "INSERT INTO General_Info SELECT General_Info2.* FROM General_Info2"
                    .ExecuteNonQuery()
                    .CommandText = "DROP TABLE General_Info2"
                    .ExecuteNonQuery()
                End With
            End If

            oCmd.CommandText = "Select EmisCode from General_Info"
            ' An empty table makes ExecuteScalar return Nothing, which gives "noEmis".
            If oCmd.ExecuteScalar IsNot Nothing Then
                dbEMIS = oCmd.ExecuteScalar.ToString()
                res = "Emis"
            Else
                res = "noEmis"
            End If

        Catch ex As Exception
            res = ex.Message
        Finally
            If oldb.State <> ConnectionState.Closed Then
                oldb.Close()
            End If
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Returns True when every Learner_Info and Parent_Info row with a CR or LF in any address
    ''' field has been rewritten; any exception returns False, and updates already executed stay in
    ''' the file.
    ''' </summary>
    Private Function RemRet(ByVal dbPath As String) As Boolean
        Dim oldb As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dbPath & ";Jet OLEDB:Database Password=" & dbPass & ";")
        Dim oCmd As New Data.OleDb.OleDbCommand("SELECT ID, Address1, Address2, Address3 FROM Learner_Info  WHERE (((InStr([Address1],Chr(13)))>0)) OR (((InStr([Address2],Chr(13)))>0)) OR (((InStr([Address3],Chr(13)))>0)) OR (((InStr([Address1],Chr(10)))>0)) OR (((InStr([Address2],Chr(10)))>0)) OR (((InStr([Address3],Chr(10)))>0));", oldb)
        Dim oDa As New System.Data.OleDb.OleDbDataAdapter(oCmd)
        Try
            If oldb.State <> ConnectionState.Open Then oldb.Open()
            Dim dsAddr As New DataSet
            ' The adapter holds oCmd, so changing CommandText before the second Fill loads the
            ' parent rows into table "P" through the same command.
            oDa.Fill(dsAddr, "L")
            oCmd.CommandText = "SELECT ParentID, StreetAddress1, StreetAddress2, StreetAddress3, PostalAddress1, PostalAddress2,PostalAddress3 FROM Parent_Info WHERE (((InStr([StreetAddress1],Chr(13)))>0)) OR (((InStr([StreetAddress2],Chr(13)))>0)) OR (((InStr([StreetAddress3],Chr(13)))>0)) OR (((InStr([StreetAddress1],Chr(10)))>0) OR ((InStr([PostalAddress1],Chr(10)))>0)) OR (((InStr([StreetAddress2],Chr(10)))>0) OR ((InStr([PostalAddress2],Chr(10)))>0)) OR (((InStr([StreetAddress3],Chr(10)))>0) OR ((InStr([PostalAddress3],Chr(10)))>0)) OR (((InStr([PostalAddress1],Chr(13)))>0)) OR (((InStr([PostalAddress2],Chr(13)))>0)) OR (((InStr([PostalAddress3],Chr(13)))>0));"
            oDa.Fill(dsAddr, "P")
            For Each r As DataRow In dsAddr.Tables("L").Rows
                ' OleDb binds "?" placeholders by position, so the AddWithValue calls must follow
                ' the column order in the SQL; the parameter names are not used for matching.
                oCmd.CommandText = "UPDATE Learner_Info SET Address1 = ?, Address2 = ?, Address3 = ? WHERE ID = ?"
                oCmd.Parameters.Clear()
                ' Only CR+LF pairs are removed, e.g. "12 Main St" & vbCrLf & "Unit 3" becomes "12
                ' Main StUnit 3".
                oCmd.Parameters.AddWithValue("@Address1", r("Address1").ToString.Replace(vbCrLf, ""))
                oCmd.Parameters.AddWithValue("@Address2", r("Address2").ToString.Replace(vbCrLf, ""))
                oCmd.Parameters.AddWithValue("@Address3", r("Address3").ToString.Replace(vbCrLf, ""))
                oCmd.Parameters.AddWithValue("@ID", r("ID"))
                oCmd.ExecuteNonQuery()
            Next
            For Each r As DataRow In dsAddr.Tables("P").Rows
                oCmd.CommandText = "UPDATE Parent_Info SET StreetAddress1 = ?, StreetAddress2 = ?, StreetAddress3 = ?, PostalAddress1 = ?, PostalAddress2 = ?, PostalAddress3 = ? WHERE ParentID = ?"
                oCmd.Parameters.Clear()
                oCmd.Parameters.AddWithValue("@StreetAddress1", r("StreetAddress1").ToString.Replace(vbCrLf, ""))
                oCmd.Parameters.AddWithValue("@StreetAddress2", r("StreetAddress2").ToString.Replace(vbCrLf, ""))
                oCmd.Parameters.AddWithValue("@StreetAddress3", r("StreetAddress3").ToString.Replace(vbCrLf, ""))
                oCmd.Parameters.AddWithValue("@PostalAddress1", r("PostalAddress1").ToString.Replace(vbCrLf, ""))
                oCmd.Parameters.AddWithValue("@PostalAddress2", r("PostalAddress2").ToString.Replace(vbCrLf, ""))
                oCmd.Parameters.AddWithValue("@PostalAddress3", r("PostalAddress3").ToString.Replace(vbCrLf, ""))
                oCmd.Parameters.AddWithValue("@ParentID", r("ParentID"))
                oCmd.ExecuteNonQuery()
            Next
            Return True
        Catch ex As Exception
            Return False
        Finally
            oDa.Dispose()
            If oldb.State <> ConnectionState.Closed Then
                oldb.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_SchoolInfo for the EMIS code and the current year and succeeds only when exactly one
    ''' row comes back; zero or several rows, a closed connection or an exception all return False.
    ''' </summary>
    Private Function GetSchoolInfo(ByVal EMIS As String) As Boolean
        Dim oDap = New SqlClient.SqlDataAdapter
        Dim dt = New DataTable
        Try
            dt.Clear()
            With cmdName
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .Parameters.AddWithValue("@EMIS", EMIS)
                .Parameters.AddWithValue("@Year", DateTime.Now.Year.ToString)
            End With
            oDap.SelectCommand = cmdName
            If openDCon() Then
                oDap.Fill(dt)
                If dt.Rows.Count = 1 Then
                    ' Slashes, backslashes and apostrophes are stripped because siName becomes
                    ' part of the renamed file path.
                    siName = dt.Rows(0).Item("School_Name:").ToString.Replace("/", "").Replace("\", "").Replace("'", "").ToUpper
                    siMail = dt.Rows(0).Item("email").ToString.Replace("/", "").Replace("\", "").Replace("'", "").ToUpper
                    Return True
                End If
                Return False
            End If
            Return False
        Catch ex As Exception
            Return False
        Finally
            oDap.Dispose()
            ' Closes the shared connData whatever the outcome, so the next lookup reopens it
            ' through openDCon.
            CloseDCon()
        End Try
    End Function
    Private Sub WriteThread(ByVal msg As String, ByVal LogFileName As String, ByVal logPath As String)
        Try
            ' One writer at a time: watcher threads appending together would write over each other.
            SyncLock GetType(clsWatcher)
                Dim fs As New FileStream(logPath & LogFileName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
                Dim s As New StreamWriter(fs)
                s.Write(msg)
                s.WriteLine()
                s.Close()
            End SyncLock
        Catch ex As Exception
            ' When the main log is locked, the message goes to log2Name instead; the name check
            ' stops recursion once log2Name is the one in use.
            If ex.Message.Contains("being used by another process") Then
                If LogFileName <> log2Name Then
                    WriteThread(msg, log2Name, logPath)
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Deletes an existing destination first because File.Move throws when the target exists; a
    ''' move blocked by a file lock is queued in toMoveS/toMoveD, and any other failure is dropped.
    ''' </summary>
    Private Sub MoveITinClass(ByVal pSource As String, ByVal pDest As String)
        Try
            If File.Exists(pDest) Then File.Delete(pDest)
            File.Move(pSource, pDest)
        Catch ex As Exception
            If ex.Message.Contains("used by another process") Then
                Dim i As Integer = toMoveS.GetUpperBound(0) + 1
                ReDim Preserve toMoveS(i), toMoveD(i)
                toMoveS(i - 1) = pSource
                toMoveD(i - 1) = pDest
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Compacts fullDB into "&lt;target&gt;_Temp.mdb" with JetComp.exe when Rep is set, otherwise
    ''' only moves it to the target name; msg records the outcome and CRed is set True only on
    ''' success.
    ''' </summary>
    Sub CompactRenameDB()
        Dim fDestTem As String
        Try
            If fullDB <> fDest Then
                If Path.GetFileNameWithoutExtension(fullDB) <> (nn) Then
                    If System.IO.File.Exists(fDest) Then
                        System.IO.File.Delete(fDest)
                    End If
                End If
            End If
            ' E.g. "C:\in\X 123.mdb" becomes "C:\in\X 123_Temp.mdb"; any leftover temp file is
            ' deleted so JetComp can create it.
            fDest = fDest.Substring(0, fDest.LastIndexOf(".")) & "_Temp.mdb"
            If File.Exists(fDest) Then
                File.Delete(fDest)
            End If
            If Rep Then
                AddHandler compTime.Elapsed, AddressOf Me.compTime_Tick
                compTime.Enabled = True
                compTime.Interval = 1000
                compTime.Start()
                ' Shell waits up to cTime seconds for JetComp to exit while compTime counts in the
                ' background.
                Shell(Application.StartupPath & "\JetComp.exe -src:""" & fullDB & """ -dest:""" & fDest & """ -w""" & dbPass & """", AppWinStyle.Hide, True, cTime * 1000)
                ' The timer still running means JetComp finished before the limit and no stop was
                ' requested; then the original is deleted and the temp file takes the final name.
                If compTime.Enabled And Not stopIT Then
                    fDestTem = fDest.Replace("_Temp", "")
                    compTime.Stop()
                    File.Delete(fullDB)
                    File.Move(fDest, fDestTem)
                    CRed = True
                    Dim sfi = New FileInfo(fDestTem)
                    msg &= Date.Now.ToString & "    -  " & fDestTem & vbCrLf & " (" & sfi.Length.ToString & "KB)"
                    _DelMoveList(False, True, nameDB, nn)
                Else
                    msg &= Date.Now.ToString
                    If stopIT Then
                        msg &= "    -  Stopped by User" & vbCrLf
                        _DelMoveList(True, True, nameDB, "white")
                    Else
                        Dim errDir As String = fullDB.Substring(0, fullDB.LastIndexOf("\") + 1) & fldrErrors & "\"
                        msg &= "    -  Compact & Repair Timeout at " & cTime & " seconds, please try through Access." & vbCrLf
                        msg &= errDir & nameDB & vbCrLf
                        _DelMoveList(False, False, nameDB, nameDB)
                        MoveITinClass(fullDB, errDir & nameDB)
                    End If

                End If
            Else
                ' Without a compact the file is moved twice, to the _Temp path and then to the
                ' final name, reusing the same naming as the compact path.
                If Ren And Not sameName Then
                    File.Move(fullDB, fDest)
                    File.Move(fDest, fDest.Replace("_Temp", ""))
                    CRed = True
                    msg &= Date.Now.ToString & "    -  " & fDest.Replace("_Temp", "") & vbCrLf
                End If
            End If
        Catch ex As Exception
            msg &= "Compact Rename Error: " & ex.Message & vbCrLf
            ' "another process" and "stopped by user" failures get a retry note; sendMail looks
            ' for "NO NEED TO CONTACT" to leave the school off the recipients.
            If ex.Message.ToLower.Contains("another process") Or ex.Message.ToLower.Contains("stopped by user") Then
                msg &= vbCrLf & "NO NEED TO CONTACT THE SCHOOL AT THIS STAGE! HEAD OFFICE WILL RETRY THE IMPORT." & vbCrLf
            Else
                msg &= vbCrLf & "NOT POSSIBLE TO IMPORT THIS DATABASE, SCHOOL RE-SUBMISSION NEEDED. " & vbCrLf
            End If
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Adds Interval/1000 seconds per tick, one second at the 1000 ms interval; with cTime = 60 the
    ''' 50th tick clears CRed and stops the timer, which CompactRenameDB then reads as a timeout.
    ''' </summary>
    Private Sub compTime_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.iSec += Me.compTime.Interval / 1000
            If Me.iSec >= cTime - 10 Then
                CRed = False
                Me.compTime.Stop()
            End If
        Catch ex As Exception
            dMsgBox.netWork = True
            dMsgBox.lblTitle.Text = "Timer Error!"
            dMsgBox.lblText.Text = ex.Message
            If dMsgBox.Visible = False Then dMsgBox.ShowDialog()
        End Try
    End Sub
    ''' <summary>
    ''' Opens the shared connection only when it is closed and reports whether it ended up open.
    ''' </summary>
    Function openDCon() As Boolean
        If connData.State = ConnectionState.Closed Then connData.Open()
        If connData.State = ConnectionState.Open Then
            Return True
        Else
            Return False
        End If
    End Function
    Sub CloseDCon()
        If connData.State = ConnectionState.Open Then
            connData.Close()
        End If
    End Sub
    ''' <summary>
    ''' Does nothing unless fMail is set, and any failure while building or sending the mail is
    ''' swallowed.
    ''' </summary>
    Private Sub sendMail(ByVal mSubject As String, ByVal mBody As String, ByVal fPth As String)
        If fMail Then
            Dim hs As Boolean = False
            Dim wn As String = ""
            Dim msg As System.Net.Mail.MailMessage
            msg = New System.Net.Mail.MailMessage
            Try
                msg.From = New System.Net.Mail.MailAddress("warehouse@schools.example", "EMIS Warehouse")
                msg.ReplyToList.Add(New System.Net.Mail.MailAddress("no_replies@schools.example", "No Reply"))
                msg.Subject = mSubject
                ' wn becomes the first DC value containing "dc" that also appears in the path;
                ' that office's watchers become recipients.
                For Each dr As DataRow In dtWatchers.Rows
                    If dr("DC").ToString.ToLower.Contains("dc") Then
                        If fPth.ToLower.Contains(dr("DC").ToString.ToLower) Then
                            wn = dr("DC")
                            Exit For
                        End If
                    End If
                Next
                ' siMail is filled only by GetSchoolInfo, so without a successful lookup the
                ' school is not addressed.
                If Not mBody.Contains("NO NEED TO CONTACT") AndAlso siMail IsNot Nothing AndAlso siMail.Contains("@") Then
                    msg.To.Add(New System.Net.Mail.MailAddress(siMail, siName))
                    hs = True
                End If
                For Each r As DataRow In dtWatchers.Rows
                    ' Rows with DC "%" get every mail, as CC when an office matched and as main
                    ' recipients otherwise.
                    If r("DC") = "%" Then
                        If wn <> "" Then
                            msg.CC.Add(New System.Net.Mail.MailAddress(r("EMail"), r("Watcher")))
                        Else
                            msg.To.Add(New System.Net.Mail.MailAddress(r("EMail"), r("Watcher")))
                            hs = True
                        End If
                    ElseIf wn <> "" Then
                        If r("DC") = wn Then
                            msg.To.Add(New System.Net.Mail.MailAddress(r("EMail"), r("Watcher")))
                            hs = True
                        End If
                    End If
                Next
                Try
                    ' Rows.Find needs a primary key on dtWatchersCircuit; an extra CC is added for
                    ' the row matching dbEMIS, and any lookup failure just skips it.
                    If dtWatchersCircuit.Rows.Count > 0 Then
                        Dim key() = {dbEMIS}
                        Dim dr As DataRow = dtWatchersCircuit.Rows.Find(key)
                        If dr IsNot Nothing Then
                            msg.CC.Add(New System.Net.Mail.MailAddress(dr("EMail")))
                        End If
                    End If
                Catch ex As Exception

                End Try

                ' hs records whether anyone was put on the To line; if not, the fallback address
                ' is added so the mail is still deliverable.
                If Not hs Then
                    msg.To.Add(New System.Net.Mail.MailAddress("emis.office@mail.example", "EMIS"))
                End If
                msg.Body &= "MONTH:    " & Tmonth.ToString & vbCrLf & vbCrLf
                msg.Body &= "FILE:     " & nameDB & vbCrLf & vbCrLf
                If fPth <> "" Then msg.Body &= "PATH:     " & fPth & vbCrLf & vbCrLf & vbCrLf
                msg.Body &= "MESSAGES: " & vbLf & vbLf & mBody
                msg.Priority = System.Net.Mail.MailPriority.Normal

                Dim smtp As Object = New System.Net.Mail.SmtpClient(My.Settings.stSMTP)
                With smtp
                    .UseDefaultCredentials = False
                    .Credentials = New System.Net.NetworkCredential("EMIS", My.Settings.stSMTPPass)
                    .Send(msg)
                    .Dispose()
                End With
                msg.Dispose()

            Catch ex As Exception
            End Try
        End If
    End Sub
End Class
