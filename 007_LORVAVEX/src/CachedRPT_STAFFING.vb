' Binds one report class to the Crystal Reports ICachedReport contract so a report source can
' create the document and read its caching settings. CreateReport makes a new document each time;
' the properties return constants and drop any value assigned to them.
Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared


<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedRPT_STAFFING
    Inherits Component
    Implements ICachedReport

    ' Methods
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Every call creates a separate report with this component's Site, so a wrapper sited in a
    ''' container shares it with the document.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim document As New RPT_STAFFING
        document.Site = Me.Site
        Return document
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Return Nothing
    End Function


    ' Properties
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            ' Reads always give the library's shared default constant; the setter keeps nothing.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(ByVal Value As TimeSpan)
        End Set
    End Property

    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Constant False, unchanged by any assignment.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

End Class
