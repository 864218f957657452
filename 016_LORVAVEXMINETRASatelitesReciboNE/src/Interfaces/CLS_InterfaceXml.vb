' Turns payroll receipts into rows of an "eRecibos" book dataset, one row per perception,
' deduction, incapacity or overtime entry. ImportDocument first saves a bitacora record. It then
' loads each CFDI XML file twice, once as a typed Comprobante and once as a DataSet, checks the
' issuer RFC against the company's, and passes both to InsertXmlIntoDataset. That method fills
' each row through SetDatasetRowValues and keys it with CreateClaveNomina. LoadExcelFile builds
' the same kind of book from a table, collecting validateFields messages in ErrorMessage columns.
' ImportDocument only fills the book; SaveDocument must be called afterwards to persist it.
Imports Microsoft.VisualBasic
Imports System.Text

Imports LORVAVEX.Procnasa.Diccionarios
Imports LORVAVEX.Procnasa.BusinessLayer
Imports LORVAVEX.Minetra.DataAccessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks

Namespace Interfaces
    Public Class CLS_InterfaceXml

#Region "XML"

        ''' <summary>
        ''' Builds a new book and assigns it to BookDataSet only after every file has been
        ''' processed, so on any exception the caller's argument keeps its previous value. The
        ''' bitacora is saved before the loop, so it stays recorded even when a later file fails.
        ''' </summary>
        Public Sub ImportDocument(ByVal XmlFiles() As String, ByRef BookDataSet As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset)

            Try

                Dim CfdiXml As String
                Dim DatasetComprobante As DataSet
                Dim Comprobante As Facturak.EntityObjects.cfdv3_2.Comprobante
                Dim lo_BitacoraBAL As Satelites.ReciboNETCore.BusinessLayer.CLS_BitacoraBAL
                Dim lo_BitacoraInfo As Satelites.ReciboNETCore.EntityLayer.CLS_BitacoraInfo
                Dim oCompania As CLS_CompaniaInfo

                ' The book's HeaderTable receives every generated row; LoadExcelFile creates its
                ' book with the same two arguments.
                Dim lo_BookDataset As New CLS_BookDataset("eRecibos", "1>2")

                lo_BitacoraBAL = New Satelites.ReciboNETCore.BusinessLayer.CLS_BitacoraBAL
                lo_BitacoraInfo = New Satelites.ReciboNETCore.EntityLayer.CLS_BitacoraInfo With {
                    .Id = 0,
                    .Completo = False,
                    .FechaGeneracion = Date.Now,
                    .FechaImportacion = Date.Now,
                    .NombreArchivo = String.Format("Importacion archivos XML {0} ({1} archivos)", Date.Now.ToString("yyyyMMdd"), XmlFiles.Length.ToString),
                    .NumRegistros = XmlFiles.Length,
                    .NumRecinosGenerados = 0,
                    .NumRecibos = XmlFiles.Length
                    }
                ' The Id returned by Save replaces the initial 0, and SetDatasetRowValues writes
                ' it into each row's IdBitacora, so this save must come before the loop.
                lo_BitacoraInfo.Id = lo_BitacoraBAL.Save(lo_BitacoraInfo)

                For Each CFDIXml In XmlFiles
                    ' The typed Comprobante supplies header data such as Emisor, Receptor, totals
                    ' and payment fields. ReadXml exposes the payroll nodes (Nomina, Percepcion,
                    ' Deduccion and so on) as tables named after their XML elements.
                    Comprobante = Facturak.EntityObjects.cfdv3_2.Comprobante.LoadFromFile(CFDIXml)
                    DatasetComprobante = New DataSet("Comprobante")
                    DatasetComprobante.ReadXml(CFDIXml)

                    ' A file without a Nomina table, or with an empty one, is skipped silently: it
                    ' adds no rows and raises no error.
                    If Not DatasetComprobante Is Nothing AndAlso DatasetComprobante.Tables.Contains("Nomina") AndAlso DatasetComprobante.Tables("Nomina").Rows.Count > 0 Then
                        ' Company data is fetched again for each payroll file. If it comes back
                        ' Nothing, the issuer check is skipped and the file is imported.
                        oCompania = (New CLS_CompaniaBAL).GetCompaniaInfo

                        ' String.Compare is case-sensitive here, so an RFC that differs only in
                        ' letter case is rejected. The exception ends the whole import, and the
                        ' rows already built for earlier files are discarded along with the local
                        ' book.
                        If Not oCompania Is Nothing AndAlso Not String.Compare(oCompania.Rfc, Comprobante.Emisor.rfc) = 0 Then
                            Throw New Exception("Este recibo no fué emitido por esta Empresa.")
                        End If

                        InsertXmlIntoDataset(DatasetComprobante, Comprobante, lo_BookDataset, lo_BitacoraInfo)

                    End If

                Next

                BookDataSet = lo_BookDataset

            Catch ex As Exception
                ' Only the message is kept; the original exception type and stack trace are lost
                ' in the rethrow.
                Throw New Exception(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Persists the book's pending rows by calling its Update method. Any failure is rethrown
        ''' with the message and the stack trace joined by a newline.
        ''' </summary>
        Public Sub SaveDocument(ByRef BookDataSet As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset)
            Try
                ''   Se hace un update del book.
                BookDataSet.Update()
            Catch ex As Exception
                Throw New Exception(ex.Message + vbNewLine + ex.StackTrace)
            End Try
        End Sub

        Private Function InsertXmlIntoDataset(ByVal ComprobanteDataset As DataSet, ByVal Comprobante As Facturak.EntityObjects.cfdv3_2.Comprobante, ByVal BookDataset As CoreFoundation.eBook.BusinessLayer.CLS_BookDataset, ByVal BitacoraInfo As Satelites.ReciboNETCore.EntityLayer.CLS_BitacoraInfo) As Integer
            Try
                Dim oComprobanteTable As DataTable
                ' Tables(0) is the first table ReadXml created. If it is missing or has no rows,
                ' nothing is added for this receipt.
                oComprobanteTable = ComprobanteDataset.Tables(0)

                If Not oComprobanteTable Is Nothing AndAlso Not oComprobanteTable.Rows.Count = 0 Then

                    Dim oBookRow As DataRow

                    '    + Percepciones.
                    If Not ComprobanteDataset.Tables("Percepcion") Is Nothing AndAlso Not ComprobanteDataset.Tables("Percepcion").Rows.Count = 0 Then
                        ' Indexing Tables by a name the XML did not contain returns Nothing, and
                        ' the check above relies on that.
                        For Each Row As DataRow In ComprobanteDataset.Tables("Percepcion").Rows
                            oBookRow = BookDataset.HeaderTable.NewRow
                            SetDatasetRowValues(oBookRow, Row, "P", ComprobanteDataset, Comprobante, BitacoraInfo)
                            ' Must run after SetDatasetRowValues, because the key is built from
                            ' the RFC, NumEmpleado and pay-period dates that were just copied in.
                            ' It only fills ClaveNomina while that column is DBNull.
                            CreateClaveNomina(oBookRow)
                            BookDataset.HeaderTable.Rows.Add(oBookRow)
                        Next
                    End If

                    '    + Deducciones.
                    If Not ComprobanteDataset.Tables("Deduccion") Is Nothing AndAlso Not ComprobanteDataset.Tables("Deduccion").Rows.Count = 0 Then
                        For Each Row As DataRow In ComprobanteDataset.Tables("Deduccion").Rows
                            oBookRow = BookDataset.HeaderTable.NewRow
                            SetDatasetRowValues(oBookRow, Row, "D", ComprobanteDataset, Comprobante, BitacoraInfo)
                            CreateClaveNomina(oBookRow)
                            BookDataset.HeaderTable.Rows.Add(oBookRow)
                        Next
                    End If

                    '    + Otras Incapacidades.
                    If Not ComprobanteDataset.Tables("Incapacidad") Is Nothing AndAlso Not ComprobanteDataset.Tables("Incapacidad").Rows.Count = 0 Then
                        For Each Row As DataRow In ComprobanteDataset.Tables("Incapacidad").Rows
                            oBookRow = BookDataset.HeaderTable.NewRow
                            SetDatasetRowValues(oBookRow, Row, "I", ComprobanteDataset, Comprobante, BitacoraInfo)
                            CreateClaveNomina(oBookRow)
                            BookDataset.HeaderTable.Rows.Add(oBookRow)
                        Next
                    End If

                    '    + Horas Extra.
                    If Not ComprobanteDataset.Tables("HorasExtra") Is Nothing AndAlso Not ComprobanteDataset.Tables("HorasExtra").Rows.Count = 0 Then
                        For Each Row As DataRow In ComprobanteDataset.Tables("HorasExtra").Rows
                            oBookRow = BookDataset.HeaderTable.NewRow
                            SetDatasetRowValues(oBookRow, Row, "H", ComprobanteDataset, Comprobante, BitacoraInfo)
                            CreateClaveNomina(oBookRow)
                            BookDataset.HeaderTable.Rows.Add(oBookRow)
                        Next
                    End If

                End If

                Return 1

            Catch ex As Exception
                Dim lo_BodyMessage As New StringBuilder
                lo_BodyMessage.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message + vbNewLine + ex.StackTrace))
                Throw New Exception(lo_BodyMessage.ToString)
            End Try

        End Function

        ''' <summary>
        ''' Fills a new book row from four sources: the receipt header, the receiver's address, the
        ''' first Nomina row, and the fields chosen by TipoMovimiento. Several columns always get
        ''' constant values, such as empty Serie, Sucursal 1, IvaImporte 0 and blank Email, CLABE
        ''' and Banco. Optional Nomina attributes are copied only when their column exists.
        ''' NumEmpleado, CURP, TipoRegimen, the three dates, NumDiasPagados and PeriodicidadPago are
        ''' read without that check, so a receipt lacking any of them raises an error.
        ''' </summary>
        Private Sub SetDatasetRowValues(ByRef Row As DataRow, ByVal RowConcepto As DataRow, ByVal TipoMovimiento As String, ByVal ComprobanteDataset As DataSet, ByVal Comprobante As Facturak.EntityObjects.cfdv3_2.Comprobante, ByVal BitacoraInfo As Satelites.ReciboNETCore.EntityLayer.CLS_BitacoraInfo)
            If Not Row Is Nothing Then
                Row("Version") = "2"
                Row("IdBitacora") = BitacoraInfo.Id

                Row("Serie") = System.String.Empty
                Row("Sucursal") = 1

                Row("Moneda") = Comprobante.Moneda
                ' A missing or zero exchange rate becomes 1: an empty TipoCambio gives
                ' GetDecimalValue 0, so the row gets 1, while "17.5" is stored as 17.5. IIf
                ' evaluates both branches, so the value is parsed twice.
                Row("TipoDeCambio") = IIf(Me.GetDecimalValue(Comprobante.TipoCambio) = 0, 1, Me.GetDecimalValue(Comprobante.TipoCambio))
                Row("NoControl") = Comprobante.folio
                Row("MetodoPago") = Comprobante.metodoDePago
                Row("CondicionesDePago") = Comprobante.condicionesDePago
                Row("FormaPago") = Comprobante.formaDePago

                Row("Rfc") = Comprobante.Receptor.rfc
                Row("RazonSocial") = Comprobante.Receptor.nombre
                ' When the receiver has no Domicilio element, the address columns keep their
                ' defaults.
                If Not Comprobante.Receptor.Domicilio Is Nothing Then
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
                    ' Only Rows(0) of Nomina is read, so every entry row of the receipt carries
                    ' the data of the first Nomina node.
                    Row("RegistroPatronal") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("RegistroPatronal"))
                End If
                Row("NumEmpleado") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("NumEmpleado"))
                Row("CURP") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("CURP"))
                Row("TipoRegimen") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("TipoRegimen"))
                If ComprobanteDataset.Tables("Nomina").Columns.Contains("NumSeguridadSocial") Then
                    Row("NumSeguridadSocial") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("NumSeguridadSocial"))
                End If
                Row("FechaPago") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("FechaPago"))
                Row("FechaInicialPago") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("FechaInicialPago"))
                Row("FechaFinalPago") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("FechaFinalPago"))
                Row("NumDiasPagados") = Me.GetDecimalValue(ComprobanteDataset.Tables("Nomina").Rows(0)("NumDiasPagados"))
                If ComprobanteDataset.Tables("Nomina").Columns.Contains("Departamento") Then
                    Row("Departamento") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("Departamento"))
                End If
                Row("CLABE") = ""
                Row("Banco") = ""
                If ComprobanteDataset.Tables("Nomina").Columns.Contains("FechaInicioRelLaboral") Then
                    Row("FechaInicioRelLaboral") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("FechaInicioRelLaboral"))
                End If
                Row("Antiguedad") = 0
                If ComprobanteDataset.Tables("Nomina").Columns.Contains("Puesto") Then
                    Row("Puesto") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("Puesto"))
                End If
                If ComprobanteDataset.Tables("Nomina").Columns.Contains("TipoContrato") Then
                    Row("TipoContrato") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("TipoContrato"))
                End If
                Row("TipoJornada") = ""
                Row("PeriodicidadPago") = Me.GetStringValue(ComprobanteDataset.Tables("Nomina").Rows(0)("PeriodicidadPago"))
                Row("RiesgoPuesto") = ""
                If ComprobanteDataset.Tables("Nomina").Columns.Contains("SalarioBaseCotApor") Then
                    Row("SalarioBaseCotApor") = Me.GetDecimalValue(ComprobanteDataset.Tables("Nomina").Rows(0)("SalarioBaseCotApor"))
                End If
                If ComprobanteDataset.Tables("Nomina").Columns.Contains("SalarioDiarioIntegrado") Then
                    Row("SalarioDiarioIntegrado") = Me.GetDecimalValue(ComprobanteDataset.Tables("Nomina").Rows(0)("SalarioDiarioIntegrado"))
                End If

                Row("TipoMovimiento") = TipoMovimiento

                ' These columns are zeroed first so that P and D rows hold 0 in them. The Select
                ' below overwrites only the columns belonging to its movement type.
                Row("DiasIncapacidad") = 0
                Row("DescuentoIncapacidad") = 0

                Row("DiasHorasExtra") = 0
                Row("TipoHorasExtra") = 0
                Row("HorasExtra") = 0
                Row("ImportePagadoHorasExtra") = 0

                Select Case TipoMovimiento
                    Case "P"
                        Row("Clave") = Me.GetStringValue(RowConcepto("Clave"))
                        Row("Concepto") = Me.GetStringValue(RowConcepto("Concepto"))
                        ' Amounts are copied as text, and the DataRow assignment converts them to
                        ' the column's type.
                        Row("ImporteGravado") = Me.GetStringValue(RowConcepto("ImporteGravado"))
                        Row("ImporteExento") = Me.GetStringValue(RowConcepto("ImporteExento"))
                        Row("TipoPercepcion_Deduccion") = Me.GetStringValue(RowConcepto("TipoPercepcion"))

                    Case "D"
                        Row("Clave") = Me.GetStringValue(RowConcepto("Clave"))
                        Row("Concepto") = Me.GetStringValue(RowConcepto("Concepto"))
                        Row("ImporteGravado") = Me.GetStringValue(RowConcepto("ImporteGravado"))
                        Row("ImporteExento") = Me.GetStringValue(RowConcepto("ImporteExento"))
                        Row("TipoPercepcion_Deduccion") = Me.GetStringValue(RowConcepto("TipoDeduccion"))

                    Case "I"
                        Row("TipoPercepcion_Deduccion") = Me.GetStringValue(RowConcepto("TipoIncapacidad"))
                        Row("DiasIncapacidad") = Me.GetDecimalValue(RowConcepto("DiasIncapacidad"))
                        Row("DescuentoIncapacidad") = Me.GetDecimalValue(RowConcepto("Descuento"))
                        Row("TipoIncapacidad") = Me.GetStringValue(RowConcepto("TipoIncapacidad"))
                    Case "H"
                        Row("TipoHorasExtra") = Me.GetStringValue(RowConcepto("TipoHoras"))
                        Row("HorasExtra") = Me.GetDecimalValue(RowConcepto("HorasExtra"))
                        Row("DiasHorasExtra") = Me.GetDecimalValue(RowConcepto("Dias"))
                        Row("ImportePagadoHorasExtra") = Me.GetDecimalValue(RowConcepto("ImportePagado"))
                End Select
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Returns an empty string for Nothing and the value's ToString text otherwise.
        ''' </summary>
        Private Function GetStringValue(ByVal Value As Object) As String
            If Value = Nothing Then
                Return System.String.Empty
            Else
                Return Value.ToString
            End If
        End Function

        ''' <summary>
        ''' Nothing becomes 0; any other value goes through Decimal.Parse with the current culture.
        ''' For example, "15" gives 15, while non-numeric text throws a FormatException that the
        ''' callers' Try blocks wrap.
        ''' </summary>
        Private Function GetDecimalValue(ByVal Value As Object) As Decimal
            If Value = Nothing Then
                Return 0
            Else
                Return Decimal.Parse(Value)
            End If
        End Function

#Region "Excel"

        ''' <summary>
        ''' Converts a spreadsheet table into a book. Returns Nothing when the table is Nothing or
        ''' empty, or when the bitacora save returns an Id of 0 or less. Each row with at least one
        ''' non-blank cell becomes a book row. Its cells are copied into the book columns of the
        ''' same name, and problems are gathered as text in the book row's ErrorMessage instead of
        ''' being thrown.
        ''' </summary>
        Private Function LoadExcelFile(ByRef dt As DataTable, ByVal FileName As String) As CLS_BookDataset

            Dim ColumnError As String = System.String.Empty
            ' Contador starts at 1 and is increased before each non-blank row is processed, so the
            ' first processed row is reported as number 2 in the error message.
            Dim Contador As Integer = 1

            Try

                If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then

                    ' Header names are normalized before any lookup by name, so a header such as
                    ' "Num Empleado" matches the book column NumEmpleado.
                    Me.SetAndVerifyColumnNameAtFileInput(dt)

                    Dim lo_BitacoraBAL As Satelites.ReciboNETCore.BusinessLayer.CLS_BitacoraBAL
                    Dim lo_ReciboBAL As Satelites.ReciboNETCore.BusinessLayer.CLS_ReciboBAL

                    lo_BitacoraBAL = New Satelites.ReciboNETCore.BusinessLayer.CLS_BitacoraBAL

                    lo_ReciboBAL = New Satelites.ReciboNETCore.BusinessLayer.CLS_ReciboBAL

                    ' The bitacora is saved from the whole table and the file name, and its Id is
                    ' stamped on every book row below.
                    Dim BitacoraId As Integer = lo_BitacoraBAL.Save(dt, FileName)

                    If BitacoraId > 0 Then
                        Dim oDatasetBook As New CLS_BookDataset("eRecibos", "1>2")

                        If Not dt.Columns.Contains("ErrorMessage") Then
                            ' The column is placed at ordinal 0 and starts as DBNull in every row.
                            ' validateFields appends its messages to this column on the input row.
                            dt.Columns.Add("ErrorMessage", GetType(String)).SetOrdinal(0)
                        End If

                        For Each Row As DataRow In dt.Rows
                            If Me.ValidateRow(Row) Then
                                Dim BookRow As DataRow = oDatasetBook.HeaderTable.NewRow
                                Contador = Contador + 1

                                ' Runs on the input row before copying, so a ClaveNomina it
                                ' computes is carried into the book like any other column. The
                                ' input table must therefore have ClaveNomina, RFC, NumEmpleado
                                ' and both pay-period date columns, or the wrapped exception ends
                                ' the load.
                                CreateClaveNomina(Row)

                                For Each Column As DataColumn In dt.Columns

                                    ColumnError = Column.ColumnName

                                    ' Columns named here may be blank without a message, along
                                    ' with any column whose name contains "Observaciones"
                                    ' (case-sensitive). The test compares upper-cased names, so
                                    ' entries must stay in upper case.
                                    Dim Camposdiccionario() As String = New String() {"PUESTO",
                                                                                     "MUNICIPIO",
                                                                                     "NOEXTERIOR",
                                                                                     "CONDICIONESDEPAGO",
                                                                                     "SERIE",
                                                                                     "SUCURSAL",
                                                                                     "TIPODECAMBIO",
                                                                                     "NOINTERIOR",
                                                                                     "REFERENCIA",
                                                                                     "LOCALIDAD",
                                                                                     "EMAIL",
                                                                                     "DEPARTAMENTO",
                                                                                     "CLABE",
                                                                                     "BANCO",
                                                                                     "TIPOPERCEPCION_DEDUCCION",
                                                                                     "CLAVE",
                                                                                     "CONCEPTO",
                                                                                     "IMPORTEGRAVADO",
                                                                                     "IMPORTEEXENTO",
                                                                                     "DIASINCAPACIDAD",
                                                                                     "TIPOINCAPACIDAD",
                                                                                     "DESCUENTOINCAPACIDAD",
                                                                                     "DIASHORASEXTRA",
                                                                                     "TIPOHORASEXTRA",
                                                                                     "HORASEXTRA",
                                                                                     "IMPORTEPAGADOHORASEXTRA",
                                                                                     "ERRORMESSAGE",
                                                                                     "CLAVENOMINA",
                                                                                     "COMPROBANTEID",
                                                                                     "COMPROBANTEBOOKID",
                                                                                     "REGISTROPATRONAL",
                                                                                     "NUMSEGURIDADSOCIAL"}
                                    Dim boolValidateField As Boolean = True
                                    ' A required cell that is DBNull or whitespace adds a message
                                    ' naming the column and the row's RFC. It also sets
                                    ' boolValidateField to False, which skips the catalog checks
                                    ' for that cell.
                                    If Not Camposdiccionario.Contains(Column.ColumnName.ToUpper) AndAlso Not Column.ColumnName.Contains("Observaciones") AndAlso (IsDBNull(Row(Column)) OrElse String.IsNullOrWhiteSpace(CStr(Row(Column)).ToString)) Then
                                        BookRow.Item("ErrorMessage") = String.Format("{0} (El valor de la columna {1} del RFC " & Row("RFC") & " esta vacio , verificar informacion.)", BookRow.Item("ErrorMessage"), Column)
                                        boolValidateField = False
                                    End If

                                    ' Only columns that also exist in the book and hold a non-null
                                    ' value are copied. The others fall to the ElseIf, which maps
                                    ' FormaDePago and MetodoDePago to the book's FormaPago and
                                    ' MetodoPago and ignores everything else.
                                    If BookRow.Table.Columns.Contains(Column.ColumnName) AndAlso Not IsDBNull(Row(Column.ColumnName)) Then

                                        If boolValidateField Then

                                            ' validateFields appends to the input row's
                                            ' ErrorMessage. Recording the previous length lets
                                            ' only the new suffix be copied: if the previous text
                                            ' is "" (DBNull gives "") and a CURP message is added,
                                            ' the whole message moves to the book row.
                                            Dim strErrorPrevio As String = Row("ErrorMessage").ToString
                                            validateFields(Row, Column.ColumnName)
                                            If Row("ErrorMessage").ToString.Length > strErrorPrevio.Length Then
                                                BookRow.Item("ErrorMessage") = String.Format("{0}{1}", BookRow.Item("ErrorMessage"), Row("ErrorMessage").ToString.Substring(strErrorPrevio.Length))
                                            End If

                                        End If

                                        ' The value read here is the one after validateFields, so
                                        ' padded codes such as Clave "7" → "007" are what reach
                                        ' the book.
                                        If Not String.IsNullOrWhiteSpace(Row(Column.ColumnName).Trim) Then
                                            Dim strValue As String = String.Empty

                                            If GetType(String).Equals(BookRow.Table.Columns(Column.ColumnName).DataType) Then
                                                ' Text columns pass through
                                                ' CLS_RegEx.CleanDiacritics with the given character
                                                ' pattern. Values for other column types are taken
                                                ' as they are, then parsed with
                                                ' CLS_DateTime.ParseExact for Date columns or
                                                ' trimmed for the rest.
                                                strValue = CLS_RegEx.CleanDiacritics(Row(Column.ColumnName), "[&^_@|a-zA-Z0-9 ,./-]")
                                            Else
                                                strValue = Row(Column.ColumnName)
                                            End If

                                            If GetType(Date).Equals(BookRow.Table.Columns(Column.ColumnName).DataType) Then
                                                BookRow(Column.ColumnName) = CLS_DateTime.ParseExact(strValue)
                                            Else
                                                BookRow(Column.ColumnName) = strValue.Trim
                                            End If
                                        End If
                                    ElseIf Not IsDBNull(Row(Column.ColumnName)) Then
                                        Select Case Column.ColumnName.ToUpper
                                            Case "FORMADEPAGO"
                                                BookRow.Item("FormaPago") = Row(Column.ColumnName)

                                            Case "METODODEPAGO"
                                                BookRow.Item("MetodoPago") = Row(Column.ColumnName)

                                            Case Else
                                                ' Skips to the next column, leaving the book cell
                                                ' unset.
                                                Continue For
                                        End Select
                                    End If

                                Next

                                ' Set after the column loop, so input columns with these names
                                ' cannot override the version or the bitacora Id.
                                BookRow("Version") = "2"
                                BookRow("IdBitacora") = BitacoraId

                                oDatasetBook.HeaderTable.Rows.Add(BookRow)
                            End If
                        Next

                        Return oDatasetBook
                    End If
                End If

                Return Nothing

            Catch ex As Exception

                Dim lo_BodyMessage As New StringBuilder
                lo_BodyMessage.AppendLine(String.Format("Favor de verificar la informacion de la columna {0} del registro numero {1}{2}", ColumnError, Contador, vbNewLine))
                lo_BodyMessage.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message + vbNewLine + ex.StackTrace))
                ' The message names the last column touched and the row counter, which points the
                ' user to the failing cell.
                Throw New Exception(lo_BodyMessage.ToString)

            End Try

        End Function

        ''' <summary>
        ''' Builds the key RFC + NumEmpleado + start date as yyyyMMdd + end date as yyyyMMdd, with
        ''' no separators, and only when ClaveNomina is still DBNull. Rows of the same employee and
        ''' period therefore share one key. Every failure is rethrown with an "Error al tratar de
        ''' crear ClaveNomina" prefix.
        ''' </summary>
        Private Sub CreateClaveNomina(ByVal Row As DataRow)
            Try
                If IsDBNull(Row("ClaveNomina")) Then
                    Dim dtFechaInicialPago As Date
                    Dim dtFechaFinalPago As Date
                    Dim ClaveNomina As String

                    Try
                        ' The text is converted to Date under the current culture. If that fails,
                        ' the message lists the formats CLS_DateTime reports, and the outer Catch
                        ' then wraps it once more.
                        dtFechaInicialPago = Row("FechaInicialPago").ToString
                        dtFechaFinalPago = Row("FechaFinalPago").ToString
                    Catch ex As Exception
                        Dim CurrentDateForamt As String = CLS_DateTime.GetCurrentDateFormats()
                        Throw New Exception("Favor de verificar los campos FechaFinalPago y FechaInicialPago el formato esperado es el siguiente : " & CurrentDateForamt & " ")
                    End Try

                    ClaveNomina = Row("RFC") + Row("NumEmpleado") + dtFechaInicialPago.ToString("yyyyMMdd") + dtFechaFinalPago.ToString("yyyyMMdd")

                    Row("ClaveNomina") = ClaveNomina.Trim
                End If

            Catch ex As Exception
                Throw New Exception(String.Format("Error al tratar de crear ClaveNomina : {0} ", ex.Message))
            End Try
        End Sub

