Namespace ESPIRIT.CAPTURAS
Partial Class NC550010
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC550010))
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnBack = New System.Windows.Forms.Button
        Me.btnSelect = New System.Windows.Forms.Button
        Me.dgTrabajadores2 = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle2 = New System.Windows.Forms.DataGridTableStyle
        Me.dgTrabajadores1 = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbTipoDocumento = New System.Windows.Forms.ComboBox
        Me.txtTrabajador = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tpGenerales = New System.Windows.Forms.TabPage
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.cmbCategoria = New System.Windows.Forms.ComboBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.btnQuitaTodos = New System.Windows.Forms.Button
        Me.btnCargaTodos = New System.Windows.Forms.Button
        Me.Label14 = New System.Windows.Forms.Label
        Me.cmbPersonal = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.btnSeleccion4 = New System.Windows.Forms.Button
        Me.btnSeleccion2 = New System.Windows.Forms.Button
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.chkAgrupado = New System.Windows.Forms.CheckedListBox
        Me.chkSucursales = New System.Windows.Forms.CheckedListBox
        Me.tpDatOpcionales = New System.Windows.Forms.TabPage
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.chkForzarFecha = New System.Windows.Forms.CheckBox
        Me.dtpBaja = New System.Windows.Forms.DateTimePicker
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtDiasDescanso = New System.Windows.Forms.TextBox
        Me.txtDiasComida = New System.Windows.Forms.TextBox
        Me.txtHrComida = New System.Windows.Forms.TextBox
        Me.txtHrTrabajador = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.cmbTContrato = New System.Windows.Forms.ComboBox
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.dgTrabajadores2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgTrabajadores1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.tpGenerales.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.tpDatOpcionales.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 548)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(744, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 36
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 122
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 622
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelar)
        Me.Panel3.Controls.Add(Me.btnAceptar)
        Me.Panel3.Location = New System.Drawing.Point(520, 496)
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
        Me.btnCancelar.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 7
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 6
        Me.btnAceptar.Text = "      &Aceptar"
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(727, 32)
        Me.Panel1.TabIndex = 35
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(725, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "DOCUMENTOS VARIOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(559, 219)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(35, 24)
        Me.btnBack.TabIndex = 59
        Me.btnBack.Text = "<"
        '
        'btnSelect
        '
        Me.btnSelect.Location = New System.Drawing.Point(559, 187)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(35, 24)
        Me.btnSelect.TabIndex = 58
        Me.btnSelect.Text = ">"
        '
        'dgTrabajadores2
        '
        Me.dgTrabajadores2.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgTrabajadores2.CaptionVisible = False
        Me.dgTrabajadores2.DataMember = ""
        Me.dgTrabajadores2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgTrabajadores2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTrabajadores2.Location = New System.Drawing.Point(597, 99)
        Me.dgTrabajadores2.Name = "dgTrabajadores2"
        Me.dgTrabajadores2.RowHeadersVisible = False
        Me.dgTrabajadores2.Size = New System.Drawing.Size(114, 248)
        Me.dgTrabajadores2.TabIndex = 57
        Me.dgTrabajadores2.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle2})
        '
        'DataGridTableStyle2
        '
        Me.DataGridTableStyle2.DataGrid = Me.dgTrabajadores2
        Me.DataGridTableStyle2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'dgTrabajadores1
        '
        Me.dgTrabajadores1.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgTrabajadores1.CaptionVisible = False
        Me.dgTrabajadores1.DataMember = ""
        Me.dgTrabajadores1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgTrabajadores1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTrabajadores1.Location = New System.Drawing.Point(442, 99)
        Me.dgTrabajadores1.Name = "dgTrabajadores1"
        Me.dgTrabajadores1.RowHeadersVisible = False
        Me.dgTrabajadores1.Size = New System.Drawing.Size(114, 248)
        Me.dgTrabajadores1.TabIndex = 56
        Me.dgTrabajadores1.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgTrabajadores1
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 16)
        Me.Label2.TabIndex = 52
        Me.Label2.Text = "Documento"
        '
        'cmbTipoDocumento
        '
        Me.cmbTipoDocumento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoDocumento.Location = New System.Drawing.Point(88, 41)
        Me.cmbTipoDocumento.Name = "cmbTipoDocumento"
        Me.cmbTipoDocumento.Size = New System.Drawing.Size(415, 22)
        Me.cmbTipoDocumento.TabIndex = 2
        '
        'txtTrabajador
        '
        Me.txtTrabajador.Cursor = System.Windows.Forms.Cursors.Hand
        Me.txtTrabajador.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTrabajador.Location = New System.Drawing.Point(513, 76)
        Me.txtTrabajador.Name = "txtTrabajador"
        Me.txtTrabajador.Size = New System.Drawing.Size(110, 20)
        Me.txtTrabajador.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(439, 79)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 16)
        Me.Label4.TabIndex = 48
        Me.Label4.Text = "Trabajador:"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tpGenerales)
        Me.TabControl1.Controls.Add(Me.tpDatOpcionales)
        Me.TabControl1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(8, 75)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(731, 415)
        Me.TabControl1.TabIndex = 37
        '
        'tpGenerales
        '
        Me.tpGenerales.Controls.Add(Me.Panel5)
        Me.tpGenerales.Location = New System.Drawing.Point(4, 23)
        Me.tpGenerales.Name = "tpGenerales"
        Me.tpGenerales.Size = New System.Drawing.Size(723, 388)
        Me.tpGenerales.TabIndex = 0
        Me.tpGenerales.Text = "Generales"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.cmbTContrato)
        Me.Panel5.Controls.Add(Me.Label16)
        Me.Panel5.Controls.Add(Me.cmbCategoria)
        Me.Panel5.Controls.Add(Me.Label15)
        Me.Panel5.Controls.Add(Me.btnQuitaTodos)
        Me.Panel5.Controls.Add(Me.btnCargaTodos)
        Me.Panel5.Controls.Add(Me.Label14)
        Me.Panel5.Controls.Add(Me.cmbPersonal)
        Me.Panel5.Controls.Add(Me.Label12)
        Me.Panel5.Controls.Add(Me.Label13)
        Me.Panel5.Controls.Add(Me.btnSeleccion4)
        Me.Panel5.Controls.Add(Me.btnSeleccion2)
        Me.Panel5.Controls.Add(Me.Label10)
        Me.Panel5.Controls.Add(Me.Label11)
        Me.Panel5.Controls.Add(Me.chkAgrupado)
        Me.Panel5.Controls.Add(Me.chkSucursales)
        Me.Panel5.Controls.Add(Me.cmbTipoDocumento)
        Me.Panel5.Controls.Add(Me.Label2)
        Me.Panel5.Controls.Add(Me.txtTrabajador)
        Me.Panel5.Controls.Add(Me.Label4)
        Me.Panel5.Controls.Add(Me.dgTrabajadores1)
        Me.Panel5.Controls.Add(Me.btnSelect)
        Me.Panel5.Controls.Add(Me.btnBack)
        Me.Panel5.Controls.Add(Me.dgTrabajadores2)
        Me.Panel5.Location = New System.Drawing.Point(4, 5)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(717, 380)
        Me.Panel5.TabIndex = 0
        '
        'cmbCategoria
        '
        Me.cmbCategoria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategoria.FormattingEnabled = True
        Me.cmbCategoria.Items.AddRange(New Object() {"EMPLEADO", "FORMATO"})
        Me.cmbCategoria.Location = New System.Drawing.Point(88, 9)
        Me.cmbCategoria.Name = "cmbCategoria"
        Me.cmbCategoria.Size = New System.Drawing.Size(121, 22)
        Me.cmbCategoria.TabIndex = 150
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(9, 13)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(60, 14)
        Me.Label15.TabIndex = 149
        Me.Label15.Text = "Categoria"
        '
        'btnQuitaTodos
        '
        Me.btnQuitaTodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQuitaTodos.Location = New System.Drawing.Point(559, 249)
        Me.btnQuitaTodos.Name = "btnQuitaTodos"
        Me.btnQuitaTodos.Size = New System.Drawing.Size(35, 24)
        Me.btnQuitaTodos.TabIndex = 147
        Me.btnQuitaTodos.Text = "<<"
        '
        'btnCargaTodos
        '
        Me.btnCargaTodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCargaTodos.Location = New System.Drawing.Point(559, 158)
        Me.btnCargaTodos.Name = "btnCargaTodos"
        Me.btnCargaTodos.Size = New System.Drawing.Size(35, 24)
        Me.btnCargaTodos.TabIndex = 146
        Me.btnCargaTodos.Text = ">>"
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(523, 44)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(64, 16)
        Me.Label14.TabIndex = 145
        Me.Label14.Text = "Personal"
        '
        'cmbPersonal
        '
        Me.cmbPersonal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPersonal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPersonal.Items.AddRange(New Object() {"Activo", "No Activo", "Ambos"})
        Me.cmbPersonal.Location = New System.Drawing.Point(590, 41)
        Me.cmbPersonal.Name = "cmbPersonal"
        Me.cmbPersonal.Size = New System.Drawing.Size(121, 22)
        Me.cmbPersonal.TabIndex = 144
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(596, 350)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(108, 13)
        Me.Label12.TabIndex = 142
        Me.Label12.Text = "Empleados: 0"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(441, 349)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(80, 14)
        Me.Label13.TabIndex = 143
        Me.Label13.Text = "Empleados: 0"
        '
        'btnSeleccion4
        '
        Me.btnSeleccion4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion4.Location = New System.Drawing.Point(236, 350)
        Me.btnSeleccion4.Name = "btnSeleccion4"
        Me.btnSeleccion4.Size = New System.Drawing.Size(180, 23)
        Me.btnSeleccion4.TabIndex = 133
        Me.btnSeleccion4.Text = "Deseleccionar Todos"
        '
        'btnSeleccion2
        '
        Me.btnSeleccion2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion2.Location = New System.Drawing.Point(19, 350)
        Me.btnSeleccion2.Name = "btnSeleccion2"
        Me.btnSeleccion2.Size = New System.Drawing.Size(180, 23)
        Me.btnSeleccion2.TabIndex = 132
        Me.btnSeleccion2.Text = "Deseleccionar Todos"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(222, 70)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(96, 16)
        Me.Label10.TabIndex = 131
        Me.Label10.Text = "Departamentos"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(3, 70)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(73, 13)
        Me.Label11.TabIndex = 130
        Me.Label11.Text = "Sucursales"
        '
        'chkAgrupado
        '
        Me.chkAgrupado.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAgrupado.Location = New System.Drawing.Point(223, 89)
        Me.chkAgrupado.Name = "chkAgrupado"
        Me.chkAgrupado.Size = New System.Drawing.Size(210, 259)
        Me.chkAgrupado.TabIndex = 129
        '
        'chkSucursales
        '
        Me.chkSucursales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSucursales.Location = New System.Drawing.Point(3, 88)
        Me.chkSucursales.Name = "chkSucursales"
        Me.chkSucursales.Size = New System.Drawing.Size(210, 259)
        Me.chkSucursales.TabIndex = 123
        '
        'tpDatOpcionales
        '
        Me.tpDatOpcionales.Controls.Add(Me.Panel2)
        Me.tpDatOpcionales.Location = New System.Drawing.Point(4, 23)
        Me.tpDatOpcionales.Name = "tpDatOpcionales"
        Me.tpDatOpcionales.Size = New System.Drawing.Size(723, 388)
        Me.tpDatOpcionales.TabIndex = 1
        Me.tpDatOpcionales.Text = "Datos Opcionales"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.chkForzarFecha)
        Me.Panel2.Controls.Add(Me.dtpBaja)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.txtDiasDescanso)
        Me.Panel2.Controls.Add(Me.txtDiasComida)
        Me.Panel2.Controls.Add(Me.txtHrComida)
        Me.Panel2.Controls.Add(Me.txtHrTrabajador)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Location = New System.Drawing.Point(4, 5)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(717, 357)
        Me.Panel2.TabIndex = 0
        '
        'chkForzarFecha
        '
        Me.chkForzarFecha.Location = New System.Drawing.Point(288, 107)
        Me.chkForzarFecha.Name = "chkForzarFecha"
        Me.chkForzarFecha.Size = New System.Drawing.Size(96, 16)
        Me.chkForzarFecha.TabIndex = 10
        Me.chkForzarFecha.Text = "Forzar Fecha"
        '
        'dtpBaja
        '
        Me.dtpBaja.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpBaja.Location = New System.Drawing.Point(151, 104)
        Me.dtpBaja.Name = "dtpBaja"
        Me.dtpBaja.Size = New System.Drawing.Size(89, 20)
        Me.dtpBaja.TabIndex = 9
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(9, 105)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 16)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "Fecha de Baja"
        '
        'txtDiasDescanso
        '
        Me.txtDiasDescanso.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDiasDescanso.Location = New System.Drawing.Point(152, 79)
        Me.txtDiasDescanso.MaxLength = 30
        Me.txtDiasDescanso.Name = "txtDiasDescanso"
        Me.txtDiasDescanso.Size = New System.Drawing.Size(232, 20)
        Me.txtDiasDescanso.TabIndex = 7
        '
        'txtDiasComida
        '
        Me.txtDiasComida.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDiasComida.Location = New System.Drawing.Point(152, 55)
        Me.txtDiasComida.MaxLength = 30
        Me.txtDiasComida.Name = "txtDiasComida"
        Me.txtDiasComida.Size = New System.Drawing.Size(232, 20)
        Me.txtDiasComida.TabIndex = 6
        '
        'txtHrComida
        '
        Me.txtHrComida.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtHrComida.Location = New System.Drawing.Point(152, 31)
        Me.txtHrComida.MaxLength = 30
        Me.txtHrComida.Name = "txtHrComida"
        Me.txtHrComida.Size = New System.Drawing.Size(232, 20)
        Me.txtHrComida.TabIndex = 5
        '
        'txtHrTrabajador
        '
        Me.txtHrTrabajador.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtHrTrabajador.Location = New System.Drawing.Point(152, 7)
        Me.txtHrTrabajador.MaxLength = 30
        Me.txtHrTrabajador.Name = "txtHrTrabajador"
        Me.txtHrTrabajador.Size = New System.Drawing.Size(232, 20)
        Me.txtHrTrabajador.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(9, 81)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(135, 15)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "Dia de Descanso:"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(9, 58)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(135, 15)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Dias de Comida:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(9, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(135, 15)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Horario de Comida:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(135, 15)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Horario del Trabajador:"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(14, 50)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(58, 16)
        Me.Label9.TabIndex = 38
        Me.Label9.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(79, 46)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(656, 22)
        Me.cmbEmpresa.TabIndex = 39
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(248, 13)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(82, 14)
        Me.Label16.TabIndex = 151
        Me.Label16.Text = "Tipo Contrato"
        '
        'cmbTContrato
        '
        Me.cmbTContrato.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTContrato.FormattingEnabled = True
        Me.cmbTContrato.Items.AddRange(New Object() {"Todos", "Eventual", "Permanente"})
        Me.cmbTContrato.Location = New System.Drawing.Point(342, 10)
        Me.cmbTContrato.Name = "cmbTContrato"
        Me.cmbTContrato.Size = New System.Drawing.Size(121, 22)
        Me.cmbTContrato.TabIndex = 152
        '
        'NC550010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(744, 572)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC550010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC550010"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgTrabajadores2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgTrabajadores1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.tpGenerales.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.tpDatOpcionales.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTrabajador As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoDocumento As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dgTrabajadores1 As System.Windows.Forms.DataGrid
    Friend WithEvents dgTrabajadores2 As System.Windows.Forms.DataGrid
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tpGenerales As System.Windows.Forms.TabPage
    Friend WithEvents tpDatOpcionales As System.Windows.Forms.TabPage
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtHrTrabajador As System.Windows.Forms.TextBox
    Friend WithEvents txtHrComida As System.Windows.Forms.TextBox
    Friend WithEvents txtDiasComida As System.Windows.Forms.TextBox
    Friend WithEvents txtDiasDescanso As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents dtpBaja As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkForzarFecha As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents btnSeleccion4 As System.Windows.Forms.Button
    Friend WithEvents btnSeleccion2 As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkAgrupado As System.Windows.Forms.CheckedListBox
    Friend WithEvents chkSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents cmbPersonal As System.Windows.Forms.ComboBox
    Friend WithEvents btnQuitaTodos As System.Windows.Forms.Button
    Friend WithEvents btnCargaTodos As System.Windows.Forms.Button
    Friend WithEvents cmbCategoria As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cmbTContrato As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
End Class
End Namespace
