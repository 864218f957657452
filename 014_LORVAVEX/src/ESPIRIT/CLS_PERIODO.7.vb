' Loads one payroll period for a period key and a company through a stored procedure and copies
' the first returned row onto a new CLS_PERIODO. Null columns fall back to fixed defaults. The two
' special flags are combined into the aguinaldo, savings fund and PTU flags, and the accumulation
' month name becomes a month number. Any exception is shown in a message box rather than passed to
' the caller.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_PERIODO

    Public Shared Function GetPeriodoByClaveEmpresaByEspeciales(ByVal ClavePeriodo As String, ByVal CveEmpresa As String) As CLS_PERIODO
        Dim _item As CLS_PERIODO
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As New DataTable

        Try
            ' This object is returned even when no row comes back, so an unknown period yields a
            ' default-constructed CLS_PERIODO rather than Nothing.
            Dim item As New CLS_PERIODO()
            Dim rw As DataRow
            Dim temp_string As String

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            ' CommandTimeout is measured in seconds, so this allows a very long wait before the
            ' query is abandoned.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_PERIODO_GetPeriodoByClave2ByEspeciales_"

            ' Both keys are trimmed before being sent. A Nothing argument makes Trim throw, which
            ' the Catch block handles.
            cmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(cmd)
            da.Fill(dt)

            ' Only the first row is read and any further rows are ignored.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                rw = dt.Rows(0)
                With item
                    ' IIf evaluates both branches, so every column is read whether or not it is
                    ' null. The chosen value is then converted to the property's type when
                    ' assigned.
                    .Clave = IIf(Not IsDBNull(rw("CLAVE_PERIODO")), rw("CLAVE_PERIODO"), "")
                    .TipoNomina = IIf(Not IsDBNull(rw("CLAVE_NOMINA")), rw("CLAVE_NOMINA"), 0)
                    .FechaInicial = IIf(Not IsDBNull(rw("fecha_inicial")), rw("fecha_inicial"), Nothing)
                    .FechaFinal = IIf(Not IsDBNull(rw("fecha_final")), rw("fecha_final"), Nothing)
                    .FechaCorteInicial = IIf(Not IsDBNull(rw("fecha_corte_i")), rw("fecha_corte_i"), Nothing)
                    .FechaCorteFinal = IIf(Not IsDBNull(rw("fecha_corte_f")), rw("fecha_corte_f"), Nothing)
                    .Dias = IIf(Not IsDBNull(rw("dias")), rw("dias"), 0)
                    .IsMesInicio = IIf(Not IsDBNull(rw("mes_inicio")), rw("mes_inicio"), False)
                    .IsMesFin = IIf(Not IsDBNull(rw("mes_fin")), rw("mes_fin"), False)
                    .IsBimestreInicio = IIf(Not IsDBNull(rw("bimestre_inicio")), rw("bimestre_inicio"), False)
                    .IsBimestreFin = IIf(Not IsDBNull(rw("bimestre_fin")), rw("bimestre_fin"), False)
                    .IsAnioInicio = IIf(Not IsDBNull(rw("anio_inicio")), rw("anio_inicio"), False)
                    .IsAnioFin = IIf(Not IsDBNull(rw("anio_fin")), rw("anio_fin"), False)
                    .IsEspecial = IIf(Not IsDBNull(rw("especial1")), rw("especial1"), False)
                    .IsEspecial2 = IIf(Not IsDBNull(rw("especial2")), rw("especial2"), False)
                    ' The two special flags work as a two-bit code. True/False marks aguinaldo,
                    ' False/True marks the savings fund, True/True marks PTU, and False/False sets
                    ' none of the three, so at most one is ever set.
                    .IsAguinaldo = .IsEspecial And (Not .IsEspecial2)
                    .IsFondoAhorro = (Not .IsEspecial) And .IsEspecial2
                    .IsPtu = .IsEspecial And .IsEspecial2
                    .SecuenciaActual = IIf(Not IsDBNull(rw("secuencia_actual")), rw("secuencia_actual"), 0)
                    .SecuenciasMes = IIf(Not IsDBNull(rw("secuencias_mes")), rw("secuencias_mes"), 0)
                    ' A null fiscal year falls back to the year of the current clock, so the
                    ' result can change from one run to the next.
                    .Ejercicio = IIf(Not IsDBNull(rw("ejercicio")), rw("ejercicio"), Now.Year)
                    .Categoria = IIf(Not IsDBNull(rw("CATEGORIA")), rw("CATEGORIA"), "")
                    .Bimestre = IIf(Not IsDBNull(rw("bimestre")), rw("bimestre"), 0)
                    .PeriodosBimestre = IIf(Not IsDBNull(rw("periodosbimestre")), rw("periodosbimestre"), 0)
                    ' Only the exact text "SI" gives 1; null or any other text gives 0. AndAlso
                    ' keeps DBNull out of the string comparison.
                    .IsBisiesto = IIf(Not IsDBNull(rw("bisiesto")) AndAlso rw("bisiesto") = "SI", 1, 0)
                    .Dias_Bim = IIf(Not IsDBNull(rw("dias_bim")), rw("dias_bim"), 0)
                    .Incluye_Bajas = IIf(Not IsDBNull(rw("incluye_bajas")), rw("incluye_bajas"), "NO")
                    .Tabla_Ispt = IIf(Not IsDBNull(rw("tabla_ispt")), rw("tabla_ispt"), "99")
                    .Periodo_Especial1 = IIf(Not IsDBNull(rw("Periodo_Especial1")), rw("Periodo_Especial1"), "NO")
                    .Periodo_Especial2 = IIf(Not IsDBNull(rw("Periodo_Especial2")), rw("Periodo_Especial2"), "NO")
                    .Tipo_Periodo = IIf(Not IsDBNull(rw("Tipo_Periodo")), rw("Tipo_Periodo"), "NOMINA")
                    .Dias_Mes = IIf(Not IsDBNull(rw("dias_mes")), rw("dias_mes"), 30)

                    .Aplica_Aviso_Ause = IIf(Not IsDBNull(rw("aplica_aviso_ause")), rw("aplica_aviso_ause"), "NO")
                    .Tope_Aviso_Ause = IIf(Not IsDBNull(rw("tope_aviso_ause")), rw("tope_aviso_ause"), 0)
                    ._Aplica_Subs = IIf(Not IsDBNull(rw("APLICA_SUBS")) AndAlso rw("APLICA_SUBS") = "SI", 1, 0)

                    ' A null accumulation month is treated as January.
                    temp_string = IIf(Not IsDBNull(rw("mes_acumulacion")), rw("mes_acumulacion"), "ENERO")

                    ' The name is trimmed and uppercased before matching, so " marzo " gives 3.
                    ' Unrecognised names fall back to 1 rather than raising an error.
                    Select Case temp_string.Trim.ToUpper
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
                        Case Else
                            .MesAcumula = 1
                    End Select

                End With
            End If

            ' On success the function returns here, before the Finally cleanup runs.
            Return item
        Catch ex As Exception
            ' After the message the function does not rethrow. It falls through to the final
            ' Return.
            MessageBox.Show("CLS_PERIODO.GetPeriodoByClaveEmpresaByEspeciales : " & ex.Message)
        Finally
            ' Each object is checked for Nothing because an exception may occur before it was
            ' created. dt always exists because it is created at its declaration.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If da IsNot Nothing Then da.Dispose()
            dt.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

        ' This is reached only after an exception, and _item is never assigned, so the caller
        ' receives Nothing.
        Return _item
    End Function


End Class
End Namespace
