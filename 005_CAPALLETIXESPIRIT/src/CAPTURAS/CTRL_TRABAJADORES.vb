' Lets the user pick a worker from a grid loaded with all workers and report the chosen key to the
' host through the AceptarClick event. Load sets the column styles and then loads the table,
' either directly or through cmbReFiltro when _filtro is 0. Typing in txtClave or txtnomcomp
' rebuilds DefaultView.RowFilter from a status clause set by _filtro plus a search clause. The F4
' and double-click help pickers write a key into txtClave, so the normal text filter runs
' afterwards. _filtro must be set before Load, because it decides both the column layout and the
' default filter.
Namespace CAPTURAS

Public Class CTRL_TRABAJADORES
    ''' <summary>
    ''' Number of spaces in the name search text, copied from MiContar; it selects how many word
    ''' clauses txtnomcomp_TextChanged1 builds.
    ''' </summary>
    Dim contadore As Integer
    ''' <summary>
    ''' Contar leaves its result here rather than in a return value, so callers read this field
    ''' right after calling it.
    ''' </summary>
    Dim MiContar As Integer
    ''' <summary>
    ''' Apalabra2 to Apalabra4 hold the second to fourth search words and keep their values between
    ''' keystrokes.
    ''' </summary>
    Dim Apalabra1 As String
    Dim Apalabra2 As String
    Dim Apalabra3 As String
    Dim Apalabra4 As String

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

    ''' <summary>
    ''' Raised only after returnValueSelected_ has run, so handlers can read ClaveTrabajador at that
    ''' point.
    ''' </summary>
    Public Event AceptarClick(ByVal sender As Object, ByVal e As System.EventArgs)

#Region " Variables "

    ''' <summary>
    ''' 1 limits rows to vigente SI, 2 limits them to vigente NO, and any other value applies no
    ''' status clause. At 0 the user also gets cmbReFiltro to choose the status.
    ''' </summary>
    Public _filtro As Integer
    Private _CLAVE_TRABAJADOR As String
    Private dtTRABAJADORES As DataTable
    ''' <summary>
    ''' Cleared to False for the duration of every help-picker call.
    ''' </summary>
    Private lContinua As Boolean = True

#End Region

#Region " Properties "

    Public Property Filtro() As Integer
        Get
            Return _filtro
        End Get
        Set(ByVal Value As Integer)
            _filtro = Value
        End Set
    End Property

    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property

#End Region

#Region " Control "

	Private Sub CTRL_TRABAJADORES_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Inicializa
        lblNombre.Text = ""
        'Asigna estilos del DataGrid
        SetTableStyle_()
        ' Setting SelectedIndex fires cmbReFiltro_SelectedIndexChanged when the index actually
        ' changes, and that handler is what loads the table in this branch.
        If _filtro = 0 Then
            cmbReFiltro.Visible = True
            cmbReFiltro.SelectedIndex = 0
        Else
            GetTrabajadores_()
        End If
        txtClave.Focus()

    End Sub

	Private Sub CTRL_TRABAJADORES_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub

	Private Sub CTRL_TRABAJADORES_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

    End Sub

#End Region

#Region " Clave_Trabajador "

	Private Sub txtClave_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.GotFocus
	End Sub

	Private Sub txtClave_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClave.KeyDown
		' The picker writes its chosen key into txtClave, which fires txtClave_TextChanged and
		' refilters the grid.
		If e.KeyCode = Keys.F4 Then
            lContinua = False
            ayudaTrabajadoresByNombre_()
            lContinua = True
        End If
	End Sub

    Private Sub txtClave_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.DoubleClick
        lContinua = False
        ayudaTrabajadoresByNombre_()
        lContinua = True
    End Sub

    Private Sub txtClave_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClave.TextChanged

        Dim rowCount As Integer

        'Part of the filter string 
        Dim sNum As String
        ' The status clause is parenthesised so it can be ANDed after the key clause without the
        ' OR leaking into it.
        Select Case _filtro
            Case 1 ' ACTIVOS
                sNum = "(vigente='SI' OR vigente='Si')"
            Case 2 ' INACTIVOS
                sNum = "(vigente='NO' OR vigente='No')"
            Case Else
                sNum = ""
        End Select

        'Complete filter string
        If txtClave.Text.Trim = "" Then
            ' With an empty key, the filter is the status clause alone, or empty for _filtro 0.
            sNum = sNum & ""
        Else : sNum = "(CLAVE_TRABAJADOR LIKE '" & EscapaLike_(txtClave.Text.Replace("'", "''")) & "*') " & Microsoft.VisualBasic.IIf(sNum.Trim = String.Empty, sNum, " and " & sNum)
        End If

        'Apply filter to DataView 
        dtTRABAJADORES.DefaultView.RowFilter = sNum

        ' A non-empty view moves the selection to the first row and enables Aceptar. An empty view
        ' disables Aceptar, so returnValueSelected_ is never reached with nothing shown.
        rowCount = dtTRABAJADORES.DefaultView.Count
        'Show status
        If rowCount > 0 Then
            dgDatos.CurrentRowIndex = 0
            dgDatos.Select(0)
            btnAceptar.Enabled = True
        Else
            btnAceptar.Enabled = False
        End If

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Try
            returnValueSelected_()
            ' The event fires only after the key has been stored. If storing throws, the event is
            ' skipped and the message is shown instead.
            RaiseEvent AceptarClick(sender, New System.EventArgs)
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Whatever cell the user clicks, the current cell is moved to column 0 and the whole row is
    ''' highlighted.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        Dim myCell As DataGridCell
        myCell.RowNumber = dgDatos.CurrentRowIndex
        myCell.ColumnNumber = 0 'Columna
        dgDatos.CurrentCell = myCell
        dgDatos.Select(myCell.RowNumber)

    End Sub

