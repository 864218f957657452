' Windows form that loads the vouchers table for a client number, filters it with a company/branch
' prefilter control, shows it in a grid and can write it to a fixed-width text file, an Excel
' workbook or a report viewer. Accept runs the query and, when the text checkbox is set, the text
' layout. Export and Report stay disabled until Accept has run once. The text-file and workbook
' paths come from the browse dialogs or the text boxes and are kept in form fields. The export
' relies on the grid's column-style order set up at load.
Imports System.IO

Namespace ZALBENO.LAYOUTS
Public Class NL9G0010

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Prefilter control created in Load; its Filtro text drives the grid filter, the text layout
    ''' and the report selection.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO
    ''' <summary>
    ''' Output paths, taken from the path text boxes in Accept or the browse buttons; the export
    ''' reads the workbook path later, on a separate click.
    ''' </summary>
    Private NomArchivoTXT, NomArchivoXLS As String
    ''' <summary>
    ''' Holds the filtered copy bound to the grid after GeneraDatos_, but LayOut_ reassigns it to a
    ''' freshly queried, unfiltered table.
    ''' </summary>
    Private dtBANCOMER As DataTable
    ''' <summary>
    ''' Form-level loop variable reused by LayOut_ for each selected row.
    ''' </summary>
    Private row As DataRow

    Private Sub NL9G0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Styles must exist before any data is bound; their order also fixes the column indexes
        ' the Excel export skips.
        SetTableStyle_()
        btnExportar.Enabled = False
        btnReporte.Enabled = False
        dtpFecArchivo.Value = Now
        btnExaminar.Enabled = False
        txtPath.Enabled = False

        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' Only company and branch take part in filtering: the department list is disabled and its
        ' field name set to an empty string.
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False
        ' These field references are the exact strings GeneraDatos_ and LayOut_ replace, so the
        ' two must change together.
        mPREFILTRO.campoCia = "{sp_LAY_OPAMValesDep_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_LAY_OPAMValesDep_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = ""
    End Sub

    Private Sub NL9G0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, the same as Tab.
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            If mPREFILTRO.validaListas() Then
                ' File.Delete does not fail when the file is absent, so an old output is removed
                ' before being written again; an empty box skips the delete.
                If txtPath.Text.Trim <> "" Then
                    NomArchivoTXT = txtPath.Text.Trim
                    File.Delete(NomArchivoTXT)
                End If
                If txtPath2.Text.Trim <> "" Then
                    NomArchivoXLS = txtPath2.Text.Trim
                    File.Delete(NomArchivoXLS)
                End If
                btnAceptar.Enabled = False
                btnSalir.Enabled = False
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                GeneraDatos_()
                ' The text layout re-queries the data itself instead of reusing the grid table.
                If cbxArchivoTXT.Checked Then
                    LayOut_()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Runs even when validation fails or an error occurs, so Export and Report become
            ' usable after any Accept click.
            btnExportar.Enabled = True
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
            btnReporte.Enabled = True
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Dispose(True)
    End Sub

    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, btnAceptar.GotFocus
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las Opciones del Prefiltro"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

    Private Sub GeneraDatos_()
        Dim filtro As String = ""
        Try
            dtBANCOMER = CLS_LAYOUTS.GetDataOPAMValesDep_(txtNumCliente.Text.Trim)
            'Filtro
            filtro = mPREFILTRO.Filtro
            ' Converts the prefilter's report-style field references into plain column names, and
            ' its square brackets into parentheses, before the expression is given to RowFilter.
            filtro = filtro.Replace("{sp_LAY_OPAMValesDep_;1.CLAVE_COMPANIA}", "CLAVE_COMPANIA")
            filtro = filtro.Replace("{sp_LAY_OPAMValesDep_;1.CLAVE_SUCURSAL}", "CLAVE_SUCURSAL")
            filtro = filtro.Replace("[", "(")
            filtro = filtro.Replace("]", ")")
            dtBANCOMER.DefaultView.RowFilter = filtro
            ' ToTable copies only the rows passing the filter, so the grid, the row count and the
            ' Excel export all see the filtered set.
            dtBANCOMER = dtBANCOMER.DefaultView.ToTable()
            dgDatos.DataSource = dtBANCOMER
            Label7.Text = "Registros : " & dtBANCOMER.Rows.Count
            MessageBox.Show("Informacion seleccionada exitosamente.")
        Catch ex As Exception
            MessageBox.Show("GeneraDatos_ :" & ex.Message)
        End Try
    End Sub

    Private Sub LayOut_()
        ' The writer is opened before the Try, so an error opening the path goes to Accept's
        ' handler instead of the one here.
        Dim streamWR As New StreamWriter(NomArchivoTXT)
        Dim contador As Integer
        Dim filtro, renglonTXT, ceros As String
        Dim cte, clav, nombre, importe, prod As String
        Dim i As Double

        filtro = ""
        ' Fifty blanks appended to each text field before Mid cuts it to 10, padding short values
        ' on the right and truncating long ones.
        renglonTXT = "                                                  "
        ceros = "00000000000000000000000000000000000000000000000000"
        contador = 1
        Try
            dtBANCOMER = CLS_LAYOUTS.GetDataOPAMValesDep_(txtNumCliente.Text.Trim)
            ' Same filter translation as GeneraDatos_, applied through Select instead of a view.
            filtro = mPREFILTRO.Filtro
            filtro = filtro.Replace("{sp_LAY_OPAMValesDep_;1.CLAVE_COMPANIA}", "CLAVE_COMPANIA")
            filtro = filtro.Replace("{sp_LAY_OPAMValesDep_;1.CLAVE_SUCURSAL}", "CLAVE_SUCURSAL")
            filtro = filtro.Replace("[", "(")
            filtro = filtro.Replace("]", ")")
            If Not dtBANCOMER.Rows Is Nothing Then
                For Each row In dtBANCOMER.Select(filtro)
                    cte = row("NUMCLIENTE").ToString.Trim
                    ' Example: client "123" becomes "123" plus seven blanks; "12345678901" becomes
                    ' "1234567890".
                    cte &= renglonTXT : cte = Mid(cte, 1, 10)
                    clav = row("CLAVE_TRABAJADOR").ToString.Trim 'clave = num emp OPAM
                    clav &= renglonTXT : clav = Mid(clav, 1, 10)
                    ' A null total is written as 0.0; IIf evaluates both branches, which is
                    ' harmless here because no conversion happens before the test.
                    i = IIf(Not IsDBNull(row("total")), row("total"), 0.0)
                    importe = CLS_LAYOUTS.InsertaCaracterEnNumero(i, 12, 1, " ")
                    prod = row("DES_PRODUCTO").ToString.Trim
                    prod &= renglonTXT : prod = Mid(prod, 1, 10)
                    ' Each line is client (10), employee key (10), the amount text from
                    ' InsertaCaracterEnNumero, then product (10), with no separators.
                    streamWR.WriteLine(cte & clav & importe & prod)
                Next
            End If
            streamWR.Close()
            MessageBox.Show("El archivo " & NomArchivoTXT & " se ha generado exitosamente.")
        Catch ex As Exception
            MessageBox.Show("LayOut_ :" & ex.Message)
            ' Closes the writer on failure so the partly written file is not left open.
            streamWR.Close()
        End Try
    End Sub

