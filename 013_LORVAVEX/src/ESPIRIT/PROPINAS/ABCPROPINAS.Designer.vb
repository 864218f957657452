Namespace ESPIRIT.PROPINAS
Partial Class ABCPROPINAS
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

    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents tsCalendario As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgDatos2 As System.Windows.Forms.DataGrid
    Friend WithEvents tsCalendario2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents btnAgregar As System.Windows.Forms.Button
    Friend WithEvents pnlBotones2 As System.Windows.Forms.Panel
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtcveesc As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btncancel As System.Windows.Forms.Button
    Friend WithEvents txtnomesc As System.Windows.Forms.TextBox
    Friend WithEvents btnexp1 As System.Windows.Forms.Button
    Friend WithEvents btnBorrar2 As System.Windows.Forms.Button
    Friend WithEvents btnEditar2 As System.Windows.Forms.Button
    Friend WithEvents btnAgregar2 As System.Windows.Forms.Button
    Friend WithEvents btnexp2 As System.Windows.Forms.Button
    Friend WithEvents btncancel2 As System.Windows.Forms.Button
    Friend WithEvents btnGrabar2 As System.Windows.Forms.Button
    Friend WithEvents pnlBotones3 As System.Windows.Forms.Panel
    Friend WithEvents pnlBotones4 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtnomcarrera As System.Windows.Forms.TextBox
    Friend WithEvents txtcvecarrera As System.Windows.Forms.TextBox
    Friend WithEvents txtligaesc As System.Windows.Forms.TextBox
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ABCPROPINAS))
        Me.dgDatos = New System.Windows.Forms.DataGrid
        Me.tsCalendario = New System.Windows.Forms.DataGridTableStyle
        Me.dgDatos2 = New System.Windows.Forms.DataGrid
        Me.tsCalendario2 = New System.Windows.Forms.DataGridTableStyle
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label7 = New System.Windows.Forms.Label
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnBorrar = New System.Windows.Forms.Button
        Me.btnEditar = New System.Windows.Forms.Button
        Me.btnAgregar = New System.Windows.Forms.Button
        Me.btnexp1 = New System.Windows.Forms.Button
        Me.pnlBotones2 = New System.Windows.Forms.Panel
        Me.btncancel = New System.Windows.Forms.Button
        Me.btnGrabar = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtcveesc = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtnomesc = New System.Windows.Forms.TextBox
        Me.pnlBotones3 = New System.Windows.Forms.Panel
        Me.btnBorrar2 = New System.Windows.Forms.Button
        Me.btnEditar2 = New System.Windows.Forms.Button
        Me.btnAgregar2 = New System.Windows.Forms.Button
        Me.btnexp2 = New System.Windows.Forms.Button
        Me.pnlBotones4 = New System.Windows.Forms.Panel
        Me.btncancel2 = New System.Windows.Forms.Button
        Me.btnGrabar2 = New System.Windows.Forms.Button
        Me.txtnomcarrera = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtcvecarrera = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtligaesc = New System.Windows.Forms.TextBox
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgDatos2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.pnlBotones2.SuspendLayout()
        Me.pnlBotones3.SuspendLayout()
        Me.pnlBotones4.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 48)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.Size = New System.Drawing.Size(256, 64)
        Me.dgDatos.TabIndex = 0
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCalendario})
        '
        'tsCalendario
        '
        Me.tsCalendario.DataGrid = Me.dgDatos
        Me.tsCalendario.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsCalendario.MappingName = ""
        '
        'dgDatos2
        '
        Me.dgDatos2.CaptionVisible = False
        Me.dgDatos2.DataMember = ""
        Me.dgDatos2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos2.Location = New System.Drawing.Point(8, 232)
        Me.dgDatos2.Name = "dgDatos2"
        Me.dgDatos2.Size = New System.Drawing.Size(256, 160)
        Me.dgDatos2.TabIndex = 96
        Me.dgDatos2.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCalendario2})
        '
        'tsCalendario2
        '
        Me.tsCalendario2.DataGrid = Me.dgDatos2
        Me.tsCalendario2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsCalendario2.MappingName = ""
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnCancelar)
        Me.Panel1.Location = New System.Drawing.Point(216, 488)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(104, 48)
        Me.Panel1.TabIndex = 1
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(8, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(88, 32)
        Me.btnCancelar.TabIndex = 7
        Me.btnCancelar.Text = "       &Cerrar"
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label7)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(312, 32)
        Me.Panel3.TabIndex = 88
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label7.Location = New System.Drawing.Point(0, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(310, 30)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "ABC DE PROPINAS"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 542)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(326, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 89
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
        Me.sbpMensaje.Width = 207
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Controls.Add(Me.btnBorrar)
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Controls.Add(Me.btnAgregar)
        Me.pnlBotones1.Controls.Add(Me.btnexp1)
        Me.pnlBotones1.Location = New System.Drawing.Point(264, 48)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(40, 176)
        Me.pnlBotones1.TabIndex = 90
        '
        'btnBorrar
        '
        Me.btnBorrar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnBorrar.Enabled = False
        Me.btnBorrar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
        Me.btnBorrar.Location = New System.Drawing.Point(0, 80)
        Me.btnBorrar.Name = "btnBorrar"
        Me.btnBorrar.Size = New System.Drawing.Size(40, 40)
        Me.btnBorrar.TabIndex = 10
        '
        'btnEditar
        '
        Me.btnEditar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnEditar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.Location = New System.Drawing.Point(0, 40)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(40, 40)
        Me.btnEditar.TabIndex = 5
        '
        'btnAgregar
        '
        Me.btnAgregar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnAgregar.Enabled = False
        Me.btnAgregar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAgregar.Image = CType(resources.GetObject("btnAgregar.Image"), System.Drawing.Image)
        Me.btnAgregar.Location = New System.Drawing.Point(0, 0)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(40, 40)
        Me.btnAgregar.TabIndex = 0
        '
        'btnexp1
        '
        Me.btnexp1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnexp1.Image = CType(resources.GetObject("btnexp1.Image"), System.Drawing.Image)
        Me.btnexp1.Location = New System.Drawing.Point(0, 128)
        Me.btnexp1.Name = "btnexp1"
        Me.btnexp1.Size = New System.Drawing.Size(40, 40)
        Me.btnexp1.TabIndex = 96
        '
        'pnlBotones2
        '
        Me.pnlBotones2.Controls.Add(Me.btncancel)
        Me.pnlBotones2.Controls.Add(Me.btnGrabar)
        Me.pnlBotones2.Location = New System.Drawing.Point(280, 48)
        Me.pnlBotones2.Name = "pnlBotones2"
        Me.pnlBotones2.Size = New System.Drawing.Size(40, 176)
        Me.pnlBotones2.TabIndex = 91
        Me.pnlBotones2.Visible = False
        '
        'btncancel
        '
        Me.btncancel.Dock = System.Windows.Forms.DockStyle.Top
        Me.btncancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btncancel.Image = CType(resources.GetObject("btncancel.Image"), System.Drawing.Image)
        Me.btncancel.Location = New System.Drawing.Point(0, 40)
        Me.btncancel.Name = "btncancel"
        Me.btncancel.Size = New System.Drawing.Size(40, 40)
        Me.btncancel.TabIndex = 1
        '
        'btnGrabar
        '
        Me.btnGrabar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnGrabar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
        Me.btnGrabar.Location = New System.Drawing.Point(0, 0)
        Me.btnGrabar.Name = "btnGrabar"
        Me.btnGrabar.Size = New System.Drawing.Size(40, 40)
        Me.btnGrabar.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 23)
        Me.Label1.TabIndex = 92
        Me.Label1.Text = "Descripcion:"
        Me.Label1.Visible = False
        '
        'txtcveesc
        '
        Me.txtcveesc.Location = New System.Drawing.Point(88, 120)
        Me.txtcveesc.Name = "txtcveesc"
        Me.txtcveesc.Size = New System.Drawing.Size(96, 21)
        Me.txtcveesc.TabIndex = 93
        Me.txtcveesc.Text = ""
        Me.txtcveesc.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 144)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 23)
        Me.Label2.TabIndex = 94
        Me.Label2.Text = "Porcentaje:"
        Me.Label2.Visible = False
        '
        'txtnomesc
        '
        Me.txtnomesc.Location = New System.Drawing.Point(88, 144)
        Me.txtnomesc.Name = "txtnomesc"
        Me.txtnomesc.Size = New System.Drawing.Size(96, 21)
        Me.txtnomesc.TabIndex = 95
        Me.txtnomesc.Text = ""
        Me.txtnomesc.Visible = False
        '
        'pnlBotones3
        '
        Me.pnlBotones3.Controls.Add(Me.btnBorrar2)
        Me.pnlBotones3.Controls.Add(Me.btnEditar2)
        Me.pnlBotones3.Controls.Add(Me.btnAgregar2)
        Me.pnlBotones3.Controls.Add(Me.btnexp2)
        Me.pnlBotones3.Location = New System.Drawing.Point(264, 232)
        Me.pnlBotones3.Name = "pnlBotones3"
        Me.pnlBotones3.Size = New System.Drawing.Size(40, 176)
        Me.pnlBotones3.TabIndex = 97
        '
        'btnBorrar2
        '
        Me.btnBorrar2.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnBorrar2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBorrar2.Image = CType(resources.GetObject("btnBorrar2.Image"), System.Drawing.Image)
        Me.btnBorrar2.Location = New System.Drawing.Point(0, 80)
        Me.btnBorrar2.Name = "btnBorrar2"
        Me.btnBorrar2.Size = New System.Drawing.Size(40, 40)
        Me.btnBorrar2.TabIndex = 10
        '
        'btnEditar2
        '
        Me.btnEditar2.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnEditar2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditar2.Image = CType(resources.GetObject("btnEditar2.Image"), System.Drawing.Image)
        Me.btnEditar2.Location = New System.Drawing.Point(0, 40)
        Me.btnEditar2.Name = "btnEditar2"
        Me.btnEditar2.Size = New System.Drawing.Size(40, 40)
        Me.btnEditar2.TabIndex = 5
        '
        'btnAgregar2
        '
        Me.btnAgregar2.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnAgregar2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAgregar2.Image = CType(resources.GetObject("btnAgregar2.Image"), System.Drawing.Image)
        Me.btnAgregar2.Location = New System.Drawing.Point(0, 0)
        Me.btnAgregar2.Name = "btnAgregar2"
        Me.btnAgregar2.Size = New System.Drawing.Size(40, 40)
        Me.btnAgregar2.TabIndex = 0
        '
        'btnexp2
        '
        Me.btnexp2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnexp2.Image = CType(resources.GetObject("btnexp2.Image"), System.Drawing.Image)
        Me.btnexp2.Location = New System.Drawing.Point(0, 128)
        Me.btnexp2.Name = "btnexp2"
        Me.btnexp2.Size = New System.Drawing.Size(40, 40)
        Me.btnexp2.TabIndex = 96
        '
        'pnlBotones4
        '
        Me.pnlBotones4.Controls.Add(Me.btncancel2)
        Me.pnlBotones4.Controls.Add(Me.btnGrabar2)
        Me.pnlBotones4.Location = New System.Drawing.Point(280, 232)
        Me.pnlBotones4.Name = "pnlBotones4"
        Me.pnlBotones4.Size = New System.Drawing.Size(40, 176)
        Me.pnlBotones4.TabIndex = 98
        Me.pnlBotones4.Visible = False
        '
        'btncancel2
        '
        Me.btncancel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.btncancel2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btncancel2.Image = CType(resources.GetObject("btncancel2.Image"), System.Drawing.Image)
        Me.btncancel2.Location = New System.Drawing.Point(0, 40)
        Me.btncancel2.Name = "btncancel2"
        Me.btncancel2.Size = New System.Drawing.Size(40, 40)
        Me.btncancel2.TabIndex = 1
        '
        'btnGrabar2
        '
        Me.btnGrabar2.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnGrabar2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGrabar2.Image = CType(resources.GetObject("btnGrabar2.Image"), System.Drawing.Image)
        Me.btnGrabar2.Location = New System.Drawing.Point(0, 0)
        Me.btnGrabar2.Name = "btnGrabar2"
        Me.btnGrabar2.Size = New System.Drawing.Size(40, 40)
        Me.btnGrabar2.TabIndex = 0
        '
        'txtnomcarrera
        '
        Me.txtnomcarrera.Location = New System.Drawing.Point(152, 432)
        Me.txtnomcarrera.Name = "txtnomcarrera"
        Me.txtnomcarrera.Size = New System.Drawing.Size(80, 21)
        Me.txtnomcarrera.TabIndex = 102
        Me.txtnomcarrera.Text = ""
        Me.txtnomcarrera.Visible = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 432)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 23)
        Me.Label3.TabIndex = 101
        Me.Label3.Text = "Puntuacion:"
        Me.Label3.Visible = False
        '
        'txtcvecarrera
        '
        Me.txtcvecarrera.Location = New System.Drawing.Point(152, 400)
        Me.txtcvecarrera.Name = "txtcvecarrera"
        Me.txtcvecarrera.Size = New System.Drawing.Size(80, 21)
        Me.txtcvecarrera.TabIndex = 100
        Me.txtcvecarrera.Text = ""
        Me.txtcvecarrera.Visible = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 400)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 23)
        Me.Label4.TabIndex = 99
        Me.Label4.Text = "CaracterTipoTrab:"
        Me.Label4.Visible = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 464)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(136, 23)
        Me.Label5.TabIndex = 103
        Me.Label5.Text = "Porcentaje:"
        Me.Label5.Visible = False
        '
        'txtligaesc
        '
        Me.txtligaesc.Location = New System.Drawing.Point(152, 464)
        Me.txtligaesc.Name = "txtligaesc"
        Me.txtligaesc.Size = New System.Drawing.Size(80, 21)
        Me.txtligaesc.TabIndex = 104
        Me.txtligaesc.Text = ""
        Me.txtligaesc.Visible = False
        '
        'ABCPROPINAS
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(326, 566)
        Me.Controls.Add(Me.txtligaesc)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtnomcarrera)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtcvecarrera)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.pnlBotones4)
        Me.Controls.Add(Me.pnlBotones3)
        Me.Controls.Add(Me.dgDatos2)
        Me.Controls.Add(Me.txtnomesc)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtcveesc)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnlBotones2)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.dgDatos)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ABCPROPINAS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ESPIRIT"
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgDatos2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.pnlBotones2.ResumeLayout(False)
        Me.pnlBotones3.ResumeLayout(False)
        Me.pnlBotones4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
