' Stands in for DevExpress WinForms: DevExpress.XtraGrid (GridControl, GridView, GridColumn, summaries, hit info).
' GridControl is a DataGridView that shows its DataSource through the columns of its MainView; row handles are the
' DataGridView's row indexes; cell values are read and written on the bound rows; ExportToXlsx writes a real .xlsx.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid

    Public Class GridSummaryItem
        Public Sub New()
        End Sub

        Public Sub New(summaryType As SummaryItemType, fieldName As String, displayFormat As String)
            Me.SummaryType = summaryType
            Me.FieldName = fieldName
            Me.DisplayFormat = displayFormat
        End Sub

        Public Property SummaryType As SummaryItemType = SummaryItemType.None
        Public Property FieldName As String = ""
        Public Property DisplayFormat As String = ""
        Public Property Tag As Object
    End Class

    Public Class GridColumnSummaryItem
        Inherits GridSummaryItem

        Public Sub New()
        End Sub

        Public Sub New(summaryType As SummaryItemType, fieldName As String, displayFormat As String)
            MyBase.New(summaryType, fieldName, displayFormat)
        End Sub
    End Class

    Public Class GridGroupSummaryItem
        Inherits GridSummaryItem

        Public Sub New()
        End Sub

        Public Sub New(summaryType As SummaryItemType, fieldName As String, showInColumn As GridColumn, displayFormat As String)
            ' showInColumn is ignored in this stub, unlike DevExpress, where it sets
            ' ShowInGroupColumnFooter.
            MyBase.New(summaryType, fieldName, displayFormat)
        End Sub

    End Class

    Public Class GridSummaryItemCollection
        Inherits List(Of GridSummaryItem)
    End Class

    Public Class GridLevelNode
        Public Property RelationName As String = ""
        Public Property LevelTemplate As BaseView
        Public ReadOnly Property Nodes As New GridLevelNodeCollection
    End Class

    Public Class GridLevelNodeCollection
        Inherits List(Of GridLevelNode)
    End Class

    Public Class GridLevelTree
        Public ReadOnly Property Nodes As New GridLevelNodeCollection
    End Class

    Public Class ControlNavigator
        Public Property Margin As Padding
    End Class

    Public Class GridControl
        Inherits DataGridView

        Friend Const InvalidRowHandle As Integer = Integer.MinValue

        Private _mainView As BaseView

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            RowHeadersWidth = 24
            BackgroundColor = SystemColors.Window
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            MultiSelect = False
            MainView = New GridView
        End Sub

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                If _mainView Is value Then Return
                _mainView?.Desconectar()
                _mainView = value
                If value IsNot Nothing Then
                    value.Conectar(Me)
                    value.Sincronizar()
                End If
            End Set
        End Property

        Public ReadOnly Property FocusedView As BaseView
            Get
                ' Always the main view in this stub, unlike DevExpress, where a focused detail
                ' view is returned in master-detail grids.
                Return _mainView
            End Get
        End Property


        Public ReadOnly Property ViewCollection As New List(Of BaseView)
        Public ReadOnly Property LevelTree As New GridLevelTree
        Public ReadOnly Property RepositoryItems As New RepositoryItemCollection
        Public ReadOnly Property EmbeddedNavigator As New ControlNavigator
        Public Property MenuManager As Object

        Public Shadows Property DataSource As Object
            Get
                Return MyBase.DataSource
            End Get
            Set(value As Object)
                AutoGenerateColumns = False
                MyBase.DataSource = value
                _mainView?.Sincronizar()
            End Set
        End Property

        Public Sub RefreshDataSource()
            Dim cm = TryCast(If(DataSource Is Nothing OrElse BindingContext Is Nothing, Nothing, BindingContext(DataSource, DataMember)), CurrencyManager)
            cm?.Refresh()
            _mainView?.Sincronizar()
            Invalidate()
        End Sub




        Public Sub ExportToXlsx(filePath As String)
            Dim v = TryCast(_mainView, ColumnView)
            If v IsNot Nothing Then v.ExportToXlsx(filePath)
        End Sub

        Public Event ProcessGridKey As KeyEventHandler

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            RaiseEvent ProcessGridKey(Me, e)
            If Not e.Handled Then MyBase.OnKeyDown(e)
        End Sub

        Protected Overrides Sub OnDataError(displayErrorDialogIfNoHandler As Boolean, e As DataGridViewDataErrorEventArgs)
            ' DevExpress no muestra cuadros de error de formato de celdas
            MyBase.OnDataError(False, e)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
        Public Property AllowSort As DefaultBoolean = DefaultBoolean.Default
        Public Property [ReadOnly] As Boolean
    End Class

    Public Class GridColumnSummaryItemCollection
        Inherits List(Of GridSummaryItem)

        Public Overloads Sub AddRange(items As GridSummaryItem())
            MyBase.AddRange(items)
        End Sub

        Public Overloads Function Add(summaryType As SummaryItemType, fieldName As String, displayFormat As String) As GridColumnSummaryItem
            Dim s As New GridColumnSummaryItem(summaryType, fieldName, displayFormat)
            MyBase.Add(s)
            Return s
        End Function
    End Class

    Public Class GridColumn
        Inherits Component

        Friend Vista As ColumnView

        Private _caption As String = ""
        Private _visible As Boolean
        Private _visibleIndex As Integer = -1
        Private _width As Integer = 75

        Public Property Name As String = ""
        Public Property FieldName As String = ""

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                Vista?.ColumnaCambio()
            End Set
        End Property

        ''' <summary>Como en DevExpress: ocultar deja VisibleIndex en -1; mostrar sin índice la pone al final.</summary>
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If Not value Then
                    _visibleIndex = -1
                ElseIf _visibleIndex < 0 AndAlso Vista IsNot Nothing Then
                    _visibleIndex = Vista.Columns.Where(Function(c) c IsNot Me AndAlso c.Visible).Select(Function(c) c.VisibleIndex + 1).DefaultIfEmpty(0).Max()
                End If
                Vista?.ColumnaCambio()
            End Set
        End Property

        Public Property VisibleIndex As Integer
            Get
                Return _visibleIndex
            End Get
            Set(value As Integer)
                _visibleIndex = value
                _visible = (value >= 0)
                Vista?.ColumnaCambio()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value
                Vista?.ColumnaCambio()
            End Set
        End Property
        Public Property MinWidth As Integer
        Public Property ImageIndex As Integer = -1
        ''' <summary>
        ''' Setting this neither sorts nor rebuilds the grid here, because the view sorts only by
        ''' its SortInfo. In DevExpress, a column's SortOrder sorts the view.
        ''' </summary>
        Public Property SortOrder As ColumnSortOrder = ColumnSortOrder.None
        Public Property ColumnEdit As RepositoryItem
        Public Property Tag As Object
        Public Property ToolTip As String = ""
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public ReadOnly Property GroupFormat As New FormatInfo
        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Public ReadOnly Property Summary As New GridColumnSummaryItemCollection

        ''' <summary>El primer resumen de la columna (se crea vacío si no hay).</summary>
        Public ReadOnly Property SummaryItem As GridSummaryItem
            Get
                If Summary.Count = 0 Then Summary.Add(New GridColumnSummaryItem(SummaryItemType.None, FieldName, ""))
                Return Summary(0)
            End Get
        End Property

        Public ReadOnly Property View As ColumnView
            Get
                Return Vista
            End Get
        End Property

        Public ReadOnly Property AbsoluteIndex As Integer
            Get
                If Vista Is Nothing Then Return -1
                Return Vista.Columns.IndexOf(Me)
            End Get
        End Property


        Public Overrides Function ToString() As String
            Return If(String.IsNullOrEmpty(Caption), FieldName, Caption)
        End Function
    End Class

    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)

        Private ReadOnly _vista As ColumnView

        Friend Sub New(vista As ColumnView)
            _vista = vista
        End Sub

        Public Sub AddRange(columnas As GridColumn())
            For Each c In columnas
                Add(c)
            Next
        End Sub


        Public Function AddVisible(fieldName As String) As GridColumn
            Return AddVisible(fieldName, fieldName)
        End Function

        Public Function AddVisible(fieldName As String, caption As String) As GridColumn
            Dim c As New GridColumn With {.FieldName = fieldName, .Caption = caption, .Name = "col" & fieldName, .Visible = True, .VisibleIndex = Count}
            Add(c)
            Return c
        End Function

        Public Function ColumnByFieldName(fieldName As String) As GridColumn
            Return Me.FirstOrDefault(Function(c) String.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase))
        End Function


        Default Public Overloads ReadOnly Property Item(fieldName As String) As GridColumn
            Get
                Return ColumnByFieldName(fieldName)
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            item.Vista = _vista
            MyBase.InsertItem(index, item)
            _vista?.ColumnaCambio()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _vista?.ColumnaCambio()
        End Sub
    End Class

    Public Class GridColumnSortInfo
        Public Sub New()
        End Sub

        Public Sub New(column As GridColumn, sortOrder As ColumnSortOrder)
            Me.Column = column
            Me.SortOrder = sortOrder
        End Sub

        Public Property Column As GridColumn
        Public Property SortOrder As ColumnSortOrder
    End Class

    Public Class GridColumnSortInfoCollection
        Inherits List(Of GridColumnSortInfo)
    End Class

End Namespace
