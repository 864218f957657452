' A parameter form that queries deposit data for a company, payroll type and group, shows it in a
' grid, and can save the grid to an Excel workbook or write a fixed-width text layout. On load,
' the company combo is filled from the user's profile, and the payroll-type combo is filled for
' the selected company. Those two choices are kept in FiltroEmpresa and CveTipoNomina and passed
' to the query. Accept runs GeneraDatos_, which binds the result and proposes an .xls name in
' txtPath2. Export then writes the rows bound to the grid to that path through a late-bound Excel
' Application object.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.ESPIRIT.SEGURIDAD
Namespace ESPIRIT.LAYOUTS
Public Class NLACCOR

    Dim mPREFILTRO As CTRL_PREFILTRO
    Dim NomArchivoTXT, NomArchivoXLS As String
    ''' <summary>
    ''' Holds the last queried table. GeneraDatos_ binds it to dgDatos, and LayOut_ replaces it with
    ''' its own query; the grid stays bound to the earlier table object.
    ''' </summary>
    Dim dtBANCOMER As DataTable
    Dim row As DataRow
    Dim dt As DataTable
    Private dtCOMPANIAS As DataTable
    Private dtTIPONOMINA As DataTable
    ''' <summary>
    ''' FiltroEmpresa and CveTipoNomina hold the current combo selections, refreshed by
    ''' FiltraPorEmpresa and the combo handlers; GeneraDatos_ passes both trimmed to the query.
    ''' </summary>
    Private FiltroEmpresa As String
    Private CveTipoNomina As String
    ''' <summary>
    ''' Stays False until the end of the Load handler, so SelectedIndexChanged events raised while
    ''' the combos are being bound do not reload the payroll catalog or overwrite CveTipoNomina.
    ''' </summary>
    Dim _lcontinua As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub NLACCOR_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        ' Label10 visible means Quitar hides the .xls path controls until a query has produced a
        ' file name.
        Label10.Visible = True
        Quitar()
        btnExportar.Enabled = False
        btnReporte.Enabled = False
        dtpFecArchivo.Value = Now
        btnExaminar.Enabled = False
        txtPath.Enabled = False
        txtempresa.Focus()
        ' This is the last step of the Load handler; from here on, combo changes take effect
        ' through their handlers.
        cmbValesEn.SelectedIndex = 0
        _lcontinua = True
    End Sub

    Private Sub NLACCOR_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            NomArchivoXLS = txtPath2.Text.Trim
            ' This deletes the file at the name currently shown, after the user confirms, before
            ' GeneraDatos_ replaces that name with a new one. An empty, invalid or missing path
            ' is skipped.
            If NomArchivoXLS <> "" AndAlso System.IO.File.Exists(NomArchivoXLS) AndAlso _
               MessageBox.Show("¿Desea eliminar el archivo " & NomArchivoXLS & "?", "Confirmar", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                System.IO.File.Delete(NomArchivoXLS)
            End If
            btnAceptar.Enabled = False
            btnSalir.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            ' GeneraDatos_ shows its own errors; the Finally block re-enables the export and
            ' report buttons even when the query failed.
            GeneraDatos_()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            btnExportar.Enabled = True
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
            btnReporte.Enabled = True
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        ' Disposing the form closes it.
        Me.Dispose(True)
    End Sub

    Private Sub GeneraDatos_()
        Dim fec_apl As String
        Dim mes, dia, Detalle As String
        Detalle = ""
        Try
            ' The company text, client name, date, company filter, payroll key and the combo index
            ' of cmbValesEn all go to the layout query; the returned table becomes the grid's data
            ' source.
            dtBANCOMER = CLS_LAYOUTS.GetDataACCORvalesDep_(txtinicio.Text.Trim, txtnumsucursal.Text.Trim, txtproducto.Text, txtNumGrupo.Text.Trim, txtempresa.Text, txtnomcliente.Text.Trim, _
            dtpFecArchivo.Value, FiltroEmpresa.Trim, CveTipoNomina.Trim, cmbValesEn.SelectedIndex)
            dgDatos.DataSource = dtBANCOMER
            Label7.Text = "Registros : " & (dtBANCOMER.Rows.Count - 1)
            MessageBox.Show("Informacion seleccionada exitosamente.")
            fec_apl = Year(dtpFecArchivo.Value)
            ' Month and day are padded to two digits, so a file date in month 3, day 5 gives mes
            ' "03" and dia "05".
            If Month(dtpFecArchivo.Value) < 10 Then
                mes = "0" & Month(dtpFecArchivo.Value)
            Else
                mes = Month(dtpFecArchivo.Value)
            End If
            If dtpFecArchivo.Value.Day < 10 Then
                dia = "0" & dtpFecArchivo.Value.Day
            Else
                dia = dtpFecArchivo.Value.Day
            End If

            Label10.Visible = False
            Quitar()
            ' For group "12" and company "007", the name is "C:\A12D7", then the four-digit year,
            ' then "0305.xls". CInt drops the leading zeros, and a non-numeric company raises an
            ' error after the grid has already been filled.
            txtPath2.Text = "C:\A" & txtNumGrupo.Text.Trim & "D" & CInt(txtempresa.Text) & fec_apl & mes & dia & ".xls"
        Catch ex As Exception
            MessageBox.Show("GeneraDatos_ :" & ex.Message)
        End Try
    End Sub

    Private Sub LayOut_()
        ' The writer is opened before the Try, so it is closed explicitly on both the success and
        ' the error path.
        Dim sw As New System.IO.StreamWriter(NomArchivoTXT)
        Dim i As Integer
        Dim dr As DataRow()
        Dim filtro, CadenaDetalle, valor, valor1 As String
        Dim valordbl As Double
        Dim espacio_blanco As String = "                                                  "
        Dim cero As String = "00000000000000000000000000000000000000000000000000"
        filtro = ""
        i = 1
        Try
            dtBANCOMER = CLS_LAYOUTS.GetDataOPAMValesDep_(txtNumGrupo.Text.Trim)
            ' The filter text has field references of the form {sp_LAY_OPAMValesDep_;1.COLUMN}
            ' rewritten to bare column names, and square brackets turned into parentheses, so that
            ' DataTable.Select can evaluate it.
            filtro = mPREFILTRO.Filtro
            filtro = filtro.Replace("{sp_LAY_OPAMValesDep_;1.CLAVE_COMPANIA}", "CLAVE_COMPANIA")
            filtro = filtro.Replace("{sp_LAY_OPAMValesDep_;1.CLAVE_SUCURSAL}", "CLAVE_SUCURSAL")
            filtro = filtro.Replace("[", "(")
            filtro = filtro.Replace("]", ")")
            If (Not dtBANCOMER.Rows Is Nothing) Then
                dr = dtBANCOMER.Select(filtro)
                For Each row In dr
                    ' Each text field is trimmed, padded with spaces and cut to ten characters, so
                    ' "AB12" becomes "AB12" followed by six spaces, and longer values are
                    ' truncated.
                    valor = Convert.ToString(row("NUMCLIENTE")).Trim
                    valor = valor + espacio_blanco
                    valor = Mid(valor, 1, 10)
                    valor1 = Convert.ToString(row("CLAVE_TRABAJADOR")).Trim
                    valor1 = valor1 + espacio_blanco
                    valor1 = Mid(valor1, 1, 10)

                    ' A null total is written as 0. The record line is client, worker key, the
                    ' twelve-character amount from InsertaCaracterEnNumero, and the product
                    ' description, with no separators.
                    valordbl = IIf(Not IsDBNull(row("total")), row("total"), 0)
                    Dim TotalDep As String = CLS_LAYOUTS.InsertaCaracterEnNumero(valordbl, 12, 1, " ")
                    Dim DESCRIPCION As String
                    DESCRIPCION = Convert.ToString(row("DES_PRODUCTO")).Trim
                    DESCRIPCION = DESCRIPCION + espacio_blanco
                    DESCRIPCION = Mid(DESCRIPCION, 1, 10)
                    sw.WriteLine(valor + valor1 + TotalDep + DESCRIPCION)
                Next
            End If
            sw.Close()
            MessageBox.Show("El archivo " & NomArchivoTXT & " se ha generado exitosamente.")
        Catch ex As Exception
            MessageBox.Show("LayOut_ :" & ex.Message)
            sw.Close()
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        btnAceptar.Enabled = False
        btnSalir.Enabled = False
        Try
            NomArchivoXLS = txtPath2.Text.Trim
            ' The old workbook is removed without asking; File.Delete ignores a missing file,
            ' while an empty path raises an error reported below.
            System.IO.File.Delete(NomArchivoXLS)
            ExportaDataGridToExcel(dgDatos)
        Catch ex As Exception
            MessageBox.Show("btnExportar_Click : " & ex.Message)
        Finally
            btnAceptar.Enabled = True
            btnSalir.Enabled = True
        End Try
    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim fila As Integer
        Dim row As DataRow
        Dim column As DataColumn
        Dim classEXCEL As Object
        Dim col, index, registros As Integer
        Dim objEstilo As DataGridTableStyle
        Dim objColumnas As DataGridColumnStyle

        ' Column headers and mapping names are captured for at most 100 grid column styles,
        ' indexes 0 to 99.
        Dim NomCol(99), MapeoCol(99) As String

        Try
            'verificamos que haya datos
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                'otra forma de obtener estilo
                Dim lcFormat As Long
                lcFormat = -4143
                'poniendo la fila desde donde vamos a empezar a escribir en el excel
                fila = 1
                col = 0
                index = 0
                ' Only the first table style defines which columns are exported and in what order;
                ' if it is Nothing, index stays 0 and every row writes no cells.
                If Not Datos.TableStyles(0) Is Nothing Then
                    objEstilo = Datos.TableStyles(0)

                    For Each objColumnas In objEstilo.GridColumnStyles
                        NomCol(index) = objColumnas.HeaderText
                        MapeoCol(index) = objColumnas.MappingName
                        index += 1
                    Next

                End If
                classEXCEL = CreateObject("Excel.Application")

                With classEXCEL
                    .SheetsInNewWorkbook = 1
                    .Workbooks.Add()
                    .Worksheets(1).Select()
                End With

                'iniciamos el escritura de la tabla
                For Each row In CType(Datos.DataSource, DataTable).Rows
                    col = 1
                    registros = 0
                    For col = 0 To index - 1
                        classEXCEL.Cells(fila, col + 1).Value = row(MapeoCol(col))
                    Next
                    fila += 1
                Next
                'exportamos 
                With classEXCEL
                    ' The -4143 constant is passed as the SaveAs file format, and the workbook is
                    ' saved to NomArchivoXLS as set by the export button or the browse dialog.
                    .ActiveWorkbook.SaveAs(NomArchivoXLS, lcFormat, "", "", False, False)
                    .ActiveWorkbook.Close(True)
                    .Quit()
                End With
                MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")
                'liberamos el objeto
                System.Runtime.InteropServices.Marshal.ReleaseComObject(classEXCEL)

            End If
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            If Not classEXCEL Is Nothing Then
                ' Alerts are turned off before Quit so an unsaved workbook does not block Excel
                ' with a prompt, and then the COM reference is released.
                classEXCEL.DisplayAlerts = False
                classEXCEL.Quit()
                System.Runtime.InteropServices.Marshal.ReleaseComObject(classEXCEL)
            End If
        End Try
    End Sub


    Public Sub ExportaDatosToExcel(ByVal Datos As DataGrid)
        Dim fila, col, index, registros As Integer
        Dim row As DataRow
        Dim column As DataColumn
        Dim classEXCEL As Object
        Dim objEstilo As DataGridTableStyle
        Dim objColumnas As DataGridColumnStyle

        Dim NomCol(99), MapeoCol(99) As String

        Try
            'verificamos que haya datos
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                'otra forma de obtener estilo
                Dim lcFormat As Long
                lcFormat = -4143
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                'poniendo la fila desde donde vamos a empezar a escribir en el excel
                fila = 1
                col = 0
                registros = 0
                index = 0
                If Not Datos.TableStyles(0) Is Nothing Then
                    objEstilo = Datos.TableStyles(0)

                    For Each objColumnas In objEstilo.GridColumnStyles
                        NomCol(index) = objColumnas.HeaderText
                        MapeoCol(index) = objColumnas.MappingName
                        index += 1
                    Next

                End If
                classEXCEL = CreateObject("Excel.Application")
                With classEXCEL
                    .SheetsInNewWorkbook = 1
                    .Workbooks.Add()
                    .Worksheets(1).Select()
                    .Worksheets(1).Columns(1).ColumnWidth = 10
                    .Worksheets(1).Columns(2).ColumnWidth = 10
                    .Worksheets(1).Columns(3).ColumnWidth = 10
                    .Worksheets(1).Columns(4).ColumnWidth = 15
                End With


                'iniciamos el escritura de la tabla
                For Each row In CType(Datos.DataSource, DataTable).Rows
                    col = 1
                    registros = 0
                    For col = 0 To index - 1
                        ' Source columns 2, 3 and 4 are skipped, and the rest are packed to the
                        ' left. With seven mapped columns, 0 and 1 go to Excel columns 1 and 2, 5
                        ' goes to column 3, and 6 goes to column 4.
                        If col <> 2 And col <> 3 And col <> 4 Then
                            registros = registros + 1
                            classEXCEL.Cells(fila, registros).Value = row(MapeoCol(col))
                            'Marcamos la columna del monto en formato contable
                            If registros = 3 Then
                                classEXCEL.Cells(fila, registros).NumberFormat = "#,##0.00_);(#,##0.00)"
                            End If
                        End If
                    Next
                    fila += 1
                Next
                'exportamos 
                With classEXCEL
                    .ActiveWorkbook.SaveAs(NomArchivoXLS, lcFormat, "", "", False, False)
                    .ActiveWorkbook.Close(True)
                    .Quit()
                End With
                MessageBox.Show("El archivo " & NomArchivoXLS & " se genero satisfactoriamente")
            End If
        Catch ex As Exception
            MessageBox.Show("ExportaDatosToExcel : " & ex.Message)
            If Not classEXCEL Is Nothing Then
                classEXCEL.DisplayAlerts = False
                classEXCEL.Quit()
            End If
        Finally
            'liberamos el objeto
            If Not classEXCEL Is Nothing Then
                ' Release happens in Finally, so the COM reference is freed on both success and
                ' failure.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(classEXCEL)
            End If
        End Try
    End Sub

    Private Sub cbxArchivoTXT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxArchivoTXT.CheckedChanged
        ' The text-file path can only be edited or browsed while the checkbox is checked.
        btnExaminar.Enabled = cbxArchivoTXT.Checked
        txtPath.Enabled = cbxArchivoTXT.Checked
    End Sub

    Private Sub btnExaminar2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar2.Click
        Me.sfdDestino.FileName = txtPath2.Text
        Me.sfdDestino.Filter = "xls Files (*.xls)|*.xls"
        Me.sfdDestino.FilterIndex = 1
        Me.sfdDestino.RestoreDirectory = True

        ' On cancel, the name falls back to whatever is typed in txtPath2, so NomArchivoXLS always
        ' mirrors the text box after this handler.
        If Me.sfdDestino.ShowDialog() = DialogResult.OK Then
            txtPath2.Text = sfdDestino.FileName
            NomArchivoXLS = txtPath2.Text
        Else
            NomArchivoXLS = txtPath2.Text
        End If
    End Sub

    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        Me.sfdDestino.FileName = txtPath.Text
        Me.sfdDestino.Filter = "txt Files (*.txt)|*.txt"
        Me.sfdDestino.FilterIndex = 1
        Me.sfdDestino.RestoreDirectory = True

        If Me.sfdDestino.ShowDialog() = DialogResult.OK Then
            txtPath.Text = sfdDestino.FileName
            NomArchivoTXT = txtPath.Text
        Else
            ' NomArchivoTXT is likewise synced with txtPath on both branches; LayOut_ writes to
            ' this name.
            NomArchivoTXT = txtPath.Text
        End If
    End Sub

#Region "Atención a ayudas"
    Public Function Ayudas_(ByVal tipoAyuda As Integer)
        ' Only help type 0, the company lookup, is handled; any other value does nothing.
        If tipoAyuda = 0 Then
            dt = CLS_CATALOGOS.GetCatologoCompanias
            row = Funciones.ayudaF4x_(dt, txtempresa.Text, "Ayuda de Empresas", "CLAVE_COMPANIA", "Clave Empresa", "nombre_compania", "Empresa", "", "", "", "")
            ' A non-null row means a company was chosen in the help; its key and name fill the
            ' text boxes and focus moves to the file date.
            If Not row Is Nothing Then
                txtempresa.Text = row("CLAVE_COMPANIA").TRIM
                txtnomcliente.Text = row("nombre_compania").TRIM
                dtpFecArchivo.Focus()
            End If
        End If
    End Function

#End Region
    Private Sub txtempresa_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtempresa.KeyDown
        ' F4 opens the company help from the company text box.
        If e.KeyCode = Keys.F4 Then
            If sender Is txtempresa Then
                Ayudas_(0)
            End If
        End If
    End Sub

    Private Sub SetCatalogosGenerales_()
        ' Companies are limited to those in the logged-in user's profile. Selecting the first one
        ' and calling FiltraPorEmpresa gives FiltroEmpresa and CveTipoNomina their initial values
        ' before any user change.
        dtCOMPANIAS = ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        cmbEmpresa.DataSource = dtCOMPANIAS
        cmbEmpresa.DisplayMember = "nombre_compania"
        cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
        cmbEmpresa.SelectedIndex = 0
        FiltraPorEmpresa()
    End Sub

    Private Sub FiltraPorEmpresa()
        Me.FiltroEmpresa = cmbEmpresa.SelectedValue
        ' The payroll catalog depends on both the user and the selected company, so it is rebuilt
        ' on every company change, and the payroll key resets to the first entry.
        dtTIPONOMINA = ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim)
        cmbNomina.DataSource = dtTIPONOMINA
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0
        CveTipoNomina = cmbNomina.SelectedValue
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If _lcontinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If _lcontinua Then
            CveTipoNomina = cmbNomina.SelectedValue
        End If
    End Sub

    Private Sub Quitar()
        ' Each path control takes the opposite visibility to Label10, so hiding Label10 in
        ' GeneraDatos_ and then calling this shows the .xls path and its browse button.
        Label3.Visible = Not Label10.Visible
        txtPath2.Visible = Not Label10.Visible
        btnExaminar2.Visible = Not Label10.Visible
    End Sub
End Class
End Namespace
