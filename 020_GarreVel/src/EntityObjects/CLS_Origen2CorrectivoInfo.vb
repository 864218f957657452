' Plain record of Id, Descripcion and Clave. The nested FieldNames constants give one string for
' each property, matched by member name.
Namespace EntityObjects
Public Class CLS_Origen2CorrectivoInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt22"
        Public Const Clave As String = "cve35"
    End Class
End Class
End Namespace
