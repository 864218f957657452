' Imports a stamped CFDI 3.2 invoice into this project's books. The deserialized Comprobante and
' the path of its XML file go in, and a saved CLS_ComprobanteInfo carrying its new Id comes out.
' The code first checks that the issuer RFC matches the current company. It then maps the document
' into a CLS_OperacionInfo, covering header, branch, customer, taxes and lines, and uses that
' object to resolve the operation type "R", the registered serie and its folio counter. A second
' object, CLS_ComprobanteInfo, takes the raw XML with any Addenda removed, the original string and
' the stamp data, and is saved before the serie's folio counter is written back.
Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.LOGIC.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.Interfaces
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports System.IO.Directory

Namespace BusinessLayer
Partial Public Class CLS_ImportXml2ReciboBAL

    ''' <summary>
    ''' Declared without an As clause, so the return type is Object and callers receive the saved
    ''' CLS_ComprobanteInfo as Object. The object supplies the field values, while the file at
    ''' XMLPath is reread for the stamp, the stored XML and the original string, so both must
    ''' describe the same document.
    ''' </summary>
    Private Function CreateComprobante(ByVal Comprobante As Facturak.EntityObjects.cfdv3_2.Comprobante, ByVal XMLPath As String)
        Try
            If Not String.IsNullOrEmpty(XMLPath) Then
                If Comprobante IsNot Nothing Then
                    Dim TipoComprobante As CLS_TipoComprobanteInfo = Nothing
                    Dim CFDCompania As CLS_CompaniaBAL
                    CFDCompania = New CLS_CompaniaBAL
                    ' String.Compare without options is case-sensitive, so an RFC that differs
                    ' only in letter case is rejected too. A missing Emisor raises a
                    ' NullReferenceException here, which the Catch block rewraps.
                    If String.Compare(CFDCompania.GetCompaniaInfo.Rfc, Comprobante.Emisor.rfc) <> 0 Then
                        Throw New Exception("Este comprobante no fue emitido para esta empresa.")
                    Else
                        Dim XML As String
                        XML = CLS_FileAccess.ReadTextFile(XMLPath)
                        Dim Series As CLS_SerieBAL = New CLS_SerieBAL() With {.ConnectionString = SystemConnectionString}
                        ' Iva accumulates every transferred tax amount, whatever its kind. For
                        ' example, traslados of 160.00 and 8.00 give 168.00. This sum later
                        ' becomes both TotalIva and the stored Iva.
                        Dim Iva As Decimal = 0.0
                        If Comprobante.Impuestos IsNot Nothing Then
                            If Comprobante.Impuestos.Traslados IsNot Nothing Then
                                If Comprobante.Impuestos.Traslados.Count > 0 Then

                                    For iImpuestoG = 0 To Comprobante.Impuestos.Traslados.Count - 1
                                        Iva += Comprobante.Impuestos.Traslados(iImpuestoG).importe
                                    Next
                                End If
                            End If
                        End If

                        Dim ReciboReglamentaria As CLS_OperacionInfo
                        ' Normalising a missing serie to an empty string means the IIf checks and
                        ' the serie lookup below never see Nothing. A document without a serie is
                        ' therefore looked up under the empty serie.
                        If Comprobante.serie Is Nothing Then
                            Comprobante.serie = String.Empty
                        End If

                        ReciboReglamentaria = New CLS_OperacionInfo()
                        With ReciboReglamentaria
                            .FolioNumber = Comprobante.folio
                            .FolioSerie = IIf(Comprobante.serie IsNot Nothing, Comprobante.serie, "")
                            .FechaFactura = Comprobante.fecha
                            .FormaPago = Comprobante.formaDePago
                            .CondicionesPago = Comprobante.condicionesDePago
                            .MetodoPago = Comprobante.metodoDePago
                            .MotivoDescuento = Comprobante.motivoDescuento
                            ' "PESOS" survives only when the document has no Moneda attribute,
                            ' whereas the stored comprobante defaults to "MXN" instead.
                            .Moneda = "PESOS"
                            Dim MyFacturaHandler As CFDLib.Bussines.FacturaHandler
                            MyFacturaHandler = New CFDLib.Bussines.FacturaHandler
                            Dim MyTimbre As CFDLib.Entities.TimbreFiscalDigitalEntity
                            ' The UUID and stamping date are parsed from the raw XML text read
                            ' above, not taken from the deserialized object.
                            MyTimbre = MyFacturaHandler.GetTimbreFiscalDigital(XML)
                            .UUID = MyTimbre.UUID
                            .FechaTimbrado = MyTimbre.FechaTimbrado

                            If Comprobante.Moneda IsNot Nothing Then .Moneda = Comprobante.Moneda
                            ' Val reads the numeric text, so TipoCambio "13.25" gives Paridad
                            ' 13.25. If Paridad is still 0 afterwards, for example because
                            ' TipoCambio is absent or non-numeric, the next check sets it to 1.0.
                            If Comprobante.TipoCambio IsNot Nothing AndAlso IsNumeric(Comprobante.TipoCambio) Then .Paridad = Val(Comprobante.TipoCambio)
                            If .Paridad = 0D Then
                                .Paridad = 1.0
                            End If
                            .UUID = MyTimbre.UUID
                            ' NumeroControl is the UUID rendered as text. Order and remision
                            ' numbers are set to zero because the imported document supplies
                            ' neither.
                            .NumeroControl = String.Format("{0}", .UUID)
                            .NumeroOrden = 0
                            .NumeroRemision = 0
                            If Comprobante.serie IsNot Nothing Then .FolioSerie = Comprobante.serie
                            If Comprobante.folio IsNot Nothing Then .FolioNumber = Comprobante.folio
                            .InvoiceDate = Comprobante.fecha
                            Dim oSucursal As CLS_SurcursalInfo = New CLS_SurcursalInfo()
                            ' The branch address comes from Emisor.ExpedidoEn. A document without
                            ' that element throws a NullReferenceException on these lines, and the
                            ' Catch block rewraps it.
                            .Sucursal.Nombre = ""
                            .Sucursal.Calle = Comprobante.Emisor.ExpedidoEn.calle
                            .Sucursal.CodigoPostal = Comprobante.Emisor.ExpedidoEn.codigoPostal
                            .Sucursal.Colonia = Comprobante.Emisor.ExpedidoEn.colonia
                            .Sucursal.Estado = Comprobante.Emisor.ExpedidoEn.estado
                            .Sucursal.Localidad = Comprobante.Emisor.ExpedidoEn.localidad
                            .Sucursal.Municipio = Comprobante.Emisor.ExpedidoEn.municipio
                            .Sucursal.NoExterior = Comprobante.Emisor.ExpedidoEn.noExterior
                            .Sucursal.NoInterior = Comprobante.Emisor.ExpedidoEn.noInterior
                            .Sucursal.Pais = Comprobante.Emisor.ExpedidoEn.pais
                            .Sucursal.Referencia = Comprobante.Emisor.ExpedidoEn.referencia

                            ' Receptor is first filled from the issuer's data, and the block
                            ' starting below overwrites each of these fields with the actual
                            ' receiver's values. These lines still require Emisor.DomicilioFiscal
                            ' to be present, otherwise they throw.
                            .Receptor.ClaveCliente = ""
                            .Receptor.Rfc = Comprobante.Emisor.rfc
                            .Receptor.NombreComercial = Comprobante.Emisor.nombre
                            .Receptor.RazonSocial = Comprobante.Emisor.nombre
                            .Receptor.DomicilioFical.Calle = Comprobante.Emisor.DomicilioFiscal.calle
                            .Receptor.DomicilioFical.noExterior = Comprobante.Emisor.DomicilioFiscal.noExterior
                            .Receptor.DomicilioFical.noInterior = Comprobante.Emisor.DomicilioFiscal.noInterior
                            .Receptor.DomicilioFical.Referencia = Comprobante.Emisor.DomicilioFiscal.referencia
                            .Receptor.DomicilioFical.Colonia = Comprobante.Emisor.DomicilioFiscal.colonia
                            .Receptor.DomicilioFical.Localidad = Comprobante.Emisor.DomicilioFiscal.localidad
                            .Receptor.DomicilioFical.Municipio = Comprobante.Emisor.DomicilioFiscal.municipio
                            .Receptor.DomicilioFical.Estado = Comprobante.Emisor.DomicilioFiscal.estado
                            .Receptor.DomicilioFical.Pais = Comprobante.Emisor.DomicilioFiscal.pais
                            .Receptor.DomicilioFical.CodigoPostal = Comprobante.Emisor.DomicilioFiscal.codigoPostal
                            .Receptor.Email = ""

                            .EntregarA.NombreComercial = ""
                            .EntregarA.RazonSocial = ""

                            .EntregarA.DomicilioFical.Colonia = ""
                            .EntregarA.DomicilioFical.Estado = ""

                            ' The receiver's data is what remains in Receptor. Receptor.Domicilio
                            ' must exist, or a NullReferenceException is raised and rewrapped.
                            .Receptor.ClaveCliente = ""
                            .Receptor.Rfc = Comprobante.Receptor.rfc
                            .Receptor.NombreComercial = Comprobante.Receptor.nombre
                            .Receptor.RazonSocial = Comprobante.Receptor.nombre
                            .Receptor.DomicilioFical.Calle = Comprobante.Receptor.Domicilio.calle
                            .Receptor.DomicilioFical.noExterior = Comprobante.Receptor.Domicilio.noExterior
                            .Receptor.DomicilioFical.noInterior = Comprobante.Receptor.Domicilio.noInterior
                            .Receptor.DomicilioFical.Referencia = Comprobante.Receptor.Domicilio.referencia
                            .Receptor.DomicilioFical.Colonia = Comprobante.Receptor.Domicilio.colonia
                            .Receptor.DomicilioFical.Localidad = Comprobante.Receptor.Domicilio.localidad
                            .Receptor.DomicilioFical.Municipio = Comprobante.Receptor.Domicilio.municipio
                            .Receptor.DomicilioFical.Estado = Comprobante.Receptor.Domicilio.estado
                            .Receptor.DomicilioFical.Pais = Comprobante.Receptor.Domicilio.pais
                            .Receptor.DomicilioFical.CodigoPostal = Comprobante.Receptor.Domicilio.codigoPostal
                            .Receptor.Email = ""

                            .EntregarA.NombreComercial = ""
                            .EntregarA.RazonSocial = ""

                            .EntregarA.DomicilioFical.Colonia = ""
                            .EntregarA.DomicilioFical.Estado = ""

                            .Subtotal = Comprobante.subTotal
                            .DescuentoPorciento = 0D
                            .DescuentoImporte = Comprobante.descuento

                            ' Retentions are read late-bound as Object, so impuesto and importe
                            ' are resolved at run time. A code that converts to 0 adds to
                            ' IsrRetenido, and any other code adds to IvaRetenido. For example,
                            ' (0, 100.00) and (1, 106.67) give ISR 100.00 and IVA 106.67.
                            If Comprobante.Impuestos IsNot Nothing Then
                                If Comprobante.Impuestos.Retenciones IsNot Nothing Then
                                    If Comprobante.Impuestos.Retenciones.Count > 0 Then
                                        For Each Retencion As Object In Comprobante.Impuestos.Retenciones
                                            If CInt(Retencion.impuesto) = 0 Then
                                                .IsrRetenido += Retencion.importe
                                            Else
                                                .IvaRetenido += Retencion.importe
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            If Comprobante.Impuestos IsNot Nothing Then
                                If Comprobante.Impuestos.Traslados IsNot Nothing Then
                                    If Comprobante.Impuestos.Traslados.Count > 0 Then
                                        ' Only the first traslado's rate is kept as TasaIva, while
                                        ' Iva above summed every traslado.
                                        .TasaIva = Comprobante.Impuestos.Traslados(0).tasa
                                    End If
                                End If
                            End If

                            .TotalIva = Iva
                            .TotalImporte = Comprobante.total

                            If Comprobante.Conceptos IsNot Nothing Then
                                If Comprobante.Conceptos.Count > 0 Then
                                    ' Each concepto becomes one detail line, copied field by field
                                    ' through late binding. No list is created here, so Detalle
                                    ' must already exist on the new CLS_OperacionInfo.
                                    For Each CDetalle As Object In Comprobante.Conceptos
                                        Dim ODetalle As New CLS_OperacionDetalleInfo
                                        ODetalle.Cantidad = CDetalle.cantidad
                                        ODetalle.Descripcion = CDetalle.descripcion
                                        ODetalle.Importe = CDetalle.importe
                                        ODetalle.Codigo = CDetalle.noIdentificacion
                                        ODetalle.Unidades = CDetalle.unidad
                                        ODetalle.ValorUnitario = CDetalle.valorUnitario
                                        .Detalle.Add(ODetalle)
                                    Next
                                End If
                            End If
                        End With
                        ' The operation type is looked up by clave "R". Its Descripcion is then
                        ' set to "R" on that same returned object, so TipoComprobante and
                        ' ReciboReglamentaria.TipoComprobante are one reference. A lookup
                        ' returning Nothing makes the next assignment throw.
                        TipoComprobante = New CLS_TipoComprobanteBAL() With {.ConnectionString = SystemConnectionString}.GetTipoComprobanteByClave("R")
                        ReciboReglamentaria.TipoComprobante = TipoComprobante
                        ReciboReglamentaria.TipoComprobante.Descripcion = "R"
                        ' The serie must already be registered, otherwise the exception below
                        ' names it. A found serie supplies the BookId and marks the operation as
                        ' generated.
                        ReciboReglamentaria.Serie = Series.GetSeriesBySerie(Comprobante.serie)
                        If ReciboReglamentaria.Serie IsNot Nothing Then
                            ReciboReglamentaria.BookId = ReciboReglamentaria.Serie.BookId
                            ReciboReglamentaria.IsGenerated = True
                            If IsNumeric(Comprobante.folio) Then
                                ' The folio counter only moves forward. With NextFolio 120, folio
                                ' "125" sets it to 125, while "90" or "A12" leave it at 120. The
                                ' new value is persisted only after the save below succeeds.
                                If CDbl(Comprobante.folio) > ReciboReglamentaria.Serie.NextFolio Then
                                    ReciboReglamentaria.Serie.NextFolio = Comprobante.folio
                                End If
                            End If
                        Else
                            Throw New Exception($"No se encuentra registrada la serie {Comprobante.serie} en este proyecto")
                        End If
                        Dim CFDComprobante As CLS_ComprobanteInfo
                        CFDComprobante = New CLS_ComprobanteInfo
                        Dim ImportCFDBAL As CLS_ImportCFDBAL
                        ImportCFDBAL = New CLS_ImportCFDBAL
                        With CFDComprobante
                            .CertificateSerialNumber = Comprobante.noCertificado
                            .CFDXML = XML
                            ' Contains("<Addenda>") matches only an opening tag without
                            ' attributes, but IndexOf("<Addenda") finds the first tag start.
                            ' Adding the 9 characters of "/Addenda>" to its last position points
                            ' just past the closing '>'. For "<a/><Addenda>x</Addenda></c>", the
                            ' start is 4 and the end is 24, so Remove(4, 20) leaves "<a/></c>".
                            If .CFDXML.Contains("<Addenda>") Then
                                Dim iPosAddenda As Integer = .CFDXML.IndexOf("<Addenda")
                                Dim IPosFinAddenda As Integer
                                If .CFDXML.Contains("/Addenda>") Then
                                    IPosFinAddenda = .CFDXML.LastIndexOf("/Addenda>") + 9
                                Else
                                    ' For a self-closing "Addenda />", adding its 10 characters
                                    ' gives the end position instead.
                                    IPosFinAddenda = .CFDXML.LastIndexOf("Addenda />") + 10
                                End If

                                .CFDXML = .CFDXML.Remove(iPosAddenda, IPosFinAddenda - iPosAddenda)
                            ' The cfdi-prefixed form is checked only when the unprefixed opening
                            ' tag is absent. The value 14 is the length of "/cfdi:Addenda>", so
                            ' the removal again ends just past the last closing tag.
                            ElseIf .CFDXML.Contains("<cfdi:Addenda>") Then
                                Dim iPosAddenda As Integer = .CFDXML.IndexOf("<cfdi:Addenda")
                                Dim IPosFinAddenda As Integer
                                If .CFDXML.Contains("/cfdi:Addenda>") Then
                                    IPosFinAddenda = .CFDXML.LastIndexOf("/cfdi:Addenda>") + 14
                                Else
                                    IPosFinAddenda = .CFDXML.LastIndexOf("Addenda />") + 10
                                End If

                                .CFDXML = .CFDXML.Remove(iPosAddenda, IPosFinAddenda - iPosAddenda)
                            End If
                            .DigitalSeal = Comprobante.sello
                            Dim MyRandom As Integer
                            ' Random.Next(1, 999) returns 1 to 998, and that same number is passed
                            ' to GetOriginalString below.
                            MyRandom = New Random().Next(1, 999)
                            Dim CFDSerie As String = String.Format("{0}{1}", Format(Now, "yyyyMMddHHmmss"), MyRandom)
                            CFDSerie = Comprobante.Emisor.rfc & CFDSerie
                            ' The original string is built from the file at XMLPath, not from
                            ' CFDXML with the Addenda stripped.
                            .OriginalString = ImportCFDBAL.GetOriginalString(XMLPath, MyRandom)
                            .FechaTimbrado = ReciboReglamentaria.FechaTimbrado
                            .UUID = ReciboReglamentaria.UUID
                            .FolioSeries = IIf(Comprobante.serie IsNot Nothing, Comprobante.serie, "")
                            .FolioNumber = Comprobante.folio
                            .Version = Comprobante.version
                            .InvoiceDate = Comprobante.fecha
                            .EmisorRFC = Comprobante.Emisor.rfc
                            .EmisorName = Comprobante.Emisor.nombre
                            .ReceptorRfc = Comprobante.Receptor.rfc
                            .ReceptorName = Comprobante.Receptor.nombre
                            .SubTotal = Comprobante.subTotal
                            .TasaIVA = ReciboReglamentaria.TasaIva
                            If Comprobante.Impuestos IsNot Nothing Then .Iva = Comprobante.Impuestos.totalImpuestosTrasladados
                            .Total = Comprobante.total
                            ' This overwrites the totalImpuestosTrasladados value assigned above,
                            ' so the stored Iva is the sum of the traslado amounts.
                            .Iva = Iva
                            ' A Moneda that is Nothing or empty is stored as "MXN".
                            .Moneda = IIf(Comprobante.Moneda IsNot Nothing AndAlso Comprobante.Moneda <> String.Empty, Comprobante.Moneda, "MXN")
                            .IsCancelled = False
                            .IsSent = False
                            ' Serie is non-null here because a missing serie already threw.
                            ' TipoComprobante.Id requires the "R" lookup to have returned an
                            ' object.
                            .SerieId = ReciboReglamentaria.Serie.Id
                            .OperationType = TipoComprobante.Id
                        End With

                        ' The comprobante is saved first and the folio counter second. A failed
                        ' save therefore leaves the counter untouched, while a failure in
                        ' SetNextFolioTo still leaves the saved row behind. The returned Id is
                        ' copied onto the object afterwards.
                        Dim Id As Integer = New CLS_ComprobanteBAL() With {.ConnectionString = SystemConnectionString}.Save(CFDComprobante, Date.MinValue)
                        Series.SetNextFolioTo(ReciboReglamentaria.Serie, ReciboReglamentaria.Serie.NextFolio)
                        CFDComprobante.Id = Id
                        Return CFDComprobante

                    End If
                Else
                    Throw New Exception("No recibí los parámetros para ejecutar esta función.")
                End If
            Else
                Throw New Exception("No recibí los parámetros necesarios para ejecutar esta función.")
            End If
        Catch ex As Exception
            Dim Message As String
            ' The label text is fixed and the original exception is not attached as
            ' InnerException. Callers get a plain Exception whose message combines the original
            ' message and stack trace, which is also written to the console.
            Message = String.Format("CLS_ImportCFDBAL.ImportCFD: {0} {1} {2}", ex.Message, vbCrLf, ex.StackTrace)
            Console.WriteLine(Message)
            Throw New Exception(Message)

        End Try
    End Function

End Class
End Namespace
