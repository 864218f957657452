Namespace ESPIRIT.CAPTURAS
Partial Class NC100010
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbInstitutos As ComboBox
    Friend WithEvents Label100 As Label
    Friend WithEvents cmbEstadoNivel As ComboBox
    Friend WithEvents Label101 As Label
    Friend WithEvents txtNumTarjeta As TextBox
    Friend WithEvents Label102 As Label
    Friend WithEvents txtCorreoElectronico As TextBox
    Friend WithEvents Label103 As Label
    Friend WithEvents FontDialog1 As FontDialog
    Friend WithEvents mskFechaBaja As MaskedTextBox
    Friend WithEvents Panel5 As Panel
    Friend WithEvents btnFile1 As Button
    Friend WithEvents btnFile2 As Button
    Friend WithEvents btnFile3 As Button
    Friend WithEvents btnFile4 As Button
    Friend WithEvents btnFile5 As Button
    Friend WithEvents btnFile6 As Button
    Friend WithEvents btnFile7 As Button
    Friend WithEvents btnFile8 As Button
    Friend WithEvents btnFile9 As Button
    Friend WithEvents btnFile10 As Button
    Friend WithEvents btnFile11 As Button
    Friend WithEvents btnFile12 As Button
    Friend WithEvents btnFile13 As Button
    Friend WithEvents btnFile14 As Button
    Friend WithEvents btnFile15 As Button
    Friend WithEvents btnFile16 As Button
    Friend WithEvents btnFile17 As Button
    Friend WithEvents btnFile18 As Button
End Class
End Namespace
