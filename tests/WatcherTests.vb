Imports System.Reflection
Imports Microsoft.Win32
Imports Mono.Data.Sqlite
Imports System.Text.RegularExpressions
Imports WinApp = System.Windows.Forms.Application

''' <summary>Watcher (tab tpAuto): folders, Start's checks, zips, database checks, Errors and Omissions.</summary>
Public Class WatcherTests
    ''' <summary>
    ''' SignInFS adds this server name to the hosts file so it resolves to this machine. Signing in
    ''' under this name is what the watcher treats as the Free State server.
    ''' </summary>
    Private Const FS As String = "dbserver1.example"
    ''' <summary>
    ''' The current month and year, for example a month name and four-digit year, in invariant
    ''' culture. Folders whose path holds it pass Start's month-and-year question; the plain/in
    ''' case, which lacks it, gets that question.
    ''' </summary>
    Private Shared ReadOnly Period As String = Now.ToString("MMMM yyyy", Globalization.CultureInfo.InvariantCulture)

    Private Shared Function F() As CaltaTra.fMain
        Return MainTests.Main()
    End Function
    ''' <summary>
    ''' Searches the main window and all nested controls by name and casts the first match. It
    ''' throws if nothing matches, and it must run on the UI thread.
    ''' </summary>
    Private Shared Function C(Of T As Control)(name As String) As T
        Return DirectCast(F.Controls.Find(name, True)(0), T)
    End Function
    ''' <summary>
    ''' The texts are sorted so that assertions do not depend on the order in which the watcher
    ''' added the items.
    ''' </summary>
    Private Shared Function Items(lv As String) As String()
        Return C(Of ListView)(lv).Items.Cast(Of ListViewItem).Select(Function(x) x.Text).OrderBy(Function(x) x).ToArray
    End Function
    ''' <summary>
    ''' Wraps Items in UI.Ask so that test code off the UI thread can read a list view.
    ''' </summary>
    Private Shared Function Listed(lv As String) As String()
        Return UI.Ask(Function() Items(lv))
    End Function
    ''' <summary>
    ''' Reaches private instance fields of fMain through reflection; it returns Nothing for an
    ''' unknown name.
    ''' </summary>
    Private Shared Function Field(name As String) As FieldInfo
        Return GetType(CaltaTra.fMain).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function
    ''' <summary>
    ''' Returns only the file names, sorted, so they can be compared as a whole array.
    ''' </summary>
    Private Shared Function Names(dir As String) As IEnumerable(Of String)
        Return Directory.GetFiles(dir).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x)
    End Function

    ''' <summary>Signs in at a Free State server name (mapped here), uploads off, the boxes set, ticks every
    ''' second; JetComp linked where the program looks (beside the running exe: the test host's).</summary>
    Private Shared Sub SignInFS(Optional fix As Boolean = False, Optional ren As Boolean = False, Optional rep As Boolean = False)
        ' The line is appended only once, so repeated sign-ins do not grow the hosts file.
        If Not File.ReadAllText("/etc/hosts").Contains(FS) Then File.AppendAllText("/etc/hosts", "127.0.0.1 " & FS & vbLf)
        Dim jc = Path.Combine(WinApp.StartupPath, "JetComp.exe")
        ' The program looks for JetComp beside the startup exe, so a symbolic link is made there
        ' to the copy in the test's base directory. The link is made only when it is missing.
        If Not File.Exists(jc) Then Process.Start("ln", "-s """ & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JetComp.exe") & """ """ & jc & """").WaitForExit()
        Db.SignIn(Db.NewWarehouse("Wat"), server:=FS)
        UI.Run(Sub()
                   ' Uploads and mail are turned off, so the watcher only works on the files in
                   ' the folder.
                   C(Of CheckBox)("cbUpload").Checked = False : C(Of CheckBox)("cbFMail").Checked = False
                   C(Of CheckBox)("cbFix").Checked = fix : C(Of CheckBox)("cbRen").Checked = ren : C(Of CheckBox)("cbRep").Checked = rep
                   Field("ListTime").SetValue(F, 1)
               End Sub)
        ' The folder dialog is answered OK, so the SelectedPath that Browse sets becomes the
        ' chosen folder. Any other modal form returns False and is left open.
        UI.OnDialog = Function(d)
                          If d.GetType.Name <> "DialogForm" Then Return False
                          d.DialogResult = DialogResult.OK : Return True
                      End Function
    End Sub

    ''' <summary>Browses dir into folder slot i (the folder dialog answers OK).</summary>
    Private Shared Sub Browse(i As Integer, dir As String)
        ' The selected tab decides which of the folder slots the browse button fills.
        F.tcDirs.SelectedIndex = i
        ' The path is set on the dialog before it opens. The OK answer in OnDialog then keeps it.
        CType(Field("_fbd1").GetValue(F), FolderBrowserDialog).SelectedPath = dir
        UI.Click(C(Of Button)("brnBrowseDir"))
    End Sub

    ''' <summary>Starts the watcher on dir, runs until done (a minute at most), then halts timers and threads.</summary>
    Private Shared Sub Watch(dir As String, done As Func(Of Boolean))
        ' Everything runs in one UI.Run, so the DoEvents loop lets the program's timers and its
        ' workers' Invoke calls run on the UI thread while the test waits.
        UI.Run(Sub()
                   Browse(0, dir)
                   UI.Click(C(Of Button)("btnStartDir"))
                   Dim t = Now.AddSeconds(60)
                   ' Polls done every 50 ms, and gives up after 60 seconds even if done never
                   ' becomes true.
                   While Not done() AndAlso Now < t : WinApp.DoEvents() : Threading.Thread.Sleep(50) : End While
                   ' The timers are stopped so that no new scan or upload starts after done is
                   ' reached.
                   F.tmUpdate.Stop() : F.tmUpload.Stop()
               End Sub)
        ' The worker threads are joined after the UI call returns, because a Join on the UI thread
        ' would block the Invoke calls they make. Empty slots are skipped, and each join waits up
        ' to 30 seconds.
        For Each th In CaltaTra.modWatcher.theThreads.Concat({CaltaTra.modWatcher.theZThread})
            If th IsNot Nothing Then th.Join(30000)
        Next
    End Sub

    Private Shared Function Mdb(dir As String, name As String, emis As String, Optional extraSql As String = "") As String
        Return School.Make(Path.Combine(dir, name), emis, "School " & emis, extraSql)
    End Function

    <Fact>
    Public Sub FoldersAreChosenOnceOpenedInExplorerAndCleared()
        ' Both folders sit under a Period folder. The marker file shows up in the Explorer listing
        ' that the test checks at the end.
        Dim d1 = School.TempDir("dirs/" & Period & "/one"), d2 = School.TempDir("dirs/" & Period & "/two")
        File.WriteAllText(Path.Combine(d1, "marker.mdb"), "")
        ' explorer.exe on PATH first: records its arguments, then runs the Explorer stand-in found after it
        Dim bin = School.TempDir("explorer"), out = Path.Combine(bin, "out"), path0 = Environment.GetEnvironmentVariable("PATH")
        ' The script writes its arguments to out, then runs the next explorer.exe found on the
        ' original PATH and appends that program's output.
        File.WriteAllText(Path.Combine(bin, "explorer.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" > '" & out & "'" & vbLf & "PATH='" & path0 & "' explorer.exe ""$@"" >> '" & out & "'" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(bin, "explorer.exe") & """").WaitForExit()
        SignInFS()
        Dim msgs As New List(Of String)
        ' The PATH change lasts only around the UI run. Finally restores it even when an assertion
        ' fails.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & path0)
        Try
            UI.Run(Sub()
                       Browse(0, d1)
                       Browse(1, d1)
                       ' Choosing slot 1's folder again for slot 2 is refused, so slot 2 stays
                       ' None and the refusal is recorded as the only message.
                       Assert.Equal("None", F.lblDir2.Text)
                       Browse(1, d2)
                       Assert.Equal({d1 & "\", d2 & "\"}, {F.lblDir1.Text, F.lblDir2.Text})
                       ' Filled slots show images 1 and 2. A cleared slot goes back to image 0, as
                       ' checked after Clear All.
                       Assert.Equal({1, 2}, {F.tpD1.ImageIndex, F.tpD2.ImageIndex})
                       ' Clicking the label opens its folder in Explorer. The loop waits up to 20
                       ' seconds for the listing that names the marker.
                       UI.Click(F.lblDir1)
                       Dim t = Now.AddSeconds(20)
                       While Not (File.Exists(out) AndAlso File.ReadAllText(out).Contains("marker")) AndAlso Now < t : WinApp.DoEvents() : Threading.Thread.Sleep(50) : End While
                       ' btnC2 clears slot 2 only, and slot 1 keeps its folder.
                       UI.Click(C(Of Button)("btnC2"))
                       Assert.Equal({d1 & "\", "None"}, {F.lblDir1.Text, F.lblDir2.Text})
                       Browse(2, d2)
                       F.tcDirs.SelectedIndex = 0
                       UI.Click(C(Of Button)("btnClearAll"))
                       Assert.Equal({"None", "None", "None"}, {F.lblDir1.Text, F.lblDir2.Text, F.lblDir3.Text})
                       Assert.Equal(0, F.tpD3.ImageIndex)
                       ' The messages are copied inside this run because the next UI call clears
                       ' UI.Messages.
                       msgs.AddRange(UI.Messages)
                   End Sub)
        Finally
            Environment.SetEnvironmentVariable("PATH", path0)
        End Try
        Assert.Equal({"Aleady Selected!: Directory [1] already has this path selected, please select another path."}, msgs)
        Assert.Equal(d1 & vbLf & "marker.mdb" & vbLf, File.ReadAllText(out))
    End Sub

    <Theory>
    <InlineData("", "No Directory Selected!")>
    <InlineData("plain/in", "Are the Directories, Month & Year Correct?")>
    <InlineData("future", "Are you sure you want to import for a date in the future?|Wrong Import date")>
    Public Sub StartChecksTheFolderThePeriodAndTheDate(folder As String, expected As String)
        SignInFS()
        UI.Run(Sub()
                   ' The next year is added to the year list and December is chosen. The folder is
                   ' named for that month, so only the future-date question can fire.
                   If folder = "future" Then
                       F.ddbYear.Items.Add(Now.Year + 1) : F.ddbYear.SelectedItem = Now.Year + 1 : F.ddbMonth.SelectedIndex = 11
                       folder = "December " & (Now.Year + 1) & "/in"
                   End If
                   If folder <> "" Then Browse(0, School.TempDir("start/" & folder))
                   UI.Click(C(Of Button)("btnStartDir"))
                   Assert.False(F.tmUpdate.Enabled)
                   Assert.Equal("&Start", C(Of Button)("btnStartDir").Text)
               End Sub, DialogResult.No)
        ' Only the captions are compared. The future case expects two boxes in order: the
        ' question, then the Wrong Import date notice after the No.
        Assert.Equal(expected.Split("|"c), UI.Messages.Select(Function(m) m.Split(":"c)(0)))
    End Sub

    <Fact>
    Public Sub ZipPackagesInAFolderAreExtracted()
        Dim dir = School.TempDir("zips/" & Period & "/in"), work = School.TempDir("zipwork")
        Using z As New Ionic.Zip.ZipFile(Path.Combine(dir, "package.zip"))
            ' The content-types entry gives package.zip the shape of a package; plain.zip holds
            ' only the database. The test expects both to be extracted.
            z.AddEntry("[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""mdb"" ContentType=""application/octet-stream"" /></Types>")
            z.AddFile(Mdb(work, "packaged.mdb", "600000001"), "") : z.Save()
        End Using
        Using z As New Ionic.Zip.ZipFile(Path.Combine(dir, "plain.zip"))
            z.AddFile(Mdb(work, "Plain School.mdb", "600000002"), "") : z.Save()
        End Using
        SignInFS()
        Watch(dir, Function() Items("lvDest").Length = 2)
        Assert.Equal({"packaged.mdb", "Plain School.mdb"}, Listed("lvDest"))
        ' The zips are gone from the folder, and the extracted databases sit beside the Log.txt
        ' that the watcher writes.
        Assert.Equal({"Log.txt", "packaged.mdb", "Plain School.mdb"}, Names(dir))
        ' The log has one Done line for each extracted database, two in all.
        Assert.Equal(2, Regex.Matches(File.ReadAllText(Path.Combine(dir, "Log.txt")), "    -  Done").Count)
    End Sub

    <Fact>
    Public Sub DatabasesKeepOneGeneralInfoRowAndAreFixedRenamedAndCompacted()
        ' A 9 followed by the time down to hundredths of a second gives each run its own EMIS. Any
        ' old address row for that EMIS is deleted first.
        Dim emis = "9" & Now.ToString("HHmmssff")
        Db.Exec("data", "DELETE FROM [96Address] WHERE Computer = @p0", emis)
        ' The address row supplies the official name. Green/Valley Primary becomes the file name
        ' GREENVALLEY PRIMARY followed by the EMIS, without the slash and in capitals.
        Db.Exec("data", "INSERT INTO [96Address] (Computer, [School_Name:], EMail, DataYear) VALUES (@p0, 'Green/Valley Primary', 'gv@schools.example', @p1)", emis, Now.Year)
        Dim dir = School.TempDir("recomp/" & Period & "/in")
        ' A second General_Info row is added, and the addresses get CR LF pairs. The checks below
        ' expect one row with the EMIS and addresses without the line breaks.
        Mdb(dir, "sub 1.mdb", emis, "INSERT INTO General_Info VALUES ('x', 'y', '2026-01-01 00:00:00');" &
            "CREATE TABLE Parent_Info (ParentID INTEGER, StreetAddress1 TEXT, StreetAddress2 TEXT, StreetAddress3 TEXT, PostalAddress1 TEXT, PostalAddress2 TEXT, PostalAddress3 TEXT);" &
            "UPDATE Learner_Info SET Address1 = 'Plot 5' || char(13, 10) || 'Farm', Address3 = 'Town' || char(13, 10);INSERT INTO Parent_Info VALUES (1, 'St' || char(13, 10) || 'Two', '', '', '', 'PO' || char(13, 10) || 'Box', '');")
        ' Fix, rename and repair are all turned on for this run.
        SignInFS(True, True, True)
        Dim final = "GREENVALLEY PRIMARY " & emis & ".mdb"
        Watch(dir, Function() Items("lvDest").Contains(final))
        Assert.Equal({final}, Listed("lvDest"))
        Assert.Equal({final, "Log.txt"}, Names(dir))
        Using c As New SqliteConnection("Data Source=" & Path.Combine(dir, final)), cmd As New SqliteCommand("SELECT EmisCode FROM General_Info", c)
            Dim t As New DataTable : c.Open() : t.Load(cmd.ExecuteReader())
            Assert.Equal({emis}, t.Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
            cmd.CommandText = "SELECT Address1, Address3, StreetAddress1, PostalAddress2 FROM Learner_Info, Parent_Info" ' Fix took the CR LF out
            t = New DataTable : t.Load(cmd.ExecuteReader())
            Assert.Equal({"Plot 5Farm", "Town", "StTwo", "POBox"}, t.Rows(0).ItemArray)
        End Using
        Dim log = File.ReadAllText(Path.Combine(dir, "Log.txt"))
        Assert.Contains("    -  sub 1.mdb (", log)
        ' The log gives the renamed file's full path, then CR LF and its size in KB inside
        ' parentheses.
        Assert.Matches("    -  " & Regex.Escape(dir & "\" & final) & "\r\n \(\d+KB\)", log)
        Assert.DoesNotContain("Unable", log)
    End Sub

    <Fact>
    Public Sub DatabasesThatFailGoToErrorsWithTheirLogLine()
        Dim dir = School.TempDir("fail/" & Period & "/in")
        ' There are three failures: a database with no General_Info row, a file that is not a
        ' database, and an EMIS with no address row.
        Mdb(dir, "empty.mdb", "1", "DELETE FROM General_Info;")
        File.WriteAllText(Path.Combine(dir, "junk.mdb"), "not a database")
        Mdb(dir, "stranger.mdb", "999999999")
        SignInFS(True, True, True)
        ' Failed files are listed in lvUploaded and moved into an Errors subfolder.
        Watch(dir, Function() Items("lvUploaded").Length = 3)
        Assert.Equal({"empty.mdb", "junk.mdb", "stranger.mdb"}, Listed("lvUploaded"))
        Assert.Equal({"empty.mdb", "junk.mdb", "stranger.mdb"}, Names(Path.Combine(dir, "Errors")))
        Dim log = File.ReadAllText(Path.Combine(dir, "Log.txt"))
        Assert.Matches("empty.mdb \(\d+KB\)\r\n[^\r]*    -  Unable to get EMIS Number.", log)
        Assert.Matches("junk.mdb \(\d+KB\)\r\n[^\r]*    -  GetDBEMIS: \S", log)
        Assert.Contains("stranger.mdb (", log)
        ' A missing official name skips the address fix and the compact step, and the log says so.
        Assert.Contains("    -  Unable to get official name." & vbCrLf & "    -  Please first correct the EMIS, skipped Address Fix & Compact/Repair", log)
    End Sub

    <Theory>
    <InlineData("2.0.4", "Errors and Omissions Missing: Unable to find the Errors and Omissions Program")>
    <InlineData("2.0.3", "Errors and Submissions: The Errors and Omissions Program v2.0.4 or greater is required for this feature.")>
    Public Sub ErrorsAndOmissionsCheckEndsInItsMessage(version As String, expected As String)
        ' The uninstall entry under HKLM gives the program's display name and version. With 2.0.4
        ' the check goes on and fails to find the program, while 2.0.3 stops at the version.
        Const key = "Software\Microsoft\Windows\CurrentVersion\Uninstall\CaltaTraTestEO"
        Using k = Registry.LocalMachine.CreateSubKey(key)
            k.SetValue("DisplayName", "ErrorsOmissionsSubmissions") : k.SetValue("DisplayVersion", version)
        End Using
        Try
            SignInFS()
            UI.Run(Sub()
                       UI.Click(C(Of CheckBox)("cbEO"))
                       ' After either message the box stays unchecked.
                       Assert.False(C(Of CheckBox)("cbEO").Checked)
                   End Sub)
            Assert.Equal({expected}, UI.Messages)
            Assert.Equal("", CaltaTra.modWatcher.ErrorsOmissionsPath)
        Finally
            ' Finally removes the test's registry key whatever the outcome.
            Registry.LocalMachine.DeleteSubKeyTree(key)
        End Try
    End Sub
End Class
