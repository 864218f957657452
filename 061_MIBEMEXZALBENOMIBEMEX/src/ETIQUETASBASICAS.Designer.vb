<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ETIQUETASBASICAS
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

    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents C2 As System.Windows.Forms.TextBox
    Friend WithEvents C1 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents C4 As System.Windows.Forms.TextBox
    Friend WithEvents C3 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents C8 As System.Windows.Forms.TextBox
    Friend WithEvents C7 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents C6 As System.Windows.Forms.TextBox
    Friend WithEvents C5 As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents C16 As System.Windows.Forms.TextBox
    Friend WithEvents C15 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents C14 As System.Windows.Forms.TextBox
    Friend WithEvents C13 As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents C12 As System.Windows.Forms.TextBox
    Friend WithEvents C11 As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents C10 As System.Windows.Forms.TextBox
    Friend WithEvents C9 As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Panel16 As System.Windows.Forms.Panel
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Panel17 As System.Windows.Forms.Panel
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Panel18 As System.Windows.Forms.Panel
    Friend WithEvents C30 As System.Windows.Forms.TextBox
    Friend WithEvents C29 As System.Windows.Forms.TextBox
    Friend WithEvents C28 As System.Windows.Forms.TextBox
    Friend WithEvents C27 As System.Windows.Forms.TextBox
    Friend WithEvents C26 As System.Windows.Forms.TextBox
    Friend WithEvents C25 As System.Windows.Forms.TextBox
    Friend WithEvents C24 As System.Windows.Forms.TextBox
    Friend WithEvents C23 As System.Windows.Forms.TextBox
    Friend WithEvents C22 As System.Windows.Forms.TextBox
    Friend WithEvents C21 As System.Windows.Forms.TextBox
    Friend WithEvents C20 As System.Windows.Forms.TextBox
    Friend WithEvents C19 As System.Windows.Forms.TextBox
    Friend WithEvents C18 As System.Windows.Forms.TextBox
    Friend WithEvents C17 As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ETIQUETASBASICAS))
        Me.staBar = New System.Windows.Forms.StatusBar
        Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
        Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.C16 = New System.Windows.Forms.TextBox
        Me.C15 = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.C14 = New System.Windows.Forms.TextBox
        Me.C13 = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Panel10 = New System.Windows.Forms.Panel
        Me.C12 = New System.Windows.Forms.TextBox
        Me.C11 = New System.Windows.Forms.TextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Panel11 = New System.Windows.Forms.Panel
        Me.C10 = New System.Windows.Forms.TextBox
        Me.C9 = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.C8 = New System.Windows.Forms.TextBox
        Me.C7 = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.C6 = New System.Windows.Forms.TextBox
        Me.C5 = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.C4 = New System.Windows.Forms.TextBox
        Me.C3 = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.C2 = New System.Windows.Forms.TextBox
        Me.C1 = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.C30 = New System.Windows.Forms.TextBox
        Me.C29 = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Panel13 = New System.Windows.Forms.Panel
        Me.C28 = New System.Windows.Forms.TextBox
        Me.C27 = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.Panel14 = New System.Windows.Forms.Panel
        Me.C26 = New System.Windows.Forms.TextBox
        Me.C25 = New System.Windows.Forms.TextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Panel15 = New System.Windows.Forms.Panel
        Me.C24 = New System.Windows.Forms.TextBox
        Me.C23 = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label27 = New System.Windows.Forms.Label
        Me.Panel16 = New System.Windows.Forms.Panel
        Me.C22 = New System.Windows.Forms.TextBox
        Me.C21 = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.Panel17 = New System.Windows.Forms.Panel
        Me.C20 = New System.Windows.Forms.TextBox
        Me.C19 = New System.Windows.Forms.TextBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.Panel18 = New System.Windows.Forms.Panel
        Me.C18 = New System.Windows.Forms.TextBox
        Me.C17 = New System.Windows.Forms.TextBox
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'staBar
        '
        Me.staBar.Location = New System.Drawing.Point(0, 707)
        Me.staBar.Name = "staBar"
        Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.staBar.ShowPanels = True
        Me.staBar.Size = New System.Drawing.Size(382, 24)
        Me.staBar.SizingGrip = False
        Me.staBar.TabIndex = 17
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
        Me.sbpMensaje.Width = 263
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.btnCancelar)
        Me.Panel3.Controls.Add(Me.btnAceptar)
        Me.Panel3.Location = New System.Drawing.Point(158, 655)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(216, 48)
        Me.Panel3.TabIndex = 6
        '
        'btnCancelar
        '
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(112, 8)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
        Me.btnCancelar.TabIndex = 32
        Me.btnCancelar.Text = "      &Cancelar"
        '
        'btnAceptar
        '
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
        Me.btnAceptar.TabIndex = 31
        Me.btnAceptar.Text = "      &Aceptar"
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(368, 32)
        Me.Panel1.TabIndex = 16
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(366, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ETIQUETAS BASICAS"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label18)
        Me.Panel2.Controls.Add(Me.Label19)
        Me.Panel2.Controls.Add(Me.C30)
        Me.Panel2.Controls.Add(Me.C29)
        Me.Panel2.Controls.Add(Me.Label20)
        Me.Panel2.Controls.Add(Me.Label21)
        Me.Panel2.Controls.Add(Me.Panel13)
        Me.Panel2.Controls.Add(Me.C28)
        Me.Panel2.Controls.Add(Me.C27)
        Me.Panel2.Controls.Add(Me.Label22)
        Me.Panel2.Controls.Add(Me.Label23)
        Me.Panel2.Controls.Add(Me.Panel14)
        Me.Panel2.Controls.Add(Me.C26)
        Me.Panel2.Controls.Add(Me.C25)
        Me.Panel2.Controls.Add(Me.Label24)
        Me.Panel2.Controls.Add(Me.Label25)
        Me.Panel2.Controls.Add(Me.Panel15)
        Me.Panel2.Controls.Add(Me.C24)
        Me.Panel2.Controls.Add(Me.C23)
        Me.Panel2.Controls.Add(Me.Label26)
        Me.Panel2.Controls.Add(Me.Label27)
        Me.Panel2.Controls.Add(Me.Panel16)
        Me.Panel2.Controls.Add(Me.C22)
        Me.Panel2.Controls.Add(Me.C21)
        Me.Panel2.Controls.Add(Me.Label28)
        Me.Panel2.Controls.Add(Me.Label29)
        Me.Panel2.Controls.Add(Me.Panel17)
        Me.Panel2.Controls.Add(Me.C20)
        Me.Panel2.Controls.Add(Me.C19)
        Me.Panel2.Controls.Add(Me.Label30)
        Me.Panel2.Controls.Add(Me.Label31)
        Me.Panel2.Controls.Add(Me.Panel18)
        Me.Panel2.Controls.Add(Me.C18)
        Me.Panel2.Controls.Add(Me.C17)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.Panel8)
        Me.Panel2.Controls.Add(Me.C16)
        Me.Panel2.Controls.Add(Me.C15)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.Panel9)
        Me.Panel2.Controls.Add(Me.C14)
        Me.Panel2.Controls.Add(Me.C13)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Controls.Add(Me.Label15)
        Me.Panel2.Controls.Add(Me.Panel10)
        Me.Panel2.Controls.Add(Me.C12)
        Me.Panel2.Controls.Add(Me.C11)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.Label17)
        Me.Panel2.Controls.Add(Me.Panel11)
        Me.Panel2.Controls.Add(Me.C10)
        Me.Panel2.Controls.Add(Me.C9)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.Panel6)
        Me.Panel2.Controls.Add(Me.C8)
        Me.Panel2.Controls.Add(Me.C7)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.Panel7)
        Me.Panel2.Controls.Add(Me.C6)
        Me.Panel2.Controls.Add(Me.C5)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Panel5)
        Me.Panel2.Controls.Add(Me.C4)
        Me.Panel2.Controls.Add(Me.C3)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Panel4)
        Me.Panel2.Controls.Add(Me.C2)
        Me.Panel2.Controls.Add(Me.C1)
        Me.Panel2.Location = New System.Drawing.Point(8, 48)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(368, 600)
        Me.Panel2.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(184, 296)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(56, 23)
        Me.Label10.TabIndex = 90
        Me.Label10.Text = "Clave 16"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(7, 296)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(56, 23)
        Me.Label11.TabIndex = 89
        Me.Label11.Text = "Clave 15"
        '
        'Panel8
        '
        Me.Panel8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel8.Location = New System.Drawing.Point(7, 320)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(352, 4)
        Me.Panel8.TabIndex = 88
        '
        'C16
        '
        Me.C16.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C16.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C16.Location = New System.Drawing.Point(247, 288)
        Me.C16.Name = "C16"
        Me.C16.Size = New System.Drawing.Size(112, 21)
        Me.C16.TabIndex = 16
        Me.C16.Text = ""
        '
        'C15
        '
        Me.C15.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C15.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C15.Location = New System.Drawing.Point(63, 288)
        Me.C15.Name = "C15"
        Me.C15.Size = New System.Drawing.Size(112, 21)
        Me.C15.TabIndex = 15
        Me.C15.Text = ""
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(184, 256)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(64, 23)
        Me.Label12.TabIndex = 85
        Me.Label12.Text = "Clave 14"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(8, 256)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(56, 23)
        Me.Label13.TabIndex = 84
        Me.Label13.Text = "Clave 13"
        '
        'Panel9
        '
        Me.Panel9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel9.Location = New System.Drawing.Point(8, 280)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(352, 4)
        Me.Panel9.TabIndex = 83
        '
        'C14
        '
        Me.C14.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C14.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C14.Location = New System.Drawing.Point(248, 248)
        Me.C14.Name = "C14"
        Me.C14.Size = New System.Drawing.Size(112, 21)
        Me.C14.TabIndex = 14
        Me.C14.Text = ""
        '
        'C13
        '
        Me.C13.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C13.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C13.Location = New System.Drawing.Point(64, 248)
        Me.C13.Name = "C13"
        Me.C13.Size = New System.Drawing.Size(112, 21)
        Me.C13.TabIndex = 13
        Me.C13.Text = ""
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(184, 216)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(56, 23)
        Me.Label14.TabIndex = 80
        Me.Label14.Text = "Clave 12"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(7, 216)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(57, 23)
        Me.Label15.TabIndex = 79
        Me.Label15.Text = "Clave 11"
        '
        'Panel10
        '
        Me.Panel10.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel10.Location = New System.Drawing.Point(7, 240)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(352, 4)
        Me.Panel10.TabIndex = 78
        '
        'C12
        '
        Me.C12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C12.Location = New System.Drawing.Point(247, 208)
        Me.C12.Name = "C12"
        Me.C12.Size = New System.Drawing.Size(112, 21)
        Me.C12.TabIndex = 12
        Me.C12.Text = ""
        '
        'C11
        '
        Me.C11.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C11.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C11.Location = New System.Drawing.Point(63, 208)
        Me.C11.Name = "C11"
        Me.C11.Size = New System.Drawing.Size(112, 21)
        Me.C11.TabIndex = 11
        Me.C11.Text = ""
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(184, 176)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(64, 23)
        Me.Label16.TabIndex = 75
        Me.Label16.Text = "Clave 10:"
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(8, 176)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(56, 23)
        Me.Label17.TabIndex = 74
        Me.Label17.Text = "Clave 9:"
        '
        'Panel11
        '
        Me.Panel11.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel11.Location = New System.Drawing.Point(8, 200)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(352, 4)
        Me.Panel11.TabIndex = 73
        '
        'C10
        '
        Me.C10.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C10.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C10.Location = New System.Drawing.Point(248, 168)
        Me.C10.Name = "C10"
        Me.C10.Size = New System.Drawing.Size(112, 21)
        Me.C10.TabIndex = 10
        Me.C10.Text = ""
        '
        'C9
        '
        Me.C9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C9.Location = New System.Drawing.Point(64, 168)
        Me.C9.Name = "C9"
        Me.C9.Size = New System.Drawing.Size(112, 21)
        Me.C9.TabIndex = 9
        Me.C9.Text = ""
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(191, 136)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 23)
        Me.Label6.TabIndex = 70
        Me.Label6.Text = "Clave 8:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(7, 136)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 23)
        Me.Label7.TabIndex = 69
        Me.Label7.Text = "Clave 7:"
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Location = New System.Drawing.Point(7, 160)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(352, 4)
        Me.Panel6.TabIndex = 68
        '
        'C8
        '
        Me.C8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C8.Location = New System.Drawing.Point(247, 128)
        Me.C8.Name = "C8"
        Me.C8.Size = New System.Drawing.Size(112, 21)
        Me.C8.TabIndex = 8
        Me.C8.Text = ""
        '
        'C7
        '
        Me.C7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C7.Location = New System.Drawing.Point(63, 128)
        Me.C7.Name = "C7"
        Me.C7.Size = New System.Drawing.Size(112, 21)
        Me.C7.TabIndex = 7
        Me.C7.Text = ""
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(192, 96)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(56, 23)
        Me.Label8.TabIndex = 65
        Me.Label8.Text = "Clave 6:"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 96)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(56, 23)
        Me.Label9.TabIndex = 64
        Me.Label9.Text = "Clave 5:"
        '
        'Panel7
        '
        Me.Panel7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel7.Location = New System.Drawing.Point(8, 120)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(352, 4)
        Me.Panel7.TabIndex = 63
        '
        'C6
        '
        Me.C6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C6.Location = New System.Drawing.Point(248, 88)
        Me.C6.Name = "C6"
        Me.C6.Size = New System.Drawing.Size(112, 21)
        Me.C6.TabIndex = 6
        Me.C6.Text = ""
        '
        'C5
        '
        Me.C5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C5.Location = New System.Drawing.Point(64, 88)
        Me.C5.Name = "C5"
        Me.C5.Size = New System.Drawing.Size(112, 21)
        Me.C5.TabIndex = 5
        Me.C5.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(191, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 23)
        Me.Label4.TabIndex = 60
        Me.Label4.Text = "Clave 4:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(7, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 23)
        Me.Label5.TabIndex = 59
        Me.Label5.Text = "Clave 3:"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(7, 80)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(352, 4)
        Me.Panel5.TabIndex = 58
        '
        'C4
        '
        Me.C4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C4.Location = New System.Drawing.Point(247, 48)
        Me.C4.Name = "C4"
        Me.C4.Size = New System.Drawing.Size(112, 21)
        Me.C4.TabIndex = 4
        Me.C4.Text = ""
        '
        'C3
        '
        Me.C3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C3.Location = New System.Drawing.Point(63, 48)
        Me.C3.Name = "C3"
        Me.C3.Size = New System.Drawing.Size(112, 21)
        Me.C3.TabIndex = 3
        Me.C3.Text = ""
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(192, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 23)
        Me.Label3.TabIndex = 55
        Me.Label3.Text = "Clave 2:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 23)
        Me.Label2.TabIndex = 54
        Me.Label2.Text = "Clave 1:"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Location = New System.Drawing.Point(8, 40)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(352, 4)
        Me.Panel4.TabIndex = 53
        '
        'C2
        '
        Me.C2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C2.Location = New System.Drawing.Point(248, 8)
        Me.C2.Name = "C2"
        Me.C2.Size = New System.Drawing.Size(112, 21)
        Me.C2.TabIndex = 2
        Me.C2.Text = ""
        '
        'C1
        '
        Me.C1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1.Location = New System.Drawing.Point(64, 8)
        Me.C1.Name = "C1"
        Me.C1.Size = New System.Drawing.Size(112, 21)
        Me.C1.TabIndex = 1
        Me.C1.Text = ""
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(184, 576)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(56, 23)
        Me.Label18.TabIndex = 126
        Me.Label18.Text = "Clave 30"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(7, 576)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(56, 23)
        Me.Label19.TabIndex = 125
        Me.Label19.Text = "Clave 29"
        '
        'C30
        '
        Me.C30.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C30.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C30.Location = New System.Drawing.Point(247, 568)
        Me.C30.Name = "C30"
        Me.C30.Size = New System.Drawing.Size(112, 21)
        Me.C30.TabIndex = 30
        Me.C30.Text = ""
        '
        'C29
        '
        Me.C29.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C29.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C29.Location = New System.Drawing.Point(63, 568)
        Me.C29.Name = "C29"
        Me.C29.Size = New System.Drawing.Size(112, 21)
        Me.C29.TabIndex = 29
        Me.C29.Text = ""
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(184, 536)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(64, 23)
        Me.Label20.TabIndex = 121
        Me.Label20.Text = "Clave 28"
        '
        'Label21
        '
        Me.Label21.Location = New System.Drawing.Point(8, 536)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(56, 23)
        Me.Label21.TabIndex = 120
        Me.Label21.Text = "Clave 27"
        '
        'Panel13
        '
        Me.Panel13.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel13.Location = New System.Drawing.Point(8, 560)
        Me.Panel13.Name = "Panel13"
        Me.Panel13.Size = New System.Drawing.Size(352, 4)
        Me.Panel13.TabIndex = 119
        '
        'C28
        '
        Me.C28.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C28.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C28.Location = New System.Drawing.Point(248, 528)
        Me.C28.Name = "C28"
        Me.C28.Size = New System.Drawing.Size(112, 21)
        Me.C28.TabIndex = 28
        Me.C28.Text = ""
        '
        'C27
        '
        Me.C27.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C27.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C27.Location = New System.Drawing.Point(64, 528)
        Me.C27.Name = "C27"
        Me.C27.Size = New System.Drawing.Size(112, 21)
        Me.C27.TabIndex = 27
        Me.C27.Text = ""
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(184, 496)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(56, 23)
        Me.Label22.TabIndex = 116
        Me.Label22.Text = "Clave 26"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(7, 496)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(57, 23)
        Me.Label23.TabIndex = 115
        Me.Label23.Text = "Clave 25"
        '
        'Panel14
        '
        Me.Panel14.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel14.Location = New System.Drawing.Point(7, 520)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(352, 4)
        Me.Panel14.TabIndex = 114
        '
        'C26
        '
        Me.C26.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C26.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C26.Location = New System.Drawing.Point(247, 488)
        Me.C26.Name = "C26"
        Me.C26.Size = New System.Drawing.Size(112, 21)
        Me.C26.TabIndex = 26
        Me.C26.Text = ""
        '
        'C25
        '
        Me.C25.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C25.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C25.Location = New System.Drawing.Point(63, 488)
        Me.C25.Name = "C25"
        Me.C25.Size = New System.Drawing.Size(112, 21)
        Me.C25.TabIndex = 25
        Me.C25.Text = ""
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(184, 456)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(64, 23)
        Me.Label24.TabIndex = 111
        Me.Label24.Text = "Clave 24"
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(8, 456)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(56, 23)
        Me.Label25.TabIndex = 110
        Me.Label25.Text = "Clave 23"
        '
        'Panel15
        '
        Me.Panel15.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel15.Location = New System.Drawing.Point(8, 480)
        Me.Panel15.Name = "Panel15"
        Me.Panel15.Size = New System.Drawing.Size(352, 4)
        Me.Panel15.TabIndex = 109
        '
        'C24
        '
        Me.C24.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C24.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C24.Location = New System.Drawing.Point(248, 448)
        Me.C24.Name = "C24"
        Me.C24.Size = New System.Drawing.Size(112, 21)
        Me.C24.TabIndex = 24
        Me.C24.Text = ""
        '
        'C23
        '
        Me.C23.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C23.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C23.Location = New System.Drawing.Point(64, 448)
        Me.C23.Name = "C23"
        Me.C23.Size = New System.Drawing.Size(112, 21)
        Me.C23.TabIndex = 23
        Me.C23.Text = ""
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(191, 416)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(56, 23)
        Me.Label26.TabIndex = 106
        Me.Label26.Text = "Clave 22"
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(7, 416)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(56, 23)
        Me.Label27.TabIndex = 105
        Me.Label27.Text = "Clave 21"
        '
        'Panel16
        '
        Me.Panel16.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel16.Location = New System.Drawing.Point(7, 440)
        Me.Panel16.Name = "Panel16"
        Me.Panel16.Size = New System.Drawing.Size(352, 4)
        Me.Panel16.TabIndex = 104
        '
        'C22
        '
        Me.C22.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C22.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C22.Location = New System.Drawing.Point(247, 408)
        Me.C22.Name = "C22"
        Me.C22.Size = New System.Drawing.Size(112, 21)
        Me.C22.TabIndex = 22
        Me.C22.Text = ""
        '
        'C21
        '
        Me.C21.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C21.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C21.Location = New System.Drawing.Point(63, 408)
        Me.C21.Name = "C21"
        Me.C21.Size = New System.Drawing.Size(112, 21)
        Me.C21.TabIndex = 21
        Me.C21.Text = ""
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(192, 376)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(56, 23)
        Me.Label28.TabIndex = 101
        Me.Label28.Text = "Clave 20"
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(8, 376)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(56, 23)
        Me.Label29.TabIndex = 100
        Me.Label29.Text = "Clave 19"
        '
        'Panel17
        '
        Me.Panel17.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel17.Location = New System.Drawing.Point(8, 400)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(352, 4)
        Me.Panel17.TabIndex = 99
        '
        'C20
        '
        Me.C20.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C20.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C20.Location = New System.Drawing.Point(248, 368)
        Me.C20.Name = "C20"
        Me.C20.Size = New System.Drawing.Size(112, 21)
        Me.C20.TabIndex = 20
        Me.C20.Text = ""
        '
        'C19
        '
        Me.C19.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C19.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C19.Location = New System.Drawing.Point(64, 368)
        Me.C19.Name = "C19"
        Me.C19.Size = New System.Drawing.Size(112, 21)
        Me.C19.TabIndex = 19
        Me.C19.Text = ""
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(191, 336)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(56, 23)
        Me.Label30.TabIndex = 96
        Me.Label30.Text = "Clave 18"
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(7, 336)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(56, 23)
        Me.Label31.TabIndex = 95
        Me.Label31.Text = "Clave 17"
        '
        'Panel18
        '
        Me.Panel18.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel18.Location = New System.Drawing.Point(7, 360)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(352, 4)
        Me.Panel18.TabIndex = 94
        '
        'C18
        '
        Me.C18.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C18.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C18.Location = New System.Drawing.Point(247, 328)
        Me.C18.Name = "C18"
        Me.C18.Size = New System.Drawing.Size(112, 21)
        Me.C18.TabIndex = 18
        Me.C18.Text = ""
        '
        'C17
        '
        Me.C17.Cursor = System.Windows.Forms.Cursors.Hand
        Me.C17.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C17.Location = New System.Drawing.Point(63, 328)
        Me.C17.Name = "C17"
        Me.C17.Size = New System.Drawing.Size(112, 21)
        Me.C17.TabIndex = 17
        Me.C17.Text = ""
        '
        'ETIQUETASBASICAS
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(382, 731)
        Me.Controls.Add(Me.staBar)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ETIQUETASBASICAS"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ETIQUETASBASICAS"
        CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
