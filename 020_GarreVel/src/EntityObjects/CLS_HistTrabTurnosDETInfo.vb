' Carries one shift record: a start date, an end date and a shift key.
Namespace EntityObjects
    Public Class CLS_HistTrabTurnosDETInfo
        Public Property Id As Integer
        Public Property FechaInicio As Date
        Public Property FechaFin As Date
        Public Property ClaveTurno As String

        ''' <summary>
        ''' Maps each property to its external field name; Id uses Num_Doc, as in every other entity
        ''' here.
        ''' </summary>
        Public Class FieldNames
            Public Const Id As String = "Num_Doc"
            Public Const FechaInicio As String = "fha584"
            Public Const FechaFin As String = "fha585"
            Public Const ClaveTurno As String = "cve354"
        End Class
    End Class
End Namespace
