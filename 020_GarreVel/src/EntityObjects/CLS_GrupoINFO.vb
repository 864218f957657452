' Declares only field name constants and no properties. Unlike the other entities, Id maps to the
' plain name Id rather than Num_Doc.
Namespace EntityObjects
    Public Class CLS_GrupoInfo
        Public Sub New()
        End Sub
        Public Class FieldNames
            Public Const Id As String = "Id"
            Public Const Clave As String = "Clave"
            Public Const Nombre As String = "Nombre"
            Public Const Usuario As String = "Usuario"
            Public Const Fecha As String = "Fecha"
        End Class


    End Class
End Namespace
