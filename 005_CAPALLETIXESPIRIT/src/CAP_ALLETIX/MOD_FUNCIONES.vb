' Exports tabular data to a new, visible Excel workbook through late-bound COM automation. Row 1
' holds the headers, and each DataRow fills one row from row 2 down. One overload reads its
' columns from the grid's first table style: header text for titles and mapping names for values.
' The other overload takes a DataTable and an optional field list, and defaults to every column.
' Excel is left open for the user, and only the .NET reference to it is released.
Imports System.Runtime.InteropServices
Namespace CAP_ALLETIX
Public Module MOD_FUNCIONES
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim Columna As DataColumn
        Dim Col As Integer
        Dim colGrid As DataGridColumnStyle
        ' Both arrays hold at most 100 columns, indexes 0 to 99. A style with more columns raises
        ' an index error, which the Catch reports.
        Dim Titulo(99) As String
        Dim Fila As Integer, Carceles As Integer
        Dim MappingName(99) As String
        Dim Row As DataRow
        Dim tabla As DataGridTableStyle
        Dim Reg As Integer
        Dim oXL As Object
        Dim oHoja As Object

        Try
            ' Only a null DataSource is rejected here. The DataSource must be a DataTable for the
            ' cast in the row loop, or that cast fails and the error is reported.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Fila = 1 : Col = 0 : Carceles = 0
            ' Without a table style, Carceles stays 0. Excel still opens, but no cell is written.
            If Datos.TableStyles.Count > 0 Then
                tabla = Datos.TableStyles(0)
                For Each colGrid In tabla.GridColumnStyles
                    Titulo(Carceles) = colGrid.HeaderText
                    MappingName(Carceles) = colGrid.MappingName
                    Carceles += 1
                Next
            End If
            'crea el objeto Excel:
            oXL = CreateObject("Excel.Application")
            ' CreateObject needs Excel to be installed. Every member below is resolved at run time
            ' through late binding.
            With oXL
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                .Visible = True
            End With
            'Encabezados
            Col = 0
            For Col = 0 To Carceles - 1
                ' Excel cells are 1-based, so column index 0 goes to column 1.
                oXL.Cells(Fila, Col + 1).Value = Titulo(Col)
            Next
            'Detalle
            Fila = Fila + 1
            For Each Row In CType(Datos.DataSource, DataTable).Rows
                Col = 1 : Reg = 0
                For Col = 0 To Carceles - 1
                    ' Values are looked up by each style's mapping name. A name that is not a
                    ' column of the table throws an error.
                    oXL.Cells(Fila, Col + 1).Value = Row.Item(MappingName(Col))
                Next
                Fila = Fila + 1
            Next
            'Presentacion
            oHoja = Nothing
            ' Releasing the COM reference does not close Excel. The workbook stays visible for the
            ' user.
            Marshal.ReleaseComObject(oXL)
        Catch ex As Exception
            ' oXL is still Nothing when CreateObject failed, so there is nothing to release.
            If oXL IsNot Nothing Then Marshal.ReleaseComObject(oXL)
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        End Try
    End Sub
    Public Sub ExportaDataGridToExcel(ByVal Tabla As DataTable, ByVal Campos() As String)
        Dim Columna As DataColumn
        Dim Col As Integer
        Dim colGrid As DataGridColumnStyle
        Dim Titulo(20) As String
        Dim Fila As Integer, Columnas As Integer
        Dim MappingName(20) As String
        Dim Row As DataRow
        Dim estiloTabla As DataGridTableStyle
        Dim Reg As Integer
        Dim oXL As Object
        Dim oHoja As Object

        Try
            If Tabla Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Fila = 1 : Col = 0 : Columnas = 0
            ' A given field list serves both as the header text and as the column names to read.
            If Campos IsNot Nothing AndAlso Campos.Length > 0 Then
                Columnas = Campos.Length
            Else
                ' ReDim gives Count+1 slots because VB takes the upper bound. For example, 3
                ' columns make Campos(0..3). Columnas counts only the 3 real names, so the empty
                ' last slot is never read.
                ReDim Campos(Tabla.Columns.Count)
                For Each Columna In Tabla.Columns
                    Campos(Columnas) = Columna.ColumnName
                    Columnas += 1
                Next
            End If
            'crea el objeto Excel:
            oXL = CreateObject("Excel.Application")
            With oXL
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                .Visible = True
            End With
            'Encabezados
            Col = 0
            For Col = 0 To Columnas - 1
                oXL.Cells(Fila, Col + 1).Value = Campos(Col)
            Next
            'Detalle
            Fila = Fila + 1
            For Each Row In CType(Tabla, DataTable).Rows
                Col = 1 : Reg = 0
                For Col = 0 To Columnas - 1
                    oXL.Cells(Fila, Col + 1).Value = Row.Item(Campos(Col))
                Next
                Fila = Fila + 1
            Next
            'Presentacion
            oHoja = Nothing
            Marshal.ReleaseComObject(oXL)
        Catch ex As Exception
            If oXL IsNot Nothing Then Marshal.ReleaseComObject(oXL)
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        End Try
    End Sub
End Module
End Namespace
