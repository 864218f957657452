' Describes one overtime line for a given date and week number, with amounts of extra time, rest
' days and holidays plus a year value and two integer extras.
Namespace EntityObjects
    Public Class CLS_HorasExtraDETInfo
        Public Property Id As Integer
        Public Property Fecha As Date
        Public Property NumerodeSemana As Double
        Public Property TiempoExtra As Double
        Public Property Descansos As Double
        Public Property Festivo As Double
        Public Property Ejercicio As Integer
        Public Property ExtraFijos As Integer
        Public Property CuartosExtras As Integer

        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const Fecha As String = "fha579"
            Public Const NumerodeSemana As String = "num303"
            Public Const TiempoExtra As String = "num304"
            Public Const Descansos As String = "num314"
            Public Const Festivo As String = "num315"

            ''' <summary>
            ''' These last three constants follow a different naming pattern from the ones above, so
            ''' callers must take names from FieldNames rather than build them.
            ''' </summary>
            Public Const Ejercicio As String = "EJERCICIO"
            Public Const ExtraFijos As String = "extra_fijos"
            Public Const CuartosExtras As String = "cuartos_extras"
        End Class
    End Class
End Namespace
