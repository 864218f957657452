Namespace ESPIRIT
''' <summary>
''' Ordered list of pay items for one employee, backed by an ArrayList. Items are found by their
''' Clave, compared case-insensitively after trimming, so " abc" and "ABC" are the same key. Every
''' key lookup casts elements to CLS_CONCEPTO and throws InvalidCastException on anything else, even
''' though Add, Insert and the integer setter accept any object.
''' </summary>
Public Class CLS_COLLECTION_CONCEPTOS
    Implements ICollection, IList
    Private nid_trabajador As Integer
    Private _clave_trabajador As String
    Private _ITEMS As ArrayList = New ArrayList
#Region "ICollection"
    ''' <summary>
    '''     Gets the number of elements contained in the collection.
    ''' </summary>
    ''' <value>The number of elements contained in the collection.</value>
    Public ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Return _ITEMS.Count
        End Get
    End Property
    ''' <summary>
    '''     Gets a value indicating whether access to the ICollection is synchronized (thread safe).
    ''' </summary>
    ''' <value>
    '''     true if access to the ICollection is synchronized (thread safe); otherwise,
    '''     false.
    ''' </value>
    ''' <remarks>
    '''     For collections with simple access, the value of the IsSynchronized property is
    '''     always false.  For collections with snapshot access, the property returns true for
    '''     thread safety because the code that synchronizes access is built in to the object
    '''     returned by the GetEnumerator method.
    ''' </remarks>
    Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    '''     Gets an object that can be used to synchronize access to the ICollection.
    ''' </summary>
    ''' <value>An object used to synchronize access to the IList.</value>
    ''' <remarks>
    '''     For collections with simple access, the SyncRoot property always returns the
    '''     current instance.  For collections with snapshot access, SyncRoot returns an
    '''     object that can be used to synchronize access to the ICollection.  In both cases,
    '''     to guarantee thread safety use this property to lock (Visual Basic: SyncLock)
    '''     the collection before accessing it.
    ''' </remarks>
    Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            ' The list itself takes no lock. SyncLock on this instance only guards against other
            ' code that locks it too.
            Return Me
        End Get
    End Property
#End Region
#Region "IList"
    Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Return _ITEMS.IsFixedSize
        End Get
    End Property
    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
        Get
            Return _ITEMS.IsReadOnly
        End Get
    End Property
    ''' <summary>
    '''     Gets the ILIST element at the specified index.
    ''' </summary>
    ''' <value>
    '''     The element at the specified index.
    ''' </value>
    ''' <param name="index">The zero-based index of the element to get.</param>
    Default Public Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            ' Throws ArgumentOutOfRangeException for an index outside 0 to Count - 1.
            Return CType(_ITEMS.Item(index), CLS_CONCEPTO)
        End Get
        Set(ByVal Value As Object)
            _ITEMS.Item(index) = Value
        End Set
    End Property
    Default Public Property Item(ByVal clave As String) As CLS_CONCEPTO
        Get
            ' Returns the first item whose key matches. With no match the getter falls through and
            ' returns Nothing, so callers must check the result before use.
            For Each mCONCEPTO As CLS_CONCEPTO In _ITEMS
                If clave.ToUpper.Trim = mCONCEPTO.Clave.ToUpper.Trim Then
                    Return mCONCEPTO
                End If
            Next
        End Get
        Set(ByVal Value As CLS_CONCEPTO)
            ' Replaces every item with a matching key, not only the first. With no match nothing
            ' is added and the call has no effect.
            For ind As Integer = 0 To _ITEMS.Count - 1
                If clave.ToUpper.Trim = CType(_ITEMS(ind), CLS_CONCEPTO).Clave.ToUpper.Trim Then
                    _ITEMS(ind) = Value
                End If
            Next
        End Set
    End Property
    ''' <summary>
    '''     Copies the entire IList to a compatible one-dimensional Array,
    '''     starting at the specified index of the target array.
    ''' </summary>
    ''' <param name="array">
    '''     The one-dimensional Array that is the destination of the elements copied
    '''     from IList. The Array must have zero-based indexing.
    ''' </param>
    ''' <param name="index">The zero-based index in array at which copying begins.</param>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        ' Writes items one by one starting at index. Array.SetValue throws when the target runs
        ' out of room, and the items already copied stay in place.
        Dim mCONCEPTO As Object
        For Each mCONCEPTO In _ITEMS
            array.SetValue(mCONCEPTO, index)
            index += 1
        Next
    End Sub
    ''' <summary>
    '''     Removes all elements from the ILIST.
    ''' </summary>
    Public Sub Clear() Implements System.Collections.IList.Clear
        _ITEMS.Clear()
    End Sub
    ''' <summary>
    '''     Inserts an element into the ILIST at the specified index.
    ''' </summary>
    ''' <param name="index">The zero-based index at which value should be inserted.</param>
    ''' <param name="value">The object to insert.</param>
    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
        _ITEMS.Insert(index, value)
    End Sub
    ''' <summary>
    '''     Removes the first occurrence of a specific object from the ILIST.
    ''' </summary>
    ''' <param name="value">The object to remove from the ILIST.</param>
    Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
        _ITEMS.Remove(value)
    End Sub
    ''' <summary>
    '''     Removes the element at the specified index of the ILIST.
    ''' </summary>
    ''' <param name="index">The zero-based index of the element to remove.</param>
    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
        _ITEMS.RemoveAt(index)
    End Sub
    ''' <summary>
    ''' Matches through the item's Equals, not by Clave. Use the String overload to search by key.
    ''' </summary>
    Public Function IndexOf(ByVal mCONCEPTO As CLS_CONCEPTO) As Integer
        Return _ITEMS.IndexOf(mCONCEPTO)
    End Function
    ''' <summary>
    '''     Returns an enumerator that iterates through a collection.
    ''' </summary>
    ''' <returns>An IEnumerator that can be used to iterate through the collection.</returns>
    Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _ITEMS.GetEnumerator()
    End Function
    ''' <summary>
    ''' Position of the first item with a matching key, using the same trimmed, case-insensitive
    ''' comparison as the string indexer. Returns -1 when none matches.
    ''' </summary>
    Public Function IndexOf(ByVal ClaveConcepto As String) As Integer
        Dim ind As Integer = 0
        Dim mCONCEPTO As CLS_CONCEPTO
        For Each mCONCEPTO In _ITEMS
            If mCONCEPTO.Clave.ToUpper.Trim = ClaveConcepto.ToUpper.Trim Then
                Return ind
            End If
            ind += 1
        Next
        Return -1
    End Function
    Public Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
        Return _ITEMS.Add(value)
    End Function
    Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
        Return _ITEMS.Contains(value)
    End Function
    Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
        Return _ITEMS.IndexOf(value)
    End Function
#End Region
    Public Property Trabajador() As Integer
        Get
            Return nid_trabajador
        End Get
        Set(ByVal Value As Integer)
            nid_trabajador = Value
        End Set
    End Property
    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal Value As String)
            _clave_trabajador = Value
        End Set
    End Property
    ''' <summary>
    ''' Saves only items whose Total is non-zero, and passes ClaveTrabajador rather than the numeric
    ''' Trabajador, so set ClaveTrabajador before calling. Nothing is written for items at zero.
    ''' </summary>
    Public Function Update() As Integer
        For Each mCONCEPTO As CLS_CONCEPTO In _ITEMS
            If mCONCEPTO.Total <> 0 Then
                mCONCEPTO.UpdateIncidencia(_clave_trabajador)
            End If
        Next
    End Function
End Class
End Namespace
