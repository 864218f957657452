Namespace ESPIRIT.CAPTURAS
Partial Class NC100010
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC100010))
        Me.pnlTitulo = New System.Windows.Forms.Panel
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel
        Me.lblTitulo = New System.Windows.Forms.Label
        Me.pnlEncabezado = New System.Windows.Forms.Panel
        Me.chkReqPersonal = New System.Windows.Forms.CheckBox
        Me.Label109 = New System.Windows.Forms.Label
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.Label108 = New System.Windows.Forms.Label
        Me.mskFechaBaja = New MaskedTextBox(Me.components)
        Me.Label103 = New System.Windows.Forms.Label
        Me.picEstatusActivo = New System.Windows.Forms.PictureBox
        Me.picEstatusInactivo = New System.Windows.Forms.PictureBox
        Me.mskFechaIngreso = New MaskedTextBox(Me.components)
        Me.mskFechaAlta = New MaskedTextBox(Me.components)
        Me.txtNombre = New System.Windows.Forms.TextBox
        Me.txtMaterno = New System.Windows.Forms.TextBox
        Me.txtPaterno = New System.Windows.Forms.TextBox
        Me.txtClaveTrabajador = New System.Windows.Forms.TextBox
        Me.btnFoto = New System.Windows.Forms.Button
        Me.picFoto = New System.Windows.Forms.PictureBox
        Me.lblFechaIngreso = New System.Windows.Forms.Label
        Me.lblFechaAlta = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensajes = New System.Windows.Forms.StatusBarPanel
        Me.pnlOpciones = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.tabDatos = New System.Windows.Forms.TabControl
        Me.tpGeneral = New System.Windows.Forms.TabPage
        Me.lblFecAntiguedad = New System.Windows.Forms.Label
        Me.mskFechaAntiguedad = New System.Windows.Forms.MaskedTextBox
        Me.txtSueldoMensual = New System.Windows.Forms.TextBox
        Me.Label104 = New System.Windows.Forms.Label
        Me.lblAntFactor = New System.Windows.Forms.Label
        Me.Label94 = New System.Windows.Forms.Label
        Me.cmbCambioPuesto = New System.Windows.Forms.ComboBox
        Me.lblCambioPuesto = New System.Windows.Forms.Label
        Me.mskFechaModificacion = New MaskedTextBox(Me.components)
        Me.lblModificacion = New System.Windows.Forms.Label
        Me.pnlContrato = New System.Windows.Forms.Panel
        Me.picContrato = New System.Windows.Forms.PictureBox
        Me.pnlLine10 = New System.Windows.Forms.Panel
        Me.lblContratoDias = New System.Windows.Forms.Label
        Me.lblConratoDuracion = New System.Windows.Forms.Label
        Me.lblContratoFin = New System.Windows.Forms.Label
        Me.lblContratoInicio = New System.Windows.Forms.Label
        Me.Label70 = New System.Windows.Forms.Label
        Me.Label69 = New System.Windows.Forms.Label
        Me.Label68 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.pnlLine9 = New System.Windows.Forms.Panel
        Me.Label5 = New System.Windows.Forms.Label
        Me.pnlLine8 = New System.Windows.Forms.Panel
        Me.lblFactor = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.lblDescCentro = New System.Windows.Forms.Label
        Me.lblDescTipoTrabajador = New System.Windows.Forms.Label
        Me.lblDescTipoFactor = New System.Windows.Forms.Label
        Me.lblClaveCentro = New System.Windows.Forms.Label
        Me.lblTipoTrabajador = New System.Windows.Forms.Label
        Me.lblClaveFactor = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.pnlLinea1 = New System.Windows.Forms.Panel
        Me.txtSueldoInfonavit = New System.Windows.Forms.TextBox
        Me.txtSueldoVariable = New System.Windows.Forms.TextBox
        Me.txtSueldoIntegrado = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtSueldoDiario = New System.Windows.Forms.TextBox
        Me.lblPuesto = New System.Windows.Forms.Label
        Me.lblDepto = New System.Windows.Forms.Label
        Me.lblSucursal = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.lblCompania = New System.Windows.Forms.Label
        Me.txtPuesto = New System.Windows.Forms.TextBox
        Me.txtDepto = New System.Windows.Forms.TextBox
        Me.txtSucursal = New System.Windows.Forms.TextBox
        Me.txtCompania = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.tpRh = New System.Windows.Forms.TabPage
        Me.cmbEstadoNivel = New System.Windows.Forms.ComboBox
        Me.Label100 = New System.Windows.Forms.Label
        Me.cmbInstitutos = New System.Windows.Forms.ComboBox
        Me.Label99 = New System.Windows.Forms.Label
        Me.txtLocalidad = New System.Windows.Forms.TextBox
        Me.Label96 = New System.Windows.Forms.Label
        Me.Label79 = New System.Windows.Forms.Label
        Me.Label78 = New System.Windows.Forms.Label
        Me.txtNacionalidad = New System.Windows.Forms.TextBox
        Me.cmbEstadoCivil = New System.Windows.Forms.ComboBox
        Me.cmbSexo = New System.Windows.Forms.ComboBox
        Me.txtMadre = New System.Windows.Forms.TextBox
        Me.txtPadre = New System.Windows.Forms.TextBox
        Me.cmbLugarNacimiento = New System.Windows.Forms.ComboBox
        Me.dtpFechaNacimiento = New System.Windows.Forms.DateTimePicker
        Me.Label32 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.txtCP = New System.Windows.Forms.TextBox
        Me.txtMunicipio = New System.Windows.Forms.TextBox
        Me.txtNumero = New System.Windows.Forms.TextBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.cmbEstado = New System.Windows.Forms.ComboBox
        Me.txtColonia = New System.Windows.Forms.TextBox
        Me.txtCalle = New System.Windows.Forms.TextBox
        Me.txtTelefono = New System.Windows.Forms.TextBox
        Me.txtCelular = New System.Windows.Forms.TextBox
        Me.txtOtroTel = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.cmbEscolaridad = New System.Windows.Forms.ComboBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.cmbCarrera = New System.Windows.Forms.ComboBox
        Me.Label77 = New System.Windows.Forms.Label
        Me.tpNomina = New System.Windows.Forms.TabPage
        Me.Label107 = New System.Windows.Forms.Label
        Me.cmbRegimen = New System.Windows.Forms.ComboBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtNumTarjeta = New System.Windows.Forms.TextBox
        Me.Label97 = New System.Windows.Forms.Label
        Me.cmbBanco = New System.Windows.Forms.ComboBox
        Me.Label105 = New System.Windows.Forms.Label
        Me.txtCLABE = New System.Windows.Forms.TextBox
        Me.Label101 = New System.Windows.Forms.Label
        Me.txtCuentaBanco = New System.Windows.Forms.TextBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.btnGenerarRfc = New System.Windows.Forms.Button
        Me.txtControlInterno = New System.Windows.Forms.TextBox
        Me.cmbCuotaSindical = New System.Windows.Forms.ComboBox
        Me.cmbDerechoPTU = New System.Windows.Forms.ComboBox
        Me.txtComisiones = New System.Windows.Forms.TextBox
        Me.cmbTipoPago = New System.Windows.Forms.ComboBox
        Me.cmbTipoNomina = New System.Windows.Forms.ComboBox
        Me.txtRFC = New System.Windows.Forms.TextBox
        Me.Label44 = New System.Windows.Forms.Label
        Me.Label41 = New System.Windows.Forms.Label
        Me.Label40 = New System.Windows.Forms.Label
        Me.Label38 = New System.Windows.Forms.Label
        Me.Label37 = New System.Windows.Forms.Label
        Me.Label35 = New System.Windows.Forms.Label
        Me.Label34 = New System.Windows.Forms.Label
        Me.tpImssInfonavit = New System.Windows.Forms.TabPage
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.cmbJornada = New System.Windows.Forms.ComboBox
        Me.Label106 = New System.Windows.Forms.Label
        Me.cmbTipoCredito = New System.Windows.Forms.ComboBox
        Me.txtValorBimestre = New System.Windows.Forms.TextBox
        Me.txtValorCredito = New System.Windows.Forms.TextBox
        Me.txtCredito = New System.Windows.Forms.TextBox
        Me.Label67 = New System.Windows.Forms.Label
        Me.Label66 = New System.Windows.Forms.Label
        Me.Label65 = New System.Windows.Forms.Label
        Me.Label64 = New System.Windows.Forms.Label
        Me.Label63 = New System.Windows.Forms.Label
        Me.Label62 = New System.Windows.Forms.Label
        Me.Label59 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.txtUnidadMedica = New System.Windows.Forms.TextBox
        Me.cmbSemanaReducida = New System.Windows.Forms.ComboBox
        Me.cmbTipoContrato = New System.Windows.Forms.ComboBox
        Me.txtAportacionAdicional = New System.Windows.Forms.TextBox
        Me.txtAfore = New System.Windows.Forms.TextBox
        Me.txtCurp = New System.Windows.Forms.TextBox
        Me.txtAfiliacion = New System.Windows.Forms.TextBox
        Me.Label61 = New System.Windows.Forms.Label
        Me.Label60 = New System.Windows.Forms.Label
        Me.Label58 = New System.Windows.Forms.Label
        Me.Label57 = New System.Windows.Forms.Label
        Me.Label56 = New System.Windows.Forms.Label
        Me.Label55 = New System.Windows.Forms.Label
        Me.Label54 = New System.Windows.Forms.Label
        Me.Label53 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.pnlLinea6 = New System.Windows.Forms.Panel
        Me.mskFechaOtorgaCredito = New MaskedTextBox(Me.components)
        Me.mskFechaInicioCredito = New MaskedTextBox(Me.components)
        Me.tpReloj = New System.Windows.Forms.TabPage
        Me.txtTurnoActual = New System.Windows.Forms.TextBox
        Me.Label110 = New System.Windows.Forms.Label
        Me.ckbPagarPrimaDominical = New System.Windows.Forms.CheckBox
        Me.ckbPagarFestivosTrabajados = New System.Windows.Forms.CheckBox
        Me.ckbHorarioFlexible = New System.Windows.Forms.CheckBox
        Me.ckbPagarHorasExtras = New System.Windows.Forms.CheckBox
        Me.ckbRequiereChecar = New System.Windows.Forms.CheckBox
        Me.ckbPermitirChecar = New System.Windows.Forms.CheckBox
        Me.Label43 = New System.Windows.Forms.Label
        Me.Label42 = New System.Windows.Forms.Label
        Me.cmbDescanso2 = New System.Windows.Forms.ComboBox
        Me.cmbDescanso1 = New System.Windows.Forms.ComboBox
        Me.Label36 = New System.Windows.Forms.Label
        Me.txtTurno = New System.Windows.Forms.TextBox
        Me.cmbSupervisores = New System.Windows.Forms.ComboBox
        Me.Label95 = New System.Windows.Forms.Label
        Me.tpNotas = New System.Windows.Forms.TabPage
        Me.tpExtras = New System.Windows.Forms.TabPage
        Me.txtCorreoElectronico = New System.Windows.Forms.TextBox
        Me.Label102 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtVig_tarjeta = New System.Windows.Forms.TextBox
        Me.Label98 = New System.Windows.Forms.Label
        Me.Label46 = New System.Windows.Forms.Label
        Me.mskTarjetaSalud = New MaskedTextBox(Me.components)
        Me.cmbOmiteCalculo = New System.Windows.Forms.ComboBox
        Me.Label93 = New System.Windows.Forms.Label
        Me.btnExtras = New System.Windows.Forms.Button
        Me.cmbdesplazado = New System.Windows.Forms.ComboBox
        Me.Label92 = New System.Windows.Forms.Label
        Me.Label91 = New System.Windows.Forms.Label
        Me.txtPuntuacion = New System.Windows.Forms.TextBox
        Me.Label82 = New System.Windows.Forms.Label
        Me.cmbtiposan = New System.Windows.Forms.ComboBox
        Me.Label80 = New System.Windows.Forms.Label
        Me.txtTelefonoAccidente = New System.Windows.Forms.TextBox
        Me.Label52 = New System.Windows.Forms.Label
        Me.txtNombreAccidente = New System.Windows.Forms.TextBox
        Me.Label51 = New System.Windows.Forms.Label
        Me.pnlLinea5 = New System.Windows.Forms.Panel
        Me.txtReferencia = New System.Windows.Forms.TextBox
        Me.txtLocker = New System.Windows.Forms.TextBox
        Me.cmbInduccion = New System.Windows.Forms.ComboBox
        Me.Label50 = New System.Windows.Forms.Label
        Me.Label49 = New System.Windows.Forms.Label
        Me.Label48 = New System.Windows.Forms.Label
        Me.Label47 = New System.Windows.Forms.Label
        Me.pnlLinea4 = New System.Windows.Forms.Panel
        Me.cmbCalcularNomina = New System.Windows.Forms.ComboBox
        Me.Label45 = New System.Windows.Forms.Label
        Me.mskFM2 = New MaskedTextBox(Me.components)
        Me.mskFM3 = New MaskedTextBox(Me.components)
        Me.tpRequisitos = New System.Windows.Forms.TabPage
        Me.btnImp18 = New System.Windows.Forms.Button
        Me.btnImp17 = New System.Windows.Forms.Button
        Me.btnImp16 = New System.Windows.Forms.Button
        Me.btnImp15 = New System.Windows.Forms.Button
        Me.btnImp14 = New System.Windows.Forms.Button
        Me.btnImp13 = New System.Windows.Forms.Button
        Me.btnImp12 = New System.Windows.Forms.Button
        Me.btnImp11 = New System.Windows.Forms.Button
        Me.btnImp10 = New System.Windows.Forms.Button
        Me.btnImp9 = New System.Windows.Forms.Button
        Me.btnImp8 = New System.Windows.Forms.Button
        Me.btnImp7 = New System.Windows.Forms.Button
        Me.btnImp6 = New System.Windows.Forms.Button
        Me.btnImp5 = New System.Windows.Forms.Button
        Me.btnImp4 = New System.Windows.Forms.Button
        Me.btnImp3 = New System.Windows.Forms.Button
        Me.btnImp2 = New System.Windows.Forms.Button
        Me.btnImp1 = New System.Windows.Forms.Button
        Me.btnFile18 = New System.Windows.Forms.Button
        Me.btnFile17 = New System.Windows.Forms.Button
        Me.btnFile16 = New System.Windows.Forms.Button
        Me.btnFile15 = New System.Windows.Forms.Button
        Me.btnFile14 = New System.Windows.Forms.Button
        Me.btnFile13 = New System.Windows.Forms.Button
        Me.btnFile12 = New System.Windows.Forms.Button
        Me.btnFile11 = New System.Windows.Forms.Button
        Me.btnFile10 = New System.Windows.Forms.Button
        Me.btnFile9 = New System.Windows.Forms.Button
        Me.btnFile8 = New System.Windows.Forms.Button
        Me.btnFile7 = New System.Windows.Forms.Button
        Me.btnFile6 = New System.Windows.Forms.Button
        Me.btnFile5 = New System.Windows.Forms.Button
        Me.btnFile4 = New System.Windows.Forms.Button
        Me.btnFile3 = New System.Windows.Forms.Button
        Me.btnFile2 = New System.Windows.Forms.Button
        Me.btnFile1 = New System.Windows.Forms.Button
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.cbPoliza = New System.Windows.Forms.CheckBox
        Me.cbInduccion = New System.Windows.Forms.CheckBox
        Me.cbNogravidez = New System.Windows.Forms.CheckBox
        Me.cmbrequerido6 = New System.Windows.Forms.ComboBox
        Me.cbLaborales = New System.Windows.Forms.CheckBox
        Me.cbRetencion = New System.Windows.Forms.CheckBox
        Me.cmbrequerido5 = New System.Windows.Forms.ComboBox
        Me.cmbrequerido4 = New System.Windows.Forms.ComboBox
        Me.cmbrequerido3 = New System.Windows.Forms.ComboBox
        Me.cmbrequerido2 = New System.Windows.Forms.ComboBox
        Me.cmbrequerido1 = New System.Windows.Forms.ComboBox
        Me.Label81 = New System.Windows.Forms.Label
        Me.cbCredencial = New System.Windows.Forms.CheckBox
        Me.cbLicencia = New System.Windows.Forms.CheckBox
        Me.cbCartilla = New System.Windows.Forms.CheckBox
        Me.cbAntecedentes = New System.Windows.Forms.CheckBox
        Me.cbCroc = New System.Windows.Forms.CheckBox
        Me.cbTarjeta = New System.Windows.Forms.CheckBox
        Me.cbFotos = New System.Windows.Forms.CheckBox
        Me.cbRfc = New System.Windows.Forms.CheckBox
        Me.cbCurp = New System.Windows.Forms.CheckBox
        Me.cbImss = New System.Windows.Forms.CheckBox
        Me.cbConstancia = New System.Windows.Forms.CheckBox
        Me.cbComprobante = New System.Windows.Forms.CheckBox
        Me.cbActa = New System.Windows.Forms.CheckBox
        Me.tpBeneficiarios = New System.Windows.Forms.TabPage
        Me.txtporcentaje4 = New System.Windows.Forms.TextBox
        Me.Label89 = New System.Windows.Forms.Label
        Me.txtbeneficiario4 = New System.Windows.Forms.TextBox
        Me.Label90 = New System.Windows.Forms.Label
        Me.txtporcentaje3 = New System.Windows.Forms.TextBox
        Me.Label87 = New System.Windows.Forms.Label
        Me.txtbeneficiario3 = New System.Windows.Forms.TextBox
        Me.Label88 = New System.Windows.Forms.Label
        Me.txtporcentaje2 = New System.Windows.Forms.TextBox
        Me.Label85 = New System.Windows.Forms.Label
        Me.txtbeneficiario2 = New System.Windows.Forms.TextBox
        Me.Label86 = New System.Windows.Forms.Label
        Me.txtporcentaje1 = New System.Windows.Forms.TextBox
        Me.Label84 = New System.Windows.Forms.Label
        Me.txtbeneficiario1 = New System.Windows.Forms.TextBox
        Me.Label83 = New System.Windows.Forms.Label
        Me.tpPension = New System.Windows.Forms.TabPage
        Me.cmbTratamientoPension = New System.Windows.Forms.ComboBox
        Me.cmbTipoPension = New System.Windows.Forms.ComboBox
        Me.txtValorPension = New System.Windows.Forms.TextBox
        Me.txtOficioPension = New System.Windows.Forms.TextBox
        Me.Label76 = New System.Windows.Forms.Label
        Me.Label75 = New System.Windows.Forms.Label
        Me.Label74 = New System.Windows.Forms.Label
        Me.Label73 = New System.Windows.Forms.Label
        Me.Label72 = New System.Windows.Forms.Label
        Me.Label71 = New System.Windows.Forms.Label
        Me.mskOtorgaPension = New MaskedTextBox(Me.components)
        Me.mskInicioPension = New MaskedTextBox(Me.components)
        Me.tpAfiliatorios = New System.Windows.Forms.TabPage
        Me.tpAusentismos = New System.Windows.Forms.TabPage
        Me.tpMovInfonavit = New System.Windows.Forms.TabPage
        Me.tpResguardos = New System.Windows.Forms.TabPage
        Me.ofdFotografia = New System.Windows.Forms.OpenFileDialog
        Me.pnlAnexos = New System.Windows.Forms.Panel
        Me.btnInventarioRh = New System.Windows.Forms.Button
        Me.btnHistorial = New System.Windows.Forms.Button
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.chkResAnt = New System.Windows.Forms.CheckBox
        Me.pnlTitulo.SuspendLayout()
        Me.pnlEncabezado.SuspendLayout()
        CType(Me.picEstatusActivo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEstatusInactivo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensajes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOpciones.SuspendLayout()
        Me.tabDatos.SuspendLayout()
        Me.tpGeneral.SuspendLayout()
        Me.pnlContrato.SuspendLayout()
        CType(Me.picContrato, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpRh.SuspendLayout()
        Me.tpNomina.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tpImssInfonavit.SuspendLayout()
        Me.tpReloj.SuspendLayout()
        Me.tpExtras.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tpRequisitos.SuspendLayout()
        Me.tpBeneficiarios.SuspendLayout()
        Me.tpPension.SuspendLayout()
        Me.pnlAnexos.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTitulo
        '
        Me.pnlTitulo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTitulo.BackgroundImage = CType(resources.GetObject("pnlTitulo.BackgroundImage"), System.Drawing.Image)
        Me.pnlTitulo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTitulo.Controls.Add(Me.lnkAyuda)
        Me.pnlTitulo.Controls.Add(Me.lblTitulo)
        Me.pnlTitulo.Location = New System.Drawing.Point(8, 7)
        Me.pnlTitulo.Name = "pnlTitulo"
        Me.pnlTitulo.Size = New System.Drawing.Size(745, 30)
        Me.pnlTitulo.TabIndex = 0
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(711, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 28)
        Me.lnkAyuda.TabIndex = 5
        Me.lnkAyuda.Visible = False
        '
        'lblTitulo
        '
        Me.lblTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lblTitulo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        Me.lblTitulo.Location = New System.Drawing.Point(0, 0)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(743, 28)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "       ABC DE TRABAJADORES"
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlEncabezado
        '
        Me.pnlEncabezado.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlEncabezado.Controls.Add(Me.chkResAnt)
        Me.pnlEncabezado.Controls.Add(Me.chkReqPersonal)
        Me.pnlEncabezado.Controls.Add(Me.Label109)
        Me.pnlEncabezado.Controls.Add(Me.cmbEmpresa)
        Me.pnlEncabezado.Controls.Add(Me.Label108)
        Me.pnlEncabezado.Controls.Add(Me.mskFechaBaja)
        Me.pnlEncabezado.Controls.Add(Me.Label103)
        Me.pnlEncabezado.Controls.Add(Me.picEstatusActivo)
        Me.pnlEncabezado.Controls.Add(Me.picEstatusInactivo)
        Me.pnlEncabezado.Controls.Add(Me.mskFechaIngreso)
        Me.pnlEncabezado.Controls.Add(Me.mskFechaAlta)
        Me.pnlEncabezado.Controls.Add(Me.txtNombre)
        Me.pnlEncabezado.Controls.Add(Me.txtMaterno)
        Me.pnlEncabezado.Controls.Add(Me.txtPaterno)
        Me.pnlEncabezado.Controls.Add(Me.txtClaveTrabajador)
        Me.pnlEncabezado.Controls.Add(Me.btnFoto)
        Me.pnlEncabezado.Controls.Add(Me.picFoto)
        Me.pnlEncabezado.Controls.Add(Me.lblFechaIngreso)
        Me.pnlEncabezado.Controls.Add(Me.lblFechaAlta)
        Me.pnlEncabezado.Controls.Add(Me.Label4)
        Me.pnlEncabezado.Controls.Add(Me.Label3)
        Me.pnlEncabezado.Controls.Add(Me.Label2)
        Me.pnlEncabezado.Controls.Add(Me.Label1)
        Me.pnlEncabezado.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlEncabezado.Location = New System.Drawing.Point(8, 45)
        Me.pnlEncabezado.Name = "pnlEncabezado"
        Me.pnlEncabezado.Size = New System.Drawing.Size(744, 156)
        Me.pnlEncabezado.TabIndex = 1
        '
        'chkReqPersonal
        '
        Me.chkReqPersonal.AutoSize = True
        Me.chkReqPersonal.Location = New System.Drawing.Point(271, 33)
        Me.chkReqPersonal.Name = "chkReqPersonal"
        Me.chkReqPersonal.Size = New System.Drawing.Size(90, 18)
        Me.chkReqPersonal.TabIndex = 17
        Me.chkReqPersonal.Text = "Requisicion"
        Me.chkReqPersonal.UseVisualStyleBackColor = True
        '
        'Label109
        '
        Me.Label109.AutoSize = True
        Me.Label109.Location = New System.Drawing.Point(17, 11)
        Me.Label109.Name = "Label109"
        Me.Label109.Size = New System.Drawing.Size(56, 14)
        Me.Label109.TabIndex = 16
        Me.Label109.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.FormattingEnabled = True
        Me.cmbEmpresa.Location = New System.Drawing.Point(106, 6)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(497, 22)
        Me.cmbEmpresa.TabIndex = 15
        '
        'Label108
        '
        Me.Label108.AutoSize = True
        Me.Label108.ForeColor = System.Drawing.Color.Red
        Me.Label108.Location = New System.Drawing.Point(403, 34)
        Me.Label108.Name = "Label108"
        Me.Label108.Size = New System.Drawing.Size(198, 14)
        Me.Label108.TabIndex = 14
        Me.Label108.Text = "Este Empleado Tiene Notas Graves"
        '
        'mskFechaBaja
        '
        Me.mskFechaBaja.Location = New System.Drawing.Point(258, 125)
        Me.mskFechaBaja.Mask = "##/##/####"
        Me.mskFechaBaja.MaxLength = 10
        Me.mskFechaBaja.Name = "mskFechaBaja"
        Me.mskFechaBaja.Size = New System.Drawing.Size(72, 20)
        Me.mskFechaBaja.TabIndex = 6
        Me.mskFechaBaja.Text = "__/__/____"
        '
        'Label103
        '
        Me.Label103.Location = New System.Drawing.Point(206, 127)
        Me.Label103.Name = "Label103"
        Me.Label103.Size = New System.Drawing.Size(51, 15)
        Me.Label103.TabIndex = 13
        Me.Label103.Text = "F. Baja : "
        '
        'picEstatusActivo
        '
        Me.picEstatusActivo.Image = CType(resources.GetObject("picEstatusActivo.Image"), System.Drawing.Image)
        Me.picEstatusActivo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picEstatusActivo.Location = New System.Drawing.Point(208, 32)
        Me.picEstatusActivo.Name = "picEstatusActivo"
        Me.picEstatusActivo.Size = New System.Drawing.Size(16, 16)
        Me.picEstatusActivo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picEstatusActivo.TabIndex = 12
        Me.picEstatusActivo.TabStop = False
        '
        'picEstatusInactivo
        '
        Me.picEstatusInactivo.Image = CType(resources.GetObject("picEstatusInactivo.Image"), System.Drawing.Image)
        Me.picEstatusInactivo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picEstatusInactivo.Location = New System.Drawing.Point(208, 32)
        Me.picEstatusInactivo.Name = "picEstatusInactivo"
        Me.picEstatusInactivo.Size = New System.Drawing.Size(16, 16)
        Me.picEstatusInactivo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picEstatusInactivo.TabIndex = 11
        Me.picEstatusInactivo.TabStop = False
        '
        'mskFechaIngreso
        '
        Me.mskFechaIngreso.Location = New System.Drawing.Point(434, 124)
        Me.mskFechaIngreso.Mask = "##/##/####"
        Me.mskFechaIngreso.MaxLength = 10
        Me.mskFechaIngreso.Name = "mskFechaIngreso"
        Me.mskFechaIngreso.Size = New System.Drawing.Size(72, 20)
        Me.mskFechaIngreso.TabIndex = 7
        Me.mskFechaIngreso.Text = "__/__/____"
        '
        'mskFechaAlta
        '
        Me.mskFechaAlta.Location = New System.Drawing.Point(106, 124)
        Me.mskFechaAlta.Mask = "##/##/####"
        Me.mskFechaAlta.MaxLength = 10
        Me.mskFechaAlta.Name = "mskFechaAlta"
        Me.mskFechaAlta.Size = New System.Drawing.Size(72, 20)
        Me.mskFechaAlta.TabIndex = 5
        Me.mskFechaAlta.Text = "__/__/____"
        '
        'txtNombre
        '
        Me.txtNombre.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNombre.Location = New System.Drawing.Point(106, 100)
        Me.txtNombre.MaxLength = 50
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(400, 20)
        Me.txtNombre.TabIndex = 4
        '
        'txtMaterno
        '
        Me.txtMaterno.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtMaterno.Location = New System.Drawing.Point(106, 78)
        Me.txtMaterno.MaxLength = 50
        Me.txtMaterno.Name = "txtMaterno"
        Me.txtMaterno.Size = New System.Drawing.Size(400, 20)
        Me.txtMaterno.TabIndex = 3
        '
        'txtPaterno
        '
        Me.txtPaterno.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtPaterno.Location = New System.Drawing.Point(106, 56)
        Me.txtPaterno.MaxLength = 50
        Me.txtPaterno.Name = "txtPaterno"
        Me.txtPaterno.Size = New System.Drawing.Size(400, 20)
        Me.txtPaterno.TabIndex = 2
        '
        'txtClaveTrabajador
        '
        Me.txtClaveTrabajador.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveTrabajador.Location = New System.Drawing.Point(106, 32)
        Me.txtClaveTrabajador.MaxLength = 10
        Me.txtClaveTrabajador.Name = "txtClaveTrabajador"
        Me.txtClaveTrabajador.Size = New System.Drawing.Size(93, 20)
        Me.txtClaveTrabajador.TabIndex = 1
        '
        'btnFoto
        '
        Me.btnFoto.Location = New System.Drawing.Point(616, 126)
        Me.btnFoto.Name = "btnFoto"
        Me.btnFoto.Size = New System.Drawing.Size(112, 23)
        Me.btnFoto.TabIndex = 8
        Me.btnFoto.TabStop = False
        Me.btnFoto.Text = "Fotografía"
        '
        'picFoto
        '
        Me.picFoto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFoto.Location = New System.Drawing.Point(616, 7)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(112, 112)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFoto.TabIndex = 6
        Me.picFoto.TabStop = False
        '
        'lblFechaIngreso
        '
        Me.lblFechaIngreso.AutoSize = True
        Me.lblFechaIngreso.Location = New System.Drawing.Point(351, 126)
        Me.lblFechaIngreso.Name = "lblFechaIngreso"
        Me.lblFechaIngreso.Size = New System.Drawing.Size(81, 14)
        Me.lblFechaIngreso.TabIndex = 5
        Me.lblFechaIngreso.Text = "F. Reingreso :"
        '
        'lblFechaAlta
        '
        Me.lblFechaAlta.AutoSize = True
        Me.lblFechaAlta.Location = New System.Drawing.Point(16, 126)
        Me.lblFechaAlta.Name = "lblFechaAlta"
        Me.lblFechaAlta.Size = New System.Drawing.Size(86, 14)
        Me.lblFechaAlta.TabIndex = 4
        Me.lblFechaAlta.Text = "Fecha de Alta :"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.DarkRed
        Me.Label4.Location = New System.Drawing.Point(16, 102)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(75, 14)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Nombre (s) :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.DarkRed
        Me.Label3.Location = New System.Drawing.Point(16, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 14)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "A. Materno :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.DarkRed
        Me.Label2.Location = New System.Drawing.Point(16, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 14)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "A. Paterno :"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.DarkRed
        Me.Label1.Location = New System.Drawing.Point(16, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Clave :"
        '
        'StatusBar1
        '
        Me.StatusBar1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusBar1.Location = New System.Drawing.Point(0, 525)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensajes})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(760, 22)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 2
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 126
        '
        'sbpMensajes
        '
        Me.sbpMensajes.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensajes.Name = "sbpMensajes"
        Me.sbpMensajes.Width = 634
        '
        'pnlOpciones
        '
        Me.pnlOpciones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOpciones.Controls.Add(Me.btnCancelar)
        Me.pnlOpciones.Controls.Add(Me.btnGrabar)
        Me.pnlOpciones.Location = New System.Drawing.Point(520, 481)
        Me.pnlOpciones.Name = "pnlOpciones"
        Me.pnlOpciones.Size = New System.Drawing.Size(232, 45)
        Me.pnlOpciones.TabIndex = 3
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(120, 7)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(104, 30)
        Me.btnCancelar.TabIndex = 152
        Me.btnCancelar.Text = "       Cancelar"
        '
        'btnGrabar
        '
        Me.btnGrabar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGrabar.Location = New System.Drawing.Point(8, 7)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(104, 30)
        Me.btnGrabar.TabIndex = 151
        Me.btnGrabar.Text = "       Grabar"
        '
        'tabDatos
        '
        Me.tabDatos.Controls.Add(Me.tpGeneral)
        Me.tabDatos.Controls.Add(Me.tpRh)
        Me.tabDatos.Controls.Add(Me.tpNomina)
        Me.tabDatos.Controls.Add(Me.tpImssInfonavit)
        Me.tabDatos.Controls.Add(Me.tpReloj)
        Me.tabDatos.Controls.Add(Me.tpNotas)
        Me.tabDatos.Controls.Add(Me.tpExtras)
        Me.tabDatos.Controls.Add(Me.tpRequisitos)
        Me.tabDatos.Controls.Add(Me.tpBeneficiarios)
        Me.tabDatos.Controls.Add(Me.tpPension)
        Me.tabDatos.Controls.Add(Me.tpAfiliatorios)
        Me.tabDatos.Controls.Add(Me.tpAusentismos)
        Me.tabDatos.Controls.Add(Me.tpMovInfonavit)
        Me.tabDatos.Controls.Add(Me.tpResguardos)
        Me.tabDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabDatos.Location = New System.Drawing.Point(8, 208)
        Me.tabDatos.Name = "tabDatos"
        Me.tabDatos.SelectedIndex = 0
        Me.tabDatos.Size = New System.Drawing.Size(744, 267)
        Me.tabDatos.TabIndex = 2
        '
        'tpGeneral
        '
        Me.tpGeneral.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpGeneral.Controls.Add(Me.lblFecAntiguedad)
        Me.tpGeneral.Controls.Add(Me.mskFechaAntiguedad)
        Me.tpGeneral.Controls.Add(Me.txtSueldoMensual)
        Me.tpGeneral.Controls.Add(Me.Label104)
        Me.tpGeneral.Controls.Add(Me.lblAntFactor)
        Me.tpGeneral.Controls.Add(Me.Label94)
        Me.tpGeneral.Controls.Add(Me.cmbCambioPuesto)
        Me.tpGeneral.Controls.Add(Me.lblCambioPuesto)
        Me.tpGeneral.Controls.Add(Me.mskFechaModificacion)
        Me.tpGeneral.Controls.Add(Me.lblModificacion)
        Me.tpGeneral.Controls.Add(Me.pnlContrato)
        Me.tpGeneral.Controls.Add(Me.lblFactor)
        Me.tpGeneral.Controls.Add(Me.Label24)
        Me.tpGeneral.Controls.Add(Me.lblDescCentro)
        Me.tpGeneral.Controls.Add(Me.lblDescTipoTrabajador)
        Me.tpGeneral.Controls.Add(Me.lblDescTipoFactor)
        Me.tpGeneral.Controls.Add(Me.lblClaveCentro)
        Me.tpGeneral.Controls.Add(Me.lblTipoTrabajador)
        Me.tpGeneral.Controls.Add(Me.lblClaveFactor)
        Me.tpGeneral.Controls.Add(Me.Label17)
        Me.tpGeneral.Controls.Add(Me.Label16)
        Me.tpGeneral.Controls.Add(Me.Label15)
        Me.tpGeneral.Controls.Add(Me.pnlLinea1)
        Me.tpGeneral.Controls.Add(Me.txtSueldoInfonavit)
        Me.tpGeneral.Controls.Add(Me.txtSueldoVariable)
        Me.tpGeneral.Controls.Add(Me.txtSueldoIntegrado)
        Me.tpGeneral.Controls.Add(Me.Label14)
        Me.tpGeneral.Controls.Add(Me.Label13)
        Me.tpGeneral.Controls.Add(Me.Label11)
        Me.tpGeneral.Controls.Add(Me.txtSueldoDiario)
        Me.tpGeneral.Controls.Add(Me.lblPuesto)
        Me.tpGeneral.Controls.Add(Me.lblDepto)
        Me.tpGeneral.Controls.Add(Me.lblSucursal)
        Me.tpGeneral.Controls.Add(Me.Label12)
        Me.tpGeneral.Controls.Add(Me.lblCompania)
        Me.tpGeneral.Controls.Add(Me.txtPuesto)
        Me.tpGeneral.Controls.Add(Me.txtDepto)
        Me.tpGeneral.Controls.Add(Me.txtSucursal)
        Me.tpGeneral.Controls.Add(Me.txtCompania)
        Me.tpGeneral.Controls.Add(Me.Label10)
        Me.tpGeneral.Controls.Add(Me.Label9)
        Me.tpGeneral.Controls.Add(Me.Label8)
        Me.tpGeneral.Controls.Add(Me.Label7)
        Me.tpGeneral.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpGeneral.Location = New System.Drawing.Point(4, 23)
        Me.tpGeneral.Name = "tpGeneral"
        Me.tpGeneral.Size = New System.Drawing.Size(736, 240)
        Me.tpGeneral.TabIndex = 0
        Me.tpGeneral.Text = "     General     "
        '
        'lblFecAntiguedad
        '
        Me.lblFecAntiguedad.AutoSize = True
        Me.lblFecAntiguedad.Location = New System.Drawing.Point(571, 108)
        Me.lblFecAntiguedad.Name = "lblFecAntiguedad"
        Me.lblFecAntiguedad.Size = New System.Drawing.Size(84, 14)
        Me.lblFecAntiguedad.TabIndex = 40
        Me.lblFecAntiguedad.Text = "F. Antiguedad:"
        '
        'mskFechaAntiguedad
        '
        Me.mskFechaAntiguedad.Location = New System.Drawing.Point(656, 105)
        Me.mskFechaAntiguedad.Mask = "##/##/####"
        Me.mskFechaAntiguedad.Name = "mskFechaAntiguedad"
        Me.mskFechaAntiguedad.Size = New System.Drawing.Size(72, 20)
        Me.mskFechaAntiguedad.TabIndex = 17
        '
        'txtSueldoMensual
        '
        Me.txtSueldoMensual.Location = New System.Drawing.Point(656, 12)
        Me.txtSueldoMensual.Name = "txtSueldoMensual"
        Me.txtSueldoMensual.Size = New System.Drawing.Size(72, 20)
        Me.txtSueldoMensual.TabIndex = 13
        '
        'Label104
        '
        Me.Label104.AutoSize = True
        Me.Label104.Location = New System.Drawing.Point(577, 15)
        Me.Label104.Name = "Label104"
        Me.Label104.Size = New System.Drawing.Size(73, 14)
        Me.Label104.TabIndex = 37
        Me.Label104.Text = "S. Mensual :"
        '
        'lblAntFactor
        '
        Me.lblAntFactor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAntFactor.Location = New System.Drawing.Point(482, 170)
        Me.lblAntFactor.Name = "lblAntFactor"
        Me.lblAntFactor.Size = New System.Drawing.Size(32, 15)
        Me.lblAntFactor.TabIndex = 36
        Me.lblAntFactor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label94
        '
        Me.Label94.Location = New System.Drawing.Point(402, 171)
        Me.Label94.Name = "Label94"
        Me.Label94.Size = New System.Drawing.Size(73, 15)
        Me.Label94.TabIndex = 35
        Me.Label94.Text = "Antiguedad :"
        '
        'cmbCambioPuesto
        '
        Me.cmbCambioPuesto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCambioPuesto.Location = New System.Drawing.Point(86, 105)
        Me.cmbCambioPuesto.Name = "cmbCambioPuesto"
        Me.cmbCambioPuesto.Size = New System.Drawing.Size(288, 22)
        Me.cmbCambioPuesto.TabIndex = 18
        Me.cmbCambioPuesto.Visible = False
        '
        'lblCambioPuesto
        '
        Me.lblCambioPuesto.AutoSize = True
        Me.lblCambioPuesto.ForeColor = System.Drawing.Color.DarkRed
        Me.lblCambioPuesto.Location = New System.Drawing.Point(16, 108)
        Me.lblCambioPuesto.Name = "lblCambioPuesto"
        Me.lblCambioPuesto.Size = New System.Drawing.Size(55, 14)
        Me.lblCambioPuesto.TabIndex = 34
        Me.lblCambioPuesto.Text = "Cambio :"
        Me.lblCambioPuesto.Visible = False
        '
        'mskFechaModificacion
        '
        Me.mskFechaModificacion.Location = New System.Drawing.Point(494, 105)
        Me.mskFechaModificacion.Mask = "##/##/####"
        Me.mskFechaModificacion.MaxLength = 10
        Me.mskFechaModificacion.Name = "mskFechaModificacion"
        Me.mskFechaModificacion.Size = New System.Drawing.Size(72, 20)
        Me.mskFechaModificacion.TabIndex = 16
        Me.mskFechaModificacion.Text = "__/__/____"
        Me.mskFechaModificacion.Visible = False
        '
        'lblModificacion
        '
        Me.lblModificacion.AutoSize = True
        Me.lblModificacion.Location = New System.Drawing.Point(390, 108)
        Me.lblModificacion.Name = "lblModificacion"
        Me.lblModificacion.Size = New System.Drawing.Size(93, 14)
        Me.lblModificacion.TabIndex = 33
        Me.lblModificacion.Text = "F. Modificación :"
        Me.lblModificacion.Visible = False
        '
        'pnlContrato
        '
        Me.pnlContrato.Controls.Add(Me.picContrato)
        Me.pnlContrato.Controls.Add(Me.pnlLine10)
        Me.pnlContrato.Controls.Add(Me.lblContratoDias)
        Me.pnlContrato.Controls.Add(Me.lblConratoDuracion)
        Me.pnlContrato.Controls.Add(Me.lblContratoFin)
        Me.pnlContrato.Controls.Add(Me.lblContratoInicio)
        Me.pnlContrato.Controls.Add(Me.Label70)
        Me.pnlContrato.Controls.Add(Me.Label69)
        Me.pnlContrato.Controls.Add(Me.Label68)
        Me.pnlContrato.Controls.Add(Me.Label6)
        Me.pnlContrato.Controls.Add(Me.pnlLine9)
        Me.pnlContrato.Controls.Add(Me.Label5)
        Me.pnlContrato.Controls.Add(Me.pnlLine8)
        Me.pnlContrato.Location = New System.Drawing.Point(528, 133)
        Me.pnlContrato.Name = "pnlContrato"
        Me.pnlContrato.Size = New System.Drawing.Size(200, 97)
        Me.pnlContrato.TabIndex = 32
        '
        'picContrato
        '
        Me.picContrato.Image = CType(resources.GetObject("picContrato.Image"), System.Drawing.Image)
        Me.picContrato.Location = New System.Drawing.Point(165, 20)
        Me.picContrato.Name = "picContrato"
        Me.picContrato.Size = New System.Drawing.Size(24, 24)
        Me.picContrato.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picContrato.TabIndex = 12
        Me.picContrato.TabStop = False
        Me.picContrato.Visible = False
        '
        'pnlLine10
        '
        Me.pnlLine10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLine10.Location = New System.Drawing.Point(8, 15)
        Me.pnlLine10.Name = "pnlLine10"
        Me.pnlLine10.Size = New System.Drawing.Size(4, 82)
        Me.pnlLine10.TabIndex = 11
        '
        'lblContratoDias
        '
        Me.lblContratoDias.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblContratoDias.Location = New System.Drawing.Point(160, 74)
        Me.lblContratoDias.Name = "lblContratoDias"
        Me.lblContratoDias.Size = New System.Drawing.Size(40, 15)
        Me.lblContratoDias.TabIndex = 10
        Me.lblContratoDias.Text = "9999"
        Me.lblContratoDias.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblConratoDuracion
        '
        Me.lblConratoDuracion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblConratoDuracion.Location = New System.Drawing.Point(80, 74)
        Me.lblConratoDuracion.Name = "lblConratoDuracion"
        Me.lblConratoDuracion.Size = New System.Drawing.Size(32, 15)
        Me.lblConratoDuracion.TabIndex = 9
        Me.lblConratoDuracion.Text = "999"
        Me.lblConratoDuracion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblContratoFin
        '
        Me.lblContratoFin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblContratoFin.Location = New System.Drawing.Point(80, 45)
        Me.lblContratoFin.Name = "lblContratoFin"
        Me.lblContratoFin.Size = New System.Drawing.Size(72, 14)
        Me.lblContratoFin.TabIndex = 8
        Me.lblContratoFin.Text = "01/01/2007"
        Me.lblContratoFin.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblContratoInicio
        '
        Me.lblContratoInicio.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblContratoInicio.Location = New System.Drawing.Point(80, 22)
        Me.lblContratoInicio.Name = "lblContratoInicio"
        Me.lblContratoInicio.Size = New System.Drawing.Size(72, 15)
        Me.lblContratoInicio.TabIndex = 7
        Me.lblContratoInicio.Text = "01/01/2007"
        Me.lblContratoInicio.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label70
        '
        Me.Label70.AutoSize = True
        Me.Label70.Location = New System.Drawing.Point(120, 74)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(36, 14)
        Me.Label70.TabIndex = 6
        Me.Label70.Text = "Días :"
        '
        'Label69
        '
        Me.Label69.AutoSize = True
        Me.Label69.Location = New System.Drawing.Point(16, 74)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(61, 14)
        Me.Label69.TabIndex = 5
        Me.Label69.Text = "Duración :"
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.Location = New System.Drawing.Point(16, 45)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(49, 14)
        Me.Label68.TabIndex = 4
        Me.Label68.Text = "F. Final :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(55, 14)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "F. Inicial :"
        '
        'pnlLine9
        '
        Me.pnlLine9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLine9.Location = New System.Drawing.Point(146, 7)
        Me.pnlLine9.Name = "pnlLine9"
        Me.pnlLine9.Size = New System.Drawing.Size(49, 4)
        Me.pnlLine9.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(88, 3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 14)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Contrato"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pnlLine8
        '
        Me.pnlLine8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLine8.Location = New System.Drawing.Point(7, 7)
        Me.pnlLine8.Name = "pnlLine8"
        Me.pnlLine8.Size = New System.Drawing.Size(80, 4)
        Me.pnlLine8.TabIndex = 0
        '
        'lblFactor
        '
        Me.lblFactor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFactor.Location = New System.Drawing.Point(454, 149)
        Me.lblFactor.Name = "lblFactor"
        Me.lblFactor.Size = New System.Drawing.Size(62, 14)
        Me.lblFactor.TabIndex = 31
        Me.lblFactor.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(402, 149)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(47, 14)
        Me.Label24.TabIndex = 30
        Me.Label24.Text = "Factor :"
        '
        'lblDescCentro
        '
        Me.lblDescCentro.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescCentro.Location = New System.Drawing.Point(208, 193)
        Me.lblDescCentro.Name = "lblDescCentro"
        Me.lblDescCentro.Size = New System.Drawing.Size(312, 15)
        Me.lblDescCentro.TabIndex = 29
        '
        'lblDescTipoTrabajador
        '
        Me.lblDescTipoTrabajador.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescTipoTrabajador.Location = New System.Drawing.Point(208, 171)
        Me.lblDescTipoTrabajador.Name = "lblDescTipoTrabajador"
        Me.lblDescTipoTrabajador.Size = New System.Drawing.Size(184, 15)
        Me.lblDescTipoTrabajador.TabIndex = 28
        '
        'lblDescTipoFactor
        '
        Me.lblDescTipoFactor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescTipoFactor.Location = New System.Drawing.Point(208, 149)
        Me.lblDescTipoFactor.Name = "lblDescTipoFactor"
        Me.lblDescTipoFactor.Size = New System.Drawing.Size(184, 14)
        Me.lblDescTipoFactor.TabIndex = 27
        '
        'lblClaveCentro
        '
        Me.lblClaveCentro.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveCentro.Location = New System.Drawing.Point(136, 193)
        Me.lblClaveCentro.Name = "lblClaveCentro"
        Me.lblClaveCentro.Size = New System.Drawing.Size(64, 15)
        Me.lblClaveCentro.TabIndex = 26
        '
        'lblTipoTrabajador
        '
        Me.lblTipoTrabajador.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTipoTrabajador.Location = New System.Drawing.Point(136, 171)
        Me.lblTipoTrabajador.Name = "lblTipoTrabajador"
        Me.lblTipoTrabajador.Size = New System.Drawing.Size(64, 15)
        Me.lblTipoTrabajador.TabIndex = 25
        Me.lblTipoTrabajador.Visible = False
        '
        'lblClaveFactor
        '
        Me.lblClaveFactor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveFactor.Location = New System.Drawing.Point(136, 149)
        Me.lblClaveFactor.Name = "lblClaveFactor"
        Me.lblClaveFactor.Size = New System.Drawing.Size(64, 14)
        Me.lblClaveFactor.TabIndex = 24
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(16, 193)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(111, 14)
        Me.Label17.TabIndex = 23
        Me.Label17.Text = "Centro de Costos :"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(16, 171)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(98, 14)
        Me.Label16.TabIndex = 22
        Me.Label16.Text = "Tipo Trabajador :"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(16, 149)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(74, 14)
        Me.Label15.TabIndex = 21
        Me.Label15.Text = "Tipo Factor :"
        '
        'pnlLinea1
        '
        Me.pnlLinea1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLinea1.Location = New System.Drawing.Point(16, 134)
        Me.pnlLinea1.Name = "pnlLinea1"
        Me.pnlLinea1.Size = New System.Drawing.Size(704, 3)
        Me.pnlLinea1.TabIndex = 20
        '
        'txtSueldoInfonavit
        '
        Me.txtSueldoInfonavit.Location = New System.Drawing.Point(494, 82)
        Me.txtSueldoInfonavit.MaxLength = 12
        Me.txtSueldoInfonavit.Name = "txtSueldoInfonavit"
        Me.txtSueldoInfonavit.ReadOnly = True
        Me.txtSueldoInfonavit.Size = New System.Drawing.Size(72, 20)
        Me.txtSueldoInfonavit.TabIndex = 17
        Me.txtSueldoInfonavit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSueldoVariable
        '
        Me.txtSueldoVariable.Location = New System.Drawing.Point(494, 35)
        Me.txtSueldoVariable.MaxLength = 12
        Me.txtSueldoVariable.Name = "txtSueldoVariable"
        Me.txtSueldoVariable.Size = New System.Drawing.Size(72, 20)
        Me.txtSueldoVariable.TabIndex = 14
        Me.txtSueldoVariable.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtSueldoIntegrado
        '
        Me.txtSueldoIntegrado.Location = New System.Drawing.Point(494, 59)
        Me.txtSueldoIntegrado.MaxLength = 12
        Me.txtSueldoIntegrado.Name = "txtSueldoIntegrado"
        Me.txtSueldoIntegrado.Size = New System.Drawing.Size(72, 20)
        Me.txtSueldoIntegrado.TabIndex = 15
        Me.txtSueldoIntegrado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(390, 84)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(93, 14)
        Me.Label14.TabIndex = 16
        Me.Label14.Text = "S. Int. Infonavit :"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(390, 37)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(70, 14)
        Me.Label13.TabIndex = 15
        Me.Label13.Text = "S. Variable :"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(390, 61)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(79, 14)
        Me.Label11.TabIndex = 14
        Me.Label11.Text = "S. Integrado :"
        '
        'txtSueldoDiario
        '
        Me.txtSueldoDiario.Location = New System.Drawing.Point(494, 12)
        Me.txtSueldoDiario.MaxLength = 12
        Me.txtSueldoDiario.Name = "txtSueldoDiario"
        Me.txtSueldoDiario.Size = New System.Drawing.Size(72, 20)
        Me.txtSueldoDiario.TabIndex = 12
        Me.txtSueldoDiario.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblPuesto
        '
        Me.lblPuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPuesto.Location = New System.Drawing.Point(166, 84)
        Me.lblPuesto.Name = "lblPuesto"
        Me.lblPuesto.Size = New System.Drawing.Size(208, 14)
        Me.lblPuesto.TabIndex = 12
        '
        'lblDepto
        '
        Me.lblDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDepto.Location = New System.Drawing.Point(166, 61)
        Me.lblDepto.Name = "lblDepto"
        Me.lblDepto.Size = New System.Drawing.Size(208, 15)
        Me.lblDepto.TabIndex = 11
        '
        'lblSucursal
        '
        Me.lblSucursal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSucursal.Location = New System.Drawing.Point(166, 37)
        Me.lblSucursal.Name = "lblSucursal"
        Me.lblSucursal.Size = New System.Drawing.Size(208, 15)
        Me.lblSucursal.TabIndex = 10
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.Color.DarkRed
        Me.Label12.Location = New System.Drawing.Point(390, 15)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(57, 14)
        Me.Label12.TabIndex = 9
        Me.Label12.Text = "S. Diario :"
        '
        'lblCompania
        '
        Me.lblCompania.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCompania.Location = New System.Drawing.Point(166, 15)
        Me.lblCompania.Name = "lblCompania"
        Me.lblCompania.Size = New System.Drawing.Size(208, 15)
        Me.lblCompania.TabIndex = 8
        '
        'txtPuesto
        '
        Me.txtPuesto.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtPuesto.Location = New System.Drawing.Point(86, 82)
        Me.txtPuesto.MaxLength = 8
        Me.txtPuesto.Name = "txtPuesto"
        Me.txtPuesto.Size = New System.Drawing.Size(72, 20)
        Me.txtPuesto.TabIndex = 11
        '
        'txtDepto
        '
        Me.txtDepto.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDepto.Location = New System.Drawing.Point(86, 59)
        Me.txtDepto.MaxLength = 8
        Me.txtDepto.Name = "txtDepto"
        Me.txtDepto.Size = New System.Drawing.Size(72, 20)
        Me.txtDepto.TabIndex = 10
        '
        'txtSucursal
        '
        Me.txtSucursal.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSucursal.Location = New System.Drawing.Point(86, 35)
        Me.txtSucursal.MaxLength = 8
        Me.txtSucursal.Name = "txtSucursal"
        Me.txtSucursal.Size = New System.Drawing.Size(72, 20)
        Me.txtSucursal.TabIndex = 9
        '
        'txtCompania
        '
        Me.txtCompania.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCompania.Location = New System.Drawing.Point(86, 12)
        Me.txtCompania.MaxLength = 8
        Me.txtCompania.Name = "txtCompania"
        Me.txtCompania.Size = New System.Drawing.Size(72, 20)
        Me.txtCompania.TabIndex = 8
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.DarkRed
        Me.Label10.Location = New System.Drawing.Point(16, 84)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(52, 14)
        Me.Label10.TabIndex = 3
        Me.Label10.Text = "Puesto :"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.DarkRed
        Me.Label9.Location = New System.Drawing.Point(16, 61)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(48, 14)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "Depto. :"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.DarkRed
        Me.Label8.Location = New System.Drawing.Point(16, 37)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(61, 14)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Sucursal :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.DarkRed
        Me.Label7.Location = New System.Drawing.Point(16, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(68, 14)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Compañia :"
        '
        'tpRh
        '
        Me.tpRh.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpRh.Controls.Add(Me.cmbEstadoNivel)
        Me.tpRh.Controls.Add(Me.Label100)
        Me.tpRh.Controls.Add(Me.cmbInstitutos)
        Me.tpRh.Controls.Add(Me.Label99)
        Me.tpRh.Controls.Add(Me.txtLocalidad)
        Me.tpRh.Controls.Add(Me.Label96)
        Me.tpRh.Controls.Add(Me.Label79)
        Me.tpRh.Controls.Add(Me.Label78)
        Me.tpRh.Controls.Add(Me.txtNacionalidad)
        Me.tpRh.Controls.Add(Me.cmbEstadoCivil)
        Me.tpRh.Controls.Add(Me.cmbSexo)
        Me.tpRh.Controls.Add(Me.txtMadre)
        Me.tpRh.Controls.Add(Me.txtPadre)
        Me.tpRh.Controls.Add(Me.cmbLugarNacimiento)
        Me.tpRh.Controls.Add(Me.dtpFechaNacimiento)
        Me.tpRh.Controls.Add(Me.Label32)
        Me.tpRh.Controls.Add(Me.Label31)
        Me.tpRh.Controls.Add(Me.Label30)
        Me.tpRh.Controls.Add(Me.Label29)
        Me.tpRh.Controls.Add(Me.Label28)
        Me.tpRh.Controls.Add(Me.Label27)
        Me.tpRh.Controls.Add(Me.Label26)
        Me.tpRh.Controls.Add(Me.Panel1)
        Me.tpRh.Controls.Add(Me.txtCP)
        Me.tpRh.Controls.Add(Me.txtMunicipio)
        Me.tpRh.Controls.Add(Me.txtNumero)
        Me.tpRh.Controls.Add(Me.Label25)
        Me.tpRh.Controls.Add(Me.Label23)
        Me.tpRh.Controls.Add(Me.Label22)
        Me.tpRh.Controls.Add(Me.cmbEstado)
        Me.tpRh.Controls.Add(Me.txtColonia)
        Me.tpRh.Controls.Add(Me.txtCalle)
        Me.tpRh.Controls.Add(Me.txtTelefono)
        Me.tpRh.Controls.Add(Me.txtCelular)
        Me.tpRh.Controls.Add(Me.txtOtroTel)
        Me.tpRh.Controls.Add(Me.Label21)
        Me.tpRh.Controls.Add(Me.Label20)
        Me.tpRh.Controls.Add(Me.Label19)
        Me.tpRh.Controls.Add(Me.Label18)
        Me.tpRh.Controls.Add(Me.cmbEscolaridad)
        Me.tpRh.Controls.Add(Me.Label33)
        Me.tpRh.Controls.Add(Me.cmbCarrera)
        Me.tpRh.Controls.Add(Me.Label77)
        Me.tpRh.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpRh.Location = New System.Drawing.Point(4, 23)
        Me.tpRh.Name = "tpRh"
        Me.tpRh.Size = New System.Drawing.Size(736, 240)
        Me.tpRh.TabIndex = 1
        Me.tpRh.Text = "       RH       "
        '
        'cmbEstadoNivel
        '
        Me.cmbEstadoNivel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstadoNivel.Location = New System.Drawing.Point(639, 193)
        Me.cmbEstadoNivel.Name = "cmbEstadoNivel"
        Me.cmbEstadoNivel.Size = New System.Drawing.Size(81, 22)
        Me.cmbEstadoNivel.TabIndex = 39
        '
        'Label100
        '
        Me.Label100.Location = New System.Drawing.Point(592, 198)
        Me.Label100.Name = "Label100"
        Me.Label100.Size = New System.Drawing.Size(48, 15)
        Me.Label100.TabIndex = 41
        Me.Label100.Text = "Estado"
        '
        'cmbInstitutos
        '
        Me.cmbInstitutos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInstitutos.Location = New System.Drawing.Point(408, 146)
        Me.cmbInstitutos.Name = "cmbInstitutos"
        Me.cmbInstitutos.Size = New System.Drawing.Size(312, 22)
        Me.cmbInstitutos.TabIndex = 34
        '
        'Label99
        '
        Me.Label99.Location = New System.Drawing.Point(356, 149)
        Me.Label99.Name = "Label99"
        Me.Label99.Size = New System.Drawing.Size(53, 15)
        Me.Label99.TabIndex = 39
        Me.Label99.Text = "Instituto"
        '
        'txtLocalidad
        '
        Me.txtLocalidad.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtLocalidad.Location = New System.Drawing.Point(440, 59)
        Me.txtLocalidad.MaxLength = 50
        Me.txtLocalidad.Name = "txtLocalidad"
        Me.txtLocalidad.Size = New System.Drawing.Size(224, 20)
        Me.txtLocalidad.TabIndex = 25
        '
        'Label96
        '
        Me.Label96.Location = New System.Drawing.Point(368, 63)
        Me.Label96.Name = "Label96"
        Me.Label96.Size = New System.Drawing.Size(62, 15)
        Me.Label96.TabIndex = 37
        Me.Label96.Text = "Localidad:"
        '
        'Label79
        '
        Me.Label79.Location = New System.Drawing.Point(497, 89)
        Me.Label79.Name = "Label79"
        Me.Label79.Size = New System.Drawing.Size(39, 15)
        Me.Label79.TabIndex = 36
        Me.Label79.Text = "Otro :"
        '
        'Label78
        '
        Me.Label78.Location = New System.Drawing.Point(256, 89)
        Me.Label78.Name = "Label78"
        Me.Label78.Size = New System.Drawing.Size(56, 15)
        Me.Label78.TabIndex = 34
        Me.Label78.Text = "Celular :"
        '
        'txtNacionalidad
        '
        Me.txtNacionalidad.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNacionalidad.Location = New System.Drawing.Point(602, 122)
        Me.txtNacionalidad.MaxLength = 50
        Me.txtNacionalidad.Name = "txtNacionalidad"
        Me.txtNacionalidad.Size = New System.Drawing.Size(120, 20)
        Me.txtNacionalidad.TabIndex = 32
        '
        'cmbEstadoCivil
        '
        Me.cmbEstadoCivil.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstadoCivil.Items.AddRange(New Object() {"SOLTERO", "CASADO", "DIVORCIADO", "UNION LIBRE", "VIUDO", "SEPARADO"})
        Me.cmbEstadoCivil.Location = New System.Drawing.Point(408, 123)
        Me.cmbEstadoCivil.Name = "cmbEstadoCivil"
        Me.cmbEstadoCivil.Size = New System.Drawing.Size(104, 22)
        Me.cmbEstadoCivil.TabIndex = 31
        '
        'cmbSexo
        '
        Me.cmbSexo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSexo.Items.AddRange(New Object() {"F", "M"})
        Me.cmbSexo.Location = New System.Drawing.Point(296, 123)
        Me.cmbSexo.Name = "cmbSexo"
        Me.cmbSexo.Size = New System.Drawing.Size(48, 22)
        Me.cmbSexo.TabIndex = 30
        '
        'txtMadre
        '
        Me.txtMadre.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtMadre.Location = New System.Drawing.Point(120, 191)
        Me.txtMadre.MaxLength = 50
        Me.txtMadre.Name = "txtMadre"
        Me.txtMadre.Size = New System.Drawing.Size(224, 20)
        Me.txtMadre.TabIndex = 36
        '
        'txtPadre
        '
        Me.txtPadre.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtPadre.Location = New System.Drawing.Point(120, 169)
        Me.txtPadre.MaxLength = 50
        Me.txtPadre.Name = "txtPadre"
        Me.txtPadre.Size = New System.Drawing.Size(224, 20)
        Me.txtPadre.TabIndex = 35
        '
        'cmbLugarNacimiento
        '
        Me.cmbLugarNacimiento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLugarNacimiento.Location = New System.Drawing.Point(120, 146)
        Me.cmbLugarNacimiento.Name = "cmbLugarNacimiento"
        Me.cmbLugarNacimiento.Size = New System.Drawing.Size(224, 22)
        Me.cmbLugarNacimiento.TabIndex = 33
        '
        'dtpFechaNacimiento
        '
        Me.dtpFechaNacimiento.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaNacimiento.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaNacimiento.Location = New System.Drawing.Point(120, 123)
        Me.dtpFechaNacimiento.Name = "dtpFechaNacimiento"
        Me.dtpFechaNacimiento.Size = New System.Drawing.Size(96, 20)
        Me.dtpFechaNacimiento.TabIndex = 29
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(520, 126)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(81, 14)
        Me.Label32.TabIndex = 22
        Me.Label32.Text = "Nacionalidad :"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(357, 126)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(48, 14)
        Me.Label31.TabIndex = 21
        Me.Label31.Text = "E. Civil :"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(248, 126)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(40, 14)
        Me.Label30.TabIndex = 20
        Me.Label30.Text = "Sexo :"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(16, 193)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(95, 14)
        Me.Label29.TabIndex = 19
        Me.Label29.Text = "Nombre Madre :"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(16, 171)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(92, 14)
        Me.Label28.TabIndex = 18
        Me.Label28.Text = "Nombre Padre :"
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(16, 149)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(70, 14)
        Me.Label27.TabIndex = 17
        Me.Label27.Text = "Lugar Nac. :"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(16, 126)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(70, 14)
        Me.Label26.TabIndex = 16
        Me.Label26.Text = "Fecha Nac. :"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Location = New System.Drawing.Point(16, 111)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(704, 4)
        Me.Panel1.TabIndex = 15
        '
        'txtCP
        '
        Me.txtCP.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCP.Location = New System.Drawing.Point(656, 12)
        Me.txtCP.MaxLength = 5
        Me.txtCP.Name = "txtCP"
        Me.txtCP.Size = New System.Drawing.Size(56, 20)
        Me.txtCP.TabIndex = 21
        '
        'txtMunicipio
        '
        Me.txtMunicipio.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtMunicipio.Location = New System.Drawing.Point(440, 35)
        Me.txtMunicipio.MaxLength = 50
        Me.txtMunicipio.Name = "txtMunicipio"
        Me.txtMunicipio.ReadOnly = True
        Me.txtMunicipio.Size = New System.Drawing.Size(224, 20)
        Me.txtMunicipio.TabIndex = 23
        '
        'txtNumero
        '
        Me.txtNumero.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNumero.Location = New System.Drawing.Point(440, 12)
        Me.txtNumero.MaxLength = 6
        Me.txtNumero.Name = "txtNumero"
        Me.txtNumero.Size = New System.Drawing.Size(88, 20)
        Me.txtNumero.TabIndex = 20
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(560, 13)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(89, 14)
        Me.Label25.TabIndex = 11
        Me.Label25.Text = "Código Postal :"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(368, 38)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(66, 14)
        Me.Label23.TabIndex = 10
        Me.Label23.Text = "Municipio :"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(368, 15)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(57, 14)
        Me.Label22.TabIndex = 9
        Me.Label22.Text = "Número :"
        '
        'cmbEstado
        '
        Me.cmbEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstado.Enabled = False
        Me.cmbEstado.Items.AddRange(New Object() {""})
        Me.cmbEstado.Location = New System.Drawing.Point(112, 59)
        Me.cmbEstado.Name = "cmbEstado"
        Me.cmbEstado.Size = New System.Drawing.Size(184, 22)
        Me.cmbEstado.TabIndex = 24
        '
        'txtColonia
        '
        Me.txtColonia.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtColonia.Location = New System.Drawing.Point(112, 35)
        Me.txtColonia.MaxLength = 50
        Me.txtColonia.Name = "txtColonia"
        Me.txtColonia.Size = New System.Drawing.Size(184, 20)
        Me.txtColonia.TabIndex = 22
        '
        'txtCalle
        '
        Me.txtCalle.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCalle.Location = New System.Drawing.Point(112, 12)
        Me.txtCalle.MaxLength = 50
        Me.txtCalle.Name = "txtCalle"
        Me.txtCalle.Size = New System.Drawing.Size(184, 20)
        Me.txtCalle.TabIndex = 19
        '
        'txtTelefono
        '
        Me.txtTelefono.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTelefono.Location = New System.Drawing.Point(112, 84)
        Me.txtTelefono.MaxLength = 15
        Me.txtTelefono.Name = "txtTelefono"
        Me.txtTelefono.Size = New System.Drawing.Size(128, 20)
        Me.txtTelefono.TabIndex = 26
        '
        'txtCelular
        '
        Me.txtCelular.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCelular.Location = New System.Drawing.Point(312, 84)
        Me.txtCelular.MaxLength = 15
        Me.txtCelular.Name = "txtCelular"
        Me.txtCelular.Size = New System.Drawing.Size(168, 20)
        Me.txtCelular.TabIndex = 27
        '
        'txtOtroTel
        '
        Me.txtOtroTel.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtOtroTel.Location = New System.Drawing.Point(540, 84)
        Me.txtOtroTel.MaxLength = 15
        Me.txtOtroTel.Name = "txtOtroTel"
        Me.txtOtroTel.Size = New System.Drawing.Size(170, 20)
        Me.txtOtroTel.TabIndex = 28
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(16, 86)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(91, 14)
        Me.Label21.TabIndex = 3
        Me.Label21.Text = "Telefono Casa :"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(16, 62)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(50, 14)
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Estado :"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(16, 38)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(54, 14)
        Me.Label19.TabIndex = 1
        Me.Label19.Text = "Colonia :"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(16, 15)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(40, 14)
        Me.Label18.TabIndex = 0
        Me.Label18.Text = "Calle :"
        '
        'cmbEscolaridad
        '
        Me.cmbEscolaridad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEscolaridad.Location = New System.Drawing.Point(468, 171)
        Me.cmbEscolaridad.Name = "cmbEscolaridad"
        Me.cmbEscolaridad.Size = New System.Drawing.Size(252, 22)
        Me.cmbEscolaridad.TabIndex = 37
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(357, 174)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(101, 14)
        Me.Label33.TabIndex = 23
        Me.Label33.Text = "Nivel de Estudios"
        '
        'cmbCarrera
        '
        Me.cmbCarrera.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCarrera.Location = New System.Drawing.Point(469, 193)
        Me.cmbCarrera.Name = "cmbCarrera"
        Me.cmbCarrera.Size = New System.Drawing.Size(115, 22)
        Me.cmbCarrera.TabIndex = 38
        '
        'Label77
        '
        Me.Label77.Location = New System.Drawing.Point(358, 197)
        Me.Label77.Name = "Label77"
        Me.Label77.Size = New System.Drawing.Size(112, 15)
        Me.Label77.TabIndex = 32
        Me.Label77.Text = "Grado de Estudios"
        '
        'tpNomina
        '
        Me.tpNomina.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpNomina.Controls.Add(Me.Label107)
        Me.tpNomina.Controls.Add(Me.cmbRegimen)
        Me.tpNomina.Controls.Add(Me.GroupBox2)
        Me.tpNomina.Controls.Add(Me.btnGenerarRfc)
        Me.tpNomina.Controls.Add(Me.txtControlInterno)
        Me.tpNomina.Controls.Add(Me.cmbCuotaSindical)
        Me.tpNomina.Controls.Add(Me.cmbDerechoPTU)
        Me.tpNomina.Controls.Add(Me.txtComisiones)
        Me.tpNomina.Controls.Add(Me.cmbTipoPago)
        Me.tpNomina.Controls.Add(Me.cmbTipoNomina)
        Me.tpNomina.Controls.Add(Me.txtRFC)
        Me.tpNomina.Controls.Add(Me.Label44)
        Me.tpNomina.Controls.Add(Me.Label41)
        Me.tpNomina.Controls.Add(Me.Label40)
        Me.tpNomina.Controls.Add(Me.Label38)
        Me.tpNomina.Controls.Add(Me.Label37)
        Me.tpNomina.Controls.Add(Me.Label35)
        Me.tpNomina.Controls.Add(Me.Label34)
        Me.tpNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpNomina.Location = New System.Drawing.Point(4, 23)
        Me.tpNomina.Name = "tpNomina"
        Me.tpNomina.Size = New System.Drawing.Size(736, 240)
        Me.tpNomina.TabIndex = 2
        Me.tpNomina.Text = "     Nomina     "
        '
        'Label107
        '
        Me.Label107.AutoSize = True
        Me.Label107.Location = New System.Drawing.Point(12, 123)
        Me.Label107.Name = "Label107"
        Me.Label107.Size = New System.Drawing.Size(135, 14)
        Me.Label107.TabIndex = 52
        Me.Label107.Text = "Regimen Contratacion :"
        '
        'cmbRegimen
        '
        Me.cmbRegimen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRegimen.FormattingEnabled = True
        Me.cmbRegimen.Items.AddRange(New Object() {"NO ESPECIFICADO", "ASIMILADOS A SALARIOS", "SUELDOS Y SALARIOS", "JUBILADOS", "PENSIONADOS"})
        Me.cmbRegimen.Location = New System.Drawing.Point(157, 119)
        Me.cmbRegimen.Name = "cmbRegimen"
        Me.cmbRegimen.Size = New System.Drawing.Size(563, 22)
        Me.cmbRegimen.TabIndex = 48
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtNumTarjeta)
        Me.GroupBox2.Controls.Add(Me.Label97)
        Me.GroupBox2.Controls.Add(Me.cmbBanco)
        Me.GroupBox2.Controls.Add(Me.Label105)
        Me.GroupBox2.Controls.Add(Me.txtCLABE)
        Me.GroupBox2.Controls.Add(Me.Label101)
        Me.GroupBox2.Controls.Add(Me.txtCuentaBanco)
        Me.GroupBox2.Controls.Add(Me.Label39)
        Me.GroupBox2.Location = New System.Drawing.Point(15, 147)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(705, 71)
        Me.GroupBox2.TabIndex = 50
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Banco"
        '
        'txtNumTarjeta
        '
        Me.txtNumTarjeta.Location = New System.Drawing.Point(492, 17)
        Me.txtNumTarjeta.MaxLength = 30
        Me.txtNumTarjeta.Name = "txtNumTarjeta"
        Me.txtNumTarjeta.Size = New System.Drawing.Size(200, 20)
        Me.txtNumTarjeta.TabIndex = 51
        '
        'Label97
        '
        Me.Label97.Location = New System.Drawing.Point(12, 19)
        Me.Label97.Name = "Label97"
        Me.Label97.Size = New System.Drawing.Size(72, 15)
        Me.Label97.TabIndex = 44
        Me.Label97.Text = "Banco :"
        '
        'cmbBanco
        '
        Me.cmbBanco.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBanco.Location = New System.Drawing.Point(142, 15)
        Me.cmbBanco.Name = "cmbBanco"
        Me.cmbBanco.Size = New System.Drawing.Size(201, 22)
        Me.cmbBanco.TabIndex = 49
        '
        'Label105
        '
        Me.Label105.AutoSize = True
        Me.Label105.Location = New System.Drawing.Point(436, 46)
        Me.Label105.Name = "Label105"
        Me.Label105.Size = New System.Drawing.Size(49, 14)
        Me.Label105.TabIndex = 48
        Me.Label105.Text = "CLABE :"
        '
        'txtCLABE
        '
        Me.txtCLABE.Location = New System.Drawing.Point(492, 45)
        Me.txtCLABE.MaxLength = 30
        Me.txtCLABE.Name = "txtCLABE"
        Me.txtCLABE.Size = New System.Drawing.Size(200, 20)
        Me.txtCLABE.TabIndex = 52
        '
        'Label101
        '
        Me.Label101.Location = New System.Drawing.Point(388, 19)
        Me.Label101.Name = "Label101"
        Me.Label101.Size = New System.Drawing.Size(100, 14)
        Me.Label101.TabIndex = 46
        Me.Label101.Text = "Numero Tarjeta :"
        '
        'txtCuentaBanco
        '
        Me.txtCuentaBanco.Location = New System.Drawing.Point(142, 44)
        Me.txtCuentaBanco.MaxLength = 30
        Me.txtCuentaBanco.Name = "txtCuentaBanco"
        Me.txtCuentaBanco.Size = New System.Drawing.Size(200, 20)
        Me.txtCuentaBanco.TabIndex = 50
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(12, 46)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(101, 14)
        Me.Label39.TabIndex = 5
        Me.Label39.Text = "Cuenta Bancaria :"
        '
        'btnGenerarRfc
        '
        Me.btnGenerarRfc.Image = CType(resources.GetObject("btnGenerarRfc.Image"), System.Drawing.Image)
        Me.btnGenerarRfc.Location = New System.Drawing.Point(272, 11)
        Me.btnGenerarRfc.Name = "btnGenerarRfc"
        Me.btnGenerarRfc.Size = New System.Drawing.Size(21, 20)
        Me.btnGenerarRfc.TabIndex = 41
        '
        'txtControlInterno
        '
        Me.txtControlInterno.Location = New System.Drawing.Point(538, 64)
        Me.txtControlInterno.MaxLength = 16
        Me.txtControlInterno.Name = "txtControlInterno"
        Me.txtControlInterno.Size = New System.Drawing.Size(120, 20)
        Me.txtControlInterno.TabIndex = 46
        '
        'cmbCuotaSindical
        '
        Me.cmbCuotaSindical.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCuotaSindical.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbCuotaSindical.Location = New System.Drawing.Point(538, 36)
        Me.cmbCuotaSindical.Name = "cmbCuotaSindical"
        Me.cmbCuotaSindical.Size = New System.Drawing.Size(56, 22)
        Me.cmbCuotaSindical.TabIndex = 44
        '
        'cmbDerechoPTU
        '
        Me.cmbDerechoPTU.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDerechoPTU.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbDerechoPTU.Location = New System.Drawing.Point(538, 10)
        Me.cmbDerechoPTU.Name = "cmbDerechoPTU"
        Me.cmbDerechoPTU.Size = New System.Drawing.Size(56, 22)
        Me.cmbDerechoPTU.TabIndex = 42
        '
        'txtComisiones
        '
        Me.txtComisiones.Location = New System.Drawing.Point(120, 93)
        Me.txtComisiones.MaxLength = 10
        Me.txtComisiones.Name = "txtComisiones"
        Me.txtComisiones.Size = New System.Drawing.Size(88, 20)
        Me.txtComisiones.TabIndex = 47
        '
        'cmbTipoPago
        '
        Me.cmbTipoPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoPago.Items.AddRange(New Object() {"EFECTIVO", "TARJETA"})
        Me.cmbTipoPago.Location = New System.Drawing.Point(120, 63)
        Me.cmbTipoPago.Name = "cmbTipoPago"
        Me.cmbTipoPago.Size = New System.Drawing.Size(128, 22)
        Me.cmbTipoPago.TabIndex = 45
        '
        'cmbTipoNomina
        '
        Me.cmbTipoNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoNomina.Items.AddRange(New Object() {"SEMANAL", "QUINCENAL", "DECENAL", "MENSUAL"})
        Me.cmbTipoNomina.Location = New System.Drawing.Point(120, 35)
        Me.cmbTipoNomina.Name = "cmbTipoNomina"
        Me.cmbTipoNomina.Size = New System.Drawing.Size(192, 22)
        Me.cmbTipoNomina.TabIndex = 43
        '
        'txtRFC
        '
        Me.txtRFC.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRFC.Location = New System.Drawing.Point(120, 11)
        Me.txtRFC.MaxLength = 13
        Me.txtRFC.Name = "txtRFC"
        Me.txtRFC.Size = New System.Drawing.Size(152, 20)
        Me.txtRFC.TabIndex = 40
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Location = New System.Drawing.Point(392, 67)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(97, 14)
        Me.Label44.TabIndex = 10
        Me.Label44.Text = "Control interno :"
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(392, 40)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(90, 14)
        Me.Label41.TabIndex = 7
        Me.Label41.Text = "Cuota Sindical :"
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(392, 13)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(83, 14)
        Me.Label40.TabIndex = 6
        Me.Label40.Text = "Derecho PTU :"
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Location = New System.Drawing.Point(12, 95)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(80, 14)
        Me.Label38.TabIndex = 4
        Me.Label38.Text = "Comisiones :"
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(12, 66)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(67, 14)
        Me.Label37.TabIndex = 3
        Me.Label37.Text = "Tipo pago :"
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(12, 39)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(81, 14)
        Me.Label35.TabIndex = 1
        Me.Label35.Text = "Tipo nomina :"
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.ForeColor = System.Drawing.Color.DarkRed
        Me.Label34.Location = New System.Drawing.Point(12, 14)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(42, 14)
        Me.Label34.TabIndex = 0
        Me.Label34.Text = "R.F.C. :"
        '
        'tpImssInfonavit
        '
        Me.tpImssInfonavit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpImssInfonavit.Controls.Add(Me.Panel7)
        Me.tpImssInfonavit.Controls.Add(Me.Panel6)
        Me.tpImssInfonavit.Controls.Add(Me.cmbJornada)
        Me.tpImssInfonavit.Controls.Add(Me.Label106)
        Me.tpImssInfonavit.Controls.Add(Me.cmbTipoCredito)
        Me.tpImssInfonavit.Controls.Add(Me.txtValorBimestre)
        Me.tpImssInfonavit.Controls.Add(Me.txtValorCredito)
        Me.tpImssInfonavit.Controls.Add(Me.txtCredito)
        Me.tpImssInfonavit.Controls.Add(Me.Label67)
        Me.tpImssInfonavit.Controls.Add(Me.Label66)
        Me.tpImssInfonavit.Controls.Add(Me.Label65)
        Me.tpImssInfonavit.Controls.Add(Me.Label64)
        Me.tpImssInfonavit.Controls.Add(Me.Label63)
        Me.tpImssInfonavit.Controls.Add(Me.Label62)
        Me.tpImssInfonavit.Controls.Add(Me.Label59)
        Me.tpImssInfonavit.Controls.Add(Me.Panel4)
        Me.tpImssInfonavit.Controls.Add(Me.Panel3)
        Me.tpImssInfonavit.Controls.Add(Me.txtUnidadMedica)
        Me.tpImssInfonavit.Controls.Add(Me.cmbSemanaReducida)
        Me.tpImssInfonavit.Controls.Add(Me.cmbTipoContrato)
        Me.tpImssInfonavit.Controls.Add(Me.txtAportacionAdicional)
        Me.tpImssInfonavit.Controls.Add(Me.txtAfore)
        Me.tpImssInfonavit.Controls.Add(Me.txtCurp)
        Me.tpImssInfonavit.Controls.Add(Me.txtAfiliacion)
        Me.tpImssInfonavit.Controls.Add(Me.Label61)
        Me.tpImssInfonavit.Controls.Add(Me.Label60)
        Me.tpImssInfonavit.Controls.Add(Me.Label58)
        Me.tpImssInfonavit.Controls.Add(Me.Label57)
        Me.tpImssInfonavit.Controls.Add(Me.Label56)
        Me.tpImssInfonavit.Controls.Add(Me.Label55)
        Me.tpImssInfonavit.Controls.Add(Me.Label54)
        Me.tpImssInfonavit.Controls.Add(Me.Label53)
        Me.tpImssInfonavit.Controls.Add(Me.Panel2)
        Me.tpImssInfonavit.Controls.Add(Me.pnlLinea6)
        Me.tpImssInfonavit.Controls.Add(Me.mskFechaOtorgaCredito)
        Me.tpImssInfonavit.Controls.Add(Me.mskFechaInicioCredito)
        Me.tpImssInfonavit.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpImssInfonavit.Location = New System.Drawing.Point(4, 23)
        Me.tpImssInfonavit.Name = "tpImssInfonavit"
        Me.tpImssInfonavit.Size = New System.Drawing.Size(736, 240)
        Me.tpImssInfonavit.TabIndex = 4
        Me.tpImssInfonavit.Text = "    IMSS / Infonavit    "
        '
        'Panel7
        '
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel7.Location = New System.Drawing.Point(424, 121)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(296, 4)
        Me.Panel7.TabIndex = 2
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Location = New System.Drawing.Point(16, 121)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(296, 4)
        Me.Panel6.TabIndex = 1
        '
        'cmbJornada
        '
        Me.cmbJornada.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbJornada.FormattingEnabled = True
        Me.cmbJornada.Location = New System.Drawing.Point(441, 97)
        Me.cmbJornada.Name = "cmbJornada"
        Me.cmbJornada.Size = New System.Drawing.Size(127, 22)
        Me.cmbJornada.TabIndex = 60
        '
        'Label106
        '
        Me.Label106.AutoSize = True
        Me.Label106.Location = New System.Drawing.Point(312, 100)
        Me.Label106.Name = "Label106"
        Me.Label106.Size = New System.Drawing.Size(101, 14)
        Me.Label106.TabIndex = 55
        Me.Label106.Text = "Tipo de Jornada :"
        '
        'cmbTipoCredito
        '
        Me.cmbTipoCredito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoCredito.Enabled = False
        Me.cmbTipoCredito.Items.AddRange(New Object() {"SIN CRÉDITO", "PORCENTAJE VAR. EN BIMESTRE", "CUOTA FIJA", "VECES SALARIO MIN. DF", "PORCENTAJE FIJO"})
        Me.cmbTipoCredito.Location = New System.Drawing.Point(440, 153)
        Me.cmbTipoCredito.Name = "cmbTipoCredito"
        Me.cmbTipoCredito.Size = New System.Drawing.Size(208, 22)
        Me.cmbTipoCredito.TabIndex = 66
        '
        'txtValorBimestre
        '
        Me.txtValorBimestre.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtValorBimestre.Location = New System.Drawing.Point(136, 198)
        Me.txtValorBimestre.MaxLength = 15
        Me.txtValorBimestre.Name = "txtValorBimestre"
        Me.txtValorBimestre.ReadOnly = True
        Me.txtValorBimestre.Size = New System.Drawing.Size(136, 20)
        Me.txtValorBimestre.TabIndex = 64
        Me.txtValorBimestre.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtValorCredito
        '
        Me.txtValorCredito.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtValorCredito.Location = New System.Drawing.Point(136, 175)
        Me.txtValorCredito.MaxLength = 15
        Me.txtValorCredito.Name = "txtValorCredito"
        Me.txtValorCredito.ReadOnly = True
        Me.txtValorCredito.Size = New System.Drawing.Size(136, 20)
        Me.txtValorCredito.TabIndex = 63
        Me.txtValorCredito.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtCredito
        '
        Me.txtCredito.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCredito.Location = New System.Drawing.Point(136, 131)
        Me.txtCredito.MaxLength = 15
        Me.txtCredito.Name = "txtCredito"
        Me.txtCredito.ReadOnly = True
        Me.txtCredito.Size = New System.Drawing.Size(136, 20)
        Me.txtCredito.TabIndex = 61
        '
        'Label67
        '
        Me.Label67.AutoSize = True
        Me.Label67.Location = New System.Drawing.Point(320, 156)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(79, 14)
        Me.Label67.TabIndex = 26
        Me.Label67.Text = "Tipo crédito :"
        '
        'Label66
        '
        Me.Label66.AutoSize = True
        Me.Label66.Location = New System.Drawing.Point(320, 134)
        Me.Label66.Name = "Label66"
        Me.Label66.Size = New System.Drawing.Size(100, 14)
        Me.Label66.TabIndex = 25
        Me.Label66.Text = "F. Otorgamiento :"
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Location = New System.Drawing.Point(16, 201)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(95, 14)
        Me.Label65.TabIndex = 24
        Me.Label65.Text = "Valor bimestre :"
        '
        'Label64
        '
        Me.Label64.AutoSize = True
        Me.Label64.Location = New System.Drawing.Point(16, 178)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(83, 14)
        Me.Label64.TabIndex = 23
        Me.Label64.Text = "Valor crédito :"
        '
        'Label63
        '
        Me.Label63.AutoSize = True
        Me.Label63.Location = New System.Drawing.Point(16, 156)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(77, 14)
        Me.Label63.TabIndex = 22
        Me.Label63.Text = "Fecha Inicio :"
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Location = New System.Drawing.Point(16, 134)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(74, 14)
        Me.Label62.TabIndex = 21
        Me.Label62.Text = "No. Crédito :"
        '
        'Label59
        '
        Me.Label59.ForeColor = System.Drawing.Color.Navy
        Me.Label59.Location = New System.Drawing.Point(319, 115)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(96, 15)
        Me.Label59.TabIndex = 20
        Me.Label59.Text = "Infonavit"
        Me.Label59.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(424, 123)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(296, 3)
        Me.Panel4.TabIndex = 19
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Location = New System.Drawing.Point(16, 123)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(296, 3)
        Me.Panel3.TabIndex = 18
        '
        'txtUnidadMedica
        '
        Me.txtUnidadMedica.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtUnidadMedica.Location = New System.Drawing.Point(440, 75)
        Me.txtUnidadMedica.MaxLength = 3
        Me.txtUnidadMedica.Name = "txtUnidadMedica"
        Me.txtUnidadMedica.Size = New System.Drawing.Size(54, 20)
        Me.txtUnidadMedica.TabIndex = 59
        '
        'cmbSemanaReducida
        '
        Me.cmbSemanaReducida.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSemanaReducida.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbSemanaReducida.Location = New System.Drawing.Point(440, 50)
        Me.cmbSemanaReducida.Name = "cmbSemanaReducida"
        Me.cmbSemanaReducida.Size = New System.Drawing.Size(56, 22)
        Me.cmbSemanaReducida.TabIndex = 58
        '
        'cmbTipoContrato
        '
        Me.cmbTipoContrato.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoContrato.Items.AddRange(New Object() {"CONSTRUCCIÓN", "EVENTUAL", "PERMANENTE"})
        Me.cmbTipoContrato.Location = New System.Drawing.Point(440, 27)
        Me.cmbTipoContrato.Name = "cmbTipoContrato"
        Me.cmbTipoContrato.Size = New System.Drawing.Size(128, 22)
        Me.cmbTipoContrato.TabIndex = 57
        '
        'txtAportacionAdicional
        '
        Me.txtAportacionAdicional.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtAportacionAdicional.Location = New System.Drawing.Point(136, 94)
        Me.txtAportacionAdicional.MaxLength = 15
        Me.txtAportacionAdicional.Name = "txtAportacionAdicional"
        Me.txtAportacionAdicional.Size = New System.Drawing.Size(136, 20)
        Me.txtAportacionAdicional.TabIndex = 56
        Me.txtAportacionAdicional.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtAfore
        '
        Me.txtAfore.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtAfore.Location = New System.Drawing.Point(136, 71)
        Me.txtAfore.MaxLength = 20
        Me.txtAfore.Name = "txtAfore"
        Me.txtAfore.Size = New System.Drawing.Size(136, 20)
        Me.txtAfore.TabIndex = 55
        '
        'txtCurp
        '
        Me.txtCurp.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCurp.Location = New System.Drawing.Point(136, 49)
        Me.txtCurp.MaxLength = 18
        Me.txtCurp.Name = "txtCurp"
        Me.txtCurp.Size = New System.Drawing.Size(152, 20)
        Me.txtCurp.TabIndex = 54
        '
        'txtAfiliacion
        '
        Me.txtAfiliacion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtAfiliacion.Location = New System.Drawing.Point(136, 27)
        Me.txtAfiliacion.MaxLength = 11
        Me.txtAfiliacion.Name = "txtAfiliacion"
        Me.txtAfiliacion.Size = New System.Drawing.Size(152, 20)
        Me.txtAfiliacion.TabIndex = 53
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(312, 78)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(92, 14)
        Me.Label61.TabIndex = 10
        Me.Label61.Text = "Unidad Médica :"
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(312, 54)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(108, 14)
        Me.Label60.TabIndex = 9
        Me.Label60.Text = "Semana reducida :"
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(312, 30)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(108, 14)
        Me.Label58.TabIndex = 7
        Me.Label58.Text = "Tipo contratación :"
        '
        'Label57
        '
        Me.Label57.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(16, 97)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(100, 14)
        Me.Label57.TabIndex = 6
        Me.Label57.Text = "Aport. Adicional :"
        '
        'Label56
        '
        Me.Label56.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(16, 74)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(44, 14)
        Me.Label56.TabIndex = 5
        Me.Label56.Text = "Afore :"
        '
        'Label55
        '
        Me.Label55.AutoSize = True
        Me.Label55.ForeColor = System.Drawing.Color.DarkRed
        Me.Label55.Location = New System.Drawing.Point(16, 52)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(42, 14)
        Me.Label55.TabIndex = 4
        Me.Label55.Text = "CURP :"
        '
        'Label54
        '
        Me.Label54.AutoSize = True
        Me.Label54.ForeColor = System.Drawing.Color.DarkRed
        Me.Label54.Location = New System.Drawing.Point(16, 30)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(83, 14)
        Me.Label54.TabIndex = 3
        Me.Label54.Text = "No. Afiliación :"
        '
        'Label53
        '
        Me.Label53.ForeColor = System.Drawing.Color.Navy
        Me.Label53.Location = New System.Drawing.Point(320, 7)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(96, 15)
        Me.Label53.TabIndex = 2
        Me.Label53.Text = "IMSS"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(424, 15)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(296, 4)
        Me.Panel2.TabIndex = 1
        '
        'pnlLinea6
        '
        Me.pnlLinea6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLinea6.Location = New System.Drawing.Point(16, 15)
        Me.pnlLinea6.Name = "pnlLinea6"
        Me.pnlLinea6.Size = New System.Drawing.Size(296, 4)
        Me.pnlLinea6.TabIndex = 0
        '
        'mskFechaOtorgaCredito
        '
        Me.mskFechaOtorgaCredito.Enabled = False
        Me.mskFechaOtorgaCredito.Location = New System.Drawing.Point(440, 131)
        Me.mskFechaOtorgaCredito.Mask = "##/##/####"
        Me.mskFechaOtorgaCredito.MaxLength = 10
        Me.mskFechaOtorgaCredito.Name = "mskFechaOtorgaCredito"
        Me.mskFechaOtorgaCredito.ReadOnly = True
        Me.mskFechaOtorgaCredito.Size = New System.Drawing.Size(72, 20)
        Me.mskFechaOtorgaCredito.TabIndex = 65
        Me.mskFechaOtorgaCredito.Text = "__/__/____"
        '
        'mskFechaInicioCredito
        '
        Me.mskFechaInicioCredito.Enabled = False
        Me.mskFechaInicioCredito.Location = New System.Drawing.Point(136, 153)
        Me.mskFechaInicioCredito.Mask = "##/##/####"
        Me.mskFechaInicioCredito.MaxLength = 10
        Me.mskFechaInicioCredito.Name = "mskFechaInicioCredito"
        Me.mskFechaInicioCredito.ReadOnly = True
        Me.mskFechaInicioCredito.Size = New System.Drawing.Size(72, 20)
        Me.mskFechaInicioCredito.TabIndex = 62
        Me.mskFechaInicioCredito.Text = "__/__/____"
        '
        'tpReloj
        '
        Me.tpReloj.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpReloj.Controls.Add(Me.txtTurnoActual)
        Me.tpReloj.Controls.Add(Me.Label110)
        Me.tpReloj.Controls.Add(Me.ckbPagarPrimaDominical)
        Me.tpReloj.Controls.Add(Me.ckbPagarFestivosTrabajados)
        Me.tpReloj.Controls.Add(Me.ckbHorarioFlexible)
        Me.tpReloj.Controls.Add(Me.ckbPagarHorasExtras)
        Me.tpReloj.Controls.Add(Me.ckbRequiereChecar)
        Me.tpReloj.Controls.Add(Me.ckbPermitirChecar)
        Me.tpReloj.Controls.Add(Me.Label43)
        Me.tpReloj.Controls.Add(Me.Label42)
        Me.tpReloj.Controls.Add(Me.cmbDescanso2)
        Me.tpReloj.Controls.Add(Me.cmbDescanso1)
        Me.tpReloj.Controls.Add(Me.Label36)
        Me.tpReloj.Controls.Add(Me.txtTurno)
        Me.tpReloj.Controls.Add(Me.cmbSupervisores)
        Me.tpReloj.Controls.Add(Me.Label95)
        Me.tpReloj.Location = New System.Drawing.Point(4, 23)
        Me.tpReloj.Name = "tpReloj"
        Me.tpReloj.Size = New System.Drawing.Size(736, 240)
        Me.tpReloj.TabIndex = 11
        Me.tpReloj.Text = "Reloj"
        '
        'txtTurnoActual
        '
        Me.txtTurnoActual.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTurnoActual.Location = New System.Drawing.Point(109, 71)
        Me.txtTurnoActual.MaxLength = 6
        Me.txtTurnoActual.Name = "txtTurnoActual"
        Me.txtTurnoActual.Size = New System.Drawing.Size(88, 20)
        Me.txtTurnoActual.TabIndex = 78
        '
        'Label110
        '
        Me.Label110.AutoSize = True
        Me.Label110.Location = New System.Drawing.Point(16, 73)
        Me.Label110.Name = "Label110"
        Me.Label110.Size = New System.Drawing.Size(82, 14)
        Me.Label110.TabIndex = 77
        Me.Label110.Text = "Turno Actual :"
        '
        'ckbPagarPrimaDominical
        '
        Me.ckbPagarPrimaDominical.Location = New System.Drawing.Point(440, 126)
        Me.ckbPagarPrimaDominical.Name = "ckbPagarPrimaDominical"
        Me.ckbPagarPrimaDominical.Size = New System.Drawing.Size(168, 15)
        Me.ckbPagarPrimaDominical.TabIndex = 76
        Me.ckbPagarPrimaDominical.Text = "Pagar Prima Dominical"
        '
        'ckbPagarFestivosTrabajados
        '
        Me.ckbPagarFestivosTrabajados.Location = New System.Drawing.Point(440, 104)
        Me.ckbPagarFestivosTrabajados.Name = "ckbPagarFestivosTrabajados"
        Me.ckbPagarFestivosTrabajados.Size = New System.Drawing.Size(168, 15)
        Me.ckbPagarFestivosTrabajados.TabIndex = 75
        Me.ckbPagarFestivosTrabajados.Text = "Pagar Festivos Trabajados"
        '
        'ckbHorarioFlexible
        '
        Me.ckbHorarioFlexible.Location = New System.Drawing.Point(440, 82)
        Me.ckbHorarioFlexible.Name = "ckbHorarioFlexible"
        Me.ckbHorarioFlexible.Size = New System.Drawing.Size(128, 15)
        Me.ckbHorarioFlexible.TabIndex = 74
        Me.ckbHorarioFlexible.Text = "Horario Flexible"
        '
        'ckbPagarHorasExtras
        '
        Me.ckbPagarHorasExtras.Location = New System.Drawing.Point(440, 59)
        Me.ckbPagarHorasExtras.Name = "ckbPagarHorasExtras"
        Me.ckbPagarHorasExtras.Size = New System.Drawing.Size(128, 15)
        Me.ckbPagarHorasExtras.TabIndex = 73
        Me.ckbPagarHorasExtras.Text = "Pagar Horas Extras"
        '
        'ckbRequiereChecar
        '
        Me.ckbRequiereChecar.Location = New System.Drawing.Point(440, 37)
        Me.ckbRequiereChecar.Name = "ckbRequiereChecar"
        Me.ckbRequiereChecar.Size = New System.Drawing.Size(136, 16)
        Me.ckbRequiereChecar.TabIndex = 72
        Me.ckbRequiereChecar.Text = "Requiere Checar"
        '
        'ckbPermitirChecar
        '
        Me.ckbPermitirChecar.Location = New System.Drawing.Point(440, 15)
        Me.ckbPermitirChecar.Name = "ckbPermitirChecar"
        Me.ckbPermitirChecar.Size = New System.Drawing.Size(136, 15)
        Me.ckbPermitirChecar.TabIndex = 71
        Me.ckbPermitirChecar.Text = "Permitir Checar"
        '
        'Label43
        '
        Me.Label43.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(16, 130)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(76, 14)
        Me.Label43.TabIndex = 44
        Me.Label43.Text = "Descanso 2 :"
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(16, 100)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(76, 14)
        Me.Label42.TabIndex = 43
        Me.Label42.Text = "Descanso 1 :"
        '
        'cmbDescanso2
        '
        Me.cmbDescanso2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDescanso2.Items.AddRange(New Object() {"NINGUNO", "DOMINGO", "LUNES", "MARTES", "MIERCOLES", "JUEVES", "VIERNES", "SABADO"})
        Me.cmbDescanso2.Location = New System.Drawing.Point(109, 127)
        Me.cmbDescanso2.Name = "cmbDescanso2"
        Me.cmbDescanso2.Size = New System.Drawing.Size(104, 22)
        Me.cmbDescanso2.TabIndex = 70
        '
        'cmbDescanso1
        '
        Me.cmbDescanso1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDescanso1.Items.AddRange(New Object() {"NINGUNO", "DOMINGO", "LUNES", "MARTES", "MIERCOLES", "JUEVES", "VIERNES", "SABADO"})
        Me.cmbDescanso1.Location = New System.Drawing.Point(109, 97)
        Me.cmbDescanso1.Name = "cmbDescanso1"
        Me.cmbDescanso1.Size = New System.Drawing.Size(104, 22)
        Me.cmbDescanso1.TabIndex = 69
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(16, 46)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(89, 14)
        Me.Label36.TabIndex = 36
        Me.Label36.Text = "Turno Nomina :"
        '
        'txtTurno
        '
        Me.txtTurno.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTurno.Location = New System.Drawing.Point(109, 45)
        Me.txtTurno.MaxLength = 6
        Me.txtTurno.Name = "txtTurno"
        Me.txtTurno.Size = New System.Drawing.Size(88, 20)
        Me.txtTurno.TabIndex = 68
        '
        'cmbSupervisores
        '
        Me.cmbSupervisores.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSupervisores.Location = New System.Drawing.Point(109, 15)
        Me.cmbSupervisores.Name = "cmbSupervisores"
        Me.cmbSupervisores.Size = New System.Drawing.Size(296, 22)
        Me.cmbSupervisores.TabIndex = 67
        '
        'Label95
        '
        Me.Label95.Location = New System.Drawing.Point(16, 18)
        Me.Label95.Name = "Label95"
        Me.Label95.Size = New System.Drawing.Size(72, 14)
        Me.Label95.TabIndex = 0
        Me.Label95.Text = "Supervisor:"
        '
        'tpNotas
        '
        Me.tpNotas.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpNotas.Location = New System.Drawing.Point(4, 23)
        Me.tpNotas.Name = "tpNotas"
        Me.tpNotas.Size = New System.Drawing.Size(736, 240)
        Me.tpNotas.TabIndex = 5
        Me.tpNotas.Text = "     Notas     "
        '
        'tpExtras
        '
        Me.tpExtras.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpExtras.Controls.Add(Me.txtCorreoElectronico)
        Me.tpExtras.Controls.Add(Me.Label102)
        Me.tpExtras.Controls.Add(Me.GroupBox1)
        Me.tpExtras.Controls.Add(Me.cmbOmiteCalculo)
        Me.tpExtras.Controls.Add(Me.Label93)
        Me.tpExtras.Controls.Add(Me.btnExtras)
        Me.tpExtras.Controls.Add(Me.cmbdesplazado)
        Me.tpExtras.Controls.Add(Me.Label92)
        Me.tpExtras.Controls.Add(Me.Label91)
        Me.tpExtras.Controls.Add(Me.txtPuntuacion)
        Me.tpExtras.Controls.Add(Me.Label82)
        Me.tpExtras.Controls.Add(Me.cmbtiposan)
        Me.tpExtras.Controls.Add(Me.Label80)
        Me.tpExtras.Controls.Add(Me.txtTelefonoAccidente)
        Me.tpExtras.Controls.Add(Me.Label52)
        Me.tpExtras.Controls.Add(Me.txtNombreAccidente)
        Me.tpExtras.Controls.Add(Me.Label51)
        Me.tpExtras.Controls.Add(Me.pnlLinea5)
        Me.tpExtras.Controls.Add(Me.txtReferencia)
        Me.tpExtras.Controls.Add(Me.txtLocker)
        Me.tpExtras.Controls.Add(Me.cmbInduccion)
        Me.tpExtras.Controls.Add(Me.Label50)
        Me.tpExtras.Controls.Add(Me.Label49)
        Me.tpExtras.Controls.Add(Me.Label48)
        Me.tpExtras.Controls.Add(Me.Label47)
        Me.tpExtras.Controls.Add(Me.pnlLinea4)
        Me.tpExtras.Controls.Add(Me.cmbCalcularNomina)
        Me.tpExtras.Controls.Add(Me.Label45)
        Me.tpExtras.Controls.Add(Me.mskFM2)
        Me.tpExtras.Controls.Add(Me.mskFM3)
        Me.tpExtras.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpExtras.Location = New System.Drawing.Point(4, 23)
        Me.tpExtras.Name = "tpExtras"
        Me.tpExtras.Size = New System.Drawing.Size(736, 240)
        Me.tpExtras.TabIndex = 3
        Me.tpExtras.Text = "      Extras      "
        '
        'txtCorreoElectronico
        '
        Me.txtCorreoElectronico.Location = New System.Drawing.Point(200, 160)
        Me.txtCorreoElectronico.Name = "txtCorreoElectronico"
        Me.txtCorreoElectronico.Size = New System.Drawing.Size(264, 20)
        Me.txtCorreoElectronico.TabIndex = 90
        '
        'Label102
        '
        Me.Label102.Location = New System.Drawing.Point(18, 162)
        Me.Label102.Name = "Label102"
        Me.Label102.Size = New System.Drawing.Size(118, 14)
        Me.Label102.TabIndex = 75
        Me.Label102.Text = "Correo Electronico:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtVig_tarjeta)
        Me.GroupBox1.Controls.Add(Me.Label98)
        Me.GroupBox1.Controls.Add(Me.Label46)
        Me.GroupBox1.Controls.Add(Me.mskTarjetaSalud)
        Me.GroupBox1.Location = New System.Drawing.Point(17, 54)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(175, 82)
        Me.GroupBox1.TabIndex = 74
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tarjeta Salud"
        '
        'txtVig_tarjeta
        '
        Me.txtVig_tarjeta.Location = New System.Drawing.Point(64, 52)
        Me.txtVig_tarjeta.MaxLength = 3
        Me.txtVig_tarjeta.Name = "txtVig_tarjeta"
        Me.txtVig_tarjeta.Size = New System.Drawing.Size(40, 20)
        Me.txtVig_tarjeta.TabIndex = 80
        Me.txtVig_tarjeta.Text = "0"
        '
        'Label98
        '
        Me.Label98.Location = New System.Drawing.Point(8, 54)
        Me.Label98.Name = "Label98"
        Me.Label98.Size = New System.Drawing.Size(144, 13)
        Me.Label98.TabIndex = 57
        Me.Label98.Text = "Vigencia                  dias"
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(8, 26)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(69, 14)
        Me.Label46.TabIndex = 3
        Me.Label46.Text = "Expedida el"
        '
        'mskTarjetaSalud
        '
        Me.mskTarjetaSalud.Location = New System.Drawing.Point(85, 24)
        Me.mskTarjetaSalud.Mask = "##/##/####"
        Me.mskTarjetaSalud.MaxLength = 10
        Me.mskTarjetaSalud.Name = "mskTarjetaSalud"
        Me.mskTarjetaSalud.Size = New System.Drawing.Size(72, 20)
        Me.mskTarjetaSalud.TabIndex = 79
        Me.mskTarjetaSalud.Text = "__/__/____"
        '
        'cmbOmiteCalculo
        '
        Me.cmbOmiteCalculo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOmiteCalculo.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbOmiteCalculo.Location = New System.Drawing.Point(410, 11)
        Me.cmbOmiteCalculo.Name = "cmbOmiteCalculo"
        Me.cmbOmiteCalculo.Size = New System.Drawing.Size(56, 22)
        Me.cmbOmiteCalculo.TabIndex = 78
        '
        'Label93
        '
        Me.Label93.Location = New System.Drawing.Point(224, 16)
        Me.Label93.Name = "Label93"
        Me.Label93.Size = New System.Drawing.Size(185, 16)
        Me.Label93.TabIndex = 72
        Me.Label93.Text = "Omitir en Calculo Permanente:"
        '
        'btnExtras
        '
        Me.btnExtras.Location = New System.Drawing.Point(634, 123)
        Me.btnExtras.Name = "btnExtras"
        Me.btnExtras.Size = New System.Drawing.Size(80, 23)
        Me.btnExtras.TabIndex = 89
        Me.btnExtras.Text = "Otros..."
        '
        'cmbdesplazado
        '
        Me.cmbdesplazado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbdesplazado.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbdesplazado.Location = New System.Drawing.Point(544, 103)
        Me.cmbdesplazado.Name = "cmbdesplazado"
        Me.cmbdesplazado.Size = New System.Drawing.Size(72, 22)
        Me.cmbdesplazado.TabIndex = 87
        '
        'Label92
        '
        Me.Label92.Location = New System.Drawing.Point(440, 106)
        Me.Label92.Name = "Label92"
        Me.Label92.Size = New System.Drawing.Size(80, 15)
        Me.Label92.TabIndex = 70
        Me.Label92.Text = "Desplazado:"
        '
        'Label91
        '
        Me.Label91.Location = New System.Drawing.Point(224, 106)
        Me.Label91.Name = "Label91"
        Me.Label91.Size = New System.Drawing.Size(112, 15)
        Me.Label91.TabIndex = 68
        Me.Label91.Text = "Vencimiento FM2:"
        '
        'txtPuntuacion
        '
        Me.txtPuntuacion.Location = New System.Drawing.Point(544, 57)
        Me.txtPuntuacion.Name = "txtPuntuacion"
        Me.txtPuntuacion.Size = New System.Drawing.Size(72, 20)
        Me.txtPuntuacion.TabIndex = 85
        '
        'Label82
        '
        Me.Label82.Location = New System.Drawing.Point(440, 59)
        Me.Label82.Name = "Label82"
        Me.Label82.Size = New System.Drawing.Size(80, 15)
        Me.Label82.TabIndex = 67
        Me.Label82.Text = "Puntuación:"
        '
        'cmbtiposan
        '
        Me.cmbtiposan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbtiposan.Items.AddRange(New Object() {"AB", "AB-", "A+", "A-", "B+", "B-", "O+", "O-"})
        Me.cmbtiposan.Location = New System.Drawing.Point(544, 79)
        Me.cmbtiposan.Name = "cmbtiposan"
        Me.cmbtiposan.Size = New System.Drawing.Size(72, 22)
        Me.cmbtiposan.TabIndex = 86
        '
        'Label80
        '
        Me.Label80.Location = New System.Drawing.Point(440, 83)
        Me.Label80.Name = "Label80"
        Me.Label80.Size = New System.Drawing.Size(112, 14)
        Me.Label80.TabIndex = 65
        Me.Label80.Text = "Tipo de Sangre :"
        '
        'txtTelefonoAccidente
        '
        Me.txtTelefonoAccidente.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTelefonoAccidente.Location = New System.Drawing.Point(544, 186)
        Me.txtTelefonoAccidente.MaxLength = 15
        Me.txtTelefonoAccidente.Name = "txtTelefonoAccidente"
        Me.txtTelefonoAccidente.Size = New System.Drawing.Size(112, 20)
        Me.txtTelefonoAccidente.TabIndex = 92
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(472, 188)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(68, 14)
        Me.Label52.TabIndex = 16
        Me.Label52.Text = "al teléfono:"
        '
        'txtNombreAccidente
        '
        Me.txtNombreAccidente.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNombreAccidente.Location = New System.Drawing.Point(200, 186)
        Me.txtNombreAccidente.MaxLength = 50
        Me.txtNombreAccidente.Name = "txtNombreAccidente"
        Me.txtNombreAccidente.Size = New System.Drawing.Size(264, 20)
        Me.txtNombreAccidente.TabIndex = 91
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Location = New System.Drawing.Point(16, 188)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(171, 14)
        Me.Label51.TabIndex = 14
        Me.Label51.Text = "En caso de accidente llamar a:"
        '
        'pnlLinea5
        '
        Me.pnlLinea5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLinea5.Location = New System.Drawing.Point(16, 151)
        Me.pnlLinea5.Name = "pnlLinea5"
        Me.pnlLinea5.Size = New System.Drawing.Size(704, 4)
        Me.pnlLinea5.TabIndex = 13
        '
        'txtReferencia
        '
        Me.txtReferencia.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtReferencia.Location = New System.Drawing.Point(344, 57)
        Me.txtReferencia.MaxLength = 6
        Me.txtReferencia.Name = "txtReferencia"
        Me.txtReferencia.Size = New System.Drawing.Size(56, 20)
        Me.txtReferencia.TabIndex = 81
        '
        'txtLocker
        '
        Me.txtLocker.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtLocker.Location = New System.Drawing.Point(544, 126)
        Me.txtLocker.MaxLength = 4
        Me.txtLocker.Name = "txtLocker"
        Me.txtLocker.Size = New System.Drawing.Size(64, 20)
        Me.txtLocker.TabIndex = 88
        '
        'cmbInduccion
        '
        Me.cmbInduccion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInduccion.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbInduccion.Location = New System.Drawing.Point(344, 126)
        Me.cmbInduccion.Name = "cmbInduccion"
        Me.cmbInduccion.Size = New System.Drawing.Size(56, 22)
        Me.cmbInduccion.TabIndex = 84
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(224, 83)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(107, 14)
        Me.Label50.TabIndex = 7
        Me.Label50.Text = "Vencimiento FM3 :"
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(224, 59)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(72, 14)
        Me.Label49.TabIndex = 6
        Me.Label49.Text = "Referencia :"
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(441, 130)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(52, 14)
        Me.Label48.TabIndex = 5
        Me.Label48.Text = "Locker :"
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Location = New System.Drawing.Point(224, 129)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(66, 14)
        Me.Label47.TabIndex = 4
        Me.Label47.Text = "Inducción :"
        '
        'pnlLinea4
        '
        Me.pnlLinea4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLinea4.Location = New System.Drawing.Point(16, 45)
        Me.pnlLinea4.Name = "pnlLinea4"
        Me.pnlLinea4.Size = New System.Drawing.Size(704, 3)
        Me.pnlLinea4.TabIndex = 2
        '
        'cmbCalcularNomina
        '
        Me.cmbCalcularNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCalcularNomina.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbCalcularNomina.Location = New System.Drawing.Point(128, 12)
        Me.cmbCalcularNomina.Name = "cmbCalcularNomina"
        Me.cmbCalcularNomina.Size = New System.Drawing.Size(56, 22)
        Me.cmbCalcularNomina.TabIndex = 77
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Location = New System.Drawing.Point(16, 15)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(101, 14)
        Me.Label45.TabIndex = 0
        Me.Label45.Text = "Calcular nomina :"
        '
        'mskFM2
        '
        Me.mskFM2.Location = New System.Drawing.Point(344, 103)
        Me.mskFM2.Mask = "##/##/####"
        Me.mskFM2.MaxLength = 10
        Me.mskFM2.Name = "mskFM2"
        Me.mskFM2.Size = New System.Drawing.Size(72, 20)
        Me.mskFM2.TabIndex = 83
        Me.mskFM2.Text = "__/__/____"
        '
        'mskFM3
        '
        Me.mskFM3.Location = New System.Drawing.Point(344, 79)
        Me.mskFM3.Mask = "##/##/####"
        Me.mskFM3.MaxLength = 10
        Me.mskFM3.Name = "mskFM3"
        Me.mskFM3.Size = New System.Drawing.Size(72, 20)
        Me.mskFM3.TabIndex = 82
        Me.mskFM3.Text = "__/__/____"
        '
        'tpRequisitos
        '
        Me.tpRequisitos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpRequisitos.Controls.Add(Me.btnImp18)
        Me.tpRequisitos.Controls.Add(Me.btnImp17)
        Me.tpRequisitos.Controls.Add(Me.btnImp16)
        Me.tpRequisitos.Controls.Add(Me.btnImp15)
        Me.tpRequisitos.Controls.Add(Me.btnImp14)
        Me.tpRequisitos.Controls.Add(Me.btnImp13)
        Me.tpRequisitos.Controls.Add(Me.btnImp12)
        Me.tpRequisitos.Controls.Add(Me.btnImp11)
        Me.tpRequisitos.Controls.Add(Me.btnImp10)
        Me.tpRequisitos.Controls.Add(Me.btnImp9)
        Me.tpRequisitos.Controls.Add(Me.btnImp8)
        Me.tpRequisitos.Controls.Add(Me.btnImp7)
        Me.tpRequisitos.Controls.Add(Me.btnImp6)
        Me.tpRequisitos.Controls.Add(Me.btnImp5)
        Me.tpRequisitos.Controls.Add(Me.btnImp4)
        Me.tpRequisitos.Controls.Add(Me.btnImp3)
        Me.tpRequisitos.Controls.Add(Me.btnImp2)
        Me.tpRequisitos.Controls.Add(Me.btnImp1)
        Me.tpRequisitos.Controls.Add(Me.btnFile18)
        Me.tpRequisitos.Controls.Add(Me.btnFile17)
        Me.tpRequisitos.Controls.Add(Me.btnFile16)
        Me.tpRequisitos.Controls.Add(Me.btnFile15)
        Me.tpRequisitos.Controls.Add(Me.btnFile14)
        Me.tpRequisitos.Controls.Add(Me.btnFile13)
        Me.tpRequisitos.Controls.Add(Me.btnFile12)
        Me.tpRequisitos.Controls.Add(Me.btnFile11)
        Me.tpRequisitos.Controls.Add(Me.btnFile10)
        Me.tpRequisitos.Controls.Add(Me.btnFile9)
        Me.tpRequisitos.Controls.Add(Me.btnFile8)
        Me.tpRequisitos.Controls.Add(Me.btnFile7)
        Me.tpRequisitos.Controls.Add(Me.btnFile6)
        Me.tpRequisitos.Controls.Add(Me.btnFile5)
        Me.tpRequisitos.Controls.Add(Me.btnFile4)
        Me.tpRequisitos.Controls.Add(Me.btnFile3)
        Me.tpRequisitos.Controls.Add(Me.btnFile2)
        Me.tpRequisitos.Controls.Add(Me.btnFile1)
        Me.tpRequisitos.Controls.Add(Me.Panel5)
        Me.tpRequisitos.Controls.Add(Me.cbPoliza)
        Me.tpRequisitos.Controls.Add(Me.cbInduccion)
        Me.tpRequisitos.Controls.Add(Me.cbNogravidez)
        Me.tpRequisitos.Controls.Add(Me.cmbrequerido6)
        Me.tpRequisitos.Controls.Add(Me.cbLaborales)
        Me.tpRequisitos.Controls.Add(Me.cbRetencion)
        Me.tpRequisitos.Controls.Add(Me.cmbrequerido5)
        Me.tpRequisitos.Controls.Add(Me.cmbrequerido4)
        Me.tpRequisitos.Controls.Add(Me.cmbrequerido3)
        Me.tpRequisitos.Controls.Add(Me.cmbrequerido2)
        Me.tpRequisitos.Controls.Add(Me.cmbrequerido1)
        Me.tpRequisitos.Controls.Add(Me.Label81)
        Me.tpRequisitos.Controls.Add(Me.cbCredencial)
        Me.tpRequisitos.Controls.Add(Me.cbLicencia)
        Me.tpRequisitos.Controls.Add(Me.cbCartilla)
        Me.tpRequisitos.Controls.Add(Me.cbAntecedentes)
        Me.tpRequisitos.Controls.Add(Me.cbCroc)
        Me.tpRequisitos.Controls.Add(Me.cbTarjeta)
        Me.tpRequisitos.Controls.Add(Me.cbFotos)
        Me.tpRequisitos.Controls.Add(Me.cbRfc)
        Me.tpRequisitos.Controls.Add(Me.cbCurp)
        Me.tpRequisitos.Controls.Add(Me.cbImss)
        Me.tpRequisitos.Controls.Add(Me.cbConstancia)
        Me.tpRequisitos.Controls.Add(Me.cbComprobante)
        Me.tpRequisitos.Controls.Add(Me.cbActa)
        Me.tpRequisitos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpRequisitos.Location = New System.Drawing.Point(4, 23)
        Me.tpRequisitos.Name = "tpRequisitos"
        Me.tpRequisitos.Size = New System.Drawing.Size(736, 240)
        Me.tpRequisitos.TabIndex = 9
        Me.tpRequisitos.Text = "Requisitos Contratación"
        '
        'btnImp18
        '
        Me.btnImp18.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp18.Image = CType(resources.GetObject("btnImp18.Image"), System.Drawing.Image)
        Me.btnImp18.Location = New System.Drawing.Point(705, 178)
        Me.btnImp18.Name = "btnImp18"
        Me.btnImp18.Size = New System.Drawing.Size(23, 22)
        Me.btnImp18.TabIndex = 152
        Me.btnImp18.UseVisualStyleBackColor = False
        '
        'btnImp17
        '
        Me.btnImp17.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp17.Image = CType(resources.GetObject("btnImp17.Image"), System.Drawing.Image)
        Me.btnImp17.Location = New System.Drawing.Point(705, 149)
        Me.btnImp17.Name = "btnImp17"
        Me.btnImp17.Size = New System.Drawing.Size(23, 22)
        Me.btnImp17.TabIndex = 151
        Me.btnImp17.UseVisualStyleBackColor = False
        '
        'btnImp16
        '
        Me.btnImp16.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp16.Image = CType(resources.GetObject("btnImp16.Image"), System.Drawing.Image)
        Me.btnImp16.Location = New System.Drawing.Point(705, 121)
        Me.btnImp16.Name = "btnImp16"
        Me.btnImp16.Size = New System.Drawing.Size(23, 21)
        Me.btnImp16.TabIndex = 150
        Me.btnImp16.UseVisualStyleBackColor = False
        '
        'btnImp15
        '
        Me.btnImp15.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp15.Image = CType(resources.GetObject("btnImp15.Image"), System.Drawing.Image)
        Me.btnImp15.Location = New System.Drawing.Point(705, 88)
        Me.btnImp15.Name = "btnImp15"
        Me.btnImp15.Size = New System.Drawing.Size(23, 22)
        Me.btnImp15.TabIndex = 149
        Me.btnImp15.UseVisualStyleBackColor = False
        '
        'btnImp14
        '
        Me.btnImp14.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp14.Image = CType(resources.GetObject("btnImp14.Image"), System.Drawing.Image)
        Me.btnImp14.Location = New System.Drawing.Point(705, 58)
        Me.btnImp14.Name = "btnImp14"
        Me.btnImp14.Size = New System.Drawing.Size(23, 22)
        Me.btnImp14.TabIndex = 148
        Me.btnImp14.UseVisualStyleBackColor = False
        '
        'btnImp13
        '
        Me.btnImp13.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp13.Image = CType(resources.GetObject("btnImp13.Image"), System.Drawing.Image)
        Me.btnImp13.Location = New System.Drawing.Point(705, 30)
        Me.btnImp13.Name = "btnImp13"
        Me.btnImp13.Size = New System.Drawing.Size(23, 21)
        Me.btnImp13.TabIndex = 147
        Me.btnImp13.UseVisualStyleBackColor = False
        '
        'btnImp12
        '
        Me.btnImp12.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp12.Image = CType(resources.GetObject("btnImp12.Image"), System.Drawing.Image)
        Me.btnImp12.Location = New System.Drawing.Point(422, 178)
        Me.btnImp12.Name = "btnImp12"
        Me.btnImp12.Size = New System.Drawing.Size(23, 22)
        Me.btnImp12.TabIndex = 146
        Me.btnImp12.UseVisualStyleBackColor = False
        '
        'btnImp11
        '
        Me.btnImp11.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp11.Image = CType(resources.GetObject("btnImp11.Image"), System.Drawing.Image)
        Me.btnImp11.Location = New System.Drawing.Point(422, 149)
        Me.btnImp11.Name = "btnImp11"
        Me.btnImp11.Size = New System.Drawing.Size(23, 22)
        Me.btnImp11.TabIndex = 145
        Me.btnImp11.UseVisualStyleBackColor = False
        '
        'btnImp10
        '
        Me.btnImp10.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp10.Image = CType(resources.GetObject("btnImp10.Image"), System.Drawing.Image)
        Me.btnImp10.Location = New System.Drawing.Point(422, 121)
        Me.btnImp10.Name = "btnImp10"
        Me.btnImp10.Size = New System.Drawing.Size(23, 21)
        Me.btnImp10.TabIndex = 144
        Me.btnImp10.UseVisualStyleBackColor = False
        '
        'btnImp9
        '
        Me.btnImp9.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp9.Image = CType(resources.GetObject("btnImp9.Image"), System.Drawing.Image)
        Me.btnImp9.Location = New System.Drawing.Point(422, 88)
        Me.btnImp9.Name = "btnImp9"
        Me.btnImp9.Size = New System.Drawing.Size(23, 22)
        Me.btnImp9.TabIndex = 143
        Me.btnImp9.UseVisualStyleBackColor = False
        '
        'btnImp8
        '
        Me.btnImp8.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp8.Image = CType(resources.GetObject("btnImp8.Image"), System.Drawing.Image)
        Me.btnImp8.Location = New System.Drawing.Point(422, 58)
        Me.btnImp8.Name = "btnImp8"
        Me.btnImp8.Size = New System.Drawing.Size(23, 22)
        Me.btnImp8.TabIndex = 142
        Me.btnImp8.UseVisualStyleBackColor = False
        '
        'btnImp7
        '
        Me.btnImp7.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp7.Image = CType(resources.GetObject("btnImp7.Image"), System.Drawing.Image)
        Me.btnImp7.Location = New System.Drawing.Point(422, 30)
        Me.btnImp7.Name = "btnImp7"
        Me.btnImp7.Size = New System.Drawing.Size(23, 21)
        Me.btnImp7.TabIndex = 141
        Me.btnImp7.UseVisualStyleBackColor = False
        '
        'btnImp6
        '
        Me.btnImp6.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp6.Image = CType(resources.GetObject("btnImp6.Image"), System.Drawing.Image)
        Me.btnImp6.Location = New System.Drawing.Point(195, 178)
        Me.btnImp6.Name = "btnImp6"
        Me.btnImp6.Size = New System.Drawing.Size(23, 22)
        Me.btnImp6.TabIndex = 140
        Me.btnImp6.UseVisualStyleBackColor = False
        '
        'btnImp5
        '
        Me.btnImp5.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp5.Image = CType(resources.GetObject("btnImp5.Image"), System.Drawing.Image)
        Me.btnImp5.Location = New System.Drawing.Point(195, 149)
        Me.btnImp5.Name = "btnImp5"
        Me.btnImp5.Size = New System.Drawing.Size(23, 22)
        Me.btnImp5.TabIndex = 139
        Me.btnImp5.UseVisualStyleBackColor = False
        '
        'btnImp4
        '
        Me.btnImp4.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp4.Image = CType(resources.GetObject("btnImp4.Image"), System.Drawing.Image)
        Me.btnImp4.Location = New System.Drawing.Point(195, 121)
        Me.btnImp4.Name = "btnImp4"
        Me.btnImp4.Size = New System.Drawing.Size(23, 21)
        Me.btnImp4.TabIndex = 138
        Me.btnImp4.UseVisualStyleBackColor = False
        '
        'btnImp3
        '
        Me.btnImp3.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp3.Image = CType(resources.GetObject("btnImp3.Image"), System.Drawing.Image)
        Me.btnImp3.Location = New System.Drawing.Point(195, 88)
        Me.btnImp3.Name = "btnImp3"
        Me.btnImp3.Size = New System.Drawing.Size(23, 22)
        Me.btnImp3.TabIndex = 137
        Me.btnImp3.UseVisualStyleBackColor = False
        '
        'btnImp2
        '
        Me.btnImp2.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp2.Image = CType(resources.GetObject("btnImp2.Image"), System.Drawing.Image)
        Me.btnImp2.Location = New System.Drawing.Point(195, 58)
        Me.btnImp2.Name = "btnImp2"
        Me.btnImp2.Size = New System.Drawing.Size(23, 22)
        Me.btnImp2.TabIndex = 136
        Me.btnImp2.UseVisualStyleBackColor = False
        '
        'btnImp1
        '
        Me.btnImp1.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnImp1.Image = CType(resources.GetObject("btnImp1.Image"), System.Drawing.Image)
        Me.btnImp1.Location = New System.Drawing.Point(195, 30)
        Me.btnImp1.Name = "btnImp1"
        Me.btnImp1.Size = New System.Drawing.Size(23, 21)
        Me.btnImp1.TabIndex = 135
        Me.btnImp1.UseVisualStyleBackColor = False
        '
        'btnFile18
        '
        Me.btnFile18.Image = CType(resources.GetObject("btnFile18.Image"), System.Drawing.Image)
        Me.btnFile18.Location = New System.Drawing.Point(679, 178)
        Me.btnFile18.Name = "btnFile18"
        Me.btnFile18.Size = New System.Drawing.Size(23, 22)
        Me.btnFile18.TabIndex = 134
        '
        'btnFile17
        '
        Me.btnFile17.Image = CType(resources.GetObject("btnFile17.Image"), System.Drawing.Image)
        Me.btnFile17.Location = New System.Drawing.Point(679, 149)
        Me.btnFile17.Name = "btnFile17"
        Me.btnFile17.Size = New System.Drawing.Size(23, 21)
        Me.btnFile17.TabIndex = 131
        '
        'btnFile16
        '
        Me.btnFile16.Image = CType(resources.GetObject("btnFile16.Image"), System.Drawing.Image)
        Me.btnFile16.Location = New System.Drawing.Point(679, 119)
        Me.btnFile16.Name = "btnFile16"
        Me.btnFile16.Size = New System.Drawing.Size(23, 21)
        Me.btnFile16.TabIndex = 128
        '
        'btnFile15
        '
        Me.btnFile15.Image = CType(resources.GetObject("btnFile15.Image"), System.Drawing.Image)
        Me.btnFile15.Location = New System.Drawing.Point(679, 89)
        Me.btnFile15.Name = "btnFile15"
        Me.btnFile15.Size = New System.Drawing.Size(23, 21)
        Me.btnFile15.TabIndex = 125
        '
        'btnFile14
        '
        Me.btnFile14.Image = CType(resources.GetObject("btnFile14.Image"), System.Drawing.Image)
        Me.btnFile14.Location = New System.Drawing.Point(679, 59)
        Me.btnFile14.Name = "btnFile14"
        Me.btnFile14.Size = New System.Drawing.Size(23, 22)
        Me.btnFile14.TabIndex = 122
        '
        'btnFile13
        '
        Me.btnFile13.Image = CType(resources.GetObject("btnFile13.Image"), System.Drawing.Image)
        Me.btnFile13.Location = New System.Drawing.Point(679, 30)
        Me.btnFile13.Name = "btnFile13"
        Me.btnFile13.Size = New System.Drawing.Size(23, 21)
        Me.btnFile13.TabIndex = 119
        '
        'btnFile12
        '
        Me.btnFile12.Image = CType(resources.GetObject("btnFile12.Image"), System.Drawing.Image)
        Me.btnFile12.Location = New System.Drawing.Point(395, 178)
        Me.btnFile12.Name = "btnFile12"
        Me.btnFile12.Size = New System.Drawing.Size(23, 22)
        Me.btnFile12.TabIndex = 116
        '
        'btnFile11
        '
        Me.btnFile11.Image = CType(resources.GetObject("btnFile11.Image"), System.Drawing.Image)
        Me.btnFile11.Location = New System.Drawing.Point(395, 149)
        Me.btnFile11.Name = "btnFile11"
        Me.btnFile11.Size = New System.Drawing.Size(23, 21)
        Me.btnFile11.TabIndex = 114
        '
        'btnFile10
        '
        Me.btnFile10.Image = CType(resources.GetObject("btnFile10.Image"), System.Drawing.Image)
        Me.btnFile10.Location = New System.Drawing.Point(395, 119)
        Me.btnFile10.Name = "btnFile10"
        Me.btnFile10.Size = New System.Drawing.Size(23, 21)
        Me.btnFile10.TabIndex = 112
        '
        'btnFile9
        '
        Me.btnFile9.Image = CType(resources.GetObject("btnFile9.Image"), System.Drawing.Image)
        Me.btnFile9.Location = New System.Drawing.Point(395, 89)
        Me.btnFile9.Name = "btnFile9"
        Me.btnFile9.Size = New System.Drawing.Size(23, 21)
        Me.btnFile9.TabIndex = 110
        '
        'btnFile8
        '
        Me.btnFile8.Image = CType(resources.GetObject("btnFile8.Image"), System.Drawing.Image)
        Me.btnFile8.Location = New System.Drawing.Point(395, 59)
        Me.btnFile8.Name = "btnFile8"
        Me.btnFile8.Size = New System.Drawing.Size(23, 22)
        Me.btnFile8.TabIndex = 108
        '
        'btnFile7
        '
        Me.btnFile7.Image = CType(resources.GetObject("btnFile7.Image"), System.Drawing.Image)
        Me.btnFile7.Location = New System.Drawing.Point(395, 30)
        Me.btnFile7.Name = "btnFile7"
        Me.btnFile7.Size = New System.Drawing.Size(23, 21)
        Me.btnFile7.TabIndex = 106
        '
        'btnFile6
        '
        Me.btnFile6.Image = CType(resources.GetObject("btnFile6.Image"), System.Drawing.Image)
        Me.btnFile6.Location = New System.Drawing.Point(168, 178)
        Me.btnFile6.Name = "btnFile6"
        Me.btnFile6.Size = New System.Drawing.Size(23, 22)
        Me.btnFile6.TabIndex = 104
        '
        'btnFile5
        '
        Me.btnFile5.Image = CType(resources.GetObject("btnFile5.Image"), System.Drawing.Image)
        Me.btnFile5.Location = New System.Drawing.Point(168, 149)
        Me.btnFile5.Name = "btnFile5"
        Me.btnFile5.Size = New System.Drawing.Size(23, 22)
        Me.btnFile5.TabIndex = 102
        '
        'btnFile4
        '
        Me.btnFile4.Image = CType(resources.GetObject("btnFile4.Image"), System.Drawing.Image)
        Me.btnFile4.Location = New System.Drawing.Point(168, 121)
        Me.btnFile4.Name = "btnFile4"
        Me.btnFile4.Size = New System.Drawing.Size(23, 21)
        Me.btnFile4.TabIndex = 100
        '
        'btnFile3
        '
        Me.btnFile3.Image = CType(resources.GetObject("btnFile3.Image"), System.Drawing.Image)
        Me.btnFile3.Location = New System.Drawing.Point(168, 88)
        Me.btnFile3.Name = "btnFile3"
        Me.btnFile3.Size = New System.Drawing.Size(23, 22)
        Me.btnFile3.TabIndex = 98
        '
        'btnFile2
        '
        Me.btnFile2.Image = CType(resources.GetObject("btnFile2.Image"), System.Drawing.Image)
        Me.btnFile2.Location = New System.Drawing.Point(168, 58)
        Me.btnFile2.Name = "btnFile2"
        Me.btnFile2.Size = New System.Drawing.Size(23, 22)
        Me.btnFile2.TabIndex = 96
        '
        'btnFile1
        '
        Me.btnFile1.BackColor = System.Drawing.Color.DarkKhaki
        Me.btnFile1.Image = CType(resources.GetObject("btnFile1.Image"), System.Drawing.Image)
        Me.btnFile1.Location = New System.Drawing.Point(168, 30)
        Me.btnFile1.Name = "btnFile1"
        Me.btnFile1.Size = New System.Drawing.Size(23, 21)
        Me.btnFile1.TabIndex = 94
        Me.btnFile1.UseVisualStyleBackColor = False
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(453, 6)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(4, 214)
        Me.Panel5.TabIndex = 24
        '
        'cbPoliza
        '
        Me.cbPoliza.Location = New System.Drawing.Point(235, 178)
        Me.cbPoliza.Name = "cbPoliza"
        Me.cbPoliza.Size = New System.Drawing.Size(162, 23)
        Me.cbPoliza.TabIndex = 115
        Me.cbPoliza.Text = "Poliza de Seguro de Vida"
        '
        'cbInduccion
        '
        Me.cbInduccion.Location = New System.Drawing.Point(235, 149)
        Me.cbInduccion.Name = "cbInduccion"
        Me.cbInduccion.Size = New System.Drawing.Size(152, 22)
        Me.cbInduccion.TabIndex = 113
        Me.cbInduccion.Text = "Inducción al Puesto"
        '
        'cbNogravidez
        '
        Me.cbNogravidez.Location = New System.Drawing.Point(527, 178)
        Me.cbNogravidez.Name = "cbNogravidez"
        Me.cbNogravidez.Size = New System.Drawing.Size(152, 23)
        Me.cbNogravidez.TabIndex = 133
        Me.cbNogravidez.Text = "Prueba de No Gravidez"
        '
        'cmbrequerido6
        '
        Me.cmbrequerido6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbrequerido6.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbrequerido6.Location = New System.Drawing.Point(463, 178)
        Me.cmbrequerido6.Name = "cmbrequerido6"
        Me.cmbrequerido6.Size = New System.Drawing.Size(56, 22)
        Me.cmbrequerido6.TabIndex = 132
        '
        'cbLaborales
        '
        Me.cbLaborales.Location = New System.Drawing.Point(235, 119)
        Me.cbLaborales.Name = "cbLaborales"
        Me.cbLaborales.Size = New System.Drawing.Size(152, 22)
        Me.cbLaborales.TabIndex = 111
        Me.cbLaborales.Text = "Constancias Laborales"
        '
        'cbRetencion
        '
        Me.cbRetencion.Location = New System.Drawing.Point(235, 89)
        Me.cbRetencion.Name = "cbRetencion"
        Me.cbRetencion.Size = New System.Drawing.Size(152, 22)
        Me.cbRetencion.TabIndex = 109
        Me.cbRetencion.Text = "Hoja de Retención Infonavit"
        '
        'cmbrequerido5
        '
        Me.cmbrequerido5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbrequerido5.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbrequerido5.Location = New System.Drawing.Point(463, 149)
        Me.cmbrequerido5.Name = "cmbrequerido5"
        Me.cmbrequerido5.Size = New System.Drawing.Size(56, 22)
        Me.cmbrequerido5.TabIndex = 129
        '
        'cmbrequerido4
        '
        Me.cmbrequerido4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbrequerido4.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbrequerido4.Location = New System.Drawing.Point(463, 119)
        Me.cmbrequerido4.Name = "cmbrequerido4"
        Me.cmbrequerido4.Size = New System.Drawing.Size(56, 22)
        Me.cmbrequerido4.TabIndex = 126
        '
        'cmbrequerido3
        '
        Me.cmbrequerido3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbrequerido3.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbrequerido3.Location = New System.Drawing.Point(463, 89)
        Me.cmbrequerido3.Name = "cmbrequerido3"
        Me.cmbrequerido3.Size = New System.Drawing.Size(56, 22)
        Me.cmbrequerido3.TabIndex = 123
        '
        'cmbrequerido2
        '
        Me.cmbrequerido2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbrequerido2.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbrequerido2.Location = New System.Drawing.Point(463, 59)
        Me.cmbrequerido2.Name = "cmbrequerido2"
        Me.cmbrequerido2.Size = New System.Drawing.Size(56, 22)
        Me.cmbrequerido2.TabIndex = 120
        '
        'cmbrequerido1
        '
        Me.cmbrequerido1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbrequerido1.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbrequerido1.Location = New System.Drawing.Point(463, 30)
        Me.cmbrequerido1.Name = "cmbrequerido1"
        Me.cmbrequerido1.Size = New System.Drawing.Size(56, 22)
        Me.cmbrequerido1.TabIndex = 117
        '
        'Label81
        '
        Me.Label81.Location = New System.Drawing.Point(463, 7)
        Me.Label81.Name = "Label81"
        Me.Label81.Size = New System.Drawing.Size(96, 15)
        Me.Label81.TabIndex = 17
        Me.Label81.Text = "Requerido:"
        '
        'cbCredencial
        '
        Me.cbCredencial.Location = New System.Drawing.Point(8, 89)
        Me.cbCredencial.Name = "cbCredencial"
        Me.cbCredencial.Size = New System.Drawing.Size(152, 22)
        Me.cbCredencial.TabIndex = 97
        Me.cbCredencial.Text = "Credencial de Elector"
        '
        'cbLicencia
        '
        Me.cbLicencia.Location = New System.Drawing.Point(527, 149)
        Me.cbLicencia.Name = "cbLicencia"
        Me.cbLicencia.Size = New System.Drawing.Size(152, 22)
        Me.cbLicencia.TabIndex = 130
        Me.cbLicencia.Text = "Licencia de Manejo"
        '
        'cbCartilla
        '
        Me.cbCartilla.Location = New System.Drawing.Point(527, 119)
        Me.cbCartilla.Name = "cbCartilla"
        Me.cbCartilla.Size = New System.Drawing.Size(152, 22)
        Me.cbCartilla.TabIndex = 127
        Me.cbCartilla.Text = "Cartilla Militar"
        '
        'cbAntecedentes
        '
        Me.cbAntecedentes.Location = New System.Drawing.Point(527, 86)
        Me.cbAntecedentes.Name = "cbAntecedentes"
        Me.cbAntecedentes.Size = New System.Drawing.Size(148, 31)
        Me.cbAntecedentes.TabIndex = 124
        Me.cbAntecedentes.Text = "Antecedentes No Penales"
        '
        'cbCroc
        '
        Me.cbCroc.Location = New System.Drawing.Point(527, 59)
        Me.cbCroc.Name = "cbCroc"
        Me.cbCroc.Size = New System.Drawing.Size(152, 23)
        Me.cbCroc.TabIndex = 121
        Me.cbCroc.Text = "Orden de la CROC"
        '
        'cbTarjeta
        '
        Me.cbTarjeta.Location = New System.Drawing.Point(527, 30)
        Me.cbTarjeta.Name = "cbTarjeta"
        Me.cbTarjeta.Size = New System.Drawing.Size(152, 22)
        Me.cbTarjeta.TabIndex = 118
        Me.cbTarjeta.Text = "Tarjeta de Salud"
        '
        'cbFotos
        '
        Me.cbFotos.Location = New System.Drawing.Point(235, 59)
        Me.cbFotos.Name = "cbFotos"
        Me.cbFotos.Size = New System.Drawing.Size(152, 23)
        Me.cbFotos.TabIndex = 107
        Me.cbFotos.Text = "Fotos"
        '
        'cbRfc
        '
        Me.cbRfc.Location = New System.Drawing.Point(235, 30)
        Me.cbRfc.Name = "cbRfc"
        Me.cbRfc.Size = New System.Drawing.Size(152, 22)
        Me.cbRfc.TabIndex = 105
        Me.cbRfc.Text = "R.F.C"
        '
        'cbCurp
        '
        Me.cbCurp.Location = New System.Drawing.Point(8, 178)
        Me.cbCurp.Name = "cbCurp"
        Me.cbCurp.Size = New System.Drawing.Size(152, 23)
        Me.cbCurp.TabIndex = 103
        Me.cbCurp.Text = "C. U. R. P."
        '
        'cbImss
        '
        Me.cbImss.Location = New System.Drawing.Point(8, 149)
        Me.cbImss.Name = "cbImss"
        Me.cbImss.Size = New System.Drawing.Size(152, 22)
        Me.cbImss.TabIndex = 101
        Me.cbImss.Text = "Hoja del IMSS"
        '
        'cbConstancia
        '
        Me.cbConstancia.Location = New System.Drawing.Point(8, 119)
        Me.cbConstancia.Name = "cbConstancia"
        Me.cbConstancia.Size = New System.Drawing.Size(152, 22)
        Me.cbConstancia.TabIndex = 99
        Me.cbConstancia.Text = "Constancia de Estudios"
        '
        'cbComprobante
        '
        Me.cbComprobante.Location = New System.Drawing.Point(8, 57)
        Me.cbComprobante.Name = "cbComprobante"
        Me.cbComprobante.Size = New System.Drawing.Size(153, 30)
        Me.cbComprobante.TabIndex = 95
        Me.cbComprobante.Text = "Comprobante de Domicilio"
        '
        'cbActa
        '
        Me.cbActa.Location = New System.Drawing.Point(8, 30)
        Me.cbActa.Name = "cbActa"
        Me.cbActa.Size = New System.Drawing.Size(152, 22)
        Me.cbActa.TabIndex = 93
        Me.cbActa.Text = "Acta de Nacimiento"
        '
        'tpBeneficiarios
        '
        Me.tpBeneficiarios.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpBeneficiarios.Controls.Add(Me.txtporcentaje4)
        Me.tpBeneficiarios.Controls.Add(Me.Label89)
        Me.tpBeneficiarios.Controls.Add(Me.txtbeneficiario4)
        Me.tpBeneficiarios.Controls.Add(Me.Label90)
        Me.tpBeneficiarios.Controls.Add(Me.txtporcentaje3)
        Me.tpBeneficiarios.Controls.Add(Me.Label87)
        Me.tpBeneficiarios.Controls.Add(Me.txtbeneficiario3)
        Me.tpBeneficiarios.Controls.Add(Me.Label88)
        Me.tpBeneficiarios.Controls.Add(Me.txtporcentaje2)
        Me.tpBeneficiarios.Controls.Add(Me.Label85)
        Me.tpBeneficiarios.Controls.Add(Me.txtbeneficiario2)
        Me.tpBeneficiarios.Controls.Add(Me.Label86)
        Me.tpBeneficiarios.Controls.Add(Me.txtporcentaje1)
        Me.tpBeneficiarios.Controls.Add(Me.Label84)
        Me.tpBeneficiarios.Controls.Add(Me.txtbeneficiario1)
        Me.tpBeneficiarios.Controls.Add(Me.Label83)
        Me.tpBeneficiarios.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpBeneficiarios.Location = New System.Drawing.Point(4, 23)
        Me.tpBeneficiarios.Name = "tpBeneficiarios"
        Me.tpBeneficiarios.Size = New System.Drawing.Size(736, 240)
        Me.tpBeneficiarios.TabIndex = 10
        Me.tpBeneficiarios.Text = "Beneficiarios"
        '
        'txtporcentaje4
        '
        Me.txtporcentaje4.Location = New System.Drawing.Point(616, 84)
        Me.txtporcentaje4.Name = "txtporcentaje4"
        Me.txtporcentaje4.Size = New System.Drawing.Size(40, 20)
        Me.txtporcentaje4.TabIndex = 142
        '
        'Label89
        '
        Me.Label89.Location = New System.Drawing.Point(528, 86)
        Me.Label89.Name = "Label89"
        Me.Label89.Size = New System.Drawing.Size(72, 15)
        Me.Label89.TabIndex = 14
        Me.Label89.Text = "Porcentaje:"
        '
        'txtbeneficiario4
        '
        Me.txtbeneficiario4.Location = New System.Drawing.Point(224, 84)
        Me.txtbeneficiario4.Name = "txtbeneficiario4"
        Me.txtbeneficiario4.Size = New System.Drawing.Size(264, 20)
        Me.txtbeneficiario4.TabIndex = 141
        '
        'Label90
        '
        Me.Label90.Location = New System.Drawing.Point(16, 85)
        Me.Label90.Name = "Label90"
        Me.Label90.Size = New System.Drawing.Size(200, 15)
        Me.Label90.TabIndex = 12
        Me.Label90.Text = "Nombre del Cuarto Beneficiario:"
        '
        'txtporcentaje3
        '
        Me.txtporcentaje3.Location = New System.Drawing.Point(616, 60)
        Me.txtporcentaje3.Name = "txtporcentaje3"
        Me.txtporcentaje3.Size = New System.Drawing.Size(40, 20)
        Me.txtporcentaje3.TabIndex = 140
        '
        'Label87
        '
        Me.Label87.Location = New System.Drawing.Point(528, 62)
        Me.Label87.Name = "Label87"
        Me.Label87.Size = New System.Drawing.Size(72, 15)
        Me.Label87.TabIndex = 10
        Me.Label87.Text = "Porcentaje:"
        '
        'txtbeneficiario3
        '
        Me.txtbeneficiario3.Location = New System.Drawing.Point(224, 60)
        Me.txtbeneficiario3.Name = "txtbeneficiario3"
        Me.txtbeneficiario3.Size = New System.Drawing.Size(264, 20)
        Me.txtbeneficiario3.TabIndex = 139
        '
        'Label88
        '
        Me.Label88.Location = New System.Drawing.Point(16, 61)
        Me.Label88.Name = "Label88"
        Me.Label88.Size = New System.Drawing.Size(200, 15)
        Me.Label88.TabIndex = 8
        Me.Label88.Text = "Nombre del Tercer Beneficiario:"
        '
        'txtporcentaje2
        '
        Me.txtporcentaje2.Location = New System.Drawing.Point(616, 35)
        Me.txtporcentaje2.Name = "txtporcentaje2"
        Me.txtporcentaje2.Size = New System.Drawing.Size(40, 20)
        Me.txtporcentaje2.TabIndex = 138
        '
        'Label85
        '
        Me.Label85.Location = New System.Drawing.Point(528, 37)
        Me.Label85.Name = "Label85"
        Me.Label85.Size = New System.Drawing.Size(72, 15)
        Me.Label85.TabIndex = 6
        Me.Label85.Text = "Porcentaje:"
        '
        'txtbeneficiario2
        '
        Me.txtbeneficiario2.Location = New System.Drawing.Point(224, 35)
        Me.txtbeneficiario2.Name = "txtbeneficiario2"
        Me.txtbeneficiario2.Size = New System.Drawing.Size(264, 20)
        Me.txtbeneficiario2.TabIndex = 137
        '
        'Label86
        '
        Me.Label86.Location = New System.Drawing.Point(16, 37)
        Me.Label86.Name = "Label86"
        Me.Label86.Size = New System.Drawing.Size(208, 15)
        Me.Label86.TabIndex = 4
        Me.Label86.Text = "Nombre del Segundo Beneficiario:"
        '
        'txtporcentaje1
        '
        Me.txtporcentaje1.Location = New System.Drawing.Point(616, 12)
        Me.txtporcentaje1.Name = "txtporcentaje1"
        Me.txtporcentaje1.Size = New System.Drawing.Size(40, 20)
        Me.txtporcentaje1.TabIndex = 136
        '
        'Label84
        '
        Me.Label84.AutoSize = True
        Me.Label84.Location = New System.Drawing.Point(528, 15)
        Me.Label84.Name = "Label84"
        Me.Label84.Size = New System.Drawing.Size(69, 14)
        Me.Label84.TabIndex = 2
        Me.Label84.Text = "Porcentaje:"
        '
        'txtbeneficiario1
        '
        Me.txtbeneficiario1.Location = New System.Drawing.Point(224, 12)
        Me.txtbeneficiario1.Name = "txtbeneficiario1"
        Me.txtbeneficiario1.Size = New System.Drawing.Size(264, 20)
        Me.txtbeneficiario1.TabIndex = 135
        '
        'Label83
        '
        Me.Label83.AutoSize = True
        Me.Label83.Location = New System.Drawing.Point(16, 15)
        Me.Label83.Name = "Label83"
        Me.Label83.Size = New System.Drawing.Size(183, 14)
        Me.Label83.TabIndex = 0
        Me.Label83.Text = "Nombre del Primer Beneficiario:"
        '
        'tpPension
        '
        Me.tpPension.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpPension.Controls.Add(Me.cmbTratamientoPension)
        Me.tpPension.Controls.Add(Me.cmbTipoPension)
        Me.tpPension.Controls.Add(Me.txtValorPension)
        Me.tpPension.Controls.Add(Me.txtOficioPension)
        Me.tpPension.Controls.Add(Me.Label76)
        Me.tpPension.Controls.Add(Me.Label75)
        Me.tpPension.Controls.Add(Me.Label74)
        Me.tpPension.Controls.Add(Me.Label73)
        Me.tpPension.Controls.Add(Me.Label72)
        Me.tpPension.Controls.Add(Me.Label71)
        Me.tpPension.Controls.Add(Me.mskOtorgaPension)
        Me.tpPension.Controls.Add(Me.mskInicioPension)
        Me.tpPension.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpPension.Location = New System.Drawing.Point(4, 23)
        Me.tpPension.Name = "tpPension"
        Me.tpPension.Size = New System.Drawing.Size(736, 240)
        Me.tpPension.TabIndex = 8
        Me.tpPension.Text = "    Pensión    "
        '
        'cmbTratamientoPension
        '
        Me.cmbTratamientoPension.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTratamientoPension.Items.AddRange(New Object() {"ANTES DE IMPUESTOS", "DESPUES DE IMPUESTOS"})
        Me.cmbTratamientoPension.Location = New System.Drawing.Point(448, 58)
        Me.cmbTratamientoPension.Name = "cmbTratamientoPension"
        Me.cmbTratamientoPension.Size = New System.Drawing.Size(176, 22)
        Me.cmbTratamientoPension.TabIndex = 148
        Me.cmbTratamientoPension.Visible = False
        '
        'cmbTipoPension
        '
        Me.cmbTipoPension.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoPension.Items.AddRange(New Object() {"NINGUNO", "PORCENTAJE", "CUOTA FIJA"})
        Me.cmbTipoPension.Location = New System.Drawing.Point(448, 34)
        Me.cmbTipoPension.Name = "cmbTipoPension"
        Me.cmbTipoPension.Size = New System.Drawing.Size(176, 22)
        Me.cmbTipoPension.TabIndex = 146
        Me.cmbTipoPension.Visible = False
        '
        'txtValorPension
        '
        Me.txtValorPension.Location = New System.Drawing.Point(120, 58)
        Me.txtValorPension.Name = "txtValorPension"
        Me.txtValorPension.Size = New System.Drawing.Size(136, 20)
        Me.txtValorPension.TabIndex = 147
        Me.txtValorPension.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtValorPension.Visible = False
        '
        'txtOficioPension
        '
        Me.txtOficioPension.Location = New System.Drawing.Point(120, 13)
        Me.txtOficioPension.Name = "txtOficioPension"
        Me.txtOficioPension.Size = New System.Drawing.Size(136, 20)
        Me.txtOficioPension.TabIndex = 143
        Me.txtOficioPension.Visible = False
        '
        'Label76
        '
        Me.Label76.AutoSize = True
        Me.Label76.Location = New System.Drawing.Point(328, 59)
        Me.Label76.Name = "Label76"
        Me.Label76.Size = New System.Drawing.Size(79, 14)
        Me.Label76.TabIndex = 5
        Me.Label76.Text = "Tratamiento :"
        Me.Label76.Visible = False
        '
        'Label75
        '
        Me.Label75.AutoSize = True
        Me.Label75.Location = New System.Drawing.Point(328, 37)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(85, 14)
        Me.Label75.TabIndex = 4
        Me.Label75.Text = "Tipo pensión :"
        Me.Label75.Visible = False
        '
        'Label74
        '
        Me.Label74.AutoSize = True
        Me.Label74.Location = New System.Drawing.Point(328, 15)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(100, 14)
        Me.Label74.TabIndex = 3
        Me.Label74.Text = "F. Otorgamiento :"
        Me.Label74.Visible = False
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.Location = New System.Drawing.Point(16, 59)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(41, 14)
        Me.Label73.TabIndex = 2
        Me.Label73.Text = "Valor :"
        Me.Label73.Visible = False
        '
        'Label72
        '
        Me.Label72.AutoSize = True
        Me.Label72.Location = New System.Drawing.Point(16, 37)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(77, 14)
        Me.Label72.TabIndex = 1
        Me.Label72.Text = "Fecha inicio :"
        Me.Label72.Visible = False
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.Location = New System.Drawing.Point(16, 15)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(81, 14)
        Me.Label71.TabIndex = 0
        Me.Label71.Text = "No. de Oficio :"
        Me.Label71.Visible = False
        '
        'mskOtorgaPension
        '
        Me.mskOtorgaPension.Location = New System.Drawing.Point(448, 12)
        Me.mskOtorgaPension.Mask = "##/##/####"
        Me.mskOtorgaPension.MaxLength = 10
        Me.mskOtorgaPension.Name = "mskOtorgaPension"
        Me.mskOtorgaPension.Size = New System.Drawing.Size(72, 20)
        Me.mskOtorgaPension.TabIndex = 144
        Me.mskOtorgaPension.Text = "__/__/____"
        Me.mskOtorgaPension.Visible = False
        '
        'mskInicioPension
        '
        Me.mskInicioPension.Location = New System.Drawing.Point(120, 35)
        Me.mskInicioPension.Mask = "##/##/####"
        Me.mskInicioPension.MaxLength = 10
        Me.mskInicioPension.Name = "mskInicioPension"
        Me.mskInicioPension.Size = New System.Drawing.Size(72, 20)
        Me.mskInicioPension.TabIndex = 145
        Me.mskInicioPension.Text = "__/__/____"
        Me.mskInicioPension.Visible = False
        '
        'tpAfiliatorios
        '
        Me.tpAfiliatorios.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpAfiliatorios.Location = New System.Drawing.Point(4, 23)
        Me.tpAfiliatorios.Name = "tpAfiliatorios"
        Me.tpAfiliatorios.Size = New System.Drawing.Size(736, 240)
        Me.tpAfiliatorios.TabIndex = 6
        Me.tpAfiliatorios.Text = "  Movs. Afiliatorios  "
        '
        'tpAusentismos
        '
        Me.tpAusentismos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tpAusentismos.Location = New System.Drawing.Point(4, 23)
        Me.tpAusentismos.Name = "tpAusentismos"
        Me.tpAusentismos.Size = New System.Drawing.Size(736, 240)
        Me.tpAusentismos.TabIndex = 7
        Me.tpAusentismos.Text = "   Ausentismos   "
        '
        'tpMovInfonavit
        '
        Me.tpMovInfonavit.Location = New System.Drawing.Point(4, 23)
        Me.tpMovInfonavit.Name = "tpMovInfonavit"
        Me.tpMovInfonavit.Size = New System.Drawing.Size(736, 240)
        Me.tpMovInfonavit.TabIndex = 12
        Me.tpMovInfonavit.Text = "Mov. Infonavit"
        '
        'tpResguardos
        '
        Me.tpResguardos.Location = New System.Drawing.Point(4, 23)
        Me.tpResguardos.Name = "tpResguardos"
        Me.tpResguardos.Size = New System.Drawing.Size(736, 240)
        Me.tpResguardos.TabIndex = 13
        Me.tpResguardos.Text = "Resguardos"
        '
        'pnlAnexos
        '
        Me.pnlAnexos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlAnexos.Controls.Add(Me.btnInventarioRh)
        Me.pnlAnexos.Controls.Add(Me.btnHistorial)
        Me.pnlAnexos.Location = New System.Drawing.Point(8, 481)
        Me.pnlAnexos.Name = "pnlAnexos"
        Me.pnlAnexos.Size = New System.Drawing.Size(504, 45)
        Me.pnlAnexos.TabIndex = 4
        '
        'btnInventarioRh
        '
        Me.btnInventarioRh.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnInventarioRh.Image = CType(resources.GetObject("btnInventarioRh.Image"), System.Drawing.Image)
        Me.btnInventarioRh.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInventarioRh.Location = New System.Drawing.Point(120, 7)
        Me.btnInventarioRh.Name = "btnInventarioRh"
        Me.btnInventarioRh.Size = New System.Drawing.Size(104, 30)
        Me.btnInventarioRh.TabIndex = 150
        Me.btnInventarioRh.Text = "    Inv. RH"
        '
        'btnHistorial
        '
        Me.btnHistorial.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHistorial.Image = CType(resources.GetObject("btnHistorial.Image"), System.Drawing.Image)
        Me.btnHistorial.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHistorial.Location = New System.Drawing.Point(8, 7)
        Me.btnHistorial.Name = "btnHistorial"
        Me.btnHistorial.Size = New System.Drawing.Size(104, 30)
        Me.btnHistorial.TabIndex = 149
        Me.btnHistorial.Text = "        &Historial"
        '
        'chkResAnt
        '
        Me.chkResAnt.AutoSize = True
        Me.chkResAnt.Location = New System.Drawing.Point(463, 33)
        Me.chkResAnt.Name = "chkResAnt"
        Me.chkResAnt.Size = New System.Drawing.Size(137, 18)
        Me.chkResAnt.TabIndex = 18
        Me.chkResAnt.Text = "Respeta Antiguedad"
        Me.chkResAnt.UseVisualStyleBackColor = True
        '
        'NC100010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(760, 547)
        Me.Controls.Add(Me.pnlAnexos)
        Me.Controls.Add(Me.tabDatos)
        Me.Controls.Add(Me.pnlOpciones)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.pnlEncabezado)
        Me.Controls.Add(Me.pnlTitulo)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(780, 590)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(768, 590)
        Me.Name = "NC100010"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NC100010"
        Me.pnlTitulo.ResumeLayout(False)
        Me.pnlEncabezado.ResumeLayout(False)
        Me.pnlEncabezado.PerformLayout()
        CType(Me.picEstatusActivo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEstatusInactivo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensajes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOpciones.ResumeLayout(False)
        Me.tabDatos.ResumeLayout(False)
        Me.tpGeneral.ResumeLayout(False)
        Me.tpGeneral.PerformLayout()
        Me.pnlContrato.ResumeLayout(False)
        Me.pnlContrato.PerformLayout()
        CType(Me.picContrato, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpRh.ResumeLayout(False)
        Me.tpRh.PerformLayout()
        Me.tpNomina.ResumeLayout(False)
        Me.tpNomina.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.tpImssInfonavit.ResumeLayout(False)
        Me.tpImssInfonavit.PerformLayout()
        Me.tpReloj.ResumeLayout(False)
        Me.tpReloj.PerformLayout()
        Me.tpExtras.ResumeLayout(False)
        Me.tpExtras.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tpRequisitos.ResumeLayout(False)
        Me.tpBeneficiarios.ResumeLayout(False)
        Me.tpBeneficiarios.PerformLayout()
        Me.tpPension.ResumeLayout(False)
        Me.tpPension.PerformLayout()
        Me.pnlAnexos.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
