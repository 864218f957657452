Namespace EntityObjects
''' <summary>
''' Holds one record of three values, an Integer Id and two Strings, with the column name for each
''' kept as a constant in the nested FieldNames class.
''' </summary>
Public Class CLS_SexoInfo
    ''' <summary>
    ''' Num_Doc
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' txt151
    ''' </summary>
    Public Property DescripcionSexo As String
    ''' <summary>
    ''' cve190
    ''' </summary>
    Public Property ClaveSexo As String
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const DescripcionSexo As String = "txt151"
        Public Const ClaveSexo As String = "cve190"
    End Class
End Class
End Namespace
