' Holds a Descripcion and Clave pair with an Id; FieldNames maps each of the three properties to
' its stored field name under the same identifier.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EscolaridadInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt26"
        Public Const Clave As String = "cve37"
    End Class
End Class

End Namespace
