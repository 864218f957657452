' Declares the state of a Windows Forms form as private fields: a key and mode string, six
' `_activa_controles_` Booleans, three `CLS_` helper objects, a group of `System.Data.DataTable`
' fields and one `DataSet`, and a set of flags and values kept between events. It also declares
' the form's text boxes, labels, panels, tab pages, combo boxes, date picker and file dialog as
' `Friend WithEvents` fields. Declaration order does not affect initialization.
Imports Microsoft.VisualBasic

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC100010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A String field starts as Nothing, and VB's `=` comparison treats Nothing as equal to "".
    ''' </summary>
    Private _CLAVE_TRABAJADOR As String
    Private _modo_operacion As String
    ''' <summary>
    ''' These six flags all start as False until code assigns them.
    ''' </summary>
    Private _activa_controles_nota As Boolean
    Private _activa_controles_movs As Boolean
    Private _activa_controles_ause As Boolean
    Private _activa_controles_info As Boolean
    Private _activa_controles_resg As Boolean
    Private _activa_controles_pens As Boolean
    ''' <summary>
    ''' These three object references start as Nothing, so any member access before assignment
    ''' raises a NullReferenceException.
    ''' </summary>
    Private mTRABAJADOR As CLS_TRABAJADOR
    Private mPARAMETROS As CLS_PARAMETROS
    Private mCATALOGOS As CLS_CATALOGOS
    ''' <summary>
    ''' Each DataTable and the DataSet below start as Nothing; code that fills or binds them must
    ''' assign them first.
    ''' </summary>
    Private dtCATEMPRESAS As System.Data.DataTable
    Private dtEMPRESAS As System.Data.DataTable
    Private dtCOMPANIAS As System.Data.DataTable
    Private dtSUCURSALES As System.Data.DataTable
    Private dtDEPTOS As System.Data.DataTable
    Private dtPUESTOS As System.Data.DataTable
    Private dtCENTROS As System.Data.DataTable
    Private dtFACTORES As System.Data.DataTable
    Private dtTURNOS As System.Data.DataTable
    Private dtCAMBIoPUESTO As System.Data.DataTable
    Private dtDEPToPUESTO As System.Data.DataTable
    Private dtSUPERVISORES As System.Data.DataTable
    Private dtKARDEXRELOJ As System.Data.DataTable
    Private dtBANCOS As System.Data.DataTable
    ''' <summary>
    ''' This is the only DataSet among these fields; the rest are DataTables.
    ''' </summary>
    Private dsDEPToPUESTO As System.Data.DataSet
    Private dtGRADO As System.Data.DataTable
    Private dtCUOTASIMSS As System.Data.DataTable
    Private dtINSTITUTOS As System.Data.DataTable
    Private dtTIPOSJORNADA As System.Data.DataTable
    Private dtREGIMENCONTRATA As System.Data.DataTable
    Private dtProbatorios As System.Data.DataTable
    ''' <summary>
    ''' Starts as False.
    ''' </summary>
    Private lContinua As Boolean
    ''' <summary>
    ''' An Integer field starts at 0.
    ''' </summary>
    Private band As Integer
    Private _FiltroEmpresa As String
    Private _CamioSueldo As Boolean
    Private _TipoNominaActual As String
    Private _aplica_validacion As String
    ''' <summary>
    ''' A Double field starts at 0.0, so an unassigned value reads as zero, not as missing.
    ''' </summary>
    Private _SueldoBase As Double
    Private _CveSupervisorAntes As String
    Private _EsTopado As Boolean
    Private _CveEmpresaAlta As String
    Private _ProcedeDia As Boolean
    Private _ProcedeHora As Boolean
    ''' <summary>
    ''' A Date is a value type, so this field cannot be Nothing and starts at Date.MinValue; a test
    ''' for "not yet set" has to compare against that value.
    ''' </summary>
    Private _cc_fecha_aplicar As Date
    ''' <summary>
    ''' These four Booleans start as False.
    ''' </summary>
    Private _RegistroGuardado As Boolean
    Private _ReemSUC As Boolean
    Private _ReemDEP As Boolean
    Private _ReemPUE As Boolean
    Private _operacion As String
    Private _tpago_actual As String
    Private _Paso As String
    ''' <summary>
    ''' Starts as False.
    ''' </summary>
    Private _ConservaSaldo As Boolean

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' `Friend` makes each control visible to all code in the same assembly. `WithEvents` lets
    ''' methods with `Handles` clauses attach to whatever instance the field holds, so assigning a
    ''' new control to a field moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents txtClaveTrabajador As System.Windows.Forms.TextBox
    Friend WithEvents txtPaterno As System.Windows.Forms.TextBox
    Friend WithEvents txtMaterno As System.Windows.Forms.TextBox
    Friend WithEvents txtNombre As System.Windows.Forms.TextBox
    Friend WithEvents pnlEncabezado As System.Windows.Forms.Panel
    ''' <summary>
    ''' The tab pages declared below, such as `tpGeneral` and `tpRh`, appear only when they are in
    ''' this control's `TabPages` collection.
    ''' </summary>
    Friend WithEvents tabDatos As System.Windows.Forms.TabControl
    Friend WithEvents tpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtCompania As System.Windows.Forms.TextBox
    Friend WithEvents txtSucursal As System.Windows.Forms.TextBox
    Friend WithEvents txtDepto As System.Windows.Forms.TextBox
    Friend WithEvents txtPuesto As System.Windows.Forms.TextBox
    Friend WithEvents lblCompania As System.Windows.Forms.Label
    Friend WithEvents lblSucursal As System.Windows.Forms.Label
    Friend WithEvents lblDepto As System.Windows.Forms.Label
    Friend WithEvents lblPuesto As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    ''' <summary>
    ''' A Panel is only a container; controls show through it only once they are added to its
    ''' `Controls` collection.
    ''' </summary>
    Friend WithEvents pnlLinea1 As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtSueldoDiario As System.Windows.Forms.TextBox
    Friend WithEvents txtSueldoIntegrado As System.Windows.Forms.TextBox
    Friend WithEvents txtSueldoVariable As System.Windows.Forms.TextBox
    Friend WithEvents txtSueldoInfonavit As System.Windows.Forms.TextBox
    Friend WithEvents lblClaveFactor As System.Windows.Forms.Label
    Friend WithEvents lblTipoTrabajador As System.Windows.Forms.Label
    Friend WithEvents lblClaveCentro As System.Windows.Forms.Label
    Friend WithEvents lblDescTipoFactor As System.Windows.Forms.Label
    Friend WithEvents lblDescTipoTrabajador As System.Windows.Forms.Label
    Friend WithEvents lblDescCentro As System.Windows.Forms.Label
    Friend WithEvents lblFactor As System.Windows.Forms.Label
    Friend WithEvents tpRh As System.Windows.Forms.TabPage
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    ''' <summary>
    ''' An OpenFileDialog is a component, not a visible control. Its `ShowDialog` returns a
    ''' DialogResult, and `FileName` is meaningful only after the user confirms.
    ''' </summary>
    Friend WithEvents ofdFotografia As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents txtTelefono As System.Windows.Forms.TextBox
    Friend WithEvents txtCalle As System.Windows.Forms.TextBox
    Friend WithEvents txtColonia As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A ComboBox with nothing chosen has `SelectedIndex` -1 and `SelectedItem` Nothing.
    ''' </summary>
    Friend WithEvents cmbEstado As System.Windows.Forms.ComboBox
    Friend WithEvents txtNumero As System.Windows.Forms.TextBox
    Friend WithEvents txtMunicipio As System.Windows.Forms.TextBox
    Friend WithEvents txtCP As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A DateTimePicker's `Value` always holds a Date, so it cannot be left empty.
    ''' </summary>
    Friend WithEvents dtpFechaNacimiento As System.Windows.Forms.DateTimePicker
    ''' <summary>
    ''' The same empty-selection rule as `cmbEstado` applies here.
    ''' </summary>
    Friend WithEvents cmbLugarNacimiento As System.Windows.Forms.ComboBox
#End Region
End Class
End Namespace
