' Handles the accumulated-totals screen of the NC300010 form. It clears the screen for a new
' employee key, shows or hides the operation selector based on a parameter, and exports the
' annual, bimonthly and monthly grids to a new Excel workbook. btnAceptar_Click empties all three
' grids, which is also what makes ExportaAcumuladosToExcel refuse to run until they are filled
' again. ValidaEsNorberia writes the OPERACION field and sets the combo index. A change of that
' index fires cmbOperacion_SelectedIndexChanged, which calls ConsultaAcumulados again.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace ESPIRIT.CAPTURAS
Partial Public Class NC300010
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets the form to its state before any query: grids unbound, print, export and button
    ''' panels disabled, employee labels blanked, and focus back in txtClave for the next key.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        dgAnual.DataSource = Nothing
        dgBimestral.DataSource = Nothing
        dgMensual.DataSource = Nothing
        tapAcumulados.SelectedTab = tpAnual
        btnImprimir.Enabled = False
        btnExportar.Enabled = False
        pnlBotones1.Enabled = False
        pnlbotonesB1.Enabled = False
        pnlbotonesM1.Enabled = False
        picEstatusInactivo.Visible = False
        picFoto.Image = Nothing
        lblNombre.Text = ""
        lblClaveCompania.Text = ""
        lblClaveSucursal.Text = ""
        lblClaveDepto.Text = ""
        lblClavePuesto.Text = ""
        lblFechaAlta.Text = ""
        lblFechaIngreso.Text = ""
        lblDescCompania.Text = ""
        lblDescSucursal.Text = ""
        lblDescDepto.Text = ""
        lblDescPuesto.Text = ""
        Label38.Visible = False
        txtClave.Text = ""
        txtClave.Focus()
    End Sub

    Private Sub ValidaEsNorberia()
        OPERACION = CLS_PARAMETROS.GetEsNorberia
        Label39.Visible = OPERACION
        cmbOperacion.Visible = OPERACION
        ' Setting SelectedIndex raises cmbOperacion_SelectedIndexChanged when the index actually
        ' changes, so this call can re-run ConsultaAcumulados. When OPERACION is False the combo
        ' is hidden but still set to index 1.
        cmbOperacion.SelectedIndex = IIf(OPERACION = True, 0, 1)
    End Sub
    ''' <summary>
    ''' Any change of selection, by the user or by code, queries the accumulated totals again.
    ''' </summary>
    Private Sub cmbOperacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbOperacion.SelectedIndexChanged
        ConsultaAcumulados()
    End Sub

    Private Sub dgBimestral_Navigate(ByVal sender As System.Object, ByVal ne As System.Windows.Forms.NavigateEventArgs) Handles dgBimestral.Navigate

    End Sub

    ''' <summary>
    ''' Copies each grid into its own worksheet. Headers come from the grid's first table style, and
    ''' the values are read from the bound DataTable by mapping name.
    ''' </summary>
    Public Sub ExportaAcumuladosToExcel(ByVal DatosA As DataGrid, ByVal DatosB As DataGrid, ByVal DatosM As DataGrid)
        Dim CulturaOriginal As System.Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            ' Or evaluates all three tests, and all three grids must be bound, so a single empty
            ' grid cancels the whole export. The Finally block still runs on this early exit and
            ' sets the culture it read at entry.
            If (DatosA.DataSource Is Nothing) Or (DatosB.DataSource Is Nothing) Or (DatosM.DataSource Is Nothing) Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim Consignar As Integer = 1
            Dim Row As DataRow
            Dim NombreCol As DataColumn

            Dim Excel As Object
            Dim i As Integer = 0
            Dim col As Integer

            'Arreglos Para las Columnas
            Dim HeadersA(99) As String
            ' Each array holds 100 slots (0 to 99). A table style with more than 100 non-ID
            ' columns would go out of range, and the Catch block would report it.
            Dim MapNamesA(99) As String
            Dim HeadersB(99) As String
            Dim MapNamesB(99) As String
            Dim HeadersM(99) As String
            Dim MapNamesM(99) As String

            Dim ColCountsA As Integer
            Dim ColCountsB As Integer
            Dim ColCountsM As Integer

            'Obtener las cabeceras con titulo y no mapeadas con datatable para hacer referencia a estas.
            Dim Datagrid_colstyle As DataGridColumnStyle
            Dim Datagrid_tbstyle As DataGridTableStyle
            ColCountsA = 0
            ' Keeps header text and mapping name in parallel arrays, skipping styles whose header
            ' trims to "ID". For example, styles ID, Concepto and Importe give
            ' HeadersA(0)=Concepto, HeadersA(1)=Importe and ColCountsA=2.
            If DatosA.TableStyles(0) IsNot Nothing Then
                Datagrid_tbstyle = DatosA.TableStyles(0)
                For Each Datagrid_colstyle In Datagrid_tbstyle.GridColumnStyles
                    If Datagrid_colstyle.HeaderText.Trim <> "ID" Then
                        HeadersA(ColCountsA) = Datagrid_colstyle.HeaderText
                        MapNamesA(ColCountsA) = Datagrid_colstyle.MappingName
                        ColCountsA = ColCountsA + 1
                    End If
                Next Datagrid_colstyle
            End If

            'Obtener las cabeceras con titulo y no mapeadas con datatable para hacer referencia a estas.
            ColCountsB = 0
            If DatosB.TableStyles(0) IsNot Nothing Then
                Datagrid_tbstyle = DatosB.TableStyles(0)
                For Each Datagrid_colstyle In Datagrid_tbstyle.GridColumnStyles
                    If Datagrid_colstyle.HeaderText.Trim <> "ID" Then
                        HeadersB(ColCountsB) = Datagrid_colstyle.HeaderText
                        MapNamesB(ColCountsB) = Datagrid_colstyle.MappingName
                        ColCountsB = ColCountsB + 1
                    End If
                Next Datagrid_colstyle
            End If

            'Obtener las cabeceras con titulo y no mapeadas con datatable para hacer referencia a estas.
            ColCountsM = 0
            If DatosM.TableStyles(0) IsNot Nothing Then
                Datagrid_tbstyle = DatosM.TableStyles(0)
                For Each Datagrid_colstyle In Datagrid_tbstyle.GridColumnStyles
                    If Datagrid_colstyle.HeaderText.Trim <> "ID" Then
                        HeadersM(ColCountsM) = Datagrid_colstyle.HeaderText
                        MapNamesM(ColCountsM) = Datagrid_colstyle.MappingName
                        ColCountsM = ColCountsM + 1
                    End If
                Next Datagrid_colstyle
            End If

            '~~~ Create Excel Workbook ~~~
            '*Late Binding
            Excel = CreateObject("Excel.Application")  'Create the Excel Application using Late binding
            ' Late-bound Excel calls are made under en-US so Excel reads values and formats
            ' consistently. The previous culture is restored on the thread after the export.
            Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
            With Excel
                ' Exactly three sheets are needed, because the code below addresses Worksheets(1)
                ' to Worksheets(3) by index.
                .SheetsInNewWorkbook = 3 'se muestran 3 hojas de trabajo (Anual, Bimestral y Mensual)
                .Workbooks.Add() 'add workbook
                .Worksheets(1).Select()
                .Worksheets(1).name = "Acumulado Anual"

                ' Row counter for the sheet: headers go in row 1 and data starts in row 2, so five
                ' DataTable rows end up in rows 2 to 6.
                Consignar = 1
                'Agregar cabeceras a worksheet "Anual"
                i = 0
                For i = 0 To ColCountsA - 1
                    .Cells(Consignar, i + 1).Value = HeadersA(i)
                Next
                Consignar = Consignar + 1

                'Agregar Datos a worksheet "Anual"
                For Each Row In CType(DatosA.DataSource, DataTable).Rows
                    i = 1
                    col = 0
                    For i = 0 To ColCountsA - 1
                        If MapNamesA(i).Trim <> "ID" Then
                            ' Column i+1 matches the header written for index i, so each value
                            ' sits under its own header. The mapping name has to exist as a column
                            ' of the DataTable.
                            .Cells(Consignar, i + 1).Value = Row(MapNamesA(i))
                        End If
                    Next
                    Consignar = Consignar + 1
                Next

                ' Same header-then-rows pattern for the bimonthly grid, with the row counter reset
                ' to 1 on the new sheet.
                .Worksheets(2).Select()
                .Worksheets(2).name = "Acumulado Bimestral"
                Consignar = 1

                'Agregar cabeceras a worksheet "Bimestral"
                i = 0
                For i = 0 To ColCountsB - 1
                    .Cells(Consignar, i + 1).Value = HeadersB(i)
                Next
                Consignar = Consignar + 1

                'Agregar Datos a worksheet "Bimestral"
                For Each Row In CType(DatosB.DataSource, DataTable).Rows
                    i = 1
                    col = 0
                    For i = 0 To ColCountsB - 1
                        If MapNamesB(i).Trim <> "ID" Then
                            .Cells(Consignar, i + 1).Value = Row(MapNamesB(i))
                        End If
                    Next
                    Consignar = Consignar + 1
                Next

                ' Same pattern for the monthly grid on the third sheet.
                .Worksheets(3).Select()
                .Worksheets(3).name = "Acumulado Mensual"
                Consignar = 1

                'Agregar cabeceras a worksheet "Mensual"
                i = 0
                For i = 0 To ColCountsM - 1
                    .Cells(Consignar, i + 1).Value = HeadersM(i)
                Next
                Consignar = Consignar + 1

                'Agregar Datos a worksheet "Mensual"
                For Each Row In CType(DatosM.DataSource, DataTable).Rows
                    i = 1
                    col = 0
                    For i = 0 To ColCountsM - 1
                        If MapNamesM(i).Trim <> "ID" Then
                            .Cells(Consignar, i + 1).Value = Row(MapNamesM(i))
                        End If
                    Next
                    Consignar = Consignar + 1
                Next

                'make excel visible 
                Excel.Visible = True
            End With
            ' Releases this method's COM reference to the Excel application object.
            Runtime.InteropServices.Marshal.ReleaseComObject(Excel)

        Catch ex As Exception

            ' The message is prefixed with the method name so its source can be identified.
            MessageBox.Show("ExportaAcumuladosToExcel : " & ex.Message)
        Finally
            Thread.CurrentThread.CurrentCulture = CulturaOriginal
        End Try
    End Sub

End Class
End Namespace
