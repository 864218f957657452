Namespace EntityObjects
''' <summary>
''' Holds one row of the kind listed in CLS_TablaArt114Info.Detalle: an Integer Id and four Doubles,
''' LimInferior, LimSuperior, CuotaFija and PorcExedente, each tied to a column.
''' </summary>
Public Class CLS_TablaArt114DETInfo
    ''' <summary>
    ''' Num_Doc
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' num137
    ''' </summary>
    Public Property LimInferior As Double
    ''' <summary>
    ''' num138
    ''' </summary>
    Public Property LimSuperior As Double
    ''' <summary>
    ''' num139
    ''' </summary>
    Public Property CuotaFija As Double
    ''' <summary>
    ''' num140
    ''' </summary>
    Public Property PorcExedente As Double
    ''' <summary>
    ''' Each constant has its property's name, and the four numeric columns run from num137 to
    ''' num140 in declaration order.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const LimInferior As String = "num137"
        Public Const LimSuperior As String = "num138"
        Public Const CuotaFija As String = "num139"
        Public Const PorcExedente As String = "num140"
    End Class
End Class
End Namespace
