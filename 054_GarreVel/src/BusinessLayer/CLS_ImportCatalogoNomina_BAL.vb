' Loads a payroll accumulation spreadsheet, checks its column layout and stages each row into the
' "TrabAcumuladosNomina" book. It then hands validation, import, cancel and cleanup to stored
' procedures through CLS_ImportINomina_DAL and SqlHelper. Callers see progress and results only as
' CLS_BackgroundResponseInfo events, with StepCustom set to OPENSPLASIMA, PROCESS, FINISHED, ERROR
' or ERRORIMPORT. Prepare runs first: it empties staging, fills it and returns the validation
' table. ExectStoredMigration runs afterwards, and it reads the CallBack property rather than a
' parameter.
Imports System.IO
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.DataLayer
Imports GarreVel.EntityObjects

Namespace BusinessLayer
    Public Class CLS_ImportCatalogoNomina_BAL

        ''' <summary>
        ''' One DAL instance, shared by the truncate, clean, validate and revert-check methods
        ''' below.
        ''' </summary>
        Dim ImportNominaDal As New CLS_ImportINomina_DAL
        ''' <summary>
        ''' Backing field for CallBack. Only ExectStoredMigration reads it, because Prepare and
        ''' Preparee take their own callback argument, which shadows this property inside them.
        ''' </summary>
        Dim _CallBack As CLS_BackgroundCallBack

        Public Property CallBack As CLS_BackgroundCallBack
            Get
                Return _CallBack
            End Get
            Set(value As CLS_BackgroundCallBack)
                _CallBack = value
            End Set
        End Property


        ''' <summary>
        ''' Loads the workbook and checks that a sheet named "Hoja1" exists. A missing sheet or any
        ''' load failure raises ERROR with the message.
        ''' </summary>
        Public Sub Preparee(ByVal CallBack As CLS_BackgroundCallBack, ByVal Path As String)
            Try

                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Cargando Excel", .MssgDet = "Este proceso puede demorar varios minutos."})
                Dim ds As DataSet
                ds = GetDataToExcel(Path)


                ' When the sheet exists, no further event follows the opening one. Only its
                ' absence is reported.
                If ds.Tables.Contains("Hoja1") Then
                    Dim tabla As DataTable = ds.Tables("Hoja1")
                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = "no existe hoja"})
                    Exit Sub
                End If

            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
            End Try
        End Sub
        ''' <summary>
        ''' Turns a cell's text into a Decimal rounded to two places. The "{0:n}" format leaves a
        ''' String argument unchanged, so the text itself goes to Double through Visual Basic's
        ''' implicit conversion, which follows the current culture. With "." as the decimal
        ''' separator, "1234.5678" becomes 1234.57. Text that cannot be converted raises an
        ''' exception, which is rethrown carrying only the original message.
        ''' </summary>
        Public Function ConvertValue(ByVal dato As String) As Decimal
            Dim vReturn As Decimal = 0
            Try

                Dim valor As Double = 0
                valor = String.Format("{0:n}", dato)
                vReturn = Math.Round(valor, 2)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return vReturn
        End Function

        ''' <summary>
        ''' Picks the reader by extension. Only ".xls", compared case-sensitively, goes to
        ''' CLS_Excel.GetExcelData; anything else, including ".xlsx" or ".XLS", goes to
        ''' GetDataOfExcel. Failures are rethrown with "GetDataToExcel:" before the message.
        ''' </summary>
        Public Function GetDataToExcel(ByVal Path As String) As DataSet
            Try
                Dim fileinfo As New FileInfo(Path)
                If fileinfo.Extension.Equals(".xls") Then
                    Return CLS_Excel.GetExcelData(Path)
                Else
                    Return CLS_Excel.GetDataOfExcel(Path)
                End If

            Catch ex As Exception
                Throw New Exception(String.Format("GetDataToExcel:  {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Fills staging and validates it. When Data is Nothing, the rows come from the first table
        ''' of the workbook at Path. Otherwise the caller's table is used as given: the layout check
        ''' and the blank-key filter are skipped, and Path is ignored. On success, FINISHED carries
        ''' the table from ValidaData(ByRFC). On failure, ERROR reports the zero-based index of the
        ''' failing row.
        ''' </summary>
        Public Sub Prepare(ByVal CallBack As CLS_BackgroundCallBack, ByVal Path As String, ByVal ByRFC As Boolean, ByVal Data As DataTable)
            ' Declared outside the Try so that the catch can put the row index into the error
            ' text.
            Dim codeError As Integer
            Try

                If Data Is Nothing Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Cargando Excel", .MssgDet = "Este proceso puede demorar varios minutos."})

                    Dim ds As DataSet
                    ds = GetDataToExcel(Path)
                    Dim CFG As New CLS_NorberiaConfig_BAL
                    Dim ConfigINFO As CLS_NorberiaConfig_INFO
                    ConfigINFO = CFG.GetConfig
                    ' Only the first sheet is read, whatever its name.
                    Data = ds.Tables(0)
                    Dim arrColumns() As String
                    ' ClavesAT decides whether CLAVE_SAT belongs to the layout: 19 columns with
                    ' it, 18 without. The count must match exactly, so an extra column fails even
                    ' when every required name is present.
                    If ConfigINFO.ClavesAT Then
                        arrColumns = {"CLAVE_TRABAJADOR", "CLAVE_SAT", "RFC_TRABAJADOR", "EMPRESA", "ANIO", "CLAVE_CONCEPTO", "TIPO", "ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}
                        If data.Columns.Count <> 19 Then
                            Throw New Exception("La estructura de la hoja no es correcta")
                        End If
                    Else
                        arrColumns = {"CLAVE_TRABAJADOR", "RFC_TRABAJADOR", "EMPRESA", "ANIO", "CLAVE_CONCEPTO", "TIPO", "ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}
                        If data.Columns.Count <> 18 Then
                            Throw New Exception("La estructura de la hoja no es correcta")
                        End If

                    End If

                    ' Every expected header must exist by name, and the error names the first one
                    ' missing.
                    For Each field As String In arrColumns
                        If Not Data.Columns.Contains(field) Then
                            Throw New Exception("La estructura de la hoja no es correcta: Columna " & field)
                        End If
                    Next
                    ' Keeps only rows with a non-empty CLAVE_TRABAJADOR, so any index reported
                    ' later refers to this filtered table, not to spreadsheet rows.
                    ' CopyToDataTable throws when no row qualifies, and that surfaces as an ERROR
                    ' event.
                    Data = Data.Select(String.Format("[{0}] <> ''", "CLAVE_TRABAJADOR")).CopyToDataTable()

                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Validando registros", .MssgDet = "Este proceso puede demorar varios minutos."})

                End If

                ' After success the returned index is not used; the error path reads the index
                ' from the exception instead.
                codeError = InsertAcumMaxivo(CallBack, Data)
                Dim tabla As DataTable = ValidaData(ByRFC)

                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .TableValue = tabla, .MssgDet = "Preparación terminada"})

            Catch ex As Exception
                ' InsertAcumMaxivo puts the failing row index in the exception's Data under
                ' "IndexError". Failures before its loop leave codeError at 0.
                If ex.Data.Contains("IndexError") Then codeError = CInt(ex.Data("IndexError"))
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = String.Format("Error el Recorrido {0}:{1}", codeError, ex.Message)})
            End Try
        End Sub

        ''' <summary>
        ''' Empties the staging book, turns each input row into one or two staging rows and writes
        ''' them in batches through CLS_StructureBook_BAL.InsertBook. Returns the last index
        ''' visited, which is 0 for an empty table. On failure it throws a new exception whose
        ''' Data("IndexError") holds the row being processed.
        ''' </summary>
        Public Function InsertAcumMaxivo(ByVal CallBack As CLS_BackgroundCallBack, ByVal Data As DataTable) As Integer
            Dim IndexError As Integer = 0
            Try
                TruncateBookAcum()
                Dim [structure] As New CLS_StructureBook_BAL
                Dim CFG As New CLS_NorberiaConfig_BAL
                Dim ConfigINFO As CLS_NorberiaConfig_INFO
                ConfigINFO = CFG.GetConfig
                ' BookList holds the single target book, and InsertBook always receives the whole
                ' list.
                Dim BookList As New List(Of CLS_StructureBook_BAL) From {New CLS_StructureBook_BAL("TrabAcumuladosNomina", 1)}
                Dim BookTrabAcum As CLS_StructureBook_BAL = BookList.Find(Function(item) item.BookName = "TrabAcumuladosNomina")
                Dim RowTrabAcum As DataRow
                Dim RowTrabAcumAnt As DataRow
                Dim Valor As Decimal = 0
                Dim TipoConcepto As String = String.Empty
                Dim cont As Integer = 0
                Dim ClaveCpto As String = String.Empty
                For index = 0 To Data.Rows.Count - 1
                    IndexError = index
                    ' Progress is one-based, so the last PROCESS event equals Data.Rows.Count.
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "PROCESS", .IntValue = index + 1})

                    ' A row is skipped only when all five key columns are blank. One filled key is
                    ' enough to stage it, even if the others are empty.
                    If Not String.IsNullOrWhiteSpace(Data.Rows(index)("CLAVE_TRABAJADOR")) OrElse Not String.IsNullOrWhiteSpace(Data.Rows(index)("RFC_TRABAJADOR")) OrElse Not String.IsNullOrWhiteSpace(Data.Rows(index)("EMPRESA")) OrElse Not String.IsNullOrWhiteSpace(Data.Rows(index)("CLAVE_CONCEPTO")) OrElse Not String.IsNullOrWhiteSpace(Data.Rows(index)("ANIO")) Then
                        cont = 0
                        RowTrabAcum = BookTrabAcum.Data.NewRow
                        RowTrabAcumAnt = BookTrabAcum.Data.NewRow

                        ' A table passed in by the caller may lack TIPO; then every row is treated
                        ' as type "N".
                        If Data.Columns.Contains("TIPO") Then
                            RowTrabAcum("TIPO") = Data.Rows(index)("TIPO").ToString.Trim.ToUpper
                        Else
                            RowTrabAcum("TIPO") = "N"
                        End If

                        TipoConcepto = RowTrabAcum("TIPO")

                        Dim Presion As String = String.Empty
                        ClaveCpto = Data.Rows(index)("CLAVE_CONCEPTO").ToString.Trim
                        ' Two-character concept keys are left-padded with "0" to three characters,
                        ' so "51" becomes "051". Keys of any other length are kept as trimmed.
                        If ClaveCpto.ToString.Trim.Length = 2 Then
                            ClaveCpto = ClaveCpto.Trim.PadLeft("3", "0")
                        End If


                        ' Keys are trimmed and upper-cased before staging; the concept key takes
                        ' the padded value instead. CLAVE_SAT is written only when ClavesAT is on
                        ' and the column exists.
                        RowTrabAcum("CLAVE_TRABAJADOR") = Data.Rows(index)("CLAVE_TRABAJADOR").ToString.Trim.ToUpper
                        RowTrabAcum("RFC_TRABAJADOR") = Data.Rows(index)("RFC_TRABAJADOR").ToString.Trim.ToUpper
                        If ConfigINFO.ClavesAT Then
                            If Data.Columns.Contains("CLAVE_SAT") Then
                                RowTrabAcum("CLAVE_SAT") = Data.Rows(index)("CLAVE_SAT").ToString.Trim.ToUpper
                            End If
                        End If
                        RowTrabAcum("EMPRESA") = Data.Rows(index)("EMPRESA").ToString.Trim.ToUpper
                        RowTrabAcum("ANIO") = Data.Rows(index)("ANIO").ToString.Trim.ToUpper
                        RowTrabAcum("CLAVE_CONCEPTO") = ClaveCpto
                        RowTrabAcum("ENERO") = 0
                        RowTrabAcum("FEBRERO") = 0
                        RowTrabAcum("MARZO") = 0
                        RowTrabAcum("ABRIL") = 0
                        RowTrabAcum("MAYO") = 0
                        RowTrabAcum("JUNIO") = 0
                        RowTrabAcum("JULIO") = 0
                        RowTrabAcum("AGOSTO") = 0
                        RowTrabAcum("SEPTIEMBRE") = 0
                        RowTrabAcum("OCTUBRE") = 0
                        RowTrabAcum("NOVIEMBRE") = 0
                        RowTrabAcum("DICIEMBRE") = 0


                        ' For any type other than "C", a companion row gets the same keys and the
                        ' opposite type. "P" pairs with "D", and every other type pairs with "P".
                        ' The exception is concept "51A" of type "O", which pairs with another
                        ' "O". Negative monthly amounts go to this companion.
                        If Not TipoConcepto.Equals("C") Then

                            RowTrabAcumAnt("TIPO") = IIf(TipoConcepto.Equals("P"), "D", "P")
                            If Data.Rows(index)("CLAVE_CONCEPTO").ToString.Trim.ToUpper.Equals("51A") And TipoConcepto.Equals("O") Then
                                RowTrabAcumAnt("TIPO") = "O"
                            End If

                            RowTrabAcumAnt("CLAVE_TRABAJADOR") = Data.Rows(index)("CLAVE_TRABAJADOR").ToString.Trim.ToUpper
                            RowTrabAcumAnt("RFC_TRABAJADOR") = Data.Rows(index)("RFC_TRABAJADOR").ToString.Trim.ToUpper
                            RowTrabAcumAnt("EMPRESA") = Data.Rows(index)("EMPRESA").ToString.Trim.ToUpper
                            If ConfigINFO.ClavesAT Then
                                If Data.Columns.Contains("CLAVE_SAT") Then
                                    RowTrabAcumAnt("CLAVE_SAT") = Data.Rows(index)("CLAVE_SAT").ToString.Trim.ToUpper
                                End If
                            End If
                            RowTrabAcumAnt("ANIO") = Data.Rows(index)("ANIO").ToString.Trim.ToUpper
                            RowTrabAcumAnt("CLAVE_CONCEPTO") = ClaveCpto
                            RowTrabAcumAnt("ENERO") = 0
                            RowTrabAcumAnt("FEBRERO") = 0
                            RowTrabAcumAnt("MARZO") = 0
                            RowTrabAcumAnt("ABRIL") = 0
                            RowTrabAcumAnt("MAYO") = 0
                            RowTrabAcumAnt("JUNIO") = 0
                            RowTrabAcumAnt("JULIO") = 0
                            RowTrabAcumAnt("AGOSTO") = 0
                            RowTrabAcumAnt("SEPTIEMBRE") = 0
                            RowTrabAcumAnt("OCTUBRE") = 0
                            RowTrabAcumAnt("NOVIEMBRE") = 0
                            RowTrabAcumAnt("DICIEMBRE") = 0

                        End If


                        ' Every month follows the same split. For types other than "C", a negative
                        ' amount goes to the companion row as a positive number and increments
                        ' cont; zero or a positive amount stays on the main row. For example, TIPO
                        ' "P" with ENERO -150.50 gives a "D" companion with ENERO 150.50 and a
                        ' main ENERO of 0. cont restarts at zero for each row.
                        Valor = ConvertValue(Data.Rows(index)("ENERO"))

                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("ENERO") = Valor * -1
                            Else
                                RowTrabAcum("ENERO") = Valor
                            End If
                        Else
                            ' Type "C" gets no companion, and the amount stays on the main row.
                            ' From January through March, a negative is stored as its absolute
                            ' value.
                            RowTrabAcum("ENERO") = Valor
                            If Valor < 0 Then
                                RowTrabAcum("ENERO") = Valor * -1
                            End If
                        End If

                        Valor = ConvertValue(Data.Rows(index)("FEBRERO"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("FEBRERO") = Valor * -1
                            Else
                                RowTrabAcum("FEBRERO") = Valor
                            End If
                        Else
                            RowTrabAcum("FEBRERO") = Valor

                            If Valor < 0 Then
                                RowTrabAcum("FEBRERO") = Valor * -1
                            End If

                        End If

                        Valor = ConvertValue(Data.Rows(index)("MARZO"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("MARZO") = Valor * -1
                            Else
                                RowTrabAcum("MARZO") = Valor
                            End If
                        Else
                            If Valor < 0 Then
                                RowTrabAcum("MARZO") = Valor * -1
                            Else
                                RowTrabAcum("MARZO") = Valor
                            End If

                        End If


                        Valor = ConvertValue(Data.Rows(index)("ABRIL"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("ABRIL") = Valor * -1
                            Else
                                RowTrabAcum("ABRIL") = Valor
                            End If
                        Else
                            ' From April on, type "C" amounts are copied with their sign, so
                            ' negatives stay negative.
                            RowTrabAcum("ABRIL") = Valor


                        End If


                        Valor = ConvertValue(Data.Rows(index)("MAYO"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("MAYO") = Valor * -1
                            Else
                                RowTrabAcum("MAYO") = Valor
                            End If
                        Else
                            RowTrabAcum("MAYO") = Valor
                        End If


                        Valor = ConvertValue(Data.Rows(index)("JUNIO"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("JUNIO") = Valor * -1
                            Else
                                RowTrabAcum("JUNIO") = Valor
                            End If
                        Else
                            RowTrabAcum("JUNIO") = Valor
                        End If


                        Valor = ConvertValue(Data.Rows(index)("JULIO"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("JULIO") = Valor * -1
                            Else
                                RowTrabAcum("JULIO") = Valor
                            End If
                        Else
                            RowTrabAcum("JULIO") = Valor
                        End If


                        Valor = ConvertValue(Data.Rows(index)("AGOSTO"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("AGOSTO") = Valor * -1
                            Else
                                RowTrabAcum("AGOSTO") = Valor
                            End If
                        Else
                            RowTrabAcum("AGOSTO") = Valor

                        End If


                        Valor = ConvertValue(Data.Rows(index)("SEPTIEMBRE"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("SEPTIEMBRE") = Valor * -1
                            Else
                                RowTrabAcum("SEPTIEMBRE") = Valor
                            End If
                        Else
                            RowTrabAcum("SEPTIEMBRE") = Valor
                        End If


                        Valor = ConvertValue(Data.Rows(index)("OCTUBRE"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("OCTUBRE") = Valor * -1
                            Else
                                RowTrabAcum("OCTUBRE") = Valor
                            End If
                        Else
                            RowTrabAcum("OCTUBRE") = Valor
                        End If


                        Valor = ConvertValue(Data.Rows(index)("NOVIEMBRE"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("NOVIEMBRE") = Valor * -1
                            Else
                                RowTrabAcum("NOVIEMBRE") = Valor
                            End If
                        Else
                            RowTrabAcum("NOVIEMBRE") = Valor
                        End If


                        Valor = ConvertValue(Data.Rows(index)("DICIEMBRE"))
                        If Not TipoConcepto.Equals("C") Then
                            If Valor < 0 Then
                                cont += 1
                                RowTrabAcumAnt("DICIEMBRE") = Valor * -1
                            Else
                                RowTrabAcum("DICIEMBRE") = Valor
                            End If
                        Else
                            RowTrabAcum("DICIEMBRE") = Valor
                        End If

                        ' The main row is always added. The companion is added only when at least
                        ' one month was negative, so a row without negatives yields a single
                        ' staging row.
                        BookTrabAcum.AddRow(RowTrabAcum)
                        If cont > 0 Then
                            BookTrabAcum.AddRow(RowTrabAcumAnt)
                        End If

                        ' When the book holds exactly 1000 rows, they are written to the database.
                        ' The in-memory data is then cleared so the next rows start a new batch.
                        If BookTrabAcum.Data.Rows.Count = 1000 Then
                            [structure].InsertBook(BookList)
                            BookTrabAcum = BookList.Find(Function(it) it.BookName = "TrabAcumuladosNomina")
                            BookTrabAcum.Data.Clear()
                        End If

                    End If
                Next
                ' Writes whatever remains after the last batch, which is the whole table when it
                ' had fewer rows than a batch.
                [structure].InsertBook(BookList)
                Return IndexError
            Catch ex As Exception
                ' Rethrown with only the message plus the row index that Prepare reads.
                Dim exRow As New Exception(ex.Message)
                exRow.Data("IndexError") = IndexError
                Throw exRow
            End Try
        End Function

        ''' <summary>
        ''' Runs the final step on the staged rows and reports through the CallBack property, which
        ''' must be assigned first. When CancelAcum is set, the cancel procedure runs regardless of
        ''' ByRFC. Otherwise ByRFC chooses between the procedures with and without RFC. The first
        ''' result row must carry "Res": "1" means success, and any other text becomes the
        ''' ERRORIMPORT message.
        ''' </summary>
        Public Sub ExectStoredMigration(ByVal ByRFC As Boolean, ByVal CancelAcum As Boolean)

            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "OPENSPLASIMA", .MssgGral = "Importando Acumulados Nomina", .MssgDet = "Este proceso puede demorar varios minutos."})
                Dim dt As DataTable

                If Not CancelAcum Then
                    If ByRFC Then
                        dt = SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTACUMULADOSNOMINA", Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
                    Else
                        dt = SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTACUMULADOSNOMINASINRFC", Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
                    End If
                Else
                    dt = SqlHelper.GetTableFromStoredProcedure("usp_RPT_CANCELTRABACUM", Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
                End If

                ' An empty result set fails here and is reported as ERRORIMPORT through the catch.
                Dim Result As String = dt.Rows(0)("Res")
                If Result.Equals("1") Then
                    ' FINISHED is raised before staging is emptied. If truncating then fails, the
                    ' catch still raises ERRORIMPORT after FINISHED.
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .TableValue = Nothing})
                    TruncateBookAcum()
                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERRORIMPORT", .MssgError = Result})
                End If
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERRORIMPORT", .MssgError = ex.Message})
            End Try
        End Sub
        ''' <summary>
        ''' Empties the staging book and is called both before loading and after a successful
        ''' migration. Errors are rethrown with only their message.
        ''' </summary>
        Public Sub TruncateBookAcum()
            Try
                ImportNominaDal.TrucateBooksAcumuladosNOMINA()

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Calls the DAL directly, so its exceptions reach the caller unwrapped.
        ''' </summary>
        Public Sub LimpiarAcumuladosNomina()
            ImportNominaDal.LimpiarAcumuladosNomina()
        End Sub
        ''' <summary>
        ''' ByRFc goes unchanged to the DAL validation query, and Prepare sends the returned table
        ''' with FINISHED.
        ''' </summary>
        Public Function ValidaData(ByVal ByRFc As Boolean) As DataTable
            Try
                Return ImportNominaDal.ValidaAcumuladosNomina(ByRFc)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Returns True when the first row's "Res" is "1" and otherwise throws with the "Res" text.
        ''' With no rows, neither branch runs, and the function ends with the Boolean default,
        ''' False.
        ''' </summary>
        Public Function SustituirAcum() As Boolean
            Try
                Dim ValidaSustituir As DataTable = ImportNominaDal.GetValidaRevertAcum()

                If ValidaSustituir.Rows.Count > 0 Then
                    If ValidaSustituir.Rows(0)("Res").ToString.Equals("1") Then
                        Return True
                    Else
                        Throw New Exception(ValidaSustituir.Rows(0)("Res").ToString)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
    End Class
End Namespace
