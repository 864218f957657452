Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

' Lo que el timbrado de ReciboNET (TimbreNominaBAL) pide a Facturak: configuración de facturación, series y folios,
' sucursales, control de folios comprados, cuentas de los PAC y el libro de comprobantes.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer

    ''' <summary>La configuración de facturación (libro eFact_GeneralConfig, un renglón).</summary>
    Public Class CLS_GeneralConfigBAL
        Public Const BookName As String = "eFact_GeneralConfig"
        Public Property ConnectionString As String = ""

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.1", New String(,) {
                {"CFDVersion", "NUMERO", "E"}, {"PSECFDI", "NUMERO", "E"}, {"CFDIEnProduccion", "SINO", "E"}, {"NoDecimalesCFD", "NUMERO", "E"},
                {"HideExchangeRateXML", "SINO", "E"}, {"RegimenFiscal", "TEXTO", "E"}, {"IdIntegrador", "TEXTO", "E"}, {"Konesh_token", "TEXTO", "E"},
                {"Konesh_cuenta", "TEXTO", "E"}, {"Konesh_usuario", "TEXTO", "E"}, {"Konesh_password", "TEXTO", "E"}})
        End Function

        ''' <summary>La configuración guardada; sin renglón, la de omisión (CFDI 4.0, pruebas, 2 decimales).</summary>
        Public Function LoadGeneralConfiguracion() As CLS_GeneralConfigInfo
            Dim Filas As DataTable = New CLS_LibroFacturak(BookName, ConnectionString).Filas("")
            If Filas.Rows.Count = 0 Then Return New CLS_GeneralConfigInfo
            Dim F As DataRow = Filas.Rows(0)
            Return New CLS_GeneralConfigInfo With {.Id = CInt(F("NUM_DOC")), .CFDVersion = CType(CInt(CLS_LibroFacturak.Numero(F, "CFDVersion")), CLS_GeneralConfigInfo.eCFDVersion),
                .PSECFDI = CType(CInt(CLS_LibroFacturak.Numero(F, "PSECFDI")), CLS_GeneralConfigInfo.ePSECFDI), .CFDIEnProduccion = CLS_LibroFacturak.SiNo(F, "CFDIEnProduccion"),
                .NoDecimalesCFD = Math.Max(2, CInt(CLS_LibroFacturak.Numero(F, "NoDecimalesCFD"))), .HideExchangeRateXML = CLS_LibroFacturak.SiNo(F, "HideExchangeRateXML"),
                .RegimenFiscal = CLS_LibroFacturak.Texto(F, "RegimenFiscal"), .IdIntegrador = CLS_LibroFacturak.Texto(F, "IdIntegrador"),
                .Konesh_token = CLS_LibroFacturak.Texto(F, "Konesh_token"), .Konesh_cuenta = CLS_LibroFacturak.Texto(F, "Konesh_cuenta"),
                .Konesh_usuario = CLS_LibroFacturak.Texto(F, "Konesh_usuario"), .Konesh_password = CLS_LibroFacturak.Texto(F, "Konesh_password")}
        End Function
    End Class

    ''' <summary>
    ''' Series de folios (libro eFact_Series): cada una con su tipo de comprobante y su siguiente folio. GetSerieFolio
    ''' aparta el folio dentro de la transacción del timbrado, así que si el timbrado falla el folio no se pierde.
    ''' </summary>
    Public Class CLS_SerieBAL
        Public Const BookName As String = "eFact_Series"
        Public Property ConnectionString As String = ""

        Public Function GetSeriesBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.1", New String(,) {
                {"Serie", "TEXTO", "E"}, {"Rfc", "TEXTO", "E"}, {"OperationType", "NUMERO", "E"}, {"FirstFolio", "NUMERO", "E"}, {"LastFolio", "NUMERO", "E"},
                {"NextFolio", "NUMERO", "E"}, {"ApprovalNumber", "NUMERO", "E"}, {"ApprovalYear", "NUMERO", "E"}, {"SerialKey", "TEXTO", "E"}, {"Sucursal", "NUMERO", "E"}})
        End Function

        Public Function GetSeriesBySerie(ByVal Serie As String) As CLS_SerieInfo
            Return Lee(New CLS_LibroFacturak(BookName, ConnectionString).Filas("Serie = @SERIE", "@SERIE", Serie)).FirstOrDefault()
        End Function

        ''' <summary>Las series de recibos de nómina (tipo de comprobante RECIBOS DE NOMINA).</summary>
        Public Function GetSeriesReciboNET() As List(Of CLS_SerieInfo)
            Dim Tipo As CLS_TipoComprobanteInfo = New CLS_TipoComprobanteBAL With {.ConnectionString = ConnectionString}.GetTipoComprobanteByClave("R")
            If Tipo Is Nothing Then Return New List(Of CLS_SerieInfo)
            Return Lee(New CLS_LibroFacturak(BookName, ConnectionString).Filas("OperationType = @TIPO", "@TIPO", Tipo.Id))
        End Function

        ''' <summary>
        ''' La serie con el folio que toca: Folio &gt; 0 lo pide tal cual; 0 toma el siguiente de la serie y lo avanza (en la
        ''' transacción). Nothing si la serie no existe.
        ''' </summary>
        Public Function GetSerieFolio(ByVal Serie As String, ByVal Folio As Integer, ByVal Transaccion As CLS_SqlCommandWithTransaction, ByVal SoloConsulta As Boolean) As CLS_SerieInfo
            Dim Libro As New CLS_LibroFacturak(BookName, ConnectionString)
            Dim Info As CLS_SerieInfo = Lee(Libro.Consulta(String.Format("SELECT * FROM {0} WHERE NUM_DOC > 0 AND Serie = @SERIE", Libro.Tabla()), Transaccion, "@SERIE", Serie)).FirstOrDefault()
            If Info Is Nothing OrElse SoloConsulta OrElse Folio > 0 Then Return Info
            Libro.Ejecuta(String.Format("UPDATE {0} SET NextFolio = @SIGUIENTE WHERE NUM_DOC = @ID", Libro.Tabla()), Transaccion, "@SIGUIENTE", Info.NextFolio + 1, "@ID", Info.Id)
            Return Info
        End Function

        ''' <summary>Avisa en la bitácora cuando a la serie le quedan menos de 10 folios; True si avisó.</summary>
        Public Function NotifyCantidadFolios(ByVal Folio As Integer, ByVal Serie As CLS_SerieInfo, ByVal Configuracion As CoreFoundation.Estuder.EntityObjects.CLS_ClientConfigurationInfo) As Boolean
            If Serie.LastFolio <= 0 OrElse Serie.LastFolio - Folio >= 10 Then Return False
            Call New CoreFoundation.Estuder.BusinessLayer.CLS_Bitacora().PushBitacora(1, CoreFoundation.Estuder.EntityObjects.CLS_BitacoraInfo.eType.BIT_WARNING,
                String.Format("A la serie {0} le quedan {1} folios.", Serie.Serie, Serie.LastFolio - Folio))
            Return True
        End Function

        Private Function Lee(ByVal Filas As DataTable) As List(Of CLS_SerieInfo)
            Dim Lista As New List(Of CLS_SerieInfo)
            For Each F As DataRow In Filas.Rows
                Dim Tipo As CLS_TipoComprobanteInfo = New CLS_TipoComprobanteBAL With {.ConnectionString = ConnectionString}.GetTipoComprobante(CInt(CLS_LibroFacturak.Numero(F, "OperationType")))
                Lista.Add(New CLS_SerieInfo With {.Id = CInt(F("NUM_DOC")), .Serie = CLS_LibroFacturak.Texto(F, "Serie"), .Rfc = CLS_LibroFacturak.Texto(F, "Rfc"),
                    .OperationType = CInt(CLS_LibroFacturak.Numero(F, "OperationType")), .FirstFolio = CInt(CLS_LibroFacturak.Numero(F, "FirstFolio")),
                    .LastFolio = CInt(CLS_LibroFacturak.Numero(F, "LastFolio")), .NextFolio = CInt(CLS_LibroFacturak.Numero(F, "NextFolio")),
                    .ApprovalNumber = CInt(CLS_LibroFacturak.Numero(F, "ApprovalNumber")), .ApprovalYear = CInt(CLS_LibroFacturak.Numero(F, "ApprovalYear")),
                    .SerialKey = CLS_LibroFacturak.Texto(F, "SerialKey"), .BookId = If(Tipo Is Nothing, 0, Tipo.BookId)})
            Next
            Return Lista
        End Function
    End Class

    ''' <summary>Sucursales (lugares de expedición) del emisor, libro eFact_Sucursales.</summary>
    Public Class CLS_SucursalBAL
        Public Const BookName As String = "eFact_Sucursales"
        Public Property ConnectionString As String = ""

        Public Function GetSucursalesBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {
                {"Nombre", "TEXTO", "E"}, {"Serie", "TEXTO", "E"}, {"Calle", "TEXTO", "E"}, {"NoExterior", "TEXTO", "E"}, {"Colonia", "TEXTO", "E"},
                {"Municipio", "TEXTO", "E"}, {"Estado", "TEXTO", "E"}, {"Pais", "TEXTO", "E"}, {"CodigoPostal", "TEXTO", "E"}})
        End Function

        ''' <summary>La sucursal Id; Nothing si no existe.</summary>
        Public Function GetSucursal(ByVal Id As Integer) As CLS_SurcursalInfo
            Dim Filas As DataTable = New CLS_LibroFacturak(BookName, ConnectionString).Filas("NUM_DOC = @ID", "@ID", Id)
            If Filas.Rows.Count = 0 Then Return Nothing
            Dim F As DataRow = Filas.Rows(0)
            Return New CLS_SurcursalInfo With {.Id = Id, .Nombre = CLS_LibroFacturak.Texto(F, "Nombre"), .Serie = CLS_LibroFacturak.Texto(F, "Serie"),
                .Domicilio = New CLS_DomicilioInfo With {.Calle = CLS_LibroFacturak.Texto(F, "Calle"), .noExterior = CLS_LibroFacturak.Texto(F, "NoExterior"),
                    .Colonia = CLS_LibroFacturak.Texto(F, "Colonia"), .Municipio = CLS_LibroFacturak.Texto(F, "Municipio"), .Estado = CLS_LibroFacturak.Texto(F, "Estado"),
                    .Pais = CLS_LibroFacturak.Texto(F, "Pais"), .CodigoPostal = CLS_LibroFacturak.Texto(F, "CodigoPostal")}}
        End Function
    End Class

    ''' <summary>
    ''' Folios comprados al PAC y consumidos (libro eFact_FoliosControl, un renglón): cada timbrado de CFDI 3.3/4.0 consume
    ''' uno dentro de su transacción.
    ''' </summary>
    Public Class CLS_FoliosControlBAL
        Public Const BookName As String = "eFact_FoliosControl"
        Public Property ConnectionString As String = ""

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {{"FoliosComprados", "NUMERO", "E"}, {"FolioConsumidos", "NUMERO", "E"}})
        End Function

        ''' <summary>Consume un folio y regresa el control ya con él; Nothing si no hay renglón de control.</summary>
        Public Function GetFoliosControl(ByVal Transaccion As CLS_SqlCommandWithTransaction) As CLS_FoliosControlInfo
            Dim Libro As New CLS_LibroFacturak(BookName, ConnectionString)
            Dim Filas As DataTable = Libro.Consulta(String.Format("SELECT * FROM {0} WHERE NUM_DOC > 0 ORDER BY NUM_DOC", Libro.Tabla()), Transaccion)
            If Filas.Rows.Count = 0 Then Return Nothing
            Dim F As DataRow = Filas.Rows(0)
            Dim Info As New CLS_FoliosControlInfo With {.Id = CInt(F("NUM_DOC")), .FoliosComprados = CInt(CLS_LibroFacturak.Numero(F, "FoliosComprados")),
                                                        .FolioConsumidos = CInt(CLS_LibroFacturak.Numero(F, "FolioConsumidos")) + 1}
            Libro.Ejecuta(String.Format("UPDATE {0} SET FolioConsumidos = @CONSUMIDOS WHERE NUM_DOC = @ID", Libro.Tabla()), Transaccion, "@CONSUMIDOS", Info.FolioConsumidos, "@ID", Info.Id)
            Return Info
        End Function

        ''' <summary>Avisa en la bitácora cuando quedan menos de 10 folios comprados; True si avisó.</summary>
        Public Function NotifyCantidadFolios(ByVal Info As CLS_FoliosControlInfo, ByVal Configuracion As CoreFoundation.Estuder.EntityObjects.CLS_ClientConfigurationInfo) As Boolean
            If Info Is Nothing OrElse Info.FoliosComprados - Info.FolioConsumidos >= 10 Then Return False
            Call New CoreFoundation.Estuder.BusinessLayer.CLS_Bitacora().PushBitacora(1, CoreFoundation.Estuder.EntityObjects.CLS_BitacoraInfo.eType.BIT_WARNING,
                String.Format("Quedan {0} folios de timbrado.", Info.FoliosComprados - Info.FolioConsumidos))
            Return True
        End Function
    End Class

    ''' <summary>Las cuentas de los PAC (libro eFact_ConfiguracionPac: un renglón por PAC).</summary>
    Public Class CLS_ConfiguracionPacBAL
        Public Const BookName As String = "eFact_ConfiguracionPac"

        Public Shared Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {{"PSECFDI", "NUMERO", "E"}, {"Nombre", "TEXTO", "E"}, {"Cuenta", "TEXTO", "E"}, {"Password", "TEXTO", "E"}})
        End Function

        ''' <summary>Un renglón (sin cuenta) por cada PAC que no lo tenga.</summary>
        Public Shared Sub DefaultValue()
            Dim Libro As New CLS_LibroFacturak(BookName, "")
            For Each Pac As CLS_GeneralConfigInfo.ePSECFDI In [Enum].GetValues(GetType(CLS_GeneralConfigInfo.ePSECFDI))
                If Libro.Filas("PSECFDI = @PAC", "@PAC", CInt(Pac)).Rows.Count = 0 Then
                    Libro.Inserta(New Dictionary(Of String, Object) From {{"PSECFDI", CInt(Pac)}, {"Nombre", Pac.ToString()}, {"Cuenta", ""}, {"Password", ""}})
                End If
            Next
        End Sub
    End Class

    ''' <summary>La cuenta con que se timbra con un PAC.</summary>
    Public Class CLS_PAC_BAL
        ''' <summary>Usuario y contraseña del PAC (la contraseña se guarda codificada, Funciones.Codifica_); Nothing si no hay renglón.</summary>
        Public Shared Function GetPacCredentials(ByVal Pac As CLS_GeneralConfigInfo.ePSECFDI) As CFDLib.PacService.CLS_Credentials_Info
            Dim Filas As DataTable = New CLS_LibroFacturak(CLS_ConfiguracionPacBAL.BookName, "").Filas("PSECFDI = @PAC", "@PAC", CInt(Pac))
            If Filas.Rows.Count = 0 Then Return Nothing
            Return New CFDLib.PacService.CLS_Credentials_Info With {.Username = CLS_LibroFacturak.Texto(Filas.Rows(0), "Cuenta"),
                                                                    .Password = LORVAVEX.PROCNASA.Funciones.Decodifica_(CLS_LibroFacturak.Texto(Filas.Rows(0), "Password"))}
        End Function
    End Class

    ''' <summary>
    ''' Conversión de una operación al modelo del CFDI de la versión configurada. La de CFDI 4.0 la hace el timbrado de
    ''' nómina (TimbreNominaBAL.Convert2ComprobanteNomina12V40); 3.2 y 3.3 ya no se emiten.
    ''' </summary>
    Public Class CLS_OperacionBAL
        Public Function Convert2ComprobanteNomina12V33(ByVal Operacion As CLS_OperacionInfo, ByVal Emisor As CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo, ByVal Nominas As List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity)) As Object
            Throw New NotSupportedException("CFDI 3.3: el SAT sólo recibe CFDI 4.0; configure la versión CFD40.")
        End Function

        Public Function Convert2ComprobanteNomina12(ByVal Operacion As CLS_OperacionInfo, ByVal Emisor As CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo, ByVal Nominas As List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity)) As Object
            Throw New NotSupportedException("CFDI 3.2: el SAT sólo recibe CFDI 4.0; configure la versión CFD40.")
        End Function

        Public Sub ReplaceValuesTest(ByVal Comprobante As Object)
            Throw New NotSupportedException("CFDI 3.2: el SAT sólo recibe CFDI 4.0; configure la versión CFD40.")
        End Sub
    End Class

