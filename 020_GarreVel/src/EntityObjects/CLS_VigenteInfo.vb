' Holds an Id, key and description, and FieldNames maps each of them to a coded source field name.
Namespace EntityObjects
Public Class CLS_VigenteInfo

    Public Property Id As Integer

    Public Property Clave As String

    Public Property Descripcion As String

    Public Class FieldNames

        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "cve185"
        Public Const Descripcion As String = "txt339"

    End Class
End Class
End Namespace
