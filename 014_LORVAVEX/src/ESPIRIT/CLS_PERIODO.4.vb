' Loads the current payroll period for a payroll key and company by running a stored procedure on
' the system connection and copying the first returned row into a new CLS_PERIODO. Each column
' that comes back as DBNull is replaced by a fixed default. The two special-period flags are
' combined into mutually exclusive aguinaldo, savings-fund and PTU flags. The Spanish month name
' in mes_acumulacion is turned into a month number. Any exception is shown in a message box
' instead of being rethrown, and the function then returns Nothing.
Imports System.Windows.Forms
Imports ConsoftData

Imports LORVAVEX.MINETRA
Imports System.Data.SqlClient
Imports ConsoftLogic

Namespace ESPIRIT
Partial Public Class CLS_PERIODO

#Region " Metodos Publicos "

#Region " Ayudas "

    ''' <summary>
    ''' Both arguments are trimmed before use, so neither may be Nothing.
    ''' </summary>
    Public Shared Function GetPeriodoActualEmpresaByEspecial(TipoNomina As String, CveEmpresa As String) As CLS_PERIODO

        Dim periodo As New CLS_PERIODO

        Dim Conn As SqlConnection = Nothing
        Dim Cmd As SqlCommand = Nothing
        Dim Reader As SqlDataReader = Nothing
        Dim MesAcumula As String
        Try

            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand With {
                .Connection = Conn,
                .CommandTimeout = 30000,
                .CommandType = CommandType.StoredProcedure,
                .CommandText = "sp_CLS_PERIODO_GetPeriodoActualEmpresaByEspeciales_"
            }
            ' Values are passed trimmed, so " 01 " and "01" select the same period.
            Cmd.Parameters.Add("@CLAVE_NOMINA", TipoNomina.Trim())
            Cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            '//----------------
            '//-- Periodos
            '//-------------
            Reader = Cmd.ExecuteReader()
            ' Only the first row of the result is used; any further rows are ignored.
            Reader.Read()

            With periodo
                ' IIf evaluates both branches, so the column is read even when it is null; only
                ' the chosen value is assigned.
                .Clave = IIf(Not IsDBNull(Reader.Item("CLAVE_PERIODO")), Reader.Item("CLAVE_PERIODO"), "")
                .TipoNomina = IIf(Not IsDBNull(Reader.Item("CLAVE_NOMINA")), Reader.Item("CLAVE_NOMINA"), 0)
                .FechaInicial = IIf(Not IsDBNull(Reader.Item("fecha_inicial")), Reader.Item("fecha_inicial"), Nothing)
                .FechaFinal = IIf(Not IsDBNull(Reader.Item("fecha_final")), Reader.Item("fecha_final"), Nothing)
                .FechaCorteInicial = IIf(Not IsDBNull(Reader.Item("fecha_corte_i")), Reader.Item("fecha_corte_i"), Nothing)
                .FechaCorteFinal = IIf(Not IsDBNull(Reader.Item("fecha_corte_f")), Reader.Item("fecha_corte_f"), Nothing)

                .Dias = IIf(Not IsDBNull(Reader.Item("dias")), Reader.Item("dias"), 0)

                .IsMesInicio = IIf(Not IsDBNull(Reader.Item("mes_inicio")), Reader.Item("mes_inicio"), False)
                .IsMesFin = IIf(Not IsDBNull(Reader.Item("mes_fin")), Reader.Item("mes_fin"), False)
                .IsBimestreInicio = IIf(Not IsDBNull(Reader.Item("bimestre_inicio")), Reader.Item("bimestre_inicio"), False)
                .IsBimestreFin = IIf(Not IsDBNull(Reader.Item("bimestre_fin")), Reader.Item("bimestre_fin"), False)
                .IsAnioInicio = IIf(Not IsDBNull(Reader.Item("anio_inicio")), Reader.Item("anio_inicio"), False)
                .IsAnioFin = IIf(Not IsDBNull(Reader.Item("anio_fin")), Reader.Item("anio_fin"), False)

                .IsEspecial = IIf(Not IsDBNull(Reader.Item("especial1")), Reader.Item("especial1"), False)
                .IsEspecial2 = IIf(Not IsDBNull(Reader.Item("especial2")), Reader.Item("especial2"), False)
                ' The two raw flags encode four cases: especial1 only gives aguinaldo, especial2
                ' only gives savings fund, both give PTU, and neither leaves all three False.
                .IsAguinaldo = .IsEspecial And (Not .IsEspecial2)
                .IsFondoAhorro = (Not .IsEspecial) And .IsEspecial2
                .IsPtu = .IsEspecial And .IsEspecial2

                .SecuenciaActual = IIf(Not IsDBNull(Reader.Item("secuencia_actual")), Reader.Item("secuencia_actual"), 0)
                .SecuenciasMes = IIf(Not IsDBNull(Reader.Item("secuencias_mes")), Reader.Item("secuencias_mes"), 0)
                ' A null fiscal year falls back to the year of the local clock at load time.
                .Ejercicio = IIf(Not IsDBNull(Reader.Item("ejercicio")), Reader.Item("ejercicio"), Now.Year)
                .Categoria = IIf(Not IsDBNull(Reader.Item("categoria")), Reader.Item("categoria"), "")
                .Bimestre = IIf(Not IsDBNull(Reader.Item("bimestre")), Reader.Item("bimestre"), 0)
                .PeriodosBimestre = IIf(Not IsDBNull(Reader.Item("periodosbimestre")), Reader.Item("periodosbimestre"), 0)
                ' Text defaults such as "NO", "99" and "NOMINA" stand in for null columns, so
                ' later string comparisons never meet DBNull.
                .Incluye_Bajas = IIf(Not IsDBNull(Reader.Item("incluye_bajas")), Reader.Item("incluye_bajas"), "NO")
                .Tabla_Ispt = IIf(Not IsDBNull(Reader.Item("tabla_ispt")), Reader.Item("tabla_ispt"), "99")
                .Periodo_Especial1 = IIf(Not IsDBNull(Reader.Item("Periodo_Especial1")), Reader.Item("Periodo_Especial1"), "NO")
                .Periodo_Especial2 = IIf(Not IsDBNull(Reader.Item("Periodo_Especial2")), Reader.Item("Periodo_Especial2"), "NO")
                .Tipo_Periodo = IIf(Not IsDBNull(Reader.Item("Tipo_Periodo")), Reader.Item("Tipo_Periodo"), "NOMINA")

            End With

            ' The month name is read after the With block because it is converted rather than
            ' copied straight onto the object.
            MesAcumula = IIf(Not IsDBNull(Reader.Item("mes_acumulacion")), Reader.Item("mes_acumulacion"), "")

            ' Trim and ToUpper make the match tolerant of case and spaces, e.g. " marzo " becomes
            ' 3; an empty or unrecognised name falls to Case Else.
            Select Case MesAcumula.Trim.ToUpper
                Case "ENERO"
                    periodo.MesAcumula = 1
                Case "FEBRERO"
                    periodo.MesAcumula = 2
                Case "MARZO"
                    periodo.MesAcumula = 3
                Case "ABRIL"
                    periodo.MesAcumula = 4
                Case "MAYO"
                    periodo.MesAcumula = 5
                Case "JUNIO"
                    periodo.MesAcumula = 6
                Case "JULIO"
                    periodo.MesAcumula = 7
                Case "AGOSTO"
                    periodo.MesAcumula = 8
                Case "SEPTIEMBRE"
                    periodo.MesAcumula = 9
                Case "OCTUBRE"
                    periodo.MesAcumula = 10
                Case "NOVIEMBRE"
                    periodo.MesAcumula = 11
                Case "DICIEMBRE"
                    periodo.MesAcumula = 12
                Case Else

                    ' January is the fallback month, so a null mes_acumulacion also yields 1.
                    periodo.MesAcumula = 1
            End Select

            ' The reader is closed before returning; the Finally block closes it again, which has
            ' no further effect on a closed reader.
            Reader.Close()

            Return periodo

        Catch ex As Exception
            ' The error is reported to the user and not rethrown, so callers see Nothing rather
            ' than an exception.
            MessageBox.Show("CLS_PERIODO.GetPeriodoActualEmpresaByEspecial : " + ex.Message)
        Finally
            ' Cleanup runs on both success and failure; the reader is closed before its
            ' connection, and the connection is closed before being disposed.
            If Reader IsNot Nothing Then Reader.Close()
            If Conn IsNot Nothing Then Conn.Close()
            If Cmd IsNot Nothing Then Cmd.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

#End Region

#End Region

End Class
End Namespace
