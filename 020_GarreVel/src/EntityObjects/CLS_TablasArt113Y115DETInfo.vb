Namespace EntityObjects
''' <summary>
''' Holds one detail row with an Integer Id and four Doubles, LimInferior, LimSuperior, CuotaFija
''' and PorcExcedente, and FieldNames maps each of them to a column.
''' </summary>
Public Class CLS_TablasArt113Y115DETInfo
    ''' <summary>
    '''Num_Doc
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    '''num133
    ''' </summary>
    Public Property LimInferior As Double
    ''' <summary>
    ''' num134
    ''' </summary>
    Public Property LimSuperior As Double
    ''' <summary>
    ''' num135
    ''' </summary>
    Public Property CuotaFija As Double
    ''' <summary>
    ''' num136
    ''' </summary>
    Public Property PorcExcedente As Double
    ''' <summary>
    ''' Each constant has its property's name, and the numeric columns run from num133 to num136 in
    ''' declaration order, with Num_Doc used for Id.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const LimInferior As String = "num133"
        Public Const LimSuperior As String = "num134"
        Public Const CuotaFija As String = "num135"
        Public Const PorcExcedente As String = "num136"
    End Class
End Class
End Namespace
