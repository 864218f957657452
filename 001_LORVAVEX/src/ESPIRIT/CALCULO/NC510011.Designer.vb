Namespace ESPIRIT.CALCULO
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC510011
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC510011))
        Me.pnlTitle = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlDatos = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cmbSoloCambios = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lblCorteFin = New System.Windows.Forms.Label()
        Me.lblCorteInicio = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.btnMarcar = New System.Windows.Forms.Button()
        Me.cmbMostrarReporte = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblEspecial = New System.Windows.Forms.Label()
        Me.lblFechaFin = New System.Windows.Forms.Label()
        Me.lblFechaInicio = New System.Windows.Forms.Label()
        Me.lblPeriodo = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbNomina = New System.Windows.Forms.ComboBox()
        Me.chkLSucursal = New System.Windows.Forms.CheckedListBox()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.pnlOpciones1 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.pnlProceso = New System.Windows.Forms.Panel()
        Me.lblTrabNoCalculados = New System.Windows.Forms.Label()
        Me.lblTrabCalculados = New System.Windows.Forms.Label()
        Me.lblTrabActivos = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblHoraFin = New System.Windows.Forms.Label()
        Me.lblHoraInicio = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblProceso = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.picProceso = New System.Windows.Forms.PictureBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.pnlTitle.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOpciones1.SuspendLayout()
        Me.pnlProceso.SuspendLayout()
        CType(Me.picProceso, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlTitle
        '
        Me.pnlTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTitle.BackgroundImage = CType(resources.GetObject("pnlTitle.BackgroundImage"), System.Drawing.Image)
        Me.pnlTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTitle.Controls.Add(Me.lblTitle)
        Me.pnlTitle.Location = New System.Drawing.Point(8, 8)
        Me.pnlTitle.Name = "pnlTitle"
        Me.pnlTitle.Size = New System.Drawing.Size(553, 32)
        Me.pnlTitle.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(551, 30)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "CÁLCULO GENERAL DE NOMINA"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlDatos
        '
        Me.pnlDatos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.Panel2)
        Me.pnlDatos.Controls.Add(Me.cmbSoloCambios)
        Me.pnlDatos.Controls.Add(Me.Label21)
        Me.pnlDatos.Controls.Add(Me.Label18)
        Me.pnlDatos.Controls.Add(Me.Label20)
        Me.pnlDatos.Controls.Add(Me.lblCorteFin)
        Me.pnlDatos.Controls.Add(Me.lblCorteInicio)
        Me.pnlDatos.Controls.Add(Me.Label17)
        Me.pnlDatos.Controls.Add(Me.btnMarcar)
        Me.pnlDatos.Controls.Add(Me.cmbMostrarReporte)
        Me.pnlDatos.Controls.Add(Me.Label16)
        Me.pnlDatos.Controls.Add(Me.lblEspecial)
        Me.pnlDatos.Controls.Add(Me.lblFechaFin)
        Me.pnlDatos.Controls.Add(Me.lblFechaInicio)
        Me.pnlDatos.Controls.Add(Me.lblPeriodo)
        Me.pnlDatos.Controls.Add(Me.Label7)
        Me.pnlDatos.Controls.Add(Me.Label6)
        Me.pnlDatos.Controls.Add(Me.Label5)
        Me.pnlDatos.Controls.Add(Me.cmbNomina)
        Me.pnlDatos.Controls.Add(Me.chkLSucursal)
        Me.pnlDatos.Controls.Add(Me.cmbEmpresa)
        Me.pnlDatos.Controls.Add(Me.Label3)
        Me.pnlDatos.Controls.Add(Me.Label2)
        Me.pnlDatos.Controls.Add(Me.Label1)
        Me.pnlDatos.Location = New System.Drawing.Point(10, 48)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(552, 378)
        Me.pnlDatos.TabIndex = 1
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(9, 206)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(529, 4)
        Me.Panel2.TabIndex = 26
        '
        'cmbSoloCambios
        '
        Me.cmbSoloCambios.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSoloCambios.FormattingEnabled = True
        Me.cmbSoloCambios.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbSoloCambios.Location = New System.Drawing.Point(221, 346)
        Me.cmbSoloCambios.Name = "cmbSoloCambios"
        Me.cmbSoloCambios.Size = New System.Drawing.Size(60, 22)
        Me.cmbSoloCambios.TabIndex = 25
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(7, 350)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(210, 14)
        Me.Label21.TabIndex = 24
        Me.Label21.Text = "Aplicar solo empleados con cambios"
        '
        'Label18
        '
        Me.Label18.ForeColor = System.Drawing.Color.Maroon
        Me.Label18.Location = New System.Drawing.Point(346, 318)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(196, 16)
        Me.Label18.TabIndex = 23
        Me.Label18.Text = "SE INCLUYEN BAJAS EN PERIODO"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(251, 286)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(16, 16)
        Me.Label20.TabIndex = 22
        Me.Label20.Text = "al"
        '
        'lblCorteFin
        '
        Me.lblCorteFin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCorteFin.ForeColor = System.Drawing.Color.Navy
        Me.lblCorteFin.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.lblCorteFin.Location = New System.Drawing.Point(271, 283)
        Me.lblCorteFin.Name = "lblCorteFin"
        Me.lblCorteFin.Size = New System.Drawing.Size(80, 21)
        Me.lblCorteFin.TabIndex = 21
        Me.lblCorteFin.Text = "Label19"
        Me.lblCorteFin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCorteInicio
        '
        Me.lblCorteInicio.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCorteInicio.ForeColor = System.Drawing.Color.Navy
        Me.lblCorteInicio.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.lblCorteInicio.Location = New System.Drawing.Point(166, 284)
        Me.lblCorteInicio.Name = "lblCorteInicio"
        Me.lblCorteInicio.Size = New System.Drawing.Size(80, 21)
        Me.lblCorteInicio.TabIndex = 20
        Me.lblCorteInicio.Text = "Label18"
        Me.lblCorteInicio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(97, 287)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(61, 16)
        Me.Label17.TabIndex = 19
        Me.Label17.Text = "Corte  Del"
        '
        'btnMarcar
        '
        Me.btnMarcar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMarcar.Location = New System.Drawing.Point(215, 168)
        Me.btnMarcar.Name = "btnMarcar"
        Me.btnMarcar.Size = New System.Drawing.Size(140, 23)
        Me.btnMarcar.TabIndex = 18
        Me.btnMarcar.Text = "Seleccionar Todo"
        '
        'cmbMostrarReporte
        '
        Me.cmbMostrarReporte.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMostrarReporte.Items.AddRange(New Object() {"SI", "NO"})
        Me.cmbMostrarReporte.Location = New System.Drawing.Point(221, 315)
        Me.cmbMostrarReporte.Name = "cmbMostrarReporte"
        Me.cmbMostrarReporte.Size = New System.Drawing.Size(59, 22)
        Me.cmbMostrarReporte.TabIndex = 17
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(7, 318)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(162, 16)
        Me.Label16.TabIndex = 16
        Me.Label16.Text = "Mostrar reporte de nomina"
        '
        'lblEspecial
        '
        Me.lblEspecial.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEspecial.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEspecial.ForeColor = System.Drawing.Color.Maroon
        Me.lblEspecial.Location = New System.Drawing.Point(358, 258)
        Me.lblEspecial.Name = "lblEspecial"
        Me.lblEspecial.Size = New System.Drawing.Size(177, 21)
        Me.lblEspecial.TabIndex = 15
        Me.lblEspecial.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFechaFin
        '
        Me.lblFechaFin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaFin.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFechaFin.ForeColor = System.Drawing.Color.Navy
        Me.lblFechaFin.Location = New System.Drawing.Point(271, 258)
        Me.lblFechaFin.Name = "lblFechaFin"
        Me.lblFechaFin.Size = New System.Drawing.Size(80, 21)
        Me.lblFechaFin.TabIndex = 14
        Me.lblFechaFin.Text = "01/15/2007"
        Me.lblFechaFin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFechaInicio
        '
        Me.lblFechaInicio.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFechaInicio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFechaInicio.ForeColor = System.Drawing.Color.Navy
        Me.lblFechaInicio.Location = New System.Drawing.Point(165, 258)
        Me.lblFechaInicio.Name = "lblFechaInicio"
        Me.lblFechaInicio.Size = New System.Drawing.Size(80, 21)
        Me.lblFechaInicio.TabIndex = 13
        Me.lblFechaInicio.Text = "01/01/2007"
        Me.lblFechaInicio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPeriodo
        '
        Me.lblPeriodo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPeriodo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeriodo.ForeColor = System.Drawing.Color.Navy
        Me.lblPeriodo.Location = New System.Drawing.Point(63, 258)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(64, 21)
        Me.lblPeriodo.TabIndex = 12
        Me.lblPeriodo.Text = "2701"
        Me.lblPeriodo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(252, 260)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(16, 14)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "al"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(135, 260)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(24, 14)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Del"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(7, 260)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 14)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Periodo"
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNomina.Location = New System.Drawing.Point(93, 229)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(352, 22)
        Me.cmbNomina.TabIndex = 6
        '
        'chkLSucursal
        '
        Me.chkLSucursal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLSucursal.Location = New System.Drawing.Point(100, 38)
        Me.chkLSucursal.Name = "chkLSucursal"
        Me.chkLSucursal.Size = New System.Drawing.Size(365, 124)
        Me.chkLSucursal.TabIndex = 5
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEmpresa.Location = New System.Drawing.Point(73, 6)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(466, 22)
        Me.cmbEmpresa.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(7, 232)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 14)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Tipo Nomina"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(7, 38)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 14)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Sucursales"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Empresa"
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 485)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(568, 24)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 2
        Me.StatusBar1.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 449
        '
        'pnlOpciones1
        '
        Me.pnlOpciones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlOpciones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOpciones1.Controls.Add(Me.btnCancelar)
        Me.pnlOpciones1.Controls.Add(Me.btnAceptar)
        Me.pnlOpciones1.Location = New System.Drawing.Point(330, 432)
        Me.pnlOpciones1.Name = "pnlOpciones1"
        Me.pnlOpciones1.Size = New System.Drawing.Size(232, 48)
        Me.pnlOpciones1.TabIndex = 4
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(120, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(104, 32)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = "      &Cerrar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(104, 32)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = "        &Aceptar"
        '
        'pnlProceso
        '
        Me.pnlProceso.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlProceso.Controls.Add(Me.lblTrabNoCalculados)
        Me.pnlProceso.Controls.Add(Me.lblTrabCalculados)
        Me.pnlProceso.Controls.Add(Me.lblTrabActivos)
        Me.pnlProceso.Controls.Add(Me.Label15)
        Me.pnlProceso.Controls.Add(Me.Label14)
        Me.pnlProceso.Controls.Add(Me.Label4)
        Me.pnlProceso.Controls.Add(Me.Panel1)
        Me.pnlProceso.Controls.Add(Me.lblHoraFin)
        Me.pnlProceso.Controls.Add(Me.lblHoraInicio)
        Me.pnlProceso.Controls.Add(Me.Label13)
        Me.pnlProceso.Controls.Add(Me.Label9)
        Me.pnlProceso.Controls.Add(Me.Label12)
        Me.pnlProceso.Controls.Add(Me.Label11)
        Me.pnlProceso.Controls.Add(Me.Label10)
        Me.pnlProceso.Controls.Add(Me.pBar1)
        Me.pnlProceso.Controls.Add(Me.lblProceso)
        Me.pnlProceso.Controls.Add(Me.Label8)
        Me.pnlProceso.Controls.Add(Me.picProceso)
        Me.pnlProceso.Location = New System.Drawing.Point(10, 48)
        Me.pnlProceso.Name = "pnlProceso"
        Me.pnlProceso.Size = New System.Drawing.Size(552, 304)
        Me.pnlProceso.TabIndex = 5
        '
        'lblTrabNoCalculados
        '
        Me.lblTrabNoCalculados.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTrabNoCalculados.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrabNoCalculados.Location = New System.Drawing.Point(456, 264)
        Me.lblTrabNoCalculados.Name = "lblTrabNoCalculados"
        Me.lblTrabNoCalculados.Size = New System.Drawing.Size(64, 21)
        Me.lblTrabNoCalculados.TabIndex = 23
        Me.lblTrabNoCalculados.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTrabNoCalculados.Visible = False
        '
        'lblTrabCalculados
        '
        Me.lblTrabCalculados.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTrabCalculados.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrabCalculados.Location = New System.Drawing.Point(456, 232)
        Me.lblTrabCalculados.Name = "lblTrabCalculados"
        Me.lblTrabCalculados.Size = New System.Drawing.Size(64, 21)
        Me.lblTrabCalculados.TabIndex = 22
        Me.lblTrabCalculados.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTrabCalculados.Visible = False
        '
        'lblTrabActivos
        '
        Me.lblTrabActivos.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTrabActivos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTrabActivos.Location = New System.Drawing.Point(456, 200)
        Me.lblTrabActivos.Name = "lblTrabActivos"
        Me.lblTrabActivos.Size = New System.Drawing.Size(64, 21)
        Me.lblTrabActivos.TabIndex = 21
        Me.lblTrabActivos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTrabActivos.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(272, 264)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(120, 14)
        Me.Label15.TabIndex = 20
        Me.Label15.Text = "Trab. No Calculados :"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label15.Visible = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(272, 232)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(103, 14)
        Me.Label14.TabIndex = 19
        Me.Label14.Text = "Trab. Calculados :"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label14.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(272, 200)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 14)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Trab. Activos :"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label4.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Location = New System.Drawing.Point(16, 184)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(520, 4)
        Me.Panel1.TabIndex = 17
        '
        'lblHoraFin
        '
        Me.lblHoraFin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHoraFin.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoraFin.Location = New System.Drawing.Point(136, 232)
        Me.lblHoraFin.Name = "lblHoraFin"
        Me.lblHoraFin.Size = New System.Drawing.Size(88, 21)
        Me.lblHoraFin.TabIndex = 16
        Me.lblHoraFin.Text = "23:59:59"
        Me.lblHoraFin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHoraInicio
        '
        Me.lblHoraInicio.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHoraInicio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoraInicio.Location = New System.Drawing.Point(136, 200)
        Me.lblHoraInicio.Name = "lblHoraInicio"
        Me.lblHoraInicio.Size = New System.Drawing.Size(88, 21)
        Me.lblHoraInicio.TabIndex = 15
        Me.lblHoraInicio.Text = "00:00:01"
        Me.lblHoraInicio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(24, 232)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(66, 14)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "Hora Final :"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(24, 200)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(72, 14)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Hora Inicial :"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(270, 123)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(28, 14)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "50%"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(480, 123)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(34, 14)
        Me.Label11.TabIndex = 11
        Me.Label11.Text = "100%"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(58, 123)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(22, 14)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "0%"
        '
        'pBar1
        '
        Me.pBar1.Location = New System.Drawing.Point(64, 144)
        Me.pBar1.Name = "pBar1"
        Me.pBar1.Size = New System.Drawing.Size(432, 24)
        Me.pBar1.Step = 1
        Me.pBar1.TabIndex = 8
        '
        'lblProceso
        '
        Me.lblProceso.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblProceso.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProceso.Location = New System.Drawing.Point(160, 47)
        Me.lblProceso.Name = "lblProceso"
        Me.lblProceso.Size = New System.Drawing.Size(376, 21)
        Me.lblProceso.TabIndex = 7
        Me.lblProceso.Text = "Preparando Información..."
        Me.lblProceso.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(96, 48)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 14)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Proceso :"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picProceso
        '
        Me.picProceso.Image = CType(resources.GetObject("picProceso.Image"), System.Drawing.Image)
        Me.picProceso.Location = New System.Drawing.Point(32, 32)
        Me.picProceso.Name = "picProceso"
        Me.picProceso.Size = New System.Drawing.Size(48, 48)
        Me.picProceso.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picProceso.TabIndex = 5
        Me.picProceso.TabStop = False
        '
        'Label19
        '
        Me.Label19.ForeColor = System.Drawing.Color.Maroon
        Me.Label19.Location = New System.Drawing.Point(12, 449)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(294, 16)
        Me.Label19.TabIndex = 6
        Me.Label19.Text = "OPERACION BLOQUEADA POR CIERRE DE NOMINA"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label19.Visible = False
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(331, 184)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(139, 23)
        Me.Button1.TabIndex = 29
        Me.Button1.Text = "Seleccionar Todo"
        '
        'NC510011
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(568, 509)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.pnlOpciones1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.pnlTitle)
        Me.Controls.Add(Me.pnlDatos)
        Me.Controls.Add(Me.pnlProceso)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC510011"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC510011"
        Me.pnlTitle.ResumeLayout(False)
        Me.pnlDatos.ResumeLayout(False)
        Me.pnlDatos.PerformLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOpciones1.ResumeLayout(False)
        Me.pnlProceso.ResumeLayout(False)
        Me.pnlProceso.PerformLayout()
        CType(Me.picProceso, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlTitle As System.Windows.Forms.Panel
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
    Friend WithEvents chkLSucursal As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblFechaFin As System.Windows.Forms.Label
    Friend WithEvents lblFechaInicio As System.Windows.Forms.Label
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents pnlProceso As System.Windows.Forms.Panel
    Friend WithEvents picProceso As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblProceso As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblHoraInicio As System.Windows.Forms.Label
    Friend WithEvents lblHoraFin As System.Windows.Forms.Label
    Friend WithEvents pBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblTrabActivos As System.Windows.Forms.Label
    Friend WithEvents lblTrabCalculados As System.Windows.Forms.Label
    Friend WithEvents lblTrabNoCalculados As System.Windows.Forms.Label
    Friend WithEvents lblEspecial As System.Windows.Forms.Label
    Friend WithEvents pnlOpciones1 As System.Windows.Forms.Panel
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cmbMostrarReporte As System.Windows.Forms.ComboBox
    Friend WithEvents btnMarcar As System.Windows.Forms.Button
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lblCorteInicio As System.Windows.Forms.Label
    Friend WithEvents lblCorteFin As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents cmbSoloCambios As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
End Namespace