End Namespace

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.Interfaces

    ''' <summary>
    ''' Control de facturas (tabla eFact_InvoiceControl): cada folio que se empieza a timbrar queda pre-generado
    ''' (Status 0) dentro de la transacción del timbrado y pasa a procesado (1) al guardarse el comprobante.
    ''' </summary>
    Public Class CLS_InvoiceControlBAL
        Public Property ConnectionString As String = ""

        Public Shared Sub CreateInvoiceControlTable()
            SqlHelper.ExecuteNonQuery("IF OBJECT_ID('eFact_InvoiceControl') IS NULL CREATE TABLE eFact_InvoiceControl (Id int IDENTITY(1,1) PRIMARY KEY, Serie nvarchar(25) NOT NULL, " &
                                      "Folio int NOT NULL, Rfc nvarchar(13) NOT NULL, Status int NOT NULL DEFAULT 0, Fecha datetime NOT NULL DEFAULT GETDATE())")
        End Sub

        Public Sub Insert(ByVal Serie As String, ByVal Folio As Integer, ByVal Rfc As String, ByVal Transaccion As CLS_SqlCommandWithTransaction)
            Call New CLS_LibroFacturak("", ConnectionString).Ejecuta("INSERT INTO eFact_InvoiceControl (Serie, Folio, Rfc, Status, Fecha) VALUES (@SERIE, @FOLIO, @RFC, 0, GETDATE())",
                                                                     Transaccion, "@SERIE", Serie, "@FOLIO", Folio, "@RFC", If(Rfc, ""))
        End Sub

        Public Sub SetAsProcessed(ByVal Serie As String, ByVal Folio As Integer, ByVal Rfc As String, ByVal Transaccion As CLS_SqlCommandWithTransaction)
            Call New CLS_LibroFacturak("", ConnectionString).Ejecuta("UPDATE eFact_InvoiceControl SET Status = 1 WHERE Serie = @SERIE AND Folio = @FOLIO AND Rfc = @RFC",
                                                                     Transaccion, "@SERIE", Serie, "@FOLIO", Folio, "@RFC", If(Rfc, ""))
        End Sub
    End Class

End Namespace
