Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

''' <summary>
''' Dos trabajos de CALCULO.exe (001) por las mismas llamadas que hacen sus formas, contra db/ (030, 031, 067,
''' 083_supervisor_desacumula.sql) a través del stand-in de SQL Server, empresa 001, nómina 1:
''' clave 28 (NC280010 -> 014 CLS_PERIODO.GetCapturasConceptosSupervisores / AfectaCapturasConceptosSupervisores) y
''' DESACUMULA (NC570010 -> MOD_FUNCIONES.EsPeriodoCerrado_; NC570020 -> 002 CLS_CALCULO.CalculaDesacumNominaGral,
''' RespaldaAcumulados, DesacumulaTotalesNomina).
''' </summary>
Public Class CALCULO_Supervisor_Desacumula_Tests

    Public Sub New()
        ConectaSistema()
    End Sub

    Private Shared Function Ejecuta(ByVal sql As String, ParamArray valores() As Object) As Object
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            For i As Integer = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@P" & i, valores(i))
            Next
            cn.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function Numero(ByVal sql As String, ParamArray valores() As Object) As Double
        Dim v As Object = Ejecuta(sql, valores)
        Return If(v Is Nothing OrElse IsDBNull(v), 0, CDbl(v))
    End Function

    ''' <summary>
    ''' Tres capturas de supervisores en el periodo 202622: 0001 premio de asistencia (41) 200 + 150 y 0002 premio de
    ''' puntualidad (40) 350. La interfaz las muestra y, al afectar, quedan en la nómina (dbTRABNOMI_ACT.CAP1) sumadas
    ''' por trabajador y concepto, con el tipo de nómina del periodo, y ya no salen como pendientes.
    ''' </summary>
    <Fact>
    Public Sub ConceptosSupervisor_Afectar_PasaLasCapturasSumadasALaNomina()
        Const Borra As String = "DELETE FROM dbTRABNOMI_ACT WHERE clave_empresa = '001' AND CLAVE_PERIODO = '202622' AND CLAVE_CONCEPTO IN ('40', '41')"
        Try
            Ejecuta(Borra)
            Ejecuta("INSERT INTO dbCONCEPTOS_SUPERVISOR (clave_empresa, CLAVE_PERIODO, CLAVE_TRABAJADOR, CLAVE_CONCEPTO, CAPTURA, CLAVE_SUPERVISOR) VALUES " &
                    "('001', '202622', '0001', '41', @P0, 'PRUEBA083'), ('001', '202622', '0001', '41', @P1, 'PRUEBA083'), " &
                    "('001', '202622', '0002', '40', @P2, 'PRUEBA083')", 200.0, 150.0, 350.0)

            Dim capturas As DataTable = Nothing
            Dim despues As DataTable = Nothing
            Dim textos As List(Of String) = Avisos(
                Sub()
                    capturas = CLS_PERIODO.GetCapturasConceptosSupervisores("001", "202622")
                    CLS_PERIODO.AfectaCapturasConceptosSupervisores("001", "202622")
                    despues = CLS_PERIODO.GetCapturasConceptosSupervisores("001", "202622")
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))

            Assert.Equal(3, capturas.Rows.Count)
            Assert.Equal(700.0, capturas.AsEnumerable().Sum(Function(r) CDbl(r("CAPTURA"))), 2)
            Assert.Equal(0, despues.Rows.Count)

            Const Cap As String = "SELECT CAP1 FROM dbTRABNOMI_ACT WHERE clave_empresa = '001' AND CLAVE_PERIODO = '202622' AND CLAVE_TRABAJADOR = @P0 AND CLAVE_CONCEPTO = @P1"
            Assert.Equal(350.0, Numero(Cap, "0001", "41"), 2)
            Assert.Equal(350.0, Numero(Cap, "0002", "40"), 2)
            Assert.Equal("1", CStr(Ejecuta("SELECT CLAVE_NOMINA FROM dbTRABNOMI_ACT WHERE clave_empresa = '001' AND CLAVE_PERIODO = '202622' AND CLAVE_TRABAJADOR = '0001' AND CLAVE_CONCEPTO = '41'")))
        Finally
            Ejecuta(Borra)
            Ejecuta("DELETE FROM dbCONCEPTOS_SUPERVISOR WHERE CLAVE_SUPERVISOR = 'PRUEBA083'")
        End Try
    End Sub

    ''' <summary>
    ''' El periodo cerrado 202622 (16-30 nov 2026, bimestre 6) tuvo para 0001 sueldo (001) 7,600 e ISR (501) 910.43.
    ''' Desacumular la nómina general de ese periodo (mensual, bimestral y anual) resta esos importes del acumulado de
    ''' noviembre, del bimestre 6 y del anual, y respalda antes los acumulados.
    ''' </summary>
    <Fact>
    Public Sub Desacumula_NominaGeneral_RestaLosImportesDelPeriodoCerrado()
        Const Mes As String = "SELECT Noviembre FROM dbTrabAcum_M WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND anio = 2026 AND CLAVE_CONCEPTO = @P0"
        Const Bim As String = "SELECT Bimestre_6 FROM dbTrabAcum_B WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND ANIO = 2026 AND CLAVE_CONCEPTO = @P0"
        Const Anu As String = "SELECT Anual FROM dbTrabAcum_A WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND ANIO = 2026 AND CLAVE_CONCEPTO = @P0"
        Dim mes001 As Double = Numero(Mes, "001"), mes501 As Double = Numero(Mes, "501")
        Dim bim001 As Double = Numero(Bim, "001")
        Dim anu001 As Double = Numero(Anu, "001"), anu501 As Double = Numero(Anu, "501")
        Try
            Ejecuta("INSERT INTO dbTRABNOMI_HIS (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, TOTAL) VALUES " &
                    "('0001', '001', '1', '202622', '001', @P0), ('0001', '001', '1', '202622', '501', @P1)", 7600.0, 910.43)

            Dim desacumular As DataTable = Nothing
            Dim textos As List(Of String) = Avisos(
                Sub()
                    desacumular = CLS_CALCULO.CalculaDesacumNominaGral("202622", 2026)
                    CLS_CALCULO.RespaldaAcumulados("202622", 2026)
                    CLS_CALCULO.DesacumulaTotalesNomina("Nomina", "Y", "Y", "Y", "202622", 2026)
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))

            Assert.Equal(2, desacumular.Rows.Count)
            Assert.Equal(7600.0 + 910.43, desacumular.AsEnumerable().Sum(Function(r) CDbl(r("Total"))), 2)
            Assert.True(Numero("SELECT count(*) FROM dbTrabAcum_RESP WHERE PERIODO_RESP = '202622' AND TABLA = 'dbTrabAcum_A'") >= 2)

            Assert.Equal(mes001 - 7600.0, Numero(Mes, "001"), 2)
            Assert.Equal(mes501 - 910.43, Numero(Mes, "501"), 2)
            Assert.Equal(bim001 - 7600.0, Numero(Bim, "001"), 2)
            Assert.Equal(anu001 - 7600.0, Numero(Anu, "001"), 2)
            Assert.Equal(anu501 - 910.43, Numero(Anu, "501"), 2)
        Finally
            Ejecuta("UPDATE dbTrabAcum_M SET Noviembre = @P0 WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND anio = 2026 AND CLAVE_CONCEPTO = '001'", mes001)
            Ejecuta("UPDATE dbTrabAcum_M SET Noviembre = @P0 WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND anio = 2026 AND CLAVE_CONCEPTO = '501'", mes501)
            Ejecuta("UPDATE dbTrabAcum_B SET Bimestre_6 = @P0 WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND ANIO = 2026 AND CLAVE_CONCEPTO = '001'", bim001)
            Ejecuta("UPDATE dbTrabAcum_A SET Anual = @P0 WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND ANIO = 2026 AND CLAVE_CONCEPTO = '001'", anu001)
            Ejecuta("UPDATE dbTrabAcum_A SET Anual = @P0 WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND ANIO = 2026 AND CLAVE_CONCEPTO = '501'", anu501)
            Ejecuta("DELETE FROM dbTRABNOMI_HIS WHERE CLAVE_PERIODO = '202622'")
            Ejecuta("DELETE FROM dbTrabAcum_RESP WHERE PERIODO_RESP = '202622'")
        End Try
    End Sub

    ''' <summary>
    ''' NC570010 sólo deja desacumular un periodo cerrado: 202623 está CERRADO en dbDET46, el periodo actual 202624 está
    ''' ABIERTO y un periodo que no existe no cuenta como cerrado.
    ''' </summary>
    <Fact>
    Public Sub Desacumula_SoloPeriodosCerrados()
        Dim cerrado, abierto, inexistente As Boolean
        Dim textos As List(Of String) = Avisos(
            Sub()
                cerrado = EsPeriodoCerrado_("202623")
                abierto = EsPeriodoCerrado_("202624")
                inexistente = EsPeriodoCerrado_("209999")
            End Sub)
        Assert.True(textos.Count = 0, String.Join(" | ", textos))
        Assert.True(cerrado)
        Assert.False(abierto)
        Assert.False(inexistente)
    End Sub

End Class
