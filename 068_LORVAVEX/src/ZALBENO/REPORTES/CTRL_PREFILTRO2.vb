Imports LORVAVEX.ZALBENO.REPORTES


Namespace ZALBENO.REPORTES
Public Class CTRL_PREFILTRO2

#Region "Properties"
    Public Property Filtro() As String
        Get
            ' The filter is rebuilt from the current ticks on every read, and any value that is
            ' set is discarded.
            Return setFiltroSQL()
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Dim dtCOMPANIAS As DataTable
    Dim dtSUCURSALES As DataTable
    Dim dtDEPARTAMENTOS As DataTable
    Dim dtCENTROCOSTO As DataTable
    Dim dtPUESTO As DataTable
    Dim dtTIPOTRABAJADOR As DataTable

    Dim compania As String = ""
    Dim sucursal As String = ""
    Dim depto As String = ""
    Dim centro_costo As String = ""
    Dim puesto As String = ""
    Dim tipo_trabajador As String = ""
    Dim indice_sucursal As Integer = 0

    Dim chklcompapun As Integer
    Dim cargado As Boolean = False
    Dim info As Boolean = False
    Dim Str As String = ""

    Public cmbOpcionSeleccionada As String = ""
    Public cmbNivelSeleccionado As String = ""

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

    'Para utilizar las opciones y sucurusales
    Public Property cmbOpciones() As ComboBox
        Get
            Dim cmb As ComboBox

            Return cmb
        End Get
        Set(ByVal Value As ComboBox)
            ' Selecting index 0 inside SetCmbAgrupacion_ runs cmbAgrupacion_SelectedIndexChanged,
            ' which binds chklConceptos. Only after that does checking all options have items to
            ' act on.
            SetCmbAgrupacion_(Value)
            CheckListItems_(chklConceptos)
        End Set
    End Property
    Public Property indiceSucursal() As String
        Get
            Return indice_sucursal
        End Get
        Set(ByVal Value As String)
            ' A non-numeric value throws here.
            indice_sucursal = CType(Value, Integer)
        End Set
    End Property

#End Region

