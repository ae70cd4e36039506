' Holds the shared state for an import run and the helpers around it: two SQL connections, the
' chosen month and year, and routines that lock, unlock and reset controls on fMain. MonthSelector
' and YearSelector fill Tmonth and Tyear, which CheckValidDate compares with the current month
' before an import goes ahead. LockStuff disables the month, year and two check boxes, and
' KillUpload with its default argument re-enables them, clears the dsWTF and dsATF tables and
' closes both connections. Settings move between My.Settings and the Login and fMain forms.
Imports Ionic.Zip
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Sql
Imports System.Data
Imports System.Net.NetworkInformation
Imports Microsoft.VisualBasic.FileIO

Module modLURITS
    Public connTo As New SqlConnection
    Public connToArchived As New SqlConnection
    Public da As New OleDbDataAdapter
    Public dasql As New SqlDataAdapter
    Public ds As New DataSet
    Public LRecordset As ADODB.Recordset

    Public connDatabase, connDistribution, connArchivedDatabase As String
    Public TableArray() As String
    Public Tmonth As Integer
    Public TableSelected As Boolean = False
    Public SchoolEmis As String = ""


#Region "Password Switch"
    Public vPwd As String = "<PASSWORD_A>"

    ''' <summary>
    ''' Flips the passed value between two fixed strings and stores the result in vPwd; any input
    ''' other than the second string, including an empty one, becomes the second string.
    ''' </summary>
    Public Sub passwordSwitch(ByRef thePass As String)
        If thePass = "<PASSWORD_B>" Then
            thePass = "<PASSWORD_A>"
        Else
            thePass = "<PASSWORD_B>"
        End If
        vPwd = thePass

    End Sub
#End Region

#Region "Connection To db"
    Private Sub connectToServer(ByVal conString As String)

    End Sub
#End Region

#Region "Table Selection"
    ''' <summary>
    ''' Kept as text and converted with CDbl in CheckValidDate, so it must hold a number by then or
    ''' the conversion throws.
    ''' </summary>
    Public Tyear As String = "0"

    Public Sub YearSelector(ByVal sYr As String)
        Tyear = sYr
    End Sub
    ''' <summary>
    ''' Matching is exact and case-sensitive on English month names; anything else, including an
    ''' empty string, falls back to the current month.
    ''' </summary>
    Public Sub MonthSelector(ByVal sMnth As String)

        Select Case sMnth
            Case "January"
                Tmonth = 1
            Case "February"
                Tmonth = 2
            Case "March"
                Tmonth = 3
            Case "April"
                Tmonth = 4
            Case "May"
                Tmonth = 5
            Case "June"
                Tmonth = 6
            Case "July"
                Tmonth = 7
            Case "August"
                Tmonth = 8
            Case "September"
                Tmonth = 9
            Case "October"
                Tmonth = 10
            Case "November"
                Tmonth = 11
            Case "December"
                Tmonth = 12
            Case Else
                Tmonth = Now.Month
        End Select
    End Sub

    ''' <summary>
    ''' Encodes both dates as year*100+month so one integer comparison orders them: month 12 of a
    ''' year gives a value ending in 12, still below month 1 of the next year because the year part
    ''' adds 100. With Tyear at its default "0", only the month remains and the check passes.
    ''' </summary>
    Public Function CheckValidDate() As Boolean
        Dim ThisMonth As Short = Date.Now.Month
        Dim ThisYear As Short = DateTime.Now.Year
        Dim currentDate As Integer = (ThisYear * 100) + ThisMonth
        Dim impDate As Integer = (CDbl(Tyear) * 100) + Tmonth
        If impDate <= currentDate Then
            Return True
        Else
            ' A future date passes only when the user answers Yes; the default button is No, so
            ' pressing Enter refuses.
            If MessageBox.Show("WARNING: The Import Month/Year is in the future.", "Are you sure you want to import for a date in the future?", _
                               MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
#End Region

#Region "Locking Stuff down."
    ''' <summary>
    ''' KillUpload without safety re-enables these same four controls.
    ''' </summary>
    Public Sub LockStuff()
        fMain.ddbMonth.Enabled = False
        fMain.ddbYear.Enabled = False
        fMain.cbFreestate.Enabled = False
        fMain.cbSpecial.Enabled = False
    End Sub

    ''' <summary>
    ''' True resets the bar and labels to their empty values; False sizes the bar by the row count
    ''' of the "Tables" table in dsWTF, which must already exist or the access throws.
    ''' </summary>
    Public Sub LockStuffArchiving(ByVal enableIt As Boolean)
        fMain.gbArch.Enabled = enableIt
        fMain.gbArchiveData.Enabled = enableIt
        fMain.gbProc.Enabled = enableIt
        fMain.gbProc.Enabled = enableIt

        fMain.pbArchiveData.Value = 0
        If enableIt Then
            fMain.pbArchiveData.Maximum = 0
            fMain.lblTA1.Text = "0"
            fMain.lblTA2.Text = "0"
            fMain.lblArchiveTable.Text = "No Table"
        Else
            fMain.pbArchiveData.Maximum = dsWTF.Tables("Tables").Rows.Count
            fMain.lblTA2.Text = fMain.pbArchiveData.Maximum.ToString
        End If
    End Sub
