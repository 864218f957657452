' Declares the private state and the controls of a Windows Forms form: string fields for an
' operation, a user, company and group keys and _descripcionBITA, a CLS_GENERAL reference, a
' components container, and Friend WithEvents fields for labels, text boxes, combo boxes, check
' boxes, buttons, panels, a status bar and a two-page tab control.
Imports CrystalDecisions.CrystalReports.Engine

Imports LORVAVEX.DATOS
Imports LORVAVEX.NEGOCIOS

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC560011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These strings start as Nothing rather than empty, so code that reads them before they are
    ''' assigned must allow for Nothing.
    ''' </summary>
    Private _operacion As String
    Private _usuario As String

    Private _cveempresa As String
    Private _cvegrupo As String

    Private _descripcionBITA As String

    ''' <summary>
    ''' WithEvents lets methods of this class bind to the control's events with Handles clauses, and
    ''' assigning another control to the field moves those handlers to it.
    ''' </summary>
    Friend WithEvents chkRellenar As CheckBox
    Friend WithEvents cmbBloqBaja As ComboBox
    Friend WithEvents Label49 As Label
    Friend WithEvents Label48 As Label
    Friend WithEvents txtComMan As TextBox
    Friend WithEvents chkAplicaCobroSUBS As CheckBox

    ''' <summary>
    ''' Declared without New, so it stays Nothing until assigned, and any member call made before
    ''' then throws a NullReferenceException.
    ''' </summary>
    Private mEMPRESA As CLS_GENERAL

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These panels appear on a StatusBar only when its ShowPanels property is True.
    ''' </summary>
    Friend WithEvents sbpEsc As StatusBarPanel
    Friend WithEvents sbpMensaje As StatusBarPanel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents btnCerrar As Button
    Friend WithEvents staBar As StatusBar
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents LinkLabel1 As LinkLabel
    Friend WithEvents btnAceptar As Button
    ''' <summary>
    ''' A TabControl displays only its selected TabPage at a time, so controls on the other page
    ''' stay hidden until that page is chosen.
    ''' </summary>
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents Panel1 As Panel
    Friend WithEvents txtDescripcion As TextBox
    Friend WithEvents txtCveEmpresa As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents txtRfc As TextBox
    Friend WithEvents txtCalle As TextBox
    Friend WithEvents txtColonia As TextBox
    Friend WithEvents txtPoblacion As TextBox
    Friend WithEvents txtMunicipio As TextBox
    Friend WithEvents txtEstado As TextBox
    Friend WithEvents txtCp As TextBox
    Friend WithEvents txtTelefono1 As TextBox
    Friend WithEvents txtTelefono2 As TextBox
    Friend WithEvents txtTelefono3 As TextBox
    Friend WithEvents Panel4 As Panel
    Friend WithEvents Label14 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents Label19 As Label
    Friend WithEvents txtRepresentante As TextBox
    Friend WithEvents txtOcupacion As TextBox
    Friend WithEvents txtRegFonacot As TextBox
    Friend WithEvents txtRegInfonavit As TextBox
    Friend WithEvents txtRegSiem As TextBox
    Friend WithEvents txtRegEstatal As TextBox
    Friend WithEvents btnLogo As Button
    Friend WithEvents Label20 As Label
    Friend WithEvents cmbPerfiles As ComboBox
    Friend WithEvents Label22 As Label
    Friend WithEvents cmbGrupos As ComboBox

End Class
End Namespace
