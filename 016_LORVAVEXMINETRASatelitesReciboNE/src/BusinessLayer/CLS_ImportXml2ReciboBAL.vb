' Imports payroll receipts from CFDI XML files into receipt book rows, one row per deduction,
' perception, overtime entry, incapacity and other payment. GetVersion picks the 3.3 or 4.0 path,
' the Nomina entities are built, and then each entity is flattened by CreateRecibosBookDataSet or
' CreateRecibosBookDataSet_40, which take shared header columns from FillRowInfo33_. IsTMP must be
' set before importing because it decides the target book name and the Procesado flag stamped on
' every row. GetXmlFileInfo is a separate validation step that fills a file-list row with key
' values and a validity verdict before any import.
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects

Namespace BusinessLayer
Partial Public Class CLS_ImportXml2ReciboBAL

    ''' <summary>
    ''' Target book passed to CLS_BookDataset; "eRecibos" unless IsTMP switches it to "RecibosTMP".
    ''' </summary>
    Dim BookName As String = "eRecibos"
    ''' <summary>
    ''' Written to each row's Procesado column; 1 for the normal book and 0 for the temporary one.
    ''' </summary>
    Dim Procesado As Integer = 1
    Dim DtOtrosPagos As DataTable
    Private _IsTMP As Boolean
    ''' <summary>
    ''' Setting this property also sets BookName and Procesado, so it has to happen before
    ''' ImportXML_ for the rows to land in the intended book with the intended flag.
    ''' </summary>
    Public Property IsTMP() As Boolean
        Get
            Return _IsTMP
        End Get
        Set(value As Boolean)
            _IsTMP = value
            ' Reset to the defaults first, so setting the property to False after True restores
            ' "eRecibos" and 1.
            BookName = "eRecibos"
            Procesado = 1
            If _IsTMP Then
                BookName = "RecibosTMP"
                Procesado = 0
            End If
        End Set
    End Property

    ''' <summary>
    ''' Detects the CFDI version by plain substring search for VERSION, Version or version followed
    ''' by ="3.2", ="3.3" or ="4.0", checking in that order and returning the first hit. Spacing or
    ''' single quotes around the attribute value are not matched.
    ''' </summary>
    Private Function GetVersion(ByVal XmlContent As String) As String
        Dim tmp As String = String.Empty

        If XmlContent.Contains("VERSION=""3.2""") Then
            Return "3.2"
        End If
        If XmlContent.Contains("Version=""3.2""") Then
            Return "3.2"
        End If

        If XmlContent.Contains("version=""3.2""") Then
            Return "3.2"
        End If

        If XmlContent.Contains("VERSION=""3.3""") Then
            Return "3.3"
        End If
        If XmlContent.Contains("Version=""3.3""") Then
            Return "3.3"
        End If
        If XmlContent.Contains("version=""3.3""") Then
            Return "3.3"
        End If
        If XmlContent.Contains("VERSION=""4.0""") Then
            Return "4.0"
        End If
        If XmlContent.Contains("Version=""4.0""") Then
            Return "4.0"
        End If
        If XmlContent.Contains("version=""4.0""") Then
            Return "4.0"
        End If

        ' No pattern matched, so an empty string is returned; ImportXML_ and its Select Case then
        ' take no branch.
        Return tmp

    End Function

    ''' <summary>
    ''' Imports one XML file and returns 0 on success. Only versions "3.3" and "4.0" build a Nomina
    ''' list; for "3.2" or an unrecognised version, nomina stays Nothing and the "No pude crear el
    ''' objeto nomina" exception is raised.
    ''' </summary>
    Public Function ImportXML_(FileName As String) As Integer
        Try


            Dim XMLContent As String = ""

            XMLContent = System.IO.File.ReadAllText(FileName)

            Dim vestion As String = GetVersion(XMLContent)


            Dim nomina As List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity)

            Select Case vestion
                Case "3.3"
                    nomina = CreateNominaObject_(FileName)
                Case "4.0"
                    nomina = CreateNominaObject_40(FileName)
            End Select

            Dim bInfo As New EntityLayer.CLS_BitacoraInfo()
            Dim bBAL As New CLS_BitacoraBAL
            ' A single log id is fetched before any row is built and is stamped on every row of
            ' every Nomina entity in this file.
            Dim IdBitacora As Integer = New CLS_BitacoraBAL().GetNextIdBitacora()
            If nomina IsNot Nothing Then
                Dim loop_count As Integer = 0
                ' For each Nomina entity the version is detected again and the comprobante is
                ' reloaded from disk. loop_count then sums the rows written, for example 5 rows
                ' for the first entity plus 3 for the second gives 8.
                For Each n As CFDLib.Entities.Complementos.Nomina12.NominaEntity In nomina

                    Select Case GetVersion(XMLContent)
                        Case "3.3"
                            Dim Comprobante As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(FileName)
                            loop_count += CreateRecibosBookDataSet(Comprobante, n, FileName, IdBitacora)
                        Case "4.0"
                            Dim Comprobante As CFDlibSerializer.Entities.Cfd40.Comprobante = CFDlibSerializer.Serializer.V40.DeserializeFromFile(FileName)
                            loop_count += CreateRecibosBookDataSet_40(Comprobante, n, FileName, IdBitacora)
                    End Select
                Next
                ' A log entry is saved only for temporary imports; normal imports write rows
                ' without saving bInfo.
                If IsTMP Then

                    With bInfo
                        .Completo = False
                        .Descripcion = "Importado"
                        .FechaGeneracion = Now.Date
                        .FechaImportacion = Now.Date
                        .HasError = False
                        ' Keeps only the text after the last backslash and adds two trailing
                        ' spaces, so "C:\in\a.xml" becomes "Importado-a.xml  ".
                        .NombreArchivo = "Importado-" & FileName.Split("\"c).Last & "  "
                        .NumRecibos = 1
                        .NumRecinosGenerados = 1
                        .NumRegistros = loop_count
                        ' Completo is first set False and then True inside the same With block, so
                        ' the saved entry always ends as complete.
                        .Completo = True


                    End With
                    bBAL.Save(bInfo)

                End If
            Else
                Throw New Exception("No pude crear el objeto nomina, favor de intentarlo de nuevo.")
            End If




        Catch ex As Exception
            ' Rethrows as a plain Exception with only the message text, so callers never see the
            ' original exception type or stack trace.
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Writes one 3.3 Nomina entity into the book and returns the number of rows written. Rows are
    ''' added in a fixed order: deductions "D", then each perception "P" followed by its overtime
    ''' rows "H", then incapacities "I", then other payments "O". Example: 2 deductions, 3
    ''' perceptions with 2 overtime entries on one of them, and 1 other payment give 2+3+2+1 = 8
    ''' rows.
    ''' </summary>
    Private Function CreateRecibosBookDataSet(ByVal Comprobante As cfdv3_3.Comprobante, ByVal Nomina As CFDLib.Entities.Complementos.Nomina12.NominaEntity, ByVal FilePath As String, ByVal IdBitacora As Integer) As Integer
        Try
            Dim doc As New CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(BookName, "1>2")
            ' CompInfo supplies the ComprobanteBookId and Id that are copied onto every row below,
            ' which ties each row to the same comprobante record.
            Dim CompInfo As CLS_ComprobanteInfo = CreateComprobante33(Comprobante, FilePath)
            Dim row As DataRow

            If Nomina.Deducciones IsNot Nothing Then

                If Nomina.Deducciones.Deducciones.Count > 0 Then
                    For Each d As CFDLib.Entities.Complementos.Nomina12.DeduccionEntity In Nomina.Deducciones.Deducciones
                        row = doc.HeaderTable.NewRow
                        ' Every row starts from FillRowInfo33_, so it carries all the header
                        ' columns plus zeroed overtime and incapacity fields before the
                        ' movement-specific columns are set.
                        row = FillRowInfo33_(Comprobante, Nomina, doc.HeaderTable.NewRow, IdBitacora)

                        row("TipoMovimiento") = "D"
                        row("TipoPercepcion_Deduccion") = d.TipoDeduccion
                        row("Concepto") = d.Concepto
                        row("Clave") = d.Clave

                        ' A deduction has no exempt part, so the exempt amount is 0 and the whole
                        ' Importe goes into ImporteGravado.
                        row("ImporteExento") = 0
                        row("ImporteGravado") = d.Importe


                        row("ComprobanteBookId") = CompInfo.ComprobanteBookId
                        row("ComprobanteId") = CompInfo.Id
                        row("Procesado") = Procesado
                        doc.HeaderTable.Rows.Add(row)

                    Next

                End If
            End If
            If Nomina.Percepciones IsNot Nothing Then
                If Nomina.Percepciones.Percepciones.Count > 0 Then
                    For Each p As CFDLib.Entities.Complementos.Nomina12.PercepcionEntity In Nomina.Percepciones.Percepciones
                        row = doc.HeaderTable.NewRow
                        row = FillRowInfo33_(Comprobante, Nomina, doc.HeaderTable.NewRow, IdBitacora)

                        row("TipoMovimiento") = "P"
                        row("TipoPercepcion_Deduccion") = p.TipoPercepcion
                        row("Concepto") = p.Concepto
                        row("Clave") = p.Clave
                        row("ImporteExento") = p.ImporteExento
                        row("ImporteGravado") = p.ImporteGravado
                        row("ComprobanteBookId") = CompInfo.ComprobanteBookId
                        row("ComprobanteId") = CompInfo.Id
                        row("Procesado") = Procesado
                        doc.HeaderTable.Rows.Add(row)

                        ' Overtime rows are added right after their parent perception row, and
                        ' each one overwrites the zeroed overtime defaults from FillRowInfo33_.
                        If p.HorasExtra IsNot Nothing Then
                            If p.HorasExtra.Count > 0 Then
                                For Each hx As CFDLib.Entities.Complementos.Nomina12.HorasExtraEntity In p.HorasExtra


                                    row = FillRowInfo33_(Comprobante, Nomina, doc.HeaderTable.NewRow, IdBitacora)
                                    row("TipoMovimiento") = "H"
                                    row("DiasHorasExtra") = hx.Dias
                                    row("HorasExtra") = hx.HorasExtra
                                    row("ImportePagadoHorasExtra") = hx.ImportePagado
                                    row("TipoHorasExtra") = hx.TipoHoras
                                    row("ComprobanteBookId") = CompInfo.ComprobanteBookId
                                    row("ComprobanteId") = CompInfo.Id
                                    row("Procesado") = Procesado
                                    doc.HeaderTable.Rows.Add(row)

                                Next
                            End If
                        End If


                    Next
                End If
            End If

            ' Incapacity rows replace the "0" defaults for days and type only;
            ' DescuentoIncapacidad keeps its "0".
            If Nomina.Incapacidades IsNot Nothing Then
                If Nomina.Incapacidades.Count > 0 Then
                    For Each i As CFDLib.Entities.Complementos.Nomina12.IncapacidadEntity In Nomina.Incapacidades


                        row = doc.HeaderTable.NewRow
                        row = FillRowInfo33_(Comprobante, Nomina, doc.HeaderTable.NewRow, IdBitacora)
                        row("TipoMovimiento") = "I"
                        row("DiasIncapacidad") = i.DiasIncapacidad
                        row("TipoIncapacidad") = i.TipoIncapacidad
                        row("ComprobanteBookId") = CompInfo.ComprobanteBookId
                        row("ComprobanteId") = CompInfo.Id
                        row("Procesado") = Procesado
                        doc.HeaderTable.Rows.Add(row)

                    Next
                End If
            End If

            If Nomina.OtrosPagos IsNot Nothing Then
                If Nomina.OtrosPagos.Count > 0 Then
                    For Each o As CFDLib.Entities.Complementos.Nomina12.OtroPagoEntity In Nomina.OtrosPagos


                        Dim roRow As DataRow = doc.HeaderTable.NewRow
                        roRow = FillRowInfo33_(Comprobante, Nomina, doc.HeaderTable.NewRow, IdBitacora)

                        roRow("TipoMovimiento") = "O"
                        roRow("TipoOtroPago") = o.TipoOtroPago
                        roRow("OtroPagoClave") = o.Clave
                        roRow("OtroPagoImporte") = o.Importe
                        roRow("Concepto") = o.Concepto
                        ' The subsidy and balance-compensation columns are filled only when those
                        ' sub-objects exist; otherwise they keep whatever the fresh row holds.
                        If o.SubsidioAlEmpleo IsNot Nothing Then
                            roRow("OtroPagoSubsidioCausado") = o.SubsidioAlEmpleo.SubsidioCausado
                        End If
                        If o.CompensacionSaldosAFavor IsNot Nothing Then
                            roRow("CompensacionSaldoAFavor") = o.CompensacionSaldosAFavor.SaldoAFavor
                            roRow("CompensacionAnio") = o.CompensacionSaldosAFavor.Año
                            roRow("CompensacionRemanenteSalFav") = o.CompensacionSaldosAFavor.RemanenteSalFav

                        End If

                        roRow("ComprobanteBookId") = CompInfo.ComprobanteBookId
                        roRow("ComprobanteId") = CompInfo.Id
                        roRow("Procesado") = Procesado
                        doc.HeaderTable.Rows.Add(roRow)


                    Next
                End If
            End If
            ' The book is saved only when at least one row was produced; an entity with no
            ' movements writes nothing and returns 0.
            If doc IsNot Nothing AndAlso doc.HeaderTable.Rows.Count > 0 Then

                doc.Update()

            End If

            Return doc.HeaderTable.Rows.Count

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fills the header columns shared by every movement row from the 3.3 comprobante and its
    ''' Nomina entity, and returns the same DataRow. It dereferences Comprobante.CfdiRelacionados,
    ''' Receptor, Conceptos(0) and the Nomina Emisor and Receptor directly, so these must be present
    ''' or the caller's Catch rethrows the error.
    ''' </summary>
    Private Function FillRowInfo33_(ByVal Comprobante As cfdv3_3.Comprobante, ByVal Nomina As CFDLib.Entities.Complementos.Nomina12.NominaEntity, ByVal Row As DataRow, ByVal IdBitacora As Integer) As DataRow
        Row("Series_Folios") = Comprobante.Serie & Comprobante.Folio
        Row("Serie") = Comprobante.Serie
        Row("Sucursal") = 1
        Row("Moneda") = Comprobante.Moneda
        ' A zero exchange rate is stored as DBNull instead of 0.
        Row("TipodeCambio") = IIf(Comprobante.TipoCambio <> 0, Comprobante.TipoCambio, DBNull.Value)
        Row("NoControl") = DBNull.Value
        Row("MetodoPago") = Comprobante.MetodoPago
        Row("CondicionesDePago") = Comprobante.CondicionesDePago
        Row("FormaPago") = Comprobante.FormaPago
        Row("RFC") = Comprobante.Receptor.Rfc
        Row("RazonSocial") = Comprobante.Receptor.Nombre
        Row("Pais") = "MEXICO"
        Row("Version") = Nomina.Version
        Row("TipoNomina") = Nomina.TipoNomina
        Row("EmisorCurp") = Nomina.Emisor.Curp
        Row("Sindicalizado") = Nomina.Receptor.Sindicalizado

        Row("ClaveEntFed") = Nomina.Receptor.ClaveEntFed
        Row("TipoRelacion") = Comprobante.CfdiRelacionados.TipoRelacion

        Dim tmpStr As String = String.Empty
        ' Joins all related UUIDs with commas, so two related documents A and B give "A,B", and a
        ' single one gives just its UUID.
        For Each TipoRelacion As cfdv3_3.ComprobanteCfdiRelacionadosCfdiRelacionado In Comprobante.CfdiRelacionados.CfdiRelacionado
            tmpStr += IIf(tmpStr.Length > 0, ",", "")
            tmpStr += TipoRelacion.UUID
        Next
        Row("UUID") = tmpStr


        Row("Email") = DBNull.Value
        Row("Subtotal") = Val(Comprobante.SubTotal)

        Row("IVAImporte") = DBNull.Value
        Row("IdBitacora") = IdBitacora
        Row("ErrorMessage") = "OK"

        ' Net pay is computed rather than read from the XML, for example 1000 in perceptions plus
        ' 50 in other payments minus 200 in deductions gives 850.
        Row("Total") = Nomina.TotalPercepciones + Nomina.TotalOtrosPagos - Nomina.TotalDeducciones
        ' Takes the description of the first concept only, so at least one Concepto is required.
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
        Row("Banco") = Nomina.Receptor.Banco
        Row("FechaInicioRelLaboral") = Nomina.Receptor.FechaInicioRelLaboral
        Row("Antiguedad") = Nomina.Receptor.Antigüedad
        Row("Puesto") = Nomina.Receptor.Puesto
        Row("TipoContrato") = Nomina.Receptor.TipoContrato
        Row("TipoJornada") = Nomina.Receptor.TipoJornada
        Row("PeriodicidadPago") = Nomina.Receptor.PeriodicidadPago
        ' The key is the receiver RFC, then the employee number, then the period start and end as
        ' yyyyMMdd each, concatenated with no separator.
        Row("ClaveNomina") = Row("RFC") + Row("NumEmpleado") + Nomina.FechaInicialPago.ToString("yyyyMMdd") + Nomina.FechaFinalPago.ToString("yyyyMMdd")
        Row("SalarioBaseCotApor") = Nomina.Receptor.SalarioBaseCotApor
        Row("RiesgoPuesto") = Nomina.Receptor.RiesgoPuesto
        Row("SalarioDiarioIntegrado") = Nomina.Receptor.SalarioDiarioIntegrado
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
    ''' Any failure while loading or building the list is raised to the caller with its
    ''' original message.
    ''' </summary>
    Private Function CreateNominaObject_(ByVal FileName As String) As List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity)
        Try

            Dim dls As New Facturak.Business.CLS_ReciboBAL
            Dim Comprobante As New cfdv3_3.Comprobante
            Dim doc As New DataSet

            Comprobante = cfdv3_3.Comprobante.LoadFromFile(FileName)

            ' The empty DataSet and the loaded comprobante are handed to
            ' CLS_ReciboBAL.CreateNomina12Object3_3_List, whose list is returned unchanged.
            Return dls.CreateNomina12Object3_3_List(doc, Comprobante)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Single-Nomina import path. It loads the 3.3 comprobante, builds one NominaEntity with
    ''' CreateNominaObject and passes both to the three-argument CreateRecibosBookDataSet, then
    ''' returns 0.
    ''' </summary>
    Public Function ImportXML(ByVal FileName As String) As Integer
        Try
            Dim Comprobante As cfdv3_3.Comprobante = cfdv3_3.Comprobante.LoadFromFile(FileName)
            Dim Nomina As CFDLib.Entities.NominaEntity = CreateNominaObject(FileName)
            If Nomina IsNot Nothing Then

                CreateRecibosBookDataSet(Comprobante, Nomina, FileName)
            Else
                Throw New Exception("No pude crear el objeto nomina, favor de intentarlo de nuevo.")
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Fills nRow with file name, serie, folio, payment date, RFCs, employee number and amounts,
    ''' then sets IsValid. Failures inside the inner Try, including company mismatch, missing stamp
    ''' and duplicate, are recorded in ResultMessage with IsValid.NoValido instead of being raised.
    ''' </summary>
    Public Function GetXmlFileInfo(ByVal nRow As DataRow, ByVal FilePath As String, Optional ValidaIfExists As Boolean = True) As DataRow
        Try


            Try
                ' All changes are made inside BeginEdit/EndEdit, and the Finally block ends the
                ' edit even when validation fails.
                nRow.BeginEdit()
                nRow("FullFileName") = FilePath
                nRow("FileName") = Split(FilePath, "\").Last

                Dim ds As New DataSet()
                Dim compBal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL
                Dim cInfo As New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo
                ds = New DataSet
                ' The file is read both as a generic DataSet, for the version and the Nomina,
                ' Receptor and TimbreFiscalDigital tables, and as a typed comprobante for the
                ' header values.
                ds.ReadXml(FilePath)

                ' Branches on the version in the first Comprobante row: "3.3", "4.0", and any
                ' other value handled by the 3.2 loader.
                If ds.Tables("Comprobante").Rows(0).Item("Version").ToString = "3.3" Then

                    ' Validar si existe el comprobante
                    Dim IsValidBal As New CLS_ReciboBAL
                    Dim resultTable As New DataTable
                    Dim comprob As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_3.Comprobante
                    comprob = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_3.Comprobante.LoadFromFile(FilePath)
                    ' Without a non-empty Nomina table the file is marked not valid with a message
                    ' and no other checks run.
                    If ds IsNot Nothing AndAlso ds.Tables.Contains("Nomina") AndAlso ds.Tables("Nomina").Rows.Count > 0 Then

                        Dim csBal As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL
                        Dim csInfo As New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo
                        csInfo = csBal.GetCompaniaInfo()

                        ' Only the company RFC is upper-cased; String.Compare is case-sensitive,
                        ' so an emitter RFC in lower case is rejected.
                        If String.Compare(csInfo.Rfc.ToUpper, comprob.Emisor.Rfc) <> 0 Then
                            Throw New Exception("Este recibo no fué emitido por esta Empresa.")
                        End If

                        ' A missing Serie becomes empty so the Serie column and the Serie+Folio
                        ' key below never get Nothing.
                        If comprob.Serie Is Nothing Then
                            comprob.Serie = String.Empty
                        End If

                        ' The employee number is read from the table index returned for
                        ' "Receptor"/"NumEmpleado", not from the Nomina table as in the 3.2
                        ' branch.
                        Dim index As Integer = compBal.GetIndexFromDataSet(ds, "Receptor", "NumEmpleado")
                        nRow("Serie") = comprob.Serie
                        nRow("Folio") = comprob.Folio
                        nRow("InvoiceDate") = ds.Tables("Nomina").Rows(0).Item("FechaPago")
                        nRow("EmisorRFC") = comprob.Emisor.Rfc

                        nRow("ReceptorRFC") = comprob.Receptor.Rfc
                        nRow("NumEmpleado") = ds.Tables(index).Rows(0).Item("NumEmpleado")
                        nRow("SubTotal") = comprob.SubTotal
                        nRow("TotalAmount") = comprob.Total


                        ' For 3.3 an unstamped file is rejected; a stamped one is checked for
                        ' duplicates by concatenated Serie and Folio, for example "A" and "15"
                        ' give "A15", or just "15" when Serie was empty.
                        If ds.Tables("TimbreFiscalDigital") IsNot Nothing Then

                            Dim Seriefolio As String = String.Format("{0}{1}", comprob.Serie, comprob.Folio)

                            resultTable = IsValidBal.GetRecibosBySeriesFolios(Seriefolio)

                        Else

                            Throw New Exception("El comprobante no está timbrado")
                        End If


                        ' Any existing receipt with the same Serie+Folio makes the file not valid
                        ' through the inner Catch.
                        If resultTable IsNot Nothing AndAlso resultTable.Rows.Count > 0 Then
                            Throw New Exception("Ya existe el comprobante en la base de datos.")
                        End If
                        nRow("IsValid") = IsValid.Valido

                    Else
                        nRow("ResultMessage") = "El archivo xml  no teiene informacion relacionada con el complemento nomina."
                        nRow("IsValid") = IsValid.NoValido
                    End If
                ElseIf ds.Tables("Comprobante").Rows(0).Item("Version").ToString = "4.0" Then

                    ' Validar si existe el comprobante
                    Dim IsValidBal As New CLS_ReciboBAL
                    Dim resultTable As New DataTable
                    Dim comprob As New CFDlibSerializer.Entities.Cfd40.Comprobante
                    ' The 4.0 branch repeats the 3.3 checks on the deserialized 4.0 comprobante:
                    ' Nomina present, emitter RFC equal to the company's, stamp present, and no
                    ' Serie+Folio duplicate.
                    comprob = CFDlibSerializer.Serializer.V40.DeserializeFromFile(FilePath)
                    If ds IsNot Nothing AndAlso ds.Tables.Contains("Nomina") AndAlso ds.Tables("Nomina").Rows.Count > 0 Then

                        Dim csBal As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL
                        Dim csInfo As New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo
                        csInfo = csBal.GetCompaniaInfo()

                        If String.Compare(csInfo.Rfc.ToUpper, comprob.Emisor.Rfc) <> 0 Then
                            Throw New Exception("Este recibo no fué emitido por esta Empresa.")
                        End If

                        If comprob.Serie Is Nothing Then
                            comprob.Serie = String.Empty
                        End If

                        Dim index As Integer = compBal.GetIndexFromDataSet(ds, "Receptor", "NumEmpleado")
                        nRow("Serie") = comprob.Serie
                        nRow("Folio") = comprob.Folio
                        nRow("InvoiceDate") = ds.Tables("Nomina").Rows(0).Item("FechaPago")
                        nRow("EmisorRFC") = comprob.Emisor.Rfc

                        nRow("ReceptorRFC") = comprob.Receptor.Rfc
                        nRow("NumEmpleado") = ds.Tables(index).Rows(0).Item("NumEmpleado")
                        nRow("SubTotal") = comprob.SubTotal
                        nRow("TotalAmount") = comprob.Total


                        If ds.Tables("TimbreFiscalDigital") IsNot Nothing Then

                            Dim Seriefolio As String = String.Format("{0}{1}", comprob.Serie, comprob.Folio)

                            resultTable = IsValidBal.GetRecibosBySeriesFolios(Seriefolio)

                        Else

                            Throw New Exception("El comprobante no está timbrado")
                        End If

                        If resultTable IsNot Nothing AndAlso resultTable.Rows.Count > 0 Then
                            Throw New Exception("Ya existe el comprobante en la base de datos.")
                        End If
                        nRow("IsValid") = IsValid.Valido

                    Else
                        nRow("ResultMessage") = "El archivo xml  no teiene informacion relacionada con el complemento nomina."
                        nRow("IsValid") = IsValid.NoValido
                    End If

                Else

                    ' Every other version is loaded as 3.2, whose entity uses lower-case member
                    ' names.
                    Dim comprob As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_2.Comprobante

                    comprob = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_2.Comprobante.LoadFromFile(FilePath)
                    If ds IsNot Nothing AndAlso ds.Tables.Contains("Nomina") AndAlso ds.Tables("Nomina").Rows.Count > 0 Then

                        Dim csBal As New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL
                        Dim csInfo As New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo
                        csInfo = csBal.GetCompaniaInfo()

                        If String.Compare(csInfo.Rfc.ToUpper, comprob.Emisor.rfc) <> 0 Then
                            Throw New Exception("Este recibo no fué emitido por esta Empresa.")
                        End If

                        If comprob.serie Is Nothing Then
                            comprob.serie = String.Empty
                        End If

                        nRow("Serie") = comprob.serie
                        nRow("Folio") = comprob.folio
                        nRow("InvoiceDate") = ds.Tables("Nomina").Rows(0).Item("FechaPago")
                        nRow("EmisorRFC") = comprob.Emisor.rfc

                        nRow("ReceptorRFC") = comprob.Receptor.rfc
                        ' In this branch the employee number comes straight from the first Nomina
                        ' row.
                        nRow("NumEmpleado") = ds.Tables("Nomina").Rows(0).Item("NumEmpleado")
                        nRow("SubTotal") = comprob.subTotal
                        nRow("TotalAmount") = comprob.total

                        ' Duplicate detection differs from 3.3 and 4.0: a stamped file is looked
                        ' up by its UUID, and an unstamped one is accepted and looked up by serie,
                        ' folio and payment date.
                        If ds.Tables("TimbreFiscalDigital") IsNot Nothing Then
                            cInfo = compBal.GetComprobante(ds.Tables("TimbreFiscalDigital").Rows(0).Item("UUID"))
                        Else
                            cInfo = compBal.GetComprobanteBySerieFolioFecha(comprob.serie, comprob.folio, nRow("InvoiceDate"))
                        End If

                        If cInfo IsNot Nothing AndAlso cInfo.Id > 0 Then
                            Throw New Exception("Ya existe el comprobante en la base de datos.")
                        End If
                        nRow("IsValid") = IsValid.Valido
                    Else
                        nRow("ResultMessage") = "El archivo xml  no teiene informacion relacionada con el complemento nomina."
                        nRow("IsValid") = IsValid.NoValido
                    End If

                End If

            Catch ex As Exception
                ' Validation errors end up here, so the caller gets the row back with the message
                ' instead of an exception.
                nRow("ResultMessage") = ex.Message
                nRow("IsValid") = IsValid.NoValido
            Finally
                nRow.EndEdit()
            End Try
            Return nRow
        Catch ex As Exception
            ' Reached only by errors raised outside the inner handling, for example while writing
            ' the error columns or ending the edit; they are rethrown with the message only.
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
End Namespace
