Namespace ESPIRIT.REPNOM
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR9W0011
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents btnReporte As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents rbPeriodoActual As System.Windows.Forms.RadioButton
    Friend WithEvents rbMensual As System.Windows.Forms.RadioButton
    Friend WithEvents rbBimestral As System.Windows.Forms.RadioButton
    Friend WithEvents rbAnual As System.Windows.Forms.RadioButton
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstConceptos As System.Windows.Forms.CheckedListBox
    Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMes As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblBimestre As System.Windows.Forms.Label
    Friend WithEvents cmbBimestre As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents tsAcumulados As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents rbConceptos As System.Windows.Forms.RadioButton
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents rbMesBimAnio As System.Windows.Forms.RadioButton
    Friend WithEvents pnlMesBimAnio As System.Windows.Forms.Panel
    Friend WithEvents lstMesBimAnio As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccionar2 As System.Windows.Forms.Button
    Friend WithEvents btnSeleccionar1 As System.Windows.Forms.Button
    Friend WithEvents rbFiniquitos As System.Windows.Forms.RadioButton
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoConcepto As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents btnSeleccionar3 As System.Windows.Forms.Button
    Friend WithEvents chkLSucursal As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbEstadoFin As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEjercicio As System.Windows.Forms.ComboBox
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoAcum As System.Windows.Forms.ComboBox
    Friend WithEvents chkIncluirCeros As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoFiniquito As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents ChkTotalesCeros As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR9W0011))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnReporte = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.cmbTipoFiniquito = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cmbEjercicio = New System.Windows.Forms.ComboBox()
        Me.cmbEstadoFin = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkLSucursal = New System.Windows.Forms.CheckedListBox()
        Me.btnSeleccionar3 = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.cmbTipoConcepto = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pnlMesBimAnio = New System.Windows.Forms.Panel()
        Me.cmbTipoAcum = New System.Windows.Forms.ComboBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.btnSeleccionar1 = New System.Windows.Forms.Button()
        Me.lstMesBimAnio = New System.Windows.Forms.CheckedListBox()
        Me.rbFiniquitos = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblBimestre = New System.Windows.Forms.Label()
        Me.cmbBimestre = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbMes = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSeleccionar2 = New System.Windows.Forms.Button()
        Me.lstConceptos = New System.Windows.Forms.CheckedListBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.rbAnual = New System.Windows.Forms.RadioButton()
        Me.rbBimestral = New System.Windows.Forms.RadioButton()
        Me.rbMensual = New System.Windows.Forms.RadioButton()
        Me.rbPeriodoActual = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbPeriodos = New System.Windows.Forms.ComboBox()
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.tsAcumulados = New System.Windows.Forms.DataGridTableStyle()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.ChkTotalesCeros = New System.Windows.Forms.CheckBox()
        Me.chkIncluirCeros = New System.Windows.Forms.CheckBox()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.cmbNomina = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.rbMesBimAnio = New System.Windows.Forms.RadioButton()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.rbConceptos = New System.Windows.Forms.RadioButton()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Panel1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.pnlMesBimAnio.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(928, 32)
        Me.Panel1.TabIndex = 34
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(926, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "NOMIEXCELL"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 588)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(942, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 35
        Me.staBar.Text = "staBar"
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
        Me.sbpMensaje.Width = 823
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnReporte)
        Me.Panel2.Controls.Add(Me.btnCerrar)
        Me.Panel2.Controls.Add(Me.btnExportar)
        Me.Panel2.Location = New System.Drawing.Point(592, 536)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(344, 48)
        Me.Panel2.TabIndex = 15
        '
        'btnReporte
        '
        Me.btnReporte.Image = CType(resources.GetObject("btnReporte.Image"), System.Drawing.Image)
        Me.btnReporte.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReporte.Location = New System.Drawing.Point(8, 6)
        Me.btnReporte.Name = "btnReporte"
        Me.btnReporte.Size = New System.Drawing.Size(104, 34)
        Me.btnReporte.TabIndex = 16
        Me.btnReporte.Text = "        Consultar"
        '
        'btnCerrar
        '
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(232, 6)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(104, 34)
        Me.btnCerrar.TabIndex = 18
        Me.btnCerrar.Text = "      &Cerrar"
        '
        'btnExportar
        '
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(120, 6)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(104, 34)
        Me.btnExportar.TabIndex = 17
        Me.btnExportar.Text = "       &Exportar"
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.cmbTipoFiniquito)
        Me.Panel3.Controls.Add(Me.Label16)
        Me.Panel3.Controls.Add(Me.cmbEjercicio)
        Me.Panel3.Controls.Add(Me.cmbEstadoFin)
        Me.Panel3.Controls.Add(Me.Label9)
        Me.Panel3.Controls.Add(Me.chkLSucursal)
        Me.Panel3.Controls.Add(Me.btnSeleccionar3)
        Me.Panel3.Controls.Add(Me.Label13)
        Me.Panel3.Controls.Add(Me.Panel7)
        Me.Panel3.Controls.Add(Me.cmbTipoConcepto)
        Me.Panel3.Controls.Add(Me.Label10)
        Me.Panel3.Controls.Add(Me.pnlMesBimAnio)
        Me.Panel3.Controls.Add(Me.rbFiniquitos)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Controls.Add(Me.Panel5)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.lblBimestre)
        Me.Panel3.Controls.Add(Me.cmbBimestre)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.cmbMes)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.btnSeleccionar2)
        Me.Panel3.Controls.Add(Me.lstConceptos)
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Controls.Add(Me.rbAnual)
        Me.Panel3.Controls.Add(Me.rbBimestral)
        Me.Panel3.Controls.Add(Me.rbMensual)
        Me.Panel3.Controls.Add(Me.rbPeriodoActual)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.cmbPeriodos)
        Me.Panel3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel3.Location = New System.Drawing.Point(8, 128)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(928, 194)
        Me.Panel3.TabIndex = 1
        '
        'cmbTipoFiniquito
        '
        Me.cmbTipoFiniquito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoFiniquito.Location = New System.Drawing.Point(520, 123)
        Me.cmbTipoFiniquito.Name = "cmbTipoFiniquito"
        Me.cmbTipoFiniquito.Size = New System.Drawing.Size(121, 22)
        Me.cmbTipoFiniquito.TabIndex = 130
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(417, 125)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(88, 16)
        Me.Label16.TabIndex = 129
        Me.Label16.Text = "Tipo Finiquito :"
        '
        'cmbEjercicio
        '
        Me.cmbEjercicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEjercicio.Location = New System.Drawing.Point(464, 160)
        Me.cmbEjercicio.Name = "cmbEjercicio"
        Me.cmbEjercicio.Size = New System.Drawing.Size(80, 22)
        Me.cmbEjercicio.TabIndex = 128
        '
        'cmbEstadoFin
        '
        Me.cmbEstadoFin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstadoFin.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEstadoFin.Items.AddRange(New Object() {"Cerrados", "Activos"})
        Me.cmbEstadoFin.Location = New System.Drawing.Point(521, 96)
        Me.cmbEstadoFin.Name = "cmbEstadoFin"
        Me.cmbEstadoFin.Size = New System.Drawing.Size(87, 22)
        Me.cmbEstadoFin.TabIndex = 127
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(417, 99)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(101, 16)
        Me.Label9.TabIndex = 126
        Me.Label9.Text = "Estado Finiquito :"
        '
        'chkLSucursal
        '
        Me.chkLSucursal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLSucursal.Location = New System.Drawing.Point(8, 30)
        Me.chkLSucursal.Name = "chkLSucursal"
        Me.chkLSucursal.Size = New System.Drawing.Size(232, 124)
        Me.chkLSucursal.TabIndex = 125
        '
        'btnSeleccionar3
        '
        Me.btnSeleccionar3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccionar3.Location = New System.Drawing.Point(48, 166)
        Me.btnSeleccionar3.Name = "btnSeleccionar3"
        Me.btnSeleccionar3.Size = New System.Drawing.Size(152, 23)
        Me.btnSeleccionar3.TabIndex = 124
        Me.btnSeleccionar3.Text = "Seleccionar Todo"
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(16, 6)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(224, 16)
        Me.Label13.TabIndex = 123
        Me.Label13.Text = "Sucursales"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel7
        '
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel7.Location = New System.Drawing.Point(248, 1)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(4, 190)
        Me.Panel7.TabIndex = 122
        '
        'cmbTipoConcepto
        '
        Me.cmbTipoConcepto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoConcepto.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoConcepto.Items.AddRange(New Object() {"1. Todos", "2. Percepciones", "3. Deducciones", "4. Conceptos", "5. Variabilidad", "6. Ordinario", "7. IETU", "8. Declaracion Anual", "9. Gastos Ausentismos", "A. 2%SN", "B. Provisiones IMSS", "C. Manifiesto", "D. Comparativo Pagado"})
        Me.cmbTipoConcepto.Location = New System.Drawing.Point(712, 26)
        Me.cmbTipoConcepto.Name = "cmbTipoConcepto"
        Me.cmbTipoConcepto.Size = New System.Drawing.Size(176, 22)
        Me.cmbTipoConcepto.TabIndex = 121
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(666, 29)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(36, 16)
        Me.Label10.TabIndex = 120
        Me.Label10.Text = "Tipo:"
        '
        'pnlMesBimAnio
        '
        Me.pnlMesBimAnio.Controls.Add(Me.cmbTipoAcum)
        Me.pnlMesBimAnio.Controls.Add(Me.Label15)
        Me.pnlMesBimAnio.Controls.Add(Me.btnSeleccionar1)
        Me.pnlMesBimAnio.Controls.Add(Me.lstMesBimAnio)
        Me.pnlMesBimAnio.Location = New System.Drawing.Point(416, 4)
        Me.pnlMesBimAnio.Name = "pnlMesBimAnio"
        Me.pnlMesBimAnio.Size = New System.Drawing.Size(232, 148)
        Me.pnlMesBimAnio.TabIndex = 119
        '
        'cmbTipoAcum
        '
        Me.cmbTipoAcum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoAcum.Items.AddRange(New Object() {"Nomina", "Contable"})
        Me.cmbTipoAcum.Location = New System.Drawing.Point(104, 125)
        Me.cmbTipoAcum.Name = "cmbTipoAcum"
        Me.cmbTipoAcum.Size = New System.Drawing.Size(121, 22)
        Me.cmbTipoAcum.TabIndex = 15
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(8, 128)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(90, 16)
        Me.Label15.TabIndex = 14
        Me.Label15.Text = "Acumulado de :"
        '
        'btnSeleccionar1
        '
        Me.btnSeleccionar1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccionar1.Location = New System.Drawing.Point(8, 96)
        Me.btnSeleccionar1.Name = "btnSeleccionar1"
        Me.btnSeleccionar1.Size = New System.Drawing.Size(216, 24)
        Me.btnSeleccionar1.TabIndex = 13
        Me.btnSeleccionar1.Text = "Seleccionar Todo"
        '
        'lstMesBimAnio
        '
        Me.lstMesBimAnio.CheckOnClick = True
        Me.lstMesBimAnio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMesBimAnio.Location = New System.Drawing.Point(8, 8)
        Me.lstMesBimAnio.Name = "lstMesBimAnio"
        Me.lstMesBimAnio.Size = New System.Drawing.Size(216, 79)
        Me.lstMesBimAnio.TabIndex = 12
        '
        'rbFiniquitos
        '
        Me.rbFiniquitos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbFiniquitos.Location = New System.Drawing.Point(256, 160)
        Me.rbFiniquitos.Name = "rbFiniquitos"
        Me.rbFiniquitos.Size = New System.Drawing.Size(88, 16)
        Me.rbFiniquitos.TabIndex = 7
        Me.rbFiniquitos.Text = "Finiquitos"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(424, 4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(201, 14)
        Me.Label7.TabIndex = 118
        Me.Label7.Text = "Seleccione el Datos de la Consulta :"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Controls.Add(Me.Panel8)
        Me.Panel5.Location = New System.Drawing.Point(656, 1)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(4, 190)
        Me.Panel5.TabIndex = 117
        '
        'Panel8
        '
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel8.Location = New System.Drawing.Point(-2, -2)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(4, 183)
        Me.Panel8.TabIndex = 118
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(425, 163)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(35, 14)
        Me.Label6.TabIndex = 116
        Me.Label6.Text = "Año :"
        '
        'lblBimestre
        '
        Me.lblBimestre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBimestre.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBimestre.Location = New System.Drawing.Point(529, 66)
        Me.lblBimestre.Name = "lblBimestre"
        Me.lblBimestre.Size = New System.Drawing.Size(120, 17)
        Me.lblBimestre.TabIndex = 114
        Me.lblBimestre.Text = "lblBimestre"
        '
        'cmbBimestre
        '
        Me.cmbBimestre.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBimestre.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBimestre.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6"})
        Me.cmbBimestre.Location = New System.Drawing.Point(480, 64)
        Me.cmbBimestre.Name = "cmbBimestre"
        Me.cmbBimestre.Size = New System.Drawing.Size(49, 22)
        Me.cmbBimestre.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(416, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 14)
        Me.Label5.TabIndex = 113
        Me.Label5.Text = "Bimestre :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(416, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 14)
        Me.Label3.TabIndex = 111
        Me.Label3.Text = "Mes :"
        '
        'cmbMes
        '
        Me.cmbMes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMes.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMes.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.cmbMes.Location = New System.Drawing.Point(480, 26)
        Me.cmbMes.Name = "cmbMes"
        Me.cmbMes.Size = New System.Drawing.Size(96, 22)
        Me.cmbMes.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(712, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(156, 14)
        Me.Label2.TabIndex = 106
        Me.Label2.Text = "Seleccione los Conceptos :"
        '
        'btnSeleccionar2
        '
        Me.btnSeleccionar2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccionar2.Location = New System.Drawing.Point(664, 160)
        Me.btnSeleccionar2.Name = "btnSeleccionar2"
        Me.btnSeleccionar2.Size = New System.Drawing.Size(256, 24)
        Me.btnSeleccionar2.TabIndex = 13
        Me.btnSeleccionar2.Text = "Seleccionar Todo"
        '
        'lstConceptos
        '
        Me.lstConceptos.CheckOnClick = True
        Me.lstConceptos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstConceptos.Location = New System.Drawing.Point(664, 56)
        Me.lstConceptos.Name = "lstConceptos"
        Me.lstConceptos.Size = New System.Drawing.Size(256, 94)
        Me.lstConceptos.TabIndex = 12
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(408, 1)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(4, 190)
        Me.Panel4.TabIndex = 103
        '
        'rbAnual
        '
        Me.rbAnual.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAnual.Location = New System.Drawing.Point(256, 128)
        Me.rbAnual.Name = "rbAnual"
        Me.rbAnual.Size = New System.Drawing.Size(80, 14)
        Me.rbAnual.TabIndex = 6
        Me.rbAnual.Text = "Anual"
        '
        'rbBimestral
        '
        Me.rbBimestral.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbBimestral.Location = New System.Drawing.Point(256, 96)
        Me.rbBimestral.Name = "rbBimestral"
        Me.rbBimestral.Size = New System.Drawing.Size(80, 15)
        Me.rbBimestral.TabIndex = 5
        Me.rbBimestral.Text = "Bimestral"
        '
        'rbMensual
        '
        Me.rbMensual.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbMensual.Location = New System.Drawing.Point(256, 64)
        Me.rbMensual.Name = "rbMensual"
        Me.rbMensual.Size = New System.Drawing.Size(72, 15)
        Me.rbMensual.TabIndex = 4
        Me.rbMensual.Text = "Mensual"
        '
        'rbPeriodoActual
        '
        Me.rbPeriodoActual.Checked = True
        Me.rbPeriodoActual.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbPeriodoActual.Location = New System.Drawing.Point(256, 30)
        Me.rbPeriodoActual.Name = "rbPeriodoActual"
        Me.rbPeriodoActual.Size = New System.Drawing.Size(68, 16)
        Me.rbPeriodoActual.TabIndex = 2
        Me.rbPeriodoActual.TabStop = True
        Me.rbPeriodoActual.Text = "Periodo"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(272, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(106, 14)
        Me.Label4.TabIndex = 97
        Me.Label4.Text = "Tipo de Consulta :"
        '
        'cmbPeriodos
        '
        Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodos.Location = New System.Drawing.Point(324, 26)
        Me.cmbPeriodos.Name = "cmbPeriodos"
        Me.cmbPeriodos.Size = New System.Drawing.Size(80, 22)
        Me.cmbPeriodos.TabIndex = 8
        '
        'dgDatos
        '
        Me.dgDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 328)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(928, 200)
        Me.dgDatos.TabIndex = 14
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsAcumulados})
        '
        'tsAcumulados
        '
        Me.tsAcumulados.DataGrid = Me.dgDatos
        Me.tsAcumulados.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.ChkTotalesCeros)
        Me.Panel6.Controls.Add(Me.chkIncluirCeros)
        Me.Panel6.Controls.Add(Me.cmbEmpresa)
        Me.Panel6.Controls.Add(Me.Label11)
        Me.Panel6.Controls.Add(Me.Panel9)
        Me.Panel6.Controls.Add(Me.cmbNomina)
        Me.Panel6.Controls.Add(Me.Label12)
        Me.Panel6.Controls.Add(Me.rbMesBimAnio)
        Me.Panel6.Controls.Add(Me.Label8)
        Me.Panel6.Controls.Add(Me.rbConceptos)
        Me.Panel6.Location = New System.Drawing.Point(8, 48)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(928, 72)
        Me.Panel6.TabIndex = 36
        '
        'ChkTotalesCeros
        '
        Me.ChkTotalesCeros.AutoSize = True
        Me.ChkTotalesCeros.Location = New System.Drawing.Point(462, 51)
        Me.ChkTotalesCeros.Name = "ChkTotalesCeros"
        Me.ChkTotalesCeros.Size = New System.Drawing.Size(157, 18)
        Me.ChkTotalesCeros.TabIndex = 127
        Me.ChkTotalesCeros.Text = "Incluir Totales en Ceros"
        Me.ChkTotalesCeros.UseVisualStyleBackColor = True
        '
        'chkIncluirCeros
        '
        Me.chkIncluirCeros.Location = New System.Drawing.Point(462, 34)
        Me.chkIncluirCeros.Name = "chkIncluirCeros"
        Me.chkIncluirCeros.Size = New System.Drawing.Size(175, 16)
        Me.chkIncluirCeros.TabIndex = 126
        Me.chkIncluirCeros.Text = "Incluir Columnas en Ceros"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(80, 8)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(556, 22)
        Me.cmbEmpresa.TabIndex = 125
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(11, 10)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(65, 16)
        Me.Label11.TabIndex = 124
        Me.Label11.Text = "Empresa"
        '
        'Panel9
        '
        Me.Panel9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel9.Controls.Add(Me.Panel10)
        Me.Panel9.Location = New System.Drawing.Point(643, 1)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(4, 68)
        Me.Panel9.TabIndex = 123
        '
        'Panel10
        '
        Me.Panel10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel10.Location = New System.Drawing.Point(-2, -2)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(4, 183)
        Me.Panel10.TabIndex = 118
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNomina.Location = New System.Drawing.Point(106, 39)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(222, 22)
        Me.cmbNomina.TabIndex = 122
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(9, 42)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(95, 16)
        Me.Label12.TabIndex = 121
        Me.Label12.Text = "Tipo de Nomina"
        '
        'rbMesBimAnio
        '
        Me.rbMesBimAnio.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbMesBimAnio.Location = New System.Drawing.Point(656, 45)
        Me.rbMesBimAnio.Name = "rbMesBimAnio"
        Me.rbMesBimAnio.Size = New System.Drawing.Size(266, 19)
        Me.rbMesBimAnio.TabIndex = 120
        Me.rbMesBimAnio.Text = "Resumen por Periodo, Mes, Bimestre, Año"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(736, 4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(95, 14)
        Me.Label8.TabIndex = 119
        Me.Label8.Text = "Tipo de Reporte"
        '
        'rbConceptos
        '
        Me.rbConceptos.Checked = True
        Me.rbConceptos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbConceptos.Location = New System.Drawing.Point(656, 21)
        Me.rbConceptos.Name = "rbConceptos"
        Me.rbConceptos.Size = New System.Drawing.Size(184, 19)
        Me.rbConceptos.TabIndex = 3
        Me.rbConceptos.TabStop = True
        Me.rbConceptos.Text = "Reporte por Conceptos"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(14, 535)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(138, 16)
        Me.Label14.TabIndex = 37
        Me.Label14.Text = "Registros: 0"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(191, 546)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(300, 15)
        Me.Label17.TabIndex = 38
        Me.Label17.Text = "Label17"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(184, 568)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(312, 14)
        Me.ProgressBar1.TabIndex = 39
        '
        'NR9W0011
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(942, 612)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.dgDatos)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR9W0011"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR9W0011"
        Me.Panel1.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.pnlMesBimAnio.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel9.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
