Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form

    Public Property ModoOperacion() As String
        Get
            Return _modo_operacion
        End Get
        Set(ByVal value As String)
            _modo_operacion = value
        End Set
    End Property

    Public Property ClaveEmpresa() As String
        Get
            Return _ClaveEmpresa
        End Get
        Set(ByVal value As String)
            _ClaveEmpresa = value
        End Set
    End Property

    Public Property IdFiniquito() As Integer
        Get
            Return _ID_FINIQUITO
        End Get
        Set(ByVal value As Integer)
            _ID_FINIQUITO = value
        End Set
    End Property

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        lContinua = True
        _modo_operacion = ""
        _ClaveEmpresa = ""
        _Modo = "MANUAL"

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        _ID_FINIQUITO = 0
    End Sub

    Public Sub New(ByVal IdFiniquito As Object)
        MyBase.New()

        lContinua = True
        _modo_operacion = ""
        _ClaveEmpresa = ""
        _Modo = "MANUAL"

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

        _ID_FINIQUITO = CInt(IdFiniquito)
    End Sub

    'Form invalida a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblNombrePuesto As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents dtpFechaBaja As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtClaveFiniquito As System.Windows.Forms.TextBox
    Friend WithEvents lblNombreFiniquito As System.Windows.Forms.Label
    Friend WithEvents txtClaveCausa As System.Windows.Forms.TextBox
    Friend WithEvents chkConsideraNomina As System.Windows.Forms.CheckBox
    Friend WithEvents txtCheque As System.Windows.Forms.TextBox
    Friend WithEvents dtpFiniquito As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblPercepcion As System.Windows.Forms.Label
    Private WithEvents usrAFILIATORIOS As CTRL_AFILIATORIOS
    Private WithEvents usrAUSENTISMOS As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CTRL_AUSENTISMOS
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents cmbCategoria As System.Windows.Forms.ComboBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents cmbConcFijos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbCatPago As System.Windows.Forms.ComboBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents cmbEstadoCalculo As System.Windows.Forms.ComboBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents lblClaveSucursal As System.Windows.Forms.Label
    Friend WithEvents lblFolioUUID As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents lblFecTimbrado As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents tpSaldos As System.Windows.Forms.TabPage
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgSaldos As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dtpFechaPago As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents chkAplicaSubs As System.Windows.Forms.CheckBox
    Friend WithEvents pnlExcel As System.Windows.Forms.Panel
    Friend WithEvents btnExcel As System.Windows.Forms.Button

#End Region

End Class
End Namespace
