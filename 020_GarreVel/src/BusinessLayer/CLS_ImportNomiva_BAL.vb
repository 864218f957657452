' Loads payroll receipts into eight staging books and runs the database procedures that process
' them. ImportXMl reads the .xml files under the configured InputPath into a table and passes it
' to GetRecibos. GetRecibos parses each receipt as version 3.3 or 4.0 and builds rows for the
' receipt, its payroll complements, and their percepciones, deducciones, otros pagos and
' incapacidades, plus an error log and a raw-XML copy; it writes them through InsertBook in
' batches. The configuration read in the constructor is shared by every method and decides where
' the XML comes from, whether files are moved, and whether errors are rethrown or only reported.
' Progress and results go out as events through CallBack. ExectStoredMigration runs the import
' procedure over what is staged and truncates staging when that procedure reports success.
Imports System.IO
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports CFDlibSerializer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer

Namespace BusinessLayer
''' <summary>
''' Fills staging books from payroll receipt XML and runs the data-layer procedures. The
''' configuration is read once here, and ImportXMl reads it again.
''' </summary>
Public Class CLS_ImportNomiva_BAL
    ''' <summary>
    ''' Data-layer object created with the instance. Truncation, validation, duplicate removal,
    ''' procedure creation and cleanup calls in this class all go through it, while
    ''' ExectStoredMigration calls SqlHelper directly.
    ''' </summary>
    Dim ImportNominaDal As CLS_ImportINomina_DAL = New CLS_ImportINomina_DAL
    ''' <summary>
    ''' Configuration shared by the methods below. Origin picks where the XML text comes from,
    ''' MoveFile and OutputPath control moving processed files, InputPath is the folder ImportXMl
    ''' scans, and ProcessAutomatic decides whether failures are rethrown or only reported through
    ''' CallBack.
    ''' </summary>
    Dim ConfigNorberiaInfo As CLS_NorberiaConfig_INFO
    Dim ConfigNorberiaBAL As CLS_NorberiaConfig_BAL = New CLS_NorberiaConfig_BAL
    ''' <summary>
    ''' The configuration is loaded when the object is built, so an exception from GetConfig
    ''' surfaces from New and no instance is created. Methods other than ImportXMl keep using this
    ''' copy until ImportXMl replaces it.
    ''' </summary>
    Sub New()
        ConfigNorberiaInfo = ConfigNorberiaBAL.GetConfig
    End Sub

    Private _CallBack As CLS_BackgroundCallBack
    ''' <summary>
    ''' Receiver of every progress, completion and error event in this class. GetRecibos,
    ''' ExectStoredMigration, GetSummaryDetails and ImportXMl call FireEvent on it without a Nothing
    ''' check, so it must be assigned before any of them runs.
    ''' </summary>
    Public Property CallBack As CLS_BackgroundCallBack
        Get
            Return _CallBack
        End Get
        Set(ByVal value As CLS_BackgroundCallBack)
            _CallBack = value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight to the data layer. GetRecibos calls it before staging anything, and
    ''' ExectStoredMigration calls it only after the import procedure reports success.
    ''' </summary>
    Public Sub TruncateBooks()
        ImportNominaDal.TrucateBooks()
    End Sub

    ''' <summary>
    ''' Passes straight to the data layer. Nothing in this class calls it.
    ''' </summary>
    Public Sub ValidaReciboUNICO()
        ImportNominaDal.ValidaReciboUNICO()
    End Sub

    ''' <summary>
    ''' Reads each row of dtFiles (Name, XML, FullName, CANCELADO, FECHACANCELADO) into the eight
    ''' staging books and writes them in batches. DataTable column lookup ignores case, so the
    ''' upper-case names built in ImportXMl match.
    ''' </summary>
    Public Sub GetRecibos(dtFiles As DataTable)
        ' Everything up to the final FIN event sits in one Try. An exception from any single file,
        ' such as a parse failure or a missing table, therefore ends the whole run instead of
        ' skipping that file.
        Try
            ' Used only for its InsertBook method, which receives the whole list of books at each
            ' flush.
            Dim NewEntity As New CLS_StructureBook_BAL
            ' Each of these variables is assigned by name from ListBook below, so rows added
            ' through it land in the book that InsertBook later receives.
            Dim NewStructureReciboNomina As CLS_StructureBook_BAL
            Dim NewStructureComplementoNomina As CLS_StructureBook_BAL
            Dim NewStructureDeduccionesNomina As CLS_StructureBook_BAL
            Dim NewStructurePercepcionesNomina As CLS_StructureBook_BAL
            Dim NewStructureOtrosPagosNomina As CLS_StructureBook_BAL
            Dim NewStructureIncapacidadesNomina As CLS_StructureBook_BAL
            Dim NewStructureLogsError As CLS_StructureBook_BAL
            Dim NewStructureXML As CLS_StructureBook_BAL


            ' Staging is cleared at the start of every run, including a run with no files.
            TruncateBooks()
            ' Used only in the 3.3 branch, where it turns the inferred DataSet and the typed
            ' receipt into payroll entities.
            Dim NewFacturakBAL_Comprobante As New Facturak.Business.CLS_ReciboBAL


            ' With Origin "XML", ImportXMl already showed and hid this message, so it is sent here
            ' only for supplied data.
            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASEHIDE",
                                   .MssgGral = "Importando Recibos.",
                                   .MssgDet = "Este proceso puede demorar varios minutos ..."})
            End If

            'Add book
            '-----------------------------------------------------------------------------------------------'

            Dim ListBook As List(Of CLS_StructureBook_BAL) = New List(Of CLS_StructureBook_BAL)

            ' One book per kind of staged row. The error log and the raw-XML copy are books like
            ' the others and are written in the same InsertBook call as the receipt data.
            ListBook.Add(New CLS_StructureBook_BAL("ReciboNomina", 1))
            ListBook.Add(New CLS_StructureBook_BAL("ComplementoNomina", 1))
            ListBook.Add(New CLS_StructureBook_BAL("DeduccionesNomina", 1))
            ListBook.Add(New CLS_StructureBook_BAL("PercepcionesNomina", 1))
            ListBook.Add(New CLS_StructureBook_BAL("OtrosPagosNomina", 1))
            ListBook.Add(New CLS_StructureBook_BAL("IncapacidadesNomina", 1))
            ListBook.Add(New CLS_StructureBook_BAL("dbLogsErrorNomina", 1))
            ListBook.Add(New CLS_StructureBook_BAL("NominaXml", 1))

            ' Each name was added exactly once, so each Find returns that single book. A name that
            ' differs from the one added above would give Nothing and fail at the first NewRow.
            NewStructureReciboNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "ReciboNomina")
            NewStructureComplementoNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "ComplementoNomina")
            NewStructureDeduccionesNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "DeduccionesNomina")
            NewStructurePercepcionesNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "PercepcionesNomina")
            NewStructureOtrosPagosNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "OtrosPagosNomina")
            NewStructureIncapacidadesNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "IncapacidadesNomina")
            NewStructureLogsError = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "dbLogsErrorNomina")
            NewStructureXML = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "NominaXml")
            '-----------------------------------------------------------------------------------------------'

            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Init",
                               .IntValue = dtFiles.Rows.Count,
                               .MssgGral = "Procesando",
                               .MssgDet = "Cargando..."})

            ' Reused for every file. Each file creates its own rows with NewRow before filling
            ' them.
            Dim Row, RowComplemento, RowDeducciones, RowPercepciones, RowOtrosPagos, RowIncapacidades, RowError, RowXML As DataRow
            Dim ListExistDuplicados As Boolean = False
            ' An empty input ends here. Staging was already truncated, and neither InsertBook nor
            ' DropDuplicates runs.
            If dtFiles.Rows.Count = 0 Then
                ' The empty run ends with the same FIN event and ProcessAutomatic flag as a normal
                ' run.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FIN", .BoolValue = ConfigNorberiaInfo.ProcessAutomatic, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
                Exit Sub
            End If
            For irw = 0 To dtFiles.Rows.Count - 1
                ' Fired before any check, so rows that are skipped below still advance the
                ' position.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "Process", .StrValue = dtFiles.Rows(irw)("Name"), .IntValue = irw + 1})


                ' Rows without XML text are skipped before any check, for either origin, and leave
                ' no error-log row.
                If dtFiles.Rows(irw)("XML") Is DBNull.Value Then Continue For
                Dim XML As String = String.Empty
                ' With Origin "XML" the file is read again from FullName. Otherwise the XML column
                ' is used. Both paths apply the same two replacements before the text is checked
                ' or parsed.
                If ConfigNorberiaInfo.Origin.Equals("XML") Then
                    ' The file's current content on disk is used here, not the text stored in the
                    ' XML column when the table was built.
                    XML = Interfaces.CLS_ImportCFDBAL.ReadTextFile(dtFiles.Rows(irw)("FullName"), Nothing).Replace("Ã¼", "ü").Replace("Ãœ", "Ü")
                Else
                    ' The check above has ruled out DBNull, so the column's text is used as
                    ' supplied.
                    XML = dtFiles.Rows(irw)("XML").Replace("Ã¼", "ü").Replace("Ãœ", "Ü")
                End If

                ' This is a plain substring test, so the attribute must appear exactly as
                ' TipoDeComprobante="N" with double quotes. Any other receipt is logged with cause
                ' "TipoComprobante" and skipped.
                If Not XML.Contains("TipoDeComprobante=""N""") Then
                    ' Error rows record the current time, the login of gUsuario, the file Name and
                    ' a cause text. They stay in the current batch and are written with the next
                    ' InsertBook.
                    RowError = NewStructureLogsError.Data.NewRow
                    RowError("Fecha") = System.DateTime.Now
                    RowError("UsuarioError") = gUsuario.Login
                    RowError("NombreArchivo") = dtFiles.Rows(irw)("Name")
                    RowError("Causa") = "TipoComprobante"
                    NewStructureLogsError.AddRow(RowError)
                    Continue For
                End If

                ' A new DataSet is built for every file, so tables inferred from one receipt never
                ' carry over to the next.
                Dim StringReader As New System.IO.StringReader(XML)
                Dim XMLDataSet As New Data.DataSet
                ' ReadXml infers one table per element name, so "Comprobante" and
                ' "TimbreFiscalDigital" are found by local name. A receipt without a stamp element
                ' has no "TimbreFiscalDigital" table, so the lookups below throw and end the whole
                ' run in the Catch.
                XMLDataSet.ReadXml(StringReader)

                ' Version is read as text from the first Comprobante row and compared exactly.
                ' "3.3" and "4.0" therefore select one branch each, and at most one branch runs
                ' per file.
                If XMLDataSet.Tables("Comprobante").Rows(0)("Version").ToString = "2.2" Then

                End If

                If XMLDataSet.Tables("Comprobante").Rows(0)("Version").ToString = "3.2" Then

                End If

                'VERSION 3.3
                If XMLDataSet.Tables("Comprobante").Rows(0)("Version").ToString = "3.3" Then
                    ' Loop variable for the related-CFDI loop below.
                    Dim ComprobanteCfdiRelacionadosCfdiRelacionado As Facturak.EntityObjects.cfdv3_3.ComprobanteCfdiRelacionadosCfdiRelacionado
                    ' Created here and then replaced by the parsed object.
                    Dim Comprobante As New Facturak.EntityObjects.cfdv3_3.Comprobante
                    ' The typed Comprobante is parsed separately from the DataSet above. The stamp
                    ' fields still come from the DataSet.
                    If ConfigNorberiaInfo.Origin.Equals("XML") Then
                        ' The typed object is parsed from the file or from the raw XML column, not
                        ' from the text after the two replacements. The DataSet and the
                        ' TipoDeComprobante check use the replaced text.
                        Comprobante = Facturak.EntityObjects.cfdv3_3.Comprobante.LoadFromFile(dtFiles.Rows(irw)("FullName"))
                    Else
                        Comprobante = Facturak.EntityObjects.cfdv3_3.Comprobante.Deserialize(dtFiles.Rows(irw)("XML"))
                    End If
                    ' Receipts whose stamp certificate number starts with "2" are logged as test
                    ' mode and skipped. An empty NoCertificadoSAT makes Chars(0) throw.
                    If XMLDataSet.Tables("TimbreFiscalDigital").Rows(0)("NoCertificadoSAT").ToString().Chars(0) = "2" Then
                        RowError = NewStructureLogsError.Data.NewRow
                        RowError("Fecha") = System.DateTime.Now
                        RowError("UsuarioError") = gUsuario.Login
                        RowError("NombreArchivo") = dtFiles.Rows(irw)("Name")
                        RowError("Causa") = "Recino modo Prueba"
                        NewStructureLogsError.AddRow(RowError)
                        Continue For
                    End If

                    ' The receipt row is created now but added only at the end of the branch,
                    ' after its complement, detail and XML rows.
                    Row = NewStructureReciboNomina.Data.NewRow

                    Row("Version") = Comprobante.Version
                    Row("Serie") = Comprobante.Serie
                    Row("Folio") = Comprobante.Folio
                    Row("Fecha") = Comprobante.Fecha
                    ' UUID and FechaTimbrado come from the DataSet's TimbreFiscalDigital table
                    ' through ToString. Every other receipt field comes from the typed object.
                    Row("UUID") = XMLDataSet.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString
                    Row("SATSello") = Comprobante.Sello
                    Row("NoCertificado") = Comprobante.NoCertificado
                    Row("FechaTimbrado") = XMLDataSet.Tables("TimbreFiscalDigital").Rows(0)("FechaTimbrado").ToString
                    Row("Subtotal") = Comprobante.SubTotal
                    Row("Descuento") = Comprobante.Descuento
                    Row("Total") = Comprobante.Total
                    Row("Moneda") = Comprobante.Moneda
                    Row("TipodeCambio") = Comprobante.TipoCambio
                    Row("TipoComprobante") = Comprobante.TipoDeComprobante
                    Row("MetodoPago") = Comprobante.MetodoPago
                    Row("LugarExpedicion") = Comprobante.LugarExpedicion
                    ' Without CfdiRelacionados, the TipoRelacion and CfdiRelacionadoUUID columns
                    ' are left unset on this row.
                    If Not Comprobante.CfdiRelacionados Is Nothing Then
                        Row("TipoRelacion") = Comprobante.CfdiRelacionados.TipoRelacion
                        Dim CadenaUUID As String = String.Empty
                        ' CfdiRelacionado is walked in collection order, so the UUIDs are joined
                        ' in that order.
                        For Each ComprobanteCfdiRelacionadosCfdiRelacionado In Comprobante.CfdiRelacionados.CfdiRelacionado
                            ' Joins related UUIDs with commas, so two relations give
                            ' "uuidA,uuidB".
                            CadenaUUID &= IIf(CadenaUUID.Length > 0, ",", "") & ComprobanteCfdiRelacionadosCfdiRelacionado.UUID
                        Next
                        Row("CfdiRelacionadoUUID") = CadenaUUID
                    End If
                    Row("EmisorRFC") = Comprobante.Emisor.Rfc
                    Row("EmisorRazonSocial") = Comprobante.Emisor.Nombre
                    Row("RegimenFiscal") = Comprobante.Emisor.RegimenFiscal
                    Row("ReceptorRFC") = Comprobante.Receptor.Rfc
                    Row("Nombre") = Comprobante.Receptor.Nombre
                    Row("UsoCFDI") = Comprobante.Receptor.UsoCFDI
                    ' Receptor.Nombre is split three times by SeparaNombre. A Nothing name throws
                    ' in that function's Trim and ends the run through the Catch.
                    Row("SNombre") = SeparaNombre(Comprobante.Receptor.Nombre, "N")
                    Row("ApellidoP") = SeparaNombre(Comprobante.Receptor.Nombre, "P")
                    Row("ApellidoM") = SeparaNombre(Comprobante.Receptor.Nombre, "M")
                    Dim ComprobanteConcepto As Facturak.EntityObjects.cfdv3_3.ComprobanteConcepto
                    ' Every concepto writes the same columns, so the row keeps the values of the
                    ' last one.
                    For Each ComprobanteConcepto In Comprobante.Conceptos
                        Row("ClaveProdServ") = ComprobanteConcepto.ClaveProdServ
                        Row("Cantidad") = ComprobanteConcepto.Cantidad
                        Row("ClaveUnidad") = ComprobanteConcepto.ClaveUnidad
                        Row("Descripcion") = ComprobanteConcepto.Descripcion
                        Row("ValorUnitario") = ComprobanteConcepto.ValorUnitario
                        Row("Importe") = ComprobanteConcepto.Importe
                    Next


                    ' Each payroll entity returned becomes one complement row, and its detail rows
                    ' are keyed to that complement.
                    Dim ListNominas As List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity) = NewFacturakBAL_Comprobante.CreateNomina12Object3_3_List(XMLDataSet, Comprobante)
                    For Each item As CFDLib.Entities.Complementos.Nomina12.NominaEntity In ListNominas
                        ' One complement row per payroll entity, all keyed to the same receipt.
                        RowComplemento = NewStructureComplementoNomina.Data.NewRow()
                        ' Child rows read Fol_Act before their parent row is added. The receipt
                        ' row is added only after all its complements, and each complement only
                        ' after its detail rows. The XML row below also reads Fol_Act before the
                        ' receipt's AddRow.
                        RowComplemento("IdReciboNomina") = NewStructureReciboNomina.Fol_Act
                        RowComplemento("Version") = item.Version
                        RowComplemento("TipoNomina") = item.TipoNomina
                        ' The payment dates are stored as text in yyyy-MM-dd form, so any time
                        ' part is dropped.
                        RowComplemento("FechaPago") = item.FechaPago.ToString("yyyy-MM-dd")
                        RowComplemento("FechaInicialPago") = item.FechaInicialPago.ToString("yyyy-MM-dd")
                        RowComplemento("FechaFinalPago") = item.FechaFinalPago.ToString("yyyy-MM-dd")
                        RowComplemento("NumDiasPagados") = item.NumDiasPagados
                        RowComplemento("TotalDeducciones") = item.TotalDeducciones
                        RowComplemento("TotalPercepciones") = item.TotalPercepciones
                        RowComplemento("TotalOtrosPagos") = item.TotalOtrosPagos
                        ' Emisor and Receptor may be absent. When one is absent, its columns are
                        ' left unset on the complement row.
                        If item.Emisor IsNot Nothing Then
                            RowComplemento("RegistroPatronal") = item.Emisor.RegistroPatronal
                        End If

                        If item.Receptor IsNot Nothing Then
                            RowComplemento("Curp") = item.Receptor.Curp
                            RowComplemento("NumSeguridadSocial") = item.Receptor.NumSeguridadSocial
                            RowComplemento("FechaInicioRelLaboral") = item.Receptor.FechaInicioRelLaboral.ToString("yyyy-MM-dd")
                            RowComplemento("Antiguedad") = item.Receptor.Antigüedad
                            RowComplemento("TipoContrato") = item.Receptor.TipoContrato
                            RowComplemento("Sindicalizado") = item.Receptor.Sindicalizado
                            RowComplemento("TipoJornada") = item.Receptor.TipoJornada
                            RowComplemento("TipoRegimen") = item.Receptor.TipoRegimen
                            RowComplemento("NumEmpleado") = item.Receptor.NumEmpleado
                            RowComplemento("Departamento") = item.Receptor.Departamento
                            RowComplemento("Puesto") = item.Receptor.Puesto
                            ' RiesgoPuesto is the only Receptor field that is checked for Nothing
                            ' on its own.
                            If item.Receptor.RiesgoPuesto IsNot Nothing Then
                                RowComplemento("RiesgoPuesto") = item.Receptor.RiesgoPuesto
                            End If

                            RowComplemento("SalarioBaseCotApor") = item.Receptor.SalarioBaseCotApor
                            RowComplemento("SalarioDiarioIntegrado") = item.Receptor.SalarioDiarioIntegrado
                            RowComplemento("PeriodicidadPago") = item.Receptor.PeriodicidadPago
                            RowComplemento("ClaveEntFed") = item.Receptor.ClaveEntFed
                            RowComplemento("Banco") = item.Receptor.Banco
                            RowComplemento("CuentaBancaria") = item.Receptor.CuentaBancaria
                        End If

                        ' Each incapacidad becomes one row keyed to the complement being built.
                        ' That complement row is added only after these rows.
                        If item.Incapacidades IsNot Nothing Then
                            For Each incapacidad In item.Incapacidades
                                RowIncapacidades = NewStructureIncapacidadesNomina.Data.NewRow
                                RowIncapacidades("IdComplementoNomina") = NewStructureComplementoNomina.Fol_Act
                                RowIncapacidades("TipoIncapacidad") = incapacidad.TipoIncapacidad
                                RowIncapacidades("DiasIncapacidad") = incapacidad.DiasIncapacidad
                                RowIncapacidades("ImporteMonetario") = incapacidad.ImporteMonetario
                                NewStructureIncapacidadesNomina.AddRow(RowIncapacidades)
                            Next
                        End If
                        If item.Deducciones IsNot Nothing Then
                            ' Iterates the inner Deducciones list. Each deducción listed there
                            ' becomes one row.
                            For Each deduc In item.Deducciones.Deducciones
                                RowDeducciones = NewStructureDeduccionesNomina.Data.NewRow()
                                ' Keyed to the complement currently being built, as are the
                                ' percepción, otro-pago and incapacidad rows.
                                RowDeducciones("IdComplementoNomina") = NewStructureComplementoNomina.Fol_Act
                                ' The section totals are repeated on every detail row.
                                RowDeducciones("TotalImpuestosRetenidos") = item.Deducciones.TotalImpuestosRetenidos
                                RowDeducciones("TotalOtrasDeducciones") = item.Deducciones.TotalOtrasDeducciones
                                RowDeducciones("TipoDeduccion") = deduc.TipoDeduccion
                                RowDeducciones("Clave") = deduc.Clave
                                RowDeducciones("Concepto") = deduc.Concepto
                                RowDeducciones("Importe") = deduc.Importe
                                NewStructureDeduccionesNomina.AddRow(RowDeducciones)
                            Next
                        End If

                        If item.Percepciones IsNot Nothing Then
                            ' One row per percepción, and each one carries the three section
                            ' totals.
                            For Each per In item.Percepciones.Percepciones
                                RowPercepciones = NewStructurePercepcionesNomina.Data.NewRow()
                                RowPercepciones("IdComplementoNomina") = NewStructureComplementoNomina.Fol_Act
                                RowPercepciones("TotalSueldos") = item.Percepciones.TotalSueldos
                                RowPercepciones("TotalGravado") = item.Percepciones.TotalGravado
                                RowPercepciones("TotalExento") = item.Percepciones.TotalExento
                                RowPercepciones("TipoPercepcion") = per.TipoPercepcion
                                RowPercepciones("Clave") = per.Clave
                                RowPercepciones("Concepto") = per.Concepto
                                RowPercepciones("ImporteGravado") = per.ImporteGravado
                                RowPercepciones("ImporteExento") = per.ImporteExento
                                NewStructurePercepcionesNomina.AddRow(RowPercepciones)
                            Next
                        End If
                        If item.OtrosPagos IsNot Nothing Then
                            ' One row per payment in OtrosPagos.
                            For Each Otro In item.OtrosPagos
                                RowOtrosPagos = NewStructureOtrosPagosNomina.Data.NewRow()
                                RowOtrosPagos("IdComplementoNomina") = NewStructureComplementoNomina.Fol_Act
                                RowOtrosPagos("TipoOtroPago") = Otro.TipoOtroPago
                                RowOtrosPagos("Clave") = Otro.Clave
                                RowOtrosPagos("Concepto") = Otro.Concepto
                                RowOtrosPagos("Importe") = Otro.Importe
                                ' SubsidioCausado is set only when the payment carries a
                                ' SubsidioAlEmpleo. Otherwise the column stays unset.
                                If Otro.SubsidioAlEmpleo IsNot Nothing Then
                                    RowOtrosPagos("SubsidioCausado") = Otro.SubsidioAlEmpleo.SubsidioCausado
                                End If

                                NewStructureOtrosPagosNomina.AddRow(RowOtrosPagos)
                            Next
                        End If
                        ' Added after all of its detail rows, which have already taken this
                        ' complement's key.
                        NewStructureComplementoNomina.AddRow(RowComplemento)
                    Next


                    ' CANCELADO is copied as given. ImportXMl always supplies 0, so only supplied
                    ' tables can mark a receipt as cancelled.
                    Row("Cancelado") = dtFiles.Rows(irw)("CANCELADO")
                    ' DBNull or blank text converts to an empty or whitespace string here, so no
                    ' cancellation date is written.
                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(irw)("FECHACANCELADO").ToString()) Then
                        Dim CancelDate As DateTime = System.DateTime.Now
                        ' DateTime.TryParse sets CancelDate to DateTime.MinValue when it fails. An
                        ' unparsable text therefore stores 0001-01-01 00:00, not the current time.
                        ' The other three cancellation blocks behave the same.
                        DateTime.TryParse(CStr(dtFiles.Rows(irw)("FECHACANCELADO")), CancelDate)
                        ' Written as text down to the minute, without seconds.
                        Row("FechaCancelacion") = CancelDate.ToString("yyyy-MM-dd HH:mm")
                    End If

                    RowXML = NewStructureXML.Data.NewRow
                    ' Keyed to the receipt in the same way as the complements, before the receipt
                    ' row itself is added.
                    RowXML("IdReciboNomina") = NewStructureReciboNomina.Fol_Act
                    RowXML("EmisorRFC") = Comprobante.Emisor.Rfc
                    RowXML("UUID") = XMLDataSet.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString
                    ' XmlSat takes the XML column as stored in dtFiles. With Origin "XML", that is
                    ' the text ImportXMl read and replaced when it listed the folder. With any
                    ' other Origin, it is the supplied text unchanged. It is never the text
                    ' re-read at the top of this loop.
                    RowXML("XmlSat") = dtFiles.Rows(irw)("XML")
                    ' 26.05.2022
                    RowXML("Cancelado") = dtFiles.Rows(irw)("CANCELADO")
                    ' Same cancellation-date rule as for the receipt row.
                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(irw)("FECHACANCELADO").ToString()) Then
                        Dim CancelDate As DateTime = System.DateTime.Now
                        DateTime.TryParse(CStr(dtFiles.Rows(irw)("FECHACANCELADO")), CancelDate)
                        RowXML("FechaCancelacion") = CancelDate.ToString("yyyy-MM-dd HH:mm")
                    End If
                    NewStructureXML.AddRow(RowXML)
                    ' Added last, so every row that read NewStructureReciboNomina.Fol_Act for this
                    ' receipt was created before the receipt row joined the book.
                    NewStructureReciboNomina.AddRow(Row)
                End If

                ' The 4.0 branch follows the same order as 3.3: test-mode check, receipt fields,
                ' complements with their details, cancellation, XML row and then the receipt row.
                If XMLDataSet.Tables("Comprobante").Rows(0)("Version").ToString = "4.0" Then
                    'VERSION 4.0
                    Dim Comprobante As New CFDlibSerializer.Entities.Cfd40.Comprobante

                    If ConfigNorberiaInfo.Origin.Equals("XML") Then
                        ' The CFDlibSerializer reader is used for 4.0. As in 3.3, the typed object
                        ' comes from the file or the raw column, while the stamp fields come from
                        ' the DataSet.
                        Comprobante = CFDlibSerializer.Serializer.V40.DeserializeFromFile(dtFiles.Rows(irw)("FullName"))
                    Else
                        Comprobante = CFDlibSerializer.Serializer.V40.Deserialize(dtFiles.Rows(irw)("XML"))
                    End If

                    ' Same test-mode rule as the 3.3 branch, with the same cause text.
                    If XMLDataSet.Tables("TimbreFiscalDigital").Rows(0)("NoCertificadoSAT").ToString().Chars(0) = "2" Then
                        RowError = NewStructureLogsError.Data.NewRow
                        RowError("Fecha") = System.DateTime.Now
                        RowError("UsuarioError") = gUsuario.Login
                        RowError("NombreArchivo") = dtFiles.Rows(irw)("Name")
                        RowError("Causa") = "Recino modo Prueba"
                        NewStructureLogsError.AddRow(RowError)
                        Continue For
                    End If

                    ' Same receipt columns as the 3.3 branch, except the related-CFDI columns,
                    ' which this branch does not fill.
                    Row = NewStructureReciboNomina.Data.NewRow
                    Row("Version") = Comprobante.Version
                    Row("Serie") = Comprobante.Serie
                    Row("Folio") = Comprobante.Folio
                    Row("Fecha") = Comprobante.Fecha
                    Row("UUID") = XMLDataSet.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString
                    Row("SATSello") = Comprobante.Sello
                    Row("NoCertificado") = Comprobante.NoCertificado
                    Row("FechaTimbrado") = XMLDataSet.Tables("TimbreFiscalDigital").Rows(0)("FechaTimbrado").ToString
                    Row("Subtotal") = Comprobante.SubTotal
                    Row("Descuento") = Comprobante.Descuento
                    Row("Total") = Comprobante.Total
                    Row("Moneda") = Comprobante.Moneda
                    Row("TipodeCambio") = Comprobante.TipoCambio
                    Row("TipoComprobante") = Comprobante.TipoDeComprobante
                    Row("MetodoPago") = Comprobante.MetodoPago
                    Row("LugarExpedicion") = Comprobante.LugarExpedicion

                    Row("EmisorRFC") = Comprobante.Emisor.Rfc
                    Row("EmisorRazonSocial") = Comprobante.Emisor.Nombre
                    Row("RegimenFiscal") = Comprobante.Emisor.RegimenFiscal
                    Row("ReceptorRFC") = Comprobante.Receptor.Rfc
                    Row("Nombre") = Comprobante.Receptor.Nombre
                    Row("UsoCFDI") = Comprobante.Receptor.UsoCFDI
                    Row("SNombre") = SeparaNombre(Comprobante.Receptor.Nombre, "N")
                    Row("ApellidoP") = SeparaNombre(Comprobante.Receptor.Nombre, "P")
                    Row("ApellidoM") = SeparaNombre(Comprobante.Receptor.Nombre, "M")

                    ' As in the 3.3 branch, the row ends up holding the values of the last
                    ' concepto.
                    For Each ComprobanteConcepto As CFDlibSerializer.Entities.Cfd40.ComprobanteConcepto In Comprobante.Conceptos
                        Row("ClaveProdServ") = ComprobanteConcepto.ClaveProdServ
                        Row("Cantidad") = ComprobanteConcepto.Cantidad
                        Row("ClaveUnidad") = ComprobanteConcepto.ClaveUnidad
                        Row("Descripcion") = ComprobanteConcepto.Descripcion
                        Row("ValorUnitario") = ComprobanteConcepto.ValorUnitario
                        Row("Importe") = ComprobanteConcepto.Importe
                    Next


                    Dim complemento As String = "nomina12"
                    ' Only complement elements with the literal prefix "nomina12" are read. The
                    ' same content under another prefix is skipped, and child names are matched as
                    ' "nomina12:Name".
                    For Each node As Xml.XmlElement In Comprobante.Complemento.Any

                        ' The prefix comparison is case-sensitive, and an element without a prefix
                        ' has an empty Prefix. One complement row is made per matching element, so
                        ' two nomina12 elements give two complement rows for the same receipt.
                        If node.Prefix.Equals(complemento) Then

                            Dim nodoEmisor As Xml.XmlNodeList = node.GetElementsByTagName(complemento & "Emisor")

                            ' The complement row is keyed to the receipt being built. It is added
                            ' only after its children have produced their detail rows.
                            RowComplemento = NewStructureComplementoNomina.Data.NewRow()
                            RowComplemento("IdReciboNomina") = NewStructureReciboNomina.Fol_Act

                            ' Only the attributes of the nomina12 element itself are read here.
                            ' Its child elements are handled in the loop further down.
                            For Each nodeAtt As Xml.XmlAttribute In node.Attributes
                                ' Lowered once per attribute, so every Case label below is lower
                                ' case and the match ignores the attribute's case.
                                Dim ATRIBUTONOMINA As String = nodeAtt.Name.ToLower()

                                ' Attribute names are lowered before matching, so matching ignores
                                ' case and unknown attributes are ignored.
                                Select Case ATRIBUTONOMINA
                                    Case "version"
                                        RowComplemento("Version") = nodeAtt.Value
                                    Case "tiponomina"
                                        RowComplemento("TipoNomina") = nodeAtt.Value
                                    Case "fechapago"
                                        ' DateTime.Parse throws on a malformed date, which ends
                                        ' the whole run through the outer Catch.
                                        RowComplemento("FechaPago") = DateTime.Parse(nodeAtt.Value).ToString("yyyy-MM-dd")
                                    Case "fechainicialpago"
                                        ' Same parse and format as FechaPago, so the result also
                                        ' depends on the current culture.
                                        RowComplemento("FechaInicialPago") = DateTime.Parse(nodeAtt.Value).ToString("yyyy-MM-dd")
                                    Case "fechafinalpago"
                                        RowComplemento("FechaFinalPago") = DateTime.Parse(nodeAtt.Value).ToString("yyyy-MM-dd")
                                    Case "numdiaspagados"
                                        ' Numeric attributes are stored as their raw text. Any
                                        ' conversion to the column's type is left to the DataRow
                                        ' assignment.
                                        RowComplemento("NumDiasPagados") = nodeAtt.Value
                                    Case "totaldeducciones"
                                        RowComplemento("TotalDeducciones") = nodeAtt.Value
                                    Case "totalpercepciones"
                                        RowComplemento("TotalPercepciones") = nodeAtt.Value
                                    Case "totalotrospagos"
                                        RowComplemento("TotalOtrosPagos") = nodeAtt.Value
                                End Select
                            Next

                                ' Children are matched by qualified name, such as
                                ' "nomina12:Receptor", and compared with case. Attribute names, by
                                ' contrast, are lowered before matching. Children with any other
                                ' name fall through to the empty Else.
                                If node.HasChildNodes Then

                                    For Each nodo As Xml.XmlNode In node.ChildNodes

                                        If nodo.Name.Equals(complemento & ":Emisor") Then

                                            ' From the Emisor child, only RegistroPatronal is
                                            ' kept.
                                            For Each att As Xml.XmlAttribute In nodo.Attributes

                                                Dim ATRIBUTO As String = att.Name.ToLower()

                                                If ATRIBUTO = "registropatronal" Then
                                                    RowComplemento("RegistroPatronal") = att.Value
                                                End If

                                            Next

                                        ElseIf nodo.Name.Equals(complemento & ":Receptor") Then

                                            ' Receptor attributes are copied as raw text.
                                            ' FechaInicioRelLaboral therefore keeps the
                                            ' attribute's own format instead of the yyyy-MM-dd
                                            ' text used in the 3.3 branch.
                                            For Each att As Xml.XmlAttribute In nodo.Attributes
                                                Dim ATRIBUTO As String = att.Name.ToLower()

                                                ' Each literal is lowered and compared with the
                                                ' already-lowered name, so each test ignores case.
                                                ' The same pattern repeats in every attribute chain
                                                ' below.
                                                If ATRIBUTO = "Curp".ToLower() Then
                                                    RowComplemento("Curp") = att.Value
                                                ElseIf ATRIBUTO = "NumSeguridadSocial".ToLower() Then
                                                    RowComplemento("NumSeguridadSocial") = att.Value
                                                ElseIf ATRIBUTO = "FechaInicioRelLaboral".ToLower() Then
                                                    RowComplemento("FechaInicioRelLaboral") = att.Value
                                                ElseIf ATRIBUTO = "Antiguedad".ToLower() Then
                                                    RowComplemento("Antiguedad") = att.Value
                                                ElseIf ATRIBUTO = "TipoContrato".ToLower() Then
                                                    RowComplemento("TipoContrato") = att.Value
                                                ElseIf ATRIBUTO = "Sindicalizado".ToLower() Then
                                                    RowComplemento("Sindicalizado") = att.Value
                                                ElseIf ATRIBUTO = "TipoJornada".ToLower() Then
                                                    RowComplemento("TipoJornada") = att.Value
                                                ElseIf ATRIBUTO = "TipoRegimen".ToLower() Then
                                                    RowComplemento("TipoRegimen") = att.Value
                                                ElseIf ATRIBUTO = "NumEmpleado".ToLower() Then
                                                    RowComplemento("NumEmpleado") = att.Value
                                                ElseIf ATRIBUTO = "Departamento".ToLower() Then
                                                    RowComplemento("Departamento") = att.Value
                                                ElseIf ATRIBUTO = "Puesto".ToLower() Then
                                                    RowComplemento("Puesto") = att.Value
                                                ElseIf ATRIBUTO = "RiesgoPuesto".ToLower() Then
                                                    RowComplemento("RiesgoPuesto") = att.Value
                                                ElseIf ATRIBUTO = "SalarioBaseCotApor".ToLower() Then
                                                    RowComplemento("SalarioBaseCotApor") = att.Value
                                                ElseIf ATRIBUTO = "SalarioDiarioIntegrado".ToLower() Then
                                                    RowComplemento("SalarioDiarioIntegrado") = att.Value
                                                ElseIf ATRIBUTO = "PeriodicidadPago".ToLower() Then
                                                    RowComplemento("PeriodicidadPago") = att.Value
                                                ElseIf ATRIBUTO = "ClaveEntFed".ToLower() Then
                                                    RowComplemento("ClaveEntFed") = att.Value
                                                ElseIf ATRIBUTO = "Banco".ToLower() Then
                                                    RowComplemento("Banco") = att.Value
                                                ElseIf ATRIBUTO = "CuentaBancaria".ToLower() Then
                                                    RowComplemento("CuentaBancaria") = att.Value
                                                End If
                                            Next

                                        ElseIf nodo.Name.Equals(complemento & ":Percepciones") Then

                                            ' Totals default to "0" when the attribute is absent
                                            ' and are copied onto every percepción row.
                                            Dim TotalSueldos As String = "0"
                                            Dim TotalGravado As String = "0"
                                            Dim TotalExento As String = "0"

                                            ' Totals are read from the Percepciones element before
                                            ' its children, so every percepción row gets the same
                                            ' three totals.
                                            For Each att As Xml.XmlAttribute In nodo.Attributes
                                                Dim ATRIBUTO As String = att.Name.ToLower()

                                                If ATRIBUTO = "TotalSueldos".ToLower() Then
                                                    TotalSueldos = att.Value
                                                ElseIf ATRIBUTO = "TotalGravado".ToLower() Then
                                                    TotalGravado = att.Value
                                                ElseIf ATRIBUTO = "TotalExento".ToLower() Then
                                                    TotalExento = att.Value
                                                End If

                                            Next

                                            ' Every child node of Percepciones becomes a
                                            ' percepción row, whatever its element name. Only the
                                            ' listed attributes of that child are read, and its
                                            ' own children are not visited.
                                            If nodo.HasChildNodes Then
                                                For Each subnode As Xml.XmlNode In nodo.ChildNodes
                                                    ' New row per child, keyed to the complement row
                                                    ' being built.
                                                    RowPercepciones = NewStructurePercepcionesNomina.Data.NewRow()
                                                    RowPercepciones("IdComplementoNomina") = NewStructureComplementoNomina.Fol_Act
                                                    RowPercepciones("TotalSueldos") = TotalSueldos
                                                    RowPercepciones("TotalGravado") = TotalGravado
                                                    RowPercepciones("TotalExento") = TotalExento

                                                    ' Attributes other than the five listed are ignored.
                                                    For Each subnodeAtt As Xml.XmlAttribute In subnode.Attributes
                                                        Dim ATRIBUTO As String = subnodeAtt.Name.ToLower()

                                                        If ATRIBUTO = "TipoPercepcion".ToLower() Then
                                                            RowPercepciones("TipoPercepcion") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "Clave".ToLower() Then
                                                            RowPercepciones("Clave") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "Concepto".ToLower() Then
                                                            RowPercepciones("Concepto") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "ImporteGravado".ToLower() Then
                                                            RowPercepciones("ImporteGravado") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "ImporteExento".ToLower() Then
                                                            RowPercepciones("ImporteExento") = subnodeAtt.Value
                                                        End If
                                                    Next
                                                    NewStructurePercepcionesNomina.AddRow(RowPercepciones)
                                                Next
                                            End If

                                        ElseIf nodo.Name.Equals(complemento & ":Deducciones") Then

                                            ' Deduction totals also default to "0" and are copied
                                            ' onto every deducción row, as the percepción totals
                                            ' are.
                                            Dim TotalOtrasDeducciones As String = "0"
                                            Dim TotalImpuestosRetenidos As String = "0"

                                            For Each att As Xml.XmlAttribute In nodo.Attributes
                                                Dim ATRIBUTO As String = att.Name.ToLower()

                                                If ATRIBUTO = "TotalOtrasDeducciones".ToLower() Then
                                                    TotalOtrasDeducciones = att.Value
                                                ElseIf ATRIBUTO = "TotalImpuestosRetenidos".ToLower() Then
                                                    TotalImpuestosRetenidos = att.Value
                                                End If

                                            Next

                                            ' Each child of Deducciones becomes one row, whatever
                                            ' its element name.
                                            If nodo.HasChildNodes Then
                                                For Each subnode As Xml.XmlNode In nodo.ChildNodes
                                                    RowDeducciones = NewStructureDeduccionesNomina.Data.NewRow()
                                                    RowDeducciones("IdComplementoNomina") = NewStructureComplementoNomina.Fol_Act
                                                    RowDeducciones("TotalImpuestosRetenidos") = TotalImpuestosRetenidos
                                                    RowDeducciones("TotalOtrasDeducciones") = TotalOtrasDeducciones

                                                    ' Attributes other than the four listed are ignored.
                                                    For Each subnodeAtt As Xml.XmlAttribute In subnode.Attributes
                                                        Dim ATRIBUTO As String = subnodeAtt.Name.ToLower()

                                                        If ATRIBUTO = "TipoDeduccion".ToLower() Then
                                                            RowDeducciones("TipoDeduccion") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "Clave".ToLower() Then
                                                            RowDeducciones("Clave") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "Concepto".ToLower() Then
                                                            RowDeducciones("Concepto") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "Importe".ToLower() Then
                                                            RowDeducciones("Importe") = subnodeAtt.Value
                                                        End If
                                                    Next
                                                    NewStructureDeduccionesNomina.AddRow(RowDeducciones)
                                                Next
                                            End If

                                        ElseIf nodo.Name.Equals(complemento & ":OtrosPagos") Then

                                            ' No section totals are read for OtrosPagos. Each
                                            ' child becomes one row.
                                            If nodo.HasChildNodes Then
                                                For Each subnode As Xml.XmlNode In nodo.ChildNodes

                                                    RowOtrosPagos = NewStructureOtrosPagosNomina.Data.NewRow()
                                                    RowOtrosPagos("IdComplementoNomina") = NewStructureComplementoNomina.Fol_Act

                                                    ' The payment's own attributes are read first.
                                                    ' SubsidioCausado comes from the payment's children
                                                    ' below.
                                                    For Each subnodeAtt As Xml.XmlAttribute In subnode.Attributes
                                                        Dim ATRIBUTO As String = subnodeAtt.Name.ToLower()

                                                        If ATRIBUTO = "TipoOtroPago".ToLower() Then
                                                            RowOtrosPagos("TipoOtroPago") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "Clave".ToLower() Then
                                                            RowOtrosPagos("Clave") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "Concepto".ToLower() Then
                                                            RowOtrosPagos("Concepto") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "Importe".ToLower() Then
                                                            RowOtrosPagos("Importe") = subnodeAtt.Value
                                                        End If
                                                    Next

                                                    If subnode.HasChildNodes Then
                                                        ' SubsidioCausado is taken from any child element of
                                                        ' the payment that carries it. A later one
                                                        ' overwrites an earlier one.
                                                        For Each subSubNode As Xml.XmlNode In subnode.ChildNodes
                                                            For Each subnodeAtt As Xml.XmlAttribute In subSubNode.Attributes
                                                                Dim ATRIBUTO As String = subnodeAtt.Name.ToLower()

                                                                If ATRIBUTO = "SubsidioCausado".ToLower() Then
                                                                    RowOtrosPagos("SubsidioCausado") = subnodeAtt.Value
                                                                End If
                                                            Next
                                                        Next
                                                    End If

                                                    ' Each payment row is added after the subsidy
                                                    ' lookup, whether or not a SubsidioCausado was
                                                    ' found.
                                                    NewStructureOtrosPagosNomina.AddRow(RowOtrosPagos)
                                                Next
                                            End If

                                        ElseIf nodo.Name.Equals(complemento & ":Incapacidades") Then

                                            ' Each child of Incapacidades becomes one row keyed to
                                            ' the current complement.
                                            If nodo.HasChildNodes Then
                                                For Each subnode As Xml.XmlNode In nodo.ChildNodes
                                                    RowIncapacidades = NewStructureIncapacidadesNomina.Data.NewRow()
                                                    RowIncapacidades("IdComplementoNomina") = NewStructureComplementoNomina.Fol_Act

                                                    ' Attributes other than the three listed are
                                                    ' ignored.
                                                    For Each subnodeAtt As Xml.XmlAttribute In subnode.Attributes
                                                        Dim ATRIBUTO As String = subnodeAtt.Name.ToLower()

                                                        If ATRIBUTO = "TipoIncapacidad".ToLower() Then
                                                            RowIncapacidades("TipoIncapacidad") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "DiasIncapacidad".ToLower() Then
                                                            RowIncapacidades("DiasIncapacidad") = subnodeAtt.Value
                                                        ElseIf ATRIBUTO = "ImporteMonetario".ToLower() Then
                                                            RowIncapacidades("ImporteMonetario") = subnodeAtt.Value
                                                        End If
                                                    Next
                                                    NewStructureIncapacidadesNomina.AddRow(RowIncapacidades)
                                                Next
                                            End If

                                        Else

                                        End If

                                    Next

                                End If

                            ' Added after its detail rows, matching the order in the 3.3 branch. A
                            ' receipt with no nomina12 element gets no complement row, but its
                            ' receipt and XML rows are still staged.
                            NewStructureComplementoNomina.AddRow(RowComplemento)

                        End If

                    Next

                    ' Cancellation handling and the XML row below repeat the 3.3 branch step for
                    ' step.
                    Row("Cancelado") = dtFiles.Rows(irw)("CANCELADO")
                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(irw)("FECHACANCELADO").ToString()) Then
                        Dim CancelDate As DateTime = System.DateTime.Now
                        DateTime.TryParse(CStr(dtFiles.Rows(irw)("FECHACANCELADO")), CancelDate)
                        Row("FechaCancelacion") = CancelDate.ToString("yyyy-MM-dd HH:mm")
                    End If

                    RowXML = NewStructureXML.Data.NewRow
                    RowXML("IdReciboNomina") = NewStructureReciboNomina.Fol_Act
                    RowXML("EmisorRFC") = Comprobante.Emisor.Rfc
                    RowXML("UUID") = XMLDataSet.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString
                    RowXML("XmlSat") = dtFiles.Rows(irw)("XML")
                    ' 26.05.2022
                    RowXML("Cancelado") = dtFiles.Rows(irw)("CANCELADO")
                    If Not String.IsNullOrWhiteSpace(dtFiles.Rows(irw)("FECHACANCELADO").ToString()) Then
                        Dim CancelDate As DateTime = System.DateTime.Now
                        DateTime.TryParse(CStr(dtFiles.Rows(irw)("FECHACANCELADO")), CancelDate)
                        RowXML("FechaCancelacion") = CancelDate.ToString("yyyy-MM-dd HH:mm")
                    End If
                    ' Same ordering as in 3.3: the XML row is added first, then the receipt row.
                    NewStructureXML.AddRow(RowXML)
                    NewStructureReciboNomina.AddRow(Row)

                End If

                ' A batch is flushed once 2000 receipt rows are staged. Error-log rows do not
                ' count toward it, and files leaving through Continue For never reach this check.
                ' Their error rows are written with the next flush or the final one.
                If NewStructureReciboNomina.Data.Rows.Count = 2000 Then
                    ' Writes all eight books, including the error-log and XML rows staged since
                    ' the previous flush.
                    NewEntity.InsertBook(ListBook)
                    ' The old books were handed to InsertBook. The list is rebuilt and every Find
                    ' re-run because the structure variables still point at the flushed books.
                    ListBook.Clear()
                    ListBook.Add(New CLS_StructureBook_BAL("ReciboNomina", 1))
                    ListBook.Add(New CLS_StructureBook_BAL("ComplementoNomina", 1))
                    ListBook.Add(New CLS_StructureBook_BAL("DeduccionesNomina", 1))
                    ListBook.Add(New CLS_StructureBook_BAL("PercepcionesNomina", 1))
                    ListBook.Add(New CLS_StructureBook_BAL("OtrosPagosNomina", 1))
                    ListBook.Add(New CLS_StructureBook_BAL("IncapacidadesNomina", 1))
                    ListBook.Add(New CLS_StructureBook_BAL("dbLogsErrorNomina", 1))
                    ListBook.Add(New CLS_StructureBook_BAL("NominaXml", 1))

                    NewStructureReciboNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "ReciboNomina")
                    NewStructureComplementoNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "ComplementoNomina")
                    NewStructureDeduccionesNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "DeduccionesNomina")
                    NewStructurePercepcionesNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "PercepcionesNomina")
                    NewStructureOtrosPagosNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "OtrosPagosNomina")
                    NewStructureIncapacidadesNomina = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "IncapacidadesNomina")
                    NewStructureLogsError = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "dbLogsErrorNomina")
                    NewStructureXML = ListBook.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "NominaXml")

                    NewStructureReciboNomina.Data.Clear()
                    NewStructureComplementoNomina.Data.Clear()
                    NewStructureDeduccionesNomina.Data.Clear()
                    NewStructurePercepcionesNomina.Data.Clear()
                    NewStructureLogsError.Data.Clear()
                    NewStructureXML.Data.Clear()
                End If

                ' Only files that reach here are moved. Rows with no XML, non-payroll receipts and
                ' test-mode receipts leave through Continue For and stay in the input folder.
                ' Files whose version matches no branch add no rows but are still moved.
                If ConfigNorberiaInfo.Origin.Equals("XML") Then
                    ' With MoveFile off, processed files stay under InputPath, so a later
                    ' ImportXMl run lists them again.
                    If ConfigNorberiaInfo.MoveFile Then
                        ' The copy overwrites, so an existing file of the same name in OutputPath
                        ' is replaced before the source is deleted.
                        File.Copy(dtFiles.Rows(irw)("FullName"), $"{ConfigNorberiaInfo.OutputPath}\\{dtFiles.Rows(irw)("Name")}", True)
                        ' The source is deleted only after the copy has returned. A failing copy
                        ' throws into the Catch and leaves the source where it was.
                        If File.Exists(dtFiles.Rows(irw)("FullName")) Then
                            File.Delete(dtFiles.Rows(irw)("FullName"))
                        End If
                    End If
                End If
            Next

            ' Writes the last partial batch, which may hold only error-log rows. DropDuplicates
            ' runs only after every batch has been written.
            NewEntity.InsertBook(ListBook)
            ' Runs once, after all batches have been written. A run with no input rows returns
            ' earlier and never reaches it.
            ImportNominaDal.DropDuplicates()
            ' FIN carries ProcessAutomatic in BoolValue, as in the early return for empty input.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FIN", .BoolValue = ConfigNorberiaInfo.ProcessAutomatic, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        Catch ex As Exception
            ' In automatic mode the error is rethrown with a "GetRecibos:" prefix and no ERROR
            ' event is fired. Otherwise it is reported through the callback and swallowed. Batches
            ' flushed before the failure stay in staging either way.
            If ConfigNorberiaInfo.ProcessAutomatic Then
                ' Only the message is carried into the new exception. When ImportXMl is the
                ' caller, it adds its own prefix on top.
                Throw New Exception($"GetRecibos:{ex.Message}")
            End If
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR",
                               .MssgError = ex.Message,
                               .MssgGral = "Procesando",
                               .MssgDet = "Cargando..."})
        End Try
    End Sub
    ''' <summary>
    ''' Wraps CreateProcedureImport and rethrows any failure with a "StoredMigration:" prefix.
    ''' Unlike GetRecibos, it fires no event and does not look at ProcessAutomatic.
    ''' </summary>
    Public Sub StoredMigration()
        Try
            ImportNominaDal.CreateProcedureImport()
        Catch ex As Exception
            Throw New Exception($"StoredMigration:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Creates two procedures in order. If the first fails, the second is not attempted, and the
    ''' error comes back with this method's prefix.
    ''' </summary>
    Public Sub StoredMigrationAcumuladosNomina()
        Try
            ImportNominaDal.CreateProcedureImportAcumuladosNomina()
            ImportNominaDal.CreateProcedureImportAcumuladosNominaTMP()
        Catch ex As Exception
            Throw New Exception($"StoredMigrationAcumuladosNomina:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' TryCast gives Nothing when the root type is not T. Malformed XML makes Deserialize throw
    ''' instead.
    ''' </summary>
    Public Shared Function LoadFromXML(Of T As Class)(ByVal path As String) As T
        ' A new XmlSerializer is built for T on every call.
        Dim serializer = New System.Xml.Serialization.XmlSerializer(GetType(T))
        ' XmlReader.Create opens the given path, and Using closes the reader whether Deserialize
        ' returns or throws.
        Using reader = System.Xml.XmlReader.Create(path)
            ' The Class constraint on T is what allows TryCast here.
            Return TryCast(serializer.Deserialize(reader), T)
        End Using
    End Function
    ''' <summary>
    ''' TryCast gives Nothing when the root type is not T. Malformed text makes Deserialize throw
    ''' instead.
    ''' </summary>
    Public Shared Function LoadDeserializarText(Of T As Class)(ByVal cadena As String) As T
        ' Same approach as LoadFromXML, but the input is the document text itself rather than a
        ' path.
        Dim serializer = New System.Xml.Serialization.XmlSerializer(GetType(T))
        ' The whole string is read as one document, and Using disposes the reader on every exit.
        Using reader As TextReader = New StringReader(cadena)
            Return TryCast(serializer.Deserialize(reader), T)
        End Using
    End Function

    ''' <summary>
    ''' Wraps CreateStoreSustituirAcum and rethrows any failure with the fixed prefix shown, without
    ''' firing an event.
    ''' </summary>
    Public Sub StoreSustituir()
        Try
            ImportNominaDal.CreateStoreSustituirAcum()
        Catch ex As Exception
            Throw New Exception($"StoredMigrationAcumuladosNomina:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Wraps CreateProcedureCancelAcum and rethrows any failure with the fixed prefix shown,
    ''' without firing an event.
    ''' </summary>
    Public Sub StoreCancelAcum()
        Try
            ImportNominaDal.CreateProcedureCancelAcum()
        Catch ex As Exception
            Throw New Exception($"StoredMigrationAcumuladosNomina:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the data layer's AddColumnTipo and rethrows any failure with the fixed prefix shown,
    ''' without firing an event.
    ''' </summary>
    Public Sub AddColumnTipo()
        Try
            ImportNominaDal.AddColumnTipo()
        Catch ex As Exception
            Throw New Exception($"StoredMigrationAcumuladosNomina:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the import procedure over the staged rows. Unlike GetRecibos, errors here are always
    ''' reported through ERRORIMPORT and never rethrown, whatever ProcessAutomatic says.
    ''' </summary>
    Public Sub ExectStoredMigration()
        Try
            ' ProcessM is sent before the procedure call, so the receiver is told that the import
            ' has started before the call blocks.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ProcessM",
                                   .MssgGral = "Importando Recibos.",
                                   .MssgDet = "Este proceso puede demorar varios minutos ..."})
            ' A "Res" value of "1" in the first row means success, and staging is then truncated.
            ' Any other text is reported as the error and staging is kept. A result with no rows
            ' makes Rows(0) throw, which is reported as ERRORIMPORT.
            Dim DtResult As DataTable = SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTNOMINAMAX", Nothing, [GLOBAL].CONFIG.SystemConnectionString, 9999)
            ' A DBNull in Res cannot be converted to String, and that exception is also reported
            ' as ERRORIMPORT.
            Dim ResultValid As String = DtResult.Rows(0)("Res")
            ' The comparison is exact text, so " 1" or "01" counts as a failure.
            If ResultValid.Equals("1") Then
                ' FINISHED is fired before TruncateBooks. If truncation then throws, the Catch
                ' also fires ERRORIMPORT after FINISHED has already been sent.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .BoolValue = ConfigNorberiaInfo.ProcessAutomatic})
                TruncateBooks()
            Else
                ' The procedure's own text becomes MssgError, and staging is not truncated.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = ResultValid, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
            End If
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        End Try
    End Sub

    ''' <summary>
    ''' The summary table and totals arrive together in one LOADDATA event. Errors are only reported
    ''' here and never rethrown, whatever ProcessAutomatic says.
    ''' </summary>
    Public Sub GetSummaryDetails(TypeReporte As Boolean)
        Try
            ' CHECKDATA is sent before either query, so a failing query is followed by ERROR and
            ' no LOADDATA event is sent.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "CHECKDATA",
                               .MssgGral = "Verificando datos",
                               .MssgDet = "....."})
            ' TypeReporte is passed to the data layer unchanged.
            Dim DtResult As DataTable = ImportNominaDal.GetSummaryDetails(TypeReporte)
            ' The totals come as a list of key/value entries and travel in the same event as the
            ' table.
            Dim DictionaryList As List(Of DictionaryEntry) = ImportNominaDal.GetTotals()
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA",
                               .TableValue = DtResult,
                               .DictionaryList = DictionaryList,
                               .BoolValue = ConfigNorberiaInfo.ProcessAutomatic})
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR",
                               .MssgError = ex.Message,
                               .MssgGral = "Procesando",
                               .MssgDet = "Cargando..."})
        End Try

    End Sub

    ''' <summary>
    ''' Builds the input table from the folder and hands it to GetRecibos. It sends LoadXMLBASE
    ''' first and hides it once the table is ready.
    ''' </summary>
    Public Sub ImportXMl()
        Try
            'Tratando Directorio con el CFD(xml) 
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE",
                                   .MssgGral = "Consultando Recibos.",
                                   .MssgDet = "Este proceso puede demorar varios minutos ..."})

            ' Read again so a changed InputPath or Origin takes effect without a new instance.
            ConfigNorberiaInfo = ConfigNorberiaBAL.GetConfig()
            ' A missing InputPath makes GetFiles throw, and that failure is handled by the Catch
            ' below like any other.
            Dim dirInfo As DirectoryInfo = New DirectoryInfo(ConfigNorberiaInfo.InputPath)
            ' Includes subfolders. Only the file Name is used for the destination, so same-named
            ' files from different subfolders overwrite each other in OutputPath.
            Dim FInfo = dirInfo.GetFiles("*.xml", SearchOption.AllDirectories).ToArray

            ' Every listed file is read into this table before GetRecibos starts, so the text of
            ' the whole folder is held in memory at once.
            Dim dtFiles As DataTable = New DataTable
            dtFiles.Columns.Add("NAME")
            dtFiles.Columns.Add("XML")
            dtFiles.Columns.Add("FULLNAME")
            dtFiles.Columns.Add("CANCELADO") ' 26.05.2022
            dtFiles.Columns.Add("FECHACANCELADO") ' 26.05.2022

            Dim XML As String
            Dim Row As DataRow
            ' Files are taken in the order GetFiles returned them, and GetRecibos processes them
            ' in that same order.
            For Ix = 0 To FInfo.Count - 1
                ' Same two replacements as in GetRecibos. With Origin "XML", this text is what
                ' ends up in XmlSat, while the receipt is parsed from a fresh read of the file.
                XML = Interfaces.CLS_ImportCFDBAL.ReadTextFile(FInfo(Ix).FullName, Nothing).Replace("Ã¼", "ü").Replace("Ãœ", "Ü")

                Row = dtFiles.NewRow()
                Row("XML") = XML
                Row("FULLNAME") = FInfo(Ix).FullName
                Row("NAME") = FInfo(Ix).Name
                ' Folder imports are never marked cancelled: CANCELADO is 0, and the empty
                ' FECHACANCELADO skips the cancellation date.
                Row("CANCELADO") = 0
                Row("FECHACANCELADO") = String.Empty

                dtFiles.Rows.Add(Row)
            Next
            ' Hidden here because GetRecibos does not send this message for Origin "XML".
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASEHIDE"})

            ' In automatic mode, an exception that GetRecibos rethrows lands in the Catch below.
            GetRecibos(dtFiles)

        Catch ex As Exception
            ' In automatic mode a failure inside GetRecibos arrives here already prefixed, giving
            ' messages like "ImportXMl:GetRecibos:...".
            If ConfigNorberiaInfo.ProcessAutomatic Then
                Throw New Exception($"ImportXMl:{ex.Message}")
            End If
            ' Outside automatic mode, the error is reported and swallowed, so the caller learns of
            ' the failure only through the ERROR event.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR",
                               .MssgError = ex.Message,
                               .MssgGral = "Procesando",
                               .MssgDet = "Cargando..."})
        End Try
    End Sub

    ''' <summary>
    ''' Splits a full name on its first two inner spaces. Example: "PEREZ LOPEZ JUAN" becomes
    ''' "PEREZ%LOPEZ$JUAN", so "P" returns "PEREZ", "M" returns "LOPEZ" and "N" returns "JUAN", with
    ''' everything after the second space in "N". A name with no inner space gives Mid a negative
    ''' length, and the Try turns that into an empty string. A Parte other than "N", "P" or "M"
    ''' returns Nothing.
    ''' </summary>
    Public Function SeparaNombre(ByVal Cadena As String, ByVal Parte As String) As String
        ' Band1 and Band2 record that "%" and "$" were placed during the first scan. Band3 and
        ' Band4 record whether the second scan found them.
        Dim Nombre, Apellido, ApellidoMat As String
        Dim L, i As Integer
        Dim Band1, Band2, Band3, Band4 As Boolean
        ' Cadena must not be Nothing, because this Trim runs outside the Try and throws. The scan
        ' starts at index 1, so a space at index 0 is never taken as a separator.
        L = Len(Cadena.Trim)
        Band1 = False
        Band2 = False
        Band3 = False
        Band4 = False
        i = 1
        ' The first scan places "%" at the first inner space and "$" at the second. For "PEREZ
        ' JUAN", the space at index 5 becomes "%", giving "PEREZ%JUAN". No second space follows,
        ' so Band2 stays False.
        Do While i <= L - 1
            If String.Equals(Cadena.Chars(i), " ") And Band1 = False And Band2 = False Then
                ' Inserting the marker and then collapsing "% " leaves the length unchanged, so L
                ' and i still line up with the string.
                Cadena = Cadena.Insert(i, "%")
                Cadena = Cadena.Replace("% ", "%")
                Band1 = True
            ElseIf String.Equals(Cadena.Chars(i), " ") And Band1 = True And Band2 = False Then
                Cadena = Cadena.Insert(i, "$")
                Cadena = Cadena.Replace("$ ", "$")
                Band2 = True
            End If
            ' Both markers are placed, so setting i to L ends the loop.
            If Band1 = True And Band2 = True Then
                i = L
            End If
            i += 1
        Loop
        ' The second scan looks for the markers within the first L characters.
        i = 1
        Do While i <= L - 1
            If String.Equals(Cadena.Chars(i), "%") Then
                Band3 = True
            End If
            If String.Equals(Cadena.Chars(i), "$") Then
                Band4 = True
            End If
            i += 1
        Loop
        ' With no "$" marker but a "%" marker, "$" is placed right after "%", so "M" is empty and
        ' "N" takes the rest. With no "%" either, "$X" is appended so the "M" slice has an end
        ' point. L is recomputed to cover the longer string.
        If Band4 = False Then
            ' Continuing the example, "PEREZ%JUAN" becomes "PEREZ%$JUAN". "P" then gives "PEREZ",
            ' "M" gives an empty string and "N" gives "JUAN".
            If Band3 = True Then
                Cadena = Cadena.Trim.Replace("%", "%$")
            Else
                ' For "JUAN", with no space, the text becomes "JUAN$X" and L becomes 6. "M" takes
                ' the 4 characters before "$", giving "JUAN". "N" gives "X". "P" asks Mid for
                ' length -1 and falls to the Catch.
                Cadena = Cadena.Trim + "$X"
            End If
            L = Len(Cadena.Trim)
        End If
        Try
            Select Case Parte
                Case "N"
                    ' Mid accepts a length past the end and returns what is there. For
                    ' "PEREZ%LOPEZ$JUAN", with L 16, it starts at 13 and returns "JUAN".
                    SeparaNombre = Mid(Cadena, InStr(Cadena, "$") + 1, L)
                Case "P"
                    ' InStr is 1-based and returns 0 when the marker is missing. For
                    ' "PEREZ%LOPEZ$JUAN", "%" is at 6, so Mid takes 5 characters, "PEREZ".
                    SeparaNombre = Mid(Cadena, 1, InStr(Cadena, "%") - 1)
                Case "M"
                    ' The result is the text strictly between "%" and "$". For "PEREZ%LOPEZ$JUAN",
                    ' InStr gives 6 and 12, so Mid starts at 7 and takes 5 characters, "LOPEZ".
                    SeparaNombre = Mid(Cadena, InStr(Cadena, "%") + 1, InStr(Cadena, "$") - InStr(Cadena, "%") - 1)
            End Select
        Catch
            ' Any exception from Mid, such as a negative length, gives an empty string for the
            ' requested part only.
            SeparaNombre = ""
        End Try
        Return SeparaNombre
    End Function

    ''' <summary>
    ''' Passes straight to the data layer. Nothing in this class calls it.
    ''' </summary>
    Public Sub LimpiaTablas()
        ImportNominaDal.LimpiaTablas()
    End Sub

    ''' <summary>
    ''' Passes straight to the data layer. Nothing in this class calls it.
    ''' </summary>
    Public Sub LimpiarAcumuladosNomina()
        ImportNominaDal.LimpiarAcumuladosNomina()
    End Sub

    ''' <summary>
    ''' Passes straight to the data layer. Nothing in this class calls it.
    ''' </summary>
    Public Sub LimpiarTablasXML()
        ImportNominaDal.LimpiarTablasXML()
    End Sub
End Class

End Namespace