#Region "Methods"

    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click, btnSeleccion3.Click

        'Checando quien hizo el evento
        If sender Is btnSeleccion1 Then
            'el boton 1 afecta a las sucursales
            selecdeselec(chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            'el boton 2 afecta a las opciones (conceptos,departamentos,centro costo,puestos)
            selecdeselec(chklConceptos, btnSeleccion2, e, 0)
        ElseIf sender Is btnSeleccion3 Then
            'el boton 3 afecta a los tipos de trabajador
            selecdeselec(chklTrabajadores, btnSeleccion3, e, 0)
        End If

    End Sub

    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim accion As String = Mid$(boton.Text, 1, 1)

        ' A leading "S" on the button means select. An empty list is always filled, whatever the
        ' caption says.
        If chkList.CheckedItems.Count = 0 Or accion = "S" Then
            'seleccionar
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            'deselecccionar
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

        'Si el botón maneja las sucursales
        If opcion = 1 Then
            ' After a branch button, the branch handler is rerun so the option controls follow the
            ' new branch ticks.
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If

    End Sub

    Public Sub SetCmbAgrupacion_(ByVal cmb As ComboBox)
        Dim i As Integer = 0

        If cmb.Items.Count > 0 Then
            For i = 0 To cmb.Items.Count - 1
                ' Items are appended, so setting cmbOpciones again adds them a second time.
                cmbAgrupacion.Items.Add(cmb.Items(i))
            Next i

            cmbAgrupacion.SelectedIndex = 0
        End If

    End Sub

    Public Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim idx As Integer

        For idx = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(idx, CheckState.Checked)
            chkList.SetItemChecked(idx, True)
        Next

    End Sub
    Public Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim idx As Integer

        For idx = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(idx, CheckState.Unchecked)
            chkList.SetItemChecked(idx, False)
        Next

    End Sub
    Public Sub CheckAllItems()
        ' CheckAllItems needs at least one company, and the catalogs must already be loaded by
        ' Load. chklcompapun is set to 0 to match the company just checked.
        chklCompanias.SetItemChecked(0, True)
        chklcompapun = 0

        'Sacamos todas las sucursales para la compañia seleccionada
        dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"

        'Seleccionamos todas las sucursales
        CheckListItems_(chklSucursales)

        'Marcamos todos los tipos de trabajador
        If chklTrabajadores.Visible And chklTrabajadores.Enabled Then
            CheckListItems_(chklTrabajadores)
        End If

        ' From here on the company, branch and level handlers react to user changes.
        cargado = True

    End Sub
    Public Sub UnCheckAllItems()
        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklConceptos)
        UnCheckListItems_(chklTrabajadores)

    End Sub


    'toma valores que se ingresan del exterior para construir el string 
    'se elija una agrupación
    Private Function setFiltroSQL() As String
        'Inicializamos la cadena donde guardamos el filtro SQL
        Dim FiltroSQL As String = ""

        ' cargado is cleared so the list handlers do nothing while armaCadenaSQL moves each list's
        ' selection. If an exception is caught, cargado stays False and the function returns
        ' Nothing after the message.
        Try

            cargado = False

            'llamar la rutina que arma la cadena de filtro para las compañias
            FiltroSQL = armaCadenaSQL(chklCompanias, compania, "(", ")")

            'llamar la rutina que arma la cadena de filtro para las sucursales
            FiltroSQL = FiltroSQL + armaCadenaSQL(chklSucursales, sucursal, "(", ")")

            'Revisamos si es departamento, centro_costo o puesto, tipo de trabajador para armar la cadena SQL y concatenarla
            If cmbAgrupacion.Text = "Departamento" Then
                FiltroSQL = FiltroSQL + armaCadenaSQL(chklConceptos, depto, "(", ")")
            ElseIf cmbAgrupacion.Text = "Centro Costo" Then
                FiltroSQL = FiltroSQL + armaCadenaSQL(chklConceptos, centro_costo, "(", ")")
            ElseIf cmbAgrupacion.Text = "Puesto" Then
                FiltroSQL = FiltroSQL + armaCadenaSQL(chklConceptos, puesto, "(", ")")
            ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
                FiltroSQL = FiltroSQL + armaCadenaSQL(chklConceptos, tipo_trabajador, "(", ")")
            End If

            'Armamos el filtro si se selecciono el tipo de trabajador
            If chklTrabajadores.Visible And chklTrabajadores.Enabled Then
                FiltroSQL = FiltroSQL + armaCadenaSQL(chklTrabajadores, tipo_trabajador, "(", ")")
            End If

            If FiltroSQL <> "" Then
                'Removemos los ultimos 5 caracteres que sobran al final
                FiltroSQL = Mid$(FiltroSQL, 1, Len(FiltroSQL) - 5)
            End If

            cargado = True

            Return FiltroSQL

        Catch ex As Exception
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try

    End Function



    'Monta el filtro para los elementos marcados de la lista
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String

        'inicializamos cadena a regresar
        Dim cadenaSQL As String = ""

        ' startChar is written twice, as "(campo in (", so armaCadenaSQL must close with endChar
        ' twice.
        cadenaSQL = startChar & campo & " in " & startChar
        Dim elementos_chkD As CheckedListBox.CheckedItemCollection = chkList.CheckedItems

        Dim c As Integer
        For c = 0 To elementos_chkD.Count - 1
            ' The value can only be read through SelectedValue, so each checked item is made the
            ' selected one in turn. This fires that list's SelectedIndexChanged once per item.
            chkList.SelectedItem = elementos_chkD.Item(c)
            ' Single quotes are doubled so a key containing one stays inside its literal.
            cadenaSQL = cadenaSQL & "'" & chkList.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
        Next

        ' This drops the trailing comma, e.g. "(CLAVE_SUCURSAL in ('A','B'," becomes
        ' "(CLAVE_SUCURSAL in ('A','B'" and then "(CLAVE_SUCURSAL in ('A','B')) And ".
        cadenaSQL = Mid(cadenaSQL, 1, Len(cadenaSQL) - 1)
        cadenaSQL = cadenaSQL & endChar & endChar & " And "

        ' Setting info back to True re-arms the branch handler only after the loop, so the nested
        ' SelectedIndexChanged calls it caused found info False and returned.
        info = True

        Return cadenaSQL
    End Function

    'Monta el filtro para las sucursales
    Public Function armaCadenaSucursalesSql(ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String

        'inicializamos cadena a regresar
        Dim cadenaSQL As String = ""

        cadenaSQL = campo & " in " & startChar
        Dim elementos_chkD As CheckedListBox.CheckedItemCollection = chklCompanias.CheckedItems

        Dim c As Integer
        For c = 0 To (chklCompanias.CheckedItems.Count - 1) Step 1
            chklCompanias.SelectedItem = elementos_chkD.Item(c)
            cadenaSQL = cadenaSQL & "'" & chklCompanias.SelectedValue.ToString.Trim.Replace("'", "''") & "',"
        Next

        cadenaSQL = Mid(cadenaSQL, 1, Len(cadenaSQL) - 1)
        cadenaSQL = cadenaSQL & endChar & " And "

        info = True

        Return cadenaSQL
    End Function

    'Revisa que la información se haya capturado correctamente
    Public Function validaListas() As Boolean
        ' elemenMarcados returns True when a visible list has nothing checked. Checks stop at the
        ' first such list, after its message.
        If elemenMarcados(chklCompanias, "la Empresa") Then
            Return False
        ElseIf elemenMarcados(chklSucursales, "la(s) Sucursal(es)") Then
            Return False
        ElseIf pnlCombos.Visible And elemenMarcados(chklConceptos, "la(s) Opcion(es)") Then
            Return False
        Else
            If chklTrabajadores.Visible And chklTrabajadores.Enabled Then
                If elemenMarcados(chklTrabajadores, "el Tipo de Trabajador") Then Return False
            End If
            Return True
        End If
    End Function
    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean

        ' Hidden lists are never required.
        If chkList.CheckedItems.Count <= 0 And chkList.Visible = True Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            chkList.Focus()
            Return True
        Else
            Return False
        End If

    End Function

    'Para llenar el combobox con las agrupaciones (departamento,centro costo,puesto o conceptos)
    Private Sub cmbAgrupacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAgrupacion.SelectedIndexChanged

        'Llenamos el combo según la opcion seleccionada
        If cmbAgrupacion.Text = "Departamento" Then
            'Mostramos las opciones acordes
            pnlCombos.Visible = True
            ' Rebinding replaces the items and clears their ticks, which is why the option button
            ' caption is reset below.
            infoLstconceptos(chklConceptos, dtDEPARTAMENTOS, "clave_nombre", "CLAVE_DEPTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Centro Costo" Then
            'Mostramos las opciones acordes
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtCENTROCOSTO, "clave_nombre", "CLAVE_CENTRO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Puesto" Then
            'Mostramos las opciones acordes
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtPUESTO, "clave_nombre", "CLAVE_PUESTO")
            Label7.Visible = True
            chklTrabajadores.Visible = True
            btnSeleccion3.Visible = True
        ElseIf cmbAgrupacion.Text = "Tipo Trabajador" Then
            'Mostramos las opciones acordes
            pnlCombos.Visible = True
            infoLstconceptos(chklConceptos, dtTIPOTRABAJADOR, "clave_nombre", "CLAVE_FACTOR")
            ' In this group the options list already holds worker types, so the separate
            ' worker-type list is hidden.
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False

        ElseIf cmbAgrupacion.Text = "General" Then

            pnlCombos.Visible = False

            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False

        Else

            'Ocultamos las opciones acordes
            pnlCombos.Visible = False
            Label7.Visible = False
            chklTrabajadores.Visible = False
            btnSeleccion3.Visible = False

        End If
        cmbOpcionSeleccionada = cmbAgrupacion.Text.Trim
        btnSeleccion2.Text = "Seleccionar Todas las Opciones"

    End Sub

    'Maneja el proceso de cambio del nivel
    Private Sub cmbNivel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNivel.SelectedIndexChanged
        ' Load sets index 0 before cargado is True, so nothing is inserted then. Afterwards each
        ' change alternates between removing and inserting at indice_sucursal.
        If cargado Then

            'nivel= sucursal
            If cmbNivel.SelectedIndex = 1 Then

                ' indice_sucursal must be a valid position in cmbAgrupacion, and it must be the
                ' position of "Sucursal".
                cmbAgrupacion.Items.RemoveAt(indice_sucursal)
                cmbAgrupacion.SelectedIndex = 0

            Else 'nivel empresa

                cmbAgrupacion.Items.Insert(indice_sucursal, "Sucursal")

            End If

        End If
        cmbNivelSeleccionado = cmbNivel.Text.Trim
    End Sub

    'llena el lstboxs asignador en el llamado de la funcion
    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function
    'Este codigaso es para poder definir donde se va a poner el pnl de Agrupacion independientemente del autosize del pnl
    'Hace falta ser mas creativos
    Public Function setCoordenadaspnlAgrupacion()
        Dim positionpnlAgrupacion As Point
        positionpnlAgrupacion.X = 336
        positionpnlAgrupacion.Y = 0
        ' X 336 lines the group panel up with pnlCombos, which the designer places at the same X.
        pnlAgrupacion.Location = positionpnlAgrupacion
    End Function

#End Region

    Private Sub CTRL_PREFILTRO_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The catalogs are bound before the level is set, so later handlers find the tables
        ' filled.
        SetCatalogosGenerales_()
        cmbNivel.SelectedIndex = 0
    End Sub

    Private Sub SetCatalogosGenerales_()
        dtCOMPANIAS = CLS_CATALOGOS.GetCatologoCompanias
        infoLstconceptos(chklCompanias, dtCOMPANIAS, ("nombre_compania"), ("CLAVE_COMPANIA"))
        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales
        infoLstconceptos(chklSucursales, dtSUCURSALES, ("nombre_sucursal"), ("CLAVE_SUCURSAL"))
        dtTIPOTRABAJADOR = CLS_CATALOGOS.GetCatalogoTipoTrabajador
        infoLstconceptos(chklTrabajadores, dtTIPOTRABAJADOR, ("clave_nombre"), ("CLAVE_FACTOR"))
        dtDEPARTAMENTOS = CLS_CATALOGOS.GetCatalogoDepartamentos
        dtCENTROCOSTO = CLS_CATALOGOS.GetCatalogoCentrosCosto
        dtPUESTO = CLS_CATALOGOS.GetCatalogoPuestos

        Dim dr1 As DataRelation

    End Sub

    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged

        If cargado Then

            'Verificamos que si las companias procesadas son diferentes de las que teniamos esto con la idea
            'de limpiar la lista cada que seleccionamos un nuevo elemento en la lista
            If chklcompapun <> chklCompanias.SelectedIndex Then

                'Limpiamos la marca anterior de la empresa( limpiadito lo dejo ...!)
                chklCompanias.SetItemChecked(chklcompapun, False)
                chklcompapun = chklCompanias.SelectedIndex

            End If

            'Checamos el evento si tenemos algun elemento seleccionado
            If chklCompanias.CheckedItems.Count > 0 Then

                'Ponemos el cursor de espera
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False

                'Sacamos todas las sucursales para la compañia seleccionada
                'Me salia una excepcion cuando se re-seleccionaban las companias
                'para esto hay que limpiar las sucursales cada que se dispare este evento
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"

                'Revisamos el valor del botón
                If Mid$(btnSeleccion1.Text, 1, 1) = "S" Then
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des")
                Else
                    btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
                End If

                MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                info = True

            ElseIf chklCompanias.CheckedItems.Count = 0 Then
                'Ponemos el cursor de espera
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False

                'Cuando no mandamos informacion en el comboxbox de compañia, vaciamos la lista de sucursale
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE ''"

                'Inhabilitamos los botones de Opciones 
                btnSeleccion2.Enabled = False
                chklConceptos.Enabled = False

                MessageBox.Show("Necesita seleccionar una Compañía", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If


            chklCompanias.Enabled = True
            chklSucursales.Enabled = True

        End If


    End Sub

    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged
        If cargado Then

            If info Then
                Cursor.Current = Cursors.WaitCursor
                chklSucursales.Enabled = False
                ' info is cleared before armaCadenaSQL so the SelectedIndexChanged events it
                ' raises on this same list do not re-enter here.
                info = False
                Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")

                'Me parece que es mucho mas limpio y economico como está a continuacion
                If chklSucursales.CheckedItems.Count = 0 Then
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

End Class
End Namespace
