' Holds one detail row with the shared integer Id under "Num_Doc", a Departamento key and a
' Requerido text, each a pass-through property. Requerido is a String, so any text is accepted.
Namespace EntityObjects
Public Class CLS_CatalogoCursosDETInfo
    Private _Id As Int32
    Private _Departamento As String
    Private _Requerido As String

    Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Departamento As String = "cve224"
        Public Const Requerido As String = "txt435"
    End Class

    Property Id As Int32
        Get
            Return _Id
        End Get
        Set(value As Int32)
            _Id = value
        End Set
    End Property

    Property Departamento As String
        Get
            Return _Departamento
        End Get
        Set(value As String)
            _Departamento = value
        End Set
    End Property

    Property Requerido As String
        Get
            Return _Requerido
        End Get
        Set(value As String)
            _Requerido = value
        End Set
    End Property
End Class
End Namespace
