' Holds one entry as an Id, a Clave and a Descripcion, and FieldNames pairs each property with its
' column key text. The class only stores values.
Namespace EntityObjects
Public Class CLS_CuotaSindicalInfo

    Private _Id As Integer
    Private _Clave As String
    Private _Descripcion As String

    Public Property Id As Integer
        Get
            Return _Id 
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' Clave and Descripcion are independent strings, and nothing here ties a description to its
    ''' key.
    ''' </summary>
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

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "cve192"
        Public Const Descripcion As String = "txt356"

    End Class

End Class
End Namespace
