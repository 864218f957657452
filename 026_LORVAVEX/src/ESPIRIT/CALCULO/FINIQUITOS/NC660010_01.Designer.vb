Namespace ESPIRIT.CALCULO.FINIQUITOS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC660010_01
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents tpPago As System.Windows.Forms.TabPage
    Friend WithEvents pnlConceptos As System.Windows.Forms.Panel
    Friend WithEvents btnAgregarConcepto As System.Windows.Forms.Button
    Friend WithEvents btnEliminarConcepto As System.Windows.Forms.Button
    Friend WithEvents tpDatos As System.Windows.Forms.TabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chkHistVig As System.Windows.Forms.CheckBox
    Friend WithEvents lblClaveDepto As System.Windows.Forms.Label
    Friend WithEvents lblClaveCompania As System.Windows.Forms.Label
    Friend WithEvents dtpFechaIngreso As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFactor As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents lblTotalDias As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents lblPorcentajePrima As System.Windows.Forms.Label
    Friend WithEvents lblDiasVacaciones As System.Windows.Forms.Label
    Friend WithEvents lblDiasAguinaldo As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lblNombreIntegracion As System.Windows.Forms.Label
    Friend WithEvents lblClaveIntegracion As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblNombreTrabajador As System.Windows.Forms.Label
    Friend WithEvents lblClavePuesto As System.Windows.Forms.Label
    Friend WithEvents lblISPT As System.Windows.Forms.Label
    Friend WithEvents lblRFC As System.Windows.Forms.Label
    Friend WithEvents lblPercepcion As System.Windows.Forms.Label
    Friend WithEvents lblSueldoDiario As System.Windows.Forms.Label
    Friend WithEvents dtpFiniquito As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents txtCheque As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents chkConsideraNomina As System.Windows.Forms.CheckBox
    Friend WithEvents txtClaveCausa As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lblNombreFiniquito As System.Windows.Forms.Label
    Friend WithEvents txtClaveFiniquito As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblDias As System.Windows.Forms.Label
    Friend WithEvents lblMeses As System.Windows.Forms.Label
    Friend WithEvents lblAnios As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents dtpFechaBaja As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblNombrePuesto As System.Windows.Forms.Label
    Friend WithEvents lblNombreDepto As System.Windows.Forms.Label
    Friend WithEvents lblNombreCompania As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtClaveTrabajador As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblFechaAplicacion As System.Windows.Forms.Label
    Friend WithEvents lblClaveSucursal As System.Windows.Forms.Label
    Friend WithEvents tabControl As System.Windows.Forms.TabControl
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents pnlBotonesConsulta As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar2 As System.Windows.Forms.Button
    Friend WithEvents btnImprimir2 As System.Windows.Forms.Button
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC660010_01))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.pnlBotonesConsulta = New System.Windows.Forms.Panel
        Me.btnImprimir2 = New System.Windows.Forms.Button
        Me.btnCancelar2 = New System.Windows.Forms.Button
        Me.tpPago = New System.Windows.Forms.TabPage
        Me.pnlConceptos = New System.Windows.Forms.Panel
        Me.btnAgregarConcepto = New System.Windows.Forms.Button
        Me.btnEliminarConcepto = New System.Windows.Forms.Button
        Me.tpDatos = New System.Windows.Forms.TabPage
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.chkHistVig = New System.Windows.Forms.CheckBox
        Me.lblClaveDepto = New System.Windows.Forms.Label
        Me.lblClaveCompania = New System.Windows.Forms.Label
        Me.dtpFechaIngreso = New System.Windows.Forms.DateTimePicker
        Me.lblFactor = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.lblTotalDias = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.lblPorcentajePrima = New System.Windows.Forms.Label
        Me.lblDiasVacaciones = New System.Windows.Forms.Label
        Me.lblDiasAguinaldo = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.lblNombreIntegracion = New System.Windows.Forms.Label
        Me.lblClaveIntegracion = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.picFoto = New System.Windows.Forms.PictureBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.lblNombreTrabajador = New System.Windows.Forms.Label
        Me.lblClavePuesto = New System.Windows.Forms.Label
        Me.lblISPT = New System.Windows.Forms.Label
        Me.lblRFC = New System.Windows.Forms.Label
        Me.lblPercepcion = New System.Windows.Forms.Label
        Me.lblSueldoDiario = New System.Windows.Forms.Label
        Me.dtpFiniquito = New System.Windows.Forms.DateTimePicker
        Me.Label23 = New System.Windows.Forms.Label
        Me.txtCheque = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.chkConsideraNomina = New System.Windows.Forms.CheckBox
        Me.txtClaveCausa = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.lblNombreFiniquito = New System.Windows.Forms.Label
        Me.txtClaveFiniquito = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.lblDias = New System.Windows.Forms.Label
        Me.lblMeses = New System.Windows.Forms.Label
        Me.lblAnios = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.dtpFechaBaja = New System.Windows.Forms.DateTimePicker
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblNombrePuesto = New System.Windows.Forms.Label
        Me.lblNombreDepto = New System.Windows.Forms.Label
        Me.lblNombreCompania = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtClaveTrabajador = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblFechaAplicacion = New System.Windows.Forms.Label
        Me.lblClaveSucursal = New System.Windows.Forms.Label
        Me.tabControl = New System.Windows.Forms.TabControl
        Me.dgDatos = New System.Windows.Forms.DataGrid
        Me.Panel1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.pnlBotonesConsulta.SuspendLayout()
        Me.tpPago.SuspendLayout()
        Me.pnlConceptos.SuspendLayout()
        Me.tpDatos.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabControl.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LinkLabel1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(768, 32)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(734, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "         ACTUALIZACIÓN DE FINIQUITO"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(734, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 30)
        Me.LinkLabel1.TabIndex = 15
        Me.LinkLabel1.Visible = False
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 470)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(784, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 4
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 126
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 658
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Controls.Add(Me.btnGrabar)
        Me.pnlBotones1.Location = New System.Drawing.Point(541, 416)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(236, 48)
        Me.pnlBotones1.TabIndex = 12
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(122, 7)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 32)
        Me.btnSalir.TabIndex = 14
        Me.btnSalir.Text = "      &Cancelar"
        '
        'btnGrabar
        '
        Me.btnGrabar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGrabar.Location = New System.Drawing.Point(20, 8)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(96, 32)
        Me.btnGrabar.TabIndex = 12
        Me.btnGrabar.Text = "       &Grabar"
        '
        'pnlBotonesConsulta
        '
        Me.pnlBotonesConsulta.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotonesConsulta.Controls.Add(Me.btnImprimir2)
        Me.pnlBotonesConsulta.Controls.Add(Me.btnCancelar2)
        Me.pnlBotonesConsulta.Location = New System.Drawing.Point(560, 416)
        Me.pnlBotonesConsulta.Name = "pnlBotonesConsulta"
        Me.pnlBotonesConsulta.Size = New System.Drawing.Size(216, 48)
        Me.pnlBotonesConsulta.TabIndex = 13
        '
        'btnImprimir2
        '
        Me.btnImprimir2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImprimir2.Image = CType(resources.GetObject("btnImprimir2.Image"), System.Drawing.Image)
        Me.btnImprimir2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnImprimir2.Location = New System.Drawing.Point(8, 8)
        Me.btnImprimir2.Name = "btnImprimir2"
        Me.btnImprimir2.Size = New System.Drawing.Size(96, 32)
        Me.btnImprimir2.TabIndex = 1
        Me.btnImprimir2.Text = "       &Imprimir"
        '
        'btnCancelar2
        '
        Me.btnCancelar2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar2.Image = CType(resources.GetObject("btnCancelar2.Image"), System.Drawing.Image)
        Me.btnCancelar2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar2.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar2.Name = "btnCancelar2"
        Me.btnCancelar2.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar2.TabIndex = 0
        Me.btnCancelar2.Text = "      &Cancelar"
        '
        'tpPago
        '
        Me.tpPago.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpPago.Controls.Add(Me.dgDatos)
        Me.tpPago.Controls.Add(Me.pnlConceptos)
        Me.tpPago.Location = New System.Drawing.Point(4, 23)
        Me.tpPago.Name = "tpPago"
        Me.tpPago.Size = New System.Drawing.Size(760, 333)
        Me.tpPago.TabIndex = 1
        Me.tpPago.Text = "      Cálculo      "
        '
        'pnlConceptos
        '
        Me.pnlConceptos.Controls.Add(Me.btnAgregarConcepto)
        Me.pnlConceptos.Controls.Add(Me.btnEliminarConcepto)
        Me.pnlConceptos.Location = New System.Drawing.Point(280, 296)
        Me.pnlConceptos.Name = "pnlConceptos"
        Me.pnlConceptos.Size = New System.Drawing.Size(472, 24)
        Me.pnlConceptos.TabIndex = 26
        '
        'btnAgregarConcepto
        '
        Me.btnAgregarConcepto.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAgregarConcepto.Location = New System.Drawing.Point(0, 0)
        Me.btnAgregarConcepto.Name = "btnAgregarConcepto"
        Me.btnAgregarConcepto.Size = New System.Drawing.Size(232, 24)
        Me.btnAgregarConcepto.TabIndex = 24
        Me.btnAgregarConcepto.Text = "&Agregar Concepto..."
        '
        'btnEliminarConcepto
        '
        Me.btnEliminarConcepto.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEliminarConcepto.Location = New System.Drawing.Point(240, 0)
        Me.btnEliminarConcepto.Name = "btnEliminarConcepto"
        Me.btnEliminarConcepto.Size = New System.Drawing.Size(232, 24)
        Me.btnEliminarConcepto.TabIndex = 25
        Me.btnEliminarConcepto.Text = "Eliminar Concepto"
        '
        'tpDatos
        '
        Me.tpDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpDatos.Controls.Add(Me.Panel2)
        Me.tpDatos.Location = New System.Drawing.Point(4, 23)
        Me.tpDatos.Name = "tpDatos"
        Me.tpDatos.Size = New System.Drawing.Size(760, 333)
        Me.tpDatos.TabIndex = 0
        Me.tpDatos.Text = "      Datos      "
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.chkHistVig)
        Me.Panel2.Controls.Add(Me.lblClaveDepto)
        Me.Panel2.Controls.Add(Me.lblClaveCompania)
        Me.Panel2.Controls.Add(Me.dtpFechaIngreso)
        Me.Panel2.Controls.Add(Me.lblFactor)
        Me.Panel2.Controls.Add(Me.Label25)
        Me.Panel2.Controls.Add(Me.lblTotalDias)
        Me.Panel2.Controls.Add(Me.Label24)
        Me.Panel2.Controls.Add(Me.lblPorcentajePrima)
        Me.Panel2.Controls.Add(Me.lblDiasVacaciones)
        Me.Panel2.Controls.Add(Me.lblDiasAguinaldo)
        Me.Panel2.Controls.Add(Me.Label21)
        Me.Panel2.Controls.Add(Me.Label19)
        Me.Panel2.Controls.Add(Me.Label17)
        Me.Panel2.Controls.Add(Me.lblNombreIntegracion)
        Me.Panel2.Controls.Add(Me.lblClaveIntegracion)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.picFoto)
        Me.Panel2.Controls.Add(Me.Label15)
        Me.Panel2.Controls.Add(Me.lblNombreTrabajador)
        Me.Panel2.Controls.Add(Me.lblClavePuesto)
        Me.Panel2.Controls.Add(Me.lblISPT)
        Me.Panel2.Controls.Add(Me.lblRFC)
        Me.Panel2.Controls.Add(Me.lblPercepcion)
        Me.Panel2.Controls.Add(Me.lblSueldoDiario)
        Me.Panel2.Controls.Add(Me.dtpFiniquito)
        Me.Panel2.Controls.Add(Me.Label23)
        Me.Panel2.Controls.Add(Me.txtCheque)
        Me.Panel2.Controls.Add(Me.Label22)
        Me.Panel2.Controls.Add(Me.chkConsideraNomina)
        Me.Panel2.Controls.Add(Me.txtClaveCausa)
        Me.Panel2.Controls.Add(Me.Label20)
        Me.Panel2.Controls.Add(Me.lblNombreFiniquito)
        Me.Panel2.Controls.Add(Me.txtClaveFiniquito)
        Me.Panel2.Controls.Add(Me.Label18)
        Me.Panel2.Controls.Add(Me.lblDias)
        Me.Panel2.Controls.Add(Me.lblMeses)
        Me.Panel2.Controls.Add(Me.lblAnios)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Controls.Add(Me.Panel4)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.dtpFechaBaja)
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.lblNombrePuesto)
        Me.Panel2.Controls.Add(Me.lblNombreDepto)
        Me.Panel2.Controls.Add(Me.lblNombreCompania)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.txtClaveTrabajador)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.lblFechaAplicacion)
        Me.Panel2.Controls.Add(Me.lblClaveSucursal)
        Me.Panel2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(760, 328)
        Me.Panel2.TabIndex = 1
        '
        'chkHistVig
        '
        Me.chkHistVig.Enabled = False
        Me.chkHistVig.Location = New System.Drawing.Point(16, 296)
        Me.chkHistVig.Name = "chkHistVig"
        Me.chkHistVig.Size = New System.Drawing.Size(230, 16)
        Me.chkHistVig.TabIndex = 63
        Me.chkHistVig.Text = "Integrar historial de vigencia"
        '
        'lblClaveDepto
        '
        Me.lblClaveDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveDepto.Location = New System.Drawing.Point(120, 80)
        Me.lblClaveDepto.Name = "lblClaveDepto"
        Me.lblClaveDepto.Size = New System.Drawing.Size(56, 16)
        Me.lblClaveDepto.TabIndex = 9
        Me.lblClaveDepto.Text = "Label29"
        '
        'lblClaveCompania
        '
        Me.lblClaveCompania.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveCompania.Location = New System.Drawing.Point(120, 48)
        Me.lblClaveCompania.Name = "lblClaveCompania"
        Me.lblClaveCompania.Size = New System.Drawing.Size(56, 16)
        Me.lblClaveCompania.TabIndex = 6
        Me.lblClaveCompania.Text = "Label28"
        '
        'dtpFechaIngreso
        '
        Me.dtpFechaIngreso.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaIngreso.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaIngreso.Location = New System.Drawing.Point(96, 204)
        Me.dtpFechaIngreso.Name = "dtpFechaIngreso"
        Me.dtpFechaIngreso.Size = New System.Drawing.Size(96, 20)
        Me.dtpFechaIngreso.TabIndex = 17
        '
        'lblFactor
        '
        Me.lblFactor.AutoSize = True
        Me.lblFactor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFactor.Location = New System.Drawing.Point(120, 168)
        Me.lblFactor.Name = "lblFactor"
        Me.lblFactor.Size = New System.Drawing.Size(57, 16)
        Me.lblFactor.TabIndex = 61
        Me.lblFactor.Text = "FactorInt"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(16, 168)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(67, 14)
        Me.Label25.TabIndex = 60
        Me.Label25.Text = "Factor Int. :"
        '
        'lblTotalDias
        '
        Me.lblTotalDias.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTotalDias.Location = New System.Drawing.Point(704, 208)
        Me.lblTotalDias.Name = "lblTotalDias"
        Me.lblTotalDias.Size = New System.Drawing.Size(48, 16)
        Me.lblTotalDias.TabIndex = 59
        Me.lblTotalDias.Text = "99999"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(648, 208)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(48, 14)
        Me.Label24.TabIndex = 58
        Me.Label24.Text = "T. Dias :"
        '
        'lblPorcentajePrima
        '
        Me.lblPorcentajePrima.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPorcentajePrima.Location = New System.Drawing.Point(664, 144)
        Me.lblPorcentajePrima.Name = "lblPorcentajePrima"
        Me.lblPorcentajePrima.Size = New System.Drawing.Size(32, 17)
        Me.lblPorcentajePrima.TabIndex = 56
        Me.lblPorcentajePrima.Text = "99"
        Me.lblPorcentajePrima.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDiasVacaciones
        '
        Me.lblDiasVacaciones.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDiasVacaciones.Location = New System.Drawing.Point(536, 168)
        Me.lblDiasVacaciones.Name = "lblDiasVacaciones"
        Me.lblDiasVacaciones.Size = New System.Drawing.Size(32, 17)
        Me.lblDiasVacaciones.TabIndex = 55
        Me.lblDiasVacaciones.Text = "99"
        Me.lblDiasVacaciones.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblDiasAguinaldo
        '
        Me.lblDiasAguinaldo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDiasAguinaldo.Location = New System.Drawing.Point(536, 144)
        Me.lblDiasAguinaldo.Name = "lblDiasAguinaldo"
        Me.lblDiasAguinaldo.Size = New System.Drawing.Size(32, 17)
        Me.lblDiasAguinaldo.TabIndex = 54
        Me.lblDiasAguinaldo.Text = "99"
        Me.lblDiasAguinaldo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(592, 144)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(57, 14)
        Me.Label21.TabIndex = 53
        Me.Label21.Text = "P. Prima :"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(424, 168)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(67, 14)
        Me.Label19.TabIndex = 52
        Me.Label19.Text = "Dias Vaca. :"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(424, 144)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(67, 14)
        Me.Label17.TabIndex = 51
        Me.Label17.Text = "Dias Agui. :"
        '
        'lblNombreIntegracion
        '
        Me.lblNombreIntegracion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreIntegracion.Location = New System.Drawing.Point(184, 144)
        Me.lblNombreIntegracion.Name = "lblNombreIntegracion"
        Me.lblNombreIntegracion.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreIntegracion.TabIndex = 50
        Me.lblNombreIntegracion.Text = "Nombre_Integracion"
        '
        'lblClaveIntegracion
        '
        Me.lblClaveIntegracion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveIntegracion.Location = New System.Drawing.Point(120, 144)
        Me.lblClaveIntegracion.Name = "lblClaveIntegracion"
        Me.lblClaveIntegracion.Size = New System.Drawing.Size(56, 16)
        Me.lblClaveIntegracion.TabIndex = 49
        Me.lblClaveIntegracion.Text = "Label30"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(16, 144)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(75, 14)
        Me.Label16.TabIndex = 48
        Me.Label16.Text = "Integración :"
        '
        'picFoto
        '
        Me.picFoto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFoto.Location = New System.Drawing.Point(664, 40)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(80, 88)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFoto.TabIndex = 47
        Me.picFoto.TabStop = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(672, 16)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(62, 14)
        Me.Label15.TabIndex = 46
        Me.Label15.Text = "Fotografía"
        '
        'lblNombreTrabajador
        '
        Me.lblNombreTrabajador.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreTrabajador.Location = New System.Drawing.Point(184, 16)
        Me.lblNombreTrabajador.Name = "lblNombreTrabajador"
        Me.lblNombreTrabajador.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreTrabajador.TabIndex = 3
        Me.lblNombreTrabajador.Text = "Nombre_Trabajador"
        '
        'lblClavePuesto
        '
        Me.lblClavePuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClavePuesto.Location = New System.Drawing.Point(120, 112)
        Me.lblClavePuesto.Name = "lblClavePuesto"
        Me.lblClavePuesto.Size = New System.Drawing.Size(56, 16)
        Me.lblClavePuesto.TabIndex = 13
        Me.lblClavePuesto.Text = "Label30"
        '
        'lblISPT
        '
        Me.lblISPT.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblISPT.Location = New System.Drawing.Point(536, 112)
        Me.lblISPT.Name = "lblISPT"
        Me.lblISPT.Size = New System.Drawing.Size(88, 16)
        Me.lblISPT.TabIndex = 16
        Me.lblISPT.Text = "Label27"
        Me.lblISPT.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblRFC
        '
        Me.lblRFC.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRFC.Location = New System.Drawing.Point(536, 16)
        Me.lblRFC.Name = "lblRFC"
        Me.lblRFC.Size = New System.Drawing.Size(112, 16)
        Me.lblRFC.TabIndex = 5
        Me.lblRFC.Text = "Label26"
        '
        'lblPercepcion
        '
        Me.lblPercepcion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPercepcion.Location = New System.Drawing.Point(536, 80)
        Me.lblPercepcion.Name = "lblPercepcion"
        Me.lblPercepcion.Size = New System.Drawing.Size(88, 16)
        Me.lblPercepcion.TabIndex = 12
        Me.lblPercepcion.Text = "Label25"
        Me.lblPercepcion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSueldoDiario
        '
        Me.lblSueldoDiario.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSueldoDiario.Location = New System.Drawing.Point(536, 48)
        Me.lblSueldoDiario.Name = "lblSueldoDiario"
        Me.lblSueldoDiario.Size = New System.Drawing.Size(88, 16)
        Me.lblSueldoDiario.TabIndex = 8
        Me.lblSueldoDiario.Text = "Label24"
        Me.lblSueldoDiario.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dtpFiniquito
        '
        Me.dtpFiniquito.CustomFormat = "dd/MM/yyyy"
        Me.dtpFiniquito.Enabled = False
        Me.dtpFiniquito.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFiniquito.Location = New System.Drawing.Point(576, 292)
        Me.dtpFiniquito.Name = "dtpFiniquito"
        Me.dtpFiniquito.Size = New System.Drawing.Size(96, 20)
        Me.dtpFiniquito.TabIndex = 28
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(472, 296)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(77, 14)
        Me.Label23.TabIndex = 44
        Me.Label23.Text = "Fecha Finiq. :"
        '
        'txtCheque
        '
        Me.txtCheque.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCheque.Enabled = False
        Me.txtCheque.Location = New System.Drawing.Point(576, 268)
        Me.txtCheque.MaxLength = 15
        Me.txtCheque.Name = "txtCheque"
        Me.txtCheque.Size = New System.Drawing.Size(120, 20)
        Me.txtCheque.TabIndex = 27
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(472, 272)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(76, 14)
        Me.Label22.TabIndex = 42
        Me.Label22.Text = "No. Cheque :"
        '
        'chkConsideraNomina
        '
        Me.chkConsideraNomina.Enabled = False
        Me.chkConsideraNomina.Location = New System.Drawing.Point(16, 272)
        Me.chkConsideraNomina.Name = "chkConsideraNomina"
        Me.chkConsideraNomina.Size = New System.Drawing.Size(160, 15)
        Me.chkConsideraNomina.TabIndex = 26
        Me.chkConsideraNomina.Text = "Considerar su nomina"
        '
        'txtClaveCausa
        '
        Me.txtClaveCausa.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveCausa.Enabled = False
        Me.txtClaveCausa.Location = New System.Drawing.Point(576, 244)
        Me.txtClaveCausa.MaxLength = 6
        Me.txtClaveCausa.Name = "txtClaveCausa"
        Me.txtClaveCausa.Size = New System.Drawing.Size(56, 20)
        Me.txtClaveCausa.TabIndex = 24
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(472, 248)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(47, 14)
        Me.Label20.TabIndex = 37
        Me.Label20.Text = "Causa :"
        '
        'lblNombreFiniquito
        '
        Me.lblNombreFiniquito.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreFiniquito.Location = New System.Drawing.Point(200, 248)
        Me.lblNombreFiniquito.Name = "lblNombreFiniquito"
        Me.lblNombreFiniquito.Size = New System.Drawing.Size(240, 16)
        Me.lblNombreFiniquito.TabIndex = 23
        Me.lblNombreFiniquito.Text = "Label19"
        '
        'txtClaveFiniquito
        '
        Me.txtClaveFiniquito.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveFiniquito.Enabled = False
        Me.txtClaveFiniquito.Location = New System.Drawing.Point(120, 244)
        Me.txtClaveFiniquito.MaxLength = 6
        Me.txtClaveFiniquito.Name = "txtClaveFiniquito"
        Me.txtClaveFiniquito.Size = New System.Drawing.Size(64, 20)
        Me.txtClaveFiniquito.TabIndex = 22
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(16, 248)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(87, 14)
        Me.Label18.TabIndex = 34
        Me.Label18.Text = "Tipo Finiquito :"
        '
        'lblDias
        '
        Me.lblDias.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDias.Location = New System.Drawing.Point(608, 208)
        Me.lblDias.Name = "lblDias"
        Me.lblDias.Size = New System.Drawing.Size(24, 16)
        Me.lblDias.TabIndex = 21
        Me.lblDias.Text = "99"
        '
        'lblMeses
        '
        Me.lblMeses.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMeses.Location = New System.Drawing.Point(528, 208)
        Me.lblMeses.Name = "lblMeses"
        Me.lblMeses.Size = New System.Drawing.Size(24, 16)
        Me.lblMeses.TabIndex = 20
        Me.lblMeses.Text = "99"
        '
        'lblAnios
        '
        Me.lblAnios.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAnios.Location = New System.Drawing.Point(432, 208)
        Me.lblAnios.Name = "lblAnios"
        Me.lblAnios.Size = New System.Drawing.Size(24, 16)
        Me.lblAnios.TabIndex = 19
        Me.lblAnios.Text = "99"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(568, 208)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(36, 14)
        Me.Label14.TabIndex = 30
        Me.Label14.Text = "Dias :"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(472, 208)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(51, 14)
        Me.Label13.TabIndex = 29
        Me.Label13.Text = "Meses :"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(384, 208)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(42, 14)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "Años :"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Location = New System.Drawing.Point(16, 232)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(737, 4)
        Me.Panel4.TabIndex = 27
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Location = New System.Drawing.Point(16, 192)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(736, 4)
        Me.Panel3.TabIndex = 26
        '
        'dtpFechaBaja
        '
        Me.dtpFechaBaja.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaBaja.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaBaja.Location = New System.Drawing.Point(264, 204)
        Me.dtpFechaBaja.Name = "dtpFechaBaja"
        Me.dtpFechaBaja.Size = New System.Drawing.Size(96, 20)
        Me.dtpFechaBaja.TabIndex = 18
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(208, 208)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(46, 14)
        Me.Label11.TabIndex = 24
        Me.Label11.Text = "F. Baja :"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(16, 208)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(67, 14)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "F. Ingreso :"
        '
        'lblNombrePuesto
        '
        Me.lblNombrePuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombrePuesto.Location = New System.Drawing.Point(184, 112)
        Me.lblNombrePuesto.Name = "lblNombrePuesto"
        Me.lblNombrePuesto.Size = New System.Drawing.Size(224, 16)
        Me.lblNombrePuesto.TabIndex = 14
        Me.lblNombrePuesto.Text = "Nombre_Puesto"
        '
        'lblNombreDepto
        '
        Me.lblNombreDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreDepto.Location = New System.Drawing.Point(184, 80)
        Me.lblNombreDepto.Name = "lblNombreDepto"
        Me.lblNombreDepto.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreDepto.TabIndex = 10
        Me.lblNombreDepto.Text = "Nombre_Departamento"
        '
        'lblNombreCompania
        '
        Me.lblNombreCompania.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreCompania.Location = New System.Drawing.Point(184, 48)
        Me.lblNombreCompania.Name = "lblNombreCompania"
        Me.lblNombreCompania.Size = New System.Drawing.Size(224, 16)
        Me.lblNombreCompania.TabIndex = 7
        Me.lblNombreCompania.Text = "Nombre_Compania"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(16, 112)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(52, 14)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Puesto :"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(424, 112)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 14)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "ISPT del mes :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(424, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(103, 14)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "Percepción mes :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(91, 14)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Departamento :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(424, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 14)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "S. Diario :"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(68, 14)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Compañia :"
        '
        'txtClaveTrabajador
        '
        Me.txtClaveTrabajador.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveTrabajador.Location = New System.Drawing.Point(120, 13)
        Me.txtClaveTrabajador.MaxLength = 6
        Me.txtClaveTrabajador.Name = "txtClaveTrabajador"
        Me.txtClaveTrabajador.Size = New System.Drawing.Size(56, 20)
        Me.txtClaveTrabajador.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(424, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 14)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "RFC :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Trabajador :"
        '
        'lblFechaAplicacion
        '
        Me.lblFechaAplicacion.Location = New System.Drawing.Point(576, 296)
        Me.lblFechaAplicacion.Name = "lblFechaAplicacion"
        Me.lblFechaAplicacion.Size = New System.Drawing.Size(80, 16)
        Me.lblFechaAplicacion.TabIndex = 57
        Me.lblFechaAplicacion.Text = "01/01/2006"
        '
        'lblClaveSucursal
        '
        Me.lblClaveSucursal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveSucursal.Location = New System.Drawing.Point(120, 64)
        Me.lblClaveSucursal.Name = "lblClaveSucursal"
        Me.lblClaveSucursal.Size = New System.Drawing.Size(56, 16)
        Me.lblClaveSucursal.TabIndex = 62
        Me.lblClaveSucursal.Text = "Label28"
        Me.lblClaveSucursal.Visible = False
        '
        'tabControl
        '
        Me.tabControl.Controls.Add(Me.tpDatos)
        Me.tabControl.Controls.Add(Me.tpPago)
        Me.tabControl.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabControl.Location = New System.Drawing.Point(8, 48)
        Me.tabControl.Name = "tabControl"
        Me.tabControl.SelectedIndex = 0
        Me.tabControl.Size = New System.Drawing.Size(768, 360)
        Me.tabControl.TabIndex = 0
        '
        'dgDatos
        '
        Me.dgDatos.AllowSorting = False
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 3)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(744, 280)
        Me.dgDatos.TabIndex = 27
        '
        'NC660010_01
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(784, 494)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.tabControl)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlBotonesConsulta)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC660010_01"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "NC660010_01"
        Me.Panel1.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.pnlBotonesConsulta.ResumeLayout(False)
        Me.tpPago.ResumeLayout(False)
        Me.pnlConceptos.ResumeLayout(False)
        Me.tpDatos.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.picFoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabControl.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
