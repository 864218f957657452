Namespace ESPIRIT.REPNOM
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR87A013
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR87A013))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnFirma = New System.Windows.Forms.Button()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbTipoPago = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbPeriodos = New System.Windows.Forms.ComboBox()
        Me.cmbNomina = New System.Windows.Forms.ComboBox()
        Me.cmbPersonal = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmbNominaCancelada = New System.Windows.Forms.ComboBox()
        Me.chkEmpresa = New System.Windows.Forms.CheckedListBox()
        Me.btnSeleccion1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkSucursales = New System.Windows.Forms.CheckedListBox()
        Me.btnSeleccion2 = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkTipoTrabajador = New System.Windows.Forms.CheckedListBox()
        Me.btnSeleccion3 = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.chkAgrupado = New System.Windows.Forms.CheckedListBox()
        Me.btnSeleccion4 = New System.Windows.Forms.Button()
        Me.cmbAgrupar = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.btnQuitaTodos = New System.Windows.Forms.Button()
        Me.btnQuitaUno = New System.Windows.Forms.Button()
        Me.btnCargaUno = New System.Windows.Forms.Button()
        Me.btnCargaTodos = New System.Windows.Forms.Button()
        Me.dtgTrab2 = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle2 = New System.Windows.Forms.DataGridTableStyle()
        Me.dtgTrab1 = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.cmbTipoRecibo = New System.Windows.Forms.ComboBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.chkbSoloResumen = New System.Windows.Forms.CheckBox()
        Me.pnlFiniquitos = New System.Windows.Forms.Panel()
        Me.cmbFechaFin = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.dtpFechaFin = New System.Windows.Forms.DateTimePicker()
        Me.dtpFechaIni = New System.Windows.Forms.DateTimePicker()
        Me.cmbEstadoFin = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.chkMostrarFirma = New System.Windows.Forms.CheckBox()
        Me.cmbGrupo = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cmbEjercicio = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.cmbMostrarDatos = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        CType(Me.dtgTrab2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtgTrab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFiniquitos.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelar)
        Me.Panel3.Controls.Add(Me.btnAceptar)
        Me.Panel3.Location = New System.Drawing.Point(521, 520)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(206, 48)
        Me.Panel3.TabIndex = 5
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(105, 7)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = "      &Cancelar"
        Me.btnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(3, 7)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = "      &Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnFirma
        '
        Me.btnFirma.Image = CType(resources.GetObject("btnFirma.Image"), System.Drawing.Image)
        Me.btnFirma.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnFirma.Location = New System.Drawing.Point(224, 528)
        Me.btnFirma.Name = "btnFirma"
        Me.btnFirma.Size = New System.Drawing.Size(96, 32)
        Me.btnFirma.TabIndex = 149
        Me.btnFirma.Text = "Firmas"
        Me.btnFirma.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnFirma.UseVisualStyleBackColor = True
        Me.btnFirma.Visible = False
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 572)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(734, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 11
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
        Me.sbpMensaje.Width = 615
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Location = New System.Drawing.Point(8, 194)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(720, 320)
        Me.Panel2.TabIndex = 2
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(8, 174)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(109, 17)
        Me.Label7.TabIndex = 54
        Me.Label7.Text = "Nomina Cancelada"
        '
        'Panel6
        '
        Me.Panel6.BackgroundImage = CType(resources.GetObject("Panel6.BackgroundImage"), System.Drawing.Image)
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.Label3)
        Me.Panel6.Location = New System.Drawing.Point(8, 8)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(720, 32)
        Me.Panel6.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(718, 30)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "DETALLE DE NOMINA"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(24, 96)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(94, 16)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Tipo de Nomina"
        '
        'cmbTipoPago
        '
        Me.cmbTipoPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoPago.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoPago.Location = New System.Drawing.Point(400, 142)
        Me.cmbTipoPago.Name = "cmbTipoPago"
        Me.cmbTipoPago.Size = New System.Drawing.Size(121, 22)
        Me.cmbTipoPago.TabIndex = 85
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(61, 147)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 16)
        Me.Label6.TabIndex = 87
        Me.Label6.Text = "Periodo"
        '
        'cmbPeriodos
        '
        Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPeriodos.Items.AddRange(New Object() {"Actual", "Anterior"})
        Me.cmbPeriodos.Location = New System.Drawing.Point(120, 145)
        Me.cmbPeriodos.Name = "cmbPeriodos"
        Me.cmbPeriodos.Size = New System.Drawing.Size(121, 22)
        Me.cmbPeriodos.TabIndex = 89
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNomina.Location = New System.Drawing.Point(120, 92)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(160, 22)
        Me.cmbNomina.TabIndex = 90
        '
        'cmbPersonal
        '
        Me.cmbPersonal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPersonal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPersonal.Items.AddRange(New Object() {"Activo", "No Activo", "Ambos"})
        Me.cmbPersonal.Location = New System.Drawing.Point(400, 115)
        Me.cmbPersonal.Name = "cmbPersonal"
        Me.cmbPersonal.Size = New System.Drawing.Size(121, 22)
        Me.cmbPersonal.TabIndex = 112
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(338, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 16)
        Me.Label4.TabIndex = 113
        Me.Label4.Text = "Personal"
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(316, 144)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 17)
        Me.Label8.TabIndex = 115
        Me.Label8.Text = "Tipo de Pago"
        '
        'cmbNominaCancelada
        '
        Me.cmbNominaCancelada.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNominaCancelada.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNominaCancelada.Items.AddRange(New Object() {"NO", "SI", "Ambos"})
        Me.cmbNominaCancelada.Location = New System.Drawing.Point(120, 171)
        Me.cmbNominaCancelada.Name = "cmbNominaCancelada"
        Me.cmbNominaCancelada.Size = New System.Drawing.Size(76, 22)
        Me.cmbNominaCancelada.TabIndex = 116
        '
        'chkEmpresa
        '
        Me.chkEmpresa.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEmpresa.Location = New System.Drawing.Point(16, 230)
        Me.chkEmpresa.Name = "chkEmpresa"
        Me.chkEmpresa.Size = New System.Drawing.Size(192, 79)
        Me.chkEmpresa.TabIndex = 117
        '
        'btnSeleccion1
        '
        Me.btnSeleccion1.Enabled = False
        Me.btnSeleccion1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion1.Location = New System.Drawing.Point(16, 311)
        Me.btnSeleccion1.Name = "btnSeleccion1"
        Me.btnSeleccion1.Size = New System.Drawing.Size(190, 23)
        Me.btnSeleccion1.TabIndex = 118
        Me.btnSeleccion1.Text = "Deseleccionar Todos"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 214)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 16)
        Me.Label1.TabIndex = 119
        Me.Label1.Text = "Empresas"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(19, 350)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 13)
        Me.Label2.TabIndex = 121
        Me.Label2.Text = "Sucursales"
        '
        'chkSucursales
        '
        Me.chkSucursales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSucursales.Location = New System.Drawing.Point(16, 367)
        Me.chkSucursales.Name = "chkSucursales"
        Me.chkSucursales.Size = New System.Drawing.Size(192, 109)
        Me.chkSucursales.TabIndex = 122
        '
        'btnSeleccion2
        '
        Me.btnSeleccion2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion2.Location = New System.Drawing.Point(16, 480)
        Me.btnSeleccion2.Name = "btnSeleccion2"
        Me.btnSeleccion2.Size = New System.Drawing.Size(191, 23)
        Me.btnSeleccion2.TabIndex = 123
        Me.btnSeleccion2.Text = "Deseleccionar Todos"
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(230, 214)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 16)
        Me.Label9.TabIndex = 124
        Me.Label9.Text = "Tipo Trabajador"
        '
        'chkTipoTrabajador
        '
        Me.chkTipoTrabajador.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTipoTrabajador.Location = New System.Drawing.Point(224, 230)
        Me.chkTipoTrabajador.Name = "chkTipoTrabajador"
        Me.chkTipoTrabajador.Size = New System.Drawing.Size(192, 79)
        Me.chkTipoTrabajador.TabIndex = 125
        '
        'btnSeleccion3
        '
        Me.btnSeleccion3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion3.Location = New System.Drawing.Point(224, 311)
        Me.btnSeleccion3.Name = "btnSeleccion3"
        Me.btnSeleccion3.Size = New System.Drawing.Size(192, 23)
        Me.btnSeleccion3.TabIndex = 126
        Me.btnSeleccion3.Text = "Deseleccionar Todos"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(232, 347)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 16)
        Me.Label10.TabIndex = 127
        Me.Label10.Text = "Agrupar por"
        '
        'chkAgrupado
        '
        Me.chkAgrupado.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAgrupado.Location = New System.Drawing.Point(224, 367)
        Me.chkAgrupado.Name = "chkAgrupado"
        Me.chkAgrupado.Size = New System.Drawing.Size(192, 109)
        Me.chkAgrupado.TabIndex = 128
        '
        'btnSeleccion4
        '
        Me.btnSeleccion4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion4.Location = New System.Drawing.Point(224, 480)
        Me.btnSeleccion4.Name = "btnSeleccion4"
        Me.btnSeleccion4.Size = New System.Drawing.Size(192, 23)
        Me.btnSeleccion4.TabIndex = 129
        Me.btnSeleccion4.Text = "Deseleccionar Todos"
        '
        'cmbAgrupar
        '
        Me.cmbAgrupar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAgrupar.Items.AddRange(New Object() {"Departamento", "Centro Costo", "Divisiones", "Puesto", "Sucursal", "General", "Registro Patronal"})
        Me.cmbAgrupar.Location = New System.Drawing.Point(308, 343)
        Me.cmbAgrupar.Name = "cmbAgrupar"
        Me.cmbAgrupar.Size = New System.Drawing.Size(110, 22)
        Me.cmbAgrupar.TabIndex = 130
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(610, 488)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(108, 13)
        Me.Label11.TabIndex = 139
        Me.Label11.Text = "Empleados: 0"
        '
        'txtClave
        '
        Me.txtClave.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClave.Location = New System.Drawing.Point(516, 214)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(100, 20)
        Me.txtClave.TabIndex = 138
        '
        'btnQuitaTodos
        '
        Me.btnQuitaTodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQuitaTodos.Location = New System.Drawing.Point(560, 384)
        Me.btnQuitaTodos.Name = "btnQuitaTodos"
        Me.btnQuitaTodos.Size = New System.Drawing.Size(40, 23)
        Me.btnQuitaTodos.TabIndex = 137
        Me.btnQuitaTodos.Text = "<<"
        '
        'btnQuitaUno
        '
        Me.btnQuitaUno.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQuitaUno.Location = New System.Drawing.Point(560, 352)
        Me.btnQuitaUno.Name = "btnQuitaUno"
        Me.btnQuitaUno.Size = New System.Drawing.Size(40, 23)
        Me.btnQuitaUno.TabIndex = 136
        Me.btnQuitaUno.Text = "<"
        '
        'btnCargaUno
        '
        Me.btnCargaUno.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCargaUno.Location = New System.Drawing.Point(560, 328)
        Me.btnCargaUno.Name = "btnCargaUno"
        Me.btnCargaUno.Size = New System.Drawing.Size(40, 23)
        Me.btnCargaUno.TabIndex = 135
        Me.btnCargaUno.Text = ">"
        '
        'btnCargaTodos
        '
        Me.btnCargaTodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCargaTodos.Location = New System.Drawing.Point(560, 296)
        Me.btnCargaTodos.Name = "btnCargaTodos"
        Me.btnCargaTodos.Size = New System.Drawing.Size(40, 23)
        Me.btnCargaTodos.TabIndex = 134
        Me.btnCargaTodos.Text = ">>"
        '
        'dtgTrab2
        '
        Me.dtgTrab2.CaptionVisible = False
        Me.dtgTrab2.DataMember = ""
        Me.dtgTrab2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtgTrab2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dtgTrab2.Location = New System.Drawing.Point(608, 240)
        Me.dtgTrab2.Name = "dtgTrab2"
        Me.dtgTrab2.RowHeadersVisible = False
        Me.dtgTrab2.Size = New System.Drawing.Size(114, 247)
        Me.dtgTrab2.TabIndex = 133
        Me.dtgTrab2.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle2})
        '
        'DataGridTableStyle2
        '
        Me.DataGridTableStyle2.DataGrid = Me.dtgTrab2
        Me.DataGridTableStyle2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'dtgTrab1
        '
        Me.dtgTrab1.CaptionVisible = False
        Me.dtgTrab1.DataMember = ""
        Me.dtgTrab1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtgTrab1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dtgTrab1.Location = New System.Drawing.Point(440, 240)
        Me.dtgTrab1.Name = "dtgTrab1"
        Me.dtgTrab1.RowHeadersVisible = False
        Me.dtgTrab1.Size = New System.Drawing.Size(112, 263)
        Me.dtgTrab1.TabIndex = 132
        Me.dtgTrab1.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dtgTrab1
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(444, 215)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(62, 17)
        Me.Label12.TabIndex = 131
        Me.Label12.Text = "Empleado:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbTipoRecibo
        '
        Me.cmbTipoRecibo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoRecibo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoRecibo.ItemHeight = 14
        Me.cmbTipoRecibo.Items.AddRange(New Object() {"Todos", "Netos a Pagar", "En Cero", "Negativos"})
        Me.cmbTipoRecibo.Location = New System.Drawing.Point(592, 115)
        Me.cmbTipoRecibo.Name = "cmbTipoRecibo"
        Me.cmbTipoRecibo.Size = New System.Drawing.Size(128, 22)
        Me.cmbTipoRecibo.TabIndex = 141
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(531, 119)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(55, 17)
        Me.Label13.TabIndex = 140
        Me.Label13.Text = "Importes"
        '
        'chkbSoloResumen
        '
        Me.chkbSoloResumen.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkbSoloResumen.Location = New System.Drawing.Point(609, 147)
        Me.chkbSoloResumen.Name = "chkbSoloResumen"
        Me.chkbSoloResumen.Size = New System.Drawing.Size(120, 16)
        Me.chkbSoloResumen.TabIndex = 142
        Me.chkbSoloResumen.Text = "Solo Resumen"
        '
        'pnlFiniquitos
        '
        Me.pnlFiniquitos.Controls.Add(Me.cmbFechaFin)
        Me.pnlFiniquitos.Controls.Add(Me.Label19)
        Me.pnlFiniquitos.Controls.Add(Me.dtpFechaFin)
        Me.pnlFiniquitos.Controls.Add(Me.dtpFechaIni)
        Me.pnlFiniquitos.Controls.Add(Me.cmbEstadoFin)
        Me.pnlFiniquitos.Controls.Add(Me.Label16)
        Me.pnlFiniquitos.Controls.Add(Me.Label15)
        Me.pnlFiniquitos.Controls.Add(Me.Label14)
        Me.pnlFiniquitos.Location = New System.Drawing.Point(8, 115)
        Me.pnlFiniquitos.Name = "pnlFiniquitos"
        Me.pnlFiniquitos.Size = New System.Drawing.Size(263, 78)
        Me.pnlFiniquitos.TabIndex = 143
        '
        'cmbFechaFin
        '
        Me.cmbFechaFin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFechaFin.FormattingEnabled = True
        Me.cmbFechaFin.Items.AddRange(New Object() {"Baja", "Aplicacion"})
        Me.cmbFechaFin.Location = New System.Drawing.Point(112, 27)
        Me.cmbFechaFin.Name = "cmbFechaFin"
        Me.cmbFechaFin.Size = New System.Drawing.Size(112, 22)
        Me.cmbFechaFin.TabIndex = 149
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(12, 54)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(24, 14)
        Me.Label19.TabIndex = 149
        Me.Label19.Text = "Del"
        '
        'dtpFechaFin
        '
        Me.dtpFechaFin.CalendarFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaFin.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaFin.Location = New System.Drawing.Point(157, 51)
        Me.dtpFechaFin.Name = "dtpFechaFin"
        Me.dtpFechaFin.Size = New System.Drawing.Size(93, 20)
        Me.dtpFechaFin.TabIndex = 5
        '
        'dtpFechaIni
        '
        Me.dtpFechaIni.CalendarFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaIni.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaIni.Location = New System.Drawing.Point(39, 51)
        Me.dtpFechaIni.Name = "dtpFechaIni"
        Me.dtpFechaIni.Size = New System.Drawing.Size(93, 20)
        Me.dtpFechaIni.TabIndex = 4
        '
        'cmbEstadoFin
        '
        Me.cmbEstadoFin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstadoFin.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEstadoFin.Items.AddRange(New Object() {"Cerrados", "Activos"})
        Me.cmbEstadoFin.Location = New System.Drawing.Point(112, 4)
        Me.cmbEstadoFin.Name = "cmbEstadoFin"
        Me.cmbEstadoFin.Size = New System.Drawing.Size(112, 22)
        Me.cmbEstadoFin.TabIndex = 3
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(136, 54)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(18, 14)
        Me.Label16.TabIndex = 2
        Me.Label16.Text = "Al"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(12, 30)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(86, 16)
        Me.Label15.TabIndex = 1
        Me.Label15.Text = "Aplicar Fecha"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(12, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(90, 16)
        Me.Label14.TabIndex = 0
        Me.Label14.Text = "Estado"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(88, 67)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(632, 22)
        Me.cmbEmpresa.TabIndex = 144
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(14, 69)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(66, 16)
        Me.Label17.TabIndex = 145
        Me.Label17.Text = "Empresa"
        '
        'chkMostrarFirma
        '
        Me.chkMostrarFirma.Location = New System.Drawing.Point(609, 169)
        Me.chkMostrarFirma.Name = "chkMostrarFirma"
        Me.chkMostrarFirma.Size = New System.Drawing.Size(120, 18)
        Me.chkMostrarFirma.TabIndex = 146
        Me.chkMostrarFirma.Text = "Mostrar Firmas"
        Me.chkMostrarFirma.UseVisualStyleBackColor = True
        '
        'cmbGrupo
        '
        Me.cmbGrupo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGrupo.FormattingEnabled = True
        Me.cmbGrupo.Location = New System.Drawing.Point(88, 43)
        Me.cmbGrupo.Name = "cmbGrupo"
        Me.cmbGrupo.Size = New System.Drawing.Size(633, 22)
        Me.cmbGrupo.TabIndex = 147
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(13, 45)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(41, 14)
        Me.Label18.TabIndex = 148
        Me.Label18.Text = "Grupo"
        '
        'cmbEjercicio
        '
        Me.cmbEjercicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio.FormattingEnabled = True
        Me.cmbEjercicio.Location = New System.Drawing.Point(120, 118)
        Me.cmbEjercicio.Name = "cmbEjercicio"
        Me.cmbEjercicio.Size = New System.Drawing.Size(121, 22)
        Me.cmbEjercicio.TabIndex = 150
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(63, 122)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(53, 14)
        Me.Label20.TabIndex = 151
        Me.Label20.Text = "Ejercicio"
        '
        'cmbMostrarDatos
        '
        Me.cmbMostrarDatos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMostrarDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMostrarDatos.Items.AddRange(New Object() {"Empresa", "Sucursal"})
        Me.cmbMostrarDatos.Location = New System.Drawing.Point(400, 168)
        Me.cmbMostrarDatos.Name = "cmbMostrarDatos"
        Me.cmbMostrarDatos.Size = New System.Drawing.Size(121, 22)
        Me.cmbMostrarDatos.TabIndex = 153
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(274, 171)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(121, 16)
        Me.Label21.TabIndex = 152
        Me.Label21.Text = "Mostrar Encabezado"
        '
        'NR87A013
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(734, 596)
        Me.Controls.Add(Me.cmbMostrarDatos)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.cmbEjercicio)
        Me.Controls.Add(Me.btnFirma)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.cmbGrupo)
        Me.Controls.Add(Me.chkMostrarFirma)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.pnlFiniquitos)
        Me.Controls.Add(Me.chkbSoloResumen)
        Me.Controls.Add(Me.cmbTipoRecibo)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtClave)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.btnQuitaTodos)
        Me.Controls.Add(Me.btnQuitaUno)
        Me.Controls.Add(Me.btnCargaUno)
        Me.Controls.Add(Me.btnCargaTodos)
        Me.Controls.Add(Me.dtgTrab2)
        Me.Controls.Add(Me.dtgTrab1)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.cmbAgrupar)
        Me.Controls.Add(Me.btnSeleccion4)
        Me.Controls.Add(Me.chkAgrupado)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.btnSeleccion3)
        Me.Controls.Add(Me.chkTipoTrabajador)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.btnSeleccion2)
        Me.Controls.Add(Me.chkSucursales)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSeleccion1)
        Me.Controls.Add(Me.chkEmpresa)
        Me.Controls.Add(Me.cmbNominaCancelada)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbPersonal)
        Me.Controls.Add(Me.cmbNomina)
        Me.Controls.Add(Me.cmbPeriodos)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmbTipoPago)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Label7)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR87A013"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR87A013"
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        CType(Me.dtgTrab2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtgTrab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFiniquitos.ResumeLayout(False)
        Me.pnlFiniquitos.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoPago As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPersonal As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmbNominaCancelada As System.Windows.Forms.ComboBox
    Friend WithEvents chkEmpresa As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion2 As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chkTipoTrabajador As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion3 As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chkAgrupado As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion4 As System.Windows.Forms.Button
    Friend WithEvents cmbAgrupar As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents btnQuitaTodos As System.Windows.Forms.Button
    Friend WithEvents btnQuitaUno As System.Windows.Forms.Button
    Friend WithEvents btnCargaUno As System.Windows.Forms.Button
    Friend WithEvents btnCargaTodos As System.Windows.Forms.Button
    Friend WithEvents dtgTrab2 As System.Windows.Forms.DataGrid
    Friend WithEvents dtgTrab1 As System.Windows.Forms.DataGrid
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents cmbTipoRecibo As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents chkbSoloResumen As System.Windows.Forms.CheckBox
    Friend WithEvents pnlFiniquitos As System.Windows.Forms.Panel
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaIni As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFechaFin As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmbEstadoFin As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents chkMostrarFirma As System.Windows.Forms.CheckBox
    Friend WithEvents cmbGrupo As System.Windows.Forms.ComboBox
    Friend WithEvents btnFirma As System.Windows.Forms.Button
    Friend WithEvents cmbFechaFin As ComboBox
    Friend WithEvents Label19 As Label
    Friend WithEvents cmbEjercicio As ComboBox
    Friend WithEvents Label20 As Label
    Friend WithEvents cmbMostrarDatos As System.Windows.Forms.ComboBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
End Class
End Namespace
