' Presents the embedded CONT_IND_DETERM_JALSAVEL layout through typed properties and supplies it
' to caching viewers through an ICachedReport component. The engine finds the layout by the
' resource name returned here and loads its definition. Properties then pick sections 0 to 9 and
' parameters 0 and 1 from that definition. The component makes a new report on each CreateReport
' call and passes along its Site. Its cache answers never change because every setter is empty.
' Option Strict Off lets implicit conversions and late binding compile, while Option Explicit
' still requires declarations.
Option Strict Off
Option Explicit On

Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System

    
''' <summary>
''' Typed wrapper over the embedded CONT_IND_DETERM_JALSAVEL.rpt layout. Section and parameter accessors
''' use fixed positions, so they are valid only while the .rpt keeps its order.
''' </summary>
Public Class CONT_IND_DETERM_JALSAVEL
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
    
    ''' <summary>
    ''' Name of the .rpt file as embedded. Assignments are discarded, so the resource cannot be
    ''' redirected at run time.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "CONT_IND_DETERM_JALSAVEL.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Fixed at true; the setter is a no-op like the others in this class.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return true
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' Must match the manifest resource name, which is CAP_NORBEREX plus the file name. Changing
    ''' the namespace or the file name without updating this string leaves the resource unmatched.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "CAP_NORBEREX.CONT_IND_DETERM_JALSAVEL.rpt"
        End Get
        Set
            'Do nothing
        End Set
    End Property
    
    ''' <summary>
    ''' These attributes keep the accessor out of the property grid and out of designer-generated
    ''' code. Each section and parameter property repeats them.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The report header is position 0. This report maps ten sections, at positions 0
            ' through 9.
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The group headers run from GroupHeaderSection1 at 2 to GroupHeaderSection4 at 5.
            ' Each header's number plus one gives its index.
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property GroupHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property GroupHeaderSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property GroupHeaderSection4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The detail section is at 6 because four group headers and the two headers before
            ' them occupy 0 to 5. A fifth group header in the layout would push the detail to 7,
            ' and this property would then return that fifth header.
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Only one group footer is exposed, at 7, even though four group headers are mapped
            ' above.
            Return Me.ReportDefinition.Sections(7)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(8)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The page footer closes the list at 9, after the report footer at 8.
            Return Me.ReportDefinition.Sections(9)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property Parameter_ID_CONTRATO() As CrystalDecisions.Shared.IParameterField
        Get
            ' Parameter 0 is taken to be ID_CONTRATO. The property trusts the layout's order and
            ' does not check the field's name.
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden),  _
     System.ComponentModel.BrowsableAttribute(false)>  _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As CrystalDecisions.Shared.IParameterField
        Get
            ' Parameter 1 is taken to be CLAVE_TRABAJADOR. Adding a parameter ahead of it in the
            ' .rpt would shift it to 2, and this property would return the new field instead.
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property
End Class

''' <summary>
''' Component that hands viewers a fresh CONT_IND_DETERM_JALSAVEL when asked and flags it cacheable.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedCONT_IND_DETERM_JALSAVEL
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport
    
    ''' <summary>
    ''' Constant true; the empty setter means configuration in the designer cannot turn caching off.
    ''' </summary>
    Public Overridable Overloads Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return true
        End Get
        Set
        End Set
    End Property
    
    ''' <summary>
    ''' Constant false, so logon details are not shared between cached copies of this report.
    ''' </summary>
    Public Overridable Overloads Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return false
        End Get
        Set
        End Set
    End Property
    
    Public Overridable Overloads Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            ' The cache timeout is always the library's default constant.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
        End Set
    End Property
    
    ''' <summary>
    ''' Returns a new CONT_IND_DETERM_JALSAVEL per call. Separate callers therefore never see each
    ''' other's parameter values or data.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rpt As CONT_IND_DETERM_JALSAVEL = New CONT_IND_DETERM_JALSAVEL()
        ' Passing along the Site keeps the report in the component's container. If the component
        ' is not sited, the report's Site is Nothing.
        rpt.Site = Me.Site
        Return rpt
    End Function
    
    ''' <summary>
    ''' Ignores the request and returns Nothing, so this method adds nothing that could distinguish
    ''' one request from another.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        Return key
    End Function
End Class
