' Groups a worker's rows from the shared table gdtTIEMPoEXTRA into one record per SEMANA and
' returns them in a collection. GetTrabajadorTiempoExtraToCalculo selects the worker's rows. The
' first row seen for a week creates a CLS_TIEMPoEXTRA. Each later row for that week adds its HRS,
' FVO and DES amounts into the same record. CLS_TIEMPoEXTRA_COLLECTION wraps an ArrayList behind
' IList, carries the worker key, and lets callers look records up by position or by ClaveConcepto.
' The function reads whatever gdtTIEMPoEXTRA holds at the moment of the call.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Collections
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
#Region "TIEMPO EXTRA"
Public NotInheritable Class CLS_TIEMPoEXTRA
    ''' <summary>
    ''' The collection's string indexer matches on this key. The loader never assigns it, so records
    ''' it builds keep the empty default.
    ''' </summary>
    Private _CLAVE_CONCEPTO As String = ""
    Private _CLAVE_PERIODO As String = ""
    Private _semana As Integer = 0
    Private _fvo_anterior As Double = 0
    Private _fvo_actual As Double = 0
    Private _fvo_total As Double = 0
    Private _des_anterior As Double = 0
    Private _des_actual As Double = 0
    Private _des_total As Double = 0
    Private _hrExtra_anterior As Double = 0
    Private _hrExtra_actual As Double = 0
    Private _hrExtra_total As Double = 0
    ''' <summary>
    ''' The loader never fills the doubles and triples fields; they change only through their
    ''' properties.
    ''' </summary>
    Private _hrExtra_dobles As Double = 0
    Private _hrExtra_triples As Double = 0
    ''' <summary>
    ''' This field has no initializer, but as a Double it still starts at 0, like the others.
    ''' </summary>
    Private _hrExtra_fijas As Double
    Private _semana_trunca As Boolean = False
    Private _clave As String = ""
    Private _total As Double
#Region "PROPIEDADES"
    Public Property ClaveConcepto() As String
        Get
            Return _CLAVE_CONCEPTO
        End Get
        Set(ByVal Value As String)
            _CLAVE_CONCEPTO = Value
        End Set
    End Property
    Public Property ClavePeriodo() As String
        Get
            Return _CLAVE_PERIODO
        End Get
        Set(ByVal Value As String)
            _CLAVE_PERIODO = Value
        End Set
    End Property
    Public Property Semana() As Integer
        Get
            Return _semana
        End Get
        Set(ByVal Value As Integer)
            _semana = Value
        End Set
    End Property

    Public Property HorasExtraTotales() As Double
        Get
            Return _hrExtra_total
        End Get
        Set(ByVal Value As Double)
            _hrExtra_total = Value
        End Set
    End Property
    Public Property HorasExtraAnteriores() As Double
        Get
            Return _hrExtra_anterior
        End Get
        Set(ByVal Value As Double)
            _hrExtra_anterior = Value
        End Set
    End Property
    Public Property HorasExtraActuales() As Double
        Get
            Return _hrExtra_actual
        End Get
        Set(ByVal Value As Double)
            _hrExtra_actual = Value
        End Set
    End Property
    Public Property HorasExtraDobles() As Double
        Get
            Return _hrExtra_dobles
        End Get
        Set(ByVal Value As Double)
            _hrExtra_dobles = Value
        End Set
    End Property
    Public Property HorasExtraTriples() As Double
        Get
            Return _hrExtra_triples
        End Get
        Set(ByVal Value As Double)
            _hrExtra_triples = Value
        End Set
    End Property
    Public Property HorasExtra_fijas() As Double
        Get
            Return _hrExtra_fijas
        End Get
        Set(ByVal Value As Double)
            _hrExtra_fijas = Value
        End Set
    End Property
    Public Property FestivoAnteriores() As Double
        Get
            Return _fvo_anterior
        End Get
        Set(ByVal Value As Double)
            _fvo_anterior = Value
        End Set
    End Property
    Public Property FestivoActual() As Double
        Get
            Return _fvo_actual
        End Get
        Set(ByVal Value As Double)
            _fvo_actual = Value
        End Set
    End Property
    Public Property FestivoTotal() As Double
        Get
            Return _fvo_total
        End Get
        Set(ByVal Value As Double)
            _fvo_total = Value
        End Set
    End Property
    Public Property DescansoAnteriores() As Double
        Get
            Return _des_anterior
        End Get
        Set(ByVal Value As Double)
            _des_anterior = Value
        End Set
    End Property
    Public Property DescansoActuales() As Double
        Get
            Return _des_actual
        End Get
        Set(ByVal Value As Double)
            _des_actual = Value
        End Set
    End Property
    Public Property DescansoTotal() As Double
        Get
            Return _des_total
        End Get
        Set(ByVal Value As Double)
            _des_total = Value
        End Set
    End Property
    Public Property Total() As Double
        Get
            Return _total
        End Get
        Set(ByVal Value As Double)
            _total = Value
        End Set
    End Property
    Public Property IsSemanaTrunca() As Boolean
        Get
            Return _semana_trunca
        End Get
        Set(ByVal Value As Boolean)
            _semana_trunca = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Builds one record per distinct SEMANA, in the order each week first appears among the
    ''' selected rows. On any exception it shows a message box and falls out of the Try without a
    ''' Return, so the caller gets Nothing instead of a collection.
    ''' </summary>
    Public Shared Function GetTrabajadorTiempoExtraToCalculo(ByVal ClaveTrabajador As String) As CLS_TIEMPoEXTRA_COLLECTION
        Dim contador As Integer = 0
        Dim index_row As Integer = 0
        Dim flag_exist_row As Boolean = False
        Try
            Dim TiempoExtraCOL As New CLS_TIEMPoEXTRA_COLLECTION
            Dim TiempoExtraITM As CLS_TIEMPoEXTRA

            TiempoExtraCOL.ClaveTrabajador = ClaveTrabajador
            ' Apostrophes are doubled and spaces trimmed so the key sits correctly inside the
            ' DataTable filter literal. For example, "O'NEIL " becomes CLAVE_TRABAJADOR =
            ' 'O''NEIL'.
            Dim dr_rows() As DataRow = gdtTIEMPoEXTRA.Select("CLAVE_TRABAJADOR = '" & ClaveTrabajador.Trim.Replace("'", "''") & "'")
            If dr_rows.Length > 0 Then
                For Each dr_afectado As DataRow In dr_rows
                    ' The flag and position counter are reset for every row, so each row searches
                    ' the records from the start.
                    flag_exist_row = False
                    contador = 0
                    ' This is a linear scan of the records already built. contador counts
                    ' positions so the matching record can later be fetched by index_row.
                    For Each TiempoExtraITM In TiempoExtraCOL
                        ' A DBNull SEMANA is compared as week 0, so every row without a week
                        ' merges into a single week-0 record. IIf evaluates both branches, which
                        ' is harmless here because only a column read is involved.
                        If TiempoExtraITM.Semana = IIf(IsDBNull(dr_afectado("SEMANA")) = False, dr_afectado("SEMANA"), 0) Then
                            flag_exist_row = True
                            index_row = contador
                            Exit For
                        End If
                        contador += 1
                    Next
                    If flag_exist_row = False Then
                        TiempoExtraITM = New CLS_TIEMPoEXTRA() 'Genera nuevo objeto
                        With TiempoExtraITM

                            ' Only the first row of a week sets SEMANA, PERIODO and the starting
                            ' amounts. Later rows never change ClavePeriodo.
                            .Semana = IIf(IsDBNull(dr_afectado("SEMANA")) = False, dr_afectado("SEMANA"), 0)
                            .HorasExtraTotales = IIf(IsDBNull(dr_afectado("HRSTOTALES")) = False, dr_afectado("HRSTOTALES"), 0)
                            .HorasExtraAnteriores = IIf(IsDBNull(dr_afectado("HRSANTERIORES")) = False, dr_afectado("HRSANTERIORES"), 0)
                            .HorasExtraActuales = IIf(IsDBNull(dr_afectado("HRSACTUALES")) = False, dr_afectado("HRSACTUALES"), 0)
                            .HorasExtra_fijas = IIf(IsDBNull(dr_afectado("EXTRA_FIJOS")) = False, dr_afectado("EXTRA_FIJOS"), 0)
                            .FestivoAnteriores = IIf(IsDBNull(dr_afectado("FVOANTERIORES")) = False, dr_afectado("FVOANTERIORES"), 0)
                            .FestivoActual = IIf(IsDBNull(dr_afectado("FVOACTUALES")) = False, dr_afectado("FVOACTUALES"), 0)
                            .FestivoTotal = IIf(IsDBNull(dr_afectado("FVOTOTALES")) = False, dr_afectado("FVOTOTALES"), 0)
                            .DescansoAnteriores = IIf(IsDBNull(dr_afectado("DESANTERIORES")) = False, dr_afectado("DESANTERIORES"), 0)
                            .DescansoActuales = IIf(IsDBNull(dr_afectado("DESACTUALES")) = False, dr_afectado("DESACTUALES"), 0)
                            .DescansoTotal = IIf(IsDBNull(dr_afectado("DESTOTALES")) = False, dr_afectado("DESTOTALES"), 0)
                            .ClavePeriodo = IIf(IsDBNull(dr_afectado("PERIODO")) = False, dr_afectado("PERIODO"), "")
                            .IsSemanaTrunca = IIf(IsDBNull(dr_afectado("SEMANA_TRUNCA")) = False, dr_afectado("SEMANA_TRUNCA"), False)
                        End With
                        TiempoExtraCOL.Add(TiempoExtraITM)
                    Else
                        ' index_row still holds the position where the scan stopped, which is this
                        ' week's existing record.
                        TiempoExtraITM = TiempoExtraCOL(index_row)
                        With TiempoExtraITM

                            ' Amounts add up row by row. For example, two week-5 rows with
                            ' HRSTOTALES 3 and 2 leave HorasExtraTotales at 5. A DBNull counts as
                            ' 0.
                            .HorasExtraTotales += IIf(IsDBNull(dr_afectado("HRSTOTALES")) = False, dr_afectado("HRSTOTALES"), 0)
                            .HorasExtraAnteriores += IIf(IsDBNull(dr_afectado("HRSANTERIORES")) = False, dr_afectado("HRSANTERIORES"), 0)
                            .HorasExtraActuales += IIf(IsDBNull(dr_afectado("HRSACTUALES")) = False, dr_afectado("HRSACTUALES"), 0)
                            ' EXTRA_FIJOS is overwritten, not summed, so the last row of the week
                            ' decides it. A first row with 4 followed by a DBNull row ends at 0.
                            .HorasExtra_fijas = IIf(IsDBNull(dr_afectado("EXTRA_FIJOS")) = False, dr_afectado("EXTRA_FIJOS"), 0)
                            .FestivoAnteriores += IIf(IsDBNull(dr_afectado("FVOANTERIORES")) = False, dr_afectado("FVOANTERIORES"), 0)
                            .FestivoActual += IIf(IsDBNull(dr_afectado("FVOACTUALES")) = False, dr_afectado("FVOACTUALES"), 0)
                            .FestivoTotal += IIf(IsDBNull(dr_afectado("FVOTOTALES")) = False, dr_afectado("FVOTOTALES"), 0)
                            .DescansoAnteriores += IIf(IsDBNull(dr_afectado("DESANTERIORES")) = False, dr_afectado("DESANTERIORES"), 0)
                            .DescansoActuales += IIf(IsDBNull(dr_afectado("DESACTUALES")) = False, dr_afectado("DESACTUALES"), 0)
                            .DescansoTotal += IIf(IsDBNull(dr_afectado("DESTOTALES")) = False, dr_afectado("DESTOTALES"), 0)

                            ' The OR makes the week truncated as soon as any of its rows has
                            ' SEMANA_TRUNCA true. A later false row cannot clear it.
                            .IsSemanaTrunca = .IsSemanaTrunca Or IIf(IsDBNull(dr_afectado("SEMANA_TRUNCA")) = False, dr_afectado("SEMANA_TRUNCA"), False)
                        End With
                    End If

                Next
            End If

            ' If no rows match, the collection is returned empty but still carries the worker key.
            Return TiempoExtraCOL
        Catch ex As Exception
            ' The method name is joined to the exception text with no separator. Execution then
            ' continues to End Function.
            MessageBox.Show("CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo" & ex.Message)
        End Try
    End Function
