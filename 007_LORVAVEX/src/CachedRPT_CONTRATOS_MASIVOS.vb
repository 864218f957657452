' Exposes the report class RPT_CONTRATOS_MASIVOS as a Crystal Reports cached report source. A
' viewer or report cache reads the three properties to decide whether to cache a report and for
' how long, then calls CreateReport to get a new instance. No state is kept between calls.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedRPT_CONTRATOS_MASIVOS
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            ' Fixed answer: the setter below discards any assigned value, so caching cannot be
            ' switched off through this property.
            Return true
        End Get
        Set
            
        End Set
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            ' Always reports false, and values assigned through the setter are ignored.
            Return false
        End Get
        Set
            
        End Set
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            ' Read from the shared CachedReportConstants value, which every wrapper in this
            ' document also returns, so changing it affects all of them.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
           
        End Set
    End Property
    
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As RPT_CONTRATOS_MASIVOS = New RPT_CONTRATOS_MASIVOS
        ' Hands on this component's Site so the new report sits in the same container as its
        ' wrapper.
        rpt.Site = Me.Site
        Return rpt
    End Function
    
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        ' Stays Nothing, so no custom cache key is produced for any request.
        Dim key As String = Nothing
        
        Return key
    End Function
End Class
