' Holds one detail row of Clave and Decripcion with an Id; FieldNames spells the constant
' Decripcion like the property, so both names are used as they stand.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EscolaridadTrabDETInfo
    Public Property Id As Integer
    Public Property Clave As String
    Public Property Decripcion As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "cve198"
        Public Const Decripcion As String = "txt363"
    End Class
End Class

End Namespace
