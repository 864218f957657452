Namespace ESPIRIT.REPSUPERVISOR
    Partial Public Class OpcionesMenu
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
        Friend WithEvents staBar As System.Windows.Forms.StatusBar
        Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
        Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
        Friend WithEvents lblvalida As System.Windows.Forms.Label
        Friend WithEvents tmrMsj As System.Windows.Forms.Timer
        Friend WithEvents pnlDatos As System.Windows.Forms.Panel
        Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
        Friend WithEvents btnCatProductos As System.Windows.Forms.Button
        Friend WithEvents tsDatosProductos As System.Windows.Forms.DataGridTableStyle
        Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
        Friend WithEvents txtFClave As System.Windows.Forms.TextBox
        Friend WithEvents Label10 As System.Windows.Forms.Label
        Friend WithEvents txtFMov As System.Windows.Forms.TextBox
        Friend WithEvents Label11 As System.Windows.Forms.Label
        Friend WithEvents btnExportar As System.Windows.Forms.Button
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(OpcionesMenu))
            Me.Panel1 = New System.Windows.Forms.Panel
            Me.Label1 = New System.Windows.Forms.Label
            Me.staBar = New System.Windows.Forms.StatusBar
            Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
            Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
            Me.lblvalida = New System.Windows.Forms.Label
            Me.tmrMsj = New System.Windows.Forms.Timer(Me.components)
            Me.pnlDatos = New System.Windows.Forms.Panel
            Me.Label11 = New System.Windows.Forms.Label
            Me.txtFMov = New System.Windows.Forms.TextBox
            Me.dgDatos = New System.Windows.Forms.DataGrid
            Me.tsDatosProductos = New System.Windows.Forms.DataGridTableStyle
            Me.PictureBox1 = New System.Windows.Forms.PictureBox
            Me.Label10 = New System.Windows.Forms.Label
            Me.txtFClave = New System.Windows.Forms.TextBox
            Me.btnExportar = New System.Windows.Forms.Button
            Me.btnCatProductos = New System.Windows.Forms.Button
            Me.Panel1.SuspendLayout()
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.pnlDatos.SuspendLayout()
            CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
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
            Me.Panel1.Size = New System.Drawing.Size(1014, 32)
            Me.Panel1.TabIndex = 34
            '
            'Label1
            '
            Me.Label1.BackColor = System.Drawing.Color.Transparent
            Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
            Me.Label1.Location = New System.Drawing.Point(0, 0)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(1012, 30)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "OPCIONES DEL MENU POR USUARIO"
            Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'staBar
            '
            Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.staBar.Location = New System.Drawing.Point(0, 475)
            Me.staBar.Name = "staBar"
            Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
            Me.staBar.ShowPanels = True
            Me.staBar.Size = New System.Drawing.Size(1030, 24)
            Me.staBar.SizingGrip = False
            Me.staBar.TabIndex = 90
            Me.staBar.Text = "staBar"
            '
            'sbpEsc
            '
            Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
            Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
            Me.sbpEsc.Text = "Msj."
            Me.sbpEsc.Width = 39
            '
            'sbpMensaje
            '
            Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
            Me.sbpMensaje.Width = 991
            '
            'lblvalida
            '
            Me.lblvalida.Location = New System.Drawing.Point(512, 56)
            Me.lblvalida.Name = "lblvalida"
            Me.lblvalida.Size = New System.Drawing.Size(24, 23)
            Me.lblvalida.TabIndex = 92
            '
            'tmrMsj
            '
            Me.tmrMsj.Interval = 2000
            '
            'pnlDatos
            '
            Me.pnlDatos.Controls.Add(Me.Label11)
            Me.pnlDatos.Controls.Add(Me.txtFMov)
            Me.pnlDatos.Controls.Add(Me.dgDatos)
            Me.pnlDatos.Controls.Add(Me.PictureBox1)
            Me.pnlDatos.Controls.Add(Me.Label10)
            Me.pnlDatos.Controls.Add(Me.txtFClave)
            Me.pnlDatos.Controls.Add(Me.btnExportar)
            Me.pnlDatos.Location = New System.Drawing.Point(8, 88)
            Me.pnlDatos.Name = "pnlDatos"
            Me.pnlDatos.Size = New System.Drawing.Size(1016, 384)
            Me.pnlDatos.TabIndex = 98
            '
            'Label11
            '
            Me.Label11.Location = New System.Drawing.Point(136, 336)
            Me.Label11.Name = "Label11"
            Me.Label11.Size = New System.Drawing.Size(80, 16)
            Me.Label11.TabIndex = 116
            Me.Label11.Text = "Iniciales"
            Me.Label11.Visible = False
            '
            'txtFMov
            '
            Me.txtFMov.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
            Me.txtFMov.Location = New System.Drawing.Point(136, 352)
            Me.txtFMov.Name = "txtFMov"
            Me.txtFMov.Size = New System.Drawing.Size(80, 20)
            Me.txtFMov.TabIndex = 116
            Me.txtFMov.Text = ""
            Me.txtFMov.Visible = False
            '
            'dgDatos
            '
            Me.dgDatos.CaptionVisible = False
            Me.dgDatos.DataMember = ""
            Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
            Me.dgDatos.Location = New System.Drawing.Point(0, 8)
            Me.dgDatos.Name = "dgDatos"
            Me.dgDatos.ReadOnly = True
            Me.dgDatos.RowHeadersVisible = False
            Me.dgDatos.Size = New System.Drawing.Size(1016, 328)
            Me.dgDatos.TabIndex = 1
            Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsDatosProductos})
            '
            'tsDatosProductos
            '
            Me.tsDatosProductos.DataGrid = Me.dgDatos
            Me.tsDatosProductos.HeaderForeColor = System.Drawing.SystemColors.ControlText
            Me.tsDatosProductos.MappingName = ""
            '
            'PictureBox1
            '
            Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
            Me.PictureBox1.Location = New System.Drawing.Point(8, 336)
            Me.PictureBox1.Name = "PictureBox1"
            Me.PictureBox1.Size = New System.Drawing.Size(40, 40)
            Me.PictureBox1.TabIndex = 99
            Me.PictureBox1.TabStop = False
            '
            'Label10
            '
            Me.Label10.Location = New System.Drawing.Point(56, 336)
            Me.Label10.Name = "Label10"
            Me.Label10.Size = New System.Drawing.Size(80, 16)
            Me.Label10.TabIndex = 101
            Me.Label10.Text = "Login"
            '
            'txtFClave
            '
            Me.txtFClave.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
            Me.txtFClave.Location = New System.Drawing.Point(56, 352)
            Me.txtFClave.Name = "txtFClave"
            Me.txtFClave.Size = New System.Drawing.Size(80, 20)
            Me.txtFClave.TabIndex = 115
            Me.txtFClave.Text = ""
            '
            'btnExportar
            '
            Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
            Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnExportar.Location = New System.Drawing.Point(152, 344)
            Me.btnExportar.Name = "btnExportar"
            Me.btnExportar.Size = New System.Drawing.Size(104, 32)
            Me.btnExportar.TabIndex = 99
            Me.btnExportar.Text = "       &Exportar"
            '
            'btnCatProductos
            '
            Me.btnCatProductos.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            Me.btnCatProductos.Image = CType(resources.GetObject("btnCatProductos.Image"), System.Drawing.Image)
            Me.btnCatProductos.Location = New System.Drawing.Point(8, 40)
            Me.btnCatProductos.Name = "btnCatProductos"
            Me.btnCatProductos.Size = New System.Drawing.Size(48, 48)
            Me.btnCatProductos.TabIndex = 3
            '
            'OpcionesMenu
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
            Me.ClientSize = New System.Drawing.Size(1030, 499)
            Me.Controls.Add(Me.pnlDatos)
            Me.Controls.Add(Me.lblvalida)
            Me.Controls.Add(Me.staBar)
            Me.Controls.Add(Me.Panel1)
            Me.Controls.Add(Me.btnCatProductos)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "OpcionesMenu"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "OpcionesMenu"
            Me.Panel1.ResumeLayout(False)
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
            Me.pnlDatos.ResumeLayout(False)
            CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
