Namespace ESPIRIT.CAPACITACION
Partial Class NC130010
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmbSesionInstructor As System.Windows.Forms.ComboBox
    Friend WithEvents txtCostoGastos As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents lblCostoInscritos As System.Windows.Forms.Label
    Friend WithEvents btnActualizar2 As System.Windows.Forms.Button
    Friend WithEvents btnConsultar As System.Windows.Forms.Button
    Friend WithEvents pnlTrabajadoresBotones As System.Windows.Forms.Panel
    Friend WithEvents pnlRecursosBotones As System.Windows.Forms.Panel
    Friend WithEvents pnlSesionesBotones As System.Windows.Forms.Panel
    Friend WithEvents gbDuracion As System.Windows.Forms.GroupBox
    Friend WithEvents gbCupo As System.Windows.Forms.GroupBox
    Friend WithEvents lblInscritos1 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents lblInscritos2 As System.Windows.Forms.Label
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents btnListaAsistencia As System.Windows.Forms.Button
End Class
End Namespace
