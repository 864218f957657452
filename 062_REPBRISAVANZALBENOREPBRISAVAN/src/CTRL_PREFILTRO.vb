''' <summary>
''' A user control with three checked lists (companies, branches, departments) that are filled from
''' catalog tables and turned into SQL-style filter text. The form calls CheckAllItems after Load;
''' that call checks the first company, narrows branches to that company and sets cargado, which
''' lets the selection handlers run. Selecting a company keeps it as the only checked company and
''' re-filters branches, and selecting branches decides whether departments are enabled. Filtro and
''' clbClaves turn the checked keys into text; validaListas checks that every list has a checked
''' item. The flags cargado and info, shared across methods, control when the handlers react.
''' </summary>
Public Class CTRL_PREFILTRO
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised at the start of both selection handlers, only once cargado is True; the sender is the
    ''' list that changed or the list passed by selecdeselec.
    ''' </summary>
    Event clb_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim dtCOMPANIAS, dtSUCURSALES, dtDEPTOS As DataTable
    Dim dsCATALOGOS As DataSet
    ''' <summary>
    ''' The getter rebuilds the filter from the current checks on every read, and the setter ignores
    ''' its value.
    ''' </summary>
    Public Property Filtro() As String
        Get

            Return setFiltroSQL()
        End Get
        Set(ByVal Value As String)

        End Set
    End Property
    ''' <summary>
    ''' Column names set by the host; each one is put before its " in " clause, so an empty name
    ''' gives a clause that starts with " in ".
    ''' </summary>
    Dim compania As String = ""
    Dim sucursal As String = ""
    Dim depto As String = ""
  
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

    ' Con True los departamentos entran al filtro, a la validación y a la carga por sucursal aunque Label3 esté deshabilitado (RC350010 de 052 y 068).
    Public Property IsFiltroDepartamento As Boolean
  
    ''' <summary>
    ''' Index of the company the handler keeps checked; when the selection moves, the item at this
    ''' index is unchecked.
    ''' </summary>
    Dim chklcompapun As Integer
    ''' <summary>
    ''' Handlers exit while this is False; it stays False until CheckAllItems, and setFiltroSQL and
    ''' clbClaves clear it while they move SelectedItem, which raises SelectedIndexChanged.
    ''' </summary>
    Dim cargado As Boolean = False
    ''' <summary>
    ''' The branch handler only re-evaluates departments when this is True; armaCadenaSQL and the
    ''' company handler set it.
    ''' </summary>
    Dim info As Boolean = False
    ''' <summary>
    ''' Last branch IN-list built by the branch handler, used to measure how many branches are
    ''' checked.
    ''' </summary>
    Dim Str As String = ""

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Catalogs are bound on Load, so the lists are empty before the control is shown.
    ''' </summary>
    Private Sub CTRL_PREFILTRO_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
    End Sub

    Private Sub SetCatalogosGenerales_()

        dtCOMPANIAS = CLS_CATALOGOS.GetCatologoCompanias()
        chklCompanias.DataSource = dtCOMPANIAS
        chklCompanias.DisplayMember = "nombre_compania" 'ccc en el combo se muestra
        chklCompanias.ValueMember = "CLAVE_COMPANIA" 'ccc se deben de agrupar en el query de SQL ccc
        ' Como en .NET, la lista queda en su primer renglón (Mono la deja sin selección y CheckAllItems lee SelectedValue).
        If chklCompanias.Items.Count > 0 Then chklCompanias.SelectedIndex = 0

        dtSUCURSALES = CLS_CATALOGOS.GetCatalogoSucursales()
        chklSucursales.DataSource = dtSUCURSALES
        chklSucursales.DisplayMember = "nombre_sucursal" 'ccc en el combo se muestra
        chklSucursales.ValueMember = "CLAVE_SUCURSAL" 'ccc se deben de agrupar en el query de SQL ccc

        dtDEPTOS = CLS_CATALOGOS.GetCatalogoDepartamentos()
        chklDeptos.DataSource = dtDEPTOS
        chklDeptos.DisplayMember = "clave_nombre" 'ccc en el combo se muestra
        chklDeptos.ValueMember = "CLAVE_DEPTO" 'ccc se deben de agrupar en el query de SQL ccc


    End Sub

    ''' <summary>
    ''' On an empty list the loop does not run; with DataSource bound, the count is the rows left by
    ''' the current view filter.
    ''' </summary>
    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim iCounter As Integer
        For iCounter = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(iCounter, CheckState.Checked)
            chkList.SetItemChecked(iCounter, True)
        Next
    End Sub

    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim iCounter As Integer
        For iCounter = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(iCounter, CheckState.Unchecked)
            chkList.SetItemChecked(iCounter, False)
        Next
    End Sub

    ''' <summary>
    ''' Needs at least one company, since index 0 is checked and SelectedValue is read. The LIKE
    ''' 'key*' filter is a prefix match: key 01 keeps branches whose CLAVE_COMPANIA starts with 01.
    ''' cargado is set last, so nothing reacts until the lists are ready.
    ''' </summary>
    Public Sub CheckAllItems()
        chklCompanias.SetItemChecked(0, True)
        chklcompapun = 0
        dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"
        CheckListItems_(chklSucursales)
        CheckListItems_(chklDeptos)
        cargado = True

    End Sub

    ''' <summary>
    ''' Leaves cargado and the button captions unchanged.
    ''' </summary>
    Public Sub UnCheckAllItems()
        UnCheckListItems_(chklCompanias)
        UnCheckListItems_(chklSucursales)
        UnCheckListItems_(chklDeptos)
    End Sub

    '==================================================================================================================================
    '==================================================================================================================================
    '------------------------------------------------- DESERLECCIONA TODAS LAS EMPRESAS/SUCURSALES/DEPARTAMENTOS ----------------------
    '==================================================================================================================================
    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccion1.Click, btnSeleccion2.Click
        ' btnSeleccion1 toggles branches and re-runs the branch handler; btnSeleccion2 toggles
        ' departments only.
        If sender Is btnSeleccion1 Then
            selecdeselec(sender, chklSucursales, btnSeleccion1, e, 1)
        ElseIf sender Is btnSeleccion2 Then
            selecdeselec(sender, chklDeptos, btnSeleccion2, e, 0)
        End If


    End Sub
    '''''''''''Seleccionar todas las Sucursales/Deptos
    Private Sub selecdeselec(ByVal sender As System.Object, ByVal chkList As System.Windows.Forms.CheckedListBox, ByVal boton As System.Windows.Forms.Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        ' The caption's first letter sets the mode: text starting with S, or a list with nothing
        ' checked, checks everything and turns S into Des; otherwise all items are unchecked and
        ' Des turns back into S.
        Dim Str As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or Str = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
        If opcion = 1 Then
            ' Re-runs the branch logic so department enabling follows the new checks; it still
            ' does nothing unless cargado and info are True.
            chklSucursales_SelectedIndexChanged(chkList, e)
        End If
    End Sub

    '==================================================================================================================================
    '==================================================================================================================================
    Private Function setFiltroSQL() As String
        ' Clauses are joined as "campo in [...] And " and the trailing " And " (5 characters) is
        ' cut. For example, companies 01 and 02 with branch 10 give "CIA in ['01','02'] And SUC in
        ' ['10']". On an exception a message is shown and the function returns Nothing.
        Try
            cargado = False
            Dim Cadena As String = ""
            Cadena = armaCadenaSQL(chklCompanias, compania, "[", "]")
            Cadena = Cadena & armaCadenaSQL(chklSucursales, sucursal, "[", "]")
            If Label3.Enabled = True Or IsFiltroDepartamento Then
                Cadena = Cadena & armaCadenaSQL(chklDeptos, depto, "[", "]")
            End If
            If Cadena <> "" Then
                Cadena = Mid(Cadena, 1, Len(Cadena) - 5)
            End If
            cargado = True
            Return Cadena
        Catch ex As Exception
            MessageBox.Show("setFiltroSQL :" & ex.Message)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Reads each checked item's key by making it the selected item, because SelectedValue maps
    ''' through ValueMember; the last checked item stays selected.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal chkList As CheckedListBox, ByVal campo As String, ByVal startChar As String, ByVal endChar As String) As String
        Dim Cadena As String = campo & " in " & startChar
        Dim checkeados As CheckedListBox.CheckedItemCollection = chkList.CheckedItems
        For i As Integer = 0 To checkeados.Count - 1
            ' Changing SelectedItem raises this list's SelectedIndexChanged; callers clear cargado
            ' or info first so the handler does not react.
            chkList.SelectedItem = checkeados.Item(i)
            Cadena = Cadena & "'" & chkList.SelectedValue.ToString.Trim & "',"
        Next
        ' Drops the trailing comma when at least one item is checked.
        Cadena = Mid(Cadena, 1, Len(Cadena) - 1)
        Cadena = Cadena & endChar & " And "
        ' Sets info again, including after the branch handler cleared it.
        info = True
        Return Cadena
    End Function

    ''' <summary>
    ''' Returns "('a','b')" for the named list; an unknown option or an empty list gives "". Errors
    ''' show a message and return Nothing, and Finally always restores cargado.
    ''' </summary>
    Public Function clbClaves(ByVal Opcion As String)
        Try
            cargado = False
            Dim Cadena As String = ""
            If Opcion = "Compania" Then
                Cadena = armaCadenaToF4(chklCompanias)

            ElseIf Opcion = "Sucursal" And chklSucursales.Items.Count > 0 Then
                Cadena = armaCadenaToF4(chklSucursales)

            ElseIf Opcion = "Departamento" And chklDeptos.Items.Count > 0 Then
                Cadena = armaCadenaToF4(chklDeptos)

            Else
                Cadena = ""
            End If

            Return Cadena
        Catch ex As Exception
            MessageBox.Show("clbClaves :" & ex.Message)
            Exit Function
        Finally
            cargado = True
        End Try
    End Function

    ''' <summary>
    ''' With nothing checked it reaches End Function and returns Nothing.
    ''' </summary>
    Public Function armaCadenaToF4(ByVal chkList As CheckedListBox) As String
        If chkList.CheckedItems.Count > 0 Then
            Dim Cadena As String = "("
            Dim checkeados As CheckedListBox.CheckedItemCollection = chkList.CheckedItems
            For i As Integer = 0 To checkeados.Count - 1
                chkList.SelectedItem = checkeados.Item(i)
                Cadena = Cadena & "'" & chkList.SelectedValue.ToString.Trim & "',"
            Next
            Cadena = Mid(Cadena, 1, Len(Cadena) - 1)
            Cadena = Cadena & ")"
            Return Cadena
        End If
    End Function
    ''' <summary>
    ''' Checks companies, then branches, then departments (only when they take part in the filter),
    ''' and stops at the first empty list.
    ''' </summary>
    Public Function validaListas() As Boolean
        If elemenMarcados(chklCompanias, "la Empresa") = True Then
            Return False
        ElseIf elemenMarcados(chklSucursales, "la(s) Sucursal(es)") = True Then
            Return False
        Else
            If Label3.Enabled = True Or IsFiltroDepartamento Then
                If elemenMarcados(chklDeptos, "el(los) Departamento(s)") = True Then
                    Return False
                End If
            End If
            Return True
        End If
    End Function
    ''' <summary>
    ''' Returns True when the list has no checked item, after warning and focusing that list.
    ''' </summary>
    Private Function elemenMarcados(ByVal chkList As CheckedListBox, ByVal mentext As String) As Boolean
        If chkList.CheckedItems.Count <= 0 Then
            Dim msg As String = "Seleccione " & mentext & " a consultar"
            Dim cpt As String = "Presione el botón para continuar"
            MessageBox.Show(msg, cpt, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkList.Focus()
            Return True
        Else
            Return False
        End If
    End Function

    '==================================================================================================================================
    '==================================================================================================================================
    Private Sub chklCompanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chklCompanias.SelectedIndexChanged

        ' Ignores selection changes made while binding or while filter strings are built.
        If Not cargado Then Exit Sub

        RaiseEvent clb_SelectedIndexChanged(sender, New System.EventArgs)

        ' Keeps a single company checked. Example: chklcompapun 0, the user selects index 2, so
        ' item 0 is unchecked and chklcompapun becomes 2.
        If chklcompapun <> chklCompanias.SelectedIndex Then
            chklCompanias.SetItemChecked(chklcompapun, False)
            chklcompapun = chklCompanias.SelectedIndex
        End If

        ' Branches are narrowed to the selected company's key prefix while the list is disabled,
        ' so no second click lands during the message.
        If chklCompanias.CheckedItems.Count > 0 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            chklCompanias.Enabled = False
            dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE '" & chklCompanias.SelectedValue.ToString.Trim & "*'"

            ' Flips the branch button's caption mode.
            If Mid(btnSeleccion1.Text, 1, 1) = "S" Then
                btnSeleccion1.Text = btnSeleccion1.Text.Replace("S", "Des")
            Else
                btnSeleccion1.Text = btnSeleccion1.Text.Replace("Des", "S")
            End If

            Dim msg As String = "Seleccione una o varias Sucursales"
            Dim cpt As String = "Presione el botón para continuar"
            MessageBox.Show(msg, cpt, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Lets the next branch selection recompute whether departments are enabled.
            info = True

        ElseIf chklCompanias.CheckedItems.Count = 0 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            chklCompanias.Enabled = False
            ' Matches only an empty company key, which in effect empties the branch list;
            ' departments are locked until a company is checked again.
            dtSUCURSALES.DefaultView.RowFilter = "CLAVE_COMPANIA LIKE ''"
            btnSeleccion2.Enabled = False
            chklDeptos.Enabled = False
            Dim msg As String = "Necesita seleccionar una Compañía"
            Dim cpt As String = "Presione el botón para continuar"
            MessageBox.Show(msg, cpt, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Both lists are re-enabled after either branch of the test.
        chklCompanias.Enabled = True
        chklSucursales.Enabled = True
    End Sub

    Private Sub chklSucursales_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chklSucursales.SelectedIndexChanged

        If Not cargado Then Exit Sub

        RaiseEvent clb_SelectedIndexChanged(sender, New System.EventArgs)

        ' Departments take part only when Label3 is enabled or IsFiltroDepartamento is True.
        If Label3.Enabled = True Or IsFiltroDepartamento Then
            If info Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                chklSucursales.Enabled = False
                ' Clearing info before armaCadenaSQL stops the nested SelectedIndexChanged from
                ' its selection changes from re-entering this block.
                info = False
                Str = armaCadenaSQL(chklSucursales, "CLAVE_SUCURSAL", "(", ")")
                ' With no branch checked the string is "CLAVE_SUCURSAL in ) And " (24 characters),
                ' and one checked key 10 gives 29, so under 25 means nothing is checked.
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
    End Sub

End Class
