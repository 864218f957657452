Namespace ZALBENO.CONTABILIDAD
Partial Class NI900010
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbCompania As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnArchivo As System.Windows.Forms.Button
    Friend WithEvents btnReporte As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents sfdFile As System.Windows.Forms.SaveFileDialog
    Friend WithEvents pnlProceso As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblProceso As System.Windows.Forms.Label
    Friend WithEvents pbBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents folbDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents cmbMes As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPoliza As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents cmbInterfase As System.Windows.Forms.ComboBox
    Friend WithEvents pnlNomina As System.Windows.Forms.Panel
    Friend WithEvents pnlFiniquito As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents chkPolizaNomina As System.Windows.Forms.CheckBox
    Friend WithEvents chkPolizaNominaPro As System.Windows.Forms.CheckBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents chkPolizaFiniquitosPro As System.Windows.Forms.CheckBox
    Friend WithEvents chkPolizaFiniquitos As System.Windows.Forms.CheckBox
    Friend WithEvents btnDetalle As System.Windows.Forms.Button
    Friend WithEvents chkLSucursal As System.Windows.Forms.CheckedListBox
    Friend WithEvents PnlSindicalizados As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TxtMontoSind As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
    Friend WithEvents txtfechas As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents txtPorcentaje As System.Windows.Forms.TextBox
    Friend WithEvents lblPorcentaje As System.Windows.Forms.Label
    Friend WithEvents chkAplicar As System.Windows.Forms.CheckBox
    Friend WithEvents chkInactivos As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbEjercicio As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cmbEjercicio2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents cmbMes2 As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NI900010))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkInactivos = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PnlSindicalizados = New System.Windows.Forms.Panel()
        Me.cmbMes2 = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cmbEjercicio2 = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TxtMontoSind = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.chkLSucursal = New System.Windows.Forms.CheckedListBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.cmbInterfase = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cmbPoliza = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmbCompania = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlNomina = New System.Windows.Forms.Panel()
        Me.lblPorcentaje = New System.Windows.Forms.Label()
        Me.txtPorcentaje = New System.Windows.Forms.TextBox()
        Me.chkAplicar = New System.Windows.Forms.CheckBox()
        Me.txtfechas = New System.Windows.Forms.TextBox()
        Me.cmbPeriodos = New System.Windows.Forms.ComboBox()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.chkPolizaNominaPro = New System.Windows.Forms.CheckBox()
        Me.chkPolizaNomina = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblPeriodo = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbNomina = New System.Windows.Forms.ComboBox()
        Me.pnlFiniquito = New System.Windows.Forms.Panel()
        Me.cmbEjercicio = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.chkPolizaFiniquitosPro = New System.Windows.Forms.CheckBox()
        Me.chkPolizaFiniquitos = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmbMes = New System.Windows.Forms.ComboBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnDetalle = New System.Windows.Forms.Button()
        Me.btnArchivo = New System.Windows.Forms.Button()
        Me.btnReporte = New System.Windows.Forms.Button()
        Me.sfdFile = New System.Windows.Forms.SaveFileDialog()
        Me.pnlProceso = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.pbBar = New System.Windows.Forms.ProgressBar()
        Me.lblProceso = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.folbDialog = New System.Windows.Forms.FolderBrowserDialog()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PnlSindicalizados.SuspendLayout()
        Me.pnlNomina.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.pnlFiniquito.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlProceso.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 590)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(472, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 82
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 136
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 336
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.LinkLabel1)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(454, 32)
        Me.Panel3.TabIndex = 83
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(420, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "     INTERFASE CONTABLE"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(420, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 30)
        Me.LinkLabel1.TabIndex = 83
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkInactivos)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.txtPath)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.PnlSindicalizados)
        Me.Panel1.Controls.Add(Me.chkLSucursal)
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.cmbInterfase)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.cmbPoliza)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.cmbCompania)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.pnlNomina)
        Me.Panel1.Controls.Add(Me.pnlFiniquito)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(8, 48)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(456, 482)
        Me.Panel1.TabIndex = 84
        '
        'chkInactivos
        '
        Me.chkInactivos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkInactivos.Location = New System.Drawing.Point(27, 388)
        Me.chkInactivos.Name = "chkInactivos"
        Me.chkInactivos.Size = New System.Drawing.Size(170, 16)
        Me.chkInactivos.TabIndex = 26
        Me.chkInactivos.Text = "Incluye Personal INACTIVO"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(413, 450)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(24, 23)
        Me.Button1.TabIndex = 25
        Me.Button1.Text = "..."
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(136, 450)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.ReadOnly = True
        Me.txtPath.Size = New System.Drawing.Size(272, 20)
        Me.txtPath.TabIndex = 24
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(24, 452)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 16)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "Salida Poliza :"
        '
        'PnlSindicalizados
        '
        Me.PnlSindicalizados.Controls.Add(Me.cmbMes2)
        Me.PnlSindicalizados.Controls.Add(Me.Label18)
        Me.PnlSindicalizados.Controls.Add(Me.cmbEjercicio2)
        Me.PnlSindicalizados.Controls.Add(Me.Label17)
        Me.PnlSindicalizados.Controls.Add(Me.Label16)
        Me.PnlSindicalizados.Controls.Add(Me.TxtMontoSind)
        Me.PnlSindicalizados.Controls.Add(Me.Label15)
        Me.PnlSindicalizados.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PnlSindicalizados.Location = New System.Drawing.Point(16, 204)
        Me.PnlSindicalizados.Name = "PnlSindicalizados"
        Me.PnlSindicalizados.Size = New System.Drawing.Size(424, 164)
        Me.PnlSindicalizados.TabIndex = 22
        '
        'cmbMes2
        '
        Me.cmbMes2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMes2.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.cmbMes2.Location = New System.Drawing.Point(208, 56)
        Me.cmbMes2.Name = "cmbMes2"
        Me.cmbMes2.Size = New System.Drawing.Size(152, 22)
        Me.cmbMes2.TabIndex = 19
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(128, 58)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(69, 16)
        Me.Label18.TabIndex = 18
        Me.Label18.Text = "Mes"
        '
        'cmbEjercicio2
        '
        Me.cmbEjercicio2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio2.Location = New System.Drawing.Point(208, 19)
        Me.cmbEjercicio2.Name = "cmbEjercicio2"
        Me.cmbEjercicio2.Size = New System.Drawing.Size(88, 22)
        Me.cmbEjercicio2.TabIndex = 17
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(128, 21)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(72, 16)
        Me.Label17.TabIndex = 16
        Me.Label17.Text = "Ejercicio"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(160, 118)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(13, 14)
        Me.Label16.TabIndex = 15
        Me.Label16.Text = "$"
        '
        'TxtMontoSind
        '
        Me.TxtMontoSind.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TxtMontoSind.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMontoSind.Location = New System.Drawing.Point(176, 115)
        Me.TxtMontoSind.Name = "TxtMontoSind"
        Me.TxtMontoSind.Size = New System.Drawing.Size(112, 20)
        Me.TxtMontoSind.TabIndex = 14
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(120, 92)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(185, 14)
        Me.Label15.TabIndex = 10
        Me.Label15.Text = "Monto a Repartir Sindicalizados :"
        '
        'chkLSucursal
        '
        Me.chkLSucursal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLSucursal.Location = New System.Drawing.Point(136, 56)
        Me.chkLSucursal.Name = "chkLSucursal"
        Me.chkLSucursal.Size = New System.Drawing.Size(280, 109)
        Me.chkLSucursal.TabIndex = 21
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel4.Location = New System.Drawing.Point(16, 376)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(424, 4)
        Me.Panel4.TabIndex = 19
        '
        'cmbInterfase
        '
        Me.cmbInterfase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbInterfase.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbInterfase.Items.AddRange(New Object() {"SINF (DBF)", "Texto con Formato", "E-SASA (Avance) - Excel", "E-SASA (Avance) - Texto"})
        Me.cmbInterfase.Location = New System.Drawing.Point(136, 418)
        Me.cmbInterfase.Name = "cmbInterfase"
        Me.cmbInterfase.Size = New System.Drawing.Size(168, 22)
        Me.cmbInterfase.TabIndex = 18
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(24, 420)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(63, 14)
        Me.Label14.TabIndex = 17
        Me.Label14.Text = "Interfase :"
        '
        'cmbPoliza
        '
        Me.cmbPoliza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPoliza.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPoliza.Items.AddRange(New Object() {"Nomina", "Finiquito", "Sindicalizados"})
        Me.cmbPoliza.Location = New System.Drawing.Point(136, 174)
        Me.cmbPoliza.Name = "cmbPoliza"
        Me.cmbPoliza.Size = New System.Drawing.Size(144, 22)
        Me.cmbPoliza.TabIndex = 13
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(24, 176)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(45, 14)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "Poliza :"
        '
        'cmbCompania
        '
        Me.cmbCompania.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCompania.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCompania.Location = New System.Drawing.Point(136, 21)
        Me.cmbCompania.Name = "cmbCompania"
        Me.cmbCompania.Size = New System.Drawing.Size(281, 22)
        Me.cmbCompania.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(24, 59)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 14)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Sucursal :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(24, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Compañia :"
        '
        'pnlNomina
        '
        Me.pnlNomina.Controls.Add(Me.lblPorcentaje)
        Me.pnlNomina.Controls.Add(Me.txtPorcentaje)
        Me.pnlNomina.Controls.Add(Me.chkAplicar)
        Me.pnlNomina.Controls.Add(Me.txtfechas)
        Me.pnlNomina.Controls.Add(Me.cmbPeriodos)
        Me.pnlNomina.Controls.Add(Me.Panel5)
        Me.pnlNomina.Controls.Add(Me.Label10)
        Me.pnlNomina.Controls.Add(Me.lblPeriodo)
        Me.pnlNomina.Controls.Add(Me.Label4)
        Me.pnlNomina.Controls.Add(Me.cmbNomina)
        Me.pnlNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlNomina.Location = New System.Drawing.Point(16, 205)
        Me.pnlNomina.Name = "pnlNomina"
        Me.pnlNomina.Size = New System.Drawing.Size(424, 163)
        Me.pnlNomina.TabIndex = 16
        '
        'lblPorcentaje
        '
        Me.lblPorcentaje.Location = New System.Drawing.Point(168, 138)
        Me.lblPorcentaje.Name = "lblPorcentaje"
        Me.lblPorcentaje.Size = New System.Drawing.Size(66, 16)
        Me.lblPorcentaje.TabIndex = 19
        Me.lblPorcentaje.Text = "Porcentaje:"
        '
        'txtPorcentaje
        '
        Me.txtPorcentaje.Location = New System.Drawing.Point(255, 135)
        Me.txtPorcentaje.Name = "txtPorcentaje"
        Me.txtPorcentaje.Size = New System.Drawing.Size(57, 20)
        Me.txtPorcentaje.TabIndex = 18
        Me.txtPorcentaje.Text = "3.5"
        '
        'chkAplicar
        '
        Me.chkAplicar.Location = New System.Drawing.Point(16, 137)
        Me.chkAplicar.Name = "chkAplicar"
        Me.chkAplicar.Size = New System.Drawing.Size(116, 16)
        Me.chkAplicar.TabIndex = 17
        Me.chkAplicar.Text = "Aplicar Comision"
        '
        'txtfechas
        '
        Me.txtfechas.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtfechas.Location = New System.Drawing.Point(231, 40)
        Me.txtfechas.Name = "txtfechas"
        Me.txtfechas.ReadOnly = True
        Me.txtfechas.Size = New System.Drawing.Size(169, 20)
        Me.txtfechas.TabIndex = 16
        Me.txtfechas.Text = "TextBox1"
        Me.txtfechas.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmbPeriodos
        '
        Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodos.Location = New System.Drawing.Point(120, 40)
        Me.cmbPeriodos.Name = "cmbPeriodos"
        Me.cmbPeriodos.Size = New System.Drawing.Size(96, 22)
        Me.cmbPeriodos.TabIndex = 15
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.SystemColors.Window
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Controls.Add(Me.chkPolizaNominaPro)
        Me.Panel5.Controls.Add(Me.chkPolizaNomina)
        Me.Panel5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel5.Location = New System.Drawing.Point(120, 72)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(280, 56)
        Me.Panel5.TabIndex = 13
        '
        'chkPolizaNominaPro
        '
        Me.chkPolizaNominaPro.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPolizaNominaPro.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPolizaNominaPro.Location = New System.Drawing.Point(8, 31)
        Me.chkPolizaNominaPro.Name = "chkPolizaNominaPro"
        Me.chkPolizaNominaPro.Size = New System.Drawing.Size(144, 16)
        Me.chkPolizaNominaPro.TabIndex = 1
        Me.chkPolizaNominaPro.Text = "Provisiones Nomina"
        '
        'chkPolizaNomina
        '
        Me.chkPolizaNomina.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPolizaNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPolizaNomina.Location = New System.Drawing.Point(8, 8)
        Me.chkPolizaNomina.Name = "chkPolizaNomina"
        Me.chkPolizaNomina.Size = New System.Drawing.Size(144, 16)
        Me.chkPolizaNomina.TabIndex = 0
        Me.chkPolizaNomina.Text = "Nomina"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(8, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(54, 14)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Nomina :"
        '
        'lblPeriodo
        '
        Me.lblPeriodo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPeriodo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeriodo.ForeColor = System.Drawing.Color.Navy
        Me.lblPeriodo.Location = New System.Drawing.Point(424, 144)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(48, 25)
        Me.lblPeriodo.TabIndex = 5
        Me.lblPeriodo.Text = "2701"
        Me.lblPeriodo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblPeriodo.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 14)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Periodo :"
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNomina.Location = New System.Drawing.Point(120, 8)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(200, 22)
        Me.cmbNomina.TabIndex = 11
        '
        'pnlFiniquito
        '
        Me.pnlFiniquito.Controls.Add(Me.cmbEjercicio)
        Me.pnlFiniquito.Controls.Add(Me.Label9)
        Me.pnlFiniquito.Controls.Add(Me.Panel6)
        Me.pnlFiniquito.Controls.Add(Me.Label13)
        Me.pnlFiniquito.Controls.Add(Me.cmbMes)
        Me.pnlFiniquito.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlFiniquito.Location = New System.Drawing.Point(16, 205)
        Me.pnlFiniquito.Name = "pnlFiniquito"
        Me.pnlFiniquito.Size = New System.Drawing.Size(424, 163)
        Me.pnlFiniquito.TabIndex = 20
        '
        'cmbEjercicio
        '
        Me.cmbEjercicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio.Location = New System.Drawing.Point(120, 9)
        Me.cmbEjercicio.Name = "cmbEjercicio"
        Me.cmbEjercicio.Size = New System.Drawing.Size(88, 22)
        Me.cmbEjercicio.TabIndex = 19
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(9, 12)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(86, 16)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Ejercicio"
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.SystemColors.Window
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Controls.Add(Me.chkPolizaFiniquitosPro)
        Me.Panel6.Controls.Add(Me.chkPolizaFiniquitos)
        Me.Panel6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel6.Location = New System.Drawing.Point(120, 72)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(280, 56)
        Me.Panel6.TabIndex = 17
        '
        'chkPolizaFiniquitosPro
        '
        Me.chkPolizaFiniquitosPro.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPolizaFiniquitosPro.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPolizaFiniquitosPro.Location = New System.Drawing.Point(8, 28)
        Me.chkPolizaFiniquitosPro.Name = "chkPolizaFiniquitosPro"
        Me.chkPolizaFiniquitosPro.Size = New System.Drawing.Size(256, 24)
        Me.chkPolizaFiniquitosPro.TabIndex = 1
        Me.chkPolizaFiniquitosPro.Text = "Provisiones Finiquitos"
        '
        'chkPolizaFiniquitos
        '
        Me.chkPolizaFiniquitos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPolizaFiniquitos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPolizaFiniquitos.Location = New System.Drawing.Point(8, 3)
        Me.chkPolizaFiniquitos.Name = "chkPolizaFiniquitos"
        Me.chkPolizaFiniquitos.Size = New System.Drawing.Size(256, 24)
        Me.chkPolizaFiniquitos.TabIndex = 0
        Me.chkPolizaFiniquitos.Text = "Finiquitos"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(8, 40)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(34, 14)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "Mes:"
        Me.Label13.Visible = False
        '
        'cmbMes
        '
        Me.cmbMes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMes.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMes.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.cmbMes.Location = New System.Drawing.Point(120, 40)
        Me.cmbMes.Name = "cmbMes"
        Me.cmbMes.Size = New System.Drawing.Size(152, 22)
        Me.cmbMes.TabIndex = 15
        Me.cmbMes.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnCancelar)
        Me.Panel2.Controls.Add(Me.btnDetalle)
        Me.Panel2.Controls.Add(Me.btnArchivo)
        Me.Panel2.Controls.Add(Me.btnReporte)
        Me.Panel2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel2.Location = New System.Drawing.Point(8, 536)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(456, 48)
        Me.Panel2.TabIndex = 85
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(344, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(104, 32)
        Me.btnCancelar.TabIndex = 3
        Me.btnCancelar.Text = "       &Salir"
        '
        'btnDetalle
        '
        Me.btnDetalle.Image = CType(resources.GetObject("btnDetalle.Image"), System.Drawing.Image)
        Me.btnDetalle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDetalle.Location = New System.Drawing.Point(232, 8)
        Me.btnDetalle.Name = "btnDetalle"
        Me.btnDetalle.Size = New System.Drawing.Size(104, 32)
        Me.btnDetalle.TabIndex = 2
        Me.btnDetalle.Text = "       &Detalle"
        '
        'btnArchivo
        '
        Me.btnArchivo.Image = CType(resources.GetObject("btnArchivo.Image"), System.Drawing.Image)
        Me.btnArchivo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnArchivo.Location = New System.Drawing.Point(120, 7)
        Me.btnArchivo.Name = "btnArchivo"
        Me.btnArchivo.Size = New System.Drawing.Size(104, 32)
        Me.btnArchivo.TabIndex = 1
        Me.btnArchivo.Text = "       &Genera"
        '
        'btnReporte
        '
        Me.btnReporte.Image = CType(resources.GetObject("btnReporte.Image"), System.Drawing.Image)
        Me.btnReporte.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReporte.Location = New System.Drawing.Point(8, 8)
        Me.btnReporte.Name = "btnReporte"
        Me.btnReporte.Size = New System.Drawing.Size(104, 32)
        Me.btnReporte.TabIndex = 0
        Me.btnReporte.Text = "       &Reporte"
        '
        'pnlProceso
        '
        Me.pnlProceso.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlProceso.Controls.Add(Me.Label11)
        Me.pnlProceso.Controls.Add(Me.Label8)
        Me.pnlProceso.Controls.Add(Me.Label7)
        Me.pnlProceso.Controls.Add(Me.pbBar)
        Me.pnlProceso.Controls.Add(Me.lblProceso)
        Me.pnlProceso.Controls.Add(Me.Label5)
        Me.pnlProceso.Location = New System.Drawing.Point(8, 48)
        Me.pnlProceso.Name = "pnlProceso"
        Me.pnlProceso.Size = New System.Drawing.Size(456, 384)
        Me.pnlProceso.TabIndex = 86
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(223, 112)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(28, 14)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "50%"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(393, 112)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(34, 14)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "100%"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(32, 112)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(22, 14)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "0%"
        '
        'pbBar
        '
        Me.pbBar.Location = New System.Drawing.Point(40, 136)
        Me.pbBar.Name = "pbBar"
        Me.pbBar.Size = New System.Drawing.Size(368, 24)
        Me.pbBar.TabIndex = 2
        '
        'lblProceso
        '
        Me.lblProceso.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblProceso.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProceso.Location = New System.Drawing.Point(128, 54)
        Me.lblProceso.Name = "lblProceso"
        Me.lblProceso.Size = New System.Drawing.Size(256, 24)
        Me.lblProceso.TabIndex = 1
        Me.lblProceso.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(40, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 14)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Procesando :"
        '
        'NI900010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(472, 614)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlProceso)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NI900010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NI900010"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PnlSindicalizados.ResumeLayout(False)
        Me.PnlSindicalizados.PerformLayout()
        Me.pnlNomina.ResumeLayout(False)
        Me.pnlNomina.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.pnlFiniquito.ResumeLayout(False)
        Me.pnlFiniquito.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.pnlProceso.ResumeLayout(False)
        Me.pnlProceso.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
