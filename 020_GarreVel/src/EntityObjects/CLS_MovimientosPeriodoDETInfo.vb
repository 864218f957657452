' Holds one detail row of CLS_MovimientosPeriodoInfo with a Date, the Descripcion, Observaciones
' and Consepto strings, and the three Double amounts Cap1 to Cap3. FieldNames pairs each property
' with a string constant of the same name.
Namespace EntityObjects
Public Class CLS_MovimientosPeriodoDETInfo
    Public Property Id As Integer
    Public Property Fecha As Date
    Public Property Descripcion As String
    Public Property Observaciones As String
    Public Property Consepto As String
    Public Property Cap1 As Double
    Public Property Cap2 As Double
    Public Property Cap3 As Double

    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Fecha As String = "fha257"
        Public Const Descripcion As String = "txt258"
        Public Const Observaciones As String = "txt259"
        Public Const Consepto As String = "cve165"
        Public Const Cap1 As String = "num128"
        Public Const Cap2 As String = "num157"
        Public Const Cap3 As String = "num158"
    End Class
End Class
End Namespace
