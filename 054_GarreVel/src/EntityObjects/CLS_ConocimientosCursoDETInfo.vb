' Holds one CLS_ConocimientosCursoDETInfo row as three plain values: Id, Conocimiento and
' Descripcion. FieldNames pairs each property with the key text of its data column, and no member
' validates or transforms anything.
Namespace EntityObjects
Public Class CLS_ConocimientosCursoDETInfo

    Private _Id As Integer
    Private _Conocimiento As String
    Private _Descripcion As String

    Public Property Id As Integer
        Get
            Return _Id 
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Conocimiento As String
        Get
            Return _Conocimiento 
        End Get
        Set(ByVal value As String)
            _Conocimiento = value
        End Set
    End Property

    Public Property Descripcion As String
        Get
            Return _Descripcion 
        End Get
        Set(ByVal value As String)
            _Descripcion = value
        End Set
    End Property

    Public Class FieldNames

        ''' <summary>
        ''' This is the same key text as the Id constant in CLS_ConocimientosCursoInfo.FieldNames.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const Conocimiento As String = "cve226"
        Public Const Descripcion As String = "txt438"

    End Class

End Class
End Namespace
