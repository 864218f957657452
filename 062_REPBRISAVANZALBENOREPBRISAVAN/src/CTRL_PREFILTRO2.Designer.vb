<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRL_PREFILTRO2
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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents chklCompanias As System.Windows.Forms.CheckedListBox
    Public WithEvents chklSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion1 As System.Windows.Forms.Button
    Public WithEvents btnSeleccion2 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Public WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents cmbAgrupacion As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents chklTrabajadores As System.Windows.Forms.CheckedListBox
    Public WithEvents chklConceptos As System.Windows.Forms.CheckedListBox
    Public WithEvents btnSeleccion3 As System.Windows.Forms.Button
    Friend WithEvents pnlAgrupacion As System.Windows.Forms.Panel
    Friend WithEvents pnlCombos As System.Windows.Forms.Panel
    Public WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Public WithEvents cmbNivel As System.Windows.Forms.ComboBox
    Public WithEvents Label3 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chklCompanias = New System.Windows.Forms.CheckedListBox
        Me.chklSucursales = New System.Windows.Forms.CheckedListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSeleccion1 = New System.Windows.Forms.Button
        Me.btnSeleccion2 = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label7 = New System.Windows.Forms.Label
        Me.chklTrabajadores = New System.Windows.Forms.CheckedListBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.cmbAgrupacion = New System.Windows.Forms.ComboBox
        Me.chklConceptos = New System.Windows.Forms.CheckedListBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.btnSeleccion3 = New System.Windows.Forms.Button
        Me.pnlAgrupacion = New System.Windows.Forms.Panel
        Me.pnlCombos = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.cmbNivel = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.pnlAgrupacion.SuspendLayout()
        Me.pnlCombos.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'chklCompanias
        '
        Me.chklCompanias.CheckOnClick = True
        Me.chklCompanias.Location = New System.Drawing.Point(16, 32)
        Me.chklCompanias.Name = "chklCompanias"
        Me.chklCompanias.Size = New System.Drawing.Size(288, 36)
        Me.chklCompanias.TabIndex = 1
        '
        'chklSucursales
        '
        Me.chklSucursales.CheckOnClick = True
        Me.chklSucursales.Location = New System.Drawing.Point(16, 120)
        Me.chklSucursales.Name = "chklSucursales"
        Me.chklSucursales.Size = New System.Drawing.Size(288, 52)
        Me.chklSucursales.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 17)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Compañía :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Sucursal :"
        '
        'btnSeleccion1
        '
        Me.btnSeleccion1.Location = New System.Drawing.Point(16, 176)
        Me.btnSeleccion1.Name = "btnSeleccion1"
        Me.btnSeleccion1.Size = New System.Drawing.Size(288, 23)
        Me.btnSeleccion1.TabIndex = 3
        Me.btnSeleccion1.Text = "Deseleccionar Todas las Sucursales"
        '
        'btnSeleccion2
        '
        Me.btnSeleccion2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion2.Location = New System.Drawing.Point(8, 152)
        Me.btnSeleccion2.Name = "btnSeleccion2"
        Me.btnSeleccion2.Size = New System.Drawing.Size(232, 23)
        Me.btnSeleccion2.TabIndex = 9
        Me.btnSeleccion2.Text = "Seleccionar Todas las Opciones"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Location = New System.Drawing.Point(8, 80)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(304, 4)
        Me.Panel1.TabIndex = 14
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Location = New System.Drawing.Point(-1, 24)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(304, 8)
        Me.Panel2.TabIndex = 15
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(319, 8)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(4, 240)
        Me.Panel5.TabIndex = 98
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(264, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(198, 17)
        Me.Label7.TabIndex = 119
        Me.Label7.Text = "Seleccione el tipo de Trabajador:"
        '
        'chklTrabajadores
        '
        Me.chklTrabajadores.CheckOnClick = True
        Me.chklTrabajadores.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chklTrabajadores.Location = New System.Drawing.Point(264, 32)
        Me.chklTrabajadores.Name = "chklTrabajadores"
        Me.chklTrabajadores.Size = New System.Drawing.Size(184, 116)
        Me.chklTrabajadores.TabIndex = 10
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(24, 8)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(206, 17)
        Me.Label11.TabIndex = 117
        Me.Label11.Text = "Seleccione el Tipo de Agrupación:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(8, 48)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(80, 17)
        Me.Label12.TabIndex = 116
        Me.Label12.Text = "Agrupar por:"
        '
        'cmbAgrupacion
        '
        Me.cmbAgrupacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAgrupacion.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbAgrupacion.ItemHeight = 15
        Me.cmbAgrupacion.Location = New System.Drawing.Point(96, 40)
        Me.cmbAgrupacion.Name = "cmbAgrupacion"
        Me.cmbAgrupacion.Size = New System.Drawing.Size(144, 23)
        Me.cmbAgrupacion.TabIndex = 6
        '
        'chklConceptos
        '
        Me.chklConceptos.CheckOnClick = True
        Me.chklConceptos.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chklConceptos.Location = New System.Drawing.Point(8, 32)
        Me.chklConceptos.Name = "chklConceptos"
        Me.chklConceptos.Size = New System.Drawing.Size(232, 116)
        Me.chklConceptos.TabIndex = 8
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(32, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(184, 17)
        Me.Label10.TabIndex = 118
        Me.Label10.Text = "Seleccione el (las) Opcion(es):"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSeleccion3
        '
        Me.btnSeleccion3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion3.Location = New System.Drawing.Point(264, 152)
        Me.btnSeleccion3.Name = "btnSeleccion3"
        Me.btnSeleccion3.Size = New System.Drawing.Size(184, 23)
        Me.btnSeleccion3.TabIndex = 11
        Me.btnSeleccion3.Text = "Seleccionar Todo"
        '
        'pnlAgrupacion
        '
        Me.pnlAgrupacion.Controls.Add(Me.Label12)
        Me.pnlAgrupacion.Controls.Add(Me.cmbAgrupacion)
        Me.pnlAgrupacion.Controls.Add(Me.Label11)
        Me.pnlAgrupacion.Location = New System.Drawing.Point(440, 0)
        Me.pnlAgrupacion.Name = "pnlAgrupacion"
        Me.pnlAgrupacion.Size = New System.Drawing.Size(248, 72)
        Me.pnlAgrupacion.TabIndex = 5
        '
        'pnlCombos
        '
        Me.pnlCombos.Controls.Add(Me.Label7)
        Me.pnlCombos.Controls.Add(Me.chklTrabajadores)
        Me.pnlCombos.Controls.Add(Me.btnSeleccion3)
        Me.pnlCombos.Controls.Add(Me.Label10)
        Me.pnlCombos.Controls.Add(Me.chklConceptos)
        Me.pnlCombos.Controls.Add(Me.btnSeleccion2)
        Me.pnlCombos.Location = New System.Drawing.Point(336, 72)
        Me.pnlCombos.Name = "pnlCombos"
        Me.pnlCombos.Size = New System.Drawing.Size(464, 184)
        Me.pnlCombos.TabIndex = 7
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Location = New System.Drawing.Point(8, 208)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(304, 4)
        Me.Panel3.TabIndex = 99
        Me.Panel3.Visible = False
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Location = New System.Drawing.Point(-1, 24)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(304, 8)
        Me.Panel4.TabIndex = 15
        '
        'cmbNivel
        '
        Me.cmbNivel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNivel.Items.AddRange(New Object() {"Empresa", "Sucursal"})
        Me.cmbNivel.Location = New System.Drawing.Point(112, 224)
        Me.cmbNivel.Name = "cmbNivel"
        Me.cmbNivel.Size = New System.Drawing.Size(144, 23)
        Me.cmbNivel.TabIndex = 4
        Me.cmbNivel.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(56, 232)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 17)
        Me.Label3.TabIndex = 101
        Me.Label3.Text = "Nivel :"
        Me.Label3.Visible = False
        '
        'CTRL_PREFILTRO2
        '
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmbNivel)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.pnlAgrupacion)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnSeleccion1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chklSucursales)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chklCompanias)
        Me.Controls.Add(Me.pnlCombos)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_PREFILTRO2"
        Me.Size = New System.Drawing.Size(800, 256)
        Me.Panel1.ResumeLayout(False)
        Me.pnlAgrupacion.ResumeLayout(False)
        Me.pnlCombos.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
