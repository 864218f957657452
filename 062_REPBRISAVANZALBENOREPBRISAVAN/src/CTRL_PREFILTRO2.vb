' Lets a report user pick one company, its branches, an optional grouping (department, cost
' center, job or worker type) with its values, and worker types from checked lists, then turns the
' checked keys into a filter string read through Filtro. Load fills the lists from CLS_CATALOGOS
' tables. The host passes grouping choices through cmbOpciones and calls CheckAllItems, which
' checks defaults and sets cargado so the list handlers start reacting. The campo* properties
' supply the column name for each clause, and validaListas warns about any visible list left
' empty.
Imports Procnasa.Cadenas.Comun
Imports System.Data

Public Class CTRL_PREFILTRO2

    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Catalog tables are kept after Load so a grouping change can rebind chklConceptos without
    ''' reading the catalogs again.
    ''' </summary>
    Dim dtCOMPANIAS, dtSUCURSALES, dtDEPARTAMENTOS, dtCENTROCOSTO, dtPUESTO, dtTIPOTRABAJADOR As DataTable
    ''' <summary>
    ''' Column names used on the left of each "in" clause of the filter; they stay empty until the
    ''' host sets the campo* properties.
    ''' </summary>
    Dim compania As String = ""
    Dim sucursal As String = ""
    Dim depto As String = ""
    Dim centro_costo As String = ""
    Dim puesto As String = ""
    Dim tipo_trabajador As String = ""
    ''' <summary>
    ''' Position in cmbAgrupacion where the "Sucursal" entry is removed or reinserted when the level
    ''' changes.
    ''' </summary>
    Dim indice_sucursal As Integer = 0
    ''' <summary>
    ''' Index of the one company allowed to stay checked; the company handler unchecks it when the
    ''' selection moves to another row.
    ''' </summary>
    Dim chklcompapun As Integer
    ''' <summary>
    ''' False while loading and while Filtro is built, so the SelectedIndexChanged handlers raised
    ''' by code-driven selection changes return at once.
    ''' </summary>
    Dim cargado As Boolean = False
    ''' <summary>
    ''' The branch handler acts only while this is True and clears it first, so selection changes
    ''' made inside armaCadenaSQL don't run it again.
    ''' </summary>
    Dim info As Boolean = False
    Dim Str As String = ""
    ''' <summary>
    ''' Trimmed texts of the last grouping and level chosen, exposed for the host to read.
    ''' </summary>
    Public cmbOpcionSeleccionada As String = ""
    Public cmbNivelSeleccionado As String = ""

    Public Sub New()
        'Llamada requerida por el Diseñador de Windows Forms.
        InitializeComponent()
    End Sub


    'Genera la sentencia SQL para filtrar la consulta

    Public Property Filtro() As String
        Get
            ' The filter is rebuilt from the current check marks on every read; the setter
            ' discards its value.
            Return setFiltroSQL()
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    'Se establece el nombre del campo clave de la compañía
    Public Property campoCia() As String
        Get
            Return compania
        End Get

        Set(ByVal Value As String)
            compania = Value
        End Set
    End Property

    'Se establece el nombre del campo clave de la sucursal
    Public Property campoSuc() As String
        Get
            Return sucursal
        End Get

        Set(ByVal Value As String)
            sucursal = Value
        End Set
    End Property

    'Se establece el nombre del campo clave del departamento
    Public Property campoDepto() As String
        Get
            Return depto
        End Get

        Set(ByVal Value As String)
            depto = Value
        End Set
    End Property

    'Se establece el nombre del campo clave del centro de costo
    Public Property campoCentroCosto() As String
        Get
            Return centro_costo
        End Get

        Set(ByVal Value As String)
            centro_costo = Value
        End Set
    End Property

    'Se establece el nombre del campo clave del puesto
    Public Property campoPuesto() As String
        Get
            Return puesto
        End Get

        Set(ByVal Value As String)
            puesto = Value
        End Set
    End Property

    'Se establece el nombre del campo clave del tipo_trabajador
    Public Property campoTipoTrabajador() As String
        Get
            Return tipo_trabajador
        End Get

        Set(ByVal Value As String)
            tipo_trabajador = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only in practice: the getter returns Nothing.
    ''' </summary>
    Public Property cmbOpciones() As ComboBox
        Get
            Return Nothing
        End Get
        Set(ByVal Value As ComboBox)
            ' Selecting the first copied item raises cmbAgrupacion's handler, which binds
            ' chklConceptos from tables filled in Load, so this needs Load to have run; the new
            ' concept list is then fully checked.
            SetCmbAgrupacion_(Value)
            CheckListItems_(chklConceptos)
        End Set
    End Property

    Public Property indiceSucursal() As String
        Get
            Return CStr(indice_sucursal)
        End Get
        Set(ByVal Value As String)
            ' CInt throws on a value that isn't numeric.
            indice_sucursal = CInt(Value)
        End Set
    End Property

    Private Sub CTRL_PREFILTRO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        ' This raises the level handler, but cargado is still False, so it only records the level
        ' text.
        cmbNivel.SelectedIndex = 0
    End Sub

    'Carga los lickbox con los catálogos correpondientes
    Private Sub SetCatalogosGenerales_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatologoCompanias()
        infoLstconceptos(chklCompanias, dtCOMPANIAS, "nombre_compania", "CLAVE_COMPANIA")

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        infoLstconceptos(chklSucursales, dtSUCURSALES, "nombre_sucursal", "CLAVE_SUCURSAL")

        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTipoTrabajador()
        infoLstconceptos(chklTrabajadores, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")

        ' These three tables are bound only when their grouping is picked in cmbAgrupacion.
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatalogoCentrosCosto()
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos()
    End Sub

    Public Sub SetCmbAgrupacion_(ByVal cmb As ComboBox)
        Dim j As Integer = 0
        ' Items are appended without clearing, so repeated calls add duplicates; an empty source
        ' leaves the selection unchanged.
        If cmb.Items.Count > 0 Then
            For j = 0 To cmb.Items.Count - 1
                cmbAgrupacion.Items.Add(cmb.Items(j))
            Next
            cmbAgrupacion.SelectedIndex = 0
        End If
    End Sub

    'selecciona todas las opciones del CheckListBox
    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next i
    End Sub

    'deselecciona todas las opciones del CheckListBox
    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer

        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next i
    End Sub


    ''' <summary>
    ''' Sets the default state: first company checked and remembered, branches narrowed to that
    ''' company and all checked, worker types checked if shown; then cargado turns the handlers on.
    ''' </summary>
    Public Sub CheckAllItems()
        chklCompanias.SetItemChecked(0, True)
        chklcompapun = 0
        With dtSUCURSALES
            ' LIKE 'key*' keeps branches whose CLAVE_COMPANIA starts with the company key;
            ' SelectedValue is the first row because infoLstconceptos selected index 0.
            .DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"
        End With
        CheckListItems_(chklSucursales)
        If chklTrabajadores.Visible And chklTrabajadores.Enabled Then
            CheckListItems_(chklTrabajadores)
        End If

        cargado = True
    End Sub

    Public Sub UnCheckAllItems()
        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklConceptos)
        UnCheckListItems_(chklTrabajadores)
    End Sub

    'Filtro de checklistBox
    Private Sub btns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click, btnSeleccion3.Click
        ' Only the branch button passes 1, so only it refreshes whether the concept list is
        ' enabled.
        If sender Is btnSeleccion1 Then
            selecdeselec(chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(chklConceptos, btnSeleccion2, e, 0)
        ElseIf sender Is btnSeleccion3 Then
            selecdeselec(chklTrabajadores, btnSeleccion3, e, 0)
        End If
    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        ' The label's first letter is the toggle state: "S" means the next click checks
        ' everything.
        Dim A As String = Mid(boton.Text, 1, 1)

        If chkList.CheckedItems.Count = 0 Or A = "S" Then
            CheckListItems_(chkList)
            ' Replaces every capital S, e.g. "Seleccionar Todas las Opciones" becomes
            ' "Deseleccionar Todas las Opciones", and the reverse Replace restores it.
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        If opcion = 1 Then
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If
    End Sub

    'genera el filtro para la cosulta del reporte
    Private Function setFiltroSQL() As String
        Dim strSQL As String = ""

        Try
            ' armaCadenaSQL changes each list's selection; with cargado False the company handler
            ' can't uncheck companies and the branch handler does nothing meanwhile.
            cargado = False
            strSQL = armaCadenaSQL(chklCompanias, compania, "[", "]")
            strSQL += armaCadenaSQL(chklSucursales, sucursal, "[", "]")

            ' The grouping text picks the concept column; "General" or any other text adds no
            ' concept clause.
            If cmbAgrupacion.Text = "Departamento" Then
                strSQL += armaCadenaSQL(chklConceptos, depto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                strSQL += armaCadenaSQL(chklConceptos, centro_costo, "[", "]")
            ElseIf cmbAgrupacion.Text = "Puesto" Then
                strSQL += armaCadenaSQL(chklConceptos, puesto, "[", "]")
            ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                strSQL += armaCadenaSQL(chklConceptos, tipo_trabajador, "[", "]")
            End If
            ' This list is hidden under "Tipo Trabajador", so the tipo_trabajador column never
            ' gets two clauses.
            If chklTrabajadores.Visible And chklTrabajadores.Enabled Then
                strSQL += armaCadenaSQL(chklTrabajadores, tipo_trabajador, "[", "]")
            End If
            If strSQL <> "" Then
                ' Drops the trailing " And " (5 characters): "cia in ['01'] And suc in ['02'] And
                ' " becomes "cia in ['01'] And suc in ['02']".
                strSQL = Mid(strSQL, 1, Len(strSQL) - 5)
            End If
            cargado = True
            setFiltroSQL = strSQL

        Catch ex As Exception
            ' After an error the function returns Nothing and cargado stays False, so the list
            ' handlers stay inert until CheckAllItems runs again.
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try

    End Function

    'arma la cadena para la consulta
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim condicion As String
        Dim items As CheckedListBox.CheckedItemCollection, i As Integer

        ' With campo "suc", brackets and checked keys 01 and 02 the result is "suc in ['01','02']
        ' And ".
        condicion = campo & " in " & startChar

        items = chkList.CheckedItems
        For i = 0 To items.Count - 1
            ' Selecting each checked item is how its key is read through SelectedValue; this
            ' raises the list's SelectedIndexChanged, hence the cargado and info guards. Embedded
            ' quotes are doubled.
            chkList.SelectedItem = items(i)
            condicion = condicion & "'" & chkList.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
        Next i

        ' Removes the comma after the last key.
        condicion = Mid(condicion, 1, Len(condicion) - 1)
        condicion = condicion & endChar & " And "

        ' Re-arms the branch handler for the next user selection.
        info = True

        armaCadenaSQL = condicion

    End Function

    'valida que las listas tengan algo seleccionado
    Public Function validaListas() As Boolean
        ' Lists are checked in order (company, branches, concepts, worker types) and only the
        ' first empty one is reported and focused.
        validaListas = True
        If elemenMarcados(chklCompanias, "la Empresa") Then
            validaListas = False
            Exit Function
        ElseIf elemenMarcados(chklSucursales, "la(s) Sucursal(es)") Then
            validaListas = False
            Exit Function
        ElseIf pnlCombos.Visible And elemenMarcados(chklConceptos, "la(s) Opcion(es)") Then
            validaListas = False
            Exit Function
        Else
            If chklTrabajadores.Visible And chklTrabajadores.Enabled Then
                If elemenMarcados(chklTrabajadores, "el Tipo de Trabajador") Then
                    validaListas = False
                    Exit Function
                End If
            End If
        End If
    End Function

    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        ' Returns True when the list is visible and nothing is checked; hidden lists always pass.
        If chkList.CheckedItems.Count <= 0 And chkList.Visible Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            chkList.Focus()
            elemenMarcados = True
        Else
            elemenMarcados = False
        End If
    End Function

    'Manejo del checklistbox de la compañía
    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged
        If cargado = False Then Exit Sub
        ' Keeps a single company checked: moving to another row unchecks the previously remembered
        ' one.
        If chklcompapun <> chklCompanias.SelectedIndex Then
            chklCompanias.SetItemChecked(chklcompapun, False)
            chklcompapun = chklCompanias.SelectedIndex
        End If
        If chklCompanias.CheckedItems.Count > 0 Then
            Cursor.Current = Cursors.WaitCursor
            chklCompanias.Enabled = False
            With dtSUCURSALES
                ' Narrows branches to the newly selected company with the same prefix match as
                ' CheckAllItems.
                .DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"
            End With

            ' Flips the branch button label between its select and deselect wording.
            If Mid(btnSeleccion1.Text, 1, 1) = "S" Then
                btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des")
            Else
                btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
            End If
            MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Lets the next branch click recompute whether concepts are enabled.
            info = True

        ElseIf chklCompanias.CheckedItems.Count = 0 Then
            Cursor.Current = Cursors.WaitCursor

            chklCompanias.Enabled = False

            With dtSUCURSALES
                ' With no wildcard, LIKE '' keeps only branches whose CLAVE_COMPANIA is empty.
                .DefaultView.RowFilter = "CLAVE_COMPANIA LIKE ''"
            End With

            ' No company checked, so the concept list and its button are turned off.
            btnSeleccion2.Enabled = False
            chklConceptos.Enabled = False

            MessageBox.Show("Necesita seleccionar una Compañía", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If

        ' Both lists are re-enabled on every path through the handler.
        chklCompanias.Enabled = True
        chklSucursales.Enabled = True

    End Sub

    'Manejo del checklistbox de sucursales
    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged
        If cargado = False Then Exit Sub
        If info Then
            Cursor.Current = Cursors.WaitCursor
            chklSucursales.Enabled = False
            info = False
            ' Length 24 means nothing checked: "CLAVE_SUCURSAL in (" is 19 characters, the trim
            ' removes "(", then ")" and " And " give 24, while one key like '5' gives 28.
            Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
            If Str.Length < 25 Then
                btnSeleccion2.Enabled = False
                chklConceptos.Enabled = False
            Else
                btnSeleccion2.Enabled = True
                chklConceptos.Enabled = True
            End If
            chklSucursales.Enabled = True
        End If
    End Sub

    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged
        ' Rebinds the concept list to the chosen grouping's catalog and shows the worker-type list
        ' beside it, except where it would repeat the concepts.
        If cmbAgrupacion.Text = "Departamento" Then
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Centro Costo" Then
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "clave_nombre", "CLAVE_CENTRO")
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
            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")
            ' Under this grouping the concepts already are worker types, so the separate worker
            ' list is hidden.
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
        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim
        ' The label resets to its select wording so the next click checks all the new concepts.
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"
    End Sub

    Private Sub cmbNivel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNivel.SelectedIndexChanged
        If cargado Then
            ' Level index 1 removes the "Sucursal" grouping and falls back to the first grouping;
            ' index 0 for the position skips removal.
            If (cmbNivel.SelectedIndex = 1 And indice_sucursal <> 0) Then
                cmbAgrupacion.Items.RemoveAt(indice_sucursal)
                cmbAgrupacion.SelectedIndex = 0
            Else
                ' Any other level reinserts "Sucursal" at the stored position.
                cmbAgrupacion.Items.Insert(indice_sucursal, "Sucursal")
            End If
        End If

        cmbNivelSeleccionado = cmbNivel.Text.Trim
    End Sub

    ''' <summary>
    ''' Binds a checked list to a catalog table showing the display column and returning the key
    ''' column as SelectedValue.
    ''' </summary>
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String) As Object
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
        ' Como en .NET, la lista queda en su primer renglón (Mono la deja sin selección y CheckAllItems lee SelectedValue).
        If clb.Items.Count > 0 Then clb.SelectedIndex = 0
        Return Nothing
    End Function

    Public Function setCoordenadaspnlAgrupacion() As Object
        Dim coord As Point
        ' Places the grouping panel at x 336, y 0 in the control's coordinates.
        coord.X = 336
        coord.Y = 0
        pnlAgrupacion.Location = coord
        Return Nothing
    End Function


End Class
