' Moves human-resources records between companies through SQL Server stored procedures, with one
' export method and usually one import method for each kind of record. Each Exporta method trims
' the source and destination company keys held in class fields, runs an sp_EXP_ procedure and
' returns its result set as a DataTable. Each Importa method sends one record, whose values the
' caller must place in the class fields beforehand, to an sp_IMP_ procedure. It returns False when
' the call raised no exception and True when it failed. Every method opens its own connection from
' gCONFIG.CONN_STRING_SIST and releases its ADO.NET objects in a Finally block. Every method
' except the vacation import also reports failures in a message box.
Imports System.Data
Imports System.Data.SqlClient
Namespace ESPIRIT.REPRH
Partial Public Class CLS_CATALOGOS

#Region "Catalogo de puestos (POSICIONES)"
    ''' <summary>
    ''' Runs sp_EXP_CatalogoPuestos_ for the company pair in _CveEmpresaOri and _CveEmpresaDes and
    ''' returns the rows it produces. On any failure the user sees a message prefixed with the
    ''' method name and gets back the same table, which is empty when the error happens before Fill
    ''' runs, for example when the connection cannot be opened.
    ''' </summary>
    Function ExportaCatPuestos() As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try

            ' If the constructor rejects the connection string, cnn stays Nothing and the Finally
            ' skips it. If Open fails instead, cnn exists but is closed, and calling Close on it
            ' again is harmless.
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                ' CommandTimeout is in seconds, so 30000 lets one call run for 30000 / 3600 ≈ 8.3
                ' hours before ADO.NET cancels it.
                .CommandTimeout = 30000
                .CommandText = "sp_EXP_CatalogoPuestos_"
                ' Parameters.Add with a name and a value infers the SQL type from the .NET value,
                ' here a trimmed String. If a key field is Nothing, Trim throws a
                ' NullReferenceException before the procedure runs, and the Catch handles it.
                .Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
                .Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            ' Fill finds the connection already open, so it leaves it open when it finishes.
            ' Closing it is left to the Finally.
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExportaCatPuestos : " & ex.Message)
            ' The caller cannot tell a failed export from one that matched no rows by the return
            ' value alone, because both give a table with no rows.
            Return dt
        Finally
            ' The Finally runs on both the success and the failure path, after the Return value
            ' has been chosen. The Nothing checks guard objects that were never created because an
            ' earlier step threw.
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

#End Region

#Region "Catalogo de turnos"
    Function ExportaCatTurnos() As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_EXP_CatalogoTurnos"
                .Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
                .Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExportaCatTurnos : " & ex.Message)
            Return dt
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function
#End Region

