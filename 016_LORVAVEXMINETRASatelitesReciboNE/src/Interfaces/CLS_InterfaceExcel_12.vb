' Imports payroll receipts from a spreadsheet into a CLS_BookDataset, and SaveDocument later
' writes that dataset. ImportDocument reads the first table, checks an optional EMISORRFC cell
' against the company and appends four working columns. It then hands the table to LoadExcelFile,
' which logs the file through CLS_BitacoraBAL and builds one header row for each sheet row that is
' not blank. For each row, CreateClaveNomina builds a key, required cells are checked for blanks,
' and validateFields normalizes codes and checks them against catalogs, appending messages to the
' row's ErrorMessage. Rows with errors are still loaded and carry their messages with them.
#Region "Imports"

Imports System.Text
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer.Catalog
Imports LORVAVEX.PROCNASA.BusinessLayer

#End Region

Namespace Interfaces
    ''' <summary>
    ''' An instance keeps its catalog lookup objects between calls, so one instance used for a whole
    ''' file builds each lazily created catalog at most once. The dataset, the row counter and the
    ''' current column name live in locals of LoadExcelFile rather than in fields.
    ''' </summary>
    Public Class CLS_InterfaceExcel_12
#Region "Attributes"

        '' Catálogos
        Private SatBancosBAL As CLS_SATBancosBAL
        Private SatEstadosBAL As CLS_SATEstadosBAL
        ''' <summary>
        ''' validateFields creates this field on first use, as it does the PeriodicidadPago,
        ''' RiesgoPuesto, TipoContrato, TipoHorasExtra, TipoIncapacidad, TipoJornada and TipoNomina
        ''' fields. Each one is then reused for every later row handled by the same instance.
        ''' </summary>
        Private SatOrigenRecursoBAL As CLS_SATOrigenRecursoBAL
        Private SatPeriodicidadPagoBAL As CLS_SATPeriodicidadPagoBAL
        Private SatRiesgoPuestoBAL As CLS_SATRiesgoPuestoBAL
        Private SatTipoContratoBAL As CLS_SATTipoContratoBAL
        Private SatTipoDeduccionBAL As CLS_SATTipoDeduccionBAL
        Private SatTipoPercepcionBAL As CLS_SATTipoPercepcionBAL
        Private SatTipoHorasExtraBAL As CLS_SATTipoHorasBAL
        Private SatTipoIncapacidadBAL As CLS_SATTipoIncapacidadBAL
        Private SatTipoJornadaBAL As CLS_SATTipoJornadaBAL
        Private SatTipoOtroPagoBAL As CLS_SATTipoOtroPagoBAL
        Private SatTipoNominaBAL As CLS_SATTipoNominaBAL
        Private SatTipoRegimenBAL As CLS_SATTipoRegimenBAL
        ''' <summary>
        ''' Matches a day from 00 to 31, a '/' or '-' separator, a month from 01 to 12, the same
        ''' separator again through the \2 backreference, and a four-digit year. Mixed separators
        ''' such as dd/MM-yyyy do not match. Day and month are not checked against each other, so
        ''' day 31 with month 02 passes here, and EsFechaValida is what rejects it.
        ''' </summary>
        Private Exp As String = "^([0-2][0-9]|3[0-1])(\/|-)(0[1-9]|1[0-2])\2(\d{4})$"
        ''' <summary>
        ''' Generic lookup used by validateFields through VerifiValue(table, column, value) for
        ''' Banco, ClaveEntFed, the deduction and percepción codes, TipoOtroPago and TipoRegimen. It
        ''' is created together with the instance and shared by every row.
        ''' </summary>
        Private ClsGenericBAL As CLS_GenericCatalogBAL = New CLS_GenericCatalogBAL
#End Region
        ''' <summary>
        ''' The result comes back through the ByRef BookDataSet, which is replaced rather than
        ''' filled, so whatever the caller passed in is discarded. It is set to Nothing when
        ''' LoadExcelFile finds no rows or the log save gives no positive id. If an exception is
        ''' thrown, it is left as it was.
        ''' </summary>
        Public Sub ImportDocument(ByVal ExcelPath As String, ByRef BookDataSet As CLS_BookDataset)
            Try
                Dim CompanieBAL = New CLS_CompaniaBAL
                ' The company data is read before the sheet, so that its RFC is available for the
                ' EMISORRFC comparison below.
                Dim CompaniaInfo As CLS_CompaniaInfo = CompanieBAL.GetCompaniaInfo
                ' GetDataOfExcel's result is cast to a DataSet and only its first table is used.
                ' Any further tables in that DataSet are ignored.
                Dim DataTable As DataTable = CType(CLS_Excel.GetDataOfExcel(ExcelPath), DataSet).Tables(0)
                '' Verifica si en el Excel existe la columna EMISORRFC que es opcional, en caso de que exista debe coincidir
                ''' con los datos de la empresa
                If DataTable.Columns.Contains("EMISORRFC") AndAlso DataTable.Rows.Count > 0 Then
                    ' Only the first data row's EMISORRFC is compared, and a blank value there
                    ' skips the check. The column is therefore optional both in whether it is
                    ' present and in whether it is filled.
                    If Not String.IsNullOrWhiteSpace(DataTable.Rows.Item(0)("EMISORRFC").ToString()) Then
                        ' Object.Equals relies on the stored objects' own equality, so a
                        ' difference in case or padding, or a cell that is not a string, counts as
                        ' a mismatch and stops the whole import.
                        If Not Object.Equals(CompaniaInfo.Rfc, DataTable.Rows.Item(0)("EMISORRFC")) Then
                            Throw New Exception("No corresponde a datos de la Empresa")
                        End If
                    End If
                End If

                Dim ObjDataColumn As DataColumn

                '' Nos sirve para identificar la clave de nomina en la factura, que representa 
                '' el recibo que se factura

                ObjDataColumn = New DataColumn("ClaveNomina")
                ' The four added columns come after every sheet column, so LoadExcelFile's column
                ' loop reaches them last. This is why ErrorMessage is copied only after
                ' validateFields has written every message for the row into it. A sheet that
                ' already has a column with one of these names makes Add throw, which ends the
                ' import.
                DataTable.Columns.Add(ObjDataColumn)

                '' Crear columna para el campo ObservacionDelError

                ObjDataColumn = New DataColumn("ErrorMessage")
                DataTable.Columns.Add(ObjDataColumn)


                '' Es el ultimo comprobante factura del recibo
                ObjDataColumn = New DataColumn("ComprobanteId")
                ' Nothing in the load assigns ComprobanteId or ComprobanteBookId, so both stay
                ' DBNull on every sheet row and LoadExcelFile copies nothing from them.
                DataTable.Columns.Add(ObjDataColumn)


                '' Es el ultimo book id del comprobante factura
                ObjDataColumn = New DataColumn("ComprobanteBookId")
                DataTable.Columns.Add(ObjDataColumn)


                ' LoadExcelFile receives the table with the four extra columns. Its Nothing result
                ' for an empty table, or for a non-positive log id, is assigned straight to
                ' BookDataSet.
                BookDataSet = Me.LoadExcelFile(DataTable, ExcelPath)
            Catch excepcionGeneral As Exception
                ' Only the message survives this rewrap. The original exception type and stack
                ' trace are dropped, so a caller can tell a company mismatch from a load failure
                ' only by the text.
                Throw New Exception(excepcionGeneral.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Writes a dataset built by ImportDocument. A Nothing dataset fails on the Update call and
        ''' comes back as the rewrapped exception below.
        ''' </summary>
        Public Sub SaveDocument(ByRef BookDataSet As CLS_BookDataset)
            Try

                BookDataSet.Update()
            Catch excepcionGeneral As Exception
                ' Unlike ImportDocument, this keeps the stack trace inside the message text,
                ' although the exception type is still lost.
                Throw New Exception(excepcionGeneral.Message + vbCrLf + excepcionGeneral.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the book dataset row by row from the prepared table. Rows that fail validation
        ''' are still added with their messages in ErrorMessage, so callers must read that column to
        ''' know which rows are usable. When the log save yields no positive id, the function
        ''' reaches its end without a Return and so gives Nothing.
        ''' </summary>
        Public Function LoadExcelFile(ByRef dt As DataTable, ByVal FileName As String) As CLS_BookDataset
            ' ColumnName and iContador are declared outside the Try, so the Catch can report the
            ' last column reached and the sheet row being processed.
            Dim ColumnName As String = String.Empty
            Dim iContador As Integer = 1
            Try
                ' The emptiness check comes first, so an empty or Nothing table is neither renamed
                ' nor logged.
                If (dt Is Nothing) OrElse (Not dt.Rows.Count > 0) Then
                    Return Nothing
                End If
                ''
                SetAndVerifyColumnNameAtFileInput(dt)

                '' Valida si en la lista no existe el archivo
                '' Guarda el la tabla dt en la Tabla InputFile
                '' Recupero el Id de InputFile_Id
                Dim CLSBitacoraBAL As New CLS_BitacoraBAL
                Dim ClsReciboBAL As New CLS_ReciboBAL
                ' The table, already renamed by SetAndVerifyColumnNameAtFileInput, is saved with
                ' the file name, and the id that comes back becomes each header row's IdBitacora.
                ' Only a positive id lets the load go on.
                Dim inputFileId As Integer = CLSBitacoraBAL.Save(dt, FileName)
                If (inputFileId > 0) Then


                    '' valida si el Archivo existe esta Bandera debe ser TRUE OR FALSE
                    '' Si es FALSE entonces crea un DatasetBook haciendo uso del Id de InputFileId
                    '' Si es TRUE entonces recuperar el DatasetBook = CargaArchivo(DataTable dt, inputFileId)
                    '' Este diseño nos permite hacer la Carga inicial y si existe de igual manera realizar pruebas

                    Dim BookDataSet As New CLS_BookDataset("eRecibos", "1>2")

                    '' Agrega datos al DATASET BOOK
                    For Each DataRow As DataRow In dt.Rows
                        ' The count covers every row, blank ones included, and starts at 2 for
                        ' the first one, so it follows the sheet row number.
                        iContador = iContador + 1
                        '' Serializa la información para agregar los datos a CFDI
                        If (Me.ValidateRow(DataRow)) Then

                            ' The header row is created from the book's own table, so it has that
                            ' table's columns and types. A sheet value is copied by name only when
                            ' a column of that name exists in the header table.
                            Dim nBookRow As DataRow = BookDataSet.HeaderTable.NewRow

                            ' ClaveNomina is built next, before the column loop, so its value is
                            ' present when the loop reaches the ClaveNomina column. A date that
                            ' cannot be parsed there aborts the whole load instead of becoming a
                            ' row error.
                            '' Clave de Nomina 
                            CreateClaveNomina(DataRow)


                            ' Columns run in sheet order, followed by the four added ones.
                            ' validateFields reads and rewrites other cells of the same row, so a
                            ' check on one column sees a neighbour either raw or already
                            ' normalized, depending on which column came first.
                            For Each col As DataColumn In dt.Columns
                                ' Stored in the outer variable so that an exception thrown while
                                ' handling this column names it in the Catch message.
                                ColumnName = col.ColumnName

                                ' A column is required unless it is in the long list below or its
                                ' name contains "Observaciones" with exactly that casing; the list
                                ' is compared in upper case. A required cell that is DBNull or
                                ' whitespace adds a message to the header row. This flag is reset
                                ' for each column, only decides whether validateFields runs for
                                ' it, and never stops the row from being added.
                                Dim isValidRow As Boolean = True

                                ''Omite columnas que no serán validadas como obligatorias
                                ''Acepta execp campos Observaciones cuyo nombre debe contener palabra Observaciones
                                If {"NOCONTROL", "EMISORCURP", "CALLE", "NOEXTERIOR", "COLONIA", _
                                    "MUNICIPIO", "ESTADO", "PAIS", "CODIGOPOSTAL", "PUESTO", _
                                    "CONDICIONESDEPAGO", "SERIE", "SUCURSAL", "TIPODECAMBIO", _
                                    "NOINTERIOR", "REFERENCIA", "LOCALIDAD", "EMAIL", "DEPARTAMENTO", _
                                    "CLABE", "BANCO", "CUENTABANCARIA", "TIPOPERCEPCION_DEDUCCION", "CLAVE", "CONCEPTO", _
                                    "IMPORTEGRAVADO", "IMPORTEEXENTO", "DIASINCAPACIDAD", "TIPOINCAPACIDAD", _
                                    "DESCUENTOINCAPACIDAD", "DIASHORASEXTRA", "TIPOHORASEXTRA", "HORASEXTRA", _
                                    "IMPORTEPAGADOHORASEXTRA", "ERRORMESSAGE", "CLAVENOMINA", "COMPROBANTEID", _
                                    "COMPROBANTEBOOKID", "REGISTROPATRONAL", "NUMSEGURIDADSOCIAL", "ESPIRIT_EMPRESA", _
                                    "ESPIRIT_SUCURSAL", "ESPIRIT_PERIODO", "ESPIRIT_TIPONOMINA", "RfcPatronOrigen".ToUpper(), _
                                    "OrigenRecurso".ToUpper(), "MontoRecursoPropio".ToUpper(), _
                                    "SubRFCLabora".ToUpper(), "SubPorcentajeTiempo".ToUpper(), _
                                    "AccionValorMercado".ToUpper(), "AccionPrecioAlOtorgarse".ToUpper(), _
                                    "JubTotalPagado".ToUpper(), "JubTotalParcialidad".ToUpper(), "JubMontoDiario".ToUpper(), _
                                    "JubIngresoAcumulable".ToUpper(), "JubIngresoNoAcumulable".ToUpper(), _
                                    "SepTotalPagado".ToUpper(), "SepNumAniosServicio".ToUpper(), "SepUltimoSueldoMensOrd".ToUpper(), _
                                    "SepIngresoAcumulable".ToUpper(), "SepIngresoNoAcumulable".ToUpper(), _
                                    "TipoOtroPago".ToUpper(), "OtroPagoClave".ToUpper(), "OtroPagoConcepto".ToUpper(), "OtroPagoImporte".ToUpper(), _
                                    "OtroPagoSubsidioCausado".ToUpper(), "CompensacionSaldoAFavor".ToUpper(), "CompensacionAnio".ToUpper(), _
                                    "CompensacionRemanenteSalFav".ToUpper(), "TipoRelacion".ToUpper(), "UUID".ToUpper(), "FechaInicioRelLaboral".ToUpper(), _
                                    "SUELDO_DIARIO".ToUpper(), "ESPIRIT_FINIQUITO".ToUpper(), "Antiguedad".ToUpper()}.Contains(col.ColumnName.ToUpper) = False AndAlso col.ColumnName.Contains("Observaciones") = False Then

                                    '' Verifica datos vacios
                                    If IsDBNull(DataRow(col)) = True OrElse String.IsNullOrWhiteSpace(CStr(DataRow(col)).ToString) Then

                                        '' Indica que el registro no paso validación

                                        nBookRow.Item("ErrorMessage") = String.Format("{0} " + _
                                                                                      "(El valor de la columna {1} del NumEmpleado [" & DataRow.Item("NumEmpleado") & _
                                                                                      "] esta vacio , verificar informacion.)", _
                                                                                      nBookRow.Item("ErrorMessage"), _
                                                                                      col)


                                        ' Marking the column skips validateFields for it below.
                                        ' The required-column message has already gone into the
                                        ' header row's ErrorMessage, and the messages from the
                                        ' sheet row's ErrorMessage cell are joined after it with a
                                        ' space when that column is reached.
                                        isValidRow = False

                                    End If

                                End If '' If columns exists

                                ''' Verifica si el campo de la fila existe en el libro
                                If nBookRow.Table.Columns.Contains(col.ColumnName) AndAlso IsDBNull(DataRow(col.ColumnName)) = False Then


                                    ' validateFields runs only for a column that exists in the
                                    ' header table, holds a non-DBNull value and passed the blank
                                    ' check. Sheet columns that the header table lacks are never
                                    ' validated here.
                                    If (isValidRow = True) Then

                                        '' Se encarga de verificar algunos campos que puedan tener
                                        '' un mal dato
                                        Me.validateFields(DataRow, col.ColumnName)

                                    End If
                                    '' Validar para que copie el valor a la columna
                                    '' SI LA COLUMNA NO ESTA VACIA
                                    If (String.IsNullOrWhiteSpace(DataRow(col.ColumnName)) = False) Then


                                        '' Asigna el valor a la columna en caso de que pase validacion
                                        Dim passtext As String = String.Empty
                                        ' String columns are passed through
                                        ' CLS_RegEx.CleanDiacritics with the character class
                                        ' [^_@&|a-zA-Z0-9 ,./-] and then trimmed, and RazonSocial
                                        ' is the only string column copied as it is. The
                                        ' ErrorMessage text built by validateFields goes through
                                        ' the same call before it is stored.
                                        If GetType(String).Equals(nBookRow.Table.Columns(col.ColumnName).DataType) Then
                                            If (col.ColumnName.ToUpper <> "RazonSocial".ToUpper) Then
                                                '' Validar el texto vs expresión regular
                                                passtext = CLS_RegEx.CleanDiacritics(DataRow(col.ColumnName), "[^_@&|a-zA-Z0-9 ,./-]").Trim
                                            Else
                                                passtext = DataRow(col.ColumnName)
                                            End If
                                        Else
                                            passtext = DataRow(col.ColumnName)
                                        End If

                                        ' Date columns are parsed from the value as it stands
                                        ' after validateFields. For the date fields it handles,
                                        ' that is the yyyy-MM-dd text GetFechaForma wrote whenever
                                        ' the original matched Exp.
                                        If GetType(DateTime).Equals(nBookRow.Table.Columns(col.ColumnName).DataType) Then
                                            nBookRow.Item(col.ColumnName) = CLS_DateTime.ParseExact(passtext)
                                        ElseIf col.ColumnName.ToUpper = "ERRORMESSAGE" AndAlso Not IsDBNull(nBookRow.Item(col.ColumnName)) Then
                                            ' When the blank check has already put text in the
                                            ' header row's ErrorMessage, the sheet row's messages
                                            ' are added after it rather than replacing it. When
                                            ' that cell is still DBNull, the next branch simply
                                            ' assigns them.
                                            nBookRow.Item(col.ColumnName) = String.Format("{0} {1}", nBookRow.Item(col.ColumnName), passtext.Trim)
                                        Else
                                            nBookRow.Item(col.ColumnName) = passtext.Trim
                                        End If


                                    End If
                                Else '' SI NO EXISTE ERA UN CAMPO QUE NO SE APLICABA PARA COLUMNA
                                    ' This branch does something only for sheet columns missing
                                    ' from the header table. FORMADEPAGO and METODODEPAGO are the
                                    ' only such columns copied, under the header names FormaPago
                                    ' and MetodoPago, and any other extra column is dropped.
                                    If IsDBNull(DataRow(col.ColumnName)) = False Then
                                        Select Case col.ColumnName.ToUpper
                                            Case "FORMADEPAGO"
                                                nBookRow.Item("FormaPago") = DataRow(col.ColumnName)
                                            Case "METODODEPAGO"

                                                nBookRow.Item("MetodoPago") = DataRow(col.ColumnName)
                                        End Select
                                    End If
                                End If

                            Next col

                            ''REALIZAMOS HACK PARA INDICARLE DIRECTAMENTE AL CFDI SU VERSIÓN DEL ESQUEMA
                            ''PARA QUE PUEDAN SER AGREGADOS LOS CAMPOS DE LA INICATIVA DE ESCUELAS 3.2
                            nBookRow.Item("Version") = "2"
                            ' Every added row gets the id returned by CLS_BitacoraBAL.Save, tying
                            ' it to that log record.
                            nBookRow.Item("IdBitacora") = inputFileId

                            ''En este punto ya tenemos el row de eRecibo("ERROR") que guarda los campos, correctos y errores
                            ''Lo paso al DATASET BOOK
                            BookDataSet.HeaderTable.Rows.Add(nBookRow)

                        End If '' If ValidateRow
                    Next DataRow

                    ' Update is not called here; the rows stay in memory until SaveDocument writes
                    ' them.
                    Return BookDataSet
                Else
                    '' SI NO ENTRA AQUI EL ARCHIVO YA PREVIAMENTE FUE CARGADO, LO CUAL NO DE BERIA SUCEDER PORQUE
                    '' ES VALIDADO POR CLIENTE ONLOAD
                    '' TAMBIEN ES VALIDADO POR BD, DEL id DE USUARII Y nombre del archivo
                End If


            Catch ex As Exception
                Dim sBuilder As New StringBuilder
                ' iContador is the sheet row number and ColumnName is the last column reached. An
                ' exception thrown before a row's column loop, such as one from CreateClaveNomina,
                ' therefore names a column of the previous row, or an empty name on the first row.
                ' A failure before the first row reports row 1.
                sBuilder.AppendLine(String.Format("Favor de verificar la informacion de la columna {0} del registro numero {1}{2}", ColumnName, iContador, vbCrLf))
                ' The original stack trace is embedded in the text, and messages from earlier
                ' wrappers, such as CreateClaveNomina's, appear nested inside this one.
                sBuilder.AppendLine(String.Format("El mensaje de error fue el siguiente: {0}", ex.Message + vbCrLf + ex.StackTrace))
                Throw New Exception(sBuilder.ToString)
            End Try

        End Function

        ''' <summary>
        ''' Fills the sheet row's ClaveNomina from RFC, NumEmpleado, the two pay-period dates as
        ''' yyyyMMdd and ConceptoPago, in that order. With RFC 'ABC', NumEmpleado '12' and
        ''' ConceptoPago 'Q', the key is 'ABC12' followed by the 16 date digits, start first, then
        ''' 'Q': 22 characters in all.
        ''' </summary>
        Private Sub CreateClaveNomina(ByVal Row As DataRow)

            Try
                ' ImportDocument has just added this column, so it starts as DBNull and the key is
                ' built for every row that reaches here. A value that is already present is left
                ' untouched.
                If (IsDBNull(Row("ClaveNomina"))) Then
                    Dim dInicial As DateTime
                    Dim dFinal As DateTime
                    Dim ClaveNomina As String

                    Try
                        ' Both dates are parsed from their raw sheet text, before validateFields
                        ' rewrites them later in the column loop. A DBNull date fails the CType
                        ' conversion and gets the same message as a bad format, which lists
                        ' CLS_DateTime.GetCurrentDateFormats.
                        dFinal = CLS_DateTime.ParseExact(CType(Row("FechaFinalPago"), String))
                        dInicial = CLS_DateTime.ParseExact(CType(Row("FechaInicialPago"), String))
                    Catch ex As Exception
                        Dim formatos As String = CLS_DateTime.GetCurrentDateFormats
                        Throw New Exception("Favor de verificar los campos FechaFinalPago y FechaInicialPago " _
                                            + "el formato esperado es el siguiente : " + formatos + " ")
                    End Try

                    ' The parts are joined with + on the row's objects, and only ConceptoPago is
                    ' converted with ToString first. The whole key is trimmed only at its two
                    ' ends.
                    ClaveNomina = Row("RFC") + Row("NumEmpleado") +
                                        dInicial.ToString("yyyyMMdd") + dFinal.ToString("yyyyMMdd") +
                                        Row("ConceptoPago").ToString()

                    Row("ClaveNomina") = ClaveNomina.Trim

                End If ' Si ClaveNomina no esta vacio entonces se salta el proceso

            Catch excepcionGeneral As Exception
                ' This prefixes the message, so a date-format problem reaches the user wrapped
                ' twice: here and again in LoadExcelFile's Catch.
                Throw New Exception(String.Format("Error al tratar de crear ClaveNomina : {0} ", excepcionGeneral.Message))
            End Try

        End Sub

        ''' <summary>
        ''' Checks one column of a sheet row, chosen by its trimmed upper-case name, and may rewrite
        ''' that cell in normalized form. Problems it finds are appended to the row's own
        ''' ErrorMessage rather than thrown, and a message already contained there is not added
        ''' again. Columns without a Case do nothing. Many cases read neighbouring cells such as
        ''' TipoMovimiento or TipoContrato by name, so those columns must exist in the sheet.
        ''' </summary>
        Public Sub validateFields(ByRef Row As DataRow, ByVal ColumnName As String)
            Dim CadenaError As String
            Select Case ColumnName.Trim().ToUpper()
                Case "Banco".ToUpper()
                    ' A non-blank code is cut or zero-padded to three characters before the
                    ' catalog lookup, and the normalized value stays in the row. For example, '2'
                    ' becomes '002' and '40012' becomes '012'.
                    If Not String.IsNullOrWhiteSpace(Row("Banco")) Then
                        Row("Banco") = Me.AjustaCaracteres(Row("Banco").ToString(), 3)
                        If (Not ClsGenericBAL.VerifiValue("SATBancos", "Clave", CStr(Row("Banco")))) Then
                            CadenaError = "Verificar el campo Banco del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("Banco") & " no existe en el catalogo de bancos. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    Else
                        ' A Banco cell that is empty, not merely whitespace, is reported only when
                        ' CuentaBancaria has 11, 15 or 16 characters. An 18-character account, or
                        ' any other length, needs no bank code here.
                        If String.IsNullOrEmpty(CStr(Row("Banco"))) AndAlso Not String.IsNullOrEmpty(Row("CuentaBancaria").ToString().Trim()) AndAlso (Row("CuentaBancaria").ToString().Trim().Length = 11 OrElse Row("CuentaBancaria").ToString().Trim().Length = 15 OrElse Row("CuentaBancaria").ToString().Trim().Length = 16) Then
                            CadenaError = "Verificar el campo Banco del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el campo banco está vacio y especificó una cuenta bancaria. Debe existir una clave de banco. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                ' The state code is looked up as typed, with no padding and no blank test
                ' beforehand.
                Case "ClaveEntFed".ToUpper()
                    If (Not ClsGenericBAL.VerifiValue("SATEstados", "Clave", CStr(Row("ClaveEntFed")))) Then
                        CadenaError = "Verificar el campo ClaveEntFeds del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("ClaveEntFed") & " no existe en el catalogo de Estados. "
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If

                Case "ORIGENRECURSO"
                    If Not String.IsNullOrWhiteSpace(Row("OrigenRecurso")) Then
                        ' Only a non-blank OrigenRecurso is looked up, and without padding.
                        If SatOrigenRecursoBAL Is Nothing Then SatOrigenRecursoBAL = New CLS_SATOrigenRecursoBAL
                        If (Not SatOrigenRecursoBAL.ExisteEnCatalogo(Row("OrigenRecurso"))) Then
                            CadenaError = "Verificar el campo OrigenRecurso del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("OrigenRecurso") & " no existe en el catalogo de OrigenRecurso. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "PERIODICIDADPAGO"
                    ' Normalized to two characters before the lookup, so '4' is looked up as '04'.
                    ' Unlike RiesgoPuesto, there is no blank test first.
                    Row("PeriodicidadPago") = Me.AjustaCaracteres(Row("PeriodicidadPago").ToString(), 2)

                    If SatPeriodicidadPagoBAL Is Nothing Then SatPeriodicidadPagoBAL = New CLS_SATPeriodicidadPagoBAL
                    If (Not SatPeriodicidadPagoBAL.ExisteEnCatalogo(Row("PeriodicidadPago"))) Then

                        CadenaError = "Verificar el campo PeriodicidadPago del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("PeriodicidadPago") & " no existe en el catalogo de PeriodicidadPago. "
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If

                ' Only a non-blank RiesgoPuesto is looked up, and without padding.
                Case "RIESGOPUESTO"
                    If Not String.IsNullOrWhiteSpace(Row("RiesgoPuesto")) Then
                        If SatRiesgoPuestoBAL Is Nothing Then SatRiesgoPuestoBAL = New CLS_SATRiesgoPuestoBAL
                        If (Not SatRiesgoPuestoBAL.ExisteEnCatalogo(Row("RiesgoPuesto"))) Then
                            CadenaError = "Verificar el campo RiesgoPuesto del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("RiesgoPuesto") & " no existe en el catalogo de RiesgoPuesto. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "TIPOCONTRATO"
                    ' Stored back as two characters. REGISTROPATRONAL and TipoRegimen compare
                    ' against TipoContrato but pad it themselves, so they give the same answer
                    ' whichever column is checked first.
                    Row("TipoContrato") = Me.AjustaCaracteres(Row("TipoContrato").ToString(), 2)

                    If SatTipoContratoBAL Is Nothing Then SatTipoContratoBAL = New CLS_SATTipoContratoBAL
                    If (Not SatTipoContratoBAL.ExisteEnCatalogo(Row("TipoContrato"))) Then
                        CadenaError = "Verificar el campo TipoContrato del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoContrato") & " no existe en el catalogo de TipoContrato. "
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If

                ' A filled RegistroPatronal is reported for contracts 09, 10 and 99, and an empty
                ' one for 01 to 08, so '9' counts as '09'. Contract codes outside both lists raise
                ' nothing. This case is reached only for a non-DBNull cell, so the empty rule acts
                ' on an empty-string or whitespace value.
                Case "REGISTROPATRONAL"
                    If Not String.IsNullOrWhiteSpace(Row("RegistroPatronal")) Then
                        Select Case Me.AjustaCaracteres(Row("TipoContrato"), 2)

                            Case "09", "10", "99"
                                CadenaError = "Verificar el campo RegistroPatronal del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] debe ir vacío si el TipoContrato es 09, 10, 99. "
                                If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End Select
                    Else
                        If String.IsNullOrWhiteSpace(Row("RegistroPatronal")) Then
                            Select Case Me.AjustaCaracteres(Row("TipoContrato"), 2)
                                Case "01", "02", "03", "04", "05", "06", "07", "08"
                                    CadenaError = "Verificar el campo RegistroPatronal del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] no debe ir vacío si el TipoContrato es entre 01 y 08. "
                                    If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                            End Select
                        End If
                    End If

                Case "TIPOMOVIMIENTO"
                    If Row("TipoMovimiento").ToString().Trim() = "P" Then
                        ' The percepción code is compared as it stands, so '19' matches 019 only
                        ' if TipoPercepcion_Deduccion was already padded earlier in the column
                        ' loop. An 019 percepción needs movement H and an 014 percepción needs
                        ' movement I.
                        Select Case Row("TipoPercepcion_Deduccion").ToString().Trim()
                            Case "019"
                                CadenaError = "Verificar el campo TipoMovimiento del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoMovimiento") & " debe ser 'H' cuando la clave de Percepción sea 019. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = CadenaError
                                Else
                                    If CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Exit Sub
                                    Row("ErrorMessage") += CadenaError
                                End If

                            Case "014"
                                CadenaError = "Verificar el campo TipoMovimiento del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoMovimiento") & " debe ser 'I' cuando la clave de Percepción sea 014. "
                                If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End Select
                    End If

                Case "TipoPercepcion_Deduccion".ToUpper()
                    Select Case Row("TipoMovimiento").ToString().Trim()
                        Case "D", "I"
                            Row("TipoPercepcion_Deduccion") = Me.AjustaCaracteres(Row("TipoPercepcion_Deduccion").ToString(), 3)
                            If (Not ClsGenericBAL.VerifiValue("SATTipoDeduccion", "Clave", CStr(Row("TipoPercepcion_Deduccion")))) Then
                                CadenaError = "Verificar el campo TipoPercepcion_Deduccion del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoDeduccion. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = CadenaError
                                Else
                                    If CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Exit Sub
                                    Row("ErrorMessage") += CadenaError
                                End If
                            End If

                        Case "P", "H", "O", "S"
                            Row("TipoPercepcion_Deduccion") = Me.AjustaCaracteres(Row("TipoPercepcion_Deduccion").ToString(), 3)
                            If (Not ClsGenericBAL.VerifiValue("SATTipoPercepcion", "Clave", CStr(Row("TipoPercepcion_Deduccion")))) Then
                                CadenaError = "Verificar el campo TipoPercepcion_Deduccion del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoPercepcion_Deduccion") & " no existe en el catalogo de TipoPercepcion. "
                                If IsDBNull(Row("ErrorMessage")) Then
                                    Row("ErrorMessage") = CadenaError
                                Else
                                    If CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Exit Sub
                                    Row("ErrorMessage") += CadenaError
                                End If
                            End If

                        ' Movement C is accepted without a catalog check, and the code is left
                        ' unpadded.
                        Case "C"
                            Exit Sub

                        ' Any other movement, including a blank one, is reported here as an
                        ' invalid TipoMovimiento rather than as a bad code.
                        Case Else
                            CadenaError = "Verificar el campo TipoMovimiento del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoMovimiento") & " no es un valor válido. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError

                    End Select

                Case "TIPOHORASEXTRA"
                    ' Only movement H has its overtime type padded to two characters and looked
                    ' up. Rows with other movements are not checked here.
                    If Row("TipoMovimiento").ToString().Trim() = "H" Then
                        Row("TipoHorasExtra") = Me.AjustaCaracteres(Row("TipoHorasExtra").ToString(), 2)

                        If SatTipoHorasExtraBAL Is Nothing Then SatTipoHorasExtraBAL = New CLS_SATTipoHorasBAL
                        If (Not SatTipoHorasExtraBAL.ExisteEnCatalogo(Row("TipoHorasExtra"))) Then

                            CadenaError = "Verificar el campo TipoHorasExtra del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoHorasExtra") & " no existe en el catalogo de TipoHorasExtra. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "DIASHORASEXTRA"
                    If Row("TipoMovimiento").ToString().Trim() = "H" Then
                        ' Checked only for movement H. A blank value is reported with the
                        ' greater-than-zero message.
                        If (String.IsNullOrWhiteSpace(Row("DiasHorasExtra")) OrElse (Not Val(Row("DiasHorasExtra") = 0) = False)) Then
                            CadenaError = "Verificar el campo DiasHorasExtra del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] debe ser mayor a cero. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "TIPOINCAPACIDAD"
                    ' For movement I, the incapacity type is padded to two characters and looked
                    ' up.
                    If Row("TipoMovimiento").ToString().Trim() = "I" Then
                        Row("TipoIncapacidad") = Me.AjustaCaracteres(Row("TipoIncapacidad").ToString(), 2)

                        If SatTipoIncapacidadBAL Is Nothing Then SatTipoIncapacidadBAL = New CLS_SATTipoIncapacidadBAL
                        If (Not SatTipoIncapacidadBAL.ExisteEnCatalogo(Row("TipoIncapacidad"))) Then

                            CadenaError = "Verificar el campo TipoIncapacidad del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoIncapacidad") & " no existe en el catalogo de TipoIncapacidad. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If

                        ' The 014 test compares TipoPercepcion_Deduccion as it stands, so '14'
                        ' matches only if that column was padded earlier. A blank TipoIncapacidad
                        ' has already failed the catalog lookup above, so it can collect both
                        ' messages.
                        If Not String.IsNullOrWhiteSpace(Row("TipoPercepcion_Deduccion")) AndAlso Row("TipoPercepcion_Deduccion") = "014" Then
                            If String.IsNullOrWhiteSpace(Row("TipoIncapacidad")) Then
                                CadenaError = "Verificar el campo TipoIncapacidad del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] no debe ir vacío cuando TipoPercepcion_Deduccion sea 014 y TipoMovimiento sea I. "
                                If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                            End If
                        End If
                    End If

                Case "DIASINCAPACIDAD"
                    ' Both incapacity amount checks pad TipoPercepcion_Deduccion themselves, so
                    ' '14' and '014' behave alike. A blank DiasIncapacidad passes, and only a
                    ' value of zero or less is reported.
                    If Row("TipoMovimiento").ToString().Trim() = "I" AndAlso Me.AjustaCaracteres(Row("TipoPercepcion_Deduccion").ToString(), 3) = "014" Then
                        If Not String.IsNullOrWhiteSpace(Row("DiasIncapacidad")) AndAlso Row("DiasIncapacidad") <= 0 Then
                            CadenaError = "Verificar el campo DiasIncapacidad del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] no debe ir en 0 cuando TipoPercepcion_Deduccion sea 014 y TipoMovimiento sea I. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "DESCUENTOINCAPACIDAD"
                    If Row("TipoMovimiento").ToString().Trim() = "I" AndAlso Me.AjustaCaracteres(Row("TipoPercepcion_Deduccion").ToString(), 3) = "014" Then
                        ' Unlike DiasIncapacidad, a blank DescuentoIncapacidad is reported here
                        ' too. OrElse stops before the numeric comparison for a blank value.
                        If String.IsNullOrWhiteSpace(Row("DescuentoIncapacidad")) OrElse Row("DescuentoIncapacidad") <= 0 Then
                            CadenaError = "Verificar el campo DescuentoIncapacidad del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] no debe ir en 0 cuando TipoPercepcion_Deduccion sea 014 y TipoMovimiento sea I. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "TIPOJORNADA"
                    ' Only a non-blank TipoJornada is padded to two characters and looked up.
                    If Not String.IsNullOrWhiteSpace(Row("TipoJornada")) Then
                        Row("TipoJornada") = Me.AjustaCaracteres(Row("TipoJornada").ToString(), 2)

                        If SatTipoJornadaBAL Is Nothing Then SatTipoJornadaBAL = New CLS_SATTipoJornadaBAL
                        If (Not SatTipoJornadaBAL.ExisteEnCatalogo(Row("TipoJornada"))) Then

                            CadenaError = "Verificar el campo TipoJornada del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoJornada") & " no existe en el catalogo de TipoJornada. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "TIPONOMINA"
                    ' TipoNomina is looked up as typed, with no padding and no blank test.
                    If SatTipoNominaBAL Is Nothing Then SatTipoNominaBAL = New CLS_SATTipoNominaBAL
                    If Not SatTipoNominaBAL.ExisteEnCatalogo(Row("TipoNomina")) Then

                        CadenaError = "Verificar el campo TipoNomima del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoNomina") & " no existe en el catalogo de TipoNomina. "
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If

                Case "TipoOtroPago".ToUpper
                    ' Applies only to movement O with a non-blank value, which is padded to three
                    ' characters and looked up.
                    If Row("TipoMovimiento").ToString().Trim() = "O" AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago")) Then
                        Row("TipoOtroPago") = Me.AjustaCaracteres(Row("TipoOtroPago").ToString(), 3)
                        If (Not ClsGenericBAL.VerifiValue("SATTipoOtroPago", "Clave", CStr(Row("TipoOtroPago")))) Then
                            CadenaError = "Verificar el campo TipoOtroPago del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoOtroPago") & " no existe en el catalogo de TipoOtroPago. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "OTROPAGOCONCEPTO"
                    ' For movement O, a whitespace concept is reported. A DBNull concept never
                    ' reaches this case.
                    If Row("TipoMovimiento").ToString().Trim() = "O" Then
                        If String.IsNullOrWhiteSpace(Row("OtroPagoConcepto")) Then
                            CadenaError = "Verificar el campo OtroPagoConcepto del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] no debe ir vacío. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If
                Case "OTROPAGOCLAVE"
                    ' For movement O, a key shorter than three characters is padded with zeros and
                    ' not reported, while one longer than 15 is reported. For example, '7' becomes
                    ' '007'. Lengths from 3 to 15 pass untouched.
                    If Row("TipoMovimiento").ToString().Trim() = "O" AndAlso (Row("OtroPagoClave").ToString().Trim().Length < 3 OrElse Row("OtroPagoClave").ToString().Trim().Length > 15) Then
                        If Row("OtroPagoClave").ToString().Trim().Length < 3 Then
                            Row("OtroPagoClave") = Row("OtroPagoClave").ToString().Trim.PadLeft(3, "0"c)
                        Else
                            CadenaError = "Verificar el campo OtroPagoClave del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("OtroPagoClave") & " debe tener una longitud entre 3 y 15 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If
                Case "OTROPAGOIMPORTE"
                    If Row("TipoMovimiento").ToString().Trim() = "O" Then
                        ' Val reads only leading numeric characters, so '1,500' counts as 1 and
                        ' non-numeric text counts as 0. A missing or non-positive amount is
                        ' reported for movement O unless TipoOtroPago pads to 002.
                        If IsDBNull(Row("OtroPagoImporte")) OrElse String.IsNullOrWhiteSpace(Row("OtroPagoImporte")) OrElse Val(Row("OtroPagoImporte").ToString().Trim()) <= 0.0 Then
                            If Me.AjustaCaracteres(Row("TipoOtroPago"), 3) <> "002" Then
                                CadenaError = "Verificar el campo OtroPagoImporte del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] no debe ir vacío. "
                                If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                            End If
                        End If
                    End If
                    ' Runs for every movement: with TipoOtroPago 002 and a subsidy present, the
                    ' amount may not exceed the subsidy. For example, an amount of 150 with a
                    ' subsidy of 100 is reported, while equal values pass. The upper-case names
                    ' still find the columns because DataRow lookup by name falls back to a
                    ' case-insensitive match.
                    If Not IsDBNull(Row("OtroPagoSubsidioCausado".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(Row("OtroPagoSubsidioCausado".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago".ToUpper())) Then
                        If Me.AjustaCaracteres(Row("TipoOtroPago".ToUpper()), 3) = "002" Then
                            If Not IsDBNull(Row("OtroPagoImporte".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(Row("OtroPagoImporte".ToUpper())) AndAlso (Val(Row("OtroPagoImporte".ToUpper()).ToString().Trim()) > Val(Row("OtroPagoSubsidioCausado".ToUpper()))) Then
                                CadenaError = String.Format("Verificar el campo [{0}] del NumEmpleado [{1}],  no es menor o igual que el valor del campo {2}. ", "OtroPagoImporte".ToUpper(), Row("NumEmpleado".ToUpper()).ToString().Trim(), "OtroPagoSubsidioCausado".ToUpper())
                                If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                            End If
                        End If
                    End If
                Case "OTROPAGOSUBSIDIOCAUSADO"
                    ' A positive subsidy is allowed only when TipoOtroPago pads to 002. A subsidy
                    ' of 0 or blank text passes whatever the type.
                    If Not IsDBNull(Row("OtroPagoSubsidioCausado")) AndAlso Not String.IsNullOrWhiteSpace(Row("OtroPagoSubsidioCausado")) AndAlso Val(Row("OtroPagoSubsidioCausado").ToString().Trim()) > 0.0 AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago")) Then
                        If Me.AjustaCaracteres(Row("TipoOtroPago"), 3) <> "002" Then
                            CadenaError = "Verificar el campo OtroPagoSubsidioCausado del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("OtroPagoSubsidioCausado") & " debe ser 0.00 cuando TipoOtroPago sea diferente de 002. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If
                Case "COMPENSACIONSALDOAFAVOR"
                    ' When TipoOtroPago pads to 004, a filled CompensacionSaldoAFavor that Val
                    ' reads as zero is reported. Non-numeric text also reads as zero, but a blank
                    ' cell is not checked.
                    If Not IsDBNull(Row("CompensacionSaldoAFavor")) AndAlso Not String.IsNullOrWhiteSpace(Row("CompensacionSaldoAFavor")) AndAlso Val(Row("CompensacionSaldoAFavor").ToString().Trim()) = 0.0 AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago")) AndAlso Me.AjustaCaracteres(Row("TipoOtroPago"), 3) = "004" Then
                        CadenaError = "Verificar el campo CompensacionSaldoAFavor del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("CompensacionSaldoAFavor") & " debe ser mayor a 0.00 cuando TipoOtroPago sea 004. "
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If
                Case "COMPENSACIONANIO"
                    ' This is the same rule as CompensacionSaldoAFavor, applied to the year field
                    ' under TipoOtroPago 004.
                    If Not IsDBNull(Row("CompensacionAnio")) AndAlso Not String.IsNullOrWhiteSpace(Row("CompensacionAnio")) AndAlso Val(Row("CompensacionAnio").ToString().Trim()) = 0.0 AndAlso Not String.IsNullOrWhiteSpace(Row("TipoOtroPago")) AndAlso Me.AjustaCaracteres(Row("TipoOtroPago"), 3) = "004" Then
                        CadenaError = "Verificar el campo CompensacionAnio del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("CompensacionAnio") & " debe ser mayor a 0 cuando TipoOtroPago sea 004. "
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If
                Case "TipoRegimen".ToUpper()
                    ' Padded to two characters and stored before the lookup, so the pairing rules
                    ' below see '2' as '02'.
                    Row("TipoRegimen") = Me.AjustaCaracteres(Row("TipoRegimen").ToString(), 2)
                    If (Not ClsGenericBAL.VerifiValue("SATTipoRegimen", "Clave", CStr(Row("TipoRegimen")))) Then
                        CadenaError = "Verificar el campo TipoRegimen del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("TipoRegimen") & " no existe en el catalogo de TipoRegimen. "
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    Else
                        ' The regime is paired with the contract only when it exists in the
                        ' catalog. 02 to 04 need a contract from 01 to 08, and 05 to 11 or 99 need
                        ' one outside that range. Contract codes in neither list, including a
                        ' blank one, raise no message.
                        Select Case Row("TipoRegimen")
                            Case "02", "03", "04"
                                Select Case Me.AjustaCaracteres(Row("TipoContrato"), 2)
                                    Case "09", "10", "99"
                                        CadenaError = "Verificar el campo TipoRegimen del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("Tiporegimen") & " sólo es válido si TipoContrato tiene un valor entre 01 y 08. "
                                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                                End Select
                            Case "05", "06", "07", "08", "09", "10", "11", "99"
                                Select Case Me.AjustaCaracteres(Row("TipoContrato"), 2)
                                    Case "01", "02", "03", "04", "05", "06", "07", "08"
                                        CadenaError = "Verificar el campo TipoRegimen del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("Tiporegimen") & " sólo es válido si TipoContrato tiene un valor entre 09 y 99. "
                                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                                End Select
                        End Select
                    End If

                Case "CUENTABANCARIA"

                    ' A trimmed account shorter than 10 characters is zero-padded to 11, so
                    ' '12345' becomes '00000012345'. An empty value stays empty, because
                    ' AjustaCaracteres returns empty input unchanged.
                    If (Row("CuentaBancaria").ToString().Trim().Length < 10) Then
                        Row("CuentaBancaria") = Me.AjustaCaracteres(Row("CuentaBancaria").ToString().Trim, 11)
                    Else
                        ' After carriage returns are removed, lengths 10, 11, 15, 16 and 18 pass,
                        ' and any other length is reported.
                        If Not IsDBNull(Row("CuentaBancaria")) AndAlso Not String.IsNullOrWhiteSpace(Row("CuentaBancaria").ToString().Trim) AndAlso CStr(Row("CuentaBancaria")).Trim.Replace(Chr(13), "").Length <> 10 AndAlso CStr(Row("CuentaBancaria")).Trim.Replace(Chr(13), "").Length <> 11 AndAlso CStr(Row("CuentaBancaria")).Trim.Replace(Chr(13), "").Length <> 15 AndAlso CStr(Row("CuentaBancaria")).Trim.Replace(Chr(13), "").Length <> 16 AndAlso CStr(Row("CuentaBancaria")).Trim.Replace(Chr(13), "").Length <> 18 Then
                            CadenaError = "Verificar el campo CuentaBancaria del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] la longitud del valor " + Row("CuentaBancaria").ToString().Trim() + " debe ser de 11, 15, 16 o 18 digitos. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                    ' The check-digit test runs only when the trimmed account is exactly 18
                    ' characters long. Its characters are handed to
                    ' CLS_Banco.EsDigitoVerificadorClabeCorrecto.
                    If Row("CuentaBancaria").ToString().Trim().Length = 18 AndAlso Not (New CLS_Banco).EsDigitoVerificadorClabeCorrecto(CType(Row("CuentaBancaria").ToString().Trim(), String).ToCharArray) Then
                        CadenaError = "Verificar el campo CuentaBancaria del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el dígito de control de la CLABE es incorrecto. "
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If
                Case "CLABE"
                    ' Only the length is tested here: the value must be 18 characters after
                    ' trimming and removing carriage returns. The check-digit test applies only to
                    ' CuentaBancaria.
                    If Not IsDBNull(Row("CLABE")) AndAlso Not String.IsNullOrWhiteSpace(Row("CLABE")) Then
                        If CType(Row("CLABE"), String).Trim.Replace(Chr(13), "").Length <> 18 Then
                            CadenaError = "Verificar el campo CLABE del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("CLABE") & " no es valido. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "CLAVE"
                    ' Uses the private one-argument overload, which pads with zeros to at least
                    ' three characters but, unlike AjustaCaracteres, never shortens. For example,
                    ' '7' becomes '007' and '1234' stays as it is.
                    Row("Clave") = Me.validateFields(Row("Clave"))

                Case "CURP"
                    ' A non-blank CURP must be exactly 18 characters once trimmed.
                    If Not IsDBNull(Row("CURP")) AndAlso Not String.IsNullOrWhiteSpace(Row("CURP")) Then
                        If CType(Row("CURP"), String).Trim().Length <> 18 Then
                            CadenaError = "Verificar el campo CURP del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("CURP") & " no es valido o verificar la longitud, debe ser de 18 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "RFC"
                    If Not IsDBNull(Row("RFC")) AndAlso Not String.IsNullOrWhiteSpace(Row("RFC")) Then
                        ' The 13-character test counts the raw value without trimming, so a
                        ' trailing space makes an otherwise correct RFC fail.
                        If CType(Row("RFC"), String).Length <> 13 Then
                            CadenaError = "Verificar el campo RFC del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("RFC") & " no es valido o verificar la longitud, debe ser de 13 caracteres. "
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "FechaInicialPago".ToUpper()

                    ' A value that matches Exp is rewritten as yyyy-MM-dd in the row. The new text
                    ' no longer matches Exp, so other cases test Exp first to know which form they
                    ' are reading.
                    Dim FechaIniPago = CType(Row("FechaInicialPago"), String)
                    Dim Re As New Regex(Exp)
                    If Re.IsMatch(FechaIniPago) Then
                        Row("FechaInicialPago") = GetFechaForma(Row("FechaInicialPago").ToString)
                    Else
                        CadenaError = "Verificar el campo FechaInicialPago del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("FechaInicialPago") & " formato no valido, Solo se permite con formato [dd/MM/yyyy] ejemplo: " + DateTime.Now.ToString("dd/MM/yyyy")
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If

                Case "FechaFinalPago".ToUpper()

                    ' Same handling as FechaInicialPago. CreateClaveNomina has already parsed the
                    ' raw text before this rewrite.
                    Dim FechaFinPago = CType(Row("FechaFinalPago"), String)
                    Dim Re As New Regex(Exp)
                    If Re.IsMatch(FechaFinPago) Then
                        Row("FechaFinalPago") = GetFechaForma(Row("FechaFinalPago").ToString)
                    Else
                        CadenaError = "Verificar el campo FechaFinalPago del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("FechaFinalPago") & " formato no valido, Solo se permite con formato [dd/MM/yyyy] ejemplo: " + DateTime.Now.ToString("dd/MM/yyyy")
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If

                Case "FechaInicioRelLaboral".ToUpper()

                    Dim FechaInicioRelLaboral = CType(Row("FechaInicioRelLaboral"), String)
                    Dim Re As New Regex(Exp)
                    If Re.IsMatch(FechaInicioRelLaboral) AndAlso Me.EsFechaValida(FechaInicioRelLaboral) Then
                        Row("FechaInicioRelLaboral") = GetFechaForma(Row("FechaInicioRelLaboral").ToString)
                    Else
                        CadenaError = "Verificar el campo FechaInicialRelLaboral del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("FechaInicioRelLaboral") & " formato no valido, Solo se permite con formato [dd/MM/yyyy] ejemplo: " + DateTime.Now.ToString("dd/MM/yyyy")
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If

                Case "FechaPago".ToUpper()

                    ' A blank FechaPago is skipped without a message; only a filled one is checked
                    ' for format and order.
                    If Not IsDBNull(Row("FechaPago")) AndAlso Not String.IsNullOrWhiteSpace(Row("FechaPago")) Then
                        Dim FechaPago = CType(Row("FechaPago"), String)
                        Dim Re As New Regex(Exp)
                        If Re.IsMatch(FechaPago) AndAlso Me.EsFechaValida(FechaPago) Then
                            Row("FechaPago") = Me.GetFechaForma(Row("FechaPago").ToString)
                            ' FechaInicialPago may already be in yyyy-MM-dd form if its column
                            ' came earlier, so Exp decides whether to convert it first. Both sides
                            ' are then parsed with Convert.ToDateTime under the current culture,
                            ' and a FechaInicialPago it cannot parse throws instead of being
                            ' reported. Equal dates pass; only an earlier FechaPago is reported.
                            If Convert.ToDateTime(Row("FechaPago").ToString) < Convert.ToDateTime(If(Re.IsMatch(Row("FechaInicialPago").ToString), Me.GetFechaForma(Row("FechaInicialPago").ToString), Row("FechaInicialPago").ToString)) Then
                                CadenaError = " Verificar el campo FechaPago del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("FechaPago") & " Debe de ser mayor que FechaInicialPago  [" & Row("FechaInicialPago").ToString.Trim & "]"
                                If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                            End If
                        Else
                            CadenaError = "Verificar el campo FechaPago del NumEmpleado [" + Row("NumEmpleado").ToString().Trim() + "] el valor " & Row("FechaPago") & " formato no valido, Solo se permite con formato [dd/MM/yyyy] ejemplo: " + DateTime.Now.ToString("dd/MM/yyyy")
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                Case "TipoRelacion".ToUpper()
                    ' Any non-blank value other than 04 after two-character normalization is
                    ' reported, and the normalized form is stored. A value that normalizes to 04,
                    ' such as '4', is kept as typed, because the store happens only in the
                    ' reporting branch.
                    If Not String.IsNullOrWhiteSpace(Row("TipoRelacion".ToUpper())) Then
                        If Not Me.AjustaCaracteres(Row("TipoRelacion".ToUpper()).ToString(), 2).ToString.Equals("04") Then
                            Row("TipoRelacion".ToUpper()) = Me.AjustaCaracteres(Row("TipoRelacion".ToUpper()).ToString(), 2)
                            CadenaError = String.Format("Verifica el campo [{0}]  del empleado [{1}] el valor [{2}] no es valido para Recibo de Nomina.", "TipoRelacion".ToUpper(), Row("NumEmpleado".ToUpper()).ToString().Trim(), Row("TipoRelacion".ToUpper()).ToString())
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                    ' A filled UUID with a blank TipoRelacion is reported. A blank never
                    ' normalizes to 04, so the inner test always holds here.
                    If Not IsDBNull(Row("UUID".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(Row("UUID".ToUpper())) Then
                        If String.IsNullOrWhiteSpace(Row("TipoRelacion".ToUpper())) Then
                            If Not Me.AjustaCaracteres(Row("TipoRelacion".ToUpper()).ToString(), 2).ToString.Equals("04") Then
                                CadenaError = String.Format("Verifica el campo [{0}]  del empleado [{1}] no es valido, si el campo [{2}] esta vacio o diferencte a 04.", "UUID".ToUpper(), Row("NumEmpleado".ToUpper()).ToString().Trim(), "TipoRelacion".ToUpper())
                                If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                            End If
                        End If
                    End If

                Case "UUID".ToUpper()

                    ' Only the length of a UUID is checked, at least 36 characters, and only when
                    ' TipoRelacion is present and not 04.
                    If Not IsDBNull(Row("TipoRelacion".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(Row("TipoRelacion".ToUpper())) AndAlso Not Me.AjustaCaracteres(Row("TipoRelacion".ToUpper()).ToString(), 2).ToString.Equals("04") AndAlso Not String.IsNullOrWhiteSpace(Row("UUID".ToUpper())) Then
                        If Not Row("UUID".ToUpper()).ToString.Length >= 36 Then
                            CadenaError = String.Format("Verifica el campo [{0}]  del empleado [{1}] el valor [{2}] no es valido.", "UUID".ToUpper(), Row("NumEmpleado".ToUpper()).ToString().Trim(), Row("UUID".ToUpper()).ToString())
                            If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                        End If
                    End If

                    ' Any present TipoRelacion requires a UUID. This case is reached only when the
                    ' UUID cell is not DBNull, so it catches empty or whitespace text.
                    If Not IsDBNull(Row("TipoRelacion".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(Row("TipoRelacion".ToUpper())) AndAlso String.IsNullOrWhiteSpace(Row("UUID".ToUpper())) Then
                        CadenaError = String.Format("Verifica el campo [{0}]  del empleado [{1}] es requerido, cuando el campo {2} no esta vacio. ", "UUID".ToUpper(), Row("NumEmpleado".ToUpper()).ToString().Trim(), "TipoRelacion".ToUpper())
                        If IsDBNull(Row("ErrorMessage")) Then Row("ErrorMessage") = CadenaError Else If Not CType(Row("ErrorMessage"), String).Contains(CadenaError) Then Row("ErrorMessage") += CadenaError
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' describe la verificacion del campo clave de empleado, no debe de ser menor a 3 digitos y debe de ser concatenaco con ceros
        ''' </summary>
        ''' <param name="RowValue"></param>
        ''' <remarks></remarks>
        Private Function validateFields(ByVal RowValue As Object) As String

            Dim Value As String = String.Empty

            Value = RowValue.ToString.Trim

            If Value.Length < 3 Then

                ' Each pass adds one leading zero, so '5' becomes '005' after two passes. Values
                ' of three or more characters are returned trimmed but otherwise unchanged.
                While Value.Length < 3

                    Value = String.Format("0{0}", Value)

                End While

            End If

            Return Value

        End Function

        ''' <summary>
        ''' A row counts when any one cell is neither DBNull nor whitespace, and all-blank rows are
        ''' skipped without a message but still counted in iContador. The four added columns are
        ''' still DBNull when this runs, so only the sheet's own cells decide.
        ''' </summary>
        Private Function ValidateRow(ByVal row As DataRow) As Boolean
            For Each _col As DataColumn In row.Table.Columns
                If IsDBNull(row(_col)) = False AndAlso String.IsNullOrWhiteSpace(CType(row(_col), String)) = False Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Completa caracteres al principio de la cadena a traves de una orden de ceros
        ''' </summary>
        ''' <param name="Cadena"></param>
        ''' <param name="NumeroDeCaracteres"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AjustaCaracteres(ByVal Cadena As String, ByVal NumeroDeCaracteres As Integer) As String
            ' Left-pads with zeros, or keeps only the rightmost characters, so the result has
            ' exactly NumeroDeCaracteres characters. For example, '4' with width 2 gives '04'.
            Dim nCadena As String = Cadena
            ' Nothing, an empty string or a width of zero or less returns the input unchanged. A
            ' blank code therefore stays blank instead of becoming zeros.
            If (Not String.IsNullOrEmpty(Cadena)) AndAlso NumeroDeCaracteres > 0 Then
                If Cadena.Length < NumeroDeCaracteres Then
                    nCadena = New String("0"c, NumeroDeCaracteres - Cadena.Length) + Cadena
                Else
                    ' Longer input keeps its rightmost characters, so '40012' with width 3 gives
                    ' '012' and the leading characters are dropped whatever they are.
                    nCadena = Cadena.Substring(Cadena.Length - NumeroDeCaracteres)
                End If
            End If
            Return nCadena
        End Function

        ''' <summary>
        ''' Renames each column in place before any lookup by name, so a header such as 'Num
        ''' Empleado' becomes NumEmpleado. Only ü, Ü and spaces are changed, and other accented
        ''' letters are kept. A rename that produces a name another column already has throws and
        ''' ends the load.
        ''' </summary>
        Private Sub SetAndVerifyColumnNameAtFileInput(ByRef dt As DataTable)
            '' Normaliza columnas y las compara
            For Each col As DataColumn In dt.Columns
                col.ColumnName = col.ColumnName.Replace("Ü", "U")
                col.ColumnName = col.ColumnName.Replace("ü", "u")
                col.ColumnName = col.ColumnName.Replace(" ", "")
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds a day, month, year text, or month, day, year when tipo is False, in the Formato
        ''' pattern, which is yyyy-MM-dd by default. The separator is '/' or '-', and when both
        ''' appear the '-' split is used. Text with neither leaves array unset, but every caller in
        ''' this class passes only values that already matched Exp.
        ''' </summary>
        Private Function GetFechaForma(ByVal val As String, Optional ByVal tipo As Boolean = True, Optional ByVal Formato As String = "yyyy-MM-dd") As String
            Dim fecha As DateTime
            Dim array As String()

            If val.Contains("/") Then
                array = val.Split("/"c)
            End If

            If val.Contains("-") Then
                array = val.Split("-"c)
            End If

            If tipo Then
                ' Splitting on a space drops any time part, so "05/03/2024 00:00:00" still gives a
                ' year of 2024. New DateTime throws ArgumentOutOfRangeException for a day the
                ' month lacks, such as 31/02/2024, which Exp lets through. validateFields tests
                ' FechaPago and FechaInicioRelLaboral with EsFechaValida first and reports such a
                ' value on the row.
                fecha = New DateTime(CInt(array(2).Split(" "c)(0)), CInt(array(1).Split(" "c)(0)), CInt(array(0).Split(" "c)(0)))

            Else
                ' With tipo False, day and month swap places. No caller in this class passes
                ' False.
                fecha = New DateTime(CInt(array(2).Split(" "c)(0)), CInt(array(0).Split(" "c)(0)), CInt(array(1).Split(" "c)(0)))
            End If
            ' With the default Formato, a dd/MM/yyyy input comes back as yyyy-MM-dd, which is the
            ' form the other date cases recognise because it no longer matches Exp.
            Return fecha.ToString(Formato)
        End Function

        ''' <summary>
        ''' Only ArgumentOutOfRangeException counts as invalid, for example day 00, or day 31 with
        ''' month 02. Any other exception from GetFechaForma propagates to the caller.
        ''' </summary>
        Private Function EsFechaValida(ByVal val As String) As Boolean
            Try
                Me.GetFechaForma(val)
                Return True
            Catch ex As ArgumentOutOfRangeException
                Return False
            End Try
        End Function

    End Class
End Namespace
