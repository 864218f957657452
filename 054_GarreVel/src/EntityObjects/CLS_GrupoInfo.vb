' Holds only field name constants and no properties; Id maps to the literal "Id" here, not to
' "Num_Doc" as in the other classes.
Namespace EntityObjects
Public Class CLS_GrupoInfo
    Public Class FieldNames
        Public Const Id As String = "Id"
        Public Const Clave As String = "Clave"
        Public Const Nombre As String = "Nombre"
        Public Const Usuario As String = "Usuario"
        Public Const Fecha As String = "Fecha"
    End Class
End Class
End Namespace
