Imports System.ComponentModel
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
''' <summary>
''' The toolbox image is taken from the report.bmp resource beside the ExportOptions type.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedeFactNomina_CFDI_V1_2
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ' 
    ' http://go.microsoft.com/fwlink/?LinkId=140915
    ' 
    ' Always set to true
    ' This tells the ReportClientDocument or the RAS server that
    ' it is OK to use a cached request when it is available.
    ' CrystalReportViewer by default will always try to refresh from the ROC
    ' Setting this to false will turn off Caching for a particular report.
    ' 
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Assigned values are discarded; the getter always returns False, and IsCacheable and
    ''' CacheTimeOut behave the same way.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            ' False keeps database logon details tied to each report instead of sharing them
            ' across report instances.
            Return False
        End Get
        Set
        End Set
    End Property

    ' 
    ' http://go.microsoft.com/fwlink/?LinkId=140915
    ' 
    ' Always return the default from the Constants class. (5 minutes)
    ' If you want to change the value simply modify the return value from 
    ' the Constants class to a different value (it is in seconds).
    ' This value is only looked at by the RAS server to determine how long
    ' a cached instance of a report document should stay in memory before
    ' it is scavenged. If you want to change the default when it is
    ' scavenged simply modify the CrystalReportsConstants.DEFAULT_TIMEOUT to another value
    '
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        ' Every call builds a separate report instance, so one document is never shared between
        ' cache entries.
        Dim doc As New eFactNomina_CFDI_V1_2()
        ' The new document gets this component's Site, so it is Nothing whenever the component has
        ' not been placed on a container.
        doc.Site = Me.Site
        Return doc
    End Function

    '
    ' http://go.microsoft.com/fwlink/?LinkId=140915
    '
    ' Always return Nothing. 
    ' This method is useful if you want to implement your own
    ' Cache Management Scheme. It is implemented on the report
    ' document so you have access to the SelectionFormula, Parameters, and Database
    ' Logon information all from one method.
    '
    ' Tip: Set a break point here to see all the information available to you.
    '
    ' Note: Overriding this method will force the cache settings in the web.config, or registry
    ' to be ignored.
    '
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Return Nothing
    End Function
End Class
