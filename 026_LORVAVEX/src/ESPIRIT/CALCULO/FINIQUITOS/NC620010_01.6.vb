' Exports the rows of a data grid to a new Excel workbook through late-bound COM automation,
' enables or disables the calculation buttons according to the chosen calculation state, loads the
' worker's balances into the balances grid, and runs an integrity-check stored procedure for a
' settlement id. The balances load stores its table in the form field dtSALDOS before binding it
' to dgSaldos. Each routine catches its own exceptions and reports them in a message box prefixed
' with the routine's name.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Namespace ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class NC620010_01
    Inherits System.Windows.Forms.Form

#Region "Declaraciones y Funciones de enlace con la vista"

#End Region

#Region "Grid de Saldos y Conceptos a integrar en la Reestructura"

    ''' <summary>
    ''' Column headers and mapping names come from the grid's first table style, so the sheet gets
    ''' one column per column style in its order, up to the 100 slots of the arrays. Row 1 holds the
    ''' headers, but column A is always titled "Clave Trabajador". Each later row holds one
    ''' DataTable row. For example, 4 column styles and 2 rows fill A1:D3.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim intColumna As Integer
        Dim intFila As Integer
        Dim intColSpan As Integer
        Dim dtrDatos As DataRow
        Dim dtcDatos As DataColumn
        Dim objExcel As Object
        Dim i As Integer
        Dim j As Integer
        Dim dgt As DataGridTableStyle
        Dim dgc As DataGridColumnStyle
        Dim arrTitulo(99) As String
        Dim arrNombre(99) As String
        Dim intCantColumnas As Integer
        Dim oFont As Long
        Dim strTitulo As String

        Try

            ' With no bound source, nothing is exported and Excel is never started.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            oFont = -4143

            intColumna = 1
            i = 0
            intCantColumnas = 0

            'Determinamos los nombres de las columnas
            If Not Datos.TableStyles(0) Is Nothing Then
                ' The header text becomes the sheet title, and the mapping name is the DataRow
                ' column read for each cell.
                dgt = Datos.TableStyles(0)
                For Each dgc In dgt.GridColumnStyles
                    arrTitulo(intCantColumnas) = dgc.HeaderText
                    arrNombre(intCantColumnas) = dgc.MappingName
                    intCantColumnas += 1
                Next
            End If

            'Creamos una instancia de EXCEL y asignamos los valores
            objExcel = CreateObject("Excel.Application")
            With objExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                'Creamos los títulos de cada columna
                For i = 0 To intCantColumnas - 1
                    If i = 0 Then
                        .Cells(intColumna, CInt(i + 1)).Value = "Clave Trabajador"
                    Else
                        strTitulo = arrTitulo(i)
                        .Cells(intColumna, CInt(i + 1)).Value = strTitulo
                    End If
                Next
                intColumna += 1

                'llenamos las columnas con los datos.
                For Each dtrDatos In CType(Datos.DataSource, DataTable).Rows
                    ' The data source must be a DataTable; any other source fails the cast and
                    ' goes to the Catch, which closes Excel.
                    i = 1
                    intColSpan = 0
                    For i = 0 To intCantColumnas - 1
                        If i = 0 Then
                            ' Column A repeats the worker key from the text box on every row
                            ' instead of a grid value. The leading apostrophe makes Excel keep the
                            ' value as text, as it also does for column B.
                            .Cells(intColumna, CInt(i + 1)).Value = "'" & txtClaveTrabajador.Text.Trim
                        ElseIf i = 1 Then
                            .Cells(intColumna, CInt(i + 1)).Value = "'" & dtrDatos(arrNombre(i))
                        Else
                            .Cells(intColumna, CInt(i + 1)).Value = dtrDatos(arrNombre(i))
                        End If
                    Next
                    intColumna += 1
                Next
                ' The workbook is shown only after every cell is written.
                objExcel.Visible = True
            End With

            ' This releases only this reference. Excel stays open and visible, because Quit is
            ' not called on this path.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
        Catch ex As Exception
            ' Excel is quit only on failure. If CreateObject itself failed, objExcel is still
            ' Nothing and only the message is shown.
            If Not objExcel Is Nothing Then
                Try
                    objExcel.DisplayAlerts = False
                    objExcel.Quit()
                Catch
                End Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objExcel)
                objExcel = Nothing
            End If
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        End Try

    End Sub

    Private Sub cmbEstadoCalculo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEstadoCalculo.SelectedIndexChanged
        Call DesabilitaCalculo()
    End Sub

    ''' <summary>
    ''' The three buttons are enabled only when the first state, index 0, is selected. Any other
    ''' index, or -1 with no selection, disables them.
    ''' </summary>
    Private Sub DesabilitaCalculo()
        btnCalcularFiniquito.Enabled = IIf(cmbEstadoCalculo.SelectedIndex = 0, True, False)
        btnAgregarConcepto.Enabled = IIf(cmbEstadoCalculo.SelectedIndex = 0, True, False)
        btnEliminarConcepto.Enabled = IIf(cmbEstadoCalculo.SelectedIndex = 0, True, False)
    End Sub

    ''' <summary>
    ''' The result is kept in dtSALDOS for the rest of the form. A Nothing or empty table unbinds
    ''' the grid; otherwise the first row is highlighted.
    ''' </summary>
    Private Sub CargaSaldos()
        Try
            Dim oFiniquito As New CLS_FINIQUITO
            dtSALDOS = oFiniquito.GetSaldosByTrabajador(lblClaveCompania.Text, txtClaveTrabajador.Text)
            If (Not dtSALDOS Is Nothing) AndAlso (dtSALDOS.Rows.Count > 0) Then
                dgSaldos.DataSource = dtSALDOS
                dgSaldos.Select(0)
            Else
                dgSaldos.DataSource = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("CargaSaldos : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the rows produced by sp_FIN_ValidaIntegridad_ for the given id. On an error it shows
    ''' a message and returns Nothing, so callers must check for Nothing.
    ''' </summary>
    Public Function ExecutaValidaIntegridadFiniquito_(ByVal id As Integer) As DataTable
        Dim connection As SqlConnection
        Dim sqlCommand As SqlCommand
        Dim dataAdapter As SqlDataAdapter
        Dim dataTable As New DataTable
        Try
            connection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
            connection.Open()
            sqlCommand = New SqlCommand
            sqlCommand.Connection = connection
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.CommandText = "sp_FIN_ValidaIntegridad_"
            ' CommandTimeout is in seconds, so long-running validations are allowed.
            sqlCommand.CommandTimeout = 30000
            sqlCommand.Parameters.Add("@IDFIN", id)
            sqlCommand.ExecuteNonQuery()
            dataAdapter = New SqlDataAdapter(sqlCommand)
            dataAdapter.Fill(dataTable)
            Return dataTable
        Catch ex As Exception
            MessageBox.Show("ExecutaValidaIntegridadFiniquito_ : " & ex.Message)
        Finally
            If Not connection Is Nothing Then connection.Close()
            If Not sqlCommand Is Nothing Then sqlCommand.Dispose()
            If Not connection Is Nothing Then connection.Dispose()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Whatever cell the user moves to, focus is put back on column 0 of that row and the whole row
    ''' is highlighted.
    ''' </summary>
    Private Sub dgSaldos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgSaldos.CurrentCellChanged
        Dim cCurrentCell As DataGridCell
        cCurrentCell.RowNumber = dgSaldos.CurrentRowIndex
        cCurrentCell.ColumnNumber = 0
        dgSaldos.CurrentCell = cCurrentCell
        dgSaldos.Select(cCurrentCell.RowNumber)
    End Sub
End Class
End Namespace
