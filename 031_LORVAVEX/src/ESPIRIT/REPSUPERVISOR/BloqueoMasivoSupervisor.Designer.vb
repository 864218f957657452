Namespace ESPIRIT.REPSUPERVISOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BloqueoMasivoSupervisor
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

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents tmrMsj As System.Windows.Forms.Timer
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BloqueoMasivoSupervisor))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.staBar = New System.Windows.Forms.StatusBar()
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel()
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel()
        Me.tmrMsj = New System.Windows.Forms.Timer(Me.components)
        Me.btnBloquear = New System.Windows.Forms.Button()
        Me.btnDesbloquear = New System.Windows.Forms.Button()
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btnSeleccionar = New System.Windows.Forms.Button()
        Me.lblSeleccionar = New System.Windows.Forms.Label()
        Me.chkSupervisores = New System.Windows.Forms.CheckedListBox()
        Me.cmbEstatus = New System.Windows.Forms.ComboBox()
        Me.Panel1.SuspendLayout()
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(524, 32)
        Me.Panel1.TabIndex = 34
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(522, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "9999"
        Me.Label1.Text = "BLOQUEO MASIVO SUPERVISOR"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'staBar
        '
        Me.staBar.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.staBar.Location = New System.Drawing.Point(0, 335)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(540, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 90
        Me.staBar.Text = "staBar"
        '
        'sbpEsc
        '
        Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpEsc.Name = "sbpEsc"
        Me.sbpEsc.Text = "Msj."
        Me.sbpEsc.Width = 39
        '
        'sbpMensaje
        '
        Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMensaje.Name = "sbpMensaje"
        Me.sbpMensaje.Width = 501
        '
        'tmrMsj
        '
        Me.tmrMsj.Interval = 2000
        '
        'btnBloquear
        '
        Me.btnBloquear.Font = New System.Drawing.Font("Microsoft Tai Le", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBloquear.Image = CType(resources.GetObject("btnBloquear.Image"), System.Drawing.Image)
        Me.btnBloquear.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBloquear.Location = New System.Drawing.Point(300, 274)
        Me.btnBloquear.Name = "btnBloquear"
        Me.btnBloquear.Size = New System.Drawing.Size(113, 44)
        Me.btnBloquear.TabIndex = 95
        Me.btnBloquear.Text = "&Bloquear"
        Me.btnBloquear.UseVisualStyleBackColor = True
        '
        'btnDesbloquear
        '
        Me.btnDesbloquear.Font = New System.Drawing.Font("Microsoft Tai Le", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDesbloquear.Image = CType(resources.GetObject("btnDesbloquear.Image"), System.Drawing.Image)
        Me.btnDesbloquear.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDesbloquear.Location = New System.Drawing.Point(415, 274)
        Me.btnDesbloquear.Name = "btnDesbloquear"
        Me.btnDesbloquear.Size = New System.Drawing.Size(113, 44)
        Me.btnDesbloquear.TabIndex = 96
        Me.btnDesbloquear.Text = "     &Desbloquear"
        Me.btnDesbloquear.UseVisualStyleBackColor = True
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEmpresa.Location = New System.Drawing.Point(67, 46)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(465, 22)
        Me.cmbEmpresa.TabIndex = 98
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 20)
        Me.Label2.TabIndex = 97
        Me.Label2.Text = "Empresa"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Location = New System.Drawing.Point(8, 74)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(524, 4)
        Me.Panel2.TabIndex = 99
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(290, 76)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(4, 258)
        Me.Panel4.TabIndex = 104
        '
        'btnSeleccionar
        '
        Me.btnSeleccionar.Location = New System.Drawing.Point(9, 308)
        Me.btnSeleccionar.Name = "btnSeleccionar"
        Me.btnSeleccionar.Size = New System.Drawing.Size(277, 23)
        Me.btnSeleccionar.TabIndex = 103
        Me.btnSeleccionar.Text = "Seleccionar Todos"
        '
        'lblSeleccionar
        '
        Me.lblSeleccionar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSeleccionar.Location = New System.Drawing.Point(5, 93)
        Me.lblSeleccionar.Name = "lblSeleccionar"
        Me.lblSeleccionar.Size = New System.Drawing.Size(156, 19)
        Me.lblSeleccionar.TabIndex = 102
        Me.lblSeleccionar.Text = "Seleccionar Supervisores"
        '
        'chkSupervisores
        '
        Me.chkSupervisores.Location = New System.Drawing.Point(8, 118)
        Me.chkSupervisores.Name = "chkSupervisores"
        Me.chkSupervisores.Size = New System.Drawing.Size(278, 184)
        Me.chkSupervisores.TabIndex = 101
        '
        'cmbEstatus
        '
        Me.cmbEstatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEstatus.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEstatus.Items.AddRange(New Object() {"Activos", "Bloqueados"})
        Me.cmbEstatus.Location = New System.Drawing.Point(167, 90)
        Me.cmbEstatus.Name = "cmbEstatus"
        Me.cmbEstatus.Size = New System.Drawing.Size(119, 22)
        Me.cmbEstatus.TabIndex = 105
        '
        'BloqueoMasivoSupervisor
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(540, 359)
        Me.Controls.Add(Me.cmbEstatus)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.btnSeleccionar)
        Me.Controls.Add(Me.lblSeleccionar)
        Me.Controls.Add(Me.chkSupervisores)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnDesbloquear)
        Me.Controls.Add(Me.btnBloquear)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BloqueoMasivoSupervisor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BloqueoMasivoSupervisor"
        Me.Panel1.ResumeLayout(False)
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnBloquear As Button
    Friend WithEvents btnDesbloquear As Button
    Friend WithEvents cmbEmpresa As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents btnSeleccionar As Button
    Friend WithEvents lblSeleccionar As Label
    Friend WithEvents chkSupervisores As CheckedListBox
    Friend WithEvents cmbEstatus As ComboBox
End Class
End Namespace
