' Three routines export tabular data to Excel through late-bound COM automation, each starting its
' own Excel instance with CreateObject and releasing the reference when done. Two of them read the
' row source as a DataTable behind a DataGrid and pick columns through the grid's first table
' style, using each column style's MappingName as the row field name. The other takes a DataTable
' and an optional field list, writes a header row and saves a .xls file. One grid routine saves to
' a given path without headers; the other writes headers and leaves the unsaved workbook open and
' visible.
Imports System.IO
Imports System.Threading
Imports System.Globalization

Namespace ZALBENO.CONTABILIDAD
Partial Public Class CLS_CONTABILIDADb

#Region " XLS "

    ''' <summary>
    ''' The grid's DataSource must be a DataTable, because it is cast with CType. No header row is
    ''' written, so data starts at worksheet row 1. The workbook is saved to the given path and
    ''' Excel is then closed.
    ''' </summary>
    Public Sub ExportaDatosToExcel(ByVal Datos As DataGrid, ByVal NomArchivoXLS As String)
        Dim cont As Integer, Filas As DataRow, Columnas As DataColumn, ObjXls As Object
        Dim x As Integer, y As Integer, z As Integer, MSTStyle As DataGridTableStyle, MSCStyle As DataGridColumnStyle
        ' Indices 0 to 99 hold up to 100 column styles. Here only ArrMapping is read back;
        ' ArrCaption is filled but not written out.
        Dim ArrCaption(99) As String, ArrMapping(99) As String, wcont As Integer, wtot As Long
        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' This value is passed unchanged as the FileFormat argument of SaveAs.
            wtot = -4143
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' cont is the 1-based worksheet row. wcont counts the column styles collected below.
            cont = 1 : x = 0 : z = 0 : wcont = 0
            ' Mappings are taken in the grid's column-style order, which fixes which source
            ' position each written column comes from.
            If Not Datos.TableStyles(0) Is Nothing Then
                MSTStyle = Datos.TableStyles(0)
                For Each MSCStyle In MSTStyle.GridColumnStyles
                    ArrCaption(wcont) = MSCStyle.HeaderText
                    ArrMapping(wcont) = MSCStyle.MappingName
                    wcont = wcont + 1
                Next
            End If

            ObjXls = CreateObject("Excel.Application")
            With ObjXls
                .SheetsInNewWorkbook = 1
                'Abre Libro de Excell
                .Workbooks.Add()
                'Escribimos en la Primera Hoja
                .Worksheets(1).Select()
                'Ancho de las columnas
                .Worksheets(1).Columns(1).ColumnWidth = 10
                .Worksheets(1).Columns(2).ColumnWidth = 10
                .Worksheets(1).Columns(3).ColumnWidth = 10
                .Worksheets(1).Columns(4).ColumnWidth = 15
                ' This suppresses Excel prompts, such as the overwrite confirmation during SaveAs,
                ' so the unattended save does not block.
                .DisplayAlerts = False

                For Each Filas In CType(Datos.DataSource, DataTable).Rows
                    x = 1 : z = 0 : y = 0
                    ' Style positions 2, 3 and 4 are skipped, and z numbers only the written
                    ' columns. With 7 styles (0 to 6), positions 0, 1, 5 and 6 go to columns 1 to
                    ' 4, so position 5 lands in column 3 and gets the number format.
                    For x = 0 To (wcont - 1)
                        If x <> 2 And x <> 3 And x <> 4 Then
                            z = z + 1
                            .Cells(cont, z).Value = Filas.Item(ArrMapping(x))
                            If z = 3 Then
                                ' The format shows thousands separators and two decimals, and puts
                                ' negatives in parentheses.
                                .Cells(cont, z).NumberFormat = "#,##0.00_);(#,##0.00)"
                            End If
                        End If
                    Next
                    cont = cont + 1
                Next

                'Guarda el archivo
                .ActiveWorkbook.SaveAs(Filename:=NomArchivoXLS, FileFormat:=wtot, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
                ' The workbook is closed after SaveAs, and Quit then ends the Excel instance
                ' created above.
                .ActiveWorkbook.Close(True)
                .Quit()

            End With
            MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")

        Catch ex As Exception
            MessageBox.Show("ExportaDatosToExcel : " & ex.Message)
            ' Quitting on failure keeps a hidden Excel process from staying alive. Errors from
            ' Quit itself are ignored so the Finally release still runs.
            If ObjXls IsNot Nothing Then
                Try
                    ObjXls.DisplayAlerts = False
                    ObjXls.Quit()
                Catch
                End Try
            End If
        Finally
            If ObjXls IsNot Nothing Then
                ' The COM reference is released whether the export succeeded or failed.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ObjXls)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' If Campos is Nothing or empty, every column name of Tabla is exported in table order.
    ''' Otherwise only the listed fields are exported, in the given order, and each must exist in
    ''' the table.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Tabla As DataTable, ByVal Campos() As String, ByVal NomArchivoXLS As String)
        Dim cont As Integer, Filas As DataRow, Columnas As DataColumn, ObjXls As Object
        Try
            Dim x As Integer, z As Integer, MSTStyle As DataGridTableStyle, MSCStyle As DataGridColumnStyle
            Dim ArrCaption(20) As String, ArrMapping(20) As String, wtot As Long, ncampos As Integer

            ' ".xls" is always appended, so callers pass the name without an extension.
            NomArchivoXLS = NomArchivoXLS & ".xls"

            ' An existing file is deleted before Excel starts. If the delete fails, for example
            ' because the file is open, the method warns and exits without exporting.
            If File.Exists(NomArchivoXLS.Trim) Then
                Try
                    File.Delete(NomArchivoXLS.Trim)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" & NomArchivoXLS.Trim & ") se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try
            End If

            If Tabla Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            wtot = -4143

            cont = 1 : x = 0 : ncampos = 0
            If Not Campos Is Nothing AndAlso Campos.Length > 0 Then
                ncampos = Campos.Length
            Else
                ' ReDim gives Count + 1 slots. With 3 columns the array is 0 to 3, but ncampos
                ' ends at 3, so the extra slot is never read.
                ReDim Campos(Tabla.Columns.Count())
                For Each Columnas In Tabla.Columns
                    Campos(ncampos) = Columnas.ColumnName
                    ncampos = ncampos + 1
                Next
            End If

            ObjXls = CreateObject("Excel.Application")
            With ObjXls
                .SheetsInNewWorkbook = 1
                'Abre Libro de Excell
                .Workbooks.Add()
                'Escribimos en la Primera Hoja
                .Worksheets(1).Select()
                ' Excel stays hidden, because the workbook is only saved and closed.
                .Visible = False
                'Ancho de las columnas
                .Worksheets(1).Columns(1).ColumnWidth = 14
                .Worksheets(1).Columns(2).ColumnWidth = 11
                .Worksheets(1).Columns(3).ColumnWidth = 11
                .Worksheets(1).Columns(4).ColumnWidth = 35
                .Worksheets(1).Columns(5).ColumnWidth = 5

                ' Row 1 holds the field names as headers. Data rows start at row 2.
                For x = 0 To (ncampos - 1)
                    .Cells(cont, (x + 1)).Value = Campos(x)
                Next

                cont = cont + 1
                For Each Filas In Tabla.Rows
                    x = 1 : z = 0
                    For x = 0 To (ncampos - 1)
                        If x = 0 Then
                            ' The leading apostrophe makes Excel store the first field as text, so
                            ' a value like "0012" keeps its leading zeros instead of becoming a
                            ' number.
                            .Cells(cont, (x + 1)).Value = "'" & Filas.Item(Campos(x))
                        Else
                            .Cells(cont, (x + 1)).Value = Filas.Item(Campos(x))
                        End If
                    Next
                    cont = cont + 1
                Next

                'Guarda el archivo
                .ActiveWorkbook.SaveAs(Filename:=NomArchivoXLS, FileFormat:=wtot, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
                .ActiveWorkbook.Close(True)
                .Quit()

            End With

            ' On success the reference is released here. The Catch block releases it on failure.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(ObjXls)
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            If ObjXls IsNot Nothing Then
                Try
                    ObjXls.DisplayAlerts = False
                    ObjXls.Quit()
                Catch
                End Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ObjXls)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is saved. The workbook is left open and visible for the user, with a caption header
    ''' row followed by one row per DataTable row.
    ''' </summary>
    Public Sub ExportaDataGridToExcelEstandar(ByVal Datos As DataGrid)
        Dim cont As Integer, Filas As DataRow, Dcolumnas As DataColumn, ObjXls As Object
        Dim x As Integer, y As Integer, MSTStyle As DataGridTableStyle, MSCStyle As DataGridColumnStyle
        Dim ArrCaption(99) As String, ArrMapping(99) As String, wcont As Integer
        ' The caller's culture is captured before it is changed below, so it can be restored
        ' later.
        Dim CulturaAnt As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            cont = 1 : x = 0 : wcont = 0
            If Not Datos.TableStyles(0) Is Nothing Then
                MSTStyle = Datos.TableStyles(0)
                For Each MSCStyle In MSTStyle.GridColumnStyles
                    ArrCaption(wcont) = MSCStyle.HeaderText
                    ArrMapping(wcont) = MSCStyle.MappingName
                    wcont = wcont + 1
                Next
            End If

            ''Muestra Excell
            ObjXls = CreateObject("Excel.Application")
            ' The previous culture is restored in the Finally block.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            ' All cell values are written while the thread culture is en-US.
            With ObjXls
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' Headers come from HeaderText and values from MappingName at the same index, so
                ' each header sits above its own data column.
                For x = 0 To (wcont - 1)
                    .Cells(cont, (x + 1)).Value = ArrCaption(x)
                Next
                cont = cont + 1
                'Inicio de tabla
                'Recuperamos los datos del dataset
                For Each Filas In CType(Datos.DataSource, DataTable).Rows
                    x = 1 : y = 0
                    For x = 0 To (wcont - 1)
                        .Cells(cont, (x + 1)).Value = Filas.Item(ArrMapping(x))
                    Next
                    cont = cont + 1
                Next
                ' Quit is never called here, so Excel stays running with the user's workbook. Only
                ' the .NET reference is released in Finally.
                .Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            Thread.CurrentThread.CurrentCulture = CulturaAnt
            If ObjXls IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ObjXls)
            End If
        End Try
    End Sub

#End Region

End Class
End Namespace
