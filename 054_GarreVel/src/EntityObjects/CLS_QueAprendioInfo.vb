' Header record holding observations plus a list of CLS_QueAprendioDETInfo detail lines.
Namespace EntityObjects
Public Class CLS_QueAprendioInfo
    Public Property Id As Integer
    Public Property Observaciones As String
    ''' <summary>
    ''' Starts as Nothing; assign a list before adding lines.
    ''' </summary>
    Public Property Detalle As List(Of CLS_QueAprendioDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Observaciones As String = "txt40"
    End Class

End Class
End Namespace