#Region "EXPORTAR A EXCEL"

    Private Sub SetTableStyle_()
        Dim textTS As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try
            Dim ts As DataGridTableStyle
            ' Adds to the first table style already defined on the grid; if none exists, the
            ' indexer throws and the message box reports it.
            ts = dgDatos.TableStyles(0)

            textTS = New DataGridTextBoxColumn
            textTS.MappingName = "NUMCLIENTE"
            textTS.HeaderText = "Cliente"
            textTS.Alignment = HorizontalAlignment.Left
            textTS.Width = 50
            textTS.NullText = ""
            ts.GridColumnStyles.Add(textTS)

            textTS = New DataGridTextBoxColumn
            textTS.MappingName = "CLAVE_TRABAJADOR"
            textTS.HeaderText = "Clave"
            textTS.Alignment = HorizontalAlignment.Left
            textTS.NullText = ""
            textTS.Width = 50
            ts.GridColumnStyles.Add(textTS)

            textTS = New DataGridTextBoxColumn
            textTS.MappingName = "NOMBRE_EMP"
            textTS.HeaderText = "Nombre"
            textTS.Alignment = HorizontalAlignment.Left
            textTS.NullText = ""
            textTS.Width = 130
            ts.GridColumnStyles.Add(textTS)

            textTS = New DataGridTextBoxColumn
            textTS.MappingName = "PATERNO_EMP"
            textTS.HeaderText = "Paterno"
            textTS.Alignment = HorizontalAlignment.Left
            textTS.Width = 120
            textTS.NullText = ""
            ts.GridColumnStyles.Add(textTS)

            textTS = New DataGridTextBoxColumn
            textTS.MappingName = "MATERNO_EMP"
            textTS.HeaderText = "Materno"
            textTS.Alignment = HorizontalAlignment.Left
            textTS.Width = 120
            textTS.NullText = ""
            ts.GridColumnStyles.Add(textTS)

            textTS = New DataGridTextBoxColumn
            textTS.MappingName = "total"
            textTS.HeaderText = "Total"
            textTS.Alignment = HorizontalAlignment.Right
            textTS.NullText = "0"
            textTS.Width = 80
            ' Display format only; the exported value comes from the row, not this text.
            textTS.Format = "##,##0.00"
            ts.GridColumnStyles.Add(textTS)

            textTS = New DataGridTextBoxColumn
            textTS.MappingName = "DES_PRODUCTO"
            textTS.HeaderText = "Producto"
            textTS.Alignment = HorizontalAlignment.Left
            textTS.NullText = ""
            textTS.Width = 90
            ts.GridColumnStyles.Add(textTS)

            ts.ReadOnly = True
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Accept and Exit are disabled during the export, which can take minutes.
        btnAceptar.Enabled = False
        btnSalir.Enabled = False
        ExportaDatosToExcel(dgDatos)
        btnAceptar.Enabled = True
        btnSalir.Enabled = True
    End Sub

    Public Sub ExportaDatosToExcel(ByVal Datos As DataGrid)
        Dim appExcel As Object
        Dim rowXls As Integer
        Dim rowDg As DataRow
        Dim Columnas As DataColumn
        Dim columnasDg, renglonesTotal, columnaActual As Integer
        Dim estiloTabla As DataGridTableStyle
        Dim myColumnStyle As DataGridColumnStyle
        ' Header and mapping arrays hold up to 100 column styles.
        Dim myColumnText(99) As String
        Dim myMappingName(99) As String
        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim oldFileFormat As Long
            ' Passed unchanged as the workbook's FileFormat in SaveAs.
            oldFileFormat = -4143
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            rowXls = 1
            columnasDg = 0 : renglonesTotal = 0
            Dim iColHead As Integer = 0
            ' Collects the style's mapping names in order; these indexes, not the table's own
            ' columns, decide what is exported and in which order.
            If Not Datos.TableStyles.Item(0) Is Nothing Then
                estiloTabla = Datos.TableStyles.Item(0)
                For Each myColumnStyle In estiloTabla.GridColumnStyles
                    myColumnText(iColHead) = myColumnStyle.HeaderText
                    myMappingName(iColHead) = myColumnStyle.MappingName
                    iColHead += 1
                Next
            End If
            ' Late-bound automation of Excel; Excel must be installed, and every member call is
            ' resolved at run time.
            appExcel = CreateObject("Excel.Application")

            With appExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add() ' Agrega el libro
                .Worksheets(1).Select()
                ' Se da formato
                .Worksheets(1).Columns(1).ColumnWidth = 10
                .Worksheets(1).Columns(2).ColumnWidth = 10
                .Worksheets(1).Columns(3).ColumnWidth = 10
                .Worksheets(1).Columns(4).ColumnWidth = 15

                For Each rowDg In CType(Datos.DataSource, DataTable).Rows
                    columnasDg = 1 : renglonesTotal = 0 : columnaActual = 0
                    For columnasDg = 0 To iColHead - 1
                        ' Style indexes 2, 3 and 4 (name, paternal and maternal surname) are
                        ' skipped, so the sheet gets four columns: client, key, total and product.
                        If columnasDg <> 2 And columnasDg <> 3 And columnasDg <> 4 Then
                            renglonesTotal = renglonesTotal + 1
                            ' Rows are written from row 1 with no header line; the header texts
                            ' gathered above are not written.
                            .Cells(rowXls, renglonesTotal).Value = rowDg(myMappingName(columnasDg))
                            ' The third written column is the total, index 5 in the grid style, so
                            ' only it receives the number format.
                            If renglonesTotal = 3 Then
                                .Cells(rowXls, renglonesTotal).NumberFormat = "#,##0.00_);(#,##0.00)"
                            End If
                        End If
                    Next
                    rowXls = rowXls + 1
                Next

                'Nombre del archivo
                appExcel.ActiveWorkbook.SaveAs(Filename:=NomArchivoXLS, FileFormat:=oldFileFormat, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
                appExcel.ActiveWorkbook.Close(True)
                appExcel.Quit()
            End With

            MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")

        Catch ex As Exception
            MessageBox.Show("ExportaDatosToExcel : " & ex.Message)
            If Not appExcel Is Nothing Then
                Try
                    ' Alerts are turned off so Quit does not wait on a save prompt; errors while
                    ' quitting are ignored.
                    appExcel.DisplayAlerts = False
                    appExcel.Quit()
                Catch
                End Try
            End If
        Finally
            If Not appExcel Is Nothing Then
                ' Releases the COM reference whether the export succeeded or not.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(appExcel)
            End If
        End Try
    End Sub

#End Region

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Dim myRep As LORVAVEX.NL9G0010_R
        myRep = New LORVAVEX.NL9G0010_R
        Dim vista As New CR_VISOR
        vista.ReporteLogon(myRep)
        ' The report gets the untranslated prefilter formula, whose field references match the
        ' names set in Load.
        myRep.RecordSelectionFormula = mPREFILTRO.Filtro
        ' The client number also feeds the report's stored-procedure parameter.
        myRep.SetParameterValue("@NUMCLI", txtNumCliente.Text.Trim)
        System.Windows.Forms.Cursor.Current = Cursors.Default
        vista.crvVisor.ReportSource = myRep
        vista.ShowDialog()
    End Sub

    Private Sub cbxArchivoTXT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxArchivoTXT.CheckedChanged
        ' The text path controls start disabled in Load and follow this checkbox.
        btnExaminar.Enabled = cbxArchivoTXT.Checked
        txtPath.Enabled = cbxArchivoTXT.Checked
    End Sub

    Private Sub btnExaminar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar2.Click
        sfdDestino.FileName = txtPath2.Text
        sfdDestino.Filter = "xls Files (*.xls)|*.xls"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtPath2.Text = sfdDestino.FileName
            ' On cancel the path stays whatever the text box holds.
            NomArchivoXLS = txtPath2.Text
        Else
            NomArchivoXLS = txtPath2.Text
        End If
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        sfdDestino.FileName = txtPath.Text
        sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName
            ' As with the workbook path, cancelling keeps the text box value.
            NomArchivoTXT = txtPath.Text
        Else
            NomArchivoTXT = txtPath.Text
        End If
    End Sub
End Class
End Namespace
