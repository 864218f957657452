' Holds one CLS_ConocimientosTrabDETInfo row with an Id, a Clave, a Descripcion and a Dominio
' text, all stored as given with no checks. FieldNames pairs each property with its column key,
' and each constant carries the same name as the property it stands beside.
Namespace EntityObjects
Public Class CLS_ConocimientosTrabDETInfo

    Private _Id As Integer
    Private _Clave As String
    Private _Descripcion As String
    Private _Dominio As String

    Public Property Id As Integer
        Get
            Return _Id 
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Clave As String
        Get
            Return _Clave 
        End Get
        Set(ByVal value As String)
            _Clave = value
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

    Public Property Dominio As String
        Get
            Return _Dominio 
        End Get
        Set(ByVal value As String)
            _Dominio = value
        End Set
    End Property

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "cve196"
        Public Const Descripcion As String = "txt361"
        ''' <summary>
        ''' Dominio is stored as free text, and the class applies no range or allowed-value check to
        ''' it.
        ''' </summary>
        Public Const Dominio As String = "txt362"

    End Class

End Class
End Namespace
