Imports System.Data.SqlClient


Public Class Login
    Dim tvSC As Int16 = 0

    Private Sub Label1_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        End
    End Sub

    Private Function ValidateTextBoxes() As Boolean
        ' Only "" and a single space count as empty. Longer runs of spaces pass.
        If txtServerName.Text = "" Or txtServerName.Text = " " Then
            MsgBox("Server", MsgBoxStyle.Information)
            Return False
        End If
        If txtDatabaseName.Text = "" Or txtDatabaseName.Text = " " Then
            MsgBox("Database", MsgBoxStyle.Information)
            Return False
        End If
        ' The archive name is required only while the archive panel is enabled.
        If (txtArchiveDatabase.Text = "" Or txtArchiveDatabase.Text = " ") And pArchived.Enabled Then
            MsgBox("Archive Database name Empty", MsgBoxStyle.Information)
            Return False
        End If
        ' This rule applies only when archiving is on.
        If txtArchiveDatabase.Text = txtDatabaseName.Text And pArchived.Enabled Then
            MsgBox("Main Database and Archive Database can not have the same name", MsgBoxStyle.Information)
            Return False
        End If
        If (txtUserName.Text = "" Or txtUserName.Text = " ") And pSQLAuthentication.Enabled Then
            MsgBox("UserName", MsgBoxStyle.Information)
            Return False
        End If
        If (txtPassword.Text = "" Or txtPassword.Text = " ") And pSQLAuthentication.Enabled Then
            MsgBox("Password", MsgBoxStyle.Information)
            Return False
        End If

        Return True

    End Function


    Private Sub btnEnter_Click(sender As Object, e As EventArgs) Handles btnEnter.Click


        Dim canCreate As Object = False

        Try

            If Not ValidateTextBoxes() Then
                Exit Sub
            End If

            SAMSL.Serverip = txtServerName.Text
            SAMSL.Sdatabasename = txtDatabaseName.Text
            SAMSL.sArchiveDatabaseName = txtArchiveDatabase.Text
            SAMSL.Susername = txtUserName.Text
            SAMSL.Spassword = txtPassword.Text

            ' Each string ends with ";" so the credential pairs appended below parse as separate
            ' keys.
            connTo.ConnectionString = "Server=" & SAMSL.Serverip & ";Database=" & SAMSL.Sdatabasename & ";Connection Timeout=45;"
            connDistribution = "Server=" & SAMSL.Serverip & ";Database=distribution" & ";Connection Timeout=45;"
            connToArchived.ConnectionString = "Server=" & SAMSL.Serverip & ";Database=" & SAMSL.sArchiveDatabaseName & ";Connection Timeout=45;"
            If pSQLAuthentication.Enabled Then
                connTo.ConnectionString = connTo.ConnectionString & "User ID=" & SAMSL.Susername & "; Password=" & SAMSL.Spassword & ";Trusted_Connection=False;Persist Security Info=True;"
                connDistribution = connDistribution & "User ID=" & SAMSL.Susername & "; Password=" & SAMSL.Spassword & ";Trusted_Connection=False;"
                connToArchived.ConnectionString = connToArchived.ConnectionString & "User ID=" & SAMSL.Susername & "; Password=" & SAMSL.Spassword & ";Trusted_Connection=False;Persist Security Info=True;"
            Else
                connTo.ConnectionString = connTo.ConnectionString & "Trusted_Connection=True;"
                connDistribution = connDistribution & "Trusted_Connection=True;"
                connToArchived.ConnectionString = connToArchived.ConnectionString & "Trusted_Connection=True;"
                ' With Windows authentication, the current Windows account name is kept in
                ' SAMSL.Susername.
                SAMSL.Susername = System.Security.Principal.WindowsIdentity.GetCurrent().Name.ToString()
            End If
            connDatabase = SAMSL.Sdatabasename
            connArchivedDatabase = SAMSL.sArchiveDatabaseName

            SAMSL.ConnToString = connTo.ConnectionString


            connTo.Open()


            SAMSL.tv = TestVersion(SAMSL.Sdatabasename, connTo)

            ' On "False", TestVersion has already shown its message, so the form only closes the
            ' connection and stays open.
            If SAMSL.tv = "False" Then
                connTo.Close()
                Exit Sub
            ElseIf SAMSL.tv = "NoTables" Then
                fMain.Show()
                Me.Hide()
                Exit Sub
            End If
            ' This is set only after the main database passes. An exception raised after this
            ' point is treated as an archive problem and leads to the offer to create the archive.
            canCreate = True


            If pArchived.Enabled Then
                connToArchived.Open()

                If TestVersion(SAMSL.sArchiveDatabaseName, connToArchived) = "False" Then
                    connTo.Close()
                    connToArchived.Close()
                    Exit Sub
                End If
            End If

            fMain.Show()
            Me.Hide()

        Catch ex As Exception

            Dim errorMessage As String = ex.Message

            ' The offer to create the archive appears only when archiving is on and the main
            ' database has already passed.
            If canCreate And pArchived.Enabled Then
                connTo.Close()
                If MessageBox.Show("Please ensure that the name of the archived database is correct and that the login credentials are valid." & vbNewLine & vbNewLine & "If the name and credentials are correct, then the database might not exist." &
                                   vbNewLine & vbNewLine & "Do you want to try and create the Archive Database now?", "Archive Connection Problem", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button3) = Windows.Forms.DialogResult.Yes Then
                    CreateArch()
                End If
            Else

                ' The user-facing hint is chosen by matching lower-cased text inside the SqlClient
                ' error message.
                If errorMessage.ToLower().Contains("an error has") Then
                    MsgBox("Please ensure that the Server name or IP Address is correct.", MsgBoxStyle.Information, "CALDEMEX_to_Lurits")
                ElseIf errorMessage.ToLower().Contains("cannot open") Then
                    ' A missing database's message also says "The login failed", so it is told
                    ' apart first.
                    MsgBox("Please ensure that Database name is correct.", MsgBoxStyle.Information, "CALDEMEX_to_Lurits")
                ElseIf errorMessage.ToLower().Contains("login failed") Then
                    MsgBox("Please ensure that the User name and Password is correct.", MsgBoxStyle.Information, "CALDEMEX_to_Lurits")
                Else
                    MsgBox("Please ensure that information provided is correct" & ex.Message, MsgBoxStyle.Information, "CALDEMEX_to_Lurits")
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Creates the archive database over a connection built from the main connection string. It
    ''' then compares collations and, when they match, retries the login.
    ''' </summary>
    Private Sub CreateArch()

        Dim warehouseCollation As String = ""
        Dim archiveCollation As String = ""

        Dim sc As New SqlConnection("Server=" & SAMSL.Serverip)

        If pSQLAuthentication.Enabled Then
            sc.ConnectionString = connTo.ConnectionString & "; User ID=" & SAMSL.Susername & "; Password=" & SAMSL.Spassword & ";Trusted_Connection=False;"
        Else
            sc.ConnectionString = connTo.ConnectionString & ";Trusted_Connection=True;"
        End If
        Try
            Dim sCom As SqlCommand = sc.CreateCommand
            sCom.CommandText = sp_CreateArch(txtArchiveDatabase.Text)
            If sc.State <> ConnectionState.Open Then sc.Open()
            sCom.ExecuteNonQuery()
            ' getCollation closes each connection in its Finally block. A failed read returns an
            ' error text, so a failure also shows up here as a mismatch.
            warehouseCollation = getCollation(connTo)
            archiveCollation = getCollation(connToArchived)
            If warehouseCollation <> archiveCollation Then
                MessageBox.Show("The Archive Database has been Created." & vbNewLine & vbNewLine & _
                                "The Collation settings of the Server and the Warehouse Database do not Match!" & vbNewLine & vbNewLine & _
                                "To ensure Successful Archiving you have to manually change the ARCHIVE database Collation from '" & archiveCollation & "' to '" & warehouseCollation & "' in SQL Server before creating any tables.", _
                                "Database Created - Collation Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' On a collation mismatch the method exits before ucArchTables is set and before
                ' the login is retried.
                Exit Sub
            End If
            ucArchTables = True
            MessageBox.Show("Remember to Update/Create the tables and fields before Archiving any information.", "Archive Database " & txtArchiveDatabase.Text & " Created!", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Running the login again tests the new archive database and opens the main window if
            ' it passes.
            btnEnter_Click(Nothing, Nothing)

        Catch ex As Exception
            If ex.Message.Contains("already exists") Then
                MessageBox.Show(ex.Message, "Database Exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            If sc.State <> ConnectionState.Closed Then sc.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Opens cCon if needed and always leaves it closed, whatever state it was in before.
    ''' </summary>
    Private Function getCollation(ByRef cCon As SqlConnection) As String
        Try
            Dim colCmd As New SqlCommand(sp_Collate(cCon.Database.ToString), cCon)
            If cCon.State <> ConnectionState.Open Then cCon.Open()
            Return colCmd.ExecuteScalar()
        Catch ex As Exception
            Return "Error Getting" & cCon.Database.ToString & "'s Collation"
        Finally
            If cCon IsNot Nothing AndAlso cCon.State <> ConnectionState.Closed Then cCon.Close()
        End Try
    End Function

    Private Sub txtPassword_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPassword.KeyPress
        ' Enter in the password box starts the same login as the Continue button.
        If e.KeyChar = ChrW(Keys.Enter) Then
            btnEnter_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' The Enabled state of pArchived is the archiving on/off flag that validation and login read.
    ''' The image only mirrors it.
    ''' </summary>
    Public Sub pbArch_Click(sender As Object, e As EventArgs) Handles pbArch.Click, lArchive.Click
        If pArchived.Enabled Then
            pbArch.BackgroundImage = My.Resources.Res.cb_empty
            pArchived.Enabled = False
            pArchived.BorderStyle = BorderStyle.Fixed3D
            txtArchiveDatabase.Focus()
        Else
            pbArch.BackgroundImage = My.Resources.Res.cb_full
            pArchived.Enabled = True
            pArchived.BorderStyle = BorderStyle.None
        End If
    End Sub

    Private Sub pbArch_MouseEnter(sender As Object, e As EventArgs) Handles pbArch.MouseEnter, lArchive.MouseEnter
        pbArch.Size = New Size(21, 21)
    End Sub

    Private Sub pbArch_MouseLeave(sender As Object, e As EventArgs) Handles pbArch.MouseLeave, lArchive.MouseLeave
        pbArch.Size = New Size(20, 20)
    End Sub
    ''' <summary>
    ''' The Enabled state of pSQLAuthentication selects SQL authentication over Windows
    ''' authentication in btnEnter_Click.
    ''' </summary>
    Public Sub pbSQL_Click(sender As Object, e As EventArgs) Handles pbSQL.Click, lSQL.Click
        If pSQLAuthentication.Enabled Then
            pbSQL.BackgroundImage = My.Resources.Res.cb_empty
            pSQLAuthentication.Enabled = False
            pSQLAuthentication.BorderStyle = BorderStyle.Fixed3D
            txtUserName.Focus()
        Else
            pbSQL.BackgroundImage = My.Resources.Res.cb_full
            pSQLAuthentication.Enabled = True
            pSQLAuthentication.BorderStyle = BorderStyle.None
        End If
    End Sub

    Private Sub pbSQL_MouseEnter(sender As Object, e As EventArgs) Handles pbSQL.MouseEnter, lSQL.MouseEnter
        pbSQL.Size = New Size(21, 21)
    End Sub

    Private Sub pbSQL_MouseLeave(sender As Object, e As EventArgs) Handles pbSQL.MouseLeave, lSQL.MouseLeave
        pbSQL.Size = New Size(20, 20)
    End Sub

    ''' <summary>
    ''' Returns "True", "False" or "NoTables" as a string, and the caller branches on these exact
    ''' values. Snapshot isolation is switched on here for any database checked. The version table
    ''' is read only when dBase is the main database.
    ''' </summary>
    Private Function TestVersion(dBase As String, ByRef dConn As SqlConnection) As String

        Try
            theTrans = dConn.BeginTransaction(IsolationLevel.ReadUncommitted)
            Dim sc As New SqlCommand
            sc.CommandText = "SELECT snapshot_isolation_state_desc from sys.databases where name = @DB"
            sc.Parameters.AddWithValue("DB", dBase)
            sc.Connection = dConn
            sc.Transaction = theTrans
            If sc.ExecuteScalar <> "ON" Then
                sc.Parameters.Clear()
                ' Doubling "]" keeps the name inside the brackets even when it contains that
                ' character.
                sc.CommandText = "ALTER DATABASE [" & dBase.Replace("]", "]]") & "] SET ALLOW_SNAPSHOT_ISOLATION ON"
                ' ALTER DATABASE is run outside the transaction, so the transaction is committed
                ' and detached from the command first.
                theTrans.Commit()
                sc.Transaction = Nothing
                sc.ExecuteNonQuery()
            End If
            ' The transaction is committed here only when the ALTER branch did not already commit
            ' it.
            If sc.Transaction IsNot Nothing Then theTrans.Commit()
        Catch exx As Exception
            If exx.Message.Contains("permission to alter") Then
                MsgBox("The user does not have the appropriate permissions to ALTER the Database", MsgBoxStyle.Information, "CaltaTra")
                Return "False"
            ElseIf Not exx.Message.Contains("SqlTransaction has completed") Then
                MsgBox("You must use SQL server 2005 or later", MsgBoxStyle.Information, "CaltaTra")
                Return "False"
            End If
        End Try

        Try
            If dBase = txtDatabaseName.Text Then
                Dim dbVersion As String = ""
                Dim sc As New SqlCommand
                theTrans = dConn.BeginTransaction(IsolationLevel.ReadUncommitted)
                sc.CommandText = "SELECT TOP 1 [Version] from [WarehouseUploadVersion]"
                sc.Connection = dConn
                sc.Transaction = theTrans
                dbVersion = sc.ExecuteScalar()
                theTrans.Commit()
                ' lVersion.Text is "Major.Minor" from Login_Load, for example "3.7". The stored
                ' version must match that text exactly.
                If dbVersion = lVersion.Text Then
                    Return "True"
                ElseIf SAMSL.tvS Then

                    MsgBox("The selected database uses another version (v" & dbVersion & ") of this upload tool. " & vbNewLine & _
                           "Skipping version check.", MsgBoxStyle.Information, "CaltaTra")
                    Return "True"
                Else
                    MsgBox("The selected database uses another version (v" & dbVersion & ") of this upload tool. " & vbNewLine & _
                           "Please update your upload tool or update the WarehouseUploadVersion table in the warehouse", MsgBoxStyle.Information, "CaltaTra")
                    Return "False"
                End If

            End If
            Return "True"
        Catch ex As Exception
            ' A missing table is reported as "NoTables". The caller then opens the main window
            ' without checking the archive database.
            If ex.Message.Contains("Invalid object") Then
                MsgBox("Unable to check the upload version. " & vbNewLine & "Please ensure the the database tables exist.", MsgBoxStyle.Information, "CaltaTra")
                Return "NoTables"
            Else
                MsgBox(ex.Message, MsgBoxStyle.Information, "Version Check Error")
                Return "False"
            End If
        Finally
            If theTrans IsNot Nothing Then theTrans.Dispose()
        End Try


    End Function

    Private Sub Login_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lVersion.Text = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
        loadLoginSettings()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)
        dMsgBox.netWork = True
        dMsgBox.ShowDialog()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        If MessageBox.Show("Do you want to Reset your User Settings to their Default Values?", "Restore Defaults", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            ' Reset and Save persist the defaults, and Reload refreshes them before
            ' loadLoginSettings reapplies them to the controls.
            My.Settings.Reset()
            My.Settings.Save()
            My.Settings.Reload()
            loadLoginSettings()
        End If
    End Sub

    ''' <summary>
    ''' Three Ctrl key-downs in a row toggle SAMSL.tvS and swap the button image. Any other key
    ''' resets the count to zero.
    ''' </summary>
    Private Sub btnEnter_KeyDown(sender As Object, e As KeyEventArgs) Handles btnEnter.KeyDown
        If e.KeyCode = Keys.ControlKey Then
            tvSC += 1
            If SAMSL.tvS And tvSC = 3 Then
                tvSC = 0
                SAMSL.tvS = False
                btnEnter.Image = My.Resources.Res.rArrow21
            ElseIf Not SAMSL.tvS And tvSC = 3 Then
                tvSC = 0
                SAMSL.tvS = True
                btnEnter.Image = My.Resources.Res.et25
            End If
        Else
            tvSC = 0
        End If
    End Sub
End Class
