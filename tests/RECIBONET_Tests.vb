Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports System.Xml
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports Ejemplo = ReciboNETEjemplo.SUB_MAIN

''' <summary>
''' ReciboNET instalado (RECIBONET_CHK: CLS_ReciboNet) y configurado como lo dejan sus pantallas de configuración, que
''' no están: la empresa EPR010101AB1, su sucursal 1 (CP 64000), su certificado de sello de prueba
''' (tests/data/recibonet, autofirmado), la serie R de recibos, CFDI 4.0 con el PAC Solución Factible en pruebas y 100
''' folios; y el stand-in del PAC (stubs/PAC) escuchando en un puerto libre (LORVAVEX_PAC).
''' </summary>
Public Class ReciboNetInstalado
    Implements IDisposable

    Public ReadOnly Avisados As List(Of String)
    Private ReadOnly Pac As Process

    ''' <summary>Los pasos del ejemplo ReciboNETEjemplo.exe (073): instalación y configuración, y el PAC.</summary>
    Public Sub New()
        ConectaSistema()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
        LORVAVEX.PROCNASA.GLOBAL.gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_("ADMIN")
        Avisados = Avisos(Sub() Ejemplo.Instala(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "data", "recibonet")))
        Pac = Ejemplo.IniciaPac()
    End Sub

    Public Shared Function TablaDe(ByVal Libro As String) As String
        Return Ejemplo.TablaDe(Libro)
    End Function

    Public Shared Function Valor(ByVal Sql As String, ByVal ParamArray Valores() As Object) As Object
        Return Ejemplo.Valor(Sql, Valores)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Pac.HasExited Then Pac.Kill()
    End Sub
End Class

''' <summary>
''' ReciboNETCore (016/018/059) con Facturak (072), CFDLib (stubs) y el PAC de stubs/PAC: la verificación de tablas,
''' la importación del layout de texto 1.2 de un periodo de nómina (tests/data/recibonet, dos trabajadores pagados el
''' 15/12/2026) y la generación de sus recibos CFDI 4.0 con nómina 1.2, sellados y timbrados.
''' </summary>
Public Class RECIBONET_Tests
    Implements IClassFixture(Of ReciboNetInstalado)

    Private Shared ReadOnly Datos As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "tests", "data", "recibonet")

    Public Sub New(ByVal instalado As ReciboNetInstalado)
        ConectaSistema()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
    End Sub

    Private Shared Function Consulta(ByVal sql As String, ByVal ParamArray valores() As Object) As DataTable
        Return Ejemplo.Consulta(sql, valores)
    End Function

    ''' <summary>Los libros de ReciboNET y de Facturak, los catálogos del SAT, el tipo de comprobante R y los procedimientos de sus reportes.</summary>
    <Fact>
    Public Sub VerificarTablas_InstalaLibrosCatalogosYReportes()
        For Each Libro As String In {"eRecibos", "Bitacora", "GeneralConfig", "eFact_Series", "eFact_Certificados", "eFact_Cfds_R", "SATTipoPercepcion", "MotivoCancelacion"}
            Assert.False(String.IsNullOrEmpty(ReciboNetInstalado.TablaDe(Libro)), Libro)
        Next
        Assert.Equal("Sueldos, Salarios Rayas y Jornales", CStr(ReciboNetInstalado.Valor("SELECT Descripcion FROM SATTipoPercepcion WHERE Clave = '001' AND NUM_DOC > 0")))
        Assert.Equal(4, CInt(ReciboNetInstalado.Valor("SELECT COUNT(*) FROM MotivoCancelacion WHERE NUM_DOC > 0")))
        Assert.Equal("RECIBOS DE NOMINA", CStr(ReciboNetInstalado.Valor(String.Format("SELECT TypeDescription FROM {0} WHERE TypeKey = 'R'", ReciboNetInstalado.TablaDe("eFact_OperType")))))
        Assert.Equal(3, Consulta("SELECT name FROM sys.procedures WHERE name IN ('USP_RPT_GetDeducciones', 'RPT_USP_GetPercepciones', 'usp_RPT_GetRecibosTimbrados')").Rows.Count)
    End Sub

    ''' <summary>Importa el layout del periodo (otro archivo si se da) y genera y timbra sus recibos (lo timbrado antes para
    ''' esos trabajadores se cancela, como en Recibos Cancelados); regresa los renglones de eRecibos de la importación.</summary>
    Private Shared Function Timbra(Optional ByVal Archivo As String = Nothing) As DataTable
        Dim Recibos As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset = Nothing
        Dim Errores As String = Ejemplo.Importa(If(Archivo, Path.Combine(Datos, "nomina_2026_12_15.txt")), Recibos)
        Assert.True(String.IsNullOrEmpty(Errores), Errores)
        Ejemplo.Cancela(Recibos)
        Assert.Equal(6, Recibos.HeaderTable.Rows.Count)
        Assert.Equal(1, New Nomina.NominaBLL().GenerarReciboNomina12(Nothing, Recibos, False))
        Return Ejemplo.Timbrados(Recibos)
    End Function

    ''' <summary>
    ''' El periodo del 1 al 15 de diciembre de 2026: el layout se importa a eRecibos, NominaBLL genera un CFDI por
    ''' trabajador, CFDLib lo sella con el certificado de la empresa, el PAC stand-in lo timbra y Facturak lo guarda en
    ''' su libro de comprobantes: folios R1 y R2, UUID del PAC, XML con el complemento de nómina y el sello verificable.
    ''' </summary>
    <Fact>
    Public Sub GeneraRecibos_SellaTimbraYGuardaElXmlDeCadaTrabajador()
        Dim Filas As DataTable = Timbra()
        For Each Fila As DataRow In Filas.Rows
            Assert.Equal("OK", CStr(Fila("ErrorMessage")))
        Next
        Dim Folios = Filas.Rows.Cast(Of DataRow).Select(Function(f) CStr(f("Series_Folios"))).Distinct().ToList()
        Assert.Equal(2, Folios.Count)
        Dim Comprobante As DataRow = Consulta(String.Format("SELECT UUID, CFDXML, Total, ReceptorRfc FROM {0} WHERE NUM_DOC = @P0", ReciboNetInstalado.TablaDe("eFact_Cfds_R")), Filas.Rows(0)("ComprobanteId")).Rows(0)
        Assert.Equal(36, CStr(Comprobante("UUID")).Length)
        Assert.Equal(6595.47, CDbl(Comprobante("Total")), 2)
        Dim Xml As New XmlDocument
        Xml.LoadXml(CStr(Comprobante("CFDXML")))
        Dim Espacios As New XmlNamespaceManager(Xml.NameTable)
        Espacios.AddNamespace("cfdi", "http://www.sat.gob.mx/cfd/4")
        Espacios.AddNamespace("nomina12", "http://www.sat.gob.mx/nomina12")
        Espacios.AddNamespace("tfd", "http://www.sat.gob.mx/TimbreFiscalDigital")
        Assert.Equal(CStr(Comprobante("UUID")), Xml.SelectSingleNode("//tfd:TimbreFiscalDigital/@UUID", Espacios).Value)
        Assert.Equal("7500.00", Xml.SelectSingleNode("//nomina12:Nomina/@TotalPercepciones", Espacios).Value)
        Assert.Equal("904.53", Xml.SelectSingleNode("//nomina12:Nomina/@TotalDeducciones", Espacios).Value)
        Assert.Equal("PELJ800101AB1", Xml.SelectSingleNode("/cfdi:Comprobante/cfdi:Receptor/@Rfc", Espacios).Value)
        ' El sello es el de la cadena original del comprobante (sin el timbre) con la llave del certificado de la empresa.
        Dim Raiz As XmlElement = Xml.DocumentElement
        Dim Sello As Byte() = Convert.FromBase64String(Raiz.GetAttribute("Sello"))
        Raiz.SelectSingleNode("cfdi:Complemento", Espacios).RemoveChild(Xml.SelectSingleNode("//tfd:TimbreFiscalDigital", Espacios))
        Using Certificado As New X509Certificate2(Convert.FromBase64String(Raiz.GetAttribute("Certificado")))
            Assert.True(Certificado.GetRSAPublicKey().VerifyData(Text.Encoding.UTF8.GetBytes(CFDLib.CFD40.CadenaOriginal(Raiz)), Sello, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
        End Using
    End Sub

    ''' <summary>Un renglón de deducción (DD) con más campos que los cinco del formato corto, aquí uno vacío al final, se
    ''' importa y se timbra como los demás.</summary>
    <Fact>
    Public Sub GeneraRecibos_DeduccionConCamposDeMas()
        Dim Layout As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(Layout, File.ReadAllText(Path.Combine(Datos, "nomina_2026_12_15.txt")).Replace("ISR|724.03", "ISR|724.03|"))
        Try
            For Each Fila As DataRow In Timbra(Layout).Rows
                Assert.Equal("OK", CStr(Fila("ErrorMessage")))
            Next
        Finally
            File.Delete(Layout)
        End Try
    End Sub

    ''' <summary>
    ''' VeltaRix con origen RECIBONET y el proyecto 1 de Projects.xml (esta base), como lo carga xINC120010 (AAB): lee de
    ''' eRecibos y del libro de comprobantes los recibos timbrados del mes y los pasa a sus books de paso con su UUID.
    ''' </summary>
    <Fact>
    Public Sub VeltaRixOrigenRecibonet_CargaLosRecibosTimbradosDelMes()
        Dim Filas As DataTable = Timbra()
        Dim Timbrados As List(Of String) = Uuids(Filas)
        Assert.Equal(2, Timbrados.Count)
        Avisos(Sub() Call New GarreVel.BusinessLayer.CLS_CHKVeltaRixBAL().ExecuteAssemblyBookStructure())
        Dim ConfigBAL As New GarreVel.BusinessLayer.CLS_NorberiaConfig_BAL
        Dim Config As GarreVel.EntityObjects.CLS_NorberiaConfig_INFO = ConfigBAL.GetConfig
        Dim Origen As String = Config.Origin
        Dim Proyecto As Integer = Config.IdProject
        Config.Origin = "RECIBONET"
        Config.IdProject = 1
        Config.Id = ConfigBAL.Save(Config)
        Try
            Dim Pasos As New List(Of LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo)
            Dim CallBack As New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, Sub(s, e) Pasos.Add(e.Response)
            Call New GarreVel.BusinessLayer.CLS_gMaestra_BAL With {.CallBack = CallBack}.InitGetReceipt(2026, "12", "0", "Todos", 1500)
            Assert.DoesNotContain(Pasos, Function(p) p.StepCustom = "ERROR")
            Dim Cargados As DataTable = Consulta(String.Format("SELECT UUID, ReceptorRFC FROM {0} WHERE NUM_DOC > 0", ReciboNetInstalado.TablaDe("ReciboNomina")))
            For Each Uuid As String In Timbrados
                Assert.Single(Cargados.Select(String.Format("UUID = '{0}'", Uuid)))
            Next
        Finally
            Config.Origin = Origen
            Config.IdProject = Proyecto
            ConfigBAL.Save(Config)
        End Try
    End Sub

    ''' <summary>
    ''' REPNOM 995 (NR990015), Sincronizar y Sincronizar Cancelaciones: el periodo cerrado 202623 de la nómina 1 de la
    ''' empresa 001, sucursal MTY (proyecto 1 de Projects.xml), timbrado dos veces por ReciboNETCore (el layout con su
    ''' registro XX de Espirit); el segundo timbrado cancela el primero. NR990016 lista los UUID vivos y, entre los
    ''' cancelados (también los de corridas anteriores), los del primero.
    ''' </summary>
    <Fact>
    Public Sub RelacionUUID_SincronizaLosTimbradosYLosCancelados()
        Dim Layout As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(Layout, File.ReadAllText(Path.Combine(Datos, "nomina_2026_12_15.txt")) & "XX|001|MTY|202623|1" & vbLf)
        Try
            Dim Cancelados As List(Of String) = Uuids(Timbra(Layout))
            Dim Timbrados As List(Of String) = Uuids(Timbra(Layout))
            Assert.Equal(Timbrados, Sincroniza(0))
            Dim Lista As List(Of String) = Sincroniza(2)
            Assert.Subset(Lista.ToHashSet(), Cancelados.ToHashSet())
            Assert.Empty(Lista.Intersect(Timbrados))
        Finally
            File.Delete(Layout)
        End Try
    End Sub

    ''' <summary>
    ''' Afectar de NR990016: el periodo 202623 de la nómina 1 de la empresa 001 (MTY) timbrado por ReciboNETCore con el
    ''' neto de su nómina cerrada (0001: 6,154.92; 0002: 10,538.79). Sincronizar y Afectar dejan en dbRECIBOS_TIMBRADOS el
    ''' UUID de cada trabajador, que Consultar lista sin diferencia; timbrado otra vez, Sincronizar Cancelaciones y Afectar
    ''' quitan los UUID cancelados. Los timbres del periodo se reponen al final.
    ''' </summary>
    <Fact>
    Public Sub RelacionUUID_AfectarGuardaLosTimbradosYQuitaLosCancelados()
        Dim Previos As DataTable = Consulta("SELECT CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, CLAVE_TRABAJADOR, UUID, TOTAL, FECHA_TIMBRADO, ID_RECIBONET FROM dbRECIBOS_TIMBRADOS WHERE CLAVE_PERIODO = '202623'")
        Dim Layout As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(Layout, File.ReadAllText(Path.Combine(Datos, "nomina_2026_12_15.txt")).Replace("|6595.47", "|6154.92").Replace("ISR|724.03", "ISR|1164.58") _
                          .Replace("|10743.43", "|10538.79").Replace("ISR|1703.82", "ISR|1908.46") & "XX|001|MTY|202623|1" & vbLf)
        Try
            Dim Timbrados As List(Of String) = Uuids(Timbra(Layout))
            Opera(0, Afecta:=True)
            Dim Consultados As DataTable = Opera(1)
            Assert.Equal(Timbrados, Consultados.AsEnumerable().Select(Function(r) CStr(r("UUID"))).OrderBy(Function(u) u).ToList())
            Assert.All(Consultados.AsEnumerable(), Sub(r) Assert.Equal(0D, CDec(r("DIFERENCIA"))))
            Timbra(Layout)
            Opera(2, Afecta:=True)
            Assert.Equal(0, CInt(ReciboNetInstalado.Valor(String.Format("SELECT COUNT(*) FROM dbRECIBOS_TIMBRADOS WHERE UUID IN ('{0}')", String.Join("', '", Timbrados)))))
        Finally
            File.Delete(Layout)
            ReciboNetInstalado.Valor("DELETE FROM dbRECIBOS_TIMBRADOS WHERE CLAVE_PERIODO = '202623'")
            For Each Previo As DataRow In Previos.Rows
                ReciboNetInstalado.Valor("INSERT INTO dbRECIBOS_TIMBRADOS (CLAVE_EMPRESA, TIPO_NOMINA, CLAVE_PERIODO, CLAVE_TRABAJADOR, UUID, TOTAL, FECHA_TIMBRADO, ID_RECIBONET) " &
                                         "VALUES (@P0, @P1, @P2, @P3, @P4, @P5, @P6, @P7)", Previo.ItemArray)
            Next
        End Try
    End Sub

    ''' <summary>Los UUID de los comprobantes de los renglones de eRecibos (su columna UUID), en orden.</summary>
    Private Shared Function Uuids(ByVal Filas As DataTable) As List(Of String)
        Return Filas.Rows.Cast(Of DataRow).Select(Function(f) CStr(f("UUID"))).Distinct().OrderBy(Function(u) u).ToList()
    End Function

    ''' <summary>Abre la 995 con sus valores iniciales, corre la operación y regresa, en orden, los UUID que lista NR990016.</summary>
    Private Shared Function Sincroniza(ByVal Operacion As Integer) As List(Of String)
        Return Opera(Operacion).AsEnumerable().Select(Function(r) CStr(r("FOLIO_UUID"))).OrderBy(Function(u) u).ToList()
    End Function

    ''' <summary>Abre la 995 con sus valores iniciales, corre la operación (con Afecta, oprime después Afectar de NR990016,
    ''' cuyo único aviso debe ser el de terminado) y regresa lo que lista NR990016.</summary>
    Private Shared Function Opera(ByVal Operacion As Integer, Optional ByVal Afecta As Boolean = False) As DataTable
        Global.LORVAVEX.ZALBENO.MOD_GLOBAL.gUSUARIO = New Global.LORVAVEX.PROCNASA.Classes.CLS_USUARIO With {.Login = "ADMIN"}
        Dim Tabla As DataTable = Nothing
        Using Forma As New Global.LORVAVEX.ESPIRIT.REPNOM.NR990015
            Dim Mensajes As List(Of String) = Avisos(
                Sub()
                    Forma.Show()
                    Windows.Forms.Application.DoEvents()
                    CObj(Forma.Controls.Find("cmbOperacion", True)(0)).SelectedIndex = Operacion
                    CObj(Forma.Controls.Find("btnAceptar", True)(0)).PerformClick()
                End Sub,
                atiende:=Function(f)
                             Dim Relacion = TryCast(f, Global.LORVAVEX.ZALBENO.REPNOM.NR990016)
                             If Relacion Is Nothing Then Return False
                             If Relacion.Visible AndAlso Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Last() Is Relacion Then
                                 Dim Afectar As Windows.Forms.Button = CObj(Relacion.Controls.Find("btnAfectar", True)(0))
                                 If Afecta AndAlso Afectar.Enabled Then
                                     Relacion.BeginInvoke(Sub() Afectar.PerformClick())
                                 Else
                                     Tabla = CType(CObj(Relacion.Controls.Find("GridControl1", True)(0)).DataSource, DataTable)
                                     Relacion.Close()
                                 End If
                             End If
                             Return True
                         End Function)
            Assert.Equal(If(Afecta, {"Afectacion de UUID Terminada."}, New String() {}), Mensajes)
        End Using
        Return Tabla
    End Function

End Class
