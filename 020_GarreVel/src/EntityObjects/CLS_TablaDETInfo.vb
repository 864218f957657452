Namespace EntityObjects
''' <summary>
''' One bracket row held in CLS_TablaInfo.Detalle. Bounds and amounts are Double, so equality tests
''' on them are subject to binary rounding.
''' </summary>
Public Class CLS_TablaDETInfo
    ''' <summary>
    '''Num_Doc
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' num88
    ''' </summary>
    Public Property LimInferior As Double
    ''' <summary>
    ''' num89
    ''' </summary>
    Public Property LimSuperior As Double
    ''' <summary>
    ''' num90
    ''' </summary>
    Public Property CuotaFija As Double
    ''' <summary>
    ''' num91
    ''' </summary>
    Public Property Porc_Exced As Double
    ''' <summary>
    ''' Stored column names num88 to num91; each bracket table keeps its own numbered columns for
    ''' the same four amounts.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const LimInferior As String = "num88"
        Public Const LimSuperior As String = "num89"
        Public Const CuotaFija As String = "num90"
        Public Const Porc_Exced As String = "num91"
    End Class
End Class
End Namespace
