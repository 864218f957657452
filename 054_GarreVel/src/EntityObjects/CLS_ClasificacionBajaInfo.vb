' Holds a record with an Id, a description and three keys. FieldNames gives the column name for
' each property under the same identifier.
Namespace EntityObjects

    Public Class CLS_ClasificacionBajaInfo
        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property ClaveClasificacion As String
        Public Property ClaveBaja As String
        Public Property ClaveEmpresa As String
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "txt169"
            Public Const ClaveClasificacion As String = "cve133"
            Public Const ClaveBaja As String = "cve351"
            ''' <summary>
            ''' ClaveEmpresa's column is cve_empresa, not a prefix-and-number name like the others.
            ''' </summary>
            Public Const ClaveEmpresa As String = "cve_empresa"
        End Class
    End Class

End Namespace
