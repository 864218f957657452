' Ties a ReportClass to the embedded PRACTICAS_INTERNAS.rpt layout and exposes its seven sections
' and first parameter field by fixed position. Each accessor indexes ReportDefinition.Sections or
' DataDefinition.ParameterFields. If a section is added, removed or reordered in the .rpt, every
' later index shifts and the property names point at the wrong section.
Imports System.ComponentModel
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' This layout has only one group header, so the detail section sits at index 3 rather than 4.
''' </summary>
Public Class PRACTICAS_INTERNAS
    Inherits ReportClass

    Public Overrides Property ResourceName() As String
        Get
            Return "PRACTICAS_INTERNAS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Namespace-qualified resource name used to find the embedded layout. Its setter does nothing,
    ''' as with ResourceName and NewGenerator.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "QUATADOR.PRACTICAS_INTERNAS.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' Hidden from the property grid and from designer code serialization, like every accessor
    ''' below.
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

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property DetailSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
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

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            ' The page footer is the last entry, after the report footer at index 5.
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As IParameterField
        Get
            ' Positional lookup of the first parameter field, the only one this class names.
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property


End Class
