' Loads payroll layout rows for a chosen period and file date into a grid, then writes them to an
' Excel workbook through COM automation. On load the form fills the payroll-type and period combo
' boxes, with periods fetched for the first payroll type. Accept deletes any file at the path in
' txtPath2 and calls GeneraDatos_, which queries CLS_LAYOUTS and binds the resulting DataTable to
' dgDatos. Export then writes that table cell by cell to an Excel sheet, using the grid's first
' table style for headers and column names. NomArchivoXLS is shared state: the button handlers and
' the browse dialog set it from txtPath2, and both export routines read it as the save path.
Imports System.Windows.Forms
Namespace ESPIRIT.LAYOUTS
Public Class CCPRG_SAP
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Keeps the grid's DataTable from GeneraDatos_; the export routines read the table back
    ''' through dgDatos.DataSource rather than this field.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO
    Dim NomArchivoTXT As String
    ''' <summary>
    ''' Target workbook path, set by btnAceptar_Click, btnExportar_Click and btnExaminar2_Click
    ''' before any export reads it in SaveAs.
    ''' </summary>
    Dim NomArchivoXLS As String
    Dim dtBANCOMER As DataTable
    Dim row As DataRow
    Dim dt As DataTable
    Dim dtPERIODOS As DataTable
#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

    Private Sub CCPRG_SAP_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Both buttons start disabled, so nothing can be exported until btnAceptar_Click has run;
        ' its Finally re-enables Export.
        btnExportar.Enabled = False
        btnReporte.Enabled = False

        dtpFecArchivo.Value = Now
        dtpFecArchivo.Focus()

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNomina()
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        ' Periods are fetched for the payroll type selected at index 0, so this call must come
        ' after the SelectedIndex assignment above.
        dtPERIODOS = CLS_CATALOGOS.GetPeriodosByTipoNomina(CStr(cmbNomina.SelectedValue))
        cmbPeriodos.DataSource = dtPERIODOS
        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.SelectedIndex = 0
    End Sub
    Private Sub NLACCOR_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Makes Enter act like Tab, moving focus to the next control in tab order.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Try
            NomArchivoXLS = txtPath2.Text.Trim
            ' Any file at the chosen path is deleted before new data is loaded; an empty path
            ' skips the delete.
            If NomArchivoXLS <> "" Then System.IO.File.Delete(NomArchivoXLS)
            btnAceptar.Enabled = False
            btnExportar.Enabled = False
            btnSalir.Enabled = False
            ' Buttons stay disabled while the query runs, and the Finally block turns them back on
            ' even when the delete throws.
            Cursor.Current = Cursors.WaitCursor
            GeneraDatos_()
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            btnExportar.Enabled = True
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try

    End Sub
    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub
    Private Sub GeneraDatos_()
        ' Errors here are shown and swallowed, so btnAceptar_Click's Catch never sees query
        ' failures.
        Try
            dtBANCOMER = CLS_LAYOUTS.GetCCPRG_SAP_(cmbPeriodos.Text.Trim, dtpFecArchivo.Value)
            dgDatos.DataSource = dtBANCOMER
            ' Shows the row count of the returned table, for example "Registros : 3" for three
            ' rows.
            Label7.Text = "Registros : " & dtBANCOMER.Rows.Count
            MessageBox.Show("Informacion seleccionada exitosamente.")
        Catch ex As Exception
            MessageBox.Show("GeneraDatos_ :" & ex.Message)
        End Try
    End Sub
    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click

        btnAceptar.Enabled = False
        btnExportar.Enabled = False
        btnSalir.Enabled = False
        Try
            NomArchivoXLS = txtPath2.Text.Trim
            ' The old file is removed before export, so SaveAs never finds a file at this path. A
            ' bad path is reported and the buttons are enabled again.
            System.IO.File.Delete(NomArchivoXLS)
            Me.ExportaDataGridToExcel(dgDatos)
        Catch ex As Exception
            MessageBox.Show("btnExportar_Click : " & ex.Message)
        Finally
            btnAceptar.Enabled = True
            btnExportar.Enabled = True
            btnSalir.Enabled = True
        End Try

    End Sub
    Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim Objeto As Object = Nothing
        Dim x As Integer
        Dim tmpRow As DataRow
        Try
            ' Exits quietly with a warning when no query has bound a table to the grid yet.
            If CBool(Datos.DataSource Is Nothing) Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim xlFileFormats As Long = -4143
            x = 1
            Dim columnas As Integer = 0
            Dim i As Integer = 0
            Dim tmpStyle As DataGridTableStyle
            Dim GridCol As DataGridColumnStyle
            ' Fixed 100-slot buffers: a grid style with more than 100 columns raises
            ' IndexOutOfRangeException, which the Catch below reports.
            Dim h_Cabeza(99) As String
            Dim col_Cabeza(99) As String

            If Datos.TableStyles(0) IsNot Nothing Then
                tmpStyle = Datos.TableStyles(0)
                ' Headers come from HeaderText, and values are later looked up in the DataTable by
                ' MappingName, so each MappingName must match a column name.
                For Each GridCol In tmpStyle.GridColumnStyles
                    h_Cabeza(i) = GridCol.HeaderText
                    col_Cabeza(i) = GridCol.MappingName
                    i += 1
                Next
            End If

            'crear objeto Excel
            Objeto = CreateObject("Excel.Application")
            With Objeto
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
            End With

            ' Excel cells are 1-based, so grid column 0 goes to sheet column 1 on header row 1.
            For columnas = 0 To i - 1
                With Objeto
                    .Cells(x, columnas + 1).Value = h_Cabeza(columnas)
                End With
            Next

            x += 1

            ' DataSource must be a DataTable for this cast. Data starts on row 2, so three rows
            ' land on sheet rows 2 to 4.
            For Each tmpRow In CType(Datos.DataSource, DataTable).Rows
                columnas = 1
                Dim col As Integer = 0
                For columnas = 0 To i - 1
                    With Objeto
                        .Cells(x, columnas + 1).Value = tmpRow(col_Cabeza(columnas))
                    End With
                Next
                x += 1
            Next

            Objeto.ActiveWorkbook.SaveAs(Filename:=NomArchivoXLS, FileFormat:=xlFileFormats, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
            Objeto.ActiveWorkbook.Close(True)
            MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If Objeto IsNot Nothing Then
                ' Turning alerts off before Quit lets Excel close without prompting, and
                ' ReleaseComObject drops this process's reference to the Excel instance.
                Objeto.DisplayAlerts = False
                Objeto.Quit()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(Objeto)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Variant export with no header row: style columns 2, 3 and 4 (zero-based) are skipped. With
    ''' six styled columns, columns 0, 1 and 5 go to sheet columns 1, 2 and 3.
    ''' </summary>
    Sub ExportaDatosToExcel(ByVal Datos As DataGrid)
        Dim Objeto As Object = Nothing
        Try
            Dim x As Integer
            Dim tmpRow As DataRow

            If CBool(Datos.DataSource Is Nothing) Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim xlFileFormats As Long = -4143

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            x = 1
            Dim columnas As Integer = 0
            Dim col As Integer = 0
            Dim i As Integer = 0
            Dim z As Integer = 0
            Dim tmpStyle As DataGridTableStyle
            Dim GridCol As DataGridColumnStyle
            Dim h_Cabeza(99) As String
            Dim col_Cabeza(99) As String

            If Datos.TableStyles(0) IsNot Nothing Then
                tmpStyle = Datos.TableStyles(0)
                For Each GridCol In tmpStyle.GridColumnStyles
                    h_Cabeza(i) = GridCol.HeaderText
                    col_Cabeza(i) = GridCol.MappingName
                    i += 1
                Next
            End If


            'crear objeto Excel
            Objeto = CreateObject("Excel.Application")
            With Objeto
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' Sets fixed widths for the first four sheet columns before any data is written.
                .Worksheets(1).Columns(1).ColumnWidth = 10
                .Worksheets(1).Columns(2).ColumnWidth = 10
                .Worksheets(1).Columns(3).ColumnWidth = 10
                .Worksheets(1).Columns(4).ColumnWidth = 15
            End With


            For Each tmpRow In CType(Datos.DataSource, DataTable).Rows
                columnas = 1
                col = 0
                Dim k As Integer = 0
                For columnas = 0 To i - 1
                    If columnas <> 2 And columnas <> 3 And columnas <> 4 Then
                        ' col only advances for kept columns, so sheet positions stay contiguous
                        ' even though source columns are skipped.
                        col += 1
                        With Objeto
                            .Cells(x, col).Value = tmpRow(col_Cabeza(columnas))
                            ' Only sheet column 3, which holds source column 5 when six are
                            ' styled, gets the two-decimal number format, with negatives in
                            ' parentheses.
                            If col = 3 Then
                                .Cells(x, col).NumberFormat = "#,##0.00_);(#,##0.00)"
                            End If
                        End With

                    End If

                Next
                x += 1
            Next
            Objeto.ActiveWorkbook.SaveAs(Filename:=NomArchivoXLS, FileFormat:=xlFileFormats, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
            Objeto.ActiveWorkbook.Close(True)
            ' Quit runs only when the save succeeds; on failure the Finally block releases the COM
            ' reference without calling Quit.
            Objeto.Quit()
            MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")


        Catch ex As Exception
            MessageBox.Show("ExportaDatosToExcel : " & ex.Message)
        Finally

            If Objeto IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(Objeto)
            End If
        End Try

    End Sub
    Private Sub btnExaminar2_Click(sender As Object, e As EventArgs) Handles btnExaminar2.Click
        ' Seeds the save dialog with the current text box path and restricts it to .xls files.
        sfdDestino.FileName = txtPath2.Text
        sfdDestino.Filter = "xls Files (*.xls)|*.xls"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True

        If sfdDestino.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtPath2.Text = sfdDestino.FileName
            NomArchivoXLS = txtPath2.Text
        Else
            ' On cancel the path still comes from the text box, so the shared path matches what
            ' the user sees.
            NomArchivoXLS = txtPath2.Text
        End If
    End Sub
End Class
End Namespace
