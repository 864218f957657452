' Holds a header record whose Detalle list carries CLS_EscolaridadTrabDETInfo rows.
Imports MinetraCore.EntityObjects
Imports MinetraCore.Validations
Namespace EntityObjects
Public Class CLS_EscolaridadTrabInfo
    Public Property Id As Integer
    ''' <summary>
    ''' Its FieldNames entry shares the identifier Descripcion0.
    ''' </summary>
    Public Property Descripcion0 As String
    Public Property Detalle As List(Of CLS_EscolaridadTrabDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion0 As String = "cve197"
    End Class
End Class

End Namespace