#End Region

#Region " Query "

    ''' <summary>
    ''' Replaces the table each time it runs. Any RowFilter built from the search boxes is replaced
    ''' by the bare status filter until the next keystroke.
    ''' </summary>
    Private Sub GetTrabajadores_()
        Try

            ' Libera la tabla anterior
            If dtTRABAJADORES Is Nothing = False Then
                dtTRABAJADORES.Clear()
                ' The old table is cleared and disposed before the reference is overwritten.
                dtTRABAJADORES.Dispose()
            End If

            ' Obtiene items 
            dtTRABAJADORES = LORVAVEX.ESPIRIT.CLS_TRABAJADOR.GetTrabajadoresTodos()

            ' Parametros para busqueda
            dtTRABAJADORES.DefaultView.AllowNew = False ' Evita agregar nuevos elementos

            ' Filtra ACTIVO INACTIVO TODOS los elementos por default
            Select Case _filtro
                Case 1 ' ACTIVOS
                    dtTRABAJADORES.DefaultView.RowFilter = "vigente='SI' OR vigente='Si'"
                Case 2 ' INACTIVOS
                    dtTRABAJADORES.DefaultView.RowFilter = "vigente='NO' OR vigente='No'"
                Case Else
                    dtTRABAJADORES.DefaultView.RowFilter = ""
            End Select

            ' Resultado  
            dgDatos.DataSource = dtTRABAJADORES

            ' The first row is only selected when rows exist; selecting row 0 of an empty view
            ' would fail.
            If dtTRABAJADORES.DefaultView.Count > 0 Then
                dgDatos.Select(0)
            End If

        Catch ex As Exception
            MessageBox.Show("GetAllTrabajadores_ : " & ex.Message)
        End Try
    End Sub

#End Region

#Region " Ayuda "

