Namespace ESPIRIT.REPNOM
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR970010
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
    Friend WithEvents Panel3 As System.Windows.Forms.Panel

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR970010))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbNomina = New System.Windows.Forms.ComboBox()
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
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbEjercicio = New System.Windows.Forms.ComboBox()
        Me.cmbMeses = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkSoloDiferencias = New System.Windows.Forms.CheckBox()
        Me.chkSoloResumen = New System.Windows.Forms.CheckBox()
        Me.cmbOperacion = New System.Windows.Forms.ComboBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        CType(Me.dtgTrab2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtgTrab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelar)
        Me.Panel3.Controls.Add(Me.btnAceptar)
        Me.Panel3.Location = New System.Drawing.Point(512, 440)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(216, 48)
        Me.Panel3.TabIndex = 5
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(112, 7)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 7)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 7
        Me.btnAceptar.Text = "      &Aceptar"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 492)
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
        Me.Panel2.Location = New System.Drawing.Point(8, 112)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(720, 323)
        Me.Panel2.TabIndex = 2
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
        Me.Label3.Text = "ACUMULADOS POR TRABAJADOR"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(24, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 16)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Nomina"
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbNomina.Location = New System.Drawing.Point(88, 77)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(224, 22)
        Me.cmbNomina.TabIndex = 90
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(18, 129)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 13)
        Me.Label2.TabIndex = 121
        Me.Label2.Text = "Sucursales"
        '
        'chkSucursales
        '
        Me.chkSucursales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSucursales.Location = New System.Drawing.Point(16, 149)
        Me.chkSucursales.Name = "chkSucursales"
        Me.chkSucursales.Size = New System.Drawing.Size(192, 109)
        Me.chkSucursales.TabIndex = 122
        '
        'btnSeleccion2
        '
        Me.btnSeleccion2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion2.Location = New System.Drawing.Point(16, 263)
        Me.btnSeleccion2.Name = "btnSeleccion2"
        Me.btnSeleccion2.Size = New System.Drawing.Size(191, 23)
        Me.btnSeleccion2.TabIndex = 123
        Me.btnSeleccion2.Text = "Deseleccionar Todos"
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(24, 299)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 16)
        Me.Label9.TabIndex = 124
        Me.Label9.Text = "Tipo Trabajador"
        '
        'chkTipoTrabajador
        '
        Me.chkTipoTrabajador.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTipoTrabajador.Location = New System.Drawing.Point(16, 320)
        Me.chkTipoTrabajador.Name = "chkTipoTrabajador"
        Me.chkTipoTrabajador.Size = New System.Drawing.Size(192, 79)
        Me.chkTipoTrabajador.TabIndex = 125
        '
        'btnSeleccion3
        '
        Me.btnSeleccion3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion3.Location = New System.Drawing.Point(16, 402)
        Me.btnSeleccion3.Name = "btnSeleccion3"
        Me.btnSeleccion3.Size = New System.Drawing.Size(192, 23)
        Me.btnSeleccion3.TabIndex = 126
        Me.btnSeleccion3.Text = "Deseleccionar Todos"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(231, 124)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 16)
        Me.Label10.TabIndex = 127
        Me.Label10.Text = "Agrupar por"
        '
        'chkAgrupado
        '
        Me.chkAgrupado.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAgrupado.Location = New System.Drawing.Point(224, 149)
        Me.chkAgrupado.Name = "chkAgrupado"
        Me.chkAgrupado.Size = New System.Drawing.Size(192, 244)
        Me.chkAgrupado.TabIndex = 128
        '
        'btnSeleccion4
        '
        Me.btnSeleccion4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion4.Location = New System.Drawing.Point(224, 401)
        Me.btnSeleccion4.Name = "btnSeleccion4"
        Me.btnSeleccion4.Size = New System.Drawing.Size(192, 23)
        Me.btnSeleccion4.TabIndex = 129
        Me.btnSeleccion4.Text = "Deseleccionar Todos"
        '
        'cmbAgrupar
        '
        Me.cmbAgrupar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAgrupar.Items.AddRange(New Object() {"Departamento", "Centro Costo", "Puesto", "Sucursal", "General"})
        Me.cmbAgrupar.Location = New System.Drawing.Point(307, 120)
        Me.cmbAgrupar.Name = "cmbAgrupar"
        Me.cmbAgrupar.Size = New System.Drawing.Size(110, 22)
        Me.cmbAgrupar.TabIndex = 130
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(610, 415)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(108, 13)
        Me.Label11.TabIndex = 139
        Me.Label11.Text = "Empleados: 0"
        '
        'txtClave
        '
        Me.txtClave.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClave.Location = New System.Drawing.Point(520, 122)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(100, 20)
        Me.txtClave.TabIndex = 138
        '
        'btnQuitaTodos
        '
        Me.btnQuitaTodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQuitaTodos.Location = New System.Drawing.Point(560, 312)
        Me.btnQuitaTodos.Name = "btnQuitaTodos"
        Me.btnQuitaTodos.Size = New System.Drawing.Size(40, 23)
        Me.btnQuitaTodos.TabIndex = 137
        Me.btnQuitaTodos.Text = "<<"
        '
        'btnQuitaUno
        '
        Me.btnQuitaUno.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQuitaUno.Location = New System.Drawing.Point(560, 280)
        Me.btnQuitaUno.Name = "btnQuitaUno"
        Me.btnQuitaUno.Size = New System.Drawing.Size(40, 23)
        Me.btnQuitaUno.TabIndex = 136
        Me.btnQuitaUno.Text = "<"
        '
        'btnCargaUno
        '
        Me.btnCargaUno.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCargaUno.Location = New System.Drawing.Point(560, 256)
        Me.btnCargaUno.Name = "btnCargaUno"
        Me.btnCargaUno.Size = New System.Drawing.Size(40, 23)
        Me.btnCargaUno.TabIndex = 135
        Me.btnCargaUno.Text = ">"
        '
        'btnCargaTodos
        '
        Me.btnCargaTodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCargaTodos.Location = New System.Drawing.Point(560, 224)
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
        Me.dtgTrab2.Location = New System.Drawing.Point(608, 147)
        Me.dtgTrab2.Name = "dtgTrab2"
        Me.dtgTrab2.RowHeadersVisible = False
        Me.dtgTrab2.Size = New System.Drawing.Size(114, 261)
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
        Me.dtgTrab1.Location = New System.Drawing.Point(440, 147)
        Me.dtgTrab1.Name = "dtgTrab1"
        Me.dtgTrab1.RowHeadersVisible = False
        Me.dtgTrab1.Size = New System.Drawing.Size(112, 280)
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
        Me.Label12.Location = New System.Drawing.Point(448, 122)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(62, 17)
        Me.Label12.TabIndex = 131
        Me.Label12.Text = "Empleado:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(88, 46)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(632, 22)
        Me.cmbEmpresa.TabIndex = 144
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(14, 48)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(66, 16)
        Me.Label17.TabIndex = 145
        Me.Label17.Text = "Empresa"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(328, 83)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 16)
        Me.Label1.TabIndex = 146
        Me.Label1.Text = "Año"
        '
        'cmbEjercicio
        '
        Me.cmbEjercicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio.Location = New System.Drawing.Point(360, 78)
        Me.cmbEjercicio.Name = "cmbEjercicio"
        Me.cmbEjercicio.Size = New System.Drawing.Size(80, 22)
        Me.cmbEjercicio.TabIndex = 147
        '
        'cmbMeses
        '
        Me.cmbMeses.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMeses.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre", "Bimestre_1 (Ene-Feb)", "Bimestre_2 (Mar-Abr)", "Bimestre_3 (May-Jun)", "Bimestre_4 (Jul-Ago)", "Bimestre_5 (Sep-Oct)", "Bimestre_6 (Nov-Dic)", "Anual"})
        Me.cmbMeses.Location = New System.Drawing.Point(132, 458)
        Me.cmbMeses.Name = "cmbMeses"
        Me.cmbMeses.Size = New System.Drawing.Size(160, 22)
        Me.cmbMeses.TabIndex = 148
        Me.cmbMeses.Visible = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(60, 461)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 16)
        Me.Label4.TabIndex = 149
        Me.Label4.Text = "Acumulado"
        Me.Label4.Visible = False
        '
        'chkSoloDiferencias
        '
        Me.chkSoloDiferencias.AutoSize = True
        Me.chkSoloDiferencias.Location = New System.Drawing.Point(455, 72)
        Me.chkSoloDiferencias.Name = "chkSoloDiferencias"
        Me.chkSoloDiferencias.Size = New System.Drawing.Size(115, 18)
        Me.chkSoloDiferencias.TabIndex = 150
        Me.chkSoloDiferencias.Text = "Solo Diferencias"
        Me.chkSoloDiferencias.UseVisualStyleBackColor = True
        '
        'chkSoloResumen
        '
        Me.chkSoloResumen.AutoSize = True
        Me.chkSoloResumen.Location = New System.Drawing.Point(455, 90)
        Me.chkSoloResumen.Name = "chkSoloResumen"
        Me.chkSoloResumen.Size = New System.Drawing.Size(106, 18)
        Me.chkSoloResumen.TabIndex = 151
        Me.chkSoloResumen.Text = "Solo Resumen"
        Me.chkSoloResumen.UseVisualStyleBackColor = True
        '
        'cmbOperacion
        '
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.FormattingEnabled = True
        Me.cmbOperacion.Items.AddRange(New Object() {"Norberia", "Normal"})
        Me.cmbOperacion.Location = New System.Drawing.Point(646, 80)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.Size = New System.Drawing.Size(82, 22)
        Me.cmbOperacion.TabIndex = 157
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(577, 84)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(63, 14)
        Me.Label39.TabIndex = 156
        Me.Label39.Text = "Operacion"
        '
        'NR970010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(734, 516)
        Me.Controls.Add(Me.cmbOperacion)
        Me.Controls.Add(Me.Label39)
        Me.Controls.Add(Me.chkSoloResumen)
        Me.Controls.Add(Me.chkSoloDiferencias)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbMeses)
        Me.Controls.Add(Me.cmbEjercicio)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.cmbEmpresa)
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
        Me.Controls.Add(Me.cmbNomina)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR970010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR970010"
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        CType(Me.dtgTrab2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtgTrab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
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
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbEjercicio As System.Windows.Forms.ComboBox
    Friend WithEvents cmbMeses As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkSoloDiferencias As CheckBox
    Friend WithEvents chkSoloResumen As CheckBox
    Friend WithEvents cmbOperacion As ComboBox
    Friend WithEvents Label39 As Label
End Class
End Namespace
