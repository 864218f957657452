' Copies tabular data into a new, visible Excel workbook through late-bound COM automation. Both
' overloads first settle an ordered list of column keys. They then write a header row in row 1 and
' one worksheet row per DataRow from row 2, reading each cell by key. Any exception is caught and
' shown in a message box instead of reaching the caller.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Web.HttpContext
Module MOD_FUNCIONES


    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim App_Excel As Object
        Dim Col As Integer = 0
        Dim i As Integer
        Dim j As Integer
        Dim Colum As DataGridColumnStyle

        ' Sized for at most 100 grid column styles; Titulos and Campos are filled in step, so
        ' index k gives a column's header and its source field.
        Dim Titulos() As String = New String(99) {}

        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            i = 1
            Dim k As Integer = 0
            Dim Campos(99) As String
            Col = 0
            ' Without a table style no columns are collected, Col stays 0, and the workbook gets
            ' neither headers nor cell values.
            If Datos.TableStyles.Count > 0 AndAlso Datos.TableStyles.Item(0) IsNot Nothing Then
                With Datos.TableStyles.Item(0)


                    For Each Colum In .GridColumnStyles
                        Titulos(Col) = Colum.HeaderText
                        Campos(Col) = Colum.MappingName
                        Col += 1
                    Next
                End With
            End If

            App_Excel = CreateObject("Excel.Application")
            With App_Excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                App_Excel.Visible = True
                ' Excel cells are 1-based, hence k + 1: with three columns the headers go to A1:C1
                ' and the first data row to row 2.
                For k = 0 To Col - 1
                    .Cells(i, k + 1).Value = Titulos(k)
                Next k
                i += 1
                ' DataSource must be a DataTable; any other source fails this cast and lands in
                ' the Catch.
                For Each Datarow As DataRow In CType((Datos.DataSource), DataTable).Rows
                    k = 1
                    j = 0
                    For k = 0 To Col - 1
                        .Cells(i, k + 1).Value = Datarow(Campos(k))
                    Next k
                    i += 1
                Next
            End With
            ' Only the .NET reference is released; Excel stays open and visible so the user can
            ' keep or close the workbook.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(App_Excel)
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Column names serve as headers; Campos picks and orders the exported columns, or all table
    ''' columns are used when it is Nothing or empty.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Tabla As DataTable, ByVal Campos() As String)

        Dim App_Excel As Object
        Dim Col As DataColumn
        Dim Num_Cols As Integer = 0
        Dim i As Integer
        Dim j As Integer
        Dim Colum As DataGridColumnStyle

        Dim Titulos() As String = New String(20) {}

        Try

            If Tabla Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            i = 1
            Dim k As Integer = 0
            Num_Cols = 0
            If Campos Is Nothing = False Then
                If Campos.Length > 0 Then
                    Num_Cols = Campos.Length
                Else
                    ' An empty array takes the same path as Nothing, jumping into the branch that
                    ' collects every column name.
                    GoTo SAC_COLUMNAS : 'Se presentó un error al asignar Campos 
                End If
            Else
SAC_COLUMNAS:
                ' ReDim leaves one spare slot past the last column; Num_Cols, not the array
                ' length, bounds the loops below.
                ReDim Campos(Tabla.Columns.Count)
                For Each Col In Tabla.Columns
                    Campos(Num_Cols) = Col.ColumnName
                    Num_Cols += 1
                Next

            End If

            App_Excel = CreateObject("Excel.Application")
            With App_Excel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                App_Excel.Visible = True
                For k = 0 To Num_Cols - 1
                    .Cells(i, k + 1).Value = Campos(k)
                Next k

                i += 1
                For Each Datarow As DataRow In Tabla.Rows
                    k = 1
                    j = 0
                    For k = 0 To Num_Cols - 1
                        .Cells(i, k + 1).Value = Datarow(Campos(k))
                    Next k
                    i += 1
                Next
            End With
            System.Runtime.InteropServices.Marshal.ReleaseComObject(App_Excel)

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        End Try
    End Sub

End Module
