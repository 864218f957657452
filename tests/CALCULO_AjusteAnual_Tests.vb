Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

''' <summary>
''' Ajuste anual de ISR de CALCULO.exe (001, clave 61: NC610010 -> NC620010) por las mismas clases y llamadas que
''' hace NC620010: CLS_NETOS.AjusteAnual, CLS_IMPUESTOS.CalculoReglamento141AplicaCRED (tabla anual '177'),
''' CLS_NETOS.UpdateTrabajadorAjuste, UpdateTrabajadorAjusteEstatus_ y AfectaAjusteAnualEnNomina, contra db/
''' (082_ajusteanual.sql: acumulados 2026 del trabajador 0002 de la empresa 001, tarifa anual 2024 del art. 152 LISR).
''' </summary>
Public Class CALCULO_AjusteAnual_Tests

    Public Sub New()
        ConectaSistema()
    End Sub

    ''' <summary>Un CLS_NETOS de CALCULO.exe con los criterios que NC610010 pasa a NC620010 (empresa 001, nómina 1, 2026).</summary>
    Private Shared Function NuevoAjuste() As CALCULO.CLS_NETOS
        Dim netos As New CALCULO.CLS_NETOS
        netos.Anio = 2026
        netos.DiasMayor = 360
        netos.IngresoMayor = 400000.0
        netos.sp_tiponomina = "1"
        netos.CveEmpresa = "001"
        netos.Prevision = "NO"
        netos.NominaActual = "NO"
        netos.AplicaCred = "SI"
        Return netos
    End Function

    ''' <summary>Renglones del concepto 51D (ISR AJUSTE ANUAL) del trabajador en la nómina actual (202624) y su importe.</summary>
    Private Shared Function Ajuste51D(ByVal trabajador As String) As List(Of Double)
        Dim importes As New List(Of Double)
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("SELECT TOTAL FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = @T AND CLAVE_CONCEPTO = '51D' AND CLAVE_PERIODO = '202624' AND clave_empresa = '001'", cn)
            cmd.Parameters.AddWithValue("@T", trabajador)
            cn.Open()
            Using rd As SqlDataReader = cmd.ExecuteReader()
                While rd.Read()
                    importes.Add(CDbl(rd(0)))
                End While
            End Using
        End Using
        Return importes
    End Function

    Private Shared Sub Borra51D(ByVal trabajador As String)
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = @T AND CLAVE_CONCEPTO = '51D' AND CLAVE_PERIODO = '202624' AND clave_empresa = '001'", cn)
            cmd.Parameters.AddWithValue("@T", trabajador)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Renglon(ByVal dt As DataTable, ByVal trabajador As String) As DataRow
        Return dt.Rows.Cast(Of DataRow).Single(Function(r) CStr(r("CLAVE_TRABAJADOR")).Trim = trabajador)
    End Function

    ''' <summary>
    ''' 0002 acumula en 2026 sueldo 289,170.00 + aguinaldo 12,757.50 con 3,394.20 exentos: gravado 298,533.30, y se le
    ''' retuvieron 48,000.00. Tarifa anual: renglón 185,852.58 - 374,837.88, cuota 19,682.13, 21.36 %:
    ''' (298,533.30 - 185,852.58) x 21.36 % + 19,682.13 = 24,068.60 + 19,682.13 = 43,750.73; diferencia
    ''' 43,750.73 - 48,000.00 = -4,249.27 (ISR a favor), que al aplicar queda en la nómina actual como 51D.
    ''' 0003 (baja el 30/06/2026, 181 días) no llega al mínimo de 360 días: sale con ajuste NO.
    ''' </summary>
    <Fact>
    Public Sub AjusteAnual_DiferenciaEsTarifaAnualMenosRetenido_YSeAplicaALaNomina()
        Dim netos As CALCULO.CLS_NETOS = NuevoAjuste()
        Dim dt As DataTable = Nothing
        Dim isr As Double, diferencia As Double
        Try
            Dim mensajes As List(Of String) = Avisos(
                Sub()
                    dt = netos.AjusteAnual()
                    Dim r As DataRow = Renglon(dt, "0002")
                    Assert.Equal(298533.3, CDbl(r("gravado_total")), 2)
                    Assert.Equal(48000.0, CDbl(r("impuesto_total")), 2)
                    Dim impuestos As New CLS_IMPUESTOS
                    impuestos.CalculoReglamento141AplicaCRED(CDbl(r("gravado_total")), "SI", CDbl(r("cred_total")))
                    isr = impuestos.ISPT
                    diferencia = isr - CDbl(r("impuesto_total"))
                    netos.UpdateTrabajadorAjuste("0002", diferencia)
                    netos.AfectaAjusteAnualEnNomina("001")
                End Sub)
            Assert.Empty(mensajes)
            Assert.Equal(43750.73, Math.Round(isr, 2), 2)
            Assert.Equal(-4249.27, Math.Round(diferencia, 2), 2)
            Assert.Equal("NO", CStr(Renglon(dt, "0003")("ajuste")).Trim)
            Assert.Equal(New List(Of Double) From {-4249.27}, Ajuste51D("0002"))
        Finally
            Borra51D("0002")
        End Try
    End Sub

    ''' <summary>Un renglón que el usuario pasa a ajuste NO (NC620010 Editar / Actualizar) no entra a la nómina.</summary>
    <Fact>
    Public Sub AjusteAnual_RenglonConAjusteNO_NoSeAplica()
        Dim netos As CALCULO.CLS_NETOS = NuevoAjuste()
        Try
            Dim mensajes As List(Of String) = Avisos(
                Sub()
                    Dim dt As DataTable = netos.AjusteAnual()
                    netos.IDTrabajador = CInt(Renglon(dt, "0002")("ID"))
                    netos.Ajuste = "NO"
                    netos.UpdateTrabajadorAjusteEstatus_()
                    netos.UpdateTrabajadorAjuste("0002", -4249.27)
                    netos.AfectaAjusteAnualEnNomina("001")
                    Assert.Equal("NO", CStr(Renglon(netos.GetAjusteAnual(), "0002")("ajuste")).Trim)
                End Sub)
            Assert.Empty(mensajes)
            Assert.Empty(Ajuste51D("0002"))
        Finally
            Borra51D("0002")
        End Try
    End Sub

End Class
