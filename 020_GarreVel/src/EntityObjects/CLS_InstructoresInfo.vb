' Carries one record with description, address, phone, academic level, registration, key, type and
' Tarifa, keyed by Id, plus detail rows in Detalle, and FieldNames maps each scalar property to
' its stored field name.
Namespace EntityObjects
Public Class CLS_InstructoresInfo
    Class FieldNames
        Public Const Id As String = "Num_Doc" 'Integer,
        ''' <summary>
        ''' CLS_InstructoresDETInfo uses txt45 and cve54, these Descripcion and Clave fields, as its
        ''' own property names.
        ''' </summary>
        Public Const Descripcion As String = "txt45" 'Text [60],
        Public Const Direccion As String = "txt46" 'Text [60],
        Public Const Telefono As String = "txt47" 'Text [60],
        Public Const NivelAcademico As String = "txt48" 'Text [60],
        Public Const RegistroSTYPS As String = "txt49" 'Text [60],
        Public Const Clave As String = "cve54" 'Text [60],
        Public Const Tipo As String = "cve55" 'Text [60],
        Public Const Tarifa As String = "num46"
    End Class
    Property Id As Integer 'Integer,
    Property Descripcion As String 'Text [60],
    Property Direccion As String 'Text [60],
    Property Telefono As String 'Text [60],
    Property NivelAcademico As String 'Text [60],
    Property RegistroSTYPS As String 'Text [60],
    Property Clave As String 'Text [60],
    Property Tipo As String 'Text [60],
    Property Tarifa As Double
    Property Detalle As List(Of CLS_InstructoresDETInfo)
End Class
End Namespace