#Region "Movimientos afiliatorios"


    ''' <summary>
    ''' Sends one affiliation movement, built entirely from class fields, to
    ''' sp_IMP_MovimientosAfiliatorios_. The result is inverted from the usual convention: False
    ''' means success and True means failure. A caller looping over records should therefore stop or
    ''' log when True comes back for the record numbered by _linea.
    ''' </summary>
    Public Function ImportaMovimientosAfiliatorios() As Boolean
        ' These start as Nothing so the Finally can test them even when the Try fails before they
        ' are assigned.
        Dim cnn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable
        Try
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_IMP_MovimientosAfiliatorios_"

                ' Every text field is trimmed, so a value of "  A1  " reaches the procedure as
                ' "A1". _alta_reingreso and _fecha_ant are passed without Trim and keep whatever
                ' .NET type they hold, which then decides their SQL type.
                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CveTrab.Trim)
                .Parameters.Add("@fecha", Me._alta_reingreso)
                .Parameters.Add("@fecha_imss", Me._fecha_ant)
                .Parameters.Add("@tipo", Me._movimiento.Trim)
                .Parameters.Add("@tipo_baja", Me._tipo_baja.Trim)
                .Parameters.Add("@clasificacion", Me._clasi_baja.Trim)
                .Parameters.Add("@salario_diario", Me._s_diario.Trim)
                .Parameters.Add("@salario_variable", Me._s_variable.Trim)
                .Parameters.Add("@salario_integrado", Me._s_integrado.Trim)
                ' This parameter receives the same trimmed _s_integrado value as
                ' @salario_integrado.
                .Parameters.Add("@salario_infonavit", Me._s_integrado.Trim)
                ' @USUARIO comes from the global gUSUARIO instead of from a field of this class,
                ' so every call sends the login that is current at the moment of the call.
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                .Parameters.Add("@causacambio", Me._clasi_mov.Trim)
                .Parameters.Add("@cveempresa", Me._CveEmpresa.Trim)
                .Parameters.Add("@gen_idse", Me._gen_idse.Trim)
                .Parameters.Add("@afectamovs", Me._AfectaMovs.Trim)
                .Parameters.Add("@afectaant", Me._aplica_respant.Trim)
                .Parameters.Add("@OPERACION", Me._Operacion.Trim)

            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            ' Fill is used only to execute the procedure. Any rows it returns land in dt, which
            ' the method never reads and which is disposed in the Finally.
            da.Fill(dt)
            Return False
        Catch ex As Exception
            ' The "#,##0" format groups thousands, so _linea = 12345 shows as "Registro -> 12,345"
            ' under a culture that uses commas for grouping.
            MessageBox.Show("ImportaMovimientosAfiliatorios : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function


    Function ExportaMovimientosAfiliatorios() As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_EXP_MovimientosAfiliatorios_"
                .Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
                .Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
                .Parameters.Add("@ACTIVO", _activo.Trim)
            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExportaMovimientosAfiliatorios : " & ex.Message)
            Return dt
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

#End Region

#Region "Registro de ausentimos"

    Public Function ImportaRegistroAusentismos() As Boolean
        Dim cnn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable
        Try
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_IMP_RegistrosAusentismos_"

                .Parameters.Add("@CLAVE_COMPANIA", Me._CveEmpresa.Trim)
                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CveTrab.Trim)
                .Parameters.Add("@CLAVE_AUSENTISMO", Me._CveAusentismo.Trim)
                ' _fecha_inicio is shared with the disability, vacation, Infonavit and balance
                ' imports, so it must be set again for each record before calling any of them.
                .Parameters.Add("@FECHA", Me._fecha_inicio)
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                ' @TIPO is always sent as an empty string, so this method never passes an absence
                ' type to the procedure.
                .Parameters.Add("@TIPO", "")
                .Parameters.Add("@OPERACION", Me._Operacion.Trim)
                ' _omite_empresa is sent only by this import. Like the other text fields, it is
                ' trimmed and therefore must not be Nothing.
                .Parameters.Add("@OMITE_EMPRESA", Me._omite_empresa.Trim)


            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return False
        Catch ex As Exception
            MessageBox.Show("ImportaRegistroAusentismos : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Exports absence records for the company pair, filtered on the procedure side by the trimmed
    ''' _activo value, and returns them. A failure shows a message and returns the table with
    ''' whatever it holds.
    ''' </summary>
    Function ExportaRegistroAusentismos() As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_EXP_RegistrosAusentismos_"
                .Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
                .Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
                .Parameters.Add("@ACTIVO", _activo.Trim)
            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExportaRegistroAusentismos : " & ex.Message)
            Return dt
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

#End Region

#Region "Registro de incapacidades"

    Public Function ImportaRegistroIncapacidades() As Boolean
        Dim cnn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable
        Try
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_IMP_RegistrosIncapacidades_"
                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CveTrab.Trim)
                .Parameters.Add("@NUM_INCA", Me._Numero.Trim)
                .Parameters.Add("@FECHA", Me._fecha_inicio)
                ' CInt runs before the procedure is called, so a _dias of " 3 " becomes 3, while
                ' an empty or non-numeric value throws and the record is reported as failed. CInt
                ' rounds halves to even, so "2.5" becomes 2 and "3.5" becomes 4.
                .Parameters.Add("@DURACION", CInt(Me._dias.Trim))
                .Parameters.Add("@TIPO", Me._tipo_inca.Trim)
                .Parameters.Add("@CVE_RIESGO", Me._cve_riesgo.Trim)
                .Parameters.Add("@CLASIFICACION", Me._cve_clasi.Trim)
                .Parameters.Add("@CONTROL", Me._control.Trim)
                .Parameters.Add("@NOTA", Me._nota.Trim)
                .Parameters.Add("@CVEEMPRESA", Me._CveEmpresa.Trim)
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                .Parameters.Add("@OPERACION", Me._Operacion.Trim)

            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return False
        Catch ex As Exception
            MessageBox.Show("ImportaRegistroIncapacidades : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Exports disability records for the company pair and the trimmed _activo value, returning the
    ''' procedure's rows or, after a message, the table as it stands.
    ''' </summary>
    Function ExportaRegistroIncapacidades() As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_EXP_RegistrosIncapacidades_"
                .Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
                .Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
                .Parameters.Add("@ACTIVO", _activo.Trim)
            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExportaRegistroIncapacidades : " & ex.Message)
            Return dt
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

#End Region

#Region "Registro de vacaciones"

    ''' <summary>
    ''' Sends one vacation record to sp_IMP_RegistrosVacaciones_. Its Catch shows nothing, so a
    ''' failure surfaces only as the True return value. A caller that needs the failing record
    ''' number must report _linea itself.
    ''' </summary>
    Public Function ImportaRegistroVacaciones() As Boolean
        Dim cnn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable
        Try
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_IMP_RegistrosVacaciones_"

                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CveTrab.Trim)
                .Parameters.Add("@ANIO", Me._Anio.Trim)
                .Parameters.Add("@PERIODO_INI", Me._anio_inicio.Trim)
                .Parameters.Add("@PERIODO_FIN", Me._anio_fin.Trim)
                ' _fecha_inicio and _fecha_final are passed untrimmed, each with the type its
                ' field holds.
                .Parameters.Add("@FECHA_INI", Me._fecha_inicio)
                ' _dias is sent twice: as trimmed text in @DURACION and as an Integer in @DIASVAC.
                ' A non-numeric _dias therefore fails at the CInt conversion and nothing is sent.
                .Parameters.Add("@DURACION", Me._dias.Trim)
                .Parameters.Add("@FECHA_FIN", Me._fecha_final)
                ' Parameter names and field names differ here: @SALDO reads _Numero and
                ' @ANTIGUEDAD reads _diasbim. Changing either field also changes these values.
                .Parameters.Add("@SALDO", Me._Numero.Trim)
                .Parameters.Add("@ANTIGUEDAD", Me._diasbim.Trim)
                .Parameters.Add("@DIASVAC", CInt(Me._dias.Trim))
                .Parameters.Add("@CVEEMPRESA", Me._CveEmpresa.Trim)
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                .Parameters.Add("@OPERACION", Me._Operacion.Trim)


            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Exports vacation records for the company pair and the trimmed _activo value. Like the other
    ''' exports, it shows a message and returns the table on failure.
    ''' </summary>
    Function ExportaRegistroVacaciones() As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_EXP_RegistrosVacaciones_"
                .Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
                .Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
                .Parameters.Add("@ACTIVO", _activo.Trim)
            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExportaRegistroVacaciones : " & ex.Message)
            Return dt
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

