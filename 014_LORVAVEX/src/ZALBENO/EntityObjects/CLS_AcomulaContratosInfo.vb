' Holds a record with an Integer Id, a Descripcion text and a Detalle list of
' CLS_AcomulaContratosDETInfo rows, plus a nested FieldNames class that pairs Id and Descripcion
' with string keys under the same member names.
Namespace ZALBENO.EntityObjects

Public Class CLS_AcomulaContratosInfo
    Private _Id As Integer
    Private _Descripcion As String
    ''' <summary>
    ''' Detalle starts as Nothing, so a caller must assign a list before adding rows; the getter
    ''' returns that same list, so rows added through it belong to this object.
    ''' </summary>
    Private _Detalle As List(Of CLS_AcomulaContratosDETInfo)

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal value As String)
            _Descripcion = value
        End Set
    End Property

    Public Property Detalle() As List(Of CLS_AcomulaContratosDETInfo)
        Get
            Return _Detalle
        End Get
        Set(ByVal value As List(Of CLS_AcomulaContratosDETInfo))
            _Detalle = value
        End Set
    End Property

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt390"
    End Class

End Class

End Namespace
