Namespace Global.LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects

    ''' <summary>
    ''' Un aviso de la lista de avisos (047 xPWR100010 y su detalle xPWC210010): asunto, fecha y hora
    ''' en que se creó, y la actividad de agenda a la que lleva (código de la agenda e Id de la actividad).
    ''' </summary>
    Public Class CLS_MessageInfo

        Public Property Asunto As String = ""
        Public Property InitialDate As Date
        Public Property CreationHour As String = ""
        Public Property ScheduleCode As String = ""
        Public Property ActivityId As Integer

    End Class

End Namespace
