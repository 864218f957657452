Imports LORVAVEX.PROCNASA.BusinessLayer
Imports CFDLib.Entities.Complementos

Namespace BusinessLayer
    Public Class CLS_ImportXml2ReciboBAL

        ''' <summary>
        ''' The comprobante object last passed to CreateRecibosBookDataSet_. It is compared by
        ''' reference, so only the very same instance counts as a repeat. Each ImportXML_ call loads
        ''' a new instance from disk, so the cache only spans the Nomina loop of one call.
        ''' </summary>
        Private lastComprobante33 As Facturak.EntityObjects.cfdv3_3.Comprobante
        ''' <summary>
        ''' The saved comprobante record returned by CreateComprobante33 for lastComprobante33. Its
        ''' Id and ComprobanteBookId are stamped on every row built from that comprobante, so a file
        ''' with several Nomina nodes creates one comprobante record and not one per node.
        ''' </summary>
        Private lastCFDI33 As Facturak.CLS_ComprobanteInfo


#Region " Import.XML_ "
        'Realiza una igualación 3.3---------
        Public Function ImportXML_(FileName As String) As Integer
            ' The file is parsed twice: once here as a typed 3.3 comprobante and again inside
            ' CreateNominaObject_. Every Nomina node is turned into rows and written by its own
            ' CreateRecibosBookDataSet_ call. A log entry is saved only after all nodes succeed.
            ' The function returns 0 on success and signals failure only by throwing.
            Try
                Dim Comprobante As Facturak.EntityObjects.cfdv3_3.Comprobante = Facturak.EntityObjects.cfdv3_3.Comprobante.LoadFromFile(FileName)
                ' CreateNominaObject_ swallows its own exceptions and then yields Nothing. A parse
                ' failure therefore shows up here as Nothing, and the Else branch below turns it
                ' into the generic "No pude crear el objeto nomina" exception.
                Dim nominaList As List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity) = CreateNominaObject_(FileName)

                Dim Bitacora As New EntityLayer.CLS_BitacoraInfo
                Dim BitacoraBAL As New CLS_BitacoraBAL
                ' The log id is taken once, before any row is built, so every row from every
                ' Nomina node in this file carries the same IdBitacora in its IdBitacora column.
                Dim idbitacora As Integer = New CLS_BitacoraBAL().GetNextIdBitacora()

                If nominaList IsNot Nothing Then
                    ' Running total of rows written across all Nomina nodes, stored as
                    ' NumRegistros. For example, two nodes with 3 deductions and 4 perceptions
                    ' each give 7 + 7 = 14.
                    Dim num As Integer = 0
                    For Each item As CFDLib.Entities.Complementos.Nomina12.NominaEntity In nominaList
                        ' The first call saves the comprobante through CreateComprobante33 and
                        ' caches it. Later calls in this loop pass the same Comprobante instance
                        ' and reuse the cached record.
                        num += Me.CreateRecibosBookDataSet_(Comprobante, item, FileName, idbitacora)
                    Next

                    Dim reciboBal As New CLS_ReciboBAL()

                    ' Completo is set to False and later to True inside the same block, so the
                    ' saved value is True. On this path NumRecibos and NumRecinosGenerados are
                    ' fixed at 1 for the whole file. The flat path instead counts them with
                    ' GetRFCs.
                    With Bitacora
                        .Completo = False
                        .Descripcion = "Importado"
                        .FechaGeneracion = Now.Date
                        .FechaImportacion = Now.Date
                        .HasError = False
                        ' Keeps only the text after the last backslash and appends two spaces. For
                        ' example, "C:\in\r1.xml" becomes "Importado-r1.xml  ". A path without
                        ' backslashes is used whole.
                        .NombreArchivo = "Importado-" & FileName.Split("\").Last() & "  "
                        .NumRecibos = 1
                        .NumRecinosGenerados = 1
                        .NumRegistros = num
                        .Completo = True
                    End With
                    ' Runs only after every Nomina node has been written. If any node throws, no
                    ' log entry is saved for this file, although rows from nodes already updated
                    ' stay written.
                    BitacoraBAL.Save(Bitacora)

                Else
                    ' Thrown inside the Try block, so it is caught just below and rethrown with
                    ' the same message.
                    Throw New Exception("No pude crear el objeto nomina, favor de intentarlo de nuevo.")
                End If

            Catch ex As Exception
                ' Only the message is carried into the new exception. The original exception type
                ' and stack trace are not kept, so callers see a plain Exception.
                Throw New Exception(ex.Message)

            End Try
            ' Reached only when no exception escaped. The value is always 0, so callers cannot
            ' tell from it how many rows were imported.
            Return 0
        End Function

        ''' <summary>
        ''' Builds the rows for one Nomina12 node in a new book dataset and returns how many it
        ''' added. Deductions come first, then each perception followed at once by its overtime
        ''' rows, then incapacities, then other payments. Every row starts from FillRowInfo33_ and
        ''' then gets its movement fields and the link to the saved comprobante.
        ''' </summary>
        Private Function CreateRecibosBookDataSet_(Comprobante As Facturak.EntityObjects.cfdv3_3.Comprobante, Nomina As Nomina12.NominaEntity, FilePath As String, IdBitacora As Integer) As Integer
            Try

                ' A new dataset per Nomina node, so the Update at the end writes only this node's
                ' rows.
                Dim ds As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("eRecibos", "1>2")

                ' Reference inequality, not value equality. A different object loaded from the
                ' same file still counts as new and triggers another CreateComprobante33 save.
                If Comprobante IsNot lastComprobante33 Then
                    ' CreateComprobante33 saves the comprobante record and moves the serie's folio
                    ' forward. As a side effect it also sets a Nothing Serie to an empty string on
                    ' this same object before FillRowInfo33_ reads it.
                    lastCFDI33 = CreateComprobante33(Comprobante, FilePath)
                    lastComprobante33 = Comprobante
                End If
                Dim CFDI As Facturak.CLS_ComprobanteInfo = lastCFDI33

                ' Skips both a missing Deducciones node and an empty list, so a node without
                ' deductions adds no D rows.
                If Nomina.Deducciones IsNot Nothing AndAlso Nomina.Deducciones.Deducciones.Count > 0 Then
                    'Agrega las deduciones
                    For Each d As Nomina12.DeduccionEntity In Nomina.Deducciones.Deducciones
                        Dim row As DataRow = ds.HeaderTable.NewRow() 'Deduccion
                        ' The row created on the declaration is replaced by the row FillRowInfo33_
                        ' fills and returns. Only the returned row is added to the table.
                        row = Me.FillRowInfo33_(Comprobante, Nomina, ds.HeaderTable.NewRow(), IdBitacora)

                        row("TipoMovimiento") = "D"
                        row("TipoPercepcion_Deduccion") = d.TipoDeduccion
                        row("Concepto") = d.Concepto
                        row("Clave") = d.Clave
                        ' A Nomina12 deduction carries a single Importe. It is stored as the taxed
                        ' amount, and the exempt column is forced to 0.
                        row("ImporteExento") = 0
                        row("ImporteGravado") = d.Importe

                        ' Links this movement row to the comprobante record saved by
                        ' CreateComprobante33. The link columns are filled the same way on every
                        ' movement type below.
                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)
                    Next
                End If

                ' Same guard as for deductions: a missing node or an empty Percepciones list adds
                ' no P rows and therefore no H rows.
                If (Not Nomina.Percepciones Is Nothing) AndAlso Nomina.Percepciones.Percepciones.Count > 0 Then
                    'Agrega las percepciones
                    'cual es el nodo percepcion
                    For Each p As Nomina12.PercepcionEntity In Nomina.Percepciones.Percepciones

                        Dim row2 As DataRow = ds.HeaderTable.NewRow()
                        ' As with deductions, the row created on the line above is replaced by the
                        ' row FillRowInfo33_ returns.
                        row2 = Me.FillRowInfo33_(Comprobante, Nomina, ds.HeaderTable.NewRow(), IdBitacora)

                        row2("TipoMovimiento") = "P"
                        row2("TipoPercepcion_Deduccion") = p.TipoPercepcion
                        row2("Concepto") = p.Concepto
                        row2("Clave") = p.Clave
                        row2("ImporteExento") = p.ImporteExento
                        row2("ImporteGravado") = p.ImporteGravado

                        row2("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row2("ComprobanteId") = CFDI.Id
                        row2("Procesado") = 1

                        ' The P row is added before its overtime rows are built. That makes each
                        ' perception's H rows follow it directly in table order, and it allows
                        ' row2 to be reused without losing the P row.
                        ds.HeaderTable.Rows.Add(row2)

                        ' Overtime is read per perception here. Each H row belongs to the
                        ' perception just added, unlike the flat path, where all overtime rows
                        ' come after all perceptions.
                        If (Not p.HorasExtra Is Nothing) AndAlso (p.HorasExtra.Count > 0) Then
                            For Each h As Nomina12.HorasExtraEntity In p.HorasExtra
                                'Agrega el detalle del nodo de horas extras

                                row2 = Me.FillRowInfo33_(Comprobante, Nomina, ds.HeaderTable.NewRow(), IdBitacora)
                                ' H rows set only the overtime columns. Concepto, Clave and the
                                ' amount columns are not set here and keep whatever FillRowInfo33_
                                ' left in them.
                                row2("TipoMovimiento") = "H"

                                row2("DiasHorasExtra") = h.Dias
                                row2("HorasExtra") = h.HorasExtra
                                row2("ImportePagadoHorasExtra") = h.ImportePagado
                                row2("TipoHorasExtra") = h.TipoHoras

                                row2("ComprobanteBookId") = CFDI.ComprobanteBookId
                                row2("ComprobanteId") = CFDI.Id
                                row2("Procesado") = 1

                                ds.HeaderTable.Rows.Add(row2)

                            Next
                        End If

                    Next
                End If

                If Not Nomina.Incapacidades Is Nothing AndAlso Nomina.Incapacidades.Count > 0 Then
                    For Each i As Nomina12.IncapacidadEntity In Nomina.Incapacidades

                        Dim row As DataRow = ds.HeaderTable.NewRow()
                        row = Me.FillRowInfo33_(Comprobante, Nomina, ds.HeaderTable.NewRow(), IdBitacora)

                        row("TipoMovimiento") = "I"
                        row("DiasIncapacidad") = i.DiasIncapacidad
                        row("TipoIncapacidad") = i.TipoIncapacidad

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)
                    Next
                End If

                ' Other payments exist only on this Nomina12 path. The flat NominaEntity overloads
                ' add no O rows.
                If Not Nomina.OtrosPagos Is Nothing AndAlso Nomina.OtrosPagos.Count > 0 Then
                    For Each i As Nomina12.OtroPagoEntity In Nomina.OtrosPagos

                        Dim row As DataRow = ds.HeaderTable.NewRow()
                        row = Me.FillRowInfo33_(Comprobante, Nomina, ds.HeaderTable.NewRow(), IdBitacora)

                        row("TipoMovimiento") = "O"
                        row("TipoOtroPago") = i.TipoOtroPago
                        row("OtroPagoClave") = i.Clave
                        row("OtroPagoImporte") = i.Importe
                        row("Concepto") = i.Concepto

                        ' Both sub-nodes are optional. When a sub-node is absent, its columns keep
                        ' the value left by FillRowInfo33_ and get no explicit value.
                        If Not i.SubsidioAlEmpleo Is Nothing Then
                            row("OtroPagoSubsidioCausado") = i.SubsidioAlEmpleo.SubsidioCausado
                        End If

                        If Not i.CompensacionSaldosAFavor Is Nothing Then
                            row("CompensacionSaldoAFavor") = i.CompensacionSaldosAFavor.SaldoAFavor
                            row("CompensacionAnio") = i.CompensacionSaldosAFavor.Año
                            row("CompensacionRemanenteSalFav") = i.CompensacionSaldosAFavor.RemanenteSalFav
                        End If

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)
                    Next
                End If


                ' A Nomina node with no movements adds no rows, so nothing is written and the
                ' function returns 0.
                If ds IsNot Nothing AndAlso ds.HeaderTable.Rows.Count > 0 Then
                    ds.Update()
                End If

                ' The count of rows built for this node. ImportXML_ adds these counts up into
                ' NumRegistros.
                Return ds.HeaderTable.Rows.Count

            Catch ex As Exception
                ' Rethrows with the message only. A failure inside CreateComprobante33 already
                ' carries that method's own prefix and stack text in its message.
                Throw New Exception(ex.Message)
            End Try
        End Function

        'DE ImportFile.aspx
        Private Function FillRowInfo33_(Comprobante As Facturak.EntityObjects.cfdv3_3.Comprobante, Nomina As CFDLib.Entities.Complementos.Nomina12.NominaEntity, Row As DataRow, IdBitacora As Integer) As System.Data.DataRow

            ' Serie and Folio are joined with no separator. For example, "A" and "15" give "A15",
            ' the same key GetXmlFileInfo later builds to look for duplicates.
            Row("Series_Folios") = Comprobante.Serie + Comprobante.Folio
            Row("Serie") = Comprobante.Serie
            Row("Sucursal") = 1
            Row("Moneda") = Comprobante.Moneda
            ' A zero exchange rate is stored as DBNull; any other value is stored as given. For
            ' example, 0 becomes DBNull and 1 stays 1.
            Row("TipodeCambio") = IIf(Comprobante.TipoCambio <> 0, Comprobante.TipoCambio, DBNull.Value)
            Row("NoControl") = DBNull.Value
            Row("MetodoPago") = Comprobante.MetodoPago 'OK
            Row("CondicionesDePago") = Comprobante.CondicionesDePago 'OK
            Row("FormaPago") = Comprobante.FormaPago 'OK
            Row("RFC") = Comprobante.Receptor.Rfc 'OK clientes
            Row("RazonSocial") = Comprobante.Receptor.Nombre 'OK clientes
            ' The country is a fixed value on this path. The 3.2 fill copies it from the receptor
            ' address.
            Row("Pais") = "MEXICO" 'PAIS  es un valor fijo
            Row("Version") = Nomina.Version 'Version del cfdi 
            Row("TipoNomina") = Nomina.TipoNomina 'tipos de nomina, se usa para ver si es ordinario o extraordinario
            Row("EmisorCurp") = Nomina.Emisor.Curp 'curp del emisor
            Row("Sindicalizado") = Nomina.Receptor.Sindicalizado 'para saber si esta sindicalizado 
            Row("ClaveEntFed") = Nomina.Receptor.ClaveEntFed
            ' The Comprobante must have a CfdiRelacionados node. Both this line and the loop below
            ' use it without a Nothing check.
            Row("TipoRelacion") = Comprobante.CfdiRelacionados.TipoRelacion
            Dim concatenar As String = String.Empty
            ' Joins the related UUIDs with commas, adding a comma only once the string is
            ' non-empty. For example, U1 and U2 give "U1,U2", and a single U1 gives "U1".
            For Each elem As Facturak.EntityObjects.cfdv3_3.ComprobanteCfdiRelacionadosCfdiRelacionado In Comprobante.CfdiRelacionados.CfdiRelacionado
                concatenar = concatenar + IIf(concatenar.Length > 0, ",", "")
                concatenar += elem.UUID
            Next
            Row("UUID") = concatenar
            Row("Email") = DBNull.Value
            ' Val returns a Double parsed from the leading numeric text of the value.
            Row("Subtotal") = Val(Comprobante.SubTotal)
            Row("IVAImporte") = DBNull.Value
            Row("IdBitacora") = IdBitacora
            ' This fill writes "OK". The FillRowInfo and FillRowInfo33 variants write "Importado
            ' OK".
            Row("ErrorMessage") = "OK"


            ' The total comes from the payroll totals, not from the comprobante Total. For
            ' example, 10000 in perceptions plus 500 in other payments minus 1800 in deductions
            ' gives 8700.
            Row("Total") = Nomina.TotalPercepciones + Nomina.TotalOtrosPagos - Nomina.TotalDeducciones ' "APOYO" objetos a nivel global de nomina 
            ' Uses the first concept's description. The comprobante needs at least one Conceptos
            ' entry.
            Row("ConceptoPago") = Comprobante.Conceptos(0).Descripcion
            Row("RegistroPatronal") = Nomina.Emisor.RegistroPatronal
            Row("NumEmpleado") = Nomina.Receptor.NumEmpleado
            Row("CURP") = Nomina.Receptor.Curp
            Row("TipoRegimen") = Nomina.Receptor.TipoRegimen
            Row("NumSeguridadSocial") = Nomina.Receptor.NumSeguridadSocial
            Row("FechaPago") = Nomina.FechaPago
            Row("FechaInicialPago") = Nomina.FechaInicialPago
            Row("FechaFinalPago") = Nomina.FechaFinalPago
            Row("NumDiasPagados") = Nomina.NumDiasPagados
            Row("Departamento") = Nomina.Receptor.Departamento
            Row("Banco") = Nomina.Receptor.Banco 'OPCIONAL
            Row("FechaInicioRelLaboral") = Nomina.Receptor.FechaInicioRelLaboral
            Row("Antiguedad") = Nomina.Receptor.Antigüedad
            Row("Puesto") = Nomina.Receptor.Puesto
            Row("TipoContrato") = Nomina.Receptor.TipoContrato
            Row("TipoJornada") = Nomina.Receptor.TipoJornada
            Row("PeriodicidadPago") = Nomina.Receptor.PeriodicidadPago
            ' The RFC, the employee number and both period dates as eight-digit yyyyMMdd text are
            ' joined with no separators. For example, RFC R and employee 17 give "R17" followed by
            ' the 8-digit start date and the 8-digit end date. The same key is built in
            ' FillRowInfo and FillRowInfo33.
            Row("ClaveNomina") = Row("RFC") + Row("NumEmpleado") + Nomina.FechaInicialPago.ToString("yyyyMMdd") + Nomina.FechaFinalPago.ToString("yyyyMMdd") 'CONCATENACION DE LA INFORMACION ANTERIOR "APOYO"
            Row("SalarioBaseCotApor") = Nomina.Receptor.SalarioBaseCotApor 'OPCIONAL SalarioBaseCotizacionApor
            Row("RiesgoPuesto") = Nomina.Receptor.RiesgoPuesto 'OPCIONAL
            Row("SalarioDiarioIntegrado") = Nomina.Receptor.SalarioDiarioIntegrado


            ' Puts "0" in every movement-specific column. Movement types that don't use a column
            ' store zero rather than null, and the caller overwrites the columns it needs.
            ' HorasExtra is written twice here.
            Row("DiasHorasExtra") = "0"
            Row("HorasExtra") = "0"
            Row("ImportePagadoHorasExtra") = "0"
            Row("HorasExtra") = "0"
            Row("TipoHorasExtra") = "0"
            Row("DescuentoIncapacidad") = "0"
            Row("DiasIncapacidad") = "0"
            Row("TipoIncapacidad") = "0"

            Return Row

        End Function

        ''' <summary>
        ''' Loads the file as a 3.3 comprobante and passes it, with an empty DataSet, to
        ''' CreateNomina12Object3_3_List, which returns one entity per Nomina node. Any exception is
        ''' caught and discarded, so the function ends without a return value and yields Nothing.
        ''' ImportXML_ treats that as a failure.
        ''' </summary>
        Private Function CreateNominaObject_(FileName As String) As System.Collections.Generic.List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity)
            Try
                Dim Comprobante As New Facturak.Business.CLS_ReciboBAL()
                Dim Complemento As New Facturak.EntityObjects.cfdv3_3.Comprobante()
                Dim ds As New DataSet()

                ' The instance created on the declaration is replaced by the one loaded from the
                ' file.
                Complemento = Facturak.EntityObjects.cfdv3_3.Comprobante.LoadFromFile(FileName)
                Return Comprobante.CreateNomina12Object3_3_List(ds, Complemento)

            Catch ex As Exception

            End Try
        End Function
