' Each shared function runs one stored procedure on a new connection built from
' gCONFIG.CONN_STRING_SIST and returns its rows, either as a DataTable or, in GetPeriodoActual, as
' a single CLS_PERIODO filled from the first row. Every method follows the same sequence: open the
' connection, configure the command, add trimmed parameters, fill or read, then close and dispose
' in Finally. Errors are never rethrown. The method shows a message box and returns Nothing.
' Callers therefore have to check for Nothing before using the result. The only state the methods
' share is the connection string, so they can be called in any order.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_PERIODO

    ''' <summary>
    ''' Passes the trimmed company key and payroll type to the procedure and returns whatever result
    ''' set it produces. A Nothing argument makes Trim throw, which is caught like any database
    ''' error, so the method returns Nothing.
    ''' </summary>
    Public Shared Function GetFrecuenciasPeriodosCerrados(ByVal ClaveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim dtResultados As New DataTable
        Dim SQLConn As SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLDA As SqlDataAdapter
        Try
            ' A new connection is opened per call and released in Finally, so no connection
            ' outlives the method.
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()
            SQLComm = New SqlCommand
            SQLComm.Connection = SQLConn
            ' CommandTimeout is in seconds, so 30000 allows a bit over eight hours before the call
            ' times out.
            SQLComm.CommandTimeout = 30000
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.CommandText = "sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodosCerrados_"
            ' Parameters bind to the stored procedure by name, so the order of these Add calls
            ' does not matter.
            SQLComm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            SQLComm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            SQLDA = New SqlDataAdapter(SQLComm)
            ' If the procedure returns no result set, Fill leaves the table with no columns and no
            ' rows instead of failing.
            SQLDA.Fill(dtResultados)
            ' The return value is assigned only after Fill succeeds. When an exception occurs,
            ' this line is skipped and the function returns Nothing.
            GetFrecuenciasPeriodosCerrados = dtResultados
            ' Exit Function still passes through Finally, so the connection is closed on success
            ' as well.
            Exit Function
        Catch ex As Exception
            ' The message is prefixed with the class and method name so the failing call can be
            ' identified. Execution then continues to Finally and the function returns Nothing.
            MessageBox.Show(String.Format("CLS_PERIODO.GetFrecuenciasPeriodosCerrados : {0}", ex.Message))
        Finally
            ' The null-conditional calls are needed because of partial setup. If Open throws,
            ' SQLConn exists but SQLComm is still Nothing. If the connection constructor throws,
            ' both are Nothing.
            SQLConn?.Close()
            SQLComm?.Dispose()
            SQLConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same two trimmed parameters as GetFrecuenciasPeriodosCerrados, but it calls a different
    ''' procedure. The columns of the returned table depend on that procedure.
    ''' </summary>
    Public Shared Function GetFrecuenciasPeriodosCerradosTimbrado(ByVal ClaveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim dtResultados As New DataTable
        Dim SQLConn As SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLDA As SqlDataAdapter
        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()
            SQLComm = New SqlCommand
            SQLComm.Connection = SQLConn
            SQLComm.CommandTimeout = 30000
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.CommandText = "sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodosCerradosTimbrado_"
            SQLComm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            SQLComm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            SQLDA = New SqlDataAdapter(SQLComm)
            SQLDA.Fill(dtResultados)
            GetFrecuenciasPeriodosCerradosTimbrado = dtResultados
            Exit Function
        Catch ex As Exception
            MessageBox.Show(String.Format("CLS_PERIODO.GetFrecuenciasPeriodosCerradosTimbrado : {0}", ex.Message))
        Finally
            SQLConn?.Close()
            SQLComm?.Dispose()
            SQLConn?.Dispose()
        End Try
    End Function

    Public Shared Function GetFrecuenciasPeriodosCerradosTimbradoByEjercicio(ByVal ClaveEmpresa As String, ByVal TipoNomina As String, ByVal Ejercicio As String) As DataTable
        Dim dtResultados As New DataTable
        Dim SQLConn As SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLDA As SqlDataAdapter
        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()
            SQLComm = New SqlCommand
            SQLComm.Connection = SQLConn
            SQLComm.CommandTimeout = 30000
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.CommandText = "sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodosCerradosTimbradoByEjercicio_"
            SQLComm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            SQLComm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            SQLComm.Parameters.Add("@EJERCICIO", Ejercicio.Trim)
            SQLDA = New SqlDataAdapter(SQLComm)
            SQLDA.Fill(dtResultados)
            GetFrecuenciasPeriodosCerradosTimbradoByEjercicio = dtResultados
            Exit Function
        Catch ex As Exception
            MessageBox.Show(String.Format("CLS_PERIODO.GetFrecuenciasPeriodosCerradosTimbradoByEjercicio : {0}", ex.Message))
        Finally
            SQLConn?.Close()
            SQLComm?.Dispose()
            SQLConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the same three arguments as the ByEjercicio variant, but the procedure it calls is
    ''' named sp_CLS_CATALOGOS_GetPeriodosCerradosRef_. Check that procedure, not the method name,
    ''' for the shape of the returned rows.
    ''' </summary>
    Public Shared Function GetFrecuenciasPeriodosCerradosTimbradoByEjercicioRef(ByVal ClaveEmpresa As String, ByVal TipoNomina As String, ByVal Ejercicio As String) As DataTable
        Dim dtResultados As New DataTable
        Dim SQLConn As SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLDA As SqlDataAdapter
        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()
            SQLComm = New SqlCommand
            SQLComm.Connection = SQLConn
            SQLComm.CommandTimeout = 30000
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.CommandText = "sp_CLS_CATALOGOS_GetPeriodosCerradosRef_"
            SQLComm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            SQLComm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            SQLComm.Parameters.Add("@EJERCICIO", Ejercicio.Trim)
            SQLDA = New SqlDataAdapter(SQLComm)
            SQLDA.Fill(dtResultados)
            GetFrecuenciasPeriodosCerradosTimbradoByEjercicioRef = dtResultados
            Exit Function
        Catch ex As Exception
            MessageBox.Show(String.Format("CLS_PERIODO.GetFrecuenciasPeriodosCerradosTimbradoByEjercicioRef : {0}", ex.Message))
        Finally
            SQLConn?.Close()
            SQLComm?.Dispose()
            SQLConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Three trimmed parameters, as in the ByEjercicio methods, sent to
    ''' sp_CLS_CATALOGOS_GetPeriodosNorberia_.
    ''' </summary>
    Public Shared Function GetFrecuenciasPeriodosNorberia(ByVal ClaveEmpresa As String, ByVal TipoNomina As String, ByVal Ejercicio As String) As DataTable
        Dim dtResultados As New DataTable
        Dim SQLConn As SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLDA As SqlDataAdapter
        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()
            SQLComm = New SqlCommand
            SQLComm.Connection = SQLConn
            SQLComm.CommandTimeout = 30000
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.CommandText = "sp_CLS_CATALOGOS_GetPeriodosNorberia_"
            SQLComm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            SQLComm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            SQLComm.Parameters.Add("@EJERCICIO", Ejercicio.Trim)
            SQLDA = New SqlDataAdapter(SQLComm)
            SQLDA.Fill(dtResultados)
            GetFrecuenciasPeriodosNorberia = dtResultados
            Exit Function
        Catch ex As Exception
            MessageBox.Show(String.Format("CLS_PERIODO.GetFrecuenciasPeriodosNorberia : {0}", ex.Message))
        Finally
            SQLConn?.Close()
            SQLComm?.Dispose()
            SQLConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Two-parameter query like GetFrecuenciasPeriodosCerrados, but it calls the ...PeriodosTodos_
    ''' procedure.
    ''' </summary>
    Public Shared Function GetFrecuenciasPeriodosTodos(ByVal ClaveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim dtResultados As New DataTable
        Dim SQLConn As SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLDA As SqlDataAdapter
        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()
            SQLComm = New SqlCommand
            SQLComm.Connection = SQLConn
            SQLComm.CommandTimeout = 30000
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.CommandText = "sp_CLS_CATALOGOS_GetFrecuenciasPagoPeriodosTodos_"
            SQLComm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            SQLComm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            SQLDA = New SqlDataAdapter(SQLComm)
            SQLDA.Fill(dtResultados)
            GetFrecuenciasPeriodosTodos = dtResultados
            Exit Function
        Catch ex As Exception
            MessageBox.Show(String.Format("CLS_PERIODO.GetFrecuenciasPeriodosTodos : {0}", ex.Message))
        Finally
            SQLConn?.Close()
            SQLComm?.Dispose()
            SQLConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends sixteen values to the update procedure and returns any rows it selects back. Every
    ''' string is trimmed, so any Nothing string argument aborts the call with a message box and a
    ''' Nothing result. TopeAuse is passed as an Integer without trimming.
    ''' </summary>
    Public Shared Function ActualizaFrecuenciasPago(ByVal ClaveEmpresa As String, ByVal TipoNomina As String, ByVal Descripcion As String, ByVal Periodo As String, ByVal Categoria As String, ByVal Usuario As String, ByVal TablaISPT As String, ByVal blqcal As String, ByVal tipblq As String, ByVal blqcalant As String, ByVal AplicaAuse As String, ByVal TopeAuse As Integer, ByVal AplicaSepD As String, ByVal AplicaSubs As String, ByVal AplicaDiasN As String, ByVal AplicaSDAIA As String) As DataTable
        Dim dtResultados As New DataTable
        Dim SQLConn As SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLDA As SqlDataAdapter
        Try
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()
            SQLComm = New SqlCommand
            SQLComm.Connection = SQLConn
            SQLComm.CommandTimeout = 30000
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.CommandText = "sp_CLS_CATALOGOS_ActualizaFrecuenciasPago_"
            SQLComm.Parameters.Add("@CLAVE_EMPRESA", ClaveEmpresa.Trim)
            SQLComm.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            SQLComm.Parameters.Add("@DESCRIPCION", Descripcion.Trim)
            SQLComm.Parameters.Add("@PERIODO", Periodo.Trim)
            SQLComm.Parameters.Add("@CATEGORIA", Categoria.Trim)
            ' TablaISPT and Usuario are added in a different order from the method signature.
            ' Binding is by name, so this has no effect.
            SQLComm.Parameters.Add("@TABLAISPT", TablaISPT.Trim)
            SQLComm.Parameters.Add("@USUARIO", Usuario.Trim)
            SQLComm.Parameters.Add("@BLQCAL", blqcal.Trim)
            ' The tipblq argument goes to @BLQTIP. Parameter names here do not always mirror the
            ' argument names.
            SQLComm.Parameters.Add("@BLQTIP", tipblq.Trim)
            SQLComm.Parameters.Add("@BLQCALANT", blqcalant.Trim)
            SQLComm.Parameters.Add("@APLICATOPEAUSE", AplicaAuse.Trim)
            SQLComm.Parameters.Add("@TOPEAUSE", TopeAuse)
            SQLComm.Parameters.Add("@APLICASEPD", AplicaSepD.Trim)
            SQLComm.Parameters.Add("@APLICASUBS", AplicaSubs.Trim)
            SQLComm.Parameters.Add("@APLICADIASN", AplicaDiasN.Trim)
            SQLComm.Parameters.Add("@APLICASDAIA", AplicaSDAIA.Trim)
            SQLDA = New SqlDataAdapter(SQLComm)
            SQLDA.Fill(dtResultados)
            ActualizaFrecuenciasPago = dtResultados
            Exit Function
        Catch ex As Exception
            MessageBox.Show(String.Format("CLS_PERIODO.ActualizaFrecuenciasPago : {0}", ex.Message))
        Finally
            SQLConn?.Close()
            SQLComm?.Dispose()
            SQLConn?.Dispose()
        End Try
    End Function

    Public Shared Function GetPeriodoActual(ByVal TipoNomina As String) As CLS_PERIODO
        Dim SQLConn As SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLReader As SqlDataReader
        Try
            Dim Periodo As New CLS_PERIODO
            SQLConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            SQLConn.Open()
            SQLComm = New SqlCommand
            SQLComm.Connection = SQLConn
            SQLComm.CommandTimeout = 30000
            SQLComm.CommandType = CommandType.StoredProcedure
            SQLComm.CommandText = "sp_CLS_PERIODO_GetPeriodoActual_"
            SQLComm.Parameters.Add("@CLAVE_NOMINA", TipoNomina)
            SQLReader = SQLComm.ExecuteReader
            ' The result of Read is not checked. If no row comes back, the first column access
            ' throws, the exception is caught, and the function returns Nothing.
            SQLReader.Read()
            With Periodo
                ' IIf evaluates both branches, so every column is read even when it is DBNull.
                ' Reading a DBNull value does not throw, so the guard only chooses the fallback.
                ' Fallbacks are an empty string for text, 0 for numbers, Nothing for dates and
                ' False for flags.
                .Clave = IIf(Not IsDBNull(SQLReader("CLAVE_PERIODO")), SQLReader("CLAVE_PERIODO"), "")
                .TipoNomina = IIf(Not IsDBNull(SQLReader("CLAVE_NOMINA")), SQLReader("CLAVE_NOMINA"), 0)
                .FechaInicial = IIf(Not IsDBNull(SQLReader("fecha_inicial")), SQLReader("fecha_inicial"), Nothing)
                .FechaFinal = IIf(Not IsDBNull(SQLReader("fecha_final")), SQLReader("fecha_final"), Nothing)
                .FechaCorteInicial = IIf(Not IsDBNull(SQLReader("fecha_corte_i")), SQLReader("fecha_corte_i"), Nothing)
                .FechaCorteFinal = IIf(Not IsDBNull(SQLReader("fecha_corte_f")), SQLReader("fecha_corte_f"), Nothing)
                .Dias = IIf(Not IsDBNull(SQLReader("dias")), SQLReader("dias"), 0)
                .IsMesInicio = IIf(Not IsDBNull(SQLReader("mes_inicio")), SQLReader("mes_inicio"), False)
                .IsMesFin = IIf(Not IsDBNull(SQLReader("mes_fin")), SQLReader("mes_fin"), False)
                .IsBimestreInicio = IIf(Not IsDBNull(SQLReader("bimestre_inicio")), SQLReader("bimestre_inicio"), False)
                .IsBimestreFin = IIf(Not IsDBNull(SQLReader("bimestre_fin")), SQLReader("bimestre_fin"), False)
                .IsAnioInicio = IIf(Not IsDBNull(SQLReader("anio_inicio")), SQLReader("anio_inicio"), False)
                .IsAnioFin = IIf(Not IsDBNull(SQLReader("anio_fin")), SQLReader("anio_fin"), False)
                .IsEspecial = IIf(Not IsDBNull(SQLReader("especial1")), SQLReader("especial1"), False)
                .IsEspecial2 = IIf(Not IsDBNull(SQLReader("especial2")), SQLReader("especial2"), False)
                ' The two special flags together encode one of three kinds. especial1 True with
                ' especial2 False gives IsAguinaldo. False with True gives IsFondoAhorro. True
                ' with True gives IsPtu. Both False leaves all three False. These lines must run
                ' after IsEspecial and IsEspecial2 are set.
                .IsAguinaldo = .IsEspecial And Not .IsEspecial2
                .IsFondoAhorro = Not .IsEspecial And .IsEspecial2
                .IsPtu = .IsEspecial And .IsEspecial2
                ' SecuenciaActual and SecuenciasMes fall back to 0 when the column is null.
                .SecuenciaActual = IIf(Not IsDBNull(SQLReader("secuencia_actual")), SQLReader("secuencia_actual"), 0)
                .SecuenciasMes = IIf(Not IsDBNull(SQLReader("secuencias_mes")), SQLReader("secuencias_mes"), 0)
                ' A null ejercicio falls back to the year of the local clock at the time of the
                ' call, not to a value stored in the database.
                .Ejercicio = IIf(Not IsDBNull(SQLReader("ejercicio")), SQLReader("ejercicio"), Now.Year)
                .Categoria = IIf(Not IsDBNull(SQLReader("categoria")), SQLReader("categoria"), "")
                .Bimestre = IIf(Not IsDBNull(SQLReader("bimestre")), SQLReader("bimestre"), 0)
                .PeriodosBimestre = IIf(Not IsDBNull(SQLReader("periodosbimestre")), SQLReader("periodosbimestre"), 0)
                ' The accumulation month arrives as a month name in text, and the Select below
                ' converts it to a number.
                Dim MesAcumulacion As String = IIf(Not IsDBNull(SQLReader("mes_acumulacion")), SQLReader("mes_acumulacion"), "")
                ' Matching is done after Trim and ToUpper, so " marzo " and "MARZO" both give 3.
                Select Case MesAcumulacion.Trim.ToUpper
                    Case "ENERO"
                        .MesAcumula = 1
                    Case "FEBRERO"
                        .MesAcumula = 2
                    Case "MARZO"
                        .MesAcumula = 3
                    Case "ABRIL"
                        .MesAcumula = 4
                    Case "MAYO"
                        .MesAcumula = 5
                    Case "JUNIO"
                        .MesAcumula = 6
                    Case "JULIO"
                        .MesAcumula = 7
                    Case "AGOSTO"
                        .MesAcumula = 8
                    Case "SEPTIEMBRE"
                        .MesAcumula = 9
                    Case "OCTUBRE"
                        .MesAcumula = 10
                    Case "NOVIEMBRE"
                        .MesAcumula = 11
                    Case "DICIEMBRE"
                        .MesAcumula = 12
                    ' Any unrecognized or empty month name, including a null column turned into
                    ' "", falls back to 1, the same as ENERO.
                    Case Else
                        .MesAcumula = 1
                End Select
            End With
            ' Closing the reader here ends the read before returning. The second Close in Finally
            ' has no further effect on an already closed reader.
            SQLReader.Close()
            ' As in the DataTable methods, the period is returned only when every column read
            ' succeeded. Otherwise the result is Nothing.
            GetPeriodoActual = Periodo
            Exit Function

        Catch ex As Exception
            MessageBox.Show(String.Format("CLS_PERIODO.GetPeriodoActual : {0}", ex.Message))
        Finally
            ' The reader is closed before the connection so that the connection is released only
            ' after the reader is done. The null-conditional call covers failures that happen
            ' before ExecuteReader assigned SQLReader.
            SQLReader?.Close()
            SQLConn?.Close()
            SQLComm?.Dispose()
            SQLConn?.Dispose()
        End Try
    End Function

End Class
End Namespace
