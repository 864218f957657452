' Loads a PPP report into the dgDatos grid from filter values that the caller sets beforehand, and
' can copy the grid into a new Excel workbook. The Load handler runs the query, so FiltroEmpresa,
' FiltroNomina, FiltroSucursal, FiltroTipoTrabajador, FiltroAgrupado and Mes must hold strings
' before the form is shown, because each is trimmed and a Nothing value throws. Export reads the
' column layout from the grid's first table style and the rows from its bound DataTable.
Imports System.Threading
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT
Imports CrystalDecisions.ReportSource
Imports LORVAVEX.PROCNASA.BaseDatos
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Net.Mime.MediaTypeNames
Imports LORVAVEX.Presentacion
Imports LORVAVEX.Estructuras
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors.ButtonsPanelControl
Namespace ESPIRIT.REPNOM
Partial Public Class NR950011
    Inherits System.Windows.Forms.Form
#Region " Código generado por el Diseñador de Windows Forms "
    Public cmbOpcionSeleccionada As String = ""
    Private da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Public Property FiltroEmpresa As String
    Public Property FiltroNomina As String
    Public Property FiltroSucursal As String
    Public Property FiltroTipoTrabajador As String
    Public Property FiltroAgrupado As String
    Public Property Ejercicio As Integer
    Public Property Mes As String
    Private _SalidaEn As Integer
    ''' <summary>
    ''' The value is held as an Integer and exposed as a string, so the setter needs a numeric
    ''' string: "2" is stored as 2, and a non-numeric value makes CInt throw.
    ''' </summary>
    Public Property SalidaEn As String
        Get
            Return CStr(_SalidaEn)
        End Get
        Set(value As String)
            _SalidaEn = CInt(value)
        End Set
    End Property

    Private dtREPORTEPPP As DataTable


#End Region
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub NR950011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Call SetCatalogosGenerales_()
    End Sub

    Private Sub SetCatalogosGenerales_()
        dtREPORTEPPP = CLS_CATALOGOS.GetReportePPP(_FiltroEmpresa.Trim(),
                                                   _FiltroNomina.Trim(),
                                                   _FiltroSucursal.Trim(),
                                                   _FiltroTipoTrabajador.Trim(),
                                                   _FiltroAgrupado.Trim(),
                                                   _Ejercicio,
                                                   _Mes.Trim(),
                                                   _SalidaEn)
        ' The count is reset before the check, so an empty or Nothing result shows "Registros : 0"
        ' and leaves the grid's previous binding in place.
        Me.Label1.Text = "Registros : 0"

        If dtREPORTEPPP IsNot Nothing AndAlso dtREPORTEPPP.Rows.Count > 0 Then
            ' Turning off AllowNew on the default view stops the bound grid from offering a blank
            ' row for new entries.
            dtREPORTEPPP.DefaultView.AllowNew = False
            Me.dgDatos.DataSource = dtREPORTEPPP
            ' The "#,##0" format adds group separators, so 12345 rows show as "12,345" under a
            ' culture that groups with commas.
            Me.Label1.Text = "Registros : " & Format(dtREPORTEPPP.Rows.Count, "#,##0")
            If dtREPORTEPPP.DefaultView.Count > 0 Then Me.dgDatos.Select(0)
        End If
    End Sub

    Private Sub NR950011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control, the same way Tab does.
        If e.KeyCode = Keys.Enter Then
            Call ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Only columns that have a style in the first table style are exported, in that style's order.
    ''' The header and field arrays hold at most 100 entries. DataSource must be a DataTable for the
    ''' row loop to work.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim col, c, Filas, Existe As Integer
        Dim MyRow As DataRow
        Dim Columna As DataColumn
        Dim objExcel As Object

        Dim tsData As DataGridTableStyle
        Dim csData As DataGridColumnStyle
        Dim arNombres(99), arFields(99) As String
        Dim culturaOriginal As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                Exit Sub
            Else
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            End If

            Filas = 1 : col = 0 : c = 0
            If Not Datos.TableStyles.Item(0) Is Nothing Then
                tsData = Datos.TableStyles.Item(0)
                For Each csData In tsData.GridColumnStyles
                    arNombres(c) = csData.HeaderText : arFields(c) = csData.MappingName : c += 1
                Next
            End If

            ' Excel is reached through late-bound COM, so member names are resolved only at run
            ' time.
            objExcel = CreateObject("Excel.Application")
            ' Switches this thread to en-US for the Excel calls; the original culture is restored
            ' in Finally.
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
            With objExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add() : .Worksheets(1).Select()
                ' Excel cells are 1-based. Headers go in row 1 and data starts in row 2, so with 3
                ' columns and 2 rows the sheet fills A1:C1 and A2:C3.
                For col = 0 To c - 1 : .Cells(Filas, col + 1).Value = arNombres(col) : Next
                Filas += 1
                For Each MyRow In CType(Datos.DataSource, DataTable).Rows
                    col = 1 : Existe = 0
                    For col = 0 To c - 1 : .Cells(Filas, col + 1).Value = MyRow(arFields(col)) : Next
                    Filas += 1
                Next
                .Visible = True
            End With
        Catch ex As Exception
            ' On failure, Excel is closed with its alerts turned off, so no save prompt appears.
            ' Any error from that close is ignored so the original message can still be shown.
            If objExcel IsNot Nothing Then
                Try
                    objExcel.DisplayAlerts = False : objExcel.Quit()
                Catch
                End Try
            End If
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = culturaOriginal
            ' This runs on both success and failure. After a successful export the workbook stays
            ' open and visible for the user; only this reference to it is released.
            If objExcel IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
        End Try
    End Sub

    Private Sub btnExportarExcel_Click(sender As Object, e As EventArgs) Handles btnExportarExcel.Click
        ' The button stays disabled while the export runs, so another click cannot start a second
        ' export.
        btnExportarExcel.Enabled = False
        Call ExportaDataGridToExcel(dgDatos)
        btnExportarExcel.Enabled = True
    End Sub
End Class
End Namespace
