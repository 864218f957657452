' One detail row for CLS_TablasArt113Y115Info: lower and upper limit, fixed amount and percentage,
' each Double, with Id stored under Num_Doc.
Namespace EntityObjects
Public Class CLS_TablasArt113Y115DETInfo

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const LimInferior As String = "num133"
        Public Const LimSuperior As String = "num134"
        Public Const CuotaFija As String = "num135"
        Public Const PorcExcedente As String = "num136"
    End Class

    Public Property Id As Integer
    Public Property LimInferior As Double
    Public Property LimSuperior As Double
    Public Property CuotaFija As Double
    Public Property PorcExcedente As Double

End Class
End Namespace
