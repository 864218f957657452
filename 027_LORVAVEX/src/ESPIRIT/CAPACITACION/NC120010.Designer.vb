Namespace ESPIRIT.CAPACITACION
Partial Public Class NC120010
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtClaveConocimiento As System.Windows.Forms.TextBox
    Friend WithEvents lblConocimiento As System.Windows.Forms.Label
    Friend WithEvents btnBorrarConocimiento As System.Windows.Forms.Button
    Friend WithEvents btnNuevoConocimiento As System.Windows.Forms.Button
    Friend WithEvents btnCancelarConocimiento As System.Windows.Forms.Button
    Friend WithEvents btnGuardarConocimiento As System.Windows.Forms.Button
    Friend WithEvents pnlCapturaConocimientos As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents tpPuestos As System.Windows.Forms.TabPage
    Friend WithEvents tpRecursos As System.Windows.Forms.TabPage
    Friend WithEvents pnlDeptos As System.Windows.Forms.Panel
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents btnBorrarDepto As System.Windows.Forms.Button
    Friend WithEvents btnNuevoDepto As System.Windows.Forms.Button
    Friend WithEvents dgDeptos As System.Windows.Forms.DataGrid
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents lblDepto As System.Windows.Forms.Label
    Friend WithEvents txtClaveDepto As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelarDepto As System.Windows.Forms.Button
    Friend WithEvents btnGuardarDepto As System.Windows.Forms.Button
    Friend WithEvents pnlCapturaDeptos As System.Windows.Forms.Panel
    Friend WithEvents tsDeptos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents pnlPuestos As System.Windows.Forms.Panel
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents btnBorrarPuesto As System.Windows.Forms.Button
    Friend WithEvents btnNuevoPuesto As System.Windows.Forms.Button
    Friend WithEvents dgPuestos As System.Windows.Forms.DataGrid
    Friend WithEvents pnlCapturaPuestos As System.Windows.Forms.Panel
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents lblPuesto As System.Windows.Forms.Label
    Friend WithEvents txtClavePuesto As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Panel16 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelarPuesto As System.Windows.Forms.Button
    Friend WithEvents btnGuardarPuesto As System.Windows.Forms.Button
    Friend WithEvents tsConocimientos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents pnlRecursos As System.Windows.Forms.Panel
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents btnBorrarRecurso As System.Windows.Forms.Button
    Friend WithEvents btnNuevoRecurso As System.Windows.Forms.Button
    Friend WithEvents dgRecursos As System.Windows.Forms.DataGrid
    Friend WithEvents pnlCapturaRecursos As System.Windows.Forms.Panel
    Friend WithEvents Panel18 As System.Windows.Forms.Panel
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Panel19 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelarRecurso As System.Windows.Forms.Button
    Friend WithEvents btnGuardarRecurso As System.Windows.Forms.Button
    Friend WithEvents tsPuestos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents tsRecursos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents txtNombreRecurso As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
End Class
End Namespace
