Imports System.IO
Imports ClosedXML.Excel
Imports ExcelDataReader

Namespace BusinessLayer
    ''' <summary>Exportar a Excel lo que muestra una rejilla y leer libros .xls / .xlsx a un DataSet.</summary>
    Public Class CLS_Excel

        ''' <summary>
        ''' Escribe los datos de la rejilla (DataGrid, DataGridView o rejilla con DataSource) en un
        ''' libro .xlsx en la carpeta temporal y lo abre. Con vistas maestro/detalle (3 argumentos) cada
        ''' tabla del origen va en su hoja.
        ''' </summary>
        Public Shared Sub ExportAndOpenExcelFile(ByVal rejilla As Object, Optional ByVal vistaEncabezado As Object = Nothing, Optional ByVal vistaDetalle As Object = Nothing)
            Dim tablas As List(Of DataTable) = TablasDe_(rejilla, vistaDetalle IsNot Nothing)
            If tablas.Count = 0 Then Throw New Exception("No hay datos para exportar")
            Dim archivo As String = Path.Combine(Path.GetTempPath(), String.Format("Exporta_{0:yyyyMMdd_HHmmss}.xlsx", DateTime.Now))
            Using libro As New XLWorkbook
                Dim n As Integer = 0
                For Each dt As DataTable In tablas
                    n += 1
                    libro.Worksheets.Add(dt.Copy(), "Hoja" & n)
                Next
                libro.SaveAs(archivo)
            End Using
            Try
                Process.Start(archivo)
            Catch ex As Exception
                MessageBox.Show("Archivo generado: " & archivo)
            End Try
        End Sub

        Private Shared Function TablasDe_(ByVal rejilla As Object, ByVal todas As Boolean) As List(Of DataTable)
            Dim lista As New List(Of DataTable)
            If rejilla Is Nothing Then Return lista
            Dim origen As Object = Nothing
            Dim miembro As String = ""
            If TypeOf rejilla Is DataGrid Then
                origen = CType(rejilla, DataGrid).DataSource : miembro = CType(rejilla, DataGrid).DataMember
            ElseIf TypeOf rejilla Is DataGridView Then
                origen = CType(rejilla, DataGridView).DataSource : miembro = CType(rejilla, DataGridView).DataMember
            ElseIf TypeOf rejilla Is DataTable OrElse TypeOf rejilla Is DataSet OrElse TypeOf rejilla Is DataView Then
                origen = rejilla
            Else
                origen = CallByName(rejilla, "DataSource", CallType.Get)
            End If
            If TypeOf origen Is BindingSource Then
                miembro = CType(origen, BindingSource).DataMember
                origen = CType(origen, BindingSource).DataSource
            End If
            If TypeOf origen Is DataTable Then
                lista.Add(CType(origen, DataTable))
            ElseIf TypeOf origen Is DataView Then
                lista.Add(CType(origen, DataView).ToTable())
            ElseIf TypeOf origen Is DataSet Then
                Dim ds As DataSet = CType(origen, DataSet)
                If Not todas AndAlso miembro <> "" AndAlso ds.Tables.Contains(miembro) Then
                    lista.Add(ds.Tables(miembro))
                Else
                    For Each dt As DataTable In ds.Tables
                        lista.Add(dt)
                        If Not todas Then Exit For
                    Next
                End If
            End If
            Return lista
        End Function

        ''' <summary>Las hojas del libro (.xls o .xlsx) como tablas; el primer renglón da los nombres de columna (una celda
        ''' vacía da Column<índice>, el nombre con que IndexPDF lee la portada).</summary>
        Public Shared Function GetExcelData(ByVal cARCHIVO As String) As DataSet
            Return LeeHojas(cARCHIVO, "Column")
        End Function

        ''' <summary>Como GetExcelData, pero una celda vacía del encabezado da Column_<índice>, el nombre con que el visor SAT
        ''' de GarreVel lee su hoja.</summary>
        Public Shared Function GetDataOfExcel(ByVal cARCHIVO As String) As DataSet
            Return LeeHojas(cARCHIVO, "Column_")
        End Function

        ''' <summary>Las hojas como tablas; una celda vacía o repetida del encabezado se llama Prefijo y su índice.</summary>
        Private Shared Function LeeHojas(ByVal cARCHIVO As String, ByVal Prefijo As String) As DataSet
            Using fs As FileStream = File.Open(cARCHIVO, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using lector As IExcelDataReader = ExcelReaderFactory.CreateReader(fs)
                    Dim ds As New DataSet
                    Do
                        Dim dt As DataTable = ds.Tables.Add(lector.Name)
                        Dim encabezado As Boolean = True
                        While lector.Read()
                            If encabezado Then
                                For i As Integer = 0 To lector.FieldCount - 1
                                    Dim nombre As String = If(lector.GetValue(i) Is Nothing, "", lector.GetValue(i).ToString.Trim)
                                    If nombre = "" OrElse dt.Columns.Contains(nombre) Then nombre = Prefijo & i
                                    dt.Columns.Add(nombre, GetType(Object))
                                Next
                                encabezado = False
                            Else
                                Dim valores(dt.Columns.Count - 1) As Object
                                For i As Integer = 0 To Math.Min(lector.FieldCount, dt.Columns.Count) - 1
                                    valores(i) = If(lector.GetValue(i), DBNull.Value)
                                Next
                                dt.Rows.Add(valores)
                            End If
                        End While
                    Loop While lector.NextResult()
                    Return ds
                End Using
            End Using
        End Function

        Public Shared Function GetExcelDataXLSX(ByVal cARCHIVO As String) As DataSet
            Return GetExcelData(cARCHIVO)
        End Function

        ''' <summary>Pregunta dónde guardar un libro .xlsx; "" si se cancela.</summary>
        Public Shared Function AskForExcelFileNameToSave2() As String
            Using dlg As New SaveFileDialog With {.Filter = "Libro de Excel (*.xlsx)|*.xlsx", .DefaultExt = "xlsx", .AddExtension = True}
                If dlg.ShowDialog() = DialogResult.OK Then Return dlg.FileName
            End Using
            Return ""
        End Function

    End Class
End Namespace
