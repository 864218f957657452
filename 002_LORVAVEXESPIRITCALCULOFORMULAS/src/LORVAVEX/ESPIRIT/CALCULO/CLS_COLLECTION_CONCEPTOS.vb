Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Collections
Imports LORVAVEX.ESPIRIT.SDK.OLEDB.PrimitivosBasicos
Namespace Global.LORVAVEX.ESPIRIT.CALCULO

    ''' <summary>
    ''' Pay concepts captured for one employee, kept in an untyped list. Lookups by concept key
    ''' ignore case and surrounding spaces.
    ''' </summary>
    Public Class CLS_COLLECTION_CONCEPTOS
        Implements ICollection
        Implements IList

        Private nid_trabajador As Integer

        Public Property Trabajador() As Integer
            Get
                Return nid_trabajador
            End Get
            Set(ByVal value As Integer)
                nid_trabajador = value
            End Set
        End Property

        Private _clave_trabajador As String

        Public Property ClaveTrabajador() As String
            Get
                Return _clave_trabajador
            End Get
            Set(ByVal Value As String)
                _clave_trabajador = Value
            End Set
        End Property

        Public Function Update(ByVal CveEmpresa As String, ByVal TipoNomina As String) As Integer
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In _ITEMS
                ' A concept captured with a zero total is still saved. A zero total that was never
                ' captured is skipped.
                If mCONCEPTO.Total <> 0 Or mCONCEPTO.Capturado Then
                    Call mCONCEPTO.UpdateIncidencia(_clave_trabajador, CveEmpresa.Trim)
                End If
            Next
            ' These two calls run once, after every concept has been saved, rather than once per
            ' concept.
            Call mCONCEPTO.NetosEnCeros(_clave_trabajador.Trim, g_PERIODO_ACTUAL.Trim, CveEmpresa.Trim, TipoNomina.Trim)
            Call mCONCEPTO.ActualizaEstadoCalculado(_clave_trabajador.Trim, g_PERIODO_ACTUAL.Trim, "N", CveEmpresa.Trim)
        End Function

        Private _ITEMS As New ArrayList

        ''' <summary>
        ''' Writes elements in list order starting at index. The array needs room for Count elements
        ''' from that position, and SetValue throws if an element's type does not fit the array.
        ''' </summary>
        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            Dim objeto As Object
            For Each objeto In _ITEMS
                array.SetValue(objeto, index)
                index = index + 1
            Next
        End Sub

        Public Sub Clear() Implements System.Collections.IList.Clear
            _ITEMS.Clear()
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
            _ITEMS.Insert(index, value)
        End Sub

        Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
            _ITEMS.Remove(value)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
            _ITEMS.RemoveAt(index)
        End Sub

#Region "Propiedades y metodos generados"
        Public Function IndexOf(ByVal mCONCEPTO As CLS_CONCEPTO) As Integer
            Return _ITEMS.IndexOf(mCONCEPTO)
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return _ITEMS.GetEnumerator()
        End Function

        ''' <summary>
        ''' Uses the same key matching as the default property and returns the position of the first
        ''' match, or -1 when nothing matches.
        ''' </summary>
        Public Function IndexOf(ByVal NombreConcepto As String) As Integer
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim I As Integer = 0
            For Each mCONCEPTO In _ITEMS
                If mCONCEPTO.Clave.ToUpper.Trim = NombreConcepto.ToUpper.Trim Then
                    Return I
                End If
                I += 1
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

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                Return _ITEMS.Count
            End Get
        End Property

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns the collection itself. Nothing in this class locks on it.
        ''' </summary>
        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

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

        Public Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
            Get
                ' Only the getter casts, so an element of another type can be stored through the
                ' setter or Add and then throws here when read.
                Return CType(_ITEMS(index), CLS_CONCEPTO)
            End Get
            Set(ByVal Value As Object)
                _ITEMS(index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the first concept whose key matches, ignoring case and surrounding spaces.
        ''' Returns Nothing when no key matches.
        ''' </summary>
        Default Public Property Concepto(ByVal clave As String) As CLS_CONCEPTO
            Get
                Dim mCONCEPTO As CLS_CONCEPTO
                For Each mCONCEPTO In _ITEMS
                    If clave.ToUpper.Trim = mCONCEPTO.Clave.ToUpper.Trim Then
                        Return mCONCEPTO
                    End If
                Next
            End Get
            Set(ByVal Value As CLS_CONCEPTO)
                Dim mCONCEPTO As CLS_CONCEPTO
                For Each mCONCEPTO In _ITEMS
                    If clave.ToUpper.Trim = mCONCEPTO.Clave.ToUpper.Trim Then
                        mCONCEPTO = Value
                    End If
                Next
            End Set
        End Property
#End Region


    End Class
End Namespace
