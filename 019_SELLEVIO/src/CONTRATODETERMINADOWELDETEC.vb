Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

''' <summary>
''' Typed wrapper over the embedded CONTRATODETERMINADOWELDETEC.rpt layout. Every accessor below
''' reaches into that layout by position, so it stays correct only while the .rpt keeps the same
''' sections and parameters in the same order.
''' </summary>
Public Class CONTRATODETERMINADOWELDETEC
        Inherits ReportClass
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Overrides Property ResourceName() As String
        Get
        ' The setter throws away any assigned value, so this name cannot be redirected at run
        ' time. Renaming the .rpt file means changing this string and FullResourceName together.
        Return "CONTRATODETERMINADOWELDETEC.rpt"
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
        ' This must equal the manifest name of the embedded .rpt, which is the root namespace
        ' SELLEVIO followed by the file name. If the file is moved into a folder namespace, or the
        ' root namespace changes, the layout is not found when the report loads.
        Return "SELLEVIO.CONTRATODETERMINADOWELDETEC.rpt"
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
        ' Sections are fetched by index, not by name. Adding, deleting or reordering a section in
        ' the designer shifts every index in this class, and nothing fails at compile time.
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
        ' The page footer is the last entry, index 6, and sits after the report footer. The
        ' indexes follow the section collection, not the order in which the sections print.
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
        ' Index 0 must stay @ID_CONTRATO and index 1 must stay @CLAVE_TRABAJADOR. Adding or
        ' reordering parameters in the .rpt makes these properties return the wrong field.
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
    ''' Component that lets the viewer cache and reuse loaded instances of this report instead of
    ''' building a new one each time.
    ''' </summary>
    <Global.System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions),"report.bmp")>  _
    Public Class CachedCONTRATODETERMINADOWELDETEC
        Inherits Component
        Implements ICachedReport
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ' Override IsCacheable to always return true
        Public Overridable Overloads Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
        ' The getters return constants and the setters discard values. Caching behaviour can
        ' therefore only be changed by overriding these members.
        Return true
            End Get
        Set
            '  Do nothing
        End Set
        End Property
        
        ' Override ShareDBLogonInfo, using default share logoninfo  value
        Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
        ' Each cached instance keeps its own database logon and does not share one with other
        ' reports.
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
            ' A new report object is built on every call. Copying Site gives it the same designer
            ' or container context as this component.
            Dim rpt As CONTRATODETERMINADOWELDETEC = New CONTRATODETERMINADOWELDETEC
            rpt.Site = Me.Site
            Return rpt
        End Function
        
        Public Overridable Function GetCustomizedCacheKey(ByVal request As Global.CrystalDecisions.Shared.RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
            ' Returning Nothing selects the default key described below. A non-null string here
            ' extends that key.
            Dim key As String = Nothing
            
            'The default cache key is generated by ReportClientDocument based on
            ' 1. report name for strong typed report,
            'Or 2. Report name, parameter fields, datebase login info, and 
            'selection formula for url or p2s report.
            'To do additional customization based on the default, user can append more
            'information to the default key. To use the default, simply return null.
            Return key
        End Function
        
End Class
