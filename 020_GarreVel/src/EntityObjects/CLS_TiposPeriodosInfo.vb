Namespace EntityObjects
''' <summary>
''' Period type record. FieldNames holds the column name for each property.
''' </summary>
Public Class CLS_TiposPeriodosInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt269"
        Public Const Clave As String = "cve173"
    End Class
End Class
End Namespace
