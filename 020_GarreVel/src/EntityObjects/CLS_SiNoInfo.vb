Namespace EntityObjects
''' <summary>
''' Holds an Integer Id plus a String Descripcion and Clave, with their column names kept as
''' FieldNames constants.
''' </summary>
Public Class CLS_SiNoInfo
    ''' <summary>
    '''num_doc
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' txt15
    ''' </summary>
    Public Property Descripcion As String
    ''' <summary>
    ''' cve22
    ''' </summary>
    Public Property Clave As String
    Public Class FieldNames
        ''' <summary>
        ''' Written num_doc in lower case here, unlike Num_Doc in the sibling classes.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt15"
        Public Const Clave As String = "cve22"
    End Class
End Class
End Namespace
