Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Namespace ESPIRIT.REPORTES
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR150010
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

    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnSeleccionar1 As System.Windows.Forms.Button
    Friend WithEvents clbquincenas As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtquin1 As System.Windows.Forms.TextBox
    Friend WithEvents cmbsel As System.Windows.Forms.ComboBox
    Friend WithEvents dtpfechai As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpfechaf As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFechas As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chklSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents cmbagrupa As System.Windows.Forms.ComboBox
    Friend WithEvents clbagrupa As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccionar2 As System.Windows.Forms.Button
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents btnGenerar As System.Windows.Forms.Button
    Friend WithEvents cmbconceptos As System.Windows.Forms.ComboBox

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NR150010))
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnExportar = New System.Windows.Forms.Button
        Me.btnGenerar = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.dgDatos = New System.Windows.Forms.DataGrid
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.Panel10 = New System.Windows.Forms.Panel
        Me.btnSeleccionar2 = New System.Windows.Forms.Button
        Me.cmbagrupa = New System.Windows.Forms.ComboBox
        Me.clbagrupa = New System.Windows.Forms.CheckedListBox
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.chklSucursales = New System.Windows.Forms.CheckedListBox
        Me.dtpfechaf = New System.Windows.Forms.DateTimePicker
        Me.dtpfechai = New System.Windows.Forms.DateTimePicker
        Me.cmbsel = New System.Windows.Forms.ComboBox
        Me.txtquin1 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSeleccionar1 = New System.Windows.Forms.Button
        Me.clbquincenas = New System.Windows.Forms.CheckedListBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblFechas = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.cmbconceptos = New System.Windows.Forms.ComboBox
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel9.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 572)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(894, 24)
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
        Me.sbpMensaje.Width = 758
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelar)
        Me.Panel3.Controls.Add(Me.btnExportar)
        Me.Panel3.Controls.Add(Me.btnGenerar)
        Me.Panel3.Location = New System.Drawing.Point(552, 520)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(336, 48)
        Me.Panel3.TabIndex = 7
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(232, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 9
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnExportar
        '
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(120, 8)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(104, 32)
        Me.btnExportar.TabIndex = 24
        Me.btnExportar.Text = "       &Exportar"
        '
        'btnGenerar
        '
        Me.btnGenerar.Image = CType(resources.GetObject("btnGenerar.Image"), System.Drawing.Image)
        Me.btnGenerar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGenerar.Location = New System.Drawing.Point(8, 8)
        Me.btnGenerar.Name = "btnGenerar"
        Me.btnGenerar.Size = New System.Drawing.Size(104, 32)
        Me.btnGenerar.TabIndex = 23
        Me.btnGenerar.Text = "        Generar"
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(880, 32)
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
        Me.Label1.Size = New System.Drawing.Size(878, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "REPORTE DE CONCEPTOS (PUESTOS Y DEPTOS)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.cmbconceptos)
        Me.Panel4.Controls.Add(Me.dgDatos)
        Me.Panel4.Controls.Add(Me.Panel9)
        Me.Panel4.Controls.Add(Me.btnSeleccionar2)
        Me.Panel4.Controls.Add(Me.cmbagrupa)
        Me.Panel4.Controls.Add(Me.clbagrupa)
        Me.Panel4.Controls.Add(Me.Panel7)
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.chklSucursales)
        Me.Panel4.Controls.Add(Me.dtpfechaf)
        Me.Panel4.Controls.Add(Me.dtpfechai)
        Me.Panel4.Controls.Add(Me.cmbsel)
        Me.Panel4.Controls.Add(Me.txtquin1)
        Me.Panel4.Controls.Add(Me.Label2)
        Me.Panel4.Controls.Add(Me.btnSeleccionar1)
        Me.Panel4.Controls.Add(Me.clbquincenas)
        Me.Panel4.Controls.Add(Me.Label9)
        Me.Panel4.Controls.Add(Me.lblFechas)
        Me.Panel4.Controls.Add(Me.Panel2)
        Me.Panel4.Location = New System.Drawing.Point(8, 48)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(880, 464)
        Me.Panel4.TabIndex = 2
        '
        'dgDatos
        '
        Me.dgDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgDatos.CaptionVisible = False
        Me.dgDatos.DataMember = ""
        Me.dgDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDatos.Location = New System.Drawing.Point(8, 216)
        Me.dgDatos.Name = "dgDatos"
        Me.dgDatos.ReadOnly = True
        Me.dgDatos.Size = New System.Drawing.Size(864, 240)
        Me.dgDatos.TabIndex = 123
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel9.Controls.Add(Me.Panel10)
        Me.Panel9.Location = New System.Drawing.Point(616, 0)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(4, 200)
        Me.Panel9.TabIndex = 122
        '
        'Panel10
        '
        Me.Panel10.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel10.Location = New System.Drawing.Point(-1, 24)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(304, 8)
        Me.Panel10.TabIndex = 15
        '
        'btnSeleccionar2
        '
        Me.btnSeleccionar2.Location = New System.Drawing.Point(624, 168)
        Me.btnSeleccionar2.Name = "btnSeleccionar2"
        Me.btnSeleccionar2.Size = New System.Drawing.Size(248, 23)
        Me.btnSeleccionar2.TabIndex = 121
        Me.btnSeleccionar2.Text = "Deselecionar Todo"
        '
        'cmbagrupa
        '
        Me.cmbagrupa.Items.AddRange(New Object() {"Puestos", "Departamentos"})
        Me.cmbagrupa.Location = New System.Drawing.Point(624, 8)
        Me.cmbagrupa.Name = "cmbagrupa"
        Me.cmbagrupa.Size = New System.Drawing.Size(128, 23)
        Me.cmbagrupa.TabIndex = 120
        '
        'clbagrupa
        '
        Me.clbagrupa.CheckOnClick = True
        Me.clbagrupa.Location = New System.Drawing.Point(624, 32)
        Me.clbagrupa.Name = "clbagrupa"
        Me.clbagrupa.Size = New System.Drawing.Size(248, 132)
        Me.clbagrupa.TabIndex = 119
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel7.Controls.Add(Me.Panel8)
        Me.Panel7.Location = New System.Drawing.Point(344, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(4, 200)
        Me.Panel7.TabIndex = 118
        '
        'Panel8
        '
        Me.Panel8.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel8.Location = New System.Drawing.Point(-1, 24)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(304, 8)
        Me.Panel8.TabIndex = 15
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Controls.Add(Me.Panel6)
        Me.Panel5.Location = New System.Drawing.Point(8, 200)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(864, 4)
        Me.Panel5.TabIndex = 117
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Location = New System.Drawing.Point(-1, 24)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(304, 8)
        Me.Panel6.TabIndex = 15
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 112)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(158, 17)
        Me.Label3.TabIndex = 115
        Me.Label3.Text = "Seleccione una Sucursal :"
        '
        'chklSucursales
        '
        Me.chklSucursales.CheckOnClick = True
        Me.chklSucursales.Location = New System.Drawing.Point(8, 136)
        Me.chklSucursales.Name = "chklSucursales"
        Me.chklSucursales.Size = New System.Drawing.Size(328, 52)
        Me.chklSucursales.TabIndex = 114
        '
        'dtpfechaf
        '
        Me.dtpfechaf.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpfechaf.Location = New System.Drawing.Point(224, 72)
        Me.dtpfechaf.Name = "dtpfechaf"
        Me.dtpfechaf.Size = New System.Drawing.Size(112, 21)
        Me.dtpfechaf.TabIndex = 113
        Me.dtpfechaf.Visible = False
        '
        'dtpfechai
        '
        Me.dtpfechai.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpfechai.Location = New System.Drawing.Point(224, 40)
        Me.dtpfechai.Name = "dtpfechai"
        Me.dtpfechai.Size = New System.Drawing.Size(112, 21)
        Me.dtpfechai.TabIndex = 111
        Me.dtpfechai.Visible = False
        '
        'cmbsel
        '
        Me.cmbsel.Items.AddRange(New Object() {"Nomina", "Finiquitos"})
        Me.cmbsel.Location = New System.Drawing.Point(8, 56)
        Me.cmbsel.Name = "cmbsel"
        Me.cmbsel.Size = New System.Drawing.Size(128, 23)
        Me.cmbsel.TabIndex = 106
        '
        'txtquin1
        '
        Me.txtquin1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtquin1.Location = New System.Drawing.Point(224, 56)
        Me.txtquin1.MaxLength = 4
        Me.txtquin1.Name = "txtquin1"
        Me.txtquin1.Size = New System.Drawing.Size(112, 21)
        Me.txtquin1.TabIndex = 1
        Me.txtquin1.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(160, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 17)
        Me.Label2.TabIndex = 105
        Me.Label2.Text = "Periodo:"
        '
        'btnSeleccionar1
        '
        Me.btnSeleccionar1.Location = New System.Drawing.Point(360, 168)
        Me.btnSeleccionar1.Name = "btnSeleccionar1"
        Me.btnSeleccionar1.Size = New System.Drawing.Size(248, 23)
        Me.btnSeleccionar1.TabIndex = 102
        Me.btnSeleccionar1.Text = "Deselecionar Todo"
        '
        'clbquincenas
        '
        Me.clbquincenas.CheckOnClick = True
        Me.clbquincenas.Location = New System.Drawing.Point(360, 32)
        Me.clbquincenas.Name = "clbquincenas"
        Me.clbquincenas.Size = New System.Drawing.Size(248, 132)
        Me.clbquincenas.TabIndex = 96
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(40, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(254, 17)
        Me.Label9.TabIndex = 88
        Me.Label9.Text = "Seleccione el Tipo de Reporte a consultar:"
        '
        'lblFechas
        '
        Me.lblFechas.AutoSize = True
        Me.lblFechas.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFechas.Location = New System.Drawing.Point(160, 56)
        Me.lblFechas.Name = "lblFechas"
        Me.lblFechas.Size = New System.Drawing.Size(51, 17)
        Me.lblFechas.TabIndex = 90
        Me.lblFechas.Text = "Fechas:"
        Me.lblFechas.Visible = False
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(8, 104)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(328, 4)
        Me.Panel2.TabIndex = 84
        '
        'cmbconceptos
        '
        Me.cmbconceptos.Items.AddRange(New Object() {"Percepciones", "Deducciones", "Conceptos"})
        Me.cmbconceptos.Location = New System.Drawing.Point(360, 8)
        Me.cmbconceptos.Name = "cmbconceptos"
        Me.cmbconceptos.Size = New System.Drawing.Size(128, 23)
        Me.cmbconceptos.TabIndex = 124
        '
        'NR150010
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.ClientSize = New System.Drawing.Size(894, 596)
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
        Me.Name = "NR150010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR150010"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        CType(Me.dgDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel9.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
