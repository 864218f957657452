' Holds Id, Clave and Descripcion for one record, and FieldNames gives the column behind each
' property, with Id under Num_Doc.
Namespace EntityObjects
Public Class CLS_TiposLesionInfo
    Public Property Id As Integer
    Public Property Clave As String
    Public Property Descripcion As String
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "cve36"
        Public Const Descripcion As String = "txt25"
    End Class
End Class
End Namespace
