' One detail line for CLS_QueAprendioInfo.Detalle; Id has no FieldNames key, unlike Descripcion
' and Clave.
Namespace EntityObjects
Public Class CLS_QueAprendioDETInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String

    Public Class FieldNames
        Public Const Descripcion As String = "txt41"
        Public Const Clave As String = "cve51"
    End Class
End Class
End Namespace
