Imports System.io
Imports LORVAVEX.ZALBENO.LAYOUTS.PROCNASA
Imports LORVAVEX.ZALBENO.LAYOUTS.Funciones.ConexionBD.BasesDatos
Imports LORVAVEX.ZALBENO.LAYOUTS.Funciones.Parametros.ParametrosGenerales
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports LORVAVEX.ZALBENO.LAYOUTS.PROCNASA.parametrosPROCNASA
Imports LORVAVEX.ZALBENO.LAYOUTS.PROCNASA.ParametrosGenerales
Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These DataTable fields stay Nothing until assigned, so any member that reads one before it
    ''' is filled gets a NullReferenceException.
    ''' </summary>
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private dtCOMPANIAS As DataTable
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private dtSUCURSALES As DataTable
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private dtTIPONOMINA As DataTable
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private dtBANCOS As DataTable
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private dtDETALLESNOM As DataTable
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private dtAFILIACION As DataTable
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private dtFORMAPAGO As DataTable
    Private dtEmpleados As DataTable
#Region "Variables"
    ''' <summary>
    ''' These String fields start as Nothing, not an empty string, until something assigns them.
    ''' </summary>
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private _CveProducto As String
    Private _CveEmpresa As String
    Private _CveTipoNomina As String
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private _Operacion As String
    ''' <summary>
    ''' A Boolean field starts as False until some code sets it.
    ''' </summary>
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private lcontinua As Boolean
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private FiltroEmpresa As String
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private CveTipoNomina As String
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private FiltroSucursales As String
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private fileName As String
#End Region
    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls. Assigning a new instance to one of
    ''' these fields moves its handlers to the new control. Removing WithEvents makes every Handles
    ''' clause that names the field fail to compile.
    ''' </summary>
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents Label26 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbEstadoFin As ComboBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents dgDatos As DataGrid
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents tsDatos As DataGridTableStyle
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtClaveBanco As TextBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtContrato As TextBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtCtaCargo As TextBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtProdVales As TextBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtSucursalKit As TextBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtSucursal As TextBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtCliente As TextBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtGestora As TextBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtProdNomina As TextBox
    Friend WithEvents Label27 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbImpDispersar As ComboBox
    ''' <summary>
    ''' Both this and _PeriodoActual are Nothing until assigned, the same as the String fields
    ''' above.
    ''' </summary>
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private FiltroFiles As String
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents GridControlBR As DevExpress.XtraGrid.GridControl
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Private _PeriodoActual As String


#Region " Variables Propiedades "

#End Region

#Region " Windows Form Designer generated code "

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

#End Region

    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel5 As Panel
    Friend WithEvents btnExaminar As Button
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtPath As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents staBar As StatusBar
    Friend WithEvents sbpEsc As StatusBarPanel
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents sbpMensaje As StatusBarPanel
    Friend WithEvents pnlBotones1 As Panel
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents btnSalir As Button
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents btnAceptar As Button
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents sfdDestino As SaveFileDialog
    Friend WithEvents Label2 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbProducto As ComboBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents Label3 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbEmpresa As ComboBox
    Friend WithEvents Label5 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents chklSucursales As CheckedListBox
    Friend WithEvents btnSucursales As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Label6 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbOperacion As ComboBox
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Label7 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbTipoNomina As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents dtpFechaAplica As DateTimePicker
    Friend WithEvents Label11 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtConsecutivo As TextBox
    Friend WithEvents Label12 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbBancos As ComboBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents lblPeriodo As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Label17 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbFormaPago As ComboBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents Label18 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents Label19 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents dtpDel As DateTimePicker
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents dtpAl As DateTimePicker
    Friend WithEvents Label20 As Label
    Friend WithEvents Label21 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents txtlote As TextBox
    Friend WithEvents Panel6 As Panel
    Friend WithEvents ckbEmpleados As CheckedListBox
    Friend WithEvents btnSelEmp As Button
    Friend WithEvents Label23 As Label
    Friend WithEvents Label24 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label22 As Label
    Friend WithEvents Label25 As Label
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbFrecuenciasPago As ComboBox
    ' (declarado en ESPIRIT/LAYOUTS/NL9I0010) Friend WithEvents cmbCategorias As ComboBox
End Class
End Namespace
