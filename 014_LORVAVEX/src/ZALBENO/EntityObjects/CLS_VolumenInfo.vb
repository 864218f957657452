' Holds one Id, Clave and Descripcion record; FieldNames names each property's column.
Namespace ZALBENO.EntityObjects
    Public Class CLS_VolumenInfo

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            ''' <summary>
            ''' The column is cve183 here, not the cve185 of CLS_VigenteInfo.
            ''' </summary>
            Public Const Clave As String = "cve183"
            Public Const Descripcion As String = "txt87"
        End Class

        Public Property Id As Integer
        Public Property Clave As String
        Public Property Descripcion As String
    End Class
End Namespace
