' Stand-in for the Crystal Reports engine: CrystalDecisions.CrystalReports.Engine, .Shared and
' .ReportSource. A report holds its data table and summary fields; CrystalReportViewer shows them.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Data

Namespace CrystalDecisions.CrystalReports.Engine
    ''' <summary>
    ''' Every report here gets these same seven sections, whereas the real ReportDefinition lists
    ''' the loaded report's own sections.
    ''' </summary>
    Public Class ReportDocument
        Inherits Component
        Public ReadOnly Property SummaryInfo As New SummaryInfo
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property DataSource As DataTable

        Public Sub SetDataSource(dataTable As DataTable)
            _DataSource = dataTable
        End Sub
    End Class

    Public Class ReportClass
        Inherits ReportDocument
        Public Overridable Property ResourceName As String
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String
    End Class

    Public Class SummaryInfo
        Public Property ReportTitle As String = ""
        Public Property ReportComments As String = ""
    End Class

    Public Class ReportDefinition
        ' The report files' layout: header, page header, group header, details, group footer,
        ' report footer, page footer.
        Public ReadOnly Property Sections As New List(Of Section)
        Public Sub New()
            For Each n In {"Section1", "Section2", "GroupHeaderSection1", "Section3", "GroupFooterSection1", "Section4", "Section5"}
                Sections.Add(New Section With {.Name = n})
            Next
        End Sub
    End Class

    Public Class Section
        Public Property Name As String
    End Class
End Namespace

Namespace CrystalDecisions.Shared
    ''' <summary>
    ''' Empty here; the real ExportOptions carries format and destination settings.
    ''' </summary>
    Public Class ExportOptions
    End Class

    Public Class RequestContext
    End Class
End Namespace

Namespace CrystalDecisions.ReportSource
    Public Interface ICachedReport
        Property IsCacheable As Boolean
        Property ShareDBLogonInfo As Boolean
        Property CacheTimeOut As TimeSpan
        Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Function GetCustomizedCacheKey(request As CrystalDecisions.Shared.RequestContext) As String
    End Interface

    Public NotInheritable Class CachedReportConstants
        Public Shared ReadOnly DEFAULT_TIMEOUT As TimeSpan = TimeSpan.FromHours(6)
    End Class
End Namespace
