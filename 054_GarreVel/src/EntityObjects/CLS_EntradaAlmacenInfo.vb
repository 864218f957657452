' Holds a header with a FechaEntrada date and a Proveedor key, and carries its detail lines in
' Detalle as CLS_EntradaAlmacenDETInfo objects; FieldNames omits Detalle.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EntradaAlmacenInfo
    Public Property Id As Integer
    Public Property FechaEntrada As Date
    Public Property Proveedor As String
    Public Property Detalle As List(Of CLS_EntradaAlmacenDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const FechaEntrada As String = "fha179"
        Public Const Proveedor As String = "cve137"
    End Class
End Class

End Namespace
