' Stand-in for CrystalDecisions.Windows.Forms.CrystalReportViewer: shows a report's title, its
' comments and its data rows in a read-only grid.
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Windows.Forms
    Public Class CrystalReportViewer
        Inherits UserControl
        Public Property ActiveViewIndex As Integer
        Public Property ShowParameterPanelButton As Boolean = True
        Public Property ShowRefreshButton As Boolean = True
        Public Property ToolPanelWidth As Integer
        Public ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
        Public ReadOnly TitleLabel As New Label With {.Dock = DockStyle.Top, .AutoSize = False, .Height = 22}
        Public ReadOnly CommentsLabel As New Label With {.Dock = DockStyle.Top, .AutoSize = False, .Height = 22}
        Private _source As Object

        Public Sub New()
            Controls.Add(Grid)
            Controls.Add(CommentsLabel)
            Controls.Add(TitleLabel)
        End Sub

        Public Property ReportSource As Object
            Get
                Return _source
            End Get
            Set(value As Object)
                _source = value
                ' Any other value, such as a report file path, which the real viewer loads, leaves
                ' the title, comments and grid empty here.
                Dim rpt = TryCast(value, ReportDocument)
                TitleLabel.Text = If(rpt Is Nothing, "", rpt.SummaryInfo.ReportTitle)
                CommentsLabel.Text = If(rpt Is Nothing, "", rpt.SummaryInfo.ReportComments)
                Grid.DataSource = If(rpt Is Nothing, Nothing, rpt.DataSource)
            End Set
        End Property
    End Class
End Namespace
