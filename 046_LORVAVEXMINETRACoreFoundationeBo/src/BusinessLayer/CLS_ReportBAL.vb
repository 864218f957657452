' Manages saved reports in dbCONF_REPORTES and their questions in dbREPORT_QUESTIONS, and runs
' them. Lookups go by name; the by-id lookups fetch the name first and then reuse the by-name
' read. Save inserts or updates by name, replaces the question list when one is given, then
' rebuilds a usp_RPT_<name> stored procedure from the report's SQL with one parameter per stored
' question. GetReportTableFromStoredProcedure later calls that procedure, or the report's own,
' through SqlClient. A report's .rpt is an attachment with IdSec = report id, which GetRPTFilePath
' writes to disk.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' Reportes y consultas guardados (dbCONF_REPORTES) con sus preguntas (dbREPORT_QUESTIONS);
    ''' el .rpt de un reporte es su adjunto en dbFILESATTACH (ProgramSec "dbCONF_REPORTES").
    ''' </summary>
    Public Class CLS_ReportBAL

        ''' <summary>
        ''' The ProgramSec that ties attachments to reports. GetRPTFilePath and
        ''' CleanReportFileAttach must use the same value.
        ''' </summary>
        Private Const PROGRAMSEC As String = "dbCONF_REPORTES"

        ''' <summary>
        ''' Used by the report and question queries and by the procedure call. The attachment reads
        ''' and deletes here pass their own connection argument instead.
        ''' </summary>
        Public Property ConnectionString As String = ""

        ''' <summary>El reporte por nombre; Nothing si no existe.</summary>
        Public Function GetReport(ByVal Name As String) As CLS_ReportInfo
            ' The name is trimmed, and Nothing becomes "".
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, NOMBRE, DESCRIPCION, TIPO, SENTENCIASQL, STOREDPROC, ACTUALIZAR_CHK FROM dbCONF_REPORTES WHERE NOMBRE = @NOMBRE",
                                                     ConnectionString, "@NOMBRE", If(Name, "").Trim)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim dr As DataRow = dt.Rows(0)
            ' A NULL TIPO becomes report type 0. ActualizarPorChk is true only for a non-NULL,
            ' non-zero value.
            Return New CLS_ReportInfo With {
                .Id = CInt(dr("ID")), .Name = CLS_Template.Texto(dr("NOMBRE")), .Description = CLS_Template.Texto(dr("DESCRIPCION")),
                .ReportType = CType(If(IsDBNull(dr("TIPO")), 0, CInt(dr("TIPO"))), CLS_ReportInfo.eReportType),
                .SQLStatement = CLS_Template.Texto(dr("SENTENCIASQL")), .StoredProcedure = CLS_Template.Texto(dr("STOREDPROC")),
                .ActualizarPorChk = Not IsDBNull(dr("ACTUALIZAR_CHK")) AndAlso CInt(dr("ACTUALIZAR_CHK")) <> 0}
        End Function

        ''' <summary>El reporte por Id (047 CTL_MailFilesAttached); Nothing si no existe.</summary>
        Public Function GetReport(ByVal Id As Integer) As CLS_ReportInfo
            Return GetReportById(Id)
        End Function

        Public Function GetId(ByVal Name As String) As Integer
            ' Returns 0 when no report has that name.
            Dim Info As CLS_ReportInfo = GetReport(Name)
            If Info Is Nothing Then Return 0
            Return Info.Id
        End Function

        ''' <summary>
        ''' Guarda el reporte (nuevo si no existe uno con su nombre) y reemplaza sus preguntas
        ''' cuando se dan. Regresa su Id.
        ''' </summary>
        Public Function Save(ByVal Info As CLS_ReportInfo, ByVal Questions As List(Of CLS_ReportQuestionInfo)) As Integer
            ' The existing id is found by name. For example, saving Id 5 named "B" while "B" is
            ' stored as id 3 makes Info.Id 3 and updates row 3. An unknown name with Id > 0
            ' updates row Id, which renames it.
            Dim Previo As CLS_ReportInfo = GetReport(Info.Name)
            If Previo IsNot Nothing Then Info.Id = Previo.Id
            ' Parametros(1) is the value slot after "@ID", which the insert path patches below, so
            ' the order of these pairs matters.
            Dim Parametros As Object() = {"@ID", Info.Id, "@NOMBRE", Info.Name, "@DESCRIPCION", If(Info.Description, ""), "@TIPO", CInt(Info.ReportType),
                                          "@SQL", If(Info.SQLStatement, ""), "@SP", If(Info.StoredProcedure, ""), "@CHK", If(Info.ActualizarPorChk, 1, 0)}
            If Info.Id = 0 Then
                ' The new id is MAX(ID) + 1, or 1 on an empty table.
                Info.Id = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbCONF_REPORTES", ConnectionString))
                Parametros(1) = Info.Id
                CLS_Conexion.Ejecutar("INSERT INTO dbCONF_REPORTES (ID, NOMBRE, DESCRIPCION, TIPO, SENTENCIASQL, STOREDPROC, ACTUALIZAR_CHK) " &
                                      "VALUES (@ID, @NOMBRE, @DESCRIPCION, @TIPO, @SQL, @SP, @CHK)", ConnectionString, Parametros)
            Else
                CLS_Conexion.Ejecutar("UPDATE dbCONF_REPORTES SET NOMBRE = @NOMBRE, DESCRIPCION = @DESCRIPCION, TIPO = @TIPO, SENTENCIASQL = @SQL, " &
                                      "STOREDPROC = @SP, ACTUALIZAR_CHK = @CHK WHERE ID = @ID", ConnectionString, Parametros)
            End If
            ' Nothing leaves the stored questions untouched. An empty list deletes them all.
            If Questions IsNot Nothing Then
                CLS_Conexion.Ejecutar("DELETE FROM dbREPORT_QUESTIONS WHERE REPORT_ID = @ID", ConnectionString, "@ID", Info.Id)
                Dim Orden As Integer = 0
                For Each Pregunta As CLS_ReportQuestionInfo In Questions
                    ' ORDEN runs 1..n in list order; GetQuestions sorts by it.
                    Orden += 1
                    Pregunta.ReportId = Info.Id
                    ' Each question gets a fresh MAX(ID) + 1 after the previous insert, so earlier
                    ' question ids are not kept.
                    Pregunta.Id = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM dbREPORT_QUESTIONS", ConnectionString))
                    CLS_Conexion.Ejecutar("INSERT INTO dbREPORT_QUESTIONS (ID, REPORT_ID, ORDEN, FILTER_NAME, FILTER_PROMPT, FIELD_TYPE, COMPARE_OPERATOR, DEFAULT_VALUE, OBLIGATORIO, HELP_ID) " &
                                          "VALUES (@ID, @REPORT_ID, @ORDEN, @NAME, @PROMPT, @TIPO, @OPERADOR, @DEFAULT, @OBLIGATORIO, @HELP_ID)", ConnectionString,
                                          "@ID", Pregunta.Id, "@REPORT_ID", Info.Id, "@ORDEN", Orden, "@NAME", Pregunta.FilterName, "@PROMPT", Pregunta.FilterPrompt,
                                          "@TIPO", Pregunta.FieldType, "@OPERADOR", Pregunta.CompareOperator, "@DEFAULT", If(Pregunta.DefaultValue, ""),
                                          "@OBLIGATORIO", If(Pregunta.Obligatorio, 1, 0), "@HELP_ID", Pregunta.HelpId)
                Next
            End If
            ' Runs even when Questions is Nothing. It reads the questions back from the database,
            ' so it sees either the ones just written or the ones already stored.
            CreaProcedimiento(Info)
            Return Info.Id
        End Function

        ''' <summary>
        ''' Un reporte o consulta con sentencia SQL corre como el procedimiento usp_RPT_&lt;Nombre&gt; (lo llaman así
        ''' GetTableFromStoredProcedure y GetReportTableFromStoredProcedure): se vuelve a crear con la sentencia como
        ''' cuerpo y las preguntas del reporte como parámetros (TEXTO, NUMERO, FECHA).
        ''' </summary>
        Private Sub CreaProcedimiento(ByVal Info As CLS_ReportInfo)
            ' Without SQL text, any existing procedure is left as it is.
            If String.IsNullOrWhiteSpace(Info.SQLStatement) Then Return
            ' Los de Excel y Crystal guardan un archivo, no una sentencia.
            If Info.ReportType = CLS_ReportInfo.eReportType.Excel OrElse Info.ReportType = CLS_ReportInfo.eReportType.CristalRPT Then Return
            ' The procedure name is the trimmed report name spliced in directly. It must match the
            ' name built in GetReportTableFromStoredProcedure.
            Dim Nombre As String = "usp_RPT_" & Info.Name.Trim
            Dim Parametros As New List(Of String)
            ' Each question becomes an optional parameter defaulting to NULL. FieldType starting
            ' with NUM gives numeric(18,4), with FECHA gives datetime, and anything else,
            ' including empty, gives nvarchar(max). FilterName is used verbatim, so it has to
            ' carry the leading @.
            For Each Pregunta As CLS_ReportQuestionInfo In GetQuestions(Info.Id)
                Dim Tipo As String = If(Pregunta.FieldType, "").Trim.ToUpperInvariant
                Parametros.Add(String.Format("{0} {1} = NULL", Pregunta.FilterName.Trim,
                                             If(Tipo.StartsWith("NUM"), "numeric(18,4)", If(Tipo.StartsWith("FECHA"), "datetime", "nvarchar(max)"))))
            Next
            ' Dropping first lets CREATE succeed when the procedure already exists.
            CLS_Conexion.Ejecutar("DROP PROCEDURE IF EXISTS " & Nombre, ConnectionString)
            ' Example: name X with one FECHA question "@Desde" gives "CREATE PROCEDURE usp_RPT_X
            ' @Desde datetime = NULL", then AS and the SQL on their own lines.
            CLS_Conexion.Ejecutar(String.Format("CREATE PROCEDURE {0} {1}{2}AS{2}{3}", Nombre, String.Join(", ", Parametros), vbCrLf, Info.SQLStatement), ConnectionString)
        End Sub

        ''' <summary>
        ''' Escribe el .rpt guardado del reporte en Directorio y regresa su ruta; "" si el reporte
        ''' no tiene .rpt.
        ''' </summary>
        Public Shared Function GetRPTFilePath(ByVal Directorio As String, ByVal ReportId As Integer) As String
            ' FindBy returns the attachments ordered by ID, and only the first one is written.
            Dim Archivos As List(Of CLS_FileAttachInfo) = New CLS_FileAttach().FindBy(New CLS_FileAttachInfo With {.ProgramSec = PROGRAMSEC, .IdSec = ReportId})
            ' Returns "" when there is no attachment or it has no bytes.
            If Archivos.Count = 0 OrElse Archivos(0).FileData Is Nothing Then Return ""
            If Not IO.Directory.Exists(Directorio) Then IO.Directory.CreateDirectory(Directorio)
            ' The stored FileName decides the path, and WriteAllBytes overwrites any file already
            ' there.
            Dim Ruta As String = IO.Path.Combine(Directorio, Archivos(0).FileName)
            IO.File.WriteAllBytes(Ruta, Archivos(0).FileData)
            Return Ruta
        End Function

        ''' <summary>Borra los .rpt guardados del reporte.</summary>
        Public Shared Sub CleanReportFileAttach(ByVal ReportId As Integer)
            ' Removes every attachment of the report, not just the first.
            CLS_Conexion.Ejecutar("DELETE FROM dbFILESATTACH WHERE PROGRAMSEC = @PROGRAMSEC AND IDSEC = @IDSEC", "", "@PROGRAMSEC", PROGRAMSEC, "@IDSEC", ReportId)
        End Sub

        ''' <summary>Corre el procedimiento almacenado del reporte con los parámetros dados (@nombre -> valor).</summary>
        Public Function GetReportTableFromStoredProcedure(ByVal Report As CLS_ReportInfo, ByVal Parameters As Hashtable) As DataTable
            Using cn As New SqlConnection(CLS_Conexion.Cadena(ConnectionString))
                cn.Open()
                ' Sin procedimiento propio, el reporte corre como usp_RPT_<Nombre> (CreaProcedimiento).
                Using cmd As New SqlCommand(If(String.IsNullOrWhiteSpace(Report.StoredProcedure), "usp_RPT_" & Report.Name.Trim, Report.StoredProcedure.Trim), cn)
                    cmd.CommandType = CommandType.StoredProcedure
                    ' SqlCommand counts this timeout in seconds.
                    cmd.CommandTimeout = 30000
                    If Parameters IsNot Nothing Then
                        For Each Llave As Object In Parameters.Keys
                            Dim Nombre As String = CStr(Llave)
                            ' Keys may be given with or without @, so "Desde" and "@Desde" both
                            ' bind @Desde.
                            If Not Nombre.StartsWith("@") Then Nombre = "@" & Nombre
                            ' A Nothing value is sent as DBNull, letting the procedure's NULL
                            ' default logic apply.
                            cmd.Parameters.AddWithValue(Nombre, If(Parameters(Llave), DBNull.Value))
                        Next
                    End If
                    Dim dt As New DataTable
                    Using da As New SqlDataAdapter(cmd)
                        ' Fill opens nothing new because cn is already open, and it loads the
                        ' first result set into dt.
                        da.Fill(dt)
                    End Using
                    Return dt
                End Using
            End Using
        End Function

        ''' <summary>Las preguntas (parámetros) del reporte en su orden.</summary>
        Public Function GetQuestions(ByVal ReportId As Integer) As List(Of CLS_ReportQuestionInfo)
            ' Ordering by ORDEN returns the questions in the list order Save wrote them.
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT ID, REPORT_ID, FILTER_NAME, FILTER_PROMPT, FIELD_TYPE, COMPARE_OPERATOR, DEFAULT_VALUE, OBLIGATORIO, HELP_ID " &
                                                     "FROM dbREPORT_QUESTIONS WHERE REPORT_ID = @ID ORDER BY ORDEN", ConnectionString, "@ID", ReportId)
            Dim Lista As New List(Of CLS_ReportQuestionInfo)
            For Each dr As DataRow In dt.Rows
                ' A NULL OBLIGATORIO reads as False and a NULL HELP_ID as 0.
                Lista.Add(New CLS_ReportQuestionInfo With {
                    .Id = CInt(dr("ID")), .ReportId = CInt(dr("REPORT_ID")), .FilterName = CLS_Template.Texto(dr("FILTER_NAME")),
                    .FilterPrompt = CLS_Template.Texto(dr("FILTER_PROMPT")), .FieldType = CLS_Template.Texto(dr("FIELD_TYPE")),
                    .CompareOperator = CLS_Template.Texto(dr("COMPARE_OPERATOR")), .DefaultValue = CLS_Template.Texto(dr("DEFAULT_VALUE")),
                    .Obligatorio = Not IsDBNull(dr("OBLIGATORIO")) AndAlso CInt(dr("OBLIGATORIO")) <> 0,
                    .HelpId = If(IsDBNull(dr("HELP_ID")), 0, CInt(dr("HELP_ID")))})
            Next
            Return Lista
        End Function

        ''' <summary>El reporte por Id; Nothing si no existe.</summary>
        Public Function GetReportById(ByVal ReportId As Integer) As CLS_ReportInfo
            ' Two round trips: the name is read here, then GetReport re-reads the full row by that
            ' name.
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT NOMBRE FROM dbCONF_REPORTES WHERE ID = @ID", ConnectionString, "@ID", ReportId)
            If dt.Rows.Count = 0 Then Return Nothing
            Return GetReport(CLS_Template.Texto(dt.Rows(0)("NOMBRE")))
        End Function

        ''' <summary>Lista de reportes para la ayuda (Id, Nombre, Descripcion, TipoReporte).</summary>
        Public Function GetSimpleHelpTable() As DataTable
            ' Help screens read these aliased column names.
            Return CLS_Conexion.Tabla("SELECT ID AS Id, NOMBRE AS Nombre, DESCRIPCION AS Descripcion, TIPO AS TipoReporte FROM dbCONF_REPORTES ORDER BY NOMBRE", ConnectionString)
        End Function

    End Class

End Namespace
