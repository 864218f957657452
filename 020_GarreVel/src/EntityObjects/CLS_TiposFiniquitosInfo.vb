' Holds one severance type record as plain properties, with a nested set of constants giving the
' stored field name behind each property.
Namespace EntityObjects
''' <summary>
''' Severance type record. DiasFijos/MesesFijos/ImporteFijo and DiasVar/MesesVar/ImporteVar are
''' Double, so unset values read as 0, not Nothing.
''' </summary>
Public Class CLS_TiposFiniquitosInfo
    Public Property Id As Integer
    Public Property ClavedeFiniquito As String
    Public Property Descripcion As String
    Public Property DiasFijos As Double
    Public Property MesesFijos As Double
    Public Property ImporteFijo As Double
    Public Property PrimadeAntiguedad As Double
    Public Property DiasVar As Double
    Public Property MesesVar As Double
    Public Property ImporteVar As Double
    ''' <summary>
    ''' Each constant has the same name as its property and holds that property's stored field name,
    ''' so callers can name a field without hardcoding strings.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' Id's stored name does not follow the prefix-plus-number pattern that the other fields
        ''' use.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        Public Const ClavedeFiniquito As String = "cve331"
        Public Const Descripcion As String = "txt546"
        Public Const DiasFijos As String = "num317"
        Public Const MesesFijos As String = "num318"
        Public Const ImporteFijo As String = "num319"
        Public Const PrimadeAntiguedad As String = "num320"
        Public Const DiasVar As String = "num321"
        Public Const MesesVar As String = "num322"
        Public Const ImporteVar As String = "num323"
    End Class
End Class
End Namespace
