Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports LORVAVEX.ESPIRIT.REPRH
Imports LORVAVEX.ZALBENO.REPRH

''' <summary>
''' Reportes de recursos humanos de REPRH.exe (069), una prueba por clave: la pantalla de prefiltro con la entrada que
''' daría un usuario, su botón Aceptar, el reporte que abre en CR_VISOR (el texto que exporta el sustituto de Crystal:
''' nombre, parámetros y fórmula de selección) y los renglones que deja el procedimiento en las tablas dbRPT_* de
''' db/069_reprh.sql; la importación de ausentismos (NR710010) y los costos de hotel (NR900010 / NR900011).
''' Datos: empresa 001 (0001-0003) y 002 (1001, 1002 activos y 1003 de baja) de db/030, 068, 069 y 099; los ausentismos
''' van en el libro dbENC97/dbDET97 de 085 y los cursos en las tablas de CAPACITACION de 035.
''' </summary>
Public Class REPRH_Tests

    Private Shared ReadOnly Miembro As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ' Lo que mostró la última acción: textos de los MessageBox y texto de cada reporte que abrió CR_VISOR.
    Private ReadOnly Mensajes As New List(Of String)
    Private ReadOnly Reportes As New List(Of String)

    Public Sub New()
        ConectaSistema()
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("ADMIN")
        ' Como REPRH.exe (SUB_MAIN): las pantallas arman fechas con la cultura es-MX.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
    End Sub

    Private Shared Function Ctl(Of T)(ByVal frm As Object, ByVal nombre As String) As T
        Dim p As PropertyInfo = frm.GetType().GetProperty(nombre, Miembro)
        If p IsNot Nothing Then Return CType(p.GetValue(frm), T)
        Return CType(frm.GetType().GetField(nombre, Miembro).GetValue(frm), T)
    End Function

    ''' <summary>Corre la acción cerrando cada ventana modal que abra: los MessageBox (su texto va a Mensajes), CR_VISOR
    ''' (el texto de su reporte va a Reportes) y cualquier otra forma, que antes pasa por alAbrir.</summary>
    Private Sub Corre(ByVal accion As Action, Optional ByVal alAbrir As Action(Of Form) = Nothing)
        Mensajes.Clear()
        Reportes.Clear()
        Using reloj As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler reloj.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        If Not f.Modal Then Continue For
                        Dim visor As LORVAVEX.CR_VISOR = TryCast(f, LORVAVEX.CR_VISOR)
                        Dim campo As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                        If visor IsNot Nothing Then
                            Dim archivo As String = Path.GetTempFileName()
                            CType(visor.crvVisor.ReportSource, ReportDocument).ExportToDisk(ExportFormatType.Excel, archivo)
                            Reportes.Add(File.ReadAllText(archivo))
                            File.Delete(archivo)
                        ElseIf campo IsNot Nothing Then
                            Mensajes.Add(CStr(campo.GetValue(f)))
                        ElseIf alAbrir IsNot Nothing Then
                            alAbrir(f)
                        End If
                        f.Close()
                    Next
                End Sub
            reloj.Start()
            accion()
            reloj.Stop()
        End Using
    End Sub

    ''' <summary>Abre la forma, le aplica la entrada y oprime su botón (por omisión btnAceptar).</summary>
    Private Sub Acepta(ByVal frm As Form, ByVal entrada As Action(Of Form), Optional ByVal boton As String = "btnAceptar",
                       Optional ByVal alAbrir As Action(Of Form) = Nothing)
        Corre(Sub()
                  Using frm
                      frm.Show()
                      entrada(frm)
                      Ctl(Of Button)(frm, boton).PerformClick()
                      frm.Close()
                  End Using
              End Sub, alAbrir)
    End Sub

    Private Shared Function Renglones(ByVal sql As String) As List(Of String)
        Dim lista As New List(Of String)
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cn.Open()
            Using dr As SqlDataReader = cmd.ExecuteReader()
                While dr.Read()
                    lista.Add(String.Join(" ", Enumerable.Range(0, dr.FieldCount).Select(
                        Function(i) If(TypeOf dr(i) Is Date, CDate(dr(i)).ToString("yyyy-MM-dd"), Convert.ToString(dr(i), CultureInfo.InvariantCulture)))))
                End While
            End Using
        End Using
        Return lista
    End Function

    Private Shared Sub Ejecuta(ByVal sql As String)
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub Empresa(ByVal frm As Form, ByVal indice As Integer)
        Ctl(Of ComboBox)(frm, "cmbEmpresa").SelectedIndex = indice
    End Sub

    Private Shared Sub Fechas(ByVal frm As Form, ByVal inicial As String, ByVal final As String, ByVal del As Date, ByVal al As Date)
        Ctl(Of DateTimePicker)(frm, final).Value = al
        Ctl(Of DateTimePicker)(frm, inicial).Value = del
    End Sub

    ''' <summary>El libro que el sustituto de Excel guardó al último para este proceso (el que la forma deja visible).</summary>
    Private Shared Function UltimoLibro() As ClosedXML.Excel.IXLWorksheet
        Dim archivo As String = Directory.GetFiles(Path.Combine(Path.GetTempPath(), "LORVAVEX-Excel"), "*_" & Process.GetCurrentProcess().Id & ".xlsx").
            OrderBy(Function(a) File.GetLastWriteTimeUtc(a)).Last()
        Return New ClosedXML.Excel.XLWorkbook(archivo).Worksheet(1)
    End Function

    ' ---------------------------------------------------------------------------------------------------------------
    ' Clave 00: relación de ausentismos de octubre; con "Cantidad de Incidencias" 2 sólo queda 0001 (0002 tiene una).
    <Fact>
    Public Sub Clave00_Ausentismos_DetalleDeQuienTieneAlMenosLasIncidencias()
        Acepta(New NR000010, Sub(f)
                                 Fechas(f, "dtpFechaIni", "dtpFechaFin", #10/1/2026#, #10/31/2026#)
                                 Ctl(Of TextBox)(f, "txtIncidencia").Text = "2"
                             End Sub)
        Assert.Empty(Mensajes)
        Assert.Contains("@SoloResumen=NO", Assert.Single(Reportes))
        Assert.Equal({"0001", "0002"}, Renglones("SELECT CLAVE_TRABAJADOR FROM dbRPT_AUSENTISMOS_TRAB ORDER BY 1"))
        Assert.Equal({"D 0001 F 2026-10-05", "D 0001 V 2026-10-12", "D 0001 V 2026-10-13", "D 0001 V 2026-10-14"},
                     Renglones("SELECT TIPO, CLAVE_TRABAJADOR, CLAVE_AUSENTISMO, FECHA FROM dbRPT_AUSENTISMOS ORDER BY FECHA"))
    End Sub

    ' Operación "Estadístico": un total por trabajador y tipo, sin importar la lista de tipos.
    <Fact>
    Public Sub Clave00_Ausentismos_EstadisticoSumaPorTipo()
        Acepta(New NR000010, Sub(f)
                                 Fechas(f, "dtpFechaIni", "dtpFechaFin", #10/1/2026#, #10/31/2026#)
                                 Ctl(Of ComboBox)(f, "cmbOperacion").SelectedIndex = 1
                             End Sub)
        Assert.Contains("NR000011_R", Assert.Single(Reportes))
        Assert.Equal({"E 0001 F 1 1", "E 0001 V 3 3", "E 0002 F 1 1"},
                     Renglones("SELECT TIPO, CLAVE_TRABAJADOR, CLAVE_AUSENTISMO, DIAS, OCURRENCIAS FROM dbRPT_AUSENTISMOS ORDER BY 2, 3"))
    End Sub

    ' Clave 10: datos de crédito Infonavit de la 002 (1001) en el bimestre que se escoge.
    <Fact>
    Public Sub Clave10_Infonavit_CreditosDeLaEmpresa()
        Acepta(New NR100010, Sub(f) Empresa(f, 1))
        Assert.Empty(Mensajes)
        Assert.Contains("@VERACUM=", Assert.Single(Reportes))
        Assert.Equal({"002 1001 1498765432 PORCENTAJE 20 2026 1"},
                     Renglones("SELECT CLAVE_EMPRESA, CLAVE_TRABAJADOR, NUMERO_CREDITO, TIPO_CREDITO, VALOR_DESCUENTO, ANIO, BIMESTRE FROM dbRPT_INFONAVIT"))
    End Sub

    ' Clave 17A: con "Rango Total" el préstamo de uniformes de 1002 (septiembre) entra aunque el rango sea de hoy.
    <Fact>
    Public Sub Clave17A_Resguardo_RangoTotalTraeTodosLosPrestamos()
        Acepta(New NR170010, Sub(f)
                                 Empresa(f, 1)
                                 Ctl(Of CheckBox)(f, "chkTotal").Checked = True
                             End Sub)
        Assert.Contains("NR170010_R", Assert.Single(Reportes))
        Assert.Equal({"1002 UNIFORME 2 450 Ambos"}, Renglones("SELECT CLAVE_TRABAJADOR, MATERIAL, CANTIDAD, COSTO, PERSONAL FROM dbRPT_RESGUARDO"))
    End Sub

    ' Clave 20: movimientos de la 002 desde el 14/12/2024, ordenados por apellido paterno (la alta de 1003 queda fuera).
    <Fact>
    Public Sub Clave20_MovimientosAfiliatorios_EnElRangoYOrden()
        Acepta(New NR200010, Sub(f)
                                 Empresa(f, 1)
                                 Fechas(f, "dtpInicio", "dtpFinal", #12/14/2024#, #12/31/2026#)
                                 Ctl(Of Button)(f, "btnSeleccion5").PerformClick()
                                 Ctl(Of ComboBox)(f, "cmbOrdenado").SelectedIndex = 2
                             End Sub)
        Assert.Empty(Mensajes)
        Assert.Equal({"1 1002 A", "2 1002 M", "3 1003 B", "4 1001 A"},
                     Renglones("SELECT SECUENCIA, CLAVE_TRABAJADOR, MOVIMIENTO FROM dbRPT_MOVIMIENTOS ORDER BY 1"))
    End Sub

    ' Clave 25: tablero por departamento de la 002 (sep-dic 2026) en la rejilla y exportado a Excel; la exportación deja la
    ' cultura es-MX con que arrancó el programa.
    <Fact>
    Public Sub Clave25_Tablero_PorDepartamentoYSuExcel()
        Dim datos As DataTable = Nothing
        Dim cultura As String = ""
        Corre(Sub()
                  Using frm As New NR250010
                      frm.Show()
                      Empresa(frm, 1)
                      Ctl(Of ComboBox)(frm, "cmbAgrupado").SelectedIndex = 2
                      Fechas(frm, "dtpFecIni", "dtpFecFin", #9/1/2026#, #12/31/2026#)
                      Ctl(Of Button)(frm, "btnConsulta").PerformClick()
                      datos = CType(Ctl(Of DataGrid)(frm, "dgDatos").DataSource, DataTable)
                      Ctl(Of Button)(frm, "btnExportaExcel").PerformClick()
                      cultura = Thread.CurrentThread.CurrentCulture.Name
                      frm.Close()
                  End Using
              End Sub)
        Assert.Equal("es-MX", cultura)
        Assert.Equal({"VTA", "TOTAL"}, datos.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("CLAVE_AGRUPADO"))))
        Dim vta As DataRow = datos.Rows(0)
        Assert.Equal({3, 1, 1, 2, 1, 2, 1}, {"UNI_EMP", "ALTAS", "BAJAS", "EVENTUAL", "PLANTA", "MUJERES", "HOMBRES"}.Select(Function(c) CInt(vta(c))))
        Dim hoja As ClosedXML.Excel.IXLWorksheet = UltimoLibro()
        Assert.Equal("Empleados", hoja.Cell(1, 3).GetString())
        Assert.Equal("VENTAS", hoja.Cell(2, 2).GetString())
        Assert.Equal(3.0, hoja.Cell(3, 3).GetDouble())
    End Sub

    ' Clave 30: FM3 de la 002 y contratos de la 001 que vencen en diciembre de 2026.
    <Fact>
    Public Sub Clave30_Vencimientos_FM3YContratos()
        Acepta(New NR300010, Sub(f)
                                 Empresa(f, 1)
                                 Fechas(f, "dtpInicio", "dtpFinal", #12/1/2026#, #12/31/2026#)
                             End Sub)
        Assert.Contains("@CampoAgrupacion=Departamento", Assert.Single(Reportes))
        Assert.Equal({"FM3 1002 2026-12-18 17"}, Renglones("SELECT TIPO, CLAVE_TRABAJADOR, FECHA_VENCE, DIAS_RESTANTES FROM dbRPT_VENCIMIENTOS"))
        Acepta(New NR300010, Sub(f)
                                 Ctl(Of ComboBox)(f, "cmbVencimiento").SelectedIndex = 2
                                 Fechas(f, "dtpInicio", "dtpFinal", #12/1/2026#, #12/31/2026#)
                             End Sub)
        Assert.Contains("NR300012_R", Assert.Single(Reportes))
        Assert.Equal({"CONTRATO 0002 2026-12-20"}, Renglones("SELECT TIPO, CLAVE_TRABAJADOR, FECHA_VENCE FROM dbRPT_VENCIMIENTOS"))
    End Sub

    ' Claves 40, 50, 60, 80 y 8I: el reporte recibe la empresa y los filtros que armó la pantalla.
    <Fact>
    Public Sub Clave40_RelacionEmpleados_FiltrosDeLaEmpresa()
        Acepta(New NR400010, Sub(f) Empresa(f, 1))
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("NR400010_R", texto)
        Assert.Contains("@cveempresa=002", texto)
        Assert.Contains("'GDL'", texto)
    End Sub

    <Fact>
    Public Sub Clave50_Aniversarios_MesEscogido()
        Acepta(New NR500010, Sub(f) Ctl(Of ComboBox)(f, "cmbMeses").SelectedIndex = 9)
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("@mes=10", texto)
        Assert.Contains("@TitMes=OCTUBRE", texto)
        Assert.Contains("@fecha_i=" & New Date(Now.Year, 10, 1).ToString("yyyy-MM-dd"), texto)
        Assert.Contains("@fecha_f=" & New Date(Now.Year, 10, 31).ToString("yyyy-MM-dd"), texto)
    End Sub

    <Fact>
    Public Sub Clave60_Promociones_Empresa()
        Acepta(New NR600010, Sub(f) Empresa(f, 1))
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("NR600010_R", texto)
        Assert.Contains("@cveempresa=002", texto)
    End Sub

    <Fact>
    Public Sub Clave80_SaldosVacaciones_Empresa()
        Acepta(New NR800010, Sub(f) Empresa(f, 1))
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("NR800010_R", texto)
        Assert.Contains("@CVEEMPRESA=002", texto)
    End Sub

    <Fact>
    Public Sub Clave8I_Incapacidades_Empresa()
        Acepta(New NR8I0011, Sub(f) Empresa(f, 1))
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("NR8I0011_R", texto)
        Assert.Contains("@cveempresa=002", texto)
    End Sub

    ' Clave 8F: historial laboral de los activos de la 002: la selección que lee el reporte.
    <Fact>
    Public Sub Clave8F_HistorialLaboral_SeleccionDeActivos()
        Acepta(New NR8F0012, Sub(f)
                                 Empresa(f, 1)
                                 Ctl(Of ComboBox)(f, "cmbPersonal").SelectedIndex = 0
                             End Sub)
        Assert.Contains("@personal=0", Assert.Single(Reportes))
        Assert.Equal({"1001", "1002"}, Renglones("SELECT CLAVE_TRABAJADOR FROM dbRPT_HISTLABORAL_TRAB ORDER BY 1"))
    End Sub

    ' Clave 8G: cursos de noviembre; con "Incluir" entran los reprobados (NR8G0011 muestra la lista).
    <Fact>
    Public Sub Clave8G_Cursos_AprobadosYReprobados()
        Dim lista As DataTable = Nothing
        Acepta(New NR8G0010, Sub(f)
                                 Fechas(f, "dtpInicio", "dtpFinal", #11/1/2026#, #11/30/2026#)
                                 Ctl(Of CheckBox)(f, "chkNOAprobados").Checked = True
                             End Sub, alAbrir:=Sub(f) lista = CType(Ctl(Of DataGrid)(f, "dgEmpleados").DataSource, DataTable))
        Assert.Empty(Mensajes)
        Assert.Equal({"0001 IND APROBADO", "0002 IND REPROBADO"},
                     lista.Rows.Cast(Of DataRow).Select(Function(r) r("CLAVE_TRABAJADOR") & " " & r("CLAVE_CURSO") & " " & r("ESTATUS")))
    End Sub

    ' Clave 9F: catálogos generales, el primero (centros de costo) de la empresa escogida.
    <Fact>
    Public Sub Clave9F_Catalogos_ReporteDeLaEmpresa()
        Acepta(New NR9F0010, Sub(f) Ctl(Of ComboBox)(f, "cmbCatalogos").SelectedIndex = 0)
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("NR7B0010_CAT", texto)
        Assert.Contains("@cveempresa=001", texto)
    End Sub

    ' Clave 61 (prefiltro CTRL_PREFILTRO2): fecha final antes de la inicial se rechaza; con rango, la fórmula de la empresa.
    <Fact>
    Public Sub Clave61_Escolaridad_RechazaRangoInvertidoYFiltraLaEmpresa()
        Acepta(New NR610010, Sub(f) Fechas(f, "dtpFechaInicial", "dtpFechaFinal", #12/31/2026#, #1/1/2026#))
        Assert.Equal({"La Fecha Inicial no puede ser posterior a Fecha Final"}, Mensajes)
        Assert.Empty(Reportes)
        Acepta(New NR610010, Sub(f) Fechas(f, "dtpFechaInicial", "dtpFechaFinal", #1/1/2026#, #12/31/2026#))
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("@fecha_f=2026-12-31", texto)
        Assert.Contains("CLAVE_EMPRESA} in ['001']", texto)
    End Sub

    ' Claves 91, 9I y NR12: el reporte con la fórmula que arma CTRL_PREFILTRO2.
    <Fact>
    Public Sub Clave91_Induccion_FormulaDelPrefiltro()
        Acepta(New NR910010, Sub(f)
                             End Sub)
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("NR910010_R", texto)
        Assert.Contains("['001']", texto)
    End Sub

    <Fact>
    Public Sub Clave9I_SinTarjetaSalud_FormulaDelPrefiltro()
        Acepta(New NR9I0010, Sub(f) Ctl(Of DateTimePicker)(f, "dtpFecha").Value = #12/14/2026#)
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("NR9I0010_R", texto)
        Assert.Contains("@fecha_i=2026-12-14", texto)
        Assert.Contains("['001']", texto)
    End Sub

    <Fact>
    Public Sub ClaveNR12_AusentismosColumnas_FormulaDelPrefiltro()
        Acepta(New NR120010, Sub(f) Fechas(f, "dtpfechai", "dtpfechaf", #10/1/2026#, #10/31/2026#))
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("NR120010_R", texto)
        Assert.Contains("['001']", texto)
    End Sub

    ' Clave 9X: control de accesos (062 NR9X0010) del trabajador tecleado.
    <Fact>
    Public Sub Clave9X_ControlAccesos_Trabajador()
        Acepta(New REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR9X0010,
               Sub(f)
                   Ctl(Of TextBox)(f, "txtTrabajador").Text = "0001"
                   f.GetType().GetMethod("txtTrabajador_LostFocus", Miembro).Invoke(f, {Nothing, EventArgs.Empty})
                   Fechas(f, "dtpFechaInicial", "dtpFechaFinal", #12/1/2026#, #12/31/2026#)
               End Sub)
        Dim texto As String = Assert.Single(Reportes)
        Assert.Contains("@clave_trabajador=0001", texto)
        Assert.Contains("@fecha_f=2026-12-31", texto)
    End Sub

    ' NR710010: importa ausentismos de la hoja Hoja1 (empresa, trabajador, tipo, fecha); el renglón de un trabajador
    ' que no existe avisa y no detiene a los demás.
    <Fact>
    Public Sub NR710010_ImportaAusentismosDeLaHoja()
        Dim archivo As String = Path.Combine(Path.GetTempPath(), "ausentismos_" & Guid.NewGuid().ToString("N") & ".xlsx")
        Const borra As String = "DELETE FROM dbDET97 WHERE cve147 = 'P' AND fha194 = '2026-11-03'"
        Ejecuta(borra)
        Try
            Using libro As New ClosedXML.Excel.XLWorkbook
                Dim hoja As ClosedXML.Excel.IXLWorksheet = libro.AddWorksheet("Hoja1")
                hoja.Cell(1, 1).InsertData({"cveempresa", "clave_trabajador", "ausentismo", "fecha"}, True)
                hoja.Cell(2, 1).InsertData({New Object() {"002", "1001", "P", #11/3/2026#}, New Object() {"002", "9999", "P", #11/3/2026#}})
                libro.SaveAs(archivo)
            End Using
            Corre(Sub()
                      Using frm As New NR710010
                          frm.Show()
                          Ctl(Of TextBox)(frm, "txtarchivo").Text = archivo
                          Ctl(Of Button)(frm, "btnAceptar").PerformClick()
                          Ctl(Of Button)(frm, "btnexportar").PerformClick()
                          frm.Close()
                      End Using
                  End Sub)
            Assert.Equal(2, Mensajes.Count)
            Assert.Contains("El trabajador 9999 no existe", Mensajes(0))
            Assert.Equal("Importacion Terminada", Mensajes(1))
            Assert.Equal({"1001 P 2026-11-03"}, Renglones("SELECT a.cve146, d.cve147, d.fha194 FROM dbDET97 d JOIN dbENC97 a ON a.NUM_DOC = d.NUM_DOC WHERE d.cve147 = 'P' AND d.fha194 = '2026-11-03'"))
        Finally
            Ejecuta(borra)
            File.Delete(archivo)
        End Try
    End Sub

    ' NR900011 da de alta un segmento; NR900010 lo lista con el renglón TOTAL recalculado y lo exporta a Excel.
    <Fact>
    Public Sub NR900010_CostosHotel_AltaTotalYExcel()
        Const borra As String = "DELETE FROM dbCOSTEOHOTEL WHERE clave = 'SUI'"
        Ejecuta(borra)
        Try
            Dim datos As DataTable = Nothing
            Corre(Sub()
                      Using alta As New NR900011 With {.Operacion = "A", .CveEmpresa = "001", .Cvesucursal = "MTY", .usuario = "ADMIN"}
                          alta.Show()
                          Ctl(Of TextBox)(alta, "txtClave").Text = "SUI"
                          Ctl(Of TextBox)(alta, "txtDescripcion").Text = "SUITE"
                          Ctl(Of TextBox)(alta, "txtCantidad").Text = "5"
                          Ctl(Of TextBox)(alta, "txtOcupadas").Text = "4"
                          Ctl(Of Button)(alta, "btnGuardar").PerformClick()
                      End Using
                      Using frm As New NR900010
                          frm.Show()
                          datos = CType(Ctl(Of DataGrid)(frm, "dgDatos").DataSource, DataTable)
                          Ctl(Of Button)(frm, "btnExcel").PerformClick()
                          frm.Close()
                      End Using
                  End Sub)
            Assert.Equal({"Presione el boton para continuar y espere unos minutos por favor"}, Mensajes)
            Assert.Equal({"DOB 20 15", "SEN 40 30", "SUI 5 4", "TOTAL 65 49"},
                         datos.Rows.Cast(Of DataRow).Select(Function(r) r("clave") & " " & r("hab_cantidad") & " " & r("hab_ocupadas")))
            Dim hoja As ClosedXML.Excel.IXLWorksheet = UltimoLibro()
            Assert.Equal("TOTAL", hoja.Cell(5, 1).GetString())
            Assert.Equal(65.0, hoja.Cell(5, 3).GetDouble())
        Finally
            Ejecuta(borra)
        End Try
    End Sub

End Class
