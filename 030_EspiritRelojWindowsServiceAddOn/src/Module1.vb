' Imports a punch-clock file of pipe-separated lines into the attendance business layer after a
' console confirmation. Main loads the shared configuration once, then passes the folder and file
' name to GetAndProccessTransactions. That function parses the file into a DataTable with
' ReadAndSortTransactionsFile, creates the module-level _RelojBAL, and feeds the rows to
' InsertRowTransactionEx in date and time order, tallying its 1/3/9 result codes. The source file
' is then moved into a datos subfolder under a timestamped name, so a later run finds nothing at
' the original path, and a summary goes to the Windows event log.
Imports LORVAVEX.ESPIRIT.Layers
Imports System.IO
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer

Module Module1

    ''' <summary>
    ''' Shared by two methods: GetAndProccessTransactions creates it before the row loop and
    ''' InsertRowTransactionEx uses it. Calling the latter first hits Nothing, and its Catch reports
    ''' that row as result 9.
    ''' </summary>
    Private _RelojBAL As CLS_RelojBusinessObject

    ''' <summary>
    ''' Passed unchanged as the second argument of GetNextCheckInCheckOutEx for every row.
    ''' </summary>
    Private Const MAX_HOURStoCHECKin As Integer = 12

    Public Sub Main()
        Dim _STRLOG As String
        Dim _DATA_PATH = "C:\renviNo\LORVAVEX\EspiritRelojService\Backup\"
        Dim _DATA_FILE = "PUNCH.DAT"

        ' INICIALIZAR CONFIGURACION
        If [GLOBAL].CONFIG Is Nothing OrElse [GLOBAL].CONFIG.SystemConnectionString.Trim = "" Then
            ' This runs only when CONFIG is Nothing or its system connection string is blank.
            ' OrElse keeps Trim from being evaluated on a Nothing CONFIG.
            [GLOBAL].CONFIG = New CLS_Config99("Espirit")

            With [GLOBAL].CONFIG
                .Read()

                ' These copies are taken after Read, so they reflect whatever Read loaded into the
                ' configuration.
                .CONN_STRING_SIST = .EstuderConnectionString
                .CONN_STRING_PASS = .PassConnectionString
                .CONN_STRING_BOOK = .SystemConnectionString
                .CLAVE_SISTEMA = "Espirit"
            End With

            ' GENERAR LOG'S
            _STRLOG = String.Format("{0}{1}{2}", "Cargando configuracion [Lorvavex.sys]:", vbLf, vbLf)
            ' The log reports only whether the connection string is empty and never includes its
            ' contents.
            _STRLOG = _STRLOG & String.Format("{0}{1}", "Espirit [conn]: ", If(String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString), "(vacia)", "(configurada)"))

            Utilities.MyErrorLogger.WriteToEventLog(_STRLOG, "Espirit.AddOn", EventLogEntryType.Information, "Application")
        End If

        Console.WriteLine($"Archivo [PUNCH.DAT]: {_DATA_PATH}{_DATA_FILE}")
        Console.Write("Desea cargar el archivo especificado: [S/N]?")
        Dim i = Console.ReadLine

        ' Any answer other than S or s ends Main without touching the file. OutputType 1 turns on
        ' the per-row and summary console output.
        If i.ToUpper = "S" Then
            Dim _OK As Boolean = GetAndProccessTransactions(_DATA_PATH, _DATA_FILE, 1)

            Console.WriteLine()
            If _OK Then
                Console.WriteLine("Transacciones procesadas correctamente.")
            Else
                Console.WriteLine("Error al procesar transacciones.")
            End If
            Console.ReadLine()
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the file was processed and also when it does not exist, in which case only
    ''' a warning is logged. Returns False only when an exception reaches the Catch, including one
    ''' rethrown by ReadAndSortTransactionsFile or raised while creating the folder or moving the
    ''' file.
    ''' </summary>
    Private Function GetAndProccessTransactions(IncidenciasFilePath As String, IncidenciasFileName As String, Optional OutputType As Integer = 0) As Boolean
        Dim _LOG As String
        Dim _TABLE_DATA As DataTable

        Dim i_ROWS_Total As Integer = 0
        Dim i_ROWS_Processed As Integer = 0
        Dim i_ROWS_duplicated As Integer = 0
        Dim i_ROWS_Error As Integer = 0

        Try
            Dim _FilePath = Path.Combine(IncidenciasFilePath, IncidenciasFileName)
            Dim _FileNewPath As String

            Utilities.MyErrorLogger.WriteToEventLog($"Procesando archivo de transacciones [{_FilePath}]", "Espirit.AddOn", EventLogEntryType.Information, "Application")

            If File.Exists(_FilePath) Then
                ' leemos tabla de checadas y alimentamos web service
                _TABLE_DATA = ReadAndSortTransactionsFile(_FilePath)

                ' insertar checadas en web service
                _RelojBAL = New CLS_RelojBusinessObject()
                Dim i_ROWS_Result As Integer

                If _TABLE_DATA IsNot Nothing AndAlso _TABLE_DATA.Rows.Count > 0 Then
                    ' ID is the 1-based line number, so ID>0 matches every row. Both columns are
                    ' strings, and they sort in time order only because the sample layout
                    ' zero-pads them, e.g. hora 09:05:00 sorts before 17:32:54.
                    Dim _RESULT As DataRow() = _TABLE_DATA.Select("ID>0", "[FECHA] asc, [hora] asc")

                    For Each _ROW As DataRow In _RESULT
                        ' contador de registros totales
                        i_ROWS_Total += 1

                        If OutputType = 1 Then Console.WriteLine($"Procesando registro: [{i_ROWS_Total}]")

                        ' execute row
                        i_ROWS_Result = InsertRowTransactionEx(_ROW)
                        ' InsertRowTransactionEx returns only 1, 3 or 9, so the three tallies
                        ' always sum to i_ROWS_Total.
                        Select Case i_ROWS_Result
                            Case 1
                                i_ROWS_Processed += 1
                            Case 3
                                i_ROWS_duplicated += 1
                            Case 9
                                i_ROWS_Error += 1
                        End Select

                    Next
                End If

                ' almacenar archivo anterior
                If Not Directory.Exists($"{IncidenciasFilePath}\{"datos\"}") Then
                    Directory.CreateDirectory($"{IncidenciasFilePath}\{"datos\"}")
                End If

                ' The new name is an underscore, twelve digits of year, month, day, hour and
                ' minute, another underscore, then the original name. A second run in the same
                ' minute finds that name taken, so File.Move throws and the function returns
                ' False.
                _FileNewPath = Path.Combine($"{IncidenciasFilePath}\{"datos\"}", $"_{DateTime.Now.ToString("yyyyMMddHHmm")}_{IncidenciasFileName}")

                ' The move happens even when rows returned 3 or 9, so those rows are not read
                ' again from this path.
                File.Move(_FilePath, _FileNewPath)

                _LOG = $"Proceso ejecutando correctamente [{_FileNewPath}]. {vbLf}"
                _LOG = _LOG & $"Regisstros procesados: {i_ROWS_Total}{vbLf}"
                _LOG = _LOG & $"Regisstros insertados:  {i_ROWS_Processed}{vbLf}"
                _LOG = _LOG & $"Regisstros duplicados:  {i_ROWS_duplicated}{vbLf}"
                _LOG = _LOG & $"Regisstros con error:  {i_ROWS_Error}{vbLf}"

                Utilities.MyErrorLogger.WriteToEventLog(_LOG, "Espirit", EventLogEntryType.Information, "Application")
                If OutputType = 1 Then Console.WriteLine(_LOG)
            Else
                Utilities.MyErrorLogger.WriteToEventLog($"Archivo de transacciones [{_FilePath}] no existe.", "Espirit.AddOn", EventLogEntryType.Warning, "Application")
            End If

            Return True
        Catch ex As Exception
            Utilities.MyErrorLogger.WriteToEventLog($"[GetAndProccessTransactions]: {ex.Message}", "Espirit.AddOn", EventLogEntryType.Error, "Application")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds one row per non-empty pipe-separated line. A line that throws while being split is
    ''' counted in i_ROWS_Error, logged and dropped. Rethrows if the file cannot be read.
    ''' </summary>
    Private Function ReadAndSortTransactionsFile(FileName As String) As DataTable
        Dim dt_TABLE As DataTable
        Dim dt_row As DataRow
        Dim sr_FileRead As StreamReader
        Dim _line As String
        Dim _lineSplit As String()
        Dim _line_FECHA As String()
        Dim i_ROWS_Total As Integer = 0
        Dim i_ROWS_Processed As Integer = 0
        Dim i_ROWS_duplicated As Integer = 0
        Dim i_ROWS_Error As Integer = 0

        Try
            dt_TABLE = New DataTable("TRANSACCIONES")

            ' Every column except ID is a string, so secuencia and tipo hold the text 1, and FECHA
            ' and hora keep exactly what the file contained.
            dt_TABLE.Columns.Add("ID", Type.GetType("System.Int32"))
            dt_TABLE.Columns.Add("CLAVE_RELOJ", Type.GetType("System.String"))
            dt_TABLE.Columns.Add("FECHA", Type.GetType("System.String"))
            dt_TABLE.Columns.Add("hora", Type.GetType("System.String"))
            dt_TABLE.Columns.Add("secuencia", Type.GetType("System.String"))
            dt_TABLE.Columns.Add("CLAVE_TRABAJADOR", Type.GetType("System.String"))
            dt_TABLE.Columns.Add("tipo", Type.GetType("System.String"))

            sr_FileRead = New StreamReader(FileName)

            ' Peek returns -1 at end of stream. i_ROWS_Total counts every line, blank ones
            ' included, so IDs follow physical line numbers, with gaps where lines were skipped or
            ' dropped.
            Do While sr_FileRead.Peek <> -1
                _line = sr_FileRead.ReadLine
                i_ROWS_Total += 1

                Try
                    ' check if row is not empty
                    If _line IsNot Nothing AndAlso _line <> String.Empty Then
                        ' 0|00000000100|2019/09/03|17:32:54|1|0
                        _lineSplit = _line.Split("|"c)
                        ' Substring throws when field 1 is shorter than 8 characters or field 2 is
                        ' shorter than 6, so such a line goes to the Catch and is dropped. The
                        ' sample line passes, with 11 and 10 characters.
                        _line_FECHA = {_lineSplit(1).Substring(0, 4), _lineSplit(1).Substring(4, 2), _lineSplit(1).Substring(6, 2), _lineSplit(2).Substring(0, 2), _lineSplit(2).Substring(2, 2), _lineSplit(2).Substring(4, 2)}

                        dt_row = dt_TABLE.NewRow()
                        ' Fields map by position: 0 to CLAVE_RELOJ, 1 to CLAVE_TRABAJADOR, 2 to
                        ' FECHA and 3 to hora, and later fields are ignored. A line with fewer
                        ' than four fields throws on _lineSplit(3) and is dropped.
                        dt_row("ID") = i_ROWS_Total
                        dt_row("CLAVE_RELOJ") = _lineSplit(0)
                        dt_row("CLAVE_TRABAJADOR") = _lineSplit(1)
                        dt_row("FECHA") = _lineSplit(2)
                        dt_row("hora") = _lineSplit(3)
                        dt_row("secuencia") = 1
                        dt_row("tipo") = 1
                        dt_TABLE.Rows.Add(dt_row)
                    End If
                Catch ex2 As Exception
                    ' error al leer fila
                    i_ROWS_Error += 1
                    Utilities.MyErrorLogger.WriteToEventLog($"[ReadAndSortTransactionsFile] linea {i_ROWS_Total}: {ex2.Message}", "Espirit.AddOn", EventLogEntryType.Warning, "Application")
                End Try

            Loop

            sr_FileRead.Close()

            ' GetAndProccessTransactions orders rows itself through Select, so this view sort
            ' affects only code that reads DefaultView.
            dt_TABLE.DefaultView.Sort = "FECHA asc, hora asc"

            Return dt_TABLE
        Catch ex As Exception
            ' Throw with no argument keeps the original stack trace. The caller's Catch logs the
            ' message and returns False.
            Throw
        End Try
    End Function

    Private Function InsertRowTransactionEx(row As DataRow) As Integer
        Try
            Dim _CLAVE_TRABAJADOR As String = row("CLAVE_TRABAJADOR")
            Dim _CLAVE_RELOJ As String = row("CLAVE_RELOJ")
            ' FECHA in the yyyy/MM/dd layout loses its slashes to become yyyyMMdd, which is cut at
            ' offsets 0, 4 and 6. hora in HH:mm:ss gives HH at offset 0 and mm at offset 3.
            ' Seconds are always sent as 00, so two punches in the same minute get equal
            ' timestamps.
            Dim _FECHA As String = row("FECHA").Replace("/", "")
            Dim _FECHA_TEXT As String() = {_FECHA.Substring(0, 4), _FECHA.Substring(4, 2), _FECHA.Substring(6, 2), row("hora").Substring(0, 2), row("hora").Substring(3, 2)}
            Dim _dt_FECHA As DateTime = DateTime.Parse($"{_FECHA_TEXT(0)}-{_FECHA_TEXT(1)}-{_FECHA_TEXT(2)} {_FECHA_TEXT(3)}:{_FECHA_TEXT(4)}:00")
            Dim _TIPO As String = row("tipo")
            Dim _CheckInCheckOut As CLS_ChecadaInfo
            ' Company and shift keys are fixed, so every punch goes under company 001 and shift 01
            ' whatever the file holds.
            Dim _Trabajador As New CLS_TrabajadorInfo() With {
                .Clave = _CLAVE_TRABAJADOR,
                .ClaveCompania = "001",
                .ClaveTurno = "01"
            }

            ' A Nothing result returns 3, which the caller counts as a duplicate. A row returns 1
            ' only after ExecuteCheckInOrCheckOut completes without throwing.
            _CheckInCheckOut = _RelojBAL.GetNextCheckInCheckOutEx(_Trabajador, MAX_HOURStoCHECKin, _dt_FECHA, 99, 1)
            If _CheckInCheckOut IsNot Nothing Then
                _CheckInCheckOut.ClaveLector = _CLAVE_RELOJ
                _CheckInCheckOut.Autoriza = "LORVAVEX/I2"
                _RelojBAL.ExecuteCheckInOrCheckOut(_CheckInCheckOut)

                Return 1
            End If

            Return 3
        Catch ex As Exception
            ' Any failure, from a malformed date or time to a business-layer exception, is logged
            ' and returned as 9, so the caller's loop moves on to the next row.
            Utilities.MyErrorLogger.WriteToEventLog($"[InsertRowTransactionEx]: {ex.Message}", "Espirit.AddOn", EventLogEntryType.Error, "Application")
            Return 9
        End Try

    End Function


End Module
