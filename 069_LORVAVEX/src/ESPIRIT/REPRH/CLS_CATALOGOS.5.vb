' Pushes one staged record at a time from this class's fields into SQL Server stored procedures
' (monthly accumulated amounts, SDP histories, worker catalog, settlements), and pulls
' accumulated, SDP history and worker catalog rows between an origin and a destination company.
' Every method opens its own connection from gCONFIG.CONN_STRING_SIST, builds a stored-procedure
' command with trimmed field values, runs it through a SqlDataAdapter into a local DataTable and
' releases everything in Finally. The caller must set the relevant fields before each call. Import
' methods return False on success and True on failure, after showing a message with the record
' number _linea; export methods return their filled table.
Imports System.Math
Imports Procnasa.BaseConexion
Imports System.Data.SqlClient

Imports System.Data
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.REPRH.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_STORED
Imports LORVAVEX.ESPIRIT.CLS_COMANDO

Namespace ESPIRIT.REPRH

Partial Public Class CLS_CATALOGOS


#Region " Acumulados "
    ''' <summary>
    ''' Sends the twelve monthly amounts of one concept for one worker, company and year; the result
    ''' is inverted, so False means the procedure ran and True means an exception was shown to the
    ''' user.
    ''' </summary>
    Public Function ImportaAcumulados() As Boolean
        Dim cns As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand
        Dim adp As SqlClient.SqlDataAdapter
        ' Only a sink for whatever the procedure returns; its rows are never read by this method.
        Dim DTB As New DataTable

        ' cns, command and adp start as Nothing, so if the connection constructor or Open throws,
        ' the null-conditional calls in Finally skip them instead of raising a second exception.
        Try

            ' Abrimos el objeto de la conexion
            cns = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            ' The connection is opened here, so Fill finds it open and leaves it open; Finally is
            ' what closes it.
            cns.Open()

            ' Ejecutamos el Procedimiento
            ' --------------------------------------------------------------
            command = New SqlClient.SqlCommand
            command.Connection = cns
            command.CommandType = CommandType.StoredProcedure
            ' CommandTimeout is in seconds, so 30000 lets one call run for about 8 hours 20
            ' minutes before the client gives up.
            command.CommandTimeout = 30000
            command.CommandText = "sp_IMP_RegistrosAcumulados_"

            ' The procedure's @APLICAREF parameter takes the branch key, not a separate reference
            ' field.
            command.Parameters.Add("@APLICAREF", _CveSucursal.Trim)
            command.Parameters.Add("@CLAVE_TRABAJADOR", _CveTrab.Trim)
            command.Parameters.Add("@CVEEMPRESA", _CveEmpresa.Trim)
            ' Parameters.Add with a value infers the SQL type from the .NET type, so CInt makes
            ' @ANIO an integer; a blank or non-numeric year throws InvalidCastException, which
            ' lands in Catch and returns True.
            command.Parameters.Add("@ANIO", CInt(_Anio.Trim))
            command.Parameters.Add("@CLAVE_CONCEPTO", _CveConcepto.Trim)
            ' Each month goes through CDbl, which parses with the current culture, so "1500.50"
            ' becomes 1500.5 under a period-decimal culture; an empty month string fails the whole
            ' record rather than being read as zero.
            command.Parameters.Add("@ENERO", CDbl(_enero.Trim))
            command.Parameters.Add("@FEBRERO", CDbl(_febrero.Trim))
            command.Parameters.Add("@MARZO", CDbl(_marzo.Trim))
            command.Parameters.Add("@ABRIL", CDbl(_abril.Trim))
            command.Parameters.Add("@MAYO", CDbl(_mayo.Trim))
            command.Parameters.Add("@JUNIO", CDbl(_junio.Trim))
            command.Parameters.Add("@JULIO", CDbl(_julio.Trim))
            command.Parameters.Add("@AGOSTO", CDbl(_agosto.Trim))
            command.Parameters.Add("@SEPTIEMBRE", CDbl(_septiembre.Trim))
            command.Parameters.Add("@OCTUBRE", CDbl(_octubre.Trim))
            command.Parameters.Add("@NOVIEMBRE", CDbl(_noviembre.Trim))
            command.Parameters.Add("@DICIEMBRE", CDbl(_diciembre.Trim))
            ' The logged-in user from the global gUSUARIO is stamped on every import, so gUSUARIO
            ' must be set before any of these methods run.
            command.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            ' _Operacion is passed through unchanged; what each value does is decided inside the
            ' procedure.
            command.Parameters.Add("@OPERACION", _Operacion.Trim)
            adp = New SqlDataAdapter(command)

            ' Fill is used even though only the side effect matters; if the procedure returns no
            ' result set, DTB just stays empty.
            adp.Fill(DTB)
            ' False signals success to the caller, matching the True returned from Catch.
            Return False

        Catch exc As Exception
            ' Format with "#,##0" groups thousands, so _linea 1234 shows as "1,234" (separator per
            ' culture), letting the user find the failing input record.
            MessageBox.Show("ImportaAcumulados : Registro -> " & Format(_linea, "#,##0") & " : " & exc.Message)
            Return True
        Finally
            ' Close runs before the Dispose calls; the table is disposed unconditionally because
            ' it was created at declaration and can never be Nothing.
            cns?.Close()
            command?.Dispose()
            DTB.Dispose()
            adp?.Dispose()
            cns?.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Returns the accumulated records selected by origin company, destination company and active
    ''' flag; on any exception it shows a message and returns the same table object, holding
    ''' whatever rows were loaded before the failure.
    ''' </summary>
    Public Function ExportaAcumulados() As DataTable

        Dim cns As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand
        Dim adp As SqlClient.SqlDataAdapter
        Dim DTB As New DataTable

        Try

            ' Abrimos el objeto de la conexion
            cns = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cns.Open()

            ' Ejecutamos el Procedimiento
            ' --------------------------------------------------------------
            command = New SqlClient.SqlCommand
            command.Connection = cns
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = 30000
            command.CommandText = "sp_EXP_RegistrosAcumulados_"
            ' Only three string parameters, all trimmed, so a Nothing field raises
            ' NullReferenceException before the command runs and is reported through Catch.
            command.Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
            command.Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
            command.Parameters.Add("@ACTIVO", _activo.Trim)

            adp = New SqlDataAdapter(command)
            ' Fill loads every row the procedure returns into DTB, which is the value handed back
            ' to the caller.
            adp.Fill(DTB)

            Return DTB

        Catch exc As Exception
            MessageBox.Show("ExportaAcumulados : " & exc.Message)
            ' No failure flag is returned here, so the caller sees a table in both the success and
            ' the error path; the message box is the only error signal.
            Return DTB
        Finally
            cns?.Close()
            command?.Dispose()
            DTB.Dispose()
            adp?.Dispose()
            cns?.Dispose()
        End Try

    End Function

