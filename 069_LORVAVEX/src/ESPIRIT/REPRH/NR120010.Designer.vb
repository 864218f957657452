Namespace ESPIRIT.REPRH
Partial Class NR120010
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

    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnlPrefiltro As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
	Friend WithEvents cmbtrab As System.Windows.Forms.ComboBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents cmbTipoRpt As System.Windows.Forms.ComboBox
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents Panel2 As System.Windows.Forms.Panel
	Friend WithEvents dtpfechaf As System.Windows.Forms.DateTimePicker
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents dtpfechai As System.Windows.Forms.DateTimePicker
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Label9 As System.Windows.Forms.Label
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NR120010))
		Me.staBar = New System.Windows.Forms.StatusBar()
		Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
		Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
		Me.Panel3 = New System.Windows.Forms.Panel()
		Me.btnCancelar = New System.Windows.Forms.Button()
		Me.btnAceptar = New System.Windows.Forms.Button()
		Me.Panel1 = New System.Windows.Forms.Panel()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.pnlPrefiltro = New System.Windows.Forms.Panel()
		Me.Panel4 = New System.Windows.Forms.Panel()
		Me.dtpfechaf = New System.Windows.Forms.DateTimePicker()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.dtpfechai = New System.Windows.Forms.DateTimePicker()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.Label9 = New System.Windows.Forms.Label()
		Me.Panel2 = New System.Windows.Forms.Panel()
		Me.Label7 = New System.Windows.Forms.Label()
		Me.cmbTipoRpt = New System.Windows.Forms.ComboBox()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.cmbtrab = New System.Windows.Forms.ComboBox()
		Me.Label2 = New System.Windows.Forms.Label()
		CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.Panel3.SuspendLayout()
		Me.Panel1.SuspendLayout()
		Me.Panel4.SuspendLayout()
		Me.SuspendLayout()
		'
		'staBar
		'
		Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.staBar.Location = New System.Drawing.Point(0, 564)
		Me.staBar.Name = "staBar"
		Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
		Me.staBar.ShowPanels = True
		Me.staBar.Size = New System.Drawing.Size(614, 24)
		Me.staBar.SizingGrip = False
		Me.staBar.TabIndex = 22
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
		Me.sbpMensaje.Width = 478
		'
		'Panel3
		'
		Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel3.Controls.Add(Me.btnCancelar)
		Me.Panel3.Controls.Add(Me.btnAceptar)
		Me.Panel3.Location = New System.Drawing.Point(392, 512)
		Me.Panel3.Name = "Panel3"
		Me.Panel3.Size = New System.Drawing.Size(216, 48)
		Me.Panel3.TabIndex = 7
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
		Me.btnCancelar.TabIndex = 9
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
		Me.btnAceptar.TabIndex = 8
		Me.btnAceptar.Text = "      &Aceptar"
		'
		'Panel1
		'
		Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
		Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel1.Controls.Add(Me.Label1)
		Me.Panel1.Location = New System.Drawing.Point(8, 8)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(600, 32)
		Me.Panel1.TabIndex = 18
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
		Me.Label1.Text = "REPORTE DE AUSENTISMOS (COLUMNAS)"
		Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'pnlPrefiltro
		'
		Me.pnlPrefiltro.Location = New System.Drawing.Point(0, 0)
		Me.pnlPrefiltro.Name = "pnlPrefiltro"
		Me.pnlPrefiltro.Size = New System.Drawing.Size(600, 256)
		Me.pnlPrefiltro.TabIndex = 1
		'
		'Panel4
		'
		Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel4.Controls.Add(Me.dtpfechaf)
		Me.Panel4.Controls.Add(Me.Label5)
		Me.Panel4.Controls.Add(Me.dtpfechai)
		Me.Panel4.Controls.Add(Me.Label6)
		Me.Panel4.Controls.Add(Me.Label9)
		Me.Panel4.Controls.Add(Me.Panel2)
		Me.Panel4.Controls.Add(Me.Label7)
		Me.Panel4.Controls.Add(Me.cmbTipoRpt)
		Me.Panel4.Controls.Add(Me.Label3)
		Me.Panel4.Controls.Add(Me.cmbtrab)
		Me.Panel4.Controls.Add(Me.Label2)
		Me.Panel4.Controls.Add(Me.pnlPrefiltro)
		Me.Panel4.Location = New System.Drawing.Point(8, 48)
		Me.Panel4.Name = "Panel4"
		Me.Panel4.Size = New System.Drawing.Size(600, 424)
		Me.Panel4.TabIndex = 2
		'
		'dtpfechaf
		'
		Me.dtpfechaf.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
		Me.dtpfechaf.Location = New System.Drawing.Point(424, 352)
		Me.dtpfechaf.Name = "dtpfechaf"
		Me.dtpfechaf.Size = New System.Drawing.Size(112, 21)
		Me.dtpfechaf.TabIndex = 112
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(336, 360)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(80, 16)
		Me.Label5.TabIndex = 111
		Me.Label5.Text = "Fecha Final:"
		'
		'dtpfechai
		'
		Me.dtpfechai.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
		Me.dtpfechai.Location = New System.Drawing.Point(424, 312)
		Me.dtpfechai.Name = "dtpfechai"
		Me.dtpfechai.Size = New System.Drawing.Size(112, 21)
		Me.dtpfechai.TabIndex = 110
		'
		'Label6
		'
		Me.Label6.AutoSize = True
		Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label6.Location = New System.Drawing.Point(336, 320)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(83, 17)
		Me.Label6.TabIndex = 109
		Me.Label6.Text = "Fecha Inicial:"
		'
		'Label9
		'
		Me.Label9.AutoSize = True
		Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label9.Location = New System.Drawing.Point(336, 288)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(193, 17)
		Me.Label9.TabIndex = 108
		Me.Label9.Text = "Seleccione el Rango de Fechas:"
		'
		'Panel2
		'
		Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.Panel2.Location = New System.Drawing.Point(8, 264)
		Me.Panel2.Name = "Panel2"
		Me.Panel2.Size = New System.Drawing.Size(584, 4)
		Me.Panel2.TabIndex = 106
		'
		'Label7
		'
		Me.Label7.AutoSize = True
		Me.Label7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label7.Location = New System.Drawing.Point(24, 288)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(259, 17)
		Me.Label7.TabIndex = 95
		Me.Label7.Text = "Seleccione el tipo de Reporte y Trabajador:"
		'
		'cmbTipoRpt
		'
		Me.cmbTipoRpt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbTipoRpt.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbTipoRpt.ItemHeight = 15
		Me.cmbTipoRpt.Items.AddRange(New Object() {"Consolidado", "Detallado"})
		Me.cmbTipoRpt.Location = New System.Drawing.Point(128, 320)
		Me.cmbTipoRpt.Name = "cmbTipoRpt"
		Me.cmbTipoRpt.Size = New System.Drawing.Size(144, 23)
		Me.cmbTipoRpt.TabIndex = 3
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.Location = New System.Drawing.Point(16, 328)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(103, 17)
		Me.Label3.TabIndex = 94
		Me.Label3.Text = "Tipo de Reporte:"
		'
		'cmbtrab
		'
		Me.cmbtrab.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbtrab.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbtrab.ItemHeight = 15
		Me.cmbtrab.Items.AddRange(New Object() {"Activos", "Inactivos", "Ambos"})
		Me.cmbtrab.Location = New System.Drawing.Point(128, 352)
		Me.cmbtrab.Name = "cmbtrab"
		Me.cmbtrab.Size = New System.Drawing.Size(144, 23)
		Me.cmbtrab.TabIndex = 4
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.Location = New System.Drawing.Point(16, 360)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(86, 17)
		Me.Label2.TabIndex = 89
		Me.Label2.Text = "Trabajadores:"
		'
		'NR120010
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
		Me.ClientSize = New System.Drawing.Size(614, 588)
		Me.Controls.Add(Me.Panel4)
		Me.Controls.Add(Me.staBar)
		Me.Controls.Add(Me.Panel3)
		Me.Controls.Add(Me.Panel1)
		Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.KeyPreview = True
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "NR120010"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "NR120010"
		CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
		Me.Panel3.ResumeLayout(False)
		Me.Panel1.ResumeLayout(False)
		Me.Panel4.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
End Class
End Namespace
