' Holds a numbered conditional text: an Integer Id and a Condicional string, each a plain get/set
' property. FieldNames maps them to the columns "Num_Doc" and "Condicional".
Namespace EntityObjects
Public Class CLS_CondicionalesAcum_M_Zalbeno_INFO
    Private _Id As Integer
    ''' <summary>
    ''' Condicional starts as Nothing until set.
    ''' </summary>
    Private _Condicional As String
    Public Overloads Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property
    Public Overloads Property Condicional() As String
        Get
            Return _Condicional
        End Get
        Set(value As String)
            _Condicional = value
        End Set
    End Property
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Condicional As String = "Condicional"
    End Class

End Class
End Namespace
