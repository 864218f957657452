' Shows the active clock configurations from CLS_RelojBusinessObject in a read-only DataGrid so
' the user can pick one, then exposes that row's CLAVE_RELOJ through RelojSeleccionado. Load adds
' the column styles first and then binds the data. Each move to a new row re-decides whether the
' select button is enabled. Accepting, with the button or a double-click, copies the key and
' closes the form. FormClosed turns the key into an empty string unless a row was actually taken.
' Option Compare Text makes string comparisons such as "SI" and PC names case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO.Layers
Imports System.Drawing.Color

Namespace ZALBENO.RELOJ
Public Class RC120000

    ''' <summary>
    ''' Key copied from the current row by TomaDatos; only meaningful while _RelSeleccionado is
    ''' True.
    ''' </summary>
    Private _Cve_CatReloj As String
    Private m_RelojBAL As CLS_RelojBusinessObject
    ''' <summary>
    ''' Reset to False on Load and set True only after TomaDatos copies a key.
    ''' </summary>
    Private _RelSeleccionado As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private m_RelojSeleccionado As String
    ''' <summary>
    ''' Filled in FormClosed, so callers read it after the dialog closes; an empty string means no
    ''' clock was chosen.
    ''' </summary>
    Public Property RelojSeleccionado() As String
        Get
            Return m_RelojSeleccionado
        End Get
        Set(ByVal Value As String)
            m_RelojSeleccionado = Value
        End Set
    End Property

#Region "Procedimientos Generales para el Formulario"

    Private Sub RC120000_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' If the user closes without selecting, the stale key is replaced by "", so
        ' RelojSeleccionado never returns a row the user did not accept.
        Me._Cve_CatReloj = IIf(Me._RelSeleccionado, Me._Cve_CatReloj, "")
        m_RelojSeleccionado = _Cve_CatReloj.Trim
        Dispose(True)
    End Sub

    Private Sub RC120000_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me._RelSeleccionado = False
            ' Styles are added to the grid before SetCatalogosGenerales binds the DataTable.
            Call SetTableStyle()
            Call SetCatalogosGenerales()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click, dgDatos.DoubleClick
        ' The grid's double-click is routed here too, so this guard stops a row that is locked to
        ' another PC from being taken by double-clicking.
        If Not btnEditar.Enabled Then Exit Sub
        Call TomaDatos()
        Me.Close()
    End Sub

    Private Sub TomaDatos()
        Try
            Dim dt As DataTable = DirectCast(Me.dgDatos.DataSource, DataTable)

            Dim cm As BindingManagerBase = Me.dgDatos.BindingContext(Me.dgDatos.DataSource, Me.dgDatos.DataMember)

            ' cm.Current is the row under the grid's binding position. If reading it fails, the
            ' message is shown, _RelSeleccionado stays False, and the close that follows yields an
            ' empty result.
            Dim row As DataRow = DirectCast(cm.Current, DataRowView).Row

            Me._Cve_CatReloj = row("CLAVE_RELOJ")
            Me._RelSeleccionado = True

        Catch excp As Exception
            MessageBox.Show(excp.Message & "")
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me._Cve_CatReloj = IIf(Me._RelSeleccionado, Me._Cve_CatReloj, "")
        Dispose(True)
    End Sub

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

        Dim xCellGrid As New System.Windows.Forms.DataGridCell()
        Dim dt_row As DataRow
        Dim cm As BindingManagerBase
        Dim estatusRelojSel, nombre_pc As String
        ' Local machine name, compared with the nombre_pc column below.
        Dim NombrePC As String = Environ("COMPUTERNAME")

        xCellGrid.RowNumber = Me.dgDatos.CurrentRowIndex
        xCellGrid.ColumnNumber = 0

        ' Forces the current cell to column 0 and highlights the whole row, so selection always
        ' shows full rows.
        Me.dgDatos.CurrentCell = xCellGrid
        Me.dgDatos.Select(xCellGrid.RowNumber)

        ' mandas a traer el row del datagrid
        cm = Me.dgDatos.BindingContext(Me.dgDatos.DataSource, Me.dgDatos.DataMember)
        dt_row = DirectCast(cm.Current, DataRowView).Row

        estatusRelojSel = dt_row("reloj_activado")
        nombre_pc = dt_row("nombre_pc")

        ' An activated clock can only be chosen from the PC it is connected to. For example,
        ' reloj_activado "si" and nombre_pc "PC01 " enable the button on PC01 (trimmed,
        ' case-insensitive) but disable it on PC02. A clock that is not activated is always
        ' selectable.
        If estatusRelojSel = "SI" Then
            If NombrePC.Trim = nombre_pc.Trim Then
                btnEditar.Enabled = True
            Else
                btnEditar.Enabled = False
            End If
        Else
            btnEditar.Enabled = True
        End If

    End Sub

    Private Sub SetCatalogosGenerales()
        Dim dt As DataTable

        m_RelojBAL = New CLS_RelojBusinessObject

        dt = m_RelojBAL.GetConfiguracionesRelojActivos("*")

        ' Stops the grid from showing a blank new-row line at the bottom.
        dt.DefaultView.AllowNew = False '25 ago 2009
        dgDatos.DataSource = dt

        ' Selects the first row and enables selection only when rows exist; an empty or missing
        ' table leaves the button disabled.
        If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
            dgDatos.Select(0)
            btnEditar.Enabled = True
        Else
            btnEditar.Enabled = False
        End If

    End Sub


    Private Sub SetTableStyle()
        Dim tsGrid As DataGridTableStyle
        Dim tbCol As DataGridTextBoxColumn = New DataGridTextBoxColumn

        Try

            ' Needs a table style already at index 0. Any exception here is reported in the
            ' message box and no columns are added.
            tsGrid = dgDatos.TableStyles(0)

            tbCol = New DataGridTextBoxColumn
            tbCol.MappingName = "ID"
            tbCol.HeaderText = "ID"
            ' Width 0 keeps ID mapped but hidden.
            tbCol.Width = 0
            tbCol.NullText = ""
            tsGrid.GridColumnStyles.Add(tbCol)

            tbCol = New DataGridTextBoxColumn
            tbCol.MappingName = "CLAVE_RELOJ"
            tbCol.HeaderText = "Clave"
            tbCol.Alignment = HorizontalAlignment.Left
            tbCol.Width = 80
            tbCol.NullText = ""
            tsGrid.GridColumnStyles.Add(tbCol)

            tbCol = New DataGridTextBoxColumn
            tbCol.MappingName = "desc_reloj"
            tbCol.HeaderText = "Descripcion Reloj"
            tbCol.Alignment = HorizontalAlignment.Left
            tbCol.Width = 250
            tbCol.NullText = ""
            tsGrid.GridColumnStyles.Add(tbCol)

            tbCol = New DataGridTextBoxColumn
            tbCol.MappingName = "IP"
            tbCol.HeaderText = "Ip Lector"
            tbCol.Alignment = HorizontalAlignment.Left
            tbCol.Width = 110
            tbCol.NullText = ""
            tsGrid.GridColumnStyles.Add(tbCol)

            tbCol = New DataGridTextBoxColumn
            tbCol.MappingName = "puerto"
            tbCol.HeaderText = "Puerto"
            tbCol.Alignment = HorizontalAlignment.Left
            tbCol.Width = 57
            tbCol.NullText = ""
            tsGrid.GridColumnStyles.Add(tbCol)

            tbCol = New DataGridTextBoxColumn
            tbCol.MappingName = "reloj_activado"
            tbCol.HeaderText = "Activado"
            tbCol.Alignment = HorizontalAlignment.Left
            tbCol.Width = 60
            tbCol.NullText = ""
            tsGrid.GridColumnStyles.Add(tbCol)

            tbCol = New DataGridTextBoxColumn
            tbCol.MappingName = "nombre_pc"
            tbCol.HeaderText = "Conectado en PC "
            tbCol.Alignment = HorizontalAlignment.Left
            tbCol.Width = 160
            tbCol.NullText = ""
            tsGrid.GridColumnStyles.Add(tbCol)

            tsGrid.ReadOnly = True ' asi ya no agrega columnas en blanco
            tsGrid.AllowSorting = False
            tsGrid.RowHeadersVisible = False

            tsGrid.AllowSorting = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try

    End Sub

    Private Sub GrabaRelojSel(ByVal CVeReloj As String)
        ' Uses m_RelojBAL, which exists only after SetCatalogosGenerales has run during Load.
        m_RelojBAL.GrabaRelojSeleccionado(CVeReloj)

    End Sub

    Private Sub CambiaColorRowGrid()
        Dim dr As DataRow
        Dim est As String

        ' Each pass sets the same yellow-on-black selection colours and selects grid row 2
        ' whatever dr is, so the net effect is row 2 highlighted. Item(2, 2) requires at least
        ' three rows and columns.
        For Each dr In CType(dgDatos.DataSource, DataTable).Rows
            est = dr.Item("reloj_activado")
            dgDatos.SelectionBackColor = System.Drawing.Color.Yellow
            dgDatos.SelectionForeColor = System.Drawing.Color.Black
            Call dgDatos.Item(2, 2).ToString()

            dgDatos.Select(2)

        Next


    End Sub

#End Region

End Class
End Namespace
