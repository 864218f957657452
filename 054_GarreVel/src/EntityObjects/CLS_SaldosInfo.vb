' Holds one record with an employee key, a concept, Double amounts and period counts, and a
' Detalle list of CLS_SaldosDETInfo rows. Every scalar property has a same-named key in
' FieldNames.
Namespace EntityObjects
    Public Class CLS_SaldosInfo
        Public Property Id As Integer
        Public Property ClaveEmpleado As String
        Public Property ConceptoSaldo As String
        Public Property CantaDescontar As Double
        Public Property PeriodoInicial As String
        Public Property MontoTotal As Double
        Public Property Saldo As Double
        Public Property CantidaddePeriodos As Double
        Public Property HacerDeduccion As String
        Public Property CantPendiente As Double
        ''' <summary>
        ''' Detalle has no FieldNames key and no initializer, so it stays Nothing until a caller
        ''' assigns a list.
        ''' </summary>
        Public Property Detalle As List(Of CLS_SaldosDETInfo)
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveEmpleado As String = "cve314"
            Public Const ConceptoSaldo As String = "cve315"
            ''' <summary>
            ''' Keys starting with num pair with the Double properties here, and cve keys pair with
            ''' the String ones.
            ''' </summary>
            Public Const CantaDescontar As String = "num305"
            Public Const PeriodoInicial As String = "cve316"
            Public Const MontoTotal As String = "num306"
            Public Const Saldo As String = "num307"
            Public Const CantidaddePeriodos As String = "num308"
            Public Const HacerDeduccion As String = "cve317"
            Public Const CantPendiente As String = "num309"

        End Class
    End Class
End Namespace
