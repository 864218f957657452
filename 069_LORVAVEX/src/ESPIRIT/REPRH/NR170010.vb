' Lets the user choose a company, payroll type, date range or full range, personnel status,
' branches and grouping values, and from these builds two condition strings that load the
' candidate workers. The loaded workers start in dtgTrab2, the list that will be reported, while
' dtgTrab1 holds an empty table with the same columns. The four move buttons shift rows between
' the two tables, and txtClave filters dtgTrab1 by key prefix. On accept, the worker keys left in
' dtgTrab2 are written through stored procedures together with the current filters, and NR170010_R
' is shown in a CR_VISOR dialog with the grouping text as a parameter. The lContinua flag stays
' False during the first load, so change handlers fired by code do not reload workers before
' FiltraPorEmpresa makes its own call.
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.REPRH
Public Class NR170010
    Inherits System.Windows.Forms.Form

    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow

    ''' <summary>
    ''' Per-company catalogs: dtCOMPANIAS feeds cmbEmpresa and dtSUCURSALES feeds chkSucursales. The
    ''' department, cost-centre and position tables are swapped into chkAgrupado according to the
    ''' grouping choice.
    ''' </summary>
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Public cmbOpcionSeleccionada As String = ""
    Dim CadenaFiltroOriginal As String
    Dim CadenaFiltro As String
    Dim CadenaFiltro2 As String
    ''' <summary>
    ''' Grouping condition built by FiltraTrabajadores; for a grouping index outside 0 to 4 it keeps
    ''' whatever value it held before.
    ''' </summary>
    Dim CadenaAgrupado As String

    ''' <summary>
    ''' Gate for the change handlers: False until the first company load completes, and left False
    ''' when the user has no companies, so handlers that check it never query workers in that case.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Key of the selected company, set by FiltraPorEmpresa and passed to every per-company catalog
    ''' and worker query.
    ''' </summary>
    Dim FiltroEmpresa As String

    Private Sub NR170010_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        'CARGA CATALOGOS
        Dim miLista As ComboBox = New ComboBox

        SetCatalogosGenerales_()

    End Sub


