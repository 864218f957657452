' Builds, for one worker key, a list of balance entries from the shared table gdtSALDOS so
' calculation code can look a balance up by concept code. GetTrabajadorSaldosToCalculo filters the
' table's rows, copies each row's columns into a CLS_SALDOS and adds it to a
' CLS_SALDOS_COLLECTION. The collection wraps an ArrayList behind IList and adds a lookup by
' concept code that ignores case and surrounding spaces. gdtSALDOS must already be filled when the
' loader runs. Option Strict Off lets the loader assign the Object results of IIf straight to
' typed properties.
Option Strict Off
Option Explicit On 
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.SDK.OLEDB.PrimitivosBasicos
Imports LORVAVEX.ESPIRIT.SDK.OLEDB
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Public NotInheritable Class CLS_SALDOS

    Private _CLAVE_CONCEPTO As String = ""

    Public Property ClaveConcepto() As String
        Get
            Return _CLAVE_CONCEPTO
        End Get
        Set(ByVal Value As String)
            _CLAVE_CONCEPTO = Value
        End Set
    End Property

    Private _monto_total As Double = 0

    Public Property MontoTotal() As Double
        Get
            Return _monto_total
        End Get
        Set(ByVal Value As Double)
            _monto_total = Value
        End Set
    End Property

    Private _tipo_interes As String

    Private _descuento As Double = 0

    Public Property Descuento() As Double
        Get
            Return _descuento
        End Get
        Set(ByVal Value As Double)
            _descuento = Value
        End Set
    End Property

    Private _interes As Double = 0

    Public Property Interes() As Double
        Get
            Return _interes
        End Get
        Set(ByVal Value As Double)
            _interes = Value
        End Set
    End Property

    Private _saldo As Double = 0

    Public Property Saldo() As Double
        Get
            Return _saldo
        End Get
        Set(ByVal Value As Double)
            _saldo = Value
        End Set
    End Property

    ''' <summary>
    ''' The loader never sets this flag, so every entry it builds keeps the default True.
    ''' </summary>
    Private _activo As Boolean = True

    Public Property Activo() As Boolean
        Get
            Return _activo
        End Get
        Set(ByVal Value As Boolean)
            _activo = Value
        End Set
    End Property


    Private _ID As Integer = 0

    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returns an empty collection, with ClaveTrabajador still set, when no row matches. If
    ''' anything throws, it shows a message box and the function returns Nothing, so callers get no
    ''' collection at all.
    ''' </summary>
    Public Shared Function GetTrabajadorSaldosToCalculo(ByVal ClaveTrabajador As String) As CLS_SALDOS_COLLECTION
        Try
            Dim oSALDO As CLS_SALDOS
            Dim mCOL_SALDOS As New CLS_SALDOS_COLLECTION()
            mCOL_SALDOS.ClaveTrabajador = ClaveTrabajador
            ' The key is trimmed and each single quote is doubled so it stays a valid string
            ' literal in the filter expression. For example, AB'1 becomes 'AB''1'. The stored
            ' ClaveTrabajador keeps the untrimmed value.
            Dim dr_saldos() As DataRow = gdtSALDOS.Select("CLAVE_TRABAJADOR = '" & ClaveTrabajador.Trim.Replace("'", "''") & "'")
            If dr_saldos.Length > 0 Then
                mCOL_SALDOS.ClaveTrabajador = ClaveTrabajador
                For Each r As DataRow In dr_saldos
                    oSALDO = New CLS_SALDOS
                    With oSALDO
                        ' Each DBNull column becomes "" or 0. For example, a row with a null
                        ' descuento yields Descuento = 0. A non-null value is converted implicitly
                        ' to the property's type, so a value that cannot convert throws and ends
                        ' in the catch block.
                        .ClaveConcepto = IIf(Not IsDBNull(r("CLAVE_CONCEPTO")), r("CLAVE_CONCEPTO"), "")
                        ' The importe column feeds MontoTotal; the other columns map to properties
                        ' of the same name.
                        .MontoTotal = IIf(Not IsDBNull(r("importe")), r("importe"), 0)
                        .Descuento = IIf(Not IsDBNull(r("descuento")), r("descuento"), 0)
                        .Saldo = IIf(Not IsDBNull(r("saldo")), r("saldo"), 0)
                        .Interes = IIf(Not IsDBNull(r("interes")), r("interes"), 0)
                        .Id = IIf(Not IsDBNull(r("id")), r("id"), 0)
                    End With
                    mCOL_SALDOS.Add(oSALDO)
                Next
            End If
            Return mCOL_SALDOS
        Catch ex As Exception
            MessageBox.Show("CLS_SALDOS.GetTrabajadorSaldosToCalculo" & ex.Message)
        End Try
    End Function

