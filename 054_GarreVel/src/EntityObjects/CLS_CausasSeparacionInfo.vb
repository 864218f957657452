' Holds a record with an Id, a separation key and a description. FieldNames gives the column for
' each of them, mapping Id to Num_Doc.
Namespace EntityObjects

    Public Class CLS_CausasSeparacionInfo
        Public Property Id As Integer
        Public Property ClavedeSeparacion As String
        Public Property Descripcion As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClavedeSeparacion As String = "cve332"
            Public Const Descripcion As String = "txt547"
        End Class

    End Class

End Namespace
