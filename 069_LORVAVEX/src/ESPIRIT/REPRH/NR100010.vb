' A Windows Forms dialog that collects report filters and runs a stored procedure with them before
' showing a report in a viewer. On load it fills the company list for the logged-in user. If any
' company is found, it loads the catalogs for the selected company and enables the controls;
' otherwise every control stays disabled. The accept button rebuilds the filter strings from the
' current checks and combos, then passes them to the procedure. After that it opens the report
' with the grouping and accumulated-view choices. The catalog tables and filter strings are
' form-level state shared by these steps.
#Region " Imports "

Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ESPIRIT
Imports System.Drawing.Printing
Imports System.Reflection.MethodBase
Imports System.Data
Imports System.Data.SqlClient

#End Region

Namespace ESPIRIT.REPRH
''' <summary>
''' Form whose controls are filled from per-company catalogs; every catalog is reloaded whenever the
''' chosen company changes.
''' </summary>
Public Class NR100010
    Inherits System.Windows.Forms.Form

#Region " Declaraciones privadas "

	'GENERAL
	Dim da As DataHelper
	Dim dt As DataTable
	Dim row As DataRow
	''' <summary>
	''' Company catalog bound to cmbEmpresa; its CLAVE_COMPANIA value becomes FiltroEmpresa.
	''' </summary>
	Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    ''' <summary>
    ''' Department, cost centre and position catalogs are loaded per company but bound to
    ''' chkAgrupado only when the matching grouping is chosen.
    ''' </summary>
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtEJERCICIOS As DataTable

    Public cmbOpcionSeleccionada As String = ""
    Dim CadenaFiltro As String
    ''' <summary>
    ''' Stays False until the first company load finishes, so the company combo's change event does
    ''' nothing while SetCatalogosGenerales_ is still binding it.
    ''' </summary>
    Dim lContinua As Boolean = False

    Dim FiltroEmpresa As String
    ''' <summary>
    ''' SQL condition fragments rebuilt by PreparaFiltro on every accept click; each one except the
    ''' branch fragment starts with " and " so they can be appended after it.
    ''' </summary>
    Dim CadenaSucursal As String
    Dim CadenaTipoTrabajador As String
    Dim CadenaAgrupado As String
    Dim CadenaTipoNomina As String
    Dim CadenaActivo As String


#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region


#Region " Procedimientos privados "

	Private Sub NR100010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dt As New ComboBox
        Call SetCatalogosGenerales_()
    End Sub


#End Region

    ''' <summary>
    ''' Sets default combo positions, then loads the companies visible to the current login and
    ''' enables or disables the whole form depending on whether any came back.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()

        cmbVerAcumulado.SelectedIndex = 0
        cmbBimestre.SelectedIndex = 0

        ' The login is trimmed before the lookup; the same login is passed untrimmed to most
        ' catalog calls in FiltraPorEmpresa.
        dtCOMPANIAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoCompaniasPfl(MOD_GLOBAL.gUSUARIO.Login.Trim)
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            cmbNomina.Enabled = True
            cmbPersonal.Enabled = True
            cmbVerAcumulado.Enabled = True
            cmbEjercicio.Enabled = True
            cmbBimestre.Enabled = True
            cmbAgrupar.Enabled = True

            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True

            ' The per-company catalogs must be loaded before lContinua is set, so later company
            ' changes reload them through the change event instead of during this first binding.
            Call FiltraPorEmpresa()
            lContinua = True
        Else
            ' With no company rows, nothing can be filtered, so the accept and select buttons are
            ' disabled along with the combos.
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            cmbPersonal.Enabled = False
            cmbVerAcumulado.Enabled = False
            cmbEjercicio.Enabled = False
            cmbBimestre.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub


	''' <summary>
	''' Enter moves focus to the next control, the same way Tab does.
	''' </summary>
	Private Sub NR100010_KeyDown(ByVal sender As System.Object,ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
		If e.KeyCode = System.Windows.Forms.Keys.Enter Then
			Me.ProcessTabKey(True)
		End If
    End Sub

    ''' <summary>
    ''' Builds the filters, runs the stored procedure on the system connection, then shows the
    ''' report; buttons are disabled and the wait cursor shown until the Finally block restores
    ''' them.
    ''' </summary>
    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' Runs first so the filter strings reflect the current checks and combo choices, not
            ' an earlier click.
            Call PreparaFiltro()
            btnAceptar.Enabled = False
            btnCancelar.Enabled = False
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Using cnConexion As New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cnConexion.Open()
            Using cmdComando As New SqlCommand
            cmdComando.Connection = cnConexion
            ' CommandTimeout is in seconds, so the procedure may run for a long time before the
            ' call gives up.
            cmdComando.CommandTimeout = 30000
            cmdComando.CommandType = CommandType.StoredProcedure
            cmdComando.CommandText = "sp_RH_GetDatosInfonavit_"
            cmdComando.Parameters.Add("@CVEEMPRESA", FiltroEmpresa.Trim)
            cmdComando.Parameters.Add("@FILTROSUCURSAL", CadenaSucursal.Trim)
            cmdComando.Parameters.Add("@FILTROTIPOTRAB", CadenaTipoTrabajador.Trim)
            cmdComando.Parameters.Add("@FILTROAGRUPA", CadenaAgrupado.Trim)
            cmdComando.Parameters.Add("@FILTRONOMINA", CadenaTipoNomina.Trim)
            cmdComando.Parameters.Add("@FILTROACTIVO", CadenaActivo.Trim)
            ' CInt fails on an empty or non-numeric year text; the Catch block then shows the
            ' message and the report is not opened.
            cmdComando.Parameters.Add("@ANIO", CInt(cmbEjercicio.Text))
            ' The bimester is sent as a 1-based number: the first combo item, index 0, goes as 1.
            cmdComando.Parameters.Add("@BIMESTRE", CInt(cmbBimestre.SelectedIndex + 1))
            Dim iLeidos As Integer = cmdComando.ExecuteNonQuery()
            cmdComando.Parameters.Clear()
            End Using
            End Using

            ' The report is created only after the procedure has returned; logon is applied to the
            ' report before it is given to the viewer.
            Using Reporte As New NR100010_R
            Reporte.SetParameterValue("@CampoAgrupacion", cmbOpcionSeleccionada)
            Reporte.SetParameterValue("@VERACUM", cmbVerAcumulado.Text.Trim)
            Using oVisor As New CR_VISOR()

            oVisor.ReporteLogon(Reporte)
            oVisor.crvVisor.ReportSource = Reporte
            oVisor.ShowDialog()
            End Using
            End Using

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click  : " & ex.Message)
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub
    ''' <summary>
    ''' Binds a checked list to a catalog table; the display and value names must match columns of
    ''' that table.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, _
                                     ByVal display As String, ByVal value As String)
        With clb
            .DataSource = dt 'los datos del catalogo
            .DisplayMember = display
            .ValueMember = value
        End With
    End Function
    ''' <summary>
    ''' Sends each of the three select buttons to the toggle with its own list.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion3.Click, btnSeleccion2.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then
            Call selecdeselec(chkSucursales, btnSeleccion2, 1)
        ElseIf sender Is btnSeleccion3 Then
            Call selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        ElseIf sender Is btnSeleccion4 Then
            Call selecdeselec(chkAgrupado, btnSeleccion4, 1)
        End If
    End Sub

    ''' <summary>
    ''' Toggles all checks in a list and swaps the button caption. If nothing is checked or the
    ''' caption starts with "S", it checks every item and replaces "S" with "Des". Otherwise it
    ''' unchecks every item and replaces "Des" with "S". Replace is case-sensitive, so only a
    ''' capital S is swapped. After one click the caption starts with "D", so the next click clears
    ''' the list.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim boton1 As String
        boton1 = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or boton1 = "S" Then
            Call CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            Call UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

    End Sub
    ''' <summary>
    ''' Checks every item; an empty list is left as is.
    ''' </summary>
    Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1 Step 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    ''' <summary>
    ''' Unchecks every item; an empty list is left as is.
    ''' </summary>
    Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1 Step 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)

            chkList.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Rebinds the grouping list to the catalog that matches the chosen text and checks all of it;
    ''' any other choice clears and disables the list. PreparaFiltro picks columns by SelectedIndex,
    ''' not by this text, so the combo item order must stay in step with both.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged

        If cmbAgrupar.Text = "Departamento" Then
            Call infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            Call infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            Call infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            Call UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim
    End Sub

    ''' <summary>
    ''' Turns the checked lists and combos into SQL condition strings. For example, branches checked
    ''' with values A and B give "(T.cve111 in ('A','B'))". An empty check list gives no fragment,
    ''' except for branches, which fall back to an IN list holding only the empty string.
    ''' </summary>
    Private Sub PreparaFiltro()
        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaAgrupado = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""

        Dim sCampo As String = "T.cve111"
        Dim ckListItem As CheckedListBox.CheckedItemCollection = Me.chkSucursales.CheckedItems

        Dim sOtro As String

        Dim I As Integer

        If ckListItem.Count > 0 Then
            CadenaSucursal = "(" & sCampo & " in ("
            For I = 0 To ckListItem.Count - 1
                ' Selecting each checked item makes SelectedValue return its ValueMember key; this
                ' moves the list's selection as a side effect.
                chkSucursales.SelectedItem = ckListItem(I)
                sOtro = chkSucursales.SelectedValue.ToString.Trim
                CadenaSucursal &= "'" & sOtro & "'"
                If I < ckListItem.Count - 1 Then
                    CadenaSucursal &= ","
                End If
            Next
            CadenaSucursal &= "))"
        Else
            CadenaSucursal = "(" & sCampo & " in (''))"
        End If

        sCampo = "T.cve329"
        ckListItem = Me.chkTipoTrabajador.CheckedItems

        If ckListItem.Count > 0 Then
            CadenaTipoTrabajador = " and (" & sCampo & " in ("
            For I = 0 To ckListItem.Count - 1
                chkTipoTrabajador.SelectedItem = ckListItem(I)
                sOtro = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador &= "'" & sOtro & "'"
                If I < ckListItem.Count - 1 Then
                    CadenaTipoTrabajador &= ","
                End If
            Next
            CadenaTipoTrabajador &= "))"
        Else
            CadenaTipoTrabajador = ""
        End If

        ' Maps the grouping index to a column. With no selection (-1), none of the branches below
        ' match and CadenaAgrupado keeps the empty value set above.
        If cmbAgrupar.SelectedIndex = 0 Then
            sCampo = "T.cve109"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            sCampo = "T.cve342"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            sCampo = "T.cve110"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            sCampo = "T.cve111"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            sCampo = "T.cve340"
        End If

        ' Only indexes 0 to 2 use the checked grouping keys. Indexes 3 and 4 just require the
        ' column to be non-empty.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Then
            ckListItem = Me.chkAgrupado.CheckedItems

            If ckListItem.Count > 0 Then
                CadenaAgrupado = " and (" & sCampo & " in ("
                For I = 0 To ckListItem.Count - 1
                    chkAgrupado.SelectedItem = ckListItem(I)
                    sOtro = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaAgrupado &= "'" & sOtro & "'"
                    If I < ckListItem.Count - 1 Then
                        CadenaAgrupado &= ","
                    End If
                Next
                CadenaAgrupado &= "))"
            Else
                CadenaAgrupado = ""
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            CadenaAgrupado = " and (" & sCampo & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then 'General
            CadenaAgrupado = " and (" & sCampo & " <> '')"
        End If

        ' With no selection (-1), no active-status condition is added.
        If cmbPersonal.SelectedIndex = 0 Then 'Activo
            CadenaActivo = " and (T.cve343 = 'SI')"
        ElseIf cmbPersonal.SelectedIndex = 1 Then 'No Activo
            CadenaActivo = " and (T.cve343 = 'NO')"
        ElseIf cmbPersonal.SelectedIndex = 2 Then 'Ambos
            CadenaActivo = " and (T.cve343 <> '')"
        End If


        If cmbNomina.Text.ToUpper.Trim = "TODOS" Then
            CadenaTipoNomina &= ""
        Else
            CadenaTipoNomina &= " and (N.cve116 = '" & cmbNomina.SelectedValue.Trim & "')"
        End If
    End Sub

    ''' <summary>
    ''' Reloads every catalog for the selected company, rebinds the lists and resets the combos to
    ''' their defaults. It then checks all branches, worker types and grouping items.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue

        ' Ejercicios
        dtEJERCICIOS = CLS_CATALOGOS.GetEjerciciosAcumuladosEmpresa(FiltroEmpresa.Trim)
        cmbEjercicio.DataSource = dtEJERCICIOS
        cmbEjercicio.DisplayMember = "ejercicio"
        cmbEjercicio.ValueMember = "ejercicio"
        cmbEjercicio.SelectedIndex = 0

        dtSUCURSALES = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoSucursalesPfl(MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)
        Call infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)
        Call infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        dtDEPARTAMENTOS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoDepartamentosPfl(MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)

        dtPUESTO = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoPuestosPfl(MOD_GLOBAL.gUSUARIO.Login, FiltroEmpresa)

        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        cmbNomina.DataSource = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetCatalogoTiposNominaNomiExcelPfl(MOD_GLOBAL.gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0

        ' Index 2 is the "both" option, which PreparaFiltro turns into a non-empty status
        ' condition.
        cmbPersonal.SelectedIndex = 2

        cmbAgrupar.SelectedIndex = 0
        ' The freshly bound lists have nothing checked, so each toggle checks every item and flips
        ' its caption.
        Call selecdeselec(chkSucursales, btnSeleccion2, 1)
        Call selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        Call selecdeselec(chkAgrupado, btnSeleccion4, 1)

        ' Setting SelectedIndex to 0 raises the change event only if the index actually changed.
        ' This block repeats the grouping handler so chkAgrupado is rebound for the new company
        ' either way.
        Call CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")

        If cmbAgrupar.Text = "Departamento" Then
            Call infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            Call infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            Call infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Call CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("S", "Des")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        Else
            Call UnCheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = False
            btnSeleccion4.Enabled = False
        End If

        cmbOpcionSeleccionada = cmbAgrupar.Text.Trim


    End Sub

    ''' <summary>
    ''' Ignored until the first load has set lContinua.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lContinua Then
            Call FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Year, bimester and their labels are enabled only when accumulated view is "SI". The accept
    ''' button still reads both values either way.
    ''' </summary>
    Private Sub cmbVerAcumulado_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbVerAcumulado.SelectedIndexChanged
        Label6.Enabled = IIf(cmbVerAcumulado.Text = "SI", True, False)
        Label7.Enabled = IIf(cmbVerAcumulado.Text = "SI", True, False)
        cmbEjercicio.Enabled = IIf(cmbVerAcumulado.Text = "SI", True, False)
        cmbBimestre.Enabled = IIf(cmbVerAcumulado.Text = "SI", True, False)
    End Sub
End Class
End Namespace
