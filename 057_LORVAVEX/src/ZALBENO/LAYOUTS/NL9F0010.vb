' Queries worker records for a date range and an optional client number, narrows them with a
' company and branch prefilter, and shows them in a grid; from there they can be written to a
' fixed-width text file, an Excel workbook or a report viewer. btnAceptar_Click drives the flow:
' it stores the target paths and the re-entry flag in form fields, calls GeneraDatos_ to fill and
' bind dtBANCOMER, then calls LayOut_ when the text option is checked. The export and report
' buttons start disabled and are enabled in btnAceptar_Click's Finally block, since they read the
' grid's bound table and the fields set there. The prefilter's field references are rewritten into
' DataTable filter syntax in two places, so the field strings set on load must match the strings
' replaced later.
Imports LORVAVEX.ZALBENO.LAYOUTS.CLS_LAYOUTS
Namespace ZALBENO.LAYOUTS
Public Class NL9F0010

    ' ---------------------------------------------------------------------------
    '   Variables de control
    ' ---------------------------------------------------------------------------
    Dim mPREFILTRO As CTRL_PREFILTRO
    Dim IncReingresos As String
    ''' <summary>
    ''' Path of the fixed-width output file, taken from txtPath by Aceptar or by the browse dialog;
    ''' LayOut_ opens a writer on it.
    ''' </summary>
    Dim NomArchivoTXT As String
    ''' <summary>
    ''' Path of the workbook written by ExportaDatosToExcel; it keeps its last value when txtPath2
    ''' is blank at Aceptar time.
    ''' </summary>
    Dim NomArchivoXLS As String
    ''' <summary>
    ''' Holds the filtered table bound to the grid after GeneraDatos_; LayOut_ later reassigns it to
    ''' a fresh unfiltered query result, but the grid keeps its reference to the earlier table.
    ''' </summary>
    Dim dtBANCOMER As DataTable
    ''' <summary>
    ''' Class-level loop variable reused by LayOut_ for each selected row.
    ''' </summary>
    Dim row As DataRow

    ' ---------------------------------------------------------------------------
    '   Manejo de eventos del form
    ' ---------------------------------------------------------------------------
    Private Sub NL9F0010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Column styles are added before any data is bound, so the grid shows only the mapped
        ' columns in the order the Excel export depends on.
        SetTableStyle_()

        ' These stay disabled until Aceptar's Finally block enables them, which ensures a query
        ' has run and the fields they read are set.
        btnExportar.Enabled = False
        btnReporte.Enabled = False
        btnExaminar.Enabled = False
        txtPath.Enabled = False

        dtpInicio.Value = Now
        dtpFinal.Value = Now
        dtpFecArchivo.Value = Now

        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        ' Only company and branch filtering is offered; the department list and its selection
        ' button are disabled, and campoDepto is left empty below.
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.Label3.Enabled = False
        mPREFILTRO.chklDeptos.Enabled = False
        mPREFILTRO.btnSeleccion2.Enabled = False

        ' These exact strings are replaced by bare column names in GeneraDatos_ and LayOut_; if
        ' they change here, the same change is needed there or the DataTable filter will fail to
        ' parse.
        mPREFILTRO.campoCia = "{sp_LAY_OPAMValesAltas_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_LAY_OPAMValesAltas_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = ""
    End Sub

    Private Sub NL9F0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control the way Tab does.
            ProcessTabKey(True)
        End If
    End Sub

#Region "Botones"

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        ' Any exception, including an invalid path passed to File.Delete, is shown in a message
        ' box, and the buttons are enabled again in Finally either way.
        Try
            'Se generan los datos para el reporte BANCOMER
            'Si el filtro hecho, arroja datos para el reporte
            If mPREFILTRO.validaListas() Then

                'Verifica si ya existen los archivos destino y procede a su eliminaciÓn
                If txtPath.Text.Trim <> "" Then
                    NomArchivoTXT = txtPath.Text.Trim
                    ' File.Delete does not throw for a missing file; removing an old file means
                    ' the writer starts empty and the workbook SaveAs finds no existing file at
                    ' that path.
                    System.IO.File.Delete(NomArchivoTXT)
                End If

                If txtPath2.Text.Trim <> "" Then
                    NomArchivoXLS = txtPath2.Text.Trim
                    System.IO.File.Delete(NomArchivoXLS)
                End If

                btnAceptar.Enabled = False
                btnSalir.Enabled = False
                Cursor.Current = Cursors.WaitCursor

                ' Reset on every run so an earlier checked state does not carry over.
                IncReingresos = "NO"
                If cbxReingresos.Checked Then
                    IncReingresos = "SI"
                End If

                ' Runs before LayOut_, which re-queries on its own; the grid shows the result of
                ' this call.
                GeneraDatos_()

                'Se genera el archivo LayOut para el Banco
                If cbxArchivoTXT.Checked Then
                    ' NomArchivoTXT may come from an earlier browse when txtPath is blank, because
                    ' the assignment above only happens for a non-empty path.
                    LayOut_()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)

        Finally
            ' Runs on success, on failure and when validation fails, so the form always ends up
            ' usable again.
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

    ''' <summary>
    ''' One handler serves both controls; it sets a status-bar hint when focus enters the prefilter
    ''' panel and clears it when focus reaches Aceptar.
    ''' </summary>
    Private Sub pnlPrefiltro_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, btnAceptar.GotFocus

        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las Opciones del Prefiltro"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If

    End Sub

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Fetches rows for the chosen dates, re-entry flag and client number, applies the prefilter
    ''' through the DataTable's default view, and binds the result to the grid.
    ''' </summary>
    Private Sub GeneraDatos_()
        Dim mFiltro As String = ""

        Try
            dtBANCOMER = GetDataOPAMValesAltas_(IncReingresos, dtpInicio.Value, dtpFinal.Value, txtNumCliente.Text.Trim)

            mFiltro = mPREFILTRO.Filtro
            ' The prefilter builds its text with field references such as
            ' {sp_LAY_OPAMValesAltas_;1.CLAVE_SUCURSAL}; each becomes the bare column name, and
            ' square-bracket lists become parenthesised lists, so a list written as [1,2] reaches
            ' RowFilter as (1,2).
            mFiltro = mFiltro.Replace("{sp_LAY_OPAMValesAltas_;1.CLAVE_COMPANIA}", "CLAVE_COMPANIA")
            mFiltro = mFiltro.Replace("{sp_LAY_OPAMValesAltas_;1.CLAVE_SUCURSAL}", "CLAVE_SUCURSAL")
            mFiltro = mFiltro.Replace("[", "(")
            mFiltro = mFiltro.Replace("]", ")")
            dtBANCOMER.DefaultView.RowFilter = mFiltro
            ' ToTable copies only the rows that pass the filter, so the bound table and the row
            ' count below reflect the filtered set.
            dtBANCOMER = dtBANCOMER.DefaultView.ToTable()

            dgDatos.DataSource = dtBANCOMER

            Label7.Text = "Registros : " & dtBANCOMER.Rows.Count
            MessageBox.Show("Informacion seleccionada exitosamente.")

        Catch ex As Exception
            MessageBox.Show("GeneraDatos_ :" & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Writes one fixed-width line per selected row: client 10, worker 10, first name 20, paternal
    ''' 20, maternal 20, RFC 16 and product 10 characters, 106 characters per line.
    ''' </summary>
    Private Sub LayOut_()
        Dim strLinea As String
        Dim sw As System.IO.StreamWriter
        Dim linea As Integer
        Dim linea2 As String
        Dim mFiltro As String = ""
        ' Fifty spaces used both as padding and as the source of blank fields; every width below
        ' is at most 50.
        Dim pos_llena As String = "                                                  "
        Dim Trabajador_llena As String = "00000000000000000000000000000000000000000000000000"
        Dim Cliente As String
        Dim Trabajador As String
        Dim Nombre_Comp As String
        Dim Nombre As String
        Dim Paterno As String
        Dim Materno As String
        Dim RFC As String
        Dim Producto As String
        Dim Idx As Integer

        ' The writer is created outside the Try, so an invalid path raises the exception to the
        ' caller, btnAceptar_Click, which shows it.
        sw = New System.IO.StreamWriter(NomArchivoTXT)
        linea = 1


        Try
            ' The data is queried again rather than reusing the grid's table, and the same
            ' prefilter rewrite is applied through Select instead of a view.
            dtBANCOMER = GetDataOPAMValesAltas_(IncReingresos, dtpInicio.Value, dtpFinal.Value, txtNumCliente.Text.Trim)

            mFiltro = mPREFILTRO.Filtro
            mFiltro = mFiltro.Replace("{sp_LAY_OPAMValesAltas_;1.CLAVE_COMPANIA}", "CLAVE_COMPANIA")
            mFiltro = mFiltro.Replace("{sp_LAY_OPAMValesAltas_;1.CLAVE_SUCURSAL}", "CLAVE_SUCURSAL")
            mFiltro = mFiltro.Replace("[", "(")
            mFiltro = mFiltro.Replace("]", ")")

            If dtBANCOMER.Rows Is Nothing = False Then

                For Each row In dtBANCOMER.Select(mFiltro)
                    ' Each field starts as blanks of its own width, so if a field's Try fails, the
                    ' line still keeps its column positions.
                    Cliente = Mid(pos_llena, 1, 10)
                    Trabajador = Mid(pos_llena, 1, 10)
                    RFC = Mid(pos_llena, 1, 16)
                    Producto = Mid(pos_llena, 1, 10)


                    Try
                        Cliente = If(Not IsDBNull(row.Item("NUMCLIENTE")), row.Item("NUMCLIENTE").trim, "")
                        Cliente = Cliente & pos_llena
                        ' Padding then cutting fixes the width: "ABC" plus 50 spaces cut to 10
                        ' gives "ABC" and seven spaces, while a 12-character value keeps only its
                        ' first 10.
                        Cliente = Mid(Cliente, 1, 10)
                    Catch
                        MessageBox.Show("Trabajador : " & row.Item("CLAVE_TRABAJADOR").trim & "   Error campo : CLIENTE")
                    End Try

                    Try
                        ' Nombre_Comp keeps the worker key so the outer Catch can say which row
                        ' was being written when an error escaped.
                        Nombre_Comp = If(Not IsDBNull(row.Item("CLAVE_TRABAJADOR")), row.Item("CLAVE_TRABAJADOR").trim, "")
                        Trabajador = If(Not IsDBNull(row.Item("CLAVE_TRABAJADOR")), row.Item("CLAVE_TRABAJADOR").trim, "")
                        Trabajador = Trabajador & pos_llena
                        Trabajador = Mid(Trabajador, 1, 10)
                    Catch
                        MessageBox.Show("Trabajador : " & row.Item("CLAVE_TRABAJADOR").trim & "   Error campo : CLAVE_EMP")
                    End Try
                    ' The three name parts are read outside any per-field Try, so an error here
                    ' goes to the outer Catch, which closes the file and stops the loop.
                    Nombre = If(Not IsDBNull(row.Item("NOMBRE_EMP")), row.Item("NOMBRE_EMP").trim, "")
                    Paterno = If(Not IsDBNull(row.Item("PATERNO_EMP")), row.Item("PATERNO_EMP").trim, "")
                    Materno = If(Not IsDBNull(row.Item("MATERNO_EMP")), row.Item("MATERNO_EMP").trim, "")
                    Try
                        Nombre = Nombre.Replace("Ñ", "N")
                        ' Each name part is passed through CortaNombreOPAM with 26 and a part
                        ' selector of 1, 2 or 3, then padded and cut to 20 characters.
                        Nombre = CortaNombreOPAM(Nombre, Paterno, Materno, 26, 1)
                        Nombre = Nombre & pos_llena
                        Nombre = Mid(Nombre, 1, 20)
                    Catch
                        MessageBox.Show("Trabajador : " & row.Item("CLAVE_TRABAJADOR").trim & "   Error campo : NOMBRE_EMP")
                    End Try

                    Try
                        Paterno = Paterno.Replace("Ñ", "N")
                        Paterno = CortaNombreOPAM(Nombre, Paterno, Materno, 26, 2)
                        Paterno = Paterno & pos_llena
                        Paterno = Mid(Paterno, 1, 20)
                    Catch
                        MessageBox.Show("Trabajador : " & row.Item("CLAVE_TRABAJADOR").trim & "   Error campo : PATERNO_EMP")
                    End Try

                    Try
                        Materno = Materno.Replace("Ñ", "N")
                        Materno = CortaNombreOPAM(Nombre, Paterno, Materno, 26, 3)
                        Materno = Materno & pos_llena
                        Materno = Mid(Materno, 1, 20)
                    Catch
                        MessageBox.Show("Trabajador : " & row.Item("CLAVE_TRABAJADOR").trim & "   Error campo : MATERNO_EMP")
                    End Try

                    Try
                        RFC = If(Not IsDBNull(row.Item("RFC_EMP")), row.Item("RFC_EMP").trim, "")
                        RFC = RFC & pos_llena
                        RFC = Mid(RFC, 1, 16)
                    Catch
                        MessageBox.Show("Trabajador : " & row.Item("CLAVE_TRABAJADOR").trim & "   Error campo : RFC_EMP")
                    End Try


                    Try
                        Producto = If(Not IsDBNull(row.Item("DES_PRODUCTO")), row.Item("DES_PRODUCTO").trim, "")
                        Producto = Producto & pos_llena
                        Producto = Mid(Producto, 1, 10)
                    Catch
                        MessageBox.Show("Trabajador : " & row.Item("CLAVE_TRABAJADOR").trim & "   Error campo : DESPROD")
                    End Try
                    ' Fields are joined with no separators; the receiving side reads them by
                    ' position alone.
                    sw.WriteLine(Cliente & Trabajador & Nombre & Paterno & Materno & RFC & Producto)

                Next
            End If

            sw.Close()
            MessageBox.Show("El archivo " & NomArchivoTXT & " se ha generado exitosamente.")
        Catch ex As Exception
            ' Reports the worker key of the last row reached and closes the writer, so the lines
            ' already written stay in the file.
            MessageBox.Show("LayOut_ :" & ex.Message & "            " & Nombre_Comp)
            sw.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Adds nine column styles to the grid's first table style; their order (client, key, name,
    ''' paternal, maternal, RFC, CURP, IMSS, product) gives the indexes 0 to 8 that
    ''' ExportaDatosToExcel uses.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim tsVales As DataGridTableStyle
        Dim tcBANCOMER As DataGridTextBoxColumn = New DataGridTextBoxColumn

        Try

            ' Expects the designer to provide a table style at index 0; if there is none, the
            ' exception is caught and shown, and the grid keeps its default columns.
            tsVales = dgDatos.TableStyles(0)

            'Cliente
            tcBANCOMER = New DataGridTextBoxColumn
            tcBANCOMER.MappingName = "NUMCLIENTE"
            tcBANCOMER.HeaderText = "Cliente"
            tcBANCOMER.Alignment = HorizontalAlignment.Left
            tcBANCOMER.Width = 50
            tcBANCOMER.NullText = ""
            tsVales.GridColumnStyles.Add(tcBANCOMER)

            'Trabajador
            tcBANCOMER = New DataGridTextBoxColumn
            tcBANCOMER.MappingName = "CLAVE_TRABAJADOR"
            tcBANCOMER.HeaderText = "Clave"
            tcBANCOMER.Alignment = HorizontalAlignment.Left
            tcBANCOMER.NullText = ""

            tcBANCOMER.Width = 50
            tsVales.GridColumnStyles.Add(tcBANCOMER)

            'Nombre
            tcBANCOMER = New DataGridTextBoxColumn
            tcBANCOMER.MappingName = "NOMBRE_EMP"
            tcBANCOMER.HeaderText = "Nombre"
            tcBANCOMER.Alignment = HorizontalAlignment.Left
            tcBANCOMER.NullText = ""

            tcBANCOMER.Width = 130
            tsVales.GridColumnStyles.Add(tcBANCOMER)

            'Paterno
            tcBANCOMER = New DataGridTextBoxColumn
            tcBANCOMER.MappingName = "PATERNO_EMP"
            tcBANCOMER.HeaderText = "Paterno"
            tcBANCOMER.Alignment = HorizontalAlignment.Left
            tcBANCOMER.Width = 120
            tcBANCOMER.NullText = ""

            tsVales.GridColumnStyles.Add(tcBANCOMER)

            'Materno
            tcBANCOMER = New DataGridTextBoxColumn
            tcBANCOMER.MappingName = "MATERNO_EMP"
            tcBANCOMER.HeaderText = "Materno"
            tcBANCOMER.Alignment = HorizontalAlignment.Left
            tcBANCOMER.Width = 120
            tcBANCOMER.NullText = ""

            tsVales.GridColumnStyles.Add(tcBANCOMER)


            'RFC
            tcBANCOMER = New DataGridTextBoxColumn
            tcBANCOMER.MappingName = "RFC_EMP"
            tcBANCOMER.HeaderText = "RFC"
            tcBANCOMER.Alignment = HorizontalAlignment.Left
            tcBANCOMER.NullText = ""

            tcBANCOMER.Width = 120
            tsVales.GridColumnStyles.Add(tcBANCOMER)

            'CURP
            tcBANCOMER = New DataGridTextBoxColumn
            tcBANCOMER.MappingName = "CURP_EMP"
            tcBANCOMER.HeaderText = "CURP"
            tcBANCOMER.Alignment = HorizontalAlignment.Left
            tcBANCOMER.NullText = ""

            tcBANCOMER.Width = 160
            tsVales.GridColumnStyles.Add(tcBANCOMER)

            'IMSS
            tcBANCOMER = New DataGridTextBoxColumn
            tcBANCOMER.MappingName = "NUM_IMSS"
            tcBANCOMER.HeaderText = "IMSS"
            tcBANCOMER.Alignment = HorizontalAlignment.Left
            tcBANCOMER.NullText = ""

            tcBANCOMER.Width = 100
            tsVales.GridColumnStyles.Add(tcBANCOMER)


            'Producto
            tcBANCOMER = New DataGridTextBoxColumn
            tcBANCOMER.MappingName = "DES_PRODUCTO"
            tcBANCOMER.HeaderText = "Producto"
            tcBANCOMER.Alignment = HorizontalAlignment.Left
            tcBANCOMER.NullText = ""

            tcBANCOMER.Width = 130
            tsVales.GridColumnStyles.Add(tcBANCOMER)

            ' Read-only with no row headers, so the grid only displays the data.
            tsVales.ReadOnly = True
            tsVales.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)

        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ' Aceptar and Salir are disabled while the export runs, so the bound table and the form
        ' stay in place until it finishes.
        btnAceptar.Enabled = False
        btnSalir.Enabled = False

        ExportaDatosToExcel(dgDatos)

        btnAceptar.Enabled = True
        btnSalir.Enabled = True
    End Sub

    ''' <summary>
    ''' Copies every row of the grid's bound table into a new workbook, taking column order and
    ''' source columns from the grid's first table style, and saves it to NomArchivoXLS.
    ''' </summary>
    Public Sub ExportaDatosToExcel(ByVal Datos As DataGrid)
        ' Room for 100 column styles; only the first j entries filled below are read.
        Dim BodegaHeaders(99) As String
        Dim BodegaMapping(99) As String
        Dim xlApp As Object
        Dim nombre As String
        Dim excelRow As DataRow
        Dim excelColumn As DataColumn

        Dim excelF As Integer
        Dim excelC As Integer
        Dim i As Integer
        Dim TS As DataGridTableStyle
        Dim GCS As DataGridColumnStyle
        Try

            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            ' Passed to SaveAs as the file format.
            Dim OptionalValue As Long = -4143

            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            i = 1
            excelC = 0
            Dim j As Integer = 0
            ' j ends as the number of column styles, nine when SetTableStyle_ has run, and bounds
            ' the inner column loop.
            If Datos.TableStyles(0) IsNot Nothing Then
                TS = Datos.TableStyles(0)
                For Each GCS In TS.GridColumnStyles
                    BodegaHeaders(j) = GCS.HeaderText
                    BodegaMapping(j) = GCS.MappingName
                    j += 1
                Next
            End If

            ' Late-bound automation object; all calls below are resolved at run time.
            xlApp = CreateObject("Excel.Application")
            With xlApp

                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' Widths for sheet columns 1 to 9 match the nine grid columns in SetTableStyle_
                ' order.
                .Worksheets(1).Columns(1).ColumnWidth = 10
                .Worksheets(1).Columns(2).ColumnWidth = 10
                .Worksheets(1).Columns(3).ColumnWidth = 15
                .Worksheets(1).Columns(4).ColumnWidth = 15
                .Worksheets(1).Columns(5).ColumnWidth = 15
                .Worksheets(1).Columns(6).ColumnWidth = 20
                .Worksheets(1).Columns(7).ColumnWidth = 30
                .Worksheets(1).Columns(8).ColumnWidth = 20
                .Worksheets(1).Columns(9).ColumnWidth = 30

                ' Data rows start at sheet row 1, and sheet column excelC + 1 holds grid column
                ' excelC.
                For Each excelRow In CType(Datos.DataSource, DataTable).Rows
                    excelC = 1
                    excelF = 0

                    For excelC = 0 To j - 1
                        ' Indexes 2, 3 and 4 are the name, paternal and maternal columns; each
                        ' cell takes all three values and a part selector of 1, 2 or 3, then has Ñ
                        ' replaced by N, matching the text layout.
                        If excelC = 2 Or excelC = 3 Or excelC = 4 Then
                            If excelC = 2 Then
                                nombre = CortaNombreOPAM(excelRow.Item(BodegaMapping(2)), excelRow.Item(BodegaMapping(3)), excelRow.Item(BodegaMapping(4)), 26, 1)
                            End If
                            If excelC = 3 Then
                                nombre = CortaNombreOPAM(excelRow.Item(BodegaMapping(2)), excelRow.Item(BodegaMapping(3)), excelRow.Item(BodegaMapping(4)), 26, 2)
                            End If
                            If excelC = 4 Then
                                nombre = CortaNombreOPAM(excelRow.Item(BodegaMapping(2)), excelRow.Item(BodegaMapping(3)), excelRow.Item(BodegaMapping(4)), 26, 3)
                            End If
                            nombre = nombre.Replace("Ñ", "N")
                            .Cells(i, excelC + 1).Value = nombre
                        ElseIf excelC = 7 Then
                            ' Index 7 is NUM_IMSS; the leading apostrophe makes the cell hold
                            ' text, so digits such as leading zeros are not turned into a number.
                            .Cells(i, excelC + 1).Value = "'" & excelRow.Item(BodegaMapping(excelC))
                        Else
                            .Cells(i, excelC + 1).Value = excelRow.Item(BodegaMapping(excelC))
                        End If
                    Next
                    i += 1
                Next
                ' Runs only after all rows are written; NomArchivoXLS must already hold a path set
                ' by Aceptar or by the second browse button.
                .ActiveWorkbook.SaveAs(Filename:=NomArchivoXLS, FileFormat:=OptionalValue, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
                .ActiveWorkbook.Close(False)
            End With
            MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")

        Catch ex As Exception
            MessageBox.Show("ExportaDatosToExcel : " & ex.Message)
        Finally
            If xlApp IsNot Nothing Then
                ' Excel is closed and the COM reference is released even when the export fails.
                Try
                    xlApp.DisplayAlerts = False
                    xlApp.Quit()
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
                Catch
                End Try
            End If
        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        ' Opens the report with the same prefilter and query parameters Aceptar used; it is
        ' enabled only after Aceptar has run, since IncReingresos is set there.
        Dim mrptREPORTE As NL9F0010_R
        Dim vwrVisor As CR_VISOR

        mrptREPORTE = New NL9F0010_R
        vwrVisor = New CR_VISOR

        vwrVisor.ReporteLogon(mrptREPORTE)
        ' The untranslated prefilter text goes to the report, since its field references are
        ' already in the report's own form.
        mrptREPORTE.RecordSelectionFormula = mPREFILTRO.Filtro
        mrptREPORTE.SetParameterValue("@REINGRESOS", IncReingresos)
        mrptREPORTE.SetParameterValue("@FECINI", dtpInicio.Value)
        mrptREPORTE.SetParameterValue("@FECFIN", dtpFinal.Value)
        mrptREPORTE.SetParameterValue("@NUMCLI", txtNumCliente.Text.Trim)

        ' Resets the cursor that Aceptar set to waiting, before the viewer opens.
        Cursor.Current = Cursors.Default

        vwrVisor.crvVisor.ReportSource = mrptREPORTE
        ' Shown modally, so the form is blocked until the viewer closes.
        vwrVisor.ShowDialog()
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        Dim strNomArchivo As String

        ' Whether the dialog is accepted or cancelled, NomArchivoTXT ends up equal to the text in
        ' txtPath.
        sfdDestino.FileName = txtPath.Text
        sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName

            strNomArchivo = txtPath.Text
            NomArchivoTXT = strNomArchivo
        Else
            strNomArchivo = txtPath.Text
            NomArchivoTXT = strNomArchivo
        End If
    End Sub

    Private Sub cbxArchivoTXT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxArchivoTXT.CheckedChanged

        ' The text path controls are usable only when the text-layout option is checked.
        btnExaminar.Enabled = cbxArchivoTXT.Checked

        txtPath.Enabled = cbxArchivoTXT.Checked
    End Sub

    Private Sub btnExaminar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar2.Click
        Dim strNomArchivo As String

        ' Same pattern as btnExaminar_Click for the workbook path; NomArchivoXLS ends up equal to
        ' the text in txtPath2 either way.
        sfdDestino.FileName = txtPath2.Text
        sfdDestino.Filter = "xls Files (*.xls)|*.xls"
        sfdDestino.FilterIndex = 1
        sfdDestino.RestoreDirectory = True
        If sfdDestino.ShowDialog() = DialogResult.OK Then
            txtPath2.Text = sfdDestino.FileName

            strNomArchivo = txtPath2.Text
            NomArchivoXLS = strNomArchivo
        Else
            strNomArchivo = txtPath2.Text
            NomArchivoXLS = strNomArchivo
        End If
    End Sub

#End Region
End Class
End Namespace
