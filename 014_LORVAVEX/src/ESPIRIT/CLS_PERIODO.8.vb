' Loads one payroll period, identified by period key, company and payroll type, by running a
' stored procedure and copying the first result row into a new CLS_PERIODO. Null columns fall back
' to defaults, the three special-period flags are derived from two database bits, and a Spanish
' month name is turned into a month number. On any exception a message box is shown and Nothing is
' returned; when no row comes back, the entity is still returned with only its constructor
' defaults.
Imports LORVAVEX.DATA
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Namespace ESPIRIT
Partial Public Class CLS_PERIODO

    ''' <summary>
    ''' Obtiene la informacion de un periodo de nomina
    ''' ESPECIFICANDO: TIPO DE NOMINA Y EMPRESA
    ''' </summary>
    Public Shared Function GetPeriodoByClaveEmpresaTN(ByVal ClavePeriodo As String, ByVal CveEmpresa As String, ByVal CveNomina As String) As CLS_PERIODO
        Dim sqlConn As SqlConnection
        Dim sqlCmd As SqlCommand
        Dim sqlDtr As SqlDataAdapter
        Dim dt As New DataTable
        Try
            Dim Ent As New CLS_PERIODO
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            sqlCmd = New SqlCommand
            sqlCmd.Connection = sqlConn
            ' ADO.NET reads CommandTimeout in seconds, so this is 30000 seconds.
            sqlCmd.CommandTimeout = 30000
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.CommandText = "sp_CLS_PERIODO_GetPeriodoByClaveEmpresaTN_"

            ' Each argument is trimmed before it is sent, so a Nothing argument raises an
            ' exception here, which ends in the message box and a Nothing result.
            sqlCmd.Parameters.Add("@TIPO_NOMINA", CveNomina.Trim)
            sqlCmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo.Trim)
            sqlCmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            sqlDtr = New SqlDataAdapter(sqlCmd)
            sqlDtr.Fill(dt)
            If Not dt Is Nothing Then
                ' With zero rows the mapping block is skipped and Ent keeps whatever the
                ' constructor assigned.
                If dt.Rows.Count > 0 Then
                    With dt.Rows(0)
                        Dim nMes As String
                        ' Every mapping here follows the same pattern: the column value when it is
                        ' not DBNull, otherwise a type default such as "", 0, False or Nothing.
                        Ent.Clave = IIf(Not IsDBNull(.Item("CLAVE_PERIODO")), .Item("CLAVE_PERIODO"), "")
                        Ent.TipoNomina = IIf(Not IsDBNull(.Item("CLAVE_NOMINA")), .Item("CLAVE_NOMINA"), 0)
                        Ent.FechaInicial = IIf(Not IsDBNull(.Item("fecha_inicial")), .Item("fecha_inicial"), Nothing)
                        Ent.FechaFinal = IIf(Not IsDBNull(.Item("fecha_final")), .Item("fecha_final"), Nothing)
                        Ent.FechaCorteInicial = IIf(Not IsDBNull(.Item("fecha_corte_i")), .Item("fecha_corte_i"), Nothing)
                        Ent.FechaCorteFinal = IIf(Not IsDBNull(.Item("fecha_corte_f")), .Item("fecha_corte_f"), Nothing)
                        Ent.Dias = IIf(Not IsDBNull(.Item("dias")), .Item("dias"), 0)
                        Ent.IsMesInicio = IIf(Not IsDBNull(.Item("mes_inicio")), .Item("mes_inicio"), False)
                        Ent.IsMesFin = IIf(Not IsDBNull(.Item("mes_fin")), .Item("mes_fin"), False)
                        Ent.IsBimestreInicio = IIf(Not IsDBNull(.Item("bimestre_inicio")), .Item("bimestre_inicio"), False)
                        Ent.IsBimestreFin = IIf(Not IsDBNull(.Item("bimestre_fin")), .Item("bimestre_fin"), False)
                        Ent.IsAnioInicio = IIf(Not IsDBNull(.Item("anio_inicio")), .Item("anio_inicio"), False)
                        Ent.IsAnioFin = IIf(Not IsDBNull(.Item("anio_fin")), .Item("anio_fin"), False)

                        Ent.IsEspecial = IIf(Not IsDBNull(.Item("especial1")), .Item("especial1"), False)
                        Ent.IsEspecial2 = IIf(Not IsDBNull(.Item("especial2")), .Item("especial2"), False)
                        ' The two bits encode the kind of special period: especial1 only means
                        ' aguinaldo, especial2 only means fondo de ahorro, and both mean PTU. With
                        ' neither bit set, all three flags are False.
                        Ent.IsAguinaldo = Ent.IsEspecial And Not Ent.IsEspecial2
                        Ent.IsFondoAhorro = Not Ent.IsEspecial And Ent.IsEspecial2
                        Ent.IsPtu = Ent.IsEspecial And Ent.IsEspecial2

                        Ent.SecuenciaActual = IIf(Not IsDBNull(.Item("secuencia_actual")), .Item("secuencia_actual"), 0)
                        Ent.SecuenciasMes = IIf(Not IsDBNull(.Item("secuencias_mes")), .Item("secuencias_mes"), 0)
                        ' A null ejercicio defaults to the current calendar year instead of 0.
                        Ent.Ejercicio = IIf(Not IsDBNull(.Item("ejercicio")), .Item("ejercicio"), Now.Year)
                        Ent.Categoria = IIf(Not IsDBNull(.Item("CATEGORIA")), .Item("CATEGORIA"), "")
                        Ent.Bimestre = IIf(Not IsDBNull(.Item("bimestre")), .Item("bimestre"), 0)
                        Ent.PeriodosBimestre = IIf(Not IsDBNull(.Item("periodosbimestre")), .Item("periodosbimestre"), 0)
                        nMes = IIf(Not IsDBNull(.Item("mes_acumulacion")), .Item("mes_acumulacion"), "")
                        ' The name is trimmed and upper-cased before matching, so " marzo " gives
                        ' 3. Empty, null or unrecognised names all give 1.
                        Select Case nMes.Trim.ToUpper
                            Case "ENERO"
                                Ent.MesAcumula = 1
                            Case "FEBRERO"
                                Ent.MesAcumula = 2
                            Case "MARZO"
                                Ent.MesAcumula = 3
                            Case "ABRIL"
                                Ent.MesAcumula = 4
                            Case "MAYO"
                                Ent.MesAcumula = 5
                            Case "JUNIO"
                                Ent.MesAcumula = 6
                            Case "JULIO"
                                Ent.MesAcumula = 7
                            Case "AGOSTO"
                                Ent.MesAcumula = 8
                            Case "SEPTIEMBRE"
                                Ent.MesAcumula = 9
                            Case "OCTUBRE"
                                Ent.MesAcumula = 10
                            Case "NOVIEMBRE"
                                Ent.MesAcumula = 11
                            Case "DICIEMBRE"
                                Ent.MesAcumula = 12
                            Case Else
                                Ent.MesAcumula = 1
                        End Select

                    End With
                End If
            End If
            ' This Return happens inside Try, so the Finally block still runs before the caller
            ' gets Ent.
            Return Ent
        Catch ex As Exception
            ' After the message the code runs Finally and then reaches the Return Nothing below,
            ' so callers must handle a Nothing result.
            MessageBox.Show("CLS_PERIODO.GetPeriodoByClaveEmpresaTN : " & ex.Message)
        Finally
            ' Finally runs on success and on failure. The IsNot Nothing checks skip any object
            ' that was never created because an earlier step threw.
            If sqlConn IsNot Nothing Then sqlConn.Close()
            If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
            If sqlDtr IsNot Nothing Then sqlDtr.Dispose()
            ' dt is created before the Try, so it can be disposed without a null check.
            dt.Dispose()
            If sqlConn IsNot Nothing Then sqlConn.Dispose()
        End Try
        ' Only reached after the Catch block, because the successful path has already returned.
        Return Nothing
    End Function
End Class
End Namespace
