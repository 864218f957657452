' Holds one detail line of a balance: an integer Id, a String amount and a Double period.
' Instances are collected in the Detalle list of CLS_SaldosInfo, and FieldNames gives the key for
' each property.
Namespace ZALBENO.EntityObjects
    Public Class CLS_SaldosDETInfo

        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        ''' <summary>
        ''' MontoDescontado is typed String while PeriodoDescuento is Double, matching their cve and
        ''' num keys below. Any arithmetic on the amount therefore needs a parse first.
        ''' </summary>
        Private _MontoDescontado As String
        Public Property MontoDescontado() As String
            Get
                Return _MontoDescontado
            End Get
            Set(ByVal value As String)
                _MontoDescontado = value
            End Set
        End Property

        Private _PeriodoDescuento As Double
        Public Property PeriodoDescuento() As Double
            Get
                Return _PeriodoDescuento
            End Get
            Set(ByVal value As Double)
                _PeriodoDescuento = value
            End Set
        End Property

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const MontoDescontado As String = "cve318"
            Public Const PeriodoDescuento As String = "num310"
        End Class

    End Class

End Namespace
