' Detail line for CLS_RecursosNecesarios2Info, holding a name, a note and two Double values.
Namespace EntityObjects
Public Class CLS_RecursosNecesarios2DETInfo
    Public Property Nombre As String
    Public Property Nota As String
    Public Property num229 As Double
    Public Property Costo As Double

    Public Class FieldNames
        Public Const Nombre As String = "txt43"
        Public Const Nota As String = "txt441"
        ''' <summary>
        ''' The header's Total uses this same num229 key.
        ''' </summary>
        Public Const num229 As String = "num229"
        Public Const Costo As String = "num232"
    End Class
End Class
End Namespace
