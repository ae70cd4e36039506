' Manages the folders whose paths sit in the labels of lstDirs, each paired by position with a
' FileSystemWatcher in lstFSWs. A label whose text is empty or "none" in any case counts as unset
' and is skipped throughout. createDirectories builds the working subfolders,
' checkErrorDirectories marks subfolders holding files with a Desktop.ini icon and tooltip,
' checkDirs reports whether any set folder exists, and switchWatchers points, enables or restarts
' the watchers.
Imports System.IO

Module modMultiDir
    Public lstDirs As New List(Of Label)
    ''' <summary>
    ''' switchWatchers uses the same index into this list as into lstDirs, so it needs at least as
    ''' many items.
    ''' </summary>
    Public lstFSWs As New List(Of IO.FileSystemWatcher)
    Public mi As Integer = 0

    ''' <summary>
    ''' Checks each folder whose label is not empty or "none" (any case). allDir False checks only
    ''' the errors subfolder; True also checks the upload-errors and previously-uploaded subfolders.
    ''' </summary>
    Public Sub checkErrorDirectories(ByVal allDir As Boolean)
        Try
            Dim Finish As Short
            Dim dpath As String = ""
            Dim ddesk As String = "\Desktop.ini"

            ' Passes map to subfolders: 1 errors, 2 upload errors, 3 previously uploaded; Finish 1
            ' stops after the first.
            If allDir Then Finish = 3 Else Finish = 1

            For Each oDir In lstDirs
                If oDir.Text.ToLower <> "none" And oDir.Text <> "" Then
                    For iPass As Short = 1 To Finish
                        Select Case iPass
                            Case 1
                                dpath = oDir.Text & fldrErrors
                            Case 2
                                dpath = oDir.Text & fldrUploadErrors
                            Case Else
                                dpath = oDir.Text & fldrUploadedPrev
                        End Select

                        If Directory.Exists(dpath) Then
                            ' A Desktop.ini inside a read-only folder makes Windows Explorer show
                            ' its icon and InfoTip, so the file is written and the folder marked
                            ' read-only only when the folder holds files.
                            If Directory.GetFiles(dpath).Length > 0 Then
                                If Not File.Exists(dpath + ddesk) Then

                                    Dim sOutputFile As New FileStream(dpath + ddesk, FileMode.Create)
                                    Dim objWriter As New StreamWriter(sOutputFile)

                                    objWriter.WriteLine("[.ShellClassInfo]")
                                    objWriter.WriteLine("IconFile=%SystemRoot%\system32\SHELL32.dll")
                                    ' The previously-uploaded folder gets its own icon and tip;
                                    ' both error folders share the other.
                                    If iPass = 3 Then
                                        objWriter.WriteLine("IconIndex=147")
                                        objWriter.WriteLine("IconResource=%SystemRoot%\system32\SHELL32.dll,147")
                                        objWriter.WriteLine("InfoTip=Files skipped because of Older/Overwrite setting")
                                    Else
                                        objWriter.WriteLine("IconIndex=77")
                                        objWriter.WriteLine("IconResource=%SystemRoot%\system32\SHELL32.dll,77")
                                        objWriter.WriteLine("InfoTip=There are Error Files in need of Attention")
                                    End If
                                    objWriter.Close()
                                    sOutputFile.Close()
                                    File.SetAttributes(dpath, FileAttributes.ReadOnly)
                                    ' SetAttributes replaces all attributes, so the ini ends up
                                    ' hidden only.
                                    File.SetAttributes(dpath + ddesk, FileAttributes.Hidden)
                                Else
                                    ' GetFiles also lists hidden files, so a count of 1 means the
                                    ' ini is the only file left and the marker is removed.
                                    If Directory.GetFiles(dpath).Length = 1 Then
                                        File.Delete(dpath + ddesk)
                                    End If
                                End If
                            Else
                                If File.Exists(dpath + ddesk) Then
                                    File.Delete(dpath + ddesk)
                                End If
                            End If
                        End If
                    Next
                End If
            Next


        Catch ex As Exception
            ' One failure ends the whole scan, leaving later folders and passes unchecked.
            MessageBox.Show(ex.Message, "Problem Checking Error Folders", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Creates the four subfolders under every folder not empty or set to "none", leaving existing
    ''' ones in place.
    ''' </summary>
    Public Sub createDirectories()
        For Each oDir In lstDirs
            If oDir.Text.ToLower <> "none" And oDir.Text <> "" Then
                ' Paths are joined by plain concatenation, so the label text and subfolder names
                ' must together form a valid path with no separator added.
                If Not IO.Directory.Exists(oDir.Text & fldrUploaded) Then IO.Directory.CreateDirectory(oDir.Text & fldrUploaded)
                If Not IO.Directory.Exists(oDir.Text & fldrUploadErrors) Then IO.Directory.CreateDirectory(oDir.Text & fldrUploadErrors)
                If Not IO.Directory.Exists(oDir.Text & fldrUploadedPrev) Then IO.Directory.CreateDirectory(oDir.Text & fldrUploadedPrev)
                If Not IO.Directory.Exists(oDir.Text & fldrErrors) Then IO.Directory.CreateDirectory(oDir.Text & fldrErrors)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True at the first set folder that exists, and False when no folder is set or none
    ''' exists.
    ''' </summary>
    Public Function checkDirs() As Boolean
        For Each item In lstDirs
            If Not item.Text.ToLower = "none" And Not item.Text = "" Then
                If IO.Directory.Exists(item.Text) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' dirs True points each set watcher at its label's folder and, with switch True, enables it,
    ''' while unset entries keep their old path; dirs False with switch True turns each running
    ''' watcher that has a path off and on again, and with switch False does nothing.
    ''' </summary>
    Public Sub switchWatchers(ByVal dirs As Boolean, ByVal switch As Boolean)
        If dirs Then
            For mi = 0 To lstDirs.Count - 1
                If Not lstDirs.Item(mi).Text.ToLower = "none" And Not lstDirs.Item(mi).Text = "" Then
                    lstFSWs.Item(mi).Path = lstDirs.Item(mi).Text
                    If switch Then lstFSWs.Item(mi).EnableRaisingEvents = True
                End If
            Next
        Else
            If switch Then
                For Each ofsw In lstFSWs
                    If ofsw.EnableRaisingEvents = True And Not ofsw.Path = "" Then
                        ofsw.EnableRaisingEvents = False
                        ofsw.EnableRaisingEvents = True
                    End If
                Next

            End If
        End If

    End Sub
End Module
