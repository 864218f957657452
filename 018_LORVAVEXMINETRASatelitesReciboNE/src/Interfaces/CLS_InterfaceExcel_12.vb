' Checks and loads a spreadsheet of per-employee payment lines into a CLS_BookDataset, and saves
' that dataset later through SaveDocument. ImportDocument reads the first sheet, compares the
' issuer RFC with the company's, appends working columns and passes the table to LoadExcelFile.
' LoadExcelFile normalizes the headers, logs the batch, then builds one header row for each
' non-blank sheet row. For each such row it first builds ClaveNomina, then checks every column for
' emptiness, lets validateFields pad, reformat and cross-check it, and copies the cleaned value
' into the header row. Rule breaks are collected as text in ErrorMessage and do not stop the load,
' while parse or lookup failures are rethrown with the row counter and column name. The catalog
' objects live in fields and are reused across rows and across files imported by the same
' instance.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace Interfaces
    ''' <summary>
    ''' Apart from the date pattern, the only state is the set of catalog objects, which stay alive
    ''' between calls to ImportDocument. An instance can therefore import several files one after
    ''' another and reuse whatever catalogs the earlier files caused to be created.
    ''' </summary>
    Public Class CLS_InterfaceExcel_12

        ''' <summary>
        ''' Catalog objects start as Nothing and are created on first use in validateFields. They
        ''' are then reused for every later row of this instance.
        ''' </summary>
        Private SatBancosBAL As CLS_SATBancosBAL
        Private SatEstadosBAL As CLS_SATEstadosBAL
        Private SatOrigenRecursoBAL As CLS_SATOrigenRecursoBAL
        Private SatPeriodicidadPagoBAL As CLS_SATPeriodicidadPagoBAL
        Private SatRiesgoPuestoBAL As CLS_SATRiesgoPuestoBAL
        Private SatTipoContratoBAL As CLS_SATTipoContratoBAL
        ''' <summary>
        ''' The deduction and perception catalogs both check the single column
        ''' TipoPercepcion_Deduccion. validateFields picks one of them from the row's
        ''' TipoMovimiento, so for a given row at most one of the two is consulted.
        ''' </summary>
        Private SatTipoDeduccionBAL As CLS_SATTipoDeduccionBAL
        Private SatTipoPercepcionBAL As CLS_SATTipoPercepcionBAL
        ''' <summary>
        ''' The field name mentions extra hours, but it holds a CLS_SATTipoHorasBAL. Only the
        ''' TIPOHORASEXTRA case uses it, and only for rows whose movement is H.
        ''' </summary>
        Private SatTipoHorasExtraBAL As CLS_SATTipoHorasBAL
        Private SatTipoIncapacidadBAL As CLS_SATTipoIncapacidadBAL
        Private SatTipoJornadaBAL As CLS_SATTipoJornadaBAL
        Private SatTipoOtroPagoBAL As CLS_SATTipoOtroPagoBAL
        Private SatTipoNominaBAL As CLS_SATTipoNominaBAL
        Private SatTipoRegimenBAL As CLS_SATTipoRegimenBAL

        ''' <summary>
        ''' Matches dd/MM/yyyy or dd-MM-yyyy. The \2 backreference forces the same separator in both
        ''' places, so "15/03/2024" matches and "15/03-2024" does not. Day and month need two
        ''' digits, so "5/3/2024" fails. The pattern checks only the shape; "31/02/2024" passes it.
        ''' </summary>
        Private Exp As String = "^([0-2][0-9]|3[0-1])(\/|-)(0[1-9]|1[0-2])\2(\d{4})$"

#Region "Method"

        ''' <summary>
        ''' Reads only the first table of the workbook. If EMISORRFC exists, its first-row value
        ''' must equal the company RFC exactly, with no trimming or case folding.
        ''' </summary>
        Public Sub ImportDocument(ByVal ExcelPath As String, ByRef BookDataSet As CLS_BookDataset)
            Try
                ' The company data is fetched before the file is opened. A failure here ends the
                ' import before any sheet is read, and the outer catch rethrows it as a message.
                Dim DatosEmpresaBal As New DefaultBooks.CLS_CompaniaBAL
                Dim DatosEmpresa As DefaultBooks.CLS_CompaniaInfo = DatosEmpresaBal.GetCompaniaInfo()

                Dim DataSet As DataSet = CLS_Excel.GetExcelData(ExcelPath)

                ' If GetExcelData returns a DataSet with no tables, Tables(0) throws and the catch
                ' turns that into a plain message exception. Any sheets after the first are never
                ' looked at.
                Dim dt As DataTable = DataSet.Tables(0)

                ' Columns.Contains ignores case, so a header typed as EmisorRfc also triggers this
                ' check. The check runs before SetAndVerifyColumnNameAtFileInput removes spaces,
                ' so a header typed as "EMISOR RFC" is not recognized here and no company check
                ' happens.
                If dt.Columns.Contains("EMISORRFC") Then
                    ' An empty sheet makes Rows(0) throw here.
                    If Not String.IsNullOrWhiteSpace(dt.Rows(0).Item("EMISORRFC").ToString) Then
                        ' Only the first data row is compared, so later rows may carry any issuer
                        ' value. The comparison is between the company Rfc and the raw cell
                        ' object. A cell read with a type other than the company value's type does
                        ' not count as equal.
                        If Not Object.Equals(DatosEmpresa.Rfc, dt.Rows(0).Item("EMISORRFC")) Then
                            ' The mismatch is thrown before the working columns are added and
                            ' before the batch is logged. A file for another company therefore
                            ' leaves no log entry and no header rows.
                            Throw New Exception("No corresponde a datos de la Empresa")
                        End If
                    End If
                End If

                ' These working columns are added before loading. A sheet that already has one of
                ' these names makes Add throw.
                Dim NewColumn As DataColumn
                NewColumn = New DataColumn("ClaveNomina")
                ' Columns.Add appends at the end, so the four working columns come after every
                ' sheet column in LoadExcelFile's column loop. Because of that, by the time the
                ' loop reaches ErrorMessage, validateFields has already written all of its
                ' messages for that row.
                dt.Columns.Add(NewColumn)

                NewColumn = New DataColumn("ErrorMessage")
                ' ErrorMessage starts as DBNull in every row. validateFields relies on that to
                ' assign its first message and append the later ones.
                dt.Columns.Add(NewColumn)

                NewColumn = New DataColumn("ComprobanteId")
                ' ComprobanteId and ComprobanteBookId are added empty, and this code never fills
                ' them. Both are on the optional list in LoadExcelFile, so their emptiness raises
                ' no message.
                dt.Columns.Add(NewColumn)

                NewColumn = New DataColumn("ComprobanteBookId")
                dt.Columns.Add(NewColumn)

                ' BookDataSet is set to Nothing when LoadExcelFile finds no rows or the batch log
                ' returns no id.
                BookDataSet = LoadExcelFile(dt, ExcelPath)

            Catch ex As Exception
                ' Callers receive only the message text, without the original exception type or
                ' stack.
                Throw New Exception(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Update is called on whatever dataset the caller passes in. Passing the Nothing that
        ''' ImportDocument can leave in BookDataSet makes the call fail, and that failure is
        ''' rethrown with its stack trace.
        ''' </summary>
        Public Sub SaveDocument(ByRef BookDataSet As CLS_BookDataset)
            Try
                BookDataSet.Update()
            Catch ex As Exception
                ' The stack trace is appended to the message here, unlike ImportDocument.
                Throw New Exception(ex.Message & vbNewLine & ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when the table is Nothing or empty, or when the batch log returns an id
        ''' of 0 or less.
        ''' </summary>
        Private Function LoadExcelFile(ByRef dt As DataTable, FileName As String) As CLS_BookDataset
            ' ColumnName and contador are declared outside the Try so the catch can report where
            ' processing stopped. ColumnName stays empty until the first column of the first
            ' non-blank row is reached.
            Dim ColumnName As String = String.Empty
            Dim contador As Integer = 1
            Dim BitacoraBal As CLS_BitacoraBAL, BitacoraId As Integer
            Dim ReciboBal As CLS_ReciboBAL
            Try
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Headers must be normalized before any lookup by name, such as "NumEmpleado"
                    ' or "CuentaBancaria", and before BitacoraBal.Save receives the table. A
                    ' header typed as "Num Empleado" only becomes "NumEmpleado" here.
                    SetAndVerifyColumnNameAtFileInput(dt)
                    BitacoraBal = New CLS_BitacoraBAL()
                    ReciboBal = New CLS_ReciboBAL()
                    ' The batch is logged once, with the normalized table and the file path,
                    ' before any row is validated. A batch is therefore recorded even when every
                    ' row later gains error messages. The returned id is stamped on each header
                    ' row.
                    BitacoraId = BitacoraBal.Save(dt, FileName)

                    If BitacoraId > 0 Then
                        ' Only HeaderTable of the new dataset is filled here. It receives one row
                        ' for each sheet row that ValidateRow accepts.
                        Dim BookDataSet As New CLS_BookDataset("eRecibos", "1>2")

                        For Each row As DataRow In dt.Rows
                            ' The counter starts at 1 and advances before each row, blank or not,
                            ' so the first row reports 2.
                            contador += 1
                            ' Rows with no non-blank cell are skipped entirely: no header row and
                            ' no ClaveNomina.
                            If ValidateRow(row) Then
                                Dim newRow As DataRow
                                ' NewRow gives a detached row with the header table's schema. It
                                ' joins the table only after the column loop finishes, so an
                                ' exception in the middle of a row leaves no partial row in
                                ' HeaderTable.
                                newRow = BookDataSet.HeaderTable.NewRow()
                                ' CreateClaveNomina runs before the column loop, so it parses
                                ' FechaInicialPago and FechaFinalPago as they came from the sheet.
                                ' validateFields rewrites those columns to yyyy-MM-dd later in the
                                ' loop.
                                CreateClaveNomina(row)
                                ' Columns are visited in sheet order, followed by the four working
                                ' columns. Several validateFields cases read or rewrite other
                                ' columns of the same row, so whether a sibling value is already
                                ' padded or reformatted depends on which column came first in the
                                ' sheet.
                                For Each column As DataColumn In dt.Columns
                                    ' Set before any other work on the column, so the catch names
                                    ' this column if a later step throws.
                                    ColumnName = column.ColumnName
                                    ' Columns named in this uppercase list may be empty. Every
                                    ' other column, except names containing "Observaciones", is
                                    ' required for each row.
                                    Dim fields As String() = {"NOCONTROL", "EMISORCURP", "CALLE", "NOEXTERIOR", "COLONIA", "MUNICIPIO", "ESTADO", "PAIS", "CODIGOPOSTAL", "PUESTO", "CONDICIONESDEPAGO", "SERIE", "SUCURSAL", "TIPODECAMBIO", "NOINTERIOR", "REFERENCIA", "LOCALIDAD", "EMAIL", "DEPARTAMENTO", "CLABE", "BANCO", "CUENTABANCARIA", "TIPOPERCEPCION_DEDUCCION", "CLAVE", "CONCEPTO", "IMPORTEGRAVADO", "IMPORTEEXENTO", "DIASINCAPACIDAD", "TIPOINCAPACIDAD", "DESCUENTOINCAPACIDAD", "DIASHORASEXTRA", "TIPOHORASEXTRA", "HORASEXTRA", "IMPORTEPAGADOHORASEXTRA", "ERRORMESSAGE", "CLAVENOMINA", "COMPROBANTEID", "COMPROBANTEBOOKID", "REGISTROPATRONAL", "NUMSEGURIDADSOCIAL", "ESPIRIT_EMPRESA", "ESPIRIT_SUCURSAL", "ESPIRIT_PERIODO", "ESPIRIT_TIPONOMINA", "RfcPatronOrigen".ToUpper, "OrigenRecurso".ToUpper, "MontoRecursoPropio".ToUpper, "SubRFCLabora".ToUpper, "SubPorcentajeTiempo".ToUpper, "AccionValorMercado".ToUpper, "AccionPrecioAlOtorgarse".ToUpper, "JubTotalPagado".ToUpper, "JubTotalParcialidad".ToUpper, "JubMontoDiario".ToUpper, "JubIngresoAcumulable".ToUpper, "JubIngresoNoAcumulable".ToUpper, "SepTotalPagado".ToUpper, "SepNumAniosServicio".ToUpper, "SepUltimoSueldoMensOrd".ToUpper, "SepIngresoAcumulable".ToUpper, "SepIngresoNoAcumulable".ToUpper, "TipoOtroPago".ToUpper, "OtroPagoClave".ToUpper, "OtroPagoConcepto".ToUpper, "OtroPagoImporte".ToUpper, "OtroPagoSubsidioCausado".ToUpper, "CompensacionSaldoAFavor".ToUpper, "CompensacionAnio".ToUpper, "CompensacionRemanenteSalFav".ToUpper, "TipoRelacion".ToUpper, "UUID".ToUpper, "FechaInicioRelLaboral".ToUpper, "SUELDO_DIARIO".ToUpper, "Antiguedad".ToUpper}
                                    ' visible is True for every column at first. Only the
                                    ' emptiness check below clears it. An optional column
                                    ' therefore reaches validateFields whenever the header table
                                    ' has it and the cell is not DBNull, even if the text is
                                    ' blank.
                                    Dim visible As Boolean = True

                                    ' String.Contains is case-sensitive, so only the exact
                                    ' spelling "Observaciones" exempts a column.
                                    If Not fields.Contains(column.ColumnName.ToUpper) AndAlso Not column.ColumnName.Contains("Observaciones") Then
                                        ' A cell made only of spaces counts as empty. The message
                                        ' reads row("NumEmpleado"), so a sheet without that column
                                        ' throws here, and the catch reports the column being
                                        ' checked rather than NumEmpleado.
                                        If IsDBNull(row(column)) OrElse String.IsNullOrWhiteSpace(row(column).ToString) Then
                                            ' Empty-column messages accumulate on the header row.
                                            ' validateFields writes its messages to the source
                                            ' row's ErrorMessage instead.
                                            newRow("ErrorMessage") = String.Format("{0} (El valor de la columna {1} del NumEmpleado [" & row("NumEmpleado") & "] esta vacio , verificar informacion.)", newRow("ErrorMessage"), column)
                                            ' A column flagged empty is not passed to
                                            ' validateFields.
                                            visible = False
                                        End If
                                    End If

                                    ' DataColumnCollection.Contains ignores case. Only sheet
                                    ' columns that also exist in the header table are validated
                                    ' and copied. DBNull cells are not copied, and only Banco,
                                    ' TipoRelacion and UUID are validated when DBNull.
                                    If newRow.Table.Columns.Contains(column.ColumnName) AndAlso Not IsDBNull(row(column.ColumnName)) Then

                                        ' A blank required cell skips validateFields. Its value is
                                        ' not copied either, because the blank test below also
                                        ' fails for it, so the header column keeps its default.
                                        If visible Then
                                            ' Validation runs before the copy, so the header row
                                            ' receives the normalized value, for example a padded
                                            ' code or a yyyy-MM-dd date.
                                            validateFields(row, column.ColumnName)
                                        End If
                                        ' This test runs after validateFields, so it sees the
                                        ' value as validation left it. Blank text is not copied,
                                        ' and the header row keeps its default value for that
                                        ' column.
                                        If Not String.IsNullOrWhiteSpace(row(column.ColumnName).Trim) Then
                                            Dim ColumnValue As String = String.Empty

                                            ' The declared type of the target column decides the
                                            ' treatment. String columns are stripped of characters
                                            ' outside the allowed set, while columns of any other
                                            ' type receive the cell value without cleaning.
                                            If GetType(String).Equals(newRow.Table.Columns(column.ColumnName).DataType) Then
                                                ' The pattern matches every character except
                                                ' underscore, @, &, |, ASCII letters, digits, space,
                                                ' comma, period, slash and hyphen.
                                                ColumnValue = CLS_RegEx.CleanDiacritics(row(column.ColumnName), "[^_@&|a-zA-Z0-9 ,./-]").Trim()
                                            Else
                                                ' Assigning the cell object to a String converts it
                                                ' by VB rules. For example, a numeric cell holding
                                                ' 1500 becomes "1500" before it is stored or parsed
                                                ' below.
                                                ColumnValue = row(column.ColumnName)
                                            End If

                                            ' This is a separate If from the cleaning step. A
                                            ' DateTime header column therefore always goes through
                                            ' ParseExact, whether its text came from the cleaned
                                            ' branch or the raw branch above.
                                            If GetType(System.DateTime).Equals(newRow.Table.Columns(column.ColumnName).DataType) Then
                                                ' Receives the value as validateFields left it. For
                                                ' date columns that is yyyy-MM-dd, e.g.
                                                ' "2024-03-15".
                                                newRow(column.ColumnName) = CLS_DateTime.ParseExact(ColumnValue)
                                            ElseIf column.ColumnName.ToUpper = "ERRORMESSAGE" AndAlso Not IsDBNull(newRow(column.ColumnName)) Then
                                                ' The header row's ErrorMessage already holds the
                                                ' empty-column messages. The sheet row's
                                                ' ErrorMessage, which holds what validateFields
                                                ' wrote, is appended after a space, so both kinds of
                                                ' message end up in one field.
                                                newRow(column.ColumnName) = String.Format("{0} {1}", newRow(column.ColumnName), ColumnValue.Trim)
                                            Else
                                                ' All other columns are stored trimmed, whatever
                                                ' text validateFields left in the sheet row.
                                                newRow(column.ColumnName) = ColumnValue.Trim
                                            End If
                                        End If
                                    Else
                                        ' The Else branch covers two cases: the header table has
                                        ' no such column, or the cell is DBNull. This test
                                        ' separates them, so the renaming below applies only to
                                        ' non-DBNull cells.
                                        If Not IsDBNull(row(column.ColumnName)) Then
                                            ' The header table names these FormaPago and
                                            ' MetodoPago, so the sheet values are copied raw,
                                            ' without cleaning or validation.
                                            Select Case column.ColumnName.ToUpper
                                                ' Sheet headers FormaDePago and MetodoDePago have no
                                                ' column of the same name in the header table. They
                                                ' are mapped here by name, and the cell object is
                                                ' copied without trimming.
                                                Case "FORMADEPAGO"
                                                    newRow("FormaPago") = row(column.ColumnName)
                                                    Continue For
                                                Case "METODODEPAGO"
                                                    newRow("MetodoPago") = row(column.ColumnName)
                                            End Select
                                        ElseIf newRow.Table.Columns.Contains(column.ColumnName) AndAlso ((column.ColumnName.ToUpper = "BANCO" AndAlso dt.Columns.Contains("CuentaBancaria")) OrElse ({"TIPORELACION", "UUID"}.Contains(column.ColumnName.ToUpper) AndAlso dt.Columns.Contains("TipoRelacion") AndAlso dt.Columns.Contains("UUID"))) Then
                                            ' This is the DBNull path. Banco is checked when
                                            ' CuentaBancaria exists, so an account with no bank
                                            ' key is still reported. TipoRelacion and UUID are
                                            ' checked when both columns exist, so one filled
                                            ' without the other is reported even when this cell is
                                            ' empty.
                                            validateFields(row, column.ColumnName)
                                        End If
                                    End If
                                Next
                                ' Set after the column copy, so sheet columns with these names are
                                ' overwritten. IdBitacora ties every header row to the logged
                                ' batch.
                                newRow("Version") = "2"
                                newRow("IdBitacora") = BitacoraId

                                ' Any constraint the header table defines is enforced here, after
                                ' the column loop. If adding the row fails, the catch reports the
                                ' last column processed rather than a specific cell.
                                BookDataSet.HeaderTable.Rows.Add(newRow)

                            End If
                        Next
                        ' Rows that carry error messages are still returned. The import does not
                        ' stop on validation messages, so the caller must read ErrorMessage.
                        Return BookDataSet
                    End If
                End If

                Return Nothing
            Catch ex As Exception
                ' ColumnName holds the column being processed when the failure occurred. It is the
                ' last column if the failure came after the loop, and empty if it came before, for
                ' example in BitacoraBal.Save.
                Dim sb As New Text.StringBuilder
                ' The message carries the row counter, the column, the original message and its
                ' stack. ImportDocument wraps this once more and keeps only the text, so this
                ' string is what the caller finally sees.
                sb.AppendLine(String.Format("Favor de verificar la informacion de la columna {0} del registro numero {1}{2}", ColumnName, contador, vbNewLine))
                sb.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message & vbNewLine & ex.StackTrace))
                Throw New Exception(sb.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Builds RFC + NumEmpleado + start date + end date (both yyyyMMdd) + ConceptoPago. For
        ''' example, "ABCD800101XY1", "25", 01/03/2024, 15/03/2024 and "Q1" give
        ''' "ABCD800101XY1252024030120240315Q1". An existing value is kept.
        ''' </summary>
        Private Sub CreateClaveNomina(ByVal Row As DataRow)

            Dim OFechaInicial As DateTime
            Dim OFechaFinal As DateTime
            Dim ClaveNomina As String

            Try


                ' The DBNull test needs a ClaveNomina column. ImportDocument adds it before
                ' LoadExcelFile runs, so on a first import it is DBNull for every row.
                If IsDBNull(Row("ClaveNomina")) Then

                    Try
                        ' ParseExact receives the raw cells before validateFields has rewritten
                        ' them, so it has to accept the sheet's own date format. FechaFinalPago is
                        ' parsed first, so a bad end date is reported before a bad start date.
                        OFechaFinal = CLS_DateTime.ParseExact(Row("FechaFinalPago"))
                        OFechaInicial = CLS_DateTime.ParseExact(Row("FechaInicialPago"))
                    Catch ex As Exception
                        ' The parse error is replaced by a message listing the accepted formats.
                        ' The outer catch then prefixes it with the ClaveNomina context.
                        Dim Formats = CLS_DateTime.GetCurrentDateFormats()
                        Throw New Exception("Favor de verificar los campos FechaFinalPago y FechaInicialPago el formato esperado es el siguiente : " & Formats & " ")
                    End Try

                    ' The parts are joined with no separators, so the key's layout depends on how
                    ' wide the RFC and employee number are. ConceptoPago goes through ToString, so
                    ' a DBNull concept adds nothing to the key.
                    ClaveNomina = Row("RFC") + Row("NumEmpleado") + OFechaInicial.ToString("yyyyMMdd") + OFechaFinal.ToString("yyyyMMdd") + Row("ConceptoPago").ToString
                    ' Only the whole key is trimmed. Leading spaces of the RFC and trailing spaces
                    ' of the concept are removed, but spaces around the employee number stay
                    ' inside the key.
                    Row("ClaveNomina") = ClaveNomina.Trim

                End If

            Catch ex As Exception
                Throw New Exception(String.Format("Error al tratar de crear ClaveNomina : {0} ", ex.Message))
            End Try

        End Sub

        ''' <summary>
        ''' Dispatches on the trimmed, uppercased column name and may rewrite the row's value in
        ''' place. Each message is appended to ErrorMessage only if that exact text is not already
        ''' there, and every message ends with a space to separate it from the next.
        ''' </summary>
        Public Sub validateFields(ByRef Row As DataRow, ByVal ColumnName As String)

            Dim message As String

            ' Trimming and uppercasing the name makes header case irrelevant. Labels written as
            ' "Name".ToUpper evaluate at run time to the same uppercase text as the literal
            ' labels.
            Select Case ColumnName.Trim.ToUpper
                Case "BANCO"
                    ' ToString turns DBNull into empty text. The DBNull path from LoadExcelFile
                    ' therefore lands in the Else branch, where the account-length rule is
                    ' applied.
                    If Not String.IsNullOrWhiteSpace(Row("Banco").ToString) Then
                        ' A bank key is forced to 3 characters before lookup, so "2" becomes "002"
                        ' and "1234" becomes "234".
                        Row("Banco") = AjustaCaracteres(Row("Banco").ToString, 3)

                        If SatBancosBAL Is Nothing Then
                            SatBancosBAL = New CLS_SATBancosBAL()
                        End If

                        ' The padded key is both what gets looked up and what is later copied to
                        ' the header row. A key such as "2" is stored as "002" even when the
                        ' lookup fails.
                        If Not SatBancosBAL.ExisteEnCatalogo(Row("Banco")) Then
                            ' The message embeds the key, so different keys in one row give
                            ' different texts. The Contains test below suppresses only identical
                            ' text already in the same row's ErrorMessage.
                            message = "Verificar el campo Banco del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("Banco") & " no existe en el catalogo de bancos. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If

                    Else

                        ' Reached only when Banco is blank. Account lengths 11, 15 and 16 require
                        ' a bank key, while 10 and 18 do not. A Banco of only spaces is not
                        ' IsNullOrEmpty, so it raises no message here.
                        If String.IsNullOrEmpty(Row("Banco").ToString) AndAlso Not String.IsNullOrEmpty(Row("CuentaBancaria").ToString.Trim) AndAlso (Row("CuentaBancaria").ToString.Trim.Length = 11 OrElse Row("CuentaBancaria").ToString.Trim.Length = 15 OrElse Row("CuentaBancaria").ToString.Trim.Length = 16) Then
                            message = "Verificar el campo Banco del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el campo banco está vacio y especificó una cuenta bancaria. Debe existir una clave de banco. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If

                    End If

                Case "CLAVEENTFED"
                    If SatEstadosBAL Is Nothing Then
                        SatEstadosBAL = New CLS_SATEstadosBAL
                    End If

                    ' There is no blank guard here: an empty ClaveEntFed goes to the catalog
                    ' lookup as is.
                    If Not SatEstadosBAL.ExisteEnCatalogo(Row("ClaveEntFed")) Then
                        message = "Verificar el campo ClaveEntFeds del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("ClaveEntFed") & " no existe en el catalogo de Estados. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "ORIGENRECURSO"
                    ' This case is reached only with a non-DBNull cell, because OrigenRecurso is
                    ' not on LoadExcelFile's DBNull path. The cell object is converted to text
                    ' before the blank test.
                    If Not String.IsNullOrWhiteSpace(Row("OrigenRecurso")) Then
                        If SatOrigenRecursoBAL Is Nothing Then
                            SatOrigenRecursoBAL = New CLS_SATOrigenRecursoBAL
                        End If
                        If Not SatOrigenRecursoBAL.ExisteEnCatalogo(Row("OrigenRecurso")) Then

                            message = "Verificar el campo OrigenRecurso del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("OrigenRecurso") & " no existe en el catalogo de OrigenRecurso. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If

                        End If
                    End If

                Case "PERIODICIDADPAGO"
                    ' Forced to 2 characters before the lookup, so "4" becomes "04".
                    Row("PeriodicidadPago") = AjustaCaracteres(Row("PeriodicidadPago").ToString, 2)
                    If SatPeriodicidadPagoBAL Is Nothing Then
                        SatPeriodicidadPagoBAL = New CLS_SATPeriodicidadPagoBAL
                    End If
                    ' LoadExcelFile never sends a blank value here, because PeriodicidadPago is
                    ' not on the optional list and a blank cell clears visible. Only a caller of
                    ' this Public method can pass a blank, which then goes to the lookup as is.
                    If Not SatPeriodicidadPagoBAL.ExisteEnCatalogo(Row("PeriodicidadPago")) Then

                        message = "Verificar el campo PeriodicidadPago del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("PeriodicidadPago") & " no existe en el catalogo de PeriodicidadPago. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "RIESGOPUESTO"
                    ' RiesgoPuesto is a required column in LoadExcelFile, so a blank never arrives
                    ' from there. The guard matters only when other code calls this method
                    ' directly.
                    If Not String.IsNullOrWhiteSpace(Row("RiesgoPuesto")) Then
                        If SatRiesgoPuestoBAL Is Nothing Then
                            SatRiesgoPuestoBAL = New CLS_SATRiesgoPuestoBAL
                        End If

                        If Not SatRiesgoPuestoBAL.ExisteEnCatalogo(Row("RiesgoPuesto")) Then
                            message = "Verificar el campo RiesgoPuesto del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("RiesgoPuesto") & " no existe en el catalogo de RiesgoPuesto. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If

                    End If

                Case "TIPOCONTRATO"
                    ' REGISTROPATRONAL and TIPOREGIMEN pad TipoContrato again themselves. The
                    ' sheet column order decides whether this case has already run for the row.
                    Row("TipoContrato") = AjustaCaracteres(Row("TipoContrato").ToString, 2)
                    If SatTipoContratoBAL Is Nothing Then
                        SatTipoContratoBAL = New CLS_SATTipoContratoBAL
                    End If
                    If Not SatTipoContratoBAL.ExisteEnCatalogo(Row("TipoContrato")) Then
                        message = "Verificar el campo TipoContrato del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoContrato") & " no existe en el catalogo de TipoContrato. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "REGISTROPATRONAL"
                    ' Registro patronal requerido sólo si tipo de contrato no es 09, 10 o 99
                    If Not String.IsNullOrWhiteSpace(Row("RegistroPatronal")) Then
                        Dim TipoContrato As String

                        ' Recomputed rather than read as stored, because RegistroPatronal can be
                        ' validated before the TipoContrato column.
                        TipoContrato = AjustaCaracteres(Row("TipoContrato"), 2)
                        ' AjustaCaracteres keeps the rightmost two characters. So "9" pads to "09"
                        ' and "109" is cut to "09", and both are treated as contract 09 that
                        ' forbids RegistroPatronal.
                        Select Case TipoContrato
                            Case "09", "10", "99"
                                message = "Verificar el campo RegistroPatronal del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] debe ir vacío si el TipoContrato es 09, 10, 99. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = message
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                        Row("ErrorMessage") += message
                                    End If
                                End If
                        End Select
                    Else
                        ' Verifica si no proporcionó el registro patronal, que no sea requerido
                        If String.IsNullOrWhiteSpace(Row("RegistroPatronal")) Then
                            Dim TipoContrato As String

                            TipoContrato = AjustaCaracteres(Row("TipoContrato"), 2)
                            Select Case TipoContrato
                                ' Contract types 01 to 08 require RegistroPatronal and 09, 10 and
                                ' 99 forbid it. Any other contract code raises neither message.
                                Case "01", "02", "03", "04", "05", "06", "07", "08"
                                    ' Si es requerido
                                    message = "Verificar el campo RegistroPatronal del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] no debe ir vacío si el TipoContrato es entre 01 y 08. "
                                    If IsDBNull(Row("ErrorMessage")) Then
                                        Row("ErrorMessage") = message
                                    Else
                                        If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                            Row("ErrorMessage") += message
                                        End If
                                    End If

                                Case Else
                                    ' No requiere registro patronal
                            End Select

                        End If
                    End If

                Case "TIPOMOVIMIENTO"
                    ' Compares the text as typed. "19" matches case "019" only if
                    ' TipoPercepcion_Deduccion was already padded earlier in the column order.
                    If Row("TipoMovimiento").ToString.Trim = "P" Then
                        ' Only a P movement is checked here. For example, P with code "014" adds
                        ' the message requiring movement I, and P with "019" adds the one
                        ' requiring H. Any other code passes.
                        Select Case Row("TipoPercepcion_Deduccion").ToString.Trim
                            Case "019"
                                message = "Verificar el campo TipoMovimiento del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoMovimiento") & " debe ser 'H' cuando la clave de Percepción sea 019. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = message
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                        Row("ErrorMessage") += message
                                    End If
                                End If

                            Case "014"
                                message = "Verificar el campo TipoMovimiento del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoMovimiento") & " debe ser 'I' cuando la clave de Percepción sea 014. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = message
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                        Row("ErrorMessage") += message
                                    End If
                                End If
                        End Select
                    End If

                Case "TIPOPERCEPCION_DEDUCCION"

                    Select Case Row("TipoMovimiento").ToString.Trim
                        Case "D", "I"

                            ' Padding rewrites the cell. TIPOMOVIMIENTO and TIPOINCAPACIDAD, which
                            ' compare the stored text, see "014" rather than "14" only if they run
                            ' after this column.
                            Row("TipoPercepcion_Deduccion") = AjustaCaracteres(Row("TipoPercepcion_Deduccion").ToString, 3)
                            If SatTipoDeduccionBAL Is Nothing Then
                                SatTipoDeduccionBAL = New CLS_SATTipoDeduccionBAL
                            End If

                            If Not SatTipoDeduccionBAL.ExisteEnCatalogo(Row("TipoPercepcion_Deduccion")) Then
                                message = "Verificar el campo TipoPercepcion_Deduccion del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoDeduccion. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = message
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                        Row("ErrorMessage") += message
                                    End If
                                End If
                            End If

                        Case "P", "H", "O", "S"
                            Row("TipoPercepcion_Deduccion") = AjustaCaracteres(Row("TipoPercepcion_Deduccion").ToString, 3)
                            If SatTipoPercepcionBAL Is Nothing Then
                                SatTipoPercepcionBAL = New CLS_SATTipoPercepcionBAL
                            End If

                            If Not SatTipoPercepcionBAL.ExisteEnCatalogo(Row("TipoPercepcion_Deduccion")) Then
                                message = "Verificar el campo TipoPercepcion_Deduccion del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoPercepcion. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = message
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                        Row("ErrorMessage") += message
                                    End If
                                End If
                            End If

                        ' C is accepted with no lookup and no message, and the code is left
                        ' unpadded.
                        Case "C"

                        Case Else
                            message = "Verificar el campo TipoMovimiento del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoMovimiento") & " no es un valor válido. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If

                    End Select


                Case "TIPOHORASEXTRA"

                    ' Only H movements are padded and looked up. For any other movement
                    ' TipoHorasExtra is left exactly as typed.
                    If Row("TipoMovimiento").ToString.Trim = "H" Then
                        Row("TipoHorasExtra") = AjustaCaracteres(Row("TipoHorasExtra").ToString, 2)
                        If SatTipoHorasExtraBAL Is Nothing Then
                            SatTipoHorasExtraBAL = New CLS_SATTipoHorasBAL
                        End If

                        If Not SatTipoHorasExtraBAL.ExisteEnCatalogo(Row("TipoHorasExtra")) Then
                            message = "Verificar el campo TipoHorasExtra del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoHorasExtra") & " no existe en el catalogo de TipoHorasExtra. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If

                    End If

                Case "DIASHORASEXTRA"

                    If Row("TipoMovimiento").ToString.Trim = "H" AndAlso (String.IsNullOrWhiteSpace(Row("DiasHorasExtra")) OrElse Val(Row("DiasHorasExtra") = 0) <> 0) Then
                        message = "Verificar el campo DiasHorasExtra del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] debe ser mayor a cero. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "TIPOINCAPACIDAD"

                    If Row("TipoMovimiento").ToString.Trim = "I" Then
                        Row("TipoIncapacidad") = AjustaCaracteres(Row("TipoIncapacidad").ToString, 2)
                        If SatTipoIncapacidadBAL Is Nothing Then
                            SatTipoIncapacidadBAL = New CLS_SATTipoIncapacidadBAL
                        End If

                        If Not SatTipoIncapacidadBAL.ExisteEnCatalogo(Row("TipoIncapacidad")) Then
                            message = "Verificar el campo TipoIncapacidad del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoIncapacidad") & " no existe en el catalogo de TipoIncapacidad. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If

                        ' AjustaCaracteres leaves an empty string unchanged, so this blank test
                        ' still sees an empty TipoIncapacidad as empty.
                        If Not String.IsNullOrWhiteSpace(Row("TipoPercepcion_Deduccion")) Then
                            ' The stored text is compared without padding. "14" matches only if
                            ' TIPOPERCEPCION_DEDUCCION was processed earlier in the row, whereas
                            ' DIASINCAPACIDAD and DESCUENTOINCAPACIDAD pad before they compare.
                            If Row("TipoPercepcion_Deduccion") = "014" AndAlso String.IsNullOrWhiteSpace(Row("TipoIncapacidad")) Then
                                message = "Verificar el campo TipoIncapacidad del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] no debe ir vacío cuando TipoPercepcion_Deduccion sea 014 y TipoMovimiento sea I. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = message
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                        Row("ErrorMessage") += message
                                    End If
                                End If
                            End If
                        End If
                    End If

                Case "DIASINCAPACIDAD"

                    ' Here the code is padded before comparing, so "14" counts as "014".
                    If Row("TipoMovimiento").ToString.Trim = "I" AndAlso AjustaCaracteres(Row("TipoPercepcion_Deduccion").ToString, 3) = "014" Then
                        ' A blank DiasIncapacidad is not reported here. A non-numeric value makes
                        ' the late-bound "<= 0" comparison throw, which ends the whole load.
                        If Not String.IsNullOrWhiteSpace(Row("DiasIncapacidad")) AndAlso Row("DiasIncapacidad") <= 0 Then
                            message = "Verificar el campo DiasIncapacidad del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] no debe ir en 0 cuando TipoPercepcion_Deduccion sea 014 y TipoMovimiento sea I. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If

                Case "DESCUENTOINCAPACIDAD"

                    If Row("TipoMovimiento").ToString.Trim = "I" AndAlso AjustaCaracteres(Row("TipoPercepcion_Deduccion").ToString, 3) = "014" Then
                        ' Unlike DiasIncapacidad, a blank DescuentoIncapacidad is reported.
                        If String.IsNullOrWhiteSpace(Row("DescuentoIncapacidad")) OrElse Row("DescuentoIncapacidad") <= 0 Then
                            message = "Verificar el campo DescuentoIncapacidad del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] no debe ir en 0 cuando TipoPercepcion_Deduccion sea 014 y TipoMovimiento sea I. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If

                Case "TIPOJORNADA"
                    If Not String.IsNullOrWhiteSpace(Row("TipoJornada")) Then
                        ' Padded to two characters only when non-blank, e.g. "2" becomes "02"
                        ' before the lookup.
                        Row("TipoJornada") = AjustaCaracteres(Row("TipoJornada").ToString, 2)
                        If SatTipoJornadaBAL Is Nothing Then
                            SatTipoJornadaBAL = New CLS_SATTipoJornadaBAL
                        End If
                        If Not SatTipoJornadaBAL.ExisteEnCatalogo(Row("TipoJornada")) Then
                            message = "Verificar el campo TipoJornada del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoJornada") & " no existe en el catalogo de TipoJornada. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If

                Case "TIPONOMINA"
                    If SatTipoNominaBAL Is Nothing Then
                        SatTipoNominaBAL = New CLS_SATTipoNominaBAL
                    End If

                    ' TipoNomina is looked up exactly as typed. There is no padding and no blank
                    ' guard, so the catalog decides whether the raw text is accepted.
                    If Not SatTipoNominaBAL.ExisteEnCatalogo(Row("TipoNomina")) Then
                        message = "Verificar el campo TipoNomima del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoNomina") & " no existe en el catalogo de TipoNomina. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "TIPOOTROPAGO"

                    If Row("TipoMovimiento").ToString.Trim = "O" AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago")) Then
                        ' Only an O movement with a non-blank type gets here. The type is padded
                        ' to three characters, e.g. "1" becomes "001", and that padded text is
                        ' what the header row receives.
                        Row("TipoOtroPago") = AjustaCaracteres(Row("TipoOtroPago").ToString, 3)
                        If SatTipoOtroPagoBAL Is Nothing Then
                            SatTipoOtroPagoBAL = New CLS_SATTipoOtroPagoBAL
                        End If

                        If Not SatTipoOtroPagoBAL.ExisteEnCatalogo(Row("TipoOtroPago")) Then
                            message = "Verificar el campo TipoOtroPago del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoOtroPago") & " no existe en el catalogo de TipoOtroPago. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If

                Case "OTROPAGOCONCEPTO"

                    ' Only an O movement requires the concept. For any other movement a blank
                    ' concept raises nothing.
                    If Row("TipoMovimiento").ToString.Trim = "O" AndAlso String.IsNullOrWhiteSpace(Row("OtroPagoConcepto")) Then
                        message = "Verificar el campo OtroPagoConcepto del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] no debe ir vacío. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "OTROPAGOCLAVE"
                    ' For movement O, a key under 3 characters is zero-padded ("7" becomes "007")
                    ' rather than reported. Only keys over 15 characters produce a message.
                    If Row("TipoMovimiento").ToString.Trim = "O" AndAlso (Row("OtroPagoClave").ToString.Trim.Length < 3 OrElse Row("OtroPagoClave").ToString.Trim.Length > 15) Then
                        If Row("OtroPagoClave").ToString.Trim.Length < 3 Then
                            ' PadLeft fills with the character "0" up to three, so "12" becomes
                            ' "012". The padded key replaces the cell and is what gets copied to
                            ' the header row.
                            Row("OtroPagoClave") = Row("OtroPagoClave").ToString.Trim.PadLeft(3, "0")
                        Else
                            message = "Verificar el campo OtroPagoClave del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("OtroPagoClave") & " debe tener una longitud entre 3 y 15 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If

                    End If

                Case "OTROPAGOIMPORTE"

                    ' For movement O, OtroPagoImporte must be present and above zero unless
                    ' TipoOtroPago is 002. Val reads only the leading number, so "1,500.00" gives
                    ' 1 and "abc" gives 0.
                    If Row("TipoMovimiento").ToString.Trim = "O" AndAlso (IsDBNull(Row("OtroPagoImporte")) OrElse String.IsNullOrWhiteSpace(Row("OtroPagoImporte")) OrElse Val(Row("OtroPagoImporte").ToString.Trim) <= 0) AndAlso AjustaCaracteres(Row("TipoOtroPago"), 3) <> "002" Then
                        message = "Verificar el campo OtroPagoImporte del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] no debe ir vacío. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                    ' For TipoOtroPago 002 the importe may not exceed OtroPagoSubsidioCausado. For
                    ' example, importe 500 with subsidio 400 is reported. DataRow lookups ignore
                    ' case, so the uppercased names reach the same columns.
                    If Not IsDBNull(Row("OtroPagoSubsidioCausado".ToUpper)) _
                    AndAlso Not String.IsNullOrWhiteSpace(Row("OtroPagoSubsidioCausado".ToUpper)) _
                    AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago".ToUpper)) _
                    AndAlso AjustaCaracteres(Row("TipoOtroPago".ToUpper), 3) = "002" _
                    AndAlso Not IsDBNull(Row("OtroPagoImporte".ToUpper)) _
                    AndAlso Not String.IsNullOrWhiteSpace(Row("OtroPagoImporte".ToUpper)) _
                    AndAlso Val(Row("OtroPagoImporte".ToUpper).ToString.Trim) > Val(Row("OtroPagoSubsidioCausado".ToUpper)) Then
                        message = String.Format("Verificar el campo [{0}] del NumEmpleado [{1}],  no es menor o igual que el valor del campo {2}. ", "OtroPagoImporte".ToUpper, Row("NumEmpleado".ToUpper).ToString.Trim, "OtroPagoSubsidioCausado".ToUpper)
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "OTROPAGOSUBSIDIOCAUSADO"

                    ' A subsidio above zero is accepted only with TipoOtroPago 002.
                    If Not IsDBNull(Row("OtroPagoSubsidioCausado")) AndAlso Not String.IsNullOrWhiteSpace(Row("OtroPagoSubsidioCausado")) _
                    AndAlso Val(Row("OtroPagoSubsidioCausado").ToString.Trim) > 0 _
                    AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago")) AndAlso AjustaCaracteres(Row("TipoOtroPago"), 3) <> "002" Then
                        ' For example, a subsidio of "250.00" with TipoOtroPago "1" pads the type
                        ' to "001" and is reported. A blank TipoOtroPago skips this check
                        ' altogether.
                        message = "Verificar el campo OtroPagoSubsidioCausado del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("OtroPagoSubsidioCausado") & " debe ser 0.00 cuando TipoOtroPago sea diferente de 002. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "COMPENSACIONSALDOAFAVOR"
                    ' For TipoOtroPago 004, a value Val reads as 0, such as "0.00", is reported. A
                    ' blank value is not.
                    If Not IsDBNull(Row("CompensacionSaldoAFavor")) AndAlso Not String.IsNullOrWhiteSpace(Row("CompensacionSaldoAFavor")) _
                    AndAlso Val(Row("CompensacionSaldoAFavor").ToString.Trim) = 0 _
                    AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago")) AndAlso AjustaCaracteres(Row("TipoOtroPago"), 3) = "004" Then
                        message = "Verificar el campo CompensacionSaldoAFavor del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("CompensacionSaldoAFavor") & " debe ser mayor a 0.00 cuando TipoOtroPago sea 004. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "COMPENSACIONANIO"
                    ' Same pattern as COMPENSACIONSALDOAFAVOR: with TipoOtroPago 004, a year that
                    ' Val reads as 0, such as "0" or "abc", is reported. A value such as "5"
                    ' passes, and a blank value raises nothing.
                    If Not IsDBNull(Row("CompensacionAnio")) AndAlso Not String.IsNullOrWhiteSpace(Row("CompensacionAnio")) _
                    AndAlso Val(Row("CompensacionAnio").ToString.Trim) = 0 _
                    AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago")) AndAlso AjustaCaracteres(Row("TipoOtroPago"), 3) = "004" Then
                        message = "Verificar el campo CompensacionAnio del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("CompensacionAnio") & " debe ser mayor a 0 cuando TipoOtroPago sea 004. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "TIPOREGIMEN"
                    Row("TipoRegimen") = AjustaCaracteres(Row("TipoRegimen").ToString, 2)
                    If SatTipoRegimenBAL Is Nothing Then
                        SatTipoRegimenBAL = New CLS_SATTipoRegimenBAL()
                    End If

                    If Not SatTipoRegimenBAL.ExisteEnCatalogo(Row("TipoRegimen")) Then
                        message = "Verificar el campo TipoRegimen del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("TipoRegimen") & " no existe en el catalogo de TipoRegimen. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    Else
                        ' Runs only for a TipoRegimen found in the catalog, already padded so "2"
                        ' matches "02". Regimes 02 to 04 need contract 01 to 08, and regimes 05 to
                        ' 11 and 99 need contract 09, 10 or 99.
                        Select Case Row("TipoRegimen")
                            Case "02", "03", "04"
                                ' Tipo contrato de 01 a 08
                                Dim TipoContrato As String

                                ' TipoContrato is padded locally rather than read as stored. The
                                ' cross-check therefore gives the same result whether the
                                ' TipoContrato column comes before or after TipoRegimen.
                                TipoContrato = AjustaCaracteres(Row("TipoContrato"), 2)
                                Select Case TipoContrato
                                    Case "09", "10", "99"
                                        message = "Verificar el campo TipoRegimen del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("Tiporegimen") & " sólo es válido si TipoContrato tiene un valor entre 01 y 08. "
                                        If IsDBNull(Row("ErrorMessage")) Then
                                            Row("ErrorMessage") = message
                                        Else
                                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                                Row("ErrorMessage") += message
                                            End If
                                        End If

                                End Select
                            Case "05", "06", "07", "08", "09", "10", "11", "99"
                                ' Tipo contrato de 09 a 99
                                Dim TipoContrato As String

                                TipoContrato = AjustaCaracteres(Row("TipoContrato"), 2)
                                Select Case TipoContrato
                                    Case "01", "02", "03", "04", "05", "06", "07", "08"
                                        message = "Verificar el campo TipoRegimen del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("Tiporegimen") & " sólo es válido si TipoContrato tiene un valor entre 09 y 99. "
                                        If IsDBNull(Row("ErrorMessage")) Then
                                            Row("ErrorMessage") = message
                                        Else
                                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                                Row("ErrorMessage") += message
                                            End If
                                        End If

                                End Select

                        End Select
                    End If

                Case "CUENTABANCARIA"

                    ' Values under 10 characters are left-padded with zeros to 11, so "12345"
                    ' becomes "00000012345". An empty value stays empty because AjustaCaracteres
                    ' returns it unchanged.
                    If Row("CuentaBancaria").ToString.Trim.Length < 10 Then
                        Row("CuentaBancaria") = AjustaCaracteres(Row("CuentaBancaria").ToString.Trim, 11)
                    Else
                        ' Embedded carriage returns are removed before measuring. After trimming,
                        ' lengths 10, 11, 15, 16 and 18 pass this check.
                        If Not IsDBNull(Row("CuentaBancaria")) AndAlso Not String.IsNullOrWhiteSpace(Row("CuentaBancaria").ToString.Trim) AndAlso CType(Row("CuentaBancaria"), String).Trim.Replace(vbCr, "").Length <> 10 AndAlso CType(Row("CuentaBancaria"), String).Trim.Replace(vbCr, "").Length <> 11 AndAlso CType(Row("CuentaBancaria"), String).Trim.Replace(vbCr, "").Length <> 15 AndAlso CType(Row("CuentaBancaria"), String).Trim.Replace(vbCr, "").Length <> 16 AndAlso CType(Row("CuentaBancaria"), String).Trim.Replace(vbCr, "").Length <> 18 Then
                            message = "Verificar el campo CuentaBancaria del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] la longitud del valor " & Row("CuentaBancaria").ToString.Trim & " debe ser de 11, 15, 16 o 18 digitos. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If

                    ' Only an 18-character account goes through the CLABE check-digit test.
                    If Row("CuentaBancaria").ToString.Trim.Length = 18 Then
                        ' A new CLS_Banco is created for each check. It receives the trimmed
                        ' account as a character array, so outer spaces do not shift the digits.
                        Dim CLabe As New CLS_Banco
                        If Not CLabe.EsDigitoVerificadorClabeCorrecto(Row("CuentaBancaria").ToString().Trim().ToCharArray()) Then
                            message = "Verificar el campo CuentaBancaria del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el dígito de control de la CLABE es incorrecto. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If

                Case "CLABE"
                    ' Only the length is checked, and a blank CLABE passes.
                    If Not IsDBNull(Row("CLABE")) AndAlso Not String.IsNullOrWhiteSpace(Row("CLABE")) AndAlso CType(Row("CLABE"), String).Trim.Replace(vbCr, "").Length <> 18 Then
                        message = "Verificar el campo CLABE del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("CLABE") & " no es valido. "
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "CLAVE"
                    ' Arity picks the private single-argument overload here, not a recursive call
                    ' to this Sub.
                    Row("Clave") = validateFields(Row("Clave"))
                Case "CURP"
                    ' CURP is trimmed before it is measured, unlike RFC below, so surrounding
                    ' spaces do not make a valid 18-character value fail.
                    If Not IsDBNull(Row("CURP")) AndAlso Not String.IsNullOrWhiteSpace(Row("CURP")) Then
                        Dim CURP As String = CType(Row("CURP"), String)
                        If CURP.Trim.Length <> 18 Then
                            message = "Verificar el campo CURP del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("CURP") & " no es valido o verificar la longitud, debe ser de 18 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If
                Case "RFC"
                    If Not IsDBNull(Row("RFC")) AndAlso Not String.IsNullOrWhiteSpace(Row("RFC")) Then
                        Dim RFC As String = CType(Row("RFC"), String)
                        ' The raw value is measured without trimming. Only exactly 13 characters
                        ' pass.
                        If RFC.Length <> 13 Then
                            message = "Verificar el campo RFC del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("RFC") & " no es valido o verificar la longitud, debe ser de 13 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If

                Case "FechaInicialPago".ToUpper

                    Dim InputValue As String
                    ' CType to String would fail on DBNull. LoadExcelFile passes this column only
                    ' when the cell is not DBNull, so that case does not arise from there.
                    InputValue = CType(Row("FechaInicialPago"), String)

                    ' Exp is anchored at both ends, so leading or trailing spaces, or a time part
                    ' after the date, make the match fail and produce the format message.
                    Dim regex As New System.Text.RegularExpressions.Regex(Exp)
                    If (regex.IsMatch(InputValue)) Then
                        ' The stored value becomes yyyy-MM-dd, e.g. "15/03/2024" becomes
                        ' "2024-03-15", and no longer matches Exp.
                        Row("FechaInicialPago") = GetFechaForma(Row("FechaInicialPago").ToString)
                    Else
                        message = "Verificar el campo FechaInicialPago del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("FechaInicialPago") & " formato no valido, Solo se permite con formato [dd/MM/yyyy] ejemplo: " & System.DateTime.Now.ToString("dd/MM/yyyy")
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "FechaFinalPago".ToUpper

                    Dim InputValue As String
                    InputValue = CType(Row("FechaFinalPago"), String)

                    Dim regex As New System.Text.RegularExpressions.Regex(Exp)
                    If (regex.IsMatch(InputValue)) Then
                        Row("FechaFinalPago") = GetFechaForma(Row("FechaFinalPago").ToString)
                    Else
                        message = "Verificar el campo FechaFinalPago del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("FechaFinalPago") & " formato no valido, Solo se permite con formato [dd/MM/yyyy] ejemplo: " & System.DateTime.Now.ToString("dd/MM/yyyy")
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                ' FechaInicioRelLaboral is on the optional list, so a blank but non-DBNull cell
                ' still reaches this case. Unlike FechaPago, it has no blank guard, so it fails
                ' the pattern and is reported.
                Case "FechaInicioRelLaboral".ToUpper

                    Dim InputValue As String
                    InputValue = CType(Row("FechaInicioRelLaboral"), String)

                    Dim regex As New System.Text.RegularExpressions.Regex(Exp)
                    If (regex.IsMatch(InputValue)) Then
                        Row("FechaInicioRelLaboral") = GetFechaForma(Row("FechaInicioRelLaboral").ToString)
                    Else
                        message = "Verificar el campo FechaInicialRelLaboral del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("FechaInicioRelLaboral") & " formato no valido, Solo se permite con formato [dd/MM/yyyy] ejemplo: " & System.DateTime.Now.ToString("dd/MM/yyyy")
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If
                    End If

                Case "FechaPago".ToUpper

                    ' A blank FechaPago is skipped entirely, with no format message and no
                    ' comparison.
                    If Not IsDBNull(Row("FechaPago")) AndAlso Not String.IsNullOrWhiteSpace(Row("FechaPago")) Then

                        Dim InputValue As String
                        InputValue = CType(Row("FechaPago"), String)

                        Dim regex As New System.Text.RegularExpressions.Regex(Exp)
                        If (regex.IsMatch(InputValue)) Then
                            ' FechaPago is rewritten to yyyy-MM-dd first. FechaInicialPago is
                            ' reformatted only inside the comparison while it still matches Exp.
                            ' If its own case already ran, it is parsed as stored. A payment date
                            ' one day before the start date is reported.
                            Row("FechaPago") = GetFechaForma(Row("FechaPago").ToString)
                            ' Reports a FechaPago earlier than FechaInicialPago. The same day
                            ' passes because only a negative comparison counts.
                            If DateTime.Compare(Convert.ToDateTime(Row("FechaPago").ToString), Convert.ToDateTime(If(regex.IsMatch(Row("FechaInicialPago").ToString), GetFechaForma(Row("FechaInicialPago").ToString), Row("FechaInicialPago").ToString))) < 0 Then
                                message = " " & "Verificar el campo FechaPago del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("FechaPago") & " Debe de ser mayor que FechaInicialPago  [" & Row("FechaInicialPago").ToString.Trim & "]"
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = message
                                Else
                                    If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                        Row("ErrorMessage") += message
                                    End If
                                End If
                            End If
                        Else
                            message = "Verificar el campo FechaPago del NumEmpleado [" + Row("NumEmpleado").ToString.Trim + "] el valor " & Row("FechaPago") & " formato no valido, Solo se permite con formato [dd/MM/yyyy] ejemplo: " & System.DateTime.Now.ToString("dd/MM/yyyy")
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If

                        End If
                    End If

                Case "TipoRelacion".ToUpper
                    ' Only 04 is accepted, compared after padding. A valid value is left as typed,
                    ' so "4" passes without being rewritten.
                    If Not String.IsNullOrWhiteSpace(Row("TipoRelacion".ToUpper).ToString) Then
                        If Not AjustaCaracteres(Row("TipoRelacion".ToUpper).ToString, 2).ToString.Equals("04") Then
                            Row("TipoRelacion".ToUpper) = AjustaCaracteres(Row("TipoRelacion".ToUpper).ToString, 2)

                            message = String.Format("Verifica el campo [{0}]  del empleado [{1}] el valor [{2}] no es valido para Recibo de Nomina.", "TipoRelacion".ToUpper, Row("NumEmpleado".ToUpper).ToString.Trim, Row("TipoRelacion".ToUpper).ToString)
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If

                    ' Reports a UUID given while TipoRelacion is blank.
                    If Not IsDBNull(Row("UUID".ToUpper)) _
                        AndAlso Not String.IsNullOrWhiteSpace(Row("UUID".ToUpper)) Then

                        If String.IsNullOrWhiteSpace(Row("TipoRelacion".ToUpper).ToString) AndAlso Not AjustaCaracteres(Row("TipoRelacion".ToUpper).ToString, 2).ToString.Equals("04") Then
                            message = String.Format("Verifica el campo [{0}]  del empleado [{1}] no es valido, si el campo [{2}] esta vacio o diferencte a 04.", "UUID".ToUpper, Row("NumEmpleado".ToUpper).ToString.Trim, "TipoRelacion".ToUpper)
                            If IsDBNull(Row("ErrorMessage")) Then
                                Row("ErrorMessage") = message
                            Else
                                If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                    Row("ErrorMessage") += message
                                End If
                            End If
                        End If
                    End If


                Case "UUID".ToUpper
                    ' With TipoRelacion filled, a UUID shorter than 36 characters is reported. Any
                    ' value of 36 or more characters passes, whatever its content.
                    If Not IsDBNull(Row("TipoRelacion".ToUpper)) _
                        AndAlso Not String.IsNullOrWhiteSpace(Row("TipoRelacion".ToUpper)) _
                        AndAlso Not String.IsNullOrWhiteSpace(Row("UUID".ToUpper).ToString) AndAlso Row("UUID".ToUpper).ToString.Length < 36 Then

                        message = String.Format("Verifica el campo [{0}]  del empleado [{1}] el valor [{2}] no es valido.", "UUID".ToUpper, Row("NumEmpleado".ToUpper).ToString.Trim, Row("UUID".ToUpper).ToString)
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If

                    End If


                    ' A UUID is required whenever TipoRelacion is filled.
                    If Not IsDBNull(Row("TipoRelacion".ToUpper)) _
                        AndAlso Not String.IsNullOrWhiteSpace(Row("TipoRelacion".ToUpper)) _
                        AndAlso String.IsNullOrWhiteSpace(Row("UUID".ToUpper).ToString) Then

                        message = String.Format("Verifica el campo [{0}]  del empleado [{1}] es requerido, cuando el campo {2} no esta vacio. ", "UUID".ToUpper, Row("NumEmpleado".ToUpper).ToString.Trim, "TipoRelacion".ToUpper)
                        If IsDBNull(Row("ErrorMessage")) Then
                            Row("ErrorMessage") = message
                        Else
                            If Not CType(Row("ErrorMessage"), String).Contains(message) Then
                                Row("ErrorMessage") += message
                            End If
                        End If

                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Unlike AjustaCaracteres, this pads to at least 3 characters and never truncates. "5"
        ''' becomes "005" and "12345" stays as is. DBNull.ToString is empty, so a DBNull value
        ''' becomes "000".
        ''' </summary>
        Private Function validateFields(ByVal RowValue As Object) As String

            Dim InputValue As String = String.Empty

            ' ToString is called directly, so a Nothing argument throws, while DBNull gives empty
            ' text. Outer spaces are removed before the length is measured.
            InputValue = RowValue.ToString.Trim

            If InputValue.Length < 3 Then
                ' One zero is prepended per pass, so "7" becomes "07" and then "007", and an empty
                ' value becomes "000".
                While InputValue.Length < 3
                    InputValue = String.Format("0{0}", InputValue)
                End While
            End If
            Return InputValue

        End Function

        ''' <summary>
        ''' Returns True as soon as any column holds non-blank text. DBNull is tested first so CStr
        ''' never sees it.
        ''' </summary>
        Private Function ValidateRow(row As DataRow) As Boolean
            ' Every column is checked, including the four working columns. Those are DBNull on a
            ' fresh row, so they never make a blank row count as filled.
            For Each column As DataColumn In row.Table.Columns
                ' CStr turns numbers and dates into text, so a numeric 0 counts as non-blank and
                ' keeps the row.
                If Not IsDBNull(row(column)) AndAlso Not String.IsNullOrWhiteSpace(CStr(row(column))) Then
                    Return True
                End If
            Next
            Return False
        End Function


        ''' <summary>
        ''' Forces a code to a fixed width. Shorter values are left-padded with zeros and longer
        ''' ones keep only their rightmost characters. For example, ("7", 2) gives "07" and ("123",
        ''' 2) gives "23". Empty or Nothing input, or a width of zero or less, is returned
        ''' unchanged.
        ''' </summary>
        Public Function AjustaCaracteres(ByVal Cadena As String, ByVal NumeroDeCaracteres As Integer) As String
            Dim CadenaRegresada As String

            CadenaRegresada = Cadena

            ' IsNullOrEmpty, not IsNullOrWhiteSpace: text made only of spaces is padded or cut
            ' like any other text, so (" ", 2) gives "0 ".
            If Not String.IsNullOrEmpty(Cadena) AndAlso NumeroDeCaracteres > 0 Then
                If Cadena.Length < NumeroDeCaracteres Then
                    ' The zero character is repeated for the missing width. For ("7", 3) that is
                    ' two zeros, giving "007".
                    CadenaRegresada = New String("0", NumeroDeCaracteres - Cadena.Length) + Cadena
                Else
                    ' Substring from Length minus the width keeps the tail. An exact-length value
                    ' comes back whole, e.g. ("12", 2) gives "12".
                    CadenaRegresada = Cadena.Substring(Cadena.Length - NumeroDeCaracteres)
                End If
            Else
                ' le dejo la cadena original
            End If

            Return CadenaRegresada
        End Function

        ''' <summary>
        ''' Renames columns in place by removing spaces and turning Ü and ü into U and u. Other
        ''' accents, as in "Número", are kept. Two headers that normalize to the same name make the
        ''' rename throw, since column names are unique regardless of case.
        ''' </summary>
        Private Sub SetAndVerifyColumnNameAtFileInput(ByRef dt As DataTable)

            For Each column As DataColumn In dt.Columns
                column.ColumnName = column.ColumnName.Replace("Ü", "U")
                column.ColumnName = column.ColumnName.Replace("ü", "u")
                ' Only the ordinary space character is removed. Tabs and other whitespace stay in
                ' the name, so such a header will not match names like "NumEmpleado".
                column.ColumnName = column.ColumnName.Replace(" ", "")
            Next

        End Sub

        ''' <summary>
        ''' Splits on "/" or "-". When both are present, "-" wins because it is tested second. If
        ''' neither is present, fecha stays Nothing and indexing it throws. tipo True reads
        ''' day/month/year and False reads month/day/year. The output defaults to yyyy-MM-dd.
        ''' </summary>
        Private Function GetFechaForma(ByVal val As String, Optional tipo As Boolean = True, Optional Formato As String = "yyyy-MM-dd") As String
            Dim fecha() As String

            If (val.Contains("/")) Then
                fecha = val.Split("/")
            End If

            If (val.Contains("-")) Then
                fecha = val.Split("-")
            End If

            Dim nvafecha As Date

            ' CInt converts each piece by VB rules, and a piece it cannot convert throws. A year
            ' outside the range Date accepts also throws.
            If tipo = True Then
                ' Text after a space in each piece is dropped, so a time part is ignored. For
                ' example, "15/03/2024 00:00:00" gives New Date(2024, 3, 15), returned as
                ' "2024-03-15". A shape-valid but impossible date such as "31/02/2024" makes the
                ' Date constructor throw.
                nvafecha = New Date(CInt(fecha(2).Split(" ")(0)), CInt(fecha(1).Split(" ")(0)), CInt(fecha(0).Split(" ")(0)))
            Else
                ' With tipo False the first piece is taken as the month, so pieces a, b, c give
                ' New Date(c, a, b).
                nvafecha = New Date(CInt(fecha(2).Split(" ")(0)), CInt(fecha(0).Split(" ")(0)), CInt(fecha(1).Split(" ")(0)))
            End If
            ' In the default format "-" is a literal, so the result is always year, month and day
            ' digit groups joined by hyphens, whatever the culture's date separator.
            Return nvafecha.ToString(Formato)
        End Function
#End Region

    End Class


End Namespace
