' Groups worker language lines in Detalle under one document with a description; FieldNames covers
' only Id and Descripcion, not the list.
Namespace EntityObjects
    Public Class CLS_IdiomasTrabajadorInfo
        Public Property Id As Integer
        Public Property Descripcion As String
        Public Property Detalle As List(Of CLS_IdiomasTrabajadorDETInfo)

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Descripcion As String = "cve193"
        End Class
    End Class
End Namespace
