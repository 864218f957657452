' Holds one record with an Id, a description, two keys and a TIPO value. FieldNames maps each
' property to its column, and maps TIPO to a column of the same name.
Namespace EntityObjects

    Public Class CLS_ConceptosExcentosInfo
        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property ClaveExcentos As String
        Public Property Clave As String
        Public Property TIPO As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt88"
            Public Const ClaveExcentos As String = "txt89"
            Public Const Clave As String = "cve106"
            Public Const TIPO As String = "TIPO"
        End Class

    End Class
End Namespace
