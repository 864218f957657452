' Declares the form-level state of a Windows Forms form: a CLS_PARAMETROS object, six DataTable
' fields, a Boolean flag, a String, a component container and the controls the form lays out. None
' of these members runs code. Every field is class-level, so it is shared by all methods of the
' partial class NC410012 in any of its parts. The controls are declared WithEvents, so Handles
' clauses in the class can bind event handlers to them. The Imports bring Crystal Reports,
' cryptography and project namespaces into scope for the whole class.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports ESPIRIT
Imports ESPIRIT.FN
Imports MINETRA_PRESENTACION
Imports CONSTANTES_CFDS
Imports System.Security
Imports System.Security.Cryptography

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC410012

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Dim at class level makes this field Private. It stays Nothing until a method of the class
    ''' assigns it, so using it before then raises a NullReferenceException.
    ''' </summary>
    Dim mPARAMETROS As CLS_PARAMETROS
    ''' <summary>
    ''' The six DataTable fields follow the same rule: they are Private and Nothing by default, so
    ''' code that reads their rows must run after they have been filled.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtCRITERIOSISR As DataTable
    Dim dtMODOOPERACION As DataTable
    Dim dtEJERCICIO As DataTable
    Dim dtTIPONOMINA As DataTable
    ''' <summary>
    ''' A Boolean field starts as False, so any check of it made before a method sets it sees False.
    ''' </summary>
    Dim lContinua As Boolean

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a different control to one of them detaches
    ''' the handlers bound through Handles from the old instance and attaches them to the new one.
    ''' </summary>
    Friend WithEvents cmbModoOperacion As System.Windows.Forms.ComboBox
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbPagoVigencia As System.Windows.Forms.ComboBox
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents cmbPagoConfianza As System.Windows.Forms.ComboBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbIncapacidades As System.Windows.Forms.ComboBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents cmbVacaciones As System.Windows.Forms.ComboBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents cmbAusentismos As System.Windows.Forms.ComboBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtPorceSocio As System.Windows.Forms.TextBox
    Friend WithEvents cmbAplicaSocio As System.Windows.Forms.ComboBox
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents cmbPagoSindicalizado As System.Windows.Forms.ComboBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbAplicaVacS As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAplicaVacC As System.Windows.Forms.ComboBox
    Friend WithEvents Label62 As System.Windows.Forms.Label
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents txtCuotaSindicalP As System.Windows.Forms.TextBox
    Friend WithEvents Label63 As System.Windows.Forms.Label
    Friend WithEvents txtSeguroVidaConfianza As System.Windows.Forms.TextBox
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents cmbValesFPago As System.Windows.Forms.ComboBox
    Friend WithEvents cmbSubIncap As System.Windows.Forms.ComboBox
    Friend WithEvents Label66 As System.Windows.Forms.Label
    Friend WithEvents chkAplicaIntegridad As System.Windows.Forms.CheckBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbFPPrima As System.Windows.Forms.ComboBox
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents chkAplicaConSN As System.Windows.Forms.CheckBox
    Friend WithEvents cmbParametro As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEjercicio As System.Windows.Forms.ComboBox
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    ''' <summary>
    ''' From here on the declarations write Windows.Forms without the System prefix. They still
    ''' refer to the same control types as the declarations above.
    ''' </summary>
    Friend WithEvents gbProyeccion As Windows.Forms.GroupBox
    Friend WithEvents cmbNomina As Windows.Forms.ComboBox
    Friend WithEvents Label73 As Windows.Forms.Label
    Friend WithEvents ndStaffing As Windows.Forms.NumericUpDown
    Friend WithEvents chkStaffing As Windows.Forms.CheckBox
    Friend WithEvents Label69 As Windows.Forms.Label
    Friend WithEvents ndDias As Windows.Forms.NumericUpDown
    Friend WithEvents txtSalMin As Windows.Forms.TextBox
    Friend WithEvents Label72 As Windows.Forms.Label
    Friend WithEvents txtAumento As Windows.Forms.TextBox
    Friend WithEvents cmbPersonal As Windows.Forms.ComboBox
    Friend WithEvents Label70 As Windows.Forms.Label
    Friend WithEvents Label71 As Windows.Forms.Label
    Friend WithEvents chkAplicaUMA As Windows.Forms.CheckBox
    Friend WithEvents GroupBox6 As Windows.Forms.GroupBox
    Friend WithEvents txtAumentoUMA As Windows.Forms.TextBox
    Friend WithEvents Label74 As Windows.Forms.Label
    Friend WithEvents GroupBox7 As Windows.Forms.GroupBox
    Friend WithEvents cmbTipoContrato As Windows.Forms.ComboBox
    Friend WithEvents Label75 As Windows.Forms.Label
    Friend WithEvents GroupBox8 As Windows.Forms.GroupBox
    Friend WithEvents Label76 As Windows.Forms.Label
    Friend WithEvents cmbFiniBaja As Windows.Forms.ComboBox

    ''' <summary>
    ''' This field is Nothing until it is assigned. String concatenation treats Nothing as empty,
    ''' but calling a member on it would throw.
    ''' </summary>
    Dim _descripcionBITA As String

    ''' <summary>
    ''' Holds components that are not controls. Unlike the Friend control fields, it is Private and
    ''' typed as the IContainer interface, so only code inside the class can reach it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

End Class
End Namespace
