' Stands in for Crystal Reports for .NET: CrystalDecisions.Shared (export options and destinations,
' log-on information, parameter fields, report-open methods and paper sizes) as the suite's code uses them.
Namespace CrystalDecisions.Shared

    Public Enum OpenReportMethod
        OpenReportByDefault = 0
        OpenReportByTempCopy = 1
    End Enum

    ' Every format is written as the same plain text (see ReportDocument.ExportToDisk).
    ' Excel is for the CLS_CrystalReports.ExportReportToExcel* that CR_VISOR calls.
    Public Enum ExportFormatType
        NoFormat = 0
        WordForWindows = 3
        Excel = 4
        PortableDocFormat = 5
    End Enum

    Public Enum ExportDestinationType
        NoDestination = 0
        DiskFile = 1
    End Enum

    Public Enum PaperSize
        DefaultPaperSize = 0
    End Enum

    Public Class ExportOptions
        Public Property ExportDestinationType As ExportDestinationType = ExportDestinationType.NoDestination
        Public Property ExportFormatType As ExportFormatType = ExportFormatType.NoFormat
        Public Property ExportFormatOptions As Object
        Public Property DestinationOptions As Object
    End Class

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class PdfRtfWordFormatOptions
    End Class

    Public Class ConnectionInfo
        Public Property ServerName As String = ""
        Public Property DatabaseName As String = ""
        Public Property UserID As String = ""
        Public Property Password As String = ""
        Public Property IntegratedSecurity As Boolean
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As ConnectionInfo = New ConnectionInfo
    End Class

    ''' <summary>A parameter of a report's layout (typed reports hand them out by position).</summary>
    Public Interface IParameterField
    End Interface

    ''' <summary>The request a cached report is asked for (ICachedReport.GetCustomizedCacheKey).</summary>
    Public Class RequestContext
    End Class

End Namespace
