' Wraps RPT_IMAGEN_DOCUMENTOS so Crystal Reports can treat it as a cached report. The caller reads
' the caching properties first and calls CreateReport when it needs a report. CreateReport gives
' back a new instance that carries this component's Site. Every property returns a fixed value and
' ignores writes.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedRPT_IMAGEN_DOCUMENTOS
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport
    
    Public Sub New()
        MyBase.New
    End Sub
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            ' Hard-coded true. The empty setter means no caller can turn caching off for this
            ' report.
            Return true
        End Get
        Set
            
        End Set
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            ' Hard-coded false, and writes to it have no effect.
            Return false
        End Get
        Set
            
        End Set
    End Property
    
    <Browsable(false),  _
     DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            ' Taken from CachedReportConstants.DEFAULT_TIMEOUT, so this report expires on the same
            ' schedule as the other wrappers.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
           
        End Set
    End Property
    
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As RPT_IMAGEN_DOCUMENTOS = New RPT_IMAGEN_DOCUMENTOS
        ' Shares this component's Site with the new report instance.
        rpt.Site = Me.Site
        Return rpt
    End Function
    
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        ' Nothing is returned for every request, since no custom key is computed.
        Dim key As String = Nothing
        
        Return key
    End Function
End Class
