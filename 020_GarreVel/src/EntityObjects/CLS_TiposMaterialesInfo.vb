' Holds Id, Descripcion and Clave for one record, and FieldNames names the column each property
' maps to, with Id under Num_Doc.
Namespace EntityObjects
Public Class CLS_TiposMaterialesInfo

    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt246"
        Public Const Clave As String = "cve161"
    End Class
End Class
End Namespace
