Namespace ZALBENO.CAPACITACION
Partial Class Trabincurso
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
	Friend WithEvents staBar As System.Windows.Forms.StatusBar
	Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
	Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
	Friend WithEvents Panel3 As System.Windows.Forms.Panel
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
	Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
	Friend WithEvents tsCursos As System.Windows.Forms.DataGridTableStyle
	Friend WithEvents btnEditar As System.Windows.Forms.Button
	Friend WithEvents btnSalir As System.Windows.Forms.Button
	Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Trabincurso))
		Me.staBar = New System.Windows.Forms.StatusBar()
		Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
		Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
		Me.Panel3 = New System.Windows.Forms.Panel()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.lnkAyuda = New System.Windows.Forms.LinkLabel()
		Me.dgDatos = New System.Windows.Forms.DataGrid()
		Me.tsCursos = New System.Windows.Forms.DataGridTableStyle()
		Me.btnEditar = New System.Windows.Forms.Button()
		Me.btnSalir = New System.Windows.Forms.Button()
		Me.pnlBotones1 = New System.Windows.Forms.Panel()
		CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Panel3.SuspendLayout()
		CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnlBotones1.SuspendLayout()
		Me.SuspendLayout()
		'
		'staBar
		'
		Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.staBar.Location = New System.Drawing.Point(0, 596)
		Me.staBar.Name = "staBar"
		Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
		Me.staBar.ShowPanels = True
		Me.staBar.Size = New System.Drawing.Size(782, 24)
		Me.staBar.SizingGrip = False
		Me.staBar.TabIndex = 104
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
		Me.sbpMensaje.Width = 646
		'
		'Panel3
		'
		Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
		Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel3.Controls.Add(Me.Label1)
		Me.Panel3.Controls.Add(Me.lnkAyuda)
		Me.Panel3.Location = New System.Drawing.Point(8, 8)
		Me.Panel3.Name = "Panel3"
		Me.Panel3.Size = New System.Drawing.Size(766, 32)
		Me.Panel3.TabIndex = 103
		'
		'Label1
		'
		Me.Label1.BackColor = System.Drawing.Color.Transparent
		Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
		Me.Label1.Location = New System.Drawing.Point(0, 0)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(732, 30)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "REPORTE DE TRABAJADORES EN CURSOS"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lnkAyuda
		'
		Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
		Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
		Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
		Me.lnkAyuda.Location = New System.Drawing.Point(732, 0)
		Me.lnkAyuda.Name = "lnkAyuda"
		Me.lnkAyuda.Size = New System.Drawing.Size(32, 30)
		Me.lnkAyuda.TabIndex = 95
		Me.lnkAyuda.Visible = False
		'
		'dgDatos
		'
		Me.dgDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
			Or System.Windows.Forms.AnchorStyles.Left) _
			Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgDatos.CaptionVisible = False
		Me.dgDatos.DataMember = ""
		Me.dgDatos.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me.dgDatos.Location = New System.Drawing.Point(8, 48)
		Me.dgDatos.Name = "dgDatos"
		Me.dgDatos.ReadOnly = True
		Me.dgDatos.Size = New System.Drawing.Size(768, 488)
		Me.dgDatos.TabIndex = 106
		Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCursos})
		'
		'tsCursos
		'
		Me.tsCursos.DataGrid = Me.dgDatos
		Me.tsCursos.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me.tsCursos.MappingName = ""
		'
		'btnEditar
		'
		Me.btnEditar.Enabled = False
		Me.btnEditar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
		Me.btnEditar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.btnEditar.Location = New System.Drawing.Point(8, 8)
		Me.btnEditar.Name = "btnEditar"
		Me.btnEditar.Size = New System.Drawing.Size(96, 32)
		Me.btnEditar.TabIndex = 88
		Me.btnEditar.Text = "      &Reporte"
		'
		'btnSalir
		'
		Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnSalir.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
		Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.btnSalir.Location = New System.Drawing.Point(112, 8)
		Me.btnSalir.Name = "btnSalir"
		Me.btnSalir.Size = New System.Drawing.Size(96, 32)
		Me.btnSalir.TabIndex = 5
		Me.btnSalir.Text = "    &Salir"
		'
		'pnlBotones1
		'
		Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnlBotones1.Controls.Add(Me.btnSalir)
		Me.pnlBotones1.Controls.Add(Me.btnEditar)
		Me.pnlBotones1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.pnlBotones1.Location = New System.Drawing.Point(560, 544)
		Me.pnlBotones1.Name = "pnlBotones1"
		Me.pnlBotones1.Size = New System.Drawing.Size(216, 48)
		Me.pnlBotones1.TabIndex = 105
		'
		'Trabincurso
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
		Me.ClientSize = New System.Drawing.Size(782, 620)
		Me.Controls.Add(Me.dgDatos)
		Me.Controls.Add(Me.pnlBotones1)
		Me.Controls.Add(Me.staBar)
		Me.Controls.Add(Me.Panel3)
		Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "Trabincurso"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Trabajadores en Cursos"
		CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Panel3.ResumeLayout(False)
		CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnlBotones1.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
