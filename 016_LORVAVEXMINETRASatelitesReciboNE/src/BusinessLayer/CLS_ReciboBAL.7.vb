' Builds and seals an electronic invoice that carries a payroll (nomina) complement, has it
' certified by a provider for CFDI configurations, and records the result. The single method loads
' the shared general configuration, the company data and the active certificate. It then reserves
' a folio inside a SQL transaction by inserting an invoice-control row, builds the comprobante
' from the operation, and passes it to CFDLib for sealing and then to the provider chosen by
' configuration. The returned data are copied into a CLS_ComprobanteInfo and saved, the folio is
' marked processed, and only then is the transaction committed. Failures roll the transaction
' back, are logged to the bitacora and are rethrown with the stack trace folded into the message.
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.Log
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.EVRERA
Imports LORVAVEX.EVRERA.BusinessLayer

Namespace BusinessLayer
Partial Public Class CLS_ReciboBAL

#Region "Timbrado CFD"

    ''' <summary>
    ''' CreateCfdWithLORVAVEXLibrary2: GENERA [CFD] ( POO )
    ''' </summary>
    ''' <param name="OperacionInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateCfdWithLorvavexLibrary2(ByVal operacionInfo As CLS_OperacionInfo, ByVal nomina As CFDLib.Entities.NominaEntity) As CLS_ComprobanteInfo
        ' Stays Nothing unless sealing produced a cfd; on success it is returned from inside the
        ' inner Try, so the Finally block still runs afterwards.
        Dim comprobanteInfo As CLS_ComprobanteInfo = Nothing
        ' Declared outside every Try so that the inner Catch can roll it back and the outer
        ' Finally can dispose it, whichever step fails.
        Dim command_ As CLS_SqlCommandWithTransaction = Nothing
        Dim cfdXml As String = String.Empty

        Try
            Dim comprobanteBAL As New CLS_ComprobanteBAL

            comprobanteBAL.ConnectionString = Me.ConnectionString

            ' The process working directory serves both as the temp path for the restored key file
            ' and as the folder for factura.xml, so both files land wherever the process was
            ' started.
            Dim strOCCurrent As String = Environment.CurrentDirectory

            ' Both flags are fixed at True here, so the invoice-control insert, the save to the
            ' comprobantes table, SetAsProcessed and the commit all take part in every successful
            ' run.
            Dim isCheckUsingFoliosInMinetra As Boolean = True
            Dim isMinetraComprobante As Boolean = True

            Dim operacionBAL As New CLS_OperacionBAL

            ' FechaFactura also selects the active certificate below, so the invoice date and the
            ' certificate lookup use the same value.
            operacionInfo.InvoiceDate = operacionInfo.FechaFactura

            Dim estuderConfig As CLS_EstuderConfigurationInfo = (New CLS_ClientConfiguration).GetConfig

            ' gGeneralConfig is shared state filled on first use; later calls reuse the cached
            ' instance instead of reloading it from the database.
            If gGeneralConfig Is Nothing Then
                Dim generalConfigBAL As New CLS_GeneralConfigBAL
                generalConfigBAL.ConnectionString = Me.ConnectionString
                gGeneralConfig = generalConfigBAL.LoadGeneralConfiguracion
            End If

            '------------------------------------------------------------------------------------
            'Cargamos datos de la compañia

            Dim companiaInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL With
                {
                    .ConnectionString = Me.ConnectionString
                }).GetCompaniaInfo

            ' Company data are required before anything else is touched, so this failure happens
            ' before any transaction is opened.
            If companiaInfo Is Nothing Then Throw New Exception("No existen datos de la compañia. Favor de revisar su configuración.")

            '--------------------------------

            'Cargamos Certificados
            Dim certificadoBAL As New CLS_CertificadoBAL With
                {
                    .ConnectionString = Me.ConnectionString,
                    .TempPath = strOCCurrent
                }

            ' The certificate is chosen by the invoice date rather than the current date.
            Dim certificadoInfo As CLS_CertificadoInfo = certificadoBAL.GetCertificadoActivo(operacionInfo.FechaFactura)

            If certificadoInfo Is Nothing Then Throw New Exception("No existen CERTIFICADOS disponibles para generar CFD. Favor de revisar sus certificados.")

            ' Writes the stored key back to a file under TempPath; ResultKeyFile is later handed
            ' to the generator as the key file path.
            certificadoInfo.ResultKeyFile = certificadoBAL.RestoreCertificadoFileFromDb(certificadoInfo)

            certificadoBAL.NotifyCertificateExpiration(certificadoInfo, estuderConfig)

            '----------------------------------------------------------------------------------------
            'Cargamos el folio correspondiente

            command_ = New CLS_SqlCommandWithTransaction(Me.ConnectionString)

            Dim serieBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_SerieBAL
            serieBAL.ConnectionString = Me.ConnectionString

            ' The serie is read through command_, inside the open transaction, so it is consistent
            ' with the control row inserted below.
            Dim serieInfo As CLS_SerieInfo = serieBAL.GetSerieFolio(operacionInfo.FolioSerie, operacionInfo.FolioNumber, command_, False)

            If serieInfo Is Nothing Then Throw New Exception($"La serie especificada en Operacion.FolioSerie no se encontró {operacionInfo.FolioSerie}.")

            Dim nextFolio As Integer

            ' An explicit folio wins over the serie counter; for example, FolioNumber 0 with serie
            ' NextFolio 151 uses 151, while FolioNumber 120 uses 120.
            If operacionInfo.FolioNumber > 0 Then
                'Utilizamos el folio especificado en operacionInfo.FolioNumber
                nextFolio = operacionInfo.FolioNumber
            Else
                nextFolio = serieInfo.NextFolio
            End If

            'Insertamos el control de facturación
            Dim invoiceControlBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.Interfaces.CLS_InvoiceControlBAL() With {.ConnectionString = Me.ConnectionString}

            ' The control row keyed by serie, folio and RFC is inserted within the transaction, so
            ' a rollback removes it and leaves the folio free again.
            If isCheckUsingFoliosInMinetra Then invoiceControlBAL.Insert(serieInfo.Serie, nextFolio, serieInfo.Rfc, command_)

            'definimos la configuración para este cfd
            Dim configurationEntity As New CFDLib.Entities.ConfiguracionEntity With {.CantidadDecimalesEnCFD = gGeneralConfig.NoDecimalesCFD, .HideExchangeRate = gGeneralConfig.HideExchangeRateXML, .SellarComprobante = True, .IdIntegrator = IIf(gGeneralConfig.CFDIEnProduccion, Decodifica_(gGeneralConfig.IdIntegrador), Decodifica_(gGeneralConfig.IdIntegrador))}
            With configurationEntity
                ' In production the connection values are decoded from general configuration;
                ' otherwise they come from values embedded here and decrypted with AES256_Decrypt.
                .Konesh_token = If(gGeneralConfig.CFDIEnProduccion, Decodifica_(gGeneralConfig.Konesh_token), CLS_Encryption.AES256_Decrypt("DQZFcED5pydUTGreuMZ3sw=="))
                .Konesh_cuenta = If(gGeneralConfig.CFDIEnProduccion, Decodifica_(gGeneralConfig.Konesh_cuenta), CLS_Encryption.AES256_Decrypt(""))
                .Konesh_usuario = If(gGeneralConfig.CFDIEnProduccion, Decodifica_(gGeneralConfig.Konesh_usuario), CLS_Encryption.AES256_Decrypt(""))
                .Konesh_password = If(gGeneralConfig.CFDIEnProduccion, Decodifica_(gGeneralConfig.Konesh_password), CLS_Encryption.AES256_Decrypt(""))
                ' Proxy settings come from the client configuration file, not from the database
                ' configuration.
                .IsProxy = estuderConfig.IsProxy
                .ProxyServer = estuderConfig.ProxyServer
                .ProxyPort = estuderConfig.ProxyPort
                .ProxyUser = estuderConfig.ProxyLogin
                .ProxyPassword = estuderConfig.ProxyPass
            End With

            'Si estamos en produccion, deben estar las credenciales de conexión con el PAC

            If gGeneralConfig.CFDIEnProduccion = True AndAlso gGeneralConfig.PSECFDI = CLS_GeneralConfigInfo.ePSECFDI.SolucionFactible Then

                Dim pacCredentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(gGeneralConfig.PSECFDI)

                If pacCredentials IsNot Nothing Then
                    configurationEntity.UsuarioPAC = pacCredentials.Username
                    configurationEntity.PasswordPAC = pacCredentials.Password
                Else
                    Throw New Exception("No se han configurado credenciales de conexión [PAC].")
                End If

            End If

            'Creamos la entidad Comprobante

            Dim certificado As New CFDLib.Entities.CertificadoEntity With
                {
                    .Active = certificadoInfo.Active,
                    .Data = certificadoInfo.Data,
                    .SerialNumber = certificadoInfo.SerialNumber,
                    .ValidFrom = certificadoInfo.ValidFrom,
                    .ValidTo = certificadoInfo.ValidTo,
                    .PrivateKeyLength = certificadoInfo.PrivateKeyLength
                }

            Dim comprobante As CFDLib.Entities.ComprobanteEntity
            ' NextFolio is the folio chosen above, not necessarily the serie counter, while the
            ' range limits come from the serie record.
            Dim folios As New CFDLib.Entities.FoliosEntity With
                {
                    .ApprovalNumber = serieInfo.ApprovalNumber,
                    .ApprovalYear = serieInfo.ApprovalYear,
                    .FirstFolio = serieInfo.FirstFolio,
                    .LastFolio = serieInfo.LastFolio,
                    .NextFolio = nextFolio,
                    .Rfc = serieInfo.Rfc,
                    .SerialKey = serieInfo.SerialKey,
                    .Serie = serieInfo.Serie
                }

            ' Example: with LastFolio 500, a chosen folio of 501 throws, and the inner rollback
            ' never runs because this line sits outside the inner Try.
            If folios.NextFolio > folios.LastFolio Then Throw New Exception($"No hay folios disponibles para la serie [{serieInfo.Serie}]. Favor de verificar su serie.")

            ' For two specific license serials the folio is replaced with NumeroOrden after the
            ' range check, so that number is never compared with LastFolio, while the control row
            ' still uses nextFolio.
            If EVRERA.GLOBAL.CONFIG.LicenseSerial.Trim = "CLNT-AAAA-0000-0001" Or EVRERA.GLOBAL.CONFIG.LicenseSerial.Trim = "CLNT-BBBB-0000-0002" Then folios.NextFolio = operacionInfo.NumeroOrden

            ' Builds the CFDLib comprobante from the operation and the company data, with Nothing
            ' as the third argument.
            comprobante = operacionBAL.Convert2Comprobante(operacionInfo, companiaInfo, Nothing)

            ' The payroll entity is attached either way; an existing complement keeps its other
            ' contents and only NominaEntity is overwritten.
            If comprobante.Complemento Is Nothing Then
                comprobante.Complemento = New CFDLib.Entities.ComplementoEntity
                comprobante.Complemento.NominaEntity = nomina
            Else
                comprobante.Complemento.NominaEntity = nomina
            End If

            ' Outside production, CFDI versions pass through ReplaceValuesTest before sealing, so
            ' test invoices are sealed with the replaced values.
            If gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFDI OrElse gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFDI_Minetra Then
                If Not gGeneralConfig.CFDIEnProduccion Then operacionBAL.ReplaceValuesTest(comprobante)
            End If

            Try

                Dim strResultKeyFile As String = certificadoInfo.ResultKeyFile

                ' Every call writes the generated XML to the same fixed file name in the working
                ' directory.
                Dim strResultXmlFile As String = String.Format("{0}\factura.xml", strOCCurrent)

                Dim cfd As CFDLib.Entities.CfdEntity = Nothing

                ' Both CFDI versions use the CFD3 generator; any other version falls back to the
                ' older CFD generator with the same arguments.
                Select Case gGeneralConfig.CFDVersion
                    Case CLS_GeneralConfigInfo.eCFDVersion.CFDI, CLS_GeneralConfigInfo.eCFDVersion.CFDI_Minetra
                        cfd = (New CFDLib.CFD3).GeneraFacturaEx(certificado, folios, comprobante, strResultKeyFile, strResultXmlFile, configurationEntity)
                    Case Else
                        cfd = (New CFDLib.CFD).GeneraFacturaEx(certificado, folios, comprobante, strResultKeyFile, strResultXmlFile, configurationEntity)
                End Select

                ' The cfd date is overwritten with the comprobante date so that both carry the
                ' same value from here on.
                cfd.Fecha = comprobante.Fecha
                If gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFDI Or gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFDI_Minetra Then

                    'Si tenemos CFD 3.2, PAC

                    Dim solucionfactible_cfd3 As New CFDLib.CFD3
                    ' Each provider branch fetches its own credentials and replaces cfd with the
                    ' certified result; the forwarding flag is True only when the configuration is
                    ' in production and SendCFDIToMinetra is set.
                    Select Case gGeneralConfig.PSECFDI
                        Case CLS_GeneralConfigInfo.ePSECFDI.EDICOM
                            Dim credentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.EDICOM)

                            cfd = solucionfactible_cfd3.CertifyInvoiceWithEdicom(comprobante, cfd, configurationEntity, credentials.Username, credentials.Password, gGeneralConfig.CFDIEnProduccion And gGeneralConfig.SendCFDIToMinetra, EVRERA.GLOBAL.CONFIG.LicenseCode, EVRERA.GLOBAL.CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.ECODEX
                            Dim credentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.ECODEX)

                            cfd = solucionfactible_cfd3.CertifyInvoiceWithEcodexEx(comprobante, cfd, configurationEntity, credentials.Username, credentials.Password, gGeneralConfig.CFDIEnProduccion And gGeneralConfig.SendCFDIToMinetra, EVRERA.GLOBAL.CONFIG.LicenseCode, EVRERA.GLOBAL.CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.Konesh
                            Dim credentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.Konesh)

                            cfd = solucionfactible_cfd3.CertifyInvoiceWithKonesh(comprobante, cfd, configurationEntity, credentials.Username, credentials.Password, gGeneralConfig.CFDIEnProduccion And gGeneralConfig.SendCFDIToMinetra, EVRERA.GLOBAL.CONFIG.LicenseCode, EVRERA.GLOBAL.CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.SolucionFactible
                            Dim credentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.SolucionFactible)

                            cfd = solucionfactible_cfd3.CertifyInvoiceWithSolucionFactible(comprobante, cfd, configurationEntity, credentials.Username, credentials.Password, gGeneralConfig.CFDIEnProduccion And gGeneralConfig.SendCFDIToMinetra, EVRERA.GLOBAL.CONFIG.LicenseCode, EVRERA.GLOBAL.CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.ComercioDigital
                            Dim credentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.ComercioDigital)

                            cfd = solucionfactible_cfd3.CertifyInvoiceWithComercioDigitalHTML(comprobante, cfd, configurationEntity, credentials.Username, credentials.Password, gGeneralConfig.CFDIEnProduccion And gGeneralConfig.SendCFDIToMinetra, EVRERA.GLOBAL.CONFIG.LicenseCode, EVRERA.GLOBAL.CONFIG.ProjectCode)
                        Case CLS_GeneralConfigInfo.ePSECFDI.InvoiceOne
                            Dim credentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(CLS_GeneralConfigInfo.ePSECFDI.InvoiceOne)

                            cfd = solucionfactible_cfd3.CertifyInvoiceWithInvoiceOne(comprobante, cfd, configurationEntity, credentials.Username, credentials.Password, gGeneralConfig.CFDIEnProduccion And gGeneralConfig.SendCFDIToMinetra, EVRERA.GLOBAL.CONFIG.LicenseCode, EVRERA.GLOBAL.CONFIG.ProjectCode)
                        Case Else
                            ' An unrecognised provider throws inside the inner Try, so the
                            ' transaction holding the control row is rolled back.
                            Throw New Exception("No se han configurado el PAC para " & gGeneralConfig.PSECFDI)
                    End Select

                End If

                ' A Nothing result from sealing or certification is turned into a retry message,
                ' which also triggers the rollback.
                If Not cfd Is Nothing Then

                    comprobanteInfo = New CLS_ComprobanteInfo
                    comprobanteInfo.CertificateSerialNumber = cfd.NoCertificado
                    comprobanteInfo.CFDXML = cfd.CFDXML.Trim
                    comprobanteInfo.DigitalSeal = cfd.Sello

                    comprobanteInfo.FolioApprovalNumber = cfd.ApprovalNumber
                    comprobanteInfo.FolioApprovalYear = cfd.ApprovalYear
                    comprobanteInfo.FolioSeries = cfd.Serie
                    comprobanteInfo.FolioNumber = cfd.Folio

                    comprobanteInfo.OriginalString = cfd.CadenaOriginal
                    comprobanteInfo.Version = cfd.Version
                    comprobanteInfo.InvoiceDate = comprobante.Fecha
                    comprobanteInfo.ReceptorRfc = comprobante.Receptor.RFC
                    comprobanteInfo.ReceptorName = comprobante.Receptor.Nombre
                    comprobanteInfo.EmisorRFC = comprobante.Emisor.RFC
                    comprobanteInfo.EmisorName = comprobante.Emisor.Nombre
                    comprobanteInfo.Email = operacionInfo.Receptor.Email
                    comprobanteInfo.SubTotal = operacionInfo.Subtotal
                    comprobanteInfo.Iva = operacionInfo.TotalIva
                    comprobanteInfo.Total = operacionInfo.TotalImporte
                    comprobanteInfo.IsCancelled = False
                    comprobanteInfo.IsSent = False
                    comprobanteInfo.OperationType = operacionInfo.TipoComprobante.TipoOperacion
                    comprobanteInfo.OperationBookId = serieInfo.BookId
                    comprobanteInfo.OperationId = operacionInfo.Id
                    comprobanteInfo.SerieId = serieInfo.Id
                    comprobanteInfo.Impresiones = operacionInfo.Impresiones
                    comprobanteInfo.IsEspecial = operacionInfo.IsEspecial
                    ' The comparison ignores case, so "contado" or "Contado" both mark the
                    ' comprobante as paid; any other payment condition leaves IsPaid False.
                    comprobanteInfo.IsPaid = String.Compare(operacionInfo.CondicionesPago, "CONTADO", True) = 0
                    comprobanteInfo.NumeroControl = operacionInfo.NumeroControl
                    comprobanteInfo.NumeroOrden = operacionInfo.NumeroOrden
                    comprobanteInfo.NumeroRemision = operacionInfo.NumeroRemision
                    comprobanteInfo.Moneda = operacionInfo.Moneda
                    comprobanteInfo.Paridad = operacionInfo.Paridad

                    ' AndAlso binds tighter than OrElse, so the TimbreFiscalDigital Nothing check
                    ' applies only to CFDI_Minetra, and for CFDI the UUID is read directly.
                    If gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFDI OrElse gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFDI_Minetra AndAlso cfd.TimbreFiscalDigital IsNot Nothing Then
                        comprobanteInfo.UUID = cfd.TimbreFiscalDigital.UUID
                        comprobanteInfo.FechaTimbrado = cfd.TimbreFiscalDigital.FechaTimbrado
                    End If

                    If isMinetraComprobante Then 'Guarda comprobante en depto de facturas

                        ' Save is not passed command_; a result of zero or less throws, and the
                        ' inner Catch then rolls back the control row.
                        If (New CLS_ComprobanteBAL With {.ConnectionString = Me.ConnectionString}).Save(comprobanteInfo, DateTime.MinValue) <= 0 Then
                            Throw New Exception(Message:=$"No se ha podido guardar en la tabla de comprobantes el folio: {nextFolio}{vbCrLf}Favor de hacer la importación del recibo.")
                        End If

                        ' Marking the folio processed inside the same transaction means it is
                        ' committed together with the control row inserted earlier.
                        If isCheckUsingFoliosInMinetra Then invoiceControlBAL.SetAsProcessed(serieInfo.Serie, nextFolio, serieInfo.Rfc, command_)

                        ' The commit happens only after the save and SetAsProcessed have both
                        ' succeeded; the Finally block disposes command_ again afterwards.
                        command_.CommitTransaction()
                        command_.Dispose()

                        ' The remaining-folio notice runs after the commit, using the folio just
                        ' consumed.
                        serieBAL.NotifyCantidadFolios(nextFolio, serieInfo, estuderConfig)

                    End If
                    Return comprobanteInfo
                Else
                    Throw New Exception("No se pudo generar [CFD] en este momento. Intente nuevamente.")
                End If

            Catch ex As Exception
                ' The rollback is attempted only when a transaction exists; errors from the
                ' rollback itself are swallowed so that the original exception is the one
                ' rethrown.
                If Not command_ Is Nothing Then
                    If command_.Transaction IsNot Nothing Then
                        Try
                            command_.RollBackTransaction()
                            command_.Dispose()
                        Catch ex_ As Exception

                        End Try
                    End If
                End If
                ' Passes the same exception object on to the outer handler, which logs it and
                ' wraps it.
                Throw ex
            End Try

        Catch ex As Exception

            ' Any error from any step, including those raised before the inner Try, ends up here.
            Dim bitacoraBAL As New CLS_Bitacora

            Try
                ' Logging uses id 1 and the error-in-application type; a failure to log is ignored
                ' so that it cannot hide the original error.
                bitacoraBAL.PushBitacora(1, CLS_BitacoraInfo.eType.ErrorEnAplicacion, ex.Message)
            Catch ex_ As Exception
            End Try

            ' Callers receive one flattened message holding the method name, the message and the
            ' stack trace, with the original exception not attached as InnerException.
            Throw New Exception(String.Format("CreateCfdWithLORVAVEXLibrary2: {0} {1}", ex.Message, ex.StackTrace))

        Finally

            ' Runs on every path, including after a successful commit, so command_ is always
            ' disposed and cleared before the method exits.
            If Not command_ Is Nothing Then
                command_.Dispose()
                command_ = Nothing
            End If

        End Try
    End Function

#End Region

End Class
End Namespace
