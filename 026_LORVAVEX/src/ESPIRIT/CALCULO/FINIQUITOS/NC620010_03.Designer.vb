Namespace ESPIRIT.CALCULO.FINIQUITOS
    Partial Class NC620010_03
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
        Friend WithEvents pnlBotones As System.Windows.Forms.Panel
        Friend WithEvents btnCancelar As System.Windows.Forms.Button
        Friend WithEvents btnAceptar As System.Windows.Forms.Button
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents cmbConcepto As System.Windows.Forms.ComboBox
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents txtCap1 As System.Windows.Forms.TextBox
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents txtCap2 As System.Windows.Forms.TextBox
        Friend WithEvents Label5 As System.Windows.Forms.Label
        Friend WithEvents txtCap3 As System.Windows.Forms.TextBox
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.Panel1 = New System.Windows.Forms.Panel
            Me.Label1 = New System.Windows.Forms.Label
            Me.pnlDatos = New System.Windows.Forms.Panel
            Me.pnlBotones = New System.Windows.Forms.Panel
            Me.btnCancelar = New System.Windows.Forms.Button
            Me.btnAceptar = New System.Windows.Forms.Button
            Me.Label2 = New System.Windows.Forms.Label
            Me.cmbConcepto = New System.Windows.Forms.ComboBox
            Me.Label3 = New System.Windows.Forms.Label
            Me.txtCap1 = New System.Windows.Forms.TextBox
            Me.Label4 = New System.Windows.Forms.Label
            Me.txtCap2 = New System.Windows.Forms.TextBox
            Me.Label5 = New System.Windows.Forms.Label
            Me.txtCap3 = New System.Windows.Forms.TextBox
            Me.Panel1.SuspendLayout()
            Me.pnlDatos.SuspendLayout()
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
            Me.Label1.Text = "CONCEPTOS DEL FINIQUITO"
            Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'pnlDatos
            '
            Me.pnlDatos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.pnlDatos.Controls.Add(Me.cmbConcepto)
            Me.pnlDatos.Controls.Add(Me.Label2)
            Me.pnlDatos.Controls.Add(Me.txtCap1)
            Me.pnlDatos.Controls.Add(Me.Label3)
            Me.pnlDatos.Controls.Add(Me.txtCap2)
            Me.pnlDatos.Controls.Add(Me.Label4)
            Me.pnlDatos.Controls.Add(Me.txtCap3)
            Me.pnlDatos.Controls.Add(Me.Label5)
            Me.pnlDatos.Location = New System.Drawing.Point(8, 48)
            Me.pnlDatos.Name = "pnlDatos"
            Me.pnlDatos.Size = New System.Drawing.Size(480, 136)
            Me.pnlDatos.TabIndex = 1
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(16, 16)
            Me.Label2.Name = "Label2"
            Me.Label2.Text = "Concepto :"
            '
            'cmbConcepto
            '
            Me.cmbConcepto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cmbConcepto.Location = New System.Drawing.Point(168, 13)
            Me.cmbConcepto.Name = "cmbConcepto"
            Me.cmbConcepto.Size = New System.Drawing.Size(280, 21)
            Me.cmbConcepto.TabIndex = 2
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Location = New System.Drawing.Point(16, 46)
            Me.Label3.Name = "Label3"
            Me.Label3.Text = "Días / Horas (Cap1) :"
            '
            'txtCap1
            '
            Me.txtCap1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtCap1.Location = New System.Drawing.Point(168, 43)
            Me.txtCap1.Name = "txtCap1"
            Me.txtCap1.Size = New System.Drawing.Size(80, 21)
            Me.txtCap1.TabIndex = 3
            '
            'Label4
            '
            Me.Label4.AutoSize = True
            Me.Label4.Location = New System.Drawing.Point(16, 76)
            Me.Label4.Name = "Label4"
            Me.Label4.Text = "Importe (Cap2) :"
            '
            'txtCap2
            '
            Me.txtCap2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtCap2.Location = New System.Drawing.Point(168, 73)
            Me.txtCap2.Name = "txtCap2"
            Me.txtCap2.Size = New System.Drawing.Size(80, 21)
            Me.txtCap2.TabIndex = 4
            '
            'Label5
            '
            Me.Label5.AutoSize = True
            Me.Label5.Location = New System.Drawing.Point(16, 106)
            Me.Label5.Name = "Label5"
            Me.Label5.Text = "Cap3 :"
            '
            'txtCap3
            '
            Me.txtCap3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
            Me.txtCap3.Location = New System.Drawing.Point(168, 103)
            Me.txtCap3.Name = "txtCap3"
            Me.txtCap3.Size = New System.Drawing.Size(80, 21)
            Me.txtCap3.TabIndex = 5
            '
            'pnlBotones
            '
            Me.pnlBotones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.pnlBotones.Controls.Add(Me.btnCancelar)
            Me.pnlBotones.Controls.Add(Me.btnAceptar)
            Me.pnlBotones.Location = New System.Drawing.Point(272, 192)
            Me.pnlBotones.Name = "pnlBotones"
            Me.pnlBotones.Size = New System.Drawing.Size(216, 48)
            Me.pnlBotones.TabIndex = 10
            '
            'btnCancelar
            '
            Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancelar.Location = New System.Drawing.Point(112, 8)
            Me.btnCancelar.Name = "btnCancelar"
            Me.btnCancelar.Size = New System.Drawing.Size(96, 32)
            Me.btnCancelar.TabIndex = 12
            Me.btnCancelar.Text = "&Cancelar"
            '
            'btnAceptar
            '
            Me.btnAceptar.Location = New System.Drawing.Point(8, 8)
            Me.btnAceptar.Name = "btnAceptar"
            Me.btnAceptar.Size = New System.Drawing.Size(96, 32)
            Me.btnAceptar.TabIndex = 11
            Me.btnAceptar.Text = "&Aceptar"
            '
            'NC620010_03
            '
            Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
            Me.CancelButton = Me.btnCancelar
            Me.ClientSize = New System.Drawing.Size(496, 248)
            Me.Controls.Add(Me.pnlBotones)
            Me.Controls.Add(Me.pnlDatos)
            Me.Controls.Add(Me.Panel1)
            Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "NC620010_03"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "FINIQUITOS"
            Me.Panel1.ResumeLayout(False)
            Me.pnlDatos.ResumeLayout(False)
            Me.pnlBotones.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
