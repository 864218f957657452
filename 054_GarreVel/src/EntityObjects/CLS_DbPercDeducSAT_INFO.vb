' Defines only string keys for Num_Doc, Clave, Descripcion and Tipo. No fields or properties hold
' values.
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
