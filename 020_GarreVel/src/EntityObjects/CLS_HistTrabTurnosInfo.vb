' Groups a worker key with that worker's shift records; FieldNames gives external names for the
' header properties only.
Namespace EntityObjects
    Public Class CLS_HistTrabTurnosInfo
        Public Property Id As Integer
        Public Property ClaveTrabajador As String
        ''' <summary>
        ''' Stays Nothing until a caller assigns a list.
        ''' </summary>
        Public Property Detalle As List(Of CLS_HistTrabTurnosDETInfo)

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveTrabajador As String = "cve353"
        End Class
    End Class
End Namespace
