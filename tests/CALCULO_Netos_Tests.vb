Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

''' <summary>
''' Sueldos netos de CALCULO.exe (001, clave 59) contra db/ (030_espirit.sql, 080_calculo.sql, 081_netos.sql) a
''' través del stand-in de SQL Server: el concepto 50 que calcula NC600010 para llegar al neto capturado con
''' CLS_NETOS, y la carga masiva de NC590011 desde una hoja que escribe la prueba (leída por el stand-in de OleDb).
''' Empresa 001, nómina 1, periodo actual 202624 (segunda quincena, 16 días, tabla de ISR 55).
''' </summary>
Public Class CALCULO_Netos_Tests

    Public Sub New()
        ConectaSistema()
    End Sub

    Private Shared Sub Ejecuta(ByVal sql As String, ByVal ParamArray trabajadores() As String)
        Using cn As New SqlConnection(Conexion)
            cn.Open()
            For Each t As String In trabajadores
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.AddWithValue("@T", t)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Private Shared Sub BorraNetos(ByVal ParamArray trabajadores() As String)
        Ejecuta("DELETE FROM dbTRABAJADOR_SUELDO_NETO WHERE TIPO = 'N' AND CLAVE_EMPRESA = '001' AND CLAVE_TRABAJADOR = @T", trabajadores)
        Ejecuta("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = @T AND CLAVE_CONCEPTO = '50' AND CLAVE_PERIODO = '202624'", trabajadores)
    End Sub

    ''' <summary>
    ''' Neto objetivo de 9,000 para 0001 (16 días x 500 = 8,000 de sueldo, sin otras percepciones ni deducciones).
    ''' A mano, con la tabla quincenal 55 (renglón 7,641.91 a 15,412.80: cuota fija 809.25, 21.36 % sobre el
    ''' excedente; sin subsidio arriba de 4,480.76): el bruto B cumple B - ((B - 7,641.91) x 0.2136 + 809.25) = 9,000,
    ''' B = (9,000 + 809.25 - 7,641.91 x 0.2136) / 0.7864 = 10,397.94, y el concepto 50 es B - 8,000 = 2,397.94.
    ''' </summary>
    <Fact>
    Public Sub SueldosNetos_Concepto50_LlevaElNetoAlObjetivo_ConElIsrDeLaTabla()
        Const limiteInferior As Double = 7641.91, cuotaFija As Double = 809.25, tasa As Double = 0.2136
        Dim bruto As Double = (9000 + cuotaFija - limiteInferior * tasa) / (1 - tasa)
        Dim isrMano As Double = (bruto - limiteInferior) * tasa + cuotaFija
        Dim renglon As DataRow = Nothing
        Dim isrClase As Double
        BorraNetos("0001")
        Try
            Dim avisosCalculo As List(Of String) = Avisos(
                Sub()
                    ' Captura (NC590010.btnGuardar) y catálogo que NC590010 pasa a NC600010.
                    Dim netos As New CALCULO.CLS_NETOS
                    With netos
                        .ClaveTrabajador = "0001"
                        .SueldoMensualUSD = 15000
                        .OtrasPercepciones = 0
                        .OtrasDeducciones = 0
                        .ImporteNeto = 9000
                        .CveEmpresa = "001"
                        .InsertSueldoNeto()
                    End With
                    Dim dt As DataTable = netos.GetCatalogoSueldosNetos("001", "1")
                    ' NC590010.btnCalcular: NC600010 calcula al cargarse y afecta la nómina con btnAfectar.
                    Using frm As New CALCULO.NC600010
                        frm.DTSueldosNetos = dt
                        frm.ClaveEmpresa = "001"
                        frm.ClaveNomina = "1"
                        frm.Show()
                        renglon = dt.Select("CLAVE_TRABAJADOR = '0001'")(0)
                        frm.GetType().GetMethod("SetConcepto50ToNomina", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frm, Nothing)
                        frm.Close()
                    End Using
                    isrClase = CLS_IMPUESTOS.CalculoImpuestoSegunTabla("55", bruto)
                End Sub)
            Assert.True(avisosCalculo.Count = 0, String.Join(" | ", avisosCalculo))
            Assert.Equal(8000.0, CDbl(renglon("percepciones_quincenal")), 2)
            Assert.InRange(CDbl(renglon("perc_quin_concepto_50")), bruto - 0.01, bruto + 0.01)
            Assert.InRange(CDbl(renglon("concepto_50")), bruto - 8000 - 0.01, bruto - 8000 + 0.01)
            Assert.InRange(CDbl(renglon("impuesto_pq_c50")), isrMano - 0.01, isrMano + 0.01)
            Assert.Equal(isrMano, isrClase, 4)
            Assert.Equal(9000.0, CDbl(renglon("sueldo_neto")), 2)
            ' Afectado: el concepto 50 es la captura del trabajador en el periodo actual.
            Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("SELECT CAP1 FROM dbTRABNOMI_ACT WHERE CLAVE_TRABAJADOR = '0001' AND CLAVE_CONCEPTO = '50' AND CLAVE_PERIODO = '202624'", cn)
                cn.Open()
                Assert.Equal(CDbl(renglon("concepto_50")), CDbl(cmd.ExecuteScalar()), 6)
            End Using
        Finally
            BorraNetos("0001")
        End Try
    End Sub

    ''' <summary>
    ''' NC590011 lee Hoja1 (select * from [Hoja1$] WHERE CVEEMPRESA is not NULL) y pasa cada renglón a
    ''' CLS_NETOS.ActualizaCargaMasivaSueldoNeto: el renglón sin empresa se queda fuera.
    ''' </summary>
    <Fact>
    Public Sub SueldosNetos_CargaMasiva_PasaLosRenglonesDeLaHoja()
        Dim archivo As String = IO.Path.Combine(IO.Path.GetTempPath(), "netos_" & Guid.NewGuid().ToString("N") & ".xlsx")
        BorraNetos("0001", "0002", "0003")
        Try
            ' Hoja1 con los encabezados que lee NC590011; el tercer renglón no trae empresa.
            Using renglones As New DataTable("Hoja1")
                For Each columna As String In {"CVEEMPRESA", "CLAVE_TRABAJADOR"}
                    renglones.Columns.Add(columna, GetType(String))
                Next
                For Each columna As String In {"SUELDO_NETO", "OTRAS_PERCEPCIONES", "OTRAS_DEDUCCIONES"}
                    renglones.Columns.Add(columna, GetType(Double))
                Next
                renglones.Rows.Add("001", "0001", 9500, 250, 100)
                renglones.Rows.Add("001", "0002", 12000, 0, 0)
                renglones.Rows.Add(DBNull.Value, "0003", 7000, 0, 0)
                Using libro As New ClosedXML.Excel.XLWorkbook
                    libro.AddWorksheet("Hoja1").Cell(1, 1).InsertData(renglones.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray(), True)
                    libro.Worksheet("Hoja1").Cell(2, 1).InsertData(renglones)
                    libro.SaveAs(archivo)
                End Using
            End Using

            Dim dt As DataTable = Nothing
            Dim avisosCarga As List(Of String) = Avisos(
                Sub()
                    Using frm As New CALCULO.NC590011
                        frm.CveEmpresa = "001"
                        frm.Show()
                        Dim miembro As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
                        CType(frm.GetType().GetProperty("txtRutaArchivo", miembro).GetValue(frm), TextBox).Text = archivo
                        frm.GetType().GetMethod("Cargar_Datos", miembro).Invoke(frm, Nothing)
                        frm.GetType().GetMethod("BtnAfectar_Click", miembro).Invoke(frm, New Object() {Nothing, EventArgs.Empty})
                        frm.Close()
                    End Using
                    dt = New CALCULO.CLS_NETOS().GetCatalogoSueldosNetos("001", "1")
                End Sub)
            Assert.Equal(New String() {"Carga Terminada", "Afectacion Terminada"}, avisosCarga.ToArray())
            Dim r1 As DataRow = dt.Select("CLAVE_TRABAJADOR = '0001'")(0)
            Assert.Equal(9500.0, CDbl(r1("importe_neto")), 2)
            Assert.Equal(250.0, CDbl(r1("otras_percepciones")), 2)
            Assert.Equal(100.0, CDbl(r1("otras_deducciones")), 2)
            Assert.Equal(12000.0, CDbl(dt.Select("CLAVE_TRABAJADOR = '0002'")(0)("importe_neto")), 2)
            Assert.Empty(dt.Select("CLAVE_TRABAJADOR = '0003'"))
        Finally
            BorraNetos("0001", "0002", "0003")
            IO.File.Delete(archivo)
        End Try
    End Sub

End Class
