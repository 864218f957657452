' Wraps five Crystal Reports layouts that are embedded in the assembly as strongly typed
' ReportClass subclasses. Four of them are paired with an ICachedReport component that builds a
' fresh instance of its report on demand. Each report class names its .rpt file through
' ResourceName and FullResourceName, which the ReportClass base uses to find the embedded layout.
' It then exposes the loaded definition's sections and parameter fields as read-only properties
' that index by position. The cached companions hold no state: every property returns a constant
' and ignores assignment, and CreateReport returns a new report that shares the component's Site.
' Every index in this file must stay in step with the order of sections and parameters inside the
' matching .rpt file.
Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

''' <summary>
''' Report type for INNSIST_R.rpt. The ReportClass base does the loading and rendering, while this
''' class supplies only the resource names and positional accessors for five sections and five
''' parameters.
''' </summary>
Public Class INNSIST_R
    Inherits ReportClass

    ''' <summary>
    ''' Short file name of the layout. The setter discards the value, so the name is fixed for the
    ''' class and assigning it has no effect.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "INNSIST_R.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Returns True every time and ignores assignment; the flag is read by the ReportClass base,
    ''' not by any code in this file.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Manifest resource name the base class uses to locate the embedded layout: the LORVAVEX
    ''' prefix, a dot, then the short name. If the embedded resource ends up under a different name,
    ''' the base class cannot find the layout, so this string must change with it.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.INNSIST_R.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' The two attributes hide these accessors from the property grid and keep them out of designer
    ''' serialization, so they are always read live from the loaded definition. Index 0 assumes the
    ''' report header is the first section in the .rpt, and every section property below depends on
    ''' its position in the same way.
    ''' </summary>
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The page header is expected at position 1, right after the report header.
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' This layout has no groups, so the detail section sits at 2, directly after the two
            ' headers. In NL700010_R, by contrast, two group headers push the detail section to 4.
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The report footer comes before the page footer in collection order (3, then 4), an
            ' ordering every report in this file follows.
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    ''' <summary>
    ''' Parameters are also taken by position from DataDefinition.ParameterFields, not by name, so
    ''' tipo_periodo must remain the first parameter defined in the .rpt. Reordering or inserting a
    ''' parameter in the layout silently shifts which field each property returns.
    ''' </summary>
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_tipo_periodo() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_periodo() As CrystalDecisions.Shared.IParameterField
        Get
            ' periodo is expected second, at index 1.
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_reportede() As CrystalDecisions.Shared.IParameterField
        Get
            ' reportede is expected at index 2.
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_cveempresa() As CrystalDecisions.Shared.IParameterField
        Get
            ' cveempresa is expected at index 3.
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_filtrosuc() As CrystalDecisions.Shared.IParameterField
        Get
            ' filtrosuc is the last of the five parameters, at index 4; a parameter added to the
            ' layout later gets no typed accessor until one is written here.
            Return Me.DataDefinition.ParameterFields(4)
        End Get
    End Property
End Class
''' <summary>
''' Component companion for INNSIST_R that a report cache can use to build instances. The attribute
''' only supplies the toolbox icon, taken from the resources of the ExportOptions type.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedINNSIST_R
    Inherits Component
    Implements ICachedReport

    ''' <summary>
    ''' Constant True, so instances produced by CreateReport may be cached. The empty setter means
    ''' this cannot be switched off by assignment; only a subclass overriding the property can
    ''' change it.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Constant False, so cached instances are not set up to share database logon details;
    ''' assignments are ignored.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Uses the library's default timeout constant rather than a value specific to this report;
    ''' assignments are ignored.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Builds a brand-new INNSIST_R on every call. Nothing is reused inside this method, so any
    ''' reuse of instances happens in whatever consumes this ICachedReport.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc As INNSIST_R = New INNSIST_R

        ' Passes this component's Site on to the new report, so a report created inside a
        ' component container stays attached to the same site. When the component is not sited,
        ' Site is Nothing and the report receives Nothing as well.
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function

    ''' <summary>
    ''' The request argument is never read and Nothing is returned for every request, so this
    ''' component adds no per-request distinction to the cache key.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String 
        key = Nothing
        Return key
    End Function
End Class
''' <summary>
''' Report type for NL700010_R.rpt, whose layout has two nested group levels and a single parameter.
''' </summary>
Public Class NL700010_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NL700010_R.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Same naming rule as the other reports: the LORVAVEX prefix plus the short name must equal
    ''' the embedded resource's name.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NL700010_R.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property
    ''' <summary>
    ''' The group headers occupy positions 2 and 3, outer then inner, ahead of the detail section at
    ''' 4.
    ''' </summary>
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupHeaderSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    ''' <summary>
    ''' The footers close in reverse order. The inner group footer (GroupFooterSection2) comes at 5,
    ''' before the outer one at 6, mirroring the header order.
    ''' </summary>
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupFooterSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' With four group sections in the layout, the report and page footers move to 7 and 8.
            ' Adding or removing a group in the .rpt shifts all of these indexes.
            Return Me.ReportDefinition.Sections(7)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(8)
        End Get
    End Property
    ''' <summary>
    ''' TIPONOMINA is the only parameter, at index 0.
    ''' </summary>
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_TIPONOMINA() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
End Class
''' <summary>
''' Cached companion for NL700010_R; it matches CachedINNSIST_R except for the report type it
''' creates.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedNL700010_R
    Inherits Component
    Implements ICachedReport

    ''' <summary>
    ''' Cacheable, no shared logon and the default timeout, all constant, with setters that ignore
    ''' assignment, as in every companion here.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Creates a new NL700010_R on each call, with no reuse inside this method.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc As NL700010_R = New NL700010_R

        ' Forwards the component's Site, which is Nothing when the component is not sited.
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function

    ''' <summary>
    ''' Returns Nothing whatever the request, so no custom cache key is supplied.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String 
        key = Nothing
        Return key
    End Function
