' Loads nómina period records from the database and runs the period-closing steps.
' GetPeriodoByFechaEmpresa calls a stored procedure on the CONN_STRING_SIST database and maps the
' first returned row onto a new CLS_PERIODO. The other two lookups query the CONN_STRING_BOOK
' database for the active period key of a nómina type, then pass that key to GetPeriodoByClave or
' GetPeriodoByClaveEmpresa. CierreNomina runs six private steps in a fixed order; each opens its
' own connection and runs one stored procedure with the instance's _CLAVE_NOMINA and the current
' user's initials. Every method reports errors in a MessageBox and does not rethrow them.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace ESPIRIT
Partial Public Class CLS_PERIODO

#Region "Properties"



#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' Builds a period from the first row that the stored procedure returns for a nómina key, a
    ''' date and a company key. A null column falls back to a fixed default rather than failing.
    ''' </summary>
    Public Shared Function GetPeriodoByFechaEmpresa(ByVal TipoNomina As String, ByVal Fecha As Date, ByVal CveEmpresa As String) As CLS_PERIODO

        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim dr As DataRow
        Dim Periodo As String
        Dim cnSist As SqlConnection
        Dim PER As CLS_PERIODO

        Try

            ' The instance is created before the query runs. If no row comes back, the caller gets
            ' this empty instance rather than Nothing.
            PER = New CLS_PERIODO
            cnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmd = New SqlCommand
            With cmd
                .Connection = cnSist
                ' SqlCommand.CommandTimeout is in seconds.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_PERIODO_GetPeriodoByFechaEmpresa_"
                .Parameters.Add("@CLAVE_NOMINA", TipoNomina)
                .Parameters.Add("@fecha", Fecha)
                ' Only the company key is trimmed here; the nómina key is passed exactly as
                ' received.
                .Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            End With
            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            If (Not dt Is Nothing) Then
                If (dt.Rows.Count > 0) Then

                    ' Any rows after the first are ignored.
                    dr = dt.Rows(0)

                    With PER
                        ' IIf evaluates both branches before it chooses one. Reading a DBNull
                        ' column returns DBNull and does not throw, so each line falls back to its
                        ' default when the column is null.
                        .Clave = IIf(Not IsDBNull(dr("CLAVE_PERIODO")), dr("CLAVE_PERIODO"), "")
                        .TipoNomina = IIf(Not IsDBNull(dr("CLAVE_NOMINA")), dr("CLAVE_NOMINA"), 0)
                        .FechaInicial = IIf(Not IsDBNull(dr("fecha_inicial")), dr("fecha_inicial"), Nothing)
                        .FechaFinal = IIf(Not IsDBNull(dr("fecha_final")), dr("fecha_final"), Nothing)
                        .FechaCorteInicial = IIf(Not IsDBNull(dr("fecha_corte_i")), dr("fecha_corte_i"), Nothing)
                        .FechaCorteFinal = IIf(Not IsDBNull(dr("fecha_corte_f")), dr("fecha_corte_f"), Nothing)
                        .Dias = IIf(Not IsDBNull(dr("dias")), dr("dias"), 0)
                        .IsMesInicio = IIf(Not IsDBNull(dr("mes_inicio")), dr("mes_inicio"), False)
                        .IsMesFin = IIf(Not IsDBNull(dr("mes_fin")), dr("mes_fin"), False)
                        .IsBimestreInicio = IIf(Not IsDBNull(dr("bimestre_inicio")), dr("bimestre_inicio"), False)
                        .IsBimestreFin = IIf(Not IsDBNull(dr("bimestre_fin")), dr("bimestre_fin"), False)
                        .IsAnioInicio = IIf(Not IsDBNull(dr("anio_inicio")), dr("anio_inicio"), False)
                        .IsAnioFin = IIf(Not IsDBNull(dr("anio_fin")), dr("anio_fin"), False)
                        .IsEspecial = IIf(Not IsDBNull(dr("especial1")), dr("especial1"), False)
                        .IsEspecial2 = IIf(Not IsDBNull(dr("especial2")), dr("especial2"), False)

                        ' These three flags are worked out from the two flags read just above, so
                        ' they must stay after those lines. For example, especial1 True with
                        ' especial2 False sets only IsAguinaldo; both True sets only IsPtu; both
                        ' False leaves all three False. At most one of them is ever True.
                        .IsAguinaldo = .IsEspecial And Not .IsEspecial2
                        .IsFondoAhorro = Not .IsEspecial And .IsEspecial2
                        .IsPtu = .IsEspecial And .IsEspecial2

                        .SecuenciaActual = IIf(Not IsDBNull(dr("secuencia_actual")), dr("secuencia_actual"), 0)
                        .SecuenciasMes = IIf(Not IsDBNull(dr("secuencias_mes")), dr("secuencias_mes"), 0)
                        ' A null ejercicio takes the current calendar year of the machine running
                        ' the code, not a value from the database.
                        .Ejercicio = IIf(Not IsDBNull(dr("ejercicio")), dr("ejercicio"), Now.Year)
                        .Categoria = IIf(Not IsDBNull(dr("categoria")), dr("categoria"), "")
                        .Bimestre = IIf(Not IsDBNull(dr("bimestre")), dr("bimestre"), 0)
                        .PeriodosBimestre = IIf(Not IsDBNull(dr("periodosbimestre")), dr("periodosbimestre"), 0)
                        ' AndAlso stops before the text comparison when the column is null. Only
                        ' an exact "SI" gives 1; any other value, or null, gives 0.
                        .IsBisiesto = IIf(Not IsDBNull(dr("bisiesto")) AndAlso dr("bisiesto") = "SI", 1, 0)
                        .Dias_Bim = IIf(Not IsDBNull(dr("dias_bim")), dr("dias_bim"), 0)
                        ' A null Tabla_Ispt becomes the text "99".
                        .Tabla_Ispt = IIf(Not IsDBNull(dr("Tabla_Ispt")), dr("Tabla_Ispt"), "99")

                        ' This string holds only the month name; it is a separate variable from
                        ' the period object being returned.
                        Periodo = IIf(Not IsDBNull(dr("mes_acumulacion")), dr("mes_acumulacion"), "")

                        ' The name is trimmed and upper-cased before matching, so " marzo "
                        ' becomes "MARZO" and sets MesAcumula to 3.
                        Select Case Periodo.Trim.ToUpper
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
                            ' An empty, null or misspelled month name falls back to 1.
                            Case Else
                                .MesAcumula = 1
                        End Select
                    End With
                End If
            End If

            Return PER

        Catch ex As Exception
            ' After this message the function ends without reaching Return, so the caller receives
            ' Nothing.
            MessageBox.Show("CLS_PERIODO.GetPeriodoByFechaEmpresa : " & ex.Message)
        Finally
            ' The Finally block runs on both the success path and the error path. It closes and
            ' disposes the connection, command, adapter and table.
            cnSist.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            cnSist.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Finds the period key of a nómina type and loads the full period through GetPeriodoByClave.
    ''' The company key is not used in the search.
    ''' </summary>
    Public Shared Function GetPeriodoByTipoNomina(ByVal TipoNomina As String) As CLS_PERIODO
        Try

            Dim SQL As String
            Dim da As SqlDataAdapter
            Dim dt As DataTable
            Dim dr As DataRow
            Dim PeriodoActivo As String
            Dim Periodo As CLS_PERIODO

            ' The join matches header and detail rows on NUM_DOC and on txt61 = cve64. It keeps
            ' only rows with NUM_DOC above zero and the requested cve63. Column aliases give the
            ' result friendlier names, but only CLAVE_PERIODO is read below.
            SQL = "SELECT cve63 AS CLAVE_TIPO_NOMINA, cve64 AS CLAVE_PERIODO, fha64 AS fecha_inicial, fha65 AS fecha_final, num48 AS dias, fha538 AS fecha_corte_i, fha539 AS fecha_corte_f FROM dbENC46 INNER JOIN dbDET46 ON (dbENC46.NUM_DOC=dbDET46.NUM_DOC) and (dbENC46.txt61=dbDET46.cve64) " &
                  "WHERE(dbENC46.NUM_DOC > 0) and (dbENC46.cve63 = @TipoNomina)"

            ' The adapter is built from a connection string, so it creates its own connection and
            ' opens and closes it during Fill.
            da = New SqlDataAdapter(SQL, gCONFIG.CONN_STRING_BOOK)
            ' The nómina key is trimmed before it is bound, so stray padding does not stop a
            ' match.
            da.SelectCommand.Parameters.AddWithValue("@TipoNomina", TipoNomina.Trim)
            dt = New DataTable
            da.Fill(dt)
            da.Dispose()

            If (Not dt Is Nothing) Then
                If (dt.Rows.Count > 0) Then
                    dr = dt.Rows(0)
                    ' The period key is trimmed before the second lookup. Any further rows are
                    ' ignored.
                    PeriodoActivo = Trim(dr("CLAVE_PERIODO"))
                    Periodo = CLS_PERIODO.GetPeriodoByClave(PeriodoActivo)
                End If
            End If

            ' If the query returns no rows, Periodo is never assigned, and the function returns
            ' Nothing.
            Return Periodo

        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.GetPeriodoByTipoNomina : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like GetPeriodoByTipoNomina, but limits the search to one company and loads the period
    ''' through GetPeriodoByClaveEmpresa.
    ''' </summary>
    Public Shared Function GetPeriodoByTipoNominaByCveEmpresa(ByVal TipoNomina As String, ByVal CveEmpresa As String) As CLS_PERIODO
        Try
            ' When TipoNomina is Nothing, no query runs and the function returns Nothing.
            If Not IsNothing(TipoNomina) Then
                Dim SQL As String
                Dim da As SqlDataAdapter
                Dim dt As DataTable
                Dim dr As DataRow
                Dim PeriodoActivo As String
                Dim Periodo As CLS_PERIODO

                ' This query is the same as the one above, with an extra filter on
                ' dbENC46.clave_empresa.
                SQL = "SELECT cve63 AS CLAVE_TIPO_NOMINA, cve64 AS CLAVE_PERIODO, fha64 AS fecha_inicial, fha65 AS fecha_final, num48 AS dias, fha538 AS fecha_corte_i, fha539 AS fecha_corte_f FROM dbENC46 INNER JOIN dbDET46 ON (dbENC46.NUM_DOC=dbDET46.NUM_DOC) and (dbENC46.txt61=dbDET46.cve64) " &
                      "WHERE(dbENC46.NUM_DOC > 0) and (dbENC46.cve63 = @TipoNomina) and (dbENC46.clave_empresa = @CveEmpresa)"

                da = New SqlDataAdapter(SQL, gCONFIG.CONN_STRING_BOOK)
                da.SelectCommand.Parameters.AddWithValue("@TipoNomina", TipoNomina.Trim)
                da.SelectCommand.Parameters.AddWithValue("@CveEmpresa", CveEmpresa.Trim)
                dt = New DataTable
                da.Fill(dt)
                da.Dispose()

                If (Not dt Is Nothing) Then
                    If (dt.Rows.Count > 0) Then
                        dr = dt.Rows(0)
                        PeriodoActivo = Trim(dr("CLAVE_PERIODO"))
                        ' The trimmed company key is used both in the filter and in the second
                        ' lookup, so both calls see the same value.
                        Periodo = CLS_PERIODO.GetPeriodoByClaveEmpresa(PeriodoActivo, CveEmpresa.Trim)
                    End If
                End If

                Return Periodo
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PERIODO.GetPeriodoByTipoNominaByCveEmpresa : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Closes the period identified by _CLAVE_NOMINA. The monthly, bimonthly and annual totals come
    ''' first, then balances and history, and the period status is updated last. Each step runs on
    ''' its own connection with no shared transaction, and each catches its own errors. A failed
    ''' step therefore shows a message, the next step still runs, and earlier steps are not undone.
    ''' </summary>
    Private Function CierreNomina() As Integer
        Try

            'Totalizacion de Acumulados Mensuales
            UpdateAcumuladosMensuales()

            'Totalizacion de Acumulados Bimestrales
            UpdateAcumuladosBimestrales()

            'Totalizacion de Acumulados Anuales
            UpdateAcumuladosAnuales()

            'Actualizacion de Saldos
            UpdateSaldosAdeudos()

            'Actualizacion de Historicos
            UpdateHistoricosNomina()

            'Actualizacion del estatus a cerrado del periodo
            UpdateEstatusPeriodo()

        Catch ex As Exception
            MessageBox.Show("CierreNomina : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the monthly-totals stored procedure for this instance's nómina key. The five Update
    ''' methods below follow the same pattern and differ only in the procedure name.
    ''' </summary>
    Private Sub UpdateAcumuladosMensuales()
        Dim result As Integer
        Dim cnSist As SqlConnection
        Dim cmd As SqlCommand

        Try
            cnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmd = New SqlCommand
            With cmd
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_CierreAcumuladosMensuales_ "
                ' _CLAVE_NOMINA comes from the instance, so the object must be loaded before
                ' closing; the user's initials are sent with every step.
                .Parameters.Add("@CLAVE_NOMINA", _CLAVE_NOMINA)
                .Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            End With

            result = cmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("UpdateAcumuladosMensuales : " & ex.Message)
        Finally
            cnSist.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            cnSist.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the bimonthly-totals procedure, second in the closing order.
    ''' </summary>
    Private Sub UpdateAcumuladosBimestrales()
        Dim result As Integer
        Dim cnSist As SqlConnection
        Dim cmd As SqlCommand

        Try
            cnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmd = New SqlCommand
            With cmd
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_CierreAcumuladosBimestrales_ "
                .Parameters.Add("@CLAVE_NOMINA", _CLAVE_NOMINA)
                .Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            End With

            result = cmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("UpdateAcumuladosBimestrales : " & ex.Message)
        Finally
            cnSist.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            cnSist.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the annual-totals procedure, third in the closing order.
    ''' </summary>
    Private Sub UpdateAcumuladosAnuales()
        Dim result As Integer
        Dim cnSist As SqlConnection
        Dim cmd As SqlCommand

        Try
            cnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmd = New SqlCommand
            With cmd
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_CierreAcumuladosAnuales_ "
                .Parameters.Add("@CLAVE_NOMINA", _CLAVE_NOMINA)
                .Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            End With

            result = cmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("UpdateAcumuladosAnuales : " & ex.Message)
        Finally
            cnSist.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            cnSist.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the balances procedure after all totals have been updated.
    ''' </summary>
    Private Sub UpdateSaldosAdeudos()
        Dim result As Integer
        Dim cnSist As SqlConnection
        Dim cmd As SqlCommand

        Try
            cnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmd = New SqlCommand
            With cmd
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_CierreActualizaSaldos_ "
                .Parameters.Add("@CLAVE_NOMINA", _CLAVE_NOMINA)
                .Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            End With

            result = cmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("UpdateSaldosAdeudos : " & ex.Message)
        Finally
            cnSist.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            cnSist.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the history procedure, fifth in the closing order.
    ''' </summary>
    Private Sub UpdateHistoricosNomina()
        Dim result As Integer
        Dim cnSist As SqlConnection
        Dim cmd As SqlCommand

        Try
            cnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmd = New SqlCommand
            With cmd
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_CierreGuardaHistoricosNomina_ "
                .Parameters.Add("@CLAVE_NOMINA", _CLAVE_NOMINA)
                .Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            End With

            result = cmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("UpdateHistoricosNomina : " & ex.Message)
        Finally
            cnSist.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            cnSist.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the status procedure last, after the other five steps have run.
    ''' </summary>
    Private Sub UpdateEstatusPeriodo()
        Dim result As Integer
        Dim cnSist As SqlConnection
        Dim cmd As SqlCommand

        Try
            cnSist = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSist.Open()

            cmd = New SqlCommand
            With cmd
                .Connection = cnSist
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_CierreEstatusPeriodo_ "
                .Parameters.Add("@CLAVE_NOMINA", _CLAVE_NOMINA)
                .Parameters.Add("@USUARIO", gUSUARIO.Iniciales)
            End With

            result = cmd.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("UpdateEstatusPeriodo : " & ex.Message)
        Finally
            cnSist.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            cnSist.Dispose()
        End Try

    End Sub

End Class
End Namespace
