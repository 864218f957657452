' Holds one detail row of the kind collected in CLS_SaldosInfo.Detalle: an Id, a string amount and
' a numeric period, each keyed in FieldNames.
Namespace EntityObjects
    Public Class CLS_SaldosDETInfo
        Public Property Id As Integer
        Public Property MontoDescontado As String
        Public Property PeriodoDescuento As Double

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const MontoDescontado As String = "cve318"
            Public Const PeriodoDescuento As String = "num310"
        End Class

    End Class
End Namespace
