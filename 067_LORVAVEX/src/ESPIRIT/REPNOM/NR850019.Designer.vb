Namespace ESPIRIT.REPNOM
    Partial Class NR850019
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

        'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
        'Se puede modificar usando el Diseñador de Windows Forms.  
        'No lo modifique con el editor de código.
        Friend WithEvents cmbCatRecibos As System.Windows.Forms.ComboBox
        Friend WithEvents Label14 As System.Windows.Forms.Label
        Friend WithEvents cmbModo As System.Windows.Forms.ComboBox
        Friend WithEvents Label18 As System.Windows.Forms.Label
        Friend WithEvents Label19 As System.Windows.Forms.Label
        Friend WithEvents pbarPDF As System.Windows.Forms.ProgressBar
        Friend WithEvents txtRuta As System.Windows.Forms.TextBox
        Friend WithEvents Label20 As System.Windows.Forms.Label
        Friend WithEvents btnRuta As System.Windows.Forms.Button
        Friend WithEvents Folder1 As System.Windows.Forms.FolderBrowserDialog
        Friend WithEvents Panel2 As System.Windows.Forms.Panel
        Friend WithEvents Panel4 As System.Windows.Forms.Panel
        Friend WithEvents staBar As System.Windows.Forms.StatusBar
        Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
        Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents btnCancelar As System.Windows.Forms.Button
        Friend WithEvents btnAceptar As System.Windows.Forms.Button
        Friend WithEvents btnSeleccionar As System.Windows.Forms.Button
        Friend WithEvents lstconceptos As System.Windows.Forms.CheckedListBox
        Friend WithEvents Label6 As System.Windows.Forms.Label
        Friend WithEvents cmbAgrupacion As System.Windows.Forms.ComboBox
        Friend WithEvents Label7 As System.Windows.Forms.Label
        Friend WithEvents cmbTipoPago As System.Windows.Forms.ComboBox
        Friend WithEvents Label8 As System.Windows.Forms.Label
        Friend WithEvents Panel3 As System.Windows.Forms.Panel
        Friend WithEvents Panel5 As System.Windows.Forms.Panel
        Friend WithEvents Label11 As System.Windows.Forms.Label
        Friend WithEvents Panel7 As System.Windows.Forms.Panel
        Friend WithEvents dtpFechaPago As System.Windows.Forms.DateTimePicker
        Friend WithEvents Label15 As System.Windows.Forms.Label
        Friend WithEvents Label16 As System.Windows.Forms.Label
        Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
        Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
        Friend WithEvents btnCargaTodos As System.Windows.Forms.Button
        Friend WithEvents btnCargaUno As System.Windows.Forms.Button
        Friend WithEvents btnQuitaUno As System.Windows.Forms.Button
        Friend WithEvents btnQuitaTodos As System.Windows.Forms.Button
        Friend WithEvents dtgTrab2 As System.Windows.Forms.DataGrid
        Friend WithEvents dtgTrab1 As System.Windows.Forms.DataGrid
        Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
        Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
        Friend WithEvents txtClave As System.Windows.Forms.TextBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents cmbNominaCancelada As System.Windows.Forms.ComboBox
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents cmbPersonal As System.Windows.Forms.ComboBox
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents cmbTipoRecibo As System.Windows.Forms.ComboBox
        Friend WithEvents Label10 As System.Windows.Forms.Label
        Friend WithEvents chkVerSaldos As System.Windows.Forms.CheckBox
        Friend WithEvents chkValesEspecie As System.Windows.Forms.CheckBox
        Friend WithEvents Label5 As System.Windows.Forms.Label
        Friend WithEvents cmbMostrarDatos As System.Windows.Forms.ComboBox
        Friend WithEvents Label9 As System.Windows.Forms.Label
        Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
        Friend WithEvents Label12 As System.Windows.Forms.Label
        Friend WithEvents Label13 As System.Windows.Forms.Label
        Friend WithEvents Label17 As System.Windows.Forms.Label
        Friend WithEvents dtpdel As System.Windows.Forms.DateTimePicker
        Friend WithEvents dtpAl As System.Windows.Forms.DateTimePicker
        Friend WithEvents pnlFiniquitos As System.Windows.Forms.Panel
        Friend WithEvents cmbEstadoFin As System.Windows.Forms.ComboBox

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR850019))
            Me.Panel2 = New System.Windows.Forms.Panel()
            Me.btnCancelar = New System.Windows.Forms.Button()
            Me.btnAceptar = New System.Windows.Forms.Button()
            Me.Panel4 = New System.Windows.Forms.Panel()
            Me.cmbModo = New System.Windows.Forms.ComboBox()
            Me.Label18 = New System.Windows.Forms.Label()
            Me.cmbCatRecibos = New System.Windows.Forms.ComboBox()
            Me.pnlFiniquitos = New System.Windows.Forms.Panel()
            Me.dtpAl = New System.Windows.Forms.DateTimePicker()
            Me.dtpdel = New System.Windows.Forms.DateTimePicker()
            Me.cmbEstadoFin = New System.Windows.Forms.ComboBox()
            Me.Label17 = New System.Windows.Forms.Label()
            Me.Label13 = New System.Windows.Forms.Label()
            Me.Label12 = New System.Windows.Forms.Label()
            Me.cmbMostrarDatos = New System.Windows.Forms.ComboBox()
            Me.Label5 = New System.Windows.Forms.Label()
            Me.chkValesEspecie = New System.Windows.Forms.CheckBox()
            Me.chkVerSaldos = New System.Windows.Forms.CheckBox()
            Me.Label3 = New System.Windows.Forms.Label()
            Me.cmbPersonal = New System.Windows.Forms.ComboBox()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.cmbNominaCancelada = New System.Windows.Forms.ComboBox()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.txtClave = New System.Windows.Forms.TextBox()
            Me.btnQuitaTodos = New System.Windows.Forms.Button()
            Me.btnQuitaUno = New System.Windows.Forms.Button()
            Me.btnCargaUno = New System.Windows.Forms.Button()
            Me.btnCargaTodos = New System.Windows.Forms.Button()
            Me.dtgTrab2 = New System.Windows.Forms.DataGrid()
            Me.DataGridTableStyle2 = New System.Windows.Forms.DataGridTableStyle()
            Me.dtgTrab1 = New System.Windows.Forms.DataGrid()
            Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
            Me.cmbTipoRecibo = New System.Windows.Forms.ComboBox()
            Me.cmbPeriodos = New System.Windows.Forms.ComboBox()
            Me.Label16 = New System.Windows.Forms.Label()
            Me.cmbNomina = New System.Windows.Forms.ComboBox()
            Me.Label15 = New System.Windows.Forms.Label()
            Me.dtpFechaPago = New System.Windows.Forms.DateTimePicker()
            Me.Label14 = New System.Windows.Forms.Label()
            Me.Panel7 = New System.Windows.Forms.Panel()
            Me.Label11 = New System.Windows.Forms.Label()
            Me.Label10 = New System.Windows.Forms.Label()
            Me.Panel5 = New System.Windows.Forms.Panel()
            Me.Panel3 = New System.Windows.Forms.Panel()
            Me.Label8 = New System.Windows.Forms.Label()
            Me.cmbTipoPago = New System.Windows.Forms.ComboBox()
            Me.Label7 = New System.Windows.Forms.Label()
            Me.btnSeleccionar = New System.Windows.Forms.Button()
            Me.lstconceptos = New System.Windows.Forms.CheckedListBox()
            Me.Label6 = New System.Windows.Forms.Label()
            Me.cmbAgrupacion = New System.Windows.Forms.ComboBox()
            Me.staBar = New System.Windows.Forms.StatusBar()
            Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
            Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.Label4 = New System.Windows.Forms.Label()
            Me.Label9 = New System.Windows.Forms.Label()
            Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
            Me.Label19 = New System.Windows.Forms.Label()
            Me.pbarPDF = New System.Windows.Forms.ProgressBar()
            Me.txtRuta = New System.Windows.Forms.TextBox()
            Me.Label20 = New System.Windows.Forms.Label()
            Me.btnRuta = New System.Windows.Forms.Button()
            Me.Folder1 = New System.Windows.Forms.FolderBrowserDialog()
            Me.Panel2.SuspendLayout()
            Me.Panel4.SuspendLayout()
            Me.pnlFiniquitos.SuspendLayout()
            CType(Me.dtgTrab2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dtgTrab1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.Panel1.SuspendLayout()
            Me.SuspendLayout()
            '
            'Panel2
            '
            Me.Panel2.BackColor = System.Drawing.SystemColors.Control
            Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel2.Controls.Add(Me.btnCancelar)
            Me.Panel2.Controls.Add(Me.btnAceptar)
            Me.Panel2.Location = New System.Drawing.Point(348, 512)
            Me.Panel2.Name = "Panel2"
            Me.Panel2.Size = New System.Drawing.Size(212, 48)
            Me.Panel2.TabIndex = 10
            '
            'btnCancelar
            '
            Me.btnCancelar.Cursor = System.Windows.Forms.Cursors.Hand
            Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancelar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
            Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnCancelar.Location = New System.Drawing.Point(107, 8)
            Me.btnCancelar.Name = "btnCancelar"
            Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
            Me.btnCancelar.TabIndex = 12
            Me.btnCancelar.Text = "      &Cancelar"
            '
            'btnAceptar
            '
            Me.btnAceptar.Cursor = System.Windows.Forms.Cursors.Hand
            Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnAceptar.ForeColor = System.Drawing.SystemColors.ControlText
            Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
            Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnAceptar.Location = New System.Drawing.Point(7, 8)
            Me.btnAceptar.Name = "btnAceptar"
            Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
            Me.btnAceptar.TabIndex = 11
            Me.btnAceptar.Text = "      &Aceptar"
            '
            'Panel4
            '
            Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel4.Controls.Add(Me.cmbModo)
            Me.Panel4.Controls.Add(Me.Label18)
            Me.Panel4.Controls.Add(Me.cmbCatRecibos)
            Me.Panel4.Controls.Add(Me.pnlFiniquitos)
            Me.Panel4.Controls.Add(Me.cmbMostrarDatos)
            Me.Panel4.Controls.Add(Me.Label5)
            Me.Panel4.Controls.Add(Me.chkValesEspecie)
            Me.Panel4.Controls.Add(Me.chkVerSaldos)
            Me.Panel4.Controls.Add(Me.Label3)
            Me.Panel4.Controls.Add(Me.cmbPersonal)
            Me.Panel4.Controls.Add(Me.Label2)
            Me.Panel4.Controls.Add(Me.cmbNominaCancelada)
            Me.Panel4.Controls.Add(Me.Label1)
            Me.Panel4.Controls.Add(Me.txtClave)
            Me.Panel4.Controls.Add(Me.btnQuitaTodos)
            Me.Panel4.Controls.Add(Me.btnQuitaUno)
            Me.Panel4.Controls.Add(Me.btnCargaUno)
            Me.Panel4.Controls.Add(Me.btnCargaTodos)
            Me.Panel4.Controls.Add(Me.dtgTrab2)
            Me.Panel4.Controls.Add(Me.dtgTrab1)
            Me.Panel4.Controls.Add(Me.cmbTipoRecibo)
            Me.Panel4.Controls.Add(Me.cmbPeriodos)
            Me.Panel4.Controls.Add(Me.Label16)
            Me.Panel4.Controls.Add(Me.cmbNomina)
            Me.Panel4.Controls.Add(Me.Label15)
            Me.Panel4.Controls.Add(Me.dtpFechaPago)
            Me.Panel4.Controls.Add(Me.Label14)
            Me.Panel4.Controls.Add(Me.Panel7)
            Me.Panel4.Controls.Add(Me.Label11)
            Me.Panel4.Controls.Add(Me.Label10)
            Me.Panel4.Controls.Add(Me.Panel5)
            Me.Panel4.Controls.Add(Me.Panel3)
            Me.Panel4.Controls.Add(Me.Label8)
            Me.Panel4.Controls.Add(Me.cmbTipoPago)
            Me.Panel4.Controls.Add(Me.Label7)
            Me.Panel4.Controls.Add(Me.btnSeleccionar)
            Me.Panel4.Controls.Add(Me.lstconceptos)
            Me.Panel4.Controls.Add(Me.Label6)
            Me.Panel4.Controls.Add(Me.cmbAgrupacion)
            Me.Panel4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Panel4.Location = New System.Drawing.Point(8, 72)
            Me.Panel4.Name = "Panel4"
            Me.Panel4.Size = New System.Drawing.Size(552, 432)
            Me.Panel4.TabIndex = 1
            '
            'cmbModo
            '
            Me.cmbModo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbModo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbModo.FormattingEnabled = True
            Me.cmbModo.Items.AddRange(New Object() {"General por Pantalla", "Individual en PDF", "Enviar PDF a Correo"})
            Me.cmbModo.Location = New System.Drawing.Point(105, 156)
            Me.cmbModo.Name = "cmbModo"
            Me.cmbModo.Size = New System.Drawing.Size(136, 22)
            Me.cmbModo.TabIndex = 119
            '
            'Label18
            '
            Me.Label18.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label18.Location = New System.Drawing.Point(10, 159)
            Me.Label18.Name = "Label18"
            Me.Label18.Size = New System.Drawing.Size(92, 16)
            Me.Label18.TabIndex = 118
            Me.Label18.Text = "Generar Recibo"
            '
            'cmbCatRecibos
            '
            Me.cmbCatRecibos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbCatRecibos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbCatRecibos.FormattingEnabled = True
            Me.cmbCatRecibos.Location = New System.Drawing.Point(105, 127)
            Me.cmbCatRecibos.Name = "cmbCatRecibos"
            Me.cmbCatRecibos.Size = New System.Drawing.Size(136, 22)
            Me.cmbCatRecibos.TabIndex = 23
            '
            'pnlFiniquitos
            '
            Me.pnlFiniquitos.Controls.Add(Me.dtpAl)
            Me.pnlFiniquitos.Controls.Add(Me.dtpdel)
            Me.pnlFiniquitos.Controls.Add(Me.cmbEstadoFin)
            Me.pnlFiniquitos.Controls.Add(Me.Label17)
            Me.pnlFiniquitos.Controls.Add(Me.Label13)
            Me.pnlFiniquitos.Controls.Add(Me.Label12)
            Me.pnlFiniquitos.Location = New System.Drawing.Point(4, 32)
            Me.pnlFiniquitos.Name = "pnlFiniquitos"
            Me.pnlFiniquitos.Size = New System.Drawing.Size(239, 91)
            Me.pnlFiniquitos.TabIndex = 117
            '
            'dtpAl
            '
            Me.dtpAl.CalendarFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dtpAl.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dtpAl.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
            Me.dtpAl.Location = New System.Drawing.Point(99, 64)
            Me.dtpAl.Name = "dtpAl"
            Me.dtpAl.Size = New System.Drawing.Size(102, 20)
            Me.dtpAl.TabIndex = 5
            '
            'dtpdel
            '
            Me.dtpdel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dtpdel.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
            Me.dtpdel.Location = New System.Drawing.Point(100, 37)
            Me.dtpdel.Name = "dtpdel"
            Me.dtpdel.Size = New System.Drawing.Size(101, 20)
            Me.dtpdel.TabIndex = 4
            '
            'cmbEstadoFin
            '
            Me.cmbEstadoFin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbEstadoFin.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbEstadoFin.Items.AddRange(New Object() {"Cerrados", "Activos"})
            Me.cmbEstadoFin.Location = New System.Drawing.Point(100, 8)
            Me.cmbEstadoFin.Name = "cmbEstadoFin"
            Me.cmbEstadoFin.Size = New System.Drawing.Size(121, 22)
            Me.cmbEstadoFin.TabIndex = 3
            '
            'Label17
            '
            Me.Label17.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label17.Location = New System.Drawing.Point(7, 66)
            Me.Label17.Name = "Label17"
            Me.Label17.Size = New System.Drawing.Size(78, 16)
            Me.Label17.TabIndex = 2
            Me.Label17.Text = "al"
            Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'Label13
            '
            Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label13.Location = New System.Drawing.Point(7, 39)
            Me.Label13.Name = "Label13"
            Me.Label13.Size = New System.Drawing.Size(80, 16)
            Me.Label13.TabIndex = 1
            Me.Label13.Text = "Finiquitos del"
            '
            'Label12
            '
            Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label12.Location = New System.Drawing.Point(7, 11)
            Me.Label12.Name = "Label12"
            Me.Label12.Size = New System.Drawing.Size(83, 16)
            Me.Label12.TabIndex = 0
            Me.Label12.Text = "Estado"
            '
            'cmbMostrarDatos
            '
            Me.cmbMostrarDatos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbMostrarDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbMostrarDatos.Items.AddRange(New Object() {"Empresa", "Sucursal", "Empresa (Dir. Sucursal)"})
            Me.cmbMostrarDatos.Location = New System.Drawing.Point(376, 123)
            Me.cmbMostrarDatos.Name = "cmbMostrarDatos"
            Me.cmbMostrarDatos.Size = New System.Drawing.Size(160, 22)
            Me.cmbMostrarDatos.TabIndex = 116
            '
            'Label5
            '
            Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label5.Location = New System.Drawing.Point(262, 127)
            Me.Label5.Name = "Label5"
            Me.Label5.Size = New System.Drawing.Size(100, 16)
            Me.Label5.TabIndex = 115
            Me.Label5.Text = "Mostrar Datos"
            '
            'chkValesEspecie
            '
            Me.chkValesEspecie.Checked = True
            Me.chkValesEspecie.CheckState = System.Windows.Forms.CheckState.Checked
            Me.chkValesEspecie.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.chkValesEspecie.Location = New System.Drawing.Point(376, 99)
            Me.chkValesEspecie.Name = "chkValesEspecie"
            Me.chkValesEspecie.Size = New System.Drawing.Size(124, 16)
            Me.chkValesEspecie.TabIndex = 114
            Me.chkValesEspecie.Text = "Vales en Especie"
            '
            'chkVerSaldos
            '
            Me.chkVerSaldos.Checked = True
            Me.chkVerSaldos.CheckState = System.Windows.Forms.CheckState.Checked
            Me.chkVerSaldos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.chkVerSaldos.Location = New System.Drawing.Point(263, 99)
            Me.chkVerSaldos.Name = "chkVerSaldos"
            Me.chkVerSaldos.Size = New System.Drawing.Size(88, 16)
            Me.chkVerSaldos.TabIndex = 113
            Me.chkVerSaldos.Text = "Ver Saldos"
            '
            'Label3
            '
            Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label3.Location = New System.Drawing.Point(433, 409)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(103, 14)
            Me.Label3.TabIndex = 112
            Me.Label3.Text = "Empleados: 0"
            '
            'cmbPersonal
            '
            Me.cmbPersonal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbPersonal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbPersonal.Items.AddRange(New Object() {"Activo", "No Activo", "Ambos"})
            Me.cmbPersonal.Location = New System.Drawing.Point(104, 96)
            Me.cmbPersonal.Name = "cmbPersonal"
            Me.cmbPersonal.Size = New System.Drawing.Size(121, 22)
            Me.cmbPersonal.TabIndex = 111
            '
            'Label2
            '
            Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label2.Location = New System.Drawing.Point(39, 99)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(52, 16)
            Me.Label2.TabIndex = 110
            Me.Label2.Text = "Personal"
            '
            'cmbNominaCancelada
            '
            Me.cmbNominaCancelada.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbNominaCancelada.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbNominaCancelada.Items.AddRange(New Object() {"NO", "SI", "Ambos"})
            Me.cmbNominaCancelada.Location = New System.Drawing.Point(376, 70)
            Me.cmbNominaCancelada.Name = "cmbNominaCancelada"
            Me.cmbNominaCancelada.Size = New System.Drawing.Size(76, 22)
            Me.cmbNominaCancelada.TabIndex = 109
            '
            'Label1
            '
            Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label1.Location = New System.Drawing.Point(260, 73)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(112, 16)
            Me.Label1.TabIndex = 108
            Me.Label1.Text = "Nomina Cancelada"
            '
            'txtClave
            '
            Me.txtClave.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.txtClave.Location = New System.Drawing.Point(333, 172)
            Me.txtClave.Name = "txtClave"
            Me.txtClave.Size = New System.Drawing.Size(100, 20)
            Me.txtClave.TabIndex = 107
            '
            'btnQuitaTodos
            '
            Me.btnQuitaTodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnQuitaTodos.Location = New System.Drawing.Point(384, 312)
            Me.btnQuitaTodos.Name = "btnQuitaTodos"
            Me.btnQuitaTodos.Size = New System.Drawing.Size(40, 23)
            Me.btnQuitaTodos.TabIndex = 105
            Me.btnQuitaTodos.Text = "<<"
            '
            'btnQuitaUno
            '
            Me.btnQuitaUno.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnQuitaUno.Location = New System.Drawing.Point(384, 280)
            Me.btnQuitaUno.Name = "btnQuitaUno"
            Me.btnQuitaUno.Size = New System.Drawing.Size(40, 23)
            Me.btnQuitaUno.TabIndex = 104
            Me.btnQuitaUno.Text = "<"
            '
            'btnCargaUno
            '
            Me.btnCargaUno.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnCargaUno.Location = New System.Drawing.Point(384, 256)
            Me.btnCargaUno.Name = "btnCargaUno"
            Me.btnCargaUno.Size = New System.Drawing.Size(40, 23)
            Me.btnCargaUno.TabIndex = 103
            Me.btnCargaUno.Text = ">"
            '
            'btnCargaTodos
            '
            Me.btnCargaTodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnCargaTodos.Location = New System.Drawing.Point(384, 224)
            Me.btnCargaTodos.Name = "btnCargaTodos"
            Me.btnCargaTodos.Size = New System.Drawing.Size(40, 23)
            Me.btnCargaTodos.TabIndex = 102
            Me.btnCargaTodos.Text = ">>"
            '
            'dtgTrab2
            '
            Me.dtgTrab2.CaptionVisible = False
            Me.dtgTrab2.DataMember = ""
            Me.dtgTrab2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dtgTrab2.HeaderForeColor = System.Drawing.SystemColors.ControlText
            Me.dtgTrab2.Location = New System.Drawing.Point(432, 198)
            Me.dtgTrab2.Name = "dtgTrab2"
            Me.dtgTrab2.RowHeadersVisible = False
            Me.dtgTrab2.Size = New System.Drawing.Size(114, 210)
            Me.dtgTrab2.TabIndex = 101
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
            Me.dtgTrab1.Location = New System.Drawing.Point(264, 198)
            Me.dtgTrab1.Name = "dtgTrab1"
            Me.dtgTrab1.RowHeadersVisible = False
            Me.dtgTrab1.Size = New System.Drawing.Size(112, 226)
            Me.dtgTrab1.TabIndex = 100
            Me.dtgTrab1.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
            '
            'DataGridTableStyle1
            '
            Me.DataGridTableStyle1.DataGrid = Me.dtgTrab1
            Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
            '
            'cmbTipoRecibo
            '
            Me.cmbTipoRecibo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbTipoRecibo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbTipoRecibo.ItemHeight = 14
            Me.cmbTipoRecibo.Items.AddRange(New Object() {"Todos", "Netos a Pagar", "En Cero", "Negativos"})
            Me.cmbTipoRecibo.Location = New System.Drawing.Point(375, 10)
            Me.cmbTipoRecibo.Name = "cmbTipoRecibo"
            Me.cmbTipoRecibo.Size = New System.Drawing.Size(128, 22)
            Me.cmbTipoRecibo.TabIndex = 99
            '
            'cmbPeriodos
            '
            Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbPeriodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbPeriodos.Location = New System.Drawing.Point(104, 37)
            Me.cmbPeriodos.Name = "cmbPeriodos"
            Me.cmbPeriodos.Size = New System.Drawing.Size(121, 22)
            Me.cmbPeriodos.TabIndex = 98
            '
            'Label16
            '
            Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label16.Location = New System.Drawing.Point(6, 12)
            Me.Label16.Name = "Label16"
            Me.Label16.Size = New System.Drawing.Size(97, 16)
            Me.Label16.TabIndex = 97
            Me.Label16.Text = "Tipo de Nomina"
            '
            'cmbNomina
            '
            Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbNomina.Location = New System.Drawing.Point(104, 8)
            Me.cmbNomina.Name = "cmbNomina"
            Me.cmbNomina.Size = New System.Drawing.Size(121, 22)
            Me.cmbNomina.TabIndex = 96
            '
            'Label15
            '
            Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label15.Location = New System.Drawing.Point(11, 70)
            Me.Label15.Name = "Label15"
            Me.Label15.Size = New System.Drawing.Size(84, 16)
            Me.Label15.TabIndex = 95
            Me.Label15.Text = "Fecha de Pago"
            '
            'dtpFechaPago
            '
            Me.dtpFechaPago.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.dtpFechaPago.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
            Me.dtpFechaPago.ImeMode = System.Windows.Forms.ImeMode.NoControl
            Me.dtpFechaPago.Location = New System.Drawing.Point(104, 68)
            Me.dtpFechaPago.Name = "dtpFechaPago"
            Me.dtpFechaPago.Size = New System.Drawing.Size(104, 20)
            Me.dtpFechaPago.TabIndex = 94
            '
            'Label14
            '
            Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label14.Location = New System.Drawing.Point(10, 130)
            Me.Label14.Name = "Label14"
            Me.Label14.Size = New System.Drawing.Size(91, 16)
            Me.Label14.TabIndex = 93
            Me.Label14.Text = "Forma Recibo"
            '
            'Panel7
            '
            Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.Panel7.Location = New System.Drawing.Point(256, 159)
            Me.Panel7.Name = "Panel7"
            Me.Panel7.Size = New System.Drawing.Size(283, 4)
            Me.Panel7.TabIndex = 90
            '
            'Label11
            '
            Me.Label11.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label11.Location = New System.Drawing.Point(48, 40)
            Me.Label11.Name = "Label11"
            Me.Label11.Size = New System.Drawing.Size(46, 17)
            Me.Label11.TabIndex = 83
            Me.Label11.Text = "Periodo"
            '
            'Label10
            '
            Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label10.Location = New System.Drawing.Point(260, 13)
            Me.Label10.Name = "Label10"
            Me.Label10.Size = New System.Drawing.Size(110, 17)
            Me.Label10.TabIndex = 82
            Me.Label10.Text = "Importes"
            '
            'Panel5
            '
            Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.Panel5.Location = New System.Drawing.Point(8, 181)
            Me.Panel5.Name = "Panel5"
            Me.Panel5.Size = New System.Drawing.Size(233, 4)
            Me.Panel5.TabIndex = 79
            '
            'Panel3
            '
            Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.Panel3.Location = New System.Drawing.Point(247, 3)
            Me.Panel3.Name = "Panel3"
            Me.Panel3.Size = New System.Drawing.Size(4, 420)
            Me.Panel3.TabIndex = 78
            '
            'Label8
            '
            Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label8.Location = New System.Drawing.Point(260, 42)
            Me.Label8.Name = "Label8"
            Me.Label8.Size = New System.Drawing.Size(87, 17)
            Me.Label8.TabIndex = 76
            Me.Label8.Text = "Tipo de Pago"
            '
            'cmbTipoPago
            '
            Me.cmbTipoPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbTipoPago.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbTipoPago.Location = New System.Drawing.Point(375, 40)
            Me.cmbTipoPago.Name = "cmbTipoPago"
            Me.cmbTipoPago.Size = New System.Drawing.Size(112, 22)
            Me.cmbTipoPago.TabIndex = 7
            '
            'Label7
            '
            Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label7.Location = New System.Drawing.Point(263, 173)
            Me.Label7.Name = "Label7"
            Me.Label7.Size = New System.Drawing.Size(62, 17)
            Me.Label7.TabIndex = 74
            Me.Label7.Text = "Empleado:"
            Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'btnSeleccionar
            '
            Me.btnSeleccionar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnSeleccionar.Location = New System.Drawing.Point(8, 400)
            Me.btnSeleccionar.Name = "btnSeleccionar"
            Me.btnSeleccionar.Size = New System.Drawing.Size(232, 23)
            Me.btnSeleccionar.TabIndex = 6
            Me.btnSeleccionar.Text = "Seleccionar Todas las Opciones"
            '
            'lstconceptos
            '
            Me.lstconceptos.CheckOnClick = True
            Me.lstconceptos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lstconceptos.Location = New System.Drawing.Point(8, 224)
            Me.lstconceptos.Name = "lstconceptos"
            Me.lstconceptos.Size = New System.Drawing.Size(232, 169)
            Me.lstconceptos.TabIndex = 5
            '
            'Label6
            '
            Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label6.Location = New System.Drawing.Point(8, 196)
            Me.Label6.Name = "Label6"
            Me.Label6.Size = New System.Drawing.Size(80, 13)
            Me.Label6.TabIndex = 66
            Me.Label6.Text = "Agrupar por:"
            '
            'cmbAgrupacion
            '
            Me.cmbAgrupacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbAgrupacion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbAgrupacion.ItemHeight = 14
            Me.cmbAgrupacion.Items.AddRange(New Object() {"Empresa", "Sucursal", "Departamento", "Centro Costo", "Divisiones", "Puesto", "Tipo Trabajador", "Supervisor"})
            Me.cmbAgrupacion.Location = New System.Drawing.Point(96, 192)
            Me.cmbAgrupacion.Name = "cmbAgrupacion"
            Me.cmbAgrupacion.Size = New System.Drawing.Size(144, 22)
            Me.cmbAgrupacion.TabIndex = 4
            '
            'staBar
            '
            Me.staBar.Location = New System.Drawing.Point(0, 564)
            Me.staBar.Name = "staBar"
            Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
            Me.staBar.ShowPanels = True
            Me.staBar.Size = New System.Drawing.Size(566, 24)
            Me.staBar.SizingGrip = False
            Me.staBar.TabIndex = 19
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
            Me.sbpMensaje.Width = 447
            '
            'Panel1
            '
            Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
            Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel1.Controls.Add(Me.Label4)
            Me.Panel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Panel1.Location = New System.Drawing.Point(8, 8)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(600, 32)
            Me.Panel1.TabIndex = 20
            '
            'Label4
            '
            Me.Label4.BackColor = System.Drawing.Color.Transparent
            Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label4.ForeColor = System.Drawing.SystemColors.HighlightText
            Me.Label4.Location = New System.Drawing.Point(0, 0)
            Me.Label4.Name = "Label4"
            Me.Label4.Size = New System.Drawing.Size(598, 30)
            Me.Label4.TabIndex = 0
            Me.Label4.Text = "RECIBOS DE NÓMINA"
            Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'Label9
            '
            Me.Label9.Location = New System.Drawing.Point(10, 48)
            Me.Label9.Name = "Label9"
            Me.Label9.Size = New System.Drawing.Size(58, 16)
            Me.Label9.TabIndex = 21
            Me.Label9.Text = "Empresa"
            '
            'cmbEmpresa
            '
            Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbEmpresa.Location = New System.Drawing.Point(72, 45)
            Me.cmbEmpresa.Name = "cmbEmpresa"
            Me.cmbEmpresa.Size = New System.Drawing.Size(488, 22)
            Me.cmbEmpresa.TabIndex = 22
            '
            'Label19
            '
            Me.Label19.AutoSize = True
            Me.Label19.Location = New System.Drawing.Point(23, 532)
            Me.Label19.Name = "Label19"
            Me.Label19.Size = New System.Drawing.Size(71, 14)
            Me.Label19.TabIndex = 23
            Me.Label19.Text = "Generando:"
            '
            'pbarPDF
            '
            Me.pbarPDF.Location = New System.Drawing.Point(23, 547)
            Me.pbarPDF.Name = "pbarPDF"
            Me.pbarPDF.Size = New System.Drawing.Size(206, 12)
            Me.pbarPDF.TabIndex = 24
            '
            'txtRuta
            '
            Me.txtRuta.Location = New System.Drawing.Point(44, 508)
            Me.txtRuta.Name = "txtRuta"
            Me.txtRuta.ReadOnly = True
            Me.txtRuta.Size = New System.Drawing.Size(251, 20)
            Me.txtRuta.TabIndex = 25
            '
            'Label20
            '
            Me.Label20.AutoSize = True
            Me.Label20.Location = New System.Drawing.Point(6, 511)
            Me.Label20.Name = "Label20"
            Me.Label20.Size = New System.Drawing.Size(37, 14)
            Me.Label20.TabIndex = 26
            Me.Label20.Text = "Ruta: "
            '
            'btnRuta
            '
            Me.btnRuta.Location = New System.Drawing.Point(300, 507)
            Me.btnRuta.Name = "btnRuta"
            Me.btnRuta.Size = New System.Drawing.Size(38, 23)
            Me.btnRuta.TabIndex = 27
            Me.btnRuta.Text = "..."
            Me.btnRuta.UseVisualStyleBackColor = True
            '
            'NR850019
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
            Me.CancelButton = Me.btnCancelar
            Me.ClientSize = New System.Drawing.Size(566, 588)
            Me.Controls.Add(Me.btnRuta)
            Me.Controls.Add(Me.Label20)
            Me.Controls.Add(Me.txtRuta)
            Me.Controls.Add(Me.pbarPDF)
            Me.Controls.Add(Me.Label19)
            Me.Controls.Add(Me.cmbEmpresa)
            Me.Controls.Add(Me.Label9)
            Me.Controls.Add(Me.Panel1)
            Me.Controls.Add(Me.staBar)
            Me.Controls.Add(Me.Panel4)
            Me.Controls.Add(Me.Panel2)
            Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "NR850019"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "NR850019"
            Me.Panel2.ResumeLayout(False)
            Me.Panel4.ResumeLayout(False)
            Me.Panel4.PerformLayout()
            Me.pnlFiniquitos.ResumeLayout(False)
            CType(Me.dtgTrab2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dtgTrab1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
            Me.Panel1.ResumeLayout(False)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class
End Namespace
