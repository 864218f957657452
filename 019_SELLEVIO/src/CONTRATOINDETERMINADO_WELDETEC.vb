Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

''' <summary>
''' Typed wrapper over the embedded CONTRATOINDETERMINADO_WELDETEC.rpt layout. Its section and
''' parameter accessors are positional, so the .rpt must keep its current order for them to stay
''' correct.
''' </summary>
Public Class CONTRATOINDETERMINADO_WELDETEC
        Inherits ReportClass
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Overrides Property ResourceName() As String
        Get
        ' The setter ignores assignments, so this value is fixed. It must change together with
        ' FullResourceName if the .rpt file is renamed.
        Return "CONTRATOINDETERMINADO_WELDETEC.rpt"
            End Get
        Set
            '  Do nothing
        End Set
        End Property
        
        Public Overrides Property NewGenerator() As Boolean
        Get
        Return true
            End Get
        Set
            '  Do nothing
        End Set
        End Property
        
        Public Overrides Property FullResourceName() As String
        Get
        ' This must match the manifest name of the embedded resource, which is the SELLEVIO root
        ' namespace plus the file name, underscore included. A mismatch leaves the report unable
        ' to load its layout.
        Return "SELLEVIO.CONTRATOINDETERMINADO_WELDETEC.rpt"
            End Get
        Set
            '  Do nothing
        End Set
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named ReportHeaderSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' Each section is looked up by position in the layout. Inserting or removing a section in
        ' the designer moves these indexes without any compiler warning.
        Return Me.ReportDefinition.Sections(0)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named PageHeaderSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(1)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(2)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named DetailSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(3)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupFooterSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(4)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named ReportFooterSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(5)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named PageFooterSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' The page footer holds index 6, after the report footer, because the indexes follow the
        ' section collection and not the printed order.
        Return Me.ReportDefinition.Sections(6)
            End Get
        End Property
        
        '''<summary>
        '''Access parameter field with ParameterFieldName="@ID_CONTRATO" on the report
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Parameter_ID_CONTRATO() As CrystalDecisions.Shared.IParameterField
        Get
        ' The two parameters are read by position: 0 for @ID_CONTRATO and 1 for @CLAVE_TRABAJADOR.
        ' Reordering or adding parameters in the .rpt silently swaps what these properties return.
        Return Me.DataDefinition.ParameterFields(0)
            End Get
        End Property
        
        '''<summary>
        '''Access parameter field with ParameterFieldName="@CLAVE_TRABAJADOR" on the report
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
        Get
        Return Me.DataDefinition.ParameterFields(1)
            End Get
        End Property
        
End Class
    
    ''' <summary>
    ''' Cache-aware component for this report, which lets the viewer reuse a loaded instance instead
    ''' of creating one for each display.
    ''' </summary>
    <Global.System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions),"report.bmp")>  _
    Public Class CachedCONTRATOINDETERMINADO_WELDETEC
        Inherits Component
        Implements ICachedReport
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ' Override IsCacheable to always return true
        Public Overridable Overloads Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
        ' The values are hard-coded and the setters drop whatever is assigned. Any change to
        ' caching has to be made by overriding the member.
        Return true
            End Get
        Set
            '  Do nothing
        End Set
        End Property
        
        ' Override ShareDBLogonInfo, using default share logoninfo  value
        Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
        ' Database logon information is not shared with other cached reports.
        Return false
            End Get
        Set
            '  Do nothing
        End Set
        End Property
        
        ' Override CacheTimeout to use default cache time out value
        Public Overridable Property CacheTimeOut() As Global.System.TimeSpan Implements ICachedReport.CacheTimeOut
        Get
        Return CachedReportConstants.DEFAULT_TIMEOUT
            End Get
        Set
            '  Do nothing
        End Set
        End Property
        
        Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
            ' Each call returns a separate new report. The component's Site is passed on so the
            ' report runs in the same container context.
            Dim rpt As CONTRATOINDETERMINADO_WELDETEC = New CONTRATOINDETERMINADO_WELDETEC
            rpt.Site = Me.Site
            Return rpt
        End Function
        
        Public Overridable Function GetCustomizedCacheKey(ByVal request As Global.CrystalDecisions.Shared.RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
            ' Nothing tells the caller to use the default key described below. Returning a string
            ' instead adds to that key.
            Dim key As String = Nothing
            
            'The default cache key is generated by ReportClientDocument based on
            'Report name for strong typed report, Or Report name, 
            'Or parameter fields, datebase login info, and selection formula for URL or P2S.
            'To do additional customization based on the default, user can append more
            'information to the default key. To use the default, simply return null.
            Return key
        End Function
        
End Class
