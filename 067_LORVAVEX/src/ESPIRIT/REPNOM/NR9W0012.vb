' Builds a payroll accumulation report in a Windows Forms screen: the user picks a payroll type, a
' period, a concept type, concepts and branches, and the form runs a stored procedure and shows
' the rows in a DataGrid that can then be exported to Excel. On load, catalogs fill the combos and
' checked lists. Picking a payroll type refreshes the current period object and the period list,
' and each period change checks for pending calculations and enables or disables the report and
' export buttons. The radio buttons set the report type code, btnReporte_Click turns the checked
' branches and concepts into SQL fragments held in fields, and SetAcumulados passes those fields
' to the stored procedure.
Namespace ESPIRIT.REPNOM
Public Class NR9W0012
    ''' <summary>
    ''' State shared between handlers: tipo_rpt is written by ValidaCheckSeleccionado, sucursales
    ''' and conceptos are written by btnReporte_Click, and SetAcumulados and ValidaDatos read them
    ''' later, so these steps must run in that order.
    ''' </summary>
    Dim dtACUMULADOS, dtPERIODOS, dtCONCEPTOS, dtMESES, dtBIMESTRES As DataTable
    Dim tipo_rpt, bimestre, seleccion_mesBimAnio, conceptos, tipoPDC, sucursales As String
    Dim lSeleccionado, lSeleccionado2, lSeleccionado3 As Boolean
    Dim da As PROCNASA.DataAccess.DataHelper
    Dim dt As DataTable
    ''' <summary>
    ''' Stays False until loading finishes, so the SelectedValueChanged events raised while
    ''' cmbNomina is bound in SetCatalogosGenerales_ do not run FiltraNomina.
    ''' </summary>
    Dim lContinua As Boolean
    ''' <summary>
    ''' Set by FiltraNomina; its TipoNomina is sent to the stored procedures, so it must be filled
    ''' before a report runs.
    ''' </summary>
    Dim mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO


    Private Sub NR9W0012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Setting the index raises cmbTipoConcepto_SelectedIndexChanged, which loads concepts
        ' once; SetCatalogosGenerales_ then loads them again and checks every item.
        cmbTipoConcepto.SelectedIndex = 0

        Call SetCatalogosGenerales_()
        lContinua = True
    End Sub

    ''' <summary>
    ''' Makes Enter move focus like Tab; a form-level KeyDown only sees keys from focused child
    ''' controls when KeyPreview is enabled.
    ''' </summary>
    Private Sub NR9W0012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Both modes enable the current-period option, but only concepts mode forces it checked; after
    ''' that, tipo_rpt is worked out again from the new radio state.
    ''' </summary>
    Private Sub rbsRPT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbConceptos.CheckedChanged, rbMesBimAnio.CheckedChanged
        If rbConceptos.Checked Then
            rbPeriodoActual.Enabled = True
            rbPeriodoActual.Checked = True
        ElseIf rbMesBimAnio.Checked Then
            rbPeriodoActual.Enabled = True
        End If
        ' Trace: with rbPeriodoActual checked, rbConceptos gives tipo_rpt "P" and rbMesBimAnio
        ' gives "RP".
        Call ValidaCheckSeleccionado()
    End Sub

    ''' <summary>
    ''' Fires on both check and uncheck; when the option is unchecked, ValidaCheckSeleccionado
    ''' leaves tipo_rpt as it was.
    ''' </summary>
    Private Sub rbs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbPeriodoActual.CheckedChanged
        Call ValidaCheckSeleccionado()
    End Sub

    ''' <summary>
    ''' Each button keeps its own toggle flag; seleccionarTodo takes the flag ByVal, so the returned
    ''' value must be stored back or the next click would toggle from the old state.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar2.Click, btnSeleccionar3.Click
        If sender Is btnSeleccionar2 Then
            lSeleccionado2 = seleccionarTodo(lstConceptos, btnSeleccionar2, lSeleccionado2)
        ElseIf sender Is btnSeleccionar3 Then
            lSeleccionado3 = seleccionarTodo(chkLSucursal, btnSeleccionar3, lSeleccionado3)
        End If
    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Try
            If ValidaDatos() Then

                ' Disabling the form blocks repeated clicks while the query runs; Finally
                ' re-enables it even when validation fails or an error is thrown.
                Me.Enabled = False
                ' Example: with branches 01 and 02 checked, armaCadenaSQL returns " AND (t.cve111
                ' IN ('01','02'" and appending "))" closes the fragment that is passed to the
                ' stored procedure as text.
                sucursales = armaCadenaSQL(chkLSucursal, " AND (t.cve111 IN (", "'")
                sucursales &= "))"

                If rbConceptos.Checked Then
                    conceptos = armaCadenaSQL(lstConceptos, " AND (C.cve93 IN (", "'")
                    conceptos &= "))"

                ElseIf rbMesBimAnio.Checked Then


                    If rbPeriodoActual.Checked Then

                        ' In month/bimester mode the fragment is only a quoted list, e.g.
                        ' ('C1','C2'), with no column name or AND in front.
                        conceptos = armaCadenaSQL(lstConceptos, "(", "'")

                        conceptos &= ")"
                    End If

                End If

                ' SetAcumulados reads tipo_rpt, conceptos and sucursales from the fields, so it
                ' has to run after they are built above.
                Call SetAcumulados()

            End If
        Catch ex As Exception
            ' Any error from validation, string building or the report is shown with the handler
            ' name in front, and the form is re-enabled in Finally.
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            Me.Enabled = True
        End Try
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click

        Call ExportaDataGridToExcel(dgDatos)

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCerrar.Click
        ' Disposing the form closes it and releases its controls.
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Order matters: periods need a payroll type value, FiltraNomina needs the payroll combo
    ''' bound, and concepts need the type code taken from cmbTipoConcepto.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNomina
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Fills periods using the payroll type value selected right after binding; FiltraNomina
        ' below fills them again.
        FiltraPeriodos()


        chkLSucursal.DataSource = CLS_CATALOGOS.GetCatalogoSucursales
        chkLSucursal.DisplayMember = "nombre_sucursal"
        chkLSucursal.ValueMember = "CLAVE_SUCURSAL"
        ' Every branch starts checked, so a first report covers all branches unless the user
        ' unchecks some.
        Call CheckAllListItems(chkLSucursal)
        Call FiltraNomina()
        ' Only the first character of the combo text is used as the concept type code for the
        ' catalog query.
        tipoPDC = Mid(cmbTipoConcepto.Text, 1, 1)
        dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosPDC(tipoPDC, "", "")
        SetTablasMesBim()
        lstConceptos.DataSource = dtCONCEPTOS
        lstConceptos.DisplayMember = "clave_nombre"
        lstConceptos.ValueMember = "CLAVE_CONCEPTO"
        Call CheckAllListItems(lstConceptos)

    End Sub

    Private Sub SetAcumulados()

        ' An empty table style is added after binding; ExportaDataGridToExcel reads TableStyles(0)
        ' to find the columns it writes.
        Dim Estilo As New DataGridTableStyle
        ' Clearing first keeps a single style per run, so TableStyles(0) is always the one added
        ' here.
        dgDatos.TableStyles.Clear()

        If rbConceptos.Checked Then
            ' Year 2010 and month and bimester 1 are passed as fixed values; only the period text,
            ' the concept and branch fragments and the payroll type come from the form.
            dtACUMULADOS = GetAcumuladosXConcepto(tipo_rpt, 2010, 1, 1, cmbPeriodos.Text.Trim, conceptos, mPERIODO.TipoNomina.ToString.Trim, sucursales)

        ElseIf rbMesBimAnio.Checked Then
            If rbPeriodoActual.Checked Then
                ' Only report type "RP" runs a query in this mode; for any other code dtACUMULADOS
                ' is left as it was.
                If tipo_rpt = "RP" Then
                    dtACUMULADOS = GetAcumuladosXConceptoResPeriodo(tipo_rpt, cmbPeriodos.Text.Trim, conceptos, mPERIODO.TipoNomina.ToString.Trim, sucursales)
                End If
            End If
        End If

        If dtACUMULADOS.Rows.Count > 0 Then

            dgDatos.DataSource = dtACUMULADOS
            btnExportar.Enabled = True

            ' Selects the first row so the grid opens on the first result.
            dgDatos.Select(0)
            dgDatos.TableStyles.Add(Estilo)


            If rbConceptos.Checked Then
                ' Concepts mode shows one row fewer than the table holds; e.g. 11 rows displays
                ' "Registros: 10".
                Label14.Text = "Registros: " & dtACUMULADOS.Rows.Count - 1
            Else
                Label14.Text = "Registros: " & dtACUMULADOS.Rows.Count
            End If

        Else
            ' On an empty result the grid is unbound and export is turned off, so the export
            ' button cannot reach an empty grid.
            dgDatos.DataSource = Nothing
            btnExportar.Enabled = False
            Label14.Text = "Registros: 0"

        End If


    End Sub

    ''' <summary>
    ''' Rebuilds two lookup tables from scratch on each call, both with string columns Descripcion
    ''' and Valor: twelve months and six bimesters.
    ''' </summary>
    Private Sub SetTablasMesBim()

        dtMESES = New DataTable
        dtBIMESTRES = New DataTable

        Dim dc As DataColumn

        dc = New DataColumn("Descripcion")
        dc.DataType = GetType(String)
        dtMESES.Columns.Add(dc)
        dc = New DataColumn("Valor")
        dc.DataType = GetType(String)
        dtMESES.Columns.Add(dc)


        dc = New DataColumn("Descripcion")
        dc.DataType = GetType(String)
        dtBIMESTRES.Columns.Add(dc)
        dc = New DataColumn("Valor")
        dc.DataType = GetType(String)
        dtBIMESTRES.Columns.Add(dc)

        Dim dr As DataRow
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Enero"
        dr("Valor") = "Enero"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Febrero"
        dr("Valor") = "febrero"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Marzo"
        dr("Valor") = "marzo"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Abril"
        dr("Valor") = "abril"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Mayo"
        dr("Valor") = "mayo"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Junio"
        dr("Valor") = "junio"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Julio"
        dr("Valor") = "julio"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Agosto"
        dr("Valor") = "agosto"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Septiembre"
        dr("Valor") = "septiembre"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Octubre"
        dr("Valor") = "octubre"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Noviembre"
        dr("Valor") = "noviembre"
        dtMESES.Rows.Add(dr)
        dr = dtMESES.NewRow()
        dr("Descripcion") = "Diciembre"
        dr("Valor") = "diciembre"
        dtMESES.Rows.Add(dr)

        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 1"
        dr("Valor") = "bimestre_1"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 2"
        dr("Valor") = "bimestre_2"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 3"
        dr("Valor") = "bimestre_3"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 4"
        dr("Valor") = "bimestre_4"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 5"
        dr("Valor") = "bimestre_5"
        dtBIMESTRES.Rows.Add(dr)
        dr = dtBIMESTRES.NewRow()
        dr("Descripcion") = "Bimestre 6"
        dr("Valor") = "bimestre_6"
        dtBIMESTRES.Rows.Add(dr)

    End Sub

    ''' <summary>
    ''' Copies the bound DataTable into a new Excel workbook through late-bound COM automation: row
    ''' 1 holds header descriptions and each later row holds one data row. Columns follow the grid's
    ''' first table style.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)

        Dim xlxApp As Object = Nothing
        Dim fila As Integer = 1
        Dim rowDT As DataRow
        Dim dcDT As DataColumn

        Try
            ' With no bound data there is nothing to export, so the user is warned and no Excel
            ' process is started.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Arrays hold indexes 0 to 200, so a style with more than 201 columns throws inside
            ' the loop and ends in the Catch.
            Dim columnas(200) As String
            Dim dGridColumnas(200) As String
            Dim i As Integer = 0
            Dim iCol As Integer = 0

            If Datos.TableStyles(0) IsNot Nothing Then
                Dim estilo As DataGridTableStyle = Datos.TableStyles(0)
                Dim col As DataGridColumnStyle
                ' Keeps each header text and its MappingName at the same index; i ends up as the
                ' column count used by both write loops.
                For Each col In estilo.GridColumnStyles
                    columnas(i) = col.HeaderText
                    dGridColumnas(i) = col.MappingName
                    i = i + 1
                Next
            End If

            ' Late binding by ProgID needs Excel installed; if it is missing, CreateObject throws
            ' and the Catch shows the message.
            xlxApp = CreateObject("Excel.Application")
            With xlxApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' The message box waits for the user before any cells are written.
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End With

            Dim cveConcepto As String
            Dim txtDescripcion As String
            For iCol = 0 To i - 1
                'titulo (descripcion del campo)
                cveConcepto = columnas(iCol)
                ' Looks up each header as a concept key, with single quotes doubled; e.g. header
                ' "A1" with txt79 "Base " becomes "A1-Base" after Trim.
                dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select txt79 from dbENC49 where (cve93 = '" & Replace(cveConcepto, "'", "''") & "')", gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then
                    ' If no row matches, the header text itself is used as the title.
                    txtDescripcion = cveConcepto
                Else

                    txtDescripcion = cveConcepto & "-" & dt.Rows(0)("txt79")
                    txtDescripcion = txtDescripcion.Trim
                End If
                ' Excel cells start at 1, so grid column 0 is written to column 1.
                xlxApp.Cells(fila, iCol + 1).Value = txtDescripcion
            Next
            fila = fila + 1
            'data
            For Each rowDT In CType(Datos.DataSource, DataTable).Rows
                iCol = 1 ' Excel start in 1, not in 0
                Dim colDT As Integer = 0
                ' For each data row, values are read by the MappingName saved earlier, in the same
                ' column order as the headers.
                For iCol = 0 To i - 1
                    'columns of data
                    xlxApp.Cells(fila, iCol + 1).Value = rowDT(dGridColumnas(iCol).Trim())
                Next
                fila = fila + 1
            Next
            ' Excel is shown only after every cell is written. On success it is not quit, so the
            ' workbook stays open for the user.
            xlxApp.Visible = True

        Catch ex As Exception
            ' On failure the half-filled workbook is closed; turning alerts off stops Quit from
            ' asking to save it.
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
            If xlxApp IsNot Nothing Then
                Try
                    xlxApp.DisplayAlerts = False
                    xlxApp.Quit()
                Catch
                End Try
            End If
        Finally
            If xlxApp IsNot Nothing Then
                ' Releases the COM reference on every path so this process stops holding Excel; on
                ' success Excel keeps running because Quit was not called.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlxApp)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Repeats the export's header scan and per-column description lookup without opening Excel;
    ''' each description is built in a local variable.
    ''' </summary>
    Public Sub DescripcionConceptos(ByVal Datos As DataGrid)

        Dim fila As Integer = 1
        Dim rowDT As DataRow
        Dim dcDT As DataColumn

        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim columnas(200) As String
            Dim dGridColumnas(200) As String
            Dim i As Integer = 0
            Dim iCol As Integer = 0

            If Datos.TableStyles(0) IsNot Nothing Then
                Dim estilo As DataGridTableStyle = Datos.TableStyles(0)
                Dim col As DataGridColumnStyle
                For Each col In estilo.GridColumnStyles
                    columnas(i) = col.HeaderText
                    dGridColumnas(i) = col.MappingName
                    i = i + 1
                Next
            End If


            'para la descripcion de los conceptos
            Dim cveConcepto As String
            Dim txtDescripcion As String
            For iCol = 0 To i - 1
                'titulo (descripcion del campo)
                cveConcepto = columnas(iCol)
                dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable("select txt79 from dbENC49 where (cve93 = '" & Replace(cveConcepto, "'", "''") & "')", gCONFIG.CONN_STRING_BOOK)
                If dt.Rows.Count = 0 Then
                    txtDescripcion = cveConcepto
                Else

                    txtDescripcion = cveConcepto & "-" & dt.Rows(0)("txt79")
                    txtDescripcion = txtDescripcion.Trim
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("DescripcionConceptos : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Joins the values of the checked items as quoted, comma-separated text after the given
    ''' prefix; with nothing checked it returns a single space and the prefix is left out.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String, ByVal caracter As String) As String
        Dim cad As String = " "
        If clb.CheckedItems.Count > 0 Then
            cad = campo
            Dim col As CheckedListBox.CheckedItemCollection = clb.CheckedItems
            Dim i As Integer
            For i = 0 To col.Count - 1
                ' Each checked item is made the selected item so that SelectedValue returns its
                ' ValueMember field; this leaves the selection on the last checked item.
                clb.SelectedItem = col(i)
                ' Doubling single quotes keeps a value inside its quotes in the SQL text.
                cad &= caracter & Replace(clb.SelectedValue.ToString.Trim, "'", "''") & caracter & ","

            Next
            ' Removes the trailing comma; e.g. " IN ('A','B'," becomes " IN ('A','B'".
            cad = Mid(cad, 1, Len(cad) - 1)

        End If
        Return cad
    End Function

    ''' <summary>
    ''' Flips the passed flag, sets every item to the new state, relabels the button for the next
    ''' click and returns the new flag for the caller to store.
    ''' </summary>
    Public Function seleccionarTodo(ByVal clb As CheckedListBox, ByVal btn As Button, ByVal lseleccion As Boolean) As Boolean
        lseleccion = Not lseleccion
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemChecked(i, lseleccion)
        Next
        If lseleccion Then
            btn.Text = "Deselecionar Todo"
        Else
            btn.Text = "Selecionar Todo"
        End If
        Return lseleccion
    End Function

    ''' <summary>
    ''' Runs sp_RPT_AcumuladosxConcepto on an open connection and fills a new DataTable with its
    ''' result.
    ''' </summary>
    Private Function GetAcumuladosXConcepto(ByVal TipoRPT As String,
                                 ByVal Anio As Integer,
                                 ByVal Mes As String,
                                 ByVal Bimestre As String,
                                 ByVal Periodo As String,
                                 ByVal Conceptos As String,
                                 ByVal TipoNomina As String,
                                 ByVal Sucursales As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        dt = New DataTable()

        Try

            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            ' SqlCommand.CommandTimeout is counted in seconds.
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_RPT_AcumuladosxConcepto"
            cm.Parameters.Add("@tipo_rpt", TipoRPT)
            cm.Parameters.Add("@anio", Anio)
            cm.Parameters.Add("@mes", Mes)
            cm.Parameters.Add("@bimestre", Bimestre)
            cm.Parameters.Add("@periodo", Periodo)
            cm.Parameters.Add("@conceptos", Conceptos)
            cm.Parameters.Add("@TipoNomina", TipoNomina)
            cm.Parameters.Add("@Sucursales", Sucursales)

            da = New SqlClient.SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            ' Errors are shown and an empty table is returned, so SetAcumulados sees zero rows and
            ' clears the grid.
            MessageBox.Show("GetAcumuladosXConcepto : " & ex.Message)
            Return New DataTable
        Finally
            ' Finally runs after the return value is taken; it closes and disposes the connection,
            ' command and adapter whichever path was taken.
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as GetAcumuladosXConcepto, calling sp_RPT_AcumuladosxConceptoResPeriodo with
    ''' period, concepts, payroll type and branches only.
    ''' </summary>
    Private Function GetAcumuladosXConceptoResPeriodo(ByVal TipoRPT As String,
                                 ByVal Periodo As String,
                                 ByVal Conceptos As String,
                                 ByVal TipoNomina As String,
                                 ByVal Sucursales As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        dt = New DataTable()

        Try

            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_RPT_AcumuladosxConceptoResPeriodo"
            cm.Parameters.Add("@tipo_rpt", TipoRPT)
            cm.Parameters.Add("@periodo", Periodo)
            cm.Parameters.Add("@conceptos", Conceptos)
            cm.Parameters.Add("@TipoNomina", TipoNomina)
            cm.Parameters.Add("@Sucursales", Sucursales)

            da = New SqlClient.SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetAcumuladosXConcepto : " & ex.Message)
            Return New DataTable
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Same pattern, calling sp_RPT_AcumuladosxMesBimAnio with a year and a month or bimester
    ''' selection. The Catch has no Return, so on failure the function returns Nothing, not an empty
    ''' table.
    ''' </summary>
    Private Function GetAcumuladosXMesBimAnio(ByVal TipoRPT As String,
                                 ByVal Anio As Integer,
                                 ByVal Seleccion As String,
                                 ByVal Conceptos As String,
                                 ByVal TipoNomina As String,
                                 ByVal Sucursales As String) As DataTable

        Dim dt As DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        dt = New DataTable()

        Try

            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand()
            cm.Connection = cn
            cm.CommandTimeout = 30000
            cm.CommandType = CommandType.StoredProcedure
            cm.CommandText = "sp_RPT_AcumuladosxMesBimAnio"
            cm.Parameters.Add("@tipo_rpt", TipoRPT)
            cm.Parameters.Add("@anio", Anio)
            cm.Parameters.Add("@seleccion", Seleccion)
            cm.Parameters.Add("@conceptos", Conceptos)
            cm.Parameters.Add("@TipoNomina", TipoNomina)
            cm.Parameters.Add("@Sucursales", Sucursales)

            da = New SqlClient.SqlDataAdapter(cm)
            da.Fill(dt)

            Return dt

        Catch ex As Exception
            MessageBox.Show("GetAcumuladosXMesBimAnio : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Filters key presses: code 8 (backspace) always passes; any other key is kept only if its
    ''' character appears in ano, otherwise 0 is returned. E.g. ano "0123456789" with key 65 returns
    ''' 0.
    ''' </summary>
    Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short

        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
            Exit Function
        End If

        If InStr(ano, Chr(KeyAscii)) = 0 Then
            SoloNumeros = 0
        Else
            SoloNumeros = KeyAscii
        End If

    End Function

    ''' <summary>
    ''' Checks run in order and the first failure shows its message and returns False; only when all
    ''' pass does it return True and let the report run.
    ''' </summary>
    Public Function ValidaDatos() As Boolean
        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand

        If chkLSucursal.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If rbPeriodoActual.Checked = False Then
            MessageBox.Show("El año se encuentra mal capturado", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If rbMesBimAnio.Checked = True Then
            MessageBox.Show("Debe seleccionar un Mes o Bimestre", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If lstConceptos.CheckedItems.Count = 0 Then
            MessageBox.Show("Debe seleccionar un concepto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' For period reports it checks that the period's calculation table exists; e.g. period
        ' text "X12" queries [dtX12NOMI], with any ] doubled so the name stays inside the
        ' brackets.
        If tipo_rpt = "P" Or tipo_rpt = "RP" Then
            Dim nper As String = cmbPeriodos.Text.Trim
            Dim sSQLL As String
            Try
                sSQLL = "select top 1 clave_trabajador from [dt" & Replace(nper.Trim, "]", "]]") & "NOMI] "

                cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                cn.Open()
                cmd = New SqlClient.SqlCommand()
                cmd.Connection = cn
                cmd.CommandTimeout = 500
                cmd.CommandType = CommandType.Text
                cmd.CommandText = sSQLL
                ' The command is used only as an existence test: if the table is missing,
                ' execution throws and the Catch reports that no calculation exists for the
                ' period.
                cmd.ExecuteNonQuery()
                cn.Close()
                cmd.Dispose()
                cn.Dispose()
            Catch ex As Exception
                cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                cn.Dispose()
                MessageBox.Show("No existe calculo del periodo: " & nper.Trim)
                Return False

            End Try
        End If
        Return True

    End Function

    ''' <summary>
    ''' Reloads concepts for the new type code; unlike loading, this handler does not check the new
    ''' items, so the user must select concepts again.
    ''' </summary>
    Private Sub cmbTipoConcepto_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoConcepto.SelectedIndexChanged
        tipoPDC = Mid(cmbTipoConcepto.Text, 1, 1)
        dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosPDC(tipoPDC, "", "")
        lstConceptos.DataSource = dtCONCEPTOS
        lstConceptos.DisplayMember = "clave_nombre"
        lstConceptos.ValueMember = "CLAVE_CONCEPTO"
    End Sub

    ''' <summary>
    ''' Refreshes mPERIODO from the selected payroll type only when the combo is already bound, then
    ''' refreshes the period list for that type.
    ''' </summary>
    Private Sub FiltraNomina()
        Dim dtTempCONCEPTOS As DataTable = Me.cmbNomina.DataSource
        If dtTempCONCEPTOS IsNot Nothing Then mPERIODO = CLS_PERIODO.GetPeriodoActual(Me.cmbNomina.SelectedValue)
        FiltraPeriodos()
    End Sub


    ''' <summary>
    ''' tipo_rpt changes only while rbPeriodoActual is checked: "P" by default and "RP" in
    ''' month/bimester mode; the period combo is enabled at the same time.
    ''' </summary>
    Private Sub ValidaCheckSeleccionado()

        If rbPeriodoActual.Checked Then
            tipo_rpt = "P"
            cmbPeriodos.Enabled = True

            If rbMesBimAnio.Checked Then
                tipo_rpt = "RP"

            End If
        End If

    End Sub

    ''' <summary>
    ''' Ignored until Load sets lContinua, so binding during setup does not trigger FiltraNomina.
    ''' </summary>
    Private Sub cmbNomina_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedValueChanged
        If lContinua Then
            Call FiltraNomina()
        End If
    End Sub

    ''' <summary>
    ''' Marks every item of the list as checked, item by item.
    ''' </summary>
    Private Sub CheckAllListItems(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)

        Next

    End Sub

    ''' <summary>
    ''' Setting SelectedIndex to 0 throws on an empty list, so it is set only when
    ''' GetPeriodosByTipoNomina returns a row. Setting it fires ValidaCalculo.
    ''' </summary>
    Private Sub FiltraPeriodos()
        dtPERIODOS = CLS_PERIODO.GetPeriodosByTipoNomina(Me.cmbNomina.SelectedValue)
        Me.cmbPeriodos.DataSource = dtPERIODOS
        Me.cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        If dtPERIODOS IsNot Nothing AndAlso dtPERIODOS.Rows.Count > 0 Then Me.cmbPeriodos.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' When the catalog call returns False for the payroll type and period, report and export are
    ''' disabled until a period without pending calculations is picked.
    ''' </summary>
    Private Sub ValidaCalculo()
        If Not CLS_CATALOGOS.GetCalculoPendienteByPeriodo(Me.cmbNomina.SelectedValue, Me.cmbPeriodos.Text.Trim, "") Then
            Me.btnReporte.Enabled = False
            Me.btnExportar.Enabled = False
            MessageBox.Show("En este periodo existen conceptos sin calcular" & vbCrLf & "debe realizar un calculo general o individual", "Proceso Abortado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            Me.btnReporte.Enabled = True
            Me.btnExportar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on every index change, including the one FiltraPeriodos sets in code, so the buttons
    ''' always match the period shown.
    ''' </summary>
    Private Sub cmbPeriodos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        Call ValidaCalculo()

    End Sub


End Class
End Namespace
