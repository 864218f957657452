Namespace EntityObjects.InternalBooks

    ''' <summary>Una agenda (dbSCHEDULE_CONFIG), identificada por su código; sus actividades están en dbSCHEDULE_ACTIVITIES.</summary>
    Public Class CLS_ScheduleConfigInfo

        Public Property Id As Integer
        Public Property Code As String = ""
        Public Property Description As String = ""

    End Class

    ''' <summary>
    ''' Una actividad de una agenda (dbSCHEDULE_ACTIVITIES): asunto, fecha y hora, estado (0 pendiente,
    ''' 1 en proceso, 2 pospuesta, 3 terminada; las de estado menor a 3 se pueden mover de día) y notas.
    ''' </summary>
    Public Class CLS_ScheduleActivityInfo

        Public Property Id As Integer
        Public Property ScheduleId As Integer
        Public Property Asunto As String = ""
        Public Property Fecha As Date
        Public Property Estado As Integer
        Public Property Notas As String = ""

    End Class

End Namespace
