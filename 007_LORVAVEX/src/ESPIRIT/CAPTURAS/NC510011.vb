' Declares the state and controls of a partial Windows Forms class derived from Form: one
' CLS_CONCEPTO reference, a group of private strings and one integer for per-form values, and
' controls declared WithEvents so that handlers using Handles clauses can bind to them. Imports
' apply only to this file, so the Crystal Reports and OLE DB namespaces are in scope here without
' qualification.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC510011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Class-level Dim gives a private field, so mCONCEPTO is Nothing until some code assigns an
    ''' instance, and any member access before that throws NullReferenceException.
    ''' </summary>
    Dim mCONCEPTO As CLS_CONCEPTO
    Dim _cve_concepto As String 'Para determinar el control de requisitos
    Dim _operacion As String

    ''' <summary>
    ''' Each of these String fields starts as Nothing. VB's = operator treats a Nothing string as
    ''' equal to an empty string, but calling an instance method such as Trim on it throws.
    ''' </summary>
    Dim Tipo_pdc As String
    Dim Vigente As String
    Dim Frecuencia As String
    Dim Finiquitos As String
    Dim Variabilidad As String
    Dim Saldos As String
    Dim Resta As String
    Dim Impresion As String
    Dim Totaliza As String
    Dim AplicaPoliza As String
    Dim desglozar As String
    ''' <summary>
    ''' Reglamento is the only numeric field in this group, so unlike the strings around it, it
    ''' starts at 0 rather than Nothing.
    ''' </summary>
    Dim Reglamento As Integer
    Dim _descripcionBITA As String

    ''' <summary>
    ''' WithEvents means that assigning a new control to one of these fields detaches the
    ''' Handles-bound handlers from the old instance and attaches them to the new one, while setting
    ''' the field to Nothing detaches them.
    ''' </summary>
    Friend WithEvents cmbAplicaIETU As System.Windows.Forms.ComboBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbReferenciaSAT As System.Windows.Forms.ComboBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents cmbAplicaFondoAhorro As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaEspecial As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaNomina As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaPtu As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaAguinaldo As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents txtEXsm As System.Windows.Forms.TextBox
    Friend WithEvents txtEXpesos As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents txtCriterio As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbRecSIN As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRecPA As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRecNom As System.Windows.Forms.ComboBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents cmbCategoria As System.Windows.Forms.ComboBox
    Friend WithEvents chkAplicaDepto As System.Windows.Forms.CheckBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents txtAuxiliar2 As System.Windows.Forms.TextBox
    Friend WithEvents txtAuxiliar1 As System.Windows.Forms.TextBox
    Friend WithEvents chkDesglozar As System.Windows.Forms.CheckBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents cmbClase As System.Windows.Forms.ComboBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents cmbPSFiscal As System.Windows.Forms.ComboBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents cmbAplicaUMA As System.Windows.Forms.ComboBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents txtTopeCap1 As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents txtTopeCap3 As System.Windows.Forms.TextBox
    Friend WithEvents txtTopeCap2 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox14 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbSegmento As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbRefNeg As System.Windows.Forms.ComboBox
    Friend WithEvents cmbExentoUma As System.Windows.Forms.ComboBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents cmbAplicaEspecial2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaCont As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox16 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbAtfin As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAtnom As System.Windows.Forms.ComboBox
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents chkAplicaPoliza As System.Windows.Forms.CheckBox

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' A StatusBarPanel is shown only after it is added to a StatusBar's Panels collection, such as
    ''' the one on staBar.
    ''' </summary>
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
End Class
End Namespace
