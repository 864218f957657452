''' <summary>
''' The workers' personal messages (dbTRAMENSA) that RELOJ's screen 13 (RC130000) writes and lists; the punch
''' screen reads the one in force with GetPersonalMessageByTrabajador.
''' </summary>
Partial Public Class CLS_RelojDataObject

    Public Function GetMensajesPersonales(ByVal ClaveTrabajador As String) As DataTable
        Return ExecuteDatatable("select ID, CLAVE_TRABAJADOR, fecha_inicial, fecha_final, asunto, mensaje, estatus from dbTRAMENSA " &
                                "where (CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR) order by fecha_inicial desc, ID desc",
                                New String() {"@CLAVE_TRABAJADOR"}, New Object() {If(ClaveTrabajador, "").Trim})
    End Function

    Public Function InsertMensajePersonal(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal Asunto As String, ByVal Mensaje As String, ByVal Estatus As Boolean, ByVal Usuario As String) As Integer
        Return ExecuteNonQuery("insert into dbTRAMENSA (CLAVE_TRABAJADOR, CLAVE_EMPRESA, fecha_inicial, fecha_final, asunto, mensaje, estatus, USUARIO) " &
                               "values (@CLAVE_TRABAJADOR, @CLAVE_EMPRESA, @fecha_inicial, @fecha_final, @asunto, @mensaje, @estatus, @USUARIO)",
                               New String() {"@CLAVE_TRABAJADOR", "@CLAVE_EMPRESA", "@fecha_inicial", "@fecha_final", "@asunto", "@mensaje", "@estatus", "@USUARIO"},
                               New Object() {TrabajadorInfo.Clave.Trim, TrabajadorInfo.ClaveCompania, FechaInicial.Date, FechaFinal.Date, Asunto, Mensaje, Estatus, Usuario})
    End Function

    Public Function DeleteMensajePersonal(ByVal IdMensaje As Integer) As Integer
        Return ExecuteNonQuery("delete from dbTRAMENSA where (ID = @ID)", New String() {"@ID"}, New Object() {IdMensaje})
    End Function

End Class
