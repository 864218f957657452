' Holds a single Clase value with its Id, which FieldNames maps to cve182 and Num_Doc.
Namespace EntityObjects

    Public Class CLS_ClaseInfo
        Public Property Id As Integer
        Public Property Clase As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Clase As String = "cve182"
        End Class
    End Class

End Namespace
