Namespace ZALBENO.CONTABILIDAD
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NI930011
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	'Form reemplaza a Dispose para limpiar la lista de componentes.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
	'Requerido por el Diseñador de Windows Forms
	Private components As System.ComponentModel.IContainer
	Friend WithEvents dgTrabajadores As System.Windows.Forms.DataGrid
	Friend WithEvents tsEmpleados As System.Windows.Forms.DataGridTableStyle
	Friend WithEvents dgPoliza As System.Windows.Forms.DataGrid
	Friend WithEvents lblEmpresa As System.Windows.Forms.Label
	Friend WithEvents lblPoliza As System.Windows.Forms.Label
    Friend WithEvents lblRegistros As System.Windows.Forms.Label
	Friend WithEvents lblDiferencia As System.Windows.Forms.Label
	Friend WithEvents lblTotalUUID As System.Windows.Forms.Label
	Friend WithEvents lblTotalNomina As System.Windows.Forms.Label
	Friend WithEvents lblRegistrosPol As System.Windows.Forms.Label
	Friend WithEvents lblDiferenciaPol As System.Windows.Forms.Label
	Friend WithEvents lblCreditos As System.Windows.Forms.Label
	Friend WithEvents lblCargos As System.Windows.Forms.Label
	Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents txtRutaArchivo As System.Windows.Forms.TextBox
	Friend WithEvents btnArchivo As System.Windows.Forms.Button
	Friend WithEvents btnGenerar As System.Windows.Forms.Button
	Friend WithEvents PbProgreso As System.Windows.Forms.ProgressBar
	Friend WithEvents lblGenerando As System.Windows.Forms.Label
	Friend WithEvents tsPoliza As System.Windows.Forms.DataGridTableStyle
