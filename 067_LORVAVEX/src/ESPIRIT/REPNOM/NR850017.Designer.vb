Namespace ESPIRIT.REPNOM
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NR850017
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents odAbrirArchivo As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtOriginal As System.Windows.Forms.TextBox
    Friend WithEvents btnOriginal As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCopia As System.Windows.Forms.TextBox
    Friend WithEvents btnCopia As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPensionOriginal As System.Windows.Forms.TextBox
    Friend WithEvents txtPensionCopia As System.Windows.Forms.TextBox
    Friend WithEvents btnPensionOriginal As System.Windows.Forms.Button
    Friend WithEvents btnPensionCopia As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NR850017))
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.odAbrirArchivo = New System.Windows.Forms.OpenFileDialog
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.btnCopia = New System.Windows.Forms.Button
        Me.txtCopia = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOriginal = New System.Windows.Forms.Button
        Me.txtOriginal = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.btnPensionCopia = New System.Windows.Forms.Button
        Me.btnPensionOriginal = New System.Windows.Forms.Button
        Me.txtPensionCopia = New System.Windows.Forms.TextBox
        Me.txtPensionOriginal = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel2.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.btnCancelar)
        Me.Panel2.Controls.Add(Me.btnAceptar)
        Me.Panel2.Location = New System.Drawing.Point(508, 204)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(213, 48)
        Me.Panel2.TabIndex = 10
        '
        'btnCancelar
        '
        Me.btnCancelar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(110, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 12
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.ForeColor = System.Drawing.SystemColors.WindowFrame
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(7, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 11
        Me.btnAceptar.Text = "      &Aceptar"
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 260)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(728, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 19
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Text = "<Esc> Menú anterior"
        Me.sbpEsc.Width = 119
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Width = 609
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(714, 32)
        Me.Panel1.TabIndex = 20
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(712, 30)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "DISEÑO DE RECIBO"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(8, 48)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(712, 149)
        Me.TabControl1.TabIndex = 21
        '
        'TabPage1
        '
        Me.TabPage1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage1.Controls.Add(Me.btnCopia)
        Me.TabPage1.Controls.Add(Me.txtCopia)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.btnOriginal)
        Me.TabPage1.Controls.Add(Me.txtOriginal)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(704, 122)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Nomina"
        '
        'btnCopia
        '
        Me.btnCopia.Location = New System.Drawing.Point(664, 84)
        Me.btnCopia.Name = "btnCopia"
        Me.btnCopia.Size = New System.Drawing.Size(33, 23)
        Me.btnCopia.TabIndex = 103
        Me.btnCopia.Text = "...."
        '
        'txtCopia
        '
        Me.txtCopia.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCopia.Location = New System.Drawing.Point(8, 87)
        Me.txtCopia.MaxLength = 1000
        Me.txtCopia.Name = "txtCopia"
        Me.txtCopia.ReadOnly = True
        Me.txtCopia.Size = New System.Drawing.Size(654, 20)
        Me.txtCopia.TabIndex = 102
        Me.txtCopia.Text = ""
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 101
        Me.Label1.Text = "Formato en Copia"
        '
        'btnOriginal
        '
        Me.btnOriginal.Location = New System.Drawing.Point(664, 26)
        Me.btnOriginal.Name = "btnOriginal"
        Me.btnOriginal.Size = New System.Drawing.Size(33, 23)
        Me.btnOriginal.TabIndex = 100
        Me.btnOriginal.Text = "...."
        '
        'txtOriginal
        '
        Me.txtOriginal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOriginal.Location = New System.Drawing.Point(8, 29)
        Me.txtOriginal.MaxLength = 1000
        Me.txtOriginal.Name = "txtOriginal"
        Me.txtOriginal.ReadOnly = True
        Me.txtOriginal.Size = New System.Drawing.Size(653, 20)
        Me.txtOriginal.TabIndex = 99
        Me.txtOriginal.Text = ""
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(8, 8)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(117, 16)
        Me.Label16.TabIndex = 98
        Me.Label16.Text = "Formato en Original"
        '
        'TabPage2
        '
        Me.TabPage2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage2.Controls.Add(Me.btnPensionCopia)
        Me.TabPage2.Controls.Add(Me.btnPensionOriginal)
        Me.TabPage2.Controls.Add(Me.txtPensionCopia)
        Me.TabPage2.Controls.Add(Me.txtPensionOriginal)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 23)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(704, 122)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Pension Alimenticia"
        '
        'btnPensionCopia
        '
        Me.btnPensionCopia.Location = New System.Drawing.Point(664, 84)
        Me.btnPensionCopia.Name = "btnPensionCopia"
        Me.btnPensionCopia.Size = New System.Drawing.Size(33, 23)
        Me.btnPensionCopia.TabIndex = 5
        Me.btnPensionCopia.Text = "...."
        '
        'btnPensionOriginal
        '
        Me.btnPensionOriginal.Location = New System.Drawing.Point(664, 26)
        Me.btnPensionOriginal.Name = "btnPensionOriginal"
        Me.btnPensionOriginal.Size = New System.Drawing.Size(33, 23)
        Me.btnPensionOriginal.TabIndex = 4
        Me.btnPensionOriginal.Text = "...."
        '
        'txtPensionCopia
        '
        Me.txtPensionCopia.Location = New System.Drawing.Point(8, 87)
        Me.txtPensionCopia.Name = "txtPensionCopia"
        Me.txtPensionCopia.ReadOnly = True
        Me.txtPensionCopia.Size = New System.Drawing.Size(653, 20)
        Me.txtPensionCopia.TabIndex = 3
        Me.txtPensionCopia.Text = ""
        '
        'txtPensionOriginal
        '
        Me.txtPensionOriginal.Location = New System.Drawing.Point(8, 29)
        Me.txtPensionOriginal.Name = "txtPensionOriginal"
        Me.txtPensionOriginal.ReadOnly = True
        Me.txtPensionOriginal.Size = New System.Drawing.Size(653, 20)
        Me.txtPensionOriginal.TabIndex = 2
        Me.txtPensionOriginal.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Formato en Copia"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(120, 14)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Formato en Original"
        '
        'NR850017
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(728, 284)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NR850017"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NR850017"
        Me.Panel2.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
