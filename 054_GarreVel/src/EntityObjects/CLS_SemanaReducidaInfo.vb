' Holds an integer Id and a string Descripcion, paired by identifier with the keys Num_Doc and
' txt121 in FieldNames.
Namespace EntityObjects
    Public Class CLS_SemanaReducidaInfo
        Public Property Id As Integer
        Public Property Descripcion As String

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt121"
        End Class

    End Class
End Namespace
