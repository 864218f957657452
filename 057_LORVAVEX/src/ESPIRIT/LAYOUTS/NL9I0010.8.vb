' Turns a payroll detail DataTable into bank payment layouts. The output is either a quoted
' comma-separated text file written line by line, or an Excel workbook filled cell by cell through
' late-bound COM automation. The Excel paths share one order of steps: a SetTableStyle routine
' fills a table style's column list, the table is bound to dgDatos, and an exporter reads its
' columns from dgDatos.TableStyles(0). The exporters show their own message and rethrow, so a
' failure also reaches the calling layout function's catch. LayOut_BanregioSOBRE instead edits the
' rows in place and exports through a DevExpress grid, and the combo-box handlers switch which
' filter controls are visible or enabled.
Imports System.Runtime.InteropServices
Imports System.IO
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9I0010
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

    Friend WithEvents Label26 As System.Windows.Forms.Label
    ''' <summary>
    ''' Only carries data for the Excel exports: the exporters read its DataSource and its first
    ''' table style rather than the DataTable directly.
    ''' </summary>
    Friend WithEvents dgDatos As System.Windows.Forms.DataGrid
    ''' <summary>
    ''' Rebuilt by SetTableStyle_; its column styles decide which DataTable columns are exported and
    ''' in what order.
    ''' </summary>
    Friend WithEvents tsDatos As System.Windows.Forms.DataGridTableStyle
    ''' <summary>
    ''' Bound to the edited table in LayOut_BanregioSOBRE and handed to CLS_Excel for export.
    ''' </summary>
    Friend WithEvents GridControlBR As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label

#Region "Layouts"


    ''' <summary>
    ''' Exports only the columns listed by SetTableStyle_ (cuenta, then total) to an Excel file at
    ''' archivo; the other parameters are not read here.
    ''' </summary>
    Public Function Layout_Hsbc(ByVal DatosDetalleNomina As DataTable, _
   ByVal archivo As String, _
   ByVal Banco As String, _
   ByVal Sucursal As String, _
   ByVal Contrato As String, _
   ByVal Emisora As String, _
   ByVal Consecutivo As String, _
   ByVal FechaAplica As Date, _
   ByVal CtaCargo As String, _
   ByVal FormaPago As String) As Integer
        Dim detalleRow As DataRow
        Dim strNo_Cuenta As String
        Dim strclave_de_empleado As String
        Dim w_consecutivo As Integer
        Dim w_razon_social As String
        Dim w_n_cuenta As String
        Try

            ' Must run before the export, because ExportaDataGridToExcel takes its column list
            ' from the grid's table style and not from the DataTable.
            SetTableStyle_()
            dgDatos.DataSource = DatosDetalleNomina
            ExportaDataGridToExcel(dgDatos, archivo.Trim)
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' A failure inside ExportaDataGridToExcel has already shown that routine's own message
            ' before it rethrows, so the user sees two messages.
            MessageBox.Show("Layout_Hsbc : " & ex.Message)
        End Try
    End Function
    Public Function LayOut_Banregio(ByVal DatosDetalleNomina As DataTable, _
   ByVal archivo As String, _
   ByVal Banco As String, _
   ByVal Sucursal As String, _
   ByVal Contrato As String, _
   ByVal Emisora As String, _
   ByVal Consecutivo As String, _
   ByVal FechaAplica As Date, _
   ByVal CtaCargo As String, _
   ByVal FormaPago As String, ByVal Producto As String) As Integer
        Dim writer As New StreamWriter(archivo.Trim)
        Dim detalleRow As DataRow
        Dim drows() As DataRow
        Dim NumRegistros As Integer = 1
        Dim lineanomina As String = ""
        Dim sinruta As String
        Dim strclave_de_empleado As String
        Try
            NumRegistros = 0
            ' The header's total and employee count come from the first row whose suma_total is
            ' nonzero, not from summing the rows. If no row matches, drows(0) throws and the catch
            ' reports it.
            drows = DatosDetalleNomina.Select("suma_total <> 0")
            Dim Total As Double
            Total = IIf(Not IsDBNull(drows(0).Item("suma_total")), drows(0).Item("suma_total"), 0)
            NumRegistros = IIf(Not IsDBNull(drows(0).Item("total_empleados")), drows(0).Item("total_empleados"), 0)
            ' The header reads the client and charge account from the form's text boxes, not from
            ' the parameters. With client C1, account A1, 3 employees and a total of 1500.5, the
            ' line is "H","C1","A1",<count padded to 6>,1500.5.
            lineanomina = """H"","
            lineanomina = lineanomina & """" & Me.txtCliente.Text.Trim & ""","
            lineanomina = lineanomina & """" & Me.txtCtaCargo.Text.Trim & ""","
            lineanomina = lineanomina & """" & InsertaCaracterEnCadena(NumRegistros.ToString.Trim, 6, 0, "0") & ""","
            ' The amount is formatted with the invariant culture, so the decimal separator in this
            ' unquoted field does not depend on the machine's regional settings.
            lineanomina = lineanomina & Total.ToString(System.Globalization.CultureInfo.InvariantCulture).Trim
            writer.WriteLine(lineanomina)
            ' The detail sequence restarts at 1 after NumRegistros has served as the header's
            ' count. Every row of the table gets a D line, including rows with suma_total 0.
            NumRegistros = 1
            For Each detalleRow In DatosDetalleNomina.Rows
                lineanomina = """D"","
                lineanomina = lineanomina & """" & InsertaCaracterEnCadena(NumRegistros.ToString.Trim, 6, 0, "0") & ""","
                lineanomina = lineanomina & """" & Me.txtSucursal.Text.Trim & ""","
                lineanomina = lineanomina & """" & Me.txtCtaCargo.Text.Trim & ""","
                ' A null total is written as 0, and the amount is the only unquoted field in the
                ' line.
                Total = IIf(Not IsDBNull(detalleRow!total), detalleRow!total, 0)
                lineanomina = lineanomina & Total.ToString(System.Globalization.CultureInfo.InvariantCulture).Trim & ","
                ' Null cuenta and CLAVE_TRABAJADOR become empty strings before being passed to
                ' InsertaCaracterEnCadena with widths 12 and 10 and the character "0".
                sinruta = If(Not IsDBNull(detalleRow!cuenta), detalleRow!cuenta.Trim, "")
                lineanomina = lineanomina & """" & InsertaCaracterEnCadena(sinruta.Trim, 12, 0, "0") & ""","
                strclave_de_empleado = If(Not IsDBNull(detalleRow!CLAVE_TRABAJADOR), detalleRow!CLAVE_TRABAJADOR.Trim, "")
                lineanomina = lineanomina & """" & InsertaCaracterEnCadena(strclave_de_empleado.Trim, 10, 0, "0") & """"
                writer.WriteLine(lineanomina)
                NumRegistros += 1
            Next
            ' Closing before Process.Start flushes the file before another program opens it. The
            ' second Close in Finally has no effect on a writer that is already closed.
            writer.Close()
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Opens the finished file with whatever program the system associates with its
            ' extension.
            Process.Start(archivo)
        Catch ex As Exception
            MessageBox.Show("LayOut_Banregio : " & ex.Message)
        Finally
            writer.Close()
        End Try
    End Function
    Public Function LayOut_BanregioSOBRE(ByVal DatosDetalleNomina As DataTable) As Integer
        Me.Cursor = Cursors.WaitCursor

        Try
            Dim num As Double
            For num = 0 To DatosDetalleNomina.Rows.Count - 1
                ' References longer than five characters keep up to six characters starting at the
                ' second. For example, "1234567" becomes "234567", and Secuencia copies that
                ' result.
                If Len(DatosDetalleNomina.Rows(num).Item("Ref_Numerica")) > 5 Then
                    DatosDetalleNomina.Rows(num).Item("Ref_Numerica") = Mid(DatosDetalleNomina.Rows(num).Item("Ref_Numerica"), 2, 6)
                    DatosDetalleNomina.Rows(num).Item("Secuencia") = DatosDetalleNomina.Rows(num).Item("Ref_Numerica")
                Else
                    ' Secuencia is assigned first, so both columns are computed from the same
                    ' original Ref_Numerica with width 5.
                    DatosDetalleNomina.Rows(num).Item("Secuencia") = InsertaCaracterEnCadena(DatosDetalleNomina.Rows(num).Item("Ref_Numerica"), 5, 0, "0")
                    DatosDetalleNomina.Rows(num).Item("Ref_Numerica") = InsertaCaracterEnCadena(DatosDetalleNomina.Rows(num).Item("Ref_Numerica"), 5, 0, "0")
                End If
                DatosDetalleNomina.Rows(num).Item("Cuenta_Destino") = InsertaCaracterEnCadena(DatosDetalleNomina.Rows(num).Item("Cuenta_Destino"), 12, 0, "0")
            Next
            GridControlBR.DataSource = DatosDetalleNomina
            ' Columns are addressed by position, so the bound table needs at least seven columns,
            ' with amounts at positions 3 and 4. A missing position throws and lands in the catch
            ' below.
            GridView1.Columns(3).DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            GridView1.Columns(3).DisplayFormat.FormatString = "c2"
            GridView1.Columns(4).DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
            GridView1.Columns(4).DisplayFormat.FormatString = "c2"
            GridView1.Columns(0).Width = 120
            GridView1.Columns(1).Width = 50
            GridView1.Columns(2).Width = 200
            GridView1.Columns(3).Width = 120
            GridView1.Columns(4).Width = 120
            GridView1.Columns(5).Width = 280
            GridView1.Columns(6).Width = 120

            ' Runs only after the row edits and grid formatting, so the export sees the rewritten
            ' values.
            CLS_Excel.ExportAndOpenExcelFile(Me.GridControlBR)
        Catch ex As Exception
            MessageBox.Show(String.Format("LayOut_Banregio: {0}", ex.Message))
        Finally
            ' Restores the cursor on both success and failure.
            Me.Cursor = Cursors.Default
        End Try
    End Function
    Public Function LayOut_BanregioExcel(ByVal DatosDetalleNomina As DataTable, _
ByVal archivo As String, _
ByVal Banco As String, _
ByVal Sucursal As String, _
ByVal Contrato As String, _
ByVal Emisora As String, _
ByVal Consecutivo As String, _
ByVal FechaAplica As Date, _
ByVal CtaCargo As String, _
ByVal FormaPago As String, ByVal Producto As String) As Integer
        Try

            SetTableStyleBanRegioExcel_()
            dgDatos.DataSource = DatosDetalleNomina
            ' SetTableStyleBanRegioExcel_ must have filled the table style first, since the
            ' exporter's column list and its per-position handling of columns 0 and 2 follow that
            ' style.
            ExportaDataGridToExcelBanregio(dgDatos, archivo.Trim)
            MessageBox.Show("Interface creada satisfactoriamente en : " & archivo, "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show("LayOut_BanregioExcel : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Tablas de estilos"

    Private Sub ckbEmpleados_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbEmpleados.SelectedIndexChanged

    End Sub

    Private Sub cmbFrecuenciasPago_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFrecuenciasPago.SelectedIndexChanged
        ' Nothing changes while lcontinua is False.
        If lcontinua Then
            ' Index 0 shows the payroll-type combo and refreshes the period label through
            ' MuestraPeriodo. Any other index shows the category combo and clears the period
            ' label.
            If Me.cmbFrecuenciasPago.SelectedIndex = 0 Then
                Me.cmbTipoNomina.Visible = True
                Me.cmbCategorias.Visible = False
                Me.cmbTipoNomina.SelectedIndex = 0
                MuestraPeriodo()
            Else
                Me.cmbTipoNomina.Visible = False
                Me.cmbCategorias.Visible = True
                Me.cmbCategorias.SelectedIndex = 0
                Me.lblPeriodo.Text = ""
            End If
        End If
    End Sub

    Private Sub cmbProducto_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbProducto.SelectedIndexChanged
        ' Only index 2 switches the caption to "Finiquitos  Del" and enables the status combo and
        ' the date range. Every other index shows "Altas       Del" and disables them.
        Me.Label18.Text = IIf(Me.cmbProducto.SelectedIndex = 2, "Finiquitos  Del", "Altas       Del")
        Me.Label26.Enabled = IIf(Me.cmbProducto.SelectedIndex = 2, True, False)
        Me.cmbEstadoFin.Enabled = IIf(Me.cmbProducto.SelectedIndex = 2, True, False)
        Me.Label18.Enabled = IIf(Me.cmbProducto.SelectedIndex = 2, True, False)
        Me.Label19.Enabled = IIf(Me.cmbProducto.SelectedIndex = 2, True, False)
        Me.dtpDel.Enabled = IIf(Me.cmbProducto.SelectedIndex = 2, True, False)
        Me.dtpAl.Enabled = IIf(Me.cmbProducto.SelectedIndex = 2, True, False)
    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid, ByVal archivo As String)

        Dim nfil As Integer
        Dim row As DataRow
        Dim dc As DataColumn
        Dim excel As Object
        Dim ncol, i As Integer
        Dim ts As DataGridTableStyle
        Dim gts As DataGridColumnStyle
        ' The column arrays hold indices 0 to 99, so the table style can describe at most 100
        ' columns.
        Dim HeaderColumn(99), MappingColumn(99) As String
        Dim num As Integer
        Dim strArchivo As Long

        Try
            ' A grid with no bound data shows a warning and returns without starting Excel.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' strArchivo is the file format passed to SaveAs below.
            strArchivo = -4143

            nfil = 1
            i = 0
            num = 0

            ' The header row uses the style's HeaderText, and each cell reads the DataRow by
            ' MappingName. Columns that are not in the style are never exported, even if they
            ' exist in the table.
            If Not Datos.TableStyles(0) Is Nothing Then
                ts = Datos.TableStyles(0)
                For Each gts In ts.GridColumnStyles
                    HeaderColumn(num) = gts.HeaderText
                    MappingColumn(num) = gts.MappingName
                    num = num + 1
                Next
            End If


            ' Excel is created late-bound, so the calls below are resolved at run time and need
            ' Excel installed.
            excel = CreateObject("Excel.Application")

            With excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                For i = 0 To (num - 1)
                    ' Row 1 holds the headers and data starts at row 2, so nfil stays one ahead of
                    ' the data row index.
                    .Cells(nfil, i + 1).Value = HeaderColumn(i)
                Next

                nfil = nfil + 1
                For Each row In CType(Datos.DataSource, DataTable).Rows
                    i = 1
                    ncol = 0
                    For i = 0 To (num - 1)
                        ' The leading apostrophe makes Excel store each value as text, which keeps
                        ' leading zeros in account numbers. The value is joined to the apostrophe
                        ' as a string.
                        .Cells(nfil, i + 1).Value = "'" & row(MappingColumn(i))
                    Next
                    nfil += 1
                Next
                excel.Visible = True
                ' The workbook becomes visible before SaveAs, then it is closed and Excel quits.
                excel.ActiveWorkbook.SaveAs(fileName:=archivo, FileFormat:=strArchivo, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
                excel.ActiveWorkbook.Close(True)
                excel.Quit()
            End With
            MessageBox.Show("El archivo " & archivo & " se genero satisfactoriamente")
            ' Releasing the COM reference lets the Excel process end once Quit has run.
            Marshal.ReleaseComObject(excel)
            excel = Nothing

        Catch ex As Exception
            ' Alerts are turned off so Quit does not stop on a save prompt for the unsaved
            ' workbook.
            If Not excel Is Nothing Then
                excel.DisplayAlerts = False
                excel.Quit()
                Marshal.ReleaseComObject(excel)
            End If
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            ' Rethrows so the calling layout function also handles the failure.
            Throw
        End Try

    End Sub
    Public Sub ExportaDataGridToExcelBanregio(ByVal Datos As DataGrid, ByVal archivo As String)

        Dim nfil As Integer
        Dim row As DataRow
        Dim dc As DataColumn
        Dim excel As Object
        Dim ncol, i As Integer
        Dim ts As DataGridTableStyle
        Dim gts As DataGridColumnStyle
        Dim HeaderColumn(99), MappingColumn(99) As String
        Dim num As Integer
        Dim strArchivo As Long
        Dim valor As String

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            strArchivo = -4143

            nfil = 1
            i = 0
            num = 0

            If Not Datos.TableStyles(0) Is Nothing Then
                ts = Datos.TableStyles(0)
                For Each gts In ts.GridColumnStyles
                    HeaderColumn(num) = gts.HeaderText
                    MappingColumn(num) = gts.MappingName
                    num = num + 1
                Next
            End If


            excel = CreateObject("Excel.Application")

            With excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                For i = 0 To (num - 1)
                    .Cells(nfil, i + 1).Value = HeaderColumn(i)
                Next
                nfil = nfil + 1

                For Each row In CType(Datos.DataSource, DataTable).Rows
                    i = 1
                    ncol = 0
                    For i = 0 To (num - 1)
                        ' Only column 0 is converted to a trimmed string, and columns 0 and 2 get
                        ' the text apostrophe. Every other column is written raw so Excel can keep
                        ' it numeric; the order of the table style decides which data lands at
                        ' positions 0 and 2.
                        If i = 0 Then
                            valor = row(MappingColumn(i)).ToString()
                            .Cells(nfil, i + 1).Value = "'" & valor.Trim
                        ElseIf i = 2 Then
                            .Cells(nfil, i + 1).Value = "'" & row(MappingColumn(i))
                        Else
                            .Cells(nfil, i + 1).Value = row(MappingColumn(i))
                        End If
                    Next
                    nfil += 1
                Next
                excel.Visible = True
                ' The workbook is saved to the path typed in txtPath.
                excel.ActiveWorkbook.SaveAs(fileName:=txtPath.Text.Trim, FileFormat:=strArchivo, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
                excel.ActiveWorkbook.Close(True)
                excel.Quit()
            End With

            Marshal.ReleaseComObject(excel)
            excel = Nothing
        Catch ex As Exception
            If Not excel Is Nothing Then
                excel.DisplayAlerts = False
                excel.Quit()
                Marshal.ReleaseComObject(excel)
            End If
            MessageBox.Show("ExportaDataGridToExcelBanregio : " & ex.Message)
            Throw
        End Try

    End Sub
    Private Sub SetTableStyle_()
        Dim ts As DataGridTableStyle
        Dim tc As DataGridTextBoxColumn
        Dim lcStl As DataGridBoolColumn
        Try
            ts = Me.tsDatos
            ts.GridColumnStyles.Clear()
            tc = New DataGridTextBoxColumn
            tc.MappingName = "cuenta"
            tc.HeaderText = "cuenta"
            tc.Alignment = HorizontalAlignment.Left
            ' Width 0 hides cuenta in the grid, but it is still exported, because the exporter
            ' walks every column style whatever its width.
            tc.Width = 0
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)
            tc = New DataGridTextBoxColumn
            ' Total is the second style, so it becomes the second column of the exported sheet.
            tc.MappingName = "total"
            tc.HeaderText = "total"
            tc.Alignment = HorizontalAlignment.Center
            tc.Width = 70
            tc.NullText = ""
            ts.GridColumnStyles.Add(tc)
            ts.ReadOnly = True
            ts.RowHeadersVisible = False
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
#End Region


End Class
End Namespace
