Namespace EntityObjects
''' <summary>
''' Plain record of Id, Descripcion and Clave. FieldNames holds the matching string constant for
''' each of the three properties.
''' </summary>
Public Class CLS_NivelSueldoInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt239"
        Public Const Clave As String = "cve157"
    End Class
End Class
End Namespace
