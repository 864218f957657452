' Holds a resource cost header with summary amounts as Doubles, plus its detail lines in Detalle.
Imports System.Collections.Generic
Namespace EntityObjects
Public Class CLS_RecursosNecesarios2Info

    Public Class FieldNames
        Public Const Id As String = "num_doc"
        Public Const Costos As String = "txt439"
        Public Const Instructor As String = "num227"
        Public Const Recursos As String = "num228"
        Public Const Total As String = "num229"
        Public Const PorPersona As String = "num230"
    End Class
    Public Property Id As Int32
    Public Property Costos As String
    Public Property Instructor As Double
    Public Property Recursos As Double
    ''' <summary>
    ''' Nothing here works out Total or PorPersona from the other amounts or the lines, so callers
    ''' must set them.
    ''' </summary>
    Public Property Total As Double
    Public Property PorPersona As Double

    ''' <summary>
    ''' This is Nothing until assigned.
    ''' </summary>
    Public Property Detalle As List(Of CLS_RecursosNecesarios2DETInfo)
End Class
End Namespace
