Imports System.IO
Imports System.Runtime.CompilerServices

''' <summary>
''' Grid export for the report tab: the grid with its headers goes to a CSV file, which Excel opens.
''' </summary>
Module dgvExtensions
    ''' <summary>
    ''' Asks for a target file and writes the grid through ExportToCsv; a cancelled dialog writes
    ''' nothing and shows no message.
    ''' </summary>
    <Extension()>
    Public Sub ExportToExcel(ByVal dgv As DataGridView)
        Using sfd As New SaveFileDialog
            sfd.Filter = "Excel CSV (*.csv)|*.csv"
            sfd.FileName = "Report.csv"
            If sfd.ShowDialog() = DialogResult.OK Then
                ExportToCsv(dgv, sfd.FileName)
                MsgBox("Report exported to " & sfd.FileName, MsgBoxStyle.Information, "Export Report")
            End If
        End Using
    End Sub

    <Extension()>
    Public Sub ExportToCsv(ByVal dgv As DataGridView, ByVal fileName As String)
        ' False overwrites an existing file instead of appending, and Encoding.UTF8 writes a byte
        ' order mark at the start.
        Using sw As New StreamWriter(fileName, False, System.Text.Encoding.UTF8)
            sw.WriteLine(String.Join(",", dgv.Columns.Cast(Of DataGridViewColumn).Select(Function(c) CsvField(c.HeaderText))))
            For Each r As DataGridViewRow In dgv.Rows
                ' The new-row placeholder is skipped, and Convert.ToString turns a Nothing or
                ' DBNull cell into an empty field.
                If Not r.IsNewRow Then sw.WriteLine(String.Join(",", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CsvField(Convert.ToString(c.Value)))))
            Next
        End Using
    End Sub

    Private Function CsvField(ByVal s As String) As String
        ' A field holding a comma, quote or line break is quoted with inner quotes doubled, so a"b
        ' becomes "a""b".
        If s.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then Return """" & s.Replace("""", """""") & """"
        Return s
    End Function
End Module
