<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRL_BAJAS
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents dtpFechaBaja As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFechaBajaIMSS As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnBaja As System.Windows.Forms.Button
    Friend WithEvents txtMotivo As System.Windows.Forms.TextBox
    Friend WithEvents lblMotivo As System.Windows.Forms.Label
    Friend WithEvents lblNombre As System.Windows.Forms.Label
    Friend WithEvents pnlPrincipal As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblClaveSucursal As System.Windows.Forms.Label
    Friend WithEvents lblClaveDepto As System.Windows.Forms.Label
    Friend WithEvents lblClavePuesto As System.Windows.Forms.Label
    Friend WithEvents lblDescSucursal As System.Windows.Forms.Label
    Friend WithEvents lblDescDepto As System.Windows.Forms.Label
    Friend WithEvents lblDescPuesto As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbClasificacion As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CTRL_BAJAS))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.picFoto = New System.Windows.Forms.PictureBox
        Me.txtClave = New System.Windows.Forms.TextBox
        Me.txtMotivo = New System.Windows.Forms.TextBox
        Me.dtpFechaBaja = New System.Windows.Forms.DateTimePicker
        Me.dtpFechaBajaIMSS = New System.Windows.Forms.DateTimePicker
        Me.lblNombre = New System.Windows.Forms.Label
        Me.lblMotivo = New System.Windows.Forms.Label
        Me.btnBaja = New System.Windows.Forms.Button
        Me.pnlPrincipal = New System.Windows.Forms.Panel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmbClasificacion = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblDescPuesto = New System.Windows.Forms.Label
        Me.lblDescDepto = New System.Windows.Forms.Label
        Me.lblDescSucursal = New System.Windows.Forms.Label
        Me.lblClavePuesto = New System.Windows.Forms.Label
        Me.lblClaveDepto = New System.Windows.Forms.Label
        Me.lblClaveSucursal = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.pnlPrincipal.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Clave :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 160)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 17)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Motivo Baja :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 208)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 17)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Fecha Baja :"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 232)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(81, 17)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Fecha IMSS :"
        '
        'picFoto
        '
        Me.picFoto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picFoto.Location = New System.Drawing.Point(416, 16)
        Me.picFoto.Name = "picFoto"
        Me.picFoto.Size = New System.Drawing.Size(112, 120)
        Me.picFoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picFoto.TabIndex = 7
        Me.picFoto.TabStop = False
        '
        'txtClave
        '
        Me.txtClave.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtClave.Location = New System.Drawing.Point(112, 14)
        Me.txtClave.MaxLength = 6
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(56, 21)
        Me.txtClave.TabIndex = 0
        Me.txtClave.Text = ""
        '
        'txtMotivo
        '
        Me.txtMotivo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtMotivo.Location = New System.Drawing.Point(112, 158)
        Me.txtMotivo.MaxLength = 6
        Me.txtMotivo.Name = "txtMotivo"
        Me.txtMotivo.Size = New System.Drawing.Size(56, 21)
        Me.txtMotivo.TabIndex = 1
        Me.txtMotivo.Text = ""
        '
        'dtpFechaBaja
        '
        Me.dtpFechaBaja.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaBaja.Location = New System.Drawing.Point(112, 208)
        Me.dtpFechaBaja.Name = "dtpFechaBaja"
        Me.dtpFechaBaja.Size = New System.Drawing.Size(96, 21)
        Me.dtpFechaBaja.TabIndex = 3
        '
        'dtpFechaBajaIMSS
        '
        Me.dtpFechaBajaIMSS.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaBajaIMSS.Location = New System.Drawing.Point(112, 232)
        Me.dtpFechaBajaIMSS.Name = "dtpFechaBajaIMSS"
        Me.dtpFechaBajaIMSS.Size = New System.Drawing.Size(96, 21)
        Me.dtpFechaBajaIMSS.TabIndex = 4
        '
        'lblNombre
        '
        Me.lblNombre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNombre.Location = New System.Drawing.Point(112, 40)
        Me.lblNombre.Name = "lblNombre"
        Me.lblNombre.Size = New System.Drawing.Size(272, 16)
        Me.lblNombre.TabIndex = 12
        Me.lblNombre.Text = "lblNombre"
        '
        'lblMotivo
        '
        Me.lblMotivo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMotivo.Location = New System.Drawing.Point(176, 160)
        Me.lblMotivo.Name = "lblMotivo"
        Me.lblMotivo.Size = New System.Drawing.Size(208, 16)
        Me.lblMotivo.TabIndex = 13
        Me.lblMotivo.Text = "lblMotivo"
        '
        'btnBaja
        '
        Me.btnBaja.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBaja.Image = CType(resources.GetObject("btnBaja.Image"), System.Drawing.Image)
        Me.btnBaja.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBaja.Location = New System.Drawing.Point(192, 304)
        Me.btnBaja.Name = "btnBaja"
        Me.btnBaja.Size = New System.Drawing.Size(168, 40)
        Me.btnBaja.TabIndex = 4
        Me.btnBaja.Text = "          &Generar Baja"
        '
        'pnlPrincipal
        '
        Me.pnlPrincipal.Controls.Add(Me.btnBaja)
        Me.pnlPrincipal.Controls.Add(Me.GroupBox1)
        Me.pnlPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.pnlPrincipal.Name = "pnlPrincipal"
        Me.pnlPrincipal.Size = New System.Drawing.Size(552, 360)
        Me.pnlPrincipal.TabIndex = 14
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbClasificacion)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.lblNombre)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.lblDescPuesto)
        Me.GroupBox1.Controls.Add(Me.lblDescDepto)
        Me.GroupBox1.Controls.Add(Me.lblDescSucursal)
        Me.GroupBox1.Controls.Add(Me.lblClavePuesto)
        Me.GroupBox1.Controls.Add(Me.lblClaveDepto)
        Me.GroupBox1.Controls.Add(Me.lblClaveSucursal)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.picFoto)
        Me.GroupBox1.Controls.Add(Me.txtClave)
        Me.GroupBox1.Controls.Add(Me.dtpFechaBajaIMSS)
        Me.GroupBox1.Controls.Add(Me.lblMotivo)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.txtMotivo)
        Me.GroupBox1.Controls.Add(Me.dtpFechaBaja)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(536, 280)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'cmbClasificacion
        '
        Me.cmbClasificacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbClasificacion.Location = New System.Drawing.Point(112, 182)
        Me.cmbClasificacion.Name = "cmbClasificacion"
        Me.cmbClasificacion.Size = New System.Drawing.Size(272, 23)
        Me.cmbClasificacion.TabIndex = 2
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(16, 184)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(88, 17)
        Me.Label9.TabIndex = 24
        Me.Label9.Text = "Clasificación :"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(16, 120)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 17)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Puesto :"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 96)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 17)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Depto :"
        '
        'lblDescPuesto
        '
        Me.lblDescPuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescPuesto.Location = New System.Drawing.Point(168, 120)
        Me.lblDescPuesto.Name = "lblDescPuesto"
        Me.lblDescPuesto.Size = New System.Drawing.Size(216, 16)
        Me.lblDescPuesto.TabIndex = 23
        Me.lblDescPuesto.Text = "Label14"
        '
        'lblDescDepto
        '
        Me.lblDescDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescDepto.Location = New System.Drawing.Point(168, 96)
        Me.lblDescDepto.Name = "lblDescDepto"
        Me.lblDescDepto.Size = New System.Drawing.Size(216, 16)
        Me.lblDescDepto.TabIndex = 22
        Me.lblDescDepto.Text = "Label13"
        '
        'lblDescSucursal
        '
        Me.lblDescSucursal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDescSucursal.Location = New System.Drawing.Point(168, 72)
        Me.lblDescSucursal.Name = "lblDescSucursal"
        Me.lblDescSucursal.Size = New System.Drawing.Size(216, 16)
        Me.lblDescSucursal.TabIndex = 21
        Me.lblDescSucursal.Text = "Label12"
        '
        'lblClavePuesto
        '
        Me.lblClavePuesto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClavePuesto.Location = New System.Drawing.Point(112, 120)
        Me.lblClavePuesto.Name = "lblClavePuesto"
        Me.lblClavePuesto.Size = New System.Drawing.Size(48, 16)
        Me.lblClavePuesto.TabIndex = 20
        Me.lblClavePuesto.Text = "Label11"
        '
        'lblClaveDepto
        '
        Me.lblClaveDepto.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveDepto.Location = New System.Drawing.Point(112, 96)
        Me.lblClaveDepto.Name = "lblClaveDepto"
        Me.lblClaveDepto.Size = New System.Drawing.Size(48, 16)
        Me.lblClaveDepto.TabIndex = 19
        Me.lblClaveDepto.Text = "Label10"
        '
        'lblClaveSucursal
        '
        Me.lblClaveSucursal.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblClaveSucursal.Location = New System.Drawing.Point(112, 72)
        Me.lblClaveSucursal.Name = "lblClaveSucursal"
        Me.lblClaveSucursal.Size = New System.Drawing.Size(48, 16)
        Me.lblClaveSucursal.TabIndex = 18
        Me.lblClaveSucursal.Text = "Label9"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(16, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 17)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Sucursal :"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 40)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 17)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Nombre (s) :"
        '
        'CTRL_BAJAS
        '
        Me.Controls.Add(Me.pnlPrincipal)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_BAJAS"
        Me.Size = New System.Drawing.Size(552, 360)
        Me.pnlPrincipal.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
