' Declares the fields of a Windows Forms form class: two helper objects, six DataTables, a text
' filter, a Boolean flag and the controls of a screen. The screen has a TabControl with three
' pages, three DataGrids each paired with a DataGridTableStyle, and a header of labels and picture
' boxes. It also has annual, bimonthly and monthly groups of edit text boxes, each group with its
' own add, edit, delete and confirm buttons split over a pair of panels. Controls are Friend
' WithEvents, so methods of the class can handle their events through Handles clauses and code in
' the same assembly can reach them.
Imports System
Imports Interfaces.Win32.ESUtilities
Imports Consoft.Win32.Esmaform
Imports System.Data
Imports System.Data.SqlClient
Imports Consoft.Win32.Consoft
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' mTRABAJADOR and mGENERAL are class-level, so one CLS_TRABAJADOR and one CLS_GENERAL instance
    ''' can be shared by every method of the form; both are Nothing until assigned.
    ''' </summary>
    Dim mTRABAJADOR As CLS_TRABAJADOR
    Dim mGENERAL As CLS_GENERAL

    ''' <summary>
    ''' The six DataTable fields start as Nothing, and reading Rows or Columns before one is
    ''' assigned throws a NullReferenceException; once assigned, a table stays reachable from every
    ''' method of the class.
    ''' </summary>
    Dim dtTRABAJADORES As DataTable
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPTOS As DataTable
    Dim dtPUESTOS As DataTable
    Dim dtCATALOGO As DataTable

    ''' <summary>
    ''' Starts as Nothing: VB treats Nothing as an empty string in = comparisons and &amp;
    ''' concatenation, but calling an instance member such as .Length on it throws.
    ''' </summary>
    Dim FiltroEmpresa As String
#Region " Windows Form Designer generated code "

    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents cmbOperacion As System.Windows.Forms.ComboBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    ''' <summary>
    ''' Class-level Dim means Private even though it sits among the designer controls; it reads
    ''' False until set.
    ''' </summary>
    Dim OPERACION As Boolean
    ''' <summary>
    ''' The usual designer container for components that need disposing; it stays Nothing unless
    ''' something assigns it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tpAnual As System.Windows.Forms.TabPage
    Friend WithEvents tpBimestral As System.Windows.Forms.TabPage
    Friend WithEvents tpMensual As System.Windows.Forms.TabPage
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    ''' <summary>
    ''' The two StatusBarPanels below are drawn only when the StatusBar's ShowPanels is True;
    ''' otherwise the bar shows its own Text instead.
    ''' </summary>
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblClaveCompania As System.Windows.Forms.Label
    Friend WithEvents lblClaveSucursal As System.Windows.Forms.Label
    Friend WithEvents lblClaveDepto As System.Windows.Forms.Label
    Friend WithEvents lblClavePuesto As System.Windows.Forms.Label
    Friend WithEvents tapAcumulados As System.Windows.Forms.TabControl
    ''' <summary>
    ''' A DataGridTableStyle applies only when its MappingName matches the name of the table or list
    ''' the grid is bound to, so renaming the bound table makes the grid fall back to default
    ''' columns with no error.
    ''' </summary>
    Friend WithEvents dgAnual As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgBimestral As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgMensual As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle3 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents btnImprimir As System.Windows.Forms.Button
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lblAnio As System.Windows.Forms.Label
    Friend WithEvents txtAnio As System.Windows.Forms.TextBox
    Friend WithEvents picEstatusInactivo As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescPuesto As System.Windows.Forms.Label
    Friend WithEvents lblDescDepto As System.Windows.Forms.Label
    Friend WithEvents lblDescSucursal As System.Windows.Forms.Label
    Friend WithEvents lblDescCompania As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents lblFechaAlta As System.Windows.Forms.Label
    Friend WithEvents lblFechaIngreso As System.Windows.Forms.Label
    ''' <summary>
    ''' Button panels come in pairs; VB identifiers are case-insensitive, so pnlBotones1 and
    ''' pnlbotonesB1 differ only by the B suffix, and a new pnlbotones1 would clash with
    ''' pnlBotones1.
    ''' </summary>
    Friend WithEvents pnlBotones2 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnEditarAnual As System.Windows.Forms.Button
    Friend WithEvents lblEditarClave As System.Windows.Forms.Label
    Friend WithEvents txtEditarClave As System.Windows.Forms.TextBox
    Friend WithEvents txtEditarConcepto As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    ''' <summary>
    ''' These are plain TextBoxes, so Text is always a String; if it is used as a number, empty text
    ''' makes CDbl throw InvalidCastException and Decimal.Parse throw FormatException.
    ''' </summary>
    Friend WithEvents txtEditarAnual As System.Windows.Forms.TextBox
    Friend WithEvents txtEditarAguinaldo As System.Windows.Forms.TextBox
    Friend WithEvents txtEditarPTU As System.Windows.Forms.TextBox
    Friend WithEvents txtEditarFiniquito As System.Windows.Forms.TextBox
    Friend WithEvents btnBorrarAnual As System.Windows.Forms.Button
    Friend WithEvents btnAgregar As System.Windows.Forms.Button
    Friend WithEvents pnlbotonesB1 As System.Windows.Forms.Panel
    Friend WithEvents pnlbotonesB2 As System.Windows.Forms.Panel
    Friend WithEvents btnAgregarBimestral As System.Windows.Forms.Button
    Friend WithEvents btnBorrarBimiestral As System.Windows.Forms.Button
    Friend WithEvents btnEditarBimestral As System.Windows.Forms.Button
    Friend WithEvents btnCancelarBimestral As System.Windows.Forms.Button
    Friend WithEvents btnAceptarBimestral As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    ''' <summary>
    ''' Declaration order (4, 3, 2, 1, 5, 6) has no effect on position or tab order, which come from
    ''' each box's Location and TabIndex.
    ''' </summary>
    Friend WithEvents txtConceptoBimestre As System.Windows.Forms.TextBox
    Friend WithEvents txtClaveBimestre As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre4 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre3 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre2 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre1 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre5 As System.Windows.Forms.TextBox
    Friend WithEvents txtBimestre6 As System.Windows.Forms.TextBox
    Friend WithEvents pnlbotonesM1 As System.Windows.Forms.Panel
    Friend WithEvents pnlbotonesM2 As System.Windows.Forms.Panel
    Friend WithEvents btnEditarMensual As System.Windows.Forms.Button
    ''' <summary>
    ''' Month boxes and Label23 to Label36 are declared in no calendar order, and label numbers give
    ''' no pairing with months; only each control's Location shows which label sits beside which
    ''' box.
    ''' </summary>
    Friend WithEvents txtAbril As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtSeptiembre As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtMarzo As System.Windows.Forms.TextBox
    Friend WithEvents txtAgosto As System.Windows.Forms.TextBox
    Friend WithEvents txtFebrero As System.Windows.Forms.TextBox
    Friend WithEvents txtEnero As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtJulio As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents txtOctubre As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents txtDiciembre As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents txtJunio As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents txtNoviembre As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents txtMayo As System.Windows.Forms.TextBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents txtConceptoMensual As System.Windows.Forms.TextBox
    Friend WithEvents txtClaveMensual As System.Windows.Forms.TextBox
    Friend WithEvents btnCancelarMensual As System.Windows.Forms.Button
    Friend WithEvents btnGrabarMensual As System.Windows.Forms.Button
    Friend WithEvents btnAgregarMensual As System.Windows.Forms.Button
    Friend WithEvents btnBorrarMensual As System.Windows.Forms.Button
    Friend WithEvents Label37 As System.Windows.Forms.Label
    ''' <summary>
    ''' With WithEvents, a SelectedIndexChanged handler bound through Handles also runs when code
    ''' fills the list or sets SelectedIndex, not only when the user picks an item.
    ''' </summary>
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox

#End Region

End Class
End Namespace
