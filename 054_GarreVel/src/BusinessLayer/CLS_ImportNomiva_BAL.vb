' Imports payroll CFDI receipts from XML text into a set of in-memory books, writes those books to
' the database in batches, and then runs the stored procedure that migrates the imported data and
' the queries that summarise it. GetRecibos does the core work. It takes a table of files, either
' built from a folder by ImportXMl or supplied by the caller with XML text and cancellation
' columns. For each stamped payroll receipt it adds one receipt row plus complement, deduction,
' perception, other-payment, disability and raw-XML rows, and it records rejected files in an
' error book. Progress, results and errors reach the caller only through the shared CallBack,
' which must be set first. The configuration read in the constructor, and read again by ImportXMl,
' decides the file origin, whether files are moved afterwards, and whether errors are rethrown or
' reported as events.
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.Interfaces
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_3
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.IO
Imports System.Xml

Namespace BusinessLayer
Public Class CLS_ImportNomiva_BAL
    ''' <summary>
    ''' A single data-layer instance that every method here shares. The TrucateBooks,
    ''' ValidaReciboUNICO, DropDuplicates, procedure-creation, summary and cleanup calls all go
    ''' through it.
    ''' </summary>
    Private ImportNominaDal As New CLS_ImportINomina_DAL
    ''' <summary>
    ''' Loaded by the constructor and replaced by ImportXMl. GetRecibos reads Origin, MoveFile,
    ''' OutputPath and ProcessAutomatic from it, so a GetRecibos call made through ImportXMl sees
    ''' the configuration as it was at that moment.
    ''' </summary>
    Private ConfigNorberiaInfo As CLS_NorberiaConfig_INFO
    Private ConfigNorberiaBAL As New CLS_NorberiaConfig_BAL
    Private _CallBack As BackgroundTask.CLS_BackgroundCallBack

    ''' <summary>
    ''' Receives every progress, result and error event. The methods here call FireEvent on it
    ''' without checking for Nothing, so it must be assigned before GetRecibos, ImportXMl,
    ''' ExectStoredMigration or GetSummaryDetails run.
    ''' </summary>
    Public Property CallBack As BackgroundTask.CLS_BackgroundCallBack
        Get
            Return _CallBack
        End Get
        Set(value As BackgroundTask.CLS_BackgroundCallBack)
            _CallBack = value
        End Set
    End Property

    Public Sub New()
        ' The configuration is read once, at construction. GetRecibos needs it to be present
        ' because it reads ConfigNorberiaInfo.Origin before any other check.
        ConfigNorberiaInfo = ConfigNorberiaBAL.GetConfig
    End Sub

    ''' <summary>
    ''' GetRecibos calls this before it fills any book, and ExectStoredMigration calls it again
    ''' after the import procedure returns the success value.
    ''' </summary>
    Public Sub TruncateBooks()
        ImportNominaDal.TrucateBooks()
    End Sub

    ''' <summary>
    ''' A plain pass-through with no Try, so any exception from the data layer reaches the caller
    ''' unchanged.
    ''' </summary>
    Public Sub ValidaReciboUNICO()
        ImportNominaDal.ValidaReciboUNICO()
    End Sub

    ''' <summary>
    ''' Expects dtFiles to have the columns Name, XML, FullName, CANCELADO and FECHACANCELADO.
    ''' DataTable column lookup ignores case here, so the upper-case names that ImportXMl creates
    ''' match the mixed-case names used below. Each input row adds at most one receipt row. The
    ''' books are sent in batches through CLS_StructureBook_BAL.InsertBook, and DropDuplicates runs
    ''' once after the loop. Batches already inserted stay written if a later file throws.
    ''' </summary>
    Public Sub GetRecibos(dtFiles As DataTable)
        Try
            ' Every log call in this class appends to the file f in a logs folder under the
            ' current working directory, so the log location follows the process's working
            ' directory.
            CLS_EventLog.AppendToLogFile("funcion getRecibos", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
            Dim oBookBAL As New CLS_StructureBook_BAL
            TruncateBooks()
            Dim oReciboBAL As New CLS_ReciboBAL
            ' Only non-XML origins fire LoadXMLBASEHIDE here. For the XML origin, ImportXMl fires
            ' it after it has read the folder.
            If Not ConfigNorberiaInfo.Origin.Equals("XML") Then
                CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASEHIDE", .MssgGral = "Importando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})
            End If

            ' Eight books, one per target table, each found by name below. The same list is
            ' rebuilt after every 2000-receipt flush, so the names here and at the flush must stay
            ' identical.
            Dim lstBooks As New List(Of CLS_StructureBook_BAL)
            lstBooks.Add(New CLS_StructureBook_BAL("ReciboNomina", 1))
            lstBooks.Add(New CLS_StructureBook_BAL("ComplementoNomina", 1))
            lstBooks.Add(New CLS_StructureBook_BAL("DeduccionesNomina", 1))
            lstBooks.Add(New CLS_StructureBook_BAL("PercepcionesNomina", 1))
            lstBooks.Add(New CLS_StructureBook_BAL("OtrosPagosNomina", 1))
            lstBooks.Add(New CLS_StructureBook_BAL("IncapacidadesNomina", 1))
            lstBooks.Add(New CLS_StructureBook_BAL("dbLogsErrorNomina", 1))
            lstBooks.Add(New CLS_StructureBook_BAL("NominaXml", 1))

            ' Local handles into lstBooks. Rows are added through these handles, so they must
            ' point at the objects currently in the list, because only those objects reach
            ' InsertBook.
            Dim ReciboBook As CLS_StructureBook_BAL = lstBooks.Find(Function(item) item.BookName = "ReciboNomina")
            Dim ComplementoBook As CLS_StructureBook_BAL = lstBooks.Find(Function(item) item.BookName = "ComplementoNomina")
            Dim DeduccionBook As CLS_StructureBook_BAL = lstBooks.Find(Function(item) item.BookName = "DeduccionesNomina")
            Dim PercepcionBook As CLS_StructureBook_BAL = lstBooks.Find(Function(item) item.BookName = "PercepcionesNomina")
            Dim OtrosPagosBook As CLS_StructureBook_BAL = lstBooks.Find(Function(item) item.BookName = "OtrosPagosNomina")
            Dim IncapacidadBook As CLS_StructureBook_BAL = lstBooks.Find(Function(item) item.BookName = "IncapacidadesNomina")
            Dim LogBook As CLS_StructureBook_BAL = lstBooks.Find(Function(item) item.BookName = "dbLogsErrorNomina")
            Dim XmlSatBook As CLS_StructureBook_BAL = lstBooks.Find(Function(item) item.BookName = "NominaXml")

            ' Init carries the total file count. Each Process event that follows carries the
            ' 1-based position of the file, so the third row sends IntValue 3, and the receiver
            ' can show progress as position against total.
            CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "Init", .IntValue = dtFiles.Rows.Count, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
            ' With no files, the method fires FIN and returns. TruncateBooks has already run at
            ' that point, but InsertBook and DropDuplicates have not, so nothing is written.
            If dtFiles.Rows.Count = 0 Then
                CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "FIN", .BoolValue = ConfigNorberiaInfo.ProcessAutomatic, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
                Exit Sub
            End If
            For i As Integer = 0 To dtFiles.Rows.Count - 1
                CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "Process", .StrValue = dtFiles.Rows(i)("Name"), .IntValue = i + 1})
                ' A row whose XML column is DBNull is only written to the log file. It adds no
                ' error-book row, produces no data rows, and its file is never moved.
                If dtFiles.Rows(i)("XML") Is DBNull.Value Then

                    CLS_EventLog.AppendToLogFile("funcion getRecibos: SOLO SI HAY UN VALOR NULL N CAMPO XML", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                Else
                    CLS_EventLog.AppendToLogFile("funcion getRecibos: valida ORIGEN", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                    Dim sXml = String.Empty
                    ' For the XML origin, the text is read again from FullName instead of being
                    ' taken from the XML column. Other origins use the XML column directly. Both
                    ' paths apply the same ü and Ü replacements, so the text check and ReadXml
                    ' below work on identical characters.
                    If ConfigNorberiaInfo.Origin.Equals("XML") Then
                        CLS_EventLog.AppendToLogFile("funcion getRecibos: si el origen es xml", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                        sXml = CLS_ImportCFDBAL.ReadTextFile(dtFiles.Rows(i)("FullName"), Nothing).Replace("Ã¼", "ü").Replace("Ãœ", "Ü")

                    Else

                        CLS_EventLog.AppendToLogFile("funcion getRecibos: otro origen", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                        sXml = dtFiles.Rows(i)("XML").Replace("Ã¼", "ü").Replace("Ãœ", "Ü")
                        CLS_EventLog.AppendToLogFile(String.Format("funcion getRecibos: UUID{0}", dtFiles.Rows(i)("NAME")), System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))

                    End If

                    ' A plain text search decides whether the receipt is a payroll receipt. The
                    ' text must contain TipoDeComprobante with the value N in double quotes, so
                    ' the same attribute written with single quotes or with spaces around the
                    ' equals sign fails the test. A rejected file gets an error row with the cause
                    ' TipoComprobante, and it skips the batch check and the file move further
                    ' down.
                    If Not sXml.Contains("TipoDeComprobante=""N""") Then
                        CLS_EventLog.AppendToLogFile("funcion getRecibos: valida si es una nomina", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                        Dim RowError As DataRow
                        RowError = LogBook.Data.NewRow
                        RowError("Fecha") = DateTime.Now
                        RowError("UsuarioError") = [GLOBAL].gUsuario.Login
                        RowError("NombreArchivo") = dtFiles.Rows(i)("Name")
                        RowError("Causa") = "TipoComprobante"
                        LogBook.AddRow(RowError)
                    Else

                        Dim sReader As New StringReader(sXml)
                        Dim dsDataCFD As New DataSet
                        CLS_EventLog.AppendToLogFile("funcion getRecibos: leyendo el xml", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                        ' ReadXml infers tables from element names, which yields the Comprobante
                        ' and TimbreFiscalDigital tables. The first row of each supplies the
                        ' version, certificate number, UUID and stamp date. A document without
                        ' either element makes these Rows(0) lookups throw, which ends the whole
                        ' run through the Catch.
                        dsDataCFD.ReadXml(sReader)
                        CLS_EventLog.AppendToLogFile(String.Format("funcion getRecibos: version: {0}", dsDataCFD.Tables("Comprobante").Rows(0)("Version").ToString), System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))

                        ' Versions 2.2 and 3.2 match empty cases and add no rows, but they still
                        ' reach the batch check and the file move. Any other version falls through
                        ' the Select and is treated the same way.
                        Select Case dsDataCFD.Tables("Comprobante").Rows(0)("Version").ToString
                            Case "2.2"
                            Case "3.2"
                            Case "3.3"
                                ' A 3.3 receipt is read twice. The DataSet supplies the stamp
                                ' fields, and the typed Comprobante supplies everything else. The
                                ' typed object is loaded from the file or deserialized from the
                                ' XML column, whichever matches the origin.
                                Dim oComprobate As New Comprobante
                                If ConfigNorberiaInfo.Origin.Equals("XML") Then
                                    oComprobate = Comprobante.LoadFromFile(dtFiles.Rows(i)("FullName"))

                                Else
                                    oComprobate = Comprobante.Deserialize(dtFiles.Rows(i)("XML"))

                                End If

                                ' When NoCertificadoSAT begins with the character 2, the file is
                                ' logged with the cause Recino modo Prueba and skipped. Continue
                                ' For also skips the batch check and the file move, so such a file
                                ' is not moved. An empty NoCertificadoSAT makes Chars(0) throw.
                                If dsDataCFD.Tables("TimbreFiscalDigital").Rows(0)("NoCertificadoSAT").ToString.Chars(0) = "2" Then
                                    Dim RowError As DataRow
                                    RowError = LogBook.Data.NewRow
                                    RowError("Fecha") = DateTime.Now
                                    RowError("UsuarioError") = [GLOBAL].gUsuario.Login
                                    RowError("NombreArchivo") = dtFiles.Rows(i)("Name")
                                    RowError("Causa") = "Recino modo Prueba"
                                    LogBook.AddRow(RowError)
                                    Continue For
                                End If

                                ' The receipt row is filled now but added to ReciboBook only after
                                ' its complement and XML rows exist. That way every child row
                                ' reads ReciboBook.Fol_Act before this receipt's own AddRow call.
                                Dim Recibo As DataRow = ReciboBook.Data.NewRow
                                CLS_EventLog.AppendToLogFile("funcion getRecibos: llenando row recibo", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                Recibo("Version") = oComprobate.Version
                                Recibo("Serie") = oComprobate.Serie
                                Recibo("Folio") = oComprobate.Folio
                                Recibo("Fecha") = oComprobate.Fecha
                                Recibo("UUID") = dsDataCFD.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString
                                Recibo("SATSello") = oComprobate.Sello
                                Recibo("NoCertificado") = oComprobate.NoCertificado
                                Recibo("FechaTimbrado") = dsDataCFD.Tables("TimbreFiscalDigital").Rows(0)("FechaTimbrado").ToString
                                Recibo("Subtotal") = oComprobate.SubTotal
                                Recibo("Descuento") = oComprobate.Descuento
                                Recibo("Total") = oComprobate.Total
                                Recibo("Moneda") = oComprobate.Moneda
                                Recibo("TipodeCambio") = oComprobate.TipoCambio
                                Recibo("TipoComprobante") = oComprobate.TipoDeComprobante
                                Recibo("MetodoPago") = oComprobate.MetodoPago
                                Recibo("LugarExpedicion") = oComprobate.LugarExpedicion
                                ' Related UUIDs are joined with commas; two related documents A
                                ' and B give A,B. When CfdiRelacionados is absent, the
                                ' TipoRelacion and CfdiRelacionadoUUID columns stay unset.
                                If oComprobate.CfdiRelacionados IsNot Nothing Then
                                    Recibo("TipoRelacion") = oComprobate.CfdiRelacionados.TipoRelacion
                                    Dim sUUID As String = String.Empty
                                    For Each item As ComprobanteCfdiRelacionadosCfdiRelacionado In oComprobate.CfdiRelacionados.CfdiRelacionado
                                        sUUID += IIf(sUUID.Length > 0, ",", "")
                                        sUUID += item.UUID
                                    Next
                                    Recibo("CfdiRelacionadoUUID") = sUUID

                                End If
                                Recibo("EmisorRFC") = oComprobate.Emisor.Rfc
                                Recibo("EmisorRazonSocial") = oComprobate.Emisor.Nombre
                                Recibo("RegimenFiscal") = oComprobate.Emisor.RegimenFiscal
                                Recibo("ReceptorRFC") = oComprobate.Receptor.Rfc
                                Recibo("Nombre") = oComprobate.Receptor.Nombre
                                Recibo("UsoCFDI") = oComprobate.Receptor.UsoCFDI
                                ' SeparaNombre is called three times on the same receiver name:
                                ' the first word goes to ApellidoP, the second to ApellidoM, and
                                ' the rest to SNombre.
                                Recibo("SNombre") = SeparaNombre(oComprobate.Receptor.Nombre, "N")
                                Recibo("ApellidoP") = SeparaNombre(oComprobate.Receptor.Nombre, "P")
                                Recibo("ApellidoM") = SeparaNombre(oComprobate.Receptor.Nombre, "M")
                                ' Each concept overwrites the same six columns, so a receipt with
                                ' several concepts keeps only the values of its last one.
                                For Each Concepto As ComprobanteConcepto In oComprobate.Conceptos
                                    Recibo("ClaveProdServ") = Concepto.ClaveProdServ
                                    Recibo("Cantidad") = Concepto.Cantidad
                                    Recibo("ClaveUnidad") = Concepto.ClaveUnidad
                                    Recibo("Descripcion") = Concepto.Descripcion
                                    Recibo("ValorUnitario") = Concepto.ValorUnitario
                                    Recibo("Importe") = Concepto.Importe
                                Next

                                CLS_EventLog.AppendToLogFile("funcion getRecibos: generando lista de nomina", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                ' On the 3.3 path, CLS_ReciboBAL builds the payroll objects from
                                ' both the DataSet and the typed receipt, and each object produces
                                ' one complement row. The 4.0 path below reads the complement XML
                                ' itself instead.
                                Dim NominaLst = oReciboBAL.CreateNomina12Object3_3_List(dsDataCFD, oComprobate)
                                CLS_EventLog.AppendToLogFile("funcion getRecibos: lista generada", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))

                                For Each Nomina In NominaLst
                                    CLS_EventLog.AppendToLogFile("funcion getRecibos: llenando complemento nomina", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                    Dim Row_Nomina As DataRow = ComplementoBook.Data.NewRow
                                    ' Each complement row reads ReciboBook.Fol_Act before the
                                    ' receipt is added. Its child rows read
                                    ' ComplementoBook.Fol_Act before the complement row itself is
                                    ' added at the end of this iteration.
                                    Row_Nomina("IdReciboNomina") = ReciboBook.Fol_Act
                                    Row_Nomina("Version") = Nomina.Version
                                    Row_Nomina("TipoNomina") = Nomina.TipoNomina
                                    ' The three pay dates are stored as text in the yyyy-MM-dd
                                    ' format rather than as date values.
                                    Row_Nomina("FechaPago") = Nomina.FechaPago.ToString("yyyy-MM-dd")
                                    Row_Nomina("FechaInicialPago") = Nomina.FechaInicialPago.ToString("yyyy-MM-dd")
                                    Row_Nomina("FechaFinalPago") = Nomina.FechaFinalPago.ToString("yyyy-MM-dd")
                                    Row_Nomina("NumDiasPagados") = Nomina.NumDiasPagados
                                    Row_Nomina("TotalDeducciones") = Nomina.TotalDeducciones
                                    Row_Nomina("TotalPercepciones") = Nomina.TotalPercepciones
                                    Row_Nomina("TotalOtrosPagos") = Nomina.TotalOtrosPagos
                                    ' Emisor and Receptor may be absent; their columns then stay
                                    ' unset instead of causing a failure. RiesgoPuesto is handled
                                    ' the same way inside Receptor.
                                    If Nomina.Emisor IsNot Nothing Then Row_Nomina("RegistroPatronal") = Nomina.Emisor.RegistroPatronal
                                    If Nomina.Receptor IsNot Nothing Then
                                        Row_Nomina("Curp") = Nomina.Receptor.Curp
                                        Row_Nomina("NumSeguridadSocial") = Nomina.Receptor.NumSeguridadSocial
                                        Row_Nomina("FechaInicioRelLaboral") = Nomina.Receptor.FechaInicioRelLaboral.ToString("yyyy-MM-dd")
                                        Row_Nomina("Antiguedad") = Nomina.Receptor.Antigüedad
                                        Row_Nomina("TipoContrato") = Nomina.Receptor.TipoContrato
                                        Row_Nomina("Sindicalizado") = Nomina.Receptor.Sindicalizado
                                        Row_Nomina("TipoJornada") = Nomina.Receptor.TipoJornada
                                        Row_Nomina("TipoRegimen") = Nomina.Receptor.TipoRegimen
                                        Row_Nomina("NumEmpleado") = Nomina.Receptor.NumEmpleado
                                        Row_Nomina("Departamento") = Nomina.Receptor.Departamento
                                        Row_Nomina("Puesto") = Nomina.Receptor.Puesto
                                        If Nomina.Receptor.RiesgoPuesto IsNot Nothing Then
                                            Row_Nomina("RiesgoPuesto") = Nomina.Receptor.RiesgoPuesto
                                        End If
                                        Row_Nomina("SalarioBaseCotApor") = Nomina.Receptor.SalarioBaseCotApor
                                        Row_Nomina("SalarioDiarioIntegrado") = Nomina.Receptor.SalarioDiarioIntegrado
                                        Row_Nomina("PeriodicidadPago") = Nomina.Receptor.PeriodicidadPago
                                        Row_Nomina("ClaveEntFed") = Nomina.Receptor.ClaveEntFed
                                        Row_Nomina("Banco") = Nomina.Receptor.Banco
                                        Row_Nomina("CuentaBancaria") = Nomina.Receptor.CuentaBancaria
                                    End If
                                    'Importación Incapacidades
                                    If Nomina.Incapacidades IsNot Nothing Then
                                        ' Disabilities, deductions, perceptions and other payments
                                        ' each add one row per item, and each of those rows reads
                                        ' ComplementoBook.Fol_Act while the complement row is
                                        ' still pending.
                                        For Each Incapacidad In Nomina.Incapacidades
                                            Dim Row_Incapacidad As DataRow = IncapacidadBook.Data.NewRow
                                            Row_Incapacidad("IdComplementoNomina") = ComplementoBook.Fol_Act
                                            Row_Incapacidad("TipoIncapacidad") = Incapacidad.TipoIncapacidad
                                            Row_Incapacidad("DiasIncapacidad") = Incapacidad.DiasIncapacidad
                                            Row_Incapacidad("ImporteMonetario") = Incapacidad.ImporteMonetario
                                            IncapacidadBook.AddRow(Row_Incapacidad)
                                        Next
                                    End If
                                    'Importación Deducciones
                                    If Nomina.Deducciones IsNot Nothing Then
                                        ' The deduction totals are copied onto every deduction
                                        ' row. A complement with three deductions therefore
                                        ' repeats the same TotalImpuestosRetenidos and
                                        ' TotalOtrasDeducciones three times.
                                        For Each Deduccion In Nomina.Deducciones.Deducciones
                                            Dim Row_Deduccion As DataRow = DeduccionBook.Data.NewRow
                                            Row_Deduccion("IdComplementoNomina") = ComplementoBook.Fol_Act
                                            Row_Deduccion("TotalImpuestosRetenidos") = Nomina.Deducciones.TotalImpuestosRetenidos
                                            Row_Deduccion("TotalOtrasDeducciones") = Nomina.Deducciones.TotalOtrasDeducciones
                                            Row_Deduccion("TipoDeduccion") = Deduccion.TipoDeduccion
                                            Row_Deduccion("Clave") = Deduccion.Clave
                                            Row_Deduccion("Concepto") = Deduccion.Concepto
                                            Row_Deduccion("Importe") = Deduccion.Importe
                                            DeduccionBook.AddRow(Row_Deduccion)
                                        Next
                                    End If

                                    'Percepciones
                                    If Nomina.Percepciones IsNot Nothing Then
                                        ' The perception totals are repeated the same way: every
                                        ' perception row carries TotalSueldos, TotalGravado and
                                        ' TotalExento from the Percepciones element.
                                        For Each Percepcion In Nomina.Percepciones.Percepciones
                                            Dim Row_percepcion As DataRow = PercepcionBook.Data.NewRow
                                            Row_percepcion("IdComplementoNomina") = ComplementoBook.Fol_Act
                                            Row_percepcion("TotalSueldos") = Nomina.Percepciones.TotalSueldos
                                            Row_percepcion("TotalGravado") = Nomina.Percepciones.TotalGravado
                                            Row_percepcion("TotalExento") = Nomina.Percepciones.TotalExento
                                            Row_percepcion("TipoPercepcion") = Percepcion.TipoPercepcion
                                            Row_percepcion("Clave") = Percepcion.Clave
                                            Row_percepcion("Concepto") = Percepcion.Concepto
                                            Row_percepcion("ImporteGravado") = Percepcion.ImporteGravado
                                            Row_percepcion("ImporteExento") = Percepcion.ImporteExento
                                            PercepcionBook.AddRow(Row_percepcion)
                                        Next
                                    End If
                                    'Importacion Otros pagos
                                    If Nomina.OtrosPagos IsNot Nothing Then
                                        For Each OtroPago In Nomina.OtrosPagos
                                            Dim Row_OtroPago As DataRow = OtrosPagosBook.Data.NewRow
                                            Row_OtroPago("IdComplementoNomina") = ComplementoBook.Fol_Act
                                            Row_OtroPago("TipoOtroPago") = OtroPago.TipoOtroPago
                                            Row_OtroPago("Clave") = OtroPago.Clave
                                            Row_OtroPago("Concepto") = OtroPago.Concepto
                                            Row_OtroPago("Importe") = OtroPago.Importe
                                            ' SubsidioCausado is set only when the other payment
                                            ' carries a SubsidioAlEmpleo element. Otherwise the
                                            ' column stays unset.
                                            If OtroPago.SubsidioAlEmpleo IsNot Nothing Then
                                                Row_OtroPago("SubsidioCausado") = OtroPago.SubsidioAlEmpleo.SubsidioCausado
                                            End If
                                            OtrosPagosBook.AddRow(Row_OtroPago)
                                        Next
                                    End If
                                    CLS_EventLog.AppendToLogFile("funcion getRecibos: agregando en el row", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                    ' Added only after all its child rows were created, so those
                                    ' children read ComplementoBook.Fol_Act before this AddRow.
                                    ComplementoBook.AddRow(Row_Nomina)
                                Next
                                ' Cancellation data comes from the input row, not from the XML.
                                ' ImportXMl always supplies CANCELADO 0 and an empty
                                ' FECHACANCELADO, so folder imports never set FechaCancelacion.
                                Recibo("Cancelado") = dtFiles.Rows(i)("CANCELADO")
                                If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString) Then
                                    Dim dtFechacancel As DateTime = DateTime.Now
                                    ' FechaCancelacion is written as yyyy-MM-dd HH:mm only when
                                    ' the input field is not blank. The text is parsed with the
                                    ' current culture.
                                    DateTime.TryParse(dtFiles.Rows(i)("FECHACANCELADO"), dtFechacancel)
                                    Recibo("FechaCancelacion") = dtFechacancel.ToString("yyyy-MM-dd HH:mm")
                                End If
                                ' Stores the XML column text together with the UUID and issuer
                                ' RFC, carrying the same cancellation values as the receipt row.
                                ' For the XML origin this is the text ImportXMl read, without the
                                ' file being read again.
                                Dim row_xmlSat As DataRow = XmlSatBook.Data.NewRow
                                row_xmlSat("IdReciboNomina") = ReciboBook.Fol_Act
                                row_xmlSat("EmisorRFC") = oComprobate.Emisor.Rfc
                                row_xmlSat("UUID") = dsDataCFD.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString
                                row_xmlSat("XmlSat") = dtFiles.Rows(i)("XML")
                                row_xmlSat("Cancelado") = dtFiles.Rows(i)("CANCELADO")
                                If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString) Then
                                    Dim dtFechacancel As DateTime = DateTime.Now
                                    DateTime.TryParse(dtFiles.Rows(i)("FECHACANCELADO"), dtFechacancel)
                                    row_xmlSat("FechaCancelacion") = dtFechacancel.ToString("yyyy-MM-dd HH:mm")
                                End If
                                XmlSatBook.AddRow(row_xmlSat)

                                ReciboBook.AddRow(Recibo)
                            Case "4.0"
                                ' For 4.0, the typed receipt comes from CFDlibSerializer, read
                                ' from the file or from the XML column depending on the origin.
                                ' The payroll complement, however, is read from the raw XmlElement
                                ' nodes in Complemento.Any rather than through typed objects.
                                Dim oComprobate As New CFDlibSerializer.Entities.Cfd40.Comprobante

                                If ConfigNorberiaInfo.Origin.Equals("XML") Then

                                    oComprobate = CFDlibSerializer.Serializer.V40.DeserializeFromFile(dtFiles.Rows(i)("FullName"))

                                Else
                                    CLS_EventLog.AppendToLogFile("funcion getRecibos: 4.0 deserialize xml", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                    oComprobate = CFDlibSerializer.Serializer.V40.Deserialize(dtFiles.Rows(i)("XML"))
                                    CLS_EventLog.AppendToLogFile(String.Format("funcion getRecibos: comprobante deserealizado version:{0}", oComprobate.Version.ToString), System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                End If

                                ' The same NoCertificadoSAT test as on the 3.3 path, again taken
                                ' from the DataSet rather than from the typed receipt, with the
                                ' same skip of the batch check and the move.
                                If dsDataCFD.Tables("TimbreFiscalDigital").Rows(0)("NoCertificadoSAT").ToString.Chars(0) = "2" Then
                                    Dim RowError As DataRow
                                    RowError = LogBook.Data.NewRow
                                    RowError("Fecha") = DateTime.Now()
                                    RowError("UsuarioError") = [GLOBAL].gUsuario.Login
                                    RowError("NombreArchivo") = dtFiles.Rows(i)("Name")
                                    RowError("Causa") = "Recino modo Prueba"
                                    LogBook.AddRow(RowError)
                                    Continue For
                                End If

                                ' The receipt columns are filled as on the 3.3 path, except that
                                ' no CfdiRelacionados columns are set here.
                                Dim Recibo As DataRow = ReciboBook.Data.NewRow
                                CLS_EventLog.AppendToLogFile("funcion getRecibos: recibo de nomina datos", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                Recibo("Version") = oComprobate.Version
                                Recibo("Serie") = oComprobate.Serie
                                Recibo("Folio") = oComprobate.Folio
                                Recibo("Fecha") = oComprobate.Fecha
                                Recibo("UUID") = dsDataCFD.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString
                                Recibo("SATSello") = oComprobate.Sello
                                Recibo("NoCertificado") = oComprobate.NoCertificado
                                Recibo("FechaTimbrado") = dsDataCFD.Tables("TimbreFiscalDigital").Rows(0)("FechaTimbrado").ToString
                                Recibo("Subtotal") = oComprobate.SubTotal
                                Recibo("Descuento") = oComprobate.Descuento
                                Recibo("Total") = oComprobate.Total
                                Recibo("Moneda") = oComprobate.Moneda
                                Recibo("TipodeCambio") = oComprobate.TipoCambio
                                Recibo("TipoComprobante") = oComprobate.TipoDeComprobante
                                Recibo("MetodoPago") = oComprobate.MetodoPago
                                Recibo("LugarExpedicion") = oComprobate.LugarExpedicion
                                Recibo("EmisorRFC") = oComprobate.Emisor.Rfc
                                Recibo("EmisorRazonSocial") = oComprobate.Emisor.Nombre
                                Recibo("RegimenFiscal") = oComprobate.Emisor.RegimenFiscal
                                Recibo("ReceptorRFC") = oComprobate.Receptor.Rfc
                                Recibo("Nombre") = oComprobate.Receptor.Nombre
                                Recibo("UsoCFDI") = oComprobate.Receptor.UsoCFDI
                                Recibo("SNombre") = SeparaNombre(oComprobate.Receptor.Nombre, "N")
                                Recibo("ApellidoP") = SeparaNombre(oComprobate.Receptor.Nombre, "P")
                                Recibo("ApellidoM") = SeparaNombre(oComprobate.Receptor.Nombre, "M")
                                ' As on the 3.3 path, each concept overwrites the same columns, so
                                ' only the last concept's values remain.
                                For Each Conceptos As CFDlibSerializer.Entities.Cfd40.ComprobanteConcepto In oComprobate.Conceptos
                                    Recibo("ClaveProdServ") = Conceptos.ClaveProdServ
                                    Recibo("Cantidad") = Conceptos.Cantidad
                                    Recibo("ClaveUnidad") = Conceptos.ClaveUnidad
                                    Recibo("Descripcion") = Conceptos.Descripcion
                                    Recibo("ValorUnitario") = Conceptos.ValorUnitario
                                    Recibo("Importe") = Conceptos.Importe
                                Next
                                CLS_EventLog.AppendToLogFile("funcion getRecibos: nodos nomina12:", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                ' Only complement elements whose prefix is exactly nomina12 are
                                ' read, so a document that binds the same namespace to another
                                ' prefix adds no complement row. Each matching element gives one
                                ' complement row, and its children are matched by qualified name,
                                ' such as nomina12:Receptor.
                                For Each Node As XmlElement In oComprobate.Complemento.Any
                                    If Node.Prefix.Equals("nomina12") Then


                                        Dim EmisorNode = Node.GetElementsByTagName(Node.Prefix + "Emisor")
                                        'Agregando al Dataset del complemento nomina

                                        Dim RowNomina As DataRow = ComplementoBook.Data.NewRow
                                        RowNomina("IdReciboNomina") = ReciboBook.Fol_Act
                                        For Each AttributeNomina As XmlAttribute In Node.Attributes

                                            ' Attribute names are lowercased before matching, so
                                            ' the match ignores case, and unlisted attributes are
                                            ' ignored. Date.Parse reads the three pay dates with
                                            ' the current culture and they are rewritten as
                                            ' yyyy-MM-dd; an unparsable date throws and ends the
                                            ' run.
                                            Select Case AttributeNomina.Name.ToLower
                                                Case "version"
                                                    RowNomina("Version") = AttributeNomina.Value
                                                Case "tiponomina"
                                                    RowNomina("TipoNomina") = AttributeNomina.Value
                                                Case "fechapago"
                                                    RowNomina("FechaPago") = Date.Parse(AttributeNomina.Value).ToString("yyyy-MM-dd")
                                                Case "fechainicialpago"
                                                    RowNomina("FechaInicialPago") = Date.Parse(AttributeNomina.Value).ToString("yyyy-MM-dd")
                                                Case "fechafinalpago"
                                                    RowNomina("FechaFinalPago") = Date.Parse(AttributeNomina.Value).ToString("yyyy-MM-dd")
                                                Case "numdiaspagados"
                                                    RowNomina("NumDiasPagados") = AttributeNomina.Value
                                                Case "totaldeducciones"
                                                    RowNomina("TotalDeducciones") = AttributeNomina.Value
                                                Case "totalpercepciones"
                                                    RowNomina("TotalPercepciones") = AttributeNomina.Value
                                                Case "totalotrospagos"
                                                    RowNomina("TotalOtrosPagos") = AttributeNomina.Value


                                            End Select
                                        Next
                                        'Datos emisor
                                        If Node.HasChildNodes Then
                                            For Each ChlNode As XmlNode In Node.ChildNodes
                                                ' Children are compared by their full prefixed name,
                                                ' so they must use the same prefix as their parent.
                                                ' Children that match none of the branches below are
                                                ' ignored.
                                                If ChlNode.Name.Equals(Node.Prefix + ":Emisor") Then
                                                    For Each Attribute As XmlAttribute In ChlNode.Attributes
                                                        Select Case Attribute.Name.ToLower
                                                            Case "registropatronal"
                                                                RowNomina("RegistroPatronal") = Attribute.Value
                                                        End Select
                                                    Next
                                                ElseIf ChlNode.Name.Equals(Node.Prefix + ":Receptor") Then
                                                    ' Receptor attributes are copied as raw text. Unlike
                                                    ' on the 3.3 path, FechaInicioRelLaboral is not
                                                    ' reformatted here.
                                                    For Each Attribute As XmlAttribute In ChlNode.Attributes
                                                        Select Case Attribute.Name.ToLower
                                                            Case "Curp".ToLower
                                                                RowNomina("Curp") = Attribute.Value
                                                            Case "NumSeguridadSocial".ToLower
                                                                RowNomina("NumSeguridadSocial") = Attribute.Value
                                                            Case "FechaInicioRelLaboral".ToLower
                                                                RowNomina("FechaInicioRelLaboral") = Attribute.Value
                                                            Case "Antiguedad".ToLower
                                                                RowNomina("Antiguedad") = Attribute.Value
                                                            Case "TipoContrato".ToLower
                                                                RowNomina("TipoContrato") = Attribute.Value
                                                            Case "Sindicalizado".ToLower
                                                                RowNomina("Sindicalizado") = Attribute.Value
                                                            Case "TipoJornada".ToLower
                                                                RowNomina("TipoJornada") = Attribute.Value
                                                            Case "TipoRegimen".ToLower
                                                                RowNomina("TipoRegimen") = Attribute.Value
                                                            Case "NumEmpleado".ToLower
                                                                RowNomina("NumEmpleado") = Attribute.Value
                                                            Case "Departamento".ToLower
                                                                RowNomina("Departamento") = Attribute.Value
                                                            Case "Puesto".ToLower
                                                                RowNomina("Puesto") = Attribute.Value
                                                            Case "RiesgoPuesto".ToLower
                                                                RowNomina("RiesgoPuesto") = Attribute.Value
                                                            Case "SalarioBaseCotApor".ToLower
                                                                RowNomina("SalarioBaseCotApor") = Attribute.Value
                                                            Case "SalarioDiarioIntegrado".ToLower
                                                                RowNomina("SalarioDiarioIntegrado") = Attribute.Value
                                                            Case "PeriodicidadPago".ToLower
                                                                RowNomina("PeriodicidadPago") = Attribute.Value
                                                            Case "ClaveEntFed".ToLower
                                                                RowNomina("ClaveEntFed") = Attribute.Value
                                                            Case "Banco".ToLower
                                                                RowNomina("Banco") = Attribute.Value
                                                            Case "CuentaBancaria".ToLower
                                                                RowNomina("CuentaBancaria") = Attribute.Value
                                                        End Select
                                                    Next
                                                    'Datos Percepciones
                                                ElseIf ChlNode.Name.Equals(Node.Prefix + ":Percepciones") Then
                                                    ' Each total defaults to the text 0 when the
                                                    ' Percepciones element omits it, and is then copied
                                                    ' onto every perception row built below.
                                                    Dim TotalSueldos As String = "0"
                                                    Dim TotalOtrosPagos As String = "0"
                                                    Dim TotalExento As String = "0"
                                                    For Each Attribteper As XmlAttribute In ChlNode.Attributes
                                                        Select Case Attribteper.Name.ToLower
                                                            Case "TotalSueldos".ToLower
                                                                TotalSueldos = Attribteper.Value
                                                            Case "TotalGravado".ToLower
                                                                TotalOtrosPagos = Attribteper.Value
                                                            Case "TotalExento".ToLower
                                                                TotalExento = Attribteper.Value
                                                        End Select
                                                    Next
                                                    If ChlNode.HasChildNodes Then
                                                        For Each ChNode As XmlNode In ChlNode.ChildNodes
                                                            ' Every child of Percepciones except
                                                            ' SeparacionIndemnizacion becomes one perception
                                                            ' row. Three Percepcion children plus one
                                                            ' SeparacionIndemnizacion therefore give three rows.
                                                            If Not ChNode.Name = Node.Prefix + ":SeparacionIndemnizacion" Then
                                                                Dim row_Percepcion As DataRow = PercepcionBook.Data.NewRow
                                                                row_Percepcion("IdComplementoNomina") = ComplementoBook.Fol_Act
                                                                row_Percepcion("TotalSueldos") = TotalSueldos
                                                                row_Percepcion("TotalGravado") = TotalOtrosPagos
                                                                row_Percepcion("TotalExento") = TotalExento
                                                                For Each AttributeP As XmlAttribute In ChNode.Attributes
                                                                    Select Case AttributeP.Name.ToLower
                                                                        Case "TipoPercepcion".ToLower
                                                                            row_Percepcion("TipoPercepcion") = AttributeP.Value
                                                                        Case "Clave".ToLower
                                                                            row_Percepcion("Clave") = AttributeP.Value
                                                                        Case "Concepto".ToLower
                                                                            row_Percepcion("Concepto") = AttributeP.Value
                                                                        Case "ImporteGravado".ToLower
                                                                            row_Percepcion("ImporteGravado") = AttributeP.Value
                                                                        Case "ImporteExento".ToLower
                                                                            row_Percepcion("ImporteExento") = AttributeP.Value
                                                                    End Select
                                                                Next
                                                                PercepcionBook.AddRow(row_Percepcion)
                                                            End If


                                                        Next
                                                    End If
                                                ElseIf ChlNode.Name.Equals(Node.Prefix + ":Deducciones") Then
                                                    ' The deduction totals default to the text 0 and, as
                                                    ' on the 3.3 path, are repeated on every deduction
                                                    ' row. Each child element of Deducciones counts as
                                                    ' one deduction.
                                                    Dim TotalOtrasDeducciones As String = "0"
                                                    Dim TotalImpuestosRetenidos As String = "0"
                                                    For Each AttribteDed As XmlAttribute In ChlNode.Attributes
                                                        Select Case AttribteDed.Name.ToLower
                                                            Case "TotalOtrasDeducciones".ToLower
                                                                TotalOtrasDeducciones = AttribteDed.Value
                                                            Case "TotalImpuestosRetenidos".ToLower
                                                                TotalImpuestosRetenidos = AttribteDed.Value
                                                        End Select
                                                    Next
                                                    If ChlNode.HasChildNodes Then
                                                        For Each ChNode As XmlNode In ChlNode.ChildNodes
                                                            Dim row_Deduccion As DataRow = DeduccionBook.Data.NewRow
                                                            row_Deduccion("IdComplementoNomina") = ComplementoBook.Fol_Act
                                                            row_Deduccion("TotalImpuestosRetenidos") = TotalImpuestosRetenidos
                                                            row_Deduccion("TotalOtrasDeducciones") = TotalOtrasDeducciones
                                                            For Each AttributeDed As XmlAttribute In ChNode.Attributes
                                                                Select Case AttributeDed.Name.ToLower
                                                                    Case "TipoDeduccion".ToLower
                                                                        row_Deduccion("TipoDeduccion") = AttributeDed.Value
                                                                    Case "Clave".ToLower
                                                                        row_Deduccion("Clave") = AttributeDed.Value
                                                                    Case "Concepto".ToLower
                                                                        row_Deduccion("Concepto") = AttributeDed.Value
                                                                    Case "Importe".ToLower
                                                                        row_Deduccion("Importe") = AttributeDed.Value
                                                                End Select
                                                            Next
                                                            DeduccionBook.AddRow(row_Deduccion)
                                                        Next
                                                    End If
                                                ElseIf ChlNode.Name.Equals(Node.Prefix + ":OtrosPagos") Then
                                                    ' Each OtroPago child gives one row. SubsidioCausado
                                                    ' is taken from any grandchild that has that
                                                    ' attribute, and if several grandchildren have it,
                                                    ' the last one wins.
                                                    If ChlNode.HasChildNodes Then
                                                        For Each ChNode As XmlNode In ChlNode.ChildNodes
                                                            Dim row_OtroPago As DataRow = OtrosPagosBook.Data.NewRow
                                                            row_OtroPago("IdComplementoNomina") = ComplementoBook.Fol_Act
                                                            For Each AttributeOP As XmlAttribute In ChNode.Attributes
                                                                Select Case AttributeOP.Name.ToLower
                                                                    Case "TipoOtroPago".ToLower
                                                                        row_OtroPago("TipoOtroPago") = AttributeOP.Value
                                                                    Case "Clave".ToLower
                                                                        row_OtroPago("Clave") = AttributeOP.Value
                                                                    Case "Concepto".ToLower
                                                                        row_OtroPago("Concepto") = AttributeOP.Value
                                                                    Case "Importe".ToLower
                                                                        row_OtroPago("Importe") = AttributeOP.Value
                                                                End Select
                                                            Next
                                                            If ChNode.HasChildNodes Then
                                                                For Each CChaNode As XmlNode In ChNode.ChildNodes

                                                                    For Each Attsubsidio As XmlAttribute In CChaNode.Attributes
                                                                        If Attsubsidio.Name.ToLower = "SubsidioCausado".ToLower Then
                                                                            row_OtroPago("SubsidioCausado") = Attsubsidio.Value
                                                                        End If
                                                                    Next
                                                                Next
                                                            End If
                                                            OtrosPagosBook.AddRow(row_OtroPago)
                                                        Next
                                                    End If
                                                ElseIf ChlNode.Name.Equals(Node.Prefix + ":Incapacidades") Then
                                                    ' Each child of Incapacidades becomes one row with
                                                    ' its three attributes. A missing attribute leaves
                                                    ' its column unset.
                                                    If ChlNode.HasChildNodes Then
                                                        For Each ChNode As XmlNode In ChlNode.ChildNodes
                                                            Dim row_Incapacidad As DataRow = IncapacidadBook.Data.NewRow
                                                            row_Incapacidad("IdComplementoNomina") = ComplementoBook.Fol_Act
                                                            For Each Attr As XmlAttribute In ChNode.Attributes
                                                                Select Case Attr.Name.ToLower()
                                                                    Case "TipoIncapacidad".ToLower
                                                                        row_Incapacidad("TipoIncapacidad") = Attr.Value
                                                                    Case "DiasIncapacidad".ToLower
                                                                        row_Incapacidad("DiasIncapacidad") = Attr.Value
                                                                    Case "ImporteMonetario".ToLower
                                                                        row_Incapacidad("ImporteMonetario") = Attr.Value
                                                                End Select
                                                            Next
                                                            IncapacidadBook.AddRow(row_Incapacidad)
                                                        Next
                                                    End If


                                                End If
                                            Next
                                        End If
                                        CLS_EventLog.AppendToLogFile("funcion getRecibos: 4.0 addRow complementoNomina", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                        ' As on the 3.3 path, the complement row is added after
                                        ' all its children have read ComplementoBook.Fol_Act.
                                        ComplementoBook.AddRow(RowNomina)
                                    End If
                                Next
                                ' The cancellation fields and the XmlSat row are filled exactly as
                                ' on the 3.3 path, so a change to either copy has to be made to
                                ' both.
                                Recibo("Cancelado") = dtFiles.Rows(i)("CANCELADO")
                                If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString) Then
                                    Dim dtFechacancel As DateTime = DateTime.Now
                                    DateTime.TryParse(dtFiles.Rows(i)("FECHACANCELADO"), dtFechacancel)
                                    Recibo("FechaCancelacion") = dtFechacancel.ToString("yyyy-MM-dd HH:mm")
                                End If
                                CLS_EventLog.AppendToLogFile("funcion getRecibos: guardabamos xml tmp nominaxml", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                                Dim row_xmlSat As DataRow = XmlSatBook.Data.NewRow
                                row_xmlSat("IdReciboNomina") = ReciboBook.Fol_Act
                                row_xmlSat("EmisorRFC") = oComprobate.Emisor.Rfc
                                row_xmlSat("UUID") = dsDataCFD.Tables("TimbreFiscalDigital").Rows(0)("UUID").ToString
                                row_xmlSat("XmlSat") = dtFiles.Rows(i)("XML")
                                row_xmlSat("Cancelado") = dtFiles.Rows(i)("CANCELADO")
                                If Not String.IsNullOrWhiteSpace(dtFiles.Rows(i)("FECHACANCELADO").ToString) Then
                                    Dim dtFechacancel As DateTime = DateTime.Now
                                    DateTime.TryParse(dtFiles.Rows(i)("FECHACANCELADO"), dtFechacancel)
                                    row_xmlSat("FechaCancelacion") = dtFechacancel.ToString("yyyy-MM-dd HH:mm")
                                End If
                                XmlSatBook.AddRow(row_xmlSat)
                                ReciboBook.AddRow(Recibo)

                        End Select

                        ' Each file adds at most one ReciboBook row, so the count passes through
                        ' 2000 exactly and this equality test fires once per 2000 receipts. All
                        ' the other books are flushed at the same moment, however many rows they
                        ' hold. Files skipped through Continue For never reach this test, but they
                        ' add no receipt row either.
                        If ReciboBook.Data.Rows.Count = 2000 Then
                            CLS_EventLog.AppendToLogFile(String.Format("funcion getRecibos: recibo nomina data:{0}", ReciboBook.Data.Rows.Count), System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
                            ' InsertBook writes the whole list. A fresh list of the same eight
                            ' books then replaces it, so the next batch starts again from zero
                            ' receipts.
                            oBookBAL.InsertBook(lstBooks)
                            lstBooks.Clear()

                            lstBooks.Add(New CLS_StructureBook_BAL("ReciboNomina", 1))
                            lstBooks.Add(New CLS_StructureBook_BAL("ComplementoNomina", 1))
                            lstBooks.Add(New CLS_StructureBook_BAL("DeduccionesNomina", 1))
                            lstBooks.Add(New CLS_StructureBook_BAL("PercepcionesNomina", 1))
                            lstBooks.Add(New CLS_StructureBook_BAL("OtrosPagosNomina", 1))
                            lstBooks.Add(New CLS_StructureBook_BAL("IncapacidadesNomina", 1))
                            lstBooks.Add(New CLS_StructureBook_BAL("dbLogsErrorNomina", 1))
                            lstBooks.Add(New CLS_StructureBook_BAL("NominaXml", 1))

                            ' The locals are pointed at the new books. Without this, later rows
                            ' would go into the discarded books, which no later InsertBook call
                            ' ever sees.
                            ReciboBook = lstBooks.Find(Function(item) item.BookName = "ReciboNomina")
                            ComplementoBook = lstBooks.Find(Function(item) item.BookName = "ComplementoNomina")
                            DeduccionBook = lstBooks.Find(Function(item) item.BookName = "DeduccionesNomina")
                            PercepcionBook = lstBooks.Find(Function(item) item.BookName = "PercepcionesNomina")
                            OtrosPagosBook = lstBooks.Find(Function(item) item.BookName = "OtrosPagosNomina")
                            IncapacidadBook = lstBooks.Find(Function(item) item.BookName = "IncapacidadesNomina")
                            LogBook = lstBooks.Find(Function(item) item.BookName = "dbLogsErrorNomina")
                            XmlSatBook = lstBooks.Find(Function(item) item.BookName = "NominaXml")

                            ReciboBook.Data.Clear()
                            ComplementoBook.Data.Clear()
                            DeduccionBook.Data.Clear()
                            PercepcionBook.Data.Clear()
                            LogBook.Data.Clear()
                            XmlSatBook.Data.Clear()
                        End If

                        ' With the XML origin and MoveFile set, the file is copied into OutputPath
                        ' under its own name, overwriting any file already there, and the source
                        ' is then deleted. Files rejected as non-payroll or test-mode, and rows
                        ' with a null XML column, are left where they are.
                        If ConfigNorberiaInfo.Origin.Equals("XML") AndAlso ConfigNorberiaInfo.MoveFile = True Then
                            File.Copy(dtFiles.Rows(i)("FullName"), String.Format("{0}\\{1}", ConfigNorberiaInfo.OutputPath, dtFiles.Rows(i)("Name")), True)
                            If File.Exists(dtFiles.Rows(i)("FullName")) Then
                                File.Delete(dtFiles.Rows(i)("FullName"))
                            End If


                        End If

                    End If

                End If
            Next

            CLS_EventLog.AppendToLogFile("Insertando información en la bd:", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
            ' Writes the last partial batch, then runs DropDuplicates once over everything
            ' inserted during the run.
            oBookBAL.InsertBook(lstBooks)
            ImportNominaDal.DropDuplicates()
            CLS_EventLog.AppendToLogFile("Fin de la inserción", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))


            ' FIN carries ProcessAutomatic, the same value sent on the empty-input exit.
            CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "FIN", .BoolValue = ConfigNorberiaInfo.ProcessAutomatic, .MssgGral = "Procesando", .MssgDet = "Cargando..."})

        Catch ex As Exception
            ' Any failure stops processing of the remaining files. In automatic mode the error is
            ' rethrown with a GetRecibos prefix. Otherwise it is reported as an ERROR event and
            ' the method returns normally.
            CLS_EventLog.AppendToLogFile($"funcion getRecibos: error :{ex.StackTrace}", System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
            If ConfigNorberiaInfo.ProcessAutomatic Then
                Throw New Exception($"GetRecibos:{ex.Message}")
            Else
                CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Wraps the data-layer call and rethrows any failure with a StoredMigration prefix, keeping
    ''' only the original message.
    ''' </summary>
    Public Sub StoredMigration()
        Try
            ImportNominaDal.CreateProcedureImport()
        Catch ex As Exception
            Throw New Exception($"StoredMigration:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the two creation calls in order. If the first one throws, the second is not attempted.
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
    ''' Deserializes a file into T with XmlSerializer. TryCast returns Nothing when the result is
    ''' not a T, while malformed XML throws. The Using block disposes the reader after the result
    ''' has been obtained.
    ''' </summary>
    Public Shared Function LoadFromXML(Of T As Class)(ByVal path As String) As T
        Dim xml As New Xml.Serialization.XmlSerializer(GetType(T))
        Using reader As XmlReader = XmlReader.Create(path)
            Return TryCast(xml.Deserialize(reader), T)
        End Using
    End Function
    ''' <summary>
    ''' Does the same as LoadFromXML, but reads from a string held in memory instead of a file.
    ''' </summary>
    Public Shared Function LoadDeserializarText(Of T As Class)(ByVal cadena As String) As T
        Dim xml As New Xml.Serialization.XmlSerializer(GetType(T))
        Using reader As TextReader = New StringReader(cadena)
            Return TryCast(xml.Deserialize(reader), T)
        End Using
    End Function

    ''' <summary>
    ''' Follows the same wrapping pattern as StoredMigration, here around CreateStoreSustituirAcum.
    ''' </summary>
    Public Sub StoreSustituir()
        Try
            ImportNominaDal.CreateStoreSustituirAcum()
        Catch ex As Exception
            Throw New Exception($"StoredMigrationAcumuladosNomina:{ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' StoreCancelAcum and AddColumnTipo below each wrap a single data-layer call in the same way
    ''' and rethrow with a prefixed message.
    ''' </summary>
    Public Sub StoreCancelAcum()
        Try
            ImportNominaDal.CreateProcedureCancelAcum()
        Catch ex As Exception
            Throw New Exception($"StoredMigrationAcumuladosNomina:{ex.Message}")
        End Try

    End Sub

    Public Sub AddColumnTipo()
        Try
            ImportNominaDal.AddColumnTipo()
        Catch ex As Exception
            Throw New Exception($"StoredMigrationAcumuladosNomina:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Runs usp_RPT_IMPORTNOMINAMAX on the system connection and reads the Res column of the first
    ''' row. Only the text 1 counts as success: FINISHED is fired with ProcessAutomatic and then
    ''' TruncateBooks is called. Any other value is passed on unchanged as the ERRORIMPORT message.
    ''' Exceptions are never rethrown here, even in automatic mode; they become ERRORIMPORT events
    ''' too.
    ''' </summary>
    Public Sub ExectStoredMigration()
        Try
            CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ProcessM", .MssgGral = "Importando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})
            ' An empty result set makes Rows(0) throw, which ends in the ERRORIMPORT event of the
            ' Catch below.
            Dim Res As String = DataAccess.SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTNOMINAMAX", Nothing, [GLOBAL].CONFIG.SystemConnectionString, 9999).Rows(0)("Res")
            CLS_EventLog.AppendToLogFile(String.Format("Resultado funcion execStoredMigration: {0}", Res), System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
            If Res.Equals("1") Then
                CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .BoolValue = ConfigNorberiaInfo.ProcessAutomatic})
                TruncateBooks()
                CLS_EventLog.AppendToLogFile(String.Format("Migración exitosa: {0}", Res), System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = Res, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
                CLS_EventLog.AppendToLogFile(String.Format("Error en migración: {0}", Res), System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))
            End If

        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERRORIMPORT", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
            CLS_EventLog.AppendToLogFile(String.Format("ExextStoredMigration: {0}", ex.Message), System.IO.Path.Combine(Environment.CurrentDirectory, "logs", "f"))

        End Try
    End Sub
    ''' <summary>
    ''' TypeReporte is passed straight to the data layer. CHECKDATA is fired first, and then
    ''' LOADDATA carries both the detail table and the totals list. If either query fails, the
    ''' receiver gets ERROR and no LOADDATA.
    ''' </summary>
    Public Sub GetSummaryDetails(ByVal TypeReporte As Boolean)
        Try
            CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "CHECKDATA", .MssgGral = "Verificando datos", .MssgDet = "....."})
            Dim dtTable As DataTable = ImportNominaDal.GetSummaryDetails(TypeReporte)
            Dim ListTotals As List(Of DictionaryEntry) = ImportNominaDal.GetTotals()
            CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "LOADDATA", .TableValue = dtTable, .DictionaryList = ListTotals, .BoolValue = ConfigNorberiaInfo.ProcessAutomatic})
        Catch ex As Exception
            CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})
        End Try
    End Sub

    ''' <summary>
    ''' Builds the dtFiles table for GetRecibos from every *.xml file under InputPath, including
    ''' subfolders. The configuration is reloaded first, so the folder, origin and move settings are
    ''' the ones in effect at call time, and GetRecibos then uses that same reloaded object.
    ''' </summary>
    Public Sub ImportXMl()
        Try
            CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASE", .MssgGral = "Consultando Recibos.", .MssgDet = "Este proceso puede demorar varios minutos ..."})
            ConfigNorberiaInfo = ConfigNorberiaBAL.GetConfig
            Dim DirInfo As New DirectoryInfo(ConfigNorberiaInfo.InputPath)
            Dim listaArchivos As FileInfo() = DirInfo.GetFiles("*.xml", SearchOption.AllDirectories)
            Dim xmlFiles As FileInfo() = listaArchivos.ToArray
            Dim dtXmlFiles As New DataTable()
            dtXmlFiles.Columns.Add("NAME")
            dtXmlFiles.Columns.Add("XML")
            dtXmlFiles.Columns.Add("FULLNAME")
            dtXmlFiles.Columns.Add("CANCELADO")
            dtXmlFiles.Columns.Add("FECHACANCELADO")

            Dim sXml As String
            For i As Integer = 0 To xmlFiles.Count - 1
                ' Every file is read fully into the table before any parsing starts, so all the
                ' texts are in memory at once. Each row gets CANCELADO 0 and an empty
                ' FECHACANCELADO, so these imports are never marked as cancelled.
                sXml = CLS_ImportCFDBAL.ReadTextFile(xmlFiles(i).FullName, Nothing).Replace("Ã¼", "ü").Replace("Ãœ", "Ü")
                Dim row As DataRow = dtXmlFiles.NewRow
                row("XML") = sXml
                row("FULLNAME") = xmlFiles(i).FullName
                row("NAME") = xmlFiles(i).Name
                row("CANCELADO") = 0
                row("FECHACANCELADO") = String.Empty
                dtXmlFiles.Rows.Add(row)
            Next
            CallBack.FireEvent(New BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "LoadXMLBASEHIDE"})

            ' GetRecibos handles its own errors. In automatic mode it rethrows with its prefix,
            ' and this Catch then wraps that message again, giving ImportXMl:GetRecibos: followed
            ' by the original message.
            GetRecibos(dtXmlFiles)
        Catch ex As Exception
            If ConfigNorberiaInfo.ProcessAutomatic Then
                Throw New Exception($"ImportXMl:{ex.Message}")
            Else
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .MssgError = ex.Message, .MssgGral = "Procesando", .MssgDet = "Cargando..."})

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Splits a full name at its first two spaces, looking from index 1 onward. The first space is
    ''' replaced by the marker % and the second by $, and Mid and InStr then cut the string around
    ''' the markers. For example, AAA BBB CCC DDD becomes AAA%BBB$CCC DDD, which gives P = AAA, M =
    ''' BBB and N = CCC DDD. A Nothing name throws at Trim, before the Try is reached.
    ''' </summary>
    Public Function SeparaNombre(ByVal Cadena As String, ByVal Parte As String) As String
        Dim Resultado As String = Nothing
        Dim Posicion As Integer
        Dim Si_Primer_Espacio_Encontrado, Si_Segundo_Espacio_Encontrado, Si_Tercer_Espacio_Encontrado As Boolean
        Dim Largo_Cadena As Integer = Len(Cadena.Trim())
        Si_Primer_Espacio_Encontrado = False
        Si_Segundo_Espacio_Encontrado = False
        Si_Tercer_Espacio_Encontrado = False
        For Posicion = 1 To Largo_Cadena - 1
            ' Insert places the marker in front of the space and Replace then removes that space,
            ' so the string keeps its length and later indexes stay valid. Index 0 is never
            ' tested, so a space at the very start is not counted.
            If String.Equals(Cadena(Posicion), " ") And Si_Primer_Espacio_Encontrado = False And Si_Segundo_Espacio_Encontrado = False Then
                Cadena = Cadena.Insert(Posicion, "%")
                Cadena = Cadena.Replace("% ", "%")
                Si_Primer_Espacio_Encontrado = True
            ElseIf String.Equals(Cadena(Posicion), " ") And Si_Primer_Espacio_Encontrado = True And Si_Segundo_Espacio_Encontrado = False Then
                Cadena = Cadena.Insert(Posicion, "$")
                Cadena = Cadena.Replace("$ ", "$")
                Si_Segundo_Espacio_Encontrado = True
            End If
            If Si_Primer_Espacio_Encontrado = True And Si_Segundo_Espacio_Encontrado = True Then
                ' Once both markers are placed, setting Posicion to Largo_Cadena ends the loop, so
                ' any later spaces stay as spaces and end up inside N.
                Posicion = Largo_Cadena
            End If
        Next
        ' This second scan only records whether a $ marker was placed. Despite its name, the flag
        ' means that a second space was found.
        For Posicion = 1 To Largo_Cadena - 1
            If String.Equals(Cadena(Posicion), "$") Then
                Si_Tercer_Espacio_Encontrado = True
            End If
        Next
        ' With one space, "$" goes right after "%", so M is empty and N takes the rest. With no
        ' space, a "$X" tail is added so the lookups below still find "$".
        If Si_Tercer_Espacio_Encontrado = False Then
            If Si_Primer_Espacio_Encontrado = True Then
                Cadena = Cadena.Trim().Replace("%", "%$")
            Else
                Cadena = Cadena.Trim() + "$" + "X"
            End If
            Largo_Cadena = Len(Cadena.Trim())
        End If
        Try
            ' With one space, "PEREZ JUAN" becomes "PEREZ%$JUAN", giving P = "PEREZ", M = "" and
            ' N = "JUAN". With no space, "PEREZ" becomes "PEREZ$X": P fails on a negative length
            ' and returns "", M = "PEREZ" and N = "X". Any other Parte value returns Nothing.
            Select Case Parte
                Case "N"
                    ' Passing Largo_Cadena as the length lets N run to the end of the name.
                    Resultado = Mid(Cadena, InStr(Cadena, "$") + 1, Largo_Cadena)
                Case "P"
                    Resultado = Mid(Cadena, 1, InStr(Cadena, "%") - 1)
                Case "M"
                    Resultado = Mid(Cadena, InStr(Cadena, "%") + 1, InStr(Cadena, "$") - InStr(Cadena, "%") - 1)
            End Select
        Catch ex As Exception
            Resultado = ""
        End Try
        Return Resultado
    End Function

    ''' <summary>
    ''' These three cleanup members forward straight to the data layer with no error handling, so
    ''' any exception reaches the caller unchanged.
    ''' </summary>
    Public Sub LimpiaTablas()
        ImportNominaDal.LimpiaTablas()
    End Sub

    Public Sub LimpiarAcumuladosNomina()
        ImportNominaDal.LimpiarAcumuladosNomina()
    End Sub
    Public Sub LimpiarTablasXML()
        ImportNominaDal.LimpiarTablasXML()
    End Sub

End Class
End Namespace
