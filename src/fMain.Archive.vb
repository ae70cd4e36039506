' Archives warehouse data and generates SQL scripts from the warehouse schema for the main form.
' The archive button clears and refills the shared datasets dsWTF and dsATF through getTables. It
' then locks the UI, runs clsArchiverAll, shows its msgA and unlocks again. The script buttons
' need getTables and getFields to fill dsWTF's Tables and Fields tables, and they emit one
' statement for each table that carries all three import key columns. A nested comparer sorts
' ListView rows by a date column, and the delegates declare callback signatures for status,
' progress, list and table-name updates.
Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Compares two ListView rows by reading the text of one subitem as a date, so it can serve as
    ''' a ListView's ListViewItemSorter.
    ''' </summary>
    Public Class ListViewItemDateComparer
        Implements IComparer


        ''' <summary>
        ''' Zero-based subitem index; index 0 is the item's own text.
        ''' </summary>
        Private col As Integer
        Public Sub New(ByVal column As Integer)
            col = column
        End Sub


        ''' <summary>
        ''' The -1 default is returned only when an exception is swallowed, such as a column index
        ''' past the row's subitems; two unparseable cells both become DateTime.MinValue and compare
        ''' as equal.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            ' A cell that isn't a parseable date sorts as the earliest date.
            Dim returnVal As Integer = -1
            Try
                Dim dateX, dateY As DateTime
                DateTime.TryParse(CType(x, ListViewItem).SubItems(col).Text, dateX)
                DateTime.TryParse(CType(y, ListViewItem).SubItems(col).Text, dateY)
                ' Example: "2020-03-01" against "2020-01-15" gives March against January, so the
                ' result is positive and the first row sorts after the second.
                returnVal = DateTime.Compare(dateX, dateY)
            Catch
            End Try
            Return returnVal
        End Function
    End Class
    ''' <summary>
    ''' Both datasets are refilled before the archiver runs, and the UI is locked before the
    ''' synchronous ArchiveItAll call.
    ''' </summary>
    Private Sub btnArchData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArchData.Click
        Dim c As clsArchiverAll
        dsWTF.Tables.Clear() : dsATF.Tables.Clear()
        If getTables("Warehouse") = False Then MsgBox("Unable to retrieve Warehouse table/field names", MsgBoxStyle.Information, "Tables/Fields") : Exit Sub
        ' The archive table list is fetched only when the login's pArchived control is enabled,
        ' and the sub exits only if that fetch fails.
        If Login.pArchived.Enabled Then If getTables("Archive") = False Then MsgBox("Unable to retrieve Archive table/field names", MsgBoxStyle.Information, "Tables/Fields") : Exit Sub
        LockStuff()
        LockStuffArchiving(False)
        c = New clsArchiverAll
        ' The delete-data checkbox decides uDelD, and the form's _aaStatus is handed to the
        ' archiver.
        c.uLockA = False : c.uDelD = cbArchDelData.Checked : c._aaStatus = _aaStatus
        If c.ArchiveItAll Then
            MessageBox.Show(c.msgA, "Archive All Complete", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        Else
            MessageBox.Show(c.msgA, "Archive All Failure", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End If
        LockStuffArchiving(True)
        KillUpload()
    End Sub
    Public Delegate Sub ArchAllStatus(ByVal sTXT As String, ByVal vpBar As String, ByVal vTbl As String)
    Public Delegate Sub DelMoveDList(ByVal justBack As Boolean, ByVal Archiving As Boolean, ByVal NoProb As Boolean, ByVal iName As String)
    Public Delegate Sub DelMoveList(ByVal justBack As Boolean, ByVal NoProb As Boolean, ByVal iOldName As String, ByVal iNewName As String)
    Public Delegate Sub DelProgressBar(ByVal pBar As Short, ByVal vpBar As Integer)
    Public Delegate Sub DelStatus(ByVal sLBL As Short, ByVal sTXT As String)
    Public Delegate Sub DelTableNames(ByVal txt As String, ByVal tbl As Integer)

    ''' <summary>
    ''' The BBD button writes SELECT INTO copies filtered by one district, and the fragment button
    ''' writes DELETE statements for rows missing from the latest-import view or outside one import
    ''' year.
    ''' </summary>
    Private Sub BBD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BBD.Click, btnDelFrag.Click
        Dim sTyp As String = "BBD"
        Dim db As String = "BBDTMD_Warehouse"
        ' The buttons are told apart by their ToString output, which for a Button includes its
        ' text, so the two captions must differ.
        If sender.ToString = btnDelFrag.ToString Then sTyp = "FRAG" : db = "ReportingCALDEMEX_EMIS_Warehouse_2016"
        If getTables("Warehouse") Then
            Dim t As String, dr As System.Data.DataRow, dr1 As System.Data.DataRow
            ' Two-part key of table name and column name for Rows.Find, which needs a matching
            ' two-column primary key on the Fields table.
            Dim pk(1) As String
            getFields("Warehouse")
            ' C:\delete must already exist; a failed open is shown below. FileMode.Create
            ' overwrites the previous script.
            Dim writer As System.IO.StreamWriter = Nothing
            Try
                Dim fileStream As New System.IO.FileStream("C:\delete\" + sTyp + ".txt", System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
                writer = New System.IO.StreamWriter(fileStream)
                ' Each statement is followed by GO so that it runs as its own batch.
                writer.WriteLine("USE [" + db + "]")
                writer.WriteLine("GO") : writer.WriteLine()
                For Each dr1 In dsWTF.Tables("Tables").Rows
                    t = dr1.Item("table_name").ToString
                    pk(0) = t : pk(1) = "EmisCode"
                    ' The nested Finds stop at the first missing column, so a table gets a
                    ' statement only if it has all three.
                    dr = dsWTF.Tables("Fields").Rows.Find(pk)
                    If dr IsNot Nothing Then
                        pk(1) = "ImportMonth"
                        dr = dsWTF.Tables("Fields").Rows.Find(pk)
                        If dr IsNot Nothing Then
                            pk(1) = "ImportYear"
                            dr = dsWTF.Tables("Fields").Rows.Find(pk)
                            If dr IsNot Nothing Then
                                If sender.ToString = btnDelFrag.ToString Then
                                    ' With the LEFT OUTER JOIN, a NULL LIAN.EMISCode means the row
                                    ' has no matching latest import.
                                    writer.WriteLine("DELETE FROM T")
                                    writer.WriteLine(" FROM            [" + t + "] AS T LEFT OUTER JOIN")
                                    writer.WriteLine(" vw_LatestImportAllYears_NoDetail AS LIAN ON")
                                    writer.WriteLine(" T.EmisCode = LIAN.EMISCode AND T.ImportMonth = LIAN.ImportMonth AND T.ImportYear = LIAN.ImportYear")
                                    writer.WriteLine(" WHERE        (LIAN.EMISCode IS NULL) or T.ImportYear <> '2016'")
                                Else
                                    ' SELECT INTO creates the target table, so the script fails on
                                    ' any table that already exists.
                                    writer.WriteLine("SELECT [TTT].* INTO [" + t + "]")
                                    writer.WriteLine(" FROM [FSSAMS].[CALDEMEX_EMIS_Warehouse].[dbo].[" + t + "] as [TTT]")
                                    writer.WriteLine(" INNER JOIN [FSSAMS].[CALDEMEX_EMIS_Warehouse].[dbo].[vw_LatestImportAllYears] as [vw_LIA] ON")
                                    writer.WriteLine(" [TTT].EmisCode = [vw_LIA].Computer AND [TTT].ImportYear = [vw_LIA].ImportYear AND [TTT].ImportMonth = [vw_LIA].ImportMonth")
                                    writer.WriteLine(" WHERE ([vw_LIA].District5 = N'DC19')")
                                End If
                                writer.WriteLine("GO") : writer.WriteLine()
                            End If
                        End If
                    End If
                Next
                ' Shown even when no table qualified, which leaves a script with only the USE
                ' header.
                MessageBox.Show("Done!", "Ok", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Oeps!")
            Finally
                ' Closing the writer also closes its FileStream.
                If writer IsNot Nothing Then writer.Close() : writer.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The handler has no body, so clicking this button does nothing.
    ''' </summary>
    Private Sub btnAddTableStatic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTableStatic.Click
    End Sub
End Class
