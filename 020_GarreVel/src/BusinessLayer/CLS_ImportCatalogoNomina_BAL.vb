' Loads a payroll accumulations spreadsheet and checks its column layout. Each sheet row becomes
' one or two rows in a staging book, which are bulk-inserted in batches, with progress reported
' through a background callback. Prepare drives the import: it reads the file through
' GetDataToExcel unless a table is passed in, stages the rows with InsertAcumMaxivo (which first
' truncates the staging book), then returns ValidaData's table in a FINISHED event.
' ExectStoredMigration then runs a stored procedure that imports or cancels the staged data and
' clears staging on success; it reports through the CallBack property, not a parameter. The public
' entry points turn failures into ERROR or ERRORIMPORT events, while the helper methods rethrow
' with the message only.
Imports GarreVel.EntityObjects
Imports LORVAVEX.EVRERA.BusinessLayer
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.BackgroundTask
Namespace BusinessLayer
    Public Class CLS_ImportCatalogoNomina_BAL
        ''' <summary>
        ''' One data-access instance per business object, shared by TruncateBookAcum,
        ''' LimpiarAcumuladosNomina, ValidaData and SustituirAcum.
        ''' </summary>
        Dim ImportNominaDal As GarreVel.DataLayer.CLS_ImportINomina_DAL = New GarreVel.DataLayer.CLS_ImportINomina_DAL()
        Private _CallBack As CLS_BackgroundCallBack
        ''' <summary>
        ''' Only ExectStoredMigration reads this property, so it must be assigned before that call;
        ''' Preparee and Prepare report through their own CallBack parameter instead.
        ''' </summary>
        Public Property CallBack() As CLS_BackgroundCallBack
            Get
                Return _CallBack
            End Get
            Set(value As CLS_BackgroundCallBack)
                _CallBack = value
            End Set
        End Property
        ''' <summary>
        ''' Loads the workbook and looks for a sheet named "Hoja1". Its only visible outcomes are
        ''' events: a progress event first, then ERROR if that sheet is absent or if reading fails,
        ''' carrying the exception message.
        ''' </summary>
        Public Sub Preparee(CallBack As CLS_BackgroundCallBack, Path As String)
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                       .StepCustom = "OPENSPLASIMA",
                       .MssgGral = "Cargando Excel",
                       .MssgDet = "Este proceso puede demorar varios minutos."
                   })
                Dim ds As DataSet = GetDataToExcel(Path)
                Dim data As DataTable = Nothing
                If ds.Tables.Contains("Hoja1") Then
                    data = ds.Tables("Hoja1")
                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                          .StepCustom = "ERROR",
                          .MssgError = "no existe hoja"
                    })
                End If

            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                        .StepCustom = "ERROR",
                        .MssgError = ex.Message
                  })
            End Try

        End Sub
        ''' <summary>
        ''' String.Format ignores the "n" specifier for a String argument, so the text reaches CDbl
        ''' unchanged and is parsed with the current culture, then rounded to two decimals; "-3.141"
        ''' gives -3.14. Blank or non-numeric text makes CDbl throw, and the rethrow keeps only the
        ''' message, dropping the original exception type and stack.
        ''' </summary>
        Public Function ConvertValue(dato As String) As Decimal
            Try
                Dim obj As Double = CDbl(String.Format("{0:n}", dato))
                Dim res As Decimal = Math.Round(obj, 2)
                Return res
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Picks the reader by extension: only an exact lowercase ".xls" goes to GetExcelData, and
        ''' every other extension, including ".XLS" or ".xlsx", goes to GetDataOfExcel. Failures are
        ''' rethrown with a "GetDataToExcel:" prefix, which then shows up in the callers' error
        ''' events.
        ''' </summary>
        Public Function GetDataToExcel(Path As String) As DataSet
            Try
                Dim fi As IO.FileInfo = New IO.FileInfo(Path)
                Dim ds As DataSet
                If fi.Extension.Equals(".xls") Then
                    Return CLS_Excel.GetExcelData(Path)
                Else
                    ds = CLS_Excel.GetDataOfExcel(Path)
                    Return ds
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("GetDataToExcel:  {0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Two modes. When Data is Nothing, the file is read, its first sheet is checked for the
        ''' eighteen required columns and rows with a blank worker key are dropped. When Data is
        ''' supplied, loading and checks are skipped and only a progress message is sent. Both modes
        ''' then stage the rows, validate them with ByRFC and send FINISHED with the validation
        ''' table.
        ''' </summary>
        Public Sub Prepare(CallBack As CLS_BackgroundCallBack, Path As String, ByRFC As Boolean, Data As DataTable)
            Dim i As Integer
            Try
                Dim res As DataTable
                If Data Is Nothing Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                       .StepCustom = "OPENSPLASIMA",
                       .MssgGral = "Cargando Excel",
                       .MssgDet = "Este proceso puede demorar varios minutos."
                   })
                    Dim ds As DataSet = GetDataToExcel(Path)

                    Dim ConfigBal As New CLS_NorberiaConfig_BAL
                    Dim config As CLS_NorberiaConfig_INFO = ConfigBal.GetConfig

                    ' Only the first sheet is used here, whatever its name, unlike Preparee, which
                    ' looks for "Hoja1".
                    Data = ds.Tables(0)
                    Dim dtValida As String() = New String() {"CLAVE_TRABAJADOR", "RFC_TRABAJADOR", "EMPRESA", "ANIO", "CLAVE_CONCEPTO", "TIPO", "ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}
                    ' Extra columns are allowed, for example the optional CLAVE_SAT. The count
                    ' test rejects short sheets early, and the loop below then names the first
                    ' required column that is missing.
                    If Data.Columns.Count < dtValida.Length Then
                        Throw New Exception("La estructura de la hoja no es correcta")
                    End If
                    For Each item As String In dtValida
                        If Not Data.Columns.Contains(item) Then
                            Throw New Exception("La estructura de la hoja no es correcta: Columna " + item)
                        End If
                    Next
                    ' Rows with an empty CLAVE_TRABAJADOR are dropped before staging.
                    ' CopyToDataTable throws when no row passes the filter, so a sheet without any
                    ' worker key ends in an ERROR event.
                    Dim rows As DataRow() = Data.Select(String.Format("[{0}] <> ''", "CLAVE_TRABAJADOR"))
                    Data = rows.CopyToDataTable
                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                      .StepCustom = "OPENSPLASIMA",
                      .MssgGral = "Validando registros",
                      .MssgDet = "Este proceso puede demorar varios minutos."
                  })

                End If

                ' The returned index is used only in the error message; a successful run does not
                ' report it.
                i = InsertAcumMaxivo(CallBack, Data)
                res = ValidaData(ByRFC)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                                    .StepCustom = "FINISHED",
                                    .TableValue = res,
                                    .MssgDet = "Preparación terminada"
                })
            Catch ex As Exception
                ' A failure inside InsertAcumMaxivo carries the row index it reached in ex.Data.
                If ex.Data.Contains("IndexError") Then i = CInt(ex.Data("IndexError"))
                ' The number is the zero-based position in the filtered table, not the spreadsheet
                ' row; a failure on the sixth kept row reads "Error el Recorrido 5:..." followed
                ' by the message.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                                  .StepCustom = "ERROR",
                                  .MssgError = String.Format("Error el Recorrido {0}:{1}", i, ex.Message)
                              })
            End Try


        End Sub
        ''' <summary>
        ''' Replaces the staging book's contents with the given rows. Each source row produces a
        ''' main row and, when any month is negative for a non-"C" type, a complementary row. Rows
        ''' are flushed to the database through InsertBook. Returns the last zero-based index
        ''' visited, which is 0 for an empty table, and on failure attaches that index to the
        ''' exception as "IndexError".
        ''' </summary>
        Public Function InsertAcumMaxivo(CallBack As CLS_BackgroundCallBack, Data As DataTable) As Integer
            Dim recorrido As Integer = 0
            Try

                ' Truncation comes first, so anything staged by an earlier run is discarded even
                ' if this run later fails.
                TruncateBookAcum()

                Dim strBook As CLS_StructureBook_BAL = New CLS_StructureBook_BAL

                Dim ConfigBal As New CLS_NorberiaConfig_BAL
                Dim config As CLS_NorberiaConfig_INFO = ConfigBal.GetConfig

                Dim lstEstructura As New List(Of CLS_StructureBook_BAL)

                ' InsertBook takes a list, so the single book is wrapped in one; Find returns that
                ' same object, whose Data table collects the rows.
                lstEstructura.Add(New CLS_StructureBook_BAL("TrabAcumuladosNomina", 1))
                Dim datos As CLS_StructureBook_BAL = lstEstructura.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "TrabAcumuladosNomina")
                Dim rowAcum As DataRow
                Dim rowAcumNeg As DataRow
                Dim negativos As Integer = 0
                Dim decValor As Decimal = 0
                Dim Tipo As String = String.Empty
                Dim strClaveConcepto As String = String.Empty

                ' The PROCESS event carries i + 1, a one-based counter for the progress display.
                For i As Integer = 0 To Data.Rows.Count - 1
                    recorrido = i
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                        .StepCustom = "PROCESS",
                        .IntValue = i + 1
                    })
                    ' A row is skipped only when all five key fields are blank; a row with any of
                    ' them filled is staged.
                    If String.IsNullOrWhiteSpace(Data.Rows(i)("CLAVE_TRABAJADOR")) AndAlso String.IsNullOrWhiteSpace(Data.Rows(i)("RFC_TRABAJADOR")) AndAlso String.IsNullOrWhiteSpace(Data.Rows(i)("EMPRESA")) AndAlso String.IsNullOrWhiteSpace(Data.Rows(i)("CLAVE_CONCEPTO")) AndAlso String.IsNullOrWhiteSpace(Data.Rows(i)("ANIO")) Then
                        Continue For
                    End If

                    negativos = 0
                    rowAcum = datos.Data.NewRow()
                    rowAcumNeg = datos.Data.NewRow()

                    ' The default "N" only matters for tables supplied by the caller, because the
                    ' file path already requires a TIPO column.
                    If (Data.Columns.Contains("TIPO")) Then
                        rowAcum("TIPO") = Data.Rows(i)("TIPO").ToString.Trim.ToUpper
                    Else
                        rowAcum("TIPO") = "N"
                    End If

                    Tipo = rowAcum("TIPO")

                    strClaveConcepto = String.Empty
                    strClaveConcepto = Data.Rows(i)("CLAVE_CONCEPTO").ToString.Trim
                    ' Two-character concept codes get a leading zero ("12" becomes "012"); codes
                    ' of any other length are kept as they are. The "51A" test further down uses
                    ' the raw cell value, not this padded code.
                    If strClaveConcepto.ToString().Trim().Length() = 2 Then
                        strClaveConcepto = strClaveConcepto.Trim().PadLeft(CInt("3"), "0"c)
                    End If

                    rowAcum("CLAVE_TRABAJADOR") = Data.Rows(i)("CLAVE_TRABAJADOR").ToString.Trim.ToUpper
                    rowAcum("RFC_TRABAJADOR") = Data.Rows(i)("RFC_TRABAJADOR").ToString.Trim.ToUpper
                    ' CLAVE_SAT is copied only when the configuration flag is on and the sheet has
                    ' that column; otherwise the staged column is left unset.
                    If config.ClavesAT Then
                        If Data.Columns.Contains("CLAVE_SAT") Then
                            rowAcum("CLAVE_SAT") = Data.Rows(i)("CLAVE_SAT").ToString.Trim.ToUpper
                        End If

                    End If
                    rowAcum("EMPRESA") = Data.Rows(i)("EMPRESA").ToString.Trim.ToUpper
                    rowAcum("ANIO") = Data.Rows(i)("ANIO").ToString.Trim.ToUpper
                    rowAcum("CLAVE_CONCEPTO") = strClaveConcepto
                    rowAcum("ENERO") = 0
                    rowAcum("FEBRERO") = 0
                    rowAcum("MARZO") = 0
                    rowAcum("ABRIL") = 0
                    rowAcum("MAYO") = 0
                    rowAcum("JUNIO") = 0
                    rowAcum("JULIO") = 0
                    rowAcum("AGOSTO") = 0
                    rowAcum("SEPTIEMBRE") = 0
                    rowAcum("OCTUBRE") = 0
                    rowAcum("NOVIEMBRE") = 0
                    rowAcum("DICIEMBRE") = 0

                    ' Builds the complementary row with the opposite type: "P" becomes "D", and
                    ' every other non-"C" type becomes "P", except concept "51A" with type "O",
                    ' which stays "O". The identity columns match the main row, and all months
                    ' start at zero.
                    If Not Tipo.Equals("C") Then
                        rowAcumNeg("TIPO") = IIf(Tipo.Equals("P"), "D", "P")
                        If Data.Rows(i)("CLAVE_CONCEPTO").ToString.Trim.ToUpper.Equals("51A") And Tipo.Equals("O") Then
                            rowAcumNeg("TIPO") = "O"
                        End If
                        rowAcumNeg("CLAVE_TRABAJADOR") = Data.Rows(i)("CLAVE_TRABAJADOR").ToString.Trim.ToUpper
                        rowAcumNeg("RFC_TRABAJADOR") = Data.Rows(i)("RFC_TRABAJADOR").ToString.Trim.ToUpper
                        rowAcumNeg("EMPRESA") = Data.Rows(i)("EMPRESA").ToString.Trim.ToUpper
                        If config.ClavesAT Then
                            If Data.Columns.Contains("CLAVE_SAT") Then
                                rowAcumNeg("CLAVE_SAT") = Data.Rows(i)("CLAVE_SAT").ToString.Trim.ToUpper
                            End If
                        End If

                        rowAcumNeg("ANIO") = Data.Rows(i)("ANIO").ToString.Trim.ToUpper
                        rowAcumNeg("CLAVE_CONCEPTO") = strClaveConcepto
                        rowAcumNeg("ENERO") = 0
                        rowAcumNeg("FEBRERO") = 0
                        rowAcumNeg("MARZO") = 0
                        rowAcumNeg("ABRIL") = 0
                        rowAcumNeg("MAYO") = 0
                        rowAcumNeg("JUNIO") = 0
                        rowAcumNeg("JULIO") = 0
                        rowAcumNeg("AGOSTO") = 0
                        rowAcumNeg("SEPTIEMBRE") = 0
                        rowAcumNeg("OCTUBRE") = 0
                        rowAcumNeg("NOVIEMBRE") = 0
                        rowAcumNeg("DICIEMBRE") = 0

                    End If
                    ' For non-"C" types, each month's value goes to exactly one row. A negative
                    ' value is stored as a positive amount in the complementary row and leaves
                    ' zero in the main row. For example, TIPO "P" with ENERO -150.25 yields a main
                    ' ENERO of 0 and a "D" row with ENERO 150.25, and it counts one negative.
                    decValor = ConvertValue(Data.Rows(i)("ENERO"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("ENERO") = decValor * -1

                        Else
                            rowAcum("ENERO") = decValor
                        End If
                    Else
                        ' For "C" no complementary row is built. ENERO, FEBRERO and MARZO store
                        ' the absolute value in the main row.
                        rowAcum("ENERO") = decValor
                        If decValor < 0 Then
                            rowAcum("ENERO") = decValor * -1
                        End If
                    End If
                    decValor = ConvertValue(Data.Rows(i)("FEBRERO"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("FEBRERO") = decValor * -1
                        Else
                            rowAcum("FEBRERO") = decValor
                        End If
                    Else
                        rowAcum("FEBRERO") = decValor
                        If decValor < 0 Then
                            rowAcum("FEBRERO") = decValor * -1
                        End If
                    End If
                    decValor = ConvertValue(Data.Rows(i)("MARZO"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("MARZO") = decValor * -1
                        Else
                            rowAcum("MARZO") = decValor
                        End If
                    Else
                        If decValor < 0 Then
                            rowAcum("MARZO") = decValor * -1
                        Else
                            rowAcum("MARZO") = decValor
                        End If
                    End If
                    decValor = ConvertValue(Data.Rows(i)("ABRIL"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("ABRIL") = decValor * -1
                        Else
                            rowAcum("ABRIL") = decValor

                        End If
                    Else
                        ' For "C", ABRIL and the later months store the value unchanged, so a
                        ' negative amount keeps its sign.
                        rowAcum("ABRIL") = decValor
                    End If
                    decValor = ConvertValue(Data.Rows(i)("MAYO"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("MAYO") = decValor * -1
                        Else
                            rowAcum("MAYO") = decValor

                        End If
                    Else
                        rowAcum("MAYO") = decValor
                    End If
                    decValor = ConvertValue(Data.Rows(i)("JUNIO"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("JUNIO") = decValor * -1
                        Else
                            rowAcum("JUNIO") = decValor

                        End If
                    Else
                        rowAcum("JUNIO") = decValor
                    End If
                    decValor = ConvertValue(Data.Rows(i)("JULIO"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("JULIO") = decValor * -1
                        Else
                            rowAcum("JULIO") = decValor

                        End If
                    Else
                        rowAcum("JULIO") = decValor
                    End If
                    decValor = ConvertValue(Data.Rows(i)("AGOSTO"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("AGOSTO") = decValor * -1

                        Else
                            rowAcum("AGOSTO") = decValor
                        End If
                    Else
                        rowAcum("AGOSTO") = decValor
                    End If
                    decValor = ConvertValue(Data.Rows(i)("SEPTIEMBRE"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("SEPTIEMBRE") = decValor * -1
                        Else
                            rowAcum("SEPTIEMBRE") = decValor
                        End If
                    Else
                        rowAcum("SEPTIEMBRE") = decValor
                    End If
                    decValor = ConvertValue(Data.Rows(i)("OCTUBRE"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("OCTUBRE") = decValor * -1
                        Else
                            rowAcum("OCTUBRE") = decValor
                        End If
                    Else
                        rowAcum("OCTUBRE") = decValor
                    End If
                    decValor = ConvertValue(Data.Rows(i)("NOVIEMBRE"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("NOVIEMBRE") = decValor * -1
                        Else
                            rowAcum("NOVIEMBRE") = decValor
                        End If
                    Else
                        rowAcum("NOVIEMBRE") = decValor
                    End If
                    decValor = ConvertValue(Data.Rows(i)("DICIEMBRE"))
                    If Not Tipo.Equals("C") Then
                        If decValor < 0 Then
                            negativos += 1
                            rowAcumNeg("DICIEMBRE") = decValor * -1
                        Else
                            rowAcum("DICIEMBRE") = decValor
                        End If
                    Else
                        rowAcum("DICIEMBRE") = decValor
                    End If
                    ' The main row is always staged; the complementary row only when at least one
                    ' month was negative, so a row with no negative month adds a single staged
                    ' row.
                    datos.AddRow(rowAcum)
                    If negativos > 0 Then
                        datos.AddRow(rowAcumNeg)
                    End If
                    ' At 1000 staged rows the book is written to the database and emptied, so
                    ' memory holds one batch at a time; the Find returns the same book object as
                    ' before.
                    If datos.Data.Rows.Count = 1000 Then
                        strBook.InsertBook(lstEstructura)
                        datos = lstEstructura.Find(Function(item As CLS_StructureBook_BAL) item.BookName = "TrabAcumuladosNomina")
                        datos.Data.Clear()
                    End If

                Next

                ' Writes whatever remains after the last full batch, including the whole table
                ' when fewer than 1000 rows were staged.
                strBook.InsertBook(lstEstructura)
                Return recorrido
            Catch ex As Exception
                ' Only the message is kept, and the zero-based index reached is attached as
                ' "IndexError" for Prepare's error text.
                Dim exRow As New Exception(ex.Message)
                exRow.Data("IndexError") = recorrido
                Throw exRow
            End Try
        End Function
        ''' <summary>
        ''' CancelAcum takes precedence: when it is true the cancel procedure runs whatever ByRFC
        ''' says; otherwise ByRFC chooses between the RFC and non-RFC import procedures. The first
        ''' row's "Res" column decides the outcome: "1" means success, and any other text is
        ''' reported as the error.
        ''' </summary>
        Public Sub ExectStoredMigration(ByRFC As Boolean, CancelAcum As Boolean)
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                       .StepCustom = "OPENSPLASIMA",
                       .MssgGral = "Importando Acumulados Nomina",
                       .MssgDet = "Este proceso puede demorar varios minutos."
                   })
                Dim dt As DataTable
                If CancelAcum = False Then
                    If ByRFC Then
                        dt = SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTACUMULADOSNOMINA", Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
                    Else
                        dt = SqlHelper.GetTableFromStoredProcedure("usp_RPT_IMPORTACUMULADOSNOMINASINRFC", Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
                    End If

                Else
                    dt = SqlHelper.GetTableFromStoredProcedure("usp_RPT_CANCELTRABACUM", Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
                End If
                Dim NAmeTable As String
                ' If the procedure returns no rows, Rows(0) throws, and the catch reports it as
                ' ERRORIMPORT.
                NAmeTable = dt.Rows(0)("Res")

                If NAmeTable.Equals("1") = True Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                         .StepCustom = "FINISHED",
                         .TableValue = Nothing
                    })
                    ' Staging is cleared only after a successful result and after FINISHED has
                    ' fired; if the truncation throws, an ERRORIMPORT event follows the FINISHED
                    ' one.
                    TruncateBookAcum()
                Else
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                       .StepCustom = "ERRORIMPORT",
                       .MssgError = NAmeTable
                   })
                End If


            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {
                                   .StepCustom = "ERRORIMPORT",
                                   .MssgError = ex.Message
                               })
            End Try

        End Sub
        ''' <summary>
        ''' Called before each staging run and after a successful migration; failures are rethrown
        ''' with the message only.
        ''' </summary>
        Public Sub TruncateBookAcum()
            Try
                ImportNominaDal.TrucateBooksAcumuladosNOMINA()
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' No wrapping here, so exceptions from the data layer reach the caller unchanged.
        ''' </summary>
        Public Sub LimpiarAcumuladosNomina()
            ImportNominaDal.LimpiarAcumuladosNomina()
        End Sub
        ''' <summary>
        ''' The returned table is what Prepare sends in the FINISHED event's TableValue.
        ''' </summary>
        Public Function ValidaData(ByRFc As Boolean) As DataTable
            Try
                Return ImportNominaDal.ValidaAcumuladosNomina(ByRFc)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Returns True when the first row's "Res" is "1" and throws with the "Res" text otherwise.
        ''' When the table has no rows, the function ends without a Return and yields the default
        ''' False.
        ''' </summary>
        Public Function SustituirAcum() As Boolean
            Try

                Dim dt As DataTable = ImportNominaDal.GetValidaRevertAcum
                If dt.Rows.Count > 0 Then
                    If dt.Rows(0)("Res").ToString.Equals("1") Then
                        Return True
                    Else
                        Throw New Exception(dt.Rows(0)("Res").ToString)
                    End If
                End If


            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function
    End Class
End Namespace
