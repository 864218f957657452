' Declares one part of the partial Windows Forms class NC120010: a CLS_CAPACITACION field, eleven
' DataTable fields, string and integer working fields, and the form's controls. Each control field
' is WithEvents, so a Handles clause on it follows whichever control the field currently refers
' to. No field has an initialiser, so object and string fields start as Nothing and id_curso
' starts at zero until other code assigns them.
Namespace ESPIRIT.CAPACITACION
Partial Public Class NC120010
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Private mCAPACITACION As CLS_CAPACITACION
    ''' <summary>
    ''' Reading Rows or Columns from any of these DataTable fields before it is assigned throws a
    ''' NullReferenceException, because each starts as Nothing.
    ''' </summary>
    Private dtCURSOS As DataTable
    Private dtCURSOS_CONOCIMIENTOS As DataTable
    Private dtCURSOS_DEPTOS As DataTable
    Private dtCURSOS_PUESTOS As DataTable
    Private dtCURSOS_RECURSOS As DataTable
    Private dtCONOCIMIENTOS As DataTable
    Private dtDEPTOS As DataTable
    Private dtPUESTOS As DataTable
    Private dtSTPSTematicas As DataTable
    Private dtEMPRESA As DataTable
    Private cveempresa As String
    ''' <summary>
    ''' With VB's = operator, a Nothing string compares equal to an empty string, so these fields
    ''' can be tested against "" before they are ever set.
    ''' </summary>
    Private _operacion As String
    Private _descripcionBITA As String
    Private clave_curso As String
    ''' <summary>
    ''' Integer rather than String like clave_curso, so it reads as 0, not Nothing, before
    ''' assignment.
    ''' </summary>
    Private id_curso As Integer

    ''' <summary>
    ''' These control fields sit inside the designer region but are ordinary members; #Region only
    ''' groups lines for folding in the editor.
    ''' </summary>
    Friend WithEvents cmbEmpresa As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents btnExcel As Button
    Friend WithEvents txtNoHrs As TextBox
    Friend WithEvents Label34 As Label
    Friend WithEvents cmbObjetivo As ComboBox
    Friend WithEvents Label36 As Label
    Friend WithEvents cmbModalidad As ComboBox
    Friend WithEvents Label35 As Label
    Friend WithEvents cmbTematica As ComboBox

    ''' <summary>
    ''' Typed as IContainer so it can hold non-visual components that need disposing with the form;
    ''' it stays Nothing until assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
#End Region

    Friend WithEvents pnlBotones1 As System.Windows.Forms.Panel
    Friend WithEvents btnSalir As System.Windows.Forms.Button
    Friend WithEvents btnBorrar As System.Windows.Forms.Button
    Friend WithEvents btnNuevo As System.Windows.Forms.Button
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lnkAyuda As System.Windows.Forms.LinkLabel
    ''' <summary>
    ''' dgDatos is the older DataGrid control, not DataGridView; its look comes from
    ''' DataGridTableStyle objects such as tsCursos.
    ''' </summary>
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    ''' <summary>
    ''' A DataGridTableStyle applies only to the table whose name matches its MappingName.
    ''' </summary>
    Friend WithEvents tsCursos As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents pnlCaptura As System.Windows.Forms.Panel
    Friend WithEvents pnlDatos As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents cmbTipoCurso As System.Windows.Forms.ComboBox
    Friend WithEvents txtClaveCurso As System.Windows.Forms.TextBox
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents cmbObligatorio As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal, so code needing a whole cupo count must convert it, and
    ''' Value is held between Minimum and Maximum.
    ''' </summary>
    Friend WithEvents nudCupoMinimo As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents nudCupoMaximo As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnActualizar As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtTemario As System.Windows.Forms.TextBox
    Friend WithEvents txtDirigido As System.Windows.Forms.TextBox
    Friend WithEvents txtObservaciones As System.Windows.Forms.TextBox
    Friend WithEvents txtValorCurricular As System.Windows.Forms.TextBox
    Friend WithEvents txtRequisitos As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Each TabPage below shows inside tcCurso only when it is in the control's TabPages
    ''' collection.
    ''' </summary>
    Friend WithEvents tcCurso As System.Windows.Forms.TabControl
    Friend WithEvents tpDetalle As System.Windows.Forms.TabPage
    Friend WithEvents tpDeptos As System.Windows.Forms.TabPage
    Friend WithEvents tpConocimientos As System.Windows.Forms.TabPage
    Friend WithEvents pnlConocimientos As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents dgConocimientos As System.Windows.Forms.DataGrid
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
End Class
End Namespace
