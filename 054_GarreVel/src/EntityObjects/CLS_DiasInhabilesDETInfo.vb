' Holds one detail row with Id, a Fecha date and a Clave key; FieldNames gives each property's
' stored field name under the same identifier.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_DiasInhabilesDETInfo
    Public Property Id As Integer
    Public Property Fecha As Date
    Public Property Clave As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha32"
        Public Const Clave As String = "cve42"
    End Class
End Class

End Namespace
