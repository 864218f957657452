Namespace ZALBENO.REP_LORVEZA

    Partial Public Class NR870010
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents Panel3 As System.Windows.Forms.Panel
        Friend WithEvents btnCancelar As System.Windows.Forms.Button
        Friend WithEvents btnAceptar As System.Windows.Forms.Button
        Friend WithEvents staBar As System.Windows.Forms.StatusBar
        Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
        Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
        Friend WithEvents Panel2 As System.Windows.Forms.Panel
        Friend WithEvents pnlPrefiltro As System.Windows.Forms.Panel
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents cmbtipo As System.Windows.Forms.ComboBox
        Friend WithEvents Label7 As System.Windows.Forms.Label
        Friend WithEvents Panel4 As System.Windows.Forms.Panel
        Friend WithEvents Label8 As System.Windows.Forms.Label
        Friend WithEvents cmbTrabajadores As System.Windows.Forms.ComboBox
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents Panel5 As System.Windows.Forms.Panel
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NR870010))
            Me.Panel1 = New System.Windows.Forms.Panel()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.Panel3 = New System.Windows.Forms.Panel()
            Me.btnCancelar = New System.Windows.Forms.Button()
            Me.btnAceptar = New System.Windows.Forms.Button()
            Me.staBar = New System.Windows.Forms.StatusBar()
            Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
            Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
            Me.Panel2 = New System.Windows.Forms.Panel()
            Me.Panel4 = New System.Windows.Forms.Panel()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.cmbtipo = New System.Windows.Forms.ComboBox()
            Me.Label7 = New System.Windows.Forms.Label()
            Me.pnlPrefiltro = New System.Windows.Forms.Panel()
            Me.Label8 = New System.Windows.Forms.Label()
            Me.cmbTrabajadores = New System.Windows.Forms.ComboBox()
            Me.Label4 = New System.Windows.Forms.Label()
            Me.Panel5 = New System.Windows.Forms.Panel()
            Me.Panel1.SuspendLayout()
            Me.Panel3.SuspendLayout()
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.Panel2.SuspendLayout()
            Me.SuspendLayout()
            '
            'Panel1
            '
            Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
            Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel1.Controls.Add(Me.Label1)
            Me.Panel1.Location = New System.Drawing.Point(8, 8)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(600, 32)
            Me.Panel1.TabIndex = 8
            '
            'Label1
            '
            Me.Label1.BackColor = System.Drawing.Color.Transparent
            Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
            Me.Label1.Location = New System.Drawing.Point(0, 0)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(598, 30)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "PRENÓMINA"
            Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'Panel3
            '
            Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel3.Controls.Add(Me.btnCancelar)
            Me.Panel3.Controls.Add(Me.btnAceptar)
            Me.Panel3.Location = New System.Drawing.Point(392, 456)
            Me.Panel3.Name = "Panel3"
            Me.Panel3.Size = New System.Drawing.Size(216, 48)
            Me.Panel3.TabIndex = 5
            '
            'btnCancelar
            '
            Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancelar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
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
            Me.btnAceptar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
            Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
            Me.btnAceptar.Name = "btnAceptar"
            Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
            Me.btnAceptar.TabIndex = 6
            Me.btnAceptar.Text = "      &Aceptar"
            '
            'staBar
            '
            Me.staBar.Location = New System.Drawing.Point(0, 508)
            Me.staBar.Name = "staBar"
            Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
            Me.staBar.ShowPanels = True
            Me.staBar.Size = New System.Drawing.Size(614, 24)
            Me.staBar.SizingGrip = False
            Me.staBar.TabIndex = 11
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
            Me.sbpMensaje.Width = 495
            '
            'Panel2
            '
            Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Panel2.Controls.Add(Me.Label8)
            Me.Panel2.Controls.Add(Me.cmbTrabajadores)
            Me.Panel2.Controls.Add(Me.Label4)
            Me.Panel2.Controls.Add(Me.Panel5)
            Me.Panel2.Controls.Add(Me.Panel4)
            Me.Panel2.Controls.Add(Me.Label2)
            Me.Panel2.Controls.Add(Me.cmbtipo)
            Me.Panel2.Controls.Add(Me.Label7)
            Me.Panel2.Controls.Add(Me.pnlPrefiltro)
            Me.Panel2.Location = New System.Drawing.Point(8, 48)
            Me.Panel2.Name = "Panel2"
            Me.Panel2.Size = New System.Drawing.Size(600, 400)
            Me.Panel2.TabIndex = 2
            '
            'Panel4
            '
            Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.Panel4.Location = New System.Drawing.Point(8, 256)
            Me.Panel4.Name = "Panel4"
            Me.Panel4.Size = New System.Drawing.Size(584, 4)
            Me.Panel4.TabIndex = 56
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label2.Location = New System.Drawing.Point(32, 288)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(255, 17)
            Me.Label2.TabIndex = 55
            Me.Label2.Text = "Seleccione el Tipo de Nómina a Consultar:"
            Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'cmbtipo
            '
            Me.cmbtipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbtipo.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbtipo.ItemHeight = 15
            Me.cmbtipo.Items.AddRange(New Object() {"Calculada", "Cancelada", "Ambas"})
            Me.cmbtipo.Location = New System.Drawing.Point(128, 336)
            Me.cmbtipo.Name = "cmbtipo"
            Me.cmbtipo.Size = New System.Drawing.Size(152, 23)
            Me.cmbtipo.TabIndex = 3
            '
            'Label7
            '
            Me.Label7.AutoSize = True
            Me.Label7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label7.Location = New System.Drawing.Point(32, 342)
            Me.Label7.Name = "Label7"
            Me.Label7.Size = New System.Drawing.Size(87, 17)
            Me.Label7.TabIndex = 54
            Me.Label7.Text = "Tipo Nómina :"
            '
            'pnlPrefiltro
            '
            Me.pnlPrefiltro.Location = New System.Drawing.Point(0, 0)
            Me.pnlPrefiltro.Name = "pnlPrefiltro"
            Me.pnlPrefiltro.Size = New System.Drawing.Size(600, 256)
            Me.pnlPrefiltro.TabIndex = 1
            '
            'Label8
            '
            Me.Label8.AutoSize = True
            Me.Label8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label8.Location = New System.Drawing.Point(352, 288)
            Me.Label8.Name = "Label8"
            Me.Label8.Size = New System.Drawing.Size(202, 17)
            Me.Label8.TabIndex = 81
            Me.Label8.Text = "Seleccione el Tipo de Trabajador:"
            Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'cmbTrabajadores
            '
            Me.cmbTrabajadores.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbTrabajadores.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.cmbTrabajadores.ItemHeight = 15
            Me.cmbTrabajadores.Items.AddRange(New Object() {"Activos", "Inactivos", "Ambos"})
            Me.cmbTrabajadores.Location = New System.Drawing.Point(432, 336)
            Me.cmbTrabajadores.Name = "cmbTrabajadores"
            Me.cmbTrabajadores.Size = New System.Drawing.Size(144, 23)
            Me.cmbTrabajadores.TabIndex = 4
            '
            'Label4
            '
            Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label4.Location = New System.Drawing.Point(336, 342)
            Me.Label4.Name = "Label4"
            Me.Label4.Size = New System.Drawing.Size(88, 16)
            Me.Label4.TabIndex = 80
            Me.Label4.Text = "Trabajadores:"
            '
            'Panel5
            '
            Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.Panel5.Location = New System.Drawing.Point(312, 264)
            Me.Panel5.Name = "Panel5"
            Me.Panel5.Size = New System.Drawing.Size(4, 128)
            Me.Panel5.TabIndex = 78
            '
            'NR870010
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
            Me.CancelButton = Me.btnCancelar
            Me.ClientSize = New System.Drawing.Size(614, 532)
            Me.Controls.Add(Me.staBar)
            Me.Controls.Add(Me.Panel3)
            Me.Controls.Add(Me.Panel2)
            Me.Controls.Add(Me.Panel1)
            Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "NR870010"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "NR870010"
            Me.Panel1.ResumeLayout(False)
            Me.Panel3.ResumeLayout(False)
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
            Me.Panel2.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
