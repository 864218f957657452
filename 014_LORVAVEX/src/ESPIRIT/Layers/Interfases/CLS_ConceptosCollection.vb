' Keeps concepts in an ArrayList, exposes them through IList, and adds a lookup by concept key.
' Add accepts any object, but the key lookup and the IList indexer getter cast stored items to
' CLS_ConceptoInfo, so storing anything else makes them throw InvalidCastException. Count,
' IsFixedSize, IsReadOnly, IsSynchronized, SyncRoot and the integer indexer are private and can be
' reached only through an IList or ICollection reference.
Namespace ESPIRIT.Layers.Interfases
    ''' <summary>
    ''' Colección de conceptos.
    ''' </summary>
    Public Class CLS_ConceptosCollection
        Implements IList

        Private _ITEMS As New ArrayList

        ''' <summary>
        ''' Inicializa una nueva instancia de la colección de conceptos.
        ''' </summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' There is no bounds check: SetValue throws when the array has fewer than index plus Count
        ''' slots, and items land in list order starting at index.
        ''' </summary>
        Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            Dim item As Object
            For Each item In _ITEMS
                array.SetValue(item, index)
                index += 1
            Next
        End Sub

        Private ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return _ITEMS.Count
            End Get
        End Property

        Private ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                ' The list is not synchronized; SyncRoot returns the collection itself for callers
                ' to lock on.
                Return False
            End Get
        End Property

        Private ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return _ITEMS.GetEnumerator
        End Function

        Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
            ' Returns the new item's zero-based index; duplicates are allowed.
            Return _ITEMS.Add(value)
        End Function

        Sub Clear() Implements System.Collections.IList.Clear
            _ITEMS.Clear()
        End Sub

        Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
            Return _ITEMS.Contains(value)
        End Function

        Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
            Return _ITEMS.IndexOf(value)
        End Function

        Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
            _ITEMS.Insert(index, value)
        End Sub

        Private ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
            Get
                Return _ITEMS.IsFixedSize
            End Get
        End Property

        Private ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
            Get
                Return _ITEMS.IsReadOnly
            End Get
        End Property

        Private Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
            Get
                ' A stored item that is not a concept makes this getter throw, while the setter
                ' stores any object without a check.
                Return CType(_ITEMS(index), CLS_ConceptoInfo)
            End Get
            Set(ByVal Value As Object)
                _ITEMS(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Keys match after both sides are trimmed and uppercased, so " abc " finds ABC. A Nothing
        ''' key, or a stored concept whose Clave is Nothing, throws NullReferenceException.
        ''' </summary>
        Public Property Item(ByVal Clave As String) As CLS_ConceptoInfo
            Get
                Dim Concepto As CLS_ConceptoInfo
                For Each Concepto In _ITEMS
                    If Clave.ToUpper.Trim = Concepto.Clave.ToUpper.Trim Then
                        ' The getter returns the first match; when nothing matches, the loop ends
                        ' and the property returns Nothing.
                        Return Concepto
                    End If
                Next
            End Get
            Set(ByVal Value As CLS_ConceptoInfo)
                Dim Concepto As CLS_ConceptoInfo
                ' The setter replaces every matching item, not only the first, and adds nothing
                ' when no key matches.
                For Index As Integer = 0 To _ITEMS.Count - 1
                    Concepto = CType(_ITEMS(Index), CLS_ConceptoInfo)
                    If Clave.ToUpper.Trim = Concepto.Clave.ToUpper.Trim Then
                        _ITEMS(Index) = Value
                    End If
                Next
            End Set
        End Property

        Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
            ' Removes only the first item equal to value; CLS_ConceptoInfo does not override
            ' Equals, so the comparison is by reference.
            _ITEMS.Remove(value)
        End Sub

        Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
            _ITEMS.RemoveAt(index)
        End Sub
    End Class
End Namespace
