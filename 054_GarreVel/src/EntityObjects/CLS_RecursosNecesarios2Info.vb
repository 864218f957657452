' Cost header with instructor, resources, total and per-person amounts as Doubles, plus a list of
' detail lines.
Namespace EntityObjects
Public Class CLS_RecursosNecesarios2Info
    Public Property Id As Integer
    Public Property Costos As String
    Public Property Instructor As Double
    Public Property Recursos As Double
    Public Property Total As Double
    Public Property PorPersona As Double
    ''' <summary>
    ''' Nothing until a list is assigned.
    ''' </summary>
    Public Property Detalle As List(Of CLS_RecursosNecesarios2DETInfo)

    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Costos As String = "txt439"
        Public Const Instructor As String = "num227"
        Public Const Recursos As String = "num228"
        ''' <summary>
        ''' Shares num229 with the detail class's num229 property.
        ''' </summary>
        Public Const Total As String = "num229"
        Public Const PorPersona As String = "num230"
    End Class
End Class
End Namespace
