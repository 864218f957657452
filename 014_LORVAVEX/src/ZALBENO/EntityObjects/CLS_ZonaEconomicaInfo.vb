' Holds one record of Id, Descripcion and Clave, with FieldNames naming the storage column behind
' each property.
Namespace Zalbeno.EntityObjects
    Public Class CLS_ZonaEconomicaInfo
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt328"
            Public Const Clave As String = "cve181"

        End Class
        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Clave As String
    End Class
End Namespace
