' Header record with an identifier, one description and a list of detail rows, plus field name
' constants for the scalar properties.
Namespace EntityObjects
Public Class CLS_FamiliaresTrabInfo
    Public Property Id As Integer
    Public Property Descripcion0 As String



    Public Property Detalle As List(Of CLS_FamiliaresTrabDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion0 As String = "cve199"

    End Class
End Class
End Namespace
