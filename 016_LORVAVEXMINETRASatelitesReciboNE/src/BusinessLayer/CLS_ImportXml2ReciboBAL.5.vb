' Imports one nómina CFDI XML into the receipts book. CreateRecibosBookDataSet_40 first calls
' CreateComprobante33, which checks the issuer RFC against the company and builds and saves a
' comprobante record. It also advances the series folio. Each deduction, perception, overtime
' entry, disability and other payment of the Nomina complement then becomes one row of a book
' dataset, tagged by TipoMovimiento and linked to the saved comprobante by its Id and
' ComprobanteBookId. GetOriginalString builds the original string by writing an embedded XSLT
' resource to a temporary folder, transforming the XML with it, and cleaning the result through
' ReadTextFile and CadenaEscape. Failures are rethrown as new exceptions whose message carries a
' method-name prefix.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports CFDLib.Bussines
Imports CFDLib.Entities
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks

Namespace BusinessLayer
    Partial Public Class CLS_ImportXml2ReciboBAL
        ''' <summary>
        ''' Returns the transformed original string for the XML at XMLPath. numrnd is only used,
        ''' together with a timestamp to the second, to make the temporary file names distinct. An
        ''' empty or missing path throws. Every failure, including that one, is printed to the
        ''' console and rethrown with the GetOriginalString prefix.
        ''' </summary>
        Private Function GetOriginalString(ByVal XMLPath As String, numrnd As Integer) As String
            Dim sReturn As String
            ' Temporary stylesheet and output files go to an eFactTMP folder under the process's
            ' current directory, so their location follows whatever the working directory is at
            ' call time.
            Dim defaultCadenaPath As String = Path.Combine(System.Environment.CurrentDirectory, "eFactTMP")
            Try
                Dim xmlDoc As XmlDocument
                Dim xmlstr As String
                If Not (String.IsNullOrEmpty(XMLPath)) AndAlso File.Exists(XMLPath) Then
                    Using sr As New StreamReader(XMLPath, System.Text.Encoding.UTF8)
                        xmlstr = sr.ReadToEnd()
                    End Using

                    ' StreamReader's UTF-8 decoder puts this character in place of byte sequences
                    ' that are not valid UTF-8. Finding it means the file is read a second time
                    ' with Encoding.Default. A file that really contains this character is re-read
                    ' the same way.
                    If InStr(xmlstr, "�") <> 0 Then
                        Using sr As New StreamReader(XMLPath, System.Text.Encoding.Default)
                            xmlstr = sr.ReadToEnd()
                        End Using
                    End If
                Else
                    Throw New System.Exception("Archivo especificado incorrecto.")
                End If

                xmlDoc = New XmlDocument()
                ' LoadXml throws on text that is not well-formed XML, so such a file fails here,
                ' before any temporary file is written.
                xmlDoc.LoadXml(xmlstr)
                Dim version = New FacturaHandler().GetDocumentAttribute(xmlDoc, "version")
                If Not IO.Directory.Exists(defaultCadenaPath) Then
                    IO.Directory.CreateDirectory(defaultCadenaPath)
                End If

                ' The stylesheet is written from the cadenaoriginal_3_2 resource to a new file on
                ' every call, named from the current second plus numrnd. Two calls in the same
                ' second with the same numrnd produce the same name.
                Dim sXsltPath As String = Path.Combine(defaultCadenaPath, String.Format("cadena{0}{1}.xslt", Format(Now, "yyyyMMddHHmmss"), numrnd))
                Dim sXmlCadena As String
                EVRERA.BusinessLayer.CLS_FileAccess.WriteTextFile(sXsltPath, My.Resources.cadenaoriginal_3_2)


                ' The output name calls Now separately, so its timestamp can be one second later
                ' than the stylesheet's name.
                sXmlCadena = Path.Combine(defaultCadenaPath, String.Format("cadoriginal{0}{1}.txt", Format(Now, "yyyyMMddHHmmss"), numrnd))
                ' The transform reads the already decoded string, re-encoded as UTF-8, rather than
                ' the file itself, so the encoding fallback above also governs what the stylesheet
                ' sees.
                Dim stream As New MemoryStream(Encoding.UTF8.GetBytes(xmlstr))
                Dim XPDoc As New XPathDocument(stream)

                Dim xt As New Xsl.XslCompiledTransform
                Dim xw As XmlTextWriter
                xw = New XmlTextWriter(sXmlCadena, System.Text.Encoding.UTF8)

                ' Load compiles the stylesheet from the file just written, so that write must
                ' finish first.
                xt.Load(sXsltPath)
                xt.Transform(XPDoc, Nothing, xw)
                ' The writer must be closed before ReadTextFile opens the output, otherwise
                ' buffered text may not yet be on disk.
                xw.Close()
                ' ReadTextFile collapses runs of spaces in the transform output. CadenaEscape then
                ' turns the entity references emitted by the XmlTextWriter back into plain
                ' characters.
                Dim sCad As String = ReadTextFile(sXmlCadena)
                sCad = CadenaEscape(sCad)

                ' The cleaned string overwrites the output file as UTF-8, so the file on disk
                ' matches the returned value.
                EVRERA.BusinessLayer.CLS_FileAccess.WriteFile(sXmlCadena, New UTF8Encoding().GetBytes(sCad))

                sReturn = sCad
            Catch ex As Exception
                Dim Msg As String = String.Format("CLS_ComprobanteBAL.GetOriginalString: {0}", ex.Message)
                System.Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
            Return sReturn
        End Function
        ''' <summary>
        ''' Reads a text file with the same UTF-8, then Encoding.Default, fallback as
        ''' GetOriginalString and normalizes spaces before returning it. An empty or missing file
        ''' name throws. Every error is rethrown with a CLS_FileAccess.ReadTextFile prefix.
        ''' </summary>
        Public Function ReadTextFile(FileName As String, Optional Encoding As System.Text.Encoding = Nothing) As String
            Dim sReturn As String
            Try
                If Not (String.IsNullOrEmpty(FileName)) AndAlso File.Exists(FileName) Then
                    Dim fileContent As String
                    Using sr As New StreamReader(FileName, System.Text.Encoding.UTF8)
                        fileContent = sr.ReadToEnd()
                    End Using


                    If InStr(fileContent, "�") <> 0 Then
                        Using sr As New StreamReader(FileName, System.Text.Encoding.Default)
                            fileContent = sr.ReadToEnd()
                        End Using
                    End If

                    'Se realizan varios pasos para quitar espacios en blanco innecesarios.

                    'elimina espacios consecutivos
                    While fileContent.Contains("  ")
                        ' Replace works on non-overlapping pairs, so one pass can leave doubles
                        ' behind. Five spaces become three, then two, then one, which is why this
                        ' repeats until none remain.
                        fileContent = fileContent.Replace("  ", " ")
                    End While

                    'elimina espacios entre el cierre de un tag y su valor y entre la apertura de un tag y su valor
                    While fileContent.Contains(" " & Chr(34) & " ")
                        ' Only a space before a quote that is itself followed by a space is
                        ' dropped, so a " b becomes a" b. Removing one space can create a new
                        ' match, so the loop repeats. It ends because each pass shortens the text.
                        fileContent = fileContent.Replace(" " & Chr(34) & " ", Chr(34) & " ")
                    End While

                    sReturn = fileContent
                Else
                    Throw New System.Exception("Archivo especificado incorrecto.")
                End If
            Catch ex As Exception
                Throw New System.Exception(String.Format("CLS_FileAccess.ReadTextFile: {0}", ex.Message))
            End Try
            Return sReturn
        End Function
        ''' <summary>
        ''' Turns the five predefined XML entity references back into their characters with VB
        ''' Replace, which matches case-sensitively by default. Any other entity, such as a numeric
        ''' character reference, is left as it is.
        ''' </summary>
        Private Function CadenaEscape(Cadena As String) As String
            ' Entities are decoded in this order, so "&amp;" becomes "&" after the quote entities
            ' but before "&lt;" and "&gt;". Text like "&amp;lt;" therefore ends up as "<", and
            ' reordering these lines changes what doubly escaped text turns into.
            Cadena = Replace(Cadena, "&apos;", "'")
            Cadena = Replace(Cadena, "&quot;", Chr(34))
            Cadena = Replace(Cadena, "&amp;", "&")
            Cadena = Replace(Cadena, "&lt;", "<")
            Cadena = Replace(Cadena, "&gt;", ">")

            Return Cadena
        End Function
        ''' <summary>
        ''' Saves the comprobante through CreateComprobante33, then writes one book row per nómina
        ''' item and returns the number of rows built. For example, two deductions, one perception
        ''' with two overtime entries and one other payment give the rows D, D, P, H, H, O, six in
        ''' all. A nómina with none of these items still saves the comprobante and returns 0.
        ''' </summary>
        Private Function CreateRecibosBookDataSet_40(ByVal Comprobante As CFDlibSerializer.Entities.Cfd40.Comprobante, ByVal Nomina As CFDLib.Entities.Complementos.Nomina12.NominaEntity, ByVal FilePath As String, IdBitacora As Integer) As Integer

            Dim RecibosBookDS As CLS_BookDataset
            Try

                ' Rows are only collected in HeaderTable here and reach storage at the single
                ' Update call at the end.
                RecibosBookDS = New CLS_BookDataset(Me.BookName, "1>2")

                ' The comprobante is saved before any row is built, so its Id and
                ' ComprobanteBookId can be copied into every row. A failure after this point
                ' leaves the saved comprobante in place.
                Dim CIE As Facturak.CLS_ComprobanteInfo = CreateComprobante33(Comprobante, FilePath)

                'Recibos por deducción.
                If Nomina.Deducciones IsNot Nothing AndAlso Nomina.Deducciones.Deducciones.Count > 0 Then
                    For Each deduccion As CFDLib.Entities.Complementos.Nomina12.DeduccionEntity In Nomina.Deducciones.Deducciones
                        Dim row As DataRow = RecibosBookDS.HeaderTable.NewRow()
                        ' Each row starts from what FillRowInfo33_40 returns for a new HeaderTable
                        ' row, the comprobante, the nómina and IdBitacora. The loop then sets only
                        ' the movement-specific columns.
                        row = FillRowInfo33_40(Comprobante, Nomina, RecibosBookDS.HeaderTable.NewRow(), IdBitacora)
                        row.Item("TipoMovimiento") = "D"
                        row.Item("TipoPercepcion_Deduccion") = deduccion.TipoDeduccion
                        row.Item("Concepto") = deduccion.Concepto
                        row.Item("Clave") = deduccion.Clave
                        ' A deduction has a single Importe. It is stored as the taxed amount, and
                        ' the exempt amount is set to 0.
                        row.Item("ImporteExento") = 0
                        row.Item("ImporteGravado") = deduccion.Importe
                        row.Item("ComprobanteBookId") = CIE.ComprobanteBookId
                        row.Item("ComprobanteId") = CIE.Id
                        row.Item("Procesado") = Procesado
                        RecibosBookDS.HeaderTable.Rows.Add(row)
                    Next
                End If
                'Recibos por percepción.
                If Nomina.Percepciones IsNot Nothing AndAlso Nomina.Percepciones.Percepciones.Count > 0 Then
                    For Each percepcion As CFDLib.Entities.Complementos.Nomina12.PercepcionEntity In Nomina.Percepciones.Percepciones
                        Dim rowPercepciones As DataRow = RecibosBookDS.HeaderTable.NewRow()
                        rowPercepciones = FillRowInfo33_40(Comprobante, Nomina, RecibosBookDS.HeaderTable.NewRow(), IdBitacora)
                        rowPercepciones.Item("TipoMovimiento") = "P"
                        rowPercepciones.Item("TipoPercepcion_Deduccion") = percepcion.TipoPercepcion
                        rowPercepciones.Item("Concepto") = percepcion.Concepto
                        rowPercepciones.Item("Clave") = percepcion.Clave
                        rowPercepciones.Item("ImporteExento") = percepcion.ImporteExento
                        rowPercepciones.Item("ImporteGravado") = percepcion.ImporteGravado
                        rowPercepciones.Item("ComprobanteBookId") = CIE.ComprobanteBookId
                        rowPercepciones.Item("ComprobanteId") = CIE.Id
                        rowPercepciones.Item("Procesado") = Procesado
                        ' The perception row is added before its overtime rows, so each H row
                        ' follows its parent P row in the table.
                        RecibosBookDS.HeaderTable.Rows.Add(rowPercepciones)
                        'Horas extra.
                        If percepcion.HorasExtra IsNot Nothing AndAlso percepcion.HorasExtra.Count > 0 Then
                            For Each percHoraExtra As CFDLib.Entities.Complementos.Nomina12.HorasExtraEntity In percepcion.HorasExtra
                                ' Overtime rows reuse the rowPercepciones variable. The loop does
                                ' not set Clave or Concepto on them.
                                rowPercepciones = FillRowInfo33_40(Comprobante, Nomina, RecibosBookDS.HeaderTable.NewRow(), IdBitacora)
                                rowPercepciones.Item("TipoMovimiento") = "H"
                                rowPercepciones.Item("DiasHorasExtra") = percHoraExtra.Dias
                                rowPercepciones.Item("HorasExtra") = percHoraExtra.HorasExtra
                                rowPercepciones.Item("ImportePagadoHorasExtra") = percHoraExtra.ImportePagado
                                rowPercepciones.Item("TipoHorasExtra") = percHoraExtra.TipoHoras
                                rowPercepciones.Item("ComprobanteBookId") = CIE.ComprobanteBookId
                                rowPercepciones.Item("ComprobanteId") = CIE.Id
                                rowPercepciones.Item("Procesado") = Procesado
                                RecibosBookDS.HeaderTable.Rows.Add(rowPercepciones)

                            Next
                        End If
                    Next
                End If
                'Recibos por incapacidades.
                If Nomina.Incapacidades IsNot Nothing AndAlso Nomina.Incapacidades.Count > 0 Then
                    For Each incapacidad As CFDLib.Entities.Complementos.Nomina12.IncapacidadEntity In Nomina.Incapacidades
                        Dim rowIncapacidades As DataRow = RecibosBookDS.HeaderTable.NewRow()
                        rowIncapacidades = FillRowInfo33_40(Comprobante, Nomina, RecibosBookDS.HeaderTable.NewRow(), IdBitacora)
                        ' Besides the link columns, a disability row gets only its days and type
                        ' from this loop.
                        rowIncapacidades.Item("TipoMovimiento") = "I"
                        rowIncapacidades.Item("DiasIncapacidad") = incapacidad.DiasIncapacidad
                        rowIncapacidades.Item("TipoIncapacidad") = incapacidad.TipoIncapacidad
                        rowIncapacidades.Item("ComprobanteBookId") = CIE.ComprobanteBookId
                        rowIncapacidades.Item("ComprobanteId") = CIE.Id
                        rowIncapacidades.Item("Procesado") = Procesado
                        RecibosBookDS.HeaderTable.Rows.Add(rowIncapacidades)
                    Next
                End If
                'Recibos por otros pagos.
                If Nomina.OtrosPagos IsNot Nothing AndAlso Nomina.OtrosPagos.Count > 0 Then
                    For Each otroPago As CFDLib.Entities.Complementos.Nomina12.OtroPagoEntity In Nomina.OtrosPagos
                        Dim rowOtroPago As DataRow = RecibosBookDS.HeaderTable.NewRow()
                        rowOtroPago = FillRowInfo33_40(Comprobante, Nomina, RecibosBookDS.HeaderTable.NewRow(), IdBitacora)
                        rowOtroPago.Item("TipoMovimiento") = "O"
                        rowOtroPago.Item("TipoOtroPago") = otroPago.TipoOtroPago
                        rowOtroPago.Item("OtroPagoClave") = otroPago.Clave
                        rowOtroPago.Item("OtroPagoImporte") = otroPago.Importe
                        rowOtroPago.Item("Concepto") = otroPago.Concepto
                        ' SubsidioAlEmpleo and CompensacionSaldosAFavor are optional. When one is
                        ' absent, its columns stay as FillRowInfo33_40 returned them.
                        If otroPago.SubsidioAlEmpleo IsNot Nothing Then
                            rowOtroPago.Item("OtroPagoSubsidioCausado") = otroPago.SubsidioAlEmpleo.SubsidioCausado
                        End If
                        If otroPago.CompensacionSaldosAFavor IsNot Nothing Then
                            rowOtroPago.Item("CompensacionSaldoAFavor") = otroPago.CompensacionSaldosAFavor.SaldoAFavor
                            rowOtroPago.Item("CompensacionAnio") = otroPago.CompensacionSaldosAFavor.Año
                            rowOtroPago.Item("CompensacionRemanenteSalFav") = otroPago.CompensacionSaldosAFavor.RemanenteSalFav
                        End If
                        rowOtroPago.Item("ComprobanteBookId") = CIE.ComprobanteBookId
                        rowOtroPago.Item("ComprobanteId") = CIE.Id
                        rowOtroPago.Item("Procesado") = Procesado
                        RecibosBookDS.HeaderTable.Rows.Add(rowOtroPago)
                    Next
                End If

                ' Update runs only when at least one row was added, so a nómina without items
                ' triggers no dataset write.
                If RecibosBookDS IsNot Nothing Then
                    If RecibosBookDS.HeaderTable.Rows.Count > 0 Then

                        RecibosBookDS.Update()

                    End If
                End If
                Return RecibosBookDS.HeaderTable.Rows.Count
            Catch ex As System.Exception
                ' Only the message is carried into the new exception, so the original exception
                ' type and stack trace are not passed on.
                Throw New System.Exception(ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Validates the comprobante and builds an operation record and a comprobante record from
        ''' it. It then saves the comprobante, advances the series folio and returns the saved
        ''' CLS_ComprobanteInfo with its new Id. There is no declared return type, so the result
        ''' comes back as Object, and the caller's typed variable relies on late binding.
        ''' </summary>
        Private Function CreateComprobante33(ByVal Comprobante As CFDlibSerializer.Entities.Cfd40.Comprobante, ByVal XMLPath As String)
            Try
                ' An empty path or a missing comprobante throws before anything is read or saved.
                If Not (String.IsNullOrEmpty(XMLPath)) Then
                    If Not Comprobante Is Nothing Then

                        Dim TC As Facturak.CLS_TipoComprobanteInfo = Nothing
                        Dim CIC = New CLS_CompaniaBAL().GetCompaniaInfo()
                        ' The issuer RFC must equal the company's RFC. String.Compare is
                        ' case-sensitive here, so RFCs that differ only in letter case are
                        ' rejected too.
                        If String.Compare(CIC.Rfc, Comprobante.Emisor.Rfc) <> 0 Then
                            Throw New Exception("Este comprobante no fue emitido para esta empresa.")
                        End If

                        Dim sXML As String = EVRERA.BusinessLayer.CLS_FileAccess.ReadTextFile(XMLPath)
                        Dim COEB As New Facturak.BusinessLayer.CLS_SerieBAL With {.ConnectionString = EVRERA.GLOBAL.CONFIG.SystemConnectionString}
                        Dim Iva As Decimal = 0

                        ' Iva is the sum of every transferred-tax Importe, whatever tax each
                        ' traslado is for. Traslados of 16.00 and 4.50 give 20.50, and there being
                        ' none gives 0.
                        If Not (Comprobante.Impuestos Is Nothing) Then
                            If Not (Comprobante.Impuestos.Traslados Is Nothing) Then
                                If Comprobante.Impuestos.Traslados.Count > 0 Then
                                    Dim index As Integer
                                    For index = 0 To Comprobante.Impuestos.Traslados.Count - 1
                                        Iva = Iva + Comprobante.Impuestos.Traslados(index).Importe
                                    Next
                                End If
                            End If
                        End If

                        ' Normalizing Serie changes the Comprobante object that was passed in. It
                        ' also makes the later Is Nothing checks on Serie pass, and
                        ' GetSeriesBySerie receives an empty string instead of Nothing.
                        If Comprobante.Serie Is Nothing Then
                            Comprobante.Serie = String.Empty
                        End If

                        Dim COI As New Facturak.CLS_OperacionInfo
                        With COI
                            .FolioNumber = Comprobante.Folio
                            .FolioSerie = IIf(Not (Comprobante.Serie Is Nothing), Comprobante.Serie, "")
                            .FechaFactura = Comprobante.Fecha

                            .CondicionesPago = Comprobante.CondicionesDePago

                            .Moneda = Comprobante.Moneda

                            ' The UUID and stamping date come from the TimbreFiscalDigital parsed
                            ' from the raw XML text, not from the Comprobante object.
                            Dim timbre As TimbreFiscalDigitalEntity = New FacturaHandler().GetTimbreFiscalDigital(sXML)
                            .UUID = timbre.UUID
                            .FechaTimbrado = timbre.FechaTimbrado
                            If Comprobante.Moneda IsNot Nothing Then
                                .Moneda = Comprobante.Moneda
                            End If

                            'Se debe almacenar la Paridad independientemente de la Moneda.
                            'Debido a que esta separado el Concepto de Moneda del de Paridad..                        
                            'Valida el tipo de numero para agregar el valor de Paridad...
                            If Not (Comprobante.TipoCambio = 0) AndAlso IsNumeric(Comprobante.TipoCambio) Then
                                .Paridad = CDec(Val(Comprobante.TipoCambio))
                            End If

                            If .Paridad = 0 Then
                                .Paridad = 1
                            End If

                            .UUID = timbre.UUID

                            ' NumeroControl is the UUID as text. Order and remission numbers are
                            ' fixed at 0.
                            .NumeroControl = String.Format("{0}", .UUID)
                            .NumeroOrden = 0
                            .NumeroRemision = 0

                            If Not (Comprobante.Serie Is Nothing) Then
                                .FolioSerie = Comprobante.Serie
                            End If

                            If Not (Comprobante.Folio Is Nothing) Then
                                .FolioNumber = Comprobante.Folio
                            End If

                            .InvoiceDate = Comprobante.Fecha

                            Dim CSI As New Facturak.CLS_SurcursalInfo


                            'Datos de la sucursal.
                            .Sucursal.Nombre = ""
                            ' The branch gets only the postal code of the issuing place, and its
                            ' name is left empty.
                            .Sucursal.CodigoPostal = Comprobante.LugarExpedicion


                            'Datos del Receptor
                            .Receptor.ClaveCliente = ""
                            .Receptor.Rfc = Comprobante.Receptor.Rfc
                            .Receptor.NombreComercial = Comprobante.Receptor.Nombre
                            .Receptor.RazonSocial = Comprobante.Receptor.Nombre

                            ' The receptor's fiscal address receives only its postal code, taken
                            ' from DomicilioFiscalReceptor.
                            .Receptor.DomicilioFical.CodigoPostal = Comprobante.Receptor.DomicilioFiscalReceptor

                            .Receptor.Email = ""


                            'Datos del Destinatario
                            .EntregarA.NombreComercial = ""

                            .EntregarA.RazonSocial = ""

                            .EntregarA.DomicilioFical.Colonia = ""
                            .EntregarA.DomicilioFical.Estado = ""

                            .Receptor.ClaveCliente = ""
                            .Receptor.Rfc = Comprobante.Receptor.Rfc
                            .Receptor.NombreComercial = Comprobante.Receptor.Nombre
                            .Receptor.RazonSocial = Comprobante.Receptor.Nombre

                            .Receptor.Email = ""


                            'Datos del Destinatario
                            .EntregarA.NombreComercial = ""

                            .EntregarA.RazonSocial = ""

                            .EntregarA.DomicilioFical.Colonia = ""

                            .EntregarA.DomicilioFical.Estado = ""

                            .Subtotal = Comprobante.SubTotal
                            .DescuentoPorciento = 0
                            .DescuentoImporte = Comprobante.Descuento


                            If Not Comprobante.Impuestos Is Nothing Then
                                If Not (Comprobante.Impuestos.Retenciones Is Nothing) AndAlso (Comprobante.Impuestos.Retenciones.Count > 0) Then
                                    Dim retencion
                                    ' Retentions are split by converting impuesto to Integer: 0
                                    ' adds to IsrRetenido and any other value to IvaRetenido. The
                                    ' untyped loop variable makes these member accesses
                                    ' late-bound.
                                    For Each retencion In Comprobante.Impuestos.Retenciones
                                        If CInt(retencion.impuesto) = 0 Then
                                            .IsrRetenido += retencion.importe
                                        Else
                                            .IvaRetenido += retencion.importe
                                        End If
                                    Next
                                End If
                            End If

                            .TotalIva = Iva
                            .TotalImporte = Comprobante.Total


                            If Not Comprobante.Conceptos Is Nothing AndAlso Comprobante.Conceptos.Count > 0 Then
                                Dim concepto
                                ' Each concept becomes one detail line. Its members are read
                                ' late-bound through an untyped variable, so a renamed member
                                ' fails only at run time.
                                For Each concepto In Comprobante.Conceptos
                                    Dim COD As New Facturak.CLS_OperacionDetalleInfo
                                    With COD

                                        .Cantidad = concepto.cantidad
                                        .Descripcion = concepto.descripcion
                                        .Importe = concepto.importe

                                        .Unidades = concepto.unidad
                                        .ValorUnitario = concepto.valorUnitario
                                        .ObjetoImp = concepto.ObjetoImp
                                    End With

                                    .Detalle.Add(COD)
                                Next
                            End If


                            ' The operation type is looked up by clave R, and its Descripcion is
                            ' then set to R on the returned object. TC is used again for
                            ' OperationType.
                            TC = New Facturak.CLS_TipoComprobanteBAL() With {.ConnectionString = EVRERA.GLOBAL.CONFIG.SystemConnectionString}.GetTipoComprobanteByClave("R")
                            .TipoComprobante = TC
                            .TipoComprobante.Descripcion = "R"

                            ' The series must already be registered. If GetSeriesBySerie returns
                            ' Nothing, the import stops with an error before anything is saved.
                            .Serie = COEB.GetSeriesBySerie(Comprobante.Serie)
                            If Not (.Serie Is Nothing) Then
                                .BookId = .Serie.BookId
                                .IsGenerated = True
                                ' NextFolio only moves forward. With NextFolio 100, Folio 150
                                ' raises it to 150, while Folio 90 leaves it at 100. A non-numeric
                                ' folio leaves it unchanged. The new value is persisted by
                                ' SetNextFolioTo after the save.
                                If IsNumeric(Comprobante.Folio) Then
                                    If CDbl(Comprobante.Folio) > .Serie.NextFolio Then
                                        .Serie.NextFolio = CLng(Comprobante.Folio)
                                    End If
                                End If
                            Else
                                Throw New Exception(String.Format("No se encuentra registrada la serie {0} en este proyecto", Comprobante.Serie))
                            End If


                        End With


                        Dim CIE As New Facturak.CLS_ComprobanteInfo
                        Dim CIEB As New Facturak.BusinessLayer.Interfaces.CLS_ImportCFDBAL

                        With CIE
                            .CertificateSerialNumber = Comprobante.NoCertificado

                            .CFDXML = sXML

                            ' The addenda is cut out of the stored XML text. With <Addenda>
                            ' present, everything from the first <Addenda to the end of the last
                            ' /Addenda> is removed, 9 being that tag's length. Without a closing
                            ' tag, the end of the last Addenda /> is used, 10 being its length.
                            ' Removal only starts when the exact text <Addenda> occurs, so an
                            ' opening tag with attributes is not matched.
                            If .CFDXML.Contains("<Addenda>") Then
                                Dim ini = .CFDXML.IndexOf("<Addenda")
                                Dim fin As Integer
                                If .CFDXML.Contains("/Addenda>") Then
                                    fin = .CFDXML.LastIndexOf("/Addenda>") + 9
                                Else
                                    fin = .CFDXML.LastIndexOf("Addenda />") + 10
                                End If

                                .CFDXML = .CFDXML.Remove(ini, fin - ini)
                            Else
                                ' Same removal for the cfdi-prefixed element, 14 being the length
                                ' of /cfdi:Addenda>.
                                If .CFDXML.Contains("<cfdi:Addenda>") Then
                                    Dim ini = .CFDXML.IndexOf("<cfdi:Addenda")
                                    Dim fin As Integer
                                    If .CFDXML.Contains("/cfdi:Addenda>") Then
                                        fin = .CFDXML.LastIndexOf("/cfdi:Addenda>") + 14
                                    Else
                                        fin = .CFDXML.LastIndexOf("Addenda />") + 10
                                    End If

                                    .CFDXML = .CFDXML.Remove(ini, fin - ini)
                                End If
                            End If

                            .DigitalSeal = Comprobante.Sello
                            ' Random.Next(1, 999) yields 1 to 998. The value is passed to
                            ' CLS_ImportCFDBAL.GetOriginalString as its numrnd argument.
                            Dim rnd As Integer = New Random().Next(1, 999)
                            Dim letras As String = String.Format("{0}{1}", Format(Now, "yyyyMMddHHmmss"), rnd)
                            letras = Comprobante.Emisor.Rfc + letras

                            ' The original string comes from CLS_ImportCFDBAL, not from this
                            ' class's GetOriginalString, and it is read from the file at XMLPath.
                            .OriginalString = CIEB.GetOriginalString(XMLPath, rnd)

                            .FechaTimbrado = COI.FechaTimbrado

                            .UUID = COI.UUID  'FolioFiscal
                            .FolioSeries = IIf(Not (Comprobante.Serie Is Nothing), Comprobante.Serie, "")
                            .FolioNumber = Comprobante.Folio
                            .Version = Comprobante.Version

                            .InvoiceDate = Comprobante.Fecha
                            .EmisorRFC = Comprobante.Emisor.Rfc
                            .EmisorName = Comprobante.Emisor.Nombre

                            .ReceptorRfc = Comprobante.Receptor.Rfc
                            .ReceptorName = Comprobante.Receptor.Nombre

                            .SubTotal = Comprobante.SubTotal
                            .TasaIVA = COI.TasaIva
                            .Total = Comprobante.Total
                            .Iva = Iva
                            ' Moneda falls back to MXN when the CFDI leaves it empty or missing.
                            .Moneda = IIf(Not (Comprobante.Moneda Is Nothing) AndAlso Not (Comprobante.Moneda = String.Empty), Comprobante.Moneda, "MXN")

                            .IsCancelled = False
                            .IsSent = False
                            .SerieId = COI.Serie.Id
                            .OperationType = TC.Id

                        End With

                        ' Save returns the new comprobante's Id. The folio is advanced only after
                        ' Save returns, and CIE.Id is set last so the returned object identifies
                        ' the stored record.
                        Dim id As Integer = New Facturak.BusinessLayer.CLS_ComprobanteBAL() With {.ConnectionString = EVRERA.GLOBAL.CONFIG.SystemConnectionString}.Save(CIE, Date.MinValue)
                        COEB.SetNextFolioTo(COI.Serie, COI.Serie.NextFolio)
                        CIE.Id = id

                        Return CIE
                    Else
                        Throw New Exception("No recibí los parámetros para ejecutar esta función.")
                    End If
                Else
                    Throw New Exception("No recibí los parámetros necesarios para ejecutar esta función.")
                End If
            Catch ex As Exception
                ' Every failure, including the validation errors above, is printed with message
                ' and stack trace and rethrown under an ImportCFD prefix.
                ' CreateRecibosBookDataSet_40 then rewraps it, keeping the message only.
                Dim Msg As String = String.Format("CLS_ImportCFDBAL.ImportCFD: {0} {1} {2}", ex.Message, vbCrLf, ex.StackTrace)
                System.Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try


        End Function

    End Class
End Namespace