#End Region

#Region " Movimientos de Sistema "


#End Region

#Region "HistorialesSDP"
    ''' <summary>
    ''' Records one SDP history entry for a worker; same open, build, fill and dispose sequence and
    ''' same False-on-success convention as ImportaAcumulados.
    ''' </summary>
    Public Function ImportaHistorialesSDP() As Boolean
        Dim cns As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand
        Dim adp As SqlClient.SqlDataAdapter
        Dim DTB As New DataTable

        Try

            ' Abrimos el objeto de la conexion
            cns = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cns.Open()

            ' Ejecutamos el Procedimiento
            ' --------------------------------------------------------------
            command = New SqlClient.SqlCommand
            command.Connection = cns
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = 30000
            command.CommandText = "sp_IMP_HistorialesSDP_"
            command.Parameters.Add("@CLAVE_TRABAJADOR", _CveTrab.Trim)
            ' _alta_reingreso is passed without Trim, so the parameter's SQL type follows the
            ' field's own type rather than being forced to text.
            command.Parameters.Add("@fecha", _alta_reingreso)
            command.Parameters.Add("@tipo", _TipoFactor.Trim)
            ' The department key is sent twice, here through the _CveDepartamento field and again
            ' as @departamento through the CveDepartamento member.
            command.Parameters.Add("@claveSDP", _CveDepartamento.Trim)
            command.Parameters.Add("@cveempresa", _CveEmpresa.Trim)
            command.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            command.Parameters.Add("@OPERACION", _Operacion.Trim)
            command.Parameters.Add("@departamento", CveDepartamento.Trim)
            adp = New SqlDataAdapter(command)

            adp.Fill(DTB)
            Return False

        Catch exc As Exception
            ' Same record-numbered message as the other imports, so batch callers can match the
            ' failure to the _linea they were processing.
            MessageBox.Show("ImportaHistorialesSDP : Registro -> " & Format(_linea, "#,##0") & " : " & exc.Message)
            Return True
        Finally
            cns?.Close()
            command?.Dispose()
            DTB.Dispose()
            adp?.Dispose()
            cns?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Exports SDP histories with the same three filters and the same error handling as
    ''' ExportaAcumulados.
    ''' </summary>
    Public Function ExportaHistorialesSDP() As DataTable
        Dim cns As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand
        Dim adp As SqlClient.SqlDataAdapter
        Dim DTB As New DataTable

        Try

            ' Abrimos el objeto de la conexion
            cns = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cns.Open()

            ' Ejecutamos el Procedimiento
            ' --------------------------------------------------------------
            command = New SqlClient.SqlCommand
            command.Connection = cns
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = 30000
            command.CommandText = "sp_EXP_HistorialesSDP_"
            command.Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
            command.Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
            command.Parameters.Add("@ACTIVO", _activo.Trim)
            adp = New SqlDataAdapter(command)
            adp.Fill(DTB)

            Return DTB

        Catch exc As Exception
            MessageBox.Show("ExportaHistorialesSDP : " & exc.Message)
            Return DTB
        Finally
            cns?.Close()
            command?.Dispose()
            DTB.Dispose()
            adp?.Dispose()
            cns?.Dispose()
        End Try
    End Function
