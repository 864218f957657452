' Declares no properties, only nested FieldNames constants naming four fields by string.
Namespace EntityObjects
Public Class CLS_DbPercDeducSAT_INFO
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "Clave"
        Public Const Descripcion As String = "Descripcion"
        Public Const Tipo As String = "Tipo"

    End Class
End Class
End Namespace
