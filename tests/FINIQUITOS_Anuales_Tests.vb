Imports System.Data.SqlClient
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

    ''' <summary>Total de un concepto en el detalle del finiquito.</summary>
    Private Shared Function Concepto(ByVal id As Integer, ByVal clave As String) As Double
        Return Numero("SELECT total FROM dbFINIQUITOS_DET WHERE ID_FINIQUITO = @P0 AND CLAVE_CONCEPTO = @P1", id, clave)
    End Function

    ''' <summary>Un finiquito nuevo de 0001 como lo graba NC620010_01 (grabar_finiquito): tipo, causa y fechas capturados,
    ''' prestaciones del tipo de integración.</summary>
    Private Shared Function NuevoFiniquito(ByVal tipo As String, ByVal baja As Date) As CLS_FINIQUITO
        Dim f As New CLS_FINIQUITO
        With f
            .ClaveTrabajador = "0001" : .Nombre = "PEREZ LOPEZ JUAN" : .RFC = "PELJ800101AB1"
            .ClaveCompania = "001" : .ClaveSucursal = "MTY" : .ClaveDepartamento = "ADM" : .ClavePuesto = "AUX"
            .TipoFactor = "CONFIANZA" : .FactorIntegracion = 1.0455 : .SalarioDiario = 500 : .SalarioIntegrado = 522.74
            .FechaIngreso = New Date(2024, 1, 15) : .FechaBaja = baja
            .ClaveFiniquito = tipo : .ClaveCausa = "DI" : .ConsideraNomina = False
            .FechaAplicacion = baja : .Fecha_Pago = baja : .LiquidaSaldos = "SI" : .Historial_Vig = "NO"
            .Cheque = 0 : .operacion = "N" : .modo = "MANUAL" : .Categoria = "NORMAL"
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

End Class
