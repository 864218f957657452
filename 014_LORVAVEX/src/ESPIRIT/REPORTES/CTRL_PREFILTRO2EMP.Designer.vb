Namespace ESPIRIT.REPORTES
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CTRL_PREFILTRO2EMP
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
    Friend WithEvents chklCompanias As System.Windows.Forms.CheckedListBox
    Friend WithEvents chklSucursales As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion1 As System.Windows.Forms.Button
    Friend WithEvents btnSeleccion2 As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmbAgrupacion As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents chklTrabajadores As System.Windows.Forms.CheckedListBox
    Friend WithEvents chklConceptos As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnSeleccion3 As System.Windows.Forms.Button
    Friend WithEvents pnlAgrupacion As System.Windows.Forms.Panel
    Friend WithEvents pnlCombos As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox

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
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label7 = New System.Windows.Forms.Label
        Me.chklTrabajadores = New System.Windows.Forms.CheckedListBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.cmbAgrupacion = New System.Windows.Forms.ComboBox
        Me.chklConceptos = New System.Windows.Forms.CheckedListBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.btnSeleccion3 = New System.Windows.Forms.Button
        Me.pnlAgrupacion = New System.Windows.Forms.Panel
        Me.pnlCombos = New System.Windows.Forms.Panel
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmbEmpresa = New System.Windows.Forms.ComboBox
        Me.pnlAgrupacion.SuspendLayout()
        Me.pnlCombos.SuspendLayout()
        Me.SuspendLayout()
        '
        'chklCompanias
        '
        Me.chklCompanias.CheckOnClick = True
        Me.chklCompanias.Location = New System.Drawing.Point(16, 74)
        Me.chklCompanias.Name = "chklCompanias"
        Me.chklCompanias.Size = New System.Drawing.Size(288, 34)
        Me.chklCompanias.TabIndex = 1
        '
        'chklSucursales
        '
        Me.chklSucursales.CheckOnClick = True
        Me.chklSucursales.Location = New System.Drawing.Point(16, 137)
        Me.chklSucursales.Name = "chklSucursales"
        Me.chklSucursales.Size = New System.Drawing.Size(288, 109)
        Me.chklSucursales.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Compañía :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Sucursal :"
        '
        'btnSeleccion1
        '
        Me.btnSeleccion1.Location = New System.Drawing.Point(16, 248)
        Me.btnSeleccion1.Name = "btnSeleccion1"
        Me.btnSeleccion1.Size = New System.Drawing.Size(288, 23)
        Me.btnSeleccion1.TabIndex = 3
        Me.btnSeleccion1.Text = "Deseleccionar Todas las Sucursales"
        '
        'btnSeleccion2
        '
        Me.btnSeleccion2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSeleccion2.Location = New System.Drawing.Point(8, 152)
        Me.btnSeleccion2.Name = "btnSeleccion2"
        Me.btnSeleccion2.Size = New System.Drawing.Size(232, 23)
        Me.btnSeleccion2.TabIndex = 9
        Me.btnSeleccion2.Text = "Seleccionar Todas las Opciones"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Location = New System.Drawing.Point(323, 54)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(4, 226)
        Me.Panel5.TabIndex = 98
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(264, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(182, 16)
        Me.Label7.TabIndex = 119
        Me.Label7.Text = "Seleccione el tipo de Trabajador:"
        '
        'chklTrabajadores
        '
        Me.chklTrabajadores.CheckOnClick = True
        Me.chklTrabajadores.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chklTrabajadores.Location = New System.Drawing.Point(264, 32)
        Me.chklTrabajadores.Name = "chklTrabajadores"
        Me.chklTrabajadores.Size = New System.Drawing.Size(184, 109)
        Me.chklTrabajadores.TabIndex = 10
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(8, 11)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(73, 16)
        Me.Label12.TabIndex = 116
        Me.Label12.Text = "Agrupar por:"
        '
        'cmbAgrupacion
        '
        Me.cmbAgrupacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAgrupacion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbAgrupacion.ItemHeight = 14
        Me.cmbAgrupacion.Location = New System.Drawing.Point(96, 8)
        Me.cmbAgrupacion.Name = "cmbAgrupacion"
        Me.cmbAgrupacion.Size = New System.Drawing.Size(144, 22)
        Me.cmbAgrupacion.TabIndex = 6
        '
        'chklConceptos
        '
        Me.chklConceptos.CheckOnClick = True
        Me.chklConceptos.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chklConceptos.Location = New System.Drawing.Point(8, 32)
        Me.chklConceptos.Name = "chklConceptos"
        Me.chklConceptos.Size = New System.Drawing.Size(232, 109)
        Me.chklConceptos.TabIndex = 8
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(32, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(168, 16)
        Me.Label10.TabIndex = 118
        Me.Label10.Text = "Seleccione el (las) Opcion(es):"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSeleccion3
        '
        Me.btnSeleccion3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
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
        Me.pnlAgrupacion.Location = New System.Drawing.Point(440, 57)
        Me.pnlAgrupacion.Name = "pnlAgrupacion"
        Me.pnlAgrupacion.Size = New System.Drawing.Size(248, 34)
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
        Me.pnlCombos.Location = New System.Drawing.Point(336, 96)
        Me.pnlCombos.Name = "pnlCombos"
        Me.pnlCombos.Size = New System.Drawing.Size(464, 184)
        Me.pnlCombos.TabIndex = 7
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel6.Location = New System.Drawing.Point(6, 48)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(789, 4)
        Me.Panel6.TabIndex = 102
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 16)
        Me.Label4.TabIndex = 103
        Me.Label4.Text = "Empresa"
        '
        'cmbEmpresa
        '
        Me.cmbEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpresa.Location = New System.Drawing.Point(80, 11)
        Me.cmbEmpresa.Name = "cmbEmpresa"
        Me.cmbEmpresa.Size = New System.Drawing.Size(712, 22)
        Me.cmbEmpresa.TabIndex = 104
        '
        'CTRL_PREFILTRO2EMP
        '
        Me.Controls.Add(Me.cmbEmpresa)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.pnlAgrupacion)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.btnSeleccion1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chklSucursales)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chklCompanias)
        Me.Controls.Add(Me.pnlCombos)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CTRL_PREFILTRO2EMP"
        Me.Size = New System.Drawing.Size(800, 281)
        Me.pnlAgrupacion.ResumeLayout(False)
        Me.pnlCombos.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
