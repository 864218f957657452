' Holds one detail line kept in a CLS_QueAprendioInfo Detalle list; its Id has no FieldNames key.
Namespace EntityObjects
Public Class CLS_QueAprendioDETInfo

    Public Class FieldNames
        Public Const Descripcion As String = "txt41"
        Public Const Clave As String = "cve51"
    End Class

    Public Property Id As Int32
    Public Property Descripcion As String
    Public Property Clave As String
End Class
End Namespace
