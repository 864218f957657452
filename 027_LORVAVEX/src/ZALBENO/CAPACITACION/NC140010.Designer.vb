Namespace ZALBENO.CAPACITACION
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC140010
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

    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnAprobados As System.Windows.Forms.Button
    Friend WithEvents btnDC3 As System.Windows.Forms.Button
    Friend WithEvents btnReprobados As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents lblClave As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbEstatus As System.Windows.Forms.ComboBox
    Friend WithEvents txtCalificacion As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtNota As System.Windows.Forms.TextBox
    Friend WithEvents pnlCaptura As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents tsEvaluacion As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents btnActualizar As System.Windows.Forms.Button
    Friend WithEvents pnlCalificacion As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCalificacion2 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtNota2 As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC140010))
        Me.pnlCaptura = New System.Windows.Forms.Panel
        Me.Panel11 = New System.Windows.Forms.Panel
        Me.pnlCalificacion = New System.Windows.Forms.Panel
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtNota2 = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtCalificacion2 = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtNota = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtCalificacion = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbEstatus = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblClave = New System.Windows.Forms.Label
        Me.lblNombre = New System.Windows.Forms.Label
        Me.Panel12 = New System.Windows.Forms.Panel
        Me.btnActualizar = New System.Windows.Forms.Button
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel
        Me.dgDatos = New System.Windows.Forms.DataGrid
        Me.tsEvaluacion = New System.Windows.Forms.DataGridTableStyle
        Me.pnlBotones1 = New System.Windows.Forms.Panel
        Me.btnCerrar = New System.Windows.Forms.Button
        Me.btnReprobados = New System.Windows.Forms.Button
        Me.btnDC3 = New System.Windows.Forms.Button
        Me.btnAprobados = New System.Windows.Forms.Button
        Me.btnEditar = New System.Windows.Forms.Button
        Me.btnSalir = New System.Windows.Forms.Button
        Me.pnlCaptura.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.pnlCalificacion.SuspendLayout()
        Me.Panel12.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCaptura
        '
        Me.pnlCaptura.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlCaptura.Controls.Add(Me.Panel11)
        Me.pnlCaptura.Controls.Add(Me.Panel12)
        Me.pnlCaptura.Location = New System.Drawing.Point(8, 184)
        Me.pnlCaptura.Name = "pnlCaptura"
        Me.pnlCaptura.Size = New System.Drawing.Size(664, 240)
        Me.pnlCaptura.TabIndex = 9
        '
        'Panel11
        '
        Me.Panel11.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel11.Controls.Add(Me.pnlCalificacion)
        Me.Panel11.Controls.Add(Me.Label8)
        Me.Panel11.Controls.Add(Me.txtNota)
        Me.Panel11.Controls.Add(Me.Label4)
        Me.Panel11.Controls.Add(Me.txtCalificacion)
        Me.Panel11.Controls.Add(Me.Label3)
        Me.Panel11.Controls.Add(Me.cmbEstatus)
        Me.Panel11.Controls.Add(Me.Label2)
        Me.Panel11.Controls.Add(Me.lblClave)
        Me.Panel11.Controls.Add(Me.lblNombre)
        Me.Panel11.Location = New System.Drawing.Point(0, 0)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(664, 184)
        Me.Panel11.TabIndex = 10
        '
        'pnlCalificacion
        '
        Me.pnlCalificacion.Controls.Add(Me.Label6)
        Me.pnlCalificacion.Controls.Add(Me.txtNota2)
        Me.pnlCalificacion.Controls.Add(Me.Label5)
        Me.pnlCalificacion.Controls.Add(Me.txtCalificacion2)
        Me.pnlCalificacion.Location = New System.Drawing.Point(8, 8)
        Me.pnlCalificacion.Name = "pnlCalificacion"
        Me.pnlCalificacion.Size = New System.Drawing.Size(648, 168)
        Me.pnlCalificacion.TabIndex = 52
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(56, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(34, 14)
        Me.Label6.TabIndex = 53
        Me.Label6.Text = "Nota:"
        '
        'txtNota2
        '
        Me.txtNota2.AcceptsReturn = True
        Me.txtNota2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNota2.Location = New System.Drawing.Point(96, 88)
        Me.txtNota2.MaxLength = 200
        Me.txtNota2.Multiline = True
        Me.txtNota2.Name = "txtNota2"
        Me.txtNota2.Size = New System.Drawing.Size(536, 40)
        Me.txtNota2.TabIndex = 28
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 14)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "Calificacion:"
        '
        'txtCalificacion2
        '
        Me.txtCalificacion2.Location = New System.Drawing.Point(96, 48)
        Me.txtCalificacion2.MaxLength = 20
        Me.txtCalificacion2.Name = "txtCalificacion2"
        Me.txtCalificacion2.Size = New System.Drawing.Size(100, 20)
        Me.txtCalificacion2.TabIndex = 27
        Me.txtCalificacion2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(63, 120)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(34, 14)
        Me.Label8.TabIndex = 51
        Me.Label8.Text = "Nota:"
        '
        'txtNota
        '
        Me.txtNota.AcceptsReturn = True
        Me.txtNota.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtNota.Location = New System.Drawing.Point(104, 120)
        Me.txtNota.MaxLength = 200
        Me.txtNota.Multiline = True
        Me.txtNota.Name = "txtNota"
        Me.txtNota.Size = New System.Drawing.Size(536, 40)
        Me.txtNota.TabIndex = 13
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(24, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 14)
        Me.Label4.TabIndex = 26
        Me.Label4.Text = "Calificacion:"
        '
        'txtCalificacion
        '
        Me.txtCalificacion.Location = New System.Drawing.Point(104, 88)
        Me.txtCalificacion.MaxLength = 20
        Me.txtCalificacion.Name = "txtCalificacion"
        Me.txtCalificacion.Size = New System.Drawing.Size(100, 20)
        Me.txtCalificacion.TabIndex = 12
        Me.txtCalificacion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(48, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 14)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Estatus:"
        '
        'cmbEstatus
        '
        Me.cmbEstatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstatus.Items.AddRange(New Object() {"Aprobado", "Reprobado", "Sin Evaluar"})
        Me.cmbEstatus.Location = New System.Drawing.Point(104, 56)
        Me.cmbEstatus.Name = "cmbEstatus"
        Me.cmbEstatus.Size = New System.Drawing.Size(160, 22)
        Me.cmbEstatus.TabIndex = 11
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(35, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 14)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "Empleado:"
        '
        'lblClave
        '
        Me.lblClave.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClave.Location = New System.Drawing.Point(104, 24)
        Me.lblClave.Name = "lblClave"
        Me.lblClave.Size = New System.Drawing.Size(72, 20)
        Me.lblClave.TabIndex = 21
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombre.Location = New System.Drawing.Point(184, 24)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(456, 20)
        Me.lblNombre.TabIndex = 20
        '
        'Panel12
        '
        Me.Panel12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel12.Controls.Add(Me.btnActualizar)
        Me.Panel12.Controls.Add(Me.btnCancelar)
        Me.Panel12.Location = New System.Drawing.Point(432, 192)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(232, 48)
        Me.Panel12.TabIndex = 14
        '
        'btnActualizar
        '
        Me.btnActualizar.Image = CType(resources.GetObject("btnActualizar.Image"), System.Drawing.Image)
        Me.btnActualizar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnActualizar.Location = New System.Drawing.Point(8, 7)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(112, 32)
        Me.btnActualizar.TabIndex = 15
        Me.btnActualizar.Text = "       &Actualizar"
        '
        'btnCancelar
        '
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(128, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 16
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 428)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(678, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 111
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 126
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 552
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
        Me.Panel3.Size = New System.Drawing.Size(664, 32)
        Me.Panel3.TabIndex = 110
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(630, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "EVALUACION DE CURSOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(630, 0)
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
        Me.dgDatos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 48)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(664, 136)
        Me.dgDatos.TabIndex = 1
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsEvaluacion})
        '
        'tsEvaluacion
        '
        Me.tsEvaluacion.DataGrid = Me.dgDatos
        Me.tsEvaluacion.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlBotones1
        '
        Me.pnlBotones1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Controls.Add(Me.btnCerrar)
        Me.pnlBotones1.Controls.Add(Me.btnReprobados)
        Me.pnlBotones1.Controls.Add(Me.btnDC3)
        Me.pnlBotones1.Controls.Add(Me.btnAprobados)
        Me.pnlBotones1.Controls.Add(Me.btnEditar)
        Me.pnlBotones1.Controls.Add(Me.btnSalir)
        Me.pnlBotones1.Location = New System.Drawing.Point(8, 376)
        Me.pnlBotones1.Name = "pnlBotones1"
        Me.pnlBotones1.Size = New System.Drawing.Size(664, 48)
        Me.pnlBotones1.TabIndex = 2
        '
        'btnCerrar
        '
        Me.btnCerrar.Enabled = False
        Me.btnCerrar.Image = CType(resources.GetObject("btnCerrar.Image"), System.Drawing.Image)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(457, 8)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(96, 33)
        Me.btnCerrar.TabIndex = 6
        Me.btnCerrar.Text = "      &Cerrar"
        '
        'btnReprobados
        '
        Me.btnReprobados.Enabled = False
        Me.btnReprobados.Image = CType(resources.GetObject("btnReprobados.Image"), System.Drawing.Image)
        Me.btnReprobados.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReprobados.Location = New System.Drawing.Point(233, 8)
        Me.btnReprobados.Name = "btnReprobados"
        Me.btnReprobados.Size = New System.Drawing.Size(112, 33)
        Me.btnReprobados.TabIndex = 4
        Me.btnReprobados.Text = "     &Reprobados"
        '
        'btnDC3
        '
        Me.btnDC3.Enabled = False
        Me.btnDC3.Image = CType(resources.GetObject("btnDC3.Image"), System.Drawing.Image)
        Me.btnDC3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDC3.Location = New System.Drawing.Point(7, 8)
        Me.btnDC3.Name = "btnDC3"
        Me.btnDC3.Size = New System.Drawing.Size(96, 33)
        Me.btnDC3.TabIndex = 7
        Me.btnDC3.Text = "        &DC3"
        '
        'btnAprobados
        '
        Me.btnAprobados.Enabled = False
        Me.btnAprobados.Image = CType(resources.GetObject("btnAprobados.Image"), System.Drawing.Image)
        Me.btnAprobados.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAprobados.Location = New System.Drawing.Point(113, 8)
        Me.btnAprobados.Name = "btnAprobados"
        Me.btnAprobados.Size = New System.Drawing.Size(112, 33)
        Me.btnAprobados.TabIndex = 3
        Me.btnAprobados.Text = "      &Aprobados"
        '
        'btnEditar
        '
        Me.btnEditar.Enabled = False
        Me.btnEditar.Image = CType(resources.GetObject("btnEditar.Image"), System.Drawing.Image)
        Me.btnEditar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditar.Location = New System.Drawing.Point(353, 8)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(96, 33)
        Me.btnEditar.TabIndex = 5
        Me.btnEditar.Text = "      &Editar..."
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(560, 8)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(96, 33)
        Me.btnSalir.TabIndex = 8
        Me.btnSalir.Text = "    &Salir"
        '
        'NC140010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(678, 452)
        Me.Controls.Add(Me.dgDatos)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlCaptura)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC140010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC140010"
        Me.pnlCaptura.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        Me.Panel11.PerformLayout()
        Me.pnlCalificacion.ResumeLayout(False)
        Me.pnlCalificacion.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