#End Region


#Region " Import "
        ''' <summary>
        ''' Single-Nomina import. The file is read as a 3.3 comprobante, and the Nomina data comes
        ''' from a DataSet through CreateNominaObject. Because Comprobante is typed cfdv3_3,
        ''' overload resolution picks the 3.3 CreateRecibosBookDataSet. The value returned is always
        ''' 0, and failures are thrown.
        ''' </summary>
        Public Function ImportXML(FileName As String) As Integer
            Try
                Dim Comprobante As Facturak.EntityObjects.cfdv3_3.Comprobante = Facturak.EntityObjects.cfdv3_3.Comprobante.LoadFromFile(FileName)
                Dim Nomina As CFDLib.Entities.NominaEntity = CreateNominaObject(FileName)


                If Nomina IsNot Nothing Then
                    ' This overload saves the comprobante, writes the rows and saves the log entry
                    ' itself, so ImportXML has no log step of its own.
                    CreateRecibosBookDataSet(Comprobante, Nomina, FileName)
                Else
                    Throw New Exception("No pude crear el objeto nomina, favor de intentarlo de nuevo.")
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)

            End Try
            Return 0
        End Function
#End Region

#Region " GetXmlFileInfo "

        ''' <summary>
        ''' Fills nRow with the file's identity, amounts and a verdict. IsValid = 1 means ready to
        ''' import. IsValid = 2 means rejected, and ResultMessage says why. Failures inside the
        ''' inner Try are recorded on the row instead of being thrown. Only errors from the outer
        ''' steps reach the caller.
        ''' </summary>
        Public Function GetXmlFileInfo(nRow As DataRow, FilePath As String, Optional ValidaIfExists As Boolean = True) As DataRow
            Dim IsTimbrado As Boolean = True
            Dim RecibosDt As DataTable = Nothing

            Try
                Try
                    With nRow
                        ' Starts an edit on the row. The Finally block below always ends it, on
                        ' both the success and the failure paths.
                        .BeginEdit()
                        nRow("FullFileName") = FilePath
                        ' Splits on backslash, so "C:\in\r1.xml" gives "r1.xml".
                        nRow("FileName") = FilePath.Split("\").Last()

                        Dim ds As New DataSet()
                        Dim CFDIBal As New Facturak.BusinessLayer.CLS_ComprobanteBAL()
                        Dim CFDI As New Facturak.CLS_ComprobanteInfo()
                        ds = New DataSet()
                        ' ReadXml infers a table per element name. The Comprobante, Nomina and
                        ' TimbreFiscalDigital tables checked below come from that inference.
                        ds.ReadXml(FilePath)


                        ' Only a Version value of exactly "3.3" in the first Comprobante row takes
                        ' the 3.3 branch. Any other value loads the file as a 3.2 comprobante.
                        If (ds.Tables("Comprobante").Rows(0)("Version").ToString = "3.3") Then
                            Dim recbal As New CLS_ReciboBAL()
                            Dim recds As New DataTable()
                            Dim Comprobante As Facturak.EntityObjects.cfdv3_3.Comprobante = Facturak.EntityObjects.cfdv3_3.Comprobante.LoadFromFile(FilePath)

                            ' A 3.3 file without Nomina rows is not an error. It is marked IsValid
                            ' = 2 with an explanatory message, and no exception is raised.
                            If Not ds Is Nothing AndAlso ds.Tables.Contains("Nomina") AndAlso ds.Tables("Nomina").Rows.Count > 0 Then

                                Dim compania As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL()
                                Dim companiainfo As New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo()
                                companiainfo = compania.GetCompaniaInfo()

                                'Valida si es un recibo emitido por la misma empresa
                                If String.Compare(companiainfo.Rfc.ToUpper(), Comprobante.Emisor.Rfc) <> 0 Then
                                    Throw New Exception("Este recibo no fué emitido por esta Empresa.")
                                End If

                                ' Normalizing Serie here keeps the serie/folio key below free of
                                ' Nothing. For example, no Serie and Folio "15" give "15".
                                If Comprobante.Serie Is Nothing Then Comprobante.Serie = String.Empty

                                ' GetIndexFromDataSet returns the index of the Receptor table that
                                ' holds NumEmpleado. That index is then used directly to read the
                                ' employee number.
                                Dim numindex As Integer = CFDIBal.GetIndexFromDataSet(ds, "Receptor", "NumEmpleado")

                                nRow("Serie") = Comprobante.Serie
                                nRow("Folio") = Comprobante.Folio
                                ' The invoice date shown is the payroll FechaPago, not the
                                ' comprobante date.
                                nRow("InvoiceDate") = ds.Tables("Nomina").Rows(0)("FechaPago")
                                nRow("EmisorRFC") = Comprobante.Emisor.Rfc
                                nRow("ReceptorRFC") = Comprobante.Receptor.Rfc
                                nRow("NumEmpleado") = ds.Tables(numindex).Rows(0)("NumEmpleado")
                                nRow("SubTotal") = Comprobante.SubTotal
                                nRow("TotalAmount") = Comprobante.Total


                                ' The presence of a TimbreFiscalDigital table is the stamp test.
                                ' Unstamped 3.3 files are rejected, while the 3.2 branch accepts
                                ' them.
                                RecibosDt = ds.Tables("TimbreFiscalDigital")
                                If RecibosDt IsNot Nothing Then
                                    ' The duplicate check uses Serie+Folio, matching the
                                    ' Series_Folios value FillRowInfo33_ stores on import. For
                                    ' example, "A" and "15" look up "A15".
                                    Dim serieFolio As String = String.Format("{0}{1}", Comprobante.Serie, Comprobante.Folio)
                                    recds = recbal.GetRecibosBySeriesFolios(serieFolio)
                                    IsTimbrado = True
                                Else
                                    Throw New Exception("El comprobante no está timbrado")
                                End If

                                ' Any receipt row already stored under this serie/folio rejects
                                ' the file. The exception is recorded on the row by the inner
                                ' Catch.
                                If recds IsNot Nothing AndAlso recds.Rows.Count > 0 Then
                                    Throw New Exception("Ya existe el comprobante en la base de datos.")
                                End If

                                nRow("IsValid") = 1

                            Else
                                nRow("ResultMessage") = "El archivo xml  no teiene informacion relacionada con el complemento nomina."
                                nRow("IsValid") = 2
                            End If

                        Else

                            ' 3.2 branch. It applies the same issuer check, but it reads
                            ' NumEmpleado from the Nomina table and checks duplicates against
                            ' saved comprobantes rather than receipt rows.
                            Dim Comprobante As Facturak.EntityObjects.cfdv3_2.Comprobante = Facturak.EntityObjects.cfdv3_2.Comprobante.LoadFromFile(FilePath)

                            If Not ds Is Nothing AndAlso ds.Tables.Contains("Nomina") AndAlso ds.Tables("Nomina").Rows.Count > 0 Then

                                Dim compania As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL()
                                Dim companiainfo As New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo()
                                companiainfo = compania.GetCompaniaInfo()

                                'Valida si es un recibo emitido por la misma empresa
                                If String.Compare(companiainfo.Rfc.ToUpper(), Comprobante.Emisor.rfc) <> 0 Then
                                    Throw New Exception("Este recibo no fué emitido por esta Empresa.")
                                End If

                                If Comprobante.serie Is Nothing Then Comprobante.serie = String.Empty


                                nRow("Serie") = Comprobante.serie
                                nRow("Folio") = Comprobante.folio
                                nRow("InvoiceDate") = ds.Tables("Nomina").Rows(0)("FechaPago")
                                nRow("EmisorRFC") = Comprobante.Emisor.rfc
                                nRow("ReceptorRFC") = Comprobante.Receptor.rfc
                                nRow("NumEmpleado") = ds.Tables("Nomina").Rows(0)("NumEmpleado")
                                nRow("SubTotal") = Comprobante.subTotal
                                nRow("TotalAmount") = Comprobante.total

                                RecibosDt = ds.Tables("TimbreFiscalDigital")
                                ' A stamped 3.2 file is looked up by its UUID. An unstamped one is
                                ' looked up by serie, folio and payment date and is still allowed
                                ' through.
                                If RecibosDt IsNot Nothing Then

                                    CFDI = CFDIBal.GetComprobante(ds.Tables("TimbreFiscalDigital").Rows(0)("UUID"))
                                    IsTimbrado = True
                                Else
                                    CFDI = CFDIBal.GetComprobanteBySerieFolioFecha(Comprobante.serie, Comprobante.folio, nRow("InvoiceDate"))
                                    IsTimbrado = False
                                End If

                                ' An Id above zero means the lookup found a stored comprobante. A
                                ' Nothing result or an Id of 0 lets the file pass.
                                If (CFDI IsNot Nothing) AndAlso (CFDI.Id > 0) Then
                                    Throw New Exception("Ya existe el comprobante en la base de datos.")
                                End If

                                nRow("IsValid") = 1

                            Else
                                nRow("ResultMessage") = "El archivo xml  no teiene informacion relacionada con el complemento nomina."
                                nRow("IsValid") = 2
                            End If
                        End If

                    End With
                Catch ex As Exception
                    ' Converts any validation failure into row state, so a batch of files can be
                    ' checked without one bad file stopping the rest.
                    nRow("ResultMessage") = ex.Message
                    nRow("IsValid") = 2
                Finally
                    ' Runs on both the success and the failure paths, so the row never stays in
                    ' edit mode.
                    nRow.EndEdit()
                End Try
                Return nRow
            Catch ex As Exception
                ' Reached only by errors outside the inner handler, such as a failure in EndEdit.
                ' Only the message is kept.
                Throw New Exception(ex.Message)
            End Try
        End Function
#End Region

        ''' <summary>
        ''' Reads one payroll's data from the file through an inferred DataSet into a flat
        ''' NominaEntity. Each attribute is copied only when its column exists. Receptor and Emisor
        ''' attributes are found through GetIndexFromDataSet, and other attributes come from the
        ''' Nomina table's first row. Deductions, overtime, incapacities and perceptions each fill
        ''' their own list. Failures are rethrown with the stack trace appended to the message.
        ''' </summary>
        Private Function CreateNominaObject(FileName As String) As CFDLib.Entities.NominaEntity
            Try
                Dim Nomina As New CFDLib.Entities.NominaEntity()

                Dim ComprobanteBAL As New Facturak.BusinessLayer.CLS_ComprobanteBAL()

                ' An empty path is rejected with the "No pude obtener acceso" exception before
                ' anything is read.
                If Not String.IsNullOrEmpty(FileName) Then
                    Dim dsvfd = New DataSet()
                    dsvfd.ReadXml(FileName)

                    ' Without Nomina rows the file is rejected outright. Unlike GetXmlFileInfo,
                    ' this is an exception and not a row flag.
                    If Not dsvfd Is Nothing AndAlso dsvfd.Tables.Contains("Nomina") AndAlso dsvfd.Tables("Nomina").Rows.Count > 0 Then


                        With Nomina
                            ' Each Receptor field repeats the GetIndexFromDataSet lookup, once for
                            ' the test and once for the read. Every field below uses the same
                            ' pattern.
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Antiguedad")).Columns.Contains("Antiguedad") Then
                                .Antiguedad = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Antiguedad")).Rows(0)("Antiguedad")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Banco")).Columns.Contains("Banco") Then
                                .Banco = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Banco")).Rows(0)("Banco")
                            End If
                            If dsvfd.Tables("Nomina").Columns.Contains("Clabe") Then
                                .Clabe = dsvfd.Tables("Nomina").Rows(0)("Clabe")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Curp")).Columns.Contains("Curp") Then
                                .Curp = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Curp")).Rows(0)("Curp")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Departamento")).Columns.Contains("Departamento") Then
                                .Departamento = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Departamento")).Rows(0)("Departamento")
                            End If
                            If dsvfd.Tables("Nomina").Columns.Contains("FechaFinalPago") Then
                                .FechaFinalPago = dsvfd.Tables("Nomina").Rows(0)("FechaFinalPago")
                            End If
                            If dsvfd.Tables("Nomina").Columns.Contains("FechaInicialPago") Then
                                .FechaInicialPago = dsvfd.Tables("Nomina").Rows(0)("FechaInicialPago")
                            End If
                            If dsvfd.Tables("Nomina").Columns.Contains("FechaPago") Then
                                .FechaPago = dsvfd.Tables("Nomina").Rows(0)("FechaPago")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "FechaInicioRelLaboral")).Columns.Contains("FechaInicioRelLaboral") Then
                                .FechaInicioRelLaboral = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "FechaInicioRelLaboral")).Rows(0)("FechaInicioRelLaboral")
                            Else
                                ' Falls back to FechaPago. That value was set a few lines earlier
                                ' in this block, so the FechaPago read must stay ahead of this
                                ' one.
                                .FechaInicioRelLaboral = .FechaPago
                            End If

                            If dsvfd.Tables("Nomina").Columns.Contains("NumDiasPagados") Then
                                .NumDiasPagados = dsvfd.Tables("Nomina").Rows(0)("NumDiasPagados")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "NumEmpleado")).Columns.Contains("NumEmpleado") Then
                                .NumEmpleado = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "NumEmpleado")).Rows(0)("NumEmpleado")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "NumSeguridadSocial")).Columns.Contains("NumSeguridadSocial") Then
                                .NumSeguridadSocial = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "NumSeguridadSocial")).Rows(0)("NumSeguridadSocial")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "PeriodicidadPago")).Columns.Contains("PeriodicidadPago") Then
                                .PeriodicidadPago = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "PeriodicidadPago")).Rows(0)("PeriodicidadPago")
                            End If


                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Puesto")).Columns.Contains("Puesto") Then
                                .Puesto = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "Puesto")).Rows(0)("Puesto")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Emisor", "RegistroPatronal")).Columns.Contains("RegistroPatronal") Then
                                .RegistroPatronal = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Emisor", "RegistroPatronal")).Rows(0)("RegistroPatronal")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "RiesgoPuesto")).Columns.Contains("RiesgoPuesto") Then
                                .RiesgoPuesto = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "RiesgoPuesto")).Rows(0)("RiesgoPuesto")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "SalarioBaseCotApor")).Columns.Contains("SalarioBaseCotApor") Then
                                .SalarioBaseCotApoor = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "SalarioBaseCotApor")).Rows(0)("SalarioBaseCotApor")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "SalarioDiarioIntegrado")).Columns.Contains("SalarioDiarioIntegrado") Then
                                .SalarioDiarioIntegrado = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "SalarioDiarioIntegrado")).Rows(0)("SalarioDiarioIntegrado")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "TipoContrato")).Columns.Contains("TipoContrato") Then
                                .TipoContrato = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "TipoContrato")).Rows(0)("TipoContrato")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "TipoJornada")).Columns.Contains("TipoJornada") Then
                                .TipoJornada = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "TipoJornada")).Rows(0)("TipoJornada")
                            End If
                            If dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "TipoRegimen")).Columns.Contains("TipoRegimen") Then
                                .TipoRegimen = dsvfd.Tables(ComprobanteBAL.GetIndexFromDataSet(dsvfd, "Receptor", "TipoRegimen")).Rows(0)("TipoRegimen")
                            End If

                            'Deducciones:
                            If dsvfd.Tables.Contains("Deducciones") Then
                                If dsvfd.Tables("Deducciones").Rows.Count > 0 Then

                                    .DeduccionesEntity = New CFDLib.Entities.DeduccionesEntity()
                                    If dsvfd.Tables("Deducciones").Columns.Contains("TotalExento") Then
                                        .DeduccionesEntity.TotalExento = dsvfd.Tables("Deducciones").Rows(0)("TotalExento")
                                    End If
                                    If dsvfd.Tables("Deducciones").Columns.Contains("TotalGravado") Then
                                        .DeduccionesEntity.TotalGravado = dsvfd.Tables("Deducciones").Rows(0)("TotalGravado")
                                    End If

                                    'buscar las deducciones
                                    If dsvfd.Tables.Contains("Deduccion") AndAlso dsvfd.Tables("Deduccion").Rows.Count > 0 Then
                                        .DeduccionesEntity.DeduccionEntity = New List(Of CFDLib.Entities.DeduccionEntity)
                                        ' Takes every Deduccion row in the DataSet. ReadXml
                                        ' flattens the document, so with several Nomina nodes
                                        ' their deductions would all be merged here.
                                        For Each dr As DataRow In dsvfd.Tables("Deduccion").Rows
                                            Dim deduc As New CFDLib.Entities.DeduccionEntity()
                                            If dsvfd.Tables("Deduccion").Columns.Contains("Clave") Then
                                                deduc.Clave = dr("Clave")
                                            End If
                                            If dsvfd.Tables("Deduccion").Columns.Contains("Concepto") Then
                                                deduc.Concepto = dr("Concepto")
                                            End If
                                            If dsvfd.Tables("Deduccion").Columns.Contains("ImporteExento") Then
                                                deduc.ImporteExento = dr("ImporteExento")
                                            End If
                                            If dsvfd.Tables("Deduccion").Columns.Contains("ImporteGravado") Then
                                                deduc.ImporteGravado = dr("ImporteGravado")
                                            End If
                                            If dsvfd.Tables("Deduccion").Columns.Contains("TipoDeduccion") Then
                                                deduc.TipoDeduccion = dr("TipoDeduccion")
                                            End If
                                            .DeduccionesEntity.DeduccionEntity.Add(deduc)
                                        Next
                                    Else
                                        Throw New Exception("Este archivo no tiene nodo deduccion.")
                                    End If
                                End If
                            End If

                            'Horas extras:
                            If dsvfd.Tables.Contains("HorasExtras") Then
                                If dsvfd.Tables.Contains("HorasExtra") Then
                                    If dsvfd.Tables("HorasExtra").Rows.Count > 0 Then
                                        .HorasExtraEntity = New List(Of CFDLib.Entities.HoraExtraEntity)
                                        For Each dr As DataRow In dsvfd.Tables("HorasExtra").Rows
                                            'Guardar las horas extras:
                                            Dim horasextra As New CFDLib.Entities.HoraExtraEntity
                                            If dsvfd.Tables("HorasExtra").Columns.Contains("Dias") Then
                                                horasextra.Dias = dr("Dias")
                                            End If
                                            If dsvfd.Tables("HorasExtra").Columns.Contains("HorasExtra") Then
                                                horasextra.HorasExtra = dr("HorasExtra")
                                            End If
                                            If dsvfd.Tables("HorasExtra").Columns.Contains("ImportePagado") Then
                                                horasextra.ImportePagado = dr("ImportePagado")
                                            End If
                                            If dsvfd.Tables("HorasExtra").Columns.Contains("TipoHoras") Then
                                                horasextra.TipoHoras = dr("TipoHoras")
                                            End If
                                            .HorasExtraEntity.Add(horasextra)
                                        Next
                                    End If
                                End If
                            End If

                            'Incapacidades:
                            If dsvfd.Tables.Contains("Incapacidades") Then
                                If dsvfd.Tables.Contains("Incapacidad") Then
                                    If dsvfd.Tables("Incapacidad").Rows.Count > 0 Then

                                        ' Each incapacity keeps its Descuento. The flat row
                                        ' builders write it to DescuentoIncapacidad, which the
                                        ' Nomina12 path leaves at "0".
                                        .IncapacidadEntity = New List(Of CFDLib.Entities.IncapacidadEntity)
                                        For Each dr As DataRow In dsvfd.Tables("Incapacidad").Rows

                                            Dim incap As New CFDLib.Entities.IncapacidadEntity()
                                            If dsvfd.Tables("Incapacidad").Columns.Contains("Descuento") Then
                                                incap.Descuento = dr("Descuento")
                                            End If
                                            If dsvfd.Tables("Incapacidad").Columns.Contains("DiasIncapacidad") Then
                                                incap.DiasIncapacidad = dr("DiasIncapacidad")
                                            End If
                                            If dsvfd.Tables("Incapacidad").Columns.Contains("TipoIncapacidad") Then
                                                incap.TipoIncapacidad = dr("TipoIncapacidad")
                                            End If

                                            .IncapacidadEntity.Add(incap)

                                        Next
                                    End If
                                End If
                            End If

                            If dsvfd.Tables.Contains("Percepciones") Then
                                If dsvfd.Tables.Contains("Percepcion") Then
                                    If dsvfd.Tables("Percepcion").Rows.Count > 0 Then

                                        ' The Percepciones totals come from that table's first
                                        ' row. Individual perceptions are then appended to
                                        ' PersepcionEntity, which is not created here, unlike the
                                        ' deductions list.
                                        .PercepcionesEntity = New CFDLib.Entities.PercepcionesEntity()
                                        If dsvfd.Tables("Percepciones").Columns.Contains("TotalExento") Then
                                            .PercepcionesEntity.TotalExento = dsvfd.Tables("Percepciones").Rows(0)("TotalExento")
                                        End If
                                        If dsvfd.Tables("Percepciones").Columns.Contains("TotalGravado") Then
                                            .PercepcionesEntity.TotalGravado = dsvfd.Tables("Percepciones").Rows(0)("TotalGravado")
                                        End If

                                        'buscar las percepciones:
                                        For Each dr As DataRow In dsvfd.Tables("Percepcion").Rows
                                            Dim p As New CFDLib.Entities.PercepcionEntity()
                                            If dsvfd.Tables("Percepcion").Columns.Contains("Clave") Then
                                                p.Clave = dr("Clave")
                                            End If
                                            If dsvfd.Tables("Percepcion").Columns.Contains("Concepto") Then
                                                p.Concepto = dr("Concepto")
                                            End If
                                            If dsvfd.Tables("Percepcion").Columns.Contains("ImporteExento") Then
                                                p.ImporteExento = dr("ImporteExento")
                                            End If
                                            If dsvfd.Tables("Percepcion").Columns.Contains("ImporteGravado") Then
                                                p.ImporteGravado = dr("ImporteGravado")
                                            End If
                                            If dsvfd.Tables("Percepcion").Columns.Contains("TipoPercepcion") Then
                                                p.TipoPercepcion = dr("TipoPercepcion")
                                            End If
                                            .PercepcionesEntity.PersepcionEntity.Add(p)
                                        Next
                                    End If
                                End If
                            End If
                        End With
                        Return Nomina
                    Else
                        Throw New Exception("El archivo no tiene informacion relacionada con el complemento Nomina.")
                    End If
                Else
                    Throw New Exception("No pude obtener acceso a la ruta del xml.")
                End If
            Catch ex As Exception
                ' Unlike the other methods in this class, the stack trace is appended to the
                ' message before rethrowing, so it survives the callers' message-only rethrows.
                Throw New Exception(ex.Message + vbCrLf + ex.StackTrace)
            End Try
        End Function


        Private Sub CreateRecibosBookDataSet(Comprobante As Facturak.EntityObjects.cfdv3_2.Comprobante, Nomina As CFDLib.Entities.NominaEntity, FilePath As String)
            Try

                Dim ds As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("eRecibos", "1>2")

                Dim Bitacora As New EntityLayer.CLS_BitacoraInfo
                Dim BitacoraBAL As New CLS_BitacoraBAL
                ' Both the log id and the comprobante save happen before any row is built, so a
                ' later failure leaves the saved comprobante and the advanced folio in place.
                Dim idbitacora As Integer = New CLS_BitacoraBAL().GetNextIdBitacora()

                Dim CFDI As Facturak.CLS_ComprobanteInfo = CreateComprobante(Comprobante, FilePath)

                If Not Nomina.DeduccionesEntity Is Nothing AndAlso Nomina.DeduccionesEntity.DeduccionEntity.Count > 0 Then
                    'Agrega las deduciones
                    For Each d As CFDLib.Entities.DeduccionEntity In Nomina.DeduccionesEntity.DeduccionEntity
                        Dim row As DataRow = ds.HeaderTable.NewRow() 'Deduccion
                        row = Me.FillRowInfo(Comprobante, Nomina, ds.HeaderTable.NewRow(), idbitacora)

                        row("TipoMovimiento") = "D"
                        row("TipoPercepcion_Deduccion") = d.TipoDeduccion
                        row("Concepto") = d.Concepto
                        row("Clave") = d.Clave
                        ' Flat deductions carry separate exempt and taxed amounts, unlike the
                        ' Nomina12 path, which forces exempt to 0.
                        row("ImporteExento") = d.ImporteExento
                        row("ImporteGravado") = d.ImporteGravado

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)
                    Next
                End If

                If Not Nomina.PercepcionesEntity Is Nothing AndAlso Nomina.PercepcionesEntity.PersepcionEntity.Count > 0 Then
                    'Agrega las percepciones
                    'cual es el nodo percepcion
                    For Each p As CFDLib.Entities.PercepcionEntity In Nomina.PercepcionesEntity.PersepcionEntity
                        Dim row As DataRow = ds.HeaderTable.NewRow()
                        row = Me.FillRowInfo(Comprobante, Nomina, ds.HeaderTable.NewRow(), idbitacora)


                        row("TipoMovimiento") = "P"
                        row("TipoPercepcion_Deduccion") = p.TipoPercepcion
                        row("Concepto") = p.Concepto
                        row("Clave") = p.Clave
                        row("ImporteExento") = p.ImporteExento
                        row("ImporteGravado") = p.ImporteGravado

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)

                    Next
                End If

                ' Overtime rows come after all perceptions and are not tied to a specific one.
                ' Concepto and Clave are not set on them.
                If Not Nomina.HorasExtraEntity Is Nothing AndAlso Nomina.HorasExtraEntity.Count > 0 Then
                    For Each p As CFDLib.Entities.HoraExtraEntity In Nomina.HorasExtraEntity

                        Dim row As DataRow = ds.HeaderTable.NewRow()
                        row = Me.FillRowInfo(Comprobante, Nomina, ds.HeaderTable.NewRow(), idbitacora)
                        row("TipoMovimiento") = "H"

                        row("DiasHorasExtra") = p.Dias
                        row("HorasExtra") = p.HorasExtra
                        row("ImportePagadoHorasExtra") = p.ImportePagado
                        row("TipoHorasExtra") = p.TipoHoras

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)

                    Next
                End If

                If Not Nomina.IncapacidadEntity Is Nothing AndAlso Nomina.IncapacidadEntity.Count > 0 Then
                    For Each i As CFDLib.Entities.IncapacidadEntity In Nomina.IncapacidadEntity

                        Dim row As DataRow = ds.HeaderTable.NewRow()
                        row = Me.FillRowInfo(Comprobante, Nomina, ds.HeaderTable.NewRow(), idbitacora)

                        row("TipoMovimiento") = "I"
                        ' The discount is written only on this flat path. FillRowInfo writes "0"
                        ' first, and this line overwrites it.
                        row("DescuentoIncapacidad") = i.Descuento
                        row("DiasIncapacidad") = i.DiasIncapacidad
                        row("TipoIncapacidad") = i.TipoIncapacidad

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)

                    Next
                End If

                ' With no movement rows, neither the log entry nor the book update happens.
                If Not ds Is Nothing AndAlso ds.HeaderTable.Rows.Count > 0 Then

                    Dim RBal As New CLS_ReciboBAL()

                    With Bitacora
                        .Completo = False
                        .Descripcion = "Importado"
                        .FechaGeneracion = Now.Date
                        .FechaImportacion = Now.Date
                        .HasError = False
                        .NombreArchivo = "Importado-" & FilePath.Split("\").Last() & "  "
                        ' The receipt counts are the length of the array GetRFCs returns for the
                        ' built rows. GetRFCs is called once for each count.
                        .NumRecibos = RBal.GetRFCs(ds.HeaderTable).Length
                        .NumRecinosGenerados = RBal.GetRFCs(ds.HeaderTable).Length
                        .NumRegistros = ds.HeaderTable.Rows.Count
                        .Completo = True
                    End With
                    ' The log entry is saved before the book Update, so a failing Update still
                    ' leaves the log saved. ImportXML_ uses the reverse order.
                    BitacoraBAL.Save(Bitacora)

                    ds.Update()
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' 3.3 counterpart of the flat-entity import, chosen by ImportXML. Its flow matches the 3.2
        ''' overload step for step but uses CreateComprobante33 and FillRowInfo33.
        ''' </summary>
        Private Sub CreateRecibosBookDataSet(Comprobante As Facturak.EntityObjects.cfdv3_3.Comprobante, Nomina As CFDLib.Entities.NominaEntity, FilePath As String)
            Try

                Dim ds As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("eRecibos", "1>2")

                Dim Bitacora As New EntityLayer.CLS_BitacoraInfo
                Dim BitacoraBAL As New CLS_BitacoraBAL
                Dim idbitacora As Integer = New CLS_BitacoraBAL().GetNextIdBitacora()

                ' Saves the comprobante and moves the serie folio forward before any row exists.
                ' Unlike CreateRecibosBookDataSet_, there is no cache here, so each call saves
                ' again.
                Dim CFDI As Facturak.CLS_ComprobanteInfo = CreateComprobante33(Comprobante, FilePath)

                If Not Nomina.DeduccionesEntity Is Nothing AndAlso Nomina.DeduccionesEntity.DeduccionEntity.Count > 0 Then
                    'Agrega las deduciones
                    For Each d As CFDLib.Entities.DeduccionEntity In Nomina.DeduccionesEntity.DeduccionEntity
                        Dim row As DataRow = ds.HeaderTable.NewRow() 'Deduccion
                        row = Me.FillRowInfo33(Comprobante, Nomina, ds.HeaderTable.NewRow(), idbitacora)

                        row("TipoMovimiento") = "D"
                        row("TipoPercepcion_Deduccion") = d.TipoDeduccion
                        row("Concepto") = d.Concepto
                        row("Clave") = d.Clave
                        row("ImporteExento") = d.ImporteExento
                        row("ImporteGravado") = d.ImporteGravado

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)
                    Next
                End If

                If Not Nomina.PercepcionesEntity Is Nothing AndAlso Nomina.PercepcionesEntity.PersepcionEntity.Count > 0 Then
                    'Agrega las percepciones
                    'cual es el nodo percepcion
                    For Each p As CFDLib.Entities.PercepcionEntity In Nomina.PercepcionesEntity.PersepcionEntity
                        Dim row As DataRow = ds.HeaderTable.NewRow()
                        row = Me.FillRowInfo33(Comprobante, Nomina, ds.HeaderTable.NewRow(), idbitacora)


                        row("TipoMovimiento") = "P"
                        row("TipoPercepcion_Deduccion") = p.TipoPercepcion
                        row("Concepto") = p.Concepto
                        row("Clave") = p.Clave
                        row("ImporteExento") = p.ImporteExento
                        row("ImporteGravado") = p.ImporteGravado

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)

                    Next
                End If

                If Not Nomina.HorasExtraEntity Is Nothing AndAlso Nomina.HorasExtraEntity.Count > 0 Then
                    For Each p As CFDLib.Entities.HoraExtraEntity In Nomina.HorasExtraEntity

                        Dim row As DataRow = ds.HeaderTable.NewRow()
                        row = Me.FillRowInfo33(Comprobante, Nomina, ds.HeaderTable.NewRow(), idbitacora)
                        row("TipoMovimiento") = "H"

                        row("DiasHorasExtra") = p.Dias
                        row("HorasExtra") = p.HorasExtra
                        row("ImportePagadoHorasExtra") = p.ImportePagado
                        row("TipoHorasExtra") = p.TipoHoras

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)

                    Next
                End If

                If Not Nomina.IncapacidadEntity Is Nothing AndAlso Nomina.IncapacidadEntity.Count > 0 Then
                    For Each i As CFDLib.Entities.IncapacidadEntity In Nomina.IncapacidadEntity

                        Dim row As DataRow = ds.HeaderTable.NewRow()
                        row = Me.FillRowInfo33(Comprobante, Nomina, ds.HeaderTable.NewRow(), idbitacora)

                        row("TipoMovimiento") = "I"
                        row("DescuentoIncapacidad") = i.Descuento
                        row("DiasIncapacidad") = i.DiasIncapacidad
                        row("TipoIncapacidad") = i.TipoIncapacidad

                        row("ComprobanteBookId") = CFDI.ComprobanteBookId
                        row("ComprobanteId") = CFDI.Id
                        row("Procesado") = 1

                        ds.HeaderTable.Rows.Add(row)
                    Next
                End If

                ' Rows are written only when at least one movement exists. The log entry is saved
                ' first and the Update follows.
                If Not ds Is Nothing AndAlso ds.HeaderTable.Rows.Count > 0 Then

                    Dim RBal As New CLS_ReciboBAL()
                    With Bitacora
                        .Completo = False
                        .Descripcion = "Importado"
                        .FechaGeneracion = Now.Date
                        .FechaImportacion = Now.Date
                        .HasError = False
                        .NombreArchivo = "Importado-" & FilePath.Split("\").Last() & "  "
                        .NumRecibos = RBal.GetRFCs(ds.HeaderTable).Length
                        .NumRecinosGenerados = RBal.GetRFCs(ds.HeaderTable).Length
                        .NumRegistros = ds.HeaderTable.Rows.Count
                        .Completo = True
                    End With
                    BitacoraBAL.Save(Bitacora)

                    ds.Update()
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)

            End Try

        End Sub

        'DE ImportFile.aspx
        Private Function FillRowInfo(Comprobante As Facturak.EntityObjects.cfdv3_2.Comprobante, Nomina As CFDLib.Entities.NominaEntity, Row As DataRow, IdBitacora As Integer) As System.Data.DataRow

            ' Common columns for the 3.2 flat path. It also copies the receptor's full address, so
            ' the Receptor must have a Domicilio node.
            Row("Series_Folios") = Comprobante.serie + Comprobante.folio
            Row("Serie") = Comprobante.serie
            Row("Sucursal") = 1
            Row("Moneda") = Comprobante.Moneda
            ' A missing exchange rate is stored as DBNull, and any present value is stored as
            ' given.
            Row("TipodeCambio") = IIf(Not Comprobante.TipoCambio Is Nothing, Comprobante.TipoCambio, DBNull.Value)
            Row("NoControl") = DBNull.Value
            Row("MetodoPago") = Comprobante.metodoDePago 'OK
            Row("CondicionesDePago") = Comprobante.condicionesDePago 'OK
            Row("FormaPago") = Comprobante.formaDePago 'OK
            Row("RFC") = Comprobante.Receptor.rfc 'OK clientes
            Row("RazonSocial") = Comprobante.Receptor.nombre 'OK clientes
            Row("Calle") = Comprobante.Receptor.Domicilio.calle 'OK clientes
            Row("NoExterior") = Comprobante.Receptor.Domicilio.noExterior 'OK clientes
            Row("NoInterior") = Comprobante.Receptor.Domicilio.noInterior 'OK clientes
            Row("Referencia") = Comprobante.Receptor.Domicilio.referencia 'OK clientes
            Row("Colonia") = Comprobante.Receptor.Domicilio.colonia 'OK clientes
            Row("Localidad") = Comprobante.Receptor.Domicilio.localidad 'OK clientes
            Row("Municipio") = Comprobante.Receptor.Domicilio.municipio 'OK clientes
            Row("Estado") = Comprobante.Receptor.Domicilio.estado 'OK clientes
            Row("Pais") = Comprobante.Receptor.Domicilio.pais 'OK clientes
            Row("CodigoPostal") = Comprobante.Receptor.Domicilio.codigoPostal 'OK clientes
            Row("Email") = DBNull.Value
            Row("Subtotal") = Val(Comprobante.subTotal)
            Row("IVAImporte") = DBNull.Value
            Row("IdBitacora") = IdBitacora
            Row("ErrorMessage") = "Importado OK"

            ' The total here is the comprobante total parsed with Val, not a sum of payroll totals
            ' as in FillRowInfo33_.
            Row("Total") = Val(Comprobante.total)
            Row("ConceptoPago") = Comprobante.Conceptos(0).descripcion

            Row("RegistroPatronal") = Nomina.RegistroPatronal
            Row("NumEmpleado") = Nomina.NumEmpleado
            Row("CURP") = Nomina.Curp
            Row("TipoRegimen") = Nomina.TipoRegimen
            Row("NumSeguridadSocial") = Nomina.NumSeguridadSocial
            Row("FechaPago") = Nomina.FechaPago
            Row("FechaInicialPago") = Nomina.FechaInicialPago
            Row("FechaFinalPago") = Nomina.FechaFinalPago
            Row("NumDiasPagados") = Nomina.NumDiasPagados
            Row("Departamento") = Nomina.Departamento
            ' The CLABE column is filled from the Nomina table's Clabe attribute, read by
            ' CreateNominaObject.
            Row("CLABE") = Nomina.Clabe
            Row("Banco") = Nomina.Banco
            Row("FechaInicioRelLaboral") = Nomina.FechaInicioRelLaboral
            Row("Antiguedad") = Nomina.Antiguedad
            Row("Puesto") = Nomina.Puesto
            Row("TipoContrato") = Nomina.TipoContrato
            Row("TipoJornada") = Nomina.TipoJornada
            Row("PeriodicidadPago") = Nomina.PeriodicidadPago
            ' Builds the same RFC + employee + yyyyMMdd start + yyyyMMdd end key as the other fill
            ' methods.
            Row("ClaveNomina") = Row("RFC") + Row("NumEmpleado") + Nomina.FechaInicialPago.ToString("yyyyMMdd") + Nomina.FechaFinalPago.ToString("yyyyMMdd")
            Row("SalarioBaseCotApor") = Nomina.SalarioBaseCotApoor
            Row("RiesgoPuesto") = Nomina.RiesgoPuesto
            Row("SalarioDiarioIntegrado") = Nomina.SalarioDiarioIntegrado

            ' Zero defaults for the movement-specific columns. The caller then overwrites the
            ' columns its movement type uses.
            Row("DiasHorasExtra") = "0"
            Row("HorasExtra") = "0"
            Row("ImportePagadoHorasExtra") = "0"
            Row("HorasExtra") = "0"
            Row("TipoHorasExtra") = "0"
            Row("DescuentoIncapacidad") = "0"
            Row("DiasIncapacidad") = "0"
            Row("TipoIncapacidad") = "0"

            Return Row


        End Function

        ''' <summary>
        ''' Common columns for the 3.3 flat path. Unlike FillRowInfo33_, it reads the flat
        ''' NominaEntity, fills CLABE, takes Total from the comprobante and writes no country,
        ''' version, payroll type, related UUIDs or address.
        ''' </summary>
        Private Function FillRowInfo33(Comprobante As Facturak.EntityObjects.cfdv3_3.Comprobante, Nomina As CFDLib.Entities.NominaEntity, Row As DataRow, IdBitacora As Integer) As System.Data.DataRow

            Row("Series_Folios") = Comprobante.Serie + Comprobante.Folio
            Row("Serie") = Comprobante.Serie
            Row("Sucursal") = 1
            Row("Moneda") = Comprobante.Moneda
            ' A zero exchange rate becomes DBNull; any other value is stored as given.
            Row("TipodeCambio") = IIf(Comprobante.TipoCambio <> 0, Comprobante.TipoCambio, DBNull.Value)
            Row("NoControl") = DBNull.Value
            Row("MetodoPago") = Comprobante.MetodoPago 'OK
            Row("CondicionesDePago") = Comprobante.CondicionesDePago 'OK
            Row("FormaPago") = Comprobante.FormaPago 'OK
            Row("RFC") = Comprobante.Receptor.Rfc 'OK clientes
            Row("RazonSocial") = Comprobante.Receptor.Nombre 'OK clientes
            Row("Email") = DBNull.Value
            Row("Subtotal") = Val(Comprobante.SubTotal)
            Row("IVAImporte") = DBNull.Value
            Row("IdBitacora") = IdBitacora
            Row("ErrorMessage") = "Importado OK"

            ' Val parses the comprobante Total, so the value is a Double and not a sum of payroll
            ' totals.
            Row("Total") = Val(Comprobante.Total)
            Row("ConceptoPago") = Comprobante.Conceptos(0).Descripcion

            Row("RegistroPatronal") = Nomina.RegistroPatronal
            Row("NumEmpleado") = Nomina.NumEmpleado
            Row("CURP") = Nomina.Curp
            Row("TipoRegimen") = Nomina.TipoRegimen
            Row("NumSeguridadSocial") = Nomina.NumSeguridadSocial
            Row("FechaPago") = Nomina.FechaPago
            Row("FechaInicialPago") = Nomina.FechaInicialPago
            Row("FechaFinalPago") = Nomina.FechaFinalPago
            Row("NumDiasPagados") = Nomina.NumDiasPagados
            Row("Departamento") = Nomina.Departamento
            Row("CLABE") = Nomina.Clabe
            Row("Banco") = Nomina.Banco
            Row("FechaInicioRelLaboral") = Nomina.FechaInicioRelLaboral
            Row("Antiguedad") = Nomina.Antiguedad
            Row("Puesto") = Nomina.Puesto
            Row("TipoContrato") = Nomina.TipoContrato
            Row("TipoJornada") = Nomina.TipoJornada
            Row("PeriodicidadPago") = Nomina.PeriodicidadPago
            Row("ClaveNomina") = Row("RFC") + Row("NumEmpleado") + Nomina.FechaInicialPago.ToString("yyyyMMdd") + Nomina.FechaFinalPago.ToString("yyyyMMdd")
            Row("SalarioBaseCotApor") = Nomina.SalarioBaseCotApoor
            Row("RiesgoPuesto") = Nomina.RiesgoPuesto
            Row("SalarioDiarioIntegrado") = Nomina.SalarioDiarioIntegrado

            ' The same zero defaults as the other fill methods.
            Row("DiasHorasExtra") = "0"
            Row("HorasExtra") = "0"
            Row("ImportePagadoHorasExtra") = "0"
            Row("HorasExtra") = "0"
            Row("TipoHorasExtra") = "0"
            Row("DescuentoIncapacidad") = "0"
            Row("DiasIncapacidad") = "0"
            Row("TipoIncapacidad") = "0"

            Return Row


        End Function
        ''' <summary>
        ''' Turns a 3.2 comprobante into a saved comprobante record. It checks the issuer, reads the
        ''' XML text and stamp, builds an operation header with concepts and taxes to find the
        ''' serie, fills the comprobante record with the XML minus any addenda and with its original
        ''' string, saves it, moves the serie's next folio forward and returns the record with its
        ''' new Id. It is declared As Object, and callers assign the result to the comprobante info
        ''' type.
        ''' </summary>
        Private Function CreateComprobante(Comprobante As Facturak.EntityObjects.cfdv3_2.Comprobante, XMLPath As String) As Object
            Try
                If Not String.IsNullOrEmpty(XMLPath) Then
                    If Not Comprobante Is Nothing Then
                        Dim TipoComprobante As Facturak.CLS_TipoComprobanteInfo = Nothing
                        Dim Compania As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL

                        ' Compares the company RFC with the issuer RFC as-is and case-sensitively,
                        ' with no upper-casing as done in GetXmlFileInfo.
                        If String.Compare(Compania.GetCompaniaInfo().Rfc, Comprobante.Emisor.rfc) <> 0 Then
                            Throw New Exception("Este comprobante no fue emitido para esta empresa.")
                        End If

                        Dim XML As String = CLS_FileAccess.ReadTextFile(XMLPath)

                        Dim SerieBal As New Facturak.BusinessLayer.CLS_SerieBAL

                        SerieBal.ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

                        Dim TotalTraslados As Decimal = 0

                        ' Adds up all transfer tax amounts. For example, 160 and 40 give 200,
                        ' which later becomes both TotalIva and the record's Iva.
                        If Not Comprobante.Impuestos Is Nothing AndAlso Not Comprobante.Impuestos.Traslados Is Nothing AndAlso Comprobante.Impuestos.Traslados.Count > 0 Then
                            For i As Integer = 0 To Comprobante.Impuestos.Traslados.Count - 1
                                TotalTraslados += Comprobante.Impuestos.Traslados(i).importe
                            Next
                        End If

                        ' Serie is made non-Nothing here, so the IIf and If Nothing tests on Serie
                        ' below always take the Serie branch.
                        If Comprobante.serie Is Nothing Then Comprobante.serie = String.Empty

                        'Carga la Cabecera de la Factura e intenta guardarla con su detalle
                        Dim Operacion As New Facturak.CLS_OperacionInfo
                        With Operacion
                            .FolioNumber = Comprobante.folio 'FolioNumber
                            .FolioSerie = IIf(Not Comprobante.serie Is Nothing, Comprobante.serie, "")
                            .FechaFactura = Comprobante.fecha 'FechaDocumento
                            .FormaPago = Comprobante.formaDePago 'FormaPago
                            .CondicionesPago = Comprobante.condicionesDePago 'CondicionesPago
                            .MetodoPago = Comprobante.metodoDePago 'MetodoPago
                            .MotivoDescuento = Comprobante.motivoDescuento 'MotivoDescuento
                            ' "PESOS" is only a default; a Moneda present in the comprobante
                            ' replaces it a few lines below.
                            .Moneda = "PESOS" 'Moneda
                            Dim RecibosHandler As New CFDLib.Bussines.FacturaHandler()
                            ' The UUID and stamp date come from parsing the raw XML text, not from
                            ' the typed comprobante.
                            Dim tfd As CFDLib.Entities.TimbreFiscalDigitalEntity = RecibosHandler.GetTimbreFiscalDigital(XML)
                            .UUID = tfd.UUID
                            .FechaTimbrado = tfd.FechaTimbrado

                            If Not Comprobante.Moneda Is Nothing Then .Moneda = Comprobante.Moneda
                            ' A numeric TipoCambio such as "17.5" becomes 17.5. A missing or
                            ' non-numeric one leaves Paridad at 0, and the next line turns that
                            ' into 1.
                            If Not Comprobante.TipoCambio Is Nothing AndAlso IsNumeric(Comprobante.TipoCambio) Then .Paridad = Val(Comprobante.TipoCambio)
                            If .Paridad = 0 Then .Paridad = 1

                            .UUID = tfd.UUID  'NumeroControl
                            .NumeroControl = String.Format("{0}", .UUID)
                            .NumeroOrden = 0 'NumeroOrden
                            .NumeroRemision = 0 'NumeroRemision

                            If Not Comprobante.serie Is Nothing Then .FolioSerie = Comprobante.serie

                            If Not Comprobante.folio Is Nothing Then .FolioNumber = Comprobante.folio

                            .InvoiceDate = Comprobante.fecha

                            Dim Sucursal As New Facturak.CLS_SurcursalInfo
                            .Sucursal.Nombre = "" 'ClienteSucursalNombre
                            ' The branch address comes from the issuer's ExpedidoEn node, which
                            ' must be present.
                            .Sucursal.Calle = Comprobante.Emisor.ExpedidoEn.calle 'ClienteSucursalCalle
                            .Sucursal.CodigoPostal = Comprobante.Emisor.ExpedidoEn.codigoPostal 'ClienteSucursalCodigoPostal
                            .Sucursal.Colonia = Comprobante.Emisor.ExpedidoEn.colonia 'ClienteSucursalColonia
                            .Sucursal.Estado = Comprobante.Emisor.ExpedidoEn.estado 'ClienteSucursalEstado
                            .Sucursal.Localidad = Comprobante.Emisor.ExpedidoEn.localidad 'ClienteSucursalLocalidad
                            .Sucursal.Municipio = Comprobante.Emisor.ExpedidoEn.municipio 'ClienteSucursalMunicipio
                            .Sucursal.NoExterior = Comprobante.Emisor.ExpedidoEn.noExterior 'ClienteSucursalNoExterior
                            .Sucursal.NoInterior = Comprobante.Emisor.ExpedidoEn.noInterior
                            .Sucursal.Pais = Comprobante.Emisor.ExpedidoEn.pais 'ClienteSucursalPais
                            .Sucursal.Referencia = Comprobante.Emisor.ExpedidoEn.referencia 'ClienteSucursalReferencia
                            'Datos del Receptor del Comprobante
                            .Receptor.ClaveCliente = "" 'ClienteClave
                            ' These issuer values are overwritten by the receptor block below, so
                            ' the record ends up with the receptor's RFC, name and address.
                            .Receptor.Rfc = Comprobante.Emisor.rfc 'ClienteRfc
                            .Receptor.NombreComercial = Comprobante.Emisor.nombre 'ClienteNombreComercial
                            .Receptor.RazonSocial = Comprobante.Emisor.nombre 'ClienteRazonSocial
                            .Receptor.DomicilioFical.Calle = Comprobante.Emisor.DomicilioFiscal.calle 'ClienteCalle
                            .Receptor.DomicilioFical.noExterior = Comprobante.Emisor.DomicilioFiscal.noExterior 'ClienteNoExterior
                            .Receptor.DomicilioFical.noInterior = Comprobante.Emisor.DomicilioFiscal.noInterior 'ClienteNoInterior
                            .Receptor.DomicilioFical.Referencia = Comprobante.Emisor.DomicilioFiscal.referencia 'ClienteReferencia
                            .Receptor.DomicilioFical.Colonia = Comprobante.Emisor.DomicilioFiscal.colonia 'ClienteColonia
                            .Receptor.DomicilioFical.Localidad = Comprobante.Emisor.DomicilioFiscal.localidad 'ClienteLocalidad
                            .Receptor.DomicilioFical.Municipio = Comprobante.Emisor.DomicilioFiscal.municipio 'ClienteMunicipio
                            .Receptor.DomicilioFical.Estado = Comprobante.Emisor.DomicilioFiscal.estado 'ClienteEstado
                            .Receptor.DomicilioFical.Pais = Comprobante.Emisor.DomicilioFiscal.pais 'ClientePais
                            .Receptor.DomicilioFical.CodigoPostal = Comprobante.Emisor.DomicilioFiscal.codigoPostal 'ClienteCodigoPostal
                            .Receptor.Email = "" 'ClienteEmail
                            'Datos del Domicilio de Envío del Receptor del Comprobante
                            .EntregarA.NombreComercial = "" 'ClienteSucursalNombreComercial
                            .EntregarA.RazonSocial = "" 'ClienteSucursalRazonSocial
                            .EntregarA.DomicilioFical.Colonia = ""
                            .EntregarA.DomicilioFical.Estado = ""

                            .Receptor.ClaveCliente = "" 'ClienteClave
                            .Receptor.Rfc = Comprobante.Receptor.rfc 'ClienteRfc
                            .Receptor.NombreComercial = Comprobante.Receptor.nombre 'ClienteNombreComercial
                            .Receptor.RazonSocial = Comprobante.Receptor.nombre 'ClienteRazonSocial
                            .Receptor.DomicilioFical.Calle = Comprobante.Receptor.Domicilio.calle 'ClienteCalle
                            .Receptor.DomicilioFical.noExterior = Comprobante.Receptor.Domicilio.noExterior 'ClienteNoExterior
                            .Receptor.DomicilioFical.noInterior = Comprobante.Receptor.Domicilio.noInterior 'ClienteNoInterior
                            .Receptor.DomicilioFical.Referencia = Comprobante.Receptor.Domicilio.referencia 'ClienteReferencia
                            .Receptor.DomicilioFical.Colonia = Comprobante.Receptor.Domicilio.colonia 'ClienteColonia
                            .Receptor.DomicilioFical.Localidad = Comprobante.Receptor.Domicilio.localidad 'ClienteLocalidad
                            .Receptor.DomicilioFical.Municipio = Comprobante.Receptor.Domicilio.municipio 'ClienteMunicipio
                            .Receptor.DomicilioFical.Estado = Comprobante.Receptor.Domicilio.estado 'ClienteEstado
                            .Receptor.DomicilioFical.Pais = Comprobante.Receptor.Domicilio.pais 'ClientePais
                            .Receptor.DomicilioFical.CodigoPostal = Comprobante.Receptor.Domicilio.codigoPostal 'ClienteCodigoPostal
                            .Receptor.Email = "" 'ClienteEmail
                            'Datos del Domicilio de Envío del Receptor del Comprobante
                            .EntregarA.NombreComercial = "" 'ClienteSucursalNombreComercial
                            .EntregarA.RazonSocial = "" 'ClienteSucursalRazonSocial
                            .EntregarA.DomicilioFical.Colonia = ""
                            .EntregarA.DomicilioFical.Estado = ""

                            .Subtotal = Comprobante.subTotal 'Subtotal
                            .DescuentoPorciento = 0
                            .DescuentoImporte = Comprobante.descuento 'DescuentoImporte

                            If (Not Comprobante.Impuestos Is Nothing) AndAlso Not (Comprobante.Impuestos.Retenciones Is Nothing) AndAlso (Comprobante.Impuestos.Retenciones.Count > 0) Then
                                For Each ret1 As Object In Comprobante.Impuestos.Retenciones
                                    ' The retention code is converted with CInt. Code 0 adds to
                                    ' IsrRetenido and any other code adds to IvaRetenido. For
                                    ' example, entries (0, 100) and (2, 50) give 100 and 50.
                                    If CInt(ret1.impuesto) = 0 Then
                                        .IsrRetenido += ret1.importe
                                    Else
                                        .IvaRetenido += ret1.importe
                                    End If
                                Next
                            End If
                            If (Not Comprobante.Impuestos Is Nothing) AndAlso (Not Comprobante.Impuestos.Traslados Is Nothing) AndAlso (Comprobante.Impuestos.Traslados.Count > 0) Then
                                ' The VAT rate is taken from the first transfer only, even when
                                ' several exist.
                                .TasaIva = Comprobante.Impuestos.Traslados(0).tasa
                            End If

                            .TotalIva = TotalTraslados 'TotalIva
                            .TotalImporte = Comprobante.total 'TotalImporte

                            'Detalle de Factura

                            If Not (Comprobante.Conceptos Is Nothing) AndAlso (Comprobante.Conceptos.Count > 0) Then
                                ' Concepts are read late-bound through Object, so the member names
                                ' must match the 3.2 concept type at run time.
                                For Each Detalle As Object In Comprobante.Conceptos
                                    Dim DetalleInfo As New Facturak.CLS_OperacionDetalleInfo

                                    DetalleInfo.Cantidad = Detalle.cantidad
                                    DetalleInfo.Descripcion = Detalle.descripcion
                                    DetalleInfo.Importe = Detalle.importe
                                    DetalleInfo.Codigo = Detalle.noIdentificacion
                                    DetalleInfo.Unidades = Detalle.unidad 'Unidades
                                    DetalleInfo.ValorUnitario = Detalle.valorUnitario 'ValorUnitario

                                    .Detalle.Add(DetalleInfo)
                                Next
                            End If

                            Dim tcBal As New Facturak.CLS_TipoComprobanteBAL

                            tcBal.ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
                            ' The operation type is looked up by the key "R", and its Descripcion
                            ' is then set to "R" on the returned object.
                            TipoComprobante = tcBal.GetTipoComprobanteByClave("R")

                            .TipoComprobante = TipoComprobante
                            .TipoComprobante.Descripcion = "R"

                            'Obterner el BookId desde la Serie
                            .Serie = SerieBal.GetSeriesBySerie(Comprobante.serie)
                            If Not .Serie Is Nothing Then
                                .BookId = .Serie.BookId
                                .IsGenerated = True

                                ' Moves NextFolio up to a numeric folio only when that folio is
                                ' higher. For example, NextFolio 120 with folio "125" becomes 125,
                                ' while folio "90" or a non-numeric folio leaves 120.
                                If IsNumeric(Comprobante.folio) Then
                                    If CDbl(Comprobante.folio) > .Serie.NextFolio Then .Serie.NextFolio = CLng(Comprobante.folio)
                                End If
                            Else
                                Throw New Exception(String.Format("No se encuentra registrada la serie {0} en este proyecto", Comprobante.serie))
                            End If
                        End With

                        'Carga el CFD
                        Dim CFDI As New Facturak.CLS_ComprobanteInfo
                        Dim Bal As New Facturak.BusinessLayer.Interfaces.CLS_ImportCFDBAL

                        'Carga los Atributos del CFD
                        With CFDI
                            .CertificateSerialNumber = Comprobante.noCertificado
                            .CFDXML = XML

                            Dim i As Integer
                            Dim j As Integer

                            ' Cuts the addenda out before storing the XML. The start is the
                            ' opening tag, and the end is past the last closing tag: 9 is the
                            ' length of "/Addenda>" and 10 the length of "Addenda />". For
                            ' example, "<Addenda><x/></Addenda>" is removed whole.
                            If .CFDXML.Contains("<Addenda>") Then
                                i = .CFDXML.IndexOf("<Addenda")
                                If .CFDXML.Contains("/Addenda>") Then
                                    j = .CFDXML.LastIndexOf("/Addenda>") + 9
                                Else
                                    j = .CFDXML.LastIndexOf("Addenda />") + 10
                                End If
                                .CFDXML = .CFDXML.Remove(i, j - i)
                            ' The same removal for the namespaced form, where 14 is the length of
                            ' "/cfdi:Addenda>". Only one of the two forms is handled per file.
                            ElseIf .CFDXML.Contains("<cfdi:Addenda>") Then
                                i = .CFDXML.IndexOf("<cfdi:Addenda")
                                If .CFDXML.Contains("/cfdi:Addenda>") Then
                                    j = .CFDXML.LastIndexOf("/cfdi:Addenda>") + 14
                                Else
                                    j = .CFDXML.LastIndexOf("Addenda />") + 10
                                End If
                                .CFDXML = .CFDXML.Remove(i, j - i)
                            End If

                            .DigitalSeal = Comprobante.sello
                            Dim clave As New System.Random

                            ' Next(1, 999) returns a value from 1 to 998. It is passed to
                            ' GetOriginalString, where it serves only to name the temporary files.
                            Dim nrnd As Integer = clave.Next(1, 999)

                            Dim clrand As String = $"{Format(Now, "yyyyMMddHHmmss")}{nrnd}"

                            clrand = Comprobante.Emisor.rfc + clrand

                            ' The original string is produced by the import BAL's own
                            ' GetOriginalString from the file on disk, not from the addenda-free
                            ' text above.
                            .OriginalString = Bal.GetOriginalString(XMLPath, nrnd) 'Cadena Original

                            .FechaTimbrado = Operacion.FechaTimbrado
                            .UUID = Operacion.UUID

                            .FolioSeries = IIf(Not Comprobante.serie Is Nothing, Comprobante.serie, "")
                            .FolioNumber = Comprobante.folio
                            .Version = Comprobante.version
                            .InvoiceDate = Comprobante.fecha

                            .EmisorRFC = Comprobante.Emisor.rfc
                            .EmisorName = Comprobante.Emisor.nombre
                            .ReceptorRfc = Comprobante.Receptor.rfc
                            .ReceptorName = Comprobante.Receptor.nombre

                            .SubTotal = Comprobante.subTotal
                            .TasaIVA = Operacion.TasaIva
                            ' Iva is set twice. The later assignment of TotalTraslados is the
                            ' value that is saved.
                            .Iva = Comprobante.Impuestos.totalImpuestosTrasladados
                            .Total = Comprobante.total
                            .Iva = TotalTraslados

                            ' Falls back to "MXN" when Moneda is Nothing or empty.
                            .Moneda = IIf(Not Comprobante.Moneda Is Nothing AndAlso Comprobante.Moneda <> String.Empty, Comprobante.Moneda, "MXN")
                            .IsCancelled = False
                            .IsSent = False

                            .SerieId = Operacion.Serie.Id
                            .OperationType = TipoComprobante.Id
                        End With

                        Dim BalCFDI As New Facturak.BusinessLayer.CLS_ComprobanteBAL
                        BalCFDI.ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
                        ' The save happens before the folio update, so a failing save leaves the
                        ' serie unchanged. The returned id becomes the record's Id below.
                        Dim NewId As Integer = BalCFDI.Save(CFDI, DateTime.MinValue)

                        'Actualizar el folio
                        SerieBal.SetNextFolioTo(Operacion.Serie, Operacion.Serie.NextFolio)

                        CFDI.Id = NewId

                        Return CFDI
                    Else
                        Throw New Exception("No recibí los parámetros para ejecutar esta función.")
                    End If
                Else
                    Throw New Exception("No recibí los parámetros necesarios para ejecutar esta función.")
                End If
            Catch ex As Exception
                ' The message carries a fixed prefix, the original message and the stack trace. It
                ' is printed to the console and rethrown, so callers that keep only Message still
                ' get the whole text.
                Dim msg As String = String.Format("CLS_ImportCFDBAL.ImportCFD: {0} {1} {2}", ex.Message, vbCrLf, ex.StackTrace)
                Console.WriteLine(msg)
                Throw New Exception(msg)

            End Try


        End Function

        ''' <summary>
        ''' 3.3 counterpart of CreateComprobante, used by both the Nomina12 and the flat 3.3 paths.
        ''' It follows the same steps but has no address nodes, uses LugarExpedicion for the branch
        ''' postal code and reads numeric TipoCambio and Impuestos with a Nothing check.
        ''' </summary>
        Private Function CreateComprobante33(Comprobante As Facturak.EntityObjects.cfdv3_3.Comprobante, XMLPath As String) As Object
            Try
                If Not String.IsNullOrEmpty(XMLPath) Then
                    If Not Comprobante Is Nothing Then
                        Dim TipoComprobante As Facturak.CLS_TipoComprobanteInfo = Nothing
                        Dim Compania As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL

                        ' The same case-sensitive, non-upper-cased RFC comparison as in the 3.2
                        ' version.
                        If String.Compare(Compania.GetCompaniaInfo().Rfc, Comprobante.Emisor.Rfc) <> 0 Then
                            Throw New Exception("Este comprobante no fue emitido para esta empresa.")
                        End If

                        Dim XML As String = CLS_FileAccess.ReadTextFile(XMLPath)

                        Dim SerieBal As New Facturak.BusinessLayer.CLS_SerieBAL

                        SerieBal.ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString

                        Dim TotalTraslados As Decimal = 0

                        ' Adds up the transfer taxes, for example 160 + 40 = 200. The sum becomes
                        ' both TotalIva and the record's Iva.
                        If Not Comprobante.Impuestos Is Nothing AndAlso Not Comprobante.Impuestos.Traslados Is Nothing AndAlso Comprobante.Impuestos.Traslados.Count > 0 Then
                            For i As Integer = 0 To Comprobante.Impuestos.Traslados.Count - 1
                                TotalTraslados += Comprobante.Impuestos.Traslados(i).Importe
                            Next
                        End If

                        ' ImportXML_ relies on this. The same object later reaches FillRowInfo33_,
                        ' so Serie + Folio there never concatenates Nothing.
                        If Comprobante.Serie Is Nothing Then Comprobante.Serie = String.Empty

                        'Carga la Cabecera de la Factura e intenta guardarla con su detalle
                        Dim Operacion As New Facturak.CLS_OperacionInfo
                        With Operacion
                            .FolioNumber = Comprobante.Folio 'FolioNumber
                            .FolioSerie = IIf(Not Comprobante.Serie Is Nothing, Comprobante.Serie, "")
                            .FechaFactura = Comprobante.Fecha 'FechaDocumento
                            .FormaPago = Comprobante.FormaPago 'FormaPago
                            .CondicionesPago = Comprobante.CondicionesDePago 'CondicionesPago
                            .MetodoPago = Comprobante.MetodoPago 'MetodoPago
                            .Moneda = Comprobante.Moneda

                            Dim RecibosHandler As New CFDLib.Bussines.FacturaHandler()
                            Dim tfd As CFDLib.Entities.TimbreFiscalDigitalEntity = RecibosHandler.GetTimbreFiscalDigital(XML)
                            .UUID = tfd.UUID
                            .FechaTimbrado = tfd.FechaTimbrado

                            If Not Comprobante.Moneda Is Nothing Then .Moneda = Comprobante.Moneda
                            ' A rate of 0 is skipped. For example, 20.1 sets Paridad to 20.1, and
                            ' 0 leaves Paridad at 0, which the next line turns into 1.
                            If Comprobante.TipoCambio <> 0 AndAlso IsNumeric(Comprobante.TipoCambio) Then .Paridad = Val(Comprobante.TipoCambio)
                            If .Paridad = 0 Then .Paridad = 1

                            .UUID = tfd.UUID  'NumeroControl
                            .NumeroControl = String.Format("{0}", .UUID)
                            .NumeroOrden = 0 'NumeroOrden
                            .NumeroRemision = 0 'NumeroRemision

                            If Not Comprobante.Serie Is Nothing Then .FolioSerie = Comprobante.Serie

                            If Not Comprobante.Folio Is Nothing Then .FolioNumber = Comprobante.Folio

                            .InvoiceDate = Comprobante.Fecha

                            Dim Sucursal As New Facturak.CLS_SurcursalInfo
                            .Sucursal.Nombre = "" 'ClienteSucursalNombre
                            ' In 3.3 only the issuing postal code is known, so the branch gets
                            ' just that.
                            .Sucursal.CodigoPostal = Comprobante.LugarExpedicion

                            .Receptor.ClaveCliente = "" 'ClienteClave
                            .Receptor.Rfc = Comprobante.Emisor.Rfc 'ClienteRfc
                            .Receptor.NombreComercial = Comprobante.Emisor.Nombre 'ClienteNombreComercial
                            .Receptor.RazonSocial = Comprobante.Emisor.Nombre 'ClienteRazonSocial
                            .Receptor.Email = "" 'ClienteEmail
                            'Datos del Domicilio de Envío del Receptor del Comprobante
                            .EntregarA.NombreComercial = "" 'ClienteSucursalNombreComercial
                            .EntregarA.RazonSocial = "" 'ClienteSucursalRazonSocial
                            .EntregarA.DomicilioFical.Colonia = ""
                            .EntregarA.DomicilioFical.Estado = ""

                            .Receptor.ClaveCliente = "" 'ClienteClave
                            ' Overwrites the issuer values just assigned. The final receptor data
                            ' is the comprobante receptor's.
                            .Receptor.Rfc = Comprobante.Receptor.Rfc 'ClienteRfc
                            .Receptor.NombreComercial = Comprobante.Receptor.Nombre 'ClienteNombreComercial
                            .Receptor.RazonSocial = Comprobante.Receptor.Nombre 'ClienteRazonSocial
                            .Receptor.Email = "" 'ClienteEmail
                            'Datos del Domicilio de Envío del Receptor del Comprobante
                            .EntregarA.NombreComercial = "" 'ClienteSucursalNombreComercial
                            .EntregarA.RazonSocial = "" 'ClienteSucursalRazonSocial
                            .EntregarA.DomicilioFical.Colonia = ""
                            .EntregarA.DomicilioFical.Estado = ""

                            .Subtotal = Comprobante.SubTotal 'Subtotal
                            .DescuentoPorciento = 0
                            .DescuentoImporte = Comprobante.Descuento 'DescuentoImporte

                            If (Not Comprobante.Impuestos Is Nothing) AndAlso Not (Comprobante.Impuestos.Retenciones Is Nothing) AndAlso (Comprobante.Impuestos.Retenciones.Count > 0) Then
                                For Each ret1 As Object In Comprobante.Impuestos.Retenciones
                                    ' Late-bound retention read. Code 0 goes to ISR and any other
                                    ' code to IVA, as in the 3.2 version.
                                    If CInt(ret1.impuesto) = 0 Then
                                        .IsrRetenido += ret1.importe
                                    Else
                                        .IvaRetenido += ret1.importe
                                    End If
                                Next
                            End If
                            If (Not Comprobante.Impuestos Is Nothing) AndAlso (Not Comprobante.Impuestos.Traslados Is Nothing) AndAlso (Comprobante.Impuestos.Traslados.Count > 0) Then
                            End If

                            .TotalIva = TotalTraslados 'TotalIva
                            .TotalImporte = Comprobante.Total 'TotalImporte

                            'Detalle de Factura

                            If Not (Comprobante.Conceptos Is Nothing) AndAlso (Comprobante.Conceptos.Count > 0) Then
                                ' Concepts are read late-bound with lowercase member names. VB
                                ' member lookup ignores case, so these resolve against the 3.3
                                ' concept type too.
                                For Each Detalle As Object In Comprobante.Conceptos
                                    Dim DetalleInfo As New Facturak.CLS_OperacionDetalleInfo

                                    DetalleInfo.Cantidad = Detalle.cantidad
                                    DetalleInfo.Descripcion = Detalle.descripcion
                                    DetalleInfo.Importe = Detalle.importe
                                    DetalleInfo.Codigo = Detalle.noIdentificacion
                                    DetalleInfo.Unidades = Detalle.unidad 'Unidades
                                    DetalleInfo.ValorUnitario = Detalle.valorUnitario 'ValorUnitario

                                    .Detalle.Add(DetalleInfo)
                                Next
                            End If

                            Dim tcBal As New Facturak.CLS_TipoComprobanteBAL

                            tcBal.ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
                            TipoComprobante = tcBal.GetTipoComprobanteByClave("R")

                            .TipoComprobante = TipoComprobante
                            .TipoComprobante.Descripcion = "R"

                            'Obterner el BookId desde la Serie
                            .Serie = SerieBal.GetSeriesBySerie(Comprobante.Serie)
                            If Not .Serie Is Nothing Then
                                .BookId = .Serie.BookId
                                .IsGenerated = True

                                If IsNumeric(Comprobante.Folio) Then
                                    If CDbl(Comprobante.Folio) > .Serie.NextFolio Then .Serie.NextFolio = CLng(Comprobante.Folio)
                                End If
                            Else
                                Throw New Exception(String.Format("No se encuentra registrada la serie {0} en este proyecto", Comprobante.Serie))
                            End If
                        End With

                        'Carga el CFD
                        Dim CFDI As New Facturak.CLS_ComprobanteInfo
                        Dim Bal As New Facturak.BusinessLayer.Interfaces.CLS_ImportCFDBAL

                        'Carga los Atributos del CFD
                        With CFDI
                            .CertificateSerialNumber = Comprobante.NoCertificado
                            .CFDXML = XML

                            Dim i As Integer
                            Dim j As Integer

                            ' The same addenda cut as in CreateComprobante: from the opening tag
                            ' to past the last closing tag, or past the self-closing form.
                            If .CFDXML.Contains("<Addenda>") Then
                                i = .CFDXML.IndexOf("<Addenda")
                                If .CFDXML.Contains("/Addenda>") Then
                                    j = .CFDXML.LastIndexOf("/Addenda>") + 9
                                Else
                                    j = .CFDXML.LastIndexOf("Addenda />") + 10
                                End If
                                .CFDXML = .CFDXML.Remove(i, j - i)
                            ElseIf .CFDXML.Contains("<cfdi:Addenda>") Then
                                i = .CFDXML.IndexOf("<cfdi:Addenda")
                                If .CFDXML.Contains("/cfdi:Addenda>") Then
                                    j = .CFDXML.LastIndexOf("/cfdi:Addenda>") + 14
                                Else
                                    j = .CFDXML.LastIndexOf("Addenda />") + 10
                                End If
                                .CFDXML = .CFDXML.Remove(i, j - i)
                            End If

                            .DigitalSeal = Comprobante.Sello
                            Dim clave As New System.Random

                            ' A value from 1 to 998, used by GetOriginalString only to keep its
                            ' temporary file names apart.
                            Dim nrnd As Integer = clave.Next(1, 999)
                            Dim clrand As String = $"{Format(Now, "yyyyMMddHHmmss")}{nrnd}"

                            clrand = Comprobante.Emisor.Rfc + clrand

                            .OriginalString = Bal.GetOriginalString(XMLPath, nrnd) 'Cadena Original

                            .FechaTimbrado = Operacion.FechaTimbrado
                            .UUID = Operacion.UUID

                            .FolioSeries = IIf(Not Comprobante.Serie Is Nothing, Comprobante.Serie, "")
                            .FolioNumber = Comprobante.Folio
                            .Version = Comprobante.Version
                            .InvoiceDate = Comprobante.Fecha

                            .EmisorRFC = Comprobante.Emisor.Rfc
                            .EmisorName = Comprobante.Emisor.Nombre
                            .ReceptorRfc = Comprobante.Receptor.Rfc
                            .ReceptorName = Comprobante.Receptor.Nombre

                            .SubTotal = Comprobante.SubTotal
                            .TasaIVA = Operacion.TasaIva
                            ' The Impuestos total is guarded here, but two lines below Iva is
                            ' overwritten with TotalTraslados anyway.
                            If Comprobante.Impuestos IsNot Nothing Then .Iva = Comprobante.Impuestos.TotalImpuestosTrasladados
                            .Total = Comprobante.Total
                            .Iva = TotalTraslados

                            .Moneda = IIf(Not Comprobante.Moneda Is Nothing AndAlso Comprobante.Moneda <> String.Empty, Comprobante.Moneda, "MXN")
                            .IsCancelled = False
                            .IsSent = False

                            .SerieId = Operacion.Serie.Id
                            .OperationType = TipoComprobante.Id
                        End With

                        Dim BalCFDI As New Facturak.BusinessLayer.CLS_ComprobanteBAL
                        BalCFDI.ConnectionString = PROCNASA.[GLOBAL].CONFIG.SystemConnectionString
                        ' The comprobante is saved first. The serie folio is updated only after
                        ' the save returns.
                        Dim NewId As Integer = BalCFDI.Save(CFDI, DateTime.MinValue)

                        'Actualizar el folio
                        SerieBal.SetNextFolioTo(Operacion.Serie, Operacion.Serie.NextFolio)

                        CFDI.Id = NewId

                        Return CFDI
                    Else
                        Throw New Exception("No recibí los parámetros para ejecutar esta función.")
                    End If
                Else
                    Throw New Exception("No recibí los parámetros necesarios para ejecutar esta función.")
                End If
            Catch ex As Exception
                ' The same prefix, stack trace and console output as the 3.2 version, so both
                ' methods produce identically labelled messages.
                Dim msg As String = String.Format("CLS_ImportCFDBAL.ImportCFD: {0} {1} {2}", ex.Message, vbCrLf, ex.StackTrace)
                Console.WriteLine(msg)
                Throw New Exception(msg)

            End Try


        End Function

        ''' <summary>
        ''' Builds the original string of a CFDI. It reads the file, writes the embedded
        ''' cadenaoriginal_3_2 XSLT to an eFactTMP folder under the current directory, transforms
        ''' the XML into a text file, reads it back through ReadTextFile, unescapes XML entities and
        ''' writes the result back to the same file. Both temporary files stay in eFactTMP after the
        ''' call.
        ''' </summary>
        Private Function GetOriginalString(XMLPath As String, numrnd As Integer) As String
            Dim xmlStr As String

            Dim RootPath As String = System.IO.Path.Combine(Environment.CurrentDirectory, "eFactTMP")


            Try
                ' A missing or empty path throws. The outer Catch then rewraps the message with
                ' the method prefix.
                If Not String.IsNullOrEmpty(XMLPath) AndAlso System.IO.File.Exists(XMLPath) Then
                    Using reader As New IO.StreamReader(XMLPath, System.Text.Encoding.UTF8)
                        xmlStr = reader.ReadToEnd
                    End Using
                    ' InStr returns the position of the replacement character StreamReader inserts
                    ' for invalid UTF-8 bytes. Any non-zero position is True, so the file is
                    ' reread with Encoding.Default.
                    If InStr(xmlStr, "�") Then
                        Using reader As New IO.StreamReader(XMLPath, System.Text.Encoding.Default)
                            xmlStr = reader.ReadToEnd
                        End Using
                    End If
                Else
                    Throw New Exception("Archivo especificado incorrecto.")
                End If

                Dim CFD As New Xml.XmlDocument()
                CFD.LoadXml(xmlStr)

                Dim fHandler As New CFDLib.Bussines.FacturaHandler()
                Dim version As String = fHandler.GetDocumentAttribute(CFD, "version")
                Dim cadenaTransformationPath As String
                Dim destCadenaPath As String

                ' Created on demand, so the first call in a new working directory does not fail.
                If Not IO.Directory.Exists(RootPath) Then IO.Directory.CreateDirectory(RootPath)


                ' The file name is built from a 14-digit timestamp and numrnd. Two calls in the
                ' same second with the same numrnd would write to the same files.
                cadenaTransformationPath = System.IO.Path.Combine(RootPath, $"cadena{Format(Now, "yyyyMMddHHmmss")}{numrnd}.xslt")
                CLS_FileAccess.WriteTextFile(cadenaTransformationPath, My.Resources.cadenaoriginal_3_2)

                destCadenaPath = System.IO.Path.Combine(RootPath, $"cadoriginal{Format(Now, "yyyyMMddHHmmss")}{numrnd}.txt")

                ' The transform reads the already-decoded text re-encoded as UTF-8, not the
                ' original file bytes.
                Dim ms As New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(xmlStr))
                Dim xPath As New Xml.XPath.XPathDocument(ms)
                Dim xTransform As New Xml.Xsl.XslCompiledTransform()
                Dim writer As New Xml.XmlTextWriter(destCadenaPath, System.Text.Encoding.UTF8)

                xTransform.Load(cadenaTransformationPath)
                xTransform.Transform(xPath, Nothing, writer)
                ' The writer must be closed before ReadTextFile reads the output, so that all
                ' transformed text is flushed to disk.
                writer.Close()

                ' ReadTextFile collapses repeated spaces before CadenaEscape unescapes entities,
                ' so the returned string is already normalized.
                Dim result = CadenaEscape(ReadTextFile(destCadenaPath))
                CLS_FileAccess.WriteFile(destCadenaPath, New System.Text.UTF8Encoding().GetBytes(result))

                Return result
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_ComprobanteBAL.GetOriginalString: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Reads a text file as UTF-8, falling back to Encoding.Default when the replacement
        ''' character appears. It then normalizes spaces and quotes, and throws with a prefixed
        ''' message for a missing file.
        ''' </summary>
        Public Function ReadTextFile(FileName As String, Optional Encoding As System.Text.Encoding = Nothing) As String
            Try
                If Not String.IsNullOrEmpty(FileName) AndAlso System.IO.File.Exists(FileName) Then
                    Dim TextResult As String

                    Using reader As New IO.StreamReader(FileName, System.Text.Encoding.UTF8)
                        TextResult = reader.ReadToEnd
                    End Using

                    ' Any occurrence of the replacement character triggers a full reread, since
                    ' InStr returns a non-zero position.
                    If InStr(TextResult, "�") Then
                        Using reader As New IO.StreamReader(FileName, System.Text.Encoding.Default)
                            TextResult = reader.ReadToEnd
                        End Using
                    End If

                    ' Loops until no double space remains, because one Replace pass halves a run.
                    ' For example, five spaces become three, then two, then one.
                    While TextResult.Contains("  ")
                        TextResult = TextResult.Replace("  ", " ")
                    End While

                    ' Moves a quote left past a following space, turning space-quote-space into
                    ' quote-space. For example, a value ending in ` " b` becomes `" b`. The loop
                    ' repeats until no such triple remains.
                    While TextResult.Contains(" "" ")
                        TextResult = TextResult.Replace(" "" ", """ ")
                    End While

                    Return TextResult

                Else
                    Throw New Exception("Archivo especificado incorrecto.")

                End If
            Catch ex As Exception
                ' The file-access prefix is added and the inner message kept. The stack trace is
                ' not carried.
                Dim msg As String = String.Format("CLS_FileAccess.ReadTextFile: {0}", ex.Message)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Turns the five XML entities in the transform output back into characters. The order
        ''' matters: "&amp;amp;" is replaced before "&amp;lt;" and "&amp;gt;", so "&amp;amp;lt;"
        ''' ends up as "&lt;".
        ''' </summary>
        Private Function CadenaEscape(Cadena As String) As String
            Dim Result As String = Cadena

            Result = Replace(Result, "&apos;", "'")
            Result = Replace(Result, "&quot;", """")
            Result = Replace(Result, "&amp;", "&")
            Result = Replace(Result, "&lt;", "<")
            Result = Replace(Result, "&gt;", ">")

            Return Result
        End Function
    End Class
End Namespace
