<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrincipal11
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

    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtarchivo As System.Windows.Forms.TextBox
    Friend WithEvents btnbuscar As System.Windows.Forms.Button
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents oFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnexportar As System.Windows.Forms.Button
    Friend WithEvents lblperiodo_ As System.Windows.Forms.Label
    Friend WithEvents lblperiodo As System.Windows.Forms.Label
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents lblfechaini As System.Windows.Forms.Label
    Friend WithEvents lblfechafin As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents lblfechaIni_ As System.Windows.Forms.Label
    Friend WithEvents lblfechafin_ As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents pbar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblcargando As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbNomina As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbCargar As System.Windows.Forms.ComboBox
    Friend WithEvents chkActivos As System.Windows.Forms.CheckBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbSubir As System.Windows.Forms.ComboBox
    Friend WithEvents chkRefC As System.Windows.Forms.CheckBox
    Friend WithEvents chkForzar As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrincipal))
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtarchivo = New System.Windows.Forms.TextBox
        Me.btnbuscar = New System.Windows.Forms.Button
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.oFile = New System.Windows.Forms.OpenFileDialog
        Me.btnexportar = New System.Windows.Forms.Button
        Me.lblperiodo_ = New System.Windows.Forms.Label
        Me.lblperiodo = New System.Windows.Forms.Label
        Me.btnSalir = New System.Windows.Forms.Button
        Me.lblfechaini = New System.Windows.Forms.Label
        Me.lblfechafin = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblTitulo = New System.Windows.Forms.Label
        Me.lblfechaIni_ = New System.Windows.Forms.Label
        Me.lblfechafin_ = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.lblcargando = New System.Windows.Forms.Label
        Me.pbar = New System.Windows.Forms.ProgressBar
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbNomina = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmbCargar = New System.Windows.Forms.ComboBox
        Me.chkActivos = New System.Windows.Forms.CheckBox
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmbSubir = New System.Windows.Forms.ComboBox
        Me.chkForzar = New System.Windows.Forms.CheckBox
        Me.chkRefC = New System.Windows.Forms.CheckBox
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Archivo"
        '
        'txtarchivo
        '
        Me.txtarchivo.BackColor = System.Drawing.Color.White
        Me.txtarchivo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtarchivo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtarchivo.Location = New System.Drawing.Point(72, 8)
        Me.txtarchivo.Name = "txtarchivo"
        Me.txtarchivo.ReadOnly = True
        Me.txtarchivo.Size = New System.Drawing.Size(240, 20)
        Me.txtarchivo.TabIndex = 0
        '
        'btnbuscar
        '
        Me.btnbuscar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnbuscar.Location = New System.Drawing.Point(320, 8)
        Me.btnbuscar.Name = "btnbuscar"
        Me.btnbuscar.Size = New System.Drawing.Size(72, 24)
        Me.btnbuscar.TabIndex = 1
        Me.btnbuscar.Text = "Buscar"
        '
        'DataGrid1
        '
        Me.DataGrid1.AlternatingBackColor = System.Drawing.Color.Lavender
        Me.DataGrid1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DataGrid1.BackgroundColor = System.Drawing.Color.LightGray
        Me.DataGrid1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGrid1.CaptionBackColor = System.Drawing.Color.LightSteelBlue
        Me.DataGrid1.CaptionFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid1.CaptionForeColor = System.Drawing.Color.MidnightBlue
        Me.DataGrid1.CaptionText = "Percepciones y Deducciones"
        Me.DataGrid1.CaptionVisible = False
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.FlatMode = True
        Me.DataGrid1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid1.ForeColor = System.Drawing.Color.MidnightBlue
        Me.DataGrid1.GridLineColor = System.Drawing.Color.Gainsboro
        Me.DataGrid1.GridLineStyle = System.Windows.Forms.DataGridLineStyle.None
        Me.DataGrid1.HeaderBackColor = System.Drawing.Color.MidnightBlue
        Me.DataGrid1.HeaderFont = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid1.HeaderForeColor = System.Drawing.Color.WhiteSmoke
        Me.DataGrid1.LinkColor = System.Drawing.Color.Teal
        Me.DataGrid1.Location = New System.Drawing.Point(6, 6)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.ParentRowsBackColor = System.Drawing.Color.Gainsboro
        Me.DataGrid1.ParentRowsForeColor = System.Drawing.Color.MidnightBlue
        Me.DataGrid1.ReadOnly = True
        Me.DataGrid1.SelectionBackColor = System.Drawing.Color.CadetBlue
        Me.DataGrid1.SelectionForeColor = System.Drawing.Color.WhiteSmoke
        Me.DataGrid1.Size = New System.Drawing.Size(584, 264)
        Me.DataGrid1.TabIndex = 5
        '
        'btnAceptar
        '
        Me.btnAceptar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAceptar.Location = New System.Drawing.Point(8, 48)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(72, 24)
        Me.btnAceptar.TabIndex = 6
        Me.btnAceptar.Text = "Abrir"
        '
        'btnexportar
        '
        Me.btnexportar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnexportar.Location = New System.Drawing.Point(96, 48)
        Me.btnexportar.Name = "btnexportar"
        Me.btnexportar.Size = New System.Drawing.Size(72, 24)
        Me.btnexportar.TabIndex = 8
        Me.btnexportar.Text = "Importar"
        '
        'lblperiodo_
        '
        Me.lblperiodo_.AutoSize = True
        Me.lblperiodo_.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblperiodo_.Location = New System.Drawing.Point(0, 8)
        Me.lblperiodo_.Name = "lblperiodo_"
        Me.lblperiodo_.Size = New System.Drawing.Size(53, 14)
        Me.lblperiodo_.TabIndex = 9
        Me.lblperiodo_.Text = "Periodo:"
        '
        'lblperiodo
        '
        Me.lblperiodo.AutoSize = True
        Me.lblperiodo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblperiodo.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblperiodo.Location = New System.Drawing.Point(88, 8)
        Me.lblperiodo.Name = "lblperiodo"
        Me.lblperiodo.Size = New System.Drawing.Size(0, 13)
        Me.lblperiodo.TabIndex = 10
        '
        'btnSalir
        '
        Me.btnSalir.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Location = New System.Drawing.Point(184, 48)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(72, 24)
        Me.btnSalir.TabIndex = 11
        Me.btnSalir.Text = "Salir"
        '
        'lblfechaini
        '
        Me.lblfechaini.AutoSize = True
        Me.lblfechaini.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblfechaini.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblfechaini.Location = New System.Drawing.Point(88, 32)
        Me.lblfechaini.Name = "lblfechaini"
        Me.lblfechaini.Size = New System.Drawing.Size(0, 13)
        Me.lblfechaini.TabIndex = 12
        '
        'lblfechafin
        '
        Me.lblfechafin.AutoSize = True
        Me.lblfechafin.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblfechafin.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblfechafin.Location = New System.Drawing.Point(88, 56)
        Me.lblfechafin.Name = "lblfechafin"
        Me.lblfechafin.Size = New System.Drawing.Size(0, 13)
        Me.lblfechafin.TabIndex = 13
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.RoyalBlue
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.Controls.Add(Me.lblTitulo)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(599, 32)
        Me.Panel1.TabIndex = 25
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lblTitulo.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.White
        Me.lblTitulo.Location = New System.Drawing.Point(132, 5)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(338, 18)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "Exportar Percepciones y Deducciones"
        '
        'lblfechaIni_
        '
        Me.lblfechaIni_.AutoSize = True
        Me.lblfechaIni_.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblfechaIni_.Location = New System.Drawing.Point(0, 32)
        Me.lblfechaIni_.Name = "lblfechaIni_"
        Me.lblfechaIni_.Size = New System.Drawing.Size(76, 14)
        Me.lblfechaIni_.TabIndex = 26
        Me.lblfechaIni_.Text = "Fecha Inicial:"
        '
        'lblfechafin_
        '
        Me.lblfechafin_.AutoSize = True
        Me.lblfechafin_.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblfechafin_.Location = New System.Drawing.Point(0, 56)
        Me.lblfechafin_.Name = "lblfechafin_"
        Me.lblfechafin_.Size = New System.Drawing.Size(70, 14)
        Me.lblfechafin_.TabIndex = 27
        Me.lblfechafin_.Text = "Fecha Final:"
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.lblcargando)
        Me.Panel2.Controls.Add(Me.pbar)
        Me.Panel2.Controls.Add(Me.btnexportar)
        Me.Panel2.Controls.Add(Me.btnAceptar)
        Me.Panel2.Controls.Add(Me.btnSalir)
        Me.Panel2.Controls.Add(Me.btnbuscar)
        Me.Panel2.Controls.Add(Me.txtarchivo)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(8, 139)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(408, 84)
        Me.Panel2.TabIndex = 28
        '
        'lblcargando
        '
        Me.lblcargando.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcargando.Location = New System.Drawing.Point(264, 40)
        Me.lblcargando.Name = "lblcargando"
        Me.lblcargando.Size = New System.Drawing.Size(72, 13)
        Me.lblcargando.TabIndex = 13
        Me.lblcargando.Text = "Cargando ..."
        Me.lblcargando.Visible = False
        '
        'pbar
        '
        Me.pbar.Location = New System.Drawing.Point(264, 56)
        Me.pbar.Name = "pbar"
        Me.pbar.Size = New System.Drawing.Size(128, 16)
        Me.pbar.Step = 1
        Me.pbar.TabIndex = 12
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.lblfechaIni_)
        Me.Panel3.Controls.Add(Me.lblperiodo)
        Me.Panel3.Controls.Add(Me.lblfechafin_)
        Me.Panel3.Controls.Add(Me.lblfechaini)
        Me.Panel3.Controls.Add(Me.lblfechafin)
        Me.Panel3.Controls.Add(Me.lblperiodo_)
        Me.Panel3.Location = New System.Drawing.Point(422, 139)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(184, 84)
        Me.Panel3.TabIndex = 29
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 16)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(80, 48)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(521, 22)
        Me.cmbEmpresa.TabIndex = 31
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 82)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 17)
        Me.Label3.TabIndex = 32
        Me.Label3.Text = "Nomina"
        '
        'cmbNomina
        '
        Me.cmbNomina.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNomina.Location = New System.Drawing.Point(80, 80)
        Me.cmbNomina.Name = "cmbNomina"
        Me.cmbNomina.Size = New System.Drawing.Size(224, 22)
        Me.cmbNomina.TabIndex = 33
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(311, 83)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 17)
        Me.Label4.TabIndex = 34
        Me.Label4.Text = "Cargar en"
        '
        'cmbCargar
        '
        Me.cmbCargar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCargar.Items.AddRange(New Object() {"Nomina", "Confronta", "Temporal"})
        Me.cmbCargar.Location = New System.Drawing.Point(376, 80)
        Me.cmbCargar.Name = "cmbCargar"
        Me.cmbCargar.Size = New System.Drawing.Size(121, 22)
        Me.cmbCargar.TabIndex = 35
        '
        'chkActivos
        '
        Me.chkActivos.Location = New System.Drawing.Point(504, 80)
        Me.chkActivos.Name = "chkActivos"
        Me.chkActivos.Size = New System.Drawing.Size(95, 24)
        Me.chkActivos.TabIndex = 36
        Me.chkActivos.Text = "Solo Activos"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.DataGrid1)
        Me.Panel4.Location = New System.Drawing.Point(8, 230)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(598, 278)
        Me.Panel4.TabIndex = 37
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(9, 114)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 16)
        Me.Label5.TabIndex = 38
        Me.Label5.Text = "Subir"
        '
        'cmbSubir
        '
        Me.cmbSubir.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSubir.Items.AddRange(New Object() {"Capturas", "Importes ( Historicos )"})
        Me.cmbSubir.Location = New System.Drawing.Point(80, 111)
        Me.cmbSubir.Name = "cmbSubir"
        Me.cmbSubir.Size = New System.Drawing.Size(160, 22)
        Me.cmbSubir.TabIndex = 39
        '
        'chkForzar
        '
        Me.chkForzar.Location = New System.Drawing.Point(470, 113)
        Me.chkForzar.Name = "chkForzar"
        Me.chkForzar.Size = New System.Drawing.Size(136, 16)
        Me.chkForzar.TabIndex = 40
        Me.chkForzar.Text = "Forzar Trabajadores"
        '
        'chkRefC
        '
        Me.chkRefC.AutoSize = True
        Me.chkRefC.Location = New System.Drawing.Point(272, 113)
        Me.chkRefC.Name = "chkRefC"
        Me.chkRefC.Size = New System.Drawing.Size(174, 18)
        Me.chkRefC.TabIndex = 41
        Me.chkRefC.Text = "Aplicar Referencia Cruzada"
        Me.chkRefC.UseVisualStyleBackColor = True
        '
        'frmPrincipal11
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 13)
        Me.ClientSize = New System.Drawing.Size(613, 515)
        Me.Controls.Add(Me.chkRefC)
        Me.Controls.Add(Me.chkForzar)
        Me.Controls.Add(Me.cmbSubir)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.chkActivos)
        Me.Controls.Add(Me.cmbCargar)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbNomina)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrincipal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Exporta Percepciones y Deducciones"
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
