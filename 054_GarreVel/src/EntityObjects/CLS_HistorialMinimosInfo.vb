' Dated record of three zone amounts and a Tope, all Doubles, with FieldNames pairing each
' property to a field string.
Namespace EntityObjects
Public Class CLS_HistorialMinimosInfo
    Public Property Id As Integer
    ''' <summary>
    ''' Fecha is a non-nullable Date, so an unset value reads as the Date default rather than
    ''' Nothing.
    ''' </summary>
    Public Property Fecha As Date
    Public Property ZonaA As Double
    Public Property ZonaB As Double
    Public Property ZonaC As Double
    Public Property Tope As Double

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha17"
        Public Const ZonaA As String = "num17"
        Public Const ZonaB As String = "num18"
        Public Const ZonaC As String = "num19"
        Public Const Tope As String = "num20"
    End Class
End Class
End Namespace