#End Region

#Region "Killing code & Kill Settings"
    Public ucArchTables As Boolean = False
    Public connTimeout As Integer = 1000

    ''' <summary>
    ''' With safety True only the upload timer is stopped and all other state is kept; the default
    ''' also unlocks the controls, empties the import tables and closes both connections.
    ''' </summary>
    Public Sub KillUpload(Optional ByVal safety As Boolean = False)
        If fMain.tmUpload.Enabled = True Then
            fMain.tmUpload.Stop()
        End If

        If safety = False Then
            fMain.ddbMonth.Enabled = True
            fMain.ddbYear.Enabled = True
            fMain.cbFreestate.Enabled = True
            fMain.cbSpecial.Enabled = True

            dtLatestImport.Clear()

            ' The DataTableCollection returns Nothing for a missing name, so each table is checked
            ' before Clear.
            If Not dsWTF.Tables("Tables") Is Nothing Then
                dsWTF.Tables("Tables").Clear()
            End If

            If Not dsWTF.Tables("Fields") Is Nothing Then
                dsWTF.Tables("Fields").Clear()
            End If

            If Not dsATF.Tables("Tables") Is Nothing Then
                dsATF.Tables("Tables").Clear()
            End If

            If Not dsATF.Tables("Fields") Is Nothing Then
                dsATF.Tables("Fields").Clear()
            End If

            If connTo.State <> ConnectionState.Closed Then
                connTo.Close()
            End If

            If connToArchived.State <> ConnectionState.Closed Then
                connToArchived.Close()
            End If
        End If
    End Sub
#End Region

#Region "Save/Load Settings"
    ''' <summary>
    ''' A failure anywhere, such as no selected year leaving SelectedItem as Nothing, skips the
    ''' remaining assignments and Save and shows a warning instead.
    ''' </summary>
    Public Sub saveTheSettings()
        Try
            My.Settings.stlArch = Login.pArchived.Enabled
            My.Settings.stlSQL = Login.pSQLAuthentication.Enabled

            My.Settings.stMonth = fMain.ddbMonth.SelectedIndex
            My.Settings.stYear = fMain.ddbYear.SelectedItem.ToString

            ' Empty directory labels leave the stored path unchanged rather than clearing it.
            If fMain.lblDir1.Text <> "" Then My.Settings.stDir1 = fMain.lblDir1.Text
            If fMain.lblDir2.Text <> "" Then My.Settings.stDir2 = fMain.lblDir2.Text
            If fMain.lblDir3.Text <> "" Then My.Settings.stDir3 = fMain.lblDir3.Text
            If fMain.lblDir4.Text <> "" Then My.Settings.stDir4 = fMain.lblDir4.Text
            If fMain.lblDir5.Text <> "" Then My.Settings.stDir5 = fMain.lblDir5.Text

            My.Settings.Save() 'Saves setting
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Saving Settings", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try


    End Sub

    Public Sub loadLoginSettings()
        Try
            Login.txtServerName.Text = My.Settings.stlServer
            Login.txtDatabaseName.Text = My.Settings.stlDB
            Login.txtArchiveDatabase.Text = My.Settings.stlDBArch
            Login.txtUserName.Text = My.Settings.stlSQLUser

            ' Each click handler runs only when the panel's state differs from the saved one, with
            ' this routine's name as sender; the colon keeps Focus inside the single-line If, so
            ' the password box gets focus only when the SQL handler ran.
            If Not Login.pArchived.Enabled = My.Settings.stlArch Then Login.pbArch_Click("loadLoginSettings", Nothing)
            If Not Login.pSQLAuthentication.Enabled = My.Settings.stlSQL Then Login.pbSQL_Click("loadLoginSettings", Nothing) : Login.txtPassword.Focus()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Loading Login Settings", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try


    End Sub
#End Region

End Module
