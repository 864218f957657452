' Holds one catalog entry with an integer Id, a Clave and a Descripcion, each a pass-through
' property over a private field. FieldNames pairs them with string keys, with Id again under
' "Num_Doc". Nothing is validated, and unset strings read back as Nothing.
Namespace EntityObjects
Public Class CLS_CalculoInfo
    Private _Id As Int32
    Private _Clave As String
    Private _Descripcion As String

    Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "cve105"
        Public Const Descripcion As String = "txt340"
    End Class

    Property Id As Int32
        Get
            Return _Id
        End Get
        Set(value As Int32)
            _Id = value
        End Set
    End Property

    Property Clave As String
        Get
            Return _Clave
        End Get
        Set(value As String)
            _Clave = value
        End Set
    End Property

    Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            _Descripcion = value
        End Set
    End Property
End Class
End Namespace
