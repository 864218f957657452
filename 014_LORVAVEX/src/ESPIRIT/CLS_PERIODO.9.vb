' Reads one period row from SQL Server through stored procedures and turns it into a populated
' CLS_PERIODO, looked up either by period key or by payroll-type key plus a date. Both functions
' follow the same path: open a connection from gCONFIG.CONN_STRING_SIST, fill a DataTable, copy
' the first row's columns into properties, derive the kind flags, and convert a month name into a
' number. Option Strict Off matters here, because each IIf returns Object and the implicit
' conversions into typed properties depend on it. On any exception the user sees a message box and
' the caller gets Nothing, so callers must check for it.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_PERIODO

    ''' <summary>
    ''' Returns a fresh CLS_PERIODO filled from the first row matching ClavePeriodo. If no row
    ''' matches, the object comes back with whatever defaults the constructor leaves, not Nothing.
    ''' Nothing is returned only when an exception was caught.
    ''' </summary>
    Public Shared Function GetPeriodoByClave(ClavePeriodo As String) As CLS_PERIODO

        Dim _DT As New DataTable
        Dim _DR As DataRow
        Dim _CLS_PERIODO As CLS_PERIODO
        Dim _MesAcumulacion As String

        Dim _CONN As SqlConnection
        Dim _CMD As SqlCommand
        Dim _DA As SqlDataAdapter

        Try

            _CLS_PERIODO = New CLS_PERIODO
            _CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CONN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CONN
            ' CommandTimeout is in seconds, so this allows the procedure 30000 seconds.
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = System.Data.CommandType.StoredProcedure
            _CMD.CommandText = "sp_CLS_PERIODO_GetPeriodoByClave_"
            ' This Add(name, value) overload infers the SQL type from the String argument.
            _CMD.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            _DA = New SqlDataAdapter(_CMD)

            ' The connection is already open, so Fill leaves it open; the Finally block closes it.
            _DA.Fill(_DT)

            If Not _DT Is Nothing Then

                ' Only the first row is read and any extra rows are ignored. With zero rows the
                ' mapping is skipped and the unfilled object is returned.
                If _DT.Rows.Count > 0 Then

                    _DR = _DT.Rows(0)

                    With _CLS_PERIODO

                        ' Each line replaces a database NULL with the default shown. IIf evaluates
                        ' both branches, so every named column must exist in the result set, or
                        ' Item throws and the Catch below handles it.
                        .Clave = IIf(Not IsDBNull(_DR.Item("CLAVE_PERIODO")), _DR.Item("CLAVE_PERIODO"), "")
                        .TipoNomina = IIf(Not IsDBNull(_DR.Item("CLAVE_NOMINA")), _DR.Item("CLAVE_NOMINA"), 0)
                        ' Nothing as the fallback becomes the default value of the property's type
                        ' after conversion.
                        .FechaInicial = IIf(Not IsDBNull(_DR.Item("fecha_inicial")), _DR.Item("fecha_inicial"), Nothing)
                        .FechaFinal = IIf(Not IsDBNull(_DR.Item("fecha_final")), _DR.Item("fecha_final"), Nothing)
                        .FechaCorteInicial = IIf(Not IsDBNull(_DR.Item("fecha_corte_i")), _DR.Item("fecha_corte_i"), Nothing)
                        .FechaCorteFinal = IIf(Not IsDBNull(_DR.Item("fecha_corte_f")), _DR.Item("fecha_corte_f"), Nothing)
                        .Dias = IIf(Not IsDBNull(_DR.Item("dias")), _DR.Item("dias"), 0)
                        .IsMesInicio = IIf(Not IsDBNull(_DR.Item("mes_inicio")), _DR.Item("mes_inicio"), False)
                        .IsMesFin = IIf(Not IsDBNull(_DR.Item("mes_fin")), _DR.Item("mes_fin"), False)
                        .IsBimestreInicio = IIf(Not IsDBNull(_DR.Item("bimestre_inicio")), _DR.Item("bimestre_inicio"), False)
                        .IsBimestreFin = IIf(Not IsDBNull(_DR.Item("bimestre_fin")), _DR.Item("bimestre_fin"), False)
                        .IsAnioInicio = IIf(Not IsDBNull(_DR.Item("anio_inicio")), _DR.Item("anio_inicio"), False)
                        .IsAnioFin = IIf(Not IsDBNull(_DR.Item("anio_fin")), _DR.Item("anio_fin"), False)

                        .IsEspecial = IIf(Not IsDBNull(_DR.Item("especial1")), _DR.Item("especial1"), False)
                        .IsEspecial2 = IIf(Not IsDBNull(_DR.Item("especial2")), _DR.Item("especial2"), False)

                        ' Two stored flags encode three mutually exclusive kinds. Example:
                        ' especial1 True and especial2 False gives IsAguinaldo only, especial1
                        ' False and especial2 True gives IsFondoAhorro only, and both True gives
                        ' IsPtu only. Both False sets none of the three. IsEspecial and
                        ' IsEspecial2 must be assigned first.
                        .IsAguinaldo = .IsEspecial And Not .IsEspecial2
                        .IsFondoAhorro = Not .IsEspecial And .IsEspecial2
                        .IsPtu = .IsEspecial And .IsEspecial2

                        .SecuenciaActual = IIf(Not IsDBNull(_DR.Item("secuencia_actual")), _DR.Item("secuencia_actual"), 0)
                        .SecuenciasMes = IIf(Not IsDBNull(_DR.Item("secuencias_mes")), _DR.Item("secuencias_mes"), 0)

                        ' A NULL year falls back to the current system year, so the result then
                        ' depends on the date the code runs.
                        .Ejercicio = IIf(Not IsDBNull(_DR.Item("ejercicio")), _DR.Item("ejercicio"), Now.Year)

                        ' DataTable column lookup ignores case when names are unique, which is why
                        ' "CATEGORIA" here and "categoria" in GetPeriodoByFecha both resolve.
                        .Categoria = IIf(Not IsDBNull(_DR.Item("CATEGORIA")), _DR.Item("CATEGORIA"), "")


                        .Bimestre = IIf(Not IsDBNull(_DR.Item("bimestre")), _DR.Item("bimestre"), 0)
                        .PeriodosBimestre = IIf(Not IsDBNull(_DR.Item("periodosbimestre")), _DR.Item("periodosbimestre"), 0)
                        ' The month arrives as a Spanish month name in text, not as a number.
                        _MesAcumulacion = IIf(Not IsDBNull(_DR.Item("mes_acumulacion")), _DR.Item("mes_acumulacion"), "")

                        ' Trimming and upper-casing make the match tolerant, so " marzo " becomes
                        ' "MARZO" and maps to 3. Anything unrecognized, including the empty string
                        ' used for NULL, falls to Case Else and gives 1, the same value as ENERO.
                        Select Case _MesAcumulacion.Trim.ToUpper
                            Case "ENERO"
                                _CLS_PERIODO.MesAcumula = 1
                            Case "FEBRERO"
                                _CLS_PERIODO.MesAcumula = 2
                            Case "MARZO"
                                _CLS_PERIODO.MesAcumula = 3
                            Case "ABRIL"
                                _CLS_PERIODO.MesAcumula = 4
                            Case "MAYO"
                                _CLS_PERIODO.MesAcumula = 5
                            Case "JUNIO"
                                _CLS_PERIODO.MesAcumula = 6
                            Case "JULIO"
                                _CLS_PERIODO.MesAcumula = 7
                            Case "AGOSTO"
                                _CLS_PERIODO.MesAcumula = 8
                            Case "SEPTIEMBRE"
                                _CLS_PERIODO.MesAcumula = 9
                            Case "OCTUBRE"
                                _CLS_PERIODO.MesAcumula = 10
                            Case "NOVIEMBRE"
                                _CLS_PERIODO.MesAcumula = 11
                            Case "DICIEMBRE"
                                _CLS_PERIODO.MesAcumula = 12
                            Case Else
                                _CLS_PERIODO.MesAcumula = 1
                        End Select

                    End With

                End If

            End If

            ' The return sits inside Try, so the Finally cleanup still runs before the caller
            ' receives the object.
            Return _CLS_PERIODO

        Catch ex As Exception

            ' The error is shown in a dialog rather than rethrown. Execution then leaves the
            ' function without a Return, so it yields Nothing.
            MessageBox.Show("CLS_PERIODO.GetPeriodoByClave : " & ex.Message)

        Finally
            ' The null checks cover failures before assignment: if Open throws, _CMD and _DA are
            ' still Nothing. _DT is always created at declaration, so it needs no check. The
            ' connection is closed before it is disposed.
            If Not _CONN Is Nothing Then _CONN.Close()
            If Not _CMD Is Nothing Then _CMD.Dispose()
            If Not _DA Is Nothing Then _DA.Dispose()
            _DT.Dispose()
            If Not _CONN Is Nothing Then _CONN.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same mapping as GetPeriodoByClave, but the stored procedure picks the period from a
    ''' payroll-type key and a date. Any column change must be made in both functions. The error
    ''' behaviour is the same: an empty object when no row is found, Nothing after an exception.
    ''' </summary>
    Public Shared Function GetPeriodoByFecha(TipoNomina As String, Fecha As Date) As CLS_PERIODO

        Dim _DT As New DataTable
        Dim _DR As DataRow
        Dim _CLS_PERIODO As CLS_PERIODO
        Dim _MesAcumulacion As String

        Dim _CONN As SqlConnection
        Dim _CMD As SqlCommand
        Dim _DA As SqlDataAdapter

        Try

            _CLS_PERIODO = New CLS_PERIODO
            _CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            _CONN.Open()
            _CMD = New SqlCommand
            _CMD.Connection = _CONN
            _CMD.CommandTimeout = 30000
            _CMD.CommandType = System.Data.CommandType.StoredProcedure
            _CMD.CommandText = "sp_CLS_PERIODO_GetPeriodoByFecha_"
            _CMD.Parameters.Add("@CLAVE_NOMINA", TipoNomina)
            ' The date is passed as a Date value, so the procedure, not this code, decides which
            ' period contains it.
            _CMD.Parameters.Add("@fecha", Fecha)
            _DA = New SqlDataAdapter(_CMD)

            ' As in GetPeriodoByClave, Fill reuses the open connection and only the first row
            ' returned is used.
            _DA.Fill(_DT)

            If Not _DT Is Nothing Then

                If _DT.Rows.Count > 0 Then

                    _DR = _DT.Rows(0)

                    With _CLS_PERIODO

                        .Clave = IIf(Not IsDBNull(_DR.Item("CLAVE_PERIODO")), _DR.Item("CLAVE_PERIODO"), "")
                        .TipoNomina = IIf(Not IsDBNull(_DR.Item("CLAVE_NOMINA")), _DR.Item("CLAVE_NOMINA"), 0)
                        .FechaInicial = IIf(Not IsDBNull(_DR.Item("fecha_inicial")), _DR.Item("fecha_inicial"), Nothing)
                        .FechaFinal = IIf(Not IsDBNull(_DR.Item("fecha_final")), _DR.Item("fecha_final"), Nothing)
                        .FechaCorteInicial = IIf(Not IsDBNull(_DR.Item("fecha_corte_i")), _DR.Item("fecha_corte_i"), Nothing)
                        .FechaCorteFinal = IIf(Not IsDBNull(_DR.Item("fecha_corte_f")), _DR.Item("fecha_corte_f"), Nothing)
                        .Dias = IIf(Not IsDBNull(_DR.Item("dias")), _DR.Item("dias"), 0)
                        .IsMesInicio = IIf(Not IsDBNull(_DR.Item("mes_inicio")), _DR.Item("mes_inicio"), False)
                        .IsMesFin = IIf(Not IsDBNull(_DR.Item("mes_fin")), _DR.Item("mes_fin"), False)
                        .IsBimestreInicio = IIf(Not IsDBNull(_DR.Item("bimestre_inicio")), _DR.Item("bimestre_inicio"), False)
                        .IsBimestreFin = IIf(Not IsDBNull(_DR.Item("bimestre_fin")), _DR.Item("bimestre_fin"), False)
                        .IsAnioInicio = IIf(Not IsDBNull(_DR.Item("anio_inicio")), _DR.Item("anio_inicio"), False)
                        .IsAnioFin = IIf(Not IsDBNull(_DR.Item("anio_fin")), _DR.Item("anio_fin"), False)

                        .IsEspecial = IIf(Not IsDBNull(_DR.Item("especial1")), _DR.Item("especial1"), False)
                        .IsEspecial2 = IIf(Not IsDBNull(_DR.Item("especial2")), _DR.Item("especial2"), False)

                        ' Same three-way decoding of especial1/especial2 as in GetPeriodoByClave;
                        ' the results stay mutually exclusive.
                        .IsAguinaldo = .IsEspecial And Not .IsEspecial2
                        .IsFondoAhorro = Not .IsEspecial And .IsEspecial2
                        .IsPtu = .IsEspecial And .IsEspecial2

                        .SecuenciaActual = IIf(Not IsDBNull(_DR.Item("secuencia_actual")), _DR.Item("secuencia_actual"), 0)
                        .SecuenciasMes = IIf(Not IsDBNull(_DR.Item("secuencias_mes")), _DR.Item("secuencias_mes"), 0)

                        ' The fallback to the current year applies here too when the column is
                        ' NULL.
                        .Ejercicio = IIf(Not IsDBNull(_DR.Item("ejercicio")), _DR.Item("ejercicio"), Now.Year)

                        .Categoria = IIf(Not IsDBNull(_DR.Item("categoria")), _DR.Item("categoria"), "")

                        .Bimestre = IIf(Not IsDBNull(_DR.Item("bimestre")), _DR.Item("bimestre"), 0)
                        .PeriodosBimestre = IIf(Not IsDBNull(_DR.Item("periodosbimestre")), _DR.Item("periodosbimestre"), 0)
                        _MesAcumulacion = IIf(Not IsDBNull(_DR.Item("mes_acumulacion")), _DR.Item("mes_acumulacion"), "")

                        ' Unrecognized or missing month names again default to 1.
                        Select Case _MesAcumulacion.Trim.ToUpper
                            Case "ENERO"
                                _CLS_PERIODO.MesAcumula = 1
                            Case "FEBRERO"
                                _CLS_PERIODO.MesAcumula = 2
                            Case "MARZO"
                                _CLS_PERIODO.MesAcumula = 3
                            Case "ABRIL"
                                _CLS_PERIODO.MesAcumula = 4
                            Case "MAYO"
                                _CLS_PERIODO.MesAcumula = 5
                            Case "JUNIO"
                                _CLS_PERIODO.MesAcumula = 6
                            Case "JULIO"
                                _CLS_PERIODO.MesAcumula = 7
                            Case "AGOSTO"
                                _CLS_PERIODO.MesAcumula = 8
                            Case "SEPTIEMBRE"
                                _CLS_PERIODO.MesAcumula = 9
                            Case "OCTUBRE"
                                _CLS_PERIODO.MesAcumula = 10
                            Case "NOVIEMBRE"
                                _CLS_PERIODO.MesAcumula = 11
                            Case "DICIEMBRE"
                                _CLS_PERIODO.MesAcumula = 12
                            Case Else
                                _CLS_PERIODO.MesAcumula = 1
                        End Select

                    End With

                End If

            End If

            Return _CLS_PERIODO

        Catch ex As Exception

            ' The message is prefixed with this function's name so the dialog shows which lookup
            ' failed; the function then returns Nothing.
            MessageBox.Show("CLS_PERIODO.GetPeriodoByFecha : " & ex.Message)

        Finally
            ' Same cleanup order as GetPeriodoByClave, run on success and failure alike.
            If Not _CONN Is Nothing Then _CONN.Close()
            If Not _CMD Is Nothing Then _CMD.Dispose()
            If Not _DA Is Nothing Then _DA.Dispose()
            _DT.Dispose()
            If Not _CONN Is Nothing Then _CONN.Dispose()
        End Try

    End Function

End Class
End Namespace
