Namespace ESPIRIT.CALCULO.FINIQUITOS
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NC630010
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

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NC630010))
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkAyuda = New System.Windows.Forms.LinkLabel()
        Me.lblNombre = New System.Windows.Forms.Panel()
        Me.lblRfcEmp = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblNombreEmp = New System.Windows.Forms.Label()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlDatos = New System.Windows.Forms.Panel()
        Me.dgFiniquitos = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
        Me.pnlBotones = New System.Windows.Forms.Panel()
        Me.btnOtraConsulta = New System.Windows.Forms.Button()
        Me.btnDesacumular = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnConsultar = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.lblRegistros = New System.Windows.Forms.Label()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.lblNombre.SuspendLayout()
        Me.pnlDatos.SuspendLayout()
        CType(Me.dgFiniquitos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 494)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(860, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 5
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 741
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lnkAyuda)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(846, 32)
        Me.Panel1.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(812, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "      CONSULTA DE FINIQUITOS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkAyuda
        '
        Me.lnkAyuda.BackColor = System.Drawing.Color.Transparent
        Me.lnkAyuda.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkAyuda.Image = CType(resources.GetObject("lnkAyuda.Image"), System.Drawing.Image)
        Me.lnkAyuda.Location = New System.Drawing.Point(812, 0)
        Me.lnkAyuda.Name = "lnkAyuda"
        Me.lnkAyuda.Size = New System.Drawing.Size(32, 30)
        Me.lnkAyuda.TabIndex = 9
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNombre.Controls.Add(Me.lblRfcEmp)
        Me.lblNombre.Controls.Add(Me.Label4)
        Me.lblNombre.Controls.Add(Me.lblNombreEmp)
        Me.lblNombre.Controls.Add(Me.txtClave)
        Me.lblNombre.Controls.Add(Me.Label2)
        Me.lblNombre.Location = New System.Drawing.Point(8, 79)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(694, 48)
        Me.lblNombre.TabIndex = 6
        '
        'lblRfcEmp
        '
        Me.lblRfcEmp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblRfcEmp.Location = New System.Drawing.Point(495, 13)
        Me.lblRfcEmp.Name = "lblRfcEmp"
        Me.lblRfcEmp.Size = New System.Drawing.Size(141, 21)
        Me.lblRfcEmp.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(451, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(36, 14)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "R.F.C."
        '
        'lblNombreEmp
        '
        Me.lblNombreEmp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombreEmp.Location = New System.Drawing.Point(112, 13)
        Me.lblNombreEmp.Name = "lblNombreEmp"
        Me.lblNombreEmp.Size = New System.Drawing.Size(318, 21)
        Me.lblNombreEmp.TabIndex = 3
        Me.lblNombreEmp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtClave
        '
        Me.txtClave.Location = New System.Drawing.Point(41, 14)
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(64, 20)
        Me.txtClave.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(2, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave"
        '
        'pnlDatos
        '
        Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDatos.Controls.Add(Me.dgFiniquitos)
        Me.pnlDatos.Location = New System.Drawing.Point(7, 133)
        Me.pnlDatos.Name = "pnlDatos"
        Me.pnlDatos.Size = New System.Drawing.Size(844, 301)
        Me.pnlDatos.TabIndex = 7
        '
        'dgFiniquitos
        '
        Me.dgFiniquitos.CaptionVisible = False
        Me.dgFiniquitos.DataMember = ""
        Me.dgFiniquitos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgFiniquitos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgFiniquitos.Location = New System.Drawing.Point(0, 0)
        Me.dgFiniquitos.Name = "dgFiniquitos"
        Me.dgFiniquitos.Size = New System.Drawing.Size(842, 299)
        Me.dgFiniquitos.TabIndex = 2
        Me.dgFiniquitos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgFiniquitos
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'pnlBotones
        '
        Me.pnlBotones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones.Controls.Add(Me.btnOtraConsulta)
        Me.pnlBotones.Controls.Add(Me.btnDesacumular)
        Me.pnlBotones.Controls.Add(Me.btnSalir)
        Me.pnlBotones.Controls.Add(Me.btnConsultar)
        Me.pnlBotones.Location = New System.Drawing.Point(412, 440)
        Me.pnlBotones.Name = "pnlBotones"
        Me.pnlBotones.Size = New System.Drawing.Size(439, 48)
        Me.pnlBotones.TabIndex = 8
        '
        'btnOtraConsulta
        '
        Me.btnOtraConsulta.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnOtraConsulta.Image = CType(resources.GetObject("btnOtraConsulta.Image"), System.Drawing.Image)
        Me.btnOtraConsulta.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOtraConsulta.Location = New System.Drawing.Point(3, 3)
        Me.btnOtraConsulta.Name = "btnOtraConsulta"
        Me.btnOtraConsulta.Size = New System.Drawing.Size(104, 40)
        Me.btnOtraConsulta.TabIndex = 9
        Me.btnOtraConsulta.Text = "          Otra Consulta"
        Me.btnOtraConsulta.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnOtraConsulta.UseVisualStyleBackColor = True
        '
        'btnDesacumular
        '
        Me.btnDesacumular.Enabled = False
        Me.btnDesacumular.Image = CType(resources.GetObject("btnDesacumular.Image"), System.Drawing.Image)
        Me.btnDesacumular.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDesacumular.Location = New System.Drawing.Point(112, 3)
        Me.btnDesacumular.Name = "btnDesacumular"
        Me.btnDesacumular.Size = New System.Drawing.Size(104, 40)
        Me.btnDesacumular.TabIndex = 8
        Me.btnDesacumular.Text = "Desacumula"
        Me.btnDesacumular.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDesacumular.UseVisualStyleBackColor = True
        '
        'btnSalir
        '
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSalir.Location = New System.Drawing.Point(331, 3)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(104, 40)
        Me.btnSalir.TabIndex = 7
        Me.btnSalir.Text = "      &Salir"
        '
        'btnConsultar
        '
        Me.btnConsultar.Enabled = False
        Me.btnConsultar.Image = CType(resources.GetObject("btnConsultar.Image"), System.Drawing.Image)
        Me.btnConsultar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConsultar.Location = New System.Drawing.Point(222, 3)
        Me.btnConsultar.Name = "btnConsultar"
        Me.btnConsultar.Size = New System.Drawing.Size(104, 40)
        Me.btnConsultar.TabIndex = 4
        Me.btnConsultar.Text = "Consultar Calculo"
        Me.btnConsultar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 14)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.FormattingEnabled = True
        Me.cmbEmpresa.Location = New System.Drawing.Point(71, 48)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(630, 22)
        Me.cmbEmpresa.TabIndex = 10
        '
        'lblRegistros
        '
        Me.lblRegistros.AutoSize = True
        Me.lblRegistros.Location = New System.Drawing.Point(9, 438)
        Me.lblRegistros.Name = "lblRegistros"
        Me.lblRegistros.Size = New System.Drawing.Size(76, 14)
        Me.lblRegistros.TabIndex = 11
        Me.lblRegistros.Text = "Registros : 0"
        '
        'NC630010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(860, 518)
        Me.Controls.Add(Me.lblRegistros)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.pnlBotones)
        Me.Controls.Add(Me.pnlDatos)
        Me.Controls.Add(Me.lblNombre)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NC630010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NC630010"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.lblNombre.ResumeLayout(False)
        Me.lblNombre.PerformLayout()
        Me.pnlDatos.ResumeLayout(False)
        CType(Me.dgFiniquitos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents dgFiniquitos As System.Windows.Forms.DataGrid
    Friend WithEvents pnlBotones As System.Windows.Forms.Panel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnConsultar As System.Windows.Forms.Button
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
    Friend WithEvents btnDesacumular As System.Windows.Forms.Button
    Friend WithEvents btnOtraConsulta As System.Windows.Forms.Button
    Friend WithEvents lblNombreEmp As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents lblRegistros As System.Windows.Forms.Label
    Friend WithEvents lblRfcEmp As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
End Namespace
