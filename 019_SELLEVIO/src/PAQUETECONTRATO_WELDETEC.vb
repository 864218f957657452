Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel

''' <summary>
''' Typed wrapper over the embedded PAQUETECONTRATO_WELDETEC.rpt, the full hiring package. It has
''' many more sections than the single contracts, and every accessor depends on their exact
''' positions in the layout.
''' </summary>
Public Class PAQUETECONTRATO_WELDETEC
        Inherits ReportClass
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Overrides Property ResourceName() As String
        Get
        ' Assignments are ignored. Renaming the .rpt file requires updating this string and
        ' FullResourceName to match.
        Return "PAQUETECONTRATO_WELDETEC.rpt"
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
        ' This must equal the manifest name of the embedded .rpt, the SELLEVIO root namespace
        ' followed by the file name. Otherwise the layout cannot be located when the report loads.
        Return "SELLEVIO.PAQUETECONTRATO_WELDETEC.rpt"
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
        ' All sections are reached by index. A section added, removed or moved in the designer
        ' shifts every later index, and this is not detected at compile time.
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
        ' The numbers in the group header names do not give their positions. GroupHeaderSection4
        ' is index 3, 13 is index 4, 14 is index 5 and 3 is index 6, following the section
        ' collection order. Use the property, not the name's number, to find a section.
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
        '''Access a ReportDefinition section named GroupHeaderSection5.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(7)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection6.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection6() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(8)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection7.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection7() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(9)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection15.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection15() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' GroupHeaderSection15 and GroupHeaderSection16 fall between 7 and 8 in this layout, at
        ' indexes 10 and 11.
        Return Me.ReportDefinition.Sections(10)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection16.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection16() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(11)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection8.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection8() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(12)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupHeaderSection9.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupHeaderSection9() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(13)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named DetailSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' Twelve group headers occupy indexes 2 through 13, so the detail section is index 14.
        ' Removing any one of those headers would make this property return the group footer
        ' instead.
        Return Me.ReportDefinition.Sections(14)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named GroupFooterSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        Return Me.ReportDefinition.Sections(15)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named ReportFooterSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' The report footer is index 16. The page footer follows it at index 17 as the last
        ' section in the collection.
        Return Me.ReportDefinition.Sections(16)
            End Get
        End Property
        
        '''<summary>
        '''Access a ReportDefinition section named PageFooterSection1.
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
        ' This is the highest index in the layout. A section collection with fewer than 18 entries
        ' makes this getter fail.
        Return Me.ReportDefinition.Sections(17)
            End Get
        End Property
        
        '''<summary>
        '''Access parameter field with ParameterFieldName="@ID_CONTRATO" on the report
        '''</summary>
        <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
         System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Parameter_ID_CONTRATO() As CrystalDecisions.Shared.IParameterField
        Get
        ' Parameter 0 must remain @ID_CONTRATO and parameter 1 must remain @CLAVE_TRABAJADOR. The
        ' whole package is filled from these two values, so reordering them in the .rpt feeds the
        ' wrong value to every subreport query that uses them.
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
    ''' Component through which the viewer can cache and reuse a loaded instance of the hiring
    ''' package.
    ''' </summary>
    <Global.System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions),"report.bmp")>  _
    Public Class CachedPAQUETECONTRATO_WELDETEC
        Inherits Component
        Implements ICachedReport
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ' Override IsCacheable to always return true
        Public Overridable Overloads Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
        ' Fixed values with setters that discard input. Caching can only be changed by overriding
        ' these members.
        Return true
            End Get
        Set
            '  Do nothing
        End Set
        End Property
        
        ' Override ShareDBLogonInfo, using default share logoninfo  value
        Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
        ' Each cached copy keeps its own database logon and does not share one with other reports.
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
            ' A new package report is created on every call, and this component's Site is carried
            ' over to it.
            Dim rpt As PAQUETECONTRATO_WELDETEC = New PAQUETECONTRATO_WELDETEC
            rpt.Site = Me.Site
            Return rpt
        End Function
        
        Public Overridable Function GetCustomizedCacheKey(ByVal request As Global.CrystalDecisions.Shared.RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
            ' Nothing selects the default key described below. A returned string would be added to
            ' it.
            Dim key As String = Nothing
            
            'The default cache key is generated by ReportClientDocument based on
            'Report name for strong typed report, Or Report name, 
            'Or parameter fields, datebase login info, and selection formula for URL or P2S.
            'To do additional customization based on the default, user can append more
            'information to the default key. To use the default, simply return null.
            Return key
        End Function
        
End Class
