Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace Schedule.Classes

    ''' <summary>La agenda: abre una actividad para verla o cambiarla (la celda de día CTRL_DIA y los avisos xPWR100010).</summary>
    Public Class CLS_Schedule

        ''' <summary>
        ''' Abre la actividad ActivityId de la agenda ScheduleConfigInfo; si no existe, una nueva en la fecha y hora
        ''' Fecha. True si se grabó.
        ''' </summary>
        Public Shared Function OpenActivity(ByVal ActivityId As Integer, ByVal Fecha As Date, ByVal ScheduleConfigInfo As CLS_ScheduleConfigInfo) As Boolean
            Using Forma As New Forms.ActividadEditForm(ActivityId, Fecha, ScheduleConfigInfo)
                Return Forma.ShowDialog() = DialogResult.OK
            End Using
        End Function

    End Class

End Namespace
