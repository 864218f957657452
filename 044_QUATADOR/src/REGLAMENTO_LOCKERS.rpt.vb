' Connects a ReportClass to the embedded REGLAMENTO_LOCKERS.rpt layout and exposes seven sections
' and the first parameter field by position. The two fixed name properties drive the resource
' lookup. The accessors then read straight from ReportDefinition.Sections and
' DataDefinition.ParameterFields without caching, so each call returns whatever the loaded layout
' holds at that index.
Imports System.ComponentModel
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Public Class REGLAMENTO_LOCKERS
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "REGLAMENTO_LOCKERS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Fixed at True. Assignments are thrown away, as they are for both resource name properties.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            ' Root namespace plus file name of the embedded .rpt. Both parts have to match the
            ' real manifest resource.
            Return "QUATADOR.REGLAMENTO_LOCKERS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' The attributes hide this accessor, and the ones below, from the property grid and from
    ''' designer serialization.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportHeaderSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageHeaderSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property GroupHeaderSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property DetailSection1() As Section
        Get
            ' With a single group, the detail section is at index 3, between the group header at 2
            ' and the group footer at 4.
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property ReportFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As IParameterField
        Get
            ' Read from position 0, this is the only parameter with a typed accessor.
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property


End Class
