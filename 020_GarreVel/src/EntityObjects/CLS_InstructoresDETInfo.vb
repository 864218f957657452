Namespace EntityObjects
''' <summary>
''' Detail row of an instructor; txt45 and cve54 carry the same column names the instructor record
''' uses for Descripcion and Clave.
''' </summary>
Public Class CLS_InstructoresDETInfo
    Class FieldNames
        Public Const Id As String = "Num_Doc" 'Integer,
        Public Const txt45 As String = "txt45" 'Text [60],
        Public Const cve54 As String = "cve54" 'Text [60],
        Public Const Descripcion As String = "txt450" 'Text [60],
        Public Const Clave As String = "cve229" 'Text [60],
    End Class
    Property Id As Integer 'Integer,
    Property txt45 As String 'Text [60],
    Property cve54 As String 'Text [60],
    Property Descripcion As String 'Text [60],
    Property Clave As String 'Text [60],
End Class 'Instructores Detalle
End Namespace
