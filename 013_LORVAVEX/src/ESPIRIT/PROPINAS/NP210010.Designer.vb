Namespace ESPIRIT.PROPINAS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NP210010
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
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblClave As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTotal As System.Windows.Forms.TextBox
    Friend WithEvents dgAusentismos As System.Windows.Forms.DataGrid
    Friend WithEvents tpAusentismos As System.Windows.Forms.TabPage
    Friend WithEvents tpMovimientos As System.Windows.Forms.TabPage
    Friend WithEvents dgMovimientos As System.Windows.Forms.DataGrid
    Friend WithEvents tsAusentismos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents tsMovimientos As System.Windows.Forms.DataGridTableStyle

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NP210010))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblClave = New System.Windows.Forms.Label
        Me.lblNombre = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnCerrar = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tpAusentismos = New System.Windows.Forms.TabPage
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtTotal = New System.Windows.Forms.TextBox
        Me.dgAusentismos = New System.Windows.Forms.DataGrid
        Me.tpMovimientos = New System.Windows.Forms.TabPage
        Me.dgMovimientos = New System.Windows.Forms.DataGrid
        Me.tsAusentismos = New System.Windows.Forms.DataGridTableStyle
        Me.tsMovimientos = New System.Windows.Forms.DataGridTableStyle
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tpAusentismos.SuspendLayout()
        CType(Me.dgAusentismos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpMovimientos.SuspendLayout()
        CType(Me.dgMovimientos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.lblClave)
        Me.Panel1.Controls.Add(Me.lblNombre)
        Me.Panel1.Location = New System.Drawing.Point(8, 48)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(472, 48)
        Me.Panel1.TabIndex = 94
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(16, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 17)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "Empleado:"
        '
        'lblClave
        '
        Me.lblClave.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClave.Location = New System.Drawing.Point(88, 16)
        Me.lblClave.Name = "lblClave"
        Me.lblClave.Size = New System.Drawing.Size(72, 16)
        Me.lblClave.TabIndex = 1
        Me.lblClave.Text = "CLAVE"
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombre.Location = New System.Drawing.Point(168, 16)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(288, 16)
        Me.lblNombre.TabIndex = 28
        Me.lblNombre.Text = "NOMBRE"
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(472, 32)
        Me.Panel3.TabIndex = 95
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(470, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "AUSENTISMOS Y MOVIMIENTOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 428)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(486, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 96
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 136
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 350
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnCerrar)
        Me.pnlBotones1.Location = New System.Drawing.Point(360, 376)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(120, 48)
        Me.pnlBotones1.TabIndex = 93
        '
        'btnCerrar
        '
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(8, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(104, 32)
        Me.btnCerrar.TabIndex = 2
        Me.btnCerrar.Text = "       &Salir"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tpAusentismos)
        Me.TabControl1.Controls.Add(Me.tpMovimientos)
        Me.TabControl1.Location = New System.Drawing.Point(8, 104)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(472, 264)
        Me.TabControl1.TabIndex = 97
        '
        'tpAusentismos
        '
        Me.tpAusentismos.Controls.Add(Me.Label3)
        Me.tpAusentismos.Controls.Add(Me.txtTotal)
        Me.tpAusentismos.Controls.Add(Me.dgAusentismos)
        Me.tpAusentismos.Location = New System.Drawing.Point(4, 24)
        Me.tpAusentismos.Name = "tpAusentismos"
        Me.tpAusentismos.Size = New System.Drawing.Size(464, 236)
        Me.tpAusentismos.TabIndex = 0
        Me.tpAusentismos.Text = "Ausentismos"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(312, 214)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 16)
        Me.Label3.TabIndex = 91
        Me.Label3.Text = "Total :"
        '
        'txtTotal
        '
        Me.txtTotal.BackColor = System.Drawing.Color.White
        Me.txtTotal.Location = New System.Drawing.Point(360, 208)
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.ReadOnly = True
        Me.txtTotal.Size = New System.Drawing.Size(96, 21)
        Me.txtTotal.TabIndex = 90
        Me.txtTotal.Text = ""
        Me.txtTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dgAusentismos
        '
        Me.dgAusentismos.CaptionVisible = False
        Me.dgAusentismos.DataMember = ""
        Me.dgAusentismos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgAusentismos.Location = New System.Drawing.Point(8, 8)
        Me.dgAusentismos.Name = "dgAusentismos"
        Me.dgAusentismos.ReadOnly = True
        Me.dgAusentismos.Size = New System.Drawing.Size(448, 192)
        Me.dgAusentismos.TabIndex = 89
        Me.dgAusentismos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsAusentismos})
        '
        'tpMovimientos
        '
        Me.tpMovimientos.Controls.Add(Me.dgMovimientos)
        Me.tpMovimientos.Location = New System.Drawing.Point(4, 24)
        Me.tpMovimientos.Name = "tpMovimientos"
        Me.tpMovimientos.Size = New System.Drawing.Size(464, 236)
        Me.tpMovimientos.TabIndex = 1
        Me.tpMovimientos.Text = "Movimientos"
        '
        'dgMovimientos
        '
        Me.dgMovimientos.CaptionVisible = False
        Me.dgMovimientos.DataMember = ""
        Me.dgMovimientos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgMovimientos.Location = New System.Drawing.Point(8, 8)
        Me.dgMovimientos.Name = "dgMovimientos"
        Me.dgMovimientos.ReadOnly = True
        Me.dgMovimientos.Size = New System.Drawing.Size(448, 224)
        Me.dgMovimientos.TabIndex = 90
        Me.dgMovimientos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsMovimientos})
        '
        'tsAusentismos
        '
        Me.tsAusentismos.DataGrid = Me.dgAusentismos
        Me.tsAusentismos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsAusentismos.MappingName = ""
        '
        'tsMovimientos
        '
        Me.tsMovimientos.DataGrid = Me.dgMovimientos
        Me.tsMovimientos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsMovimientos.MappingName = ""
        '
        'NP210010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(486, 452)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NP210010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NP210010"
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.tpAusentismos.ResumeLayout(False)
        CType(Me.dgAusentismos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpMovimientos.ResumeLayout(False)
        CType(Me.dgMovimientos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