#Region " Catalogos Generales "

    ''' <summary>
    ''' Styles both grids before any data is bound. It then either loads the first company's
    ''' catalogs and workers or, when the user has no companies, disables every filter and the
    ''' accept button.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        SetTableStyle1_()
        SetTableStyle2_()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then

            cmbEmpresa.Enabled = True


            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"

            ' Any SelectedIndexChanged raised while binding and selecting here finds lContinua
            ' still False, so the company load runs only once, through the FiltraPorEmpresa call
            ' below.
            cmbEmpresa.SelectedIndex = 0

            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            dtpFechaIni.Enabled = True
            dtpFechaFin.Enabled = True
            chkTotal.Enabled = True
            cmbAgrupar.Enabled = True
            txtClave.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion4.Enabled = True
            btnCargaTodos.Enabled = True
            btnCargaUno.Enabled = True
            btnQuitaUno.Enabled = True
            btnQuitaTodos.Enabled = True
            btnAceptar.Enabled = True

            FiltraPorEmpresa()

            ' Set only after FiltraPorEmpresa, so that the control changes it makes do not trigger
            ' extra reloads.
            lContinua = True

        Else
            ' si no hay empresas deshabilito los filtros
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            dtpFechaIni.Enabled = False
            dtpFechaFin.Enabled = False
            chkTotal.Enabled = False
            cmbAgrupar.Enabled = False
            txtClave.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion4.Enabled = False
            btnCargaTodos.Enabled = False
            btnCargaUno.Enabled = False
            btnQuitaUno.Enabled = False
            btnQuitaTodos.Enabled = False
            btnAceptar.Enabled = False
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Enter moves focus forward as Tab would.
    ''' </summary>
    Private Sub NR170010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub


    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim ClaveTrab As String = ""
        Dim ClaveSuc As String
        Dim x As Integer
        Dim sqlConn As SqlClient.SqlConnection
        Dim sqlCmd As SqlClient.SqlCommand
        Dim dtTrab2 As DataTable
        Dim ClaveTr As String
        Dim filtro As String
        Dim selectedItems As CheckedListBox.CheckedItemCollection

        Try
            ' Both buttons stay disabled until Finally, so the steps cannot be started twice.
            ' Finally also restores the cursor and releases the connection when a step throws.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False

            Cursor.Current = Cursors.WaitCursor

            ClaveTrab = ""

            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            sqlCmd = New SqlCommand
            sqlCmd.Connection = sqlConn
            ' CommandTimeout is in seconds, so each call may run for up to 30000 s.
            sqlCmd.CommandTimeout = 30000
            'primera inserccion para truncar la tabla destino
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.CommandText = "sp_rpt_ResguardoCreaDatosGeneralesP0_"
            sqlCmd.Parameters.Add("@operacion", "C")
            sqlCmd.Parameters.Add("@clave_trabajador", "")
            x = sqlCmd.ExecuteNonQuery
            sqlCmd.Parameters.Clear()

            ' Only the rows still in dtgTrab2 are inserted; workers moved to dtgTrab1 are left
            ' out. An empty list inserts nothing and still runs P1.
            For Each rw As DataRow In (DirectCast(dtgTrab2.DataSource, DataTable)).Rows
                ClaveTr = rw.Item("CLAVE_TRABAJADOR")

                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandText = "sp_rpt_ResguardoCreaDatosGeneralesP0_"
                sqlCmd.Parameters.Add("@operacion", "I")
                sqlCmd.Parameters.Add("@clave_trabajador", ClaveTr)

                x = sqlCmd.ExecuteNonQuery
                sqlCmd.Parameters.Clear()
            Next

            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.CommandText = "sp_rpt_ResguardoCreaDatosGeneralesP1_"
            sqlCmd.Parameters.Add("@CLAVE_EMPRESA", FiltroEmpresa.Trim())
            sqlCmd.Parameters.Add("@TIPO_NOMINA", cmbNomina.SelectedValue)
            sqlCmd.Parameters.Add("@FECHA_I", dtpFechaIni.Value)
            sqlCmd.Parameters.Add("@FECHA_F", dtpFechaFin.Value)
            ' Uses the same SI/NO mapping as FiltraTrabajadores, so the report and the grid agree
            ' on whether the dates limit the range.
            sqlCmd.Parameters.Add("@RANGO_TOTAL", IIf(chkTotal.Checked, "SI", "NO"))
            sqlCmd.Parameters.Add("@FILTRO_GENERAL", CadenaFiltro.Trim)
            sqlCmd.Parameters.Add("@FILTRO_AGRUPAR", CadenaAgrupado.Trim)
            sqlCmd.Parameters.Add("@PERSONAL", cmbPersonal.Text.Trim)
            x = sqlCmd.ExecuteNonQuery
            sqlCmd.Parameters.Clear()

            ' The report reads what P1 prepared, and the grouping text selects its grouping field.
            ' The viewer and the report are disposed once the modal dialog closes.
            Dim rpt As LORVAVEX.NR170010_R = New LORVAVEX.NR170010_R()
            rpt.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            Dim visor As CR_VISOR = New CR_VISOR()
            visor.ReporteLogon(rpt)
            visor.crvVisor.ReportSource = rpt
            visor.ShowDialog()
            visor.Dispose()
            rpt.Dispose()


        Catch ex As Exception
            ' A failure in any server step or in the report is shown with the method name, and the
            ' steps after it are skipped.
            MessageBox.Show("btnAceptar_Click  : " + ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
            sqlConn.Close()
            If Not sqlCmd Is Nothing Then sqlCmd.Dispose()
            sqlConn.Dispose()
        End Try

    End Sub

#Region "Metodos "

    ''' <summary>
    ''' Binds a checked list to a catalog. The SelectedValue that FiltraTrabajadores reads later
    ''' comes from the value column.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, _
                                    ByVal dt As DataTable, _
                                    ByVal display As String, ByVal value As String)

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function

    ''' <summary>
    ''' Toggles the branch or grouping list, whichever matches the button that raised the click,
    ''' then reloads the workers at once without checking lContinua.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles btnSeleccion2.Click, btnSeleccion4.Click

        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If

        FiltraTrabajadores()

    End Sub


    ''' <summary>
    ''' The toggle is keyed on the button caption. When nothing is checked or the caption starts
    ''' with S, every item is checked and each uppercase S in the caption becomes Des; otherwise
    ''' every item is unchecked and Des becomes S. For example, a caption Sel turns into Desel and
    ''' then back into Sel, and a lowercase s is left as it is.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, _
                            ByVal opcion As Integer)

        Dim letra As String
        letra = Mid(boton.Text, 1, 1)
        ' An empty selection always leads to checking every item, whatever the caption shows.
        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub

    ''' <summary>
    ''' Marks every item as checked; on an empty list the loop does not run.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim j As Integer
        For j = 0 To chkList.Items.Count - 1

            chkList.SetItemCheckState(j, CheckState.Checked)
            chkList.SetItemChecked(j, True)
        Next
    End Sub

    ''' <summary>
    ''' The reverse of CheckListItems_, clearing every check.
    ''' </summary>
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim j As Integer
        For j = 0 To chkList.Items.Count - 1

            chkList.SetItemCheckState(j, CheckState.Unchecked)
            chkList.SetItemChecked(j, False)
        Next
    End Sub

    ''' <summary>
    ''' Changing the grouping rebinds chkAgrupado and, once loading has ended, reloads the workers,
    ''' so CadenaAgrupado is rebuilt together with cmbOpcionSeleccionada.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged

        ' Each named grouping rebinds chkAgrupado to its own catalog with all items checked. Any
        ' other text unchecks the list and disables it and its button.
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True

        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim()
        If lContinua Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' Adds a single key column to the first table style that already exists on dtgTrab1, and makes
    ''' the style read-only without row headers. If the grid has no table style, the indexing throws
    ''' and the error is only shown in a message box.
    ''' </summary>
    Private Sub SetTableStyle1_()
        Dim TableStyle As DataGridTableStyle
        Dim GridColumnStyleCve As DataGridTextBoxColumn

        Try
            TableStyle = dtgTrab1.TableStyles(0)

            GridColumnStyleCve = New DataGridTextBoxColumn
            GridColumnStyleCve.MappingName = "CLAVE_TRABAJADOR"
            GridColumnStyleCve.HeaderText = "Trabajador"
            GridColumnStyleCve.Alignment = HorizontalAlignment.Left
            GridColumnStyleCve.Width = 92
            GridColumnStyleCve.NullText = ""
            TableStyle.GridColumnStyles.Add(GridColumnStyleCve)

            TableStyle.ReadOnly = True
            TableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle1_ : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Gives dtgTrab2 the same layout as dtgTrab1, so a row looks the same in either grid after a
    ''' move.
    ''' </summary>
    Private Sub SetTableStyle2_()
        Dim TableStyle As DataGridTableStyle
        Dim GridColumnStyleCve As DataGridTextBoxColumn

        Try
            TableStyle = dtgTrab2.TableStyles(0)

            GridColumnStyleCve = New DataGridTextBoxColumn
            GridColumnStyleCve.MappingName = "CLAVE_TRABAJADOR"
            GridColumnStyleCve.HeaderText = "Trabajador"
            GridColumnStyleCve.Alignment = HorizontalAlignment.Left
            GridColumnStyleCve.Width = 92
            GridColumnStyleCve.NullText = ""
            TableStyle.GridColumnStyles.Add(GridColumnStyleCve)

            TableStyle.ReadOnly = True
            TableStyle.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle2_ : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds both condition strings from the controls and reloads the candidate workers,
    ''' replacing both grids, so rows moved by hand are discarded. The loaded table goes to dtgTrab2
    ''' so that every match starts selected, and an empty copy with the same columns goes to
    ''' dtgTrab1 to receive the rows taken out of the selection.
    ''' </summary>
    Private Sub FiltraTrabajadores()

        CadenaFiltro = ""

        Dim dt As DataTable
        Dim dt1 As DataTable

        'filtro por sucursal

        Dim Champ As String = "T.cve111"
        Dim selectedItems As CheckedListBox.CheckedItemCollection = chkSucursales.CheckedItems

        Dim Clave As String
        Dim int As Integer
        Dim CadenaBol As String

        ' Builds an IN list of the checked branch values; for example, keys 01 and 03 give
        ' (T.cve111 in ('01','03')). When nothing is checked, the list holds a single empty string
        ' rather than nothing at all.
        If selectedItems.Count > 0 Then
            CadenaBol = "(" + Champ + " in ("
            For i As Integer = 0 To selectedItems.Count - 1
                ' Selecting each checked item is how its value is read through SelectedValue. It
                ' also moves the list's selection, leaving the last checked item selected.
                chkSucursales.SelectedItem = selectedItems(i)
                Clave = chkSucursales.SelectedValue.ToString.Trim
                CadenaBol += "'" + Clave + "'"
                If i < selectedItems.Count - 1 Then
                    CadenaBol += ","
                End If
            Next
            CadenaBol += "))"
        Else

            CadenaBol = "(" + Champ + " in (''))"

        End If

        ' se continua con el filtro por tipo de agrupacion('Departamento', 'Centro de Costo', 'Puesto')

        If cmbAgrupar.SelectedIndex = 0 Then
            Champ = "T.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            Champ = "T.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            Champ = "T.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            Champ = "T.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            Champ = "T.cve340"

        End If

        ' Indexes 0 to 2 build an IN list from the checked items of chkAgrupado in the same way as
        ' the branch list; for example, index 0 gives (T.cve109 in ('A','B')). Indexes 3 and 4
        ' only require the chosen column to be non-empty, and index 3 reuses the branch column.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then

            selectedItems = chkAgrupado.CheckedItems
            If selectedItems.Count > 0 Then
                CadenaAgrupado = "(" + Champ + " in ("
                For i As Integer = 0 To selectedItems.Count - 1
                    chkAgrupado.SelectedItem = selectedItems(i)
                    Clave = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado += "'" + Clave + "'"
                    If i < selectedItems.Count - 1 Then
                        CadenaAgrupado += ","
                    End If
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = "(" + Champ + " in (''))"
            End If

        ElseIf cmbAgrupar.SelectedIndex = 3 Then

            CadenaAgrupado = "(" + Champ + " <> '')"

        ElseIf cmbAgrupar.SelectedIndex = 4 Then

            CadenaAgrupado = "(" + Champ + " <> '')"

        End If

        ' se continua con el filtro por personal ('Activo', 'No Activo', 'Ambos')
        If cmbPersonal.SelectedIndex = 0 Then

            ' Personnel index 0 adds the SI condition and index 1 the NO condition. Index 2 adds
            ' only a space, so both states pass. Each condition starts with AND so it can follow
            ' the branch list.
            CadenaFiltro += " AND (T.cve343 = 'SI') "

        ElseIf cmbPersonal.SelectedIndex = 1 Then

            CadenaFiltro += " AND (T.cve343 = 'NO') "

        ElseIf cmbPersonal.SelectedIndex = 2 Then

            CadenaFiltro += " "

        End If

        ' The branch list comes first and the status condition after it. For example, two branches
        ' with index 0 give (T.cve111 in ('01','03')) AND (T.cve343 = 'SI').
        CadenaFiltro = CadenaBol + CadenaFiltro

        CadenaFiltroOriginal = CadenaFiltro

        ' The grouping condition is passed as a separate argument instead of being appended to
        ' CadenaFiltro.
        dt1 = CLS_CATALOGOS.GetTrabajadoresResguardo(FiltroEmpresa.Trim(), cmbNomina.SelectedValue, dtpFechaIni.Value, _
                                                    dtpFechaFin.Value, IIf(chkTotal.Checked, "SI", "NO"), CadenaFiltro.Trim, CadenaAgrupado.Trim)
        dt1.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dt1.DefaultView.AllowNew = False

        ' Clone copies only the columns, so dtgTrab1 starts empty yet can accept rows imported
        ' from dt1.
        dt = dt1.Clone()

        dt.DefaultView.Sort = "CLAVE_TRABAJADOR"
        dt.DefaultView.AllowNew = False


        dtgTrab1.DataSource = dt
        dtgTrab2.DataSource = dt1
        ' Every place that updates Label11 counts the rows of dtgTrab2's table, that is, the
        ' workers that will be reported.
        Label11.Text = "Empleados: " & dt1.Rows.Count

    End Sub

#End Region

    ''' <summary>
    ''' Moves every row from dtgTrab1 to dtgTrab2 by repeating the single-row move once for each row
    ''' counted at the start. Each pass takes the current row of dtgTrab1's binding, copies it with
    ''' ImportRow and removes it, after which the binding points at a remaining row.
    ''' </summary>
    Private Sub btnCargaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaTodos.Click
        Dim dtAlm1 As DataTable
        Dim dtAlm2 As DataTable
        Dim dataRow1 As DataRow
        Dim i As Integer
        Dim rowSel As BindingManagerBase

        Try
            dtAlm1 = DirectCast(dtgTrab1.DataSource, DataTable)
            dtAlm2 = DirectCast(dtgTrab2.DataSource, DataTable)

            For i = 1 To dtAlm1.Rows.Count
                If Not dtAlm1 Is Nothing AndAlso dtAlm1.Rows.Count > 0 Then
                    rowSel = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                    dataRow1 = DirectCast(DirectCast(rowSel.Current, DataRowView).Row(), DataRow)
                    dtAlm2.ImportRow(dataRow1)
                    dtAlm1.Rows.Remove(dataRow1)
                    ' Clearing the txtClave filter after the first move lets the later passes
                    ' reach rows the filter had hidden. For example, with 5 rows of which 2 are
                    ' visible, the first pass moves a visible row and the other 4 passes move the
                    ' rest.
                    dtAlm1.DefaultView.RowFilter = ""
                End If
            Next
            Label11.Text = "Empleados: " & dtAlm2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of dtgTrab1 into dtgTrab2; when dtgTrab1 is empty, only the count is
    ''' refreshed.
    ''' </summary>
    Private Sub btnCargaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCargaUno.Click

        Dim dtAlm1 As DataTable
        Dim dtAlm2 As DataTable
        Dim dataRow1 As DataRow
        Dim i As Integer
        Dim rowSel As BindingManagerBase

        Try
            dtAlm1 = DirectCast(dtgTrab1.DataSource, DataTable)
            dtAlm2 = DirectCast(dtgTrab2.DataSource, DataTable)

            If Not dtAlm1 Is Nothing AndAlso dtAlm1.Rows.Count > 0 Then
                rowSel = dtgTrab1.BindingContext(dtgTrab1.DataSource, dtgTrab1.DataMember)
                dataRow1 = DirectCast(DirectCast(rowSel.Current, DataRowView).Row(), DataRow)
                dtAlm2.ImportRow(dataRow1)
                dtAlm1.Rows.Remove(dataRow1)
                dtAlm1.DefaultView.RowFilter = ""
            End If
            ' Emptying txtClave raises its TextChanged handler when the text was not already
            ' empty, which reapplies a filter with an empty prefix.
            txtClave.Text = ""
            Label11.Text = "Empleados: " & dtAlm2.Rows.Count

        Catch ex As Exception
            MessageBox.Show("btnCargaUno_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the current row of dtgTrab2's table back to dtgTrab1, so that worker is left out of
    ''' the report.
    ''' </summary>
    Private Sub btnQuitaUno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaUno.Click

        Dim dtAlm1 As DataTable
        Dim dtAlm2 As DataTable
        Dim dataRow1 As DataRow
        Dim i As Integer
        Dim rowSel As BindingManagerBase

        Try
            dtAlm1 = DirectCast(dtgTrab1.DataSource, DataTable)
            dtAlm2 = DirectCast(dtgTrab2.DataSource, DataTable)

            If Not dtAlm2 Is Nothing AndAlso dtAlm2.Rows.Count > 0 Then
                rowSel = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                dataRow1 = DirectCast(DirectCast(rowSel.Current, DataRowView).Row(), DataRow)
                dtAlm1.ImportRow(dataRow1)
                dtAlm2.Rows.Remove(dataRow1)
            End If

            Label11.Text = "Empleados: " & dtAlm2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaUno_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns rows from dtgTrab2 to dtgTrab1 one current row per pass, for as many passes as
    ''' dtgTrab2 held at the start. No row filter is cleared here, because txtClave filters only
    ''' dtgTrab1.
    ''' </summary>
    Private Sub btnQuitaTodos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuitaTodos.Click

        Dim dtAlm1 As DataTable
        Dim dtAlm2 As DataTable
        Dim dataRow1 As DataRow
        Dim i As Integer
        Dim rowSel As BindingManagerBase

        Try
            dtAlm1 = DirectCast(dtgTrab1.DataSource, DataTable)
            dtAlm2 = DirectCast(dtgTrab2.DataSource, DataTable)
            For i = 1 To dtAlm2.Rows.Count
                If Not dtAlm2 Is Nothing AndAlso dtAlm2.Rows.Count > 0 Then
                    rowSel = dtgTrab1.BindingContext(dtgTrab2.DataSource, dtgTrab2.DataMember)
                    dataRow1 = DirectCast(DirectCast(rowSel.Current, DataRowView).Row(), DataRow)
                    dtAlm1.ImportRow(dataRow1)
                    dtAlm2.Rows.Remove(dataRow1)
                End If
            Next
            Label11.Text = "Empleados: " & dtAlm2.Rows.Count
        Catch ex As Exception
            MessageBox.Show("btnQuitaTodos_Click : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Filters dtgTrab1 by key prefix; typing 12 gives CLAVE_TRABAJADOR like '12%'. Each apostrophe
    ''' is doubled so that a quote in the text cannot end the literal early.
    ''' </summary>
    Private Sub txtClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged
        Dim Row As Integer

        Try
            Dim dtT As DataTable = DirectCast(dtgTrab1.DataSource, DataTable)
            dtT.DefaultView.RowFilter = "CLAVE_TRABAJADOR like '" + txtClave.Text.Replace("'", "''") + "%'"

            Row = dtT.DefaultView.Count

            ' When anything matches, the first row is highlighted.
            If Row > 0 Then dtgTrab1.Select(0)

        Catch ex As Exception
            MessageBox.Show("txtClave_TextChanged : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the start no later than the end by pushing the end forward. That assignment fires
    ''' dtpFechaFin_ValueChanged, which reloads too, so one user change can reload the workers
    ''' twice.
    ''' </summary>
    Private Sub dtpFechaIni_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaIni.ValueChanged
        If lContinua Then
            If dtpFechaIni.Value > dtpFechaFin.Value Then
                dtpFechaFin.Value = dtpFechaIni.Value
            End If
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' The mirror rule: an end set before the start pulls the start back, with the same double
    ''' reload.
    ''' </summary>
    Private Sub dtpFechaFin_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaFin.ValueChanged
        If lContinua Then
            If dtpFechaFin.Value < dtpFechaIni.Value Then
                dtpFechaIni.Value = dtpFechaFin.Value
            End If
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' Loads everything that depends on the company: the key, today's dates, branches, the three
    ''' grouping catalogs and payroll types, then the default personnel and grouping choices, ending
    ''' with one worker reload. On a later company change lContinua is True, so the date and combo
    ''' assignments here can fire handlers that reload workers before all catalogs are replaced.
    ''' Only the final FiltraTrabajadores call sees the complete new state.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        'cargo los catalogos por empresa 
        FiltroEmpresa = CType(cmbEmpresa.SelectedValue, String)

        'PERIODO DE FECHAS 
        dtpFechaIni.Value = Now.Date
        dtpFechaFin.Value = Now.Date

        'SUCURSAL 
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        'AGRUPAR
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim(), "")

        'NOMINA
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, FiltroEmpresa)
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Index 0 requires the payroll-type catalog to have at least one row; setting it on an
        ' empty list throws.
        cmbNomina.SelectedIndex = 0

        'PERSONAL 
        cmbPersonal.SelectedIndex = 2

        ' Personnel index 2 above adds no status condition. Setting grouping index 0 fires
        ' cmbAgrupar_SelectedIndexChanged only when the index actually changes, so the rebinding
        ' of chkAgrupado is repeated below to load this company's catalogs even when the index was
        ' already 0.
        cmbAgrupar.SelectedIndex = 0
        'SUCUSALES
        selecdeselec(chkSucursales, btnSeleccion2, 1)

        ' The branch toggle just above checks every branch unless some are checked and the caption
        ' of btnSeleccion2 no longer starts with S, in which case it clears them. The grouping
        ' list is toggled, checked again, and then rebound by the If below.
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True

        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True

        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If
        ' Kept in step with cmbAgrupar for the report parameter, as in
        ' cmbAgrupar_SelectedIndexChanged.
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim()
        'despues de revisar nuevamente ahora si cargo los trabajadores ya filtrados 
        FiltraTrabajadores()

    End Sub

    ''' <summary>
    ''' Only user-driven company changes reach FiltraPorEmpresa from here; during the first load,
    ''' SetCatalogosGenerales_ calls it directly.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged


        If lContinua Then
            'cargo los catalogos por empresa
            FiltraPorEmpresa()
        End If
    End Sub


    ''' <summary>
    ''' With the full range checked, the date pickers are disabled and SI is sent instead of NO,
    ''' though the dates are still passed.
    ''' </summary>
    Private Sub chkTotal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTotal.CheckedChanged
        If chkTotal.Checked Then
            dtpFechaIni.Enabled = False
            dtpFechaFin.Enabled = False
        Else
            dtpFechaIni.Enabled = True
            dtpFechaFin.Enabled = True
        End If
        If lContinua Then
            FiltraTrabajadores()
        End If
    End Sub

    ''' <summary>
    ''' A change of payroll type reloads the workers once loading has finished.
    ''' </summary>
    Private Sub cmbNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNomina.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub

    ''' <summary>
    ''' A change of personnel status reloads the workers under the same lContinua rule.
    ''' </summary>
    Private Sub cmbPersonal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPersonal.SelectedIndexChanged
        If lContinua Then FiltraTrabajadores()
    End Sub
End Class
End Namespace
