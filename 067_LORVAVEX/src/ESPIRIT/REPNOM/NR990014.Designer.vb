Namespace ESPIRIT.REPNOM
Partial Class NR990014
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents tcFideicomisos As System.Windows.Forms.TabControl
    Friend WithEvents tpFlujoNomina As System.Windows.Forms.TabPage
    Friend WithEvents tpFlujoRelativos As System.Windows.Forms.TabPage
    Friend WithEvents tpFusionados As System.Windows.Forms.TabPage
    Friend WithEvents dgFlujoNomina As System.Windows.Forms.DataGrid
    Friend WithEvents dgFlujoRelativos As System.Windows.Forms.DataGrid
    Friend WithEvents dgFusionados As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle2 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DataGridTableStyle3 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NR990014))
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnExportar = New System.Windows.Forms.Button
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.tcFideicomisos = New System.Windows.Forms.TabControl
        Me.tpFlujoNomina = New System.Windows.Forms.TabPage
        Me.dgFlujoNomina = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle2 = New System.Windows.Forms.DataGridTableStyle
        Me.tpFlujoRelativos = New System.Windows.Forms.TabPage
        Me.dgFlujoRelativos = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle3 = New System.Windows.Forms.DataGridTableStyle
        Me.tpFusionados = New System.Windows.Forms.TabPage
        Me.dgFusionados = New System.Windows.Forms.DataGrid
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.Panel3.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.tcFideicomisos.SuspendLayout()
        Me.tpFlujoNomina.SuspendLayout()
        CType(Me.dgFlujoNomina, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpFlujoRelativos.SuspendLayout()
        CType(Me.dgFlujoRelativos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpFusionados.SuspendLayout()
        CType(Me.dgFusionados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelar)
        Me.Panel3.Controls.Add(Me.btnExportar)
        Me.Panel3.Location = New System.Drawing.Point(734, 434)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(216, 48)
        Me.Panel3.TabIndex = 5
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(112, 7)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 8
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnExportar
        '
        Me.btnExportar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(8, 7)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(96, 32)
        Me.btnExportar.TabIndex = 7
        Me.btnExportar.Text = "Exportar"
        Me.btnExportar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 486)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(956, 24)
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
        Me.sbpMensaje.Width = 837
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.tcFideicomisos)
        Me.Panel2.Location = New System.Drawing.Point(8, 72)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(942, 356)
        Me.Panel2.TabIndex = 2
        '
        'tcFideicomisos
        '
        Me.tcFideicomisos.Controls.Add(Me.tpFlujoNomina)
        Me.tcFideicomisos.Controls.Add(Me.tpFlujoRelativos)
        Me.tcFideicomisos.Controls.Add(Me.tpFusionados)
        Me.tcFideicomisos.Location = New System.Drawing.Point(4, 3)
        Me.tcFideicomisos.Name = "tcFideicomisos"
        Me.tcFideicomisos.SelectedIndex = 0
        Me.tcFideicomisos.Size = New System.Drawing.Size(933, 348)
        Me.tcFideicomisos.TabIndex = 0
        '
        'tpFlujoNomina
        '
        Me.tpFlujoNomina.BackColor = System.Drawing.Color.Gainsboro
        Me.tpFlujoNomina.Controls.Add(Me.dgFlujoNomina)
        Me.tpFlujoNomina.Location = New System.Drawing.Point(4, 23)
        Me.tpFlujoNomina.Name = "tpFlujoNomina"
        Me.tpFlujoNomina.Padding = New System.Windows.Forms.Padding(3)
        Me.tpFlujoNomina.Size = New System.Drawing.Size(925, 321)
        Me.tpFlujoNomina.TabIndex = 1
        Me.tpFlujoNomina.Text = "Flujo Nomina"
        '
        'dgFlujoNomina
        '
        Me.dgFlujoNomina.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgFlujoNomina.CaptionVisible = False
        Me.dgFlujoNomina.DataMember = ""
        Me.dgFlujoNomina.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgFlujoNomina.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgFlujoNomina.Location = New System.Drawing.Point(3, 4)
        Me.dgFlujoNomina.Name = "dgFlujoNomina"
        Me.dgFlujoNomina.ReadOnly = True
        Me.dgFlujoNomina.RowHeadersVisible = False
        Me.dgFlujoNomina.Size = New System.Drawing.Size(919, 312)
        Me.dgFlujoNomina.TabIndex = 2
        Me.dgFlujoNomina.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle2})
        '
        'DataGridTableStyle2
        '
        Me.DataGridTableStyle2.DataGrid = Me.dgFlujoNomina
        Me.DataGridTableStyle2.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'tpFlujoRelativos
        '
        Me.tpFlujoRelativos.BackColor = System.Drawing.Color.Gainsboro
        Me.tpFlujoRelativos.Controls.Add(Me.dgFlujoRelativos)
        Me.tpFlujoRelativos.Location = New System.Drawing.Point(4, 23)
        Me.tpFlujoRelativos.Name = "tpFlujoRelativos"
        Me.tpFlujoRelativos.Size = New System.Drawing.Size(925, 321)
        Me.tpFlujoRelativos.TabIndex = 2
        Me.tpFlujoRelativos.Text = "Flujo Relativos"
        '
        'dgFlujoRelativos
        '
        Me.dgFlujoRelativos.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgFlujoRelativos.CaptionVisible = False
        Me.dgFlujoRelativos.DataMember = ""
        Me.dgFlujoRelativos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgFlujoRelativos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgFlujoRelativos.Location = New System.Drawing.Point(3, 4)
        Me.dgFlujoRelativos.Name = "dgFlujoRelativos"
        Me.dgFlujoRelativos.ReadOnly = True
        Me.dgFlujoRelativos.RowHeadersVisible = False
        Me.dgFlujoRelativos.Size = New System.Drawing.Size(919, 312)
        Me.dgFlujoRelativos.TabIndex = 2
        Me.dgFlujoRelativos.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle3})
        '
        'DataGridTableStyle3
        '
        Me.DataGridTableStyle3.DataGrid = Me.dgFlujoRelativos
        Me.DataGridTableStyle3.HeaderForeColor = System.Drawing.SystemColors.ControlText
        '
        'tpFusionados
        '
        Me.tpFusionados.BackColor = System.Drawing.Color.Gainsboro
        Me.tpFusionados.Controls.Add(Me.dgFusionados)
        Me.tpFusionados.Location = New System.Drawing.Point(4, 23)
        Me.tpFusionados.Name = "tpFusionados"
        Me.tpFusionados.Size = New System.Drawing.Size(925, 321)
        Me.tpFusionados.TabIndex = 3
        Me.tpFusionados.Text = "Fusionados"
        '
        'dgFusionados
        '
        Me.dgFusionados.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgFusionados.CaptionVisible = False
        Me.dgFusionados.DataMember = ""
        Me.dgFusionados.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgFusionados.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgFusionados.Location = New System.Drawing.Point(3, 4)
        Me.dgFusionados.Name = "dgFusionados"
        Me.dgFusionados.ReadOnly = True
        Me.dgFusionados.RowHeadersVisible = False
        Me.dgFusionados.Size = New System.Drawing.Size(919, 312)
        Me.dgFusionados.TabIndex = 2
        Me.dgFusionados.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'Panel6
        '
        Me.Panel6.BackgroundImage = CType(resources.GetObject("Panel6.BackgroundImage"), System.Drawing.Image)
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.Label3)
        Me.Panel6.Location = New System.Drawing.Point(8, 8)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(942, 32)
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
        Me.Label3.Size = New System.Drawing.Size(940, 30)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "FIDEICOMISOS"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(8, 46)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(543, 20)
        Me.TextBox1.TabIndex = 13
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(557, 46)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(391, 20)
        Me.TextBox2.TabIndex = 14
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 434)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 14)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Registros : 0"
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.dgFusionados
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.RowHeadersVisible = False
        '
        'NR990014
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(956, 510)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR990014"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR990014"
        Me.Panel3.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.tcFideicomisos.ResumeLayout(False)
        Me.tpFlujoNomina.ResumeLayout(False)
        CType(Me.dgFlujoNomina, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpFlujoRelativos.ResumeLayout(False)
        CType(Me.dgFlujoRelativos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpFusionados.ResumeLayout(False)
        CType(Me.dgFusionados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel6.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
End Class
End Namespace
