' Holds one resource line, kept in a CLS_RecursosNecesarios2Info Detalle list, with its name, note
' and cost.
Namespace EntityObjects
Public Class CLS_RecursosNecesarios2DETInfo

    Public Class FieldNames
        Public Const Nombre As String = "txt43"
        Public Const Nota As String = "txt441"
        ''' <summary>
        ''' The header class uses the same key, num229, for Total; here the property keeps the key
        ''' as its name.
        ''' </summary>
        Public Const num229 As String = "num229"
        Public Const Costo As String = "num232"
    End Class
    Public Property Nombre As String
    Public Property Nota As String
    Public Property num229 As Double
    Public Property Costo As Double
End Class
End Namespace
