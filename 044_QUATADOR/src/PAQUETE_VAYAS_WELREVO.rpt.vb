' Binds a Crystal Reports ReportClass to an embedded .rpt layout and gives typed access to its
' eight sections and its first parameter field. The engine finds the layout through ResourceName
' and FullResourceName. The accessors then read ReportDefinition and DataDefinition on each call
' and keep no state of their own.
Imports System.ComponentModel
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Typed wrapper over the embedded PAQUETE_VAYAS_WELREVO.rpt layout. Every accessor below fetches
''' its section or parameter by position, so it stays correct only while the .rpt keeps the same
''' order.
''' </summary>
Public Class PAQUETE_VAYAS_WELREVO
    Inherits ReportClass

    ''' <summary>
    ''' Fixed file name of the layout. The setter throws away any assigned value, so this property
    ''' cannot point the report at another file.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "PAQUETE_VAYAS_WELREVO.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Always returns True and ignores writes, like the two resource name overrides.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' This must equal the manifest name of the embedded resource, which is the root namespace plus
    ''' the file name. If the .rpt is renamed or the namespace changes, this string must change with
    ''' it.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "QUATADOR.PAQUETE_VAYAS_WELREVO.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' These two attributes hide the accessor from the property grid and keep the designer from
    ''' serializing it into generated code. Every section and parameter property below uses the same
    ''' pair.
    ''' </summary>
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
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
    Public ReadOnly Property GroupHeaderSection2() As Section
        Get
            ' Index 3 is the second group header. No accessor is named GroupFooterSection2; the
            ' only group footer is at index 5.
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property DetailSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property GroupFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ReportFooterSection1() As Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property PageFooterSection1() As Section
        Get
            ' The page footer is the last entry in the collection, after the report footer at
            ' index 6.
            Return Me.ReportDefinition.Sections(7)
        End Get
    End Property

    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public ReadOnly Property Parameter_CLAVE_TRABAJADOR() As IParameterField
        Get
            ' Returns the first entry of ParameterFields, the only parameter this class exposes by
            ' name.
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property


End Class
