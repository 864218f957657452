Namespace ESPIRIT.CALCULO.FINIQUITOS
    Partial Class NC610010_01
        Inherits System.Windows.Forms.Form

        'Form reemplaza a Dispose para limpiar la lista de componentes.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Requerido por el Diseñador de Windows Forms
        Private components As System.ComponentModel.IContainer

        'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
        'Puede modificarse usando el Diseñador de Windows Forms. 
        'No lo modifique con el editor de código.
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents pnlDatos As System.Windows.Forms.Panel
        Friend WithEvents staBar As System.Windows.Forms.StatusBar
        Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
        Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
        Friend WithEvents pnlBotones As System.Windows.Forms.Panel
        Friend WithEvents btnSalir As System.Windows.Forms.Button
        Friend WithEvents btnBorrar As System.Windows.Forms.Button
        Friend WithEvents btnGrabar As System.Windows.Forms.Button
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents txtClave As System.Windows.Forms.TextBox
        Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(NC610010_01))
            Me.Panel1 = New System.Windows.Forms.Panel
            Me.Label1 = New System.Windows.Forms.Label
            Me.pnlDatos = New System.Windows.Forms.Panel
            Me.txtDescripcion = New System.Windows.Forms.TextBox
            Me.txtClave = New System.Windows.Forms.TextBox
            Me.Label3 = New System.Windows.Forms.Label
            Me.Label2 = New System.Windows.Forms.Label
            Me.staBar = New System.Windows.Forms.StatusBar
            Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
            Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
            Me.pnlBotones = New System.Windows.Forms.Panel
            Me.btnSalir = New System.Windows.Forms.Button
            Me.btnBorrar = New System.Windows.Forms.Button
            Me.btnGrabar = New System.Windows.Forms.Button
            Me.Panel1.SuspendLayout()
            Me.pnlDatos.SuspendLayout()
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.pnlBotones.SuspendLayout()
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
            Me.Panel1.Size = New System.Drawing.Size(480, 32)
            Me.Panel1.TabIndex = 0
            '
            'Label1
            '
            Me.Label1.BackColor = System.Drawing.Color.Transparent
            Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.Label1.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Label1.ForeColor = System.Drawing.SystemColors.HighlightText
            Me.Label1.Location = New System.Drawing.Point(0, 0)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(478, 30)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "CAUSAS DE SEPARACIÓN"
            Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'pnlDatos
            '
            Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.pnlDatos.Controls.Add(Me.txtDescripcion)
            Me.pnlDatos.Controls.Add(Me.txtClave)
            Me.pnlDatos.Controls.Add(Me.Label3)
            Me.pnlDatos.Controls.Add(Me.Label2)
            Me.pnlDatos.Location = New System.Drawing.Point(8, 48)
            Me.pnlDatos.Name = "pnlDatos"
            Me.pnlDatos.Size = New System.Drawing.Size(480, 88)
            Me.pnlDatos.TabIndex = 1
            '
            'txtDescripcion
            '
            Me.txtDescripcion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
            Me.txtDescripcion.Location = New System.Drawing.Point(120, 45)
            Me.txtDescripcion.Name = "txtDescripcion"
            Me.txtDescripcion.Size = New System.Drawing.Size(344, 21)
            Me.txtDescripcion.TabIndex = 3
            Me.txtDescripcion.Text = ""
            '
            'txtClave
            '
            Me.txtClave.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
            Me.txtClave.Location = New System.Drawing.Point(120, 13)
            Me.txtClave.Name = "txtClave"
            Me.txtClave.Size = New System.Drawing.Size(64, 21)
            Me.txtClave.TabIndex = 2
            Me.txtClave.Text = ""
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Location = New System.Drawing.Point(16, 48)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(83, 17)
            Me.Label3.TabIndex = 1
            Me.Label3.Text = "Descripción :"
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(16, 16)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(84, 17)
            Me.Label2.TabIndex = 0
            Me.Label2.Text = "Clave causa :"
            '
            'staBar
            '
            Me.staBar.Location = New System.Drawing.Point(0, 198)
            Me.staBar.Name = "staBar"
            Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
            Me.staBar.ShowPanels = True
            Me.staBar.Size = New System.Drawing.Size(496, 24)
            Me.staBar.SizingGrip = False
            Me.staBar.TabIndex = 5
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
            Me.sbpMensaje.Width = 360
            '
            'pnlBotones
            '
            Me.pnlBotones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.pnlBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.pnlBotones.Controls.Add(Me.btnSalir)
            Me.pnlBotones.Controls.Add(Me.btnBorrar)
            Me.pnlBotones.Controls.Add(Me.btnGrabar)
            Me.pnlBotones.Location = New System.Drawing.Point(168, 144)
            Me.pnlBotones.Name = "pnlBotones"
            Me.pnlBotones.Size = New System.Drawing.Size(320, 48)
            Me.pnlBotones.TabIndex = 4
            '
            'btnSalir
            '
            Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
            Me.btnSalir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnSalir.Location = New System.Drawing.Point(216, 8)
            Me.btnSalir.Name = "btnSalir"
            Me.btnSalir.Size = New System.Drawing.Size(96, 32)
            Me.btnSalir.TabIndex = 7
            Me.btnSalir.Text = "      &Cancelar"
            '
            'btnBorrar
            '
            Me.btnBorrar.Image = CType(resources.GetObject("btnBorrar.Image"), System.Drawing.Image)
            Me.btnBorrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnBorrar.Location = New System.Drawing.Point(112, 8)
            Me.btnBorrar.Name = "btnBorrar"
            Me.btnBorrar.Size = New System.Drawing.Size(96, 32)
            Me.btnBorrar.TabIndex = 6
            Me.btnBorrar.Text = "      &Borrar"
            '
            'btnGrabar
            '
            Me.btnGrabar.Image = CType(resources.GetObject("btnGrabar.Image"), System.Drawing.Image)
            Me.btnGrabar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnGrabar.Location = New System.Drawing.Point(8, 8)
            Me.btnGrabar.Name = "btnGrabar"
            Me.btnGrabar.Size = New System.Drawing.Size(96, 32)
            Me.btnGrabar.TabIndex = 5
            Me.btnGrabar.Text = "      &Grabar"
            '
            'NC610010_01
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
            Me.CancelButton = Me.btnSalir
            Me.ClientSize = New System.Drawing.Size(496, 222)
            Me.Controls.Add(Me.pnlBotones)
            Me.Controls.Add(Me.staBar)
            Me.Controls.Add(Me.pnlDatos)
            Me.Controls.Add(Me.Panel1)
            Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "NC610010_01"
            Me.ShowInTaskbar = False
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "FINIQUITOS"
            Me.Panel1.ResumeLayout(False)
            Me.pnlDatos.ResumeLayout(False)
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).EndInit()
            Me.pnlBotones.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
