' Totals payroll concept amounts for one branch, grouped by position or by department, over either
' a stored payroll period or a date range. Checked list boxes for concepts and for positions or
' departments become SQL filter fragments. The generate handler passes these fragments, together
' with the period or the dates, to a stored procedure and binds the returned table to the grid.
' Combo boxes swap which catalog feeds each list and which inputs are visible, so each list's
' ValueMember must match the column named in its fragment. The export button copies the bound
' table into a new Excel workbook through late-bound COM, using the grid's first table style for
' headers and column order.
Option Strict Off
Option Explicit On

Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient

Public Class NR150010
    Inherits System.Windows.Forms.Form

    Dim da As DataHelper
    ''' <summary>
    ''' Holds the period list loaded by the double-click and F4 lookups.
    ''' </summary>
    Dim dt As DataTable
    Dim mPREFILTRO As CTRL_PREFILTRO2
    ''' <summary>
    ''' Holds the row returned by the period lookup.
    ''' </summary>
    Dim renglon As DataRow
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtCONCEPTOS As DataTable

    ''' <summary>
    ''' Last result of the stored procedure; it is bound to dgDatos when it has rows and read back
    ''' by the export through the grid's DataSource.
    ''' </summary>
    Dim dtACUMULADOS As DataTable
    Public cmbOpcionSeleccionada As String = ""

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region "Codigo "
    ''' <summary>
    ''' Validates the selection, builds the filter fragments, runs the report query and binds the
    ''' result. The export button is enabled only when rows come back; generate and cancel are
    ''' re-enabled in Finally whether the query succeeded or threw.
    ''' </summary>
    Private Sub btnGenerar_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGenerar.Click
        Dim clavequin, txtquin, clavequin1, sucursal, deptos_puestos As String
        Dim finis As String = ""
        Dim grid As New DataGridTableStyle
        btnGenerar.Enabled = False
        btnExportar.Enabled = False
        btnCancelar.Enabled = False
        ' Clearing first keeps the style added after a successful query at index 0, which is where
        ' the export reads its columns.
        dgDatos.TableStyles.Clear()
        ' Checks run in order: period mode (index 0) needs a period; then exactly one of the first
        ' two branch entries must be checked, since both or neither is rejected; in date mode
        ' (index 1) the start date may not be after the end date.
        If txtquin1.Text = "" And cmbsel.SelectedIndex = 0 Then
            MessageBox.Show("Seleccione el Periodo a Consultar")
            txtquin1.Focus()
        ElseIf chklSucursales.CheckedIndices.Contains(0) = True And chklSucursales.CheckedIndices.Contains(1) = True Then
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
                Cursor.Current = Cursors.WaitCursor

                ' The same concept list is rendered twice, with a leading AND for @quincenas and
                ' without it for @finiquitos, e.g. " AND (E.CLAVE_CONCEPTO IN ('001','002'))" and
                ' " (E.CLAVE_CONCEPTO IN ('001','002'))". With nothing checked, both are a single
                ' space.
                clavequin = armaCadenaSQL(clbquincenas, " AND (E.CLAVE_CONCEPTO")
                clavequin1 = armaCadenaSQL(clbquincenas, " (E.CLAVE_CONCEPTO")

                ' Both fragments read the same clbagrupa values and differ only in column name;
                ' the grouping combo decides below which one is sent.
                Dim clavepues As String = armaCadenaSQLNOT(clbagrupa, "(CLAVE_PUESTO")
                deptos_puestos = armaCadenaSQLNOT(clbagrupa, "(CLAVE_DEPTO")
                ' This E.cve93 fragment is passed on to the @conceptos parameter.
                txtquin = armaCadenaSQL(clbquincenas, " AND (E.cve93")
                Dim longitud, longitud2 As Integer
                longitud = Len(clavequin)
                longitud2 = Len(clavepues)
                ' The validation above guarantees one of the first two entries is checked, so
                ' sucursal is always assigned here, and both entries produce "07".
                If chklSucursales.CheckedIndices.Contains(0) Then
                    sucursal = "07"
                ElseIf chklSucursales.CheckedIndices.Contains(1) Then
                    sucursal = "07"
                End If

                ' Grouping index 0 sends the position fragment and any other index the department
                ' fragment. In period mode the current time fills both date parameters; in date
                ' mode the picker texts are converted to Date implicitly, which Option Strict Off
                ' allows.
                If cmbagrupa.SelectedIndex = 0 Then
                    If cmbsel.SelectedIndex = 0 Then
                        ' Arguments are positional: the grouping combo text lands in @Corte and
                        ' the selection combo text in @Agrupa.
                        dtACUMULADOS = GetAcumuladosXConcepto_DEPTO_PUESTO(txtquin1.Text, clavequin, txtquin, sucursal, clavepues, cmbagrupa.Text, cmbsel.Text, clavequin1, Date.Now(), Date.Now())
                    Else
                        dtACUMULADOS = GetAcumuladosXConcepto_DEPTO_PUESTO(txtquin1.Text, clavequin, txtquin, sucursal, clavepues, cmbagrupa.Text, cmbsel.Text, clavequin1, dtpfechai.Text, dtpfechaf.Text)
                    End If


                Else
                    If cmbsel.SelectedIndex = 0 Then
                        dtACUMULADOS = GetAcumuladosXConcepto_DEPTO_PUESTO(txtquin1.Text, clavequin, txtquin, sucursal, deptos_puestos, cmbagrupa.Text, cmbsel.Text, clavequin1, Date.Now(), Date.Now())
                    Else
                        dtACUMULADOS = GetAcumuladosXConcepto_DEPTO_PUESTO(txtquin1.Text, clavequin, txtquin, sucursal, deptos_puestos, cmbagrupa.Text, cmbsel.Text, clavequin1, dtpfechai.Text, dtpfechaf.Text)
                    End If

                End If
                ' If the query fails the function returns Nothing, and the grid is cleared as for
                ' an empty result.
                If dtACUMULADOS IsNot Nothing AndAlso dtACUMULADOS.Rows.Count > 0 Then

                    dgDatos.DataSource = dtACUMULADOS
                    btnExportar.Enabled = True
                    dgDatos.Select(0)
                    ' This style becomes TableStyles(0), from which the export takes headers and
                    ' mapping names.
                    dgDatos.TableStyles.Add(grid)
                    MessageBox.Show("Consulta Realizada Exitosamente")
                    btnGenerar.Enabled = True
                    btnExportar.Enabled = True
                    btnCancelar.Enabled = True
                Else
                    ' Unbinding makes the export report that there is no data.
                    dgDatos.DataSource = Nothing
                    btnExportar.Enabled = False
                End If


            Catch ex As Exception
                MessageBox.Show("btnGenerar_Click : " & ex.Message)
            Finally
                Cursor.Current = Cursors.Default
                btnGenerar.Enabled = True
                btnCancelar.Enabled = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Setting the combo indices runs their SelectedIndexChanged handlers whenever the index
    ''' actually changes, before the catalogs are loaded here.
    ''' </summary>
    Private Sub NR150010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.cmbsel.SelectedIndex = 0
        Me.cmbagrupa.SelectedIndex = 0
        Me.cmbconceptos.SelectedIndex = 0
        Call SetCatalogosGenerales_()

    End Sub

    ''' <summary>
    ''' Turns Enter into Tab so that Enter moves focus to the next control.
    ''' </summary>
    Private Sub NR150010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If

    End Sub
    ''' <summary>
    ''' Filters a key press against the allowed characters in ano. Backspace (8) always passes; any
    ''' other code passes only if its character appears in ano, otherwise 0 is returned to cancel
    ''' the key. E.g. with ano "0123456789", 53 ('5') returns 53 and 65 ('A') returns 0.
    ''' </summary>
    Public Function SoloNumeros(ByVal KeyAscii As Short, ByVal texto As String, ByVal ano As String) As Short

        If KeyAscii = 8 Then
            SoloNumeros = KeyAscii
            Exit Function
        End If
        ' InStr returns 0 when the character is absent, and Nothing compares equal to 0 here.
        If InStr(ano, Chr(KeyAscii)) = Nothing Then
            KeyAscii = 0
        End If
        SoloNumeros = KeyAscii
    End Function
    ''' <summary>
    ''' Builds "campo IN ('v1','v2'))" from the ValueMember values of the checked items. campo
    ''' carries its own opening parenthesis, which the trailing "))" closes together with the IN
    ''' list. Returns a single space when nothing is checked or the list is disabled, so callers can
    ''' concatenate the result unconditionally. Single quotes inside values are doubled.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim cples As CheckedListBox.CheckedItemCollection
        Dim i As Integer
        Dim local_sucursales As String = " "
        If clb.CheckedItems.Count > 0 And clb.Enabled = True Then
            local_sucursales = campo & " IN ("
            cples = clb.CheckedItems
            For i = 0 To cples.Count - 1
                ' A value is read by selecting its item, so after the loop the last checked item
                ' is left selected.
                clb.SelectedItem = cples.Item(i)
                local_sucursales = local_sucursales & "'" & clb.SelectedValue.ToString().Trim.Replace("'", "''") & "',"
            Next i
            ' Drops the comma after the last value.
            local_sucursales = Mid(local_sucursales, 1, Len(local_sucursales) - 1)
            local_sucursales = local_sucursales & "))"

        End If
        Return local_sucursales
    End Function
    ''' <summary>
    ''' Same as armaCadenaSQL but with NOT IN, so the checked entries are excluded; e.g. a checked
    ''' "A1" with "(CLAVE_PUESTO" gives "(CLAVE_PUESTO NOT IN ('A1'))".
    ''' </summary>
    Private Function armaCadenaSQLNOT(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim cples As CheckedListBox.CheckedItemCollection
        Dim i As Integer
        Dim local_sucursales As String = " "
        If clb.CheckedItems.Count > 0 And clb.Enabled = True Then
            local_sucursales = campo & " NOT IN ("
            cples = clb.CheckedItems
            For i = 0 To cples.Count - 1
                clb.SelectedItem = cples.Item(i)
                local_sucursales = local_sucursales & "'" & clb.SelectedValue.ToString().Trim.Replace("'", "''") & "',"
            Next i
            local_sucursales = Mid(local_sucursales, 1, Len(local_sucursales) - 1)
            local_sucursales = local_sucursales & "))"

        End If
        Return local_sucursales
    End Function

    ''' <summary>
    ''' Fills the three lists at load. The concept filter 'P' and the positions catalog match index
    ''' 0 of cmbconceptos and cmbagrupa, the indices set just before this call.
    ''' </summary>
    Private Function SetCatalogosGenerales_()
        dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosCompleto
        ' The filter is set on the DefaultView, which is what the list binds to, so only matching
        ' rows appear.
        dtCONCEPTOS.DefaultView.RowFilter = "Tipo_Concepto = 'P'"
        clbquincenas.DataSource = dtCONCEPTOS
        clbquincenas.DisplayMember = "clave_nombre"
        clbquincenas.ValueMember = "CLAVE_CONCEPTO"

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales

        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos
        clbagrupa.DataSource = dtPUESTO
        clbagrupa.DisplayMember = "clave_nombre"
        clbagrupa.ValueMember = "CLAVE_PUESTO"

    End Function

    ''' <summary>
    ''' Both select-all buttons route to the same toggle, each with its own list.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click, btnSeleccionar2.Click
        If sender Is Me.btnSeleccionar1 Then
            Call selecdeselec(sender, clbquincenas, btnSeleccionar1, e, 0)
        ElseIf sender Is Me.btnSeleccionar2 Then
            Call selecdeselec(sender, clbagrupa, btnSeleccionar2, e, 0)
        End If
    End Sub
    ''' <summary>
    ''' Toggles every item in the list, with the button caption holding the state. When nothing is
    ''' checked or the caption starts with "S", all items are checked and each "S" becomes "Des",
    ''' e.g. "Seleccionar" to "Deseleccionar"; otherwise all items are unchecked and "Des" turns
    ''' back into "S".
    ''' </summary>
    Private Sub selecdeselec(ByVal sender As Object, ByVal clb As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim txtcompconc As String
        txtcompconc = Mid(boton.Text, 1, 1)
        If clb.CheckedItems.Count = 0 Or txtcompconc = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    'selecciona todos los elementos
    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Checked)
            clb.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Unchecked)
            clb.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Offers a lookup of the distinct periods in the history table and copies the chosen one into
    ''' the period box; when the lookup returns Nothing the text stays unchanged.
    ''' </summary>
    Private Sub txtquin1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtquin1.DoubleClick
        ' GROUP BY yields one row per period. This query uses CONN_STRING_BOOK, while the report
        ' itself uses CONN_STRING_SIST.
        dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
        If dt.Rows.Count = 0 Then
            MessageBox.Show("El periodo no esta disponible para consultar")
        Else

            renglon = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dt, txtquin1.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")
            If Not renglon Is Nothing Then
                ' The Trim call on the field value is late-bound, which Option Strict Off permits.
                Me.txtquin1.Text = renglon("CLAVE_PERIODO").TRIM
                btnGenerar.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' F4 runs the same lookup as a double-click.
    ''' </summary>
    Private Sub txtquin1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtquin1.KeyDown
        If e.KeyCode = Keys.F4 Then
            dt = SqlHelper.ExecuteDatatable("select CLAVE_PERIODO from dbTRABNOMI_HIST GROUP BY CLAVE_PERIODO", LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_BOOK)
            If dt.Rows.Count = 0 Then
                MessageBox.Show("El periodo no esta disponible para consultar")
            Else

                renglon = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dt, txtquin1.Text, "Ayuda de Períodos", "CLAVE_PERIODO", "Clave Período", "", "", "", "", "", "")
                If Not renglon Is Nothing Then
                    Me.txtquin1.Text = renglon("CLAVE_PERIODO").TRIM
                    btnGenerar.Focus()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Binds a list to a table with the given display and key columns; the branch list is filled
    ''' this way.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    ''' <summary>
    ''' Overload without sender; it toggles the same way as the other selecdeselec, through
    ''' CheckListItems_ and UnCheckListItems_.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim txtcompconc As String
        txtcompconc = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or txtcompconc = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Index 0 is period mode, with the period box visible; any other index is date mode, with the
    ''' pickers visible. btnGenerar_Click validates and picks its parameters by the same index.
    ''' </summary>
    Private Sub cmbsel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbsel.SelectedIndexChanged
        If cmbsel.SelectedIndex = 0 Then
            Me.Label2.Visible = True
            Me.txtquin1.Visible = True
            Me.lblFechas.Visible = False
            Me.dtpfechai.Visible = False
            Me.dtpfechaf.Visible = False
        Else
            Me.lblFechas.Visible = True
            Me.dtpfechai.Visible = True
            Me.dtpfechaf.Visible = True
            Me.Label2.Visible = False
            Me.txtquin1.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Swaps the grouping list between positions and departments and switches ValueMember, so
    ''' armaCadenaSQLNOT reads the matching key.
    ''' </summary>
    Private Sub cmbagrupa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbagrupa.SelectedIndexChanged
        If cmbagrupa.SelectedIndex = 0 Then
            dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos
            clbagrupa.DataSource = dtPUESTO
            clbagrupa.DisplayMember = "clave_nombre"
            clbagrupa.ValueMember = "CLAVE_PUESTO"
        Else
            dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentos
            clbagrupa.DataSource = dtDEPARTAMENTOS
            clbagrupa.DisplayMember = "clave_nombre"
            clbagrupa.ValueMember = "CLAVE_DEPTO"

        End If
    End Sub
    Private Function GetAcumuladosXConcepto_DEPTO_PUESTO(ByVal periodo As String, ByVal quincenas As String, ByVal conceptos As String,
                                                     ByVal sucursal As String, ByVal deptos_puestos As String,
                                                     ByVal corte As String, ByVal nom_fin As String, ByVal finis As String, ByVal fi As Date, ByVal ff As Date) As DataTable
        Dim cmd As SqlCommand
        Dim conn As SqlConnection
        Dim Adapter As SqlDataAdapter
        Dim dtResultado As New DataTable
        Try
            conn = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            conn.Open()
            cmd = New SqlCommand
            cmd.Connection = conn
            ' Allows the report up to 500 seconds before the command times out.
            cmd.CommandTimeout = 500
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_RPT_Conceptos_DEPTOSyPUESTOS_"
            cmd.Parameters.Add("@P_quincena1", periodo)
            cmd.Parameters.Add("@quincenas", quincenas)
            cmd.Parameters.Add("@conceptos", conceptos)
            cmd.Parameters.Add("@Sucursal", sucursal)
            cmd.Parameters.Add("@Agrupa", nom_fin)
            cmd.Parameters.Add("@deptos_puestos", deptos_puestos)
            cmd.Parameters.Add("@Corte", corte)
            cmd.Parameters.Add("@finiquitos", finis)
            cmd.Parameters.Add("@fechai_finiquito", fi)
            cmd.Parameters.Add("@fechaf_finiquito", ff)

            Adapter = New SqlDataAdapter(cmd)
            Adapter.Fill(dtResultado)
            Return dtResultado
        Catch ex As Exception
            MessageBox.Show("GetAcumuladosXConcepto_DEPTO_PUESTO : " & ex.Message)
        Finally

            conn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            dtResultado.Dispose()
            If Not Adapter Is Nothing Then Adapter.Dispose()
            conn.Dispose()
        End Try
    End Function
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub

    ''' <summary>
    ''' Copies the grid's bound table into a new Excel workbook one cell at a time. Row 1 gets the
    ''' header texts of TableStyles(0); each following row holds one data row, with columns in that
    ''' style's order and looked up by MappingName. The header arrays hold 201 entries, indices 0 to
    ''' 200.
    ''' </summary>
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim renglon As DataRow
        Dim oExcel As Object
        Dim oBook As Object
        Dim tbStyle As DataGridTableStyle
        Dim cc As DataGridColumnStyle
        Dim ColumnHeader(200) As String
        Dim i, j, c As Integer
        Dim iCount As Integer
        Dim ColumnMapping(200) As String
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            i = 1
            j = 0
            iCount = 0

            If Datos.TableStyles(0) Is Nothing = False Then
                tbStyle = Datos.TableStyles(0)
                For Each cc In tbStyle.GridColumnStyles
                    ColumnHeader(iCount) = cc.HeaderText
                    ColumnMapping(iCount) = cc.MappingName
                    iCount += 1
                Next cc
            End If

            ' CreateObject binds late to Excel at run time. oBook is the same Application object,
            ' so Cells and Worksheets address the active sheet of the new workbook.
            oExcel = CreateObject("Excel.Application")
            oBook = oExcel
            oBook.SheetsInNewWorkbook = 1
            oBook.Workbooks.Add()
            oBook.Worksheets(1).Select()
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            For j = 0 To iCount - 1
                oBook.Cells(i, j + 1).Value = ColumnHeader(j)
            Next
            i = i + 1

            ' Rows are read from the DataTable itself rather than from the grid's view, so any
            ' sorting shown in the grid is not carried over.
            For Each renglon In CType(Datos.DataSource, DataTable).Rows
                j = 1
                c = 0

                For j = 0 To iCount - 1
                    ' Cells are 1-based: data row k (counting from 0) lands on sheet row k+2,
                    ' below the header.
                    oBook.Cells(i, j + 1).Value = renglon.Item(ColumnMapping(j))
                Next
                i = i + 1
            Next
            ' Excel is made visible only after every cell is written. Finally releases this COM
            ' reference whether or not an error occurred.
            oExcel.Visible = True
            oBook = Nothing

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If oExcel IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the concept catalog and filters it by type: index 0 'P', 1 'D', 2 'C'. ValueMember
    ''' stays CLAVE_CONCEPTO, which the E.CLAVE_CONCEPTO fragments in the generate handler rely on.
    ''' </summary>
    Private Sub cmbconceptos_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbconceptos.SelectedIndexChanged
        If cmbconceptos.SelectedIndex = 0 Then
            dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosCompleto
            dtCONCEPTOS.DefaultView.RowFilter = "Tipo_Concepto = 'P'"
            clbquincenas.DataSource = dtCONCEPTOS
            clbquincenas.DisplayMember = "clave_nombre"
            clbquincenas.ValueMember = "CLAVE_CONCEPTO"
        ElseIf cmbconceptos.SelectedIndex = 1 Then
            dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosCompleto
            dtCONCEPTOS.DefaultView.RowFilter = "Tipo_Concepto = 'D'"
            clbquincenas.DataSource = dtCONCEPTOS
            clbquincenas.DisplayMember = "clave_nombre"
            clbquincenas.ValueMember = "CLAVE_CONCEPTO"
        ElseIf cmbconceptos.SelectedIndex = 2 Then
            dtCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptosCompleto
            dtCONCEPTOS.DefaultView.RowFilter = "Tipo_Concepto = 'C'"
            clbquincenas.DataSource = dtCONCEPTOS
            clbquincenas.DisplayMember = "clave_nombre"
            clbquincenas.ValueMember = "CLAVE_CONCEPTO"
        End If
    End Sub

#End Region
End Class