#End Region

#Region "Validations"

        ''' <summary>
        ''' Normalizes or checks one cell, chosen by the upper-cased column name; names not listed
        ''' here do nothing. Codes for Banco, Clave and TipoPercepcion_Deduccion, and valid
        ''' TipoRegimen and RiesgoPuesto codes, are zero-padded to three characters. A failed check
        ''' appends a message to ErrorMessage unless that exact text is already there, so repeated
        ''' calls add nothing.
        ''' </summary>
        Public Sub validateFields(ByRef Row As DataRow, ByVal ColumnName As String)

            Dim ColumnText As String = ColumnName.Trim.ToUpper
            Dim strError As String

            Select Case ColumnText

                Case "TIPOHORASEXTRA"

                    ' DOBLES and TRIPLES in any letter case become "Dobles" and "Triples"; other
                    ' values stay unchanged.
                    Select Case Row(ColumnName).toUpper.Trim
                        Case "DOBLES"
                            Row("TIPOHORASEXTRA") = "Dobles"
                        Case "TRIPLES"
                            Row("TIPOHORASEXTRA") = "Triples"
                    End Select

                Case "TIPOREGIMEN"
                    ' TipoRegimen and RiesgoPuesto are checked against the catalog before padding,
                    ' while Banco and TipoPercepcion_Deduccion are padded first. So "2" is looked
                    ' up as "2" here but as "002" for Banco.
                    If Satelites.ReciboNETCore.CatalogosNomina.CLS_Catalogos.CLS_TipoRegimen.VerifyCode(Row("TipoRegimen")) Then
                        Row("TipoRegimen") = validateFields(Row("TipoRegimen"))
                    Else
                        strError = "Verificar el campo TipoRegimen del RFC " & Row("RFC") & " el valor " & Row("TipoRegimen") & " no existe en el catalogo de TipoRegimen. "
                        ' ErrorMessage starts as DBNull, so the first message is assigned and
                        ' later ones are appended.
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = strError
                        ElseIf Not Row("ErrorMessage").Contains(strError) Then
                            Row("ErrorMessage") += strError
                        End If
                    End If

                Case "BANCO"
                    If Not String.IsNullOrWhiteSpace(Row("Banco")) Then
                        Row("Banco") = validateFields(Row("Banco"))

                        If Not CatalogosNomina.CLS_Catalogos.CLS_Bancos.VerifyCode(Row("Banco")) Then
                            strError = "Verificar el campo Banco del RFC " & Row("RFC") & " el valor " & Row("Banco") & " no existe en el catalogo de bancos. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = strError
                            ElseIf Not Row("ErrorMessage").Contains(strError) Then
                                Row("ErrorMessage") += strError
                            End If
                        End If
                    End If

                Case "RIESGOPUESTO"
                    If Satelites.ReciboNETCore.CatalogosNomina.CLS_Catalogos.CLS_RiesgoPuesto.VerifyCode(Row("RiesgoPuesto")) Then
                        Row("RiesgoPuesto") = validateFields(Row("RiesgoPuesto"))
                    Else
                        strError = "Verificar el campo RiesgoPuesto del RFC " & Row("RFC") & " el valor " & Row("RiesgoPuesto") & " no existe en el catalogo de RiesgoPuesto. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = strError
                        ElseIf Not Row("ErrorMessage").Contains(strError) Then
                            Row("ErrorMessage") += strError
                        End If
                    End If

                Case "TIPOPERCEPCION_DEDUCCION"
                    If Not Row("TIPOMOVIMIENTO") = "I" AndAlso Not Row("TIPOMOVIMIENTO") = "H" Then

                        Row("TipoPercepcion_Deduccion") = validateFields(Row("TipoPercepcion_Deduccion"))

                        If Not Satelites.ReciboNETCore.CatalogosNomina.CLS_Catalogos.CLS_TipoPercepcion_Deduccion.VerifyCode(Row("TipoPercepcion_Deduccion")) Then
                            strError = "Verificar el campo TipoPercepcion_Deduccion del RFC " & Row("RFC") & " el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoPercepcion_Deduccion. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = strError
                            ElseIf Not Row("ErrorMessage").Contains(strError) Then
                                Row("ErrorMessage") += strError
                            End If
                        End If
                    End If

                Case "CLABE"
                    ' A non-blank CLABE must be exactly 18 characters after trimming and removing
                    ' carriage returns; a blank CLABE passes.
                    If Not IsDBNull(Row("CLABE")) AndAlso Not String.IsNullOrWhiteSpace(Row("CLABE")) AndAlso Not Row("CLABE").Trim.Replace(vbCr, "").Length = 18 Then
                        strError = "Verificar el campo CLABE del RFC " & Row("RFC") & " el valor " & Row("CLABE") & " no es valido. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = strError
                        ElseIf Not Row("ErrorMessage").Contains(strError) Then
                            Row("ErrorMessage") += strError
                        End If
                    End If

                Case "CLAVE"
                    Row("Clave") = validateFields(Row("Clave"))

                Case "CURP"
                    ' A non-blank CURP must be 18 characters after trimming; a blank CURP passes.
                    If Not IsDBNull(Row("CURP")) AndAlso Not String.IsNullOrWhiteSpace(Row("CURP")) AndAlso Not Row("CURP").Trim.Length = 18 Then
                        strError = "Verificar el campo CURP del RFC " & Row("RFC") & " el valor " & Row("CURP") & " no es valido o verificar la longitud, debe ser de 18 caracteres. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = strError
                        ElseIf Not Row("ErrorMessage").Contains(strError) Then
                            Row("ErrorMessage") += strError
                        End If
                    End If

                Case "RFC"
                    ' A non-blank RFC must be exactly 13 characters, and here the length is taken
                    ' without trimming.
                    If Not IsDBNull(Row("RFC")) AndAlso Not String.IsNullOrWhiteSpace(Row("RFC")) AndAlso Not Row("RFC").Length = 13 Then
                        strError = "Verificar el campo RFC del RFC " & Row("RFC") & " el valor " & Row("RFC") & " no es valido o verificar la longitud, debe ser de 13 caracteres. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = strError
                        ElseIf Not Row("ErrorMessage").Contains(strError) Then
                            Row("ErrorMessage") += strError
                        End If
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Left-pads the trimmed text with zeros to at least three characters: "7" → "007", "12" →
        ''' "012", while "1234" is returned unchanged.
        ''' </summary>
        Private Function validateFields(ByVal RowValue As Object) As String
            Dim strValue As String = String.Empty
            strValue = RowValue.ToString.Trim

            If strValue.Length < 3 Then
                Do While strValue.Length < 3
                    strValue = String.Format("0{0}", strValue)
                Loop
            End If

            Return strValue
        End Function

        ''' <summary>
        ''' Returns True at the first cell that is neither DBNull nor whitespace. A row where every
        ''' cell is blank returns False and is skipped by LoadExcelFile.
        ''' </summary>
        Private Function ValidateRow(ByVal row As DataRow) As Boolean
            For Each Column As DataColumn In row.Table.Columns
                If Not IsDBNull(row(Column)) AndAlso Not String.IsNullOrWhiteSpace(row(Column)) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Columns are renamed in place. Turning Ü/ü into U/u and removing spaces can make two
        ''' headers collide, and the DataColumnCollection then refuses the duplicate name.
        ''' </summary>
        Private Sub SetAndVerifyColumnNameAtFileInput(ByRef dt As DataTable)
            For Each Column As DataColumn In dt.Columns
                Column.ColumnName = Column.ColumnName.Replace("Ü", "U")
                Column.ColumnName = Column.ColumnName.Replace("ü", "u")
                ' Se agrego esta validacion porque se genera el recibo con el nombre convertido, por ejemplo CURP.
                Column.ColumnName = Column.ColumnName.Replace(" ", "")
            Next
        End Sub

#End Region

    End Class
End Namespace
