' Stands in for DevExpress WinForms: DevExpress.XtraGrid.Views (BaseView, ColumnView, GridView, WinExplorerView, hit info,
' options and event arguments). A view holds the columns and works on the DataGridView of its GridControl.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.XtraGrid.Views.Base

    Public Enum ScrollVisibility
        Auto = 0
        Always = 1
        Never = 2
    End Enum

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' prevFocusedRowHandle is dropped and the arguments expose no PrevFocusedRowHandle, unlike
        ''' DevExpress.
        ''' </summary>
        Public Sub New(prevFocusedRowHandle As Integer, focusedRowHandle As Integer)
            Me.FocusedRowHandle = focusedRowHandle
        End Sub

        Public ReadOnly Property FocusedRowHandle As Integer
    End Class

    Public Delegate Sub FocusedRowChangedEventHandler(sender As Object, e As FocusedRowChangedEventArgs)

    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private _grid As GridControl

        Public Property Name As String = ""
        Public Property ViewCaption As String = ""

        Private _conectada As GridControl

        Public Property GridControl As GridControl
            Get
                Return _grid
            End Get
            Set(value As GridControl)
                _grid = value
            End Set
        End Property

        ''' <summary>La rejilla la toma como vista principal: se atienden sus eventos.</summary>
        Friend Sub Conectar(g As GridControl)
            Desconectar()
            _grid = g
            _conectada = g
            Enganchar(g)
        End Sub

        Friend Sub Desconectar()
            If _conectada IsNot Nothing Then Desenganchar(_conectada)
            _conectada = Nothing
        End Sub

        Protected Overridable Sub Enganchar(g As GridControl)
        End Sub

        Protected Overridable Sub Desenganchar(g As GridControl)
        End Sub

        ''' <summary>Vuelve a armar las columnas de la rejilla con las de la vista.</summary>
        Friend Overridable Sub Sincronizar()
        End Sub

        Public ReadOnly Property DataSource As Object
            Get
                Return _grid?.DataSource
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
            Sincronizar()
        End Sub

        Public Sub RefreshData()
            _grid?.RefreshDataSource()
        End Sub

        ''' <summary>
        ''' Does nothing in this stub. DevExpress holds back updates until EndUpdate, but here each
        ''' column change in between still rebuilds the grid at once.
        ''' </summary>
        Public Sub BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            Sincronizar()
        End Sub

        Public Sub BeginSort()
        End Sub

        Public Sub EndSort()
            Sincronizar()
        End Sub
    End Class

    Public Class ColumnViewOptionsBehavior
        Public Property AllowAddRows As DefaultBoolean = DefaultBoolean.Default
        Public Property AllowDeleteRows As DefaultBoolean = DefaultBoolean.Default
        Public Property AutoExpandAllGroups As Boolean
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    Public MustInherit Class ColumnView
        Inherits BaseView

        Private ReadOnly _columnas As GridColumnCollection
        Private _focoPrevio As Integer = GridControl.InvalidRowHandle
        Private _focoSinRejilla As Integer = 0
        Private _armando As Boolean

        Public Sub New()
            _columnas = New GridColumnCollection(Me)
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection
            Get
                Return _columnas
            End Get
        End Property

        Public ReadOnly Property SortInfo As New GridColumnSortInfoCollection
        Public ReadOnly Property OptionsBehavior As New ColumnViewOptionsBehavior
        Public Property Images As Object

        Public Event FocusedRowChanged As FocusedRowChangedEventHandler
        Public Event DoubleClick As EventHandler
        Public Event Click As EventHandler
        Public Event MouseDown As MouseEventHandler

        Protected Overrides Sub Enganchar(g As GridControl)
            AddHandler g.CurrentCellChanged, AddressOf RejillaCeldaCambio
            AddHandler g.DoubleClick, AddressOf RejillaDobleClick
            AddHandler g.Click, AddressOf RejillaClick
            AddHandler g.MouseDown, AddressOf RejillaMouseDown
            AddHandler g.CellContentClick, AddressOf RejillaLigaClick
        End Sub

        Protected Overrides Sub Desenganchar(g As GridControl)
            RemoveHandler g.CurrentCellChanged, AddressOf RejillaCeldaCambio
            RemoveHandler g.DoubleClick, AddressOf RejillaDobleClick
            RemoveHandler g.Click, AddressOf RejillaClick
            RemoveHandler g.MouseDown, AddressOf RejillaMouseDown
            RemoveHandler g.CellContentClick, AddressOf RejillaLigaClick
        End Sub

        Private Sub RejillaCeldaCambio(sender As Object, e As EventArgs)
            If _armando Then Return
            Dim actual = FocusedRowHandle
            If actual <> _focoPrevio Then
                Dim previo = _focoPrevio
                _focoPrevio = actual
                RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(previo, actual))
            End If
        End Sub

        Private Sub RejillaDobleClick(sender As Object, e As EventArgs)
            RaiseEvent DoubleClick(Me, DXMouseEventArgs.GetMouseArgs(e))
        End Sub

        Private Sub RejillaClick(sender As Object, e As EventArgs)
            RaiseEvent Click(Me, DXMouseEventArgs.GetMouseArgs(e))
        End Sub

        Private Sub RejillaMouseDown(sender As Object, e As MouseEventArgs)
            RaiseEvent MouseDown(Me, e)
        End Sub

        ''' <summary>Clic en la liga de una columna con RepositoryItemHyperLinkEdit: su evento Click.</summary>
        Private Sub RejillaLigaClick(sender As Object, e As DataGridViewCellEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim c = TryCast(CType(sender, DataGridView).Columns(e.ColumnIndex).Tag, GridColumn)
            Dim liga = TryCast(c?.ColumnEdit, RepositoryItemHyperLinkEdit)
            If liga IsNot Nothing Then liga.OnClick(Me, EventArgs.Empty)
        End Sub

        ' ---------------------------------------------------------------- columnas de la rejilla

        ''' <summary>Una columna cambió: con datos ya mostrados se vuelve a armar la rejilla.</summary>
        Friend Sub ColumnaCambio()
            If _armando Then Return
            Dim g = GridControl
            If g Is Nothing OrElse g.DataSource Is Nothing Then Return
            Sincronizar()
        End Sub

        Friend Overrides Sub Sincronizar()
            Dim g = GridControl
            If g Is Nothing OrElse g.MainView IsNot Me Then Return
            _armando = True
            Try
                Dim campos = CamposDelOrigen()
                If _columnas.Count = 0 AndAlso campos.Count > 0 Then
                    Dim i = 0
                    For Each c In campos
                        _columnas.Add(New GridColumn With {.FieldName = c.Key, .Caption = c.Key, .Name = "col" & c.Key, .Visible = True, .VisibleIndex = i})
                        i += 1
                    Next
                End If
                g.AutoGenerateColumns = False
                g.Columns.Clear()
                Dim visibles = _columnas.Where(Function(c) c.Visible).OrderBy(Function(c) If(c.VisibleIndex < 0, Integer.MaxValue, c.VisibleIndex)).ToList()
                For Each c In visibles
                    Dim tipo As Type = Nothing
                    campos.TryGetValue(c.FieldName, tipo)
                    Dim dc As DataGridViewColumn
                    If tipo Is GetType(Boolean) OrElse TypeOf c.ColumnEdit Is RepositoryItemCheckEdit Then
                        dc = New DataGridViewCheckBoxColumn
                    ElseIf TypeOf c.ColumnEdit Is RepositoryItemHyperLinkEdit Then
                        dc = New DataGridViewLinkColumn
                    Else
                        dc = New DataGridViewTextBoxColumn
                    End If
                    dc.DataPropertyName = c.FieldName
                    dc.HeaderText = c.ToString()
                    dc.Name = If(String.IsNullOrEmpty(c.Name), c.FieldName, c.Name)
                    dc.Width = Math.Max(20, c.Width)
                    dc.Tag = c
                    dc.ReadOnly = Not c.OptionsColumn.AllowEdit OrElse c.OptionsColumn.ReadOnly
                    dc.SortMode = If(c.OptionsColumn.AllowSort = DefaultBoolean.False, DataGridViewColumnSortMode.NotSortable, DataGridViewColumnSortMode.Automatic)
                    Dim formato = FormatoNet(c.DisplayFormat.FormatString)
                    If formato <> "" Then dc.DefaultCellStyle.Format = formato
                    g.Columns.Add(dc)
                Next
                AplicarOpciones(g)
                ' DataGridView.Sort orders by one column, and each call replaces the previous
                ' order, so only the last usable entry holds. DevExpress sorts by every SortInfo
                ' entry in turn. A data source that cannot sort makes Sort throw
                ' InvalidOperationException, which is swallowed, so the rows stay unsorted.
                For Each s In SortInfo
                    If s.Column IsNot Nothing AndAlso s.SortOrder <> ColumnSortOrder.None Then
                        Dim dc = g.Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(x) x.Tag Is s.Column)
                        If dc IsNot Nothing AndAlso g.DataSource IsNot Nothing Then
                            Try
                                g.Sort(dc, If(s.SortOrder = ColumnSortOrder.Descending, ListSortDirection.Descending, ListSortDirection.Ascending))
                            Catch ex As InvalidOperationException
                            End Try
                        End If
                    End If
                Next
            Finally
                _armando = False
            End Try
            _focoPrevio = FocusedRowHandle
        End Sub

        Protected Overridable Sub AplicarOpciones(g As GridControl)
            g.ReadOnly = Not OptionsBehavior.Editable OrElse OptionsBehavior.ReadOnly
            g.AllowUserToAddRows = (OptionsBehavior.AllowAddRows = DefaultBoolean.True) AndAlso Not g.ReadOnly
            g.AllowUserToDeleteRows = (OptionsBehavior.AllowDeleteRows = DefaultBoolean.True)
        End Sub

        ''' <summary>"{0:c2}" -> "c2"; "c2" se queda igual.</summary>
        Private Shared Function FormatoNet(f As String) As String
            If String.IsNullOrEmpty(f) Then Return ""
            Dim m = System.Text.RegularExpressions.Regex.Match(f, "^\{0:([^}]*)\}$")
            If m.Success Then Return m.Groups(1).Value
            ' A format with text around the placeholder, such as "{0:n2} kg", gives "" and the
            ' column shows unformatted values. DevExpress applies the whole composite format.
            If f.Contains("{") Then Return ""
            Return f
        End Function

        ''' <summary>Campos (nombre, tipo) del origen de datos.</summary>
        Private Function CamposDelOrigen() As Dictionary(Of String, Type)
            Dim r As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
            Dim g = GridControl
            If g Is Nothing OrElse g.DataSource Is Nothing Then Return r
            Try
                Dim lista = ListBindingHelper.GetList(g.DataSource, g.DataMember)
                For Each p As PropertyDescriptor In ListBindingHelper.GetListItemProperties(lista)
                    If Not r.ContainsKey(p.Name) Then r.Add(p.Name, p.PropertyType)
                Next
            Catch ex As Exception
            End Try
            Return r
        End Function

        ' ---------------------------------------------------------------- filas

        Public ReadOnly Property RowCount As Integer
            Get
                Dim g = GridControl
                If g Is Nothing Then Return 0
                Dim n = g.Rows.Count
                If g.AllowUserToAddRows AndAlso n > 0 Then n -= 1
                If n = 0 AndAlso g.DataSource IsNot Nothing AndAlso g.Columns.Count = 0 Then n = ListaOrigen()?.Count
                Return n
            End Get
        End Property


        Private Function ListaOrigen() As IList
            Dim g = GridControl
            If g Is Nothing OrElse g.DataSource Is Nothing Then Return Nothing
            Return TryCast(ListBindingHelper.GetList(g.DataSource, g.DataMember), IList)
        End Function

        ''' <summary>Objeto de datos de la fila (DataRowView, u objeto de la lista).</summary>
        Private Function GetRow(rowHandle As Integer) As Object
            Dim g = GridControl
            If g Is Nothing OrElse rowHandle < 0 Then Return Nothing
            If rowHandle < g.Rows.Count AndAlso g.Columns.Count > 0 Then
                If g.Rows(rowHandle).IsNewRow Then Return Nothing
                Return g.Rows(rowHandle).DataBoundItem
            End If
            Dim l = ListaOrigen()
            If l IsNot Nothing AndAlso rowHandle < l.Count Then Return l(rowHandle)
            Return Nothing
        End Function

        Public Function GetDataRow(rowHandle As Integer) As DataRow
            Dim drv = TryCast(GetRow(rowHandle), DataRowView)
            Return drv?.Row
        End Function

        Public Function GetFocusedRow() As Object
            Return GetRow(FocusedRowHandle)
        End Function

        Public Function GetFocusedDataRow() As DataRow
            Return GetDataRow(FocusedRowHandle)
        End Function

        Public Function GetFocusedDataSourceRowIndex() As Integer
            Return GetDataSourceRowIndex(FocusedRowHandle)
        End Function

        Private Function GetDataSourceRowIndex(rowHandle As Integer) As Integer
            Dim o = GetRow(rowHandle)
            If o Is Nothing Then Return -1
            Dim drv = TryCast(o, DataRowView)
            If drv IsNot Nothing Then Return drv.Row.Table.Rows.IndexOf(drv.Row)
            Dim l = ListaOrigen()
            Return If(l Is Nothing, -1, l.IndexOf(o))
        End Function

        Private Function Campo(column As Object) As String
            Dim c = TryCast(column, GridColumn)
            If c IsNot Nothing Then Return c.FieldName
            Return Convert.ToString(column)
        End Function

        Public Function GetRowCellValue(rowHandle As Integer, column As Object) As Object
            Dim o = GetRow(rowHandle)
            If o Is Nothing Then Return Nothing
            Dim f = Campo(column)
            Dim drv = TryCast(o, DataRowView)
            If drv IsNot Nothing Then
                If Not drv.Row.Table.Columns.Contains(f) Then Return Nothing
                Return drv(f)
            End If
            Dim dr = TryCast(o, DataRow)
            If dr IsNot Nothing Then Return If(dr.Table.Columns.Contains(f), dr(f), Nothing)
            Dim p = TypeDescriptor.GetProperties(o).Find(f, True)
            Return p?.GetValue(o)
        End Function

        Private Function GetRowCellDisplayText(rowHandle As Integer, column As Object) As String
            Dim v = GetRowCellValue(rowHandle, column)
            Dim c = TryCast(column, GridColumn)
            If c Is Nothing Then c = _columnas.ColumnByFieldName(Campo(column))
            If c IsNot Nothing Then Return c.DisplayFormat.GetDisplayText(v)
            Return If(v Is Nothing OrElse IsDBNull(v), "", Convert.ToString(v))
        End Function

        Public Function GetFocusedRowCellValue(column As Object) As Object
            Return GetRowCellValue(FocusedRowHandle, column)
        End Function


        ''' <summary>
        ''' Writes straight into the row object and raises no CellValueChanged, unlike DevExpress.
        ''' </summary>
        Public Sub SetRowCellValue(rowHandle As Integer, column As Object, value As Object)
            Dim o = GetRow(rowHandle)
            If o Is Nothing Then Return
            Dim f = Campo(column)
            If value Is Nothing Then value = DBNull.Value
            Dim drv = TryCast(o, DataRowView)
            If drv IsNot Nothing Then
                drv.Row(f) = value
            Else
                Dim p = TypeDescriptor.GetProperties(o).Find(f, True)
                If p IsNot Nothing Then p.SetValue(o, If(IsDBNull(value), Nothing, value))
            End If
            Dim g = GridControl
            If g IsNot Nothing AndAlso rowHandle < g.Rows.Count Then g.InvalidateRow(rowHandle)
        End Sub


        Public Sub DeleteRow(rowHandle As Integer)
            Dim o = GetRow(rowHandle)
            Dim drv = TryCast(o, DataRowView)
            If drv IsNot Nothing Then
                drv.Delete()
            Else
                Dim l = ListaOrigen()
                If l IsNot Nothing AndAlso o IsNot Nothing Then l.Remove(o)
            End If
            RefreshData()
        End Sub


        Public Property FocusedRowHandle As Integer
            Get
                Dim g = GridControl
                If g Is Nothing Then Return GridControl.InvalidRowHandle
                If g.CurrentRow IsNot Nothing Then Return g.CurrentRow.Index
                Dim n = RowCount
                If n = 0 Then Return GridControl.InvalidRowHandle
                Return Math.Min(_focoSinRejilla, n - 1)
            End Get
            Set(value As Integer)
                Dim g = GridControl
                If g Is Nothing Then Return
                _focoSinRejilla = Math.Max(0, value)
                If value < 0 OrElse value >= g.Rows.Count Then Return
                Dim col = g.Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(c) c.Visible)
                If col Is Nothing Then Return
                Try
                    g.CurrentCell = g.Rows(value).Cells(col.Index)
                    If Not g.MultiSelect Then g.Rows(value).Selected = True
                Catch ex As InvalidOperationException
                End Try
                RejillaCeldaCambio(g, EventArgs.Empty)
            End Set
        End Property

        Public Property FocusedColumn As GridColumn
            Get
                Dim g = GridControl
                If g Is Nothing OrElse g.CurrentCell Is Nothing Then Return Nothing
                Return TryCast(g.Columns(g.CurrentCell.ColumnIndex).Tag, GridColumn)
            End Get
            Set(value As GridColumn)
                Dim g = GridControl
                If g Is Nothing OrElse g.CurrentRow Is Nothing OrElse value Is Nothing Then Return
                Dim dc = g.Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(x) x.Tag Is value)
                If dc IsNot Nothing Then g.CurrentCell = g.CurrentRow.Cells(dc.Index)
            End Set
        End Property

        ''' <summary>Primera fila desde startRowHandle cuyo texto en la columna es el buscado.</summary>
        Public Function LocateByDisplayText(startRowHandle As Integer, column As GridColumn, text As String) As Integer
            For h = Math.Max(0, startRowHandle) To RowCount - 1
                If String.Equals(GetRowCellDisplayText(h, column), text) Then Return h
            Next
            Return GridControl.InvalidRowHandle
        End Function

        Public Sub MoveNext()
            If FocusedRowHandle < RowCount - 1 Then FocusedRowHandle += 1
        End Sub

        Public Sub MovePrev()
            If FocusedRowHandle > 0 Then FocusedRowHandle -= 1
        End Sub




        ' ---------------------------------------------------------------- selección

        Public Function GetSelectedRows() As Integer()
            Dim g = GridControl
            If g Is Nothing Then Return New Integer() {}
            Dim filas = g.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) r.Index).ToList()
            If filas.Count = 0 Then filas = g.SelectedCells.Cast(Of DataGridViewCell)().Select(Function(c) c.RowIndex).Distinct().ToList()
            If filas.Count = 0 AndAlso FocusedRowHandle >= 0 Then filas.Add(FocusedRowHandle)
            filas.Sort()
            Return filas.ToArray()
        End Function

        Public ReadOnly Property SelectedRowsCount As Integer
            Get
                Return GetSelectedRows().Length
            End Get
        End Property



        Public Sub ClearSelection()
            GridControl?.ClearSelection()
        End Sub


        ' ---------------------------------------------------------------- otras







        ''' <summary>Escribe las columnas visibles y las filas de la vista en un .xlsx (ClosedXML).</summary>
        Public Sub ExportToXlsx(filePath As String)
            Dim cols = _columnas.Where(Function(c) c.Visible).OrderBy(Function(c) If(c.VisibleIndex < 0, Integer.MaxValue, c.VisibleIndex)).ToList()
            Using wb As New ClosedXML.Excel.XLWorkbook()
                Dim ws = wb.Worksheets.Add("Sheet")
                For j = 0 To cols.Count - 1
                    ws.Cell(1, j + 1).Value = cols(j).ToString()
                    ws.Cell(1, j + 1).Style.Font.Bold = True
                Next
                For i = 0 To RowCount - 1
                    For j = 0 To cols.Count - 1
                        Dim celda = ws.Cell(i + 2, j + 1)
                        Dim v = GetRowCellValue(i, cols(j))
                        If v Is Nothing OrElse IsDBNull(v) Then Continue For
                        Select Case Type.GetTypeCode(v.GetType())
                            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                                 TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                                celda.Value = Convert.ToDouble(v)
                            Case TypeCode.DateTime
                                celda.Value = CDate(v)
                            Case TypeCode.Boolean
                                celda.Value = CBool(v)
                            Case Else
                                celda.Value = Convert.ToString(v)
                        End Select
                    Next
                Next
                If cols.Count > 0 Then ws.Columns(1, cols.Count).AdjustToContents()
                wb.SaveAs(filePath)
            End Using
        End Sub

        ''' <summary>Las filas de la vista como DataTable (columnas visibles).</summary>
        Public Function ToTable() As DataTable
            Dim t As New DataTable
            Dim cols = _columnas.Where(Function(c) c.Visible).ToList()
            For Each c In cols
                If Not t.Columns.Contains(c.FieldName) Then t.Columns.Add(c.FieldName, GetType(Object))
            Next
            For i = 0 To RowCount - 1
                Dim r = t.NewRow()
                For Each c In cols
                    Dim v = GetRowCellValue(i, c)
                    r(c.FieldName) = If(v, DBNull.Value)
                Next
                t.Rows.Add(r)
            Next
            Return t
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum NewItemRowPosition
        None = 0
        Top = 1
        Bottom = 2
    End Enum

    Public Enum DrawFocusRectStyle
        None = 0
        CellFocus = 1
        RowFocus = 2
        RowFullFocus = 3
    End Enum

    Public Enum GridMultiSelectMode
        RowSelect = 0
        CellSelect = 1
        CheckBoxRowSelect = 2
    End Enum

    Public Class GridOptionsView
        Public Property ColumnAutoWidth As Boolean = True
        Public Property NewItemRowPosition As NewItemRowPosition
        Public Property ShowAutoFilterRow As Boolean
        Public Property ShowFooter As Boolean
        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowViewCaption As Boolean
    End Class

    Public Class GridOptionsSelection
        Public Property EnableAppearanceFocusedCell As Boolean = True
        Public Property MultiSelect As Boolean
        Public Property MultiSelectMode As GridMultiSelectMode
    End Class

    Public Class GridOptionsMenu
        Public Property EnableGroupPanelMenu As Boolean = True
    End Class



    Public Class GridViewAppearances
        Public ReadOnly Property FooterPanel As New AppearanceObject
        Public ReadOnly Property Row As New AppearanceObject
    End Class

    Public Class RowStyleEventArgs
        Inherits EventArgs

        Public Sub New(rowHandle As Integer)
            Me.RowHandle = rowHandle
        End Sub

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Appearance As New AppearanceObject
    End Class

    Public Delegate Sub RowStyleEventHandler(sender As Object, e As RowStyleEventArgs)

    Public Class GridView
        Inherits Base.ColumnView
        Public Property ActiveFilterEnabled As Boolean = True

        Public ReadOnly Property OptionsView As New GridOptionsView
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection
        Public ReadOnly Property OptionsMenu As New GridOptionsMenu
        Public ReadOnly Property Appearance As New GridViewAppearances
        Public ReadOnly Property GroupSummary As New GridSummaryItemCollection
        Public Property GroupCount As Integer
        Public Property GroupRowHeight As Integer
        Public Property DetailHeight As Integer
        Public Property FocusRectStyle As DrawFocusRectStyle
        Public Property HorzScrollVisibility As Base.ScrollVisibility
        Public Property VertScrollVisibility As Base.ScrollVisibility

        Public Event RowStyle As RowStyleEventHandler

        Protected Overrides Sub Enganchar(g As GridControl)
            MyBase.Enganchar(g)
            AddHandler g.RowPrePaint, AddressOf RejillaPintaFila
        End Sub

        Protected Overrides Sub Desenganchar(g As GridControl)
            MyBase.Desenganchar(g)
            RemoveHandler g.RowPrePaint, AddressOf RejillaPintaFila
        End Sub

        Private Sub RejillaPintaFila(sender As Object, e As DataGridViewRowPrePaintEventArgs)
            Dim args As New RowStyleEventArgs(e.RowIndex)
            RaiseEvent RowStyle(Me, args)
            Dim fila = DirectCast(sender, DataGridView).Rows(e.RowIndex)
            ' Colors are written into the row's own DefaultCellStyle and kept. A row colored on
            ' one paint keeps that color when a later RowStyle handler leaves Appearance empty,
            ' unlike DevExpress, where the appearance applies to that paint only.
            If Not args.Appearance.BackColor.IsEmpty Then fila.DefaultCellStyle.BackColor = args.Appearance.BackColor
            If Not args.Appearance.ForeColor.IsEmpty Then fila.DefaultCellStyle.ForeColor = args.Appearance.ForeColor
            If args.Appearance.Font IsNot Nothing Then fila.DefaultCellStyle.Font = args.Appearance.Font
        End Sub

        Protected Overrides Sub AplicarOpciones(g As GridControl)
            MyBase.AplicarOpciones(g)
            ' Only MultiSelect is taken from OptionsSelection. MultiSelectMode is not applied, and
            ' the grid keeps the full-row selection set in GridControl's constructor, unlike
            ' DevExpress's CellSelect or CheckBoxRowSelect modes.
            g.MultiSelect = OptionsSelection.MultiSelect
            g.AutoSizeColumnsMode = If(OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
        End Sub

        Public Sub BestFitColumns()
            GridControl?.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
        End Sub

        ''' <summary>
        ''' The DataGridView here shows no group rows, so there is nothing to expand, unlike
        ''' DevExpress.
        ''' </summary>
        Public Sub ExpandAllGroups()
        End Sub


        Public Function CalcHitInfo(pt As Point) As GridHitInfo
            Dim r As New GridHitInfo
            Dim g = GridControl
            If g Is Nothing Then Return r
            Dim h = g.HitTest(pt.X, pt.Y)
            If h.Type = DataGridViewHitTestType.Cell Then
                r.RowHandle = h.RowIndex
                r.InRowCell = True
                r.Column = TryCast(g.Columns(h.ColumnIndex).Tag, GridColumn)
            ElseIf h.Type = DataGridViewHitTestType.RowHeader Then
                r.RowHandle = h.RowIndex
            End If
            Return r
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    Public Class GridHitInfo
        Public Property RowHandle As Integer = GridControl.InvalidRowHandle
        Public Property Column As GridColumn
        Public Property InRowCell As Boolean
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.WinExplorer

    ''' <summary>
    ''' Shown as an ordinary row-and-column grid in this stub, unlike DevExpress, which lays out
    ''' records as tiles or icons.
    ''' </summary>
    Public Class WinExplorerView
        Inherits Base.ColumnView
    End Class

End Namespace