#End Region 
	Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
	Friend WithEvents Panel6 As System.Windows.Forms.Panel
	Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tpEmpleados As System.Windows.Forms.TabPage
    Friend WithEvents tpPoliza As System.Windows.Forms.TabPage
    Friend WithEvents btnCancelar As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NI930011))
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.tpEmpleados = New System.Windows.Forms.TabPage()
        Me.lblDiferencia = New System.Windows.Forms.Label()
        Me.lblTotalUUID = New System.Windows.Forms.Label()
        Me.lblTotalNomina = New System.Windows.Forms.Label()
        Me.lblRegistros = New System.Windows.Forms.Label()
        Me.dgTrabajadores = New System.Windows.Forms.DataGrid()
        Me.tsEmpleados = New System.Windows.Forms.DataGridTableStyle()
        Me.tpPoliza = New System.Windows.Forms.TabPage()
        Me.lblGenerando = New System.Windows.Forms.Label()
        Me.PbProgreso = New System.Windows.Forms.ProgressBar()
        Me.btnGenerar = New System.Windows.Forms.Button()
        Me.btnArchivo = New System.Windows.Forms.Button()
        Me.txtRutaArchivo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblDiferenciaPol = New System.Windows.Forms.Label()
        Me.lblCreditos = New System.Windows.Forms.Label()
        Me.lblCargos = New System.Windows.Forms.Label()
        Me.lblRegistrosPol = New System.Windows.Forms.Label()
        Me.dgPoliza = New System.Windows.Forms.DataGrid()
        Me.tsPoliza = New System.Windows.Forms.DataGridTableStyle()
        Me.lblEmpresa = New System.Windows.Forms.Label()
        Me.lblPoliza = New System.Windows.Forms.Label()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.tpEmpleados.SuspendLayout()
        CType(Me.dgTrabajadores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpPoliza.SuspendLayout()
        CType(Me.dgPoliza, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelar)
        Me.Panel3.Location = New System.Drawing.Point(749, 499)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(108, 48)
        Me.Panel3.TabIndex = 5
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(5, 7)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 551)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(862, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 11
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
        Me.sbpMensaje.Width = 743
        '
        'Panel6
        '
        Me.Panel6.BackgroundImage = CType(resources.GetObject("Panel6.BackgroundImage"), System.Drawing.Image)
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.Label3)
        Me.Panel6.Location = New System.Drawing.Point(8, 8)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(849, 32)
        Me.Panel6.TabIndex = 12
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(847, 30)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "DETALLE POLIZA ELECTRONICA"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tpEmpleados)
        Me.TabControl1.Controls.Add(Me.tpPoliza)
        Me.TabControl1.Location = New System.Drawing.Point(8, 89)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(849, 405)
        Me.TabControl1.TabIndex = 13
        '
        'tpEmpleados
        '
        Me.tpEmpleados.BackColor = System.Drawing.SystemColors.Control
        Me.tpEmpleados.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpEmpleados.Controls.Add(Me.lblDiferencia)
        Me.tpEmpleados.Controls.Add(Me.lblTotalUUID)
        Me.tpEmpleados.Controls.Add(Me.lblTotalNomina)
        Me.tpEmpleados.Controls.Add(Me.lblRegistros)
        Me.tpEmpleados.Controls.Add(Me.dgTrabajadores)
        Me.tpEmpleados.Location = New System.Drawing.Point(4, 23)
        Me.tpEmpleados.Name = "tpEmpleados"
        Me.tpEmpleados.Padding = New System.Windows.Forms.Padding(3)
        Me.tpEmpleados.Size = New System.Drawing.Size(841, 378)
        Me.tpEmpleados.TabIndex = 0
        Me.tpEmpleados.Text = "Empleados"
        '
        'lblDiferencia
        '
        Me.lblDiferencia.AutoSize = True
        Me.lblDiferencia.Location = New System.Drawing.Point(534, 359)
        Me.lblDiferencia.Name = "lblDiferencia"
        Me.lblDiferencia.Size = New System.Drawing.Size(77, 14)
        Me.lblDiferencia.TabIndex = 5
        Me.lblDiferencia.Text = "Diferencia : 0"
        '
        'lblTotalUUID
        '
        Me.lblTotalUUID.AutoSize = True
        Me.lblTotalUUID.Location = New System.Drawing.Point(355, 359)
        Me.lblTotalUUID.Name = "lblTotalUUID"
        Me.lblTotalUUID.Size = New System.Drawing.Size(75, 14)
        Me.lblTotalUUID.TabIndex = 4
        Me.lblTotalUUID.Text = "Total UUID : 0"
        '
        'lblTotalNomina
        '
        Me.lblTotalNomina.AutoSize = True
        Me.lblTotalNomina.Location = New System.Drawing.Point(164, 359)
        Me.lblTotalNomina.Name = "lblTotalNomina"
        Me.lblTotalNomina.Size = New System.Drawing.Size(92, 14)
        Me.lblTotalNomina.TabIndex = 3
        Me.lblTotalNomina.Text = "Total Nomina : 0"
        '
        'lblRegistros
        '
        Me.lblRegistros.AutoSize = True
        Me.lblRegistros.Location = New System.Drawing.Point(1, 359)
        Me.lblRegistros.Name = "lblRegistros"
        Me.lblRegistros.Size = New System.Drawing.Size(76, 14)
        Me.lblRegistros.TabIndex = 2
        Me.lblRegistros.Text = "Registros : 0"
        '
        'dgTrabajadores
        '
        Me.dgTrabajadores.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgTrabajadores.CaptionVisible = False
        Me.dgTrabajadores.DataMember = ""
        Me.dgTrabajadores.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgTrabajadores.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTrabajadores.Location = New System.Drawing.Point(4, 4)
        Me.dgTrabajadores.Name = "dgTrabajadores"
        Me.dgTrabajadores.ReadOnly = True
        Me.dgTrabajadores.RowHeadersVisible = False
        Me.dgTrabajadores.Size = New System.Drawing.Size(832, 347)
        Me.dgTrabajadores.TabIndex = 1
        Me.dgTrabajadores.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsEmpleados})
        '
        'tsEmpleados
        '
        Me.tsEmpleados.DataGrid = Me.dgTrabajadores
        Me.tsEmpleados.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsEmpleados.RowHeadersVisible = False
        '
        'tpPoliza
        '
        Me.tpPoliza.BackColor = System.Drawing.SystemColors.Control
        Me.tpPoliza.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tpPoliza.Controls.Add(Me.lblGenerando)
        Me.tpPoliza.Controls.Add(Me.PbProgreso)
        Me.tpPoliza.Controls.Add(Me.btnGenerar)
        Me.tpPoliza.Controls.Add(Me.btnArchivo)
        Me.tpPoliza.Controls.Add(Me.txtRutaArchivo)
        Me.tpPoliza.Controls.Add(Me.Label1)
        Me.tpPoliza.Controls.Add(Me.lblDiferenciaPol)
        Me.tpPoliza.Controls.Add(Me.lblCreditos)
        Me.tpPoliza.Controls.Add(Me.lblCargos)
        Me.tpPoliza.Controls.Add(Me.lblRegistrosPol)
        Me.tpPoliza.Controls.Add(Me.dgPoliza)
        Me.tpPoliza.Location = New System.Drawing.Point(4, 22)
        Me.tpPoliza.Name = "tpPoliza"
        Me.tpPoliza.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPoliza.Size = New System.Drawing.Size(841, 379)
        Me.tpPoliza.TabIndex = 1
        Me.tpPoliza.Text = "Poliza"
        '
        'lblGenerando
        '
        Me.lblGenerando.AutoSize = True
        Me.lblGenerando.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGenerando.Location = New System.Drawing.Point(689, 344)
        Me.lblGenerando.Name = "lblGenerando"
        Me.lblGenerando.Size = New System.Drawing.Size(67, 11)
        Me.lblGenerando.TabIndex = 18
        Me.lblGenerando.Text = "Generando ..."
        '
        'PbProgreso
        '
        Me.PbProgreso.Location = New System.Drawing.Point(686, 359)
        Me.PbProgreso.Name = "PbProgreso"
        Me.PbProgreso.Size = New System.Drawing.Size(147, 11)
        Me.PbProgreso.TabIndex = 17
        '
        'btnGenerar
        '
        Me.btnGenerar.Image = CType(resources.GetObject("btnGenerar.Image"), System.Drawing.Image)
        Me.btnGenerar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGenerar.Location = New System.Drawing.Point(585, 340)
        Me.btnGenerar.Name = "btnGenerar"
        Me.btnGenerar.Size = New System.Drawing.Size(96, 32)
        Me.btnGenerar.TabIndex = 10
        Me.btnGenerar.Text = "Generar"
        Me.btnGenerar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnGenerar.UseVisualStyleBackColor = True
        '
        'btnArchivo
        '
        Me.btnArchivo.Location = New System.Drawing.Point(538, 350)
        Me.btnArchivo.Name = "btnArchivo"
        Me.btnArchivo.Size = New System.Drawing.Size(36, 23)
        Me.btnArchivo.TabIndex = 9
        Me.btnArchivo.Text = "...."
        Me.btnArchivo.UseVisualStyleBackColor = True
        '
        'txtRutaArchivo
        '
        Me.txtRutaArchivo.Location = New System.Drawing.Point(105, 352)
        Me.txtRutaArchivo.Name = "txtRutaArchivo"
        Me.txtRutaArchivo.Size = New System.Drawing.Size(428, 20)
        Me.txtRutaArchivo.TabIndex = 8
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(1, 355)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 14)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Archivo de Salida"
        '
        'lblDiferenciaPol
        '
        Me.lblDiferenciaPol.AutoSize = True
        Me.lblDiferenciaPol.Location = New System.Drawing.Point(534, 322)
        Me.lblDiferenciaPol.Name = "lblDiferenciaPol"
        Me.lblDiferenciaPol.Size = New System.Drawing.Size(77, 14)
        Me.lblDiferenciaPol.TabIndex = 5
        Me.lblDiferenciaPol.Text = "Diferencia : 0"
        '
        'lblCreditos
        '
        Me.lblCreditos.AutoSize = True
        Me.lblCreditos.Location = New System.Drawing.Point(355, 322)
        Me.lblCreditos.Name = "lblCreditos"
        Me.lblCreditos.Size = New System.Drawing.Size(70, 14)
        Me.lblCreditos.TabIndex = 4
        Me.lblCreditos.Text = "Creditos : 0"
        '
        'lblCargos
        '
        Me.lblCargos.AutoSize = True
        Me.lblCargos.Location = New System.Drawing.Point(164, 322)
        Me.lblCargos.Name = "lblCargos"
        Me.lblCargos.Size = New System.Drawing.Size(62, 14)
        Me.lblCargos.TabIndex = 3
        Me.lblCargos.Text = "Cargos : 0"
        '
        'lblRegistrosPol
        '
        Me.lblRegistrosPol.AutoSize = True
        Me.lblRegistrosPol.Location = New System.Drawing.Point(1, 322)
        Me.lblRegistrosPol.Name = "lblRegistrosPol"
        Me.lblRegistrosPol.Size = New System.Drawing.Size(76, 14)
        Me.lblRegistrosPol.TabIndex = 2
        Me.lblRegistrosPol.Text = "Registros : 0"
        '
        'dgPoliza
        '
        Me.dgPoliza.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgPoliza.CaptionVisible = False
        Me.dgPoliza.DataMember = ""
        Me.dgPoliza.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgPoliza.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPoliza.Location = New System.Drawing.Point(4, 4)
        Me.dgPoliza.Name = "dgPoliza"
        Me.dgPoliza.ReadOnly = True
        Me.dgPoliza.RowHeadersVisible = False
        Me.dgPoliza.Size = New System.Drawing.Size(832, 314)
        Me.dgPoliza.TabIndex = 1
        Me.dgPoliza.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsPoliza})
        '
        'tsPoliza
        '
        Me.tsPoliza.DataGrid = Me.dgPoliza
        Me.tsPoliza.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsPoliza.RowHeadersVisible = False
        '
        'lblEmpresa
        '
        Me.lblEmpresa.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEmpresa.Location = New System.Drawing.Point(8, 46)
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.Size = New System.Drawing.Size(506, 17)
        Me.lblEmpresa.TabIndex = 14
        Me.lblEmpresa.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPoliza
        '
        Me.lblPoliza.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPoliza.Location = New System.Drawing.Point(8, 67)
        Me.lblPoliza.Name = "lblPoliza"
        Me.lblPoliza.Size = New System.Drawing.Size(506, 17)
        Me.lblPoliza.TabIndex = 15
        Me.lblPoliza.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'NI930011
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(862, 575)
        Me.Controls.Add(Me.lblPoliza)
        Me.Controls.Add(Me.lblEmpresa)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel3)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NI930011"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NI930011"
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.tpEmpleados.ResumeLayout(False)
        Me.tpEmpleados.PerformLayout()
        CType(Me.dgTrabajadores, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpPoliza.ResumeLayout(False)
        Me.tpPoliza.PerformLayout()
        CType(Me.dgPoliza, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
