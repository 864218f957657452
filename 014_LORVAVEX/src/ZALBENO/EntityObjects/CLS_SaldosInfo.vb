' Describes one employee balance header, with identifying keys as String, amounts and counts as
' Double, and a Detalle list of the CLS_SaldosDETInfo lines that belong to it. Each scalar
' property is a plain wrapper over a private field, and FieldNames supplies its external key.
' Detalle has no key because it is filled separately as a list, and this Imports line brings in
' System.Collections.Generic for that List type. No member computes one value from another, so
' keeping Saldo, MontoTotal and CantPendiente consistent is left to the caller.
Imports System.Collections.Generic

Namespace ZALBENO.EntityObjects
    Public Class CLS_SaldosInfo

        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        Private _ClaveEmpleado As String
        Public Property ClaveEmpleado() As String
            Get
                Return _ClaveEmpleado
            End Get
            Set(ByVal value As String)
                _ClaveEmpleado = value
            End Set
        End Property

        Private _ConceptoSaldo As String
        Public Property ConceptoSaldo() As String
            Get
                Return _ConceptoSaldo
            End Get
            Set(ByVal value As String)
                _ConceptoSaldo = value
            End Set
        End Property


        ''' <summary>
        ''' CantaDescontar, MontoTotal, Saldo, CantidaddePeriodos and CantPendiente are Double and
        ''' start at 0. An unloaded record therefore reads as zero amounts rather than as missing
        ''' ones.
        ''' </summary>
        Private _CantaDescontar As Double
        Public Property CantaDescontar() As Double
            Get
                Return _CantaDescontar
            End Get
            Set(ByVal value As Double)
                _CantaDescontar = value
            End Set
        End Property

        ''' <summary>
        ''' PeriodoInicial is kept as String rather than as a number or date, so ordering or
        ''' comparing periods requires the caller to interpret the text.
        ''' </summary>
        Private _PeriodoInicial As String
        Public Property PeriodoInicial() As String
            Get
                Return _PeriodoInicial
            End Get
            Set(ByVal value As String)
                _PeriodoInicial = value
            End Set
        End Property

        Private _MontoTotal As Double
        Public Property MontoTotal() As Double
            Get
                Return _MontoTotal
            End Get
            Set(ByVal value As Double)
                _MontoTotal = value
            End Set
        End Property

        Private _Saldo As Double
        Public Property Saldo() As Double
            Get
                Return _Saldo
            End Get
            Set(ByVal value As Double)
                _Saldo = value
            End Set
        End Property

        Private _CantidaddePeriodos As Double
        Public Property CantidaddePeriodos() As Double
            Get
                Return _CantidaddePeriodos
            End Get
            Set(ByVal value As Double)
                _CantidaddePeriodos = value
            End Set
        End Property

        Private _HacerDeduccion As String
        Public Property HacerDeduccion() As String
            Get
                Return _HacerDeduccion
            End Get
            Set(ByVal value As String)
                _HacerDeduccion = value
            End Set
        End Property

        Private _CantPendiente As Double
        Public Property CantPendiente() As Double
            Get
                Return _CantPendiente
            End Get
            Set(ByVal value As Double)
                _CantPendiente = value
            End Set
        End Property

        ''' <summary>
        ''' Detalle is Nothing on a new instance, so a caller must assign a List before adding
        ''' lines. The setter stores the given list reference, so later changes to that list show
        ''' through this property.
        ''' </summary>
        Private _Detalle As List(Of CLS_SaldosDETInfo)
        Public Property Detalle() As List(Of CLS_SaldosDETInfo)
            Get
                Return _Detalle
            End Get
            Set(ByVal value As List(Of CLS_SaldosDETInfo))
                _Detalle = value
            End Set
        End Property

        ''' <summary>
        ''' Every num key here pairs with a Double property, and every cve key pairs with a String
        ''' one.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const ClaveEmpleado As String = "cve314"
            Public Const ConceptoSaldo As String = "cve315"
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
