' Holds a header record whose Double amounts map to num-prefixed fields and whose text values map
' to cve-prefixed fields through FieldNames. Its detail lines are kept in Detalle.
Namespace EntityObjects
Public Class CLS_SaldosInfo

  Public Property Id() As Integer
  Public Property ClaveEmpleado() As String
  Public Property ConceptoSaldo() As String
  Public Property CantaDescontar() As Double
  Public Property PeriodoInicial() As String
  Public Property MontoTotal() As Double
  Public Property Saldo() As Double
  Public Property CantidaddePeriodos() As Double
  Public Property HacerDeduccion() As String
  Public Property CantPendiente() As Double
  ''' <summary>
  ''' Detalle has no FieldNames constant. As an auto-property it starts as Nothing, so a list must
  ''' be assigned before any lines are added.
  ''' </summary>
  Public Property Detalle() As List(Of CLS_SaldosDETInfo)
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
