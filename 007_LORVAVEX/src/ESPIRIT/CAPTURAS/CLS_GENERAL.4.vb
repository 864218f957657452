' Reads and writes payroll and catalogue data through stored procedures on the database named by
' gCONFIG.CONN_STRING_SIST. Each method opens its own connection, builds one stored-procedure
' command with named parameters, runs it either with ExecuteNonQuery or by filling a DataTable,
' and closes and disposes everything in Finally, so no connection or transaction is shared between
' calls. The lookup methods are Shared and take their keys as arguments. The save methods are
' instance methods that read their keys and values from this class's fields, so those fields must
' be set first. Errors are reported with a message box, and only some methods rethrow them.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL
    ''' <summary>
    ''' Overwrites the twelve monthly totals of one worker, concept and year within one company. The
    ''' row is identified by year, worker key, concept key and trimmed company key. The function has
    ''' no declared type and nothing is assigned to its name, so callers always get Nothing back.
    ''' Errors are shown in a message box and then rethrown to the caller.
    ''' </summary>
    Function UpdateAcumuladoMensualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, ByVal ENERO As Double, ByVal FEBRERO As Double, ByVal MARZO As Double, ByVal ABRIL As Double, ByVal MAYO As Double, ByVal JUNIO As Double, ByVal JULIO As Double, ByVal AGOSTO As Double, ByVal SEPTIEMBRE As Double, ByVal OCTUBRE As Double, ByVal NOVIEMBRE As Double, ByVal DICIEMBRE As Double, ByVal CveEmpresa As String)
        Dim SqlStatement As String
        Dim EspirituConnSist As SqlConnection
        Dim Comm As SqlCommand

        Try
            EspirituConnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            EspirituConnSist.Open()

            Comm = New SqlCommand
            With Comm
                .Connection = EspirituConnSist
                ' CommandTimeout is counted in seconds, so 30000 lets the procedure run for about
                ' 8 hours 20 minutes (30000 / 3600 ≈ 8.3) before the command is abandoned.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_UpdateAcumuladoMensualTrabajadorEmpresa_"
                ' Parameters.Add(name, value) infers the SQL type from the .NET type of the value,
                ' so the String keys are sent as nvarchar and the month Doubles below as float.
                .Parameters.Add("@ANIO", ANIO)
                .Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
                .Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)

                ' Each month is a separate parameter, so a caller that wants to change one month
                ' must still pass the current values of the other eleven.
                .Parameters.Add("@ENERO", ENERO)
                .Parameters.Add("@FEBRERO", FEBRERO)
                .Parameters.Add("@MARZO", MARZO)
                .Parameters.Add("@ABRIL", ABRIL)
                .Parameters.Add("@MAYO", MAYO)
                .Parameters.Add("@JUNIO", JUNIO)
                .Parameters.Add("@JULIO", JULIO)
                .Parameters.Add("@AGOSTO", AGOSTO)
                .Parameters.Add("@SEPTIEMBRE", SEPTIEMBRE)
                .Parameters.Add("@OCTUBRE", OCTUBRE)
                .Parameters.Add("@NOVIEMBRE", NOVIEMBRE)
                .Parameters.Add("@DICIEMBRE", DICIEMBRE)
                ' Only the company key is trimmed, so "  01 " reaches the procedure as "01", while
                ' a padded year, worker or concept key keeps its spaces.
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

                ' A row count of zero raises nothing here, so an update that matches no row
                ' finishes without an exception.
                Dim RowCount As Integer = .ExecuteNonQuery
            End With

        Catch ex As Exception
            ' The user sees the message and the error is then rethrown to the caller.
            MessageBox.Show("UpdateAcumuladoMensualTrabajador : " & ex.Message)
            Throw
        Finally
            ' Close and Dispose run whether the call succeeded or threw, so the connection is
            ' released before the rethrown error reaches the caller.
            EspirituConnSist.Close()
            If Not Comm Is Nothing Then Comm.Dispose()
            EspirituConnSist.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Adds a row of twelve monthly totals for a worker, concept, year and company, using the same
    ''' parameters as UpdateAcumuladoMensualTrabajador, so the caller decides whether to insert or
    ''' update. No type is declared and nothing is assigned to the name, so the call returns
    ''' Nothing.
    ''' </summary>
    Function InsertAcumuladoMensualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, ByVal ENERO As Double, ByVal FEBRERO As Double, ByVal MARZO As Double, ByVal ABRIL As Double, ByVal MAYO As Double, ByVal JUNIO As Double, ByVal JULIO As Double, ByVal AGOSTO As Double, ByVal SEPTIEMBRE As Double, ByVal OCTUBRE As Double, ByVal NOVIEMBRE As Double, ByVal DICIEMBRE As Double, ByVal CveEmpresa As String)
        Dim SqlStatement As String
        Dim EspirituConnSist As SqlConnection
        Dim Comm As SqlCommand

        Try
            EspirituConnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            EspirituConnSist.Open()

            Comm = New SqlCommand
            With Comm
                .Connection = EspirituConnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_InsertAcumuladoMensualTrabajadorEmpresa_"
                .Parameters.Add("@ANIO", ANIO)
                .Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
                .Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
                .Parameters.Add("@ENERO", ENERO)
                .Parameters.Add("@FEBRERO", FEBRERO)
                .Parameters.Add("@MARZO", MARZO)
                .Parameters.Add("@ABRIL", ABRIL)
                .Parameters.Add("@MAYO", MAYO)
                .Parameters.Add("@JUNIO", JUNIO)
                .Parameters.Add("@JULIO", JULIO)
                .Parameters.Add("@AGOSTO", AGOSTO)
                .Parameters.Add("@SEPTIEMBRE", SEPTIEMBRE)
                .Parameters.Add("@OCTUBRE", OCTUBRE)
                .Parameters.Add("@NOVIEMBRE", NOVIEMBRE)
                .Parameters.Add("@DICIEMBRE", DICIEMBRE)
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                ' Runs the insert. The affected-row count goes no further than this local.
                Dim RowCount As Integer = .ExecuteNonQuery
            End With

        Catch ex As Exception
            ' The error is shown but not rethrown, so control returns to the caller normally
            ' whether or not the row was written.
            MessageBox.Show("UpdateAcumuladoMensualTrabajador : " & ex.Message)
        Finally
            EspirituConnSist.Close()
            If Not Comm Is Nothing Then Comm.Dispose()
            EspirituConnSist.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Removes the monthly-totals row identified by year, worker, concept and company, so it needs
    ''' only the key. Like the insert, it returns Nothing and reports errors only by message box.
    ''' </summary>
    Function DeleteAcumuladoMensualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, ByVal CveEmpresa As String)
        Dim SqlStatement As String
        Dim EspirituConnSist As SqlConnection
        Dim Comm As SqlCommand

        Try
            EspirituConnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            EspirituConnSist.Open()
            Comm = New SqlCommand
            With Comm
                .Connection = EspirituConnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAP_DeleteAcumuladoMensualTrabajadorEmpresa_"
                .Parameters.Add("@ANIO", ANIO)
                .Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
                .Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
                ' The company key is trimmed the same way as on insert and update, so a padded key
                ' still matches the row those calls wrote.
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                ' A delete that matches no row gives a count of zero and raises nothing here.
                Dim RowCount As Integer = .ExecuteNonQuery
            End With

        Catch ex As Exception
            MessageBox.Show("DeleteAcumuladoMensualTrabajador : " & ex.Message)
        Finally
            EspirituConnSist.Close()
            If Not Comm Is Nothing Then Comm.Dispose()
            EspirituConnSist.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the group catalogue rows the procedure selects for the given key, which is passed
    ''' untrimmed, unlike the company lookups. After an error is shown, the function ends without a
    ''' Return and yields Nothing, so callers must test for Nothing before reading rows.
    ''' </summary>
    Shared Function GetCatGrupos(ByVal Clave As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        ' The table is created before Try so that Finally can dispose it on every path. Return dt
        ' inside Try still runs Finally before the caller receives the reference.
        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetGrupos_"

                .Parameters.Add("@CLAVE_GRUPO", Clave)

                ' The connection is already open, so Fill leaves it open, as it found it, and
                ' Finally closes it.
                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatGrupos : " + ex.Message)
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Saves a group from the instance fields _CveGrupo, _Descripcion and _Usuario. All three are
    ''' trimmed, so each must be non-Nothing, or the Trim call throws and the message is shown.
    ''' </summary>
    Function ActualizaGrupos() As Integer
        Dim RowCount As Long
        Dim SqlStatement As String
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_ActualizaGrupos_"
                .Parameters.Add("@CLAVE_GRUPO", _CveGrupo.Trim)
                .Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
                .Parameters.Add("@USUARIO", _Usuario.Trim)

                ' The procedure is run through Fill rather than ExecuteNonQuery. Any rows it
                ' returns go into dt, which is disposed in Finally, so only the procedure's side
                ' effects count.
                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                ' Returns 0 once the procedure completes. If an error is shown instead, the
                ' function ends without a Return, and an Integer function then yields its default
                ' value, which is also 0.
                Return 0
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaGrupos : " + ex.Message)
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns department-category rows for a trimmed key and an integer option. The option is
    ''' passed to the procedure unchanged, so the procedure alone decides what each option value
    ''' selects.
    ''' </summary>
    Shared Function GetCatCategoriaDepto(ByVal Clave As String, ByVal opcion As Integer) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetCategoriaDepto_"

                ' Clave.Trim throws if Clave is Nothing. The catch then shows the message, and the
                ' function returns Nothing.
                .Parameters.Add("@CLAVE_CATDEPTO", Clave.Trim)
                .Parameters.Add("@OPCION", opcion)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatCategoriaDepto : " + ex.Message)
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Saves a department category, using _CveGrupo as its key and _Descripcion as its text. These
    ''' are the same fields ActualizaGrupos reads, so they must hold the category's values before
    ''' the call. Unlike the group save, no user is sent.
    ''' </summary>
    Function ActualizaCategoriaDepto() As Integer
        Dim RowCount As Long
        Dim SqlStatement As String
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_ActualizaCategoriaDepto_"

                .Parameters.Add("@CLAVE_CATDEPTO", _CveGrupo.Trim)
                .Parameters.Add("@DESCRIPCION", _Descripcion.Trim)

                ' As in the other saves, Fill only executes the procedure, and the filled table is
                ' disposed in Finally.
                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return 0
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaCategoriaDepto : " + ex.Message)
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the company rows the procedure selects for a trimmed company key. After showing an
    ''' error, it returns Nothing.
    ''' </summary>
    Shared Function GetCatEmpresas(ByVal Clave As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetEmpresas_"

                .Parameters.Add("@CLAVE_COMPANIA", Clave.Trim)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatEmpresas : " + ex.Message)
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists companies for a company key and a group key, both trimmed, and also passes the current
    ''' user's trimmed login from gUSUARIO.Login. gUSUARIO and its Login must be set, or the call
    ''' falls into the catch and returns Nothing.
    ''' </summary>
    Shared Function GetCatEmpresasByGrupo(ByVal Clave As String, ByVal Grupo As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetEmpresasByGrupo_"

                .Parameters.Add("@CLAVE_COMPANIA", Clave.Trim)
                .Parameters.Add("@CLAVE_GRUPO", Grupo.Trim)
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatEmpresasByGrupo : " + ex.Message)
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves the full company record from this instance's fields. Every field that is trimmed must
    ''' be non-Nothing, or the first Nothing one throws and nothing is sent. Returns 0 on success;
    ''' errors are rethrown after a message.
    ''' </summary>
    Function ActualizaEmpresas() As Integer
        Dim RowCount As Long
        Dim SqlStatement As String
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_ActualizaEmpresas_"
                ' With CommandType.StoredProcedure, each parameter is bound by its name, not by
                ' its position in this list, so every name string must match a parameter of the
                ' procedure exactly.
                .Parameters.Add("@CLAVE_COMPANIA", _CveEmpresa.Trim)
                .Parameters.Add("@DESCRIPCION", _Descripcion.Trim)
                .Parameters.Add("@RFC", _Rfc.Trim)
                .Parameters.Add("@CALLE", _Calle.Trim)
                .Parameters.Add("@COLONIA", _Colonia.Trim)
                .Parameters.Add("@POBLACION", _Poblacion.Trim)
                .Parameters.Add("@MUNICIPIO", _Municipio.Trim)
                .Parameters.Add("@ESTADO", _Estado.Trim)
                .Parameters.Add("@CP", _Cp.Trim)
                .Parameters.Add("@TELEFONO1", _Telefono1.Trim)
                .Parameters.Add("@TELEFONO2", _Telefono2.Trim)
                .Parameters.Add("@TELEFONO3", _Telefono3.Trim)
                .Parameters.Add("@REPRESENTANTE", _Representante.Trim)
                .Parameters.Add("@OCUPACION", _Ocupacion.Trim)
                .Parameters.Add("@REGFONACOT", _RegFonacot.Trim)
                .Parameters.Add("@REGINFONAVIT", _RegInfonavit.Trim)
                .Parameters.Add("@REGSIEM", _RegSiem.Trim)
                .Parameters.Add("@REGESTATAL", _RegEstatal.Trim)
                .Parameters.Add("@CVEPERFIL", _CvePerfil.Trim)
                .Parameters.Add("@USUARIO", _Usuario.Trim)
                .Parameters.Add("@CVEBANCO", _CveBanco.Trim)
                .Parameters.Add("@CLAVE_GRUPO", _CveGrupo.Trim)
                .Parameters.Add("@CVEBANCOBANCO", _CveBancoBanco.Trim)
                .Parameters.Add("@CVESUCURSAL", _CveSucursal.Trim)
                .Parameters.Add("@CVEOFICINAGESTORA", _CveOficinaGestora.Trim)
                .Parameters.Add("@CVEPRODVALES", _CveProdVales.Trim)
                .Parameters.Add("@SUCURSALKIT", _SucursalKit.Trim)
                .Parameters.Add("@NUMCONTRATOBANCO", _NumContratoBanco.Trim)
                .Parameters.Add("@NUMCLIENTEBANCO", _NumClienteBanco.Trim)
                .Parameters.Add("@NUMCUENTABANCO", _NumCuentaBanco.Trim)
                .Parameters.Add("@CVEPRODNOMINA", _CveProdNomina.Trim)
                .Parameters.Add("@DARPREFERENCIA", _DarPreferencia.Trim)
                .Parameters.Add("@CTACONCENTRADORA", _CtaConcentradora.Trim)
                .Parameters.Add("@CTAIVA", _CtaIva.Trim)
                ' _Iva is added without Trim, so its SQL type is inferred from the field's own
                ' .NET type.
                .Parameters.Add("@IVA", _Iva)
                .Parameters.Add("@CVEBANCOFA", _CveBancoFA.Trim)
                .Parameters.Add("@CONTRATOFA", _ContratoFA.Trim)
                .Parameters.Add("@SUBCONTRATOFA", _SubContratoFA.Trim)
                .Parameters.Add("@NOMBRECORTO", _NombreCorto.Trim)
                .Parameters.Add("@PREFIJO", _Prefijo.Trim)
                .Parameters.Add("@REPLICACAT", _ReplicaCat.Trim)

                ' The fields from _AplicaCC to _ClaveAutomatica are added without Trim, so a
                ' Nothing among them does not throw here, and each one's SQL type follows its
                ' field type.
                .Parameters.Add("@AplicaCC", _AplicaCC)
                .Parameters.Add("@AplicaDiaSig", _AplicaDiaSig)
                .Parameters.Add("@AplicaFinSem", _AplicaFinSem)
                .Parameters.Add("@LunCC", _LunCC)
                .Parameters.Add("@MarCC", _MarCC)
                .Parameters.Add("@MieCC", _MieCC)
                .Parameters.Add("@JueCC", _JueCC)
                .Parameters.Add("@VieCC", _VieCC)
                .Parameters.Add("@SabCC", _SabCC)
                .Parameters.Add("@DomCC", _DomCC)
                .Parameters.Add("@HoraInicio", _HoraInicio)
                .Parameters.Add("@HoraFinal", _HoraFinal)
                .Parameters.Add("@CveAuto", _ClaveAutomatica)

                ' From here the string fields are trimmed again, so each of them, like those above
                ' _Iva, must be non-Nothing.
                .Parameters.Add("@Actividad", _Actividad.Trim)
                .Parameters.Add("@OrigenRecurso", _OrigenRecurso.Trim)
                .Parameters.Add("@RegimenFiscal", _RegimenFiscal.Trim)
                .Parameters.Add("@AplicaCRP", _Aplica_CRP.Trim)

                .Parameters.Add("@AplicaPSF", _Aplica_PsFiscal.Trim)
                .Parameters.Add("@AplicaUMA", _Aplica_Uma.Trim)
                .Parameters.Add("@Segmento", _Segmento.Trim)
                .Parameters.Add("@Aplica_Empleados", _Aplica_Empleados.Trim)
                .Parameters.Add("@AplicaDevISR", _AplicaDevISR.Trim)
                ' _NumDigitos and _ComMan are the only values in this last group that are passed
                ' untrimmed.
                .Parameters.Add("@NumDigitos", _NumDigitos)
                ' Parameter names and field names differ here. @Asigna takes _RespetaAsig and
                ' @Ceros takes _CerosIzq, just as @CveAuto above takes _ClaveAutomatica.
                .Parameters.Add("@Asigna", _RespetaAsig.Trim)
                .Parameters.Add("@Ceros", _CerosIzq.Trim)
                .Parameters.Add("@ComMan", _ComMan)
                .Parameters.Add("@BloqBaja", _BloqBaja.Trim)
                .Parameters.Add("@AplicaCobroSUBS", _AplicaCobroSUBS.Trim)


                ' Fill executes the procedure. Return 0 is reached only when no error occurs,
                ' because the catch below rethrows.
                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return 0
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaEmpresas : " + ex.Message)
            ' A bare Throw keeps the original stack trace, and Finally still closes the connection
            ' before the exception leaves this method.
            Throw
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    Shared Function GetCatBancos(ByVal Clave As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetBancos_"

                .Parameters.Add("@CLAVE", Clave)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatBancos : " + ex.Message)
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' sp_CAT_GetBancosSAT_ takes no parameters, so every call receives the procedure's whole
    ''' result. An error is shown and Nothing is returned.
    ''' </summary>
    Shared Function GetReferenciaBancosSAT() As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetBancosSAT_"

                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetReferenciaBancosSAT : " + ex.Message)
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Saves one bank record from the instance fields. Nine of those fields are also sent by
    ''' ActualizaEmpresas: _CveBanco, _CveBancoBanco, _CveOficinaGestora, _NumContratoBanco,
    ''' _NumClienteBanco, _NumCuentaBanco, _CveProdVales, _CveProdNomina and _SucursalKit. Setting
    ''' them for one save therefore changes what the other sends.
    ''' </summary>
    Function ActualizaBancos() As Integer
        Dim RowCount As Long
        Dim SqlStatement As String
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_ActualizaBancos_"

                .Parameters.Add("@CLAVE", _CveBanco.Trim)
                .Parameters.Add("@NOMBRE", _NombreBanco.Trim)
                .Parameters.Add("@CVEBANCO", _CveBancoBanco.Trim)
                ' The branch value comes from _CveSucursalBanco, not from the _CveSucursal field
                ' that ActualizaEmpresas sends.
                .Parameters.Add("@CVESUCURSAL", _CveSucursalBanco.Trim)
                .Parameters.Add("@CVEGESTORA", _CveOficinaGestora.Trim)
                .Parameters.Add("@NUMCONTRATO", _NumContratoBanco.Trim)
                .Parameters.Add("@NUMCLIENTE", _NumClienteBanco.Trim)
                ' @CTACARGO is filled from _NumCuentaBanco, the same field ActualizaEmpresas sends
                ' as @NUMCUENTABANCO.
                .Parameters.Add("@CTACARGO", _NumCuentaBanco.Trim)
                .Parameters.Add("@CVEPRODVALES", _CveProdVales.Trim)
                .Parameters.Add("@CVEPRODNOMINA", _CveProdNomina.Trim)
                .Parameters.Add("@SUCURSALKIT", _SucursalKit.Trim)
                ' _ReferenciaSAT is trimmed like every other field here, so all twelve fields must
                ' be non-Nothing before the call.
                .Parameters.Add("@CVESAT", _ReferenciaSAT.Trim)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return 0
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaBancos : " + ex.Message)
        Finally
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function

    Shared Function GetCatRegPatronal(ByVal Clave As String) As DataTable
        Dim cn As SqlConnection
        Dim cm As SqlCommand
        Dim da As SqlDataAdapter

        Dim dt As New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cm = New SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CAT_GetRegPatronal_"

                .Parameters.Add("@CLAVE_REGPAT", Clave)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)
                Return dt
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatRegPatronal : " + ex.Message)
        Finally
            ' Finally runs after Return dt as well as after an error, so the connection is closed
            ' and the command, adapter and table are disposed on both paths.
            cn.Close()
            If Not cm Is Nothing Then cm.Dispose()
            dt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cn.Dispose()
        End Try
    End Function
End Class
End Namespace
