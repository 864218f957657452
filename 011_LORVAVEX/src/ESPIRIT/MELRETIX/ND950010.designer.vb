Namespace ESPIRIT.MELRETIX
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ND950010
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

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmbZona As System.Windows.Forms.ComboBox
    Friend WithEvents cmbRealizoCalculo As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEntidad As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPagoSeparacion As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAsimilados As System.Windows.Forms.ComboBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents dgTrabajadores2 As System.Windows.Forms.DataGrid
    Friend WithEvents dgTrabajadores1 As System.Windows.Forms.DataGrid
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents cmbPagoPatron As System.Windows.Forms.ComboBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents txtDirectorio As System.Windows.Forms.TextBox
    Friend WithEvents txtSubcidio As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblTipoAsimilado As System.Windows.Forms.Label
    Friend WithEvents cmbTipoAsimilado As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtCompaniaNombre As System.Windows.Forms.TextBox
    Friend WithEvents txtRepresentaNombre As System.Windows.Forms.TextBox
    Friend WithEvents txtRepresentaRfc As System.Windows.Forms.TextBox
    Friend WithEvents txtRepresentaCurp As System.Windows.Forms.TextBox
    Friend WithEvents txtCompaniaRfc As System.Windows.Forms.TextBox
    Friend WithEvents txtCompaniaCurp As System.Windows.Forms.TextBox
    Friend WithEvents gboxRetenedor As System.Windows.Forms.GroupBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtDiasAnual As System.Windows.Forms.TextBox
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents cmbEjercicio As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents cmbOperacion As System.Windows.Forms.ComboBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents chkRevision As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents btnRepNegativos As System.Windows.Forms.Button
    Friend WithEvents chkAcumMeses As System.Windows.Forms.CheckBox
    Friend WithEvents chkMeses As System.Windows.Forms.CheckedListBox

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ND950010))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.chkRevision = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.cmbOperacion = New System.Windows.Forms.ComboBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.cmbEjercicio = New System.Windows.Forms.ComboBox
        Me.txtDiasAnual = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.cmbEntidad = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.cmbRealizoCalculo = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmbZona = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.cmbPagoPatron = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.cmbPagoSeparacion = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.cmbAsimilados = New System.Windows.Forms.ComboBox
        Me.lblTipoAsimilado = New System.Windows.Forms.Label
        Me.cmbTipoAsimilado = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtSubcidio = New System.Windows.Forms.TextBox
        Me.txtDirectorio = New System.Windows.Forms.TextBox
        Me.txtClave = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.btnBack = New System.Windows.Forms.Button
        Me.btnSelect = New System.Windows.Forms.Button
        Me.dgTrabajadores2 = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle2 = New System.Windows.Forms.DataGridTableStyle
        Me.dgTrabajadores1 = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnSalir = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.gboxRetenedor = New System.Windows.Forms.GroupBox
        Me.txtCompaniaCurp = New System.Windows.Forms.TextBox
        Me.txtCompaniaRfc = New System.Windows.Forms.TextBox
        Me.txtRepresentaCurp = New System.Windows.Forms.TextBox
        Me.txtRepresentaRfc = New System.Windows.Forms.TextBox
        Me.txtRepresentaNombre = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtCompaniaNombre = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.Button3 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.Label23 = New System.Windows.Forms.Label
        Me.btnRepNegativos = New System.Windows.Forms.Button
        Me.chkAcumMeses = New System.Windows.Forms.CheckBox
        Me.chkMeses = New System.Windows.Forms.CheckedListBox
        Me.Panel1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgTrabajadores2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgTrabajadores1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.gboxRetenedor.SuspendLayout()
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
        Me.Panel1.Size = New System.Drawing.Size(704, 32)
        Me.Panel1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(702, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "DECLARACIÓN DE SUELDOS Y SALARIOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 618)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(720, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 103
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
        Me.sbpMensaje.Width = 584
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkMeses)
        Me.GroupBox1.Controls.Add(Me.chkAcumMeses)
        Me.GroupBox1.Controls.Add(Me.Button4)
        Me.GroupBox1.Controls.Add(Me.chkRevision)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Panel4)
        Me.GroupBox1.Controls.Add(Me.cmbOperacion)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Controls.Add(Me.cmbEjercicio)
        Me.GroupBox1.Controls.Add(Me.txtDiasAnual)
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.Panel3)
        Me.GroupBox1.Controls.Add(Me.cmbEntidad)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.cmbRealizoCalculo)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.cmbZona)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.cmbPagoPatron)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.cmbPagoSeparacion)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.cmbAsimilados)
        Me.GroupBox1.Controls.Add(Me.lblTipoAsimilado)
        Me.GroupBox1.Controls.Add(Me.cmbTipoAsimilado)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.txtSubcidio)
        Me.GroupBox1.Controls.Add(Me.txtDirectorio)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 74)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(360, 402)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(320, 375)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(32, 23)
        Me.Button4.TabIndex = 22
        Me.Button4.Text = "..."
        '
        'chkRevision
        '
        Me.chkRevision.Location = New System.Drawing.Point(224, 40)
        Me.chkRevision.Name = "chkRevision"
        Me.chkRevision.Size = New System.Drawing.Size(130, 16)
        Me.chkRevision.TabIndex = 21
        Me.chkRevision.Text = "Incluir Encabezado"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(16, 361)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(100, 13)
        Me.Label11.TabIndex = 20
        Me.Label11.Text = "Salida de archivo"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(8, 232)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(344, 4)
        Me.Panel4.TabIndex = 19
        '
        'cmbOperacion
        '
        Me.cmbOperacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOperacion.Items.AddRange(New Object() {"Constancias de Sueldos y Salarios", "Archivo Interface al MELRETIX"})
        Me.cmbOperacion.Location = New System.Drawing.Point(112, 11)
        Me.cmbOperacion.Name = "cmbOperacion"
        Me.cmbOperacion.Size = New System.Drawing.Size(240, 22)
        Me.cmbOperacion.TabIndex = 18
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(17, 13)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(71, 16)
        Me.Label20.TabIndex = 17
        Me.Label20.Text = "Operacion"
        '
        'cmbEjercicio
        '
        Me.cmbEjercicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEjercicio.Location = New System.Drawing.Point(112, 35)
        Me.cmbEjercicio.Name = "cmbEjercicio"
        Me.cmbEjercicio.Size = New System.Drawing.Size(72, 22)
        Me.cmbEjercicio.TabIndex = 16
        '
        'txtDiasAnual
        '
        Me.txtDiasAnual.Location = New System.Drawing.Point(296, 157)
        Me.txtDiasAnual.Name = "txtDiasAnual"
        Me.txtDiasAnual.Size = New System.Drawing.Size(53, 20)
        Me.txtDiasAnual.TabIndex = 15
        Me.txtDiasAnual.Text = "360"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(223, 158)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(69, 16)
        Me.Label19.TabIndex = 14
        Me.Label19.Text = "Dias Anual"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Location = New System.Drawing.Point(8, 147)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(344, 4)
        Me.Panel3.TabIndex = 11
        '
        'cmbEntidad
        '
        Me.cmbEntidad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEntidad.Location = New System.Drawing.Point(144, 207)
        Me.cmbEntidad.Name = "cmbEntidad"
        Me.cmbEntidad.Size = New System.Drawing.Size(206, 22)
        Me.cmbEntidad.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 210)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(124, 16)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Entidad Federativa"
        '
        'cmbRealizoCalculo
        '
        Me.cmbRealizoCalculo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRealizoCalculo.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbRealizoCalculo.Location = New System.Drawing.Point(144, 182)
        Me.cmbRealizoCalculo.Name = "cmbRealizoCalculo"
        Me.cmbRealizoCalculo.Size = New System.Drawing.Size(56, 22)
        Me.cmbRealizoCalculo.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 184)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(127, 16)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Realizo Calculo anual"
        '
        'cmbZona
        '
        Me.cmbZona.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbZona.Items.AddRange(New Object() {"A", "B", "C"})
        Me.cmbZona.Location = New System.Drawing.Point(144, 157)
        Me.cmbZona.Name = "cmbZona"
        Me.cmbZona.Size = New System.Drawing.Size(57, 22)
        Me.cmbZona.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 159)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(124, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Zona Geográfica"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 37)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 14)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Ejercicio"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 243)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(179, 16)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Pago patronal al trabajador"
        '
        'cmbPagoPatron
        '
        Me.cmbPagoPatron.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPagoPatron.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbPagoPatron.Location = New System.Drawing.Point(199, 239)
        Me.cmbPagoPatron.Name = "cmbPagoPatron"
        Me.cmbPagoPatron.Size = New System.Drawing.Size(56, 22)
        Me.cmbPagoPatron.TabIndex = 9
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(15, 266)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(179, 16)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Pago por separación"
        '
        'cmbPagoSeparacion
        '
        Me.cmbPagoSeparacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPagoSeparacion.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbPagoSeparacion.Location = New System.Drawing.Point(199, 264)
        Me.cmbPagoSeparacion.Name = "cmbPagoSeparacion"
        Me.cmbPagoSeparacion.Size = New System.Drawing.Size(56, 22)
        Me.cmbPagoSeparacion.TabIndex = 10
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(15, 292)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(180, 16)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Asimilados a salarios "
        '
        'cmbAsimilados
        '
        Me.cmbAsimilados.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAsimilados.Items.AddRange(New Object() {"NO", "SI"})
        Me.cmbAsimilados.Location = New System.Drawing.Point(199, 289)
        Me.cmbAsimilados.Name = "cmbAsimilados"
        Me.cmbAsimilados.Size = New System.Drawing.Size(56, 22)
        Me.cmbAsimilados.TabIndex = 11
        '
        'lblTipoAsimilado
        '
        Me.lblTipoAsimilado.AutoSize = True
        Me.lblTipoAsimilado.Location = New System.Drawing.Point(16, 318)
        Me.lblTipoAsimilado.Name = "lblTipoAsimilado"
        Me.lblTipoAsimilado.Size = New System.Drawing.Size(102, 14)
        Me.lblTipoAsimilado.TabIndex = 19
        Me.lblTipoAsimilado.Text = "Clave Asimilados"
        '
        'cmbTipoAsimilado
        '
        Me.cmbTipoAsimilado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTipoAsimilado.Items.AddRange(New Object() {"A. Miembros de la sociedades coperativas de producción", "B. Integrantes de sociedades y asociaciones civiles", "C. Miembros de consejos directivos, de vigilancia, consultivos o comisarios", "D. Actividad empresarial (comisionistas)", "E. Honorarios asimilados a salarios", "F. Ingresos en acciones o titulos valor", "G. Otros"})
        Me.cmbTipoAsimilado.Location = New System.Drawing.Point(16, 336)
        Me.cmbTipoAsimilado.Name = "cmbTipoAsimilado"
        Me.cmbTipoAsimilado.Size = New System.Drawing.Size(336, 22)
        Me.cmbTipoAsimilado.TabIndex = 12
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(223, 184)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(67, 16)
        Me.Label12.TabIndex = 18
        Me.Label12.Text = "Subsidio"
        '
        'txtSubcidio
        '
        Me.txtSubcidio.Location = New System.Drawing.Point(296, 182)
        Me.txtSubcidio.MaxLength = 6
        Me.txtSubcidio.Name = "txtSubcidio"
        Me.txtSubcidio.Size = New System.Drawing.Size(52, 20)
        Me.txtSubcidio.TabIndex = 13
        Me.txtSubcidio.Text = "0"
        Me.txtSubcidio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDirectorio
        '
        Me.txtDirectorio.Enabled = False
        Me.txtDirectorio.Location = New System.Drawing.Point(16, 377)
        Me.txtDirectorio.MaxLength = 110
        Me.txtDirectorio.Name = "txtDirectorio"
        Me.txtDirectorio.ReadOnly = True
        Me.txtDirectorio.Size = New System.Drawing.Size(296, 20)
        Me.txtDirectorio.TabIndex = 15
        '
        'txtClave
        '
        Me.txtClave.Location = New System.Drawing.Point(80, 16)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(80, 20)
        Me.txtClave.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 19)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(71, 14)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Trabajador :"
        '
        'Button2
        '
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Location = New System.Drawing.Point(150, 231)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(32, 24)
        Me.Button2.TabIndex = 13
        Me.Button2.Text = "<<"
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Location = New System.Drawing.Point(150, 135)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(32, 24)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = ">>"
        '
        'btnBack
        '
        Me.btnBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBack.Location = New System.Drawing.Point(150, 199)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(32, 24)
        Me.btnBack.TabIndex = 8
        Me.btnBack.Text = "<"
        '
        'btnSelect
        '
        Me.btnSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelect.Location = New System.Drawing.Point(150, 167)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(32, 24)
        Me.btnSelect.TabIndex = 7
        Me.btnSelect.Text = ">"
        '
        'dgTrabajadores2
        '
        Me.dgTrabajadores2.CaptionVisible = False
        Me.dgTrabajadores2.DataMember = ""
        Me.dgTrabajadores2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTrabajadores2.Location = New System.Drawing.Point(189, 48)
        Me.dgTrabajadores2.Name = "dgTrabajadores2"
        Me.dgTrabajadores2.RowHeadersVisible = False
        Me.dgTrabajadores2.Size = New System.Drawing.Size(137, 328)
        Me.dgTrabajadores2.TabIndex = 8
        Me.dgTrabajadores2.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle2})
        Me.dgTrabajadores2.TabStop = False
        '
        'DataGridTableStyle2
        '
        Me.DataGridTableStyle2.DataGrid = Me.dgTrabajadores2
        Me.DataGridTableStyle2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'dgTrabajadores1
        '
        Me.dgTrabajadores1.CaptionVisible = False
        Me.dgTrabajadores1.DataMember = ""
        Me.dgTrabajadores1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTrabajadores1.Location = New System.Drawing.Point(9, 48)
        Me.dgTrabajadores1.Name = "dgTrabajadores1"
        Me.dgTrabajadores1.RowHeadersVisible = False
        Me.dgTrabajadores1.Size = New System.Drawing.Size(137, 342)
        Me.dgTrabajadores1.TabIndex = 7
        Me.dgTrabajadores1.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        Me.dgTrabajadores1.TabStop = False
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgTrabajadores1
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label22)
        Me.GroupBox2.Controls.Add(Me.Label21)
        Me.GroupBox2.Controls.Add(Me.dgTrabajadores2)
        Me.GroupBox2.Controls.Add(Me.btnBack)
        Me.GroupBox2.Controls.Add(Me.btnSelect)
        Me.GroupBox2.Controls.Add(Me.Button2)
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Controls.Add(Me.dgTrabajadores1)
        Me.GroupBox2.Controls.Add(Me.txtClave)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Location = New System.Drawing.Point(374, 74)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(338, 402)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(190, 31)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(87, 12)
        Me.Label22.TabIndex = 15
        Me.Label22.Text = "Seleccionados"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(191, 379)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(126, 12)
        Me.Label21.TabIndex = 14
        Me.Label21.Text = "Label21"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnSalir)
        Me.Panel2.Controls.Add(Me.btnAceptar)
        Me.Panel2.Location = New System.Drawing.Point(487, 564)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(224, 48)
        Me.Panel2.TabIndex = 10
        '
        'btnSalir
        '
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(115, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(100, 32)
        Me.btnSalir.TabIndex = 13
        Me.btnSalir.Text = "       Salir"
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(100, 32)
        Me.btnAceptar.TabIndex = 12
        Me.btnAceptar.Text = "       Aceptar"
        '
        'gboxRetenedor
        '
        Me.gboxRetenedor.Controls.Add(Me.txtCompaniaCurp)
        Me.gboxRetenedor.Controls.Add(Me.txtCompaniaRfc)
        Me.gboxRetenedor.Controls.Add(Me.txtRepresentaCurp)
        Me.gboxRetenedor.Controls.Add(Me.txtRepresentaRfc)
        Me.gboxRetenedor.Controls.Add(Me.txtRepresentaNombre)
        Me.gboxRetenedor.Controls.Add(Me.Label18)
        Me.gboxRetenedor.Controls.Add(Me.Label17)
        Me.gboxRetenedor.Controls.Add(Me.Label16)
        Me.gboxRetenedor.Controls.Add(Me.txtCompaniaNombre)
        Me.gboxRetenedor.Controls.Add(Me.Label15)
        Me.gboxRetenedor.Controls.Add(Me.Label14)
        Me.gboxRetenedor.Controls.Add(Me.Label13)
        Me.gboxRetenedor.Location = New System.Drawing.Point(8, 476)
        Me.gboxRetenedor.Name = "gboxRetenedor"
        Me.gboxRetenedor.Size = New System.Drawing.Size(704, 82)
        Me.gboxRetenedor.TabIndex = 3
        Me.gboxRetenedor.TabStop = False
        '
        'txtCompaniaCurp
        '
        Me.txtCompaniaCurp.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCompaniaCurp.Location = New System.Drawing.Point(99, 58)
        Me.txtCompaniaCurp.MaxLength = 20
        Me.txtCompaniaCurp.Name = "txtCompaniaCurp"
        Me.txtCompaniaCurp.Size = New System.Drawing.Size(160, 20)
        Me.txtCompaniaCurp.TabIndex = 22
        '
        'txtCompaniaRfc
        '
        Me.txtCompaniaRfc.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCompaniaRfc.Location = New System.Drawing.Point(99, 36)
        Me.txtCompaniaRfc.MaxLength = 20
        Me.txtCompaniaRfc.Name = "txtCompaniaRfc"
        Me.txtCompaniaRfc.Size = New System.Drawing.Size(160, 20)
        Me.txtCompaniaRfc.TabIndex = 21
        '
        'txtRepresentaCurp
        '
        Me.txtRepresentaCurp.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRepresentaCurp.Location = New System.Drawing.Point(455, 58)
        Me.txtRepresentaCurp.MaxLength = 20
        Me.txtRepresentaCurp.Name = "txtRepresentaCurp"
        Me.txtRepresentaCurp.Size = New System.Drawing.Size(160, 20)
        Me.txtRepresentaCurp.TabIndex = 25
        '
        'txtRepresentaRfc
        '
        Me.txtRepresentaRfc.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRepresentaRfc.Location = New System.Drawing.Point(455, 36)
        Me.txtRepresentaRfc.MaxLength = 20
        Me.txtRepresentaRfc.Name = "txtRepresentaRfc"
        Me.txtRepresentaRfc.Size = New System.Drawing.Size(160, 20)
        Me.txtRepresentaRfc.TabIndex = 24
        '
        'txtRepresentaNombre
        '
        Me.txtRepresentaNombre.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtRepresentaNombre.Location = New System.Drawing.Point(455, 14)
        Me.txtRepresentaNombre.MaxLength = 50
        Me.txtRepresentaNombre.Name = "txtRepresentaNombre"
        Me.txtRepresentaNombre.Size = New System.Drawing.Size(224, 20)
        Me.txtRepresentaNombre.TabIndex = 23
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(411, 61)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(42, 14)
        Me.Label18.TabIndex = 6
        Me.Label18.Text = "CURP :"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(419, 39)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(34, 14)
        Me.Label17.TabIndex = 5
        Me.Label17.Text = "RFC :"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(384, 16)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(70, 14)
        Me.Label16.TabIndex = 4
        Me.Label16.Text = "Rep. Legal :"
        '
        'txtCompaniaNombre
        '
        Me.txtCompaniaNombre.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCompaniaNombre.Location = New System.Drawing.Point(99, 14)
        Me.txtCompaniaNombre.MaxLength = 100
        Me.txtCompaniaNombre.Name = "txtCompaniaNombre"
        Me.txtCompaniaNombre.Size = New System.Drawing.Size(256, 20)
        Me.txtCompaniaNombre.TabIndex = 20
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(54, 61)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(42, 14)
        Me.Label15.TabIndex = 2
        Me.Label15.Text = "CURP :"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(63, 39)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(34, 14)
        Me.Label14.TabIndex = 1
        Me.Label14.Text = "RFC :"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(16, 16)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(81, 14)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Razon Social :"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "C:\help.chm"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(448, 575)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(32, 23)
        Me.Button3.TabIndex = 20
        Me.Button3.Text = "Button3"
        Me.Button3.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 16)
        Me.Label2.TabIndex = 104
        Me.Label2.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(88, 48)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(624, 22)
        Me.cmbEmpresa.TabIndex = 105
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label23.Location = New System.Drawing.Point(16, 564)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(416, 15)
        Me.Label23.TabIndex = 106
        Me.Label23.Text = "Label23"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnRepNegativos
        '
        Me.btnRepNegativos.Location = New System.Drawing.Point(152, 588)
        Me.btnRepNegativos.Name = "btnRepNegativos"
        Me.btnRepNegativos.Size = New System.Drawing.Size(152, 23)
        Me.btnRepNegativos.TabIndex = 107
        Me.btnRepNegativos.Text = "Reporte de Negativos"
        '
        'chkAcumMeses
        '
        Me.chkAcumMeses.AutoSize = True
        Me.chkAcumMeses.Location = New System.Drawing.Point(18, 60)
        Me.chkAcumMeses.Name = "chkAcumMeses"
        Me.chkAcumMeses.Size = New System.Drawing.Size(159, 18)
        Me.chkAcumMeses.TabIndex = 23
        Me.chkAcumMeses.Text = "Acumulados Mensuales"
        Me.chkAcumMeses.UseVisualStyleBackColor = True
        '
        'chkMeses
        '
        Me.chkMeses.ColumnWidth = 100
        Me.chkMeses.FormattingEnabled = True
        Me.chkMeses.Location = New System.Drawing.Point(10, 79)
        Me.chkMeses.MultiColumn = True
        Me.chkMeses.Name = "chkMeses"
        Me.chkMeses.Size = New System.Drawing.Size(340, 64)
        Me.chkMeses.TabIndex = 24
        '
        'ND950010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(720, 642)
        Me.Controls.Add(Me.btnRepNegativos)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.gboxRetenedor)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button3)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ND950010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ND950010"
        Me.Panel1.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.dgTrabajadores2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgTrabajadores1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.gboxRetenedor.ResumeLayout(False)
        Me.gboxRetenedor.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
