Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Los programas de reportes de nómina (REPNOM 067, REPORTES 068, GARRINO 033, REP_LORVADEX 034, REP_ALLETIX 052,
''' REP_BRISAVAN 062, TALBELOR 064 y la prenómina de REP_LORVEZA, en 044) por sus propias pantallas: se abre la forma,
''' se oprime su botón y se lee lo que llega al visor (CR_VISOR: reporte, parámetros y fórmula de selección) o a su
''' rejilla, contra db/ (030, 031, 065_reportes_nomina.sql, 067, 068) por el stand-in de SQL Server. Datos de 065: nómina 1
''' de la empresa 001 (periodos cerrados 202621..202623 de 0001 y 0002) y nómina 4 de la 004 (202645 y 202646; el recibo
''' de 4003 del 202646 cancelado). El prefiltro por empresa lee además sp_CAT_GetEmpresas_ (033_capturas_pantallas.sql)
''' y sp_CAT_GetCentroCosto_ (035_capacitacion.sql).
''' </summary>
Public Class REPORTES_Tests

    Public Sub New()
        ConectaSistema()
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = New Global.LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "ADMIN"}
        ' TALBELOR lee la cadena del sistema de gCONFIG (SystemConnectionString), como su SUB_MAIN.
        Dim cadena As New SqlConnectionStringBuilder(Conexion)
        With Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG
            .Server = cadena.DataSource
            .DbSystem = cadena.InitialCatalog
            .Username = cadena.UserID
            .Password = cadena.Password
        End With
    End Sub

    Private Class Resultado
        Public Reporte As String = ""
        Public Avisos As New List(Of String)
    End Class

    ''' <summary>Muestra la forma, corre la acción y regresa el texto del reporte que abrió el visor (que se cierra) y los
    ''' MessageBox que salieron.</summary>
    Private Shared Function Corre(ByVal forma As Form, ByVal accion As Action) As Resultado
        Dim r As New Resultado
        Using visor As New Timer With {.Interval = 20}
            AddHandler visor.Tick,
                Sub()
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        Dim v As Global.LORVAVEX.CR_VISOR = TryCast(f, Global.LORVAVEX.CR_VISOR)
                        If v IsNot Nothing AndAlso v.Visible Then r.Reporte = Lee(v)
                    Next
                End Sub
            visor.Start()
            r.Avisos = Avisos(Sub()
                                  forma.Show()
                                  Application.DoEvents()
                                  accion()
                              End Sub)
            visor.Stop()
        End Using
        forma.Close()
        forma.Dispose()
        Return r
    End Function

    ''' <summary>Corre REPORTES.exe por su propio SUB_MAIN (ADMIN ADMIN clave); a la forma que abre la clave le aplica la
    ''' acción y la cierra. Regresa el reporte que llegó al visor y los MessageBox. La configuración, la cultura y el
    ''' Application.Idle que el SUB_MAIN cambia vuelven a como estaban.</summary>
    Private Shared Function CorreClave(Of F As Form)(ByVal clave As String, ByVal accion As Action(Of F)) As Resultado
        Dim r As New Resultado
        Dim hecha As Boolean = False
        Dim config = Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG, configPROCNASA = Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG
        Dim cultura = System.Threading.Thread.CurrentThread.CurrentCulture
        Try
            r.Avisos = Avisos(Sub() GetType(Global.LORVAVEX.ZALBENO.REPORTES.NR740010).Assembly.EntryPoint.Invoke(Nothing, {New String() {"ADMIN", "ADMIN", clave}}),
                atiende:=Function(modal)
                             Dim v As Global.LORVAVEX.CR_VISOR = TryCast(modal, Global.LORVAVEX.CR_VISOR)
                             If v IsNot Nothing AndAlso v.Visible Then r.Reporte = Lee(v)
                             Dim forma As F = TryCast(modal, F)
                             If forma IsNot Nothing AndAlso forma.Visible AndAlso Not hecha Then
                                 hecha = True
                                 forma.BeginInvoke(Sub()
                                                       accion(forma)
                                                       forma.Close()
                                                   End Sub)
                             End If
                             Return v IsNot Nothing OrElse forma IsNot Nothing
                         End Function)
        Finally
            Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gCONFIG = config
            Global.LORVAVEX.PROCNASA.[GLOBAL].CONFIG = configPROCNASA
            System.Threading.Thread.CurrentThread.CurrentCulture = cultura
            RemoveHandler Application.Idle, AddressOf Global.LORVAVEX.ESPIRIT.MOD_REJILLAS.RevisaRejillas
        End Try
        Assert.True(hecha, "La clave " & clave & " no abrió " & GetType(F).Name)
        Return r
    End Function

    ''' <summary>El texto del reporte que tiene el visor, que se cierra.</summary>
    Private Shared Function Lee(ByVal v As Global.LORVAVEX.CR_VISOR) As String
        Dim archivo As String = Path.GetTempFileName()
        CType(v.crvVisor.ReportSource, ReportDocument).ExportToDisk(ExportFormatType.Excel, archivo)
        Lee = File.ReadAllText(archivo)
        File.Delete(archivo)
        v.Close()
    End Function

    Private Shared Sub Oprime(ByVal forma As Form, ByVal boton As String)
        CType(forma.Controls.Find(boton, True)(0), Button).PerformClick()
    End Sub

    Private Shared Function Control(Of T As Control)(ByVal raiz As Control, ByVal nombre As String) As T
        Return CType(raiz.Controls.Find(nombre, True)(0), T)
    End Function

    Private Shared Function Tabla(ByVal sql As String, ParamArray valores() As Object) As DataTable
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand(sql, cn), da As New SqlDataAdapter(cmd)
            For i As Integer = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@P" & i, valores(i))
            Next
            Dim dt As New DataTable
            da.Fill(dt)
            Return dt
        End Using
    End Function

    ' ---------------------------------------------------------------------------------------------------------
    ' Un trabajo por programa: de la pantalla (prefiltro) a los parámetros del reporte
    ' ---------------------------------------------------------------------------------------------------------

    ''' <summary>REPORTES 05 (como REPNOM 05, la NR750010 de 067 para la nómina): el prefiltro por empresa (014
    ''' CTRL_PREFILTRO2EMP con la nómina de 067) marca la empresa 001, su sucursal y su tipo de trabajador, toma la nómina 1
    ''' y su periodo más reciente; el reporte de netos lleva los filtros en su fórmula.</summary>
    <Fact>
    Public Sub REPNOM_NetosAPagar_ElPrefiltroLlegaAlReporte()
        Dim r As Resultado = CorreClave(Of Global.LORVAVEX.ESPIRIT.REPNOM.NR750010)("05", Sub(forma) Oprime(forma, "btnAceptar"))
        Assert.True(r.Avisos.Count = 0, String.Join(" | ", r.Avisos))
        Assert.Contains("Reporte: NR750010_R.rpt", r.Reporte)
        Assert.Contains("@OPERACION=N", r.Reporte)
        Assert.Contains("@PERIODO=202624", r.Reporte)
        Assert.Contains("@TIPONOMINA=1", r.Reporte)
        Assert.Contains("{spNetosPagar;1.CLAVE_COMPANIA} in ['001'] And {spNetosPagar;1.CLAVE_SUCURSAL} in ['MTY']", r.Reporte)
        Assert.Contains("{spNetosPagar;1.NOMINA} = '1'", r.Reporte)
    End Sub

    ''' <summary>REPORTES 04 (068 NR740010): el prefiltro con tipo de nómina marca la primera empresa al abrir; sin periodo
    ''' elegido el reporte va a la vista histórica con el periodo vacío. Elegido el tipo de nómina 4, su periodo más reciente
    ''' (la clave, no el texto del renglón) y el tipo llegan a la fórmula.</summary>
    <Fact>
    Public Sub REPORTES_NetosAPagar_MarcaLaPrimeraEmpresa()
        Dim forma As New Global.LORVAVEX.ZALBENO.REPORTES.NR740010
        Dim r As Resultado = Corre(forma, Sub() Oprime(forma, "btnAceptar"))
        Assert.True(r.Avisos.Count = 0, String.Join(" | ", r.Avisos))
        Assert.Contains("Reporte: NR740010_R.rpt", r.Reporte)
        Assert.Contains("{NVNETOS_A_PAGAR.CLAVE_COMPANIA} in ['001'] And {NVNETOS_A_PAGAR.CLAVE_SUCURSAL} in ['MTY']", r.Reporte)

        forma = New Global.LORVAVEX.ZALBENO.REPORTES.NR740010
        r = Corre(forma, Sub()
                             Control(Of ComboBox)(forma, "cmbTipoNomina").SelectedValue = "4"
                             Oprime(forma, "btnAceptar")
                         End Sub)
        Assert.True(r.Avisos.Count = 0, String.Join(" | ", r.Avisos))
        Assert.Contains("{NVNETOS_A_PAGAR.CLAVE_PERIODO} = '202647'", r.Reporte)
        Assert.Contains("{NVNETOS_A_PAGAR.TipoNomina} = '4'", r.Reporte)
    End Sub

    ''' <summary>GARRINO 9T (033 NR9T0010): productivos por puesto usan el reporte NR9T0011_R y su fórmula pasa a
    ''' sp_R_EmpleadosProductivos2_.</summary>
    <Fact>
    Public Sub GARRINO_Productivos_PorPuestoCambiaReporteYFuente()
        Dim forma As New Global.GARRINO.ZALBENO.GARRINO.NR9T0010
        Dim r As Resultado = Corre(forma,
            Sub()
                Dim agrupar As ComboBox = forma.Controls.Find("cmbAgrupacion", True).OfType(Of ComboBox)().First()
                agrupar.SelectedItem = "Puesto"
                Oprime(forma, "btnSeleccion2")
                Oprime(forma, "btnAceptar")
            End Sub)
        Assert.True(r.Avisos.Count = 0, String.Join(" | ", r.Avisos))
        Assert.Contains("Reporte: NR9T0011_R.rpt", r.Reporte)
        Assert.Contains("@CampoAgrupacion=Puesto", r.Reporte)
        Assert.Contains("{sp_R_EmpleadosProductivos2_;1.CLAVE_COMPANIA} in ['001']", r.Reporte)
        Assert.DoesNotContain("_REEF_", r.Reporte)
    End Sub

    ''' <summary>REP_LORVADEX NR15 (034 NR150010): los conceptos por puesto del periodo cerrado 202623 salen de la historia
    ''' de la nómina: sueldo 7,500 del auxiliar (0001) y 12,757.50 del gerente (0002).</summary>
    <Fact>
    Public Sub REP_LORVADEX_ConceptosPorPuesto_SumanLaHistoria()
        Dim forma As New Global.REP_LORVADEX.ZALBENO.REP_LORVADEX.NR150010
        Dim datos As DataTable = Nothing
        Dim r As Resultado = Corre(forma,
            Sub()
                Control(Of TextBox)(forma, "txtquin1").Text = "202623"
                Control(Of CheckedListBox)(forma, "chklSucursales").SetItemChecked(0, True)
                Dim conceptos As CheckedListBox = Control(Of CheckedListBox)(forma, "clbquincenas")
                conceptos.SetItemChecked(conceptos.FindStringExact("001 - SUELDO"), True)
                Oprime(forma, "btnGenerar")
                datos = CType(Control(Of DataGrid)(forma, "dgDatos").DataSource, DataTable)
            End Sub)
        Assert.Equal(2, datos.Rows.Count)
        Assert.Equal(7500.0, CDbl(datos.Select("clave = 'AUX'")(0)("importe")), 2)
        Assert.Equal(12757.5, CDbl(datos.Select("clave = 'GER'")(0)("importe")), 2)
    End Sub

    ''' <summary>REP_ALLETIX 35 (052 RC350010): el reporte se carga de la carpeta reportes del programa, no de una ruta
    ''' fija C:\; el sustituto lo toma por su ruta como lo hace con un reporte incrustado.</summary>
    <Fact>
    Public Sub REP_ALLETIX_ListaDeAsistencia_CargaElReporteDeLaCarpetaDelPrograma()
        Dim forma As New Global.REP_ALLETIX.ESPIRIT.REP_ALLETIX.RC350010
        Dim r As Resultado = Corre(forma, Sub() Oprime(forma, "btnReporte"))
        Assert.True(r.Avisos.Count = 0, String.Join(" | ", r.Avisos))
        Assert.Contains("Reporte: " & Application.StartupPath & "\reportes\listado_asistencia.rpt", r.Reporte)
        Assert.Contains("{sp_REL_ListaDeAsistenciaReloj_;1.CLAVE_COMPANIA} in ['001']", r.Reporte)
    End Sub

    ''' <summary>REP_BRISAVAN 8Q (062 NR8Q0011): datos de RH de los activos.</summary>
    <Fact>
    Public Sub REP_BRISAVAN_DatosRH_FiltraActivos()
        Dim forma As New Global.REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR8Q0011
        Dim r As Resultado = Corre(forma, Sub() Oprime(forma, "btnAceptar"))
        Assert.True(r.Avisos.Count = 0, String.Join(" | ", r.Avisos))
        Assert.Contains("@Estatus=Activos", r.Reporte)
        Assert.Contains("{dbENC77.cve340} in ['001']", r.Reporte)
        Assert.Contains("{dbENC77.cve343} = 'SI'", r.Reporte)
    End Sub

    ''' <summary>TALBELOR A1 (064 NRA20010): cuadro de mandos de diciembre de 2026: los vigentes en el mes, con la baja de
    ''' 4003 (5 de diciembre) y lo que les pagó la nómina de los periodos que terminan en el mes.</summary>
    <Fact>
    Public Sub TALBELOR_CuadroDeMandos_VigentesDelMes()
        Dim forma As New Global.TALBELOR.ZALBENO.TALBELOR.NRA20010(2026, #12/1/2026#, #12/31/2026#)
        Dim datos As DataTable = Nothing
        Dim r As Resultado = Corre(forma, Sub() datos = CType(Control(Of DataGrid)(forma, "dgDatos").DataSource, DataTable))
        Assert.True(r.Avisos.Count = 0, String.Join(" | ", r.Avisos))
        Dim baja As DataRow = datos.Select("codigo_trabajador = '4003'")(0)
        Assert.Equal(26, CInt(baja("dias_baja")))
        Assert.Equal(0.0, CDbl(baja("coste")), 2)
        Assert.Equal(6000.0 + 6400.0, CDbl(datos.Select("codigo_trabajador = '4001'")(0)("coste")), 2)
        Assert.Empty(datos.Select("codigo_trabajador = '0003'"))
    End Sub

    ''' <summary>REP_LORVEZA 87 / REPORTES 87 (la prenómina NR870010, en 044): nómina calculada de los activos.</summary>
    <Fact>
    Public Sub REP_LORVEZA_Prenomina_CalculadaDeActivos()
        Dim forma As New Global.QUATADOR.ZALBENO.REP_LORVEZA.NR870010
        Dim r As Resultado = Corre(forma, Sub() Oprime(forma, "btnAceptar"))
        Assert.True(r.Avisos.Count = 0, String.Join(" | ", r.Avisos))
        Assert.Contains("Reporte: PreNomina.rpt", r.Reporte)
        Assert.Contains("{NVPRENOMINA_TRABAJADORES.estatus} = ''", r.Reporte)
        Assert.Contains("srDEDUCCIONESGRUPO: @CampoAgrupacion=", r.Reporte)
    End Sub

    ' ---------------------------------------------------------------------------------------------------------
    ' Reglas de los prefiltros
    ' ---------------------------------------------------------------------------------------------------------

    ''' <summary>Sin sucursales marcadas el prefiltro por empresa rehúsa y no abre el reporte.</summary>
    <Fact>
    Public Sub Prefiltro_SinSucursales_Rehusa()
        Dim r As Resultado = CorreClave(Of Global.LORVAVEX.ESPIRIT.REPNOM.NR750010)("05",
            Sub(forma)
                Dim sucursales As CheckedListBox = Control(Of CheckedListBox)(forma, "chklSucursales")
                For i As Integer = 0 To sucursales.Items.Count - 1
                    sucursales.SetItemChecked(i, False)
                Next
                Oprime(forma, "btnAceptar")
            End Sub)
        Assert.Equal("", r.Reporte)
        Assert.Contains("Seleccione la(s) Sucursal(es) a consultar", r.Avisos)
    End Sub

    ''' <summary>Con la agrupación "Tipo Trabajador" las opciones marcadas son los tipos de trabajador: la fórmula no
    ''' repite el filtro de tipos (062 CTRL_PREFILTRO2).</summary>
    <Fact>
    Public Sub Prefiltro_AgrupacionPorTipo_NoRepiteElFiltroDeTipos()
        Dim forma As New Global.REP_BRISAVAN.ZALBENO.REP_BRISAVAN.NR8Q0011
        Dim r As Resultado = Corre(forma,
            Sub()
                forma.Controls.Find("cmbAgrupacion", True).OfType(Of ComboBox)().First().SelectedItem = "Tipo Trabajador"
                Oprime(forma, "btnSeleccion2")
                Oprime(forma, "btnAceptar")
            End Sub)
        Assert.Contains("@CampoAgrupacion=Tipo Trabajador", r.Reporte)
        Dim formula As String = r.Reporte.Split({vbLf}, StringSplitOptions.None).First(Function(l) l.StartsWith("Fórmula"))
        Assert.Equal(1, formula.Split({"{dbENC77.cve329}"}, StringSplitOptions.None).Length - 1)
    End Sub

    ' ---------------------------------------------------------------------------------------------------------
    ' Procedimientos en que se apoyan los reportes de nómina
    ' ---------------------------------------------------------------------------------------------------------

    ''' <summary>Los recibos (P0/P1) de un periodo cerrado salen de la historia y los del abierto de la nómina actual.</summary>
    <Fact>
    Public Sub Recibos_PeriodoCerrado_LeeLaHistoria()
        Using cn As New SqlConnection(Conexion), cmd As New SqlCommand("sp_rpt_ReciboCreaDatosGeneralesP0_", cn)
            cmd.CommandType = CommandType.StoredProcedure
            cn.Open()
            cmd.Parameters.AddWithValue("@operacion", "C")
            cmd.Parameters.AddWithValue("@clave_trabajador", "")
            cmd.ExecuteNonQuery()
            cmd.Parameters("@operacion").Value = "I"
            cmd.Parameters("@clave_trabajador").Value = "0002"
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            cmd.CommandText = "sp_rpt_ReciboCreaDatosGeneralesP1_"
            cmd.Parameters.AddWithValue("@periodo", "202622")
            cmd.Parameters.AddWithValue("@TIPREPORTE", "NOMINA")
            cmd.ExecuteNonQuery()
        End Using
        Dim datos As DataTable = Tabla("SELECT CLAVE_CONCEPTO, IMPORTE FROM dbRPT_RECIBO_DATOS WHERE CLAVE_TRABAJADOR = '0002' ORDER BY 1")
        Assert.Equal({"001", "501", "502"}, datos.AsEnumerable().Select(Function(f) CStr(f(0))).ToArray())
        Assert.Equal(12757.5, CDbl(datos.Rows(0)(1)), 2)
    End Sub

    ''' <summary>La carátula deja fuera el recibo cancelado (4003 en 202646) y su resumen suma los de los demás.</summary>
    <Fact>
    Public Sub Caratula_SinRecibosCancelados()
        Dim detalle As DataTable = Global.LORVAVEX.ESPIRIT.REPNOM.CLS_PERIODO.GetCaratulaNominaDetalle("001", "004", "4", "202646", "D")
        Dim resumen As DataTable = Global.LORVAVEX.ESPIRIT.REPNOM.CLS_PERIODO.GetCaratulaNominaDetalle("001", "004", "4", "202646", "R")
        Assert.Equal({"4001", "4002"}, detalle.AsEnumerable().Select(Function(f) CStr(f("CLAVE_TRABAJADOR"))).ToArray())
        Assert.Equal(5328.54, CDbl(detalle.Rows(0)("TOTAL_PAGAR")), 2)
        Assert.Equal(15750.0, CDbl(resumen.Select("DESCRIPCION = '001 SUELDO'")(0)("IMPORTE")), 2)
    End Sub

    ''' <summary>Recibos por periodo: filtro de cancelados (SI/NO) sobre la historia y validación de cálculo pendiente.</summary>
    <Fact>
    Public Sub TrabajadoresDelPeriodo_CanceladosYCalculoPendiente()
        Dim cancelados As DataTable = Global.LORVAVEX.ESPIRIT.REPNOM.CLS_CATALOGOS.GetTrabajadoresByPeriodo("202646", "(T.cve343 <> '')", " (cancelada = 'SI') ", "N", 0, Now, Now, "004", "4", "N")
        Dim vigentes As DataTable = Global.LORVAVEX.ESPIRIT.REPNOM.CLS_CATALOGOS.GetTrabajadoresByPeriodo("202646", "(T.cve343 <> '')", " (cancelada = 'NO') ", "N", 0, Now, Now, "004", "4", "N")
        Assert.Equal({"4003"}, cancelados.AsEnumerable().Select(Function(f) CStr(f("CLAVE_TRABAJADOR"))).ToArray())
        Assert.Equal({"4001", "4002"}, vigentes.AsEnumerable().Select(Function(f) CStr(f("CLAVE_TRABAJADOR"))).ToArray())
        ' La pantalla de recibos (NR850016) con "Todos" los importes, cancelados "No" y personal activo e inactivo, lista lo mismo.
        Dim forma As New Global.LORVAVEX.ESPIRIT.REPNOM.NR850016 With {.Operacion_Origen = "N"}
        Dim lista As DataTable = Nothing
        Corre(forma, Sub()
                         Control(Of ComboBox)(forma, "cmbEmpresa").SelectedValue = "004"
                         Control(Of ComboBox)(forma, "cmbNomina").SelectedValue = "4"
                         Dim periodos As ComboBox = Control(Of ComboBox)(forma, "cmbPeriodos")
                         periodos.SelectedIndex = periodos.FindStringExact("202646")
                         Control(Of ComboBox)(forma, "cmbPersonal").SelectedIndex = 2
                         lista = CType(Control(Of DataGrid)(forma, "dtgTrab2").DataSource, DataTable)
                     End Sub)
        Assert.Equal({"4001", "4002"}, lista.AsEnumerable().Select(Function(f) CStr(f("CLAVE_TRABAJADOR"))).OrderBy(Function(c) c).ToArray())
        ' 202647 de la nómina 4 está calculada; una captura sin calcular lo detiene.
        Assert.True(Global.LORVAVEX.ESPIRIT.REPNOM.CLS_CATALOGOS.GetCalculoPendienteByPeriodo("4", "202647", "004"))
        Try
            Tabla("INSERT INTO dbTRABNOMI_ACT (CLAVE_TRABAJADOR, clave_empresa, CLAVE_NOMINA, CLAVE_PERIODO, CLAVE_CONCEPTO, CAP1, TOTAL) " &
                  "VALUES ('4001', '004', '4', '202647', '520', @P0, 0)", 100.0)
            Assert.False(Global.LORVAVEX.ESPIRIT.REPNOM.CLS_CATALOGOS.GetCalculoPendienteByPeriodo("4", "202647", "004"))
        Finally
            Tabla("DELETE FROM dbTRABNOMI_ACT WHERE CLAVE_PERIODO = '202647' AND CLAVE_CONCEPTO = '520'")
        End Try
    End Sub

    ''' <summary>Flujos del fideicomiso (REPNOM 993): lo fondeado por nómina (percepciones más 2.5 % de comisión e IVA sobre ella) y
    ''' por relativos (cuota obrera y provisiones patronales), sin el recibo cancelado del 202646.</summary>
    <Fact>
    Public Sub Fideicomiso_FlujosDelPeriodo()
        Dim nomina As DataTable = Global.LORVAVEX.ESPIRIT.REPNOM.CLS_CATALOGOS.GetCalculoFideicomisoFlujoNomina("004", "('TRC')", "('F01')", "('CC40')", "4", "202646", 0, Now, Now)
        Dim relativos As DataTable = Global.LORVAVEX.ESPIRIT.REPNOM.CLS_CATALOGOS.GetCalculoFideicomisoFlujoRelativos("004", "('TRC')", "('F01')", "('CC40')", "4", "202646", 0, Now, Now)
        Assert.Equal(1, nomina.Rows.Count)
        Assert.Equal(2, CInt(nomina.Rows(0)("TOT_EMPLEADOS")))
        Assert.Equal(15750.0, CDbl(nomina.Rows(0)("TOT_PERCEPCIONES")), 2)
        Assert.Equal(393.75, CDbl(nomina.Rows(0)("TOT_COMISION")), 2)
        Assert.Equal(16206.75, CDbl(nomina.Rows(0)("TOT_GENERAL")), 2)
        Assert.Equal(4081.0, CDbl(relativos.Rows(0)("TOTAL")), 2)
        ' Sin fideicomisos marcados no hay flujo.
        Assert.Equal(0, Global.LORVAVEX.ESPIRIT.REPNOM.CLS_CATALOGOS.GetCalculoFideicomisoFlujoNomina("004", "('TRC')", "('')", "('CC40')", "4", "202646", 0, Now, Now).Rows.Count)
    End Sub

End Class
