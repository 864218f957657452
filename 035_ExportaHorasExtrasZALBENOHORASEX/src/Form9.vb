' Displays a DataTable handed in by the caller, listing company, worker key, name and error text
' in DataGrid3. The caller assigns dtEGeneral before showing the form. The Load handler then
' builds a table style whose four columns map to that table's fields and binds the grid. The close
' button disposes the form.
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Data.SqlClient
Public Class Form9
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Dim TableStyle4 As New DataGridTableStyle
    ''' <summary>
    ''' Must be set before the form loads. Its TableName ties the style to it, and its columns
    ''' Clave_Empresa, Clave_Trabajador, Nombre and Error feed the grid.
    ''' </summary>
    Public dtEGeneral As DataTable

    Private Sub Form7_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' The DataGrid applies a table style only when MappingName equals the bound table's name,
        ' so this must follow dtEGeneral.TableName or the grid falls back to its unstyled layout.
        TableStyle4.MappingName = dtEGeneral.TableName

        TableStyle4.AlternatingBackColor = Color.GhostWhite
        TableStyle4.BackColor = Color.GhostWhite
        TableStyle4.ForeColor = Color.MidnightBlue
        TableStyle4.GridLineColor = Color.RoyalBlue
        TableStyle4.HeaderBackColor = Color.MidnightBlue
        TableStyle4.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        TableStyle4.HeaderForeColor = Color.Lavender
        TableStyle4.LinkColor = Color.Teal
        TableStyle4.SelectionBackColor = Color.MediumSlateBlue
        TableStyle4.SelectionForeColor = Color.White
        TableStyle4.RowHeadersVisible = False

        Dim CsId_Empresa As New DataGridTextBoxColumn
        CsId_Empresa.HeaderText = "Empresa"
        CsId_Empresa.NullText = ""
        CsId_Empresa.Width = 60
        CsId_Empresa.MappingName = "Clave_Empresa"
        CsId_Empresa.Alignment = HorizontalAlignment.Left

        Dim CsClave_Trab As New DataGridTextBoxColumn
        CsClave_Trab.HeaderText = "Clave_Trabajador"
        CsClave_Trab.NullText = ""
        CsClave_Trab.Width = 100
        CsClave_Trab.MappingName = "Clave_Trabajador"
        CsClave_Trab.Alignment = HorizontalAlignment.Left

        Dim CsNombTrabajador As New DataGridTextBoxColumn
        CsNombTrabajador.HeaderText = "Nombre"
        CsNombTrabajador.NullText = ""
        CsNombTrabajador.Width = 250
        CsNombTrabajador.MappingName = "Nombre"
        CsNombTrabajador.Alignment = HorizontalAlignment.Left

        Dim Error_ As New DataGridTextBoxColumn
        Error_.HeaderText = "Error"
        Error_.NullText = ""
        Error_.Width = 170
        Error_.MappingName = "Error"
        Error_.Alignment = HorizontalAlignment.Left

        ' Only the columns added here are shown under this style, so any other column in
        ' dtEGeneral stays hidden. The order of these Add calls sets the column order from left to
        ' right.
        TableStyle4.GridColumnStyles.Add(CsId_Empresa)
        TableStyle4.GridColumnStyles.Add(CsClave_Trab)
        TableStyle4.GridColumnStyles.Add(CsNombTrabajador)
        TableStyle4.GridColumnStyles.Add(Error_)

        DataGrid3.TableStyles.Add(TableStyle4)

        DataGrid3.DataSource = dtEGeneral


    End Sub

    Private Sub btncerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btncerrar.Click
        ' Disposing the form also closes it, which ends the caller's ShowDialog.
        MyBase.Dispose()
    End Sub
End Class
