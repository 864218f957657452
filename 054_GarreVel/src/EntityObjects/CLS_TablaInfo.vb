' Header for a keyed range table: ClaveTabla identifies it and Detalle holds its CLS_TablaDETInfo
' rows.
Namespace EntityObjects
Public Class CLS_TablaInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTabla As String = "cve136"
    End Class

    Public Property Id As Integer
    Public Property ClaveTabla As String
    Public Property Detalle As List(Of CLS_TablaDETInfo)


End Class
End Namespace
