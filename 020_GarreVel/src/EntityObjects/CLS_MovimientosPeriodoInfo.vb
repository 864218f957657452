' Header of CLS_MovimientosPeriodoInfo with a single Oculto string. Its rows sit in Detalle, which
' stays Nothing until assigned.
Namespace EntityObjects
Public Class CLS_MovimientosPeriodoInfo
    Public Property Id As Integer
    Public Property Oculto As String
    Public Property Detalle As List(Of CLS_MovimientosPeriodoDETInfo)

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Oculto As String = "txt256"
    End Class
End Class
End Namespace
