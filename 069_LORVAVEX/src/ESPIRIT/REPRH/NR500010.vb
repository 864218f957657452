' Collects report filters for the payroll report NR500010_R and opens it in the CR_VISOR viewer.
' On load the form fills the month and company catalogs. FiltraPorEmpresa then loads the branch,
' worker-type, department, cost-centre, position and payroll catalogs for the selected company and
' sets default selections. On accept, CreaFechas replaces both date pickers with the chosen
' month's first and last day. PreparaFiltro then turns the checked items into filter fragments,
' which are passed as report parameters together with the grouping text that
' cmbAgrupar_SelectedIndexChanged stores in cmbOpcionSeleccionada.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports System.String
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace ESPIRIT.REPRH
Public Class NR500010
    Private da As DataHelper
    Private dt As DataTable
    Private row As DataRow

    'Catalogo
    Private dtCOMPANIAS As DataTable

    Private dtSUCURSALES As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtMESES As DataTable


    Private CadenaFiltro As String
    ''' <summary>
    ''' Stays False until the first full load finishes, so company-change events raised while
    ''' cmbEmpresa is being bound do not reload catalogs early.
    ''' </summary>
    Private lContinua As Boolean = False
    Private FiltroEmpresa As String
    Private CadenaSucursal As String
    Private CadenaTipoTrabajador As String
    Private CadenaAgrupado As String
    Private CadenaTipoNomina As String
    Private CadenaActivo As String

    Public cmbOpcionSeleccionada As String = ""

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub NR500010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmbEmp As New ComboBox
        SetCatalogosGenerales_()

    End Sub

    ''' <summary>
    ''' Months are always bound; the rest of the form is enabled only when the user has at least one
    ''' company. With no companies every input and the accept button stay disabled.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtMESES = CLS_CATALOGOS.GetCatalogoMeses()
        cmbMeses.DataSource = dtMESES
        cmbMeses.DisplayMember = "nombremes"
        cmbMeses.ValueMember = "numeromes"
        ' Preselects the current month, which assumes the month catalog lists January to December
        ' in order, one row each.
        cmbMeses.SelectedIndex = Now.Date.Month - 1

        'lista empresas
        dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

        If Not (dtCOMPANIAS Is Nothing) AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            'habilita controles
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0

            cmbReporte.Enabled = True
            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            dtpInicio.Enabled = True
            dtpFinal.Enabled = True
            cmbAgrupar.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True

            ' Runs before lContinua is set, so this is the only catalog load triggered by the
            ' initial company selection.
            FiltraPorEmpresa()

            cmbReporte.SelectedIndex = 0
            dtpInicio.Value = Now.Date
            dtpFinal.Value = Now.Date

            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            cmbReporte.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Pressing Enter moves focus to the next control in tab order, as Tab would.
    ''' </summary>
    Private Sub NR500010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If

    End Sub

    ''' <summary>
    ''' Builds the date range and filters, then shows the report modally. Both buttons are disabled
    ''' meanwhile and re-enabled in Finally even when any step throws.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            ' CreaFechas must run first because it overwrites dtpInicio and dtpFinal, which are
            ' read below as @fecha_i and @fecha_f.
            CreaFechas()
            PreparaFiltro()

            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            Dim objRepTra = New NR500010_R

            objRepTra.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            objRepTra.SetParameterValue("@cveempresa", FiltroEmpresa.Trim)
            objRepTra.SetParameterValue("@FiltroNomina", CadenaTipoNomina.Trim)
            objRepTra.SetParameterValue("@FiltroActivo", CadenaActivo.Trim)
            objRepTra.SetParameterValue("@fecha_i", dtpInicio.Value)
            objRepTra.SetParameterValue("@fecha_f", dtpFinal.Value)
            objRepTra.SetParameterValue("@FiltroSucursal", CadenaSucursal.Trim)
            objRepTra.SetParameterValue("@FiltroTipoTrabajador", CadenaTipoTrabajador.Trim)
            objRepTra.SetParameterValue("@FiltroAgrupado", CadenaAgrupado.Trim)
            ' The report type is passed as the position in cmbReporte, not its text, so reordering
            ' that combo changes the meaning.
            objRepTra.SetParameterValue("@Tiporep", cmbReporte.SelectedIndex)
            objRepTra.SetParameterValue("@mes", cmbMeses.SelectedValue)
            objRepTra.SetParameterValue("@TitMes", cmbMeses.Text.Trim)


            Using visorReporte As New CR_VISOR

                visorReporte.ReporteLogon(objRepTra)
                visorReporte.crvVisor.ReportSource = objRepTra
                visorReporte.ShowDialog()
            End Using
            objRepTra.Close()
            objRepTra.Dispose()

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click_1  : " + ex.Message)

        Finally

            Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True

        End Try


    End Sub

    ''' <summary>
    ''' Binds a checked list box to a table with the given display and value columns; the return
    ''' value is always Nothing.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

        Return Nothing

    End Function

    ''' <summary>
    ''' One handler for the three select/deselect buttons; each toggles its own checked list.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click

        If sender Is btnSeleccion2 Then selecdeselec(chkSucursales, btnSeleccion2, 1)
        If sender Is btnSeleccion3 Then selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        If sender Is btnSeleccion4 Then selecdeselec(chkAgrupado, btnSeleccion4, 1)

    End Sub

    ''' <summary>
    ''' Toggles every item in chkList and swaps the button caption between an "S..." and a "Des..."
    ''' form. It checks all when nothing is checked or the caption starts with "S", otherwise it
    ''' unchecks all. For example "Seleccionar" becomes "Deseleccionar" and back. Replace affects
    ''' every capital "S" and every "Des" in the caption.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)

        Dim cadena As String = Microsoft.VisualBasic.Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or cadena = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub

    ''' <summary>
    ''' Checks every item; an empty list gives no iterations.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim intcont As Integer
        Dim index As Integer
        index = chkList.Items.Count - 1
        For intcont = 0 To index
            chkList.SetItemCheckState(intcont, CheckState.Checked)
            chkList.SetItemChecked(intcont, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim intcont As Integer
        Dim index As Integer
        index = chkList.Items.Count - 1

        For intcont = 0 To index
            chkList.SetItemCheckState(intcont, CheckState.Unchecked)
            chkList.SetItemChecked(intcont, False)
        Next
    End Sub

    ''' <summary>
    ''' Rebinds chkAgrupado to the catalog matching the chosen grouping and checks all of it. Any
    ''' other grouping unchecks the list and disables it and its button, since PreparaFiltro then
    ''' filters by a non-empty key instead of by items.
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
    ''' Rebuilds all five filter fragments from scratch on each call. The branch fragment has no
    ''' leading " and" and the others do, so the report side must put the branch fragment first.
    ''' Keys are quoted with single quotes doubled. For example, checked branch keys 01 and 02 give
    ''' " (CLAVE_SUCURSAL in ('01','02'))".
    ''' </summary>
    Private Sub PreparaFiltro()
        Dim cadena, nomcampo As String
        Dim collection As CheckedListBox.CheckedItemCollection
        Dim i As Integer

        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""

        '------------------------------------------------------------------------------------
        nomcampo = "CLAVE_SUCURSAL"

        collection = chkSucursales.CheckedItems
        If collection.Count > 0 Then
            CadenaSucursal = " (" & nomcampo & " in ("
            For i = 0 To collection.Count - 1
                ' The bound key is read by making each checked item the selected one and then
                ' taking SelectedValue, so the list's selection ends on the last checked item.
                chkSucursales.SelectedItem = collection(i)
                cadena = chkSucursales.SelectedValue.ToString.Trim
                CadenaSucursal += "'" & cadena.Replace("'", "''") & "'"
                If i < collection.Count - 1 Then
                    CadenaSucursal += ","
                End If
            Next
            CadenaSucursal += "))"
        Else
            ' With no branch checked the filter becomes in (''), which matches only rows whose
            ' branch key is empty, rather than dropping the restriction.
            CadenaSucursal = " (" & nomcampo & " in (''))"
        End If


        '------------------------------------------------------------------------------------
        nomcampo = "CLAVE_FACTOR"
        collection = chkTipoTrabajador.CheckedItems
        If collection.Count > 0 Then
            CadenaTipoTrabajador = " and (" & nomcampo & " in ("
            For i = 0 To collection.Count - 1
                chkTipoTrabajador.SelectedItem = collection(i)
                cadena = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador += "'" & cadena.Replace("'", "''") & "'"
                If i < collection.Count - 1 Then
                    CadenaTipoTrabajador += ","
                End If
            Next
            CadenaTipoTrabajador += "))"
        Else
            ' With no worker type checked the fragment is empty, so worker type is not restricted.
            CadenaTipoTrabajador = ""
        End If

        '------------------------------------------------------------------------------------
        If cmbAgrupar.SelectedIndex = 0 Then
            nomcampo = "CLAVE_DEPTO"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            nomcampo = "CLAVE_CENTRO"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            nomcampo = "CLAVE_PUESTO"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            nomcampo = "CLAVE_SUCURSAL"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            nomcampo = "CLAVE_COMPANIA"
        End If

        ' Only the first three grouping positions filter by the checked items. Positions 3 and 4
        ' only require a non-empty key, and any other position leaves CadenaAgrupado empty.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then

            collection = chkAgrupado.CheckedItems
            If collection.Count > 0 Then
                CadenaAgrupado = " and (" & nomcampo & " in ("
                For i = 0 To collection.Count - 1
                    chkAgrupado.SelectedItem = collection(i)
                    cadena = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado += "'" & cadena.Replace("'", "''") & "'"
                    If i < collection.Count - 1 Then
                        CadenaAgrupado += ","
                    End If
                Next
                CadenaAgrupado += "))"
            Else
                CadenaAgrupado = ""
            End If

        ElseIf cmbAgrupar.SelectedIndex = 3 Then

            CadenaAgrupado = " and (" & nomcampo & " <> '')"

        ElseIf cmbAgrupar.SelectedIndex = 4 Then

            CadenaAgrupado = " and (" & nomcampo & " <> '')"
        End If

        '------------------------------------------------------------------------------------
        If cmbPersonal.SelectedIndex = 0 Then
            CadenaActivo = " and (ACTIVO = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then
            CadenaActivo = " and (ACTIVO = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then
            CadenaActivo = " and (ACTIVO <> '')"
        End If

        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaTipoNomina += " and (CLAVE_NOMINA <> '')"
        Else
            CadenaTipoNomina += " and (CLAVE_NOMINA = '" & cmbNomina.SelectedValue.Trim.Replace("'", "''") & "')"
        End If

    End Sub

    ''' <summary>
    ''' Reloads every company-dependent catalog for the selected company and resets payroll, staff
    ''' status and grouping to their defaults. All three checked lists end fully checked except when
    ''' the grouping disables chkAgrupado.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        FiltroEmpresa = cmbEmpresa.SelectedValue

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        cmbNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0
        cmbPersonal.SelectedIndex = 2

        cmbAgrupar.SelectedIndex = 0

        ' The lists were just rebound. selecdeselec checks everything when nothing is checked or
        ' the caption starts with "S", and it flips the caption accordingly.
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)

        CheckListItems_(chkAgrupado)

        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        ' Repeats the grouping handler's binding because SelectedIndexChanged does not fire when
        ' cmbAgrupar was already at position 0. Without this, chkAgrupado would keep the previous
        ' company's catalog.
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
    ''' Ignored until SetCatalogosGenerales_ finishes, which prevents catalog loads during the
    ''' initial DataSource binding.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the start no later than the end by pushing the end forward. The resulting change event
    ''' on dtpFinal then finds the order valid, so the two handlers do not loop.
    ''' </summary>
    Private Sub dtpInicio_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpInicio.ValueChanged
        If dtpInicio.Value > dtpFinal.Value Then
            dtpFinal.Value = dtpInicio.Value
        End If
    End Sub

    ''' <summary>
    ''' Mirror rule: an end earlier than the start pulls the start back.
    ''' </summary>
    Private Sub dtpFinal_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFinal.ValueChanged
        If dtpFinal.Value < dtpInicio.Value Then
            dtpInicio.Value = dtpFinal.Value
        End If
    End Sub

    ''' <summary>
    ''' Sets the range to the whole selected month of the current year, using the DIAS_MES column of
    ''' that month's catalog row. For month 2 with DIAS_MES 28, the texts are "01/2/" and "28/2/"
    ''' followed by the current year. Each text is converted to a date with the current culture, so
    ''' a day-first culture is required. If no catalog row matches, Result(0) throws and the accept
    ''' handler shows the message.
    ''' </summary>
    Private Sub CreaFechas()
        Dim Result() As DataRow
        Dim diasmes As Integer

        Result = dtMESES.Select("NumeroMes = " & cmbMeses.SelectedValue)
        diasmes = Result(0)("DIAS_MES")

        dtpInicio.Value = "01" & "/" & cmbMeses.SelectedValue.ToString.Trim & "/" & Now.Year.ToString.Trim
        dtpFinal.Value = diasmes & "/" & cmbMeses.SelectedValue.ToString.Trim & "/" & Now.Year.ToString.Trim
    End Sub

End Class
End Namespace
