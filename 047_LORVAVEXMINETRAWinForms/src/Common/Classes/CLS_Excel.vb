Imports ClosedXML.Excel

Namespace Common.Classes

    ''' <summary>Exportar una rejilla a Excel y leer libros de Excel.</summary>
    Public Class CLS_Excel

        ''' <summary>
        ''' Escribe lo que muestra la rejilla (columnas visibles, con sus encabezados) en un .xlsx
        ''' temporal y lo abre con el programa asociado.
        ''' </summary>
        Public Shared Sub ExportAndOpenExcelFile(ByVal Grid As DataGridView)
            Try
                Dim Archivo As String = ExportToExcelFile(Grid)
                Process.Start(New ProcessStartInfo(Archivo) With {.UseShellExecute = True})
            Catch ex As Exception
                MessageBox.Show("ExportAndOpenExcelFile: " & ex.Message, "Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>Escribe la rejilla en un .xlsx temporal y regresa su ruta.</summary>
        Public Shared Function ExportToExcelFile(ByVal Grid As DataGridView) As String
            Dim Archivo As String = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("Export_{0:yyyyMMdd_HHmmss}.xlsx", Now))
            Using Libro As New XLWorkbook()
                Dim Hoja As IXLWorksheet = Libro.Worksheets.Add("Datos")
                Dim Columnas As List(Of DataGridViewColumn) = Grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
                For i As Integer = 0 To Columnas.Count - 1
                    Hoja.Cell(1, i + 1).Value = If(String.IsNullOrEmpty(Columnas(i).HeaderText), Columnas(i).Name, Columnas(i).HeaderText)
                Next
                Dim Renglon As Integer = 1
                For Each Fila As DataGridViewRow In Grid.Rows
                    If Fila.IsNewRow Then Continue For
                    Renglon += 1
                    For i As Integer = 0 To Columnas.Count - 1
                        Dim Valor As Object = Fila.Cells(Columnas(i).Index).Value
                        If Valor Is Nothing OrElse IsDBNull(Valor) Then Continue For
                        Hoja.Cell(Renglon, i + 1).Value = XLCellValue.FromObject(Valor)
                    Next
                Next
                Hoja.Row(1).Style.Font.Bold = True
                Libro.SaveAs(Archivo)
            End Using
            Return Archivo
        End Function

        ''' <summary>Las hojas del libro, una tabla por hoja (primer renglón = encabezados).</summary>
        Public Shared Function GetExcelData(ByVal Path As String) As DataSet
            Return LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(Path)
        End Function

        Public Shared Function GetDataOfExcel(ByVal Path As String) As DataSet
            Return LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetDataOfExcel(Path)
        End Function

    End Class

End Namespace
