' Builds rows of a receipts book dataset from payroll receipts, either from CFDI XML files or from
' a spreadsheet already read into a DataTable. ImportDocument saves a log entry first, then reads
' each file twice: as a typed Comprobante for header values and as a generic DataSet for the
' nested Nomina tables. It checks the issuer RFC and hands both to InsertXmlIntoDataset, which
' adds one header row per concept element, filled by SetDatasetRowValues and keyed by
' CreateClaveNomina. LoadExcelFile normalizes column names, logs the load, skips blank rows and
' flags empty required cells. It has validateFields pad and check catalog codes on the source row,
' then copies the cleaned values. SaveDocument persists whichever dataset the caller holds through
' its Update method.
Imports System.Text
Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.AccountStructure.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Enums
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.Reports.ReportObjects.ReportParameters
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.StaticValues
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_2
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.CatalogosNomina

Namespace Interfaces
    ''' <summary>
    ''' Holds no fields, so every import builds its own business-layer objects and dataset and one
    ''' instance can serve several imports.
    ''' </summary>
    Public Class CLS_InterfaceXml

#Region "[---------Methods---------]"
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Imports payroll receipt XML files into a receipts dataset.
        ''' </summary>
        ''' <param name="XmlFiles">Paths of the XML files to be imported</param>
        ''' <remarks></remarks>
        Public Sub ImportDocument(ByVal XmlFiles() As String, ByRef BookDataSet As CLS_BookDataset)
            ' The caller's BookDataSet is replaced only after every file has been processed, so
            ' any exception leaves the caller's dataset as it was.
            Try
                ' A fresh dataset is built on each call, so an import replaces the caller's rows
                ' rather than appending to them.
                Dim NewBookDataSet As New CLS_BookDataset("eRecibos", "1>2")
                Dim dc As DataSet
                Dim oComprobante As cfdv3_2.Comprobante

                ' The log entry is saved before any file is read so that the Id returned by Save
                ' can be stamped on every row; it stays saved even if a later file fails.
                Dim BitacoraBAL As New CLS_BitacoraBAL
                Dim BitacoraInfo As New CLS_BitacoraInfo
                BitacoraInfo.Id = 0
                BitacoraInfo.Completo = False
                BitacoraInfo.FechaGeneracion = Date.Now
                BitacoraInfo.FechaImportacion = Date.Now
                ' With three files the name reads "Importacion archivos XML yyyyMMdd (3
                ' archivos)", the date part taken from the current day.
                BitacoraInfo.NombreArchivo = String.Format("Importacion archivos XML {0} ({1} archivos)", Date.Now.ToString("yyyyMMdd"), XmlFiles.Length.ToString)
                BitacoraInfo.NumRegistros = XmlFiles.Length
                BitacoraInfo.NumRecinosGenerados = 0
                ' NumRecibos counts every file passed in, including files later skipped for
                ' lacking Nomina rows; Completo and NumRecinosGenerados are not updated by this
                ' method.
                BitacoraInfo.NumRecibos = XmlFiles.Length
                BitacoraInfo.Id = BitacoraBAL.Save(BitacoraInfo)

                For Each FilePath As String In XmlFiles
                    ' The typed object supplies emitter, receiver and totals, while the DataSet
                    ' exposes each XML element as a table named after it, such as Nomina or
                    ' Percepcion, which the row-filling code reads by name.
                    oComprobante = cfdv3_2.Comprobante.LoadFromFile(FilePath)
                    dc = New DataSet("Comprobante")
                    dc.ReadXml(FilePath)
                    ' A file without Nomina rows is skipped silently; no row and no error is
                    ' produced for it.
                    If dc IsNot Nothing AndAlso dc.Tables.Contains("Nomina") AndAlso dc.Tables("Nomina").Rows.Count > 0 Then

                        Dim CompañiaBAL As New CLS_CompaniaBAL
                        ' Company info is fetched once per file; when it is Nothing the issuer
                        ' check is skipped and the file is accepted.
                        Dim CompañiaInfo As CLS_CompaniaInfo = CompañiaBAL.GetCompaniaInfo()
                        ' String.Compare here is case-sensitive, so an RFC differing only in
                        ' letter case is rejected.
                        If CompañiaInfo IsNot Nothing AndAlso String.Compare(CompañiaInfo.Rfc, oComprobante.Emisor.rfc) <> 0 Then
                            ' Throwing here aborts the whole batch: rows already built from
                            ' earlier files are discarded because NewBookDataSet is never handed
                            ' back.
                            Throw New Exception("Este recibo no fué emitido por esta Empresa.")
                        End If

                        InsertXmlIntoDataset(dc, oComprobante, NewBookDataSet, BitacoraInfo)

                    End If
                Next

                BookDataSet = NewBookDataSet

            Catch ex As Exception
                ' Only the message survives the rethrow; the original exception type and stack
                ' trace are dropped.
                Throw New Exception(ex.Message)
            End Try


        End Sub

        ''' <summary>
        ''' Saves the changes of the receipts dataset.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SaveDocument(ByRef BookDataSet As CLS_BookDataset)
            Try
                ' Update pushes all pending row changes of the dataset; any failure is rethrown
                ' with the stack trace folded into the message.
                BookDataSet.Update()
            Catch ex As Exception
                Throw New Exception(ex.Message & vbCrLf & ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Returns 1 when the file's rows were added and otherwise throws. Rows are added grouped
        ''' by kind, perceptions first, then deductions, incapacities and overtime, so that order is
        ''' the row order for one receipt. Every row of one receipt gets the same header values and
        ''' the same ClaveNomina, and differs only in TipoMovimiento and the concept columns.
        ''' </summary>
        Private Function InsertXmlIntoDataset(ByVal ComprobanteDataset As DataSet, ByVal Comprobante As cfdv3_2.Comprobante, _
                                              ByVal BookDataset As CLS_BookDataset, ByVal BitacoraInfo As CLS_BitacoraInfo) As Integer
            Try
                'Guardamos conceptos
                Dim dt As DataTable = ComprobanteDataset.Tables(0)
                ' Tables(0) is the first table ReadXml built; the concept tables are read only if
                ' it has rows.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                    'Insertamos Percepciónes
                    If ComprobanteDataset.Tables("Percepcion") IsNot Nothing AndAlso ComprobanteDataset.Tables("Percepcion").Rows.Count > 0 Then
                        Dim rowNamePerepciones As DataRow
                        For Each rowPerepciones As DataRow In ComprobanteDataset.Tables("Percepcion").Rows
                            ' The key must be built after SetDatasetRowValues, because
                            ' CreateClaveNomina reads RFC, NumEmpleado and the pay dates that call
                            ' writes, and before Rows.Add puts the row into the table.
                            rowNamePerepciones = BookDataset.HeaderTable.NewRow()
                            SetDatasetRowValues(rowNamePerepciones, rowPerepciones, "P", ComprobanteDataset, Comprobante, BitacoraInfo)
                            CreateClaveNomina(rowNamePerepciones)
                            BookDataset.HeaderTable.Rows.Add(rowNamePerepciones)
                        Next
                    End If

                    'Insertamos Deducciones
                    If ComprobanteDataset.Tables("Deduccion") IsNot Nothing AndAlso ComprobanteDataset.Tables("Deduccion").Rows.Count > 0 Then
                        Dim rowNamePerepciones As DataRow
                        For Each rowDeducciones As DataRow In ComprobanteDataset.Tables("Deduccion").Rows
                            rowNamePerepciones = BookDataset.HeaderTable.NewRow()
                            SetDatasetRowValues(rowNamePerepciones, rowDeducciones, "D", ComprobanteDataset, Comprobante, BitacoraInfo)
                            CreateClaveNomina(rowNamePerepciones)
                            BookDataset.HeaderTable.Rows.Add(rowNamePerepciones)
                        Next
                    End If

                    'Insertamos Incapacidades
                    If ComprobanteDataset.Tables("Incapacidad") IsNot Nothing AndAlso ComprobanteDataset.Tables("Incapacidad").Rows.Count > 0 Then
                        Dim rowNamePerepciones As DataRow
                        For Each rowIncapa As DataRow In ComprobanteDataset.Tables("Incapacidad").Rows
                            rowNamePerepciones = BookDataset.HeaderTable.NewRow()
                            SetDatasetRowValues(rowNamePerepciones, rowIncapa, "I", ComprobanteDataset, Comprobante, BitacoraInfo)
                            CreateClaveNomina(rowNamePerepciones)
                            BookDataset.HeaderTable.Rows.Add(rowNamePerepciones)
                        Next
                    End If

                    'Insertamos HorasExtras
                    If ComprobanteDataset.Tables("HorasExtra") IsNot Nothing AndAlso ComprobanteDataset.Tables("HorasExtra").Rows.Count > 0 Then
                        Dim rowNamePerepciones As DataRow
                        For Each rowHoras As DataRow In ComprobanteDataset.Tables("HorasExtra").Rows
                            rowNamePerepciones = BookDataset.HeaderTable.NewRow()
                            SetDatasetRowValues(rowNamePerepciones, rowHoras, "H", ComprobanteDataset, Comprobante, BitacoraInfo)
                            CreateClaveNomina(rowNamePerepciones)
                            BookDataset.HeaderTable.Rows.Add(rowNamePerepciones)
                        Next
                    End If
                End If

                ' The return value carries no count; callers learn of problems only through
                ' exceptions.
                Return 1
            Catch ex As Exception
                Dim sb As New StringBuilder
                ' The wrapped message embeds the inner stack trace, so it is kept even though the
                ' new exception starts a fresh trace.
                sb.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message & vbCrLf & ex.StackTrace))
                Throw New Exception(sb.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Copies receipt-level values from the typed Comprobante and employee values from the
        ''' first Nomina row onto Row, then fills the concept columns for the movement kind. A file
        ''' with several Nomina elements therefore contributes only the first one's employee data to
        ''' every row. Version, Serie, Sucursal, IvaImporte, Antiguedad and the bank, email and
        ''' job-type columns get fixed values, not values from the file.
        ''' </summary>
        Private Sub SetDatasetRowValues(ByRef Row As DataRow, ByVal RowConcepto As DataRow, ByVal TipoMovimiento As String, ByVal ComprobanteDataset As DataSet, ByVal Comprobante As cfdv3_2.Comprobante, ByVal BitacoraInfo As CLS_BitacoraInfo)
            If Row Is Nothing Then Exit Sub
            Row("Version") = "2"
            Row("IdBitacora") = BitacoraInfo.Id
            Row("Serie") = String.Empty
            Row("Sucursal") = 1
            Row("Moneda") = Comprobante.Moneda
            ' A rate that parses to 0 is stored as 1, so 0 becomes 1 while 17.5 stays 17.5; IIf
            ' evaluates both branches, so the value is parsed twice.
            Row("TipoDeCambio") = IIf(GetDecimalValue(Comprobante.TipoCambio) = 0, 1, GetDecimalValue(Comprobante.TipoCambio))
            Row("NoControl") = Comprobante.folio
            Row("MetodoPago") = Comprobante.metodoDePago
            Row("CondicionesDePago") = Comprobante.condicionesDePago
            Row("FormaPago") = Comprobante.formaDePago
            Row("Rfc") = Comprobante.Receptor.rfc
            Row("RazonSocial") = Comprobante.Receptor.nombre

            ' A receiver without a Domicilio element leaves the address columns at their
            ' defaults.
            If Comprobante.Receptor.Domicilio IsNot Nothing Then
                Row("Calle") = Comprobante.Receptor.Domicilio.calle
                Row("NoExterior") = Comprobante.Receptor.Domicilio.noExterior
                Row("NoInterior") = Comprobante.Receptor.Domicilio.noInterior
                Row("Referencia") = Comprobante.Receptor.Domicilio.referencia
                Row("Colonia") = Comprobante.Receptor.Domicilio.colonia
                Row("Localidad") = Comprobante.Receptor.Domicilio.localidad
                Row("Estado") = Comprobante.Receptor.Domicilio.estado
                Row("Pais") = Comprobante.Receptor.Domicilio.pais
                Row("CodigoPostal") = Comprobante.Receptor.Domicilio.codigoPostal
            End If

            Row("Email") = ""
            Row("Subtotal") = Comprobante.subTotal
            Row("IvaImporte") = 0
            Row("Total") = Comprobante.total
            Row("ConceptoPago") = ""

            If ComprobanteDataset.Tables("Nomina").Columns.Contains("RegistroPatronal") Then
                ' Only row 0 of Nomina is read for every employee column in this method.
                Row("RegistroPatronal") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("RegistroPatronal"))
            End If
            Row("NumEmpleado") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("NumEmpleado"))
            Row("CURP") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("CURP"))
            Row("TipoRegimen") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("TipoRegimen"))
            If ComprobanteDataset.Tables("Nomina").Columns.Contains("NumSeguridadSocial") Then
                Row("NumSeguridadSocial") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("NumSeguridadSocial"))
            End If
            Row("FechaPago") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("FechaPago"))
            Row("FechaInicialPago") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("FechaInicialPago"))
            Row("FechaFinalPago") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("FechaFinalPago"))
            ' Parsed with Decimal.Parse under the current culture; text that does not parse throws
            ' and aborts the file.
            Row("NumDiasPagados") = GetDecimalValue(ComprobanteDataset.Tables("Nomina").Rows(0)("NumDiasPagados"))

            If ComprobanteDataset.Tables("Nomina").Columns.Contains("Departamento") Then
                Row("Departamento") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("Departamento"))
            End If
            Row("CLABE") = ""
            Row("Banco") = ""
            If ComprobanteDataset.Tables("Nomina").Columns.Contains("FechaInicioRelLaboral") Then
                Row("FechaInicioRelLaboral") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("FechaInicioRelLaboral"))
            End If
            Row("Antiguedad") = 0
            If ComprobanteDataset.Tables("Nomina").Columns.Contains("Puesto") Then
                Row("Puesto") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("Puesto"))
            End If
            ' ReadXml creates columns only for attributes present in the file, so optional
            ' attributes are checked before reading. The unchecked ones must exist in the file.
            If ComprobanteDataset.Tables("Nomina").Columns.Contains("TipoContrato") Then
                Row("TipoContrato") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("TipoContrato"))
            End If
            Row("TipoJornada") = ""
            Row("PeriodicidadPago") = GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("PeriodicidadPago"))
            Row("RiesgoPuesto") = ""
            If ComprobanteDataset.Tables("Nomina").Columns.Contains("SalarioBaseCotApor") Then
                Row("SalarioBaseCotApor") = GetDecimalValue(ComprobanteDataset.Tables("Nomina").Rows(0)("SalarioBaseCotApor"))
            End If
            If ComprobanteDataset.Tables("Nomina").Columns.Contains("SalarioDiarioIntegrado") Then
                Row("SalarioDiarioIntegrado") = GetDecimalValue(ComprobanteDataset.Tables("Nomina").Rows(0)("SalarioDiarioIntegrado"))
            End If

            Row("TipoMovimiento") = TipoMovimiento

            'Valores por Default
            Row("DiasIncapacidad") = 0
            Row("DescuentoIncapacidad") = 0
            Row("DiasHorasExtra") = 0
            Row("TipoHorasExtra") = 0
            Row("HorasExtra") = 0
            Row("ImportePagadoHorasExtra") = 0

            Select Case TipoMovimiento
                Case "P"
                    Row("Clave") = GetStringValue(RowConcepto("Clave"))
                    Row("Concepto") = GetStringValue(RowConcepto("Concepto"))
                    ' Amounts are passed as strings, and the DataRow converts them to the column's
                    ' type on assignment.
                    Row("ImporteGravado") = GetStringValue(RowConcepto("ImporteGravado"))
                    Row("ImporteExento") = GetStringValue(RowConcepto("ImporteExento"))
                    Row("TipoPercepcion_Deduccion") = GetStringValue(RowConcepto("TipoPercepcion"))
                Case "D"
                    Row("Clave") = GetStringValue(RowConcepto("Clave"))
                    Row("Concepto") = GetStringValue(RowConcepto("Concepto"))
                    Row("ImporteGravado") = GetStringValue(RowConcepto("ImporteGravado"))
                    Row("ImporteExento") = GetStringValue(RowConcepto("ImporteExento"))
                    Row("TipoPercepcion_Deduccion") = GetStringValue(RowConcepto("TipoDeduccion"))
                Case "I"
                    Row("TipoPercepcion_Deduccion") = GetStringValue(RowConcepto("TipoIncapacidad"))
                    Row("DiasIncapacidad") = GetDecimalValue(RowConcepto("DiasIncapacidad"))
                    Row("DescuentoIncapacidad") = GetDecimalValue(RowConcepto("Descuento"))
                    Row("TipoIncapacidad") = GetStringValue(RowConcepto("TipoIncapacidad"))
                Case "H"
                    Row("TipoHorasExtra") = GetStringValue(RowConcepto("TipoHoras"))
                    Row("HorasExtra") = GetDecimalValue(RowConcepto("HorasExtra"))
                    Row("DiasHorasExtra") = GetDecimalValue(RowConcepto("Dias"))
                    Row("ImportePagadoHorasExtra") = GetDecimalValue(RowConcepto("ImportePagado"))
            End Select

        End Sub

        ''' <summary>
        ''' Turns a cell into text, giving an empty string for a null value so callers never store
        ''' Nothing.
        ''' </summary>
        Private Function GetStringValue(ByVal Value As Object) As String
            If Value = Nothing Then
                Return String.Empty
            Else
                Return Value.ToString
            End If
        End Function

        ''' <summary>
        ''' Gives 0 for a null value; otherwise the value is converted to text and parsed, so
        ''' non-numeric text throws a FormatException that the callers wrap.
        ''' </summary>
        Private Function GetDecimalValue(ByVal Value As Object) As Decimal
            If Value = Nothing Then
                Return 0
            Else
                Return Decimal.Parse(Value)
            End If
        End Function

        ''' <summary>
        ''' Turns a spreadsheet table into a receipts dataset, one header row per non-blank sheet
        ''' row. The caller's table is changed in place: columns are renamed and an ErrorMessage
        ''' column is added. Returns Nothing when the table is empty or the log save yields no
        ''' positive Id. Rows that fail checks are still added, carrying their text in ErrorMessage,
        ''' so callers must inspect that column.
        ''' </summary>
        Private Function LoadExcelFile(ByRef dt As DataTable, ByVal FileName As String) As CLS_BookDataset

            ' CurrentColumn and CurrentRowNumber are updated as the loop advances so the error
            ' report in the Catch can point at the failing cell.
            Dim CurrentColumn As String = String.Empty
            Dim CurrentRowNumber As Integer = 1
            Try
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Renaming must come first because values are copied by matching sheet column
                    ' names to header-table column names.
                    SetAndVerifyColumnNameAtFileInput(dt)

                    Dim BitacoraBAL As New CLS_BitacoraBAL
                    Dim ReciboBAL As New CLS_ReciboBAL
                    Dim IdCargaGrupal As Integer

                    'Se comenzara a almacenar en bitacora
                    IdCargaGrupal = BitacoraBAL.Save(dt, FileName)
                    If IdCargaGrupal > 0 Then

                        Dim NewBookDataSet As New CLS_BookDataset("eRecibos", "1>2")
                        ' The column must exist on the source table because validateFields writes
                        ' its catalog errors there.
                        If Not dt.Columns.Contains("ErrorMessage") Then dt.Columns.Add("ErrorMessage", GetType(String))
                        For Each row As DataRow In dt.Rows
                            ' Rows whose cells are all null or blank are skipped. CurrentRowNumber
                            ' counts every row, blank or not, and starts at 2, matching a sheet
                            ' with headers in row 1.
                            CurrentRowNumber += 1
                            If ValidateRow(row) Then
                                Dim RowComprobante As DataRow = NewBookDataSet.HeaderTable.NewRow()
                                For Each column As DataColumn In dt.Columns
                                    CurrentColumn = column.ColumnName
                                    ' Names are compared after ToUpper, so entries in this list
                                    ' must be uppercase. Any column not listed and not containing
                                    ' "Observaciones" is required.
                                    Dim ColumnasOpcionales() As String = {"PUESTO", "MUNICIPIO", "NOEXTERIOR", "CONDICIONESDEPAGO", "SERIE",
                                        "SUCURSAL", "TIPODECAMBIO", "NOINTERIOR", "REFERENCIA", "LOCALIDAD", "EMAIL",
                                        "DEPARTAMENTO", "CLABE", "BANCO", "TIPOPERCEPCION_DEDUCCION", "CLAVE", "CONCEPTO",
                                        "IMPORTEGRAVADO", "IMPORTEEXENTO", "DIASINCAPACIDAD", "TIPOINCAPACIDAD", "DESCUENTOINCAPACIDAD",
                                        "DIASHORASEXTRA", "TIPOHORASEXTRA", "HORASEXTRA", "IMPORTEPAGADOHORASEXTRA", "ERRORMESSAGE",
                                        "CLAVENOMINA", "COMPROBANTEID", "COMPROBANTEBOOKID", "REGISTROPATRONAL", "NUMSEGURIDADSOCIAL"}
                                    ' Declared inside the column loop, so an empty required cell
                                    ' suppresses validateFields only for that one column.
                                    Dim ValidarCampos As Boolean = True

                                    If Not ColumnasOpcionales.Contains(column.ColumnName.ToUpper) Then
                                        If Not column.ColumnName.Contains("Observaciones") Then
                                            If IsDBNull(row(column)) OrElse String.IsNullOrWhiteSpace(CType(row(column), String).ToString) Then
                                                ' The first message formats a DBNull prefix as empty
                                                ' text, and later empty columns append further
                                                ' bracketed messages to the same row.
                                                RowComprobante("ErrorMessage") = String.Format("{0} (El valor de la columna {1} del RFC " & row("RFC") & " esta vacio , verificar informacion.)", RowComprobante("ErrorMessage"), column)
                                                ValidarCampos = False
                                            End If
                                        End If
                                    End If

                                    'Si existe la columna en el rowComprobante existe
                                    ' ErrorMessage is appended to the new row after this loop
                                    ' instead of being copied here.
                                    If RowComprobante.Table.Columns.Contains(column.ColumnName) AndAlso Not (IsDBNull(row(column.ColumnName))) AndAlso String.Compare(column.ColumnName, "ErrorMessage", True) <> 0 Then

                                        ' validateFields works on the source row, so the padded
                                        ' codes and Dobles/Triples spellings it writes there are
                                        ' what the copy below picks up. Its catalog errors also
                                        ' land on the source row's ErrorMessage, which is appended
                                        ' to the new row after this loop.
                                        If ValidarCampos Then validateFields(row, column.ColumnName)

                                        ' A cell that is blank after trimming is not copied,
                                        ' leaving the header column at its default.
                                        If Not (String.IsNullOrWhiteSpace(row(column.ColumnName).Trim)) Then
                                            Dim value As String = String.Empty
                                            If GetType(String).Equals(RowComprobante.Table.Columns(column.ColumnName).DataType) Then
                                                ' String columns are passed through CleanDiacritics
                                                ' with a pattern of allowed characters; other column
                                                ' types receive the raw cell value.
                                                value = PROCNASA.BusinessLayer.CLS_RegEx.CleanDiacritics(row(column.ColumnName), "[&^_@|a-zA-Z0-9 ,./-]")
                                            Else
                                                value = row(column.ColumnName)
                                            End If

                                            'Convertimos los valores
                                            If GetType(DateTime).Equals(RowComprobante.Table.Columns(column.ColumnName).DataType) Then
                                                ' DateTime columns are parsed by the date helper's
                                                ' ParseExact; a parse failure is caught below and
                                                ' reported with this column name and row number.
                                                RowComprobante.Item(column.ColumnName) = PROCNASA.BusinessLayer.CLS_DateTime.ParseExact(value)
                                            Else
                                                ' Non-date values are trimmed and assigned, and the
                                                ' DataTable converts them to the column's type.
                                                RowComprobante.Item(column.ColumnName) = value.Trim
                                            End If
                                        End If

                                    Else
                                        'Vamos a buscar las columnas que tengan que ver con los conceptos en caso de existir en el reporte para guardarlos
                                        If Not (IsDBNull(row(column.ColumnName))) Then
                                            ' Only these two sheet spellings are mapped onto
                                            ' header columns whose names differ; every other
                                            ' unmatched column is dropped.
                                            Select Case column.ColumnName.ToUpper
                                                Case "FORMADEPAGO"
                                                    RowComprobante.Item("FormaPago") = row(column.ColumnName)
                                                Case "METODODEPAGO"
                                                    RowComprobante.Item("MetodoPago") = row(column.ColumnName)
                                            End Select
                                        End If
                                    End If
                                Next

                                ' The combined text lists required-cell messages first, followed
                                ' by catalog messages that validateFields left on the source row.
                                If Not IsDBNull(row("ErrorMessage")) Then RowComprobante("ErrorMessage") = String.Format("{0}{1}", RowComprobante("ErrorMessage"), row("ErrorMessage"))
                                ' The key is built on the header row once all values are copied;
                                ' a key already taken from the sheet is kept.
                                CurrentColumn = "ClaveNomina"
                                CreateClaveNomina(RowComprobante)
                                ' Version and IdBitacora are set after copying, so values from the
                                ' sheet in those columns are overwritten.
                                RowComprobante("Version") = "2"
                                RowComprobante("IdBitacora") = IdCargaGrupal
                                NewBookDataSet.HeaderTable.Rows.Add(RowComprobante)
                            End If
                        Next
                        Return NewBookDataSet
                    End If

                End If

                Return Nothing
            Catch ex As Exception
                Dim sb As New StringBuilder
                ' A failure on the third data row in column FechaPago reports column FechaPago of
                ' record 4, since counting starts at 1 and is incremented before each row.
                sb.AppendLine(String.Format("Favor de verificar la informacion de la columna {0} del registro numero {1}{2}", CurrentColumn, CurrentRowNumber, vbCrLf))
                sb.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message & vbCrLf & ex.StackTrace))
                Throw New Exception(sb.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Builds the key only while ClaveNomina is DBNull, so a key already present is never
        ''' recomputed. Parse failures become a message listing the accepted formats, which the
        ''' outer Catch prefixes again.
        ''' </summary>
        Private Sub CreateClaveNomina(ByVal Row As DataRow)
            Try
                If IsDBNull(Row("ClaveNomina")) Then
                    Dim FechaInicialPago As DateTime
                    Dim FechaFinalPago As DateTime
                    Dim ClaveNomina As String

                    Try
                        ' CDate parses with the current culture, so a date written in another
                        ' culture's order can fail here or be read with day and month swapped.
                        FechaInicialPago = CDate(Row("FechaInicialPago").ToString())
                        FechaFinalPago = CDate(Row("FechaFinalPago").ToString)
                    Catch exc As Exception
                        Dim FormatFechas As String = PROCNASA.BusinessLayer.CLS_DateTime.GetCurrentDateFormats()
                        Throw New Exception("Favor de verificar los campos FechaFinalPago y FechaInicialPago el formato esperado es el siguiente : " & FormatFechas & " ")
                    End Try

                    ' The key joins RFC, NumEmpleado and both dates as yyyyMMdd; a 13-character
                    ' RFC with employee "42" gives a key of 13 + 2 + 8 + 8 = 31 characters.
                    ClaveNomina = Row("RFC") + Row("NumEmpleado") + FechaInicialPago.ToString("yyyyMMdd") + FechaFinalPago.ToString("yyyyMMdd")
                    Row("ClaveNomina") = ClaveNomina.Trim
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Error al tratar de crear ClaveNomina : {0} ", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Normalizes or checks one column of the source row in place, matched on the trimmed,
        ''' uppercased name. Column lookups in a DataRow ignore case, so the mixed spellings used
        ''' below reach the same columns. Catalog and length problems are appended to ErrorMessage,
        ''' and each text is added only once thanks to the Contains check. Columns not listed are
        ''' left untouched.
        ''' </summary>
        Public Sub validateFields(ByRef Row As DataRow, ByVal ColumnName As String)
            Dim ErrorMessage As String
            Select Case ColumnName.Trim.ToUpper
                Case "TIPOHORASEXTRA"
                    ' " dobles " becomes "Dobles" and "TRIPLES" becomes "Triples"; any other value
                    ' is kept as written.
                    Select Case Row(ColumnName).toUpper.Trim
                        Case "DOBLES"
                            Row("TIPOHORASEXTRA") = "Dobles"
                        Case "TRIPLES"
                            Row("TIPOHORASEXTRA") = "Triples"
                    End Select

                Case "TIPOREGIMEN"
                    ' The code is checked as an integer before being padded, so "2" passes as 2
                    ' and is stored as "002"; non-numeric text makes CInt throw, which aborts the
                    ' whole load.
                    If CatalogosNomina.CLS_Catalogos.CLS_TipoRegimen.VerifyCode(CInt(Row("TipoRegimen"))) Then
                        Row("TipoRegimen") = validateFields(Row("TipoRegimen"))
                    Else
                        ErrorMessage = "Verificar el campo TipoRegimen del RFC " & Row("RFC") & " el valor " & Row("TipoRegimen") & " no existe en el catalogo de TipoRegimen. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = ErrorMessage
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If

                Case "BANCO"
                    If Not (String.IsNullOrWhiteSpace(Row("Banco"))) Then
                        ' Unlike TipoRegimen, the bank code is padded first and then checked as
                        ' text, so "2" is checked as "002"; a blank cell skips both steps.
                        Row("Banco") = validateFields(Row("Banco"))
                        If Not CatalogosNomina.CLS_Catalogos.CLS_Bancos.VerifyCode(CStr(Row("Banco"))) Then
                            ErrorMessage = "Verificar el campo Banco del RFC " & Row("RFC") & " el valor " & Row("Banco") & " no existe en el catalogo de bancos. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = ErrorMessage
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                    Row("ErrorMessage") += ErrorMessage
                                End If
                            End If
                        End If
                    End If

                Case "RIESGOPUESTO"
                    ' Checked as an integer and then padded the same way as TipoRegimen.
                    If CatalogosNomina.CLS_Catalogos.CLS_RiesgoPuesto.VerifyCode(CInt(Row("RiesgoPuesto"))) Then
                        Row("RiesgoPuesto") = validateFields(Row("RiesgoPuesto"))
                    Else
                        ErrorMessage = "Verificar el campo RiesgoPuesto del RFC " & Row("RFC") & " el valor " & Row("RiesgoPuesto") & " no existe en el catalogo de RiesgoPuesto. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = ErrorMessage
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If

                Case "TIPOPERCEPCION_DEDUCCION"
                    If Not (Row("TIPOMOVIMIENTO") = "I") Then
                        If Not (Row("TIPOMOVIMIENTO") = "H") Then
                            ' Padded before the catalog check, so "1" is checked and stored as
                            ' "001".
                            Row("TipoPercepcion_Deduccion") = validateFields(Row("TipoPercepcion_Deduccion"))
                            If Not CatalogosNomina.CLS_Catalogos.CLS_TipoPercepcion_Deduccion.VerifyCode(CStr(Row("TipoPercepcion_Deduccion"))) Then
                                ErrorMessage = "Verificar el campo TipoPercepcion_Deduccion del RFC " & Row("RFC") & " el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoPercepcion_Deduccion. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = ErrorMessage
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                        Row("ErrorMessage") += ErrorMessage
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case "CLABE"
                    ' An empty CLABE is accepted; otherwise the value must be 18 characters after
                    ' trimming and removing carriage returns, so a 17-digit value is flagged.
                    If Not IsDBNull(Row("CLABE")) AndAlso Not String.IsNullOrWhiteSpace(Row("CLABE")) AndAlso Not CType(Row("CLABE"), String).Trim.Replace(vbCr, "").Length = 18 Then
                        ErrorMessage = "Verificar el campo CLABE del RFC " & Row("RFC") & " el valor " & Row("CLABE") & " no es valido. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = ErrorMessage
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                Row("ErrorMessage") += ErrorMessage
                            End If
                        End If
                    End If

                Case "CLAVE"
                    ' Clave is only padded and has no catalog check: "7" becomes "007" and "1234"
                    ' stays unchanged.
                    Row("Clave") = validateFields(Row("Clave"))

                Case "CURP"
                    If Not IsDBNull(Row("CURP")) AndAlso Not String.IsNullOrWhiteSpace(Row("CURP")) Then
                        ' The length is measured after trimming, so surrounding spaces do not
                        ' count against the 18 characters.
                        If Not CType(Row("CURP"), String).Trim.Length = 18 Then
                            ErrorMessage = "Verificar el campo CURP del RFC " & Row("RFC") & " el valor " & Row("CURP") & " no es valido o verificar la longitud, debe ser de 18 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = ErrorMessage
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                    Row("ErrorMessage") += ErrorMessage
                                End If
                            End If
                        End If
                    End If

                Case "RFC"
                    If Not IsDBNull(Row("RFC")) AndAlso Not String.IsNullOrWhiteSpace(Row("RFC")) Then
                        ' Unlike CURP, the RFC length is measured without trimming; a 12-character
                        ' value, or 13 characters plus a trailing space, is flagged.
                        If Not CType(Row("RFC"), String).Length = 13 Then
                            ErrorMessage = "Verificar el campo RFC del RFC " & Row("RFC") & " el valor " & Row("RFC") & " no es valido o verificar la longitud, debe ser de 13 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = ErrorMessage
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(ErrorMessage) Then
                                    Row("ErrorMessage") += ErrorMessage
                                End If
                            End If
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Left-pads a code with zeros to at least three characters: "" becomes "000" and "45"
        ''' becomes "045", while longer values are returned only trimmed.
        ''' </summary>
        Private Function validateFields(ByVal RowValue As Object) As String
            Dim ValueReturn As String = String.Empty
            ValueReturn = RowValue.ToString.Trim
            If (ValueReturn.Length < 3) Then
                Do While ValueReturn.Length < 3
                    ValueReturn = String.Format("0{0}", ValueReturn)
                Loop
            End If
            Return ValueReturn
        End Function

        ''' <summary>
        ''' Returns True at the first non-null, non-blank cell in any column, including the
        ''' ErrorMessage column added earlier, and False when every cell is empty.
        ''' </summary>
        Private Function ValidateRow(ByVal row As DataRow) As Boolean
            For Each column As DataColumn In row.Table.Columns
                If Not IsDBNull(row(column)) AndAlso Not String.IsNullOrWhiteSpace(row(column)) Then
                    Return True
                End If
            Next
            Return False
        End Function


        Private Sub SetAndVerifyColumnNameAtFileInput(ByRef dt As DataTable)
            For Each column As DataColumn In dt.Columns
                ' Headers such as "Num Empleado" become "NumEmpleado" and "Antigüedad" becomes
                ' "Antiguedad"; if two headers normalize to the same name, the rename throws
                ' DuplicateNameException and the load fails.
                column.ColumnName = column.ColumnName.Replace("Ü", "U")
                column.ColumnName = column.ColumnName.Replace("ü", "u")
                column.ColumnName = column.ColumnName.Replace(" ", "")
            Next
        End Sub

#End Region

    End Class
End Namespace