#Region " Ayuda Genérica "

    ''' <summary>
    ''' Opens the picker pre-searched with the current key text, with the key column first and the
    ''' name column second.
    ''' </summary>
    Private Sub ayudaTrabajadoresByClave_()

        Try
            Dim dr As DataRow = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, txtClave.Text.Trim, "Catálogo de Trabajadores", "CLAVE_TRABAJADOR", "Clave", "nombre_completo", "Nombre", "", "", "", "")
            If Not dr Is Nothing Then
                txtClave.Text = Trim(dr.Item("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the picker with no initial search and the name column first. The trimmed key it
    ''' returns goes into txtClave, which refilters the grid.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre_()

        Try
            Dim dr As DataRow = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre_completo", "Nombre", "CLAVE_TRABAJADOR", "Clave", "", "", "", "")
            If Not dr Is Nothing Then
                txtClave.Text = Trim(dr.Item("CLAVE_TRABAJADOR"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadores_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the nombre, paterno and materno columns, and also puts the full name of the chosen row
    ''' into lblNombre.
    ''' </summary>
    Private Sub ayudaTrabajadoresByNombre2_()

        Try
            Dim dr As DataRow = LORVAVEX.PROCNASA.Funciones.ayudaF4x_(dtTRABAJADORES, "", "Catálogo de Trabajadores", "nombre", "Nombre", "paterno", "Paterno", "materno", "Materno", "", "")
            If Not dr Is Nothing Then
                txtClave.Text = Trim(dr.Item("CLAVE_TRABAJADOR"))
                lblNombre.Text = Trim(dr.Item("nombre_completo"))
            End If
        Catch ex As Exception
            MessageBox.Show("ayudaTrabajadorByNombre2_: " & ex.Message)
        End Try

    End Sub

#End Region

#End Region

#Region " Personalizada "

    ''' <summary>
    ''' Appends column styles to the grid's existing first table style. The order matters:
    ''' returnValueSelected_ reads column index 1, so CLAVE_TRABAJADOR must stay second.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim cs As New DataGridTextBoxColumn

        Try

            With dgDatos.TableStyles(0)

                cs = New DataGridTextBoxColumn
                With cs
                    .MappingName = "ID"
                    .HeaderText = "Id"
                    ' Width 0 keeps ID bound but out of view.
                    .Width = 0
                End With
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                With cs
                    .MappingName = "CLAVE_TRABAJADOR"
                    .HeaderText = "Clave"
                    .Alignment = HorizontalAlignment.Left
                    .Width = 70
                    .NullText = ""
                End With
                .GridColumnStyles.Add(cs)

                cs = New DataGridTextBoxColumn
                With cs
                    .MappingName = "nombre_completo"
                    .HeaderText = "Nombre"
                    .Alignment = HorizontalAlignment.Left
                    .NullText = ""
                    ' With the 60-pixel status column present, the name column is 385, and 385 +
                    ' 60 = 445. The visible width therefore matches the 445 used when the status
                    ' column is absent.
                    .Width = IIf(_filtro = 0, 385, 445)
                End With
                .GridColumnStyles.Add(cs)

                If _filtro = 0 Then
                    cs = New DataGridTextBoxColumn
                    With cs
                        .MappingName = "vigente"
                        .HeaderText = "Activo"
                        .Alignment = HorizontalAlignment.Center
                        .Width = 60
                        .NullText = ""
                    End With
                    .GridColumnStyles.Add(cs)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns False and puts focus back on the key box when it is blank. Otherwise it returns
    ''' True.
    ''' </summary>
    Private Function validaDatos_() As Boolean

        '. Validaciones
        If txtClave.Text.Trim = String.Empty Then
            MessageBox.Show("Indique clave de Trabajador", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClave.Focus()
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Takes the key from column 1 of the current grid row and looks it up again in the whole
    ''' table, with quotes doubled. If nothing matches, it stores an empty string. When the view is
    ''' empty, the previously stored key is kept.
    ''' </summary>
    Private Sub returnValueSelected_()

        'Pasa los valores seleccionados a las variables
        If dtTRABAJADORES.DefaultView.Count > 0 Then
            Dim myCell As New DataGridCell(dgDatos.CurrentRowIndex, 1)
            Dim CLAVE_TRABAJADOR As String = dgDatos.Item(myCell)
            Dim rsRows As DataRow() = dtTRABAJADORES.Select("CLAVE_TRABAJADOR='" & Replace(CLAVE_TRABAJADOR, "'", "''") & "'")
            If rsRows.Length > 0 Then
                Me._CLAVE_TRABAJADOR = rsRows(0).Item("CLAVE_TRABAJADOR")
            Else
                Me._CLAVE_TRABAJADOR = ""
            End If
        End If

    End Sub

	Private Sub cmbReFiltro_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbReFiltro.SelectedIndexChanged
		' Combo index 0, 1 and 2 map directly onto the _filtro values, and the table is reloaded
		' with the matching default filter.
		_filtro = cmbReFiltro.SelectedIndex
		GetTrabajadores_()
	End Sub

	''' <summary>
	''' Splits the search text on spaces and requires each word to appear anywhere in
	''' nombre_completo. For example, "ana lo" has 1 space and gives "(nombre_completo LIKE '*ana*'
	''' and nombre_completo LIKE '*lo*') ". A trailing or doubled space produces an empty word,
	''' whose '**' pattern matches every row.
	''' </summary>
	Private Sub txtnomcomp_TextChanged1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtnomcomp.TextChanged
		Dim palabra1 As String
        Dim palabra2 As String
        Dim palabra3 As String
        Dim palabra4 As String
        Dim rowCount As Integer

		'Part of the filter string 
		Dim sNum As String
        Select Case _filtro
            Case 1 ' ACTIVOS
                sNum = "(vigente='SI' OR vigente='Si')"
            Case 2 ' INACTIVOS
                sNum = "(vigente='NO' OR vigente='No')"
            Case Else
                sNum = ""
        End Select


        ' The count is recomputed from the text on every change, so the increment made by the
        ' Space key in txtnomcomp_KeyDown is replaced here.
        Contar(txtnomcomp.Text, " ")
        contadore = MiContar

        Dim Contar2() As String
        ' Quote doubling and LIKE escaping never add or remove spaces, so the split pieces line up
        ' with the count taken from the raw text.
        Contar2 = Split(EscapaLike_(txtnomcomp.Text.Replace("'", "''")), " ")
        palabra1 = Contar2(0)
        If contadore = 1 Then
            palabra2 = Contar2(1)
            Apalabra2 = palabra2
        ElseIf contadore = 2 Then
            Apalabra2 = Contar2(1)
            palabra3 = Contar2(2)
            Apalabra3 = palabra3
        ElseIf contadore = 3 Then
            Apalabra2 = Contar2(1)
            Apalabra3 = Contar2(2)
            palabra4 = Contar2(3)
            Apalabra4 = palabra4
        End If
        'Complete filter string
        If txtnomcomp.Text.Trim = "" Then
            ' With more than 3 spaces, none of the branches below match. sNum then stays as the
            ' status clause alone, so all words are ignored.
            sNum = sNum & ""
        ElseIf contadore = 0 Then
            sNum = "(nombre_completo LIKE '*" & palabra1 & "*') " & Microsoft.VisualBasic.IIf(sNum.Trim = String.Empty, sNum, " and " & sNum)
        ElseIf contadore = 1 Then
            sNum = "(nombre_completo LIKE '*" & palabra1 & "*' and nombre_completo LIKE '*" & Apalabra2 & "*') " & Microsoft.VisualBasic.IIf(sNum.Trim = String.Empty, sNum, " and " & sNum)
        ElseIf contadore = 2 Then
            sNum = "(nombre_completo LIKE '*" & palabra1 & "*' and nombre_completo LIKE '*" & Apalabra2 & "*' and nombre_completo LIKE '*" & Apalabra3 & "*') " & Microsoft.VisualBasic.IIf(sNum.Trim = String.Empty, sNum, " and " & sNum)
        ElseIf contadore = 3 Then
            sNum = "(nombre_completo LIKE '*" & palabra1 & "*' and nombre_completo LIKE '*" & Apalabra2 & "*' and nombre_completo LIKE '*" & Apalabra3 & "*' and nombre_completo LIKE '*" & Apalabra4 & "*') " & Microsoft.VisualBasic.IIf(sNum.Trim = String.Empty, sNum, " and " & sNum)
        End If

        'Apply filter to DataView 
        dtTRABAJADORES.DefaultView.RowFilter = sNum

        rowCount = dtTRABAJADORES.DefaultView.Count
        'Show status
        If rowCount > 0 Then
            dgDatos.CurrentRowIndex = 0
            dgDatos.Select(0)
            btnAceptar.Enabled = True
        Else
            btnAceptar.Enabled = False
        End If
    End Sub

	''' <summary>
	''' F6 switches back to the key box and clears both boxes. Each cleared box fires its
	''' TextChanged handler when its text changes, which resets the filter.
	''' </summary>
	Private Sub txtnomcomp_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtnomcomp.KeyDown
		If e.KeyCode = Keys.F4 Then
			lContinua = False
			ayudaTrabajadoresByNombre_()
			lContinua = True
		ElseIf e.KeyCode = Keys.F6 Then
			Label1.Visible = True
			txtClave.Visible = True
			Label2.Visible = False
			txtnomcomp.Visible = False
			txtClave.Text = ""
			txtnomcomp.Text = ""
		ElseIf e.KeyCode = Keys.Space Then
            contadore = contadore + 1
        End If
	End Sub

    ''' <summary>
    ''' InStr is 1-based and returns 0 when nothing is found. Each search starts one past the
    ''' previous hit, so "a b c" with " " leaves MiContar at 2.
    ''' </summary>
    Public Function Contar(ByVal Cadena As String, ByVal Caracter As String) As Integer
        Dim Contador As Integer = 0
        MiContar = 0
        While True
            Contador = InStr(Contador + 1, Cadena, Caracter)
            If Contador = 0 Then Exit While
            MiContar = MiContar + 1
        End While
    End Function

    Private Function EscapaLike_(ByVal s As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In s
            ' Wrapping [, ], * and % in brackets makes DataView LIKE match them literally, so
            ' "50%" becomes "50[%]". Single quotes are doubled by the callers before this runs.
            If c = "["c OrElse c = "]"c OrElse c = "*"c OrElse c = "%"c Then
                sb.Append("[").Append(c).Append("]")
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

#End Region

End Class

End Namespace
