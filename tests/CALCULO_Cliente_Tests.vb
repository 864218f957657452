Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

''' <summary>
''' Cálculo general de nómina de CALCULO.exe (001 NC510011 -> 002 CLS_CALCULO.CalculoGeneral) con un formulario de
''' cliente: la empresa 003 de db/084_formulario_cliente.sql tiene CLAVE_FORMULARIO 'DALVOBEX' (CLS_DALVOBEX), nómina
''' 3 quincenal, periodo abierto 202684 (15 días, tabla de ISR 55), trabajadores 3001 (sueldo diario 400) y 3002
''' (sueldo diario 1,000, con el concepto 25 BENEFICIO 2009 capturado al 10 %).
''' </summary>
Public Class CALCULO_Cliente_Tests

    Private Const PERIODO As String = "202684"

    Public Sub New()
        ConectaSistema()
    End Sub

    ''' <summary>Importe calculado de un concepto de un trabajador de la 003 en el periodo 202684 (dbTRABNOMI_ACT).</summary>
    Private Shared Function Importe(ByVal trabajador As String, ByVal concepto As String) As Double
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("SELECT TOTAL FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = @T AND CLAVE_CONCEPTO = @C AND CLAVE_PERIODO = @P AND clave_empresa = @E", cn)
            cmd.Parameters.AddWithValue("@T", trabajador)
            cmd.Parameters.AddWithValue("@C", concepto)
            cmd.Parameters.AddWithValue("@P", PERIODO)
            cmd.Parameters.AddWithValue("@E", "003")
            cn.Open()
            Dim v As Object = cmd.ExecuteScalar()
            Return If(v Is Nothing OrElse IsDBNull(v), 0, CDbl(v))
        End Using
    End Function

    ''' <summary>
    ''' CLS_DALVOBEX: sueldo (01) = 15 días x sueldo diario; el 3002 cobra además el concepto 25 = 10 % del sueldo
    ''' (p_25_BENEFICIo2009_, Cap1 es porcentaje) que grava entero; el ISR (51) es el impuesto de la tabla 55 menos el
    ''' subsidio de la tabla (d_51_ISPT_SegunTabla) sobre la percepción gravada PGR1.
    ''' </summary>
    <Fact>
    Public Sub CalculoGeneral_Dalvobex_SueldoBeneficio2009_E_IsrMenosSubsidioDeLaTabla()
        Dim periodoCalc As CLS_PERIODO = Nothing
        Dim isr3001, isr3002 As Double
        Dim avisosCalculo As List(Of String) = Avisos(
            Sub()
                Using lbl As New Label, pbar As New ProgressBar
                    g_PERIODO_ACTUAL = PERIODO
                    periodoCalc = CLS_PERIODO.GetPeriodoByClaveEmpresaByEspeciales(PERIODO, "003")
                    gPARAMS02.LoadParametrosSistema()
                    SetVariablesDeEntorno(periodoCalc)
                    CLS_CALCULO.CalculoGeneral(periodoCalc, "CLAVE_COMPANIA in ('003')", "CLAVE_SUCURSAL in ('SLT')", "CLAVE_NOMINA in ('3')", lbl, pbar, "ADMIN", "003", "NO")
                End Using
                isr3001 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla("55", 6000) - CLS_IMPUESTOS.CalculoSubsidioSegunTabla("55", 6000)
                isr3002 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla("55", 16500) - CLS_IMPUESTOS.CalculoSubsidioSegunTabla("55", 16500)
            End Sub)
        Assert.True(avisosCalculo.Count = 0, String.Join(" | ", avisosCalculo))
        Assert.Equal(15, periodoCalc.Dias)
        Assert.Equal("55", periodoCalc.Tabla_Ispt.Trim)
        ' 3001: 15 x 400 = 6,000, sin concepto 25.
        Assert.Equal(6000.0, Importe("3001", "01"), 2)
        Assert.Equal(0.0, Importe("3001", "25"), 2)
        Assert.Equal(6000.0, Importe("3001", "PGR1"), 2)
        Assert.True(isr3001 > 0)
        Assert.Equal(isr3001, Importe("3001", "51"), 2)
        ' 3002: 15 x 1,000 = 15,000 de sueldo, 10 % = 1,500 de beneficio 2009, base gravable 16,500.
        Assert.Equal(15000.0, Importe("3002", "01"), 2)
        Assert.Equal(1500.0, Importe("3002", "25"), 2)
        Assert.Equal(16500.0, Importe("3002", "PGR1"), 2)
        Assert.True(isr3002 > isr3001)
        Assert.Equal(isr3002, Importe("3002", "51"), 2)
    End Sub

End Class
