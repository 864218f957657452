' Holds Id, Descripcion and Clave for one record, and FieldNames gives each property's column,
' with Id under num_doc.
Namespace EntityObjects
Public Class CLS_TipoTrabajadorInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt5"
        Public Const Clave As String = "cve8"
    End Class
End Class
End Namespace
