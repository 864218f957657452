' Holds one record with an Integer Id and a String Descripcion, and the nested FieldNames
' constants give the column name behind each property.
Namespace EntityObjects
Public Class CLS_SemanaReducidaInfo
    ''' <summary>
    ''' Num_Doc
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' txt121
    ''' </summary>
    Public Property Descripcion As String
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt121"
    End Class
End Class
End Namespace
