Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

''' <summary>
''' Cálculo general e individual de nómina de CALCULO.exe (001 NC510011 / NC520011 -> 002 CLS_CALCULO.CalculoGeneral /
''' CalculoIndividual) con el formulario NOMINABASE, por las mismas llamadas que hacen las formas al aceptar, contra db/ (030_espirit.sql, 080_calculo.sql)
''' a través del stand-in de SQL Server: empresa 001, nómina 1, periodo abierto 202624 (16 días).
''' </summary>
Public Class CALCULO_Tests

    Public Sub New()
        ConectaSistema()
    End Sub

    ''' <summary>Importe calculado de un concepto de un trabajador en la nómina actual (dbTRABNOMI_ACT).</summary>
    Private Shared Function Importe(ByVal trabajador As String, ByVal concepto As String) As Double
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("SELECT TOTAL FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = @T AND CLAVE_CONCEPTO = @C AND CLAVE_PERIODO = @P", cn)
            cmd.Parameters.AddWithValue("@T", trabajador)
            cmd.Parameters.AddWithValue("@C", concepto)
            cmd.Parameters.AddWithValue("@P", "202624")
            cn.Open()
            Dim v As Object = cmd.ExecuteScalar()
            Return If(v Is Nothing OrElse IsDBNull(v), 0, CDbl(v))
        End Using
    End Function

    ''' <summary>
    ''' El trabajador 0001 (sueldo diario 500) cobra 16 días x 500 = 8,000 de sueldo (concepto 01) y se le retiene
    ''' el ISR de la tabla quincenal 55 sobre esa base (concepto 51, ISPT), el mismo que da CLS_IMPUESTOS.
    ''' </summary>
    <Fact>
    Public Sub CalculoGeneral_NominaBase_SueldoEsDiasPorSalarioDiario_E_IsrDeLaTabla()
        Dim periodo As CLS_PERIODO = Nothing
        Dim isrTabla As Double
        Dim avisosCalculo As List(Of String) = Avisos(
            Sub()
                Using lbl As New Label, pbar As New ProgressBar
                    g_PERIODO_ACTUAL = "202624"
                    periodo = CLS_PERIODO.GetPeriodoByClaveEmpresaByEspeciales("202624", "001")
                    gPARAMS02.LoadParametrosSistema()
                    SetVariablesDeEntorno(periodo)
                    CLS_CALCULO.CalculoGeneral(periodo, "CLAVE_COMPANIA in ('001')", "CLAVE_SUCURSAL in ('MTY')", "CLAVE_NOMINA in ('1')", lbl, pbar, "ADMIN", "001", "NO")
                End Using
                isrTabla = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(periodo.Tabla_Ispt, 16 * 500)
            End Sub)
        Assert.True(avisosCalculo.Count = 0, String.Join(" | ", avisosCalculo))
        Assert.Equal(16, periodo.Dias)
        Assert.Equal(8000.0, Importe("0001", "01"), 2)
        Assert.True(isrTabla > 0)
        Assert.Equal(isrTabla, Importe("0001", "51"), 2)
    End Sub

    ''' <summary>
    ''' Cálculo individual (NC520011 -> CLS_CALCULO.CalculoIndividual) del trabajador 0002 (sueldo diario 850.50):
    ''' 16 x 850.50 = 13,608 de sueldo y el ISR de la tabla quincenal sobre esa base.
    ''' </summary>
    <Fact>
    Public Sub CalculoIndividual_NominaBase_SueldoEsDiasPorSalarioDiario_E_IsrDeLaTabla()
        Dim periodo As CLS_PERIODO = Nothing
        Dim isrTabla As Double
        Dim avisosCalculo As List(Of String) = Avisos(
            Sub()
                Using lbl As New Label, pbar As New ProgressBar, elegidos As New DataTable
                    elegidos.Columns.Add("CLAVE_TRABAJADOR", GetType(String))
                    elegidos.Rows.Add("0002")
                    g_PERIODO_ACTUAL = "202624"
                    periodo = CLS_PERIODO.GetPeriodoByClaveEmpresaByEspeciales("202624", "001")
                    gPARAMS02.LoadParametrosSistema()
                    SetVariablesDeEntorno(periodo)
                    CLS_CALCULO.CalculoIndividual(elegidos, periodo, lbl, pbar, "ADMIN", "001")
                End Using
                isrTabla = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(periodo.Tabla_Ispt, 16 * 850.5)
            End Sub)
        Assert.True(avisosCalculo.Count = 0, String.Join(" | ", avisosCalculo))
        Assert.Equal(13608.0, Importe("0002", "01"), 2)
        Assert.True(isrTabla > 0)
        Assert.Equal(isrTabla, Importe("0002", "51"), 2)
    End Sub

End Class
