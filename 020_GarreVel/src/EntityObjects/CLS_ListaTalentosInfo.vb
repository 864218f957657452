' Holds a list header: an Id and one description, both named in FieldNames, plus
' CLS_ListaTalentosDETInfo rows in Detalle.
Namespace EntityObjects
    Public Class CLS_ListaTalentosInfo
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion0 As String = "txt507"
        End Class
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal Value As Integer)
                _Id = Value
            End Set
        End Property
        Private _Descripcion0 As String
        Public Property Descripcion0() As String
            Get
                Return _Descripcion0
            End Get
            Set(ByVal Value As String)
                _Descripcion0 = Value
            End Set
        End Property
        ''' <summary>
        ''' Detalle is Nothing until a caller assigns a list, and the setter keeps that exact list
        ''' instance rather than a copy.
        ''' </summary>
        Private _Detalle As List(Of CLS_ListaTalentosDETInfo)
        Public Property Detalle() As List(Of CLS_ListaTalentosDETInfo)
            Get
                Return _Detalle
            End Get
            Set(ByVal Value As List(Of CLS_ListaTalentosDETInfo))
                _Detalle = Value
            End Set
        End Property
    End Class
End Namespace
