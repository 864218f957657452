' A Windows Forms dialog that lists a company's data schemas in a grid and passes the row the user
' picks back to the caller through public fields and properties. On load it sets the filter combo
' to its first entry, builds the grid's column styles, then fetches and binds the schemas.
' Changing the filter fetches them again. The export button copies the current row's ID,
' descripcion, ESTATUS and CAMPOS_BLANCOS into the backing fields, and cancel clears most of them.
' CveEmpresa has to be set before the form loads, because the fetch calls Trim on it.
Namespace ESPIRIT.REPRH
Public Class NR160012

    Public _btnAceptar As Boolean
    Private _cveempresa As String
    Private _descripcion As String
    Private _id As Integer
    Private _estatus As String
    Private _campos_blancos As Integer

    ''' <summary>
    ''' Stays False until the load handler finishes. Setting SelectedIndex = 0 during load raises
    ''' SelectedIndexChanged, and this flag stops that event from fetching before the column styles
    ''' exist.
    ''' </summary>
    Private lcontinua As Boolean = False

    Public Property CveEmpresa() As String
        Get
            CveEmpresa = _cveempresa
        End Get
        Set(ByVal Value As String)
            _cveempresa = Value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Descripcion = _descripcion
        End Get
        Set(ByVal Value As String)
            _descripcion = Value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            ID = _id
        End Get
        Set(ByVal Value As Integer)
            _id = Value
        End Set
    End Property

    Public Property Estatus() As String
        Get
            Estatus = _estatus
        End Get
        Set(ByVal Value As String)
            _estatus = Value
        End Set
    End Property

    Public Property CAMPOS_BLANCOS() As Integer
        Get
            CAMPOS_BLANCOS = _campos_blancos
        End Get
        Set(ByVal Value As Integer)
            _campos_blancos = Value
        End Set
    End Property


#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region


    Private dtESQUEMAS As DataTable
    Private _Usuario As String

#Region "CARGA INICIAL"
    Private Sub NR160012_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Me.cmbEsquema.SelectedIndex = 0

        ' The column styles are added before any table is bound, so they are already in place when
        ' the first rows appear.
        SetTableStyle_()

        CargaDatos()

        lcontinua = True

    End Sub
#End Region
    Private Sub CargaDatos()
        ' Index 0 sends "*" as the user argument, and any other index sends the trimmed login of
        ' gUSUARIO. For example, picking the second entry filters the fetch by the current login.
        _Usuario = IIf(cmbEsquema.SelectedIndex = 0, "*", gUSUARIO.Login.Trim)
        dtESQUEMAS = LORVAVEX.ESPIRIT.CLS_CATALOGOS.GetEsquemasdeDatos(Me._cveempresa.Trim, _Usuario.Trim)
        ' With Nothing or zero rows, the grid is unbound and export is disabled, so the user
        ' cannot confirm an empty choice.
        If Not (dtESQUEMAS Is Nothing) AndAlso dtESQUEMAS.Rows.Count > 0 Then
            Me.btnExportar.Enabled = True
            Me.dgDatos.DataSource = dtESQUEMAS
            ' Highlights the first row so a selection is visible as soon as data is shown.
            Me.dgDatos.Select(0)
        Else
            Me.dgDatos.DataSource = Nothing
            Me.btnExportar.Enabled = False
        End If
    End Sub

    Private Sub NR160012_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control, the same way Tab does.
        If e.KeyCode = Keys.Return Then ProcessTabKey(True)
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        _btnAceptar = False
        _id = 0
        _descripcion = ""
        _estatus = ""
    End Sub

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        Try


            ' Set first so it stays True unless a step below throws. If no rows are bound, the
            ' fields are left unchanged.
            _btnAceptar = True

            Dim dtTIPOSOBRAS As DataTable = CType(dgDatos.DataSource, DataTable)
            If Not (dtTIPOSOBRAS Is Nothing) AndAlso dtTIPOSOBRAS.Rows.Count > 0 Then
                Dim vrwACTUAL As DataRow
                ' The binding manager for the same source and member tracks the grid's position,
                ' so Current is the row the user is on.
                Dim bm As BindingManagerBase = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                vrwACTUAL = CType(bm.Current, DataRowView).Row()

                _id = CInt(vrwACTUAL.Item("ID"))
                _descripcion = CStr(vrwACTUAL.Item("descripcion"))
                _estatus = CStr(vrwACTUAL.Item("ESTATUS"))
                ' A DBNull in any of these four columns makes CInt or CStr throw, which lands in
                ' the Catch block.
                _campos_blancos = CInt(vrwACTUAL!CAMPOS_BLANCOS)
            End If

        Catch ex As Exception
            _btnAceptar = False
            ' Clearing DialogResult keeps the modal form open after a failed read.
            Me.DialogResult = DialogResult.None
            MessageBox.Show("btnExportar_Click : " & ex.Message)
        End Try
    End Sub

#Region "Set TableStyle"
    ''' <summary>
    ''' Adds four column styles to the grid's first table style. Only descripcion has a visible
    ''' width; ID, ESTATUS and CAMPOS_BLANCOS get width 0, so they stay hidden while the export
    ''' handler still reads them from the bound row.
    ''' </summary>
    Private Sub SetTableStyle_()

        Dim vcolTexto As New DataGridTextBoxColumn

        Try


            With dgDatos.TableStyles(0)
                vcolTexto = New DataGridTextBoxColumn
                vcolTexto.MappingName = "ID"
                vcolTexto.HeaderText = "ID"
                vcolTexto.Width = 0
                vcolTexto.NullText = ""
                .GridColumnStyles.Add(vcolTexto)

                vcolTexto = New DataGridTextBoxColumn
                vcolTexto.MappingName = "descripcion"
                vcolTexto.HeaderText = "Descripcion"
                vcolTexto.Alignment = HorizontalAlignment.Left
                vcolTexto.Width = 550
                vcolTexto.NullText = ""
                .GridColumnStyles.Add(vcolTexto)

                vcolTexto = New DataGridTextBoxColumn
                vcolTexto.MappingName = "ESTATUS"
                vcolTexto.HeaderText = "ESTATUS"
                vcolTexto.Alignment = HorizontalAlignment.Left
                vcolTexto.Width = 0
                vcolTexto.NullText = ""
                .GridColumnStyles.Add(vcolTexto)

                vcolTexto = New DataGridTextBoxColumn
                vcolTexto.MappingName = "CAMPOS_BLANCOS"
                vcolTexto.HeaderText = "CAMPOS_BLANCOS"
                vcolTexto.Alignment = HorizontalAlignment.Left
                vcolTexto.Width = 0
                vcolTexto.NullText = ""
                .GridColumnStyles.Add(vcolTexto)


                .ReadOnly = True
                .AllowSorting = False
                .RowHeadersVisible = False
                .AllowSorting = False

            End With


        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Whatever cell the user clicks, the current cell is moved to column 0 of that row and the
    ''' whole row is selected, so the grid behaves as row-only selection.
    ''' </summary>
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        Dim cell As New DataGridCell
        cell.RowNumber = dgDatos.CurrentRowIndex
        cell.ColumnNumber = 0
        dgDatos.CurrentCell = cell
        dgDatos.Select(cell.RowNumber)
    End Sub

    Private Sub cmbEsquema_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEsquema.SelectedIndexChanged
        ' Fetches again only after the initial load has finished.
        If lcontinua Then CargaDatos()
    End Sub
End Class
End Namespace
