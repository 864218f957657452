Namespace ESPIRIT.CAPTURAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC520011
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
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents cmbPeriodos As System.Windows.Forms.ComboBox
    Friend WithEvents txtFrecuencia As System.Windows.Forms.TextBox
    Friend WithEvents btnGenerarCal As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbCategoria As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbTablaISPT As System.Windows.Forms.ComboBox
    Friend WithEvents btnConfigRecibos As System.Windows.Forms.Button
    Friend WithEvents cmbTipoBloquea As System.Windows.Forms.ComboBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents chkBloqueaAnteriores As System.Windows.Forms.CheckBox
    Friend WithEvents txtTopeAuse As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ChkAplicaAvisoAuse As System.Windows.Forms.CheckBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents chkAplicaSepD As CheckBox
    Friend WithEvents chkAplicaSubs As CheckBox
    Friend WithEvents chkAplicaDiasN As CheckBox
    Friend WithEvents chkAplicaSDaño As CheckBox
    Friend WithEvents chkBloquea As CheckBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC520011))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkAplicaDiasN = New System.Windows.Forms.CheckBox()
        Me.chkAplicaSubs = New System.Windows.Forms.CheckBox()
        Me.chkAplicaSepD = New System.Windows.Forms.CheckBox()
        Me.txtTopeAuse = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ChkAplicaAvisoAuse = New System.Windows.Forms.CheckBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.chkBloqueaAnteriores = New System.Windows.Forms.CheckBox()
        Me.cmbTipoBloquea = New System.Windows.Forms.ComboBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.chkBloquea = New System.Windows.Forms.CheckBox()
        Me.cmbTablaISPT = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbCategoria = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnGenerarCal = New System.Windows.Forms.Button()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.txtFrecuencia = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbPeriodos = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnConfigRecibos = New System.Windows.Forms.Button()
        Me.chkAplicaSDaño = New System.Windows.Forms.CheckBox()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 338)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(528, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 78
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
        Me.sbpMensaje.Width = 406
        '
        'btnCerrar
        '
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(112, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(96, 32)
        Me.btnCerrar.TabIndex = 11
        Me.btnCerrar.Text = "      &Cerrar"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnCerrar)
        Me.Panel2.Controls.Add(Me.btnAceptar)
        Me.Panel2.Location = New System.Drawing.Point(304, 285)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(216, 48)
        Me.Panel2.TabIndex = 1
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 12
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.LinkLabel1)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(512, 32)
        Me.Panel3.TabIndex = 79
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(478, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "FRECUENCIA DE PAGO"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(478, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 30)
        Me.LinkLabel1.TabIndex = 80
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkAplicaSDaño)
        Me.Panel1.Controls.Add(Me.chkAplicaDiasN)
        Me.Panel1.Controls.Add(Me.chkAplicaSubs)
        Me.Panel1.Controls.Add(Me.chkAplicaSepD)
        Me.Panel1.Controls.Add(Me.txtTopeAuse)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.ChkAplicaAvisoAuse)
        Me.Panel1.Controls.Add(Me.Panel6)
        Me.Panel1.Controls.Add(Me.chkBloqueaAnteriores)
        Me.Panel1.Controls.Add(Me.cmbTipoBloquea)
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Controls.Add(Me.chkBloquea)
        Me.Panel1.Controls.Add(Me.cmbTablaISPT)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.cmbCategoria)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.btnGenerarCal)
        Me.Panel1.Controls.Add(Me.txtDescripcion)
        Me.Panel1.Controls.Add(Me.txtFrecuencia)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cmbPeriodos)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(8, 48)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(512, 230)
        Me.Panel1.TabIndex = 80
        '
        'chkAplicaDiasN
        '
        Me.chkAplicaDiasN.AutoSize = True
        Me.chkAplicaDiasN.Location = New System.Drawing.Point(9, 205)
        Me.chkAplicaDiasN.Name = "chkAplicaDiasN"
        Me.chkAplicaDiasN.Size = New System.Drawing.Size(140, 18)
        Me.chkAplicaDiasN.TabIndex = 21
        Me.chkAplicaDiasN.Text = "Aplica Dias Naturales"
        Me.chkAplicaDiasN.UseVisualStyleBackColor = True
        '
        'chkAplicaSubs
        '
        Me.chkAplicaSubs.AutoSize = True
        Me.chkAplicaSubs.Location = New System.Drawing.Point(9, 186)
        Me.chkAplicaSubs.Name = "chkAplicaSubs"
        Me.chkAplicaSubs.Size = New System.Drawing.Size(171, 18)
        Me.chkAplicaSubs.TabIndex = 20
        Me.chkAplicaSubs.Text = "Aplicar Subsidio al Empleo"
        Me.chkAplicaSubs.UseVisualStyleBackColor = True
        '
        'chkAplicaSepD
        '
        Me.chkAplicaSepD.AutoSize = True
        Me.chkAplicaSepD.Location = New System.Drawing.Point(9, 167)
        Me.chkAplicaSepD.Name = "chkAplicaSepD"
        Me.chkAplicaSepD.Size = New System.Drawing.Size(132, 18)
        Me.chkAplicaSepD.TabIndex = 19
        Me.chkAplicaSepD.Text = "Aplicar Septimo Dia"
        Me.chkAplicaSepD.UseVisualStyleBackColor = True
        '
        'txtTopeAuse
        '
        Me.txtTopeAuse.Location = New System.Drawing.Point(349, 144)
        Me.txtTopeAuse.MaxLength = 2
        Me.txtTopeAuse.Name = "txtTopeAuse"
        Me.txtTopeAuse.Size = New System.Drawing.Size(55, 20)
        Me.txtTopeAuse.TabIndex = 18
        Me.txtTopeAuse.Text = "0"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(231, 147)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(112, 14)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Tope Ausentismos"
        '
        'ChkAplicaAvisoAuse
        '
        Me.ChkAplicaAvisoAuse.AutoSize = True
        Me.ChkAplicaAvisoAuse.Location = New System.Drawing.Point(9, 149)
        Me.ChkAplicaAvisoAuse.Name = "ChkAplicaAvisoAuse"
        Me.ChkAplicaAvisoAuse.Size = New System.Drawing.Size(181, 18)
        Me.ChkAplicaAvisoAuse.TabIndex = 16
        Me.ChkAplicaAvisoAuse.Text = "Aplica Aviso de Ausentismo"
        Me.ChkAplicaAvisoAuse.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Controls.Add(Me.Panel7)
        Me.Panel6.Location = New System.Drawing.Point(5, 140)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(500, 4)
        Me.Panel6.TabIndex = 15
        '
        'Panel7
        '
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel7.Location = New System.Drawing.Point(-2, -2)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(500, 4)
        Me.Panel7.TabIndex = 13
        '
        'chkBloqueaAnteriores
        '
        Me.chkBloqueaAnteriores.AutoSize = True
        Me.chkBloqueaAnteriores.Location = New System.Drawing.Point(9, 120)
        Me.chkBloqueaAnteriores.Name = "chkBloqueaAnteriores"
        Me.chkBloqueaAnteriores.Size = New System.Drawing.Size(278, 18)
        Me.chkBloqueaAnteriores.TabIndex = 14
        Me.chkBloqueaAnteriores.Text = "Bloquear Calendario Ausentismos Anteriores"
        Me.chkBloqueaAnteriores.UseVisualStyleBackColor = True
        '
        'cmbTipoBloquea
        '
        Me.cmbTipoBloquea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoBloquea.FormattingEnabled = True
        Me.cmbTipoBloquea.Items.AddRange(New Object() {"Por Fechas del Periodo de Pago", "Por Fechas del Corte Administrativo", "Ambos"})
        Me.cmbTipoBloquea.Location = New System.Drawing.Point(234, 94)
        Me.cmbTipoBloquea.Name = "cmbTipoBloquea"
        Me.cmbTipoBloquea.Size = New System.Drawing.Size(233, 22)
        Me.cmbTipoBloquea.TabIndex = 13
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Location = New System.Drawing.Point(5, 88)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(500, 4)
        Me.Panel4.TabIndex = 12
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(-2, -2)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(500, 4)
        Me.Panel5.TabIndex = 13
        '
        'chkBloquea
        '
        Me.chkBloquea.AutoSize = True
        Me.chkBloquea.Location = New System.Drawing.Point(9, 96)
        Me.chkBloquea.Name = "chkBloquea"
        Me.chkBloquea.Size = New System.Drawing.Size(215, 18)
        Me.chkBloquea.TabIndex = 11
        Me.chkBloquea.Text = "Bloquear Calendario Ausentismos"
        Me.chkBloquea.UseVisualStyleBackColor = True
        '
        'cmbTablaISPT
        '
        Me.cmbTablaISPT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTablaISPT.Location = New System.Drawing.Point(107, 31)
        Me.cmbTablaISPT.Name = "cmbTablaISPT"
        Me.cmbTablaISPT.Size = New System.Drawing.Size(174, 22)
        Me.cmbTablaISPT.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 34)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 16)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "ISPT Aplicar"
        '
        'cmbCategoria
        '
        Me.cmbCategoria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCategoria.Items.AddRange(New Object() {"SEMANAL", "DECENAL", "CATORCENAL", "QUINCENAL", "MENSUAL"})
        Me.cmbCategoria.Location = New System.Drawing.Point(106, 58)
        Me.cmbCategoria.Name = "cmbCategoria"
        Me.cmbCategoria.Size = New System.Drawing.Size(126, 22)
        Me.cmbCategoria.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 60)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 16)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Categoria"
        '
        'btnGenerarCal
        '
        Me.btnGenerarCal.Image = CType(resources.GetObject("btnGenerarCal.Image"), System.Drawing.Image)
        Me.btnGenerarCal.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGenerarCal.Location = New System.Drawing.Point(354, 40)
        Me.btnGenerarCal.Name = "btnGenerarCal"
        Me.btnGenerarCal.Size = New System.Drawing.Size(144, 32)
        Me.btnGenerarCal.TabIndex = 5
        Me.btnGenerarCal.Text = "Generar Periodos"
        Me.btnGenerarCal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescripcion
        '
        Me.txtDescripcion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDescripcion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcion.Location = New System.Drawing.Point(248, 4)
        Me.txtDescripcion.MaxLength = 30
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(242, 20)
        Me.txtDescripcion.TabIndex = 1
        '
        'txtFrecuencia
        '
        Me.txtFrecuencia.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtFrecuencia.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFrecuencia.Location = New System.Drawing.Point(85, 4)
        Me.txtFrecuencia.MaxLength = 6
        Me.txtFrecuencia.Name = "txtFrecuencia"
        Me.txtFrecuencia.Size = New System.Drawing.Size(56, 20)
        Me.txtFrecuencia.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(168, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Descripcion"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Frecuencia"
        '
        'cmbPeriodos
        '
        Me.cmbPeriodos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPeriodos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbPeriodos.Location = New System.Drawing.Point(106, 58)
        Me.cmbPeriodos.Name = "cmbPeriodos"
        Me.cmbPeriodos.Size = New System.Drawing.Size(110, 22)
        Me.cmbPeriodos.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(16, 61)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Periodo Actual"
        '
        'btnConfigRecibos
        '
        Me.btnConfigRecibos.Enabled = False
        Me.btnConfigRecibos.Image = CType(resources.GetObject("btnConfigRecibos.Image"), System.Drawing.Image)
        Me.btnConfigRecibos.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConfigRecibos.Location = New System.Drawing.Point(89, 292)
        Me.btnConfigRecibos.Name = "btnConfigRecibos"
        Me.btnConfigRecibos.Size = New System.Drawing.Size(144, 32)
        Me.btnConfigRecibos.TabIndex = 10
        Me.btnConfigRecibos.Text = "Recibos Nomina"
        Me.btnConfigRecibos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnConfigRecibos.UseVisualStyleBackColor = True
        Me.btnConfigRecibos.Visible = False
        '
        'chkAplicaSDaño
        '
        Me.chkAplicaSDaño.AutoSize = True
        Me.chkAplicaSDaño.Location = New System.Drawing.Point(234, 167)
        Me.chkAplicaSDaño.Name = "chkAplicaSDaño"
        Me.chkAplicaSDaño.Size = New System.Drawing.Size(179, 18)
        Me.chkAplicaSDaño.TabIndex = 22
        Me.chkAplicaSDaño.Text = "Aplica SD Actual a inicio Año"
        Me.chkAplicaSDaño.UseVisualStyleBackColor = True
        '
        'NC520011
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(528, 362)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.btnConfigRecibos)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC520011"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC520011"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