End Class

Public Class CLS_SALDOS_COLLECTION
    Implements IList

#Region "Propiedades y metodos generados"


    Private _CLAVE_TRABAJADOR As String

    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property


    Private _ITEMS As New ArrayList

    ''' <summary>
    ''' Copies items in list order, starting at index. The target array must have room for Count
    ''' elements from that position, or SetValue throws.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Dim objeto As Object
        For Each objeto In _ITEMS
            array.SetValue(objeto, index)
            index = index + 1
        Next
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _ITEMS.Count
        End Get
    End Property

    ''' <summary>
    ''' The collection does no locking, and SyncRoot is the collection itself.
    ''' </summary>
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return Me
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return _ITEMS.GetEnumerator()
    End Function

    ''' <summary>
    ''' Any object is accepted here, but Item and the concept lookups cast every element to
    ''' CLS_SALDOS. Adding another type therefore makes those lookups throw.
    ''' </summary>
    Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
        Return _ITEMS.Add(value)
    End Function

    Public Sub Clear() Implements System.Collections.IList.Clear
        _ITEMS.Clear()
    End Sub

    Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
        Return _ITEMS.Contains(value)
    End Function

    Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
        Return _ITEMS.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
        _ITEMS.Insert(index, value)
    End Sub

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
            Return CType(_ITEMS(index), CLS_SALDOS)
        End Get
        Set(ByVal Value As Object)
            _ITEMS(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Both sides are upper-cased and trimmed, so " 54 " matches "54". With duplicate codes, the
    ''' first entry in list order wins. If nothing matches, the getter falls through and returns
    ''' Nothing. A null ClaveConcepto on either side throws.
    ''' </summary>
    Default Public Property saldos(ByVal ClaveConcepto As String) As CLS_SALDOS
        Get
            Dim mSALDO As CLS_SALDOS
            For Each mSALDO In _ITEMS
                If mSALDO.ClaveConcepto.ToUpper.Trim = ClaveConcepto.ToUpper.Trim Then
                    Return mSALDO
                End If
            Next
        End Get
        Set(ByVal Value As CLS_SALDOS)
            ' The setter replaces only the first matching entry. It adds nothing when no entry
            ' matches, so it cannot be used to insert new concepts.
            Dim mSALDO As CLS_SALDOS
            For i As Integer = 0 To _ITEMS.Count - 1
                mSALDO = CType(_ITEMS(i), CLS_SALDOS)
                If mSALDO.ClaveConcepto.ToUpper.Trim = ClaveConcepto.ToUpper.Trim Then
                    _ITEMS(i) = Value
                    Exit For
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' La misma búsqueda por clave de concepto: las fórmulas la llaman como Item("54"), que sin esta
    ''' sobrecarga convertiría la clave en índice.
    ''' </summary>
    Public ReadOnly Property Item(ByVal ClaveConcepto As String) As CLS_SALDOS
        Get
            ' Delegates to the default property, so both lookups apply the same matching rules.
            Return saldos(ClaveConcepto)
        End Get
    End Property

    ''' <summary>
    ''' Remove uses ArrayList equality. CLS_SALDOS does not override Equals, so only the same
    ''' instance is removed, and only its first occurrence.
    ''' </summary>
    Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
        _ITEMS.Remove(value)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
        _ITEMS.RemoveAt(index)
    End Sub

#End Region

End Class
End Namespace
