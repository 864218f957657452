' Groups CLS_NotasTrabajadorDETInfo rows in Detalle under a ClaveTrabajador key. Detalle is
' Nothing until a list is assigned.
Namespace EntityObjects
Public Class CLS_NotasTrabajadorInfo
    Public Property Id As Integer
    Public Property ClaveTrabajador As String
    Public Property Detalle As List(Of CLS_NotasTrabajadorDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTrabajador As String = "cve180"
    End Class
End Class
End Namespace
