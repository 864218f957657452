Namespace ZALBENO.CALCULO.FINIQUITOS
Partial Class NC620010_01
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblRFC As System.Windows.Forms.Label
    Friend WithEvents lblISPT As System.Windows.Forms.Label
    Friend WithEvents lblClaveDepto As System.Windows.Forms.Label
    Friend WithEvents lblClavePuesto As System.Windows.Forms.Label
    Friend WithEvents lblNombreTrabajador As System.Windows.Forms.Label
    Friend WithEvents lblDias As System.Windows.Forms.Label
    Friend WithEvents lblMeses As System.Windows.Forms.Label
    Friend WithEvents lblAnios As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents picFoto As System.Windows.Forms.PictureBox
    Friend WithEvents tpDatos As System.Windows.Forms.TabPage
    Friend WithEvents tpPago As System.Windows.Forms.TabPage
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    Friend WithEvents btnEliminarConcepto As System.Windows.Forms.Button
    Friend WithEvents btnAgregarConcepto As System.Windows.Forms.Button
    Friend WithEvents btnCalcularFiniquito As System.Windows.Forms.Button
    Friend WithEvents tabControl As System.Windows.Forms.TabControl
    Friend WithEvents pnlConceptos As System.Windows.Forms.Panel
    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnImprimir1 As System.Windows.Forms.Button
    Friend WithEvents pnlBotonesConsulta As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar2 As System.Windows.Forms.Button
    Friend WithEvents btnImprimir2 As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblClaveIntegracion As System.Windows.Forms.Label
    Friend WithEvents lblNombreIntegracion As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lblDiasAguinaldo As System.Windows.Forms.Label
    Friend WithEvents lblDiasVacaciones As System.Windows.Forms.Label
    Friend WithEvents lblPorcentajePrima As System.Windows.Forms.Label
    Friend WithEvents btnCerrarFiniquito As System.Windows.Forms.Button
    Friend WithEvents btnCancelar3 As System.Windows.Forms.Button
    Friend WithEvents pnlBotonesCierre As System.Windows.Forms.Panel
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents lblTotalDias As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents lblFactor As System.Windows.Forms.Label
    Friend WithEvents dtpFechaIngreso As System.Windows.Forms.DateTimePicker
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents tpMovimientos As System.Windows.Forms.TabPage
    Friend WithEvents tpAusentismos As System.Windows.Forms.TabPage
    Friend WithEvents lblClaveCompania As System.Windows.Forms.Label
    Friend WithEvents lblNombreCompania As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents chkHistVig As System.Windows.Forms.CheckBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents txtContinua As System.Windows.Forms.TextBox
End Class
End Namespace
