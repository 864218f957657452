' Declares the instance state of a Windows Forms form in the ESPIRIT.CALCULO.FINIQUITOS namespace:
' a worker object, a CLS_FINIQUITO object, six DataTable slots, an integer identifier, mode and
' company strings, flags, and the controls listed in the designer region. Every field starts at
' its type default (Nothing, 0 or False) until some code assigns it. Option Strict On forbids
' implicit narrowing and late binding, so values read out of these DataTables as Object must be
' cast explicitly before use.
Option Explicit On
Option Strict On

Imports MinetraPresentation.NumeroLetra
Imports LORVAVEX.ESPIRIT.NOMINA
Imports MinetraPresentation.ClsReportes
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA
Imports System.Xml.Serialization
Imports LORVAVEX.Nomina.Timbrado
Imports LORVAVEX.Nomina
Imports LORVAVEX.Reportes
Imports MinetraPresentation
Imports LORVAVEX.ESPIRIT.CLASES

Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds a single worker instance and is Nothing until assigned, so its members must not be
    ''' dereferenced before then.
    ''' </summary>
    Private mTRABAJADOR As LORVAVEX.ESPIRIT.CLS_TRABAJADOR
    Private mFINIQUITO As CLS_FINIQUITO


    ''' <summary>
    ''' Each table is Nothing until assigned, so touching Rows or Columns beforehand raises a
    ''' NullReferenceException.
    ''' </summary>
    Private dtTRABAJADORES As DataTable
    Private dtLIQUIDACIONES As DataTable
    Private dtCAUSAS As DataTable
    Private dtVALIDAFIN As DataTable
    Private dtSALDOS As DataTable

    ''' <summary>
    ''' Defaults to 0, so this field alone cannot tell an unset identifier from one whose value is
    ''' 0.
    ''' </summary>
    Private _ID_FINIQUITO As Integer

    ''' <summary>
    ''' Defaults to False until code sets it.
    ''' </summary>
    Private lContinua As Boolean
    Private _modo_operacion As String
    Private _ClaveEmpresa As String

    ''DATOS PARA LAS QUERY DE LA PAGINA
    ''USUARIO Y EMPRESA Y OPCION DE DONDE SE INICIO
    Private _Modo As String
    ''' <summary>
    ''' The only Public field declared here, so it is the one other code can set directly on an
    ''' instance, for example before calling Show; it stays Nothing if never set.
    ''' </summary>
    Public Operacion As String


    Private _descripcion As String
    Private NomArchivoXLS As String
    Private _mostrarmensaje As Boolean
    Private dtTRABFINI As DataTable
    ''' <summary>
    ''' In Visual Basic, comparing these strings with = treats Nothing as equal to an empty string,
    ''' while methods called on them throw if they are Nothing.
    ''' </summary>
    Private _FINIcvetra As String
    Private _FINIusuario As String
    Private _FINIopcion As String
    Private _FINIenLinea As Boolean

#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' Stays Nothing unless assigned; components registered in it can be disposed together through
    ''' it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Friend lets any code in the assembly reach these controls, and WithEvents lets methods
    ''' attach to their events with a Handles clause; assigning a new control to such a field moves
    ''' those handlers to it.
    ''' </summary>
    Friend WithEvents lblRFC As System.Windows.Forms.Label
    Friend WithEvents lblISPT As System.Windows.Forms.Label
    Friend WithEvents lblClaveDepto As System.Windows.Forms.Label
    Friend WithEvents lblClavePuesto As System.Windows.Forms.Label
    Friend WithEvents lblNombreTrabajador As System.Windows.Forms.Label
    Friend WithEvents lblMeses As System.Windows.Forms.Label
    Friend WithEvents lblAnios As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents tpDatos As System.Windows.Forms.TabPage
    Friend WithEvents tpPago As System.Windows.Forms.TabPage
    ''' <summary>
    ''' A DataGrid, not a DataGridView, so binding and column styling go through the DataGrid API.
    ''' </summary>
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents btnEliminarConcepto As System.Windows.Forms.Button
    Friend WithEvents btnAgregarConcepto As System.Windows.Forms.Button
    Friend WithEvents btnCalcularFiniquito As System.Windows.Forms.Button
    Friend WithEvents tabControl As System.Windows.Forms.TabControl
    Friend WithEvents pnlConceptos As System.Windows.Forms.Panel
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnImprimir1 As System.Windows.Forms.Button
    Friend WithEvents pnlBotonesConsulta As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar2 As System.Windows.Forms.Button
    Friend WithEvents btnImprimir2 As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblClaveIntegracion As System.Windows.Forms.Label
    Friend WithEvents lblNombreIntegracion As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lblDiasAguinaldo As System.Windows.Forms.Label
    Friend WithEvents lblDiasVacaciones As System.Windows.Forms.Label
    Friend WithEvents lblPorcentajePrima As System.Windows.Forms.Label
    Friend WithEvents btnCerrarFiniquito As System.Windows.Forms.Button
    Friend WithEvents btnCancelar3 As System.Windows.Forms.Button
    Friend WithEvents pnlBotonesCierre As System.Windows.Forms.Panel
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents lblTotalDias As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents lblFactor As System.Windows.Forms.Label
    ''' <summary>
    ''' The Value property is a DateTime, so date arithmetic on it needs no conversion under Option
    ''' Strict.
    ''' </summary>
    Friend WithEvents dtpFechaIngreso As System.Windows.Forms.DateTimePicker
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents tpMovimientos As System.Windows.Forms.TabPage
    Friend WithEvents tpAusentismos As System.Windows.Forms.TabPage
    Friend WithEvents lblClaveCompania As System.Windows.Forms.Label
    Friend WithEvents lblNombreCompania As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents chkHistVig As System.Windows.Forms.CheckBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents txtContinua As System.Windows.Forms.TextBox

#End Region

End Class
End Namespace
