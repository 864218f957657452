' Imports clock-station punch records from a comma-separated file as check-ins and check-outs, and
' launches the external reader download program. The full run processes whatever output file is
' already present, then starts the download program without waiting for it. The batch run only
' processes the file and echoes progress to the console. Each line becomes a DataTable row, and
' rows are replayed in date and time order. Each worker key is matched to a company whose database
' and company key feed the check logic, then the file is moved into a datos subfolder and the
' counts are logged.
Imports System.IO
Imports LORVAVEX.ESPIRIT.Layers.Entities
Imports LORVAVEX.ESPIRIT.Layers.Data
Imports LORVAVEX.ESPIRIT.Layers.Utilities

Namespace Business
    Public Class HandPunchBusinessObject

        Private _HandPunchDAO As HandPunchDataObject
        ''' <summary>
        ''' _RelojBAL and _HandCompanyList are set by GetAndProccessTransactions and read by
        ''' InsertRowTransactionEx for every row, so InsertRowTransactionEx must not run before they
        ''' are assigned.
        ''' </summary>
        Private _RelojBAL As CLS_RelojBusinessObject
        Private _HandCompanyBAL As HandCompanyBusinessObject
        Private _HandCompanyInfo As HandCompanyEntityObject
        Private _HandCompanyList As List(Of HandCompanyEntityObject)

        ''' <summary>
        ''' Passed as the second argument to both GetNextCheckInCheckOut lookups for every punch.
        ''' </summary>
        Private Const MAX_HOURStoCHECKin As Integer = 12

        ''' <summary>
        ''' Returns False only when a step throws out of it, as GetTransactionFromReaders does when
        ''' the program cannot be started.
        ''' </summary>
        Public Function GetTransaccionesFromHandPunch(ConfiguracionInfo As ConfiguracionEntityObject) As Boolean
            Dim MethodName As String = "downloads.ini"
            Try
                ' This name is combined with ConfigurarionPath in GetTransactionFromReaders to
                ' form the argument given to the download program.
                ConfiguracionInfo.ConfigurationFile = MethodName

                MyErrorLogger.WriteToEventLog("Iniciando procesamiento de Transacciones.")
                StartAndValidateHandPunchApplication(ConfiguracionInfo)
                ' The existing output file is processed before the download program is launched
                ' below, and the launch is not awaited, so this run never processes what that
                ' program produces.
                GetAndProccessTransactions(ConfiguracionInfo)
                GetTransactionFromReaders(ConfiguracionInfo)

                MyErrorLogger.WriteToEventLog("Descarga de transacciones correctamente.")

                Return True
            Catch ex As Exception
                MyErrorLogger.WriteToEventLog($"[GetTransaccionesFromHandPunch]: {ex.Message}", EventLogEntryType.Error)

                Return False
            End Try
        End Function
        ''' <summary>
        ''' Processes the output file with console progress (OutputType 1); it neither sets
        ''' ConfigurationFile nor launches the download program.
        ''' </summary>
        Public Function GetAndProccessTransactionsBatch(ConfiguracionInfo As ConfiguracionEntityObject) As Boolean
            Try
                MyErrorLogger.WriteToEventLog("Iniciando procesamiento de Transacciones [Batch].")
                GetAndProccessTransactions(ConfiguracionInfo, 1)

                MyErrorLogger.WriteToEventLog("Descarga de transacciones correctamente [Batch].")

                Return True
            Catch ex As Exception
                MyErrorLogger.WriteToEventLog($"[GetTransaccionesFromHandPunch]: {ex.Message}", EventLogEntryType.Error)

                Return False
            End Try
        End Function

        Private Function StartAndValidateHandPunchApplication(ConfiguracionInfo As ConfiguracionEntityObject) As Boolean
            Dim MyAction As Boolean
            Return MyAction
        End Function
        ''' <summary>
        ''' OutputType 1 writes per-row progress and the summary to the console as well as to the
        ''' event log; any other value logs only.
        ''' </summary>
        Private Function GetAndProccessTransactions(ConfiguracionInfo As ConfiguracionEntityObject, Optional OutputType As Integer = 0) As Boolean
            Try
                Dim iTotal As Integer = 0
                Dim iInsert As Integer = 0
                Dim iDuplicate As Integer = 0
                Dim iInvalid As Integer = 0
                Dim MyNewMessage As String
                Dim MyTransactionFile As String = Path.Combine(ConfiguracionInfo.ClockStationOutputPath, ConfiguracionInfo.ClockStationOutputFile)
                Dim MyNewTransactionFile As String
                Dim MyTransactionData As DataTable


                MyErrorLogger.WriteToEventLog($"Procesando archivo de transacciones [{ConfiguracionInfo.ClockStationOutputFile}]")

                If File.Exists(MyTransactionFile) Then
                    ' Returns Nothing if the file cannot be read; the file is then still moved
                    ' below with all counts at zero.
                    MyTransactionData = ReadAndSortTransactionsFile(MyTransactionFile)

                    _RelojBAL = New CLS_RelojBusinessObject
                    _HandCompanyBAL = New HandCompanyBusinessObject
                    ' The company list is loaded once per file and reused by every row's
                    ' ParseClaveTrabajador call.
                    _HandCompanyList = _HandCompanyBAL.GetHandCompanyList

                    If Not MyTransactionData Is Nothing Then
                        If MyTransactionData.Rows.Count > 0 Then
                            ' read and sort the data.
                            Dim MySortedTransactionData() As DataRow = MyTransactionData.Select("ID>0", "[FECHA] asc, [hora] asc")

                            ' ID is the line number starting at 1, so ID>0 keeps every parsed row;
                            ' FECHA (yyyyMMdd) and hora (HHmmss) are fixed-width digit strings, so
                            ' the ascending string sort is chronological and punches are handled
                            ' oldest first.
                            For MyIndex = 0 To MySortedTransactionData.Length - 1
                                Dim MyRow As DataRow = MySortedTransactionData(MyIndex)

                                iTotal += 1 : If OutputType = 1 Then Console.WriteLine($"Procesando registro: [{iTotal}]")

                                ' Status 1 means a check was recorded, 3 that the lookup returned
                                ' nothing, 9 that the row threw; any other value is counted only
                                ' in iTotal.
                                Select Case InsertRowTransactionEx(MyRow, ConfiguracionInfo)
                                    Case 1
                                        iInsert += 1
                                    Case 3
                                        iDuplicate += 1
                                    Case 9
                                        iInvalid += 1
                                End Select
                            Next

                        End If
                    End If

                    ' Moving the file out of the input path keeps the next run from finding and
                    ' processing it again.
                    If Not Directory.Exists($"{ConfiguracionInfo.ClockStationOutputPath}\datos\") Then
                        Directory.CreateDirectory($"{ConfiguracionInfo.ClockStationOutputPath}\datos\")
                    End If
                    ' The new name prefixes a minute-resolution timestamp, giving _yyyyMMddHHmm_
                    ' followed by the original file name.
                    MyNewTransactionFile = Path.Combine($"{ConfiguracionInfo.ClockStationOutputPath}\datos\", $"_{DateTime.Now.ToString("yyyyMMddHHmm")}_{ConfiguracionInfo.ClockStationOutputFile}")
                    File.Move(MyTransactionFile, MyNewTransactionFile)

                    MyNewMessage = $"Proceso ejecutando correctamente [{MyNewTransactionFile}]. {vbLf}"
                    MyNewMessage &= $"Regisstros procesados: {iTotal}{vbLf}"
                    MyNewMessage &= $"Regisstros insertados:  {iInsert}{vbLf}"
                    MyNewMessage &= $"Regisstros duplicados:  {iDuplicate}{vbLf}"
                    MyNewMessage &= $"Regisstros con error:  {iInvalid}{vbLf}"
                    MyErrorLogger.WriteToEventLog(MyNewMessage)
                    If OutputType = 1 Then Console.WriteLine(MyNewMessage)

                Else
                    ' A missing file is only a warning, and the method still returns True.
                    MyErrorLogger.WriteToEventLog($"Archivo de transacciones [{MyTransactionFile}] no existe.", EventLogEntryType.Warning)

                End If

                Return True
            Catch ex As Exception
                MyErrorLogger.WriteToEventLog($"[GetAndProccessTransactions]: {ex.Message}", EventLogEntryType.Error)

                Return False
            End Try
        End Function
        ''' <summary>
        ''' Turns one sorted row into a check-in or check-out; any exception, such as a malformed
        ''' date or time or an empty company list, is logged and reported as 9.
        ''' </summary>
        Private Function InsertRowTransactionEx(row As DataRow, ConfiguracionInfo As ConfiguracionEntityObject) As Integer
            Try
                Dim sWorkerId As String = row("CLAVE_TRABAJADOR")
                Dim sClockId As String = row("CLAVE_RELOJ")
                ' FECHA and hora are rebuilt as yyyy-MM-dd HH:mm:ss before parsing, e.g. hora
                ' 073015 becomes 07:30:15.
                Dim sTransactionDate As DateTime = DateTime.Parse($"{row("FECHA").Substring(0, 4)}-{row("FECHA").Substring(4, 2)}-{row("FECHA").Substring(6, 2)} {row("hora").Substring(0, 2)}:{row("hora").Substring(2, 2)}:{row("hora").Substring(4, 2)}")
                Dim sTransactionType As String = row("tipo")


                ' PROCESSS THE NOMINA CLAVE TRABAJADOR
                Dim MyCompanyInfo As HandCompanyEntityObject = ParseClaveTrabajador(sWorkerId, _HandCompanyList)
                ' The company is resolved from the untouched key first; then leading zeros and the
                ' one-character prefix are dropped and the rest padded to six digits, e.g. 0012345
                ' gives 12345, then 2345, then 002345.
                If ConfiguracionInfo.HasPrefix = True Then
                    sWorkerId = sWorkerId.TrimStart("0").Substring(1).PadLeft(6, "0")
                End If

                Dim MyChecadaInfo As CLS_ChecadaInfo
                Dim MyTrabajadorInfo As New CLS_TrabajadorInfo
                MyTrabajadorInfo.Clave = sWorkerId
                MyTrabajadorInfo.ClaveCompania = MyCompanyInfo.ClaveEmpresa
                MyTrabajadorInfo.ClaveTurno = "01"
                ' The global database setting is reassigned on every row, ahead of the _RelojBAL
                ' calls, since consecutive rows can map to different companies.
                LORVAVEX.PROCNASA.[GLOBAL].CONFIG.DbSystem = MyCompanyInfo.Database

                ' Only tipo * and # reach the check logic; with a prefix, * is passed as 1 and #
                ' as 2 to GetNextCheckInCheckOutEx2, while the unprefixed path passes no type.
                If sTransactionType = "*" Or sTransactionType = "#" Then
                    If ConfiguracionInfo.HasPrefix Then
                        MyChecadaInfo = _RelojBAL.GetNextCheckInCheckOutEx2(MyTrabajadorInfo, MAX_HOURStoCHECKin, sTransactionDate, 99, 1, If(sTransactionType = "*", 1, 2))
                    Else
                        MyChecadaInfo = _RelojBAL.GetNextCheckInCheckOutEx(MyTrabajadorInfo, MAX_HOURStoCHECKin, sTransactionDate, 99, 1)
                    End If

                    If Not MyChecadaInfo Is Nothing Then
                        ' The reader key is R00 followed by the clock field, e.g. clock 5 gives
                        ' R005.
                        MyChecadaInfo.ClaveLector = $"R00{sClockId}"
                        MyChecadaInfo.Autoriza = ConfiguracionInfo.Usuario
                        _RelojBAL.ExecuteCheckInOrCheckOut(MyChecadaInfo)

                        Return 1
                    Else
                        ' A lookup that returns nothing is reported as 3, which the caller counts
                        ' as a duplicate.
                        Return 3
                    End If
                End If
            Catch ex As Exception
                MyErrorLogger.WriteToEventLog($"[InsertRowTransactionEx]: {ex.Message}", EventLogEntryType.Error)

                Return 9
            End Try
        End Function

        ''' <summary>
        ''' Splits each line on commas into clock, date, time, sequence, worker and type columns of
        ''' a TRANSACCIONES table; bad lines are skipped and counted, and a failure outside the line
        ''' loop returns Nothing.
        ''' </summary>
        Private Function ReadAndSortTransactionsFile(FileName As String) As DataTable
            Try
                Dim MyNewTable As DataTable
                Dim MyNewRow As DataRow
                Dim sTextReader As StreamReader
                Dim sTextLine As String
                Dim MySplitText() As String
                Dim MySplitDate() As String
                Dim iLine As Integer = 0
                Dim iItems As Integer = 0
                Dim iErrors As Integer = 0
                Dim iNewUsers As Integer = 0

                MyNewTable = New DataTable("TRANSACCIONES")
                MyNewTable.Columns.Add("ID", Type.GetType("System.Int32"))
                MyNewTable.Columns.Add("CLAVE_RELOJ", Type.GetType("System.String"))
                MyNewTable.Columns.Add("FECHA", Type.GetType("System.String"))
                MyNewTable.Columns.Add("hora", Type.GetType("System.String"))
                MyNewTable.Columns.Add("secuencia", Type.GetType("System.String"))
                MyNewTable.Columns.Add("CLAVE_TRABAJADOR", Type.GetType("System.String"))
                MyNewTable.Columns.Add("tipo", Type.GetType("System.String"))

                ' READ FROM TXT fileSTREAM
                sTextReader = New StreamReader(FileName)

                Do Until sTextReader.Peek() = -1
                    sTextLine = sTextReader.ReadLine()
                    ' iLine also grows for blank lines, so ID always equals the physical line
                    ' number.
                    iLine += 1

                    Try
                        If Not sTextLine Is Nothing Then
                            If Not sTextLine = String.Empty Then
                                MySplitText = sTextLine.Split(",")
                                ' MySplitDate is built only for its Substring calls, which throw
                                ' for a date shorter than 8 or a time shorter than 6 characters
                                ' and so reject the line; a line with fewer than six fields throws
                                ' the same way.
                                MySplitDate = {MySplitText(1).Substring(0, 4), MySplitText(1).Substring(4, 2), MySplitText(1).Substring(6, 2), MySplitText(2).Substring(0, 2), MySplitText(2).Substring(2, 2), MySplitText(2).Substring(4, 2)}

                                MyNewRow = MyNewTable.NewRow()
                                MyNewRow("ID") = iLine
                                MyNewRow("CLAVE_RELOJ") = MySplitText(0)
                                MyNewRow("FECHA") = MySplitText(1)
                                MyNewRow("hora") = MySplitText(2)
                                MyNewRow("secuencia") = MySplitText(3)
                                MyNewRow("CLAVE_TRABAJADOR") = MySplitText(4)
                                MyNewRow("tipo") = MySplitText(5)
                                MyNewTable.Rows.Add(MyNewRow)
                            End If
                        End If
                    Catch ex As Exception
                        iErrors += 1
                        MyErrorLogger.WriteToEventLog($"[ReadAndSortTransactionsFile]: Linea {iLine} invalida: {ex.Message}", EventLogEntryType.Warning)
                    End Try
                Loop
                ' Close the file.
                sTextReader.Close()

                If iErrors > 0 Then MyErrorLogger.WriteToEventLog($"[ReadAndSortTransactionsFile]: Lineas con error: {iErrors}", EventLogEntryType.Warning)

                ' This order affects only consumers of DefaultView; GetAndProccessTransactions
                ' sorts again through Select.
                MyNewTable.DefaultView.Sort = "FECHA asc, hora asc"


                Return MyNewTable
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Launches the configured reader program with the full configuration file path as its
        ''' argument and does not wait for it to exit; a start failure propagates to
        ''' GetTransaccionesFromHandPunch.
        ''' </summary>
        Private Function GetTransactionFromReaders(ConfiguracionInfo As ConfiguracionEntityObject) As Boolean
            Dim MyMessage As String
            Dim MyProcessInfo As New Process

            Try
                ' Combining with an empty string leaves ClockStationPath unchanged as the working
                ' directory.
                MyProcessInfo.StartInfo.WorkingDirectory = Path.Combine(ConfiguracionInfo.ClockStationPath, "")
                MyProcessInfo.StartInfo.FileName = Path.Combine(ConfiguracionInfo.ClockStationPath, ConfiguracionInfo.ClockStationApp)
                MyProcessInfo.StartInfo.Arguments = Path.Combine(ConfiguracionInfo.ConfigurarionPath, ConfiguracionInfo.ConfigurationFile)

                MyMessage = $"Ejecutando descarga de transacciones:{vbLf}{vbLf}"
                MyMessage &= $"WD:  {MyProcessInfo.StartInfo.WorkingDirectory}{vbLf}"
                MyMessage &= $"FN:  {MyProcessInfo.StartInfo.FileName}{vbLf}"
                MyMessage &= $"ARG: {MyProcessInfo.StartInfo.Arguments}{vbLf}"
                MyErrorLogger.WriteToEventLog(MyMessage)

                MyProcessInfo.Start()

            Finally
                ' Disposing releases only this Process object's resources; the started program
                ' keeps running.
                If MyProcessInfo IsNot Nothing Then MyProcessInfo.Dispose()
            End Try

        End Function
        ''' <summary>
        ''' Starts from the first company, then takes each company whose Prefijo equals the first
        ''' character and whose Longitud equals the length of the zero-trimmed key, so the last
        ''' match wins; e.g. 0012345 is tested as prefix 1, length 5.
        ''' </summary>
        Private Function ParseClaveTrabajador(ClaveTrabajador As String, HandCompaniesList As List(Of HandCompanyEntityObject)) As Object
            ' This is read before the Try, so an empty list throws to the caller instead of being
            ' logged here.
            Dim MyHandCompanyInfo As HandCompanyEntityObject = HandCompaniesList(0)
            Dim MyPrefixToValidate As String
            Dim MyLength As Integer

            Try
                ClaveTrabajador = ClaveTrabajador.TrimStart("0")
                MyPrefixToValidate = ClaveTrabajador.Substring(0, 1)
                MyLength = ClaveTrabajador.Length

                For Each MyCompany In HandCompaniesList
                    If MyCompany.Prefijo = MyPrefixToValidate AndAlso MyCompany.Longitud = MyLength Then MyHandCompanyInfo = MyCompany
                Next

                Return MyHandCompanyInfo

            Catch ex As Exception
                MyErrorLogger.WriteToEventLog($"[ParseClaveTrabajador]: {ex.Message}", EventLogEntryType.Error)

                Return False
            End Try
        End Function

    End Class
End Namespace
