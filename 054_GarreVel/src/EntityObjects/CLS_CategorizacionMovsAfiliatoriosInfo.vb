' Carries one record with an Id and four text properties. FieldNames lists the column name for
' each property, pairing each constant with the property of the same name.
Namespace EntityObjects

    Public Class CLS_CategorizacionMovsAfiliatoriosInfo
        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Clasificacion As String
        Public Property Clave As String
        Public Property Informacion As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt232"
            Public Const Clasificacion As String = "txt233"
            Public Const Clave As String = "cve155"
            Public Const Informacion As String = "txt235"
        End Class

    End Class
End Namespace
