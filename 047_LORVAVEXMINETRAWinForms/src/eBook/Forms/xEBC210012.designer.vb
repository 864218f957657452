Namespace eBook.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xEBC210012
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xEBC210012))
        Me.rbnfracciones = New System.Windows.Forms.RadioButton()
        Me.rbnenteros = New System.Windows.Forms.RadioButton()
        Me.lblvalor = New System.Windows.Forms.Label()
        Me.lblopciones = New System.Windows.Forms.Label()
        Me.lbldato1 = New System.Windows.Forms.Label()
        Me.CancelarSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AceptarSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.Dato1TextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.Dato2TextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.OpcionesComboBoxEdit = New DevExpress.XtraEditors.ComboBoxEdit()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dato1TextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Dato2TextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OpcionesComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        '
        '
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Size = New System.Drawing.Size(401, 27)
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.OpcionesComboBoxEdit)
        Me.ClientPanel.Controls.Add(Me.Dato2TextEdit)
        Me.ClientPanel.Controls.Add(Me.Dato1TextEdit)
        Me.ClientPanel.Controls.Add(Me.CancelarSimpleButton)
        Me.ClientPanel.Controls.Add(Me.AceptarSimpleButton)
        Me.ClientPanel.Controls.Add(Me.lbldato1)
        Me.ClientPanel.Controls.Add(Me.rbnfracciones)
        Me.ClientPanel.Controls.Add(Me.rbnenteros)
        Me.ClientPanel.Controls.Add(Me.lblopciones)
        Me.ClientPanel.Controls.Add(Me.lblvalor)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 27)
        Me.ClientPanel.Size = New System.Drawing.Size(401, 104)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        '
        'rbnfracciones
        '
        Me.rbnfracciones.Checked = True
        Me.rbnfracciones.Location = New System.Drawing.Point(244, 17)
        Me.rbnfracciones.Name = "rbnfracciones"
        Me.rbnfracciones.Size = New System.Drawing.Size(139, 16)
        Me.rbnfracciones.TabIndex = 11
        Me.rbnfracciones.TabStop = True
        Me.rbnfracciones.Text = "Números Fraccionados"
        '
        'rbnenteros
        '
        Me.rbnenteros.Location = New System.Drawing.Point(244, 41)
        Me.rbnenteros.Name = "rbnenteros"
        Me.rbnenteros.Size = New System.Drawing.Size(112, 16)
        Me.rbnenteros.TabIndex = 13
        Me.rbnenteros.Text = "Números Enteros"
        '
        'lblvalor
        '
        Me.lblvalor.Location = New System.Drawing.Point(180, 17)
        Me.lblvalor.Name = "lblvalor"
        Me.lblvalor.Size = New System.Drawing.Size(40, 16)
        Me.lblvalor.TabIndex = 15
        Me.lblvalor.Text = "Valor:"
        '
        'lblopciones
        '
        Me.lblopciones.Location = New System.Drawing.Point(76, 17)
        Me.lblopciones.Name = "lblopciones"
        Me.lblopciones.Size = New System.Drawing.Size(56, 16)
        Me.lblopciones.TabIndex = 12
        Me.lblopciones.Text = "Opciones:"
        '
        'lbldato1
        '
        Me.lbldato1.Location = New System.Drawing.Point(12, 17)
        Me.lbldato1.Name = "lbldato1"
        Me.lbldato1.Size = New System.Drawing.Size(40, 16)
        Me.lbldato1.TabIndex = 9
        Me.lbldato1.Text = "Dato:"
        '
        'CancelarSimpleButton
        '
        Me.CancelarSimpleButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelarSimpleButton.Image = My.Resources.Resources.Symbol_Restricted_12x12
        Me.CancelarSimpleButton.Location = New System.Drawing.Point(308, 70)
        Me.CancelarSimpleButton.Name = "CancelarSimpleButton"
        Me.CancelarSimpleButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelarSimpleButton.TabIndex = 20
        Me.CancelarSimpleButton.Text = "Cancelar"
        '
        'AceptarSimpleButton
        '
        Me.AceptarSimpleButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AceptarSimpleButton.Image = My.Resources.Resources.Symbol_Check
        Me.AceptarSimpleButton.Location = New System.Drawing.Point(232, 70)
        Me.AceptarSimpleButton.Name = "AceptarSimpleButton"
        Me.AceptarSimpleButton.Size = New System.Drawing.Size(75, 23)
        Me.AceptarSimpleButton.TabIndex = 19
        Me.AceptarSimpleButton.Text = "Aceptar"
        '
        'Dato1TextEdit
        '
        Me.Dato1TextEdit.Location = New System.Drawing.Point(12, 33)
        Me.Dato1TextEdit.MenuManager = Me.RibbonControl
        Me.Dato1TextEdit.Name = "Dato1TextEdit"
        Me.Dato1TextEdit.Size = New System.Drawing.Size(56, 20)
        Me.Dato1TextEdit.TabIndex = 23
        '
        'Dato2TextEdit
        '
        Me.Dato2TextEdit.Location = New System.Drawing.Point(178, 33)
        Me.Dato2TextEdit.MenuManager = Me.RibbonControl
        Me.Dato2TextEdit.Name = "Dato2TextEdit"
        Me.Dato2TextEdit.Size = New System.Drawing.Size(56, 20)
        Me.Dato2TextEdit.TabIndex = 24
        '
        'OpcionesComboBoxEdit
        '
        Me.OpcionesComboBoxEdit.Location = New System.Drawing.Point(72, 33)
        Me.OpcionesComboBoxEdit.MenuManager = Me.RibbonControl
        Me.OpcionesComboBoxEdit.Name = "OpcionesComboBoxEdit"
        Me.OpcionesComboBoxEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.OpcionesComboBoxEdit.Properties.Items.AddRange(New Object() {"Mayor que (>)", "Menor que (<)", "Rango (-)", "Lista (,)"})
        Me.OpcionesComboBoxEdit.Size = New System.Drawing.Size(100, 20)
        Me.OpcionesComboBoxEdit.TabIndex = 26
        '
        'xEBC210012
        '
        Me.AcceptButton = Me.AceptarSimpleButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.CancelButton = Me.CancelarSimpleButton
        Me.ClientSize = New System.Drawing.Size(401, 162)
        Me.Name = "xEBC210012"
        Me.Text = "Validación"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dato1TextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Dato2TextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OpcionesComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbldato1 As System.Windows.Forms.Label
    Friend WithEvents rbnfracciones As System.Windows.Forms.RadioButton
    Friend WithEvents rbnenteros As System.Windows.Forms.RadioButton
    Friend WithEvents lblopciones As System.Windows.Forms.Label
    Friend WithEvents lblvalor As System.Windows.Forms.Label
    Friend WithEvents Dato1TextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CancelarSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AceptarSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Dato2TextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents OpcionesComboBoxEdit As DevExpress.XtraEditors.ComboBoxEdit
End Class
End Namespace
