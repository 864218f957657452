' Writes a DataTable into a new one-sheet Excel workbook through late-bound COM: a header row of
' names, then one worksheet row per DataRow. The names come from Campos when it has entries,
' otherwise from the table's own columns. The same list drives both the header and the per-row
' value lookups. Any exception ends the export with a message box.
Namespace ZALBENO.CONTABILIDAD
Partial Public Class CLS_CONTABILIDADb
#Region "Propiedades"

    Sub ExportaDataGridToExcelSAP(ByVal Tabla As DataTable, ByVal Campos As String())

        Dim i As Integer
        Dim Linea As DataRow
        Dim columna As DataColumn
        Dim oExcel As Object
        Dim k, j As Integer
        Dim EstiloTabla As DataGridTableStyle
        Dim EstiloColumna As DataGridColumnStyle
        Dim xCampos1(0 To 20) As String
        Dim xCampos2(0 To 20) As String
        Dim LongHoja As Long
        Dim Ingetrados As Integer

        Try
            'Validaciones
            'Si no existe el datatable q recibe los datos, salimos
            If Tabla Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            LongHoja = -4143
            i = 1
            k = 0
            Ingetrados = 0

            '-----------------------------
            'Exportacion a Excel
            '-----------------------------
            If Not Campos Is Nothing AndAlso Campos.Length > 0 Then
                ' Only the names in Campos are exported, in their order. Each must name a column
                ' of Tabla, or the row lookup throws and the catch reports it.
                Ingetrados = Campos.Length
            Else
                'Toma los nombres de las columnas del datatable
                ReDim Campos(Tabla.Columns.Count)
                For Each columna In Tabla.Columns
                    ' Ingetrados starts at zero, so it serves both as the next free index and as
                    ' the final column count.
                    Campos(Ingetrados) = columna.ColumnName
                    Ingetrados += 1
                Next
            End If

            Dim oSheet As Object
            oExcel = CreateObject("Excel.Application")
            ' oSheet holds the Application object, so its Cells calls write to the active
            ' worksheet.
            oSheet = oExcel
            With oSheet
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
            End With
            oExcel.Visible = False

            For k = 0 To Ingetrados - 1
                ' Excel cells are 1-based, so list index k goes to column k+1, and row 1 holds the
                ' headers.
                oSheet.Cells(i, k + 1).Value = Campos(k)
            Next

            i = i + 1
            For Each Linea In Tabla.Rows
                k = 1
                j = 0
                For k = 0 To Ingetrados - 1
                    ' Data starts at row 2, so the third DataRow lands in worksheet row 4.
                    oSheet.Cells(i, k + 1).Value = Linea(Campos(k))
                Next
                i = i + 1
            Next


            oExcel.Visible = True
            oExcel.ActiveWorkbook.Close(True)
            oExcel.Quit()

            oSheet = Nothing
            System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        End Try

    End Sub


#End Region

End Class
End Namespace
