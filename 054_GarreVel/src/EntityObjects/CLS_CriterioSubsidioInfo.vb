' Holds one entry as an Id and a Criterio text, with FieldNames giving each property's column key.
' Nothing is checked or derived.
Namespace EntityObjects
Public Class CLS_CriterioSubsidioInfo

    Private _Id As Integer
    Private _Criterio As String

    Public Property Id As Integer
        Get
            Return _Id 
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Criterio As String
        Get
            Return _Criterio 
        End Get
        Set(ByVal value As String)
            ' Any string, including Nothing, is accepted as given.
            _Criterio = value
        End Set
    End Property

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const Criterio As String = "txt75"

    End Class

End Class
End Namespace
