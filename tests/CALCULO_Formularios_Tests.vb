Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

''' <summary>
''' Cálculo general de nómina de CALCULO.exe (001 NC510011 -> 002 CLS_CALCULO.CalculoGeneral) con los formularios de
''' cliente de 002: db/085_formularios_clientes.sql tiene una empresa por formulario (851 LORVEZA ... 857
''' VELNOTRO), nómina 3 quincenal, periodo 2026NN del 1 al 15 de diciembre (15 días, tabla de ISR 55), y un trabajador
''' 85N1 con dos faltas (3 y 4 de diciembre) y un préstamo del concepto 63 (abonos de 500, saldo 3,000). Cada prueba
''' calcula su empresa y revisa lo que calcula su formulario.
''' </summary>
Public Class CALCULO_Formularios_Tests

    Public Sub New()
        ConectaSistema()
    End Sub

    ''' <summary>Calcula la nómina de la empresa como NC510011 (cultura es-MX como el SUB_MAIN de CALCULO.exe) y regresa
    ''' los avisos que mostró.</summary>
    Private Shared Function Calcula(ByVal empresa As String, ByVal periodo As String) As List(Of String)
        Dim cultura As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")
            Return Avisos(
                Sub()
                    Using lbl As New Label, pbar As New ProgressBar
                        g_PERIODO_ACTUAL = periodo
                        Dim p As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClaveEmpresaByEspeciales(periodo, empresa)
                        gPARAMS02.LoadParametrosSistema()
                        SetVariablesDeEntorno(p)
                        CLS_CALCULO.CalculoGeneral(p, "CLAVE_COMPANIA in ('" & empresa & "')", "CLAVE_SUCURSAL in ('CLI')", "CLAVE_NOMINA in ('3')", lbl, pbar, "ADMIN", empresa, "NO")
                    End Using
                End Sub)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
    End Function

    ''' <summary>Deja la captura de un concepto del trabajador en la nómina actual (dbTRABNOMI_ACT).</summary>
    Private Shared Sub Captura(ByVal trabajador As String, ByVal empresa As String, ByVal periodo As String, ByVal concepto As String, ByVal cap1 As Double, ByVal cap2 As Double)
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = @T AND CLAVE_PERIODO = @P AND CLAVE_CONCEPTO = @C; " &
                                                                        "INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, CAP1, CAP2, CAP3, TOTAL) VALUES (@T, @E, '3', @P, @C, @C1, @C2, 0, 0)", cn)
            cmd.Parameters.AddWithValue("@T", trabajador)
            cmd.Parameters.AddWithValue("@E", empresa)
            cmd.Parameters.AddWithValue("@P", periodo)
            cmd.Parameters.AddWithValue("@C", concepto)
            cmd.Parameters.AddWithValue("@C1", cap1)
            cmd.Parameters.AddWithValue("@C2", cap2)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Importe calculado (TOTAL, o SALDO) de un concepto del trabajador en el periodo.</summary>
    Private Shared Function Importe(ByVal trabajador As String, ByVal periodo As String, ByVal concepto As String, Optional ByVal columna As String = "TOTAL") As Double
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("SELECT " & columna & " FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = @T AND CLAVE_CONCEPTO = @C AND CLAVE_PERIODO = @P", cn)
            cmd.Parameters.AddWithValue("@T", trabajador)
            cmd.Parameters.AddWithValue("@C", concepto)
            cmd.Parameters.AddWithValue("@P", periodo)
            cn.Open()
            Dim v As Object = cmd.ExecuteScalar()
            Return If(v Is Nothing OrElse IsDBNull(v), 0, CDbl(v))
        End Using
    End Function

    ''' <summary>LORVEZA: las faltas dejan 13 días de sueldo; el préstamo abona 500 y deja 2,500 de saldo
    ''' (fnAplicaSaldoSyDeducciones, operación N); d_61_ANTICIPO_DE_SUELDO_ cobra el día capturado al sueldo diario.</summary>
    <Fact>
    Public Sub Lorveza_SueldoConFaltas_AbonoDelPrestamo_AnticipoEnDias()
        Captura("8511", "851", "202685", "61", 1, 0)
        Dim avisos As List(Of String) = Calcula("851", "202685")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(13 * 500.0, Importe("8511", "202685", "01"), 2)
        Assert.Equal(500.0, Importe("8511", "202685", "63"), 2)
        Assert.Equal(2500.0, Importe("8511", "202685", "63", "SALDO"), 2)
        Assert.Equal(500.0, Importe("8511", "202685", "61"), 2)
    End Sub

    ''' <summary>PELDADOR: paga los 15 días y descuenta las faltas como percepción negativa (06); d_52_Imss cobra
    ''' prestaciones en dinero y gastos médicos del trabajador (0.25 % + 0.375 % del SDI 470.48) por los 15 días. Los
    ''' vales capturados (45, 1,000, bajo el tope) quedan exentos en el propio 45 y no suben PGR1.</summary>
    <Fact>
    Public Sub Peldador_FaltasComoPercepcionNegativa_ImssDeLos15Dias()
        Captura("8521", "852", "202686", "45", 1000, 0)
        Dim avisos As List(Of String) = Calcula("852", "202686")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(15 * 450.0, Importe("8521", "202686", "01"), 2)
        Assert.Equal(-2 * 450.0, Importe("8521", "202686", "06"), 2)
        Assert.Equal(5850.0, Importe("8521", "202686", "PGR1"), 2)
        Assert.Equal(470.48 * (0.25 + 0.375) / 100 * 15, Importe("8521", "202686", "52"), 2)
        Assert.Equal(500.0, Importe("8521", "202686", "63"), 2)
        Assert.Equal(1000.0, Importe("8521", "202686", "45", "EXENTO"), 2)
    End Sub

    ''' <summary>SOLVER: aplica los saldos con operación F, que liquida el préstamo completo (3,000);
    ''' d_65C_DIAS_PAGADOS_EXE_ cobra el día pagado de más al sueldo diario. Los vales capturados (45, 1,000, bajo el
    ''' tope) quedan exentos en el propio 45.</summary>
    <Fact>
    Public Sub Solver_PrestamoLiquidadoCompleto_DiaPagadoDeMas()
        Captura("8531", "853", "202687", "65C", 1, 0)
        Captura("8531", "853", "202687", "45", 1000, 0)
        Dim avisos As List(Of String) = Calcula("853", "202687")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(13 * 600.0, Importe("8531", "202687", "01"), 2)
        Assert.Equal(3000.0, Importe("8531", "202687", "63"), 2)
        Assert.Equal(600.0, Importe("8531", "202687", "65C"), 2)
        Assert.Equal(1000.0, Importe("8531", "202687", "45", "EXENTO"), 2)
    End Sub

    ''' <summary>RSA: el permiso con goce capturado (02I, 2 días) se paga al sueldo diario de 400, como el calculado.</summary>
    <Fact>
    Public Sub Rsa_PermisoConGoceCapturadoSePaga()
        Captura("8621", "862", "202696", "02I", 2, 0)
        Dim avisos As List(Of String) = Calcula("862", "202696")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(2 * 400.0, Importe("8621", "202696", "02I"), 2)
    End Sub

    ''' <summary>CRYSTAL_LANRANIA: p_02I_PermisoCSueldo paga los días capturados de permiso con goce al sueldo diario,
    ''' con el mismo signo que los que toma de DIASC.</summary>
    <Fact>
    Public Sub CrystalLanrania_PermisoConGoceCapturadoSePaga()
        Captura("8631", "863", "202697", "02I", 2, 0)
        Dim avisos As List(Of String) = Calcula("863", "202697")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(2 * 420.0, Importe("8631", "202697", "02I"), 2)
    End Sub

    ''' <summary>CRYSTAL_NAR, CRYSTAL_SELMERO y CRYSTAL_SHAM: p_02I_PermisoCSueldo paga los días capturados de permiso
    ''' con goce al sueldo diario, con el mismo signo que los que toma de DIASC. CRYSTAL_SHAM calcula sin avisos (su
    ''' c_PGR1_PERCEPCION_GRAVADA_ compara el reglamento como número).</summary>
    <Fact>
    Public Sub CrystalNarSelmeroSham_PermisoConGoceCapturadoSePaga()
        Captura("8641", "864", "202698", "02I", 2, 0)
        Captura("8651", "865", "202699", "02I", 2, 0)
        Captura("8661", "866", "202700", "02I", 2, 0)
        Dim avisos As List(Of String) = Calcula("864", "202698")
        avisos.AddRange(Calcula("865", "202699"))
        avisos.AddRange(Calcula("866", "202700"))
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(2 * 440.0, Importe("8641", "202698", "02I"), 2)
        Assert.Equal(2 * 460.0, Importe("8651", "202699", "02I"), 2)
        Assert.Equal(2 * 480.0, Importe("8661", "202700", "02I"), 2)
    End Sub

    ''' <summary>CRYSTAL_NAR, CRYSTAL_VTA y DRATEREL: el IMSS capturado (52, Cap1 = 100) es un importe: d_52_Imss lo
    ''' cobra tal cual y los días pagados (DNOM) siguen siendo los 5 del ingreso (11 de diciembre) al fin del periodo.</summary>
    <Fact>
    Public Sub CrystalNarVtaDraterel_ImssCapturadoNoSumaDiasPagados()
        For Each c As String() In {New String() {"864", "202698"}, New String() {"867", "202701"}, New String() {"871", "202705"}}
            Captura(c(0) & "1", c(0), c(1), "52", 100, 0)
            Dim avisos As List(Of String) = Calcula(c(0), c(1))
            Assert.True(avisos.Count = 0, c(0) & ": " & String.Join(" | ", avisos))
            Assert.Equal(100.0, Importe(c(0) & "1", c(1), "52"), 2)
            Assert.Equal(5.0, Importe(c(0) & "1", c(1), "DNOM"), 2)
        Next
    End Sub

    ''' <summary>CRYSTAL_SHAM y DRATEREL: con 01A marcado en IETU (captura de conceptos), c_DOS_POR_CIENTO_SN_ suma a
    ''' BIETU solo los conceptos de la lista: el sueldo (01) no entra aunque su clave esté dentro de "01A".</summary>
    <Fact>
    Public Sub CrystalShamDraterel_BaseIetuSoloDeLosConceptosMarcados()
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("UPDATE dbENC49 SET APLICA_IETU = @A WHERE cve93 = '01A'", cn)
            cn.Open()
            cmd.Parameters.AddWithValue("@A", "SI")
            cmd.ExecuteNonQuery()
            Try
                For Each c As String() In {New String() {"866", "202700"}, New String() {"871", "202705"}}
                    Dim avisos As List(Of String) = Calcula(c(0), c(1))
                    Assert.True(avisos.Count = 0, c(0) & ": " & String.Join(" | ", avisos))
                    Assert.True(Importe(c(0) & "1", c(1), "01") > 0)
                    Assert.Equal(0.0, Importe(c(0) & "1", c(1), "BIETU"), 2)
                Next
            Finally
                cmd.Parameters("@A").Value = "NO"
                cmd.ExecuteNonQuery()
            End Try
        End Using
    End Sub

    ''' <summary>CRYSTAL_VTA: p_02P_PermisoPaternidad paga los días capturados de permiso de paternidad (Cap1) al sueldo
    ''' diario, como los que toma de DPXP.</summary>
    <Fact>
    Public Sub CrystalVta_PermisoPaternidadCapturadoSePagaPorDias()
        Captura("8671", "867", "202701", "02P", 3, 0)
        Dim avisos As List(Of String) = Calcula("867", "202701")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(3 * 520.0, Importe("8671", "202701", "02P"), 2)
    End Sub

    ''' <summary>CRYSTAL_SYMERIO: c_PGR1_PERCEPCION_GRAVADA_ suma a PGR1 lo gravado de las percepciones de reglamento 80,
    ''' el sueldo de los 5 días desde el ingreso (11 de diciembre).</summary>
    <Fact>
    Public Sub CrystalSymerio_PercepcionGravadaEnPgr1()
        Dim avisos As List(Of String) = Calcula("868", "202702")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(5 * 500.0, Importe("8681", "202702", "PGR1"), 2)
    End Sub

    ''' <summary>DISENO, DISENOS, DRATEREL, CYVEVIK, ELLAVO y GALMETOR: p_02I_PermisoCSueldo paga los días capturados
    ''' de permiso con goce al sueldo diario, con el mismo signo que los que toma de DIASC.</summary>
    <Fact>
    Public Sub DisenoDisenosDraterelCyvevikEllavoGalmetor_PermisoConGoceCapturadoSePaga()
        Dim casos()() As Object = {New Object() {"869", "202703", 540.0}, New Object() {"870", "202704", 560.0},
                                   New Object() {"871", "202705", 580.0}, New Object() {"872", "202706", 600.0},
                                   New Object() {"873", "202707", 620.0}, New Object() {"874", "202708", 640.0}}
        For Each c As Object() In casos
            Captura(c(0) & "1", c(0), c(1), "02I", 2, 0)
            Dim avisos As List(Of String) = Calcula(c(0), c(1))
            Assert.True(avisos.Count = 0, c(0) & ": " & String.Join(" | ", avisos))
            Assert.Equal(2 * CDbl(c(2)), Importe(c(0) & "1", c(1), "02I"), 2)
        Next
    End Sub

    ''' <summary>VALMEVEL: d_51D_AjusteAnualIspt pasa el ajuste anual capturado a favor (-150) al concepto 890Z, que
    ''' suma a las percepciones, y deja 51D en cero.</summary>
    <Fact>
    Public Sub Valmevel_AjusteAnualAFavorPasaA890Z()
        Captura("8541", "854", "202688", "51D", -150, 0)
        Dim avisos As List(Of String) = Calcula("854", "202688")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(13 * 380.0, Importe("8541", "202688", "01"), 2)
        Assert.Equal(150.0, Importe("8541", "202688", "890Z"), 2)
        Assert.Equal(0.0, Importe("8541", "202688", "51D"), 2)
        Assert.Equal(13 * 380.0 + 150, Importe("8541", "202688", "PERC"), 2)
    End Sub

    ''' <summary>VALMEVEL: los vales de despensa capturados (45 = 1,000, bajo el tope de 30 salarios mínimos) quedan
    ''' exentos en el propio 45. Borra la captura al terminar.</summary>
    <Fact>
    Public Sub Valmevel_ValesCapturadosExentosEn45()
        Try
            Captura("8541", "854", "202688", "45", 1000, 0)
            Dim avisos As List(Of String) = Calcula("854", "202688")
            Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
            Assert.Equal(1000.0, Importe("8541", "202688", "45", "EXENTO"), 2)
        Finally
            FINIQUITOS_Anuales_Tests.Ejecuta("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '8541' AND CLAVE_CONCEPTO = '45'")
        End Try
    End Sub

    ''' <summary>WELMEDEX: d_53_VALES_DESPENSA_ copia los vales capturados (400) a la percepción 45; el ISR es el de la
    ''' tabla 55 menos el subsidio sobre la percepción gravada de 13 días.</summary>
    <Fact>
    Public Sub Welmedex_ValesCapturadosEnPercepcion45_IsrDeLaTabla()
        Captura("8551", "855", "202689", "53", 400, 0)
        Dim isr As Double
        Dim avisos As List(Of String) = Calcula("855", "202689")
        isr = CLS_IMPUESTOS.CalculoImpuestoSegunTabla("55", 9100) - CLS_IMPUESTOS.CalculoSubsidioSegunTabla("55", 9100)
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(13 * 700.0, Importe("8551", "202689", "PGR1"), 2)
        Assert.Equal(400.0, Importe("8551", "202689", "53"), 2)
        Assert.Equal(400.0, Importe("8551", "202689", "45"), 2)
        Assert.Equal(isr, Importe("8551", "202689", "51"), 2)
    End Sub

    ''' <summary>WELMEDEX: los permisos capturados por días se pagan al sueldo diario (700): con goce (02I, 2 días) en
    ''' positivo y de paternidad (02P, 3 días). Borra sus capturas al terminar, porque el periodo es el de la prueba de
    ''' vales.</summary>
    <Fact>
    Public Sub Welmedex_PermisosCapturadosPorDiasSePaganAlSueldoDiario()
        Try
            Captura("8551", "855", "202689", "02I", 2, 0)
            Captura("8551", "855", "202689", "02P", 3, 0)
            Dim avisos As List(Of String) = Calcula("855", "202689")
            Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
            Assert.Equal(2 * 700.0, Importe("8551", "202689", "02I"), 2)
            Assert.Equal(3 * 700.0, Importe("8551", "202689", "02P"), 2)
        Finally
            FINIQUITOS_Anuales_Tests.Ejecuta("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '8551' AND CLAVE_CONCEPTO IN ('02I', '02P')")
        End Try
    End Sub

    ''' <summary>WELMEDEX: con las faltas del 3 y 4 de diciembre se pierde el premio de asistencia y con él el de
    ''' puntualidad capturado (500): el 40 queda en 0 y no entra a la percepción gravada.</summary>
    <Fact>
    Public Sub Welmedex_FaltasAnulanLaPuntualidadCapturadaSinGravarla()
        Try
            Captura("8551", "855", "202689", "40", 500, 0)
            Dim avisos As List(Of String) = Calcula("855", "202689")
            Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
            Assert.Equal(0.0, Importe("8551", "202689", "40"), 2)
            Assert.Equal(13 * 700.0, Importe("8551", "202689", "PGR1"), 2)
        Finally
            FINIQUITOS_Anuales_Tests.Ejecuta("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '8551' AND CLAVE_CONCEPTO = '40'")
        End Try
    End Sub

    ''' <summary>CALDENOR: los contadores c_DVIG / c_DNOM dejan 13 días y c_PIMSP_PROVISION_IMSS_ provisiona la cuota
    ''' fija (20.40 % del salario mínimo 248.93) y las cuotas patronales sobre el SDI 543.66 (0.70 + 1.05 + 1.75 + 1.00
    ''' + 3.150 %) por los 15 días del periodo.</summary>
    <Fact>
    Public Sub Caldenor_DiasTrabajadosYProvisionImss()
        Dim avisos As List(Of String) = Calcula("856", "202690")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(13.0, Importe("8561", "202690", "DVIG"), 2)
        Assert.Equal(13.0, Importe("8561", "202690", "DNOM"), 2)
        Assert.Equal(13 * 520.0, Importe("8561", "202690", "01"), 2)
        Assert.Equal(248.93 * 15 * 0.204 + 543.66 * 15 * (0.7 + 1.05 + 1.75 + 1.0 + 3.15) / 100, Importe("8561", "202690", "PIMSP"), 2)
    End Sub

    ''' <summary>
    ''' Finiquito de la empresa CALDENOR (FINIQUITOS.exe 02: NC620010_01 lo graba y calcula; 002 CLS_FINIQUITO lo pasa a
    ''' CLS_CALDENOR_fin): despido (F03) de 8561 con baja el 15/12/2026, 683 días (1.87 años). La prima de antigüedad de
    ''' CALDENOR redondea los años (2; la de NOMINABASE toma 1.87): 12 días por 2 años al doble del salario mínimo, menor
    ''' que el sueldo de 520. El préstamo del concepto 63 (saldo 3,000) se liquida completo.
    ''' </summary>
    <Fact>
    Public Sub Caldenor_FiniquitoRedondeaLosAniosDeLaPrima_YLiquidaElPrestamo()
        Dim cultura As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim f As New CLS_FINIQUITO
        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")
            With f
                .ClaveTrabajador = "8561" : .Nombre = "CALDERA NORIEGA ELENA" : .RFC = "CANE850606AB6"
                .ClaveCompania = "856" : .ClaveSucursal = "CLI" : .ClaveDepartamento = "ADM" : .ClavePuesto = "AUX"
                .TipoFactor = "CONFIANZA" : .FactorIntegracion = 1.0455 : .SalarioDiario = 520 : .SalarioIntegrado = 543.66
                .FechaIngreso = New Date(2025, 2, 1) : .FechaBaja = New Date(2026, 12, 15)
                .ClaveFiniquito = "F03" : .ClaveCausa = "DI" : .ConsideraNomina = False
                .FechaAplicacion = .FechaBaja : .Fecha_Pago = .FechaBaja : .LiquidaSaldos = "SI" : .Historial_Vig = "NO"
                .Cheque = 0 : .operacion = "N" : .modo = "MANUAL" : .Categoria = "NORMAL"
                .DiasAguinaldo = 15 : .DiasVacaciones = 14 : .PorcentajePrima = 25
            End With
            Dim textos As List(Of String) = Avisos(Sub()
                                                       f.Insert()
                                                       f.CalculoFiniquito(True, "856")
                                                   End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Assert.Equal(90 * 520.0, FINIQUITOS_Anuales_Tests.Concepto(f.Id, "32"), 2)
            Assert.Equal(12 * 2 * 2 * 248.93, FINIQUITOS_Anuales_Tests.Concepto(f.Id, "33"), 2)
            Assert.Equal(3000.0, FINIQUITOS_Anuales_Tests.Concepto(f.Id, "63"), 2)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = cultura
            FINIQUITOS_Anuales_Tests.Ejecuta("DELETE FROM dbFINIQUITOS_DET WHERE ID_FINIQUITO = @P0; DELETE FROM dbFINIQUITOS WHERE ID = @P0", f.Id)
        End Try
    End Sub

    ''' <summary>VELNOTRO: d_59_COMEDOREMPLEADOS_ cobra las comidas capturadas (Cap2 = 10) al precio de alimentos de
    ''' los parámetros (35).</summary>
    <Fact>
    Public Sub Velnotro_ComedorPorComidas()
        Captura("8571", "857", "202691", "59", 0, 10)
        Dim avisos As List(Of String) = Calcula("857", "202691")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(13 * 410.0, Importe("8571", "202691", "01"), 2)
        Assert.Equal(350.0, Importe("8571", "202691", "59"), 2)
        Assert.Equal(500.0, Importe("8571", "202691", "63"), 2)
    End Sub

    ''' <summary>VELNOTRO: el permiso con goce capturado (02I, 2 días) se paga al sueldo diario de 410, no como
    ''' descuento. Borra la captura al terminar.</summary>
    <Fact>
    Public Sub Velnotro_PermisoConGoceCapturadoSePaga()
        Try
            Captura("8571", "857", "202691", "02I", 2, 0)
            Dim avisos As List(Of String) = Calcula("857", "202691")
            Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
            Assert.Equal(2 * 410.0, Importe("8571", "202691", "02I"), 2)
        Finally
            FINIQUITOS_Anuales_Tests.Ejecuta("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '8571' AND CLAVE_CONCEPTO = '02I'")
        End Try
    End Sub

    ''' <summary>BAHIA: la vacación capturada por importe (20, Cap2 = 1,000) paga ese importe, no importe por sueldo
    ''' diario, y los vales capturados (45, 1,000, menos de 30 salarios mínimos) quedan exentos en el propio 45.</summary>
    <Fact>
    Public Sub Bahia_VacacionesPorImporte_YValesExentosEn45()
        Captura("8581", "858", "202692", "20", 0, 1000)
        Captura("8581", "858", "202692", "45", 1000, 0)
        Dim avisos As List(Of String) = Calcula("858", "202692")
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.Equal(1000.0, Importe("8581", "202692", "20"), 2)
        Assert.Equal(1000.0, Importe("8581", "202692", "45", "EXENTO"), 2)
    End Sub

    ''' <summary>BRISAVAN: las 4 horas triples capturadas (11, Cap1) se pagan igual al calcular otra vez: la captura
    ''' no se duplica al guardarse.</summary>
    <Fact>
    Public Sub Brisavan_TriplesCapturadasNoSeDuplicanAlRecalcular()
        Captura("8591", "859", "202693", "11", 4, 0)
        Dim avisos As List(Of String) = Calcula("859", "202693")
        Dim primera As Double = Importe("8591", "202693", "11")
        avisos.AddRange(Calcula("859", "202693"))
        Assert.True(avisos.Count = 0, String.Join(" | ", avisos))
        Assert.True(primera > 0)
        Assert.Equal(4.0, Importe("8591", "202693", "11", "CAP1"), 2)
        Assert.Equal(primera, Importe("8591", "202693", "11"), 2)
    End Sub

    ''' <summary>Registra y calcula (CLS_FINIQUITO.CalculoFiniquito, cultura es-MX) el finiquito F01 del trabajador con
    ''' ingreso el 1/2/2025, baja el 15/12/2025 y aplicación el 15/12/2026, y regresa el aguinaldo (30).</summary>
    Private Shared Function AguinaldoDeFiniquitoDeUnAnioAnterior(ByVal trabajador As String, ByVal nombre As String, ByVal rfc As String, ByVal empresa As String, ByVal sueldo As Double, ByVal integrado As Double) As Double
        Return ConceptoDeFiniquito(trabajador, nombre, rfc, empresa, sueldo, integrado, New Date(2025, 2, 1), New Date(2025, 12, 15), "F01", "RV", "30")
    End Function

    ''' <summary>Registra y calcula (CLS_FINIQUITO.CalculoFiniquito, cultura es-MX) el finiquito del tipo y la causa dados,
    ''' con aplicación el 15/12/2026; revisa que no haya avisos y regresa el total del concepto. Borra el finiquito al
    ''' terminar.</summary>
    Private Shared Function ConceptoDeFiniquito(ByVal trabajador As String, ByVal nombre As String, ByVal rfc As String, ByVal empresa As String, ByVal sueldo As Double, ByVal integrado As Double,
                                                ByVal ingreso As Date, ByVal baja As Date, ByVal tipo As String, ByVal causa As String, ByVal concepto As String) As Double
        Dim cultura As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        Dim f As New CLS_FINIQUITO
        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("es-MX")
            With f
                .ClaveTrabajador = trabajador : .Nombre = nombre : .RFC = rfc
                .ClaveCompania = empresa : .ClaveSucursal = "CLI" : .ClaveDepartamento = "ADM" : .ClavePuesto = "AUX"
                .TipoFactor = "CONFIANZA" : .FactorIntegracion = 1.0455 : .SalarioDiario = sueldo : .SalarioIntegrado = integrado
                .FechaIngreso = ingreso : .FechaBaja = baja
                .ClaveFiniquito = tipo : .ClaveCausa = causa : .ConsideraNomina = False
                .FechaAplicacion = New Date(2026, 12, 15) : .Fecha_Pago = .FechaAplicacion : .LiquidaSaldos = "NO" : .Historial_Vig = "NO"
                .Cheque = 0 : .operacion = "N" : .modo = "MANUAL" : .Categoria = "NORMAL"
                .DiasAguinaldo = 15 : .DiasVacaciones = 14 : .PorcentajePrima = 25
            End With
            Dim textos As List(Of String) = Avisos(Sub()
                                                       f.Insert()
                                                       f.CalculoFiniquito(True, empresa)
                                                   End Sub)
            Assert.True(textos.Count = 0, String.Join(" | ", textos))
            Return FINIQUITOS_Anuales_Tests.Concepto(f.Id, concepto)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = cultura
            FINIQUITOS_Anuales_Tests.Ejecuta("DELETE FROM dbFINIQUITOS_DET WHERE ID_FINIQUITO = @P0; DELETE FROM dbFINIQUITOS WHERE ID = @P0", f.Id)
        End Try
    End Function

    ''' <summary>
    ''' Finiquito de la empresa BAHIA (CLS_BAHIA_fin) con baja el 15/12/2025, aplicado en el periodo de diciembre de 2026:
    ''' el aguinaldo proporcional cuenta desde el ingreso (1/2/2025) hasta la baja, 318 días de los 15 de aguinaldo al
    ''' sueldo de 480.
    ''' </summary>
    <Fact>
    Public Sub Bahia_FiniquitoDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Assert.Equal(15 / 365 * 318 * 480, AguinaldoDeFiniquitoDeUnAnioAnterior("8581", "BAEZ HIDALGO ANA", "BAHA870808AB8", "858", 480, 501.84), 2)
    End Sub

    ''' <summary>El mismo finiquito de un año anterior en LORVEZA (CLS_LORVEZA_fin): 318 días de los 15 de aguinaldo al
    ''' sueldo de 500.</summary>
    <Fact>
    Public Sub Lorveza_FiniquitoDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Assert.Equal(15 / 365 * 318 * 500, AguinaldoDeFiniquitoDeUnAnioAnterior("8511", "LOPEZ RUIZ MARIO", "LORM800101AB1", "851", 500, 522.75), 2)
    End Sub

    ''' <summary>El mismo finiquito de un año anterior en PELDADOR (CLS_PELDADOR_fin): 318 días de los 15 de aguinaldo
    ''' al sueldo de 450.</summary>
    <Fact>
    Public Sub Peldador_FiniquitoDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Assert.Equal(15 / 365 * 318 * 450, AguinaldoDeFiniquitoDeUnAnioAnterior("8521", "PEREZ DIAZ LAURA", "PEDL810202AB2", "852", 450, 470.48), 2)
    End Sub

    ''' <summary>El mismo finiquito de un año anterior en REEF (CLS_REEF_fin): 318 días de los 15 de aguinaldo
    ''' al sueldo de 300.</summary>
    <Fact>
    Public Sub Reef_FiniquitoDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Assert.Equal(15 / 365 * 318 * 300, AguinaldoDeFiniquitoDeUnAnioAnterior("8601", "RIOS ESPINOSA FERNANDO", "RIEF890101AC0", "860", 300, 313.65), 2)
    End Sub

    ''' <summary>El mismo finiquito de un año anterior en SELTERA (CLS_SELTERA_fin): 318 días de los 15 de
    ''' aguinaldo al sueldo de 350.</summary>
    <Fact>
    Public Sub Seltera_FiniquitoDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Assert.Equal(15 / 365 * 318 * 350, AguinaldoDeFiniquitoDeUnAnioAnterior("8611", "SERRANO TERAN ALMA", "SETA900202AC1", "861", 350, 365.93), 2)
    End Sub

    ''' <summary>El mismo finiquito de un año anterior en VALMEVEL (CLS_VALMEVEL_fin): 318 días de los 15 de
    ''' aguinaldo al sueldo de 380.</summary>
    <Fact>
    Public Sub Valmevel_FiniquitoDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Assert.Equal(15 / 365 * 318 * 380, AguinaldoDeFiniquitoDeUnAnioAnterior("8541", "VALDEZ MENA SOFIA", "VAMS830404AB4", "854", 380, 397.29), 2)
    End Sub

    ''' <summary>El mismo finiquito de un año anterior en WELMEDEX (CLS_WELMEDEX_fin): 318 días de los 15 de
    ''' aguinaldo al sueldo de 700.</summary>
    <Fact>
    Public Sub Welmedex_FiniquitoDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Assert.Equal(15 / 365 * 318 * 700, AguinaldoDeFiniquitoDeUnAnioAnterior("8551", "WONG MEDINA PEDRO", "WOMP840505AB5", "855", 700, 731.85), 2)
    End Sub

    ''' <summary>El mismo finiquito de un año anterior en VELNOTRO (CLS_VELNOTRO_fin): 318 días de los 15 de
    ''' aguinaldo al sueldo de 410.</summary>
    <Fact>
    Public Sub Velnotro_FiniquitoDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Assert.Equal(15 / 365 * 318 * 410, AguinaldoDeFiniquitoDeUnAnioAnterior("8571", "VELEZ NOTARIO RAUL", "VENR860707AB7", "857", 410, 428.66), 2)
    End Sub

    ''' <summary>El mismo finiquito de un año anterior en CALDENOR (CLS_CALDENOR_fin): 318 días de los 15 de
    ''' aguinaldo al sueldo de 520.</summary>
    <Fact>
    Public Sub Caldenor_FiniquitoDeUnAnioAnterior_PagaElAguinaldoDeEseAnio()
        Assert.Equal(15 / 365 * 318 * 520, AguinaldoDeFiniquitoDeUnAnioAnterior("8561", "CALDERA NORIEGA ELENA", "CANE850606AB6", "856", 520, 543.66), 2)
    End Sub

    ''' <summary>Finiquito de IXNOMEX (CLS_IXNOMEX_fin) con un tipo de finiquito del catálogo (dbENC199) que indemniza
    ''' 3 meses fijos: la indemnización (32) son 90 días al sueldo de 500, aunque el tipo no tenga meses variables.</summary>
    <Fact>
    Public Sub Ixnomex_FiniquitoConMesesDeIndemnizacion_PagaLosNoventaDias()
        FINIQUITOS_Anuales_Tests.Ejecuta("INSERT INTO dbENC199 (NUM_DOC, cve331, descripcion, meses_fijos) VALUES (76, 'F76', 'INDEMNIZACION TRES MESES', 3)")
        Try
            Assert.Equal(90 * 500.0, ConceptoDeFiniquito("8751", "IXTA NOLASCO MARTA", "IXNM040707AD5", "875", 500, 522.75,
                                                         New Date(2026, 12, 11), New Date(2026, 12, 15), "F76", "DI", "32"), 2)
        Finally
            FINIQUITOS_Anuales_Tests.Ejecuta("DELETE FROM dbENC199 WHERE cve331 = 'F76'")
        End Try
    End Sub

End Class
