' Runs a report of accumulated amounts by concept, grouped by position or department, for one
' branch and either a stored period key or a date range. On load, the concept, branch and position
' lists are bound to catalog tables, and the combo boxes later rebind or filter those lists. The
' generate handler validates the choices and turns the checked items into SQL IN / NOT IN
' fragments. It passes these to a stored procedure, keeps the resulting table in dtACUMULADOS and
' shows it in the grid. From the grid, the export button copies the rows into a new Excel workbook
' through late-bound COM automation.
Imports MinetraPresentation
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Namespace ESPIRIT.REPORTES
Public Class NR150010

    Private da As PROCNASA.DataAccess.DataHelper
    Private dt As DataTable
    Private mPREFILTRO As CTRL_PREFILTRO2
    Private renglon As DataRow
    ''' <summary>
    ''' Catalog tables bound as data sources of the checked lists; dtACUMULADOS holds the last
    ''' stored-procedure result shown in dgDatos.
    ''' </summary>
    Private dtCOMPANIAS, dtSUCURSALES, dtDEPARTAMENTOS, dtCENTROCOSTO, dtPUESTO, dtTIPOTRABAJADOR, dtCONCEPTOS, dtACUMULADOS As DataTable

    Public cmbOpcionSeleccionada As String = ""

    ''' <summary>
    ''' Disables the action buttons, validates, builds the filter fragments, runs the query and
    ''' binds the result; only the Try path's Finally turns generate and cancel back on.
    ''' </summary>
    Private Sub btnGenerar_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerar.Click
        Dim querencenas, querencenas1, departamentos, puestos, puestos_deptos, conceptos, sucursales As String
        Dim lQuinc, lPuest As Integer
        Dim dgTableStyle As New DataGridTableStyle
        btnGenerar.Enabled = False
        btnExportar.Enabled = False
        btnCancelar.Enabled = False
        dgDatos.TableStyles.Clear()
        ' Validation order: period key in period mode, then exactly one of the first two branch
        ' entries, then a date range whose start is not after its end.
        If txtquin1.Text = "" And cmbsel.SelectedIndex = 0 Then
            MessageBox.Show("Seleccione el Periodo a Consultar")
            txtquin1.Focus()
        ElseIf chklSucursales.CheckedIndices.Contains(0) And chklSucursales.CheckedIndices.Contains(1) Then
            MessageBox.Show("Imposible Seleccionar 2 o mas Sucursales; Seleccione Unicamente Una Sucursal")
            chklSucursales.Focus()
        ElseIf chklSucursales.CheckedIndices.Contains(0) = False And chklSucursales.CheckedIndices.Contains(1) = False Then
            MessageBox.Show("Debe Seleccionar Una Sucursal")
            chklSucursales.Focus()
        ElseIf cmbsel.SelectedIndex = 1 And dtpfechai.Value > dtpfechaf.Value Then
            MessageBox.Show("La Fecha Final debe Ser Mayor a la Fecha Inicial")
            dtpfechaf.Focus()
        Else
            Try
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' For checked concepts '01' and '02', armaCadenaSQL returns " AND
                ' (E.CLAVE_CONCEPTO IN ('01','02'))"; querencenas1 is the same without AND, and
                ' conceptos tests column E.cve93 against the same values.
                querencenas = armaCadenaSQL(clbquincenas, " AND (E.CLAVE_CONCEPTO")
                querencenas1 = armaCadenaSQL(clbquincenas, " (E.CLAVE_CONCEPTO")
                ' Both exclusion fragments read clbagrupa, whatever catalog is bound to it; they
                ' differ only in the column name, and the cmbagrupa check below picks the matching
                ' one.
                puestos_deptos = armaCadenaSQLNOT(clbagrupa, "(CLAVE_PUESTO")
                departamentos = armaCadenaSQLNOT(clbagrupa, "(CLAVE_DEPTO")
                conceptos = armaCadenaSQL(clbquincenas, " AND (E.cve93")
                lQuinc = Len(querencenas)
                lPuest = Len(puestos_deptos)
                ' Branch index 0 maps to code "03" and index 1 to "04"; the validation above
                ' ensures exactly one is checked here.
                If chklSucursales.CheckedIndices.Contains(0) Then
                    sucursales = "03"
                ElseIf chklSucursales.CheckedIndices.Contains(1) Then
                    sucursales = "04"
                End If
                If cmbagrupa.SelectedIndex = 0 Then
                    ' In period mode the date parameters are unused filler, so the current time is
                    ' sent; in date mode they are parsed from the pickers' text.
                    If cmbsel.SelectedIndex = 0 Then
                        dtACUMULADOS = GetAcumuladosXConcepto_DEPTO_PUESTO(txtquin1.Text, querencenas, conceptos, sucursales, puestos_deptos, cmbagrupa.Text, cmbsel.Text, querencenas1, Date.Now, Date.Now)
                    Else
                        dtACUMULADOS = GetAcumuladosXConcepto_DEPTO_PUESTO(txtquin1.Text, querencenas, conceptos, sucursales, puestos_deptos, cmbagrupa.Text, cmbsel.Text, querencenas1, CDate(dtpfechai.Text), CDate(dtpfechaf.Text))
                    End If
                Else
                    If cmbsel.SelectedIndex = 0 Then
                        dtACUMULADOS = GetAcumuladosXConcepto_DEPTO_PUESTO(txtquin1.Text, querencenas, conceptos, sucursales, departamentos, cmbagrupa.Text, cmbsel.Text, querencenas1, Date.Now, Date.Now)
                    Else
                        dtACUMULADOS = GetAcumuladosXConcepto_DEPTO_PUESTO(txtquin1.Text, querencenas, conceptos, sucursales, departamentos, cmbagrupa.Text, cmbsel.Text, querencenas1, CDate(dtpfechai.Text), CDate(dtpfechaf.Text))
                    End If
                End If
                ' A Nothing result comes from a failed query inside
                ' GetAcumuladosXConcepto_DEPTO_PUESTO, which has already shown its error.
                If dtACUMULADOS IsNot Nothing AndAlso dtACUMULADOS.Rows.Count > 0 Then
                    dgDatos.DataSource = dtACUMULADOS
                    btnExportar.Enabled = True
                    dgDatos.Select(0)
                    ' ExportaDataGridToExcel reads column headers from TableStyles(0), which is
                    ' this style.
                    dgDatos.TableStyles.Add(dgTableStyle)
                    MessageBox.Show("Consulta Realizada Exitosamente")
                    btnGenerar.Enabled = True
                    btnExportar.Enabled = True
                    btnCancelar.Enabled = True
                Else
                    dgDatos.DataSource = Nothing
                    btnExportar.Enabled = False
                End If
            Catch ex As Exception
                MessageBox.Show("btnGenerar_Click : " + ex.Message)
            Finally
                Cursor.Current = System.Windows.Forms.Cursors.Default
                btnGenerar.Enabled = True
                btnCancelar.Enabled = True
            End Try
        End If
    End Sub

    Private Sub NR150010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbsel.SelectedIndex = 0
        cmbagrupa.SelectedIndex = 0
        cmbconceptos.SelectedIndex = 0
        SetCatalogosGenerales_()
    End Sub


    ''' <summary>
    ''' Enter moves focus to the next control, as Tab would.
    ''' </summary>
    Private Sub NR150010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Returns the key code when it is backspace (8) or its character occurs in ano, else 0; with
    ''' ano = "0123456789", KeyAscii 65 ('A') gives 0 and 53 ('5') gives 53.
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
    ''' Returns a single space when nothing is checked or the list is disabled, so callers can
    ''' concatenate the result without adding a condition.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        armaCadenaSQL = " "
        If clb.CheckedItems.Count > 0 And clb.Enabled = True Then
            armaCadenaSQL = campo & " IN ("
            For i As Integer = 0 To clb.CheckedItems.Count - 1
                ' Selecting each checked item is how its ValueMember value is read through
                ' SelectedValue; afterwards the last checked item stays selected.
                clb.SelectedItem = clb.CheckedItems(i)
                armaCadenaSQL = armaCadenaSQL & "'" & clb.SelectedValue.ToString().Trim & "',"
            Next i
            ' Drops the trailing comma; the extra parenthesis closes the one opened in campo.
            armaCadenaSQL = Mid(armaCadenaSQL, 1, Len(armaCadenaSQL) - 1)
            armaCadenaSQL = armaCadenaSQL + "))"
        End If
    End Function

    ''' <summary>
    ''' Same construction with NOT IN: campo "(CLAVE_PUESTO" and a checked value A1 give
    ''' "(CLAVE_PUESTO NOT IN ('A1'))".
    ''' </summary>
    Private Function armaCadenaSQLNOT(ByVal clb As CheckedListBox, ByVal campo As String) As String
        armaCadenaSQLNOT = " "
        If clb.CheckedItems.Count > 0 And clb.Enabled = True Then
            armaCadenaSQLNOT = campo & " NOT IN ("
            For i As Integer = 0 To clb.CheckedItems.Count - 1
                clb.SelectedItem = clb.CheckedItems(i)
                armaCadenaSQLNOT = armaCadenaSQLNOT & "'" & clb.SelectedValue.ToString().Trim & "',"
            Next i
            armaCadenaSQLNOT = Mid(armaCadenaSQLNOT, 1, Len(armaCadenaSQLNOT) - 1)
            armaCadenaSQLNOT = armaCadenaSQLNOT + "))"
        End If
    End Function

    ''' <summary>
    ''' Binds the initial lists to match the combo defaults set in Load: earnings concepts (type
    ''' 'P') and positions; the branches list goes through infoLstconceptos.
    ''' </summary>
    Private Function SetCatalogosGenerales_()
        dtCONCEPTOS = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoConceptosCompleto()
        ' The filter goes on the table's default view, which is the view the list displays when
        ' bound to the table.
        dtCONCEPTOS.DefaultView.RowFilter = "Tipo_Concepto = 'P'"
        clbquincenas.DataSource = dtCONCEPTOS
        clbquincenas.DisplayMember = "clave_nombre"
        clbquincenas.ValueMember = "CLAVE_CONCEPTO"
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos()
        clbagrupa.DataSource = dtPUESTO
        clbagrupa.DisplayMember = "clave_nombre"
        clbagrupa.ValueMember = "CLAVE_PUESTO"
    End Function

    ''' <summary>
    ''' Routes each select-all button to its own checked list.
    ''' </summary>
    Private Sub btns_Click(sender As Object, e As EventArgs) Handles btnSeleccionar1.Click, btnSeleccionar2.Click
        If sender Is btnSeleccionar1 Then
            selecdeselec(sender, clbquincenas, btnSeleccionar1, e, 0)
        ElseIf sender Is btnSeleccionar2 Then
            selecdeselec(sender, clbagrupa, btnSeleccionar2, e, 0)
        End If

    End Sub

    ''' <summary>
    ''' Toggles on the button text: text starting with "S", or an empty selection, checks every item
    ''' and turns "Seleccionar" into "Deseleccionar"; otherwise it unchecks every item and turns it
    ''' back.
    ''' </summary>
    Private Sub selecdeselec(sender As Object, clb As CheckedListBox, boton As Button, e As EventArgs, opcion As Integer)
        Dim deselec As String = Mid(boton.Text, 1, 1)
        If clb.CheckedItems.Count = 0 Or deselec = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Sets the state and the checked flag of each item in turn.
    ''' </summary>
    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        For I As Integer = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(I, CheckState.Checked)
            clb.SetItemChecked(I, True)
        Next
    End Sub

    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        For I As Integer = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(I, CheckState.Unchecked)
            clb.SetItemChecked(I, False)
        Next
    End Sub

    ''' <summary>
    ''' Loads the distinct period keys from the history table and opens the lookup dialog seeded
    ''' with the current text; a chosen row fills the box with its trimmed key and moves focus to
    ''' generate.
    ''' </summary>
    Private Sub txtquin1_DoubleClick(sender As Object, e As EventArgs) Handles txtquin1.DoubleClick
        dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", gCONFIG.CONN_STRING_BOOK)
        If dt.Rows.Count = 0 Then
            MessageBox.Show("El periodo no esta disponible para consultar")
            Return
        End If
        renglon = PROCNASA.Funciones.ayudaF4x_(dt, txtquin1.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")
        If renglon IsNot Nothing = True Then
            txtquin1.Text = renglon("CLAVE_PERIODO").TRIM
            btnGenerar.Focus()
        End If
    End Sub

    ''' <summary>
    ''' F4 opens the same period lookup as a double click.
    ''' </summary>
    Private Sub txtquin1_KeyDown(sender As Object, e As KeyEventArgs) Handles txtquin1.KeyDown
        If e.KeyCode = Keys.F4 Then
            dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count = 0 Then
                MessageBox.Show("El periodo no esta disponible para consultar")
                Return
            End If
            renglon = PROCNASA.Funciones.ayudaF4x_(dt, txtquin1.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")
            If renglon IsNot Nothing = True Then
                txtquin1.Text = renglon("CLAVE_PERIODO").TRIM
                btnGenerar.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds a checked list to a catalog table with the given display and value columns; returns no
    ''' value.
    ''' </summary>
    Public Function infoLstconceptos(clb As CheckedListBox, dt As DataTable, display As String, value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)

        For i As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub

    ''' <summary>
    ''' Same toggle rule as the sender-taking overload, using the CheckListItems_ and
    ''' UnCheckListItems_ helpers.
    ''' </summary>
    Private Sub selecdeselec(chkList As CheckedListBox, boton As Button, e As EventArgs, opcion As Integer)
        Dim deselec As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or deselec = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)

        For i As Integer = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Index 0 is period mode and shows the period key box; any other index shows the date pickers.
    ''' The generate handler's validation and date arguments follow the same index.
    ''' </summary>
    Private Sub cmbsel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbsel.SelectedIndexChanged

        If cmbsel.SelectedIndex = 0 Then
            Label2.Visible = True
            txtquin1.Visible = True
            lblFechas.Visible = False
            dtpfechai.Visible = False
            dtpfechaf.Visible = False
        Else
            lblFechas.Visible = True
            dtpfechai.Visible = True
            dtpfechaf.Visible = True
            Label2.Visible = False
            txtquin1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Rebinding replaces the list's data source, so earlier checks are lost; index 0 binds
    ''' positions (CLAVE_PUESTO), any other index binds departments (CLAVE_DEPTO).
    ''' </summary>
    Private Sub cmbagrupa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbagrupa.SelectedIndexChanged

        If cmbagrupa.SelectedIndex = 0 Then
            dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos()
            clbagrupa.DataSource = dtPUESTO
            clbagrupa.DisplayMember = "clave_nombre"
            clbagrupa.ValueMember = "CLAVE_PUESTO"
        Else
            dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()
            clbagrupa.DataSource = dtDEPARTAMENTOS
            clbagrupa.DisplayMember = "clave_nombre"
            clbagrupa.ValueMember = "CLAVE_DEPTO"
        End If
    End Sub

    ''' <summary>
    ''' Runs the stored procedure on the system connection string and returns the filled table; on
    ''' an exception it shows the message and returns Nothing.
    ''' </summary>
    Private Function GetAcumuladosXConcepto_DEPTO_PUESTO(ByVal periodo As String, ByVal quincenas As String,
                                                         ByVal conceptos As String, ByVal sucursal As String, ByVal deptos_puestos As String,
                                                         ByVal corte As String, ByVal nom_fin As String, ByVal finis As String,
                                                         ByVal fi As Date, ByVal ff As Date) As DataTable
        Dim dt As New DataTable
        Dim dap As SqlDataAdapter
        Dim cn As SqlConnection
        Dim cmd As SqlCommand

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand

            cmd.Connection = cn
            ' The timeout is 500 seconds.
            cmd.CommandTimeout = 500

            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_RPT_Conceptos_DEPTOSyPUESTOS_"
            cmd.Parameters.Add("@P_quincena1", periodo)
            cmd.Parameters.Add("@quincenas", quincenas)
            cmd.Parameters.Add("@conceptos", conceptos)
            cmd.Parameters.Add("@Sucursal", sucursal)
            ' Parameter names and arguments cross over: @Agrupa gets the period-or-date combo text
            ' (nom_fin), @Corte gets the position-or-department text (corte), and @finiquitos gets
            ' the concept fragment without AND.
            cmd.Parameters.Add("@Agrupa", nom_fin)
            cmd.Parameters.Add("@deptos_puestos", deptos_puestos)
            cmd.Parameters.Add("@Corte", corte)
            cmd.Parameters.Add("@finiquitos", finis)
            cmd.Parameters.Add("@fechai_finiquito", fi)
            cmd.Parameters.Add("@fechaf_finiquito", ff)

            dap = New SqlDataAdapter(cmd)

            ' The adapter uses the connection opened above and adds the result rows to dt.
            dap.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetAcumuladosXConcepto_DEPTO_PUESTO : " + ex.Message)
        Finally
            cn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dt.Dispose()
            If Not dap Is Nothing Then dap.Dispose()
            cn.Dispose()
        End Try


    End Function

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub

    ''' <summary>
    ''' Writes headers in row 1 and one DataTable row per sheet row from row 2, one cell at a time;
    ''' two column styles give headers in A1:B1 and the first row's values in A2:B2.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim xlAp As Object
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim i As Integer
            Dim j As Integer
            i = 1
            j = 0
            Dim dr As DataRow
            Dim Ts As DataGridTableStyle
            Dim DCs As DataGridColumnStyle
            ' The arrays hold header texts and mapping names for up to 201 grid columns.
            Dim Cab(200), mm(200) As String
            Dim ncab As Integer
            Dim dc As DataColumn
            ncab = 0

            If Not (Datos.TableStyles.Item(0) Is Nothing) Then
                Ts = Datos.TableStyles.Item(0)

                ' Each column style supplies its header text and the mapping name used to read
                ' that column from the DataRow.
                For Each DCs In Ts.GridColumnStyles
                    Cab(ncab) = DCs.HeaderText
                    mm(ncab) = DCs.MappingName
                    ncab += 1
                Next
            End If

            ' Late-bound COM: Excel is started by its ProgID, so all members below are resolved at
            ' run time.
            xlAp = CreateObject("Excel.Application")

            With xlAp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", _
                                "Cargando información a Excel", MessageBoxButtons.OK, _
                                MessageBoxIcon.Information)

                For j = 0 To ncab - 1
                    .Cells(i, j + 1).Value = Cab(j)
                Next

                i += 1

                ' Reads the grid's DataSource as a DataTable, the type the generate handler binds.
                For Each dr In CType(Datos.DataSource, DataTable).Rows
                    j = 1
                    Dim p As Integer
                    p = 0
                    For j = 0 To ncab - 1
                        .Cells(i, j + 1).Value = dr.Item(mm(j))
                    Next

                    i += 1
                Next
                ' The workbook is left open and visible for the user; the Finally only releases
                ' the COM reference.
                xlAp.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        Finally
            If xlAp IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlAp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the full concept catalog and filters its default view by type: index 0 'P', 1 'D', 2
    ''' 'C'; rebinding clears the current checks.
    ''' </summary>
    Private Sub cmbconceptos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbconceptos.SelectedIndexChanged
        If cmbconceptos.SelectedIndex = 0 Then
            dtCONCEPTOS = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoConceptosCompleto()
            dtCONCEPTOS.DefaultView.RowFilter = "Tipo_Concepto = 'P'"
            clbquincenas.DataSource = dtCONCEPTOS
            clbquincenas.DisplayMember = "clave_nombre"
            clbquincenas.ValueMember = "CLAVE_CONCEPTO"
        ElseIf cmbconceptos.SelectedIndex = 1 Then
            dtCONCEPTOS = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoConceptosCompleto()
            dtCONCEPTOS.DefaultView.RowFilter = "Tipo_Concepto = 'D'"
            clbquincenas.DataSource = dtCONCEPTOS
            clbquincenas.DisplayMember = "clave_nombre"
            clbquincenas.ValueMember = "CLAVE_CONCEPTO"
        ElseIf cmbconceptos.SelectedIndex = 2 Then
            dtCONCEPTOS = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoConceptosCompleto()
            dtCONCEPTOS.DefaultView.RowFilter = "Tipo_Concepto = 'C'"
            clbquincenas.DataSource = dtCONCEPTOS
            clbquincenas.DisplayMember = "clave_nombre"
            clbquincenas.ValueMember = "CLAVE_CONCEPTO"
        End If
    End Sub
End Class
End Namespace
