Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

''' <summary>
''' Finiquitos (026 FINIQUITOS.exe, 029 REVFINIQUITOS.exe) y procesos anuales (022 AGUINALDO, 070 VARIABILIDAD, 036 PTU,
''' 028 INDICADORES) por las mismas llamadas que hacen sus pantallas, contra db/ (092_finiquitos.sql, 093_aguinaldo_ptu.sql,
''' 091_variabilidad.sql) a través del stand-in: empresa 001 (formulario NOMINABASE), trabajador 0001 (sueldo diario 500,
''' ingreso 15/01/2024, tipo de integración CONFIANZA: 15 días de aguinaldo, 16 de vacaciones y 25 % de prima al tercer año).
''' </summary>
Public Class FINIQUITOS_Anuales_Tests

    Public Sub New()
        ConectaSistema()
        ' Como el SUB_MAIN de los programas: las fórmulas arman fechas en texto dd/MM/yyyy.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
    End Sub

    Friend Shared Function Ejecuta(ByVal sql As String, ParamArray valores() As Object) As Object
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

    ''' <summary>Total de un concepto en el detalle del finiquito.</summary>
    Friend Shared Function Concepto(ByVal id As Integer, ByVal clave As String) As Double
        Return Numero("SELECT total FROM dbFINIQUITOS_DET WHERE ID_FINIQUITO = @P0 AND CLAVE_CONCEPTO = @P1", id, clave)
    End Function

    ''' <summary>Faltas de la prueba (tipo FA, un día cada una; ningún dato sembrado usa ese tipo) del trabajador en el libro de
    ''' ausentismos dbENC97/dbDET97.</summary>
    Private Shared Sub Faltas(ByVal clave As String, ByVal ParamArray fechas() As Date)
        Ejecuta("INSERT INTO dbENC97 (CVE_ENC, NUM_DOC, cve146, clave_empresa) VALUES (9901, 9901, @P0, '001')", clave)
        For i As Integer = 0 To fechas.Length - 1
            Ejecuta("INSERT INTO dbDET97 (idDet, CVE_ENC, NUM_DOC, fha194, cve147, txt195, num106) VALUES (@P0, 9901, 9901, @P1, 'FA', 'FALTA', 1)",
                    990100 + i, fechas(i))
        Next
    End Sub

    Private Shared Sub BorraFaltas()
        Ejecuta("DELETE FROM dbDET97 WHERE NUM_DOC = 9901")
        Ejecuta("DELETE FROM dbENC97 WHERE NUM_DOC = 9901")
    End Sub

    ''' <summary>Un control de la pantalla (los WithEvents del diseñador son Friend).</summary>
    Private Shared Function Control(Of T)(ByVal frm As Form, ByVal nombre As String) As T
        Return CType(frm.GetType().GetProperty(nombre, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), T)
    End Function

    Private Shared Sub Pulsa(ByVal frm As Form, ByVal manejador As String)
        frm.GetType().GetMethod(manejador, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, New Object() {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>Un finiquito nuevo de 0001 como lo graba NC620010_01 (grabar_finiquito): tipo, causa y fechas capturados,
    ''' prestaciones del tipo de integración; se aplica en la baja si no se da otra fecha.</summary>
    Private Shared Function NuevoFiniquito(ByVal tipo As String, ByVal baja As Date, Optional ByVal modo As String = "MANUAL", Optional ByVal aplicacion As Date = Nothing) As CLS_FINIQUITO
        Dim f As New CLS_FINIQUITO
        With f
            .ClaveTrabajador = "0001" : .Nombre = "PEREZ LOPEZ JUAN" : .RFC = "PELJ800101AB1"
            .ClaveCompania = "001" : .ClaveSucursal = "MTY" : .ClaveDepartamento = "ADM" : .ClavePuesto = "AUX"
            .TipoFactor = "CONFIANZA" : .FactorIntegracion = 1.0455 : .SalarioDiario = 500 : .SalarioIntegrado = 522.74
            .FechaIngreso = New Date(2024, 1, 15) : .FechaBaja = baja
            .ClaveFiniquito = tipo : .ClaveCausa = "DI" : .ConsideraNomina = False
            .FechaAplicacion = If(aplicacion = Nothing, baja, aplicacion) : .Fecha_Pago = .FechaAplicacion : .LiquidaSaldos = "SI" : .Historial_Vig = "NO"
            .Cheque = 0 : .operacion = "N" : .modo = modo : .Categoria = "NORMAL"
            .DiasAguinaldo = 15 : .DiasVacaciones = 16 : .PorcentajePrima = 25
        End With
        f.Insert()
        Return f
    End Function

    ''' <summary>
    ''' Despido (F03) de 0001 con baja el 20/12/2026: 2.934 años (1,071 días / 365). El cálculo (002 CLS_FINIQUITO con
    ''' CLS_NOMINA_BASE_fin) da indemnización de 90 días (32) = 45,000, 20 días por año (32A) = 20 x 2.934 x 500,
    ''' prima de antigüedad (33) = 12 días por año al doble del salario mínimo (2 x 248.93, menor que 500) y el aguinaldo
    ''' proporcional (30) = 15 / 365 x 354 días x 500. Al cerrar se acumula (anual, columna Finiquito) y 0001 queda de baja;
    ''' desacumular lo resta, reabre el finiquito y lo reactiva.
    ''' </summary>
    <Fact>
    Public Sub Finiquito_Despido_CalculaCierraYDesacumula()
        Dim f As CLS_FINIQUITO = Nothing
        Try
            Dim textos As List(Of String) = Avisos(
                Sub()
                    f = NuevoFiniquito("F03", New Date(2026, 12, 20))
                    f.CalculoFiniquito(True, "001")
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            ' Los días (Cap1) se guardan con dos decimales antes de multiplicar por el salario.
            Dim anios As Double = 1071 / 365
            Assert.Equal(45000.0, Concepto(f.Id, "32"), 2)
            Assert.Equal(Math.Round(20 * anios, 2) * 500, Concepto(f.Id, "32A"), 1)
            Assert.Equal(12 * anios * 2 * 248.93, Concepto(f.Id, "33"), 1)
            Assert.Equal(15 / 365 * 354 * 500, Concepto(f.Id, "30"), 1)
            Dim neto As Double = Concepto(f.Id, "PERC") - Concepto(f.Id, "DEDU")
            Assert.True(Concepto(f.Id, "51") > 0)
            Assert.True(neto > 45000)

            Const AnualFin As String = "SELECT Finiquito FROM dbTrabAcum_A WHERE CLAVE_TRABAJADOR = '0001' AND clave_empresa = '001' AND ANIO = 2026 AND CLAVE_CONCEPTO = '32'"
            Dim antes As Double = Numero(AnualFin)
            textos = Avisos(Sub()
                                Assert.Equal("NO", CStr(CLS_FINIQUITO.ValidaCierreFiniquito(f.Id).Rows(0)("CERRADO")))
                                Assert.Equal("SI", CStr(CLS_FINIQUITO.ValidaNetoPagar(f.Id).Rows(0)("EXISTE")))
                                f.Close()
                            End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.Equal("SI", CStr(CLS_FINIQUITO.ValidaCierreFiniquito(f.Id).Rows(0)("CERRADO")))
            Assert.Equal(Math.Round(neto, 2), Numero("SELECT TOTAL_PAGO FROM dbFINIQUITOS WHERE ID = @P0", f.Id), 2)
            Assert.Equal(antes + 45000.0, Numero(AnualFin), 2)
            Assert.Equal("NO", CStr(Ejecuta("SELECT cve343 FROM dbENC77 WHERE cve107 = '0001'")))
            Assert.Equal(1, CLS_FINIQUITO.GetFiniquitosCerradosByTrabajador("0001").Select("ID = " & f.Id).Length)

            textos = Avisos(Sub() CLS_FINIQUITO.DesacumulaFiniquitos(f.Id))
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.Equal(antes, Numero(AnualFin), 2)
            Assert.Equal("SI", CStr(Ejecuta("SELECT cve343 FROM dbENC77 WHERE cve107 = '0001'")))
            Assert.Equal("NO", CStr(CLS_FINIQUITO.ValidaCierreFiniquito(f.Id).Rows(0)("CERRADO")))
        Finally
            If f IsNot Nothing Then Ejecuta("DELETE FROM dbFINIQUITOS_DET WHERE ID_FINIQUITO = @P0", f.Id) : Ejecuta("DELETE FROM dbFINIQUITOS WHERE ID = @P0", f.Id)
        End Try
    End Sub

    ''' <summary>Renuncia (F01) de 0001 con baja el 31/12/2025, aplicada el 20/12/2026: el aguinaldo proporcional (30)
    ''' cuenta desde el 1 de enero del año de la baja, 15 / 365 x 365 días al sueldo de 450 que tenía entonces.</summary>
    <Fact>
    Public Sub Finiquito_BajaDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Dim f As CLS_FINIQUITO = Nothing
        Try
            Dim textos As List(Of String) = Avisos(
                Sub()
                    f = NuevoFiniquito("F01", New Date(2025, 12, 31), aplicacion:=New Date(2026, 12, 20))
                    f.CalculoFiniquito(True, "001")
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.Equal(15 / 365 * 365 * 450, Concepto(f.Id, "30"), 1)
        Finally
            If f IsNot Nothing Then Ejecuta("DELETE FROM dbFINIQUITOS_DET WHERE ID_FINIQUITO = @P0", f.Id) : Ejecuta("DELETE FROM dbFINIQUITOS WHERE ID = @P0", f.Id)
        End Try
    End Sub

    ''' <summary>
    ''' REVFINIQUITOS (clave DESAFINIQUITOS, 001 NC570010 -> NC570020 "Finiquitos" individual): el finiquito cerrado de
    ''' 0001 se lista por trabajador y fecha de aplicación (CLS_CALCULO.CalculaDesacumFiniquitos) y se desacumula por mes,
    ''' bimestre y año (DesacumulaTotalesFiniquitos): los acumulados vuelven, el finiquito se reabre y 0001 vuelve a estar
    ''' activo.
    ''' </summary>
    <Fact>
    Public Sub Finiquito_Cerrado_SeDesacumulaDesdeRevFiniquitos()
        Dim f As CLS_FINIQUITO = Nothing
        Const Mensual As String = "SELECT coalesce(sum(diciembre), 0) FROM dbTrabAcum_M WHERE CLAVE_TRABAJADOR = '0001' AND ANIO = 2026 AND CLAVE_CONCEPTO = '32'"
        Try
            Dim antes As Double = Numero(Mensual)
            Dim textos As List(Of String) = Avisos(
                Sub()
                    f = NuevoFiniquito("F03", New Date(2026, 12, 20))
                    f.CalculoFiniquito(True, "001")
                    f.Close()
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.Equal(antes + 45000.0, Numero(Mensual), 2)

            Dim lista As DataTable = Nothing
            textos = Avisos(Sub()
                                lista = CLS_CALCULO.CalculaDesacumFiniquitos("0001", New Date(2026, 12, 20))
                                CLS_CALCULO.DesacumulaTotalesFiniquitos("Finiquitos", "Y", "Y", "Y", "", "0001", New Date(2026, 12, 20))
                            End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.True(lista.Rows.Count > 0)
            Assert.Equal(antes, Numero(Mensual), 2)
            Assert.Equal(1.0, Numero("SELECT ACTIVO FROM dbFINIQUITOS WHERE ID = @P0", f.Id))
            Assert.Equal("SI", CStr(Ejecuta("SELECT cve343 FROM dbENC77 WHERE cve107 = '0001'")))
        Finally
            If f IsNot Nothing Then Ejecuta("DELETE FROM dbFINIQUITOS_DET WHERE ID_FINIQUITO = @P0", f.Id) : Ejecuta("DELETE FROM dbFINIQUITOS WHERE ID = @P0", f.Id)
            Ejecuta("UPDATE dbENC77 SET cve343 = 'SI', fha578 = NULL WHERE cve107 = '0001'")
        End Try
    End Sub

    ''' <summary>
    ''' FINIQUITOS 00 (NC600010 Nuevo / Editar): NC600010_01 da de alta el tipo T9 con Operacion "A" (folio del bloque 199)
    ''' y, abierto con Operacion "E", lo carga y guarda el cambio; una clave repetida no se da de alta.
    ''' </summary>
    <Fact>
    Public Sub TipoFiniquito_SeAgregaYSeCambiaEnNC600010_01()
        Try
            Dim textos As List(Of String) = Avisos(
                Sub()
                    Using frm As New NC600010_01 With {.Operacion = "A"}
                        frm.Show()
                        Control(Of TextBox)(frm, "txtClave").Text = "T9"
                        Control(Of TextBox)(frm, "txtDescripcion").Text = "RETIRO VOLUNTARIO"
                        Control(Of TextBox)(frm, "txtDiasFijos").Text = "45"
                        Control(Of TextBox)(frm, "txtPrimaAntiguedad").Text = "12"
                        Pulsa(frm, "btnGrabar_Click")
                    End Using
                End Sub)
            Assert.Equal(New String() {"Información actualizada"}, textos.ToArray())
            Assert.Equal(45.0, Numero("SELECT dias_fijos FROM dbENC199 WHERE cve331 = 'T9'"))

            textos = Avisos(
                Sub()
                    Using frm As New NC600010_01 With {.Operacion = "E", .CveTipo = "T9"}
                        frm.Show()
                        Assert.Equal("45", Control(Of TextBox)(frm, "txtDiasFijos").Text)
                        Control(Of TextBox)(frm, "txtDescripcion").Text = "RETIRO VOLUNTARIO PACTADO"
                        Control(Of TextBox)(frm, "txtDiasVar").Text = "20"
                        Pulsa(frm, "btnGrabar_Click")
                    End Using
                    Using frm As New NC600010_01 With {.Operacion = "A"}
                        frm.Show()
                        Control(Of TextBox)(frm, "txtClave").Text = "T9"
                        Pulsa(frm, "btnGrabar_Click")
                    End Using
                End Sub)
            Assert.Equal(New String() {"Información actualizada", "El tipo de finiquito ya existe"}, textos.ToArray())
            Assert.Equal("RETIRO VOLUNTARIO PACTADO", CStr(Ejecuta("SELECT descripcion FROM dbENC199 WHERE cve331 = 'T9'")))
            Assert.Equal(20.0, Numero("SELECT dias_var FROM dbENC199 WHERE cve331 = 'T9'"))
            Assert.Equal(1.0, Numero("SELECT count(*) FROM dbENC199 WHERE cve331 = 'T9'"))
        Finally
            Ejecuta("DELETE FROM dbENC199 WHERE cve331 = 'T9'")
        End Try
    End Sub

    ''' <summary>
    ''' FINIQUITOS 65 (NC650010): para calcular se listan los activos de la sucursal sin finiquito cerrado (0003 está de
    ''' baja); el finiquito MASIVO calculado lo vuelve a encontrar GetExisteFiniquitoMasivo (se actualiza, no se duplica) y
    ''' queda en la lista para cerrar con esa fecha de baja.
    ''' </summary>
    <Fact>
    Public Sub FiniquitoMasivo_ListaLaSucursalYEncuentraElCalculado()
        Dim baja As New Date(2026, 12, 20)
        Dim f As CLS_FINIQUITO = Nothing
        Try
            Dim calcular As DataTable = Nothing, cerrar As DataTable = Nothing
            Dim textos As List(Of String) = Avisos(
                Sub()
                    calcular = CLS_TRABAJADOR.GetTrabajadoresFiniquitosMasivos("001", "t.cve111 in ('MTY')", "", 0, baja, baja, 0)
                    f = NuevoFiniquito("F01", baja, "MASIVO")
                    f.CalculoFiniquito(True, "001")
                End Sub)
            Dim otro As New CLS_FINIQUITO With {.ClaveTrabajador = "0001", .ClaveCompania = "001", .FechaBaja = baja}
            textos.AddRange(Avisos(Sub()
                                       otro.GetExisteFiniquitoMasivo()
                                       cerrar = CLS_TRABAJADOR.GetTrabajadoresFiniquitosMasivos("001", "t.cve111 in ('MTY')", "", 2, baja, baja, 0)
                                   End Sub))
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.Equal(New String() {"0001", "0002"}, calcular.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CLAVE_TRABAJADOR"))).ToArray())
            Assert.Equal(f.Id, otro.Id)
            Assert.Equal(New String() {"0001"}, cerrar.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CLAVE_TRABAJADOR"))).ToArray())
        Finally
            If f IsNot Nothing Then Ejecuta("DELETE FROM dbFINIQUITOS_DET WHERE ID_FINIQUITO = @P0", f.Id) : Ejecuta("DELETE FROM dbFINIQUITOS WHERE ID = @P0", f.Id)
        End Try
    End Sub

    ''' <summary>
    ''' FINIQUITOS 66 (NC660010_01 Grabar): la requisición de 0003 con el concepto 29 capturado se guarda por
    ''' CLS_RequisicionFiniquitosBAL (dbREQFINIQUITOS y sus líneas dbREQRESFINIQUITO) y se lee de vuelta con su línea.
    ''' </summary>
    <Fact>
    Public Sub RequisicionFiniquito_SeGuardaConSusConceptos()
        Dim bal As New Layers.Business.CLS_RequisicionFiniquitosBAL
        Dim id As Integer = 0
        ' Las capas de 038 toman la cadena de la configuración de PROCNASA, que el SUB_MAIN de FINIQUITOS apunta a gCONFIG.
        Dim cadena As String = Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG.CONN_STRING_SIST
        Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG.CONN_STRING_SIST = Conexion
        Try
            Dim req As New Layers.Entity.CLS_RequisicionFiniquitoInfo With {
                .CLAVE_TRABAJADOR = "0003", .NOMBRE = "SANCHEZ DIAZ PEDRO", .RFC = "", .CLAVE_COMPANIA = "001", .CLAVE_SUCURSAL = "MTY",
                .CLAVE_DEPTO = "ADM", .CLAVE_PUESTO = "AUX", .TIPO_FACTOR = "CONFIANZA", .FACTOR_INTEGRACION = 1.0452,
                .SALARIO_DIARIO = 300, .SALARIO_INTEGRADO = 313.56, .FECHA_INGRESO = New Date(2023, 6, 1),
                .FECHA_BAJA = New Date(2026, 6, 30), .FECHA_APLICACION = New Date(2026, 6, 30), .HISTORIAL_VIG = "NO",
                .OPERACION = "N", .MODO = "MANUAL", .zReqResFiniquito = New List(Of Layers.Entity.CLS_RequisicionResFiniquitoInfo)}
            req.zReqResFiniquito.Add(New Layers.Entity.CLS_RequisicionResFiniquitoInfo With {.CLAVE_CONCEPTO = "29", .CAP2 = 1000, .TOTAL = 1000, .CAPTURADO = True})
            id = bal.Save(req)
            Assert.True(id > 0)
            Dim leida As Layers.Entity.CLS_RequisicionFiniquitoInfo = bal.GetEntityObjects(id)
            Assert.Equal("0003", leida.CLAVE_TRABAJADOR.Trim)
            Assert.Equal(1000.0, leida.zReqResFiniquito.Single(Function(c) c.CLAVE_CONCEPTO.Trim = "29").CAP2, 2)
        Finally
            If id > 0 Then bal.Delete(id)
            Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG.CONN_STRING_SIST = cadena
        End Try
    End Sub

    ''' <summary>
    ''' AGUINALDO 10 (NA100010 -> NA200010 Afectar): 15 días de aguinaldo en proporción a los días del año menos las faltas
    ''' escogidas (art. 87 LFT): 0001 con 2 faltas tiene 363 días, 15 x 363 / 365 días a 500 diarios; afectar deja el
    ''' concepto 30 (días y monto) en la nómina actual (periodo 202624).
    ''' </summary>
    <Fact>
    Public Sub Aguinaldo_ProporcionalALosDiasTrabajados_SeAfectaEnLaNomina()
        Dim agui As New AGUINALDO.CLS_AGUINALDO With {.SP_TipoNomina_aguinaldo = "1"}
        Try
            Faltas("0001", New Date(2026, 3, 10), New Date(2026, 3, 11))
            Dim dt As DataTable = Nothing
            Dim textos As List(Of String) = Avisos(
                Sub()
                    dt = agui.CalculoDeAguinaldo(" AND (D.cve147 IN ('FA'))", " ", " ", " ", "1", " AND (t.cve111 IN ('MTY'))", "001", "2026", "NO")
                    agui.AfectaAguinaldoEnNomina("001")
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Dim r As DataRow = dt.Select("CLAVE_TRABAJADOR = '0001'")(0)
            Assert.Equal(363.0, CDbl(r("dias_trabajados")))
            Assert.Equal(15 * 363 / 365.0, CDbl(r("dias_aguinaldo_real")), 4)
            Assert.Equal(Math.Round(15 * 363 / 365.0 * 500, 2), CDbl(r("aguinaldo")), 2)
            Assert.Equal(CDbl(r("aguinaldo")), Numero("SELECT CAP2 FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '0001' AND CLAVE_CONCEPTO = '30' AND CLAVE_PERIODO = '202624'"), 2)
        Finally
            BorraFaltas()
            Ejecuta("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_CONCEPTO = '30' AND clave_empresa = '001'")
            Ejecuta("DELETE FROM dbAGUINALDO_CALC WHERE CLAVE_EMPRESA = '001'")
        End Try
    End Sub

    ''' <summary>
    ''' AGUINALDO, Ajuste (NA110010 -> NA220010): sólo se ajusta a quien trabajó al menos los días mínimos (art. 97 LISR):
    ''' con mínimo 365, 0001 (2 faltas) queda en NO y 0002 en SI; la diferencia que calcula la forma entra a la nómina como
    ''' 51D sólo para los renglones en SI.
    ''' </summary>
    <Fact>
    Public Sub AjusteAnualAguinaldo_SoloConLosDiasMinimos_EntraALaNomina()
        Dim ajuste As New AGUINALDO.CLS_AGUINALDO With {.SP_TipoNomina_aguinaldo = "1"}
        Try
            Faltas("0001", New Date(2026, 3, 10), New Date(2026, 3, 11))
            Dim dt As DataTable = Nothing
            Dim textos As List(Of String) = Avisos(
                Sub()
                    dt = ajuste.AjusteAnual(2026, New Date(2026, 1, 1), 365, 400000, True, 0, False, " AND (D.cve147 IN ('FA'))", " ", "1", " ", "001", "SI")
                    AGUINALDO.CLS_AGUINALDO.UpdateTrabajadorAjuste("0001", 100)
                    AGUINALDO.CLS_AGUINALDO.UpdateTrabajadorAjuste("0002", -250)
                    ajuste.AfectaAjusteAnualEnNomina(False, "001")
                End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.Equal("NO", CStr(dt.Select("CLAVE_TRABAJADOR = '0001'")(0)("ajuste")))
            Assert.Equal("SI", CStr(dt.Select("CLAVE_TRABAJADOR = '0002'")(0)("ajuste")))
            Assert.Equal(0.0, Numero("SELECT count(*) FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '0001' AND CLAVE_CONCEPTO = '51D'"))
            Assert.Equal(-250.0, Numero("SELECT TOTAL FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '0002' AND CLAVE_CONCEPTO = '51D' AND CLAVE_PERIODO = '202624'"), 2)
        Finally
            BorraFaltas()
            Ejecuta("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_CONCEPTO = '51D' AND clave_empresa = '001'")
        End Try
    End Sub

    ''' <summary>
    ''' VARIABILIDAD 41 (NC410010 -> NC420010 Afectar): la parte variable del SDI del 6o bimestre es lo percibido por
    ''' conceptos variables (concepto 10 = 3,000) entre los días del bimestre menos las faltas (61 - 2 = 59, art. 30 LSS);
    ''' el SDI es sueldo x factor de integración + variable. Afectar deja el movimiento de salario (CV) y los salarios del
    ''' kardex de 0001.
    ''' </summary>
    <Fact>
    Public Sub Variabilidad_PromediaLoVariableDelBimestre_YAfectaElSDI()
        Dim imss As New ZALBENO.CLS_IMSS With {.CveEmpresa = "001", .regpat = "", .Bimestre = 6, .Ejercicio = 2026,
            .FechaInicial = New Date(2026, 11, 1), .FechaFinal = New Date(2026, 12, 31), .FechaAplicacion = New Date(2027, 1, 1),
            .Baja = "NO", .AuseAPlica = "('FA')", .IncaAPlica = "('I')", .BaseDias = 0}
        ' Afectar cambia los salarios de todos los trabajadores de la empresa: se guardan para dejarlos como estaban.
        Dim sueldos As New DataTable
        Try
            Using da As New SqlDataAdapter("SELECT cve107, num65, num66, num67, num316, num273 FROM dbENC77 WHERE cve340 = '001'", Conexion)
                da.Fill(sueldos)
            End Using
            Ejecuta("INSERT INTO dbTrabAcum_B (CLAVE_TRABAJADOR, clave_empresa, ANIO, CLAVE_CONCEPTO, Bimestre_6, Tipo) VALUES ('0001', '001', 2026, '10', 3000, 'P')")
            Faltas("0001", New Date(2026, 11, 5), New Date(2026, 12, 2))
            imss.CalculoVariablesImss()
            Dim r As DataRow = ZALBENO.CLS_IMSS.GetMovimientoBimestre(2026, 6, "", "001", 0).Select("CLAVE_TRABAJADOR = '0001'")(0)
            Assert.Equal(59.0, CDbl(r("dias_aplicar")))
            Assert.Equal(Math.Round(3000 / 59, 2), CDbl(r("nuevo_variable")), 2)
            Dim sdi As Double = Math.Round(500 * CDbl(r("nuevo_factor")) + CDbl(r("nuevo_variable")), 2)
            Assert.Equal(sdi, CDbl(r("nuevo_integrado")), 2)

            imss.AfectaVariablesImss("001")
            Assert.Equal(Math.Round(3000 / 59, 2), Numero("SELECT num66 FROM dbENC77 WHERE cve107 = '0001'"), 2)
            Assert.Equal(sdi, Numero("SELECT num67 FROM dbENC77 WHERE cve107 = '0001'"), 2)
            Assert.Equal(1.0, Numero("SELECT count(*) FROM dbENC89 e JOIN dbDET89 d ON d.CVE_ENC = e.CVE_ENC WHERE e.cve139 = '0001' AND d.cve145 = 'CV' AND d.fha188 = '2027-01-01'"))
            Assert.Equal("SI", CStr(ZALBENO.CLS_IMSS.GetValidaCandadoBimestrales(2026, 6, "", "001").Rows(0)("candado")))
        Finally
            BorraFaltas()
            Ejecuta("DELETE FROM dbTrabAcum_B WHERE CLAVE_TRABAJADOR = '0001' AND ANIO = 2026 AND CLAVE_CONCEPTO = '10'")
            Ejecuta("DELETE FROM dbIMSS_VARIABILIDAD WHERE CLAVE_EMPRESA = '001'")
            Ejecuta("DELETE FROM dbDET89 WHERE cve145 = 'CV' AND fha188 = '2027-01-01'")
            For Each t As DataRow In sueldos.Rows
                Ejecuta("UPDATE dbENC77 SET num65 = @P1, num66 = @P2, num67 = @P3, num316 = @P4, num273 = @P5 WHERE cve107 = @P0", t.ItemArray)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' PTU (PT100010, CLS_PTU): la mitad del monto va por días trabajados y la otra por el salario del año (art. 123 LFT):
    ''' 0001 y 0002 trabajaron 365 días, 0003 181 (baja el 30/06); el sueldo diario de 0002 (850.50) se topa en 600
    ''' (art. 127-II). Con 200 días mínimos 0003 no participa. Afectar deja el concepto 31 en la nómina actual.
    ''' </summary>
    <Fact>
    Public Sub PTU_MitadPorDiasMitadPorSalario_ConTope_SeAfectaEnLaNomina()
        Dim ptu As New PTU.CLS_PTU With {.Clave_Empresa = "001", .SP_Anio = 2026, .SP_MontoRepartir = 90000, .SP_Ausentismos = "",
                                         .SP_RamasIMSS = "", .SP_SueldoDiarioTope = 600, .Aplica_Ausentismo = 0, .DiasVig = 0}
        Try
            Dim dt As DataTable = Nothing
            Dim textos As List(Of String) = Avisos(Sub() dt = ptu.CalculoDePtu())
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Dim fila As Func(Of String, DataRow) = Function(c) dt.Select("CLAVE_TRABAJADOR = '" & c & "'")(0)
            Dim sueldos As Double = 500 * 365 + 600 * 365 + 300 * 181
            Assert.Equal(600 * 365.0, CDbl(fila("0002")("Sueldo_Anual")), 2)
            Assert.Equal(Math.Round(45000 * 181 / 911.0, 2), CDbl(fila("0003")("Ptu_Dias")), 2)
            Assert.Equal(Math.Round(45000.0 * 500 * 365 / sueldos, 2), CDbl(fila("0001")("Ptu_Sueldo")), 2)
            Assert.Equal(90000.0, dt.Rows.Cast(Of DataRow).Sum(Function(r) CDbl(r("Total"))), 1)

            ptu.DiasVig = 200
            textos = Avisos(Sub()
                                dt = ptu.CalculoDePtu()
                                ptu.AfectaPtuEnNomina()
                            End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.Equal(0, dt.Select("CLAVE_TRABAJADOR = '0003'").Length)
            Assert.Equal(Math.Round(45000 / 2.0, 2), CDbl(fila("0001")("Ptu_Dias")), 2)
            Assert.Equal(90000.0, Numero("SELECT sum(CAP2) FROM dbTRABNOMI_ACT WHERE CLAVE_CONCEPTO = '31' AND CLAVE_PERIODO = '202624'"), 1)
        Finally
            Ejecuta("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_CONCEPTO = '31' AND clave_empresa = '001'")
            Ejecuta("DELETE FROM dbPTU_CALC WHERE CLAVE_EMPRESA = '001'")
        End Try
    End Sub

    ''' <summary>
    ''' INDICADORES (CLS_INDICADORES): en 2026 la empresa 001 empieza con 3 trabajadores, 0003 se da de baja y termina con
    ''' 2: rotación = 1 / 2.5 x 100 = 40 %; por puesto, AUX tiene la baja y GER no.
    ''' </summary>
    <Fact>
    Public Sub Indicadores_PlantillaBajasYRotacion()
        Dim dt As DataTable = Nothing, porPuesto As DataTable = Nothing
        Dim textos As List(Of String) = Avisos(
            Sub()
                dt = INDICADORES.CLS_INDICADORES.Get_INDI_DatosRecursosHumanos_("001", "", "", "Empresa", "", "", New Date(2026, 1, 1), New Date(2026, 12, 31))
                porPuesto = INDICADORES.CLS_INDICADORES.Get_INDI_DatosRecursosHumanos_("001", "", "", "Puesto", "", "", New Date(2026, 1, 1), New Date(2026, 12, 31))
            End Sub)
        Assert.True(textos.Count = 0, String.Join(" | ", textos))
        Dim r As DataRow = dt.Rows(0)
        Assert.Equal(3, CInt(r("PLANTILLA_INICIAL")))
        Assert.Equal(1, CInt(r("BAJAS")))
        Assert.Equal(2, CInt(r("PLANTILLA_FINAL")))
        Assert.Equal(40.0, CDbl(r("ROTACION")), 2)
        Assert.Equal(1, CInt(porPuesto.Select("AGRUPADOR = 'AUX'")(0)("BAJAS")))
        Assert.Equal(0, CInt(porPuesto.Select("AGRUPADOR = 'GER'")(0)("BAJAS")))
    End Sub

End Class
