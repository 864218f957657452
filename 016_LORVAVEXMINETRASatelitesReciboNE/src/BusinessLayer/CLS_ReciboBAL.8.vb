Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataAccessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace BusinessLayer
Partial Public Class CLS_ReciboBAL

#Region "V3.3-4.00"
    ''' <summary>
    ''' On success it returns the saved CLS_ComprobanteInfo. Every failure path ends in an
    ''' exception, including a missing cfd, so callers never receive Nothing.
    ''' </summary>
    Public Function CreateCfdWithLorvavexLibrary2(OperacionInfo As CLS_OperacionInfo, ListaNomina As List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity)) As CLS_ComprobanteInfo

        ' Stays Nothing until the generator returns a cfd; it is filled and returned only inside
        ' the inner Try.
        Dim ComprobanteInfo As CLS_ComprobanteInfo = Nothing
        ' Declared outside both Try blocks so the inner Catch can roll back and the Finally can
        ' dispose it. It stays Nothing until the transaction is opened, so failures before that
        ' point skip the rollback.
        Dim cmd As CLS_SqlCommandWithTransaction = Nothing
        Dim ErrorMessage As String = String.Empty

        Try
            Dim ComprobanteBal As New Facturak.BusinessLayer.CLS_ComprobanteBAL
            ComprobanteBal.ConnectionString = CLS_ReciboBAL.ConnectionString

            Dim Comprobante As CLS_ComprobanteInfo = Nothing
            ' The process working directory serves both as the certificate temp path and as the
            ' folder for the factura.xml written by the generator.
            Dim TmpPath = System.Environment.CurrentDirectory
            ' Both flags are local constants set to True, so the folio reservation, the save, the
            ' commit and the folio notifications always run. Setting either to False removes those
            ' steps from the flow.
            Dim ControlFolios = True
            Dim GuardarComprobante = True

            'Instanciamos objetos de acceso.
            Dim OperacionBAL As New CLS_OperacionBAL

            ' Copies the invoice date into InvoiceDate before the converter runs, so both fields
            ' hold the same date.
            OperacionInfo.InvoiceDate = OperacionInfo.FechaFactura

            'Obtenemos la configuracion general
            Dim ClientConfigInfo = New CLS_ClientConfiguration().GetConfig()


            ' gGeneralConfig is shared state that is loaded from the database only on first use;
            ' later calls reuse the same object.
            If gGeneralConfig Is Nothing Then
                Dim GeneralConfigBal As New Facturak.BusinessLayer.CLS_GeneralConfigBAL
                GeneralConfigBal.ConnectionString = CLS_ReciboBAL.ConnectionString
                gGeneralConfig = GeneralConfigBal.LoadGeneralConfiguracion
            End If
            ' Overwrites the version on the shared object. Every version test below therefore
            ' takes the 4.0 path, and other code reading gGeneralConfig afterwards also sees 4.0.
            gGeneralConfig.CFDVersion = eCFDVersion.v40

            ' Obtenemos los datos generales de la compañía
            Dim CompaniaInfo = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL With {.ConnectionString = CLS_ReciboBAL.ConnectionString}.GetCompaniaInfo

            ' Company data feeds the comprobante converter, so generation cannot proceed without
            ' it.
            If (CompaniaInfo Is Nothing) Then
                Throw New Exception("No existen datos de la compañia. Favor de revisar su configuración.")
            End If

            Dim CertificadoBal As New CLS_CertificadoBAL With {.ConnectionString = CLS_ReciboBAL.ConnectionString, .TempPath = TmpPath}
            ' The certificate is chosen by the invoice date, not the current date. An operation
            ' dated outside every certificate's validity stops here.
            Dim CertificadoInfo As CLS_CertificadoInfo = CertificadoBal.GetCertificadoActivo(OperacionInfo.FechaFactura)

            If CertificadoInfo Is Nothing Then
                Throw New Exception("No existen CERTIFICADOS disponibles para generar CFD. Favor de revisar sus certificados.")
            End If

            ' Restores the key file from the database into TempPath. The result is later passed to
            ' the generator as resultKeyFile.
            CertificadoInfo.ResultKeyFile = CertificadoBal.RestoreCertificadoFileFromDb(CertificadoInfo)

            ' Runs before the transaction opens, so an expiration notice is attempted even when a
            ' later step fails.
            CertificadoBal.NotifyCertificateExpiration(CertificadoInfo, ClientConfigInfo)
            ' The transaction starts here. The series lookup, the folio counter, the reservation
            ' and the processed mark all use this command until the commit.
            cmd = New CLS_SqlCommandWithTransaction(ConnectionString)
            Dim SerieBal As New Facturak.BusinessLayer.CLS_SerieBAL With {.ConnectionString = CLS_ReciboBAL.ConnectionString}
            ' Resolves the series named in FolioSerie inside the open transaction. A series that
            ' is not found aborts with its name in the message.
            Dim SerieInfo As CLS_SerieInfo = SerieBal.GetSerieFolio(OperacionInfo.FolioSerie, OperacionInfo.FolioNumber, cmd, False)

            If SerieInfo Is Nothing Then
                Throw New Exception(String.Format("La serie especificada en Operacion.FolioSerie no se encontró {0}.", OperacionInfo.FolioSerie))
            End If

            Dim FolioControlBal = New Facturak.BusinessLayer.CLS_FoliosControlBAL
            Dim FolioControlInfo = New CLS_FoliosControlInfo
            ' Always true under the forced 4.0 version. The counter check throws when no row
            ' exists or consumption exceeds purchases: 100 purchased and 100 consumed passes,
            ' while 101 consumed throws.
            If gGeneralConfig.CFDVersion = eCFDVersion.v33 OrElse gGeneralConfig.CFDVersion = eCFDVersion.v40 Then
                FolioControlInfo = FolioControlBal.GetFoliosControl(cmd)
                If FolioControlInfo Is Nothing OrElse (FolioControlInfo.FolioConsumidos > FolioControlInfo.FoliosComprados) Then
                    Throw New Exception(String.Format("No hay folios disponibles. Favor de verificar", OperacionInfo.FolioSerie))
                End If
            End If

            Dim serieFolio As Integer

            ' A positive FolioNumber is used as given, and zero or a negative value falls back to
            ' the series' NextFolio. For example "125" gives 125 and "0" gives NextFolio. Text
            ' that is not numeric makes CDbl throw, and CInt rounds fractions, so "12.5" becomes
            ' 12.
            If CDbl(OperacionInfo.FolioNumber) > 0 Then
                serieFolio = CInt(OperacionInfo.FolioNumber)
            Else
                serieFolio = SerieInfo.NextFolio
            End If

            Dim InvoiceControlBal = New Facturak.BusinessLayer.Interfaces.CLS_InvoiceControlBAL With {.ConnectionString = CLS_ReciboBAL.ConnectionString}
            ' Reserves the serie, folio and RFC inside the transaction. A rollback undoes the
            ' reservation, and the SetAsProcessed call before the commit completes it.
            If ControlFolios Then
                InvoiceControlBal.Insert(
                    SerieInfo.Serie,
                    CStr(serieFolio),
                    SerieInfo.Rfc,
                    cmd
                )
            End If

            ' Generator settings come from the general configuration plus the client's proxy
            ' settings. CFDIEnProduccion decides whether the stored credential fields are decoded
            ' or the built-in test values are used.
            Dim ConfiguracionInfo = New CFDLib.Entities.ConfiguracionEntity With {
                .CantidadDecimalesEnCFD = CShort(gGeneralConfig.NoDecimalesCFD),
                .HideExchangeRate = gGeneralConfig.HideExchangeRateXML,
                .SellarComprobante = True,
                .IdIntegrator = IIf(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.IdIntegrador), Funciones.Decodifica_(gGeneralConfig.IdIntegrador)),
                .Konesh_token = If(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.Konesh_token), PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("<ENCRYPTED_TEST_TOKEN>")),
                .Konesh_cuenta = If(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.Konesh_cuenta), PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("")),
                .Konesh_usuario = If(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.Konesh_usuario), PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("")),
                .Konesh_password = If(gGeneralConfig.CFDIEnProduccion, Funciones.Decodifica_(gGeneralConfig.Konesh_password), PROCNASA.BusinessLayer.CLS_Encryption.AES256_Decrypt("")),
                .IsProxy = ClientConfigInfo.IsProxy,
                .ProxyServer = ClientConfigInfo.ProxyServer,
                .ProxyPort = ClientConfigInfo.ProxyPort,
                .ProxyUser = ClientConfigInfo.ProxyLogin,
                .ProxyPassword = ClientConfigInfo.ProxyPass
            }

            ' Only production runs with the GrupoFinkok PAC put PAC user and password into the
            ' generator settings. Missing credentials abort before any XML is generated.
            If gGeneralConfig.CFDIEnProduccion AndAlso gGeneralConfig.PSECFDI = ePSECFDI.GrupoFinkok Then

                Dim pacCredentials = CLS_PAC_BAL.GetPacCredentials(gGeneralConfig.PSECFDI)

                If pacCredentials IsNot Nothing Then
                    ConfiguracionInfo.UsuarioPAC = pacCredentials.Username
                    ConfiguracionInfo.PasswordPAC = pacCredentials.Password
                Else
                    Throw New Exception("No se han configurado credenciales de conexión [PAC].")
                End If

            End If

            ' Copies the certificate data needed for sealing. The private key is passed separately
            ' as resultKeyFile.
            Dim cert = New CFDLib.Entities.CertificadoEntity() With {
                .Active = CertificadoInfo.Active,
                .Data = CertificadoInfo.Data,
                .SerialNumber = CertificadoInfo.SerialNumber,
                .ValidFrom = CertificadoInfo.ValidFrom,
                .ValidTo = CertificadoInfo.ValidTo,
                .PrivateKeyLength = CertificadoInfo.PrivateKeyLength
            }

            ' NextFolio carries the folio chosen above, either the requested number or the series'
            ' next folio. The other fields come straight from the series.
            Dim folio = New CFDLib.Entities.FoliosEntity With {
                .ApprovalNumber = SerieInfo.ApprovalNumber,
                .ApprovalYear = SerieInfo.ApprovalYear,
                .FirstFolio = SerieInfo.FirstFolio,
                .LastFolio = SerieInfo.LastFolio,
                .NextFolio = CLng(serieFolio),
                .Rfc = SerieInfo.Rfc,
                .SerialKey = SerieInfo.SerialKey,
                .Serie = SerieInfo.Serie
            }

            ' The range check runs only for versions other than 3.3 and 4.0, so it never throws
            ' under the forced 4.0 version.
            If folio.NextFolio > folio.LastFolio And Not gGeneralConfig.CFDVersion = eCFDVersion.v33 And Not gGeneralConfig.CFDVersion = eCFDVersion.v40 Then

                Throw New Exception(String.Format("No hay folios disponibles para la serie [{0}]. Favor de verificar su serie.", SerieInfo.Serie))
            End If

            ' For these two license serials the folio sent to the generator becomes NumeroOrden.
            ' The reservation and processed mark still use serieFolio, and CLng throws when
            ' NumeroOrden is not numeric.
            If [GLOBAL].CONFIG.LicenseSerial.Trim() = "VALS-APAN-EL00-0000" Or [GLOBAL].CONFIG.LicenseSerial.Trim() = "VALS-AVEN-TANA-S000" Then
                folio.NextFolio = CLng(OperacionInfo.NumeroOrden)
            End If

            ' Declared Object because each converter returns a version-specific type. Every later
            ' member access on it, such as Fecha, Emisor or Receptor, is late-bound and resolved
            ' at run time.
            Dim Comprobante3 As Object = Nothing
            If gGeneralConfig.CFDVersion = eCFDVersion.v33 Then
                Comprobante3 = OperacionBAL.Convert2ComprobanteNomina12V33(OperacionInfo, CompaniaInfo, ListaNomina)
            ElseIf gGeneralConfig.CFDVersion = eCFDVersion.v40 Then
                ' The 4.0 converter is called on this class itself, while the other versions use
                ' OperacionBAL.
                Comprobante3 = Convert2ComprobanteNomina12V40(OperacionInfo, CompaniaInfo, ListaNomina)
            Else
                Comprobante3 = OperacionBAL.Convert2ComprobanteNomina12(OperacionInfo, CompaniaInfo, ListaNomina)
            End If

            ' Revisa si se esta compilando para la version 3.2 de CFDI para reemplazar valores
            If gGeneralConfig.CFDVersion = eCFDVersion.v30 OrElse gGeneralConfig.CFDVersion = eCFDVersion.v32 Then
                ' Test value replacement applies only to 3.0 and 3.2 comprobantes outside
                ' production.
                If Not gGeneralConfig.CFDIEnProduccion Then
                    OperacionBAL.ReplaceValuesTest(Comprobante3)
                End If
            End If

            Try
                Dim resultKeyFile = CertificadoInfo.ResultKeyFile
                Dim pathCFD = String.Format("{0}\factura.xml", TmpPath)
                Dim cfd As CFDLib.Entities.CfdEntity = Nothing
                ' Each version has its own generator class. Only 3.3 and 4.0 receive the
                ' production flag, and all of them write to pathCFD.
                Select Case gGeneralConfig.CFDVersion
                    Case eCFDVersion.v30, eCFDVersion.v32
                        cfd = New CFDLib.CFD3().GeneraFacturaEx(cert, folio, Comprobante3, resultKeyFile, pathCFD, ConfiguracionInfo)
                    Case eCFDVersion.v33
                        cfd = New CFDLib.CFD33().GeneraFacturaEx(cert, folio, Comprobante3, resultKeyFile, pathCFD, ConfiguracionInfo, gGeneralConfig.CFDIEnProduccion)
                    Case eCFDVersion.v40
                        cfd = New CFDLib.CFD40().GeneraFacturaEx(cert, folio, Comprobante3, resultKeyFile, pathCFD, ConfiguracionInfo, gGeneralConfig.CFDIEnProduccion)
                    Case Else
                        cfd = New CFDLib.CFD().GeneraFacturaEx(cert, folio, Comprobante3, resultKeyFile, pathCFD, ConfiguracionInfo)
                End Select
                ' Reemplaza la fecha del comprobante en el objeto
                cfd.Fecha = CDate(Comprobante3.Fecha)

                ' Stamping happens only for the versions listed, with the 4.0 path under the
                ' forced version. Other versions keep the unstamped cfd.
                If gGeneralConfig.CFDVersion = eCFDVersion.v30 Or gGeneralConfig.CFDVersion = eCFDVersion.v32 Or gGeneralConfig.CFDVersion = eCFDVersion.v33 Or gGeneralConfig.CFDVersion = eCFDVersion.v40 Then
                    ' Left untyped, so it holds whichever generator class matches the version and
                    ' the Certify calls on it are late-bound.
                    Dim objTimbreFiscalDobleBal

                    Select Case gGeneralConfig.CFDVersion
                        Case eCFDVersion.v33
                            objTimbreFiscalDobleBal = New CFDLib.CFD33
                        Case eCFDVersion.v40
                            objTimbreFiscalDobleBal = New CFDLib.CFD40
                        Case Else
                            objTimbreFiscalDobleBal = New CFDLib.CFD3
                    End Select

                    ' Each PAC case loads its own credentials and passes the license and project
                    ' codes with the sealed cfd. The stamped result replaces cfd.
                    Select Case gGeneralConfig.PSECFDI
                        Case ePSECFDI.Edicom
                            Dim credential = CLS_PAC_BAL.GetPacCredentials(ePSECFDI.Edicom)
                            cfd = objTimbreFiscalDobleBal.CertifyInvoiceWithEdicom(
                                Comprobante3,
                                cfd,
                                ConfiguracionInfo,
                                credential.Username,
                                credential.Password,
                                gGeneralConfig.CFDIEnProduccion,
                                [GLOBAL].CONFIG.LicenseCode,
                                [GLOBAL].CONFIG.ProjectCode
                            )
                        Case ePSECFDI.eCodex '2
                            Dim credential = CLS_PAC_BAL.GetPacCredentials(ePSECFDI.eCodex)
                            cfd = objTimbreFiscalDobleBal.CertifyInvoiceWithEcodexEx(
                                Comprobante3,
                                cfd,
                                ConfiguracionInfo,
                                credential.Username,
                                credential.Password,
                                gGeneralConfig.CFDIEnProduccion,
                                [GLOBAL].CONFIG.LicenseCode,
                                [GLOBAL].CONFIG.ProjectCode
                            )
                        Case ePSECFDI.FinkOK
                            Dim credential = CLS_PAC_BAL.GetPacCredentials(ePSECFDI.FinkOK)
                            cfd = objTimbreFiscalDobleBal.CertifyInvoiceWithKonesh(
                                Comprobante3,
                                cfd,
                                ConfiguracionInfo,
                                credential.Username,
                                credential.Password,
                                gGeneralConfig.CFDIEnProduccion,
                                [GLOBAL].CONFIG.LicenseCode,
                                [GLOBAL].CONFIG.ProjectCode
                            )
                        Case ePSECFDI.GrupoFinkok
                            Dim credential = CLS_PAC_BAL.GetPacCredentials(ePSECFDI.GrupoFinkok)
                            cfd = objTimbreFiscalDobleBal.CertifyInvoiceWithSolucionFactible(
                                Comprobante3,
                                cfd,
                                ConfiguracionInfo,
                                credential.Username,
                                credential.Password,
                                gGeneralConfig.CFDIEnProduccion,
                                [GLOBAL].CONFIG.LicenseCode,
                                [GLOBAL].CONFIG.ProjectCode
                            )
                        Case ePSECFDI.ComercioDigital
                            Dim credential = CLS_PAC_BAL.GetPacCredentials(ePSECFDI.ComercioDigital)
                            cfd = objTimbreFiscalDobleBal.CertifyInvoiceWithComercioDigitalHTML(
                                Comprobante3,
                                cfd,
                                ConfiguracionInfo,
                                credential.Username,
                                credential.Password,
                                gGeneralConfig.CFDIEnProduccion,
                                [GLOBAL].CONFIG.LicenseCode,
                                [GLOBAL].CONFIG.ProjectCode
                            )
                        Case ePSECFDI.InvoiceOne
                            Dim credential = CLS_PAC_BAL.GetPacCredentials(ePSECFDI.InvoiceOne)
                            cfd = objTimbreFiscalDobleBal.CertifyInvoiceWithInvoiceOne(
                                Comprobante3,
                                cfd,
                                ConfiguracionInfo,
                                credential.Username,
                                credential.Password,
                                gGeneralConfig.CFDIEnProduccion,
                                [GLOBAL].CONFIG.LicenseCode,
                                [GLOBAL].CONFIG.ProjectCode
                            )
                        Case ePSECFDI.FacturaInteligente
                            Dim credential = CLS_PAC_BAL.GetPacCredentials(ePSECFDI.FacturaInteligente)
                            cfd = objTimbreFiscalDobleBal.CertifyInvoiceWithFacturaInteligente(
                                Comprobante3,
                                cfd,
                                ConfiguracionInfo,
                                credential.Username,
                                credential.Password,
                                gGeneralConfig.CFDIEnProduccion,
                                [GLOBAL].CONFIG.LicenseCode,
                                [GLOBAL].CONFIG.ProjectCode
                            )
                        Case ePSECFDI.FactureHoy
                            Dim credential = CLS_PAC_BAL.GetPacCredentials(ePSECFDI.FactureHoy)
                            cfd = objTimbreFiscalDobleBal.CertifyInvoiceWithFactureHoy(
                                Comprobante3,
                                cfd,
                                ConfiguracionInfo,
                                credential.Username,
                                credential.Password,
                                gGeneralConfig.CFDIEnProduccion,
                                [GLOBAL].CONFIG.LicenseCode,
                                [GLOBAL].CONFIG.ProjectCode
                            )

                        ' A PAC value with no case aborts after sealing. The inner Catch then
                        ' rolls back the folio reservation.
                        Case Else
                            Throw New Exception("No se han configurado el PAC para " & gGeneralConfig.PSECFDI)
                    End Select

                End If

                ' Modifica la comprobante para identificarlo como prueba.
                If (Not gGeneralConfig.CFDIEnProduccion AndAlso gGeneralConfig.CFDVersion = eCFDVersion.v40) Then
                    ' Only in 4.0 test mode, and after stamping, so the stamped XML keeps the
                    ' original names. The marked names are the ones saved as EmisorName and
                    ' ReceptorName.
                    Comprobante3.Emisor.Nombre += " _____PRUEBA_____"
                    Comprobante3.Receptor.Nombre += " _____PRUEBA_____"
                End If

                If Not cfd Is Nothing Then
                    ' The certificate number, XML, seal, folio and original string come from the
                    ' generator's result, while totals, currency and order data come from the
                    ' operation.
                    ComprobanteInfo = New CLS_ComprobanteInfo()
                    ComprobanteInfo.CertificateSerialNumber = cfd.NoCertificado
                    ComprobanteInfo.CFDXML = cfd.CFDXML.Trim()
                    ComprobanteInfo.DigitalSeal = cfd.Sello
                    ComprobanteInfo.FolioApprovalNumber = cfd.ApprovalNumber
                    ComprobanteInfo.FolioApprovalYear = cfd.ApprovalYear
                    ComprobanteInfo.FolioSeries = cfd.Serie
                    ComprobanteInfo.FolioNumber = cfd.Folio
                    ComprobanteInfo.OriginalString = cfd.CadenaOriginal
                    ComprobanteInfo.Version = cfd.Version
                    ComprobanteInfo.InvoiceDate = Comprobante3.Fecha
                    ComprobanteInfo.ReceptorRfc = Comprobante3.Receptor.RFC
                    ComprobanteInfo.ReceptorName = Comprobante3.Receptor.Nombre

                    ComprobanteInfo.EmisorRFC = Comprobante3.Emisor.RFC
                    ComprobanteInfo.EmisorName = Comprobante3.Emisor.Nombre

                    ComprobanteInfo.Email = OperacionInfo.Receptor.Email
                    ComprobanteInfo.SubTotal = OperacionInfo.Subtotal
                    ComprobanteInfo.Iva = OperacionInfo.TotalIva
                    ComprobanteInfo.Total = OperacionInfo.TotalImporte
                    ComprobanteInfo.IsCancelled = False
                    ComprobanteInfo.IsSent = False
                    ComprobanteInfo.OperationType = OperacionInfo.TipoComprobante.Id
                    ComprobanteInfo.OperationBookId = SerieInfo.BookId
                    ComprobanteInfo.OperationId = OperacionInfo.Id
                    ComprobanteInfo.SerieId = SerieInfo.Id
                    ComprobanteInfo.Impresiones = CInt(OperacionInfo.Impresiones)
                    ComprobanteInfo.IsEspecial = OperacionInfo.IsEspecial
                    ' Compared ignoring case: "contado" gives True, while "CONTADO 30" or an empty
                    ' value gives False.
                    ComprobanteInfo.IsPaid = (String.Compare(OperacionInfo.CondicionesPago, "CONTADO", True) = 0)
                    ComprobanteInfo.NumeroControl = OperacionInfo.NumeroControl
                    ComprobanteInfo.NumeroOrden = OperacionInfo.NumeroOrden
                    ComprobanteInfo.NumeroRemision = CStr(OperacionInfo.NumeroRemision)
                    ComprobanteInfo.Moneda = OperacionInfo.Moneda
                    ComprobanteInfo.Paridad = OperacionInfo.Paridad
                    'Stamp
                    If gGeneralConfig.CFDVersion = eCFDVersion.v30 OrElse gGeneralConfig.CFDVersion = eCFDVersion.v32 OrElse gGeneralConfig.CFDVersion = eCFDVersion.v33 OrElse gGeneralConfig.CFDVersion = eCFDVersion.v40 AndAlso cfd.TimbreFiscalDigital IsNot Nothing Then
                        ComprobanteInfo.UUID = cfd.TimbreFiscalDigital.UUID
                        ComprobanteInfo.FechaTimbrado = cfd.TimbreFiscalDigital.FechaTimbrado

                    End If

                    ' Copies the configured PAC onto the record for the eight listed values. Any
                    ' other value leaves PSECFDI at its default.
                    If gGeneralConfig.CFDVersion = eCFDVersion.v30 Or gGeneralConfig.CFDVersion = eCFDVersion.v32 Or gGeneralConfig.CFDVersion = eCFDVersion.v33 Or gGeneralConfig.CFDVersion = eCFDVersion.v40 Then
                        Select Case gGeneralConfig.PSECFDI
                            Case ePSECFDI.Edicom
                                ComprobanteInfo.PSECFDI = ePSECFDI.Edicom
                            Case ePSECFDI.eCodex '2
                                ComprobanteInfo.PSECFDI = ePSECFDI.eCodex
                            Case ePSECFDI.FinkOK
                                ComprobanteInfo.PSECFDI = ePSECFDI.FinkOK
                            Case ePSECFDI.GrupoFinkok
                                ComprobanteInfo.PSECFDI = ePSECFDI.GrupoFinkok
                            Case ePSECFDI.ComercioDigital
                                ComprobanteInfo.PSECFDI = ePSECFDI.ComercioDigital
                            Case ePSECFDI.FacturaInteligente
                                ComprobanteInfo.PSECFDI = ePSECFDI.FacturaInteligente
                            Case ePSECFDI.FactureHoy
                                ComprobanteInfo.PSECFDI = ePSECFDI.FactureHoy
                            Case ePSECFDI.InvoiceOne
                                ComprobanteInfo.PSECFDI = ePSECFDI.InvoiceOne
                        End Select
                    End If

                    If GuardarComprobante Then
                        Dim ObjectBal As New Facturak.BusinessLayer.CLS_ComprobanteBAL With {.ConnectionString = CLS_ReciboBAL.ConnectionString}
                        ' A result of zero or less counts as a failed save. Throwing here sends
                        ' control to the inner Catch, which rolls back cmd; Save itself is not
                        ' given cmd.
                        If ObjectBal.Save(ComprobanteInfo, Date.MinValue) <= 0 Then
                            Throw New Exception(String.Format("No se ha podido guardar en la tabla de comprobantes el folio: {0}{1}Favor de hacer la importación del recibo.", serieFolio, vbCrLf))
                        End If
                        If ControlFolios Then
                            ' Marks the reservation as processed inside the same transaction, so
                            ' the mark is committed together with it.
                            InvoiceControlBal.SetAsProcessed(
                                SerieInfo.Serie,
                                CStr(serieFolio),
                                SerieInfo.Rfc,
                                cmd
                            )
                        End If
                        ' Do Commit 
                        cmd.CommitTransaction()
                        ' Commit and dispose happen only after the save and the processed mark
                        ' have succeeded.
                        cmd.Dispose()
                        ' Notify Folios
                        If ComprobanteInfo.Version = "3.3" Or ComprobanteInfo.Version = "4.0" Then
                            ' The version returned by the generator decides the notification: 3.3
                            ' and 4.0 use the purchased-folio counter read earlier, and other
                            ' versions use the series' own folio count.
                            FolioControlBal.NotifyCantidadFolios(FolioControlInfo, ClientConfigInfo)
                        Else

                            ' Per-series notification uses the folio actually reserved and the
                            ' series read inside the transaction.
                            SerieBal.NotifyCantidadFolios(serieFolio, SerieInfo, ClientConfigInfo)
                        End If

                    End If
                    ' Returning from inside the Try still runs the Finally, which releases cmd.
                    Return ComprobanteInfo
                Else
                    ' Reached when the generator or the PAC yields no cfd; the inner Catch then
                    ' rolls back the reservation.
                    Throw New Exception("No se pudo generar [CFD] en este momento. Intente nuevamente.")
                End If
            Catch ex As Exception
                ' Writes the message to the debug output only.
                Debug.Print(ex.Message)
                ' Rolls back only when a transaction is open. Errors during rollback or dispose
                ' are swallowed, so the original exception is the one that propagates.
                If Not cmd Is Nothing AndAlso Not cmd.Transaction Is Nothing Then
                    Try
                        cmd.RollBackTransaction()
                        cmd.Dispose()
                    Catch innerEx As Exception
                    End Try

                End If

                ' Rethrows to the outer Catch, which logs and wraps the exception.
                Throw ex
            End Try
        Catch ex As Exception
            ' Every failure in the method, including validation errors raised before the
            ' transaction, ends up here.
            Dim log = New CoreFoundation.Estuder.BusinessLayer.CLS_Bitacora()
            Try
                ' Logging failures are ignored so the wrapped exception below is still thrown.
                log.PushBitacora(1, CoreFoundation.Estuder.EntityObjects.CLS_BitacoraInfo.eType.Exception, ex.Message)
            Catch
            End Try
            ' The new exception holds the message and stack trace as text and has no
            ' InnerException, so callers see only the base Exception type.
            Throw New Exception(String.Format("CreateCfdWithLORVAVEXLibrary2: {0} {1}", ex.Message, ex.StackTrace))
        Finally
            ' Runs on every path and releases the command even after a commit or rollback has
            ' already disposed it.
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Function

#End Region

End Class
End Namespace
