Namespace ESPIRIT.CAPACITACION
Partial Class NC120010
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents pnlTotal As System.Windows.Forms.Panel
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtCostoInstructor As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents txtCostoRecurso As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents txtCostoTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents txtRecursoCantidad As System.Windows.Forms.TextBox
    Friend WithEvents cmbRecursoxPersona As System.Windows.Forms.ComboBox
    Friend WithEvents txtRecursoCosto As System.Windows.Forms.TextBox
    Friend WithEvents txtRecursoNota As System.Windows.Forms.TextBox
    Friend WithEvents txtRecursoTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Panel17 As System.Windows.Forms.Panel
    Friend WithEvents btnNuevoCatalogoConocimiento As System.Windows.Forms.Button
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents btnActualizar2 As System.Windows.Forms.Button
End Class
End Namespace
