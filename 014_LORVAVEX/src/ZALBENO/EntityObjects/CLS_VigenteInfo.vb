' Holds one record of Id, Clave and Descripcion, with FieldNames naming the storage column for
' each property.
Namespace ZALBENO.EntityObjects
    Public Class CLS_VigenteInfo
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Clave As String = "cve185"
            Public Const Descripcion As String = "txt339"

        End Class
        Public Property Id As Integer
        Public Property Clave As String
        Public Property Descripcion As String
    End Class
End Namespace
