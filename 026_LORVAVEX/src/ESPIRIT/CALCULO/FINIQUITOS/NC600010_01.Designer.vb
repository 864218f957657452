Namespace ESPIRIT.CALCULO.FINIQUITOS
    Partial Class NC600010_01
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

        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents pnlDatos As System.Windows.Forms.Panel
        Friend WithEvents staBar As System.Windows.Forms.StatusBar
        Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
        Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
        Friend WithEvents pnlBotones As System.Windows.Forms.Panel
        Friend WithEvents btnSalir As System.Windows.Forms.Button
        Friend WithEvents btnGrabar As System.Windows.Forms.Button
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents txtClave As System.Windows.Forms.TextBox
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents txtDiasFijos As System.Windows.Forms.TextBox
        Friend WithEvents Label5 As System.Windows.Forms.Label
        Friend WithEvents txtMesesFijos As System.Windows.Forms.TextBox
        Friend WithEvents Label6 As System.Windows.Forms.Label
        Friend WithEvents txtImporteFijo As System.Windows.Forms.TextBox
        Friend WithEvents Label7 As System.Windows.Forms.Label
        Friend WithEvents txtPrimaAntiguedad As System.Windows.Forms.TextBox
        Friend WithEvents Label8 As System.Windows.Forms.Label
        Friend WithEvents txtDiasVar As System.Windows.Forms.TextBox
        Friend WithEvents Label9 As System.Windows.Forms.Label
        Friend WithEvents txtMesesVar As System.Windows.Forms.TextBox
        Friend WithEvents Label10 As System.Windows.Forms.Label
        Friend WithEvents txtImporteVar As System.Windows.Forms.TextBox
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.Panel1 = New System.Windows.Forms.Panel
            Me.Label1 = New System.Windows.Forms.Label
            Me.pnlDatos = New System.Windows.Forms.Panel
            Me.staBar = New System.Windows.Forms.StatusBar
            Me.sbpEsc = New System.Windows.Forms.StatusBarPanel
            Me.sbpMensaje = New System.Windows.Forms.StatusBarPanel
            Me.pnlBotones = New System.Windows.Forms.Panel
            Me.btnSalir = New System.Windows.Forms.Button
            Me.btnGrabar = New System.Windows.Forms.Button
            Me.Label2 = New System.Windows.Forms.Label
            Me.txtClave = New System.Windows.Forms.TextBox
            Me.Label3 = New System.Windows.Forms.Label
            Me.txtDescripcion = New System.Windows.Forms.TextBox
            Me.Label4 = New System.Windows.Forms.Label
            Me.txtDiasFijos = New System.Windows.Forms.TextBox
            Me.Label5 = New System.Windows.Forms.Label
            Me.txtMesesFijos = New System.Windows.Forms.TextBox
            Me.Label6 = New System.Windows.Forms.Label
            Me.txtImporteFijo = New System.Windows.Forms.TextBox
            Me.Label7 = New System.Windows.Forms.Label
            Me.txtPrimaAntiguedad = New System.Windows.Forms.TextBox
            Me.Label8 = New System.Windows.Forms.Label
            Me.txtDiasVar = New System.Windows.Forms.TextBox
            Me.Label9 = New System.Windows.Forms.Label
            Me.txtMesesVar = New System.Windows.Forms.TextBox
            Me.Label10 = New System.Windows.Forms.Label
            Me.txtImporteVar = New System.Windows.Forms.TextBox
            Me.Panel1.SuspendLayout()
            Me.pnlDatos.SuspendLayout()
            CType(Me.sbpEsc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.sbpMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.pnlBotones.SuspendLayout()
            Me.SuspendLayout()
            '
            'Panel1
            '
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
            Me.Label1.Name = "Label1"
            Me.Label1.Text = "TIPOS DE FINIQUITOS"
            Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'pnlDatos
            '
            Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.pnlDatos.Controls.Add(Me.txtClave)
            Me.pnlDatos.Controls.Add(Me.Label2)
            Me.pnlDatos.Controls.Add(Me.txtDescripcion)
            Me.pnlDatos.Controls.Add(Me.Label3)
            Me.pnlDatos.Controls.Add(Me.txtDiasFijos)
            Me.pnlDatos.Controls.Add(Me.Label4)
            Me.pnlDatos.Controls.Add(Me.txtMesesFijos)
            Me.pnlDatos.Controls.Add(Me.Label5)
            Me.pnlDatos.Controls.Add(Me.txtImporteFijo)
            Me.pnlDatos.Controls.Add(Me.Label6)
            Me.pnlDatos.Controls.Add(Me.txtPrimaAntiguedad)
            Me.pnlDatos.Controls.Add(Me.Label7)
            Me.pnlDatos.Controls.Add(Me.txtDiasVar)
            Me.pnlDatos.Controls.Add(Me.Label8)
            Me.pnlDatos.Controls.Add(Me.txtMesesVar)
            Me.pnlDatos.Controls.Add(Me.Label9)
            Me.pnlDatos.Controls.Add(Me.txtImporteVar)
            Me.pnlDatos.Controls.Add(Me.Label10)
            Me.pnlDatos.Location = New System.Drawing.Point(8, 48)
            Me.pnlDatos.Name = "pnlDatos"
            Me.pnlDatos.Size = New System.Drawing.Size(480, 306)
            Me.pnlDatos.TabIndex = 1
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(16, 16)
            Me.Label2.Name = "Label2"
            Me.Label2.Text = "Clave :"
            '
            'txtClave
            '
            Me.txtClave.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
            Me.txtClave.Location = New System.Drawing.Point(136, 13)
            Me.txtClave.Name = "txtClave"
            Me.txtClave.Size = New System.Drawing.Size(64, 21)
            Me.txtClave.TabIndex = 2
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Location = New System.Drawing.Point(16, 46)
            Me.Label3.Name = "Label3"
            Me.Label3.Text = "Descripción :"
            '
            'txtDescripcion
            '
            Me.txtDescripcion.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
            Me.txtDescripcion.Location = New System.Drawing.Point(136, 43)
            Me.txtDescripcion.Name = "txtDescripcion"
            Me.txtDescripcion.Size = New System.Drawing.Size(320, 21)
            Me.txtDescripcion.TabIndex = 3
            '
            'Label4
            '
            Me.Label4.AutoSize = True
            Me.Label4.Location = New System.Drawing.Point(16, 76)
            Me.Label4.Name = "Label4"
            Me.Label4.Text = "Días fijos :"
            '
            'txtDiasFijos
            '
            Me.txtDiasFijos.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtDiasFijos.Location = New System.Drawing.Point(136, 73)
            Me.txtDiasFijos.Name = "txtDiasFijos"
            Me.txtDiasFijos.Size = New System.Drawing.Size(80, 21)
            Me.txtDiasFijos.TabIndex = 4
            '
            'Label5
            '
            Me.Label5.AutoSize = True
            Me.Label5.Location = New System.Drawing.Point(16, 106)
            Me.Label5.Name = "Label5"
            Me.Label5.Text = "Meses fijos :"
            '
            'txtMesesFijos
            '
            Me.txtMesesFijos.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtMesesFijos.Location = New System.Drawing.Point(136, 103)
            Me.txtMesesFijos.Name = "txtMesesFijos"
            Me.txtMesesFijos.Size = New System.Drawing.Size(80, 21)
            Me.txtMesesFijos.TabIndex = 5
            '
            'Label6
            '
            Me.Label6.AutoSize = True
            Me.Label6.Location = New System.Drawing.Point(16, 136)
            Me.Label6.Name = "Label6"
            Me.Label6.Text = "Importe fijo :"
            '
            'txtImporteFijo
            '
            Me.txtImporteFijo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtImporteFijo.Location = New System.Drawing.Point(136, 133)
            Me.txtImporteFijo.Name = "txtImporteFijo"
            Me.txtImporteFijo.Size = New System.Drawing.Size(80, 21)
            Me.txtImporteFijo.TabIndex = 6
            '
            'Label7
            '
            Me.Label7.AutoSize = True
            Me.Label7.Location = New System.Drawing.Point(16, 166)
            Me.Label7.Name = "Label7"
            Me.Label7.Text = "Prima antigüedad :"
            '
            'txtPrimaAntiguedad
            '
            Me.txtPrimaAntiguedad.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtPrimaAntiguedad.Location = New System.Drawing.Point(136, 163)
            Me.txtPrimaAntiguedad.Name = "txtPrimaAntiguedad"
            Me.txtPrimaAntiguedad.Size = New System.Drawing.Size(80, 21)
            Me.txtPrimaAntiguedad.TabIndex = 7
            '
            'Label8
            '
            Me.Label8.AutoSize = True
            Me.Label8.Location = New System.Drawing.Point(16, 196)
            Me.Label8.Name = "Label8"
            Me.Label8.Text = "Días por año :"
            '
            'txtDiasVar
            '
            Me.txtDiasVar.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtDiasVar.Location = New System.Drawing.Point(136, 193)
            Me.txtDiasVar.Name = "txtDiasVar"
            Me.txtDiasVar.Size = New System.Drawing.Size(80, 21)
            Me.txtDiasVar.TabIndex = 8
            '
            'Label9
            '
            Me.Label9.AutoSize = True
            Me.Label9.Location = New System.Drawing.Point(16, 226)
            Me.Label9.Name = "Label9"
            Me.Label9.Text = "Meses por año :"
            '
            'txtMesesVar
            '
            Me.txtMesesVar.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtMesesVar.Location = New System.Drawing.Point(136, 223)
            Me.txtMesesVar.Name = "txtMesesVar"
            Me.txtMesesVar.Size = New System.Drawing.Size(80, 21)
            Me.txtMesesVar.TabIndex = 9
            '
            'Label10
            '
            Me.Label10.AutoSize = True
            Me.Label10.Location = New System.Drawing.Point(16, 256)
            Me.Label10.Name = "Label10"
            Me.Label10.Text = "Importe por año :"
            '
            'txtImporteVar
            '
            Me.txtImporteVar.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtImporteVar.Location = New System.Drawing.Point(136, 253)
            Me.txtImporteVar.Name = "txtImporteVar"
            Me.txtImporteVar.Size = New System.Drawing.Size(80, 21)
            Me.txtImporteVar.TabIndex = 10
            '
            'staBar
            '
            Me.staBar.Location = New System.Drawing.Point(0, 416)
            Me.staBar.Name = "staBar"
            Me.staBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
            Me.staBar.ShowPanels = True
            Me.staBar.Size = New System.Drawing.Size(496, 24)
            Me.staBar.SizingGrip = False
            '
            'sbpEsc
            '
            Me.sbpEsc.Alignment = System.Windows.Forms.HorizontalAlignment.Center
            Me.sbpEsc.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
            Me.sbpEsc.Text = "<Esc> Menú anterior"
            '
            'sbpMensaje
            '
            Me.sbpMensaje.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
            '
            'pnlBotones
            '
            Me.pnlBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.pnlBotones.Controls.Add(Me.btnSalir)
            Me.pnlBotones.Controls.Add(Me.btnGrabar)
            Me.pnlBotones.Location = New System.Drawing.Point(272, 362)
            Me.pnlBotones.Name = "pnlBotones"
            Me.pnlBotones.Size = New System.Drawing.Size(216, 48)
            Me.pnlBotones.TabIndex = 20
            '
            'btnSalir
            '
            Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnSalir.Location = New System.Drawing.Point(112, 8)
            Me.btnSalir.Name = "btnSalir"
            Me.btnSalir.Size = New System.Drawing.Size(96, 32)
            Me.btnSalir.TabIndex = 22
            Me.btnSalir.Text = "&Cancelar"
            '
            'btnGrabar
            '
            Me.btnGrabar.Location = New System.Drawing.Point(8, 8)
            Me.btnGrabar.Name = "btnGrabar"
            Me.btnGrabar.Size = New System.Drawing.Size(96, 32)
            Me.btnGrabar.TabIndex = 21
            Me.btnGrabar.Text = "&Grabar"
            '
            'NC600010_01
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
            Me.CancelButton = Me.btnSalir
            Me.ClientSize = New System.Drawing.Size(496, 440)
            Me.Controls.Add(Me.pnlBotones)
            Me.Controls.Add(Me.staBar)
            Me.Controls.Add(Me.pnlDatos)
            Me.Controls.Add(Me.Panel1)
            Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "NC600010_01"
            Me.ShowInTaskbar = False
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
