' Header whose Detalle list holds CLS_HijosDETInfo rows; Detalle has no FieldNames entry, so only
' Id and Nombre map to fields.
Namespace EntityObjects
Public Class CLS_HijosInfo
    Public Property Id As Integer
    Public Property Nombre As String


    Public Property Detalle As List(Of CLS_HijosDETInfo)


    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Nombre As String = "txt465"

    End Class
End Class
End Namespace
