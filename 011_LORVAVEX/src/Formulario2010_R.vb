''' <summary>
''' Typed wrapper over the layout embedded as Formulario2010_R.rpt, with the same constant resource
''' properties and seven section getters as the 2008 and 2009 classes. Its parameters differ: there
''' are nine, read from DataDefinition.ParameterFields 0 to 8. The order starts zona, entidad,
''' subcidio, clave_asimilados, and anio moves to index 4. After it come DiasAnual, Asimilados,
''' PagoPatron and CVEEMPRESA, and there are no compania or representa fields. Code that sets
''' parameters through these properties by name gets the right field, but code that sets them by
''' position in one shared order would not.
''' </summary>
Public Class Formulario2010_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Always returns "Formulario2010_R.rpt"; assignments are ignored.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "Formulario2010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Constant True; the setter discards its argument.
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
    ''' Has to stay equal to LORVAVEX plus the .rpt file name. Otherwise the embedded layout is not
    ''' found.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.Formulario2010_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' The section getters use the same indices 0 to 6 as the other two report classes. They are
    ''' hidden from the property grid and from designer serialization.
    ''' </summary>
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property ReportHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(0)
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property PageHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(1)
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property DetailSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Index 2 follows the report and page headers. Adding a section ahead of it in the
            ' .rpt would shift this getter and every later one.
            Return Me.ReportDefinition.Sections(2)
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property DetailSection2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(3)
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property DetailSection3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(4)
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property ReportFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(5)
        End Get
    End Property

    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property PageFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Return Me.ReportDefinition.Sections(6)
        End Get
    End Property

    ''' <summary>
    ''' Parameter_zona is at index 0 here, whereas the 2008 and 2009 classes put it at 1. Each
    ''' getter is bound to this layout's own parameter order.
    ''' </summary>
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_zona() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_entidad() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_subcidio() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_clave_asimilados() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_anio() As CrystalDecisions.Shared.IParameterField
        Get
            ' anio sits at 4 in this layout, after clave_asimilados. In the other two classes it
            ' is at 0, so each class's Parameter_anio points at a different position.
            Return Me.DataDefinition.ParameterFields(4)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_DiasAnual() As CrystalDecisions.Shared.IParameterField
        Get
            ' DiasAnual, Asimilados and PagoPatron occupy 5, 6 and 7. None of these names appear
            ' in the 2008 or 2009 classes.
            Return Me.DataDefinition.ParameterFields(5)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_Asimilados() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(6)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_PagoPatron() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(7)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_CVEEMPRESA() As CrystalDecisions.Shared.IParameterField
        Get
            ' Index 8 is the last one read, so this layout needs nine parameter fields for every
            ' getter here to resolve.
            Return Me.DataDefinition.ParameterFields(8)
        End Get
    End Property
End Class
