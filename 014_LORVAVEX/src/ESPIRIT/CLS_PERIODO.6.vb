' Looks up one period record by period key and company key through a stored procedure on the
' connection string held in gCONFIG, and copies the first returned row onto a new CLS_PERIODO.
' Each column that is DBNull gets a fixed default, and three flags plus the accumulation month are
' worked out from other columns. If nothing matches, the caller gets an instance with only its
' default values. If anything throws, a message box is shown and Nothing is returned, so callers
' must handle both outcomes.
Imports System.Data.SqlClient
Imports LORVAVEX.MOD_GLOBAL

Namespace ESPIRIT
Partial Public Class CLS_PERIODO

    ''' <summary>
    ''' Both keys are trimmed before they are sent. A Nothing key makes Trim throw inside the Try,
    ''' which leads to the message box and a Nothing result.
    ''' </summary>
    Public Shared Function GetPeriodoByClaveEmpresa(ClavePeriodo As String, CveEmpresa As String) As CLS_PERIODO

        ' TABLA DE PERIODOS
        Dim TABLA_PERIODO As New DataTable

        ' BASE DE DATOS
        Dim CONN As SqlConnection = Nothing

        ' COMANDO
        Dim CMD As SqlCommand = Nothing
        Dim DTA As SqlDataAdapter = Nothing

        Try
            Dim RowPeriodo As DataRow = Nothing

            ' 1. CREAR ELEMENTO

            Dim PERIODO As New CLS_PERIODO

            ' 2. INICIALIZAR COMANDO
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            ' CommandTimeout is counted in seconds.
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure
            CMD.CommandText = "sp_CLS_PERIODO_GetPeriodoByClave2_"

            ' 3. PARAMETROS DE ENTRADA
            CMD.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo.Trim)
            CMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            DTA = New SqlDataAdapter(CMD)
            ' The connection is already open, so Fill leaves it open and the Finally block closes
            ' it.
            DTA.Fill(TABLA_PERIODO)

            ' CLS_PERIODO
            If TABLA_PERIODO IsNot Nothing AndAlso TABLA_PERIODO.Rows.Count > 0 Then
                ' Only the first row is read. Any further rows returned by the procedure are
                ' ignored.
                RowPeriodo = TABLA_PERIODO.Rows(0)

                With PERIODO

                    ' IIf evaluates both branches before it chooses one, so the column is read
                    ' either way. The chosen Object is then converted late-bound to the property's
                    ' type.
                    .Clave = IIf(IsDBNull(RowPeriodo.Item("CLAVE_PERIODO")) = False, RowPeriodo.Item("CLAVE_PERIODO"), "")
                    .TipoNomina = IIf(IsDBNull(RowPeriodo.Item("CLAVE_NOMINA")) = False, RowPeriodo.Item("CLAVE_NOMINA"), 0)
                    .FechaInicial = IIf(IsDBNull(RowPeriodo.Item("fecha_inicial")) = False, RowPeriodo.Item("fecha_inicial"), Nothing)
                    .FechaFinal = IIf(IsDBNull(RowPeriodo.Item("fecha_final")) = False, RowPeriodo.Item("fecha_final"), Nothing)
                    .FechaCorteInicial = IIf(IsDBNull(RowPeriodo.Item("fecha_corte_i")) = False, RowPeriodo.Item("fecha_corte_i"), Nothing)
                    .FechaCorteFinal = IIf(IsDBNull(RowPeriodo.Item("fecha_corte_f")) = False, RowPeriodo.Item("fecha_corte_f"), Nothing)
                    .Dias = IIf(IsDBNull(RowPeriodo.Item("dias")) = False, RowPeriodo.Item("dias"), 0)
                    .IsMesInicio = IIf(IsDBNull(RowPeriodo.Item("mes_inicio")) = False, RowPeriodo.Item("mes_inicio"), False)
                    .IsMesFin = IIf(IsDBNull(RowPeriodo.Item("mes_fin")) = False, RowPeriodo.Item("mes_fin"), False)
                    .IsBimestreInicio = IIf(IsDBNull(RowPeriodo.Item("bimestre_inicio")) = False, RowPeriodo.Item("bimestre_inicio"), False)
                    .IsBimestreFin = IIf(IsDBNull(RowPeriodo.Item("bimestre_fin")) = False, RowPeriodo.Item("bimestre_fin"), False)
                    .IsAnioInicio = IIf(IsDBNull(RowPeriodo.Item("anio_inicio")) = False, RowPeriodo.Item("anio_inicio"), False)
                    .IsAnioFin = IIf(IsDBNull(RowPeriodo.Item("anio_fin")) = False, RowPeriodo.Item("anio_fin"), False)
                    .IsEspecial = IIf(IsDBNull(RowPeriodo.Item("especial1")) = False, RowPeriodo.Item("especial1"), False)
                    .IsEspecial2 = IIf(IsDBNull(RowPeriodo.Item("especial2")) = False, RowPeriodo.Item("especial2"), False)
                    ' These lines must run after IsEspecial and IsEspecial2 are set. True/False
                    ' gives aguinaldo, False/True gives fondo de ahorro, True/True gives PTU, and
                    ' False/False sets none of the three.
                    .IsAguinaldo = .IsEspecial And Not .IsEspecial2
                    .IsFondoAhorro = Not .IsEspecial And .IsEspecial2
                    .IsPtu = .IsEspecial And .IsEspecial2
                    .SecuenciaActual = IIf(IsDBNull(RowPeriodo.Item("secuencia_actual")) = False, RowPeriodo.Item("secuencia_actual"), 0)
                    .SecuenciasMes = IIf(IsDBNull(RowPeriodo.Item("secuencias_mes")) = False, RowPeriodo.Item("secuencias_mes"), 0)
                    ' A null ejercicio falls back to the current year from the local clock, not to
                    ' zero.
                    .Ejercicio = IIf(IsDBNull(RowPeriodo.Item("ejercicio")) = False, RowPeriodo.Item("ejercicio"), Now.Year)
                    .Categoria = IIf(IsDBNull(RowPeriodo.Item("CATEGORIA")) = False, RowPeriodo.Item("CATEGORIA"), "")
                    .Bimestre = IIf(IsDBNull(RowPeriodo.Item("bimestre")) = False, RowPeriodo.Item("bimestre"), 0)
                    .PeriodosBimestre = IIf(IsDBNull(RowPeriodo.Item("periodosbimestre")) = False, RowPeriodo.Item("periodosbimestre"), 0)
                    ' Only an exact "SI" gives 1. AndAlso skips the comparison when the value is
                    ' DBNull, and a value such as "si" or "NO" gives 0.
                    .IsBisiesto = IIf(IsDBNull(RowPeriodo.Item("bisiesto")) = False AndAlso RowPeriodo.Item("bisiesto") = "SI", 1, 0)
                    .Dias_Bim = IIf(IsDBNull(RowPeriodo.Item("dias_bim")) = False, RowPeriodo.Item("dias_bim"), 0)
                    ' The text defaults "NO" and "99" are used as stored values when the columns
                    ' are null.
                    .Incluye_Bajas = IIf(IsDBNull(RowPeriodo.Item("incluye_bajas")) = False, RowPeriodo.Item("incluye_bajas"), "NO")
                    .Tabla_Ispt = IIf(IsDBNull(RowPeriodo.Item("tabla_ispt")) = False, RowPeriodo.Item("tabla_ispt"), "99")

                    ' MES DE ACUMULACION
                    Dim MES_ACMULACION As String = IIf(IsDBNull(RowPeriodo.Item("mes_acumulacion")) = False, RowPeriodo.Item("mes_acumulacion"), "")
                    ' Trim and ToUpper let " marzo " match "MARZO" and give 3. A null column,
                    ' which becomes "", or any unknown name drops to Case Else and gives 1.
                    Select Case MES_ACMULACION.Trim.ToUpper()
                        Case "ENERO"
                            PERIODO.MesAcumula = 1
                        Case "FEBRERO"
                            PERIODO.MesAcumula = 2
                        Case "MARZO"
                            PERIODO.MesAcumula = 3
                        Case "ABRIL"
                            PERIODO.MesAcumula = 4
                        Case "MAYO"
                            PERIODO.MesAcumula = 5
                        Case "JUNIO"
                            PERIODO.MesAcumula = 6
                        Case "JULIO"
                            PERIODO.MesAcumula = 7
                        Case "AGOSTO"
                            PERIODO.MesAcumula = 8
                        Case "SEPTIEMBRE"
                            PERIODO.MesAcumula = 9
                        Case "OCTUBRE"
                            PERIODO.MesAcumula = 10
                        Case "NOVIEMBRE"
                            PERIODO.MesAcumula = 11
                        Case "DICIEMBRE"
                            PERIODO.MesAcumula = 12
                        Case Else
                            PERIODO.MesAcumula = 1
                    End Select

                End With

            End If

            ' OUTPUT
            Return PERIODO

        Catch ex As Exception
            ' After the message, control runs through Finally and then reaches the Return Nothing
            ' below.
            MessageBox.Show("CLS_PERIODO.GetPeriodoByClaveEmpresa : " & ex.Message)
        Finally
            ' Cleanup runs on both the success and the error paths. The table can be disposed here
            ' because every value has already been copied into PERIODO.
            If CONN IsNot Nothing Then CONN.Close()
            If CMD IsNot Nothing Then CMD.Dispose()
            If DTA IsNot Nothing Then DTA.Dispose()
            TABLA_PERIODO.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try

        ' This line is reached only when an exception was caught. A normal run returns from inside
        ' the Try.
        Return Nothing

    End Function

End Class
End Namespace