End Class
''' <summary>
''' Report type for NL810010_R.rpt, with one group level and six positional parameters.
''' </summary>
Public Class NL810010_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NL810010_R.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' The embedded resource must carry exactly this LORVAVEX-prefixed name, or the base class
    ''' cannot find the layout.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.NL810010_R.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property
    ''' <summary>
    ''' A single group: its header at 2 wraps the detail section at 3 and its footer at 4.
    ''' </summary>
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Because there is one group, the report and page footers fall at 5 and 6.
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    ''' <summary>
    ''' CLAVE_COMPANIA leads the parameter list here, while NL820010_R holds a parameter of the same
    ''' name at index 3. Positions therefore cannot be copied from one report class to another.
    ''' </summary>
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_CLAVE_COMPANIA() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_registro_patronal() As CrystalDecisions.Shared.IParameterField
        Get
            ' registro_patronal is expected at index 1.
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_tipo_movimiento() As CrystalDecisions.Shared.IParameterField
        Get
            ' tipo_movimiento is at index 2 here but at 0 in NL820010_R.
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_fecha_i() As CrystalDecisions.Shared.IParameterField
        Get
            ' fecha_i and fecha_f sit next to each other at 3 and 4; the parameters of the same
            ' names in NL820010_R are at 1 and 2.
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_fecha_f() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(4)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_incGEN() As CrystalDecisions.Shared.IParameterField
        Get
            ' incGEN is the last parameter, at index 5, so the layout's parameter list needs at
            ' least six entries for this accessor to resolve.
            Return Me.DataDefinition.ParameterFields(5)
        End Get
    End Property
End Class
''' <summary>
''' Cached companion for NL810010_R, configured like the others.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedNL810010_R
    Inherits Component
    Implements ICachedReport

    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Creates a new NL810010_R on each call.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc As NL810010_R = New NL810010_R

        ' Keeps the new report on the same Site as this component.
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function

    ''' <summary>
    ''' Returns Nothing for every request; the request is not examined.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String 
        key = Nothing
        Return key
    End Function
End Class
''' <summary>
''' A second report type with the same section order and parameter order as NL810010_R but its own
''' layout file, NL810010_R2.rpt. Both classes index by position, so a reorder in one .rpt does not
''' carry over to the other, and each class must be checked against its own file.
''' </summary>
Public Class NL810010_R2
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NL810010_R2.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Differs from NL810010_R only in the _R2 suffix, which must match the embedded
            ' resource's name.
            Return "LORVAVEX.NL810010_R2.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The single group again brackets the detail section: header at 2, detail at 3, footer
            ' at 4.
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_CLAVE_COMPANIA() As CrystalDecisions.Shared.IParameterField
        Get
            ' The six parameter accessors below repeat NL810010_R's indexes 0 through 5. They stay
            ' correct only while NL810010_R2.rpt keeps that same parameter order.
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_registro_patronal() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_tipo_movimiento() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_fecha_i() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_fecha_f() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(4)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_incGEN() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(5)
        End Get
    End Property
End Class
''' <summary>
''' Cached companion for NL810010_R2, with the same constant settings as the other companions.
''' </summary>
<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>
Public Class CachedNL810010_R2
    Inherits Component
    Implements ICachedReport

    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Creates a new NL810010_R2 on each call, not an NL810010_R, so the second layout is the one
    ''' served.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim rptDoc As NL810010_R2 = New NL810010_R2

        ' Forwards the component's Site to the new report.
        rptDoc.Site = Me.Site
        Return rptDoc
    End Function

    ''' <summary>
    ''' Returns Nothing for every request, leaving the cache key to the cache's own default.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String 
        key = Nothing
        Return key
    End Function
End Class
''' <summary>
''' Report type for NL820010_R.rpt, with no groups and five parameters; unlike the other four
''' reports it has no cached companion in this file.
''' </summary>
Public Class NL820010_R
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "NL820010_R.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' The LORVAVEX-prefixed name must match the embedded resource exactly for the layout
            ' to load.
            Return "LORVAVEX.NL820010_R.rpt"
        End Get
        Set
            ' Do nothing
        End Set
    End Property

    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Without groups, the detail section sits at 2, as in INNSIST_R.
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' The report footer at 3 comes before the page footer at 4.
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_tipo_movimiento() As CrystalDecisions.Shared.IParameterField
        Get
            ' tipo_movimiento comes first here, at 0, while both NL810010 classes put it at 2.
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_fecha_i() As CrystalDecisions.Shared.IParameterField
        Get
            ' fecha_i follows at 1 and fecha_f at 2, ahead of the company key.
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_fecha_f() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_CLAVE_COMPANIA() As CrystalDecisions.Shared.IParameterField
        Get
            ' CLAVE_COMPANIA is fourth in this report, at index 3.
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property
    <BrowsableAttribute(False), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_CLAVE_SUCURSAL() As CrystalDecisions.Shared.IParameterField
        Get
            ' CLAVE_SUCURSAL, at index 4, is the last parameter of this report and appears in no
            ' other class in this file.
            Return Me.DataDefinition.ParameterFields(4)
        End Get
    End Property
End Class
