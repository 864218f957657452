<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PT100010
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grpDatos As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtAnio As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMonto As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtTope As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtDiasVig As System.Windows.Forms.TextBox
    Friend WithEvents chkAusentismos As System.Windows.Forms.CheckBox
    Friend WithEvents rbSueldoDiario As System.Windows.Forms.RadioButton
    Friend WithEvents rbSueldoAcumulado As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents clbAusentismos As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents clbRamasIMSS As System.Windows.Forms.CheckedListBox
    Friend WithEvents tsPTU As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnCalcular As System.Windows.Forms.Button
    Friend WithEvents btnDetalle As System.Windows.Forms.Button
    Friend WithEvents btnAfectar As System.Windows.Forms.Button
    Friend WithEvents btnImprimir As System.Windows.Forms.Button
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpDatos = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAnio = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtMonto = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtTope = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDiasVig = New System.Windows.Forms.TextBox()
        Me.chkAusentismos = New System.Windows.Forms.CheckBox()
        Me.rbSueldoDiario = New System.Windows.Forms.RadioButton()
        Me.rbSueldoAcumulado = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.clbAusentismos = New System.Windows.Forms.CheckedListBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.clbRamasIMSS = New System.Windows.Forms.CheckedListBox()
        Me.tsPTU = New System.Windows.Forms.DataGridTableStyle()
        Me.dgDatos = New System.Windows.Forms.DataGrid()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.pnlBotones1 = New System.Windows.Forms.Panel()
        Me.btnCalcular = New System.Windows.Forms.Button()
        Me.btnDetalle = New System.Windows.Forms.Button()
        Me.btnAfectar = New System.Windows.Forms.Button()
        Me.btnImprimir = New System.Windows.Forms.Button()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.staBar = New System.Windows.Forms.StatusBar()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Size = New System.Drawing.Size(926, 32)
        Me.Panel1.Name = "Panel1"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Text = "PARTICIPACIÓN DE LOS TRABAJADORES EN LAS UTILIDADES"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label1.Name = "Label1"
        Me.Panel1.Controls.Add(Me.Label1)
        '
        'grpDatos
        '
        Me.grpDatos.Location = New System.Drawing.Point(8, 46)
        Me.grpDatos.Size = New System.Drawing.Size(926, 150)
        Me.grpDatos.Text = "Datos del reparto"
        Me.grpDatos.Name = "grpDatos"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 24)
        Me.Label2.Size = New System.Drawing.Size(110, 16)
        Me.Label2.Text = "Empresa :"
        Me.Label2.Name = "Label2"
        Me.grpDatos.Controls.Add(Me.Label2)
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(130, 20)
        Me.cmbEmpresa.Size = New System.Drawing.Size(300, 21)
        Me.cmbEmpresa.TabIndex = 0
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.grpDatos.Controls.Add(Me.cmbEmpresa)
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 52)
        Me.Label3.Size = New System.Drawing.Size(110, 16)
        Me.Label3.Text = "Ejercicio :"
        Me.Label3.Name = "Label3"
        Me.grpDatos.Controls.Add(Me.Label3)
        '
        'txtAnio
        '
        Me.txtAnio.Location = New System.Drawing.Point(130, 48)
        Me.txtAnio.Size = New System.Drawing.Size(60, 20)
        Me.txtAnio.TabIndex = 1
        Me.txtAnio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtAnio.Name = "txtAnio"
        Me.grpDatos.Controls.Add(Me.txtAnio)
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 80)
        Me.Label4.Size = New System.Drawing.Size(110, 16)
        Me.Label4.Text = "Monto a repartir :"
        Me.Label4.Name = "Label4"
        Me.grpDatos.Controls.Add(Me.Label4)
        '
        'txtMonto
        '
        Me.txtMonto.Location = New System.Drawing.Point(130, 76)
        Me.txtMonto.Size = New System.Drawing.Size(100, 20)
        Me.txtMonto.TabIndex = 2
        Me.txtMonto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtMonto.Name = "txtMonto"
        Me.grpDatos.Controls.Add(Me.txtMonto)
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 108)
        Me.Label5.Size = New System.Drawing.Size(110, 16)
        Me.Label5.Text = "Sueldo diario tope :"
        Me.Label5.Name = "Label5"
        Me.grpDatos.Controls.Add(Me.Label5)
        '
        'txtTope
        '
        Me.txtTope.Location = New System.Drawing.Point(130, 104)
        Me.txtTope.Size = New System.Drawing.Size(100, 20)
        Me.txtTope.TabIndex = 3
        Me.txtTope.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTope.Name = "txtTope"
        Me.grpDatos.Controls.Add(Me.txtTope)
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(250, 52)
        Me.Label6.Size = New System.Drawing.Size(100, 16)
        Me.Label6.Text = "Días mínimos :"
        Me.Label6.Name = "Label6"
        Me.grpDatos.Controls.Add(Me.Label6)
        '
        'txtDiasVig
        '
        Me.txtDiasVig.Location = New System.Drawing.Point(350, 48)
        Me.txtDiasVig.Size = New System.Drawing.Size(50, 20)
        Me.txtDiasVig.TabIndex = 4
        Me.txtDiasVig.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDiasVig.Name = "txtDiasVig"
        Me.grpDatos.Controls.Add(Me.txtDiasVig)
        '
        'chkAusentismos
        '
        Me.chkAusentismos.Location = New System.Drawing.Point(250, 76)
        Me.chkAusentismos.Size = New System.Drawing.Size(180, 20)
        Me.chkAusentismos.TabIndex = 5
        Me.chkAusentismos.Text = "Descontar ausentismos"
        Me.chkAusentismos.Name = "chkAusentismos"
        Me.grpDatos.Controls.Add(Me.chkAusentismos)
        '
        'rbSueldoDiario
        '
        Me.rbSueldoDiario.Checked = True
        Me.rbSueldoDiario.Location = New System.Drawing.Point(250, 100)
        Me.rbSueldoDiario.Size = New System.Drawing.Size(180, 20)
        Me.rbSueldoDiario.TabIndex = 6
        Me.rbSueldoDiario.Text = "Sueldo diario"
        Me.rbSueldoDiario.Name = "rbSueldoDiario"
        Me.grpDatos.Controls.Add(Me.rbSueldoDiario)
        '
        'rbSueldoAcumulado
        '
        Me.rbSueldoAcumulado.Location = New System.Drawing.Point(250, 122)
        Me.rbSueldoAcumulado.Size = New System.Drawing.Size(180, 20)
        Me.rbSueldoAcumulado.TabIndex = 7
        Me.rbSueldoAcumulado.Text = "Sueldos acumulados"
        Me.rbSueldoAcumulado.Name = "rbSueldoAcumulado"
        Me.grpDatos.Controls.Add(Me.rbSueldoAcumulado)
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(450, 16)
        Me.Label7.Size = New System.Drawing.Size(200, 16)
        Me.Label7.Text = "Ausentismos :"
        Me.Label7.Name = "Label7"
        Me.grpDatos.Controls.Add(Me.Label7)
        '
        'clbAusentismos
        '
        Me.clbAusentismos.CheckOnClick = True
        Me.clbAusentismos.Location = New System.Drawing.Point(450, 34)
        Me.clbAusentismos.Size = New System.Drawing.Size(220, 100)
        Me.clbAusentismos.TabIndex = 8
        Me.clbAusentismos.Name = "clbAusentismos"
        Me.grpDatos.Controls.Add(Me.clbAusentismos)
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(690, 16)
        Me.Label8.Size = New System.Drawing.Size(200, 16)
        Me.Label8.Text = "Incapacidades :"
        Me.Label8.Name = "Label8"
        Me.grpDatos.Controls.Add(Me.Label8)
        '
        'clbRamasIMSS
        '
        Me.clbRamasIMSS.CheckOnClick = True
        Me.clbRamasIMSS.Location = New System.Drawing.Point(690, 34)
        Me.clbRamasIMSS.Size = New System.Drawing.Size(220, 100)
        Me.clbRamasIMSS.TabIndex = 9
        Me.clbRamasIMSS.Name = "clbRamasIMSS"
        Me.grpDatos.Controls.Add(Me.clbRamasIMSS)
        '
        'tsPTU
        '
        Me.tsPTU.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.tsPTU.DataGrid = Me.dgDatos
        '
        'dgDatos
        '
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 204)
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(926, 290)
        Me.dgDatos.TabIndex = 10
        Me.dgDatos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsPTU})
        Me.dgDatos.Name = "dgDatos"
        '
        'lblTotal
        '
        Me.lblTotal.Location = New System.Drawing.Point(8, 500)
        Me.lblTotal.Size = New System.Drawing.Size(500, 16)
        Me.lblTotal.Name = "lblTotal"
        '
        'pnlBotones1
        '
        Me.pnlBotones1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBotones1.Location = New System.Drawing.Point(310, 520)
        Me.pnlBotones1.Size = New System.Drawing.Size(624, 48)
        Me.pnlBotones1.Name = "pnlBotones1"
        '
        'btnCalcular
        '
        Me.btnCalcular.Location = New System.Drawing.Point(8, 8)
        Me.btnCalcular.Size = New System.Drawing.Size(96, 32)
        Me.btnCalcular.TabIndex = 11
        Me.btnCalcular.Text = "&Calcular"
        Me.btnCalcular.Name = "btnCalcular"
        Me.pnlBotones1.Controls.Add(Me.btnCalcular)
        '
        'btnDetalle
        '
        Me.btnDetalle.Location = New System.Drawing.Point(110, 8)
        Me.btnDetalle.Size = New System.Drawing.Size(96, 32)
        Me.btnDetalle.TabIndex = 12
        Me.btnDetalle.Text = "&Detalle"
        Me.btnDetalle.Enabled = False
        Me.btnDetalle.Name = "btnDetalle"
        Me.pnlBotones1.Controls.Add(Me.btnDetalle)
        '
        'btnAfectar
        '
        Me.btnAfectar.Location = New System.Drawing.Point(212, 8)
        Me.btnAfectar.Size = New System.Drawing.Size(96, 32)
        Me.btnAfectar.TabIndex = 13
        Me.btnAfectar.Text = "&Afectar"
        Me.btnAfectar.Enabled = False
        Me.btnAfectar.Name = "btnAfectar"
        Me.pnlBotones1.Controls.Add(Me.btnAfectar)
        '
        'btnImprimir
        '
        Me.btnImprimir.Location = New System.Drawing.Point(314, 8)
        Me.btnImprimir.Size = New System.Drawing.Size(96, 32)
        Me.btnImprimir.TabIndex = 14
        Me.btnImprimir.Text = "&Imprimir"
        Me.btnImprimir.Enabled = False
        Me.btnImprimir.Name = "btnImprimir"
        Me.pnlBotones1.Controls.Add(Me.btnImprimir)
        '
        'btnExportar
        '
        Me.btnExportar.Location = New System.Drawing.Point(416, 8)
        Me.btnExportar.Size = New System.Drawing.Size(96, 32)
        Me.btnExportar.TabIndex = 15
        Me.btnExportar.Text = "&Exportar"
        Me.btnExportar.Name = "btnExportar"
        Me.pnlBotones1.Controls.Add(Me.btnExportar)
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(518, 8)
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 16
        Me.btnCancelar.Text = "Ca&ncelar"
        Me.btnCancelar.Name = "btnCancelar"
        Me.pnlBotones1.Controls.Add(Me.btnCancelar)
        '
        'sbpEsc
        '
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 576)
        Me.staBar.Size = New System.Drawing.Size(942, 24)
        Me.staBar.ShowPanels = True
        Me.staBar.SizingGrip = False
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.Name = "staBar"
        '
        'PT100010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(942, 600)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.grpDatos)
        Me.Controls.Add(Me.dgDatos)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.pnlBotones1)
        Me.Controls.Add(Me.staBar)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PT100010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PT100010"
        Me.CancelButton = Me.btnCancelar
    End Sub

End Class
