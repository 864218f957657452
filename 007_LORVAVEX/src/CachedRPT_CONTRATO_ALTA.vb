' Exposes RPT_CONTRATO_ALTA to Crystal Reports as a cached report source. The cache or viewer
' checks IsCacheable, ShareDBLogonInfo and CacheTimeOut. It then calls CreateReport, which returns
' a new report every time. The setters store nothing, so these answers stay fixed for the life of
' the component.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedRPT_CONTRATO_ALTA
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            ' Constant true: assignments to this property are dropped, so callers always see the
            ' report as cacheable.
            Return true
        End Get
        Set
            
        End Set
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            ' Constant false, whatever a caller assigns.
            Return false
        End Get
        Set
            
        End Set
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            ' Same shared timeout used by the other cached report wrappers, so it cannot be tuned
            ' per report here.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
           
        End Set
    End Property
    
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As RPT_CONTRATO_ALTA = New RPT_CONTRATO_ALTA
        ' Copies this component's Site onto the report so both share one container.
        rpt.Site = Me.Site
        Return rpt
    End Function
    
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        ' Left as Nothing for every request, so no custom key is built.
        Dim key As String = Nothing
        
        Return key
    End Function
End Class
