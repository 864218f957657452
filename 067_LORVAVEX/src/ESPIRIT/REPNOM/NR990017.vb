' A Windows form that shows, for a company and year picked by the user, a monthly summary of
' stamped totals and a second list of worker keys with UUIDs. On load it builds the grid column
' styles, fills the company combo from the catalog for the logged-in user's login, and that choice
' fills the year combo. btnAceptar runs both queries and binds each non-empty result to its grid.
' btnDetalle opens NR990018 for the selected month, and btnDetalle2 copies the second grid into a
' new Excel workbook using the grid's column styles as headers and field names.
Option Explicit On
Option Strict Off
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Espirit.Compilador.Cls_Parametros
Imports LORVAVEX.PROCNASA.DataAccess
Imports ReciboNETCore
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data.OleDb

Namespace ESPIRIT.REPNOM
Public Class NR990017
    Dim da As DataHelper
    Dim row As DataRow
    Dim lCancelar As Boolean = False
    ''' <summary>
    ''' State shared between the event handlers: dtACUMULADO and dtTRABNOEXISTE are bound straight
    ''' to the two grids, so the grid rows are these tables' rows.
    ''' </summary>
    Dim dt, dtCOMPANIAS, dtEJERCICIOS, dtACUMULADO, dtTRABNOEXISTE As DataTable
    ''' <summary>
    ''' The selected company key, set only in FiltraPorEmpresa. It stays Nothing when the company
    ''' catalog is empty, so the .Trim calls that read it would throw.
    ''' </summary>
    Dim FiltroEmpresa As String
    ''' <summary>
    ''' This flag is False until load finishes, so the SelectedIndexChanged events raised while
    ''' cmbEmpresa is being bound do not call FiltraPorEmpresa before ValueMember is set.
    ''' </summary>
    Dim lContinua As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub NR990017_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is raised only after the combos are bound and filtered once, which opens the
        ' company change handler to user selections.
        SetCatalogosGenerales_()
        lContinua = True

    End Sub

    Private Sub SetCatalogosGenerales_()
        ' Both style methods append columns to TableStyles(0). They run once here, because a
        ' second call would add duplicate columns.
        SetTableStyle1_()
        SetTableStyle2_()
        btnDetalle.Enabled = False
        btnDetalle2.Enabled = False

        ' If the catalog is Nothing or empty, neither combo is bound and FiltroEmpresa is left
        ' unset.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing Then
            If dtCOMPANIAS.Rows.Count > 0 Then
                cmbEmpresa.DataSource = dtCOMPANIAS
                cmbEmpresa.DisplayMember = "nombre_compania"
                cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
                cmbEmpresa.SelectedIndex = 0
                ' Called explicitly because the change handler is still gated by lContinua at this
                ' point.
                FiltraPorEmpresa()
            End If
        End If

    End Sub
    Private Sub FiltraPorEmpresa()
        ' SelectedValue is the CLAVE_COMPANIA value. Option Strict Off lets it be assigned to a
        ' String implicitly.
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosTimbrados(FiltroEmpresa.Trim)
        ' The combo is bound even to a Nothing or empty table, which clears the previous company's
        ' years.
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        ' With no years, cmbEjercicio.Text is empty, so the CInt in btnAceptar or btnDetalle fails
        ' on it.
        If Not dtEJERCICIOS Is Nothing AndAlso dtEJERCICIOS.Rows.Count > 0 Then
            cmbEjercicio.SelectedIndex = 0
        End If

    End Sub

    Private Sub NR990017_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub


    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            Cursor.Current = Cursors.WaitCursor
            ' The year is taken from the combo's text, not its SelectedValue, and converted with
            ' CInt. A non-numeric value throws and is reported by the Catch below.
            dtACUMULADO = CLS_PERIODO.GetAcumuladoTimbrado(FiltroEmpresa.Trim, CInt(cmbEjercicio.Text.Trim))
            dtTRABNOEXISTE = CLS_PERIODO.GetTrabNoExisten
            ' On a Nothing or empty result, the grid is cleared and btnDetalle stays disabled.
            dtgTrab1.DataSource = Nothing
            btnDetalle.Enabled = False
            If Not dtACUMULADO Is Nothing Then
                If dtACUMULADO.Rows.Count > 0 Then
                    dtgTrab1.DataSource = dtACUMULADO
                    btnDetalle.Enabled = True
                End If
            End If
            ' Unlike the first grid, dgTrab, btnDetalle2 and Label2 are not reset here when this
            ' result is empty, so they keep the values from an earlier query.
            If Not dtTRABNOEXISTE Is Nothing Then
                If dtTRABNOEXISTE.Rows.Count > 0 Then
                    dgTrab.DataSource = dtTRABNOEXISTE
                    btnDetalle2.Enabled = True
                    ' The count is shown with thousands separators: 1234 rows gives "Registros :
                    ' 1,234".
                    Label2.Text = "Registros : " & Format(dtTRABNOEXISTE.Rows.Count, "#,###")
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click  : " + ex.Message)

        Finally
            Cursor.Current = Cursors.Default
            ' Both buttons are re-enabled whether the queries succeeded or failed.
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

        End Try


    End Sub


    Private Sub SetTableStyle1_()
        Try
            Dim tscTableStyleCol As DataGridTextBoxColumn
            ' The MappingNames must match the column names returned by GetAcumuladoTimbrado. MES
            ' and EMPLEADOS are display columns 0 and 1, which btnDetalle reads by index. An
            ' IMPORTE of 1234567.5 displays as "1,234,567.50".
            With dtgTrab1.TableStyles(0)
                tscTableStyleCol = New DataGridTextBoxColumn
                tscTableStyleCol.MappingName = "MES"
                tscTableStyleCol.HeaderText = "Mes"
                tscTableStyleCol.Alignment = HorizontalAlignment.Left
                tscTableStyleCol.Width = 100
                tscTableStyleCol.NullText = ""
                .GridColumnStyles.Add(tscTableStyleCol)

                tscTableStyleCol = New DataGridTextBoxColumn
                tscTableStyleCol.MappingName = "EMPLEADOS"
                tscTableStyleCol.HeaderText = "Comprobantes"
                tscTableStyleCol.Alignment = HorizontalAlignment.Right
                tscTableStyleCol.Width = 90
                tscTableStyleCol.NullText = ""
                tscTableStyleCol.Format = "#,###,##0"
                .GridColumnStyles.Add(tscTableStyleCol)

                tscTableStyleCol = New DataGridTextBoxColumn
                tscTableStyleCol.MappingName = "IMPORTE"
                tscTableStyleCol.HeaderText = "Importe"
                tscTableStyleCol.Alignment = HorizontalAlignment.Right
                tscTableStyleCol.Width = 110
                tscTableStyleCol.NullText = ""
                tscTableStyleCol.Format = "###,###,###,##0.00"
                .GridColumnStyles.Add(tscTableStyleCol)
                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " + ex.Message)

        End Try

    End Sub

    Private Sub SetTableStyle2_()
        Try
            Dim tscTableStyleCol As DataGridTextBoxColumn
            ' These columns set both the headers and the fields that ExportaDataGridToExcel writes
            ' for this grid.
            With dgTrab.TableStyles(0)
                tscTableStyleCol = New DataGridTextBoxColumn
                tscTableStyleCol.MappingName = "CLAVE_TRABAJADOR"
                tscTableStyleCol.HeaderText = "Clave"
                tscTableStyleCol.Alignment = HorizontalAlignment.Left
                tscTableStyleCol.Width = 60
                tscTableStyleCol.NullText = ""
                .GridColumnStyles.Add(tscTableStyleCol)

                tscTableStyleCol = New DataGridTextBoxColumn
                tscTableStyleCol.MappingName = "UUID"
                tscTableStyleCol.HeaderText = "UUID"
                tscTableStyleCol.Alignment = HorizontalAlignment.Left
                tscTableStyleCol.Width = 220
                tscTableStyleCol.NullText = ""
                .GridColumnStyles.Add(tscTableStyleCol)

                .ReadOnly = True
                .RowHeadersVisible = False
            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " + ex.Message)

        End Try

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub
    Private Sub btnDetalle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetalle.Click
        Dim MesSelected As String
        Dim NumRegistros As Integer
        ' The month and the voucher count are read by display column position from the current
        ' row.
        MesSelected = dtgTrab1.Item(dtgTrab1.CurrentRowIndex, 0)
        NumRegistros = dtgTrab1.Item(dtgTrab1.CurrentRowIndex, 1)

        ' The ANUAL total row and months with a zero count open no detail. Because And is not
        ' short-circuiting, both comparisons are always evaluated.
        If MesSelected.Trim <> "ANUAL" And NumRegistros > 0 Then
            Dim DtlResumenAnual As New NR990018
            With DtlResumenAnual
                .CveEmp = FiltroEmpresa.Trim
                .NomEmp = cmbEmpresa.Text.Trim
                .Ejercicio = CInt(cmbEjercicio.Text.Trim)
                .Mes = MesSelected
                ' The dialog is modal, so it is disposed only after the user closes it.
                .ShowDialog()
                .Dispose()
            End With
        End If
    End Sub

    Private Sub btnDetalle2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetalle2.Click
        ExportaDataGridToExcel(dgTrab)
    End Sub

    ''' <summary>
    ''' Writes the header texts to row 1, then one worksheet row per DataRow from row 2. For
    ''' example, the Clave and UUID styles fill A1 and B1, and each worker fills columns A and B of
    ''' its own row. DataSource must be a DataTable, and the arrays hold at most 201 columns.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim exApp As Object
        Dim Hoja As Integer = 1
        Dim Fila, nColumnas, NecolAct As Integer
        Dim NecolAUX(200), NecolNombre(200) As String
        Dim NomCampo, NomTabla As String

        Dim j As Integer
        Dim dtrMyRow As DataRow
        Dim dtrcolumn As DataColumn

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Fila = 1
            NecolAct = 0
            nColumnas = 0

            ' Only the first table style is used. A grid with no column styles exports no columns.
            If Not Datos.TableStyles(0) Is Nothing Then
                With Datos.TableStyles(0)
                    For Each oDataGridColStyle As DataGridColumnStyle In .GridColumnStyles
                        NecolAUX(nColumnas) = oDataGridColStyle.HeaderText
                        NecolNombre(nColumnas) = oDataGridColStyle.MappingName
                        nColumnas += 1
                    Next

                End With
            End If
            ' Excel is driven by late binding through CreateObject, which Option Strict Off
            ' permits. This needs Excel installed on the machine.
            exApp = CreateObject("Excel.Application")
            'aplicacion
            With exApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' The message box blocks until it is dismissed, before any cell is written.
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

                For NecolAct = 0 To nColumnas - 1
                    NomCampo = NecolAUX(NecolAct)
                    .Cells(Fila, NecolAct + 1).Value = NomCampo
                Next

                Fila = Fila + 1

                For Each dtrMyRow In CType(Datos.DataSource, DataTable).Rows

                    NecolAct = 1
                    j = 0

                    For NecolAct = 0 To nColumnas - 1
                        ' Each cell is set through its own COM call, and each value is looked up
                        ' by the style's trimmed MappingName.
                        .Cells(Fila, NecolAct + 1).Value = dtrMyRow.Item(NecolNombre(NecolAct).Trim)
                    Next

                    Fila = Fila + 1
                Next

                ' The workbook is left open and visible for the user, and Excel is not quit.
                exApp.Visible = True

            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)

        Finally
            ' exApp is still Nothing if CreateObject failed. Releasing the COM reference does not
            ' close Excel.
            If exApp IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(exApp)
            End If

        End Try

    End Sub

End Class
End Namespace
