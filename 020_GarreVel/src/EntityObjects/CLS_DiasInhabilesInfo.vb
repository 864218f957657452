' Holds an entry with a description, an event type and a list of dated CLS_DiasInhabilesDETInfo
' rows. FieldNames gives no string for that list.
Namespace EntityObjects
Public Class CLS_DiasInhabilesInfo
    Public Property Id As Integer
    Public Property Descripcion As String
    Public Property TipoEvento As String
    Public Property Detalle As List(Of CLS_DiasInhabilesDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt31"
        ''' <summary>
        ''' Same string as CLS_DiasInhabilesDETInfo.FieldNames.Clave, so the two fields share one
        ''' name.
        ''' </summary>
        Public Const TipoEvento As String = "cve42"
    End Class
End Class
End Namespace
