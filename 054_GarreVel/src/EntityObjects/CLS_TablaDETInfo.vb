' One CLS_TablaInfo detail row: lower and upper limit, fixed amount and percentage, all Double.
Namespace EntityObjects
Public Class CLS_TablaDETInfo

    ''' <summary>
    ''' Each constant gives the stored field name for the property of the same name.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const LimInferior As String = "num88"
        Public Const LimSuperior As String = "num89"
        Public Const CuotaFija As String = "num90"
        Public Const Porc_Exced As String = "num91"
    End Class

    Public Property Id As Integer
    Public Property LimInferior As Double
    Public Property LimSuperior As Double
    Public Property CuotaFija As Double
    Public Property Porc_Exced As Double

End Class
End Namespace
