<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR9W0012
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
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
    Friend WithEvents rbPeriodosAnteriores As System.Windows.Forms.RadioButton
    Friend WithEvents rbMensual As System.Windows.Forms.RadioButton
    Friend WithEvents rbBimestral As System.Windows.Forms.RadioButton
    Friend WithEvents rbAnual As System.Windows.Forms.RadioButton
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstConceptos As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMes As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblBimestre As System.Windows.Forms.Label
    Friend WithEvents cmbBimestre As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtAnio As System.Windows.Forms.TextBox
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

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NR9W0012))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnReporte = New System.Windows.Forms.Button
        Me.btnCerrar = New System.Windows.Forms.Button
        Me.btnExportar = New System.Windows.Forms.Button
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.pnlMesBimAnio = New System.Windows.Forms.Panel
        Me.btnSeleccionar1 = New System.Windows.Forms.Button
        Me.lstMesBimAnio = New System.Windows.Forms.CheckedListBox
        Me.rbFiniquitos = New System.Windows.Forms.RadioButton
        Me.Label7 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtAnio = New System.Windows.Forms.TextBox
        Me.lblBimestre = New System.Windows.Forms.Label
        Me.cmbBimestre = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbMes = New System.Windows.Forms.ComboBox
        Me.cmbPeriodos = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSeleccionar2 = New System.Windows.Forms.Button
        Me.lstConceptos = New System.Windows.Forms.CheckedListBox
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.rbAnual = New System.Windows.Forms.RadioButton
        Me.rbBimestral = New System.Windows.Forms.RadioButton
        Me.rbMensual = New System.Windows.Forms.RadioButton
        Me.rbPeriodosAnteriores = New System.Windows.Forms.RadioButton
        Me.rbPeriodoActual = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.dgDatos = New System.Windows.Forms.DataGrid
        Me.tsAcumulados = New System.Windows.Forms.DataGridTableStyle
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.rbMesBimAnio = New System.Windows.Forms.RadioButton
        Me.Label8 = New System.Windows.Forms.Label
        Me.rbConceptos = New System.Windows.Forms.RadioButton
        Me.Panel1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.pnlMesBimAnio.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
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
        Me.Panel1.Size = New System.Drawing.Size(792, 32)
        Me.Panel1.TabIndex = 34
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(790, 30)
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
        Me.staBar.Size = New System.Drawing.Size(806, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 35
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 687
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnReporte)
        Me.Panel2.Controls.Add(Me.btnCerrar)
        Me.Panel2.Controls.Add(Me.btnExportar)
        Me.Panel2.Location = New System.Drawing.Point(456, 536)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(344, 48)
        Me.Panel2.TabIndex = 15
        '
        'btnReporte
        '
        Me.btnReporte.Image = CType(resources.GetObject("btnReporte.Image"), System.Drawing.Image)
        Me.btnReporte.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReporte.Location = New System.Drawing.Point(8, 8)
        Me.btnReporte.Name = "btnReporte"
        Me.btnReporte.Size = New System.Drawing.Size(104, 32)
        Me.btnReporte.TabIndex = 16
        Me.btnReporte.Text = "        Reporte"
        '
        'btnCerrar
        '
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(232, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(104, 32)
        Me.btnCerrar.TabIndex = 18
        Me.btnCerrar.Text = "      &Cerrar"
        '
        'btnExportar
        '
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(120, 8)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(104, 32)
        Me.btnExportar.TabIndex = 17
        Me.btnExportar.Text = "       &Exportar"
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.pnlMesBimAnio)
        Me.Panel3.Controls.Add(Me.rbFiniquitos)
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Controls.Add(Me.Panel5)
        Me.Panel3.Controls.Add(Me.Label6)
        Me.Panel3.Controls.Add(Me.txtAnio)
        Me.Panel3.Controls.Add(Me.lblBimestre)
        Me.Panel3.Controls.Add(Me.cmbBimestre)
        Me.Panel3.Controls.Add(Me.Label5)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.cmbMes)
        Me.Panel3.Controls.Add(Me.cmbPeriodos)
        Me.Panel3.Controls.Add(Me.Label11)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.btnSeleccionar2)
        Me.Panel3.Controls.Add(Me.lstConceptos)
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Controls.Add(Me.rbAnual)
        Me.Panel3.Controls.Add(Me.rbBimestral)
        Me.Panel3.Controls.Add(Me.rbMensual)
        Me.Panel3.Controls.Add(Me.rbPeriodosAnteriores)
        Me.Panel3.Controls.Add(Me.rbPeriodoActual)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Location = New System.Drawing.Point(8, 120)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(792, 200)
        Me.Panel3.TabIndex = 1
        '
        'pnlMesBimAnio
        '
        Me.pnlMesBimAnio.Controls.Add(Me.btnSeleccionar1)
        Me.pnlMesBimAnio.Controls.Add(Me.lstMesBimAnio)
        Me.pnlMesBimAnio.Location = New System.Drawing.Point(208, 8)
        Me.pnlMesBimAnio.Name = "pnlMesBimAnio"
        Me.pnlMesBimAnio.Size = New System.Drawing.Size(288, 144)
        Me.pnlMesBimAnio.TabIndex = 119
        '
        'btnSeleccionar1
        '
        Me.btnSeleccionar1.Location = New System.Drawing.Point(16, 104)
        Me.btnSeleccionar1.Name = "btnSeleccionar1"
        Me.btnSeleccionar1.Size = New System.Drawing.Size(256, 24)
        Me.btnSeleccionar1.TabIndex = 13
        Me.btnSeleccionar1.Text = "Seleccionar Todo"
        '
        'lstMesBimAnio
        '
        Me.lstMesBimAnio.CheckOnClick = True
        Me.lstMesBimAnio.Location = New System.Drawing.Point(16, 16)
        Me.lstMesBimAnio.Name = "lstMesBimAnio"
        Me.lstMesBimAnio.Size = New System.Drawing.Size(256, 84)
        Me.lstMesBimAnio.TabIndex = 12
        '
        'rbFiniquitos
        '
        Me.rbFiniquitos.Location = New System.Drawing.Point(32, 160)
        Me.rbFiniquitos.Name = "rbFiniquitos"
        Me.rbFiniquitos.Size = New System.Drawing.Size(88, 24)
        Me.rbFiniquitos.TabIndex = 7
        Me.rbFiniquitos.Text = "Finiquitos"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(256, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(216, 17)
        Me.Label7.TabIndex = 118
        Me.Label7.Text = "Seleccione el Datos de la Consulta :"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(504, 8)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(4, 184)
        Me.Panel5.TabIndex = 117
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(216, 158)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(36, 17)
        Me.Label6.TabIndex = 116
        Me.Label6.Text = "Año :"
        '
        'txtAnio
        '
        Me.txtAnio.Location = New System.Drawing.Point(288, 152)
        Me.txtAnio.Name = "txtAnio"
        Me.txtAnio.Size = New System.Drawing.Size(72, 21)
        Me.txtAnio.TabIndex = 11
        Me.txtAnio.Text = ""
        '
        'lblBimestre
        '
        Me.lblBimestre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBimestre.Location = New System.Drawing.Point(344, 123)
        Me.lblBimestre.Name = "lblBimestre"
        Me.lblBimestre.Size = New System.Drawing.Size(144, 17)
        Me.lblBimestre.TabIndex = 114
        Me.lblBimestre.Text = "lblBimestre"
        '
        'cmbBimestre
        '
        Me.cmbBimestre.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBimestre.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6"})
        Me.cmbBimestre.Location = New System.Drawing.Point(288, 120)
        Me.cmbBimestre.Name = "cmbBimestre"
        Me.cmbBimestre.Size = New System.Drawing.Size(49, 23)
        Me.cmbBimestre.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(216, 126)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(65, 17)
        Me.Label5.TabIndex = 113
        Me.Label5.Text = "Bimestre :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(216, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 17)
        Me.Label3.TabIndex = 111
        Me.Label3.Text = "Mes :"
        '
        'cmbMes
        '
        Me.cmbMes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMes.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMes.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.cmbMes.Location = New System.Drawing.Point(288, 88)
        Me.cmbMes.Name = "cmbMes"
        Me.cmbMes.Size = New System.Drawing.Size(96, 23)
        Me.cmbMes.TabIndex = 9
        '
        'cmbPeriodos
        '
        Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodos.Location = New System.Drawing.Point(288, 56)
        Me.cmbPeriodos.Name = "cmbPeriodos"
        Me.cmbPeriodos.Size = New System.Drawing.Size(96, 23)
        Me.cmbPeriodos.TabIndex = 8
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(216, 62)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(58, 17)
        Me.Label11.TabIndex = 108
        Me.Label11.Text = "Período :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(568, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(165, 17)
        Me.Label2.TabIndex = 106
        Me.Label2.Text = "Seleccione los Conceptos :"
        '
        'btnSeleccionar2
        '
        Me.btnSeleccionar2.Location = New System.Drawing.Point(520, 160)
        Me.btnSeleccionar2.Name = "btnSeleccionar2"
        Me.btnSeleccionar2.Size = New System.Drawing.Size(256, 24)
        Me.btnSeleccionar2.TabIndex = 13
        Me.btnSeleccionar2.Text = "Seleccionar Todo"
        '
        'lstConceptos
        '
        Me.lstConceptos.CheckOnClick = True
        Me.lstConceptos.Location = New System.Drawing.Point(520, 40)
        Me.lstConceptos.Name = "lstConceptos"
        Me.lstConceptos.Size = New System.Drawing.Size(256, 116)
        Me.lstConceptos.TabIndex = 12
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(200, 8)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(4, 184)
        Me.Panel4.TabIndex = 103
        '
        'rbAnual
        '
        Me.rbAnual.Location = New System.Drawing.Point(32, 136)
        Me.rbAnual.Name = "rbAnual"
        Me.rbAnual.Size = New System.Drawing.Size(80, 24)
        Me.rbAnual.TabIndex = 6
        Me.rbAnual.Text = "Anual"
        '
        'rbBimestral
        '
        Me.rbBimestral.Location = New System.Drawing.Point(32, 112)
        Me.rbBimestral.Name = "rbBimestral"
        Me.rbBimestral.Size = New System.Drawing.Size(80, 24)
        Me.rbBimestral.TabIndex = 5
        Me.rbBimestral.Text = "Bimestral"
        '
        'rbMensual
        '
        Me.rbMensual.Location = New System.Drawing.Point(32, 88)
        Me.rbMensual.Name = "rbMensual"
        Me.rbMensual.Size = New System.Drawing.Size(72, 24)
        Me.rbMensual.TabIndex = 4
        Me.rbMensual.Text = "Mensual"
        '
        'rbPeriodosAnteriores
        '
        Me.rbPeriodosAnteriores.Location = New System.Drawing.Point(32, 64)
        Me.rbPeriodosAnteriores.Name = "rbPeriodosAnteriores"
        Me.rbPeriodosAnteriores.Size = New System.Drawing.Size(144, 24)
        Me.rbPeriodosAnteriores.TabIndex = 3
        Me.rbPeriodosAnteriores.Text = "Periodos Anteriores"
        '
        'rbPeriodoActual
        '
        Me.rbPeriodoActual.Checked = True
        Me.rbPeriodoActual.Location = New System.Drawing.Point(32, 40)
        Me.rbPeriodoActual.Name = "rbPeriodoActual"
        Me.rbPeriodoActual.Size = New System.Drawing.Size(112, 24)
        Me.rbPeriodoActual.TabIndex = 2
        Me.rbPeriodoActual.TabStop = True
        Me.rbPeriodoActual.Text = "Periodo Actual"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(194, 17)
        Me.Label4.TabIndex = 97
        Me.Label4.Text = "Seleccione el Tipo de Consulta :"
        '
        'dgDatos
        '
        Me.dgDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 328)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(792, 200)
        Me.dgDatos.TabIndex = 14
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsAcumulados})
        '
        'tsAcumulados
        '
        Me.tsAcumulados.DataGrid = Me.dgDatos
        Me.tsAcumulados.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsAcumulados.MappingName = ""
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.rbMesBimAnio)
        Me.Panel6.Controls.Add(Me.Label8)
        Me.Panel6.Controls.Add(Me.rbConceptos)
        Me.Panel6.Location = New System.Drawing.Point(8, 48)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(792, 64)
        Me.Panel6.TabIndex = 36
        '
        'rbMesBimAnio
        '
        Me.rbMesBimAnio.Location = New System.Drawing.Point(408, 32)
        Me.rbMesBimAnio.Name = "rbMesBimAnio"
        Me.rbMesBimAnio.Size = New System.Drawing.Size(216, 24)
        Me.rbMesBimAnio.TabIndex = 120
        Me.rbMesBimAnio.Text = "Reporte por Mes, Bimestre, Año"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(336, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(106, 17)
        Me.Label8.TabIndex = 119
        Me.Label8.Text = "Tipo de Reporte :"
        '
        'rbConceptos
        '
        Me.rbConceptos.Checked = True
        Me.rbConceptos.Location = New System.Drawing.Point(200, 32)
        Me.rbConceptos.Name = "rbConceptos"
        Me.rbConceptos.Size = New System.Drawing.Size(160, 24)
        Me.rbConceptos.TabIndex = 3
        Me.rbConceptos.TabStop = True
        Me.rbConceptos.Text = "Reporte por Conceptos"
        '
        'NR9W0012
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(806, 612)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.dgDatos)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR9W0012"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR9W0012"
        Me.Panel1.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.pnlMesBimAnio.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
