' Holds one vacation history entry for a worker, with its start date, duration, premium and
' several text values, each mapped to an external field name through FieldNames.
Namespace EntityObjects
    Public Class CLS_HistTrabVacacionesInfo
        Public Property Id As Integer
        Public Property FechaInicial As Date
        Public Property D1 As String
        Public Property D2 As String
        Public Property VacAlantadas As String
        Public Property ClavedeTrabajador As String
        ''' <summary>
        ''' Duracion and Prima are Doubles, so they read as 0 when never set.
        ''' </summary>
        Public Property Duracion As Double
        Public Property Prima As Double

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const FechaInicial As String = "fha301"
            Public Const D1 As String = "txt302"
            Public Const D2 As String = "txt303"
            Public Const VacAlantadas As String = "txt304"
            Public Const ClavedeTrabajador As String = "cve179"
            Public Const Duracion As String = "num131"
            Public Const Prima As String = "num132"
        End Class
    End Class
End Namespace
