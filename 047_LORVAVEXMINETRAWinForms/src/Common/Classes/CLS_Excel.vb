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
            ' The name carries the current time to the second, in the pattern
            ' Export_yyyyMMdd_HHmmss.xlsx.
            Dim Archivo As String = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("Export_{0:yyyyMMdd_HHmmss}.xlsx", Now))
            Using Libro As New XLWorkbook()
                Dim Hoja As IXLWorksheet = Libro.Worksheets.Add("Datos")
                ' Columns are taken in the order the user sees them: only visible ones, sorted by
                ' DisplayIndex, so a column dragged to the front is written first even if it sits
                ' later in Grid.Columns.
                Dim Columnas As List(Of DataGridViewColumn) = Grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
                For i As Integer = 0 To Columnas.Count - 1
                    ' Row 1 holds the headers; an empty HeaderText falls back to the column's
                    ' Name.
                    Hoja.Cell(1, i + 1).Value = If(String.IsNullOrEmpty(Columnas(i).HeaderText), Columnas(i).Name, Columnas(i).HeaderText)
                Next
                ' Starts on the header row and is incremented before each write, so the first data
                ' row lands in row 2.
                Dim Renglon As Integer = 1
                For Each Fila As DataGridViewRow In Grid.Rows
                    ' The grid's placeholder row for adding is skipped so it does not produce an
                    ' empty line.
                    If Fila.IsNewRow Then Continue For
                    Renglon += 1
                    For i As Integer = 0 To Columnas.Count - 1
                        ' The value is read by the column's position in Grid.Columns (Index),
                        ' while the Excel column follows the display order i.
                        Dim Valor As Object = Fila.Cells(Columnas(i).Index).Value
                        ' Null and DBNull values leave the Excel cell empty.
                        If Valor Is Nothing OrElse IsDBNull(Valor) Then Continue For
                        Hoja.Cell(Renglon, i + 1).Value = XLCellValue.FromObject(Valor)
                    Next
                Next
                Hoja.Row(1).Style.Font.Bold = True
                Libro.SaveAs(Archivo)
            End Using
            Return Archivo
        End Function

        ''' <summary>
        ''' Exporta una rejilla maestro-detalle: cada renglón de la vista de encabezados y, debajo y
        ''' una columna a la derecha, sus renglones de detalle (la relación del origen de datos que
        ''' muestra la vista de detalle). Abre el .xlsx con el programa asociado.
        ''' </summary>
        Public Shared Sub ExportAndOpenExcelFile(ByVal Grid As DevExpress.XtraGrid.GridControl,
                                                 ByVal Header As DevExpress.XtraGrid.Views.Grid.GridView,
                                                 ByVal Detail As DevExpress.XtraGrid.Views.Grid.GridView)
            Try
                Dim Archivo As String = IO.Path.Combine(IO.Path.GetTempPath(), String.Format("Export_{0:yyyyMMdd_HHmmss}.xlsx", Now))
                Dim ColumnasEnc As List(Of DevExpress.XtraGrid.Columns.GridColumn) = ColumnasVisibles(Header)
                ' Finds the relation that the detail view shows from the level-tree node whose
                ' template is Detail; the result is Nothing when no node uses that view.
                Dim Relacion As String = Grid.LevelTree.Nodes.Cast(Of DevExpress.XtraGrid.GridLevelNode)().Where(Function(n) n.LevelTemplate Is Detail).Select(Function(n) n.RelationName).FirstOrDefault()
                Using Libro As New XLWorkbook()
                    Dim Hoja As IXLWorksheet = Libro.Worksheets.Add("Datos")
                    Dim Renglon As Integer = 1
                    For j As Integer = 0 To ColumnasEnc.Count - 1
                        Hoja.Cell(Renglon, j + 1).Value = ColumnasEnc(j).ToString()
                    Next
                    Hoja.Row(Renglon).Style.Font.Bold = True
                    ' Walks the header view's row handles from 0 to RowCount - 1 rather than
                    ' reading its data source directly.
                    For i As Integer = 0 To Header.RowCount - 1
                        Renglon += 1
                        For j As Integer = 0 To ColumnasEnc.Count - 1
                            Hoja.Cell(Renglon, j + 1).Value = Valor(Header.GetRowCellValue(i, ColumnasEnc(j)))
                        Next
                        Dim Fila As DataRow = Header.GetDataRow(i)
                        ' Header rows that are not backed by a DataRow get no detail block.
                        If Fila Is Nothing Then Continue For
                        ' Uses the named relation when the row's table has it; otherwise it falls
                        ' back to the table's first child relation, or to Nothing when the table
                        ' has no child relations.
                        Dim Rel As DataRelation = If(String.IsNullOrEmpty(Relacion) OrElse Not Fila.Table.ChildRelations.Contains(Relacion),
                                                     Fila.Table.ChildRelations.Cast(Of DataRelation)().FirstOrDefault(), Fila.Table.ChildRelations(Relacion))
                        If Rel Is Nothing Then Continue For
                        Dim Hijos As DataRow() = Fila.GetChildRows(Rel)
                        ' Header rows without children get no caption row, so the next header row
                        ' follows directly.
                        If Hijos.Length = 0 Then Continue For
                        ' Columnas del detalle: las visibles de su vista, o todas las de la tabla hija.
                        Dim Campos As List(Of KeyValuePair(Of String, String)) = ColumnasVisibles(Detail).Where(Function(c) Rel.ChildTable.Columns.Contains(c.FieldName)).
                            Select(Function(c) New KeyValuePair(Of String, String)(c.FieldName, c.ToString())).ToList()
                        ' If none of the detail view's visible columns exist in the child table,
                        ' every column of the child table is written, with its column name as the
                        ' caption.
                        If Campos.Count = 0 Then Campos = Rel.ChildTable.Columns.Cast(Of DataColumn)().Select(Function(c) New KeyValuePair(Of String, String)(c.ColumnName, c.ColumnName)).ToList()
                        ' The detail block is an italic caption row followed by one row per child,
                        ' all starting in column B (j + 2) so they sit indented under their header
                        ' row. Example: a header in row 2 with three children puts the captions in
                        ' row 3, the children in rows 4 to 6, and the next header in row 7.
                        Renglon += 1
                        For j As Integer = 0 To Campos.Count - 1
                            Hoja.Cell(Renglon, j + 2).Value = Campos(j).Value
                            Hoja.Cell(Renglon, j + 2).Style.Font.Italic = True
                        Next
                        For Each Hijo As DataRow In Hijos
                            Renglon += 1
                            For j As Integer = 0 To Campos.Count - 1
                                Hoja.Cell(Renglon, j + 2).Value = Valor(Hijo(Campos(j).Key))
                            Next
                        Next
                    Next
                    Libro.SaveAs(Archivo)
                End Using
                Process.Start(New ProcessStartInfo(Archivo) With {.UseShellExecute = True})
            Catch ex As Exception
                MessageBox.Show("ExportAndOpenExcelFile: " & ex.Message, "Excel", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        Private Shared Function ColumnasVisibles(ByVal Vista As DevExpress.XtraGrid.Views.Grid.GridView) As List(Of DevExpress.XtraGrid.Columns.GridColumn)
            ' A missing view yields no columns, which in the detail case triggers the all-columns
            ' fallback.
            If Vista Is Nothing Then Return New List(Of DevExpress.XtraGrid.Columns.GridColumn)
            Return Vista.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Where(Function(c) c.Visible).
                OrderBy(Function(c) If(c.VisibleIndex < 0, Integer.MaxValue, c.VisibleIndex)).ToList()
        End Function

        Private Shared Function Valor(ByVal Dato As Object) As XLCellValue
            ' Null and DBNull become a blank cell; any other value goes through ClosedXML's
            ' FromObject conversion.
            If Dato Is Nothing OrElse IsDBNull(Dato) Then Return Blank.Value
            Return XLCellValue.FromObject(Dato)
        End Function

        ''' <summary>Pregunta dónde guardar un .xlsx; "" si el usuario cancela.</summary>
        Public Shared Function AskForExcelFileNameToSave2() As String
            ' Suggests a time-stamped file name, and AddExtension appends .xlsx when the user
            ' types a name without it.
            Using Dialogo As New SaveFileDialog With {.Filter = "Libro de Excel (*.xlsx)|*.xlsx", .DefaultExt = "xlsx", .AddExtension = True,
                                                      .FileName = String.Format("Reporte_{0:yyyyMMdd_HHmmss}.xlsx", Now)}
                If Dialogo.ShowDialog() = DialogResult.OK Then Return Dialogo.FileName
            End Using
            ' Reached on cancel or on any other dialog result, so the caller must check for the
            ' empty string.
            Return ""
        End Function

        ''' <summary>Las hojas del libro, una tabla por hoja (primer renglón = encabezados).</summary>
        Public Shared Function GetExcelData(ByVal Path As String) As DataSet
            ' The reading is done entirely by the PROCNASA CLS_Excel; this method and the next
            ' only forward the path.
            Return LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetExcelData(Path)
        End Function

        Public Shared Function GetDataOfExcel(ByVal Path As String) As DataSet
            Return LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.GetDataOfExcel(Path)
        End Function

    End Class

End Namespace
