' Holds one detail row of a range table: lower and upper limit, a fixed amount and a percentage,
' all Double, plus an Id stored under Num_Doc.
Namespace EntityObjects
Public Class CLS_TablaArt114DETInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const LimInferior As String = "num137"
        Public Const LimSuperior As String = "num138"
        Public Const CuotaFija As String = "num139"
        Public Const PorcExedente As String = "num140"
    End Class

    Public Property Id As Integer
    Public Property LimInferior As Double
    Public Property LimSuperior As Double
    Public Property CuotaFija As Double
    Public Property PorcExedente As Double

End Class
End Namespace
