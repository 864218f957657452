' Turns a payroll operation and its list of Nómina 1.2 complements into a signed, PAC-stamped CFD
' or CFDI, stores it as a comprobante and returns the stored record. The public method loads the
' global configuration, issuing company, active certificate, series and folio control, builds the
' comprobante for the configured CFD version, signs it with the matching library class and sends
' it to the configured PAC. A single SQL transaction covers the series lookup, the folio control
' check and the InvoiceControl entry, and it is committed only after the comprobante is saved. The
' private converter builds the CFDI 4.0 payroll comprobante that the public method uses when the
' version is 4.0.
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.Interfaces
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.Interfaces
Imports CFDLib
Imports CFDLib.PacService
Imports CFDLib.Entities
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.EVRERA

Namespace BusinessLayer.Nomina
''' <summary>
''' Builds, stamps and records payroll receipts; every collaborator it creates receives this
''' instance's ConnectionString, so that property must be set before calling.
''' </summary>
Friend Class TimbreNominaBAL

    ''' <summary>
    ''' Passed to every BAL and to the transaction object created in the method, so all reads and
    ''' writes use the same database.
    ''' </summary>
    Property ConnectionString As String

    ''' <summary>
    ''' Runs the whole issue flow and returns the saved comprobante, or throws an exception whose
    ''' message includes the original message and stack trace. ListaNomina is embedded as the
    ''' payroll complement, and OperacionInfo supplies the folio, dates, receiver and amounts.
    ''' </summary>
    Public Function CreateCfdWithLorvavexLibrary2(OperacionInfo As CLS_OperacionInfo, ListaNomina As List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity)) As CLS_ComprobanteInfo

        Dim Comprobante As CLS_ComprobanteInfo = Nothing
        ' Declared outside the Try blocks so the inner catch can roll it back and the Finally can
        ' dispose it whichever step fails.
        Dim transaction As CLS_SqlCommandWithTransaction = Nothing
        Dim xmlString As String = String.Empty

        ' Declared As Object because its type depends on the CFD version, so later accesses such
        ' as .Fecha, .Emisor.Nombre and .Receptor.RFC are late-bound and every converter result
        ' must expose those members.
        Dim ComprobanteComercial As Object
        Try

            Dim cbal As New CLS_ComprobanteBAL
            cbal.ConnectionString = ConnectionString

            Dim OriginalComprobante As CLS_ComprobanteInfo = Nothing

            ' The current working directory is used both as the certificate's TempPath and as the
            ' folder of the factura.xml working file passed to the library.
            Dim TmpPath As String = Environment.CurrentDirectory
            ' Both flags are set True here, so the InvoiceControl insert, the save, SetAsProcessed
            ' and the commit below always run.
            Dim TimbreTest As Boolean = True
            Dim SaveComprobante As Boolean = True
            Dim oBal As CLS_OperacionBAL = New CLS_OperacionBAL
            ' Copied before conversion because the 4.0 converter takes the date part of Fecha from
            ' InvoiceDate.
            OperacionInfo.InvoiceDate = OperacionInfo.FechaFactura
            Dim EstuderConfig = (New CLS_ClientConfiguration).GetConfig()

            ' The general configuration is a shared global that is loaded only the first time;
            ' later calls reuse the cached object, so configuration changes are seen only if
            ' something else resets it.
            If Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig Is Nothing Then
                Dim Gbal As New CLS_GeneralConfigBAL()
                Gbal.ConnectionString = Me.ConnectionString
                Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig = Gbal.LoadGeneralConfiguracion()
            End If

            ' Missing company data aborts before any certificate or transaction work is done.
            Dim EmisorInfo As CLS_CompaniaInfo = (New CLS_CompaniaBAL() With {.ConnectionString = Me.ConnectionString}).GetCompaniaInfo()

            If EmisorInfo Is Nothing Then
                Throw New Exception("No existen datos de la compañia. Favor de revisar su configuración.")
            End If

            Dim CertificadoBAL As New CLS_CertificadoBAL() With {.ConnectionString = Me.ConnectionString, .TempPath = TmpPath}

            'Obtengo un certificado disponible para poder firmar el archivo xml
            Dim CertificadoInfo As CLS_CertificadoInfo = CertificadoBAL.GetCertificadoActivo(OperacionInfo.FechaFactura)
            If CertificadoInfo Is Nothing Then
                Throw New Exception("No existen CERTIFICADOS disponibles para generar CFD. Favor de revisar sus certificados.")
            End If
            ' The key file is restored from the database to a file under TmpPath; its result is
            ' later passed to the library as CerKeyFile.
            CertificadoInfo.ResultKeyFile = CertificadoBAL.RestoreCertificadoFileFromDb(CertificadoInfo)

            CertificadoBAL.NotifyCertificateExpiration(CertificadoInfo, EstuderConfig)

            ' Opens the transaction shared by the series lookup, the folio control read, the
            ' InvoiceControl insert and SetAsProcessed, until the commit further down.
            transaction = New CLS_SqlCommandWithTransaction(ConnectionString)

            Dim SerieBAL As New CLS_SerieBAL
            SerieBAL.ConnectionString = ConnectionString

            Dim SerieInfo As CLS_SerieInfo = SerieBAL.GetSerieFolio(OperacionInfo.FolioSerie, OperacionInfo.FolioNumber, transaction, False)

            If SerieInfo Is Nothing Then
                Throw New Exception(String.Format("La serie especificada en Operacion.FolioSerie no se encontró {0}.", OperacionInfo.FolioSerie))
            End If

            Dim FoliosControlBAL As New CLS_FoliosControlBAL
            Dim FoliosControlInfo As New CLS_FoliosControlInfo

            ' For versions 3.3 and 4.0 the purchased-folio pool is the limit, rather than the
            ' series range checked further down. Equal counts pass: 100 consumed of 100 purchased
            ' is accepted, while 101 of 100 throws.
            If Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD33 OrElse Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD40 Then
                FoliosControlInfo = FoliosControlBAL.GetFoliosControl(transaction)
                If FoliosControlInfo Is Nothing OrElse FoliosControlInfo.FolioConsumidos > FoliosControlInfo.FoliosComprados Then
                    Throw New Exception(String.Format("No hay folios disponibles. Favor de verificar", OperacionInfo.FolioSerie))
                End If
            End If

            'Obtengo el siguiente folio de acuerdo a la serie de la sucursal del usuario
            'Elimino re-utilización de folios (30/04/2012)
            Dim NextFolio As Integer

            ' A positive folio on the operation is used as given; for example FolioNumber 0 falls
            ' back to the series' NextFolio. CDbl is used, so a non-numeric FolioNumber throws
            ' here.
            If CDbl(OperacionInfo.FolioNumber) > 0 Then
                NextFolio = OperacionInfo.FolioNumber
            Else
                NextFolio = SerieInfo.NextFolio
            End If

            Dim IvBal As New CLS_InvoiceControlBAL
            IvBal.ConnectionString = Me.ConnectionString

            ' The InvoiceControl row is written inside the transaction, so it is rolled back with
            ' everything else if signing, stamping or saving fails, and it is marked processed
            ' before the commit.
            If TimbreTest Then
                'Genero la entrada en la tabla de InvoiceControl con status de preGenerada 
                IvBal.Insert(SerieInfo.Serie, NextFolio, SerieInfo.Rfc, transaction)
            End If

            'Creo la información del comprobante con el que se generará el CFD
            Dim ConfigTest As New CFDLib.Entities.ConfiguracionEntity With
                {
                    .CantidadDecimalesEnCFD = gGeneralConfig.NoDecimalesCFD,
                    .HideExchangeRate = gGeneralConfig.HideExchangeRateXML,
                    .SellarComprobante = True,
                    .IdIntegrator = IIf(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.IdIntegrador),
                    Funciones.Decodifica_(gGeneralConfig.IdIntegrador)),
                    .Konesh_token = If(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.Konesh_token), LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("DQZFcED5pydUTGreuMZ3sw==")),
                    .Konesh_cuenta = If(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.Konesh_cuenta), LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("")),
                    .Konesh_usuario = If(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.Konesh_usuario), LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("")),
                    .Konesh_password = If(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.Konesh_password), LORVAVEX.PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("")),
                    .IsProxy = EstuderConfig.IsProxy,
                    .ProxyServer = EstuderConfig.ProxyServer,
                    .ProxyPort = EstuderConfig.ProxyPort,
                    .ProxyUser = EstuderConfig.ProxyLogin,
                    .ProxyPassword = EstuderConfig.ProxyPass
                }

            ' Only in production and only for this PAC choice are the username and password placed
            ' on the configuration, and missing credentials stop the process before anything is
            ' signed.
            If (gGeneralConfig.CFDIEnProduccion) Then
                If (Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.PSECFDI = CLS_GeneralConfigInfo.ePSECFDI.PSE_SOLUCION_FACTIBLE) Then
                    Dim _PacCredentials = CLS_PAC_BAL.GetPacCredentials(Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.PSECFDI)
                    If Not _PacCredentials Is Nothing Then
                        ConfigTest.UsuarioPAC = _PacCredentials.Username
                        ConfigTest.PasswordPAC = _PacCredentials.Password
                    Else
                        Throw (New Exception("No se han configurado credenciales de conexión [PAC]."))
                    End If
                End If
            End If

            'Proceso de certificación y sellado del documento (facturación electrónica)

            Dim CertTest As CFDLib.Entities.CertificadoEntity = New CFDLib.Entities.CertificadoEntity()

            CertTest.Active = CertificadoInfo.Active
            CertTest.Data = CertificadoInfo.Data
            CertTest.SerialNumber = CertificadoInfo.SerialNumber
            CertTest.ValidFrom = CertificadoInfo.ValidFrom
            CertTest.ValidTo = CertificadoInfo.ValidTo
            CertTest.PrivateKeyLength = CertificadoInfo.PrivateKeyLength

            Dim FolioTest As CFDLib.Entities.FoliosEntity = New CFDLib.Entities.FoliosEntity()

            With FolioTest

                .ApprovalNumber = SerieInfo.ApprovalNumber
                .ApprovalYear = SerieInfo.ApprovalYear
                .FirstFolio = SerieInfo.FirstFolio
                .LastFolio = SerieInfo.LastFolio
                .NextFolio = NextFolio
                .Rfc = SerieInfo.Rfc
                .SerialKey = SerieInfo.SerialKey
                .Serie = SerieInfo.Serie

                ' The series range limit is enforced only for versions other than 3.3 and 4.0; for
                ' example, with LastFolio 500 and NextFolio 501 under version 3.2 this throws.
                If .NextFolio > .LastFolio And gGeneralConfig.CFDVersion <> CLS_GeneralConfigInfo.eCFDVersion.CFD33 And gGeneralConfig.CFDVersion <> CLS_GeneralConfigInfo.eCFDVersion.CFD40 Then
                    Throw New Exception(String.Format("No hay folios disponibles para la serie [{0}]. Favor de verificar su serie.", SerieInfo.Serie))
                End If

            End With

            ' For these two license serials the folio sent to the library is replaced by the
            ' operation's NumeroOrden, while NextFolio itself, used for InvoiceControl and the
            ' messages, keeps the series value.
            If [GLOBAL].CONFIG.LicenseSerial.Trim = "XXXX-XXXX-XXXX-0001" Or [GLOBAL].CONFIG.LicenseSerial.Trim = "XXXX-XXXX-XXXX-0002" Then
                FolioTest.NextFolio = OperacionInfo.NumeroOrden
            End If

            ' Version 3.3 and the older versions use CLS_OperacionBAL converters, while 4.0 uses
            ' the private converter in this class; all receive the same operation, issuer and
            ' payroll list.
            If Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD33 Then
                ComprobanteComercial = oBal.Convert2ComprobanteNomina12V33(OperacionInfo, EmisorInfo, ListaNomina)
            ElseIf Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD40 Then
                ComprobanteComercial = Convert2ComprobanteNomina12V40(OperacionInfo, EmisorInfo, ListaNomina)
            Else
                ComprobanteComercial = oBal.Convert2ComprobanteNomina12(OperacionInfo, EmisorInfo, ListaNomina)
            End If

            ' Outside production, only versions 3.0 and 3.2 have their values replaced for testing
            ' before signing.
            If Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD3 OrElse Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD32 Then
                If Not gGeneralConfig.CFDIEnProduccion Then
                    oBal.ReplaceValuesTest(ComprobanteComercial)
                End If
            End If

            ' The inner Try exists so a failure after the transaction has done work is rolled back
            ' before the error reaches the outer handler.
            Try
                Dim CerKeyFile As String = CertificadoInfo.ResultKeyFile
                Dim TmpCfd As String = String.Format("{0}\factura.xml", TmpPath)
                ' Holds the signed result and is then replaced by the stamped result from the PAC
                ' call.
                Dim X As CFDLib.Entities.CfdEntity = Nothing

                'Realiza la certificación de un archivo xml en formato CFD 3.x o 2.z
                Select Case Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion
                    ' Each version has its own library class; the 3.3 and 4.0 classes also receive
                    ' the production flag, while the others take only the certificate, folio,
                    ' comprobante, key file, working file and configuration.
                    Case CLS_GeneralConfigInfo.eCFDVersion.CFD3, CLS_GeneralConfigInfo.eCFDVersion.CFD32
                        Dim Bal As New CFDLib.CFD3
                        X = Bal.GeneraFacturaEx(CertTest, FolioTest, ComprobanteComercial, CerKeyFile, TmpCfd, ConfigTest)
                    Case CLS_GeneralConfigInfo.eCFDVersion.CFD33
                        Dim CBal33 As New CFDLib.CFD33

                        X = CBal33.GeneraFacturaEx(CertTest, FolioTest, ComprobanteComercial, CerKeyFile, TmpCfd, ConfigTest, gGeneralConfig.CFDIEnProduccion)
                    Case CLS_GeneralConfigInfo.eCFDVersion.CFD40
                        Dim CBal40 As New CFDLib.CFD40

                        X = CBal40.GeneraFacturaEx(CertTest, FolioTest, ComprobanteComercial, CerKeyFile, TmpCfd, ConfigTest, gGeneralConfig.CFDIEnProduccion)
                    Case Else
                        Dim Bal As New CFDLib.CFD
                        X = Bal.GeneraFacturaEx(CertTest, FolioTest, ComprobanteComercial, CerKeyFile, TmpCfd, ConfigTest)
                End Select

                ' The result's date is taken from the comprobante that was built, so the record
                ' below and the XML share one date source.
                X.Fecha = ComprobanteComercial.Fecha

                ' PAC stamping is done only for the 3.x and 4.0 versions; any other version keeps
                ' the locally signed result.
                If Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD3 Or Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD32 Or Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD33 Or Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD40 Then

                    ' Late-bound like ComprobanteComercial; versions 3.0 and 3.2 both use the CFD3
                    ' class, and every class used must expose the Certify methods called below.
                    Dim PacCFDI As Object = Nothing

                    Select Case Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion
                        Case CLS_GeneralConfigInfo.eCFDVersion.CFD33
                            PacCFDI = New CFDLib.CFD33
                        Case CLS_GeneralConfigInfo.eCFDVersion.CFD40
                            PacCFDI = New CFDLib.CFD40
                        Case Else
                            PacCFDI = New CFDLib.CFD3
                    End Select

                    ' Each case loads the credentials of its own PAC and passes the signed result,
                    ' the configuration, the production flag and the license and project codes;
                    ' the returned object replaces X. An unlisted PAC throws, which rolls back the
                    ' transaction.
                    Select Case Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.PSECFDI
                        Case CLS_GeneralConfigInfo.ePSECFDI.PSE_EDICOM
                            Dim PacCredentials = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.PSE_EDICOM)

                            X = PacCFDI.CertifyInvoiceWithEdicom(ComprobanteComercial, X, ConfigTest, PacCredentials.Username, PacCredentials.Password,
                                                             Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, [GLOBAL].CONFIG.LicenseCode, [GLOBAL].CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.PSE_ECODEX
                            Dim PacCredentials = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.PSE_ECODEX)

                            X = PacCFDI.CertifyInvoiceWithEcodexEx(ComprobanteComercial, X, ConfigTest, PacCredentials.Username, PacCredentials.Password,
                                                               Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, [GLOBAL].CONFIG.LicenseCode, [GLOBAL].CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.PSE_KONESH
                            Dim PacCredentials = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.PSE_KONESH)

                            X = PacCFDI.CertifyInvoiceWithKonesh(ComprobanteComercial, X, ConfigTest, PacCredentials.Username, PacCredentials.Password,
                                                             Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, [GLOBAL].CONFIG.LicenseCode, [GLOBAL].CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.PSE_SOLUCION_FACTIBLE
                            Dim PacCredentials = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.PSE_SOLUCION_FACTIBLE)

                            X = PacCFDI.CertifyInvoiceWithSolucionFactible(ComprobanteComercial, X, ConfigTest, PacCredentials.Username, PacCredentials.Password,
                                                                           Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, [GLOBAL].CONFIG.LicenseCode, [GLOBAL].CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.PSE_COMERCIO_DIGITAL_MEXICO_HTML
                            Dim PacCredentials = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.PSE_COMERCIO_DIGITAL_MEXICO_HTML)

                            X = PacCFDI.CertifyInvoiceWithComercioDigitalHTML(ComprobanteComercial, X, ConfigTest, PacCredentials.Username, PacCredentials.Password,
                                                               Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, [GLOBAL].CONFIG.LicenseCode, [GLOBAL].CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.PSE_INVOICE_ONE
                            Dim PacCredentials = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.PSE_INVOICE_ONE)

                            X = PacCFDI.CertifyInvoiceWithInvoiceOne(ComprobanteComercial, X, ConfigTest, PacCredentials.Username, PacCredentials.Password,
                                                                           Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, [GLOBAL].CONFIG.LicenseCode, [GLOBAL].CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.PSE_FACTURA_INTELIGENTE
                            Dim PacCredentials = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.PSE_FACTURA_INTELIGENTE)

                            X = PacCFDI.CertifyInvoiceWithFacturaInteligente(ComprobanteComercial, X, ConfigTest, PacCredentials.Username, PacCredentials.Password,
                                                                           Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, [GLOBAL].CONFIG.LicenseCode, [GLOBAL].CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.PSE_FACTUREHOY
                            Dim PacCredentials = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.PSE_FACTUREHOY)

                            X = PacCFDI.CertifyInvoiceWithFactureHoy(ComprobanteComercial, X, ConfigTest, PacCredentials.Username, PacCredentials.Password,
                                                                            Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, [GLOBAL].CONFIG.LicenseCode, [GLOBAL].CONFIG.ProjectCode)
                        Case Else
                            Throw (New Exception("No se han configurado el PAC para " & gGeneralConfig.PSECFDI))
                    End Select

                End If

                ' Runs after stamping, so for 4.0 test receipts the names saved into the record
                ' below carry the test marker.
                If Not (gGeneralConfig.CFDIEnProduccion) Then
                    If (gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD40) Then
                        ComprobanteComercial.Emisor.Nombre = ComprobanteComercial.Emisor.Nombre + " _____PRUEBA_____"
                        ComprobanteComercial.Receptor.Nombre = ComprobanteComercial.Receptor.Nombre + " _____PRUEBA_____"
                    End If
                End If

                'certificación fiscal (REGISTRO DEL COMPROBANTE EN BASE DE DATOS DE BASE 33)

                If Not X Is Nothing Then

                    ' Signature and folio data come from the signed result, party names and RFCs
                    ' from the built comprobante, and amounts, identifiers and print count from
                    ' the operation.
                    Comprobante = New CLS_ComprobanteInfo()

                    Comprobante.CertificateSerialNumber = X.NoCertificado
                    Comprobante.CFDXML = X.CFDXML.Trim()
                    Comprobante.DigitalSeal = X.Sello
                    Comprobante.FolioApprovalNumber = X.ApprovalNumber
                    Comprobante.FolioApprovalYear = X.ApprovalYear
                    Comprobante.FolioSeries = X.Serie
                    Comprobante.FolioNumber = X.Folio
                    Comprobante.OriginalString = X.CadenaOriginal
                    Comprobante.Version = X.Version

                    Comprobante.InvoiceDate = ComprobanteComercial.Fecha
                    Comprobante.ReceptorRfc = ComprobanteComercial.Receptor.RFC
                    Comprobante.ReceptorName = ComprobanteComercial.Receptor.Nombre
                    Comprobante.EmisorRFC = ComprobanteComercial.Emisor.RFC
                    Comprobante.EmisorName = ComprobanteComercial.Emisor.Nombre
                    Comprobante.Email = OperacionInfo.Receptor.Email

                    Comprobante.SubTotal = OperacionInfo.Subtotal
                    Comprobante.Iva = OperacionInfo.TotalIva
                    Comprobante.Total = OperacionInfo.TotalImporte
                    Comprobante.IsCancelled = False
                    Comprobante.IsSent = False
                    Comprobante.OperationType = OperacionInfo.TipoComprobante.Id
                    Comprobante.OperationBookId = SerieInfo.BookId
                    Comprobante.OperationId = OperacionInfo.Id
                    Comprobante.SerieId = SerieInfo.Id
                    Comprobante.Impresiones = OperacionInfo.Impresiones
                    Comprobante.IsEspecial = OperacionInfo.IsEspecial
                    ' Marked paid only when the payment terms equal CONTADO, ignoring case; for
                    ' example "contado" gives True and "CREDITO" gives False.
                    Comprobante.IsPaid = If(String.Compare(OperacionInfo.CondicionesPago, "CONTADO", True) = 0, True, False)
                    Comprobante.NumeroControl = OperacionInfo.NumeroControl
                    Comprobante.NumeroOrden = OperacionInfo.NumeroOrden
                    Comprobante.NumeroRemision = OperacionInfo.NumeroRemision
                    Comprobante.Moneda = OperacionInfo.Moneda
                    Comprobante.Paridad = OperacionInfo.Paridad

                    ' Copies the fiscal stamp's UUID and stamp date returned by the PAC into the
                    ' record.
                    If Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD3 OrElse Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD32 OrElse Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD33 OrElse Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD40 AndAlso Not X.TimbreFiscalDigital Is Nothing Then
                        Comprobante.UUID = X.TimbreFiscalDigital.UUID
                        Comprobante.FechaTimbrado = X.TimbreFiscalDigital.FechaTimbrado
                    End If

                    ' The stored PSECFDI codes are assigned case by case, so reordering cases does
                    ' not change them; a PAC not listed leaves PSECFDI unassigned.
                    If Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD3 Or Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD32 Or Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD33 Or Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFD40 Then
                        Select Case Global.LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.PSECFDI
                            Case CLS_GeneralConfigInfo.ePSECFDI.PSE_EDICOM
                                Comprobante.PSECFDI = 0
                            Case CLS_GeneralConfigInfo.ePSECFDI.PSE_ECODEX
                                Comprobante.PSECFDI = 2
                            Case CLS_GeneralConfigInfo.ePSECFDI.PSE_KONESH
                                Comprobante.PSECFDI = 1
                            Case CLS_GeneralConfigInfo.ePSECFDI.PSE_SOLUCION_FACTIBLE
                                Comprobante.PSECFDI = 3
                            Case CLS_GeneralConfigInfo.ePSECFDI.PSE_COMERCIO_DIGITAL_MEXICO_HTML
                                Comprobante.PSECFDI = 4
                            Case CLS_GeneralConfigInfo.ePSECFDI.PSE_FACTURA_INTELIGENTE
                                Comprobante.PSECFDI = 5
                            Case CLS_GeneralConfigInfo.ePSECFDI.PSE_FACTUREHOY
                                Comprobante.PSECFDI = 6
                            Case CLS_GeneralConfigInfo.ePSECFDI.PSE_INVOICE_ONE
                                Comprobante.PSECFDI = 7
                        End Select
                    End If

                    Dim cbalAfter As New CLS_ComprobanteBAL
                    cbalAfter.ConnectionString = ConnectionString

                    If SaveComprobante = True Then

                        ' A save result of zero or less aborts; the exception goes to the inner
                        ' catch, which rolls back the InvoiceControl row.
                        If cbalAfter.Save(Comprobante, DateTime.MinValue) <= 0 Then
                            Throw New Exception(String.Format("No se ha podido guardar en la tabla de comprobantes el folio: {0}{1}Favor de hacer la importación del recibo.", NextFolio, vbNewLine))
                        End If

                        ' Order matters: the comprobante is saved, the InvoiceControl row is
                        ' marked processed, and only then is the transaction committed.
                        If TimbreTest = True Then
                            IvBal.SetAsProcessed(SerieInfo.Serie, NextFolio, SerieInfo.Rfc, transaction)
                        End If

                        'Original 4 de febrero de 2012
                        'Si el proceso concluyo exitosamente hago Commit a la Transacción 
                        transaction.CommitTransaction()
                        transaction.Dispose()

                        ' Folio notifications follow the version string of the result: 3.3 and 4.0
                        ' report against the purchased-folio control read earlier, and other
                        ' versions report against the series.
                        If Comprobante.Version = "3.3" Or Comprobante.Version = "4.0" Then
                            FoliosControlBAL.NotifyCantidadFolios(FoliosControlInfo, EstuderConfig)
                        Else
                            SerieBAL.NotifyCantidadFolios(NextFolio, SerieInfo, EstuderConfig)
                        End If

                    End If

                    Return Comprobante

                Else
                    Throw New Exception("No se pudo generar [CFD] en este momento. Intente nuevamente.")
                End If

            Catch ex As Exception

                ' Rollback is attempted only when a transaction is still open; rollback or dispose
                ' errors are swallowed so the original exception is the one rethrown.
                If Not transaction Is Nothing Then
                    If Not transaction.Transaction Is Nothing Then
                        Try
                            transaction.RollBackTransaction()
                            transaction.Dispose()
                        Catch ex2 As Exception
                        End Try
                    End If
                End If

                Throw ex

            End Try

        Catch ex As Exception

            ' The error is logged before wrapping; a failure while logging is ignored so it cannot
            ' hide the original error.
            Dim bit As New CLS_Bitacora

            Try
                bit.PushBitacora(1, Global.LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_BitacoraInfo.eType.BIT_ERROR, ex.Message)
            Catch ex2 As Exception
            End Try

            ' Every failure leaves the method as a new exception whose message carries the method
            ' name, the message and the stack trace.
            Throw New Exception(String.Format("CreateCfdWithLORVAVEXLibrary2: {0} {1}", ex.Message, ex.StackTrace))

        Finally

            ' Runs after both success and failure, so the transaction object is always released
            ' and cleared.
            If Not transaction Is Nothing Then
                transaction.Dispose()
                transaction = Nothing
            End If

        End Try

        Return Comprobante

    End Function

    ''' <summary>
    ''' Builds the CFDI 4.0 payroll comprobante from the operation and the payroll list. Totals are
    ''' summed across all payroll entries, while Total is checked against the first entry only, and
    ''' unit and product keys come from the first detail line. An empty ListaNomina or Detalle fails
    ''' on Item(0) and is rethrown wrapped.
    ''' </summary>
    Private Function Convert2ComprobanteNomina12V40(OperacionInfo As CLS_OperacionInfo, EmisorInfo As CLS_CompaniaInfo, ListaNomina As List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity)) As CFDLib.Entities.Cfd40.Comprobante

        Dim Comprobante As CFDLib.Entities.Cfd40.Comprobante = Nothing

        Try

            Comprobante = New CFDLib.Entities.Cfd40.Comprobante()

            With Comprobante

                .Version = "4.0"
                .ExportacionSAT = "01"

                'Fecha-Hora de emisión de la factura
                .Fecha = New DateTime(OperacionInfo.InvoiceDate.Year, OperacionInfo.InvoiceDate.Month, OperacionInfo.InvoiceDate.Day, Now.Hour, Now.Minute, Now.Second)

                ' A FechaFactura that is not in the future and is no more than 72 hours old is
                ' used as is; an older or future date keeps the date-plus-current-time value.
                If OperacionInfo.FechaFactura <= Now Then
                    If OperacionInfo.FechaFactura >= Now.AddHours(-72) Then
                        .Fecha = OperacionInfo.FechaFactura
                    End If
                End If

                ' A midnight time is replaced by the current time; for example FechaFactura
                ' yesterday 00:00 passes the 72-hour check and becomes yesterday at the current
                ' hour, minute and second.
                If .Fecha.Hour = 0 AndAlso .Fecha.Minute = 0 AndAlso .Fecha.Second = 0 Then
                    .Fecha = New DateTime(.Fecha.Year, .Fecha.Month, .Fecha.Day, Now.Hour, Now.Minute, Now.Second)
                End If

                'Descuento reflejado en los conceptos
                Dim Descuentos As Decimal

                ' Descuento accumulates TotalDeducciones over all entries, and Descuentos ends
                ' equal to that sum, so it can be reused for the concept below.
                For Each a1 As CFDLib.Entities.Complementos.Nomina12.NominaEntity In ListaNomina
                    .Descuento += a1.TotalDeducciones
                    Descuentos = .Descuento
                Next

                'Definir el medio de pago
                'Efectivo 1,
                'Cheque nominativo 2,
                'Transferencia electrónica de fondos 3,
                'Tarjeta de crédito 4,
                'Monedero electrónico 5,
                'Dinero electrónico 6,
                'Vales de despensa 8,
                'Tarjeta de débito 28 y
                'Tarjeta de servicio 29
                .FormaPago = "99"
                'Definir el método de pago
                'PUE Pago en una sola exhibición
                'PPD Pago en parcialidades o diferido

                .MetodoPago = "PUE"

                'Subtotal

                For Each a1 As CFDLib.Entities.Complementos.Nomina12.NominaEntity In ListaNomina
                    ' SubTotal is perceptions plus other payments summed over every payroll entry.
                    .SubTotal += a1.TotalPercepciones + a1.TotalOtrosPagos
                Next
                Dim TotalPercepcionesYOtrosPagos = ListaNomina.Item(0).Total
                Dim AnteriorSubTotal = .SubTotal - .Descuento

                ' Only the first entry's Total is compared with the aggregate; for example
                ' perceptions 10000, other payments 0 and deductions 1500 require Total 8500,
                ' otherwise this throws with both sums in the message.
                If CDec(ListaNomina.Item(0).Total) <> CDec(.SubTotal - .Descuento) Then
                    Throw New Exception("El atributo Total no coincide (Percepciones : " & .SubTotal & "   Deducciones : " & .Descuento & ")")
                End If

                'Total a cobrar
                .Total = .SubTotal - .Descuento
                ' Type N marks the comprobante as payroll.
                .TipoDeComprobante = "N"

                'Conceptos que se desglozan en la factura (máximo 25 conceptos)
                .Conceptos = New CFDLib.Entities.Cfd40.Conceptos
                .Conceptos.Concepto = New List(Of CFDLib.Entities.Cfd40.Concepto)

                ' The whole payroll becomes a single concept of quantity 1 whose value and amount
                ' equal SubTotal and whose discount equals the total deductions, so the concept
                ' matches the header totals.
                Dim Concepto1 As New CFDLib.Entities.Cfd40.Concepto

                With Concepto1

                    .Cantidad = 1
                    .Descripcion = "Pago de nómina"

                    For Each a1 As CFDLib.Entities.Complementos.Nomina12.NominaEntity In ListaNomina
                        .ValorUnitario += a1.TotalPercepciones + a1.TotalOtrosPagos
                    Next
                    .Importe = .ValorUnitario
                    ' ClaveUnidad, ClaveProdServ and ObjetoImpuesto are read from the first detail
                    ' line of the operation.
                    .ClaveUnidad = OperacionInfo.Detalle.Item(0).ClaveUnidad
                    .ClaveProdServ = OperacionInfo.Detalle.Item(0).ClaveProdServ
                    .Descuento = Descuentos
                    .ObjetoImpuesto = OperacionInfo.Detalle.Item(0).ObjetoImp

                End With

                .Conceptos.Concepto.Add(Concepto1)

                '-----------------------------------------------------------------------------------------------------------------
                'Emisor del recibo que se convertirá  a CFDi
                .Emisor = New CFDLib.Entities.Cfd40.Emisor()
                .Emisor.Rfc = EmisorInfo.Rfc
                ' The issuer's tax regime comes from the global configuration, trimmed, not from
                ' the company record.
                .Emisor.RegimenFiscal = gGeneralConfig.RegimenFiscal.Trim()
                .Emisor.Nombre = EmisorInfo.RazonSocial

                '-----------------------------------------------------------------------------------------------------------------
                'Receptor del recibo convertirá a CFDi
                .Receptor = New CFDLib.Entities.Cfd40.Receptor()
                .Receptor.Rfc = OperacionInfo.Receptor.Rfc
                .Receptor.Nombre = OperacionInfo.Receptor.RazonSocial 'razón social de la persona a la cual se le esta realizando la factura

                '-----------------------------------------------------------------------------------------------------------------
                .LugarExpedicion = OperacionInfo.ExpedidoEn.CodigoPostal
                ' The receiver's fiscal address takes only the postal code of its DomicilioFical
                ' record.
                .Receptor.DomicilioFiscalReceptor = OperacionInfo.Receptor.DomicilioFical.CodigoPostal
                .Receptor.UsoCFDI = OperacionInfo.Receptor.UsoCFDI
                .Receptor.RegimenFiscalReceptor = OperacionInfo.Receptor.RegimenFiscalReceptor

                'Moneda utilizada en el comprobante
                .Moneda = "MXN"

                .Complemento = New CFDLib.Entities.Cfd40.Complemento
                ' The payroll list is attached as the complement without being copied or altered.
                .Complemento.NominaEntity12 = ListaNomina

                ' CfdiRelacionados is always created, but it is filled only when both the relation
                ' type and the UUID text are non-empty.
                .CfdiRelacionados = New CFDLib.Entities.Cfd40.CfdiRelacionados
                If Not String.IsNullOrEmpty(OperacionInfo.TipoRelacionCFDIRelacionado) AndAlso Not String.IsNullOrEmpty(OperacionInfo.UUIDCFDIRelacionado) Then
                    .CfdiRelacionados.TipoRelacion = OperacionInfo.TipoRelacionCFDIRelacionado.Trim()
                    If OperacionInfo.UUIDCFDIRelacionado IsNot Nothing Then
                        Dim list_cfdirelacionadoEntity As New List(Of CFDLib.Entities.Cfd40.CfdiRelacionado)
                        ' The UUID text is split on commas and each part trimmed; for example "A,
                        ' B" yields two related entries, A and B.
                        Dim cfdirelacionado As List(Of String) = OperacionInfo.UUIDCFDIRelacionado.Split(","c).ToList()
                        For Each uui In cfdirelacionado
                            list_cfdirelacionadoEntity.Add(New CFDLib.Entities.Cfd40.CfdiRelacionado With {.UUID = uui.Trim()})
                        Next
                        .CfdiRelacionados.CfdiRelacionado = list_cfdirelacionadoEntity
                    End If
                End If

            End With

            Return Comprobante

        Catch ex As Exception

            ' Failures are written to the console and rethrown with this prefix, so the public
            ' method's message contains both prefixes.
            Dim msg As String = String.Format("CLS_OperacionBAL.Convert2Comprobante: {0}", ex.Message)

            Console.WriteLine(msg)

            Throw New Exception(msg)

        End Try

        Return Comprobante

    End Function

End Class
End Namespace
