' Holds one record as an integer Id and the text properties Descripcion, Clave and Origen, with a
' nested FieldNames class of string constants named after each property.
Namespace EntityObjects
Public Class CLS_MedidasCorrectivasInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property Clave As String
    Public Property Origen As String

    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt21"
        Public Const Clave As String = "cve30"
        Public Const Origen As String = "cve31"
    End Class
End Class
End Namespace
