Namespace ESPIRIT.RELOJ
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RC410010
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RC410010))
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label13 = New System.Windows.Forms.Label
        Me.lnkHelp = New System.Windows.Forms.LinkLabel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.chkRelojes = New System.Windows.Forms.CheckedListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnSeleccionar = New System.Windows.Forms.Button
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.btnInterface = New System.Windows.Forms.Button
        Me.btnAfectar = New System.Windows.Forms.Button
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LBLog = New System.Windows.Forms.ListBox
        Me.progressBar = New System.Windows.Forms.ProgressBar
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.lvLogs = New System.Windows.Forms.ListView
        Me.lvLogsch1 = New System.Windows.Forms.ColumnHeader
        Me.lvLogsch2 = New System.Windows.Forms.ColumnHeader
        Me.lvLogsch4 = New System.Windows.Forms.ColumnHeader
        Me.lvLogsch5 = New System.Windows.Forms.ColumnHeader
        Me.lvLogsch6 = New System.Windows.Forms.ColumnHeader
        Me.btnBorrarReg = New System.Windows.Forms.Button
        Me.lblProgress = New System.Windows.Forms.Label
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.lnkHelp)
        Me.Panel2.Location = New System.Drawing.Point(5, 7)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(825, 32)
        Me.Panel2.TabIndex = 12
        '
        'Label13
        '
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.White
        Me.Label13.Location = New System.Drawing.Point(287, 3)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(241, 24)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "INTERFACE LECTORES"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lnkHelp
        '
        Me.lnkHelp.BackColor = System.Drawing.Color.Transparent
        Me.lnkHelp.Dock = System.Windows.Forms.DockStyle.Right
        Me.lnkHelp.Image = CType(resources.GetObject("lnkHelp.Image"), System.Drawing.Image)
        Me.lnkHelp.Location = New System.Drawing.Point(791, 0)
        Me.lnkHelp.Name = "lnkHelp"
        Me.lnkHelp.Size = New System.Drawing.Size(32, 30)
        Me.lnkHelp.TabIndex = 14
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(618, 482)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(104, 32)
        Me.Button1.TabIndex = 13
        Me.Button1.Text = "Limpia"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Button2
        '
        Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button2.Location = New System.Drawing.Point(728, 482)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(104, 32)
        Me.Button2.TabIndex = 14
        Me.Button2.Text = "Salir"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Panel4)
        Me.Panel1.Location = New System.Drawing.Point(5, 475)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(830, 4)
        Me.Panel1.TabIndex = 15
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(-2, -34)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(830, 4)
        Me.Panel4.TabIndex = 16
        '
        'chkRelojes
        '
        Me.chkRelojes.FormattingEnabled = True
        Me.chkRelojes.Location = New System.Drawing.Point(8, 64)
        Me.chkRelojes.Name = "chkRelojes"
        Me.chkRelojes.Size = New System.Drawing.Size(267, 379)
        Me.chkRelojes.TabIndex = 16
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Seleccionar Lector"
        '
        'btnSeleccionar
        '
        Me.btnSeleccionar.Location = New System.Drawing.Point(7, 447)
        Me.btnSeleccionar.Name = "btnSeleccionar"
        Me.btnSeleccionar.Size = New System.Drawing.Size(268, 23)
        Me.btnSeleccionar.TabIndex = 18
        Me.btnSeleccionar.Text = "Seleccionar Todo"
        Me.btnSeleccionar.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Location = New System.Drawing.Point(281, 40)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(4, 436)
        Me.Panel3.TabIndex = 19
        '
        'btnInterface
        '
        Me.btnInterface.Location = New System.Drawing.Point(293, 46)
        Me.btnInterface.Name = "btnInterface"
        Me.btnInterface.Size = New System.Drawing.Size(142, 23)
        Me.btnInterface.TabIndex = 26
        Me.btnInterface.Text = "Obtener registros"
        Me.btnInterface.UseVisualStyleBackColor = True
        '
        'btnAfectar
        '
        Me.btnAfectar.Location = New System.Drawing.Point(441, 46)
        Me.btnAfectar.Name = "btnAfectar"
        Me.btnAfectar.Size = New System.Drawing.Size(142, 23)
        Me.btnAfectar.TabIndex = 27
        Me.btnAfectar.Text = "Importar registros"
        Me.btnAfectar.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel7.Controls.Add(Me.Panel8)
        Me.Panel7.Location = New System.Drawing.Point(283, 76)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(549, 4)
        Me.Panel7.TabIndex = 29
        '
        'Panel8
        '
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel8.Location = New System.Drawing.Point(-2, -34)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(830, 4)
        Me.Panel8.TabIndex = 16
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LBLog)
        Me.GroupBox1.Location = New System.Drawing.Point(287, 397)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(545, 74)
        Me.GroupBox1.TabIndex = 30
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Log Ejecucion"
        '
        'LBLog
        '
        Me.LBLog.FormattingEnabled = True
        Me.LBLog.Location = New System.Drawing.Point(6, 16)
        Me.LBLog.Name = "LBLog"
        Me.LBLog.Size = New System.Drawing.Size(532, 56)
        Me.LBLog.TabIndex = 0
        '
        'progressBar
        '
        Me.progressBar.Location = New System.Drawing.Point(118, 488)
        Me.progressBar.Name = "progressBar"
        Me.progressBar.Size = New System.Drawing.Size(494, 21)
        Me.progressBar.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lvLogs)
        Me.GroupBox2.Location = New System.Drawing.Point(287, 81)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(545, 310)
        Me.GroupBox2.TabIndex = 31
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Movimientos"
        '
        'lvLogs
        '
        Me.lvLogs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.lvLogsch1, Me.lvLogsch2, Me.lvLogsch4, Me.lvLogsch5, Me.lvLogsch6})
        Me.lvLogs.GridLines = True
        Me.lvLogs.Location = New System.Drawing.Point(6, 17)
        Me.lvLogs.Name = "lvLogs"
        Me.lvLogs.Size = New System.Drawing.Size(532, 287)
        Me.lvLogs.TabIndex = 0
        Me.lvLogs.UseCompatibleStateImageBehavior = False
        Me.lvLogs.View = System.Windows.Forms.View.Details
        '
        'lvLogsch1
        '
        Me.lvLogsch1.Text = "Id"
        Me.lvLogsch1.Width = 50
        '
        'lvLogsch2
        '
        Me.lvLogsch2.DisplayIndex = 2
        Me.lvLogsch2.Text = "Empleado"
        Me.lvLogsch2.Width = 100
        '
        'lvLogsch4
        '
        Me.lvLogsch4.DisplayIndex = 3
        Me.lvLogsch4.Text = "Movimiento"
        Me.lvLogsch4.Width = 80
        '
        'lvLogsch5
        '
        Me.lvLogsch5.DisplayIndex = 4
        Me.lvLogsch5.Text = "Fecha / Hora"
        Me.lvLogsch5.Width = 150
        '
        'lvLogsch6
        '
        Me.lvLogsch6.DisplayIndex = 1
        Me.lvLogsch6.Text = "Reloj"
        Me.lvLogsch6.Width = 50
        '
        'btnBorrarReg
        '
        Me.btnBorrarReg.Location = New System.Drawing.Point(589, 46)
        Me.btnBorrarReg.Name = "btnBorrarReg"
        Me.btnBorrarReg.Size = New System.Drawing.Size(142, 23)
        Me.btnBorrarReg.TabIndex = 32
        Me.btnBorrarReg.Text = "Borrar registros"
        Me.btnBorrarReg.UseVisualStyleBackColor = True
        '
        'lblProgress
        '
        Me.lblProgress.Location = New System.Drawing.Point(16, 488)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(96, 21)
        Me.lblProgress.TabIndex = 33
        Me.lblProgress.Text = "0 / 0"
        Me.lblProgress.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblProgress.Visible = False
        '
        'RC410010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(831, 516)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.progressBar)
        Me.Controls.Add(Me.btnBorrarReg)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.btnAfectar)
        Me.Controls.Add(Me.btnInterface)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.btnSeleccionar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkRelojes)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Panel2)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(847, 555)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(847, 555)
        Me.Name = "RC410010"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RC410010"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lnkHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkRelojes As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSeleccionar As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnInterface As System.Windows.Forms.Button
    Friend WithEvents btnAfectar As System.Windows.Forms.Button
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LBLog As System.Windows.Forms.ListBox
    Friend WithEvents lvLogs As System.Windows.Forms.ListView
    Friend WithEvents lvLogsch1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvLogsch2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvLogsch4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvLogsch5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents progressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lvLogsch6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnBorrarReg As System.Windows.Forms.Button
    Friend WithEvents lblProgress As System.Windows.Forms.Label
End Class
End Namespace
