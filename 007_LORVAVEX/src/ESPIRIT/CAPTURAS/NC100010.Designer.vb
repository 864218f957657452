Namespace ESPIRIT.CAPTURAS
Partial Class NC100010
    Inherits System.Windows.Forms.Form

    Private WithEvents usrAFILIATORIOS As CTRL_AFILIATORIOS
    Friend WithEvents txtSueldoMensual As System.Windows.Forms.TextBox
    Friend WithEvents Label104 As System.Windows.Forms.Label
    Friend WithEvents lblFecAntiguedad As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label105 As System.Windows.Forms.Label
    Friend WithEvents txtCLABE As System.Windows.Forms.TextBox
    Friend WithEvents cmbJornada As System.Windows.Forms.ComboBox
    Friend WithEvents Label106 As System.Windows.Forms.Label
    Friend WithEvents Label107 As System.Windows.Forms.Label
    Friend WithEvents cmbRegimen As System.Windows.Forms.ComboBox
    Friend WithEvents Label108 As System.Windows.Forms.Label
    Friend WithEvents Label109 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents chkReqPersonal As System.Windows.Forms.CheckBox
    Friend WithEvents btnImp1 As System.Windows.Forms.Button
    Friend WithEvents btnImp18 As System.Windows.Forms.Button
    Friend WithEvents btnImp17 As System.Windows.Forms.Button
    Friend WithEvents btnImp16 As System.Windows.Forms.Button
    Friend WithEvents btnImp15 As System.Windows.Forms.Button
    Friend WithEvents btnImp14 As System.Windows.Forms.Button
    Friend WithEvents btnImp13 As System.Windows.Forms.Button
    Friend WithEvents btnImp12 As System.Windows.Forms.Button
    Friend WithEvents btnImp11 As System.Windows.Forms.Button
    Friend WithEvents btnImp10 As System.Windows.Forms.Button
    Friend WithEvents btnImp9 As System.Windows.Forms.Button
    Friend WithEvents btnImp8 As System.Windows.Forms.Button
    Friend WithEvents btnImp7 As System.Windows.Forms.Button
    Friend WithEvents btnImp6 As System.Windows.Forms.Button
    Friend WithEvents btnImp5 As System.Windows.Forms.Button
    Friend WithEvents btnImp4 As System.Windows.Forms.Button
    Friend WithEvents btnImp3 As System.Windows.Forms.Button
    Friend WithEvents btnImp2 As System.Windows.Forms.Button
    Friend WithEvents Label110 As System.Windows.Forms.Label
    Friend WithEvents txtTurnoActual As System.Windows.Forms.TextBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents chkResAnt As System.Windows.Forms.CheckBox
    Friend WithEvents mskFechaAntiguedad As System.Windows.Forms.MaskedTextBox
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _CLAVE_TRABAJADOR = ""
        _modo_operacion = "A"
        _activa_controles_nota = False
        _activa_controles_movs = False
        _activa_controles_ause = False
    End Sub
    Public Sub New(ByVal ClaveTrabajador As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        _CLAVE_TRABAJADOR = ClaveTrabajador
        _modo_operacion = "A"
        _activa_controles_nota = False
        _activa_controles_movs = False
        _activa_controles_ause = False
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents pnlTitulo As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents btnFoto As System.Windows.Forms.Button
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensajes As System.Windows.Forms.StatusBarPanel
    Friend WithEvents pnlOpciones As System.Windows.Forms.Panel
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
#End Region

End Class
End Namespace
