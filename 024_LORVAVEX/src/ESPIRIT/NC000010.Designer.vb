Namespace ESPIRIT
Partial Class NC000010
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnlLinea1 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensajes As System.Windows.Forms.StatusBarPanel
    Friend WithEvents txtServidor As System.Windows.Forms.TextBox
    Friend WithEvents txtLogin As System.Windows.Forms.TextBox
    Friend WithEvents txtPass As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmbEspirit As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPass As System.Windows.Forms.ComboBox
    Friend WithEvents cmbEstuder As System.Windows.Forms.ComboBox
    Friend WithEvents picIcono As System.Windows.Forms.PictureBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents btnProbar As System.Windows.Forms.Button
    Friend WithEvents pnlPantalla2 As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pnlPantalla1 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar1 As System.Windows.Forms.Button
    Friend WithEvents btnSiguiente1 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NC000010))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnProbar = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.picIcono = New System.Windows.Forms.PictureBox()
        Me.cmbEstuder = New System.Windows.Forms.ComboBox()
        Me.cmbPass = New System.Windows.Forms.ComboBox()
        Me.cmbEspirit = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPass = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtLogin = New System.Windows.Forms.TextBox()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.pnlLinea1 = New System.Windows.Forms.Panel()
        Me.txtServidor = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensajes = New System.Windows.Forms.StatusBarPanel()
        Me.pnlPantalla2 = New System.Windows.Forms.Panel()
        Me.pnlPantalla1 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.btnCancelar1 = New System.Windows.Forms.Button()
        Me.btnSiguiente1 = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensajes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPantalla2.SuspendLayout()
        Me.pnlPantalla1.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lblTitle)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(496, 32)
        Me.Panel1.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(494, 30)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "CONFIGURACIÓN DE SERVIDOR"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Button3)
        Me.Panel2.Controls.Add(Me.Button2)
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.btnProbar)
        Me.Panel2.Controls.Add(Me.Panel5)
        Me.Panel2.Controls.Add(Me.picIcono)
        Me.Panel2.Controls.Add(Me.cmbEstuder)
        Me.Panel2.Controls.Add(Me.cmbPass)
        Me.Panel2.Controls.Add(Me.cmbEspirit)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.txtPass)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.txtLogin)
        Me.Panel2.Controls.Add(Me.RadioButton2)
        Me.Panel2.Controls.Add(Me.RadioButton1)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.pnlLinea1)
        Me.Panel2.Controls.Add(Me.txtServidor)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(0, 40)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(496, 344)
        Me.Panel2.TabIndex = 5
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(392, 273)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(24, 21)
        Me.Button3.TabIndex = 24
        Me.Button3.Text = "..."
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(392, 246)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(24, 21)
        Me.Button2.TabIndex = 23
        Me.Button2.Text = "..."
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(392, 219)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(24, 21)
        Me.Button1.TabIndex = 22
        Me.Button1.Text = "..."
        '
        'btnProbar
        '
        Me.btnProbar.Location = New System.Drawing.Point(24, 312)
        Me.btnProbar.Name = "btnProbar"
        Me.btnProbar.Size = New System.Drawing.Size(448, 24)
        Me.btnProbar.TabIndex = 14
        Me.btnProbar.Text = "Probar Connección"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(8, 301)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(480, 4)
        Me.Panel5.TabIndex = 21
        '
        'picIcono
        '
        Me.picIcono.Image = CType(resources.GetObject("picIcono.Image"), System.Drawing.Image)
        Me.picIcono.Location = New System.Drawing.Point(40, 11)
        Me.picIcono.Name = "picIcono"
        Me.picIcono.Size = New System.Drawing.Size(32, 32)
        Me.picIcono.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picIcono.TabIndex = 19
        Me.picIcono.TabStop = False
        '
        'cmbEstuder
        '
        Me.cmbEstuder.Location = New System.Drawing.Point(216, 272)
        Me.cmbEstuder.Name = "cmbEstuder"
        Me.cmbEstuder.Size = New System.Drawing.Size(168, 23)
        Me.cmbEstuder.TabIndex = 13
        '
        'cmbPass
        '
        Me.cmbPass.Location = New System.Drawing.Point(216, 245)
        Me.cmbPass.Name = "cmbPass"
        Me.cmbPass.Size = New System.Drawing.Size(168, 23)
        Me.cmbPass.TabIndex = 12
        '
        'cmbEspirit
        '
        Me.cmbEspirit.Location = New System.Drawing.Point(216, 218)
        Me.cmbEspirit.Name = "cmbEspirit"
        Me.cmbEspirit.Size = New System.Drawing.Size(168, 23)
        Me.cmbEspirit.TabIndex = 11
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(88, 272)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 17)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "BD Estuder :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(88, 248)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(99, 17)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "BD Passwords :"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(88, 224)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(81, 17)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "BD Sistema :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 200)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 17)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Catálogos :"
        '
        'txtPass
        '
        Me.txtPass.Location = New System.Drawing.Point(213, 158)
        Me.txtPass.MaxLength = 15
        Me.txtPass.Name = "txtPass"
        Me.txtPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPass.Size = New System.Drawing.Size(128, 21)
        Me.txtPass.TabIndex = 10
        Me.txtPass.Text = ""
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(128, 160)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 17)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Contraseña :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(128, 136)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 17)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Usuario :"
        '
        'txtLogin
        '
        Me.txtLogin.Location = New System.Drawing.Point(213, 134)
        Me.txtLogin.MaxLength = 15
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(128, 21)
        Me.txtLogin.TabIndex = 9
        Me.txtLogin.Text = ""
        '
        'RadioButton2
        '
        Me.RadioButton2.Checked = True
        Me.RadioButton2.Location = New System.Drawing.Point(88, 112)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(288, 16)
        Me.RadioButton2.TabIndex = 8
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "Autenticación SQL Server"
        '
        'RadioButton1
        '
        Me.RadioButton1.Enabled = False
        Me.RadioButton1.Location = New System.Drawing.Point(88, 88)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(288, 16)
        Me.RadioButton1.TabIndex = 7
        Me.RadioButton1.Text = "Autenticación Windows"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 17)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Conexión :"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Location = New System.Drawing.Point(8, 190)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(480, 4)
        Me.Panel3.TabIndex = 3
        '
        'pnlLinea1
        '
        Me.pnlLinea1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLinea1.Location = New System.Drawing.Point(8, 53)
        Me.pnlLinea1.Name = "pnlLinea1"
        Me.pnlLinea1.Size = New System.Drawing.Size(480, 4)
        Me.pnlLinea1.TabIndex = 2
        '
        'txtServidor
        '
        Me.txtServidor.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtServidor.Location = New System.Drawing.Point(192, 21)
        Me.txtServidor.MaxLength = 50
        Me.txtServidor.Name = "txtServidor"
        Me.txtServidor.Size = New System.Drawing.Size(256, 21)
        Me.txtServidor.TabIndex = 6
        Me.txtServidor.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(112, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Servidor :"
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.Button4)
        Me.Panel4.Controls.Add(Me.btnCancelar)
        Me.Panel4.Controls.Add(Me.btnGuardar)
        Me.Panel4.Location = New System.Drawing.Point(152, 392)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(344, 48)
        Me.Panel4.TabIndex = 15
        '
        'Button4
        '
        Me.Button4.Image = CType(resources.GetObject("Button4.Image"), System.Drawing.Image)
        Me.Button4.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button4.Location = New System.Drawing.Point(120, 8)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(104, 32)
        Me.Button4.TabIndex = 18
        Me.Button4.Text = "    Siguiente"
        Me.Button4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(232, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(104, 32)
        Me.btnCancelar.TabIndex = 17
        Me.btnCancelar.Text = "       &Cancelar"
        '
        'btnGuardar
        '
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGuardar.Location = New System.Drawing.Point(8, 8)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(104, 32)
        Me.btnGuardar.TabIndex = 16
        Me.btnGuardar.Text = "       &Anterior"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 456)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensajes})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(514, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 3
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
        Me.sbpMensajes.Width = 395
        '
        'pnlPantalla2
        '
        Me.pnlPantalla2.Controls.Add(Me.Panel1)
        Me.pnlPantalla2.Controls.Add(Me.Panel2)
        Me.pnlPantalla2.Controls.Add(Me.Panel4)
        Me.pnlPantalla2.Location = New System.Drawing.Point(8, 8)
        Me.pnlPantalla2.Name = "pnlPantalla2"
        Me.pnlPantalla2.Size = New System.Drawing.Size(496, 440)
        Me.pnlPantalla2.TabIndex = 4
        '
        'pnlPantalla1
        '
        Me.pnlPantalla1.BackColor = System.Drawing.SystemColors.Control
        Me.pnlPantalla1.Controls.Add(Me.Panel6)
        Me.pnlPantalla1.Location = New System.Drawing.Point(8, 8)
        Me.pnlPantalla1.Name = "pnlPantalla1"
        Me.pnlPantalla1.Size = New System.Drawing.Size(496, 440)
        Me.pnlPantalla1.TabIndex = 0
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.Transparent
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.btnCancelar1)
        Me.Panel6.Controls.Add(Me.btnSiguiente1)
        Me.Panel6.Location = New System.Drawing.Point(264, 392)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(232, 48)
        Me.Panel6.TabIndex = 1
        '
        'btnCancelar1
        '
        Me.btnCancelar1.Image = CType(resources.GetObject("btnCancelar1.Image"), System.Drawing.Image)
        Me.btnCancelar1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar1.Location = New System.Drawing.Point(120, 8)
        Me.btnCancelar1.Name = "btnCancelar1"
        Me.btnCancelar1.Size = New System.Drawing.Size(104, 32)
        Me.btnCancelar1.TabIndex = 3
        Me.btnCancelar1.Text = "        &Cancelar"
        '
        'btnSiguiente1
        '
        Me.btnSiguiente1.Image = CType(resources.GetObject("btnSiguiente1.Image"), System.Drawing.Image)
        Me.btnSiguiente1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSiguiente1.Location = New System.Drawing.Point(8, 8)
        Me.btnSiguiente1.Name = "btnSiguiente1"
        Me.btnSiguiente1.Size = New System.Drawing.Size(104, 32)
        Me.btnSiguiente1.TabIndex = 2
        Me.btnSiguiente1.Text = "    Siguiente"
        Me.btnSiguiente1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NC000010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(514, 480)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.pnlPantalla2)
        Me.Controls.Add(Me.pnlPantalla1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC000010"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ESPIRIT"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensajes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPantalla2.ResumeLayout(False)
        Me.pnlPantalla1.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
