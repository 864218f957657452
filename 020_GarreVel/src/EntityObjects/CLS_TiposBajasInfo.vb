' Holds Id, Descripcion, Clave and Cve_empresa for one record, and FieldNames pairs each property
' with its column name, keeping Cve_empresa under a column of the same name.
Namespace EntityObjects
Public Class CLS_TiposBajasInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Property Cve_empresa As String
    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt16"
        Public Const Clave As String = "cve23"
        Public Const Cve_empresa As String = "cve_empresa"
    End Class
End Class
End Namespace
