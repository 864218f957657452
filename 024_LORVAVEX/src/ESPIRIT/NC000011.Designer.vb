Namespace ESPIRIT
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC000011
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

    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensajes As System.Windows.Forms.StatusBarPanel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAnterior As System.Windows.Forms.Button
    Friend WithEvents pnlPantalla1 As System.Windows.Forms.Panel
    Friend WithEvents pnlPantalla2 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSiguiente As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlBotones As System.Windows.Forms.Panel
    Friend WithEvents btnProbar As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents picIcono As System.Windows.Forms.PictureBox
    Friend WithEvents cmbEstuder As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPass As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEspirit As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPass As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtLogin As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents pnlLinea1 As System.Windows.Forms.Panel
    Friend WithEvents txtServidor As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents pnlPantalla5 As System.Windows.Forms.Panel
    Friend WithEvents rtxtResumen As System.Windows.Forms.RichTextBox
    Friend WithEvents btnFinalizar As System.Windows.Forms.Button
    Friend WithEvents btnActualiza3 As System.Windows.Forms.Button
    Friend WithEvents btnActualiza2 As System.Windows.Forms.Button
    Friend WithEvents btnActualiza1 As System.Windows.Forms.Button
    Friend WithEvents pnlPantalla7 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents dgProcesos As System.Windows.Forms.DataGrid
    Friend WithEvents chkSistema As System.Windows.Forms.CheckBox
    Friend WithEvents chkPass As System.Windows.Forms.CheckBox
    Friend WithEvents chkEstuder As System.Windows.Forms.CheckBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Icons As System.Windows.Forms.ImageList
    Friend WithEvents pnlPantalla3 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents txtNombreProyecto As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NC000011))
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensajes = New System.Windows.Forms.StatusBarPanel
        Me.pnlBotones = New System.Windows.Forms.Panel
        Me.btnAnterior = New System.Windows.Forms.Button
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnFinalizar = New System.Windows.Forms.Button
        Me.btnSiguiente = New System.Windows.Forms.Button
        Me.pnlPantalla1 = New System.Windows.Forms.Panel
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.pnlPantalla2 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.chkEstuder = New System.Windows.Forms.CheckBox
        Me.chkPass = New System.Windows.Forms.CheckBox
        Me.chkSistema = New System.Windows.Forms.CheckBox
        Me.btnActualiza3 = New System.Windows.Forms.Button
        Me.btnActualiza2 = New System.Windows.Forms.Button
        Me.btnActualiza1 = New System.Windows.Forms.Button
        Me.btnProbar = New System.Windows.Forms.Button
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.picIcono = New System.Windows.Forms.PictureBox
        Me.cmbEstuder = New System.Windows.Forms.ComboBox
        Me.cmbPass = New System.Windows.Forms.ComboBox
        Me.cmbEspirit = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtPass = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtLogin = New System.Windows.Forms.TextBox
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.pnlLinea1 = New System.Windows.Forms.Panel
        Me.txtServidor = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.pnlPantalla5 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.rtxtResumen = New System.Windows.Forms.RichTextBox
        Me.pnlPantalla7 = New System.Windows.Forms.Panel
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.dgProcesos = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.Icons = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlPantalla3 = New System.Windows.Forms.Panel
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.txtNombreProyecto = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Panel10 = New System.Windows.Forms.Panel
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensajes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones.SuspendLayout()
        Me.pnlPantalla1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.pnlPantalla2.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pnlPantalla5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.pnlPantalla7.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.dgProcesos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPantalla3.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 454)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensajes})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(512, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 4
        '
        'sbpEsc
        '
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensajes
        '
        Me.sbpMensajes.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensajes.Width = 393
        '
        'pnlBotones
        '
        Me.pnlBotones.Controls.Add(Me.btnAnterior)
        Me.pnlBotones.Controls.Add(Me.btnCancelar)
        Me.pnlBotones.Controls.Add(Me.btnFinalizar)
        Me.pnlBotones.Controls.Add(Me.btnSiguiente)
        Me.pnlBotones.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBotones.Location = New System.Drawing.Point(0, 406)
        Me.pnlBotones.Name = "pnlBotones"
        Me.pnlBotones.Size = New System.Drawing.Size(512, 48)
        Me.pnlBotones.TabIndex = 5
        '
        'btnAnterior
        '
        Me.btnAnterior.Image = CType(resources.GetObject("btnAnterior.Image"), System.Drawing.Image)
        Me.btnAnterior.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAnterior.Location = New System.Drawing.Point(64, 8)
        Me.btnAnterior.Name = "btnAnterior"
        Me.btnAnterior.Size = New System.Drawing.Size(104, 32)
        Me.btnAnterior.TabIndex = 20
        Me.btnAnterior.Text = "       &Anterior"
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(400, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(104, 32)
        Me.btnCancelar.TabIndex = 23
        Me.btnCancelar.Text = "       &Cancelar"
        '
        'btnFinalizar
        '
        Me.btnFinalizar.Image = CType(resources.GetObject("btnFinalizar.Image"), System.Drawing.Image)
        Me.btnFinalizar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnFinalizar.Location = New System.Drawing.Point(288, 8)
        Me.btnFinalizar.Name = "btnFinalizar"
        Me.btnFinalizar.Size = New System.Drawing.Size(104, 32)
        Me.btnFinalizar.TabIndex = 22
        Me.btnFinalizar.Text = "       &Finalizar"
        '
        'btnSiguiente
        '
        Me.btnSiguiente.Image = CType(resources.GetObject("btnSiguiente.Image"), System.Drawing.Image)
        Me.btnSiguiente.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSiguiente.Location = New System.Drawing.Point(176, 8)
        Me.btnSiguiente.Name = "btnSiguiente"
        Me.btnSiguiente.Size = New System.Drawing.Size(104, 32)
        Me.btnSiguiente.TabIndex = 21
        Me.btnSiguiente.Text = "    Siguiente"
        Me.btnSiguiente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlPantalla1
        '
        Me.pnlPantalla1.BackColor = System.Drawing.Color.White
        Me.pnlPantalla1.Controls.Add(Me.GroupBox2)
        Me.pnlPantalla1.Location = New System.Drawing.Point(0, 0)
        Me.pnlPantalla1.Name = "pnlPantalla1"
        Me.pnlPantalla1.Size = New System.Drawing.Size(512, 408)
        Me.pnlPantalla1.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.PictureBox1)
        Me.GroupBox2.Location = New System.Drawing.Point(0, -5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(512, 413)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(192, 144)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(280, 72)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "Este asistente permite configurar las conexiones a las bases de datos del sistema" & _
            " ESPIRIT. Este asistente también puede validar y actualizar las estructuras de la" & _
            "s bases de datos del sistema."
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial Rounded MT Bold", 12.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(192, 32)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(304, 56)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "Asistente para configuración de conexiones ESPIRIT."
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(0, 32)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(168, 368)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'pnlPantalla2
        '
        Me.pnlPantalla2.Controls.Add(Me.Panel2)
        Me.pnlPantalla2.Controls.Add(Me.GroupBox1)
        Me.pnlPantalla2.Location = New System.Drawing.Point(0, 0)
        Me.pnlPantalla2.Name = "pnlPantalla2"
        Me.pnlPantalla2.Size = New System.Drawing.Size(512, 408)
        Me.pnlPantalla2.TabIndex = 2
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(512, 48)
        Me.Panel2.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(40, 27)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(288, 16)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Seleccione las bases de datos del sistema."
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(16, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(248, 16)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Seleccionar un origen de datos"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.chkEstuder)
        Me.GroupBox1.Controls.Add(Me.chkPass)
        Me.GroupBox1.Controls.Add(Me.chkSistema)
        Me.GroupBox1.Controls.Add(Me.btnActualiza3)
        Me.GroupBox1.Controls.Add(Me.btnActualiza2)
        Me.GroupBox1.Controls.Add(Me.btnActualiza1)
        Me.GroupBox1.Controls.Add(Me.btnProbar)
        Me.GroupBox1.Controls.Add(Me.Panel5)
        Me.GroupBox1.Controls.Add(Me.picIcono)
        Me.GroupBox1.Controls.Add(Me.cmbEstuder)
        Me.GroupBox1.Controls.Add(Me.cmbPass)
        Me.GroupBox1.Controls.Add(Me.cmbEspirit)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.txtPass)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txtLogin)
        Me.GroupBox1.Controls.Add(Me.RadioButton2)
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Panel3)
        Me.GroupBox1.Controls.Add(Me.pnlLinea1)
        Me.GroupBox1.Controls.Add(Me.txtServidor)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 43)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(512, 365)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'Label15
        '
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label15.Location = New System.Drawing.Point(440, 216)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(48, 16)
        Me.Label15.TabIndex = 49
        Me.Label15.Text = "Ver. DB"
        '
        'chkEstuder
        '
        Me.chkEstuder.Location = New System.Drawing.Point(456, 292)
        Me.chkEstuder.Name = "chkEstuder"
        Me.chkEstuder.Size = New System.Drawing.Size(16, 16)
        Me.chkEstuder.TabIndex = 48
        Me.chkEstuder.Text = "CheckBox3"
        '
        'chkPass
        '
        Me.chkPass.Location = New System.Drawing.Point(456, 268)
        Me.chkPass.Name = "chkPass"
        Me.chkPass.Size = New System.Drawing.Size(16, 16)
        Me.chkPass.TabIndex = 47
        Me.chkPass.Text = "CheckBox2"
        '
        'chkSistema
        '
        Me.chkSistema.Location = New System.Drawing.Point(456, 243)
        Me.chkSistema.Name = "chkSistema"
        Me.chkSistema.Size = New System.Drawing.Size(16, 16)
        Me.chkSistema.TabIndex = 46
        Me.chkSistema.Text = "CheckBox1"
        '
        'btnActualiza3
        '
        Me.btnActualiza3.Location = New System.Drawing.Point(400, 288)
        Me.btnActualiza3.Name = "btnActualiza3"
        Me.btnActualiza3.Size = New System.Drawing.Size(24, 21)
        Me.btnActualiza3.TabIndex = 22
        Me.btnActualiza3.Text = "..."
        '
        'btnActualiza2
        '
        Me.btnActualiza2.Location = New System.Drawing.Point(400, 263)
        Me.btnActualiza2.Name = "btnActualiza2"
        Me.btnActualiza2.Size = New System.Drawing.Size(24, 21)
        Me.btnActualiza2.TabIndex = 21
        Me.btnActualiza2.Text = "..."
        '
        'btnActualiza1
        '
        Me.btnActualiza1.Location = New System.Drawing.Point(400, 238)
        Me.btnActualiza1.Name = "btnActualiza1"
        Me.btnActualiza1.Size = New System.Drawing.Size(24, 21)
        Me.btnActualiza1.TabIndex = 20
        Me.btnActualiza1.Text = "..."
        '
        'btnProbar
        '
        Me.btnProbar.Location = New System.Drawing.Point(32, 328)
        Me.btnProbar.Name = "btnProbar"
        Me.btnProbar.Size = New System.Drawing.Size(448, 24)
        Me.btnProbar.TabIndex = 18
        Me.btnProbar.Text = "Probar Connección"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(16, 320)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(480, 4)
        Me.Panel5.TabIndex = 45
        '
        'picIcono
        '
        Me.picIcono.Image = CType(resources.GetObject("picIcono.Image"), System.Drawing.Image)
        Me.picIcono.Location = New System.Drawing.Point(40, 22)
        Me.picIcono.Name = "picIcono"
        Me.picIcono.Size = New System.Drawing.Size(48, 40)
        Me.picIcono.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picIcono.TabIndex = 44
        Me.picIcono.TabStop = False
        '
        'cmbEstuder
        '
        Me.cmbEstuder.Location = New System.Drawing.Point(224, 287)
        Me.cmbEstuder.Name = "cmbEstuder"
        Me.cmbEstuder.Size = New System.Drawing.Size(168, 22)
        Me.cmbEstuder.TabIndex = 17
        '
        'cmbPass
        '
        Me.cmbPass.Location = New System.Drawing.Point(224, 262)
        Me.cmbPass.Name = "cmbPass"
        Me.cmbPass.Size = New System.Drawing.Size(168, 22)
        Me.cmbPass.TabIndex = 16
        '
        'cmbEspirit
        '
        Me.cmbEspirit.Location = New System.Drawing.Point(224, 237)
        Me.cmbEspirit.Name = "cmbEspirit"
        Me.cmbEspirit.Size = New System.Drawing.Size(168, 22)
        Me.cmbEspirit.TabIndex = 15
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(96, 289)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(73, 16)
        Me.Label8.TabIndex = 43
        Me.Label8.Text = "BD Estuder :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(96, 265)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 16)
        Me.Label7.TabIndex = 42
        Me.Label7.Text = "BD Passwords :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(96, 240)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(74, 16)
        Me.Label6.TabIndex = 40
        Me.Label6.Text = "BD Sistema :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 216)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 16)
        Me.Label5.TabIndex = 37
        Me.Label5.Text = "Catálogos :"
        '
        'txtPass
        '
        Me.txtPass.Location = New System.Drawing.Point(221, 175)
        Me.txtPass.MaxLength = 15
        Me.txtPass.Name = "txtPass"
        Me.txtPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPass.Size = New System.Drawing.Size(128, 20)
        Me.txtPass.TabIndex = 14
        Me.txtPass.Text = ""
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(136, 176)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 16)
        Me.Label4.TabIndex = 33
        Me.Label4.Text = "Contraseña :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(136, 152)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 16)
        Me.Label3.TabIndex = 31
        Me.Label3.Text = "Usuario :"
        '
        'txtLogin
        '
        Me.txtLogin.Location = New System.Drawing.Point(221, 150)
        Me.txtLogin.MaxLength = 15
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(128, 20)
        Me.txtLogin.TabIndex = 13
        Me.txtLogin.Text = ""
        '
        'RadioButton2
        '
        Me.RadioButton2.Checked = True
        Me.RadioButton2.Location = New System.Drawing.Point(96, 128)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(288, 16)
        Me.RadioButton2.TabIndex = 12
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "Autenticación SQL Server"
        '
        'RadioButton1
        '
        Me.RadioButton1.Enabled = False
        Me.RadioButton1.Location = New System.Drawing.Point(96, 104)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(288, 16)
        Me.RadioButton1.TabIndex = 11
        Me.RadioButton1.Text = "Autenticación Windows"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 16)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Conexión :"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Location = New System.Drawing.Point(16, 204)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(480, 4)
        Me.Panel3.TabIndex = 27
        '
        'pnlLinea1
        '
        Me.pnlLinea1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLinea1.Location = New System.Drawing.Point(16, 72)
        Me.pnlLinea1.Name = "pnlLinea1"
        Me.pnlLinea1.Size = New System.Drawing.Size(480, 4)
        Me.pnlLinea1.TabIndex = 26
        '
        'txtServidor
        '
        Me.txtServidor.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtServidor.Location = New System.Drawing.Point(192, 38)
        Me.txtServidor.MaxLength = 50
        Me.txtServidor.Name = "txtServidor"
        Me.txtServidor.Size = New System.Drawing.Size(256, 20)
        Me.txtServidor.TabIndex = 10
        Me.txtServidor.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(120, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 16)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Servidor :"
        '
        'pnlPantalla5
        '
        Me.pnlPantalla5.BackColor = System.Drawing.Color.White
        Me.pnlPantalla5.Controls.Add(Me.Panel4)
        Me.pnlPantalla5.Controls.Add(Me.GroupBox3)
        Me.pnlPantalla5.Location = New System.Drawing.Point(0, 0)
        Me.pnlPantalla5.Name = "pnlPantalla5"
        Me.pnlPantalla5.Size = New System.Drawing.Size(512, 408)
        Me.pnlPantalla5.TabIndex = 6
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Label13)
        Me.Panel4.Controls.Add(Me.Label14)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(512, 48)
        Me.Panel4.TabIndex = 0
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(40, 27)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(408, 16)
        Me.Label13.TabIndex = 3
        Me.Label13.Text = "Compruebe las opciones seleccionadas en el asistente y haga click en Finalizar."
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(16, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(195, 19)
        Me.Label14.TabIndex = 2
        Me.Label14.Text = "Finalización del asistente"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.rtxtResumen)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 43)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(512, 365)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        '
        'rtxtResumen
        '
        Me.rtxtResumen.Location = New System.Drawing.Point(16, 24)
        Me.rtxtResumen.Name = "rtxtResumen"
        Me.rtxtResumen.ReadOnly = True
        Me.rtxtResumen.Size = New System.Drawing.Size(480, 328)
        Me.rtxtResumen.TabIndex = 0
        Me.rtxtResumen.Text = "Haga click en Finalizar para guardar y ejecutar las siguientes acciones :"
        '
        'pnlPantalla7
        '
        Me.pnlPantalla7.BackColor = System.Drawing.Color.White
        Me.pnlPantalla7.Controls.Add(Me.Panel6)
        Me.pnlPantalla7.Controls.Add(Me.GroupBox4)
        Me.pnlPantalla7.Location = New System.Drawing.Point(0, 0)
        Me.pnlPantalla7.Name = "pnlPantalla7"
        Me.pnlPantalla7.Size = New System.Drawing.Size(512, 408)
        Me.pnlPantalla7.TabIndex = 7
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Label17)
        Me.Panel6.Controls.Add(Me.Label16)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(512, 48)
        Me.Panel6.TabIndex = 0
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(40, 27)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(368, 16)
        Me.Label17.TabIndex = 2
        Me.Label17.Text = "Haga clic en el botón Cancelar para interrumpir la operación."
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(16, 8)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(248, 16)
        Me.Label16.TabIndex = 1
        Me.Label16.Text = "Operación en curso..."
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label18)
        Me.GroupBox4.Controls.Add(Me.dgProcesos)
        Me.GroupBox4.Location = New System.Drawing.Point(0, 43)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(512, 365)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(16, 16)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(51, 16)
        Me.Label18.TabIndex = 1
        Me.Label18.Text = "Detalles :"
        '
        'dgProcesos
        '
        Me.dgProcesos.BackgroundColor = System.Drawing.Color.White
        Me.dgProcesos.CaptionVisible = False
        Me.dgProcesos.DataMember = ""
        Me.dgProcesos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgProcesos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgProcesos.Location = New System.Drawing.Point(16, 40)
        Me.dgProcesos.Name = "dgProcesos"
        Me.dgProcesos.RowHeadersVisible = False
        Me.dgProcesos.Size = New System.Drawing.Size(480, 312)
        Me.dgProcesos.TabIndex = 0
        Me.dgProcesos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgProcesos
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.MappingName = ""
        '
        'Icons
        '
        Me.Icons.ImageSize = New System.Drawing.Size(16, 16)
        Me.Icons.ImageStream = CType(resources.GetObject("Icons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Icons.TransparentColor = System.Drawing.Color.Transparent
        '
        'pnlPantalla3
        '
        Me.pnlPantalla3.Controls.Add(Me.Panel7)
        Me.pnlPantalla3.Controls.Add(Me.GroupBox5)
        Me.pnlPantalla3.Location = New System.Drawing.Point(0, 0)
        Me.pnlPantalla3.Name = "pnlPantalla3"
        Me.pnlPantalla3.Size = New System.Drawing.Size(512, 408)
        Me.pnlPantalla3.TabIndex = 8
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.White
        Me.Panel7.Controls.Add(Me.Label19)
        Me.Panel7.Controls.Add(Me.Label20)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(512, 48)
        Me.Panel7.TabIndex = 0
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(40, 27)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(288, 16)
        Me.Label19.TabIndex = 1
        Me.Label19.Text = "Información general del Proyecto."
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(16, 8)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(248, 16)
        Me.Label20.TabIndex = 0
        Me.Label20.Text = "Datos Generales"
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.Controls.Add(Me.txtNombreProyecto)
        Me.GroupBox5.Controls.Add(Me.Label21)
        Me.GroupBox5.Controls.Add(Me.Panel10)
        Me.GroupBox5.Location = New System.Drawing.Point(0, 43)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(512, 365)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        '
        'txtNombreProyecto
        '
        Me.txtNombreProyecto.Location = New System.Drawing.Point(160, 37)
        Me.txtNombreProyecto.Name = "txtNombreProyecto"
        Me.txtNombreProyecto.Size = New System.Drawing.Size(336, 20)
        Me.txtNombreProyecto.TabIndex = 47
        Me.txtNombreProyecto.Text = ""
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(24, 40)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(125, 16)
        Me.Label21.TabIndex = 46
        Me.Label21.Text = "Nombre del Proyecto :"
        '
        'Panel10
        '
        Me.Panel10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel10.Location = New System.Drawing.Point(16, 88)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(480, 4)
        Me.Panel10.TabIndex = 26
        '
        'NC000011
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(512, 478)
        Me.Controls.Add(Me.pnlPantalla7)
        Me.Controls.Add(Me.pnlPantalla5)
        Me.Controls.Add(Me.pnlPantalla3)
        Me.Controls.Add(Me.pnlPantalla2)
        Me.Controls.Add(Me.pnlPantalla1)
        Me.Controls.Add(Me.pnlBotones)
        Me.Controls.Add(Me.staBar)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "NC000011"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ESPIRIT"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensajes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones.ResumeLayout(False)
        Me.pnlPantalla1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.pnlPantalla2.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.pnlPantalla5.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.pnlPantalla7.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.dgProcesos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPantalla3.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
