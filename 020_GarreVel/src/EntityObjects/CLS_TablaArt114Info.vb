Namespace EntityObjects
''' <summary>
''' Holds a header record with Id, Descripcion, Clave and a Double Subsidio, and owns a list of
''' CLS_TablaArt114DETInfo rows in Detalle.
''' </summary>
Public Class CLS_TablaArt114Info
    ''' <summary>
    '''Num_Doc
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' txt68
    ''' </summary>
    Public Property Descripcion As String
    ''' <summary>
    ''' cve75
    ''' </summary>
    Public Property Clave As String
    ''' <summary>
    ''' num51
    ''' </summary>
    Public Property Subsidio As Double
    ''' <summary>
    ''' Has no FieldNames column and is Nothing until a caller assigns a list.
    ''' </summary>
    Public Property Detalle As List(Of CLS_TablaArt114DETInfo)
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Descripcion As String = "txt68"
        Public Const Clave As String = "cve75"
        Public Const Subsidio As String = "num51"
    End Class
End Class
End Namespace
