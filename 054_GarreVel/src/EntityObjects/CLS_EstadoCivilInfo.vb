' Holds a two-property record, Id and EstadoCivil, with FieldNames giving the stored field name
' for each.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EstadoCivilInfo
    Public Property Id As Integer
    Public Property EstadoCivil As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const EstadoCivil As String = "txt150"
    End Class
End Class

End Namespace