#End Region


#Region " Catálogo de Trabajadores "
    ''' <summary>
    ''' Writes one worker catalog record with personal, address, payroll and social security data;
    ''' each string field is trimmed, so any field left as Nothing makes the call fail and return
    ''' True.
    ''' </summary>
    Public Function ImportaCatTrabajadores() As Boolean

        Dim cns As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand
        Dim adp As SqlClient.SqlDataAdapter
        Dim DTB As New DataTable

        Try

            ' Abrimos el objeto de la conexion
            cns = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cns.Open()

            ' Ejecutamos el Procedimiento
            ' --------------------------------------------------------------
            command = New SqlClient.SqlCommand
            command.Connection = cns
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = 30000
            command.CommandText = "sp_IMP_CatalogoTrabajadores_"

            command.Parameters.Add("@OPERACION", _Operacion.Trim)
            command.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            command.Parameters.Add("@CLAVE_TRABAJADOR", _CveTrab.Trim)
            command.Parameters.Add("@nombre", _nombre.Trim)
            command.Parameters.Add("@paterno", _a_paterno.Trim)
            command.Parameters.Add("@materno", _a_materno.Trim)
            command.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            command.Parameters.Add("@CLAVE_SUCURSAL", _CveSucursal.Trim)
            command.Parameters.Add("@CLAVE_CENTRO", _CveCentroCosto.Trim)
            command.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim)
            command.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim)
            command.Parameters.Add("@CLAVE_FACTOR", _TipoFactor.Trim)
            ' Factor and the four salary amounts are sent as trimmed strings, unlike
            ' ImportaFiniquitos, which converts its salaries with CDbl; any conversion happens in
            ' the procedure.
            command.Parameters.Add("@factor", _Factor.Trim)
            command.Parameters.Add("@sueldo_diario", _s_diario.Trim)
            command.Parameters.Add("@sueldo_integrado", _s_integrado.Trim)
            command.Parameters.Add("@sueldo_variable", _s_variable.Trim)
            command.Parameters.Add("@sueldo_infonavit", _s_infonavit.Trim)
            ' Worker type comes from the first character of the untrimmed _TipoFactor: "C01" gives
            ' "CONFIANZ", while "S01", an empty value, or " C01" with a leading space all give
            ' "SINDICAL".
            command.Parameters.Add("@tipo_trabajador", IIf(Mid(_TipoFactor, 1, 1) = "C", "CONFIANZ", "SINDICAL"))
            command.Parameters.Add("@fecha_ingreso", _alta_reingreso)
            command.Parameters.Add("@vigente", _activo.Trim)
            command.Parameters.Add("@calle", _Calle.Trim)
            command.Parameters.Add("@numero", _Numero.Trim)
            command.Parameters.Add("@colonia", _Colonia.Trim)
            command.Parameters.Add("@cp", _Cp.Trim)
            command.Parameters.Add("@telefono1", _Telefono1.Trim)
            command.Parameters.Add("@telefono2", _Telefono2.Trim)
            command.Parameters.Add("@telefono3", _Telefono3.Trim)
            command.Parameters.Add("@poblacion", _Municipio.Trim)
            command.Parameters.Add("@padre", _nom_padre.Trim)
            command.Parameters.Add("@madre", _nom_madre.Trim)
            command.Parameters.Add("@sexo", _sexo.Trim)
            command.Parameters.Add("@estado_civil", _edo_civil.Trim)
            command.Parameters.Add("@fecha_nacimiento", _f_nacimiento)
            command.Parameters.Add("@nacionalidad", _nacionalidad.Trim)
            command.Parameters.Add("@escolaridad", _escolaridad.Trim)
            command.Parameters.Add("@carrera", _carrera.Trim)
            command.Parameters.Add("@estado", _Estado.Trim)
            command.Parameters.Add("@lugar_nacimiento", _l_nacimiento.Trim)
            command.Parameters.Add("@localidad", _localidad.Trim)
            command.Parameters.Add("@rfc", _Rfc.Trim)
            ' Commissions, internal control, union dues, bank, AFORE, payroll flag, induction,
            ' locker and reference are fixed constants here, so the caller's fields cannot change
            ' them through this method.
            command.Parameters.Add("@comisiones", "0")
            command.Parameters.Add("@cuenta_banco", _Cuenta.Trim)
            command.Parameters.Add("@CLAVE_TURNO", _turno.Trim)
            command.Parameters.Add("@control_interno", "0")
            command.Parameters.Add("@descanso1", _descanso1.Trim)
            command.Parameters.Add("@descanso2", _descanso2.Trim)
            command.Parameters.Add("@CLAVE_NOMINA", _tipo_nomina.Trim)
            command.Parameters.Add("@tipo_pago", _forma_pago.Trim)
            command.Parameters.Add("@ptu", _derecho_ptu.Trim)
            command.Parameters.Add("@cuota_sindical", "0")
            command.Parameters.Add("@BANCO", "00")
            command.Parameters.Add("@afiliacion", _afiliacion.Trim)
            command.Parameters.Add("@curp", _curp.Trim)
            command.Parameters.Add("@afore", "0")
            command.Parameters.Add("@tipo_contrato", _tipo_contrato.Trim)
            command.Parameters.Add("@semana_reducida", _semana_reducida.Trim)
            command.Parameters.Add("@unidad_medica", unidad_medica.Trim)
            command.Parameters.Add("@calcular_nomina", "SI")
            command.Parameters.Add("@induccion", "NO")
            command.Parameters.Add("@locker", "")
            command.Parameters.Add("@referencia", "")
            command.Parameters.Add("@llamar_accidente", _llamar_a.Trim)
            command.Parameters.Add("@telefono_accidente", _telefono_a.Trim)
            command.Parameters.Add("@tipo_sangre", _tipo_sangre.Trim)
            command.Parameters.Add("@numero_tarjeta", _numero_tarjeta.Trim)
            command.Parameters.Add("@correo", _correo.Trim)

            ' The adapter wraps the fully built command; every parameter must be added before Fill
            ' executes it.
            adp = New SqlDataAdapter(command)

            adp.Fill(DTB)

            Return False

        Catch exc As Exception
            MessageBox.Show("ImportaCatTrabajadores : Registro -> " & Format(_linea, "#,##0") & " : " & exc.Message)
            Return True
        Finally
            cns?.Close()
            command?.Dispose()
            DTB.Dispose()
            adp?.Dispose()
            cns?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same worker record as ImportaCatTrabajadores with the same fixed constants, sent to a
    ''' separate procedure together with extra description, catalog, patronal register and company
    ''' RFC values.
    ''' </summary>
    Public Function ImportaCatTrabajadoresIntegral() As Boolean

        Dim cns As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand
        Dim adp As SqlClient.SqlDataAdapter
        Dim DTB As New DataTable

        Try
            ' Abrimos el objeto de la conexion
            cns = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cns.Open()
            ' Ejecutamos el Procedimiento
            ' --------------------------------------------------------------
            command = New SqlClient.SqlCommand
            command.Connection = cns
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = 30000
            command.CommandText = "sp_IMP_CatalogoTrabajadores_Integral_"

            command.Parameters.Add("@OPERACION", _Operacion.Trim)
            command.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            command.Parameters.Add("@CLAVE_TRABAJADOR", _CveTrab.Trim)
            command.Parameters.Add("@nombre", _nombre.Trim)
            command.Parameters.Add("@paterno", _a_paterno.Trim)
            command.Parameters.Add("@materno", _a_materno.Trim)
            command.Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
            command.Parameters.Add("@CLAVE_SUCURSAL", _CveSucursal.Trim)
            command.Parameters.Add("@CLAVE_CENTRO", _CveCentroCosto.Trim)
            command.Parameters.Add("@CLAVE_DEPTO", _CveDepartamento.Trim)
            command.Parameters.Add("@CLAVE_PUESTO", _CvePuesto.Trim)
            command.Parameters.Add("@CLAVE_FACTOR", _TipoFactor.Trim)
            command.Parameters.Add("@factor", _Factor.Trim)
            command.Parameters.Add("@sueldo_diario", _s_diario.Trim)
            command.Parameters.Add("@sueldo_integrado", _s_integrado.Trim)
            command.Parameters.Add("@sueldo_variable", _s_variable.Trim)
            command.Parameters.Add("@sueldo_infonavit", _s_infonavit.Trim)
            command.Parameters.Add("@tipo_trabajador", IIf(Mid(_TipoFactor, 1, 1) = "C", "CONFIANZ", "SINDICAL"))
            command.Parameters.Add("@fecha_ingreso", _alta_reingreso)
            command.Parameters.Add("@vigente", _activo.Trim)
            command.Parameters.Add("@calle", _Calle.Trim)
            command.Parameters.Add("@numero", _Numero.Trim)
            command.Parameters.Add("@colonia", _Colonia.Trim)
            command.Parameters.Add("@cp", _Cp.Trim)
            command.Parameters.Add("@telefono1", _Telefono1.Trim)
            command.Parameters.Add("@telefono2", _Telefono2.Trim)
            command.Parameters.Add("@telefono3", _Telefono3.Trim)
            command.Parameters.Add("@poblacion", _Municipio.Trim)
            command.Parameters.Add("@padre", _nom_padre.Trim)
            command.Parameters.Add("@madre", _nom_madre.Trim)
            command.Parameters.Add("@sexo", _sexo.Trim)
            command.Parameters.Add("@estado_civil", _edo_civil.Trim)
            command.Parameters.Add("@fecha_nacimiento", _f_nacimiento)
            command.Parameters.Add("@nacionalidad", _nacionalidad.Trim)
            command.Parameters.Add("@escolaridad", _escolaridad.Trim)
            command.Parameters.Add("@carrera", _carrera.Trim)
            command.Parameters.Add("@estado", _Estado.Trim)
            command.Parameters.Add("@lugar_nacimiento", _l_nacimiento.Trim)
            command.Parameters.Add("@localidad", _localidad.Trim)
            command.Parameters.Add("@rfc", _Rfc.Trim)
            command.Parameters.Add("@comisiones", "0")
            command.Parameters.Add("@cuenta_banco", _Cuenta.Trim)
            command.Parameters.Add("@CLAVE_TURNO", _turno.Trim)
            command.Parameters.Add("@control_interno", "0")
            command.Parameters.Add("@descanso1", _descanso1.Trim)
            command.Parameters.Add("@descanso2", _descanso2.Trim)
            command.Parameters.Add("@CLAVE_NOMINA", _tipo_nomina.Trim)
            command.Parameters.Add("@tipo_pago", _forma_pago.Trim)
            command.Parameters.Add("@ptu", _derecho_ptu.Trim)
            command.Parameters.Add("@cuota_sindical", "0")
            command.Parameters.Add("@BANCO", "00")
            command.Parameters.Add("@afiliacion", _afiliacion.Trim)
            command.Parameters.Add("@curp", _curp.Trim)
            command.Parameters.Add("@afore", "0")
            command.Parameters.Add("@tipo_contrato", _tipo_contrato.Trim)
            command.Parameters.Add("@semana_reducida", _semana_reducida.Trim)
            command.Parameters.Add("@unidad_medica", unidad_medica.Trim)
            command.Parameters.Add("@calcular_nomina", "SI")
            command.Parameters.Add("@induccion", "NO")
            command.Parameters.Add("@locker", "")
            command.Parameters.Add("@referencia", "")
            command.Parameters.Add("@llamar_accidente", _llamar_a.Trim)
            command.Parameters.Add("@telefono_accidente", _telefono_a.Trim)
            command.Parameters.Add("@tipo_sangre", _tipo_sangre.Trim)
            command.Parameters.Add("@numero_tarjeta", _numero_tarjeta.Trim)
            command.Parameters.Add("@correo", _correo.Trim)
            ' These extra values come partly from members without the underscore prefix and partly
            ' from fields, and every one must be non-Nothing because each is trimmed.
            command.Parameters.Add("@DesFactor", DesFactor.Trim)
            command.Parameters.Add("@CatFactor", CatFactor.Trim)
            command.Parameters.Add("@DesEmpresa", DesEmpresa.Trim)
            command.Parameters.Add("@DesSucursal", DesSucursal.Trim)
            command.Parameters.Add("@DesDepto", DesDepto.Trim)
            command.Parameters.Add("@DesCCosto", DesCCosto.Trim)
            command.Parameters.Add("@DesPuesto", DesPuesto.Trim)
            command.Parameters.Add("@DesNomina", DesNomina.Trim)
            command.Parameters.Add("@CatNomina", CatNomina.Trim)
            command.Parameters.Add("@DesTurno", DesTurno.Trim)
            command.Parameters.Add("@CveRegPatronal", _CveRegPatronal.Trim)
            command.Parameters.Add("@DesRegPatronal", _DesRegPatronal.Trim)
            command.Parameters.Add("@RfcEmpresa", _rfc_empresa.Trim)

            adp = New SqlDataAdapter(command)

            adp.Fill(DTB)

            Return False

        Catch exc As Exception
            MessageBox.Show("ImportaCatTrabajadoresIntegral : Registro -> " & Format(_linea, "#,##0") & " : " & exc.Message)
            Return True
        Finally
            cns?.Close()
            command?.Dispose()
            DTB.Dispose()
            adp?.Dispose()
            cns?.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Exports the worker catalog between two companies; it adds the _ReclasificarTrab value to the
    ''' filters used by the other exports.
    ''' </summary>
    Public Function ExportaCatTrabajadores() As DataTable

        Dim cns As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand
        Dim adp As SqlClient.SqlDataAdapter
        Dim DTB As New DataTable

        Try

            ' Abrimos el objeto de la conexion
            cns = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cns.Open()

            ' Ejecutamos el Procedimiento
            ' --------------------------------------------------------------
            command = New SqlClient.SqlCommand
            command.Connection = cns
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = 30000
            command.CommandText = "sp_EXP_CatalogoTrabajadores_"
            command.Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
            command.Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
            ' Passed as a trimmed string; how it affects the rows returned is decided by the
            ' procedure.
            command.Parameters.Add("@RECLATRAB", _ReclasificarTrab.Trim)
            command.Parameters.Add("@ACTIVO", _activo.Trim)

            adp = New SqlDataAdapter(command)
            adp.Fill(DTB)

            Return DTB

        Catch exc As Exception
            MessageBox.Show("ExportaCatTrabajadores : " & exc.Message)
            Return DTB
        Finally
            cns?.Close()
            command?.Dispose()
            DTB.Dispose()
            adp?.Dispose()
            cns?.Dispose()
        End Try

    End Function

