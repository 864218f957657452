' Reads a schedule configuration by its code, reads a single activity of a schedule, and inserts
' or updates activities, all through CLS_Conexion with the default connection (the empty string
' argument). Each read runs one parameterized query, maps only the first returned row to an
' entity, and returns Nothing when no row matches. SaveActivity chooses between insert and update
' from Info.Id alone. For a new activity it reserves an Id one above the highest stored one, so
' the Id it returns is the one written.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace BusinessLayer.InternalBooks

    ''' <summary>Agendas (dbSCHEDULE_CONFIG) y sus actividades (dbSCHEDULE_ACTIVITIES).</summary>
    Public Class CLS_ScheduleConfigBAL

        ''' <summary>La agenda por su código; Nothing si no existe.</summary>
        Public Function GetScheduleConfig(ByVal Code As String) As CLS_ScheduleConfigInfo
            ' A null Code becomes empty and the code is trimmed before matching, so " AG1 " and
            ' "AG1" find the same row; if codes repeat, only the first returned row is used.
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, CODE, DESCRIPTION FROM dbSCHEDULE_CONFIG WHERE CODE = @CODE", "", "@CODE", If(Code, "").Trim)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            Return New CLS_ScheduleConfigInfo With {.Id = CInt(dr("ID")), .Code = CLS_Template.Texto(dr("CODE")), .Description = CLS_Template.Texto(dr("DESCRIPTION"))}
        End Function

        ''' <summary>La actividad de la agenda; Nothing si no existe.</summary>
        Public Function GetActivity(ByVal ScheduleId As Integer, ByVal ActivityId As Integer) As CLS_ScheduleActivityInfo
            ' Both the schedule Id and the activity Id must match, so an activity Id that belongs
            ' to another schedule yields Nothing.
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, SCHEDULE_ID, ASUNTO, FECHA, ESTADO, NOTAS FROM dbSCHEDULE_ACTIVITIES WHERE SCHEDULE_ID = @SCHEDULE_ID AND ID = @ID", "",
                                                     "@SCHEDULE_ID", ScheduleId, "@ID", ActivityId)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            ' A null FECHA maps to Date.MinValue and a null ESTADO maps to 0, so callers test for
            ' those values rather than for null.
            Return New CLS_ScheduleActivityInfo With {
                .Id = CInt(dr("ID")), .ScheduleId = CInt(dr("SCHEDULE_ID")), .Asunto = CLS_Template.Texto(dr("ASUNTO")),
                .Fecha = If(IsDBNull(dr("FECHA")), Date.MinValue, CDate(dr("FECHA"))), .Estado = If(IsDBNull(dr("ESTADO")), 0, CInt(dr("ESTADO"))),
                .Notas = CLS_Template.Texto(dr("NOTAS"))}
        End Function

        ''' <summary>Guarda la actividad (nueva si su Id es 0). Regresa su Id.</summary>
        Public Function SaveActivity(ByVal Info As CLS_ScheduleActivityInfo) As Integer
            Dim Nueva As Boolean = Info.Id = 0
            ' Stored Ids 1, 2 and 7 give 8; an empty table gives COALESCE(NULL, 0) + 1 = 1. The
            ' new Id is written into the caller's Info.
            If Nueva Then Info.Id = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbSCHEDULE_ACTIVITIES", ""))
            ' Null Asunto or Notas are sent as empty strings. The same name/value array serves
            ' both statements; UPDATE uses @ID only in its WHERE.
            Dim Parametros As Object() = {"@ID", Info.Id, "@SCHEDULE_ID", Info.ScheduleId, "@ASUNTO", If(Info.Asunto, ""), "@FECHA", Info.Fecha,
                                          "@ESTADO", Info.Estado, "@NOTAS", If(Info.Notas, "")}
            If Nueva Then
                CLS_Conexion.Ejecutar("INSERT INTO dbSCHEDULE_ACTIVITIES (ID, SCHEDULE_ID, ASUNTO, FECHA, ESTADO, NOTAS) VALUES (@ID, @SCHEDULE_ID, @ASUNTO, @FECHA, @ESTADO, @NOTAS)", "", Parametros)
            Else
                ' If no row has this Id, the update affects nothing and no error is raised here;
                ' the Id is still returned.
                CLS_Conexion.Ejecutar("UPDATE dbSCHEDULE_ACTIVITIES SET SCHEDULE_ID = @SCHEDULE_ID, ASUNTO = @ASUNTO, FECHA = @FECHA, ESTADO = @ESTADO, NOTAS = @NOTAS WHERE ID = @ID", "", Parametros)
            End If
            Return Info.Id
        End Function

    End Class

End Namespace
