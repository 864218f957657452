''' <summary>
''' Gives typed access to the layout embedded as Formulario2009_R.rpt through ReportClass, using
''' fixed resource names whose setters ignore assignments. It has the same shape as the 2008 class:
''' seven section getters over ReportDefinition.Sections 0 to 6, and eleven parameter getters over
''' DataDefinition.ParameterFields 0 to 10, in the identical order from anio through
''' representa_curp. Because every lookup is by index, code that fills the parameters of either
''' class by property name puts each value in the same slot. That holds only while both .rpt files
''' keep that parameter order.
''' </summary>
Public Class Formulario2009_R
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Returns the file name without the LORVAVEX prefix, which FullResourceName adds. Anything
    ''' written to this property is discarded.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Return "Formulario2009_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Reads return True no matter what is assigned; the setter body is empty.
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
    ''' Must match the embedded resource name, LORVAVEX plus the .rpt file name. If either is
    ''' renamed and this string is not, the layout cannot be loaded.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Return "LORVAVEX.Formulario2009_R.rpt"
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' The attributes hide this getter and the six after it from the property grid and from
    ''' designer serialization. Each returns one entry of ReportDefinition.Sections, starting here
    ''' at index 0 for the report header.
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
            ' Indices 2, 3 and 4 are the three detail sections, in the order DetailSection1,
            ' DetailSection2, DetailSection3. A layout with fewer sections would leave the higher
            ' indices, up to the page footer at 6, pointing past the collection.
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
    ''' Parameter_anio comes first at index 0 in this class, as in the 2008 class. Each getter
    ''' returns the field at its own position rather than searching by name, so reordering
    ''' parameters in the .rpt silently remaps these properties.
    ''' </summary>
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_anio() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(0)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_zona() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(1)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_entidad() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(2)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_subcidio() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(3)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_clave_asimilados() As CrystalDecisions.Shared.IParameterField
        Get
            ' clave_asimilados at 4 closes the leading group of five; the compania fields follow
            ' from 5.
            Return Me.DataDefinition.ParameterFields(4)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_compania_nombre() As CrystalDecisions.Shared.IParameterField
        Get
            ' The three compania fields come at 5, 6 and 7 and the three representa fields at 8, 9
            ' and 10, each group ordered nombre, rfc, curp.
            Return Me.DataDefinition.ParameterFields(5)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_compania_rfc() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(6)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_compania_curp() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(7)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_representa_nombre() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(8)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_representa_rfc() As CrystalDecisions.Shared.IParameterField
        Get
            Return Me.DataDefinition.ParameterFields(9)
        End Get
    End Property
    <Global.System.ComponentModel.Browsable(false), _
      Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
      Public ReadOnly Property Parameter_representa_curp() As CrystalDecisions.Shared.IParameterField
        Get
            ' The highest parameter index read, 10, means the layout must define eleven parameter
            ' fields.
            Return Me.DataDefinition.ParameterFields(10)
        End Get
    End Property
End Class
