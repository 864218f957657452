Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

''' <summary>
''' Typed wrapper over the embedded PAQUETEREINGRESO_WELDETEC.rpt, the rehiring package. It uses the
''' same section names as the hiring package but fewer sections, so the same name can point to a
''' different index.
''' </summary>
Public Class PAQUETEREINGRESO_WELDETEC
        Inherits ReportClass
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Overrides Property ResourceName() As String
        Get
        ' The setter drops assignments. This string and FullResourceName must be changed together
        ' if the file is renamed.
        Return "PAQUETEREINGRESO_WELDETEC.rpt"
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
        ' This must equal the embedded resource's manifest name, SELLEVIO plus the file name. A
        ' mismatch means the layout is not found when the report loads.
        Return "SELLEVIO.PAQUETEREINGRESO_WELDETEC.rpt"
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
        ' Sections are read by position. Any designer change to the section list shifts these
        ' indexes without a compile error.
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
        '''Access a ReportDefinition section named GroupHeaderSection4.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' Group header names are not in numeric order. GroupHeaderSection4 is index 3, 13 is index
        ' 4, 14 is index 5 and 3 is index 6. Only six group headers exist here, against twelve in
        ' the hiring package.
        Return Me.ReportDefinition.Sections(3)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection13.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection13() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(4)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection14.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection14() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(5)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection3.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(6)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection6.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' GroupHeaderSection6 is index 7 here but index 8 in PAQUETECONTRATO_WELDETEC. Code that
        ' handles both packages must go through each class's own property, not a shared index.
        Return Me.ReportDefinition.Sections(7)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named DetailSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' Six group headers fill indexes 2 through 7, so the detail section is index 8 here, while
        ' in the hiring package it is index 14.
        Return Me.ReportDefinition.Sections(8)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupFooterSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(9)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named ReportFooterSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(10)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named PageFooterSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' The page footer is the last section, at index 11, after the report footer at 10.
        Return Me.ReportDefinition.Sections(11)
            End Get
        End Property
        
        '''<summary>
        '''Access parameter field with ParameterFieldName="@ID_CONTRATO" on the report
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Parameter_ID_CONTRATO() As CrystalDecisions.Shared.IParameterField
        Get
        ' Index 0 must stay @ID_CONTRATO and index 1 must stay @CLAVE_TRABAJADOR, in the same
        ' order as the other contract reports. Reordering them in the .rpt swaps the values these
        ' properties return.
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
    ''' Component that lets the viewer cache and reuse a loaded rehiring package.
    ''' </summary>
    <Global.System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions),"report.bmp")>  _
    Public Class CachedPAQUETEREINGRESO_WELDETEC
        Inherits Component
        Implements ICachedReport
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ' Override IsCacheable to always return true
        Public Overridable Overloads Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
        ' Constant getters with setters that ignore input. Caching is changed only by overriding.
        Return true
            End Get
        Set
            '  Do nothing
        End Set
        End Property
        
        ' Override ShareDBLogonInfo, using default share logoninfo  value
        Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
        ' Each cached instance keeps its own database logon.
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
            ' Every call builds a new rehiring report and hands it this component's Site.
            Dim rpt As PAQUETEREINGRESO_WELDETEC = New PAQUETEREINGRESO_WELDETEC
            rpt.Site = Me.Site
            Return rpt
        End Function
        
        Public Overridable Function GetCustomizedCacheKey(ByVal request As Global.CrystalDecisions.Shared.RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
            ' Nothing selects the default key described below. A string here would extend it.
            Dim key As String = Nothing
            
            'The default cache key is generated by ReportClientDocument based on
            'Report name for strong typed report, Or Report name, 
            'Or parameter fields, datebase login info, and selection formula for URL or P2S.
            'To do additional customization based on the default, user can append more
            'information to the default key. To use the default, simply return null.
            Return key
        End Function
        
End Class