#End Region

#Region " Registros de Finiquitos "
    ''' <summary>
    ''' Sends one settlement line for a worker: organizational keys, salaries, the four dates,
    ''' settlement and cause keys, cheque, concept and amounts, plus the _modo value.
    ''' </summary>
    Public Function ImportaFiniquitos() As Boolean

        Dim cns As SqlClient.SqlConnection
        Dim command As SqlClient.SqlCommand
        Dim adp As SqlClient.SqlDataAdapter
        Dim DTB As New DataTable

        Try

            ' Abrimos el objeto de la conexion
            cns = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cns.Open()

            ' Ejecutamos el Procedimiento
            ' --------------------------------------------------------------
            command = New SqlClient.SqlCommand
            command.Connection = cns
            command.CommandType = CommandType.StoredProcedure
            command.CommandTimeout = 30000
            command.CommandText = "sp_IMP_RegistrosFiniquitos_"

            command.Parameters.Add("@CLAVE_TRABAJADOR", _CveTrab.Trim)
            command.Parameters.Add("@CVEEMPRESA", _CveEmpresa.Trim)
            command.Parameters.Add("@CVESUCURSAL", _CveSucursal.Trim)
            command.Parameters.Add("@CVECENTROCOSTO", _CveCentroCosto.Trim)
            command.Parameters.Add("@CVEDEPARTAMENTO", _CveDepartamento.Trim)
            command.Parameters.Add("@CVEPUESTO", _CvePuesto.Trim)
            command.Parameters.Add("@TIPOFACTOR", _TipoFactor.Trim)
            command.Parameters.Add("@FACTOR", _Factor.Trim)
            ' The three salaries are converted with CDbl here, so they reach the procedure as
            ' floats and an empty or non-numeric value fails the record before execution.
            command.Parameters.Add("@S_DIARIO", CDbl(_s_diario.Trim))
            command.Parameters.Add("@S_VARIABLE", CDbl(_s_variable.Trim))
            command.Parameters.Add("@S_INTEGRADO", CDbl(_s_integrado.Trim))
            ' The four dates are passed without Trim or conversion, so their SQL types follow the
            ' fields' own types.
            command.Parameters.Add("@FECHA_INGRESO", _fecha_ingreso)
            command.Parameters.Add("@FECHA_BAJA", _fecha_baja)
            command.Parameters.Add("@FECHA_APLICACION", _fecha_aplicacion)
            command.Parameters.Add("@FECHA_PAGO", _fecha_pago)
            command.Parameters.Add("@CVEFINIQUITO", _clave_finiquito.Trim)
            command.Parameters.Add("@CVECAUSA", _clave_causa.Trim)
            command.Parameters.Add("@CHEQUE", _cheque.Trim)
            command.Parameters.Add("@CVECONCEPTO", _CveConcepto.Trim)
            ' CAP1 to CAP3, TOTAL and EXENTO are parsed with the current culture like the
            ' salaries, so one malformed amount rejects the whole settlement line.
            command.Parameters.Add("@CAP1", CDbl(_cap1.Trim))
            command.Parameters.Add("@CAP2", CDbl(_cap2.Trim))
            command.Parameters.Add("@CAP3", CDbl(_cap3.Trim))
            command.Parameters.Add("@TOTAL", CDbl(_total.Trim))
            command.Parameters.Add("@EXENTO", CDbl(_exento.Trim))
            command.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
            command.Parameters.Add("@OPERACION", _Operacion.Trim)
            ' @MODO is the only parameter specific to this import; it is passed through trimmed
            ' and interpreted by the procedure.
            command.Parameters.Add("@MODO", _modo.Trim)
            adp = New SqlDataAdapter(command)

            adp.Fill(DTB)
            Return False

        Catch exc As Exception
            ' Failure is reported with the record number and the method returns True, so a batch
            ' caller can decide whether to continue with the next line.
            MessageBox.Show("ImportaFiniquitos : Registro -> " & Format(_linea, "#,##0") & " : " & exc.Message)
            Return True
        Finally
            cns?.Close()
            command?.Dispose()
            DTB.Dispose()
            adp?.Dispose()
            cns?.Dispose()
        End Try

    End Function

#End Region

End Class

End Namespace
