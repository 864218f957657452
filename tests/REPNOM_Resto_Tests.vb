Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Las claves de REPNOM (067) cuyos procedimientos están en db/089_repnom_resto.sql, por sus propias pantallas: 73 el
''' manifiesto por grupo (NR730011), 92 el costo de la nómina (NR920010 -> NR920011), 922 la proyección (NR920012 ->
''' NR920013), 99 los recibos fiscales (NR990010 -> NR99A011) y 995 la relación de UUID (NR990015 -> NR990016). Datos de
''' 065: nómina 1 de la empresa 001, periodo cerrado 202623 de 0001 (sueldo 7,500) y 0002 (12,757.50), neto 16,693.71;
''' timbres de 041/065 (dbRECIBOS_TIMBRADOS) por 17,189.57.
''' </summary>
Public Class REPNOM_Resto_Tests

    Public Sub New()
        ConectaSistema()
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = New Global.LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "ADMIN"}
    End Sub

    Private Shared Function Campo(Of T)(ByVal objeto As Object, ByVal nombre As String) As T
        Return CType(objeto.GetType().GetField(nombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(objeto), T)
    End Function

    ''' <summary>El editor (LookUpEdit) de la forma, tardío: su EditValue se lee y se fija como en la pantalla.</summary>
    Private Shared Function Editor(ByVal raiz As Control, ByVal nombre As String) As Object
        Return raiz.Controls.Find(nombre, True)(0)
    End Function

    Private Shared Function Control(Of T As Control)(ByVal raiz As Control, ByVal nombre As String) As T
        Return raiz.Controls.Find(nombre, True).OfType(Of T)().First()
    End Function

    ''' <summary>Abre la forma, oprime su botón Aceptar y, cuando la pantalla de resultados (modal) está lista según
    ''' <paramref name="lista"/>, la lee con <paramref name="lee"/> y la cierra. Regresa los MessageBox que salieron.</summary>
    Private Shared Function Corre(Of R As Form)(ByVal forma As Form, ByVal lista As Func(Of R, Boolean), ByVal lee As Action(Of R)) As List(Of String)
        Return Avisos(Sub()
                          forma.Show()
                          Application.DoEvents()
                          CType(forma.Controls.Find("btnAceptar", True)(0), Button).PerformClick()
                      End Sub,
                      atiende:=Function(f)
                                   Dim resultado As R = TryCast(f, R)
                                   If resultado Is Nothing Then Return False
                                   If resultado.Visible AndAlso Application.OpenForms.Cast(Of Form).Last() Is resultado AndAlso lista(resultado) Then
                                       lee(resultado)
                                       resultado.Close()
                                   End If
                                   Return True
                               End Function)
    End Function

    ''' <summary>Manifiesto (73): las columnas de los conceptos del periodo cerrado, el neto y el renglón de totales; el
    ''' periodo abierto, sin kardex, se rehúsa.</summary>
    <Fact>
    Public Sub Manifiesto_PorGrupo_ConceptosYNeto()
        Using forma As New Global.LORVAVEX.NR730011
            Dim avisos1 As List(Of String) = Avisos(
                Sub()
                    forma.Show()
                    Application.DoEvents()
                    Assert.Equal("001", CStr(Editor(forma, "LookUpEditGrupo").EditValue))
                    Editor(forma, "LookUpEditPeriodo").EditValue = "202624"
                    forma.GetType().GetMethod("btnGenerar_ItemClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(forma, {Nothing, Nothing})
                End Sub)
            Assert.Contains("No Existe Kardex 202624", avisos1)
            Dim avisos2 As List(Of String) = Avisos(
                Sub()
                    Editor(forma, "LookUpEditPeriodo").EditValue = "202623"
                    forma.GetType().GetMethod("btnGenerar_ItemClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(forma, {Nothing, Nothing})
                End Sub)
            Assert.Empty(avisos2)
            Dim detalle As DataTable = Campo(Of DataTable)(forma, "dtManifiestoDetalle")
            Assert.Equal({"0001", "0002", "TOTAL"}, detalle.AsEnumerable().Select(Function(f) CStr(f("CLAVE"))).ToArray())
            Assert.Equal(7500D, CDec(detalle.Rows(0)("001-SUELDO")))
            Assert.Equal(16693.71D, CDec(detalle.Rows(2)("NETO")))
            Dim resumen As DataTable = Campo(Of DataTable)(forma, "dtManifiestoResumen")
            Assert.Equal(2685.79D, CDec(resumen.Select("DESCRIPCION = '501 ISR'")(0)("IMPORTE")))
            Assert.Equal("2", forma.Controls.Find("LabelControl2", True)(0).Text)
        End Using
    End Sub

    ''' <summary>Costo de la nómina (92): cuotas IMSS y costeo de 30 días con 10 % de aumento al sueldo; un aumento vacío
    ''' se rehúsa.</summary>
    <Fact>
    Public Sub Costos_CuotasYCosteoConAumento()
        Using forma As New Global.LORVAVEX.ESPIRIT.REPNOM.NR920010
            Dim detalle As DataTable = Nothing, promedios As DataTable = Nothing
            Dim avisos1 As List(Of String) = Avisos(
                Sub()
                    forma.Show()
                    Application.DoEvents()
                    Control(Of TextBox)(forma, "txtIncSueldos").Text = ""
                    Control(Of Button)(forma, "btnAceptar").PerformClick()
                End Sub)
            Assert.Contains(avisos1, Function(a) a.StartsWith("btnAceptar_Click"))
            Control(Of TextBox)(forma, "txtIncSueldos").Text = "10"
            Control(Of NumericUpDown)(forma, "Ndias").Value = 30
            Corre(Of Global.LORVAVEX.ZALBENO.REPNOM.NR920011)(forma, Function(r) True,
                Sub(r)
                    detalle = Campo(Of DataTable)(r, "dtCostosDET")
                    promedios = Campo(Of DataTable)(r, "dtCostosTOT")
                End Sub)
            Dim juan As DataRow = detalle.Select("CLAVE_TRABAJADOR = '0001'")(0)
            Assert.Equal(550D, CDec(juan("SUELDO_DIARIO")))
            Assert.Equal(16500D, CDec(juan("COSTEO_SUELDO")))
            ' Cuota fija: UMA 108.57 x 30 días x 20.40 %.
            Assert.Equal(664.45D, CDec(juan("CUOTA_FIJA")))
            Assert.Equal("TOTAL", CStr(detalle.Rows(detalle.Rows.Count - 1)("CLAVE_TRABAJADOR")))
            Assert.Equal(2, promedios.AsEnumerable().Sum(Function(f) CInt(f("TRABAJADORES"))))
        End Using
    End Sub

    ''' <summary>Proyección (922): los elegidos con el aumento de 6 % de los parámetros de 2027 y el año de 365 días; el
    ''' resumen general pone el sueldo acumulado de 2026 contra el proyectado. Agrupados en "General", la lista trae a
    ''' todos los trabajadores.</summary>
    <Fact>
    Public Sub Proyeccion_AumentoDeParametrosYResumen()
        ' El aumento del renglón de 089 (otras pruebas guardan parámetros de proyección de la 001).
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("UPDATE dbPARAMS02_PROY SET AUMENTO_SALARIO = 6 WHERE CLAVE_COMPANIA = '001' AND CLAVE_SUCURSAL = 'MTY' AND EJERCICIO = 2027", cn)
            cn.Open()
            cmd.ExecuteNonQuery()
        End Using
        Using forma As New Global.LORVAVEX.ESPIRIT.REPNOM.NR920012
            Dim detalle As DataTable = Nothing, resumen As DataTable = Nothing
            Avisos(Sub()
                       forma.Show()
                       Application.DoEvents()
                       Control(Of ComboBox)(forma, "cmbAgrupar").SelectedIndex = 3
                       Control(Of Button)(forma, "btnCargaTodos").PerformClick()
                       Control(Of ComboBox)(forma, "cmbEjercicioProyecta").SelectedValue = 2027
                       Control(Of ComboBox)(forma, "cmbAcumulado").SelectedIndex = 18
                   End Sub)
            Assert.Equal("Empleados: 2", Control(Of Label)(forma, "Label11").Text)
            Corre(Of Global.LORVAVEX.ZALBENO.REPNOM.NR920013)(forma, Function(r) True,
                Sub(r)
                    detalle = Campo(Of DataTable)(r, "dtProyeccionDET")
                    resumen = Campo(Of DataTable)(r, "dtProyeccionRESGRAL")
                End Sub)
            Dim maria As DataRow = detalle.Select("CLAVE_TRABAJADOR = '0002'")(0)
            Assert.Equal(6D, CDec(maria("PORCENTAJE")))
            Assert.Equal(901.53D, CDec(maria("NUEVO_SUELDO_DIARIO")))
            Assert.Equal(329058.45D, CDec(maria("COSTEO_SUELDO")))
            Dim sueldo As DataRow = resumen.Select("DESCRIPCION = 'SUELDO'")(0)
            Assert.Equal(60772.5D, CDec(sueldo("IMPORTE_ACUM")))
            Assert.Equal(CDec(detalle.Compute("SUM(COSTEO_SUELDO)", "")), CDec(sueldo("IMPORTE_PROY")))
        End Using
    End Sub

    ''' <summary>Recibos fiscales (99): los movimientos de los trabajadores elegidos del periodo y su resumen; sin
    ''' sucursales no hay trabajadores y Aceptar queda apagado.</summary>
    <Fact>
    Public Sub RecibosFiscales_MovimientosYResumen()
        Using forma As New Global.LORVAVEX.ESPIRIT.REPNOM.NR990010
            Dim movimientos As String = "", empleados As String = "", pagado As String = "", detalle As DataTable = Nothing
            Avisos(Sub()
                       forma.Show()
                       Application.DoEvents()
                       Control(Of Button)(forma, "btnSeleccion2").PerformClick()
                   End Sub)
            Assert.False(Control(Of Button)(forma, "btnAceptar").Enabled)
            Avisos(Sub() Control(Of Button)(forma, "btnSeleccion2").PerformClick())
            Assert.Equal("202623", Control(Of ComboBox)(forma, "cmbPeriodos").Text)
            Dim avisos1 As List(Of String) = Corre(Of Global.LORVAVEX.ESPIRIT.REPNOM.NR99A011)(forma,
                Function(r) Control(Of Label)(r, "Label2").Text.StartsWith("Movimientos : "),
                Sub(r)
                    movimientos = Control(Of Label)(r, "Label2").Text
                    empleados = Control(Of Label)(r, "Label6").Text
                    pagado = Control(Of Label)(r, "Label7").Text
                    detalle = CType(CObj(r.Controls.Find("dgDatos", True)(0)).DataSource, DataTable)
                End Sub)
            Assert.Contains("Movimientos de Recibos Generados Correctamente", avisos1)
            Assert.Equal("Movimientos : 7", movimientos)
            Assert.Equal("Empleados : 2", empleados)
            Assert.Equal("Total Pagado : 16,693.71", pagado)
            Assert.Equal(10538.79D, CDec(detalle.Select("NUMEMPLEADO = '0002' AND CLAVE = '001'")(0)("TOTAL")))
        End Using
    End Sub

    ''' <summary>Recibos fiscales (99), formato "Interface ReciboNET": la sucursal MTY tiene el proyecto 1 de Projects.xml
    ''' (esta base), y su tabla de interfaz recibe un renglón por trabajador y concepto del periodo cerrado 202623.</summary>
    <Fact>
    Public Sub RecibosFiscales_InterfaceReciboNET_UnRenglonPorTrabajadorYConcepto()
        Using forma As New Global.LORVAVEX.ESPIRIT.REPNOM.NR990010
            Dim avisos1 As New List(Of String), hecho As Boolean = False
            Avisos(Sub()
                       forma.Show()
                       Application.DoEvents()
                       Control(Of Button)(forma, "btnSeleccion2").PerformClick()
                       Control(Of Button)(forma, "btnSeleccion2").PerformClick()
                   End Sub)
            Try
                Avisos(Sub() Control(Of Button)(forma, "btnAceptar").PerformClick(),
                       atiende:=Function(f)
                                    Dim recibos = TryCast(f, Global.LORVAVEX.ESPIRIT.REPNOM.NR99A011)
                                    If recibos Is Nothing Then Return False
                                    If Not hecho AndAlso recibos.Visible AndAlso Application.OpenForms.Cast(Of Form).Last() Is recibos Then
                                        hecho = True
                                        avisos1 = Avisos(Sub()
                                                             Control(Of ComboBox)(recibos, "cmbFormato").SelectedIndex = 2
                                                             Control(Of Button)(recibos, "btnExportar").PerformClick()
                                                         End Sub, atiende:=Function(g) g Is recibos)
                                        recibos.Close()
                                    End If
                                    Return True
                                End Function)
                Assert.Equal({"Interface ReciboNET Terminada."}, avisos1.ToArray())
                Assert.Equal(7, CInt(ReciboNetInstalado.Valor("SELECT COUNT(*) FROM InterfaceReciboNet WHERE ESPIRIT_EMPRESA = '001' AND ESPIRIT_PERIODO = '202623'")))
                Assert.Equal(12757.5, CDbl(ReciboNetInstalado.Valor("SELECT IMPORTEGRAVADO FROM InterfaceReciboNet WHERE ESPIRIT_PERIODO = '202623' AND NUMEMPLEADO = '0002' AND CLAVE = '001'")), 2)
            Finally
                ReciboNetInstalado.Valor("DELETE FROM InterfaceReciboNet WHERE ESPIRIT_EMPRESA = '001' AND ESPIRIT_PERIODO = '202623'")
            End Try
        End Using
    End Sub

    ''' <summary>Relación de UUID (995, Consultar): neto de la nómina contra lo timbrado y la diferencia.</summary>
    <Fact>
    Public Sub RelacionUUID_ConsultaNominaContraTimbrado()
        Using forma As New Global.LORVAVEX.ESPIRIT.REPNOM.NR990015
            Dim total As String = "", timbrado As String = "", diferencia As String = ""
            Avisos(Sub()
                       forma.Show()
                       Application.DoEvents()
                       Control(Of ComboBox)(forma, "cmbOperacion").SelectedIndex = 1
                       Control(Of ComboBox)(forma, "cmbUUID").SelectedIndex = 0
                   End Sub)
            Assert.Equal("202623", Control(Of ComboBox)(forma, "cmbPeriodos").Text)
            Corre(Of Global.LORVAVEX.ZALBENO.REPNOM.NR990016)(forma, Function(r) Control(Of Label)(r, "lblTotal").Text.StartsWith("Total"),
                Sub(r)
                    total = Control(Of Label)(r, "lblTotal").Text
                    timbrado = Control(Of Label)(r, "lblTimbrado").Text
                    diferencia = Control(Of Label)(r, "lblDiferencia").Text
                End Sub)
            Assert.Equal("Total Nomina : 16,693.71", total)
            Assert.Equal("Timbrado : 17,189.57", timbrado)
            Assert.Equal("Diferencia : -495.86", diferencia)
        End Using
    End Sub

    ''' <summary>Acumulados dinámicos (9W2, NR9W0012): el periodo actual de la nómina 1 (sp_CLS_PERIODO_GetPeriodoActual_)
    ''' da el tipo de nómina del reporte; el abierto 202624 avisa si tiene conceptos sin calcular, y el cerrado 202623 da una
    ''' columna por concepto y el renglón TOTAL.</summary>
    <Fact>
    Public Sub AcumuladosDinamicos_ConceptosDelPeriodo()
        Using forma As New Global.LORVAVEX.ESPIRIT.REPNOM.NR9W0012
            Dim avisos1 As List(Of String) = Avisos(
                Sub()
                    forma.Show()
                    Application.DoEvents()
                    Dim periodos As ComboBox = Control(Of ComboBox)(forma, "cmbPeriodos")
                    periodos.SelectedIndex = periodos.FindStringExact("202623")
                    Control(Of Button)(forma, "btnReporte").PerformClick()
                End Sub)
            ' El aviso sale si el periodo abierto tiene conceptos sin calcular (otras pruebas lo calculan, según su orden).
            Assert.All(avisos1, Sub(m) Assert.Equal("En este periodo existen conceptos sin calcular" & vbCrLf & "debe realizar un calculo general o individual", m))
            Dim datos As DataTable = CType(Control(Of DataGrid)(forma, "dgDatos").DataSource, DataTable)
            Assert.Equal({"0001", "0002", "TOTAL"}, datos.AsEnumerable().Select(Function(f) CStr(f("CLAVE_TRABAJADOR"))).ToArray())
            Assert.Equal(7500D, CDec(datos.Rows(0)("001")))
            Assert.Equal(16693.71D, CDec(datos.Rows(2)("TOTA")))
        End Using
    End Sub

    ''' <summary>Conceptos para variabilidad de REP_BRISAVAN (9W) de un periodo cerrado: el archivo de texto con un
    ''' renglón por trabajador, sus días y su neto (db/089, sp_VAR_ReporteVariabilidadPeriodoAnt_).</summary>
    <Fact>
    Public Sub REP_BRISAVAN_Variabilidad_ArchivoDelPeriodo()
        Dim archivo As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        Try
            Using forma As New Global.REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR9W0010
                Dim avisos1 As List(Of String) = Avisos(
                    Sub()
                        forma.Show()
                        Application.DoEvents()
                        Control(Of TextBox)(forma, "txtPath").Text = archivo
                        Control(Of RadioButton)(forma, "rbAnteriores").Checked = True
                        Control(Of TextBox)(forma, "txtPeriodo").Text = "202623"
                        Control(Of Button)(forma, "btnAceptar").PerformClick()
                    End Sub)
                Assert.Contains("Se ha generado el Reporte", avisos1)
            End Using
            Dim maria As String = File.ReadAllLines(archivo).First(Function(l) l.StartsWith(" 0002"))
            Assert.Contains("GARCIA RUIZ MARIA", maria)
            Assert.Equal("10538.79", maria.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Last())
        Finally
            File.Delete(archivo)
        End Try
    End Sub

    ''' <summary>Movimientos de personal de REP_BRISAVAN (MP): el trabajador activo se encuentra aunque el SQL de la
    ''' pantalla compare UPPER(cve343) con 'Si' (compat.sql: UPPER de un citext sigue sin distinguir mayúsculas) y
    ''' sin movimiento marcado se rehúsa.</summary>
    <Fact>
    Public Sub REP_BRISAVAN_MovimientosPersonal_ValidaTrabajador()
        Using forma As New Global.REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NRMP0010
            Dim avisos1 As List(Of String) = Avisos(
                Sub()
                    forma.Show()
                    Application.DoEvents()
                    Control(Of TextBox)(forma, "txtTrabajador").Text = "0001"
                    Control(Of TextBox)(forma, "txttrabajador2").Text = "0002"
                    Control(Of Button)(forma, "btnAceptar").PerformClick()
                End Sub)
            Assert.Equal({"Seleccione Algun Movimiento"}, avisos1.ToArray())
        End Using
    End Sub

    ''' <summary>Etiquetas de REP_ALLETIX (98): con RevisaRejillas de 014 (que su SUB_MAIN pone en Application.Idle), el
    ''' DateTimePicker de Mono levanta TextChanged al cambiar la fecha y la lista recarga a los contratados en el rango.</summary>
    <Fact>
    Public Sub REP_ALLETIX_Etiquetas_LaFechaRecargaLosTrabajadores()
        Using forma As New Global.REP_ALLETIX.ESPIRIT.REP_ALLETIX.NR980010
            Avisos(Sub()
                       forma.Show()
                       Application.DoEvents()
                       Global.LORVAVEX.ESPIRIT.MOD_REJILLAS.RevisaRejillas(Nothing, EventArgs.Empty)
                       Control(Of DateTimePicker)(forma, "dtpFechaIni").Value = #2/14/2025#
                   End Sub)
            Dim lista As CheckedListBox = Control(Of CheckedListBox)(forma, "lstEmpleados")
            Assert.Equal({"0002"}, CType(lista.DataSource, DataTable).AsEnumerable().Select(Function(f) CStr(f("CLAVE_TRABAJADOR"))).ToArray())
        End Using
    End Sub

End Class
