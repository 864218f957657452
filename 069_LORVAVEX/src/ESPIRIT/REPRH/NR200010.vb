' Lets the user choose a company, branches, worker types, a grouping, staff status, payroll type,
' movement types and a date range, then runs sp_RH_GetMovimientosAfiliatorios_ and shows report
' NR200010_R in a modal viewer. Load calls SetCatalogosGenerales_, which binds the companies and
' then calls FiltraPorEmpresa to load the per-company catalogs and reset the filters; later
' company changes call FiltraPorEmpresa again once lContinua is True. On Aceptar, PreparaFiltro
' turns the checked items and combo choices into SQL fragments held in form fields, and the click
' handler passes them to the procedure. The department, position and cost-centre tables are loaded
' by FiltraPorEmpresa and bound to chkAgrupado later, depending on the text chosen in cmbAgrupar.
Imports MinetraPresentation
Imports Procnasa
Imports CrystalDecisions.Shared

Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine


Namespace ESPIRIT.REPRH

Public Class NR200010

    Private da As PROCNASA.DataAccess.DataHelper
    Private dt As DataTable
    Private row As DataRow
    ''' <summary>
    ''' Companies visible to the current login, loaded once per Load; an empty result leaves every
    ''' filter control and the Aceptar button disabled.
    ''' </summary>
    Private dtCOMPANIAS As Data.DataTable
    ''' <summary>
    ''' These per-company tables are replaced on each FiltraPorEmpresa run; the department,
    ''' cost-centre and position tables wait here until a cmbAgrupar choice binds one of them to
    ''' chkAgrupado.
    ''' </summary>
    Private dtSUCURSALES As Data.DataTable
    Private dtTIPOTRABAJADOR As Data.DataTable
    Private dtDEPARTAMENTOS As Data.DataTable
    Private dtCENTROCOSTO As Data.DataTable
    Private dtPUESTO As Data.DataTable
    ''' <summary>
    ''' Movement types are loaded once in SetCatalogosGenerales_ and stay the same when the company
    ''' changes.
    ''' </summary>
    Private dtTIPOMOV As Data.DataTable
    ''' <summary>
    ''' Empty until the first FiltraPorEmpresa run, then overwritten with the trimmed cmbAgrupar
    ''' text whenever the grouping is set.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""
    Private CadenaFiltro As String
    ''' <summary>
    ''' Stays False until the first full setup ends, so the SelectedIndexChanged events raised while
    ''' cmbEmpresa is bound and set to index 0 do not rerun FiltraPorEmpresa before the catalogs and
    ''' lists exist.
    ''' </summary>
    Private lContinua As Boolean = False
    'Filtros
    Private FiltroEmpresa As String
    ''' <summary>
    ''' SQL fragments written by PreparaFiltro over the aliases T, N and MD and sent as text
    ''' parameters to the stored procedure; PreparaFiltro leaves each one at least as an empty
    ''' string, which the Trim calls in btnAceptar_Click_1 rely on.
    ''' </summary>
    Private CadenaSucursal As String
    Private CadenaTipoTrabajador As String
    Private CadenaAgrupado As String
    Private CadenaTipoNomina As String
    Private CadenaActivo As String
    Private CadenaMovimientos As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub NR200010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbNomina As New ComboBox
        SetCatalogosGenerales_()
    End Sub
    Private Sub SetCatalogosGenerales_()
        ' The catalog is filtered by the trimmed login of the current user.
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            ' This raises cmbEmpresa_SelectedIndexChanged, which does nothing yet because
            ' lContinua is still False.
            cmbEmpresa.SelectedIndex = 0
            ' Bound before FiltraPorEmpresa, which leaves the movement list alone, so its items
            ' start unchecked until btnSeleccion5 is used.
            dtTIPOMOV = CLS_CATALOGOS.GetCatalogoTiposMovimientos()
            infoLstconceptos(chkMovimientos, dtTIPOMOV, "descripcion", "tipo")
            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            cmbOrdenado.Enabled = True
            dtpInicio.Enabled = True
            dtpFinal.Enabled = True
            cmbOrdenado.Enabled = True
            cmbAgrupar.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion5.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True
            ' Runs after SelectedIndex = 0 so that SelectedValue holds a company key.
            FiltraPorEmpresa()
            ' Both dates start at today with no time part, so a report run without changes covers
            ' a single day.
            dtpInicio.Value = Now.Date
            dtpFinal.Value = Now.Date
            cmbOrdenado.SelectedIndex = 0
            lContinua = True
        Else
            ' With no companies lContinua stays False, so the company combo never triggers a
            ' reload.
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            cmbOrdenado.Enabled = False
            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            cmbOrdenado.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion5.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub
    Private Sub NR200010_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' KeyPreview is on, so Enter in any control moves focus like Tab.
            ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Control path: build the filters, run the procedure on its own connection, then open the
    ''' report; any exception at any step ends in one message box.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            PreparaFiltro()
            ' The buttons stay disabled while the procedure and the viewer run; Finally re-enables
            ' them even after an error.
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            Dim CnTmp As System.Data.SqlClient.SqlConnection
            Dim CmdTmp As System.Data.SqlClient.SqlCommand
            Dim f As Integer

            ' The inner Try disposes the command and connection even when the procedure throws;
            ' the exception then goes to the outer Catch and no report is shown.
            CnTmp = New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Try
            CnTmp.Open()

            CmdTmp = New System.Data.SqlClient.SqlCommand
            CmdTmp.Connection = CnTmp
            ' CommandTimeout is in seconds; 30000 allows about 8.3 hours.
            CmdTmp.CommandTimeout = 30000
            CmdTmp.CommandType = CommandType.StoredProcedure
            CmdTmp.CommandText = "sp_RH_GetMovimientosAfiliatorios_"
            ' Each fragment goes in as a plain string parameter, so the procedure receives SQL
            ' text rather than separate values.
            CmdTmp.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
            CmdTmp.Parameters.Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
            CmdTmp.Parameters.Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
            CmdTmp.Parameters.Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
            CmdTmp.Parameters.Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
            CmdTmp.Parameters.Add("@FILTROACTIVO", CadenaActivo.Trim)
            CmdTmp.Parameters.Add("@FILTROMOVS", CadenaMovimientos.Trim)
            CmdTmp.Parameters.Add("@FECHA_I", dtpInicio.Value)
            CmdTmp.Parameters.Add("@FECHA_F", dtpFinal.Value)
            ' The procedure receives the position in cmbOrdenado (0 Clave, 1 Nom first, 2 A. Pat
            ' first), so the designer item order is part of the contract.
            CmdTmp.Parameters.Add("@ORDEN", cmbOrdenado.SelectedIndex)
            CmdTmp.Parameters.Add("@AGRUPA", cmbAgrupar.Text.Trim)
            ' The procedure runs before the report object is created.
            f = CmdTmp.ExecuteNonQuery()
            CmdTmp.Parameters.Clear()
            Finally
                If Not CmdTmp Is Nothing Then CmdTmp.Dispose()
                CnTmp.Dispose()
            End Try

            ' The report takes only the grouping text as a parameter; the filters reach it only
            ' through the procedure that ran before.
            Dim rptObj As New LORVAVEX.NR200010_R
            ' Carries the grouping text last stored by cmbAgrupar_SelectedIndexChanged or
            ' FiltraPorEmpresa.
            rptObj.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)

            ' ShowDialog blocks until the viewer closes, so the report is closed and disposed only
            ' after the user is done with it.
            With New CR_VISOR
                .ReporteLogon(rptObj)
                .crvVisor.ReportSource = rptObj
                .ShowDialog()
                .Dispose()
            End With
            rptObj.Close()
            rptObj.Dispose()

        Catch exc As Exception
            ' The method name is prefixed to the message, so the user sees where the error came
            ' from.
            MessageBox.Show("btnAceptar_Click  : " & exc.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' DataSource is set before the members so the display and value columns apply to the new
    ''' table.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click, btnSeleccion5.Click
        ' A single handler serves four buttons; the sender picks the list that each button
        ' controls.
        If sender Is btnSeleccion2 Then
            selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            selecdeselec(chkAgrupado, btnSeleccion4, 1)
        ElseIf sender Is btnSeleccion5 Then
            selecdeselec(chkMovimientos, btnSeleccion5, 1)
        End If
    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        ' Only the first character of the caption decides the action.
        Dim strLet As String = Mid(boton.Text, 1, 1)

        ' If nothing is checked, every item is checked whatever the caption says. Example: caption
        ' "Sel" becomes "Desel"; a second Replace("S", "Des") leaves "Desel" alone because the
        ' lowercase s does not match, and unchecking turns "Desel" back into "Sel".
        If chkList.CheckedItems.Count = 0 Or strLet = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' An empty list makes the loop run zero times, so nothing changes.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim l_Pos As Integer

        For l_Pos = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(l_Pos, CheckState.Checked)
            chkList.SetItemChecked(l_Pos, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim l_Pos As Integer

        For l_Pos = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(l_Pos, CheckState.Unchecked)
            chkList.SetItemChecked(l_Pos, False)
        Next
    End Sub

    ''' <summary>
    ''' Rebinds chkAgrupado to the catalog that matches the chosen text and checks all of its items;
    ''' any other text empties the selection and disables the list.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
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
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub
    ''' <summary>
    ''' Rebuilds every filter fragment from the current control state on each run; the branch and
    ''' movement fragments are always produced, and the others may be empty.
    ''' </summary>
    Private Sub PreparaFiltro()
        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        ' CadenaTipoNomina is extended with &= below, so it must be cleared here or each run would
        ' append another payroll clause to the last one.
        CadenaTipoNomina = ""
        CadenaActivo = ""

        Dim NombreTabla, vTexto As String
        ' Table aliases and column names are fixed here and must match the query inside the stored
        ' procedure.
        NombreTabla = "T.cve111"

        'Sucursales
        Dim lst As CheckedListBox.CheckedItemCollection = chkSucursales.CheckedItems
        ' Builds a SQL fragment with quotes doubled, e.g. checked values 01 and A'B give
        ' "(T.cve111 in ('01','A''B'))". With nothing checked the clause stays and holds only the
        ' empty string. This fragment has no leading " and ", while the worker type, grouping,
        ' active and payroll fragments each start with one and drop out entirely when empty.
        If lst.Count > 0 Then
            CadenaSucursal = "(" & NombreTabla & " in ("
            For l As Integer = 0 To lst.Count - 1
                ' SelectedValue is read through the selection, so each checked item is selected in
                ' turn and the list ends with the last checked item selected.
                chkSucursales.SelectedItem = lst.Item(l)
                vTexto = chkSucursales.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaSucursal += "'" & vTexto & "'"
                If l < lst.Count - 1 Then
                    CadenaSucursal += ","
                End If
            Next
            CadenaSucursal += "))"
        Else
            CadenaSucursal = "(" & NombreTabla & " in (''))"
        End If
        'Tipo de Trabjador
        NombreTabla = "T.cve329"
        lst = chkTipoTrabajador.CheckedItems
        ' Same construction as the branch fragment, except that an empty selection drops the
        ' worker type condition entirely rather than matching nothing.
        If lst.Count > 0 Then
            CadenaTipoTrabajador = " and (" & NombreTabla & " in ("
            For l As Integer = 0 To lst.Count - 1
                chkTipoTrabajador.SelectedItem = lst.Item(l)
                vTexto = chkTipoTrabajador.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaTipoTrabajador += "'" & vTexto & "'"
                If l < lst.Count - 1 Then
                    CadenaTipoTrabajador += ","
                End If
            Next
            CadenaTipoTrabajador += "))"
        Else
            CadenaTipoTrabajador = ""
        End If

        'Agrupado
        If cmbAgrupar.SelectedIndex = 0 Then
            NombreTabla = "T.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            NombreTabla = "T.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            NombreTabla = "T.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            NombreTabla = "T.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            NombreTabla = "T.cve340"
        End If

        ' Indexes 0 to 2 filter on the checked keys. Example: two checked departments with keys 10
        ' and 20 give " and (T.cve109 in ('10','20'))".
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or _
            cmbAgrupar.SelectedIndex = 2 Then
            lst = chkAgrupado.CheckedItems
            If lst.Count > 0 Then
                CadenaAgrupado = " and (" & NombreTabla & " in ("
                For l As Integer = 0 To lst.Count - 1
                    chkAgrupado.SelectedItem = lst.Item(l)
                    vTexto = chkAgrupado.SelectedValue.ToString.Trim.Replace("'", "''")
                    CadenaAgrupado += "'" & vTexto & "'"
                    If l < lst.Count - 1 Then
                        CadenaAgrupado += ","
                    End If
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = ""
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            CadenaAgrupado = " and (" & NombreTabla & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaAgrupado = " and (" & NombreTabla & " <> '')"
        End If

        'Activo
        If cmbPersonal.SelectedIndex = 0 Then
            CadenaActivo = " and (T.cve343 = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = " and (T.cve343 = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = " and (T.cve343 <> '')"
        End If
        'Nomina
        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaTipoNomina &= ""
        Else
            ' Uses the payroll key from SelectedValue with quotes doubled, e.g. key Q'1 gives "
            ' and (N.cve116 = 'Q''1')".
            CadenaTipoNomina &= " and (N.cve116 = '" & cmbNomina.SelectedValue.Trim.Replace("'", "''") & "')"
        End If
        'Movimientos
        NombreTabla = "MD.cve144"
        lst = chkMovimientos.CheckedItems
        If lst.Count > 0 Then
            CadenaMovimientos = " (" & NombreTabla & " in ("
            For l As Integer = 0 To lst.Count - 1
                chkMovimientos.SelectedItem = lst.Item(l)
                vTexto = chkMovimientos.SelectedValue.ToString.Trim.Replace("'", "''")
                CadenaMovimientos += "'" & vTexto & "'"
                If l < lst.Count - 1 Then
                    CadenaMovimientos += ","
                End If
            Next
            CadenaMovimientos += "))"
        Else
            CadenaMovimientos = " (" & NombreTabla & " in (''))"
        End If
    End Sub
    ''' <summary>
    ''' Reloads every per-company catalog for the selected company and resets the payroll, staff,
    ''' grouping and selection controls to their defaults.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue 'Filtro de Empresa

        ' The branch, worker type, department and position catalogs are filtered by both the
        ' user's login and the company key.
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        ' Unlike the other catalogs, the cost centres are filtered only by the trimmed company
        ' key.
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")
        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        ' Requires at least one payroll type; an empty catalog makes this assignment throw.
        cmbNomina.SelectedIndex = 0

        ' Defaults to Ambos, covering active and inactive staff.
        cmbPersonal.SelectedIndex = 2

        ' Index 0 is the grouping default, and PreparaFiltro maps it to T.cve109 with a list of
        ' checked keys.
        cmbAgrupar.SelectedIndex = 0
        ' Each call toggles, so the result depends on the button text and on which items remain
        ' checked after the lists are rebound.
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        ' Whatever the toggle above did, this leaves every grouping item checked and the button
        ' caption in its "Des" form.
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
        ' This repeats the cmbAgrupar handler because setting SelectedIndex to 0 raises no
        ' SelectedIndexChanged when the index is already 0, which is the case on every company
        ' change after the first.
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
        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' Once setup has finished, each company change reloads the catalogs and discards the user's
    ''' earlier selections.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub
End Class

End Namespace
