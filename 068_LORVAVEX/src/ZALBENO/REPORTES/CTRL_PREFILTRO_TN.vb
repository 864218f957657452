' Lets a report screen pick one company, its branches, departments, a payroll type and a period,
' and turns the checked items into SQL filter text or quoted key lists. Load binds the catalog
' tables to the lists; CheckAllItems has to run after Load because it filters dtSUCURSALES, which
' Load fills. Reading Filtro calls setFiltroSQL, which joins one "IN" clause per list using the
' column names the host put in campoCia, campoSuc, campoDepto and campoTipoNomina. The cargado and
' info flags are shared by the builders and the SelectedIndexChanged handlers, so that selections
' changed by the code itself don't rerun the handler logic.
Namespace ZALBENO.REPORTES
Public Class CTRL_PREFILTRO_TN

    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPTOS As DataTable
    Private dsCATALOGOS As DataSet
    Private compania As String = ""
    Private sucursal As String = ""
    Private depto As String = ""
    ''' <summary>
    ''' Index of the company checked last, so the company handler can uncheck it when another row is
    ''' selected; this keeps at most one company checked.
    ''' </summary>
    Private chklcompapun As Integer
    ''' <summary>
    ''' While False the list handlers do nothing; the string builders clear it because reading each
    ''' checked value changes the list's selection.
    ''' </summary>
    Dim cargado As Boolean = False
    ''' <summary>
    ''' Set by armaCadenaSQL and by a company change, and cleared by the branch handler before it
    ''' builds its own string, so the selection changes that build causes don't run the department
    ''' check again.
    ''' </summary>
    Dim info As Boolean = False
    Private Str As String = ""
    ''' <summary>
    ''' Stays False until the catalogs are bound in Load, so binding the payroll-type combo doesn't
    ''' load periods early.
    ''' </summary>
    Private lContinua As Boolean = False
    Private _is_filtroDepto As Boolean
    Private Tipo_Nomina As String
    Private NominaActual As String
    Private Clave_Periodo As String

    Public Event clb_SelectedIndexChanged(sender As Object, e As System.EventArgs)

    ''' <summary>
    ''' The setter ignores its value; each read rebuilds the text from the current checks.
    ''' </summary>
    Public Property Filtro() As String
        Get
            Return setFiltroSQL()
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Column names, not values: setFiltroSQL and the branch handler put these names before " in ".
    ''' </summary>
    Public Property campoCia() As String
        Get
            Return compania
        End Get
        Set(value As String)
            compania = value
        End Set
    End Property

    Public Property campoSuc() As String
        Get
            Return sucursal
        End Get
        Set(value As String)
            sucursal = value
        End Set
    End Property

    Public Property campoDepto() As String
        Get
            Return depto
        End Get
        Set(value As String)
            depto = value
        End Set
    End Property

    Public Property IsFiltroDepartamento() As Boolean
        Get
            Return _is_filtroDepto
        End Get
        Set(value As Boolean)
            _is_filtroDepto = value
        End Set
    End Property

    Public Property campoTipoNomina() As String
        Get
            Return Tipo_Nomina
        End Get
        Set(value As String)
            Tipo_Nomina = value
        End Set
    End Property

    Public Property campoNominaActual() As String
        Get
            Return NominaActual
        End Get
        Set(value As String)
            NominaActual = value
        End Set
    End Property

    Public Property campoPeriodo() As String
        Get
            Return Clave_Periodo
        End Get
        Set(value As String)
            Clave_Periodo = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' lContinua is set only after the catalogs are bound, so the payroll-type change raised by
    ''' that binding is skipped.
    ''' </summary>
    Private Sub CTRL_PREFILTRO_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Call SetCatalogosGenerales_()
        lContinua = True

    End Sub

    Private Sub SetCatalogosGenerales_()

        cmbTipoNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNomina()
        cmbTipoNomina.DisplayMember = "descripcion"
        cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
        cmbTipoNomina.SelectedIndex = 0

        dtCOMPANIAS = CLS_CATALOGOS.GetCatologoCompanias()
        chklCompanias.DataSource = dtCOMPANIAS
        chklCompanias.DisplayMember = "nombre_compania"
        chklCompanias.ValueMember = "CLAVE_COMPANIA"

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        chklSucursales.DataSource = dtSUCURSALES
        chklSucursales.DisplayMember = "nombre_sucursal"
        chklSucursales.ValueMember = "CLAVE_SUCURSAL"

        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()
        chklDeptos.DataSource = dtDEPTOS
        chklDeptos.DisplayMember = "clave_nombre"
        chklDeptos.ValueMember = "CLAVE_DEPTO"

        Dim DR As DataRelation

    End Sub

    ''' <summary>
    ''' Sets the check state and the checked flag for every row, from index 0 to Count - 1.
    ''' </summary>
    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next

    End Sub

    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next
    End Sub

    ''' <summary>
    ''' Checks the first company and filters the branches to its key before checking every branch
    ''' and department. Setting cargado last keeps the handlers quiet until then.
    ''' </summary>
    Public Sub CheckAllItems()
        chklCompanias.SetItemChecked(0, True)
        ' Bajo Mono la lista ligada aún no tiene renglón elegido (SelectedValue Nothing) cuando la pantalla la marca en su Load.
        If chklCompanias.SelectedIndex < 0 Then chklCompanias.SelectedIndex = 0
        chklcompapun = 0
        dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" + chklCompanias.SelectedValue.ToString().Trim + "*'"

        CheckListItems_(chklSucursales)
        CheckListItems_(chklDeptos)
        cargado = True

    End Sub
    Public Sub UnCheckAllItems()

        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklDeptos)

    End Sub

    ''' <summary>
    ''' The branch button passes opcion 1, so the branch handler runs again and can turn the
    ''' department list on or off.
    ''' </summary>
    Private Sub btns_Click(sender As Object, e As System.EventArgs) Handles btnSeleccion2.Click, btnSeleccion1.Click

        If sender Is btnSeleccion1 Then
            selecdeselec(sender, chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(sender, chklDeptos, btnSeleccion2, e, 0)
        End If
    End Sub

    Private Sub selecdeselec(ByVal sender As Object, ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim letra As String
        letra = Mid(boton.Text, 1, 1)
        ' If the caption starts with "S" or nothing is checked, all rows are checked and "S"
        ' becomes "Des" in the caption. Otherwise all rows are unchecked and the caption goes
        ' back.
        If chkList.CheckedItems.Count = 0 Or letra = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If

        If opcion = 1 Then
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If

    End Sub
    Private Function setFiltroSQL() As String

        Dim filtroSQL As String = ""

        Try
            ' Clearing cargado keeps the SelectedItem changes made in armaCadenaSQL from raising
            ' the list handlers.
            cargado = False

            filtroSQL = armaCadenaSQL(chklCompanias, compania, "[", "]")
            filtroSQL += armaCadenaSQL(chklSucursales, sucursal, "[", "]")

            ' The department clause is added only when departments take part, which is the same
            ' test that validaListas uses.
            If Me.Label3.Enabled Or _is_filtroDepto Then
                filtroSQL += armaCadenaSQL(chklDeptos, depto, "[", "]")
            End If


            If filtroSQL <> "" Then
                ' Removes the trailing " And " (5 characters) that armaCadenaSQL leaves after each
                ' clause.
                filtroSQL = Mid(filtroSQL, 1, Len(filtroSQL) - 5)
            End If


            If Tipo_Nomina <> "" Then
                ' Tipo_Nomina holds the column name; the value comes from the payroll-type combo.
                filtroSQL = filtroSQL + String.Format(" AND {0} = '{1}'", Tipo_Nomina, cmbTipoNomina.SelectedValue.ToString().Trim())
            End If

            cargado = True
            Return filtroSQL
        Catch ex As Exception
            ' On an error the message is shown and the function ends without a Return, so the
            ' caller gets Nothing.
            cargado = True
            MessageBox.Show("setFiltroSQL :" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reads each checked row's ValueMember value by making that row the selected item, so the
    ''' list's selection ends on the last checked row. For example, campo "CIA" with checked keys 01
    ''' and 02 and brackets "[" "]" goes "CIA in [" → "CIA in ['01','02'," → comma removed → "CIA in
    ''' ['01','02'] And ".
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String

        Dim cadena As String = campo + " in " + startChar
        Dim i As Integer
        Dim cia As CheckedListBox.CheckedItemCollection = chkList.CheckedItems

        For i = 0 To cia.Count - 1
            chkList.SelectedItem = cia.Item(i)
            cadena = cadena & "'" + chkList.SelectedValue.ToString().Trim + "',"
        Next


        cadena = Mid(cadena, 1, Len(cadena) - 1)
        cadena = cadena & endChar & " And "
        ' Setting this again lets the branch handler run its check on the next branch change.
        info = True
        Return cadena
    End Function

    ''' <summary>
    ''' Returns a "('a','b')" key list for "Compania", "Sucursal" or "Departamento", and "" for any
    ''' other option or an empty branch or department list. The return type isn't declared, so it is
    ''' Object.
    ''' </summary>
    Public Function clbClaves(ByVal Opcion As String)

        Dim requerimientos As String = ""

        Try
            cargado = False
            If Opcion = "Compania" Then
                requerimientos = armaCadenaToF4(chklCompanias)
            ElseIf Opcion = "Sucursal" And chklSucursales.Items.Count > 0 Then
                requerimientos = armaCadenaToF4(chklSucursales)
            ElseIf Opcion = "Departamento" And chklDeptos.Items.Count > 0 Then
                requerimientos = armaCadenaToF4(chklDeptos)
            Else
                requerimientos = ""
            End If

            Return requerimientos
        Catch ex As Exception
            MessageBox.Show("clbClaves :" & ex.Message)
        Finally
            cargado = True
        End Try
    End Function

    ''' <summary>
    ''' Builds the same quoted list as armaCadenaSQL, but only in parentheses. With nothing checked,
    ''' cadena is never assigned and Nothing is returned.
    ''' </summary>
    Public Function armaCadenaToF4(ByVal chkList As CheckedListBox) As String


        Dim cadena As String
        Dim i As Integer


        If chkList.CheckedItems.Count > 0 Then
            cadena = "("
            Dim cia As CheckedListBox.CheckedItemCollection = chkList.CheckedItems
            For i = 0 To cia.Count - 1
                chkList.SelectedItem = cia.Item(i)
                cadena = cadena & "'" + chkList.SelectedValue.ToString().Trim + "',"
            Next
            cadena = Mid(cadena, 1, Len(cadena) - 1)
            cadena = cadena & ")"
        End If
        Return cadena
    End Function

    ''' <summary>
    ''' Returns False after warning about the first list that has nothing checked and focusing it.
    ''' The department list is checked only when departments take part.
    ''' </summary>
    Public Function validaListas() As Boolean

        If elemenMarcados(chklCompanias, "la Empresa") Then
            Return False
        ElseIf elemenMarcados(chklSucursales, "la(s) Sucursal(es)") Then
            Return False
        ElseIf Label3.Enabled Or _is_filtroDepto Then
            If elemenMarcados(chklDeptos, "el(los) Departamento(s)") Then
                Return False
            Else
                Return True
            End If
        End If
        Return True

    End Function

    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        If chkList.CheckedItems.Count = 0 Then
            MessageBox.Show("Seleccione " & mentext & " a consultar", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkList.Focus()
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Each selection change makes the selected company the single checked one and filters the
    ''' branches to keys that start with that company's key through LIKE 'key*'. If nothing stays
    ''' checked, the branch filter matches nothing and the departments are turned off.
    ''' </summary>
    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged

        If cargado Then
            RaiseEvent clb_SelectedIndexChanged(sender, New System.EventArgs)

            If Me.chklcompapun <> Me.chklCompanias.SelectedIndex Then
                Me.chklCompanias.SetItemChecked(chklcompapun, False)
                chklcompapun = Me.chklCompanias.SelectedIndex
            End If

            If chklCompanias.CheckedItems.Count > 0 Then
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" + chklCompanias.SelectedValue.ToString().Trim + "*'"
                ' Flips the branch button caption between its "S" and "Des" forms.
                If Mid(Me.btnSeleccion1.Text, 1, 1) = "S" Then
                    Me.btnSeleccion1.Text = Me.btnSeleccion1.Text.Replace("S", "Des")
                Else
                    Me.btnSeleccion1.Text = Me.btnSeleccion1.Text.Replace("Des", "S")
                End If

                MessageBox.Show("Seleccione una o varias Sucursales", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                info = True

            ElseIf chklCompanias.CheckedItems.Count = 0 Then
                Cursor.Current = Cursors.WaitCursor
                chklCompanias.Enabled = False
                dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE ''"
                btnSeleccion2.Enabled = False
                chklDeptos.Enabled = False
                MessageBox.Show("Necesita seleccionar una Compañía", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Both lists are turned back on whichever path ran, so the Enabled = False above only
            ' blocks input during the message box.
            chklCompanias.Enabled = True
            chklSucursales.Enabled = True
        End If

    End Sub

    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged
        If cargado Then
            RaiseEvent clb_SelectedIndexChanged(sender, New System.EventArgs)

            ' Departments are only turned on or off when they take part in the filter.
            If Me.Label3.Enabled Or _is_filtroDepto Then

                If info Then
                    Cursor.Current = Cursors.WaitCursor
                    ' Turned off and info cleared before armaCadenaSQL, because changing
                    ' SelectedItem raises this same handler again; on that nested call info is
                    ' False, so it does nothing.
                    chklSucursales.Enabled = False
                    info = False
                    Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
                    ' The length shows whether any branch is checked: with none, the text is
                    ' "CLAVE_SUCURSAL in ) And " (24 characters); one key such as '1' gives
                    ' "CLAVE_SUCURSAL in ('1') And " (28 characters), and even an empty key gives
                    ' 27.
                    If Str.Length < 25 Then
                        btnSeleccion2.Enabled = False
                        chklDeptos.Enabled = False
                    Else
                        btnSeleccion2.Enabled = True
                        chklDeptos.Enabled = True
                    End If
                    chklSucursales.Enabled = True
                End If

            End If
        End If
    End Sub

#Region "PERIODOS"

    Private Sub cmbTipoNomina_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTipoNomina.SelectedIndexChanged

        If lContinua Then
            Call FiltraPeriodos()
        End If

    End Sub

    ''' <summary>
    ''' DisplayMember is set before DataSource, so the period rows show CLAVE_PERIODO as soon as
    ''' they are bound; the first period is then selected, which runs
    ''' cmbPeriodos_SelectedIndexChanged.
    ''' </summary>
    Private Sub FiltraPeriodos()

        cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        cmbPeriodos.DataSource = CLS_CATALOGOS.GetPeriodosByTipoNomina(cmbTipoNomina.SelectedValue)
        cmbPeriodos.SelectedIndex = 0

    End Sub

    Private Sub cmbPeriodos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPeriodos.SelectedIndexChanged
        Dim dt As DataTable

        ' Keeps the shown period key and reads the "Periodo" value from the first row of
        ' GetPeriodoActualSiNo into NominaActual, which campoNominaActual exposes.
        Clave_Periodo = cmbPeriodos.Text.Trim
        dt = CLS_CATALOGOS.GetPeriodoActualSiNo(cmbTipoNomina.SelectedValue, Clave_Periodo.Trim)
        NominaActual = dt.Rows(0).Item("Periodo")

    End Sub

#End Region

End Class
End Namespace
