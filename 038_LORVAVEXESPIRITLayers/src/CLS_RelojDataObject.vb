' Reads and writes time-clock configuration rows in dbRECONFIG, records check events in dbTBCHECA,
' dbTBCHECADAS and their _CAP counterparts, and reads worker, contract, message and holiday data
' for those events. Two access styles are mixed. Stored-procedure calls open their own
' SqlConnection from [GLOBAL].CONFIG.SystemConnectionString. Inline SQL goes through
' ExecuteDatatable and ExecuteNonQuery, inherited from CLS_BaseDataLayer, which take a names array
' and a values array built in the same order. The class keeps no fields, so calls share nothing
' but the database itself. InsertRegistroEntrada must run before InsertRegistroSalida for the same
' worker and sequence, and the _Cap methods form a parallel path over the _CAP tables. Most
' methods rethrow failures as a plain Exception whose message is prefixed with the method name.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA

''' <summary>
''' Every member below is independent: each call builds its own command or SQL text, so callers can
''' use one instance or many without ordering between unrelated methods.
''' </summary>
Public Class CLS_RelojDataObject
    Inherits CLS_BaseDataLayer
    ''' <summary>
    ''' Runs sp_REL_GetFechasRelojHistorico_ with no parameters and returns whatever its first
    ''' result set holds; the caller gets an empty table with no columns if the procedure selects
    ''' nothing.
    ''' </summary>
    Public Function GetFechasRelojHistorico() As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            ' The connection string is read and trimmed on every call, so a change to the global
            ' setting takes effect on the next call without recreating this object.
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            ' SqlCommand.CommandTimeout is in seconds, so this allows 30000 seconds before the
            ' client gives up on the procedure.
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_GetFechasRelojHistorico_"
            adapter = New SqlDataAdapter(command)
            ' Fill opens no new connection here because the one above is already open; it leaves
            ' it open, which is why it is disposed explicitly next.
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return result
        Catch ex As Exception
            ' connection starts as Nothing, so this check covers a failure in the SqlConnection
            ' constructor itself, before any connection existed.
            If connection IsNot Nothing Then connection.Dispose()
            ' The new Exception carries only the original message with a prefix, so callers lose
            ' the original exception type and inner detail.
            Throw New Exception("GetFechasRelojHistorico : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns rows of sp_REL_GetRegistrosRelojHistorico_ for a date range, a worker key and an
    ''' operation value; both strings are trimmed, so a Nothing argument raises an exception that is
    ''' caught and rethrown with the method prefix.
    ''' </summary>
    Public Function GetRegistrosRelojHistorico(ByVal fi As Date, ByVal ff As Date, ByVal CveTrab As String, ByVal Operacion As String) As DataTable
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_GetRegistrosRelojHistorico_"

            ' AddWithValue infers the parameter type from the .NET value, so these two go to the
            ' procedure as date-time values rather than formatted text.
            command.Parameters.AddWithValue("@FECHAI", fi)
            command.Parameters.AddWithValue("@FECHAF", ff)
            command.Parameters.AddWithValue("@CVETRAB", CveTrab.Trim)
            command.Parameters.AddWithValue("@OPERACION", Operacion.Trim)

            adapter = New SqlDataAdapter(command)
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return result
        Catch ex As Exception
            Throw New Exception("GetRegistrosRelojHistorico : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_REL_CreaRegistrosRelojHistorico_ with the trimmed RegeneraID; anything the procedure
    ''' selects is loaded and discarded, and success always yields 0, so the only failure signal the
    ''' caller gets is the exception.
    ''' </summary>
    Public Function CreaRegistrosRelojHistorico(ByVal RegeneraID As String) As Integer
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_CreaRegistrosRelojHistorico_"

            command.Parameters.AddWithValue("@REGENERAID", RegeneraID.Trim)

            adapter = New SqlDataAdapter(command)
            ' Fill is used purely to execute the procedure here; the filled table is never read.
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return 0
        Catch ex As Exception
            Throw New Exception("CreaRegistrosRelojHistorico : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_REL_RegresaRegistrosRelojHistorico_ with no parameters and returns 0 on success,
    ''' discarding any rows; errors come back as an exception prefixed with the method name.
    ''' </summary>
    Public Function RegresarRegistrosRelojHistorico() As Integer
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_RegresaRegistrosRelojHistorico_"
            adapter = New SqlDataAdapter(command)
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return 0
        Catch ex As Exception
            Throw New Exception("RegresarRegistrosRelojHistorico : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_REL_DepurarRegistrosRelojHistorico_ the same way: no parameters, rows discarded, 0
    ''' on success, exception on failure.
    ''' </summary>
    Public Function DepurarRegistrosRelojHistorico() As Integer
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_DepurarRegistrosRelojHistorico_"
            adapter = New SqlDataAdapter(command)
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return 0
        Catch ex As Exception
            Throw New Exception("DepurarRegistrosRelojHistorico : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the first result set of sp_REL_GetCatalogoLectores_ unchanged; no filtering happens
    ''' on the client side.
    ''' </summary>
    Public Function GetCatalogoLectores() As DataTable
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_GetCatalogoLectores_"
            adapter = New SqlDataAdapter(command)
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return result
        Catch ex As Exception
            Throw New Exception("GetCatalogoLectores : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the companies table from sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_.
    ''' </summary>
    Public Function GetCatalogoCompaniasPfl() As DataTable
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_"
            ' @USUARIO is a fixed literal rather than a caller value, so every call gets the list
            ' for that one user value.
            command.Parameters.AddWithValue("@USUARIO", "LORVAVEX")
            adapter = New SqlDataAdapter(command)
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return result
        Catch ex As Exception
            Throw New Exception("GetCatalogoCompaniasPfl : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Answers whether dbRECONFIG already has a row with this clock key for this company, by
    ''' counting matches and returning True for a count above zero.
    ''' </summary>
    Public Function GetExisteClave(ByVal empresa As String, ByVal claveREL As String) As Boolean
        Dim SQL As String
        Dim result As New DataTable
        Dim dr As DataRow
        Dim res As Integer
        Try
            ' Because of GROUP BY, no match yields zero rows instead of a single row holding 0;
            ' for example an unused key returns an empty table, the else branch sets res to 0, and
            ' the method returns False.
            SQL = "select count(clave_reloj) as suma from dbRECONFIG where (clave_empresa = @EMPRESA) and (clave_reloj = @clave) group by clave_reloj"
            result = ExecuteDatatable(SQL, New String() {"@EMPRESA", "@CLAVE"}, New Object() {empresa, claveREL})
            If (result IsNot Nothing AndAlso result.Rows.Count > 0) Then
                dr = result.Rows(0)
                ' The count comes back as an object and is converted implicitly to Integer when
                ' assigned.
                res = dr("suma")
            Else
                res = 0
            End If

            If (res > 0) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        Finally
            ' The Finally block runs on both the return and the throw paths, so the table is
            ' disposed before the caller sees either.
            If (result IsNot Nothing) Then
                result.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Counts dbTBCHECA rows whose clock key matches the clock key of the dbRECONFIG row with this
    ''' id; for instance id 4 with clave 'R1' and three check rows under 'R1' returns 3.
    ''' </summary>
    Public Function GetSumaRegistros(ByVal id As Integer) As Integer
        Dim SQL As String
        Dim result As New DataTable
        Dim dr As DataRow
        Dim res As Integer
        Try
            ' The join matches on clave_reloj only, so check rows under that clock key are counted
            ' whatever their company; with GROUP BY, an id with no checks returns zero rows and
            ' the method returns 0.
            SQL = "select count(tb.clave_reloj) as suma from dbTBCHECA tb " &
                "inner join dbRECONFIG c on tb.clave_reloj = c.clave_reloj where (c.id = @ID) group by tb.clave_reloj"
            result = ExecuteDatatable(SQL, New String() {"@ID"}, New Object() {id})
            If (result IsNot Nothing AndAlso result.Rows.Count > 0) Then
                dr = result.Rows(0)
                res = dr("suma")
            Else
                res = 0
            End If
            Return res
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        Finally
            If (result IsNot Nothing) Then
                result.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Counts dbTBCHECA rows for one company and clock key, returning 0 when there are none.
    ''' </summary>
    Public Function GetSumaRegistrosByEmpresa(ByVal empresa As String, ByVal CveReloj As String) As Integer
        Dim SQL As String
        Dim result As New DataTable
        Dim dr As DataRow
        Dim res As Integer
        Try
            ' With no GROUP BY the aggregate always returns exactly one row, so a key with no
            ' checks reaches the first branch with suma = 0, and the else branch only runs if
            ' ExecuteDatatable returns Nothing or no rows.
            SQL = "select count(clave_reloj) as suma from dbTBCHECA where (clave_empresa = @EMPRESA) and (clave_reloj = @CveReloj)"
            ' The names are listed in a different order from their appearance in the SQL, but each
            ' name sits at the same index as its value, so "@CveReloj" pairs with CveReloj and
            ' "@EMPRESA" with the trimmed company.
            result = ExecuteDatatable(SQL, New String() {"@CveReloj", "@EMPRESA"}, New Object() {CveReloj, empresa.Trim})
            If (result IsNot Nothing AndAlso result.Rows.Count > 0) Then
                dr = result.Rows(0)
                res = dr("suma")
            Else
                res = 0
            End If
            Return res
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        Finally
            If (result IsNot Nothing) Then
                result.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Inserts one dbRECONFIG row built from every configuration property of RelojInfo and returns
    ''' the result of ExecuteNonQuery.
    ''' </summary>
    Public Function InsertConfiguracion(RelojInfo As CLS_RelojInfo) As Integer
        Try
            Dim res As Integer
            ' Four lists must stay in step: the column list, the VALUES placeholders, the names
            ' array and the values array. Placeholder names do not always echo column names, for
            ' example @horascortedias feeds HORAS_CORTEDIA and @reloj_activo feeds reloj_activado.
            Dim SQL As String = "insert into dbRECONFIG(CLAVE_RELOJ,mensaje,tolerancia_entrada,tolerancia_retardo,ret_para_falta,tiempo_entre_chk,CLAVE_AUSENTISMO,CLAVE_RETARDOS,CLAVE_HRS_EXTRA,CLAVE_PRIMA_DOM,CLAVE_DIAS_FEST,CLAVE_OMISION,ID_LECTOR,ip,puerto,msj_personal,msj_vencimiento,msj_cumpleanios,msj_aniversario,dias_anticipa,HORAS_CORTEDIA,driver_lector,desc_reloj,mostrar_registros,modelo_lector,tomar_fecha,enter_automatico,digitos_clave,HABILITAR_CONEC,PC_RELOJ,PC_IP,NOMBRE_SQL,USUARIO_SQL,PASS_SQL,BASE_DATOS,clave_empresa,reloj_activado,nombre_pc,ORIGEN_SALIDA,VERIFICA_CONEXION,VERIFICA_TIEMPO,TIEMPO_MENSAJES,MENSAJE_SALIDA,msj_festividades,origen_operacion,TRANSFER_AUTO,TRANSFER_HORAS,HORARIO_NOCTURNO) "
            SQL = SQL & "values (@CLAVE_RELOJ,@mensaje,@tolerancia_entrada,@tolerancia_retardo,@ret_para_falta,@tiempo_entre_chk,@CLAVE_AUSENTISMO,@CLAVE_RETARDOS,@CLAVE_HRS_EXTRA,@CLAVE_PRIMA_DOM,@CLAVE_DIAS_FEST,@CLAVE_OMISION,@ID_LECTOR,@ip,@puerto,@msj_personal,@msj_vencimiento,@msj_cumpleanios,@msj_aniversario,@dias_anticipa,@horascortedias,@driverlector,@desc_reloj,@mostrar_registros,@modelo_lector,@tomar_fecha,@enter_automatico,@digitos_clave,@HABILITAR_CONEC,@PC_RELOJ,@PC_IP,@NOMBRE_SQL,@USUARIO_SQL,@PASS_SQL,@BASE_DATOS,@clave_empresa,@reloj_activo,@nombre_pc,@origen_salida,@VERIFICA_CONEXION,@VERIFICA_TIEMPO,@TIEMPO_MENSAJES,@MENSAJE_SALIDA, @msj_festividades, @origen_operacion, @transfer_auto, @transfer_horas, @horario_nocturno)"
            ' Only DescripcionReloj is trimmed before saving; every other value is written exactly
            ' as it sits in RelojInfo.
            res = ExecuteNonQuery(SQL, New String() {"@CLAVE_RELOJ", "@mensaje", "@tolerancia_entrada", "@tolerancia_retardo", "@ret_para_falta", "@tiempo_entre_chk", "@CLAVE_AUSENTISMO", "@CLAVE_RETARDOS", "@CLAVE_HRS_EXTRA", "@CLAVE_PRIMA_DOM", "@CLAVE_DIAS_FEST", "@CLAVE_OMISION", "@ID_LECTOR", "@ip", "@puerto", "@msj_personal", "@msj_vencimiento", "@msj_cumpleanios", "@msj_aniversario", "@dias_anticipa", "@horascortedias", "@driverlector", "@desc_reloj", "@mostrar_registros", "@modelo_lector", "@tomar_fecha", "@enter_automatico", "@digitos_clave", "@HABILITAR_CONEC", "@PC_RELOJ", "@PC_IP", "@NOMBRE_SQL", "@USUARIO_SQL", "@PASS_SQL", "@BASE_DATOS", "@clave_empresa", "@reloj_activo", "@nombre_pc", "@origen_salida", "@VERIFICA_CONEXION", "@VERIFICA_TIEMPO", "@TIEMPO_MENSAJES", "@MENSAJE_SALIDA", "@msj_festividades", "@origen_operacion", "@transfer_auto", "@transfer_horas", "@horario_nocturno"},
                                              New Object() {RelojInfo.Clave, RelojInfo.Mensaje, RelojInfo.ToleranciaEntrada, RelojInfo.ToleranciaRetardo, RelojInfo.RetardosFalta, RelojInfo.TiempoEntreChecada, RelojInfo.ClaveAusentismos, RelojInfo.ClaveRetardos, RelojInfo.ClaveHorasExtras, RelojInfo.ClavePrimaDominical, RelojInfo.ClaveFestivo, RelojInfo.ClaveOmision, RelojInfo.IdLector, RelojInfo.Ip, RelojInfo.Puerto, RelojInfo.ShowMensajePersonal, RelojInfo.ShowMensajeVencimiento, RelojInfo.ShowMensajeCumpleanios, RelojInfo.ShowMensajeAniversario, RelojInfo.VencimientoDiasAnticipo, RelojInfo.HorasCorteDia, RelojInfo.DriverLector, RelojInfo.DescripcionReloj.Trim, RelojInfo.MostrarRegistros, RelojInfo.ModeloLector, RelojInfo.TomarFecha, RelojInfo.EnterAuto, RelojInfo.DigitosClave, RelojInfo.HabilitaConec, RelojInfo.PcReloj, RelojInfo.PcIP, RelojInfo.NombreSQL, RelojInfo.UsuarioSQL, RelojInfo.PassSQL, RelojInfo.BaseDatos, RelojInfo.ClaveEmpresa, RelojInfo.Reloj_Activo, RelojInfo.Nombre_Pc, RelojInfo.OrigenSalida, RelojInfo.Verifica_Conexcion, RelojInfo.Verifica_Tiempo, RelojInfo.Tiempo_Mensajes, RelojInfo.Mensaje_Salida, RelojInfo.ShowMensajeFestividades, RelojInfo.Origen_Operacion, RelojInfo.Transfer_auto, RelojInfo.Transfer_Horas, RelojInfo.Horario_Nocturno})
            Return res
        Catch ex As Exception
            Throw New Exception("InsertConfiguracion: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the dbRECONFIG row found by the trimmed clock key and trimmed company key, and
    ''' returns the ExecuteNonQuery result.
    ''' </summary>
    Public Function UpdateConfiguracion(RelojInfo As CLS_RelojInfo) As Integer
        Try
            Dim res As Integer
            ' clave_empresa is in the WHERE clause but not the SET list, so this method cannot
            ' move a clock to another company. CLAVE_RELOJ is set from the untrimmed Clave while
            ' the match uses the trimmed one. The placeholder here is @horascortedia, without the
            ' trailing s used by the insert.
            Dim SQL As String = "update dbRECONFIG set CLAVE_RELOJ=@CLAVE_RELOJ,mensaje=@mensaje,tolerancia_entrada = @tolerancia_entrada,tolerancia_retardo = @tolerancia_retardo,ret_para_falta = @ret_para_falta,tiempo_entre_chk = @tiempo_entre_chk,CLAVE_AUSENTISMO = @CLAVE_AUSENTISMO,CLAVE_RETARDOS = @CLAVE_RETARDOS,CLAVE_HRS_EXTRA = @CLAVE_HRS_EXTRA,CLAVE_PRIMA_DOM = @CLAVE_PRIMA_DOM,CLAVE_DIAS_FEST = @CLAVE_DIAS_FEST,CLAVE_OMISION = @CLAVE_OMISION,ID_LECTOR = @ID_LECTOR,ip = @ip,puerto = @puerto,msj_personal = @msj_personal,msj_vencimiento = @msj_vencimiento,msj_cumpleanios = @msj_cumpleanios,msj_aniversario = @msj_aniversario,dias_anticipa=@dias_anticipa, HORAS_CORTEDIA = @horascortedia, driver_lector = @driverlector, desc_reloj = @desc_reloj, mostrar_registros = @mostrar_registros, modelo_lector = @modelo_lector, tomar_fecha = @tomar_fecha, enter_automatico = @enter_automatico, digitos_clave = @digitos_clave, HABILITAR_CONEC = @HABILITAR_CONEC, PC_RELOJ = @PC_RELOJ, PC_IP = @PC_IP, NOMBRE_SQL = @NOMBRE_SQL, USUARIO_SQL = @USUARIO_SQL, PASS_SQL = @PASS_SQL, BASE_DATOS = @BASE_DATOS, reloj_activado = @reloj_activo, nombre_pc = @nombre_pc, origen_salida = @origen_salida, VERIFICA_CONEXION = @VERIFICA_CONEXION, VERIFICA_TIEMPO = @VERIFICA_TIEMPO, TIEMPO_MENSAJES = @TIEMPO_MENSAJES, MENSAJE_SALIDA = @MENSAJE_SALIDA, msj_festividades = @msj_festividades, origen_operacion = @origen_operacion, TRANSFER_AUTO = @transfer_auto, TRANSFER_HORAS = @transfer_horas, HORARIO_NOCTURNO = @horario_nocturno where (CLAVE_RELOJ=@WHERE_CLAVE_RELOJ) and (clave_empresa =@WHERE_CLAVE_EMPRESA)"
            ' The last two names and values feed the WHERE clause; the rest follow the SET order
            ' one to one.
            res = ExecuteNonQuery(SQL, New String() {"@CLAVE_RELOJ", "@mensaje", "@tolerancia_entrada", "@tolerancia_retardo", "@ret_para_falta", "@tiempo_entre_chk", "@CLAVE_AUSENTISMO", "@CLAVE_RETARDOS", "@CLAVE_HRS_EXTRA", "@CLAVE_PRIMA_DOM", "@CLAVE_DIAS_FEST", "@CLAVE_OMISION", "@ID_LECTOR", "@ip", "@puerto", "@msj_personal", "@msj_vencimiento", "@msj_cumpleanios", "@msj_aniversario", "@dias_anticipa", "@horascortedia", "@driverlector", "@desc_reloj", "@mostrar_registros", "@modelo_lector", "@tomar_fecha", "@enter_automatico", "@digitos_clave", "@HABILITAR_CONEC", "@PC_RELOJ", "@PC_IP", "@NOMBRE_SQL", "@USUARIO_SQL", "@PASS_SQL", "@BASE_DATOS", "@reloj_activo", "@nombre_pc", "@origen_salida", "@VERIFICA_CONEXION", "@VERIFICA_TIEMPO", "@TIEMPO_MENSAJES", "@MENSAJE_SALIDA", "@msj_festividades", "@origen_operacion", "@transfer_auto", "@transfer_horas", "@horario_nocturno", "@WHERE_CLAVE_RELOJ", "@WHERE_CLAVE_EMPRESA"},
                                              New Object() {RelojInfo.Clave, RelojInfo.Mensaje, RelojInfo.ToleranciaEntrada, RelojInfo.ToleranciaRetardo, RelojInfo.RetardosFalta, RelojInfo.TiempoEntreChecada, RelojInfo.ClaveAusentismos, RelojInfo.ClaveRetardos, RelojInfo.ClaveHorasExtras, RelojInfo.ClavePrimaDominical, RelojInfo.ClaveFestivo, RelojInfo.ClaveOmision, RelojInfo.IdLector, RelojInfo.Ip, RelojInfo.Puerto, RelojInfo.ShowMensajePersonal, RelojInfo.ShowMensajeVencimiento, RelojInfo.ShowMensajeCumpleanios, RelojInfo.ShowMensajeAniversario, RelojInfo.VencimientoDiasAnticipo, RelojInfo.HorasCorteDia, RelojInfo.DriverLector, RelojInfo.DescripcionReloj.Trim, RelojInfo.MostrarRegistros, RelojInfo.ModeloLector, RelojInfo.TomarFecha, RelojInfo.EnterAuto, RelojInfo.DigitosClave, RelojInfo.HabilitaConec, RelojInfo.PcReloj, RelojInfo.PcIP, RelojInfo.NombreSQL, RelojInfo.UsuarioSQL, RelojInfo.PassSQL, RelojInfo.BaseDatos, RelojInfo.Reloj_Activo, RelojInfo.Nombre_Pc, RelojInfo.OrigenSalida, RelojInfo.Verifica_Conexcion, RelojInfo.Verifica_Tiempo, RelojInfo.Tiempo_Mensajes, RelojInfo.Mensaje_Salida, RelojInfo.ShowMensajeFestividades, RelojInfo.Origen_Operacion, RelojInfo.Transfer_auto, RelojInfo.Transfer_Horas, RelojInfo.Horario_Nocturno, RelojInfo.Clave.Trim, RelojInfo.ClaveEmpresa.Trim})
            Return res
        Catch ex As Exception
            Throw New Exception("UpdateConfiguracion: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deletes the configuration row with this ID, whatever its company, and returns the
    ''' ExecuteNonQuery result.
    ''' </summary>
    Public Function DeleteConfiguracion(ByVal RelojId As Integer) As Integer
        Try
            Dim res As Integer
            Dim SQL As String = "delete from dbRECONFIG where (ID=@ID)"
            res = ExecuteNonQuery(SQL, New String() {"@ID"},
                                  New Object() {RelojId})
            Return res
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function
    ''' <summary>
    ''' Deletes only when both the ID and the trimmed company match, so an ID belonging to another
    ''' company deletes nothing.
    ''' </summary>
    Public Function DeleteConfiguracionByEmpresa(ByVal empresa As String, ByVal RelojId As Integer) As Integer
        Try
            Dim res As Integer
            Dim SQL As String = "delete from dbRECONFIG where (clave_empresa = @EMPRESA) and (ID=@ID)"
            res = ExecuteNonQuery(SQL, New String() {"@ID", "@EMPRESA"},
                                  New Object() {RelojId, empresa.Trim})
            Return res
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function
    ''' <summary>
    ''' Loads the first dbRECONFIG row for a clock key into a new CLS_RelojInfo, or returns Nothing
    ''' when no row matches.
    ''' </summary>
    Public Function GetConfiguracionReloj(ByVal ClaveReloj As String) As CLS_RelojInfo
        Dim SQL As String
        Dim keys As String()
        Dim values As Object()
        Dim result As New DataTable
        Dim dr As DataRow
        Dim col As CLS_RelojInfo = Nothing
        Try
            ' The filter is on the clock key alone with no ORDER BY, so if two companies use the
            ' same key, which row comes first is up to the server.
            SQL = "select * from dbRECONFIG where (CLAVE_RELOJ=@CLAVE_RELOJ);"
            keys = {"@CLAVE_RELOJ"}
            values = {ClaveReloj}
            result = ExecuteDatatable(SQL, keys, values)
            If (result IsNot Nothing AndAlso result.Rows.Count > 0) Then
                dr = result.Rows(0)

                col = New CLS_RelojInfo()
                With col
                    .Id = dr("ID")
                    ' Clave is copied from the argument rather than the column, so the object
                    ' carries the caller's spelling of the key.
                    .Clave = ClaveReloj
                    .Mensaje = dr("mensaje").ToString()
                    .ToleranciaEntrada = dr("tolerancia_entrada")
                    .ToleranciaRetardo = dr("tolerancia_retardo")
                    .RetardosFalta = dr("ret_para_falta")
                    .TiempoEntreChecada = dr("tiempo_entre_chk")
                    .ClaveEmpresa = dr("CLAVE_EMPRESA").ToString()
                    .ClaveAusentismos = dr("CLAVE_AUSENTISMO").ToString()
                    .ClaveRetardos = dr("CLAVE_RETARDOS").ToString()
                    .ClaveHorasExtras = dr("CLAVE_HRS_EXTRA").ToString()
                    .ClavePrimaDominical = dr("CLAVE_PRIMA_DOM").ToString()
                    .ClaveFestivo = dr("CLAVE_DIAS_FEST").ToString()
                    .ClaveOmision = dr("CLAVE_OMISION").ToString()
                    .IdLector = dr("ID_LECTOR")
                    .Ip = dr("ip").ToString()
                    .Puerto = dr("puerto").ToString()
                    ' IIf evaluates both of its arguments, so the column is read either way; the
                    ' property gets the column value, or 0 when it is DBNull.
                    .ShowMensajePersonal = IIf(Not IsDBNull(dr("msj_personal")), dr("msj_personal"), 0)
                    .ShowMensajeVencimiento = IIf(Not IsDBNull(dr("msj_vencimiento")), dr("msj_vencimiento"), 0)
                    .ShowMensajeCumpleanios = IIf(Not IsDBNull(dr("msj_cumpleanios")), dr("msj_cumpleanios"), 0)
                    .ShowMensajeAniversario = IIf(Not IsDBNull(dr("msj_aniversario")), dr("msj_aniversario"), 0)
                    .ShowMensajeFestividades = IIf(Not IsDBNull(dr("msj_festividades")), dr("msj_festividades"), 0)
                    ' DBNull defaults differ per column: dias_anticipa falls back to 3 and
                    ' HORAS_CORTEDIA to 12, while the message flags above fall back to 0.
                    .VencimientoDiasAnticipo = IIf(Not IsDBNull(dr("dias_anticipa")), dr("dias_anticipa"), 3)
                    .HorasCorteDia = IIf(Not IsDBNull(dr("HORAS_CORTEDIA")), dr("HORAS_CORTEDIA"), 12)
                    ' From here on, columns are assigned without a DBNull check, unlike the IIf
                    ' group above, so their values go straight to the properties.
                    .DriverLector = dr("driver_lector")
                    .DescripcionReloj = dr("desc_reloj")
                    .MostrarRegistros = dr("mostrar_registros")
                    .ModeloLector = dr("modelo_lector")
                    .TomarFecha = dr("tomar_fecha")
                    .EnterAuto = dr("enter_automatico")
                    .DigitosClave = dr("DIGITOS_CLAVE")
                    .HabilitaConec = dr("HABILITAR_CONEC")
                    .PcReloj = dr("PC_RELOJ")
                    .PcIP = dr("PC_IP")
                    .NombreSQL = dr("NOMBRE_SQL")
                    .UsuarioSQL = dr("USUARIO_SQL")
                    .PassSQL = dr("PASS_SQL")
                    .BaseDatos = dr("BASE_DATOS")
                    .OrigenSalida = dr("ORIGEN_SALIDA")
                    .Verifica_Conexcion = dr("VERIFICA_CONEXION")
                    .Verifica_Tiempo = dr("VERIFICA_TIEMPO")
                    .Tiempo_Mensajes = dr("TIEMPO_MENSAJES")
                    .Mensaje_Salida = dr("MENSAJE_SALIDA")
                    .Origen_Operacion = dr("ORIGEN_OPERACION")
                    .Transfer_auto = dr("TRANSFER_AUTO")
                    .Transfer_Horas = dr("TRANSFER_HORAS")
                    .Horario_Nocturno = dr("HORARIO_NOCTURNO")
                End With
            End If
            Return col
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function
    ''' <summary>
    ''' Same mapping as GetConfiguracionReloj, but the row must match both the trimmed company key
    ''' and the trimmed clock key; it returns Nothing when there is no match.
    ''' </summary>
    Public Function GetConfiguracionRelojByEmpresa(ByVal empresa As String, ByVal ClaveReloj As String) As CLS_RelojInfo
        Dim SQL As String
        Dim keys As String()
        Dim values As Object()
        Dim result As New DataTable
        Dim dr As DataRow
        Dim col As CLS_RelojInfo = Nothing
        Try
            SQL = "select * from dbRECONFIG where (clave_empresa = @EMPRESA) and (CLAVE_RELOJ = @CLAVE_RELOJ);"
            keys = {"@EMPRESA", "@CLAVE_RELOJ"}
            values = {empresa.Trim, ClaveReloj.Trim}
            result = ExecuteDatatable(SQL, keys, values)
            If (result IsNot Nothing AndAlso result.Rows.Count > 0) Then
                dr = result.Rows(0)

                col = New CLS_RelojInfo()
                With col
                    .Id = dr("ID")
                    ' The query used the trimmed key, but the untrimmed argument is stored, so "
                    ' R1 " finds the row for 'R1' and keeps " R1 " in Clave.
                    .Clave = ClaveReloj
                    .Mensaje = dr("mensaje").ToString()
                    .ToleranciaEntrada = dr("tolerancia_entrada")
                    .ToleranciaRetardo = dr("tolerancia_retardo")
                    .RetardosFalta = dr("ret_para_falta")
                    .TiempoEntreChecada = dr("tiempo_entre_chk")
                    .ClaveAusentismos = dr("CLAVE_AUSENTISMO").ToString()
                    .ClaveRetardos = dr("CLAVE_RETARDOS").ToString()
                    .ClaveHorasExtras = dr("CLAVE_HRS_EXTRA").ToString()
                    .ClavePrimaDominical = dr("CLAVE_PRIMA_DOM").ToString()
                    .ClaveFestivo = dr("CLAVE_DIAS_FEST").ToString()
                    .ClaveOmision = dr("CLAVE_OMISION").ToString()
                    .IdLector = dr("ID_LECTOR")
                    .Ip = dr("ip").ToString()
                    .Puerto = dr("puerto").ToString()
                    .ShowMensajePersonal = IIf(Not IsDBNull(dr("msj_personal")), dr("msj_personal"), 0)
                    .ShowMensajeVencimiento = IIf(Not IsDBNull(dr("msj_vencimiento")), dr("msj_vencimiento"), 0)
                    .ShowMensajeCumpleanios = IIf(Not IsDBNull(dr("msj_cumpleanios")), dr("msj_cumpleanios"), 0)
                    .ShowMensajeAniversario = IIf(Not IsDBNull(dr("msj_aniversario")), dr("msj_aniversario"), 0)
                    .ShowMensajeFestividades = IIf(Not IsDBNull(dr("msj_festividades")), dr("msj_festividades"), 0)
                    .VencimientoDiasAnticipo = IIf(Not IsDBNull(dr("dias_anticipa")), dr("dias_anticipa"), 3)
                    .HorasCorteDia = IIf(Not IsDBNull(dr("HORAS_CORTEDIA")), dr("HORAS_CORTEDIA"), 12)
                    .DriverLector = dr("driver_lector")
                    .DescripcionReloj = dr("desc_reloj")
                    .MostrarRegistros = dr("mostrar_registros")
                    .ModeloLector = dr("modelo_lector")
                    .TomarFecha = dr("tomar_fecha")
                    .EnterAuto = dr("enter_automatico")
                    .DigitosClave = dr("DIGITOS_CLAVE")
                    .HabilitaConec = dr("HABILITAR_CONEC")
                    .PcReloj = dr("PC_RELOJ")
                    .PcIP = dr("PC_IP")
                    .NombreSQL = dr("NOMBRE_SQL")
                    .UsuarioSQL = dr("USUARIO_SQL")
                    .PassSQL = dr("PASS_SQL")
                    .BaseDatos = dr("BASE_DATOS")
                    .OrigenSalida = dr("ORIGEN_SALIDA")
                    .Verifica_Conexcion = dr("VERIFICA_CONEXION")
                    .Verifica_Tiempo = dr("VERIFICA_TIEMPO")
                    .Tiempo_Mensajes = dr("TIEMPO_MENSAJES")
                    .Mensaje_Salida = dr("MENSAJE_SALIDA")
                    .Origen_Operacion = dr("ORIGEN_OPERACION")
                    .Transfer_auto = dr("TRANSFER_AUTO")
                    .Transfer_Horas = dr("TRANSFER_HORAS")
                    .Horario_Nocturno = dr("HORARIO_NOCTURNO")
                End With
            End If
            Return col
        Catch ex As Exception
            ' This method prefixes errors with "DAL."; GetConfiguracionReloj rethrows the bare
            ' message.
            Throw New Exception("DAL.GetConfiguracionRelojByEmpresa: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets RELOJ_ACTIVADO and NOMBRE_PC on every dbRECONFIG row with this clock key, across all
    ''' companies, and returns the table ExecuteDatatable produces for the UPDATE.
    ''' </summary>
    Public Function GrabaRelojSelActivo(ByVal CveRel As String, Valor As String, ByVal NombrePc As String) As DataTable
        Try
            Dim commandString As String
            commandString = "update dbRECONFIG set RELOJ_ACTIVADO = @VALOR, " & _
                "NOMBRE_PC = @NOMBRE_PC " & _
                "where (clave_reloj = @CVEREL)"
            ' A Nothing NombrePc or CveRel is sent as an empty string, but Valor is trimmed
            ' directly, so it must not be Nothing.
            Dim dt As DataTable = ExecuteDatatable(commandString, New String() {"@VALOR", "@NOMBRE_PC", "@CVEREL"}, New Object() {Valor.Trim, If(NombrePc, ""), If(CveRel, "")})
            Return dt
        Catch ex As Exception
            Throw New Exception("GrabaRelojSelActivo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The UPDATE has no WHERE clause, so every row of dtRELOJSEL is given the same CLAVE.
    ''' </summary>
    Public Function GrabaRelojSeleccionado(ByVal CveRel As String) As DataTable
        Try
            Dim commandString As String
            commandString = "UPDATE dtRELOJSEL SET CLAVE = @CVEREL"
            Dim dt As DataTable = ExecuteDatatable(commandString, New String() {"@CVEREL"}, New Object() {CveRel.Trim})
            Return dt
        Catch ex As Exception
            Throw New Exception("GrabaRelojSeleccionado : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns every CLAVE row in dtRELOJSEL; after GrabaRelojSeleccionado they all hold the value
    ''' last written.
    ''' </summary>
    Public Function GetRelojSeleccionado() As DataTable
        Try
            Dim commandString As String
            commandString = "SELECT CLAVE FROM dtRELOJSEL"
            Dim dt As DataTable = ExecuteDatatable(commandString, Nothing, Nothing)
            Return dt
        Catch ex As Exception
            Throw New Exception("GetRelojSeleccionado : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns all configuration rows of every company, ordered by clock key, with no parameters.
    ''' </summary>
    Public Function GetConfiguracionesReloj() As DataTable
        Try
            Dim SQL As String
            SQL = "select * from dbRECONFIG order by clave_reloj"
            Dim dt As DataTable = ExecuteDatatable(SQL, Nothing, Nothing)
            Return dt
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function
    ''' <summary>
    ''' The value '*' disables the company filter through the OR test; for example "*" returns every
    ''' clock, while "E1" returns only rows whose CLAVE_EMPRESA is 'E1'.
    ''' </summary>
    Public Function GetConfiguracionesRelojByEmpresa(ByVal CveEmp As String) As DataTable
        Try
            Dim SQL As String
            SQL = "SELECT * FROM dbRECONFIG WHERE ((CLAVE_EMPRESA = @CVEEMP) OR (@CVEEMP = '*')) ORDER BY clave_reloj"
            Dim dt As DataTable = ExecuteDatatable(SQL, New String() {"@CVEEMP"}, New Object() {CveEmp.Trim})
            Return dt
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function
    ''' <summary>
    ''' Returns the company list from dbENC102, with cve153 renamed CLAVE and txt204 renamed
    ''' DESCRIPCION for the caller.
    ''' </summary>
    Public Function GetEmpresasReloj() As DataTable
        Try
            Dim SQL As String
            SQL = "SELECT cve153 AS CLAVE, txt204 AS DESCRIPCION FROM dbENC102 "
            Dim dt As DataTable = ExecuteDatatable(SQL, Nothing, Nothing)
            Return dt
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function
    ''' <summary>
    ''' "*" selects every configuration; any other value filters on reloj_activado.
    ''' </summary>
    Public Function GetConfiguracionesRelojActivos(ByVal Estado As String) As DataTable
        Try
            Dim SQL As String
            Dim dt As DataTable
            ' The test uses the untrimmed argument while the filter uses the trimmed one, so " *"
            ' takes the filter branch and then matches reloj_activado = '*'.
            If (Estado = "*") Then
                SQL = "select * from dbRECONFIG order by clave_reloj"
                dt = ExecuteDatatable(SQL, Nothing, Nothing)
            Else
                SQL = "select * from dbRECONFIG where (reloj_activado = @ESTADO) order by clave_reloj"
                dt = ExecuteDatatable(SQL, New String() {"@ESTADO"}, New Object() {Estado.Trim})
            End If
            Return dt
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function
    ''' <summary>
    ''' Inserts one check row into dbTBCHECA; in one case it also rewrites fecha_origen on an
    ''' earlier row so that both rows share the same origin date.
    ''' </summary>
    Public Function InsertRegistroChecada(ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            Dim res As Integer
            Dim SQL As String
            Dim pk As String() = Nothing
            Dim Values As Object() = Nothing
            ' VB And evaluates all three tests. For example, OrigenSal 1, Tipo 2 and IdUltEntrada
            ' 57 insert the new row with fecha_origen equal to Fecha, then set row 57's
            ' fecha_origen to that same Fecha. Any other mix takes the else branch.
            If (ChecadaInfo.OrigenSal = 1 And ChecadaInfo.Tipo = 2 And ChecadaInfo.IdUltEntrada <> 0) Then
                SQL = "insert into dbTBCHECA(CLAVE_TRABAJADOR,FECHA,fecha_origen,hora,tipo,descripcion,CLAVE_RELOJ,CLAVE_TURNO,CLAVE_TURNO_ORIGEN,autoriza,secuencia,clave_empresa) "
                SQL = SQL & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_origen,@hora,@tipo,@descripcion,@CLAVE_RELOJ,@CLAVE_TURNO,@CLAVE_TURNO_ORIGEN,@autoriza,@secuencia,@cveempresa)"
                pk = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_origen", "@hora", "@tipo", "@descripcion", "@CLAVE_RELOJ", "@CLAVE_TURNO", "@CLAVE_TURNO_ORIGEN", "@autoriza", "@secuencia", "cveempresa"}
                ' Dates are sent as text in MM/dd/yyyy HH:mm:ss form, so the server parses them,
                ' and CLAVE_TURNO_ORIGEN is always written as an empty string. ClaveLector is what
                ' lands in CLAVE_RELOJ.
                Values = {ChecadaInfo.ClaveTrabajador, ChecadaInfo.Fecha.ToString("MM/dd/yyyy HH:mm:ss"), ChecadaInfo.Fecha.ToString("MM/dd/yyyy HH:mm:ss"), ChecadaInfo.Hora, ChecadaInfo.Tipo, ChecadaInfo.Descripcion, ChecadaInfo.ClaveLector, ChecadaInfo.ClaveTurno, "", ChecadaInfo.Autoriza, ChecadaInfo.Secuencia, ChecadaInfo.ClaveEmpresa}
                res = ExecuteNonQuery(SQL, pk, Values)
                ' IdUltEntrada is an integer placed directly into the SQL text; only @fecha is
                ' passed as a parameter.
                SQL = "update dbTBCHECA set fecha_origen=@fecha where (id=" & ChecadaInfo.IdUltEntrada & ")"
                pk = {"@fecha"}
                Values = {ChecadaInfo.Fecha.ToString("MM/dd/yyyy HH:mm:ss")}
                ' res is overwritten here, so in this branch the method returns the update's
                ' result, not the insert's.
                res = ExecuteNonQuery(SQL, pk, Values)
            Else
                SQL = "insert into dbTBCHECA(CLAVE_TRABAJADOR,FECHA,fecha_origen,hora,tipo,descripcion,CLAVE_RELOJ,CLAVE_TURNO,CLAVE_TURNO_ORIGEN,autoriza,secuencia,clave_empresa) "
                SQL = SQL & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_origen,@hora,@tipo,@descripcion,@CLAVE_RELOJ,@CLAVE_TURNO,@CLAVE_TURNO_ORIGEN,@autoriza,@secuencia,@cveempresa)"
                pk = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_origen", "@hora", "@tipo", "@descripcion", "@CLAVE_RELOJ", "@CLAVE_TURNO", "@CLAVE_TURNO_ORIGEN", "@autoriza", "@secuencia", "cveempresa"}
                ' Outside the special case, fecha_origen comes from FechaOrigen rather than being
                ' copied from Fecha.
                Values = {ChecadaInfo.ClaveTrabajador, ChecadaInfo.Fecha.ToString("MM/dd/yyyy HH:mm:ss"), ChecadaInfo.FechaOrigen.ToString("MM/dd/yyyy HH:mm:ss"), ChecadaInfo.Hora, ChecadaInfo.Tipo, ChecadaInfo.Descripcion, ChecadaInfo.ClaveLector, ChecadaInfo.ClaveTurno, "", ChecadaInfo.Autoriza, ChecadaInfo.Secuencia, ChecadaInfo.ClaveEmpresa}
                res = ExecuteNonQuery(SQL, pk, Values)
            End If
            Return res
        Catch ex As Exception
            Throw New Exception("InsertRegistroChecada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same logic as InsertRegistroChecada, but against dbTBCHECA_CAP, with an extra
    ''' TRANSFER_REGISTRO column.
    ''' </summary>
    Public Function InsertRegistroChecada_Cap(ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            Dim res As Integer
            Dim SQL As String
            Dim pk As String() = Nothing
            Dim Values As Object() = Nothing
            If (ChecadaInfo.OrigenSal = 1 And ChecadaInfo.Tipo = 2 And ChecadaInfo.IdUltEntrada <> 0) Then
                SQL = "insert into dbTBCHECA_CAP(CLAVE_TRABAJADOR,FECHA,fecha_origen,hora,tipo,descripcion,CLAVE_RELOJ,CLAVE_TURNO,CLAVE_TURNO_ORIGEN,autoriza,secuencia,clave_empresa,TRANSFER_REGISTRO) "
                SQL = SQL & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_origen,@hora,@tipo,@descripcion,@CLAVE_RELOJ,@CLAVE_TURNO,@CLAVE_TURNO_ORIGEN,@autoriza,@secuencia,@cveempresa,@transfer)"
                pk = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_origen", "@hora", "@tipo", "@descripcion", "@CLAVE_RELOJ", "@CLAVE_TURNO", "@CLAVE_TURNO_ORIGEN", "@autoriza", "@secuencia", "@cveempresa", "@transfer"}
                ' Every captured row starts with TRANSFER_REGISTRO set to "NO" in both branches.
                Values = {ChecadaInfo.ClaveTrabajador, ChecadaInfo.Fecha.ToString("MM/dd/yyyy HH:mm:ss"), ChecadaInfo.Fecha.ToString("MM/dd/yyyy HH:mm:ss"), ChecadaInfo.Hora, ChecadaInfo.Tipo, ChecadaInfo.Descripcion, ChecadaInfo.ClaveLector, ChecadaInfo.ClaveTurno, "", ChecadaInfo.Autoriza, ChecadaInfo.Secuencia, ChecadaInfo.ClaveEmpresa, "NO"}
                res = ExecuteNonQuery(SQL, pk, Values)
                ' As in the dbTBCHECA path, the earlier _CAP row is found by the numeric id placed
                ' in the SQL text.
                SQL = "update dbTBCHECA_CAP set fecha_origen=@fecha where (id=" & ChecadaInfo.IdUltEntrada & ")"
                pk = {"@fecha"}
                Values = {ChecadaInfo.Fecha.ToString("MM/dd/yyyy HH:mm:ss")}
                res = ExecuteNonQuery(SQL, pk, Values)
            Else
                SQL = "insert into dbTBCHECA_CAP(CLAVE_TRABAJADOR,FECHA,fecha_origen,hora,tipo,descripcion,CLAVE_RELOJ,CLAVE_TURNO,CLAVE_TURNO_ORIGEN,autoriza,secuencia,clave_empresa,TRANSFER_REGISTRO) "
                SQL = SQL & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_origen,@hora,@tipo,@descripcion,@CLAVE_RELOJ,@CLAVE_TURNO,@CLAVE_TURNO_ORIGEN,@autoriza,@secuencia,@cveempresa,@transfer)"
                pk = {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_origen", "@hora", "@tipo", "@descripcion", "@CLAVE_RELOJ", "@CLAVE_TURNO", "@CLAVE_TURNO_ORIGEN", "@autoriza", "@secuencia", "cveempresa", "@transfer"}
                Values = {ChecadaInfo.ClaveTrabajador, ChecadaInfo.Fecha.ToString("MM/dd/yyyy HH:mm:ss"), ChecadaInfo.FechaOrigen.ToString("MM/dd/yyyy HH:mm:ss"), ChecadaInfo.Hora, ChecadaInfo.Tipo, ChecadaInfo.Descripcion, ChecadaInfo.ClaveLector, ChecadaInfo.ClaveTurno, "", ChecadaInfo.Autoriza, ChecadaInfo.Secuencia, ChecadaInfo.ClaveEmpresa, "NO"}
                res = ExecuteNonQuery(SQL, pk, Values)
            End If
            Return res
        Catch ex As Exception
            Throw New Exception("InsertRegistroChecada_Cap: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Opens an entry/exit pair in dbTBCHECADAS: Fecha goes to FECHA, FechaOrigen to fecha_entrada,
    ''' and Hora to hora_entrada.
    ''' </summary>
    Public Function InsertRegistroEntrada(ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            Dim res As Integer
            Dim SQL As String = "insert into dbTBCHECADAS(CLAVE_TRABAJADOR,FECHA,fecha_entrada,hora_entrada,secuencia) "
            SQL = SQL & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_entrada,@hora_entrada,@secuencia)"
            ' Unlike InsertRegistroChecada, the dates here are passed as Date values rather than
            ' preformatted strings.
            res = ExecuteNonQuery(SQL, New String() {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_entrada", "@hora_entrada", "@secuencia"},
                                  New Object() {ChecadaInfo.ClaveTrabajador, ChecadaInfo.Fecha, ChecadaInfo.FechaOrigen, ChecadaInfo.Hora, ChecadaInfo.Secuencia})
            Return res
        Catch ex As Exception
            Throw New Exception("InsertRegistroEntrada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as InsertRegistroEntrada, but against dbTBCHECADAS_CAP, with TRANSFER_REGISTRO set to
    ''' "NO".
    ''' </summary>
    Public Function InsertRegistroEntrada_Cap(ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            Dim res As Integer
            Dim SQL As String = "insert into dbTBCHECADAS_CAP(CLAVE_TRABAJADOR,FECHA,fecha_entrada,hora_entrada,secuencia,TRANSFER_REGISTRO) "
            SQL = SQL & "values (@CLAVE_TRABAJADOR,@FECHA,@fecha_entrada,@hora_entrada,@secuencia,@transferencia)"
            res = ExecuteNonQuery(SQL, New String() {"@CLAVE_TRABAJADOR", "@FECHA", "@fecha_entrada", "@hora_entrada", "@secuencia", "@transferencia"},
                                  New Object() {ChecadaInfo.ClaveTrabajador, ChecadaInfo.Fecha, ChecadaInfo.FechaOrigen, ChecadaInfo.Hora, ChecadaInfo.Secuencia, "NO"})
            Return res
        Catch ex As Exception
            Throw New Exception("InsertRegistroEntrada_Cap: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Completes a pair by writing Fecha and Hora into the exit columns of rows matching the worker
    ''' and Secuencia. If InsertRegistroEntrada has not created that pair, nothing is updated. If
    ''' several rows share the pair, all of them are updated.
    ''' </summary>
    Public Function InsertRegistroSalida(ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            Dim res As Integer
            Dim SQL As String = "update dbTBCHECADAS set fecha_salida=@fecha_salida, hora_salida=@hora_salida where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR)and(secuencia=@secuencia);"
            res = ExecuteNonQuery(SQL, New String() {"@CLAVE_TRABAJADOR", "@fecha_salida", "@hora_salida", "@secuencia"},
                                  New Object() {ChecadaInfo.ClaveTrabajador, ChecadaInfo.Fecha, ChecadaInfo.Hora, ChecadaInfo.Secuencia})
            Return res
        Catch ex As Exception
            Throw New Exception("InsertRegistroSalida: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does the same exit update on dbTBCHECADAS_CAP, so it pairs with InsertRegistroEntrada_Cap
    ''' rather than the plain entry method.
    ''' </summary>
    Public Function InsertRegistroSalida_Cap(ChecadaInfo As CLS_ChecadaInfo) As Integer
        Try
            Dim res As Integer
            Dim SQL As String = "update dbTBCHECADAS_CAP set fecha_salida=@fecha_salida, hora_salida=@hora_salida where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR)and(secuencia=@secuencia);"
            res = ExecuteNonQuery(SQL, New String() {"@CLAVE_TRABAJADOR", "@fecha_salida", "@hora_salida", "@secuencia"},
                                  New Object() {ChecadaInfo.ClaveTrabajador, ChecadaInfo.Fecha, ChecadaInfo.Hora, ChecadaInfo.Secuencia})
            Return res
        Catch ex As Exception
            Throw New Exception("InsertRegistroSalida_Cap: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the workers matching one key, each with personal data, assignment keys and photo
    ''' bytes; the result is an empty list when nothing matches, and can hold several entries if the
    ''' key repeats.
    ''' </summary>
    Public Function GetTrabajadoresActivos(ByVal ClaveTrabajador As String) As List(Of CLS_TrabajadorInfo)
        Try
            ' Source columns are renamed through aliases, for example cve107 to CLAVE_TRABAJADOR
            ' and fha90 to fecha_ingreso. Left joins keep a worker even when a related document is
            ' missing, which is why DBNull is handled below. DateAdd(dd, DateDiff(dd, 0, x), 0)
            ' drops the time, so a value at 17:45 compares as midnight of that day. Only rows with
            ' num_doc above 0, whose ingreso day is today or earlier, pass.
            Dim SQL As String = "SELECT kdx.cve107 as CLAVE_TRABAJADOR,kdx.txt91 as paterno,kdx.txt92 as materno,kdx.txt93 as nombre,kdx.fha90 as fecha_ingreso,kdx.foto,kdx.cve340 as compania, kdx.cve111 as sucursal, kdx.cve109 as depto, " & _
                                "kdx.cve110 as puesto, nomina.cve117 as TURNO, rh.fha146 as fecha_nacimiento,imss.txt110 as tipo_contrato " & _
                                "FROM dbENC77 kdx left join dbENC76 rh on (kdx.num76 = rh.num_doc) " & _
                                "                 left join dbENC70 imss on (kdx.num74 = imss.num_doc) " & _
                                "                 left join dbENC73 nomina on (kdx.num75 = nomina.num_doc) " & _
                                "WHERE (kdx.num_doc > 0) " & _
                                "     and (kdx.cve107 = @CLAVE_TRABAJADOR) " & _
                                "     and ((DateAdd(dd, DateDiff(dd, 0, kdx.fha90), 0)) <= (DateAdd(dd, DateDiff(dd, 0, GetDate()), 0)))"
            Dim dt As DataTable = ExecuteDatatable(SQL, New String() {"@CLAVE_TRABAJADOR"}, New Object() {ClaveTrabajador.Trim})
            Dim list As New List(Of CLS_TrabajadorInfo)
            Dim col As CLS_TrabajadorInfo
            If Not (dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each dr As DataRow In dt.Rows
                    col = New CLS_TrabajadorInfo()
                    ' The key is trimmed, so padded database values come back without trailing
                    ' spaces.
                    col.Clave = dr("CLAVE_TRABAJADOR").ToString.Trim
                    col.Nombre = IIf(Not IsDBNull(dr("nombre")), dr("nombre"), "")
                    col.Paterno = IIf(Not IsDBNull(dr("paterno")), dr("paterno"), "")
                    col.Materno = IIf(Not IsDBNull(dr("materno")), dr("materno"), "")
                    ' When a date is DBNull, Nothing leaves the property at the default Date value
                    ' rather than a real date.
                    col.FechaIngreso = IIf(Not IsDBNull(dr("fecha_ingreso")), dr("fecha_ingreso"), Nothing)
                    col.FechaNacimiento = IIf(Not IsDBNull(dr("fecha_nacimiento")), dr("fecha_nacimiento"), Nothing)
                    ' A missing contract type becomes "PERMANENTE" instead of an empty string.
                    col.TipoContratacion = IIf(Not IsDBNull(dr("tipo_contrato")), dr("tipo_contrato"), "PERMANENTE")
                    col.ClaveCompania = IIf(Not IsDBNull(dr("compania")), dr("compania"), "")
                    col.ClaveSucursal = IIf(Not IsDBNull(dr("sucursal")), dr("sucursal"), "")
                    col.ClaveDepartamento = IIf(Not IsDBNull(dr("depto")), dr("depto"), "")
                    col.ClavePuesto = IIf(Not IsDBNull(dr("puesto")), dr("puesto"), "")
                    col.ClaveTurno = IIf(Not IsDBNull(dr("TURNO")), dr("TURNO"), "")
                    If Not IsDBNull(dr("foto")) Then
                        ' The photo column is cast straight to a byte array; there is no image
                        ' decoding here.
                        col.Imagen = CType(dr("foto"), Byte())
                    Else
                        col.Imagen = Nothing
                    End If
                    list.Add(col)
                Next
            End If
            Return list
        Catch ex As Exception
            Throw New Exception("GetTrabajadoresActivos" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For each worker, returns the dbTBCHECA rows whose fecha equals that worker's latest fecha,
    ''' so a worker with two rows at the same latest time appears twice.
    ''' </summary>
    Public Function GetLastCheckInCkeckOut() As DataTable
        Try
            ' Everything after -- is a SQL comment, so neither the date condition nor the ORDER BY
            ' in this string takes effect, and rows come back in whatever order the server
            ' produces.
            Dim SQL As String = "SELECT t1.* FROM dbTBCHECA t1 WHERE t1.fecha=(SELECT MAX(t2.fecha) FROM dbTBCHECA t2 WHERE (t2.CLAVE_TRABAJADOR=t1.CLAVE_TRABAJADOR)) --and (t1.fecha<@fecha) ORDER BY t1.CLAVE_TRABAJADOR"
            Dim res As DataTable = ExecuteDatatable(SQL, Nothing, Nothing)
            Return res
        Catch ex As Exception
            Throw New Exception("GetLastCheckInCkeckOut" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the dbTRAHISCO rows holding this worker's latest fecha_final, with several rows when
    ''' they tie; a Nothing key is sent as an empty string.
    ''' </summary>
    Public Function GetLastContratosTable(ByVal CveTrab As String) As DataTable
        Try
            Dim SQL As String = "SELECT t1.* FROM dbTRAHISCO t1 WHERE t1.fecha_final=(SELECT MAX(t2.fecha_final) FROM dbTRAHISCO t2 WHERE (t2.CLAVE_TRABAJADOR=t1.CLAVE_TRABAJADOR)) " & _
                                "      and (t1.clave_trabajador = @CVETRAB)" & _
                                "ORDER BY t1.CLAVE_TRABAJADOR"
            Dim res As DataTable = ExecuteDatatable(SQL, New String() {"@CVETRAB"}, New Object() {If(CveTrab, "")})
            Return res
        Catch ex As Exception
            Throw New Exception("GetLastContratos" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists check rows for one clock, joined with worker names, newest id first; MostrarRegistros
    ''' picks the time window and the result is limited to workers whose cve343 is 'SI'.
    ''' </summary>
    Public Function GetMovimientosDia(ByVal ClaveReloj As String, ByVal MostrarRegistros As Integer) As DataTable
        Try
            Dim SQL As String
            ' The year and month come from the client clock at the moment of the call, not from
            ' the database.
            Dim anio As Integer = Now.Year
            Dim mes_a As Integer = Now.Month
            Dim mes_s As Integer
            ' Months are grouped into pairs that start on an odd month; for example August gives
            ' mes_a 7 and mes_s 8, and November gives 11 and 12.
            If (mes_a = 1 Or mes_a = 2) Then
                mes_a = 1
                mes_s = 2
            ElseIf (mes_a = 3 Or mes_a = 4) Then
                mes_a = 3
                mes_s = 4
            ElseIf (mes_a = 5 Or mes_a = 6) Then
                mes_a = 5
                mes_s = 6
            ElseIf (mes_a = 7 Or mes_a = 8) Then
                mes_a = 7
                mes_s = 8
            ElseIf (mes_a = 9 Or mes_a = 10) Then
                mes_a = 9
                mes_s = 10
            ElseIf (mes_a = 11 Or mes_a = 12) Then
                mes_a = 11
                mes_s = 12
            End If
            ' Mode 0 shows the whole current year.
            If (MostrarRegistros = 0) Then
                SQL = "select r.id, r.clave_trabajador, " & _
                                " rtrim(t.txt91)+' '+rtrim(t.txt92)+' '+rtrim(t.txt93) as nombre_completo, " & _
                                " r.tipo, r.fecha as fecha, r.hora " & _
                                "from dbTBCHECA r inner join dbENC77 t ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_trabajador and" & _
                                "                                           t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_empresa " & _
                                " where (year(r.fecha) = " & anio & ") and" & _
                                "        (r.clave_reloj = @CLAVE_RELOJ) and" & _
                                "        (t.cve343 = 'SI') " & _
                                " order by r.id DESC "
            End If
            ' Mode 1 shows the two-month pair that contains the current month, within the current
            ' year.
            If (MostrarRegistros = 1) Then
                SQL = "select r.id, r.clave_trabajador, " & _
                                " rtrim(t.txt91)+' '+rtrim(t.txt92)+' '+rtrim(t.txt93) as nombre_completo, " & _
                                " r.tipo, r.fecha as fecha, r.hora " & _
                                "from dbTBCHECA r inner join dbENC77 t ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_trabajador and" & _
                                "                                           t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_empresa " & _
                                " where (year(r.fecha) = " & anio & ") and" & _
                                "        ((month(r.fecha) = " & mes_a & ") or (month(r.fecha) = " & mes_s & ")) and" & _
                                "        (r.clave_reloj = @CLAVE_RELOJ) and" & _
                                "        (t.cve343 = 'SI') " & _
                                " order by r.id DESC "
            End If
            ' Mode 2 shows only mes_a, the odd month of the pair, so in August it lists July's
            ' rows.
            If (MostrarRegistros = 2) Then
                SQL = "select r.id, r.clave_trabajador, " & _
                                " rtrim(t.txt91)+' '+rtrim(t.txt92)+' '+rtrim(t.txt93) as nombre_completo, " & _
                                " r.tipo, r.fecha as fecha, r.hora " & _
                                "from dbTBCHECA r inner join dbENC77 t ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_trabajador and" & _
                                "                                           t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_empresa " & _
                                " where (year(r.fecha) = " & anio & ") and" & _
                                "        (month(r.fecha) = " & mes_a & ") and" & _
                                "        (r.clave_reloj = @CLAVE_RELOJ) and" & _
                                "        (t.cve343 = 'SI') " & _
                                " order by r.id DESC "
            End If
            ' Mode 3 shows every row from the most recent day on which this clock recorded any
            ' check, whatever the year, comparing date parts only.
            If (MostrarRegistros = 3) Then
                SQL = "select r.id, r.clave_trabajador, " & _
                                " rtrim(t.txt91)+' '+rtrim(t.txt92)+' '+rtrim(t.txt93) as nombre_completo, " & _
                                " r.tipo, r.fecha as fecha, r.hora " & _
                                "from dbTBCHECA r inner join dbENC77 t ON t.cve107 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_trabajador and" & _
                                "                                           t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = r.clave_empresa " & _
                                " where(DateAdd(dd, DateDiff(dd, 0, r.fecha), 0)) = (select DateAdd(dd, DateDiff(dd, 0, max(fecha)), 0) from dbTBCHECA where (clave_reloj = @CLAVE_RELOJ)) and" & _
                                "       (r.clave_reloj = @CLAVE_RELOJ) and" & _
                                "       (t.cve343 = 'SI') " & _
                                " order by r.id DESC "
            End If
            ' All modes use one parameter, trimmed once; mode 3 references it twice, in the
            ' subquery and in the outer filter.
            Dim dt As DataTable = ExecuteDatatable(SQL, New String() {"@CLAVE_RELOJ"}, New Object() {ClaveReloj.Trim})
            Return dt
        Catch ex As Exception
            Throw New Exception("GetMovimientosDia" & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses a stored procedure for the same kind of listing, passing the trimmed clock key and
    ''' MostrarRegistros; the procedure itself decides what each mode returns.
    ''' </summary>
    Public Function GetMovimientosDiaRelojChecador(ByVal ClaveReloj As String, ByVal MostrarRegistros As Integer) As DataTable
        Dim connection As SqlConnection = Nothing
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_GetMovimientosDiaRelojChecador_"

            command.Parameters.AddWithValue("@CLAVE_RELOJ", ClaveReloj.Trim)
            command.Parameters.AddWithValue("@MOSTRAR_REGISTROS", MostrarRegistros)

            adapter = New SqlDataAdapter(command)
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return result
        Catch ex As Exception
            If connection IsNot Nothing Then connection.Dispose()
            Throw New Exception("GetMovimientosDiaRelojChecador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Procedure version for the _CAP data, using sp_REL_GetMovimientosDiaRelojChecadorCap_ with
    ''' the same two parameters.
    ''' </summary>
    Public Function GetMovimientosDiaRelojChecador_Cap(ByVal ClaveReloj As String, ByVal MostrarRegistros As Integer) As DataTable
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_GetMovimientosDiaRelojChecadorCap_"
            command.Parameters.AddWithValue("@CLAVE_RELOJ", ClaveReloj.Trim)
            command.Parameters.AddWithValue("@MOSTRAR_REGISTROS", MostrarRegistros)
            adapter = New SqlDataAdapter(command)
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return result
        Catch ex As Exception
            Throw New Exception("GetMovimientosDiaRelojChecador_Cap : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the single latest dbTBCHECA row for a worker in a company, newest fecha first with
    ''' higher secuencia breaking ties, or Nothing when there is none.
    ''' </summary>
    Public Function GetLastCheckInCkeckOutByTrabajador(ByVal TrabajadorInfo As CLS_TrabajadorInfo) As CLS_ChecadaInfo
        Try
            Dim SQL As String = "select top 1 * from dbTBCHECA where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR) and (clave_empresa = @CLAVE_EMPRESA) order by fecha desc,secuencia desc;"
            ' A Nothing worker key or company key is sent as an empty string, which then matches
            ' only rows that store an empty value.
            Dim dt As DataTable = ExecuteDatatable(SQL, New String() {"@CLAVE_TRABAJADOR", "@CLAVE_EMPRESA"}, New Object() {If(TrabajadorInfo.Clave, ""), If(TrabajadorInfo.ClaveCompania, "")})
            Dim col As CLS_ChecadaInfo = Nothing
            If Not (dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                Dim dr As DataRow = dt.Rows(0)
                col = New CLS_ChecadaInfo()
                col.ClaveTrabajador = IIf(Not IsDBNull(dr("CLAVE_TRABAJADOR")), dr("CLAVE_TRABAJADOR"), "")
                col.Fecha = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Nothing)
                ' When fecha_origen is DBNull, FechaOrigen falls back to the row's fecha.
                col.FechaOrigen = IIf(Not IsDBNull(dr("fecha_origen")), dr("fecha_origen"), dr("fecha"))
                ' Other nulls get fixed defaults: hora "00:00:00", tipo 1, secuencia 0, and empty
                ' strings for the text fields.
                col.Hora = IIf(Not IsDBNull(dr("hora")), dr("hora"), "00:00:00")
                col.Tipo = IIf(Not IsDBNull(dr("tipo")), dr("tipo"), 1)
                col.ClaveLector = IIf(Not IsDBNull(dr("CLAVE_RELOJ")), dr("CLAVE_RELOJ"), "")
                col.Secuencia = IIf(Not IsDBNull(dr("secuencia")), dr("secuencia"), 0)
                col.Autoriza = IIf(Not IsDBNull(dr("autoriza")), dr("autoriza"), "")
                col.Descripcion = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")
            End If
            Return col
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the latest dbTBCHECA row for a worker and company on or before the calendar day of
    ''' ChecadaInfo.Fecha, or Nothing when there is none.
    ''' </summary>
    Public Function GetLastCheckInCkeckOutByTrabajadorByFecha(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal ChecadaInfo As CLS_ChecadaInfo, ByVal ClaveReloj As String) As CLS_ChecadaInfo
        Try
            Dim SQL As String
            Dim keys As String() = New String() {"@CLAVE_TRABAJADOR", "@CLAVE_EMPRESA"}
            Dim values As Object() = New Object() {If(TrabajadorInfo.Clave, ""), If(TrabajadorInfo.ClaveCompania, "")}
            ' The cutoff day is written into the SQL as a MM/dd/yyyy literal, and both sides are
            ' truncated to whole days, so a check at 23:59 on that day still qualifies. Ties on
            ' fecha are broken by hora, not secuencia.
            SQL = String.Format("select top 1 * from dbTBCHECA where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR) and (clave_empresa = @CLAVE_EMPRESA) and (DATEADD(dd,0,DATEDIFF(dd,0,fecha)) <= DATEADD(dd,0,DATEDIFF(dd,0,'{0}'))) order by fecha desc,hora desc;", ChecadaInfo.Fecha.ToString("MM/dd/yyyy"))
            Dim result As DataTable = ExecuteDatatable(SQL, keys, values)
            Dim res As CLS_ChecadaInfo = Nothing
            If Not (result Is Nothing) AndAlso (result.Rows.Count > 0) Then
                Dim dr As DataRow = result.Rows(0)
                res = New CLS_ChecadaInfo()
                res.ClaveTrabajador = IIf(Not IsDBNull(dr("CLAVE_TRABAJADOR")), dr("CLAVE_TRABAJADOR"), "")
                res.Fecha = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Nothing)
                res.FechaOrigen = IIf(Not IsDBNull(dr("fecha_origen")), dr("fecha_origen"), dr("fecha"))
                res.Hora = IIf(Not IsDBNull(dr("hora")), dr("hora"), "00:00:00")
                res.Tipo = IIf(Not IsDBNull(dr("tipo")), dr("tipo"), 1)
                ' ClaveLector is set from the ClaveReloj argument rather than from the row's
                ' CLAVE_RELOJ, so the result carries the caller's clock even if the row came from
                ' another one.
                res.ClaveLector = ClaveReloj.Trim
                res.Secuencia = IIf(Not IsDBNull(dr("secuencia")), dr("secuencia"), 0)
                res.Autoriza = IIf(Not IsDBNull(dr("autoriza")), dr("autoriza"), "")
                res.Descripcion = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")
            End If
            Return res
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as GetLastCheckInCkeckOutByTrabajadorByFecha, but read from dbTBCHECA_CAP.
    ''' </summary>
    Public Function GetLastCheckInCkeckOutByTrabajadorByFecha_Cap(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal ChecadaInfo As CLS_ChecadaInfo, ByVal ClaveReloj As String) As CLS_ChecadaInfo
        Try
            Dim SQL As String
            Dim keys As String() = New String() {"@CLAVE_TRABAJADOR", "@CLAVE_EMPRESA"}
            Dim values As Object() = New Object() {If(TrabajadorInfo.Clave, ""), If(TrabajadorInfo.ClaveCompania, "")}
            SQL = String.Format("select top 1 * from dbTBCHECA_CAP where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR) and (clave_empresa = @CLAVE_EMPRESA) and (DATEADD(dd,0,DATEDIFF(dd,0,fecha)) <= DATEADD(dd,0,DATEDIFF(dd,0,'{0}'))) order by fecha desc,hora desc;", ChecadaInfo.Fecha.ToString("MM/dd/yyyy"))
            Dim result As DataTable = ExecuteDatatable(SQL, keys, values)
            Dim res As CLS_ChecadaInfo = Nothing
            If Not (result Is Nothing) AndAlso (result.Rows.Count > 0) Then
                Dim dr As DataRow = result.Rows(0)
                res = New CLS_ChecadaInfo()
                res.ClaveTrabajador = IIf(Not IsDBNull(dr("CLAVE_TRABAJADOR")), dr("CLAVE_TRABAJADOR"), "")
                res.Fecha = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Nothing)
                res.FechaOrigen = IIf(Not IsDBNull(dr("fecha_origen")), dr("fecha_origen"), dr("fecha"))
                res.Hora = IIf(Not IsDBNull(dr("hora")), dr("hora"), "00:00:00")
                res.Tipo = IIf(Not IsDBNull(dr("tipo")), dr("tipo"), 1)
                res.ClaveLector = ClaveReloj.Trim
                res.Secuencia = IIf(Not IsDBNull(dr("secuencia")), dr("secuencia"), 0)
                res.Autoriza = IIf(Not IsDBNull(dr("autoriza")), dr("autoriza"), "")
                res.Descripcion = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")
            End If
            Return res
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the latest row on or before the day of ChecadaInfo.Fecha whose tipo is chosen from
    ''' ChecadaInfo.Tipo, or Nothing when there is none.
    ''' </summary>
    Public Function GetLastCheckInCkeckOutByTrabajadorTipoByFecha(ByVal TrabajadorInfo As CLS_TrabajadorInfo, ByVal ChecadaInfo As CLS_ChecadaInfo) As CLS_ChecadaInfo
        Try
            Dim SQL As String
            Dim keys As String() = New String() {"@CLAVE_TRABAJADOR", "@CLAVE_EMPRESA"}
            Dim values As Object() = New Object() {If(TrabajadorInfo.Clave, ""), If(TrabajadorInfo.ClaveCompania, "")}
            ' The searched tipo is derived from the input: Tipo 2 searches for tipo 1, and any
            ' other value, including 1, searches for tipo 2. Both the date and the tipo are
            ' formatted into the SQL text.
            SQL = String.Format("select top 1 * from dbTBCHECA where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR) and (clave_empresa = @CLAVE_EMPRESA) and tipo={1} and (DATEADD(dd,0,DATEDIFF(dd,0,fecha)) <= DATEADD(dd,0,DATEDIFF(dd,0,'{0}'))) order by fecha desc,hora desc;", ChecadaInfo.Fecha.ToString("MM/dd/yyyy"), CStr(IIf(ChecadaInfo.Tipo = 2, 1, 2)))
            Dim result As DataTable = ExecuteDatatable(SQL, keys, values)
            Dim res As CLS_ChecadaInfo = Nothing
            If Not (result Is Nothing) AndAlso (result.Rows.Count > 0) Then
                Dim dr As DataRow = result.Rows(0)
                res = New CLS_ChecadaInfo()
                res.ClaveTrabajador = IIf(Not IsDBNull(dr("CLAVE_TRABAJADOR")), dr("CLAVE_TRABAJADOR"), "")
                res.Fecha = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Nothing)
                res.FechaOrigen = IIf(Not IsDBNull(dr("fecha_origen")), dr("fecha_origen"), dr("fecha"))
                res.Hora = IIf(Not IsDBNull(dr("hora")), dr("hora"), "00:00:00")
                res.Tipo = IIf(Not IsDBNull(dr("tipo")), dr("tipo"), 1)
                ' Unlike the ByFecha variants, ClaveLector here comes from the row's own
                ' CLAVE_RELOJ.
                res.ClaveLector = IIf(Not IsDBNull(dr("CLAVE_RELOJ")), dr("CLAVE_RELOJ"), "")
                res.Secuencia = IIf(Not IsDBNull(dr("secuencia")), dr("secuencia"), 0)
                res.Autoriza = IIf(Not IsDBNull(dr("autoriza")), dr("autoriza"), "")
                res.Descripcion = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")
            End If
            Return res
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the mensaje of the first active dbTRAMENSA row for the worker whose day range covers
    ''' today, or Nothing when none applies.
    ''' </summary>
    Public Function GetPersonalMessageByTrabajador(ByVal TrabajadorInfo As CLS_TrabajadorInfo) As String
        Try
            ' Today's date on the client, as MM/dd/yyyy, fills both {0} slots. With time stripped
            ' from both bounds, a message whose range ends today still matches, and only estatus 1
            ' rows count.
            Dim SQL As String = String.Format("select * from dbTRAMENSA where (CLAVE_TRABAJADOR=@CLAVE_TRABAJADOR)" & _
                                              "and(dateadd(dd,datediff(dd,0,fecha_inicial),0)<='{0}')" & _
                                              "and(dateadd(dd,datediff(dd,0,fecha_final),0)>='{0}')" & _
                                              "and(estatus=1);", Format(Now.Date, "MM/dd/yyyy"))
            ' The worker key is trimmed directly, so TrabajadorInfo.Clave must not be Nothing.
            Dim result As DataTable = ExecuteDatatable(SQL, New String() {"@CLAVE_TRABAJADOR"}, New Object() {TrabajadorInfo.Clave.Trim})
            Dim res As String
            If Not (result Is Nothing) AndAlso (result.Rows.Count > 0) Then
                Dim dr As DataRow = result.Rows(0)
                res = dr("mensaje").ToString()
                Return res
            End If
        Catch ex As Exception
            Throw ex
        End Try
        ' Reached only when no row matched, because a found message returns from inside the Try.
        Return Nothing
    End Function
    ''' <summary>
    ''' Lists the id and worker key of every dbtbcheca row, ordered by worker key.
    ''' </summary>
    Public Function GetTrabTBCHECA() As DataTable
        Try
            Dim SQL As String
            SQL = "select id, clave_trabajador from dbtbcheca order by clave_trabajador"
            Dim dt As DataTable = ExecuteDatatable(SQL, Nothing, Nothing)
            Return dt
        Catch ex As Exception
            Throw New Exception("GetTrabTBCHECA : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deletes one dbTBCHECA row by its ID and returns the ExecuteNonQuery result.
    ''' </summary>
    Public Function DeleteTrabTBCHECA(ByVal IdReg As Integer) As Integer
        Try
            Dim res As Integer
            Dim SQL As String = "delete from dbTBCHECA where (ID=@ID)"
            res = ExecuteNonQuery(SQL, New String() {"@ID"},
                                  New Object() {IdReg})
            Return res
        Catch ex As Exception
            Throw New Exception(ex.Message & "")
        End Try
    End Function
    ''' <summary>
    ''' Returns the ID of the first dbFESTIVOS row whose mes and dia match the date, ignoring the
    ''' year, or 0 when there is none.
    ''' </summary>
    Public Function GetIDImagenFestivosByFecha(ByVal Fecha As Date) As Integer
        Try
            Dim res As Integer = 0
            ' Month and day are placed into the SQL as integers; for a date of 16 September the
            ' filter becomes mes = 9 AND dia = 16. String.Format receives no arguments here, so it
            ' returns the text unchanged.
            Dim SQL As String = String.Format("SELECT ID FROM dbFESTIVOS WHERE (mes = " & Fecha.Month & ") AND (dia = " & Fecha.Day & ")")
            Dim dt As DataTable = ExecuteDatatable(SQL, Nothing, Nothing)
            If Not (dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                Dim dr As DataRow = dt.Rows(0)
                res = dr("ID")
            End If
            Return res
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the worker, with the given txt143 value in dbENC76, has at least one
    ''' dbTRABFAMI row with parentesco 'HIJO(A)' and finado 'NO'. Inner joins mean that a worker
    ''' missing either related record gives False.
    ''' </summary>
    Public Function GetProcedeDiaMDiaP(ByVal ClaveTrabajador As String, ByVal Sexo As String) As Boolean
        Try
            Dim SQL As String
            Dim Res As Boolean = False
            SQL = String.Format("SELECT * FROM dbENC77 T INNER JOIN dbENC76 RH " & _
                                "ON T.num76 = RH.NUM_DOC " & _
                                "INNER JOIN dbTRABFAMI TF " & _
                                "ON T.cve107 = TF.CLAVE_TRABAJADOR " & _
                                "WHERE (T.cve107 = @CLAVE_TRABAJADOR) " & _
                                "AND (RH.txt143 = @SEXO) " & _
                                "AND (RTRIM(TF.parentesco) = 'HIJO(A)') " & _
                                "AND (RTRIM(TF.finado) = 'NO')")
            Dim dt As DataTable = ExecuteDatatable(SQL, New String() {"@CLAVE_TRABAJADOR", "@SEXO"}, New Object() {ClaveTrabajador.Trim, Sexo.Trim})
            If Not (dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                Res = True
            End If
            Return Res
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Calls sp_REL_GetFechasTransferencia_ with the clock's trimmed company key, trimmed clock key
    ''' and Transfer_Horas, and returns the procedure's first result set.
    ''' </summary>
    Public Function LoadTransferencia(ByVal mReloj As CLS_RelojInfo) As DataTable
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_GetFechasTransferencia_"
            command.Parameters.AddWithValue("@CVEEMPRESA", mReloj.ClaveEmpresa.Trim)
            command.Parameters.AddWithValue("@CVERELOJ", mReloj.Clave.Trim)
            command.Parameters.AddWithValue("@HORAS", mReloj.Transfer_Horas)
            adapter = New SqlDataAdapter(command)
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return result
        Catch ex As Exception
            Throw New Exception("DAL.LoadTransferencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calls sp_REL_TransferenciaChecadas_ for one clock, company and date, and returns whatever
    ''' the procedure selects. A caller can feed it dates taken from the table LoadTransferencia
    ''' returns.
    ''' </summary>
    Public Function TransferenciaChecadas(ByVal mReloj As CLS_RelojInfo, ByVal Fecha As Date) As DataTable
        Dim connection As SqlConnection
        Dim command As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim result As New DataTable
        Try
            connection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString.Trim)
            connection.Open()
            command = New SqlCommand
            command.Connection = connection
            command.CommandTimeout = 30000
            command.CommandType = CommandType.StoredProcedure
            command.CommandText = "sp_REL_TransferenciaChecadas_"
            command.Parameters.AddWithValue("@CVEEMPRESA", mReloj.ClaveEmpresa.Trim)
            command.Parameters.AddWithValue("@CVERELOJ", mReloj.Clave.Trim)
            ' The date goes through AddWithValue as a Date value, so the procedure receives the
            ' full date and time as passed, with no truncation.
            command.Parameters.AddWithValue("@FECHA", Fecha)
            adapter = New SqlDataAdapter(command)
            adapter.Fill(result)
            connection.Dispose()
            command.Dispose()
            Return result
        Catch ex As Exception
            Throw New Exception("DAL.TransferenciaChecadas : " & ex.Message)
        End Try
    End Function
End Class
