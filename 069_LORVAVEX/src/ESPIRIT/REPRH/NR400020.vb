' Loads staffing records for one company between two dates and shows them in a grid. On load, the
' user's companies fill cmbEmpresa. Each company choice then reloads the branch, worker-type,
' department, position, cost-center, employer-registration and payroll catalogs into the check
' lists and combos. The grouping combo decides which catalog fills chkAgrupado and which key
' column that list filters on. On accept, PreparaFiltro turns the checked items into condition
' strings held in form fields. Those strings and the dates go to
' CLS_TRABAJADOR.GetStaffingVigencia, and the returned table is bound to the grid, whose columns
' are rebuilt from it.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.ProcLorvavex.Componentes
Imports LORVAVEX.ESPIRIT.CLS_CATALOGOS
Imports LORVAVEX.ESPIRIT.MOD_SERVICIOS
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base

Namespace ESPIRIT.REPRH
Public Class NR400020

    Dim da As DataHelper
    Dim dt As DataTable
    Dim row As DataRow
    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtTIPOTRABAJADOR As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtRegPatronal As DataTable
    Dim dtSTAFFING As DataTable
    ''' <summary>
    ''' Holds the trimmed text of the grouping option last applied. Both the grouping handler and
    ''' FiltraPorEmpresa refresh it.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""

    Dim CadenaFiltro As String
    ''' <summary>
    ''' Stays False until the company catalog has loaded at least one row. It keeps
    ''' cmbEmpresa_SelectedIndexChanged from reloading catalogs while SetCatalogosGenerales_ is
    ''' still binding the combo, because that binding raises the event itself.
    ''' </summary>
    Dim lContinua As Boolean = False
    ''' <summary>
    ''' Key of the selected company. FiltraPorEmpresa sets it and the accept button passes it to the
    ''' query.
    ''' </summary>
    Dim FiltroEmpresa As String
    Dim VerSueldo As String
    Dim FiltraSueldo As String
    ''' <summary>
    ''' PreparaFiltro rebuilds these condition strings on every accept. CadenaDepto holds the
    ''' condition for whichever key column the grouping chose, not only departments.
    ''' </summary>
    Dim CadenaSucursal As String
    Dim CadenaTipoTrabajador As String
    Dim CadenaDepto As String
    Dim CadenaTipoNomina As String
    Dim CadenaActivo As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub NR400020_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Obtiene los Catálogos Generales de Aplicación
        Dim cmbAgrupado As New ComboBox()
        SetCatalogosGenerales_()
    End Sub

    Private Sub SetCatalogosGenerales_()

        ' Loads the companies for the logged-in user. If the result is null or has zero rows,
        ' every filter control and the accept button are disabled and lContinua stays False, so
        ' the form cannot query.
        dtCOMPANIAS = GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim())

        'Llena cmbEmpresa con datos de la consulta anterior
        If Not dtCOMPANIAS Is Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
            cmbEmpresa.Enabled = True
            ' Setting DataSource and SelectedIndex raises cmbEmpresa_SelectedIndexChanged, which
            ' does nothing yet because lContinua is still False. The explicit FiltraPorEmpresa
            ' call below loads the catalogs once instead.
            cmbEmpresa.DataSource = dtCOMPANIAS
            cmbEmpresa.DisplayMember = "nombre_compania"
            cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
            cmbEmpresa.SelectedIndex = 0
            cmbNomina.Enabled = True
            dtpInicio.Enabled = True
            dtpFinal.Enabled = True
            cmbAgrupar.Enabled = True
            btnSeleccion2.Enabled = True
            btnSeleccion3.Enabled = True
            btnSeleccion4.Enabled = True
            btnAceptar.Enabled = True
            FiltraPorEmpresa()
            ' Both pickers start at today, so the default range covers a single day.
            dtpInicio.Value = Now.Date()
            dtpFinal.Value = Now.Date()
            ' From here on, picking another company reloads every catalog through the combo's
            ' handler.
            lContinua = True
        Else
            cmbEmpresa.Enabled = False
            cmbNomina.Enabled = False
            dtpInicio.Enabled = False
            dtpFinal.Enabled = False
            cmbAgrupar.Enabled = False
            btnSeleccion2.Enabled = False
            btnSeleccion3.Enabled = False
            btnSeleccion4.Enabled = False
            btnAceptar.Enabled = False
        End If
    End Sub

    Private Sub NR400020_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control in tab order, as Tab would.
        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub btnAceptar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' PreparaFiltro must run first so the condition fields reflect the current checks and
        ' grouping. Otherwise the query would reuse the strings built on the previous accept.
        PreparaFiltro()
        dtSTAFFING = CLS_TRABAJADOR.GetStaffingVigencia(FiltroEmpresa, dtpInicio.Value, dtpFinal.Value, CadenaSucursal, CadenaDepto, CadenaTipoTrabajador, CadenaTipoNomina, 0)
        ' A null or empty result clears the grid rather than leaving the previous result on
        ' screen.
        If (Not dtSTAFFING Is Nothing AndAlso dtSTAFFING.Rows.Count > 0) Then
            ' Columns are rebuilt from the returned table before binding, so the grid shows
            ' exactly that table's columns in its order. DataSource is cleared first so the new
            ' table is bound from scratch.
            llenacolummnas(dtSTAFFING)
            dgDatos.DataSource = Nothing
            dgDatos.DataSource = dtSTAFFING
            ' With auto width off, BestFitColumns sizes each column to its content, and the grid
            ' scrolls sideways instead of squeezing the columns into the view.
            GridView1.OptionsView.ColumnAutoWidth = False
            GridView1.BestFitColumns()
            Application.DoEvents()
        Else
            dgDatos.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Binds a catalog table to a check list. The value column set here is the key that
    ''' PreparaFiltro later reads through SelectedValue for each checked item.
    ''' </summary>
    Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)

        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value

    End Function
    ''' <summary>
    ''' The three selection buttons share this handler, and sender decides which list the button
    ''' toggles.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion3.Click, btnSeleccion4.Click
        If sender Is btnSeleccion2 Then
            Dim chklist As CheckedListBox = chkSucursales
            Dim boton As Button = btnSeleccion2
            selecdeselec(chklist, boton, 1)
        ElseIf sender Is btnSeleccion3 Then
            Dim chklist As CheckedListBox = chkTipoTrabajador
            Dim boton As Button = btnSeleccion3
            selecdeselec(chklist, boton, 1)
        ElseIf sender Is btnSeleccion4 Then
            Dim chklist As CheckedListBox = chkAgrupado
            Dim boton As Button = btnSeleccion4
            selecdeselec(chklist, boton, 1)
        End If
    End Sub
    ''' <summary>
    ''' Toggles a whole list. It checks every item when nothing is checked or when the caption
    ''' starts with "S", then swaps "S" for "Des" in the caption. Otherwise it unchecks every item
    ''' and swaps back. Replace is case-sensitive, so a caption such as "Seleccionar" becomes
    ''' "Deseleccionar" and then returns to "Seleccionar".
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal opcion As Integer)
        Dim strLetra As String
        strLetra = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or strLetra = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList) 'Deschequea Items
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    ''' <summary>
    ''' Sets each item by index. An empty list skips the loop and changes nothing.
    ''' </summary>
    Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub
    ''' <summary>
    ''' Rebinds chkAgrupado to the catalog for the chosen grouping, checks all of it and resets
    ''' btnSeleccion4 to its "S" caption. The catalogs are the ones FiltraPorEmpresa last loaded for
    ''' the current company. The text comparisons are exact, so combo items spelled any other way
    ''' fall to the last branch, which unchecks and disables the list.
    ''' </summary>
    Private Sub cmbAgrupar_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupar.SelectedIndexChanged
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True

        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Registro Patronal" Then
            infoLstconceptos(chkAgrupado, dtRegPatronal, "descripcion_registro", "registro_patronal")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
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
    ''' Builds the filters as IN lists of quoted keys. Each checked item is made the list's
    ''' SelectedItem so that SelectedValue returns its ValueMember key, which moves the visible
    ''' selection as a side effect. For example, checking branches with keys 01 and 03 gives
    ''' (CLAVE_SUCURSAL in ('01','03')).
    ''' </summary>
    Private Sub PreparaFiltro()

        'Inicia la concatenación de Sucursales filtradas
        CadenaSucursal = ""
        CadenaTipoTrabajador = ""
        CadenaDepto = ""
        CadenaTipoNomina = ""
        CadenaActivo = ""
        Dim strNomCampo As String = "CLAVE_SUCURSAL"
        Dim ListItemColl As CheckedListBox.CheckedItemCollection
        Dim item As Integer
        Dim strContenido As String

        ListItemColl = chkSucursales.CheckedItems

        If ListItemColl.Count > 0 Then
            CadenaSucursal = "(" & strNomCampo & " in ("
            For item = 0 To ListItemColl.Count - 1
                chkSucursales.SelectedItem = ListItemColl.Item(item)
                strContenido = chkSucursales.SelectedValue.ToString.Trim
                CadenaSucursal = CadenaSucursal & "'" & strContenido & "'"
                ' A comma goes only between items, so the last key is followed directly by the
                ' closing brackets.
                If item < ListItemColl.Count - 1 Then
                    CadenaSucursal = CadenaSucursal & ","
                End If
            Next
            CadenaSucursal = CadenaSucursal & "))"
        Else
            ' With no branch checked, the list holds only an empty key, so a branch condition is
            ' still sent. Worker types differ: when none is checked, they send an empty string.
            CadenaSucursal = "(" & strNomCampo & " in (''))"
        End If
        strNomCampo = "CLAVE_FACTOR"
        ListItemColl = chkTipoTrabajador.CheckedItems
        If ListItemColl.Count > 0 Then
            CadenaTipoTrabajador = "(" & strNomCampo & " in ("
            For item = 0 To ListItemColl.Count - 1
                chkTipoTrabajador.SelectedItem = ListItemColl.Item(item)
                strContenido = chkTipoTrabajador.SelectedValue.ToString.Trim
                CadenaTipoTrabajador = CadenaTipoTrabajador & "'" & strContenido & "'"
                If item < ListItemColl.Count - 1 Then
                    CadenaTipoTrabajador = CadenaTipoTrabajador & ","
                End If
            Next
            CadenaTipoTrabajador = CadenaTipoTrabajador & "))"
        Else
            CadenaTipoTrabajador = ""
        End If

        ' These index checks and the text checks in the grouping handler must describe the same
        ' combo options in the same order, or the key column would not match the catalog bound to
        ' chkAgrupado.
        If cmbAgrupar.SelectedIndex = 0 Then
            strNomCampo = "CLAVE_DEPTO"
        ElseIf cmbAgrupar.SelectedIndex = 1 Then
            strNomCampo = "CLAVE_CENTRO"
        ElseIf cmbAgrupar.SelectedIndex = 2 Then
            strNomCampo = "CLAVE_PUESTO"
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            strNomCampo = "CLAVE_SUCURSAL"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            strNomCampo = "CLAVE_COMPANIA"
        ElseIf cmbAgrupar.SelectedIndex = 5 Then
            strNomCampo = "REG_PATRONAL"
        End If

        ' Indices 0 to 2 and 5 turn the checked items into a list. Indices 3 and 4 send a not-empty
        ' condition on the key instead, and any other index leaves CadenaDepto empty.
        If cmbAgrupar.SelectedIndex = 0 Or cmbAgrupar.SelectedIndex = 1 Or cmbAgrupar.SelectedIndex = 2 Or cmbAgrupar.SelectedIndex = 5 Then
            ListItemColl = chkAgrupado.CheckedItems
            If ListItemColl.Count > 0 Then
                CadenaDepto = "(" & strNomCampo & " in ("
                For item = 0 To ListItemColl.Count - 1
                    chkAgrupado.SelectedItem = ListItemColl.Item(item)
                    strContenido = chkAgrupado.SelectedValue.ToString.Trim
                    CadenaDepto = CadenaDepto & "'" & strContenido & "'"
                    If item < ListItemColl.Count - 1 Then
                        CadenaDepto = CadenaDepto & ","
                    End If
                Next
                CadenaDepto = CadenaDepto & "))"
            Else
                CadenaDepto = ""
            End If
        ElseIf cmbAgrupar.SelectedIndex = 3 Then
            CadenaDepto = "(" & strNomCampo & " <> '')"
        ElseIf cmbAgrupar.SelectedIndex = 4 Then
            CadenaDepto = "(" & strNomCampo & " <> '')"
        End If

        CadenaTipoNomina = IIf(cmbNomina.Text.ToUpper.Trim = "TODOS", "*", cmbNomina.SelectedValue.Trim)
    End Sub
    Private Sub chkSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSucursales.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Reloads every company-dependent catalog for the selected company and resets the filter lists
    ''' and the grouping to their starting state.
    ''' </summary>
    Private Sub FiltraPorEmpresa()

        'Filtra catálogos de Sucursal, TipoTrabajador, TipoContrato a la clave de Empresa seleccionada
        FiltroEmpresa = cmbEmpresa.SelectedValue

        'obtener catalogo sucursales para llenar el combo
        dtSUCURSALES = GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        'Llena chkSucursales con datos de la consulta anterior
        infoLstconceptos(chkSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        'Obtiene los Tipos de Trabajador de acuerdo al filtro anterior
        dtTIPOTRABAJADOR = GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        'Llena chkTipoTrabajador con datos de la consulta anterior
        infoLstconceptos(chkTipoTrabajador, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")

        'Obtiene los Departamentos de acuerdo al filtro anterior
        dtDEPARTAMENTOS = GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)

        'Obtiene los Puestos de la Empresa
        dtPUESTO = GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)

        'Obtiene los Centros de Costos de la Empresa
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim, "")

        'Obtiene los registros patronales de la empresa
        dtRegPatronal = GetCatalogoRegistrosPatronalesPfl(gUSUARIO.Login, FiltroEmpresa)

        ' The payroll combo is rebound for the new company and its first entry is selected.
        cmbNomina.DataSource = GetCatalogoTiposNominaNomiExcelPfl(gUSUARIO.Login.Trim, FiltroEmpresa.Trim, "T")
        cmbNomina.DisplayMember = "descripcion"
        cmbNomina.ValueMember = "CLAVE_NOMINA"
        cmbNomina.SelectedIndex = 0
        ' Setting index 0 raises cmbAgrupar_SelectedIndexChanged only when the index actually
        ' changes. The branching below repeats that handler, so chkAgrupado is rebound to the new
        ' company's catalog even when index 0 was already selected.
        cmbAgrupar.SelectedIndex = 0
        ' Each call checks the whole list when nothing is checked or the caption starts with "S",
        ' and otherwise unchecks it. The result therefore depends on the captions left by earlier
        ' clicks.
        selecdeselec(chkSucursales, btnSeleccion2, 1)
        selecdeselec(chkTipoTrabajador, btnSeleccion3, 1)
        selecdeselec(chkAgrupado, btnSeleccion4, 1)
        ' chkAgrupado is checked again whatever selecdeselec did, and its button caption returns
        ' to the "S" form.
        CheckListItems_(chkAgrupado)
        btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")

        'Verifica si el cmbAgrupar tiene alguna opcion seleccionada del tipo no cumulo
        If cmbAgrupar.Text = "Departamento" Then
            infoLstconceptos(chkAgrupado, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Centro Costo" Then
            infoLstconceptos(chkAgrupado, dtCENTROCOSTO, "txt1", "cve1")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Puesto" Then
            infoLstconceptos(chkAgrupado, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
            chkAgrupado.Enabled = True
            btnSeleccion4.Enabled = True
        ElseIf cmbAgrupar.Text = "Registro Patronal" Then
            infoLstconceptos(chkAgrupado, dtRegPatronal, "descripcion_registro", "registro_patronal")
            CheckListItems_(chkAgrupado)
            btnSeleccion4.Text = btnSeleccion4.Text.Replace("Des", "S")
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
    ''' Ignored until the first load has succeeded, since SetCatalogosGenerales_ makes its own call
    ''' to FiltraPorEmpresa.
    ''' </summary>
    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged

        If lContinua Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    ''' Keeps start no later than end by pulling the other picker along. Setting it raises that
    ''' picker's handler, whose condition is then false, so the two handlers do not loop. Moving
    ''' start past end sets end to the same value.
    ''' </summary>
    Private Sub dtpInicio_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpInicio.ValueChanged
        If dtpInicio.Value > dtpFinal.Value Then
            dtpFinal.Value = dtpInicio.Value
        End If
    End Sub

    ''' <summary>
    ''' The mirror rule: moving end before start moves start back to the same value.
    ''' </summary>
    Private Sub dtpFinal_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFinal.ValueChanged
        If dtpFinal.Value < dtpInicio.Value Then
            dtpInicio.Value = dtpFinal.Value
        End If
    End Sub

    ''' <summary>
    ''' Replaces the grid view's columns with one visible column per DataTable column, named after
    ''' it and in table order, so the view shows only the returned fields.
    ''' </summary>
    Private Sub llenacolummnas(ByVal dt As DataTable)
        GridView1.Columns.Clear()
        For i = 0 To dt.Columns.Count - 1
            GridView1.Columns.AddVisible(dt.Columns(i).ColumnName)
        Next
    End Sub
End Class
End Namespace
