' Lets a report screen pick one company group, then companies, branches, a grouping option and
' worker types, and turns the checked items into a filter string. On load, SetCatalogosGenerales_
' fills the group combo, and FiltraPorEmpresa loads every catalog for the chosen group and binds
' the company, branch and worker-type lists. cmbAgrupacion decides which catalog feeds the concept
' list and which column name goes into the filter. Reading Filtro runs setFiltroSQL, which joins
' one "column in [...]" clause per list, using the column names the host sets through the campo*
' properties. The list event handlers stay inactive until that first build sets cargado.
Namespace ESPIRIT.REPORTES

Public Class CTRL_PREFILTRO2EMP

    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Catalog tables cached by FiltraPorEmpresa; departments, cost centres and positions stay
    ''' unbound until cmbAgrupacion selects them for the concept list.
    ''' </summary>
    Private dtCOMPANIAS As System.Data.DataTable
    Private dtCOMPANIAS2 As System.Data.DataTable
    Private dtSUCURSALES As System.Data.DataTable
    Private dtDEPARTAMENTOS As System.Data.DataTable
    Private dtCENTROCOSTO As System.Data.DataTable
    Private dtPUESTO As System.Data.DataTable
    Private dtTIPOTRABAJADOR As System.Data.DataTable

    ''' <summary>
    ''' Column names the host supplies through the campo* properties; setFiltroSQL writes them in
    ''' front of each "in" clause.
    ''' </summary>
    Private compania As String = ""
    Private sucursal As String = ""
    Private depto As String = ""
    Private centro_costo As String = ""
    Private puesto As String = ""
    Private tipo_trabajador As String = ""

    Private indice_sucursal As Integer = 0

    ''' <summary>
    ''' Index of the company last selected in chklCompanias. When the selection moves, the old item
    ''' is unchecked, so only the current company stays checked.
    ''' </summary>
    Private chklcompapun As Integer
    ''' <summary>
    ''' Set True only at the end of a successful setFiltroSQL, so both list handlers do nothing
    ''' before the first filter is read, or after a build that threw.
    ''' </summary>
    Private cargado As Boolean = False
    ''' <summary>
    ''' Set by armaCadenaSQL after each build and cleared by the branch handler before it rebuilds,
    ''' so the selection changes that armaCadenaSQL itself causes find it False and skip.
    ''' </summary>
    Private info As Boolean = False
    Private Str As String = ""
    ''' <summary>
    ''' Stays False until the first catalog load ends, so binding cmbEmpresa during load does not
    ''' run FiltraPorEmpresa a second time.
    ''' </summary>
    Private lcontinua As Boolean = False
    Private FiltroEmpresa As String
    Public cmbOpcionSeleccionada As String = ""


    ''' <summary>
    ''' Each read rebuilds the string from the current check states.
    ''' </summary>
    Public Property Filtro() As String
        Get
            Return setFiltroSQL()
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Property campoCveEmpresa() As String
        Get
            Return FiltroEmpresa
        End Get
        Set(ByVal Value As String)
            FiltroEmpresa = Value
        End Set
    End Property
    Public Property campoCia() As String
        Get
            Return compania
        End Get
        Set(ByVal Value As String)
            compania = Value
        End Set
    End Property
    Public Property campoSuc() As String
        Get
            Return sucursal
        End Get
        Set(ByVal Value As String)
            sucursal = Value
        End Set
    End Property
    Public Property campoDepto() As String
        Get
            Return depto
        End Get
        Set(ByVal Value As String)
            depto = Value
        End Set
    End Property
    Public Property campoCentroCosto() As String
        Get
            Return centro_costo
        End Get
        Set(ByVal Value As String)
            centro_costo = Value
        End Set
    End Property
    Public Property campoPuesto() As String
        Get
            Return puesto
        End Get
        Set(ByVal Value As String)
            puesto = Value
        End Set
    End Property
    Public Property campoTipoTrabajador() As String
        Get
            Return tipo_trabajador
        End Get
        Set(ByVal Value As String)
            tipo_trabajador = Value
        End Set
    End Property
    ''' <summary>
    ''' Copies the host's options into cmbAgrupacion and selects the first one. That selection binds
    ''' the concept list, which is then fully checked.
    ''' </summary>
    Public Property cmbOpciones() As ComboBox
        Get

        End Get
        Set(ByVal Value As ComboBox)
            SetCmbAgrupacion_(Value)
            CheckListItems_(chklConceptos)
        End Set
    End Property

    ''' <summary>
    ''' The text is stored in an Integer field, so a value that is not numeric fails when assigned.
    ''' </summary>
    Public Property indiceSucursal() As String
        Get
            Return indice_sucursal
        End Get
        Set(ByVal Value As String)
            indice_sucursal = Value
        End Set
    End Property

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub CTRL_PREFILTRO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub

    ''' <summary>
    ''' Selecting index 0 happens while lcontinua is still False, so the combo handler skips it and
    ''' the catalogs load once, through the explicit FiltraPorEmpresa call.
    ''' </summary>
    Private Sub SetCatalogosGenerales_()
        dtCOMPANIAS2 = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        cmbEmpresa.DataSource = dtCOMPANIAS2
        cmbEmpresa.DisplayMember = "nombre_compania"
        cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
        cmbEmpresa.SelectedIndex = 0
        FiltraPorEmpresa()
        lcontinua = True
        Dim dtr As DataRelation

    End Sub

    ''' <summary>
    ''' Appends the items, so calling it twice leaves duplicates. An empty source combo leaves
    ''' cmbAgrupacion with nothing selected.
    ''' </summary>
    Public Sub SetCmbAgrupacion_(ByVal cmb As ComboBox)
        Dim i As Integer = 0
        If cmb.Items.Count > 0 Then
            Dim cmb_c As Integer = cmb.Items.Count - 1
            For i = 0 To cmb_c
                cmbAgrupacion.Items.Add(cmb.Items(i))
            Next
            cmbAgrupacion.SelectedIndex = 0
        Else
            'No hay nada en el combo
        End If
    End Sub

    ''' <summary>
    ''' Walks every item, not only the visible or filtered ones, and sets both the check state and
    ''' the checked flag.
    ''' </summary>
    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        Dim cont As Integer = chkList.Items.Count - 1
        For i = 0 To cont
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub

    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        Dim cont As Integer = chkList.Items.Count - 1
        For i = 0 To cont
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    ' Marca la empresa, sus sucursales y los tipos de trabajador, como CheckAllItems de CTRL_PREFILTRO2; si el control aún
    ' no carga sus catálogos (la pantalla lo llama en su Load), los marca FiltraPorEmpresa al cargarlos.
    Private mMarcarTodo As Boolean = False

    ''' <summary>
    ''' Only checks the worker-type list while it is both shown and enabled, the same condition
    ''' setFiltroSQL uses to include it.
    ''' </summary>
    Public Sub CheckAllItems()
        mMarcarTodo = True
        CheckListItems_(chklCompanias)
        CheckListItems_(chklSucursales)
        If chklTrabajadores.Visible And chklTrabajadores.Enabled Then CheckListItems_(chklTrabajadores)
    End Sub

    Public Sub UnCheckAllItems()
        mMarcarTodo = False
        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklTrabajadores)
    End Sub

    ''' <summary>
    ''' Only the branch button passes option 1, so toggling branches also re-evaluates whether the
    ''' concept list is enabled.
    ''' </summary>
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click, btnSeleccion3.Click
        If sender Is btnSeleccion1 Then
            selecdeselec(chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(chklConceptos, btnSeleccion2, e)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chklTrabajadores, btnSeleccion3, e)
        End If
    End Sub

    ''' <summary>
    ''' The button's first letter picks the action. "Seleccionar todas" checks everything and
    ''' becomes "Deseleccionar todas". Any other text unchecks everything, and "Des" is replaced by
    ''' "S" to restore it. A list with nothing checked is always checked, whatever the caption says.
    ''' </summary>
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, Optional ByVal opcion As Integer = Nothing)
        Dim txtSel As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or txtSel = "S" Then
            CheckListItems_(chkList)
            If txtSel = "S" Then boton.Text = "Des" & Mid(boton.Text, 2)
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        If opcion = 1 Then
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If
    End Sub
    ''' <summary>
    ''' Each part comes out as "column in ['v1','v2'] And ". The final Mid drops the last five
    ''' characters, the trailing " And ".
    ''' </summary>
    Private Function setFiltroSQL() As String
        Dim FiltroSQL As String = ""
        Try
            cargado = False
            FiltroSQL = armaCadenaSQL(chklCompanias, compania, "[", "]")
            FiltroSQL &= armaCadenaSQL(chklSucursales, sucursal, "[", "]")
            ' The grouping text picks the column name for the concept list, matching the catalog
            ' that cmbAgrupacion bound to it. "General" and unknown texts add no clause.
            If cmbAgrupacion.Text = "Departamento" Then
                FiltroSQL &= armaCadenaSQL(chklConceptos, depto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                FiltroSQL &= armaCadenaSQL(chklConceptos, centro_costo, "[", "]")
            ElseIf cmbAgrupacion.Text = "Puesto" Then
                FiltroSQL &= armaCadenaSQL(chklConceptos, puesto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                FiltroSQL &= armaCadenaSQL(chklConceptos, tipo_trabajador, "[", "]")
            End If
            If chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True Then
                ' Worker types reuse the tipo_trabajador column. When the grouping is "Tipo
                ' Trabajador", this list is hidden, so the column appears once.
                FiltroSQL &= armaCadenaSQL(chklTrabajadores, tipo_trabajador, "[", "]")
            End If
            If FiltroSQL <> "" Then
                FiltroSQL = Mid(FiltroSQL, 1, Len(FiltroSQL) - 5)
            End If
            cargado = True
            Return FiltroSQL
        Catch ex As Exception
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CheckedItems holds the bound rows, not their keys. Each one is made the selected item, so
    ''' SelectedValue yields its ValueMember key. The last character is then cut, which is the
    ''' trailing comma.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim strSql As String = campo & " in " & startChar
        Dim ColItms As CheckedListBox.CheckedItemCollection = chkList.CheckedItems
        'en el objeto donde tengamos la lista de los elementos
        Dim i As Integer
        For i = 0 To ColItms.Count - 1 ' en el control de los listbox
            'seleccionamos el elemento
            chkList.SelectedItem = ColItms(i)
            strSql &= "'" & chkList.SelectedValue.ToString.Trim & "',"
        Next
        strSql = Mid(strSql, 1, Len(strSql) - 1)
        strSql &= endChar & " And "
        info = True
        Return strSql
    End Function
    ''' <summary>
    ''' Same construction as armaCadenaSQL, but always over chklCompanias.
    ''' </summary>
    Public Function armaCadenaSucursalesSql(ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim strSql As String = campo & " in " & startChar
        Dim ColItms As CheckedListBox.CheckedItemCollection = chklCompanias.CheckedItems
        'en el objeto donde tengamos la lista de los elementos
        Dim i As Integer
        For i = 0 To chklCompanias.CheckedItems.Count - 1 ' en el control de los listbox
            'seleccionamos el elemento
            chklCompanias.SelectedItem = ColItms(i)
            strSql &= "'" & chklCompanias.SelectedValue.ToString.Trim & "',"
        Next
        strSql = Mid(strSql, 1, Len(strSql) - 1)
        strSql &= endChar & " And "
        info = True
        Return strSql
    End Function
    ''' <summary>
    ''' Checks in a fixed order and stops at the first visible list with nothing checked.
    ''' elemenMarcados has already shown the warning and focused that list.
    ''' </summary>
    Public Function validaListas() As Boolean
        If elemenMarcados(chklCompanias, "la Empresa") Then
            Return False
        ElseIf elemenMarcados(chklSucursales, "la(s) Sucursal(es)") Then
            Return False
        ElseIf pnlCombos.Visible = True And elemenMarcados(chklConceptos, "la(s) Opcion(es)") Then
            Return False
        End If
        If chklTrabajadores.Visible = True And chklTrabajadores.Enabled = True Then
            If elemenMarcados(chklTrabajadores, "el Tipo de Trabajador") Then
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns True when the list is visible and has no checked item. A hidden empty list passes.
    ''' </summary>
    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        If chkList.CheckedItems.Count <= 0 And chkList.Visible = True Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkList.Focus()
            Return True
        End If
        Return False
    End Function

    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged
        If cargado = True Then
            ' Unchecks the previous company before remembering the new index. The Count guard
            ' covers a list that was rebound to fewer rows.
            If chklcompapun <> chklCompanias.SelectedIndex Then
                If chklcompapun < chklCompanias.Items.Count Then chklCompanias.SetItemChecked(chklcompapun, False)
                chklcompapun = chklCompanias.SelectedIndex
            End If
            If chklCompanias.CheckedItems.Count > 0 Then
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                chklCompanias.Enabled = False
                ' Keeps branches whose key starts with the selected company's key, because the
                ' LIKE pattern ends in "*".
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"
                If Mid(btnSeleccion1.Text, 1, 1) = "S" Then
                    btnSeleccion1.Text = "Des" & Mid(btnSeleccion1.Text, 2)
                Else
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
                End If
                MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                info = True
            ElseIf chklCompanias.CheckedItems.Count = 0 Then
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                chklCompanias.Enabled = False
                ' A LIKE pattern with no text, which matches only an empty key, and the concept
                ' list is disabled until a company is checked again.
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE ''"
                btnSeleccion2.Enabled = False
                chklConceptos.Enabled = False
                MessageBox.Show("Necesita seleccionar una Compañía", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            chklCompanias.Enabled = True
            chklSucursales.Enabled = True
        End If
    End Sub

    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged
        If cargado = True Then
            If info = True Then
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                chklSucursales.Enabled = False
                info = False
                Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
                ' "CLAVE_SUCURSAL in " plus ") And " is 24 characters when no branch is checked.
                ' One branch key "X" gives 28 characters, and even an empty key gives 27. So below
                ' 25 means no branch is checked, and the concept list stays disabled.
                If Str.Length < 25 Then
                    btnSeleccion2.Enabled = False
                    chklConceptos.Enabled = False
                Else
                    btnSeleccion2.Enabled = True
                    chklConceptos.Enabled = True
                End If
                chklSucursales.Enabled = True
            End If
        End If
    End Sub

    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        If cmbAgrupacion.Text = "Departamento" Then
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Centro Costo" Then
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "txt1", "cve1")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Puesto" Then
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
            ' With "Tipo Trabajador", the concept list already shows worker types, so the separate
            ' list is hidden and setFiltroSQL leaves it out.
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        ElseIf cmbAgrupacion.Text = "General" Then
            pnlCombos.Visible = False
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        Else
            pnlCombos.Visible = False
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False
        End If
        ' Exposes the chosen grouping to the host and resets the concept button to its select
        ' caption, since the list was just rebound.
        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"
    End Sub
    ''' <summary>
    ''' Rebinding replaces the list's items, so earlier checks on that list are lost.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function
    ''' <summary>
    ''' Places the grouping panel at the fixed point (336, 0) inside the control.
    ''' </summary>
    Public Function setCoordenadaspnlAgrupacion()
        Dim pto As System.Drawing.Point
        pto.X = 336 : pto.Y = 0
        pnlAgrupacion.Location = pto
    End Function
    ''' <summary>
    ''' Uses the combo's selected key. Branches, worker types, departments and positions are also
    ''' filtered by the user's login. Only the first three lists are bound here; the other tables
    ''' wait for cmbAgrupacion.
    ''' </summary>
    Private Sub FiltraPorEmpresa()
        FiltroEmpresa = cmbEmpresa.SelectedValue
        dtCOMPANIAS = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatEmpresas(FiltroEmpresa.Trim())
        infoLstconceptos(chklCompanias, dtCOMPANIAS, "txt204", "cve153")
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursalesPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTiposFactoresPfl(gUSUARIO.Login, FiltroEmpresa)
        infoLstconceptos(chklTrabajadores, dtTIPOTRABAJADOR, "nombre_factor", "CLAVE_FACTOR")
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentosPfl(gUSUARIO.Login, FiltroEmpresa)
        dtCENTROCOSTO = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatCentroCosto(FiltroEmpresa.Trim(), "")
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestosPfl(gUSUARIO.Login, FiltroEmpresa)
        ' Re-checks everything after the rebinding cleared the checks, if CheckAllItems was the
        ' last bulk action.
        If mMarcarTodo Then CheckAllItems()
    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        If lcontinua Then
            FiltraPorEmpresa()
            ' Replays the grouping handler so the concept list binds to the freshly loaded table
            ' for the new group.
            cmbAgrupacion_SelectedIndexChanged(cmbAgrupacion, System.EventArgs.Empty)
        End If
    End Sub
End Class
End Namespace
