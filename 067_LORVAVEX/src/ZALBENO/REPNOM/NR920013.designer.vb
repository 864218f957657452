Namespace ZALBENO.REPNOM
Partial Class NR920013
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

    Friend WithEvents dgDatosResGral As System.Windows.Forms.DataGrid
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar5 As System.Windows.Forms.Button
    Friend WithEvents btnExportar5 As System.Windows.Forms.Button
    Friend WithEvents tsCostoResumen As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents tsResumenGral As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents dgDatosDet As System.Windows.Forms.DataGrid
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dgDatosRes As System.Windows.Forms.DataGrid
    Friend WithEvents tsCostoRes As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents tsCostoDet As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents txtClaveDet As System.Windows.Forms.TextBox
    Friend WithEvents txtClaveRes As System.Windows.Forms.TextBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar1 As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar2 As System.Windows.Forms.Button
    Friend WithEvents btnExportar2 As System.Windows.Forms.Button
    Friend WithEvents btnExportar1 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents dgDatosTot As System.Windows.Forms.DataGrid
    Friend WithEvents tsCostoTot As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents btnExportar3 As System.Windows.Forms.Button
    Friend WithEvents btnCancelar3 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar4 As System.Windows.Forms.Button
    Friend WithEvents btnExportar4 As System.Windows.Forms.Button
    Friend WithEvents dgDatosTotRes As System.Windows.Forms.DataGrid
    Friend WithEvents Label7 As System.Windows.Forms.Label

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR920013))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.txtClaveDet = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.dgDatosDet = New System.Windows.Forms.DataGrid
        Me.tsCostoDet = New System.Windows.Forms.DataGridTableStyle
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.Label4 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.btnCancelar1 = New System.Windows.Forms.Button
        Me.btnExportar1 = New System.Windows.Forms.Button
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Label5 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.btnCancelar2 = New System.Windows.Forms.Button
        Me.btnExportar2 = New System.Windows.Forms.Button
        Me.dgDatosRes = New System.Windows.Forms.DataGrid
        Me.tsCostoRes = New System.Windows.Forms.DataGridTableStyle
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.txtClaveRes = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.Label6 = New System.Windows.Forms.Label
        Me.dgDatosTot = New System.Windows.Forms.DataGrid
        Me.tsCostoTot = New System.Windows.Forms.DataGridTableStyle
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.btnCancelar3 = New System.Windows.Forms.Button
        Me.btnExportar3 = New System.Windows.Forms.Button
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.Label7 = New System.Windows.Forms.Label
        Me.dgDatosTotRes = New System.Windows.Forms.DataGrid
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.btnCancelar4 = New System.Windows.Forms.Button
        Me.btnExportar4 = New System.Windows.Forms.Button
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.dgDatosResGral = New System.Windows.Forms.DataGrid
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.btnCancelar5 = New System.Windows.Forms.Button
        Me.btnExportar5 = New System.Windows.Forms.Button
        Me.tsCostoResumen = New System.Windows.Forms.DataGridTableStyle
        Me.tsResumenGral = New System.Windows.Forms.DataGridTableStyle
        Me.Panel1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.dgDatosDet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        CType(Me.dgDatosRes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.dgDatosTot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        CType(Me.dgDatosTotRes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel7.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        CType(Me.dgDatosResGral, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel8.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.LinkLabel1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(926, 32)
        Me.Panel1.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(892, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "PROYECCION DE NOMINA"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LinkLabel1
        '
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.LinkLabel1.Image = CType(resources.GetObject("LinkLabel1.Image"), System.Drawing.Image)
        Me.LinkLabel1.Location = New System.Drawing.Point(892, 0)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(32, 30)
        Me.LinkLabel1.TabIndex = 15
        Me.LinkLabel1.Visible = False
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 556)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(942, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 36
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
        Me.sbpMensaje.Width = 823
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.txtClaveDet)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(8, 8)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(904, 36)
        Me.Panel2.TabIndex = 1
        '
        'txtClaveDet
        '
        Me.txtClaveDet.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveDet.Location = New System.Drawing.Point(120, 7)
        Me.txtClaveDet.MaxLength = 10
        Me.txtClaveDet.Name = "txtClaveDet"
        Me.txtClaveDet.Size = New System.Drawing.Size(79, 20)
        Me.txtClaveDet.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(9, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Clave Trabajador :"
        '
        'dgDatosDet
        '
        Me.dgDatosDet.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgDatosDet.CaptionVisible = False
        Me.dgDatosDet.DataMember = ""
        Me.dgDatosDet.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatosDet.Location = New System.Drawing.Point(8, 52)
        Me.dgDatosDet.Name = "dgDatosDet"
        Me.dgDatosDet.ReadOnly = True
        Me.dgDatosDet.Size = New System.Drawing.Size(904, 366)
        Me.dgDatosDet.TabIndex = 3
        Me.dgDatosDet.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCostoDet})
        '
        'tsCostoDet
        '
        Me.tsCostoDet.DataGrid = Me.dgDatosDet
        Me.tsCostoDet.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(8, 48)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(928, 504)
        Me.TabControl1.TabIndex = 37
        '
        'TabPage1
        '
        Me.TabPage1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Panel4)
        Me.TabPage1.Controls.Add(Me.Panel2)
        Me.TabPage1.Controls.Add(Me.dgDatosDet)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(920, 477)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Detalle"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(7, 423)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(180, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Registros:"
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.btnCancelar1)
        Me.Panel4.Controls.Add(Me.btnExportar1)
        Me.Panel4.Location = New System.Drawing.Point(694, 424)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(216, 48)
        Me.Panel4.TabIndex = 5
        '
        'btnCancelar1
        '
        Me.btnCancelar1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar1.Image = CType(resources.GetObject("btnCancelar1.Image"), System.Drawing.Image)
        Me.btnCancelar1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar1.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar1.Name = "btnCancelar1"
        Me.btnCancelar1.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar1.TabIndex = 9
        Me.btnCancelar1.Text = "      &Cancelar"
        '
        'btnExportar1
        '
        Me.btnExportar1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportar1.Image = CType(resources.GetObject("btnExportar1.Image"), System.Drawing.Image)
        Me.btnExportar1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar1.Location = New System.Drawing.Point(8, 8)
        Me.btnExportar1.Name = "btnExportar1"
        Me.btnExportar1.Size = New System.Drawing.Size(96, 32)
        Me.btnExportar1.TabIndex = 7
        Me.btnExportar1.Text = "       &Exportar"
        '
        'TabPage2
        '
        Me.TabPage2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.Panel5)
        Me.TabPage2.Controls.Add(Me.dgDatosRes)
        Me.TabPage2.Controls.Add(Me.Panel3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(920, 477)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Resumen"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(7, 423)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(180, 16)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Registros:"
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.btnCancelar2)
        Me.Panel5.Controls.Add(Me.btnExportar2)
        Me.Panel5.Location = New System.Drawing.Point(694, 424)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(216, 48)
        Me.Panel5.TabIndex = 6
        '
        'btnCancelar2
        '
        Me.btnCancelar2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar2.Image = CType(resources.GetObject("btnCancelar2.Image"), System.Drawing.Image)
        Me.btnCancelar2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar2.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar2.Name = "btnCancelar2"
        Me.btnCancelar2.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar2.TabIndex = 9
        Me.btnCancelar2.Text = "      &Cancelar"
        '
        'btnExportar2
        '
        Me.btnExportar2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportar2.Image = CType(resources.GetObject("btnExportar2.Image"), System.Drawing.Image)
        Me.btnExportar2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar2.Location = New System.Drawing.Point(8, 8)
        Me.btnExportar2.Name = "btnExportar2"
        Me.btnExportar2.Size = New System.Drawing.Size(96, 32)
        Me.btnExportar2.TabIndex = 7
        Me.btnExportar2.Text = "       &Exportar"
        '
        'dgDatosRes
        '
        Me.dgDatosRes.CaptionVisible = False
        Me.dgDatosRes.DataMember = ""
        Me.dgDatosRes.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatosRes.Location = New System.Drawing.Point(8, 52)
        Me.dgDatosRes.Name = "dgDatosRes"
        Me.dgDatosRes.ReadOnly = True
        Me.dgDatosRes.Size = New System.Drawing.Size(904, 366)
        Me.dgDatosRes.TabIndex = 5
        Me.dgDatosRes.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCostoRes})
        '
        'tsCostoRes
        '
        Me.tsCostoRes.DataGrid = Me.dgDatosRes
        Me.tsCostoRes.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.txtClaveRes)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Location = New System.Drawing.Point(8, 8)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(904, 36)
        Me.Panel3.TabIndex = 2
        '
        'txtClaveRes
        '
        Me.txtClaveRes.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClaveRes.Location = New System.Drawing.Point(120, 7)
        Me.txtClaveRes.MaxLength = 10
        Me.txtClaveRes.Name = "txtClaveRes"
        Me.txtClaveRes.Size = New System.Drawing.Size(79, 20)
        Me.txtClaveRes.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 16)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Clave Trabajador :"
        '
        'TabPage3
        '
        Me.TabPage3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage3.Controls.Add(Me.Label6)
        Me.TabPage3.Controls.Add(Me.dgDatosTot)
        Me.TabPage3.Controls.Add(Me.Panel6)
        Me.TabPage3.Location = New System.Drawing.Point(4, 23)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(920, 477)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Promedio Detalle"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(7, 423)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(177, 16)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Registros:"
        '
        'dgDatosTot
        '
        Me.dgDatosTot.CaptionVisible = False
        Me.dgDatosTot.DataMember = ""
        Me.dgDatosTot.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatosTot.Location = New System.Drawing.Point(8, 8)
        Me.dgDatosTot.Name = "dgDatosTot"
        Me.dgDatosTot.Size = New System.Drawing.Size(904, 410)
        Me.dgDatosTot.TabIndex = 8
        Me.dgDatosTot.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCostoTot})
        '
        'tsCostoTot
        '
        Me.tsCostoTot.DataGrid = Me.dgDatosTot
        Me.tsCostoTot.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'Panel6
        '
        Me.Panel6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.btnCancelar3)
        Me.Panel6.Controls.Add(Me.btnExportar3)
        Me.Panel6.Location = New System.Drawing.Point(694, 424)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(216, 48)
        Me.Panel6.TabIndex = 7
        '
        'btnCancelar3
        '
        Me.btnCancelar3.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar3.Image = CType(resources.GetObject("btnCancelar3.Image"), System.Drawing.Image)
        Me.btnCancelar3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar3.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar3.Name = "btnCancelar3"
        Me.btnCancelar3.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar3.TabIndex = 9
        Me.btnCancelar3.Text = "      &Cancelar"
        '
        'btnExportar3
        '
        Me.btnExportar3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportar3.Image = CType(resources.GetObject("btnExportar3.Image"), System.Drawing.Image)
        Me.btnExportar3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar3.Location = New System.Drawing.Point(8, 8)
        Me.btnExportar3.Name = "btnExportar3"
        Me.btnExportar3.Size = New System.Drawing.Size(96, 32)
        Me.btnExportar3.TabIndex = 7
        Me.btnExportar3.Text = "       &Exportar"
        '
        'TabPage4
        '
        Me.TabPage4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage4.Controls.Add(Me.Label7)
        Me.TabPage4.Controls.Add(Me.dgDatosTotRes)
        Me.TabPage4.Controls.Add(Me.Panel7)
        Me.TabPage4.Location = New System.Drawing.Point(4, 23)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(920, 477)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Promedio Resumen"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(7, 423)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(177, 16)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Registros:"
        '
        'dgDatosTotRes
        '
        Me.dgDatosTotRes.CaptionVisible = False
        Me.dgDatosTotRes.DataMember = ""
        Me.dgDatosTotRes.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatosTotRes.Location = New System.Drawing.Point(8, 8)
        Me.dgDatosTotRes.Name = "dgDatosTotRes"
        Me.dgDatosTotRes.Size = New System.Drawing.Size(904, 410)
        Me.dgDatosTotRes.TabIndex = 9
        Me.dgDatosTotRes.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsCostoResumen})
        '
        'Panel7
        '
        Me.Panel7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel7.Controls.Add(Me.btnCancelar4)
        Me.Panel7.Controls.Add(Me.btnExportar4)
        Me.Panel7.Location = New System.Drawing.Point(694, 424)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(216, 48)
        Me.Panel7.TabIndex = 8
        '
        'btnCancelar4
        '
        Me.btnCancelar4.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar4.Image = CType(resources.GetObject("btnCancelar4.Image"), System.Drawing.Image)
        Me.btnCancelar4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar4.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar4.Name = "btnCancelar4"
        Me.btnCancelar4.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar4.TabIndex = 9
        Me.btnCancelar4.Text = "      &Cancelar"
        '
        'btnExportar4
        '
        Me.btnExportar4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportar4.Image = CType(resources.GetObject("btnExportar4.Image"), System.Drawing.Image)
        Me.btnExportar4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar4.Location = New System.Drawing.Point(8, 8)
        Me.btnExportar4.Name = "btnExportar4"
        Me.btnExportar4.Size = New System.Drawing.Size(96, 32)
        Me.btnExportar4.TabIndex = 7
        Me.btnExportar4.Text = "       &Exportar"
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage5.Controls.Add(Me.Panel8)
        Me.TabPage5.Controls.Add(Me.dgDatosResGral)
        Me.TabPage5.Location = New System.Drawing.Point(4, 23)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(920, 477)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Resumen General"
        '
        'dgDatosResGral
        '
        Me.dgDatosResGral.CaptionVisible = False
        Me.dgDatosResGral.DataMember = ""
        Me.dgDatosResGral.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatosResGral.Location = New System.Drawing.Point(8, 8)
        Me.dgDatosResGral.Name = "dgDatosResGral"
        Me.dgDatosResGral.Size = New System.Drawing.Size(904, 410)
        Me.dgDatosResGral.TabIndex = 10
        Me.dgDatosResGral.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.tsResumenGral})
        '
        'Panel8
        '
        Me.Panel8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel8.Controls.Add(Me.btnCancelar5)
        Me.Panel8.Controls.Add(Me.btnExportar5)
        Me.Panel8.Location = New System.Drawing.Point(694, 424)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(216, 48)
        Me.Panel8.TabIndex = 11
        '
        'btnCancelar5
        '
        Me.btnCancelar5.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar5.Image = CType(resources.GetObject("btnCancelar5.Image"), System.Drawing.Image)
        Me.btnCancelar5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar5.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar5.Name = "btnCancelar5"
        Me.btnCancelar5.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar5.TabIndex = 9
        Me.btnCancelar5.Text = "      &Cancelar"
        '
        'btnExportar5
        '
        Me.btnExportar5.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportar5.Image = CType(resources.GetObject("btnExportar5.Image"), System.Drawing.Image)
        Me.btnExportar5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar5.Location = New System.Drawing.Point(8, 8)
        Me.btnExportar5.Name = "btnExportar5"
        Me.btnExportar5.Size = New System.Drawing.Size(96, 32)
        Me.btnExportar5.TabIndex = 7
        Me.btnExportar5.Text = "       &Exportar"
        '
        'tsCostoResumen
        '
        Me.tsCostoResumen.DataGrid = Me.dgDatosTotRes
        Me.tsCostoResumen.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'tsResumenGral
        '
        Me.tsResumenGral.DataGrid = Me.dgDatosResGral
        Me.tsResumenGral.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'NR920013
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(942, 580)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR920013"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR920013"
        Me.Panel1.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.dgDatosDet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        CType(Me.dgDatosRes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.dgDatosTot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        CType(Me.dgDatosTotRes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel7.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        CType(Me.dgDatosResGral, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel8.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
