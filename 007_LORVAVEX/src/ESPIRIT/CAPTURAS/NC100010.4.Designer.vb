Namespace ESPIRIT.CAPTURAS
Partial Class NC100010
    Inherits System.Windows.Forms.Form


    Friend WithEvents cmbrequerido1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbrequerido2 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbrequerido3 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbrequerido4 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbrequerido5 As System.Windows.Forms.ComboBox
    Friend WithEvents Label82 As System.Windows.Forms.Label
    Friend WithEvents txtPuntuacion As System.Windows.Forms.TextBox
    Friend WithEvents tpBeneficiarios As System.Windows.Forms.TabPage
    Friend WithEvents Label83 As System.Windows.Forms.Label
    Friend WithEvents txtbeneficiario1 As System.Windows.Forms.TextBox
    Friend WithEvents Label84 As System.Windows.Forms.Label
    Friend WithEvents txtporcentaje1 As System.Windows.Forms.TextBox
    Friend WithEvents txtporcentaje2 As System.Windows.Forms.TextBox
    Friend WithEvents Label85 As System.Windows.Forms.Label
    Friend WithEvents txtbeneficiario2 As System.Windows.Forms.TextBox
    Friend WithEvents Label86 As System.Windows.Forms.Label
    Friend WithEvents txtporcentaje3 As System.Windows.Forms.TextBox
    Friend WithEvents Label87 As System.Windows.Forms.Label
    Friend WithEvents txtbeneficiario3 As System.Windows.Forms.TextBox
    Friend WithEvents Label88 As System.Windows.Forms.Label
    Friend WithEvents txtporcentaje4 As System.Windows.Forms.TextBox
    Friend WithEvents Label89 As System.Windows.Forms.Label
    Friend WithEvents txtbeneficiario4 As System.Windows.Forms.TextBox
    Friend WithEvents Label90 As System.Windows.Forms.Label
    Friend WithEvents cbRetencion As System.Windows.Forms.CheckBox
    Friend WithEvents cbLaborales As System.Windows.Forms.CheckBox
    Friend WithEvents cmbrequerido6 As System.Windows.Forms.ComboBox
    Friend WithEvents cbNogravidez As System.Windows.Forms.CheckBox
    Friend WithEvents cbInduccion As System.Windows.Forms.CheckBox
    Friend WithEvents cbPoliza As System.Windows.Forms.CheckBox
    Friend WithEvents Label91 As System.Windows.Forms.Label
    Friend WithEvents mskFM2 As MaskedTextBox
    Friend WithEvents Label92 As System.Windows.Forms.Label
    Friend WithEvents cmbdesplazado As System.Windows.Forms.ComboBox
    Friend WithEvents btnGenerarRfc As System.Windows.Forms.Button
    Friend WithEvents btnExtras As System.Windows.Forms.Button
    Friend WithEvents btnInventarioRh As System.Windows.Forms.Button
    Friend WithEvents Label93 As System.Windows.Forms.Label
    Friend WithEvents cmbOmiteCalculo As System.Windows.Forms.ComboBox
    Friend WithEvents Label94 As System.Windows.Forms.Label
    Friend WithEvents lblAntFactor As System.Windows.Forms.Label
    Friend WithEvents tpReloj As System.Windows.Forms.TabPage
    Friend WithEvents Label95 As System.Windows.Forms.Label
    Friend WithEvents cmbSupervisores As System.Windows.Forms.ComboBox
    Friend WithEvents txtTurno As System.Windows.Forms.TextBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents cmbDescanso1 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDescanso2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents ckbPagarPrimaDominical As System.Windows.Forms.CheckBox
    Friend WithEvents ckbPagarFestivosTrabajados As System.Windows.Forms.CheckBox
    Friend WithEvents ckbHorarioFlexible As System.Windows.Forms.CheckBox
    Friend WithEvents ckbPagarHorasExtras As System.Windows.Forms.CheckBox
    Friend WithEvents ckbRequiereChecar As System.Windows.Forms.CheckBox
    Friend WithEvents ckbPermitirChecar As System.Windows.Forms.CheckBox
    Friend WithEvents tpMovInfonavit As System.Windows.Forms.TabPage
    Friend WithEvents Label96 As System.Windows.Forms.Label
    Friend WithEvents txtLocalidad As System.Windows.Forms.TextBox
    Friend WithEvents Label97 As System.Windows.Forms.Label
    Friend WithEvents cmbBanco As System.Windows.Forms.ComboBox
    Friend WithEvents tpResguardos As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label98 As System.Windows.Forms.Label
    Friend WithEvents txtVig_tarjeta As System.Windows.Forms.TextBox
    Friend WithEvents Label99 As System.Windows.Forms.Label
End Class
End Namespace
