Namespace EntityObjects
''' <summary>
''' Holds a header record made of an Id and a ClaveTabla, and owns a list of CLS_TablaDETInfo rows
''' in Detalle.
''' </summary>
Public Class CLS_TablaInfo
    ''' <summary>
    ''' Num_Doc
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' cve136
    ''' </summary>
    Public Property ClaveTabla As String
    ''' <summary>
    ''' Is Nothing until assigned and has no FieldNames column.
    ''' </summary>
    Public Property Detalle As List(Of CLS_TablaDETInfo)
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const ClaveTabla As String = "cve136"
    End Class
End Class
End Namespace