#End Region

#Region "Historial Infonavit"

    ''' <summary>
    ''' Sends one Infonavit history entry to sp_IMP_HistorialInfonavit_. Three values are converted
    ''' on the way: _tipo_credito and _tipo_mov_infonavit with CInt, and _descuento with CDbl. Each
    ''' of them must therefore hold a number, or the record fails before the procedure runs.
    ''' </summary>
    Public Function ImportaHistInfonavit() As Boolean
        Dim cnn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable
        Try
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_IMP_HistorialInfonavit_"

                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CveTrab.Trim)
                .Parameters.Add("@NUM_CRED", Me._num_credito.Trim)
                ' The two credit dates are passed untrimmed, while _fecha_inicio supplies the
                ' movement date @FEC_MOV.
                .Parameters.Add("@FEC_OTOR", Me._fec_otorgamiento)
                .Parameters.Add("@FEC_INICIO", Me._fec_inicio_credito)
                .Parameters.Add("@TIP_CRED", CInt(Me._tipo_credito.Trim))
                .Parameters.Add("@FEC_MOV", Me._fecha_inicio)
                .Parameters.Add("@TIP_MOV", CInt(Me._tipo_mov_infonavit.Trim))
                ' CDbl reads the text using the current culture, so "1.5" is one and a half where
                ' the decimal separator is a period, but may be read differently or rejected where
                ' it is a comma.
                .Parameters.Add("@VALOR", CDbl(Me._descuento.Trim))
                .Parameters.Add("@CVEEMPRESA", Me._CveEmpresa.Trim)
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                .Parameters.Add("@OPERACION", Me._Operacion.Trim)

            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return False
        Catch ex As Exception
            MessageBox.Show("ImportaHistInfonavit : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Exports the Infonavit history for the company pair and the trimmed _activo value, and on
    ''' failure shows a message and returns the table as it stands.
    ''' </summary>
    Function ExportaHistInfonavit() As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_EXP_HistorialInfonavit_"
                .Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
                .Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
                .Parameters.Add("@ACTIVO", _activo.Trim)
            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExportaHistInfonavit : " & ex.Message)
            Return dt
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

#End Region

#Region "Saldos"


    ''' <summary>
    ''' Sends one balance record to sp_IMP_RegistrosSaldos_. The four amounts _importe, _intereses,
    ''' _descuento and _saldo go through CDbl, while _Estado, _Descripcion, _cheque, _periodo and
    ''' _abono travel as trimmed text.
    ''' </summary>
    Public Function ImportaSaldos() As Boolean
        Dim cnn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim da As SqlClient.SqlDataAdapter = Nothing
        Dim dt As New DataTable
        Try
            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_IMP_RegistrosSaldos_"

                .Parameters.Add("@CLAVE_TRABAJADOR", Me._CveTrab.Trim)
                .Parameters.Add("@CLAVE_CONCEPTO", Me._CveConcepto.Trim)
                .Parameters.Add("@FECHA", Me._fecha_inicio)
                .Parameters.Add("@ESTADO", Me._Estado.Trim)
                ' The conversions run in order while the parameters are built, so the first bad
                ' amount stops the method before anything is sent. For example, _importe =
                ' "100.00" with _intereses = "" converts the first value and then throws at
                ' @INTERESES.
                .Parameters.Add("@IMPORTE", CDbl(Me._importe.Trim))
                .Parameters.Add("@INTERESES", CDbl(Me._intereses.Trim))
                .Parameters.Add("@DESCUENTO", CDbl(Me._descuento.Trim))
                .Parameters.Add("@SALDO", CDbl(Me._saldo.Trim))
                .Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
                .Parameters.Add("@CHEQUE", Me._cheque.Trim)
                .Parameters.Add("@PERIODO", Me._periodo.Trim)
                .Parameters.Add("@ABONO", Me._abono.Trim)
                .Parameters.Add("@CVEEMPRESA", Me._CveEmpresa.Trim)
                .Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)
                .Parameters.Add("@OPERACION", Me._Operacion.Trim)

            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            ' The procedure runs only here. If it raises an error, the Catch reports the record
            ' number from _linea and the method returns True.
            da.Fill(dt)
            Return False
        Catch ex As Exception
            MessageBox.Show("ImportaSaldos : Registro -> " & Format(_linea, "#,##0") & " : " & ex.Message)
            Return True
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Exports balance records for the company pair and the trimmed _activo value, returning the
    ''' procedure's rows. On failure it shows a message and returns the table, which is empty if the
    ''' error came before Fill ran.
    ''' </summary>
    Function ExportaSaldos() As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Try

            cnn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = cnn
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 30000
                .CommandText = "sp_EXP_RegistrosSaldos_"
                .Parameters.Add("@EMPRESAORI", _CveEmpresaOri.Trim)
                .Parameters.Add("@EMPRESADES", _CveEmpresaDes.Trim)
                .Parameters.Add("@ACTIVO", _activo.Trim)
            End With
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExportaSaldos : " & ex.Message)
            Return dt
        Finally
            ' Cleanup matches every other method: the connection is closed first, then the
            ' command, table, adapter and connection are disposed, and each object created in the
            ' Try is checked for Nothing.
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

#End Region

End Class
End Namespace