End Class
''' <summary>
''' Callers of the integer indexer get Object back, although its getter casts each element to
''' CLS_TIEMPoEXTRA. The string indexer is typed directly.
''' </summary>
Public Class CLS_TIEMPoEXTRA_COLLECTION
    Implements System.Collections.IList
    Private _CLAVE_TRABAJADOR As String
    ''' <summary>
    ''' Every IList member delegates to this list, so items keep their insertion order and
    ''' duplicates are allowed.
    ''' </summary>
    Private _ITEMS As New ArrayList

#Region " Propiedades "
    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Copies elements in list order starting at index. Array.SetValue throws if the target runs
    ''' out of room or has an incompatible element type.
    ''' </summary>
    Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo

        Dim o As Object
        For Each o In _ITEMS
            array.SetValue(o, index)
            index += 1
        Next

    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return _ITEMS.Count
        End Get
    End Property

    ''' <summary>
    ''' No locking is done. Callers that share an instance across threads must synchronize on
    ''' SyncRoot themselves.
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
        Return _ITEMS.GetEnumerator
    End Function

    ''' <summary>
    ''' Returns the zero-based position the item received, which is the previous Count.
    ''' </summary>
    Public Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
        Return _ITEMS.Add(value)
    End Function

    Public Sub Clear() Implements System.Collections.IList.Clear
        _ITEMS.Clear()
    End Sub

    ''' <summary>
    ''' Contains and IndexOf use ArrayList's Equals comparison. CLS_TIEMPoEXTRA does not override
    ''' Equals here, so matching is by reference.
    ''' </summary>
    Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
        Return _ITEMS.Contains(value)
    End Function

    Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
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

    ''' <summary>
    ''' The setter stores any object, but the getter casts. A non-CLS_TIEMPoEXTRA element stored
    ''' here makes a later read throw InvalidCastException.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return CType(_ITEMS(index), CLS_TIEMPoEXTRA)
        End Get
        Set(ByVal Value As Object)
            _ITEMS(index) = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the first item whose ClaveConcepto equals the argument, ignoring case and
    ''' surrounding spaces. If nothing matches, it falls through and returns Nothing.
    ''' </summary>
    Default Public Overloads Property Item(ByVal ClaveConcepto As String) As CLS_TIEMPoEXTRA
        Get
            ' The For Each casts every element, so a foreign object anywhere before a match
            ' throws. A Nothing argument or item key throws NullReferenceException.
            For Each _food As CLS_TIEMPoEXTRA In Me._ITEMS
                If _food.ClaveConcepto.ToUpper().Trim = ClaveConcepto.ToUpper().Trim Then
                    Return _food
                End If
            Next
        End Get
        Set(ByVal Value As CLS_TIEMPoEXTRA)
            ' The setter replaces every matching item, not only the first. With no match it stores
            ' nothing and adds nothing.
            For i As Integer = 0 To Me._ITEMS.Count - 1
                Dim _food As CLS_TIEMPoEXTRA = CType(Me._ITEMS(i), CLS_TIEMPoEXTRA)
                If _food.ClaveConcepto.ToUpper().Trim = ClaveConcepto.ToUpper().Trim Then
                    Me._ITEMS(i) = Value
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Removes only the first occurrence, found by Equals. A value that is not in the list is
    ''' ignored.
    ''' </summary>
    Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
        _ITEMS.Remove(value)
    End Sub

    ''' <summary>
    ''' An index outside 0 to Count-1 throws ArgumentOutOfRangeException from the ArrayList.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
        _ITEMS.RemoveAt(index)
    End Sub

End Class
#End Region

End Namespace
