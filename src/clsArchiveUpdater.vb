' Brings the archive database's tables and columns in line with the warehouse schema before
' archiving. updateArchive walks each row of dsWTF's Tables table. It creates a table missing from
' dsATF through addTable, or compares the columns of an existing one in checkFields. Both turn
' schema rows into SQL text with build and send it to the archive connection through executeA.
' Counts of added tables and of added or altered columns are kept in instance fields and shown on
' fMain labels, and errors go to message boxes through Trap.
Imports CaltaTra.modWatcher
Imports CaltaTra.modLURITS
Imports CaltaTra.fMain
Imports CaltaTra.Login
Imports System.Data

Public Class clsArchiveUpdater
    ''' <summary>
    ''' These counters last as long as the instance, so repeated updateArchive calls keep adding to
    ''' the label totals; only tProgress is reset for each run.
    ''' </summary>
    Dim cAltered As Integer = 0
    Dim cAdded As Integer = 0
    Dim tAdded As Integer = 0
    Dim tProgress As Integer = 0

    Public Sub updateArchive()

        If dsWTF.Tables.Count = 0 Then ' If we didn't retrieve the warehouse schema, there is no point in trying to archive!
            If Not getTables("Warehouse") Then
                MsgBox("Unable to retrieve Warehouse table/field names", MsgBoxStyle.Information, "Tables/Fields")
                Exit Sub
            ElseIf Login.pArchived.Enabled Then
                If Not getTables("Archive") Then
                    MsgBox("Unable to retrieve Archive table/field names", MsgBoxStyle.Information, "Tables/Fields")
                    Exit Sub
                End If
            End If
        End If

        fMain.lblAction.Text = "UPDATING TABLES AND FIELDS"
        fMain.lblAction.Refresh()

        Dim aTable As DataRow = Nothing
        Dim wTable As DataRow


        tProgress = 0
        fMain.lblT1.Text = tProgress.ToString
        fMain.lblT1.Refresh()

        fMain.pbArch.Value = 0
        ' Maximum equals the table count, so the single increment per table ends exactly at full.
        fMain.pbArch.Maximum = dsWTF.Tables("Tables").Rows.Count
        fMain.lblT2.Text = dsWTF.Tables("Tables").Rows.Count.ToString
        fMain.lblT2.Refresh()
        
        For Each wTable In dsWTF.Tables("Tables").Rows
            fMain.lblTable.Text = wTable.Item("table_name").ToString
            fMain.lblTable.Refresh()

            ' Rows.Find by one value needs a primary key on dsATF's Tables table; it returns
            ' Nothing when the warehouse table has no archive counterpart.
            aTable = dsATF.Tables("Tables").Rows.Find(wTable.Item("table_name").ToString)

            If Not aTable Is Nothing Then
                checkFields(aTable.Item(0).ToString)
            Else
                addTable(wTable.Item("table_name").ToString)
            End If

            fMain.pbArch.Value += 1
            tProgress += 1
            fMain.lblT1.Text = tProgress.ToString
            fMain.lblT1.Refresh()
        Next

        fMain.lblAction.Text = "Done"
        fMain.lblAction.Refresh()
        
    End Sub

    Private Sub checkFields(ByVal t As String)
        Try
            If fMain.lblTable.Text <> t Then
                fMain.lblTable.Text = t
                fMain.lblTable.Refresh()
            End If

            Dim wField As DataRow
            Dim aField As DataRow
            Dim Altqueries As String = ""

            ' ky(1) declares two slots, filled as table then column, which matches the two-part
            ' key that Rows.Find on dsATF's Fields table requires.
            Dim ky(1) As String
            ky(0) = t

            For Each wField In dsWTF.Tables("Fields").Select("TableName = '" & t & "'")
                If wField.Item("ColumnName").ToString.ToLower <> "rowguid" Then
                    ky(1) = wField.Item("ColumnName").ToString

                    aField = dsATF.Tables("Fields").Rows.Find(ky)

                    If Not aField Is Nothing Then

                        If wField.Item("TypeName") = aField.Item("TypeName") Then
                            ' Widen when the warehouse length is larger. A MAX column reports -1,
                            ' which is never larger, so the next branch handles it. For example,
                            ' warehouse -1 against archive 50 becomes MAX. An archive MAX column
                            ' is left as it is.
                            If CInt(wField.Item("Lenght")) > CInt(aField.Item("Lenght")) And CInt(aField.Item("Lenght")) <> -1 Then
                                Altqueries += build(True, t, (aField.Item("ColumnName")), wField.Item("TypeName").ToString.ToLower, wField.Item("Lenght"), "ALTER COLUMN")
                                cAltered += 1
                            ElseIf CInt(wField.Item("Lenght")) = -1 And (wField.Item("TypeName").ToString.ToLower = "nvarchar" Or wField.Item("TypeName").ToString.ToLower = "varchar") _
                            And CInt(aField.Item("Lenght")) <> -1 Then
                                Altqueries += build(True, t, (aField.Item("ColumnName")), wField.Item("TypeName").ToString.ToLower, wField.Item("Lenght"), "ALTER COLUMN")
                                cAltered += 1
                            End If
                        Else
                            ' When the types differ, the column is altered to the warehouse type
                            ' and length, whatever either length is.
                            Altqueries += build(True, t, (aField.Item("ColumnName")), wField.Item("TypeName").ToString.ToLower, wField.Item("Lenght"), "ALTER COLUMN")
                            cAltered += 1
                        End If

                    Else
                        Altqueries += build(True, t, (wField.Item("ColumnName")), wField.Item("TypeName").ToString.ToLower, wField.Item("Lenght"), "ADD")
                        cAdded += 1
                    End If

                End If
            Next

            ' All of the table's statements, each ending in vbCr from build, go to the archive as
            ' one batch; the counters were raised while building, and the labels refresh only if
            ' the batch succeeds.
            If Altqueries <> "" Then
                If executeA(Altqueries) Then

                    fMain.lblcAdded.Text = cAdded.ToString
                    fMain.lblcAltered.Text = cAltered.ToString
                    fMain.lblcAdded.Refresh()
                    fMain.lblcAltered.Refresh()

                Else
                    MessageBox.Show("The ALTER Commands did not execute", "Not Applied!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            ' Any exception, such as a failed lookup or number conversion, ends this table's check
            ' with an error box, and updateArchive goes on to the next table.
            Trap(ex.Message, "CheckFields()")
        End Try
    End Sub

    Public Sub addTable(ByVal tname)
        Dim createQuery As String = "CREATE TABLE [" & tname & "] ("

        Dim wField As DataRow
        For Each wField In dsWTF.Tables("Fields").Select("TableName = '" & tname & "'")
            If wField.Item("ColumnName").ToString.ToLower <> "rowguid" Then
                ' The type is passed as stored, not lowercased as in checkFields, so build adds a
                ' length only when the stored name is already lowercase.
                createQuery += build(False, tname, wField.Item("ColumnName"), wField.Item("TypeName"), wField.Item("Lenght"))
            End If
        Next
        ' Each column piece ends in a comma and space, so the last two characters are dropped
        ' before closing; for example "[a] int, [b] varchar(10), " ends as "[b] varchar(10))".
        createQuery = createQuery.Substring(0, createQuery.Length - 2) & ")"

        If executeA(createQuery) Then
            tAdded += 1
            fMain.lbltAdded.Text = tAdded.ToString
            fMain.lbltAdded.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Only lowercase varchar, nvarchar, char, nchar, varbinary and binary get a length; other
    ''' types are written bare. -1 becomes MAX. nvarchar and nchar lengths are halved, so 100
    ''' gives nvarchar(50).
    ''' </summary>
    Public Function build(ByVal Alter As Boolean, ByVal tbl As String, ByVal col As String, ByVal type As String, ByVal length As String, Optional ByVal what As String = Nothing) As String

        If type = "varchar" Or type = "nvarchar" Or type = "char" Or type = "nchar" Or type = "varbinary" Or type = "binary" Then
            If length = "-1" Then
                length = "MAX"
            ElseIf type = "nvarchar" Or type = "nchar" Then
                
                length = CInt(length) / 2
            End If
            type += "(" & length & ")"
        End If

        ' The ALTER form ends with a space and vbCr so that several can be joined into one batch,
        ' as checkFields does; the column form ends with the comma that addTable trims. For
        ' example, int with length 4 gives "[c] int, " with no length.
        If Alter Then
            Return "ALTER TABLE [" & tbl & "] " & what & " [" & col & "] " & type & " " & vbCr
        Else
            Return "[" & col & "] " & type & ", "
        End If

    End Function

    ''' <summary>
    ''' An error is shown and gives False. connToArchived must already be open.
    ''' </summary>
    Public Function executeA(ByVal comm As String) As Boolean
        Try
            Dim sqlcomm As New SqlClient.SqlCommand(comm, connToArchived)
            sqlcomm.CommandType = CommandType.Text
            sqlcomm.CommandTimeout = 3000

            sqlcomm.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            Trap(ex.Message, "executeA()")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs comm on connTo as text, or as a stored procedure name when text is False. The
    ''' rows-affected count becomes a Boolean, so 0 gives False and any other count, including -1,
    ''' gives True; exceptions reach the caller.
    ''' </summary>
    Public Function executeW(ByVal comm As String, ByVal text As Boolean) As Boolean
        Dim sqlcomm As New SqlClient.SqlCommand(comm, connTo)
        If text Then
            sqlcomm.CommandType = CommandType.Text
        Else
            sqlcomm.CommandType = CommandType.StoredProcedure
        End If
        sqlcomm.CommandTimeout = 3000

        Return sqlcomm.ExecuteNonQuery()

    End Function


    ''' <summary>
    ''' Shows the message in an error box titled with the procedure name, then lets the caller
    ''' continue.
    ''' </summary>
    Public Sub Trap(ByVal message As String, ByVal procedure As String)
        MessageBox.Show(message, procedure, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
End Class
