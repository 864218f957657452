' Stands in for DevExpress WinForms: DevExpress.XtraEditors.Controls (editor buttons, list items, style enumerations
' and event arguments) as the suite's forms use them.
Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Glyph = 0
        Close = 1
        Right = 2
        Left = 3
        Up = 4
        Down = 5
        Ellipsis = 6
        Combo = 7
        Delete = 8
        OK = 9
        Plus = 10
        Minus = 11
        Redo = 12
        Undo = 13
        Search = 14
        Clear = 15
    End Enum

    Public Enum BorderStyles
        [Default] = 0
        NoBorder = 1
        Simple = 2
        Flat = 3
        HotFlat = 4
        UltraFlat = 5
        Style3D = 6
        Office2003 = 7
    End Enum

    Public Enum CheckStyles
        Standard = 0
        Radio = 1
        UserDefined = 2
    End Enum

    Public Enum TextEditStyles
        Standard = 0
        DisableTextEditor = 1
        HideTextEditor = 2
    End Enum

    Public Class EditorButton
        Public Sub New()
            Me.New(ButtonPredefines.Ellipsis)
        End Sub

        ''' <summary>
        ''' The kind argument is dropped and the button keeps no Kind in this stub, unlike
        ''' DevExpress, where this constructor sets the button's Kind.
        ''' </summary>
        Public Sub New(kind As ButtonPredefines)
        End Sub
        Public Property Caption As String = ""
        Public Property Tag As Object
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property Index As Integer
    End Class

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)

        Public Sub AddRange(botones As EditorButton())
            For Each b In botones
                Add(b)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As EditorButton)
            MyBase.InsertItem(index, item)
            For i = 0 To Count - 1
                Me(i).Index = i
            Next
        End Sub
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Public Sub New(button As EditorButton)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
    End Class

    Public Delegate Sub ButtonPressedEventHandler(sender As Object, e As ButtonPressedEventArgs)

    Public Class RadioGroupItem
        Public Sub New()
        End Sub

        Public Sub New(value As Object, description As String)
            Me.Value = value
            Me.Description = description
        End Sub

        Public Property Value As Object
        Public Property Description As String = ""
        Public Property Enabled As Boolean = True

        Public Overrides Function ToString() As String
            Return Description
        End Function
    End Class

    Public Class RadioGroupItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of RadioGroupItem)

        Friend Event Cambio As EventHandler

        Public Sub AddRange(elementos As RadioGroupItem())
            For Each r In elementos
                MyBase.InsertItem(Count, r)
            Next
            RaiseEvent Cambio(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As RadioGroupItem)
            MyBase.InsertItem(index, item)
            RaiseEvent Cambio(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Cambio(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Cambio(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As RadioGroupItem)
            MyBase.SetItem(index, item)
            RaiseEvent Cambio(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class CheckedListBoxItem
        Public Sub New()
        End Sub

        Public Sub New(value As Object)
            Me.Value = value
        End Sub

        Public Sub New(value As Object, description As String)
            Me.Value = value
            Me.Description = description
        End Sub

        Public Sub New(value As Object, description As String, checkState As CheckState)
            Me.Value = value
            Me.Description = description
            Me.CheckState = checkState
        End Sub

        Public Sub New(value As Object, isChecked As Boolean)
            Me.Value = value
            Me.CheckState = If(isChecked, CheckState.Checked, CheckState.Unchecked)
        End Sub

        Public Property Value As Object
        Public Property Description As String
        Public Property CheckState As CheckState = CheckState.Unchecked
        Public Property Enabled As Boolean = True

        Public Overrides Function ToString() As String
            If Not String.IsNullOrEmpty(Description) Then Return Description
            Return Convert.ToString(Value)
        End Function
    End Class

    ''' <summary>Elementos de CheckedListBoxControl / CheckedComboBoxEdit. Con dueño, reflejan la lista de Windows Forms.</summary>
    Public Class CheckedListBoxItemCollection
        Implements IEnumerable

        Private ReadOnly _propios As New List(Of CheckedListBoxItem)
        Friend Dueno As CheckedListBox

        Public Function Add(value As Object) As Integer
            Dim item = TryCast(value, CheckedListBoxItem)
            If item Is Nothing Then item = New CheckedListBoxItem(value)
            Return Agregar(item)
        End Function

        Public Function Add(value As Object, description As String) As Integer
            Return Agregar(New CheckedListBoxItem(value, description))
        End Function

        Public Function Add(value As Object, isChecked As Boolean) As Integer
            Return Agregar(New CheckedListBoxItem(value, isChecked))
        End Function

        Public Function Add(value As Object, description As String, checkState As CheckState, enabled As Boolean) As Integer
            Dim item = New CheckedListBoxItem(value, description, checkState)
            item.Enabled = enabled
            Return Agregar(item)
        End Function

        Public Sub AddRange(items As CheckedListBoxItem())
            For Each i In items
                Agregar(i)
            Next
        End Sub

        Private Function Agregar(item As CheckedListBoxItem) As Integer
            If Dueno IsNot Nothing Then Return Dueno.Items.Add(item, item.CheckState)
            _propios.Add(item)
            Return _propios.Count - 1
        End Function

        Public Sub Clear()
            If Dueno IsNot Nothing Then Dueno.Items.Clear() Else _propios.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                If Dueno IsNot Nothing Then Return Dueno.Items.Count
                Return _propios.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Object
            Get
                If Dueno IsNot Nothing Then
                    Dim o = Dueno.Items(index)
                    Dim c = TryCast(o, CheckedListBoxItem)
                    ' When the collection has an owner, an item's CheckState is copied from the
                    ' Windows Forms list only when the item is read through this indexer or by
                    ' enumeration. An item object held elsewhere can therefore show a stale state,
                    ' unlike DevExpress, where the item itself holds its state.
                    If c IsNot Nothing Then c.CheckState = Dueno.GetItemCheckState(index)
                    Return o
                End If
                Return _propios(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim lista As New List(Of Object)
            For i = 0 To Count - 1
                lista.Add(Item(i))
            Next
            Return lista.GetEnumerator()
        End Function
    End Class

End Namespace
