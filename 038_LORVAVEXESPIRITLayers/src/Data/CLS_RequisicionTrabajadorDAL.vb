' Reads and writes rows of the dbREQTRABAJADOR table as CLS_RequisicionTrabajadorInfo entities. It
' builds T-SQL text and passes it to SqlHelper along with the instance's connection string.
' Construction takes the connection string from CONFIG.CONN_STRING_SIST and throws unless the
' table exists, so later calls run against a table that was found at that time. The read methods
' fetch a DataTable and pass each DataRow to the row-mapping overload of GetEntityObjects, which
' copies columns into a new entity. The write methods turn an entity into one INSERT or UPDATE
' statement with its values quoted inline and return the scalar the script selects at its end.
' Failures inside the query and mapping methods are rethrown as a plain Exception carrying only
' the original message.
Imports System.Text
Imports LORVAVEX.ESPIRIT.Layers.Entity
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace Data
Public Class CLS_RequisicionTrabajadorDAL
    ''' <summary>
    ''' Table name used by the constructor's existence check and by the SELECT queries. The INSERT,
    ''' UPDATE and DELETE scripts spell dbREQTRABAJADOR out literally, so renaming the table means
    ''' changing both places.
    ''' </summary>
    Public Const BookName As String = "dbREQTRABAJADOR"

    ''' <summary>
    ''' Connection string used by every query of this instance. The constructor fills it from
    ''' configuration, and the ConnectionString property can replace it afterwards.
    ''' </summary>
    Private m_ConnectionString As String
    ''' <summary>
    ''' Setting this after construction redirects later queries, but the table-existence check in
    ''' New has already run against the configured connection string.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return m_ConnectionString
        End Get
        Set
            m_ConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads the configured connection string, then checks that dbREQTRABAJADOR exists; either
    ''' failure throws, so no instance is handed out without both. The order matters because
    ''' TableExists reads Me.ConnectionString, which must already be filled.
    ''' </summary>
    Public Sub New()
        If Not String.IsNullOrEmpty(CONFIG.CONN_STRING_SIST) Then
            ' In a fresh instance m_ConnectionString is still empty here, so this assignment
            ' always happens whenever the configured value is non-empty.
            If String.IsNullOrEmpty(m_ConnectionString) Then m_ConnectionString = CONFIG.CONN_STRING_SIST
        Else
            Throw New Exception("No recibí la información relacionada con la base de datos")
        End If

        If Not SqlHelper.TableExists(BookName, Me.ConnectionString) Then
            Throw New Exception("No existe la tabla dbREQTRABAJADOR, favor de contactar a su proveedor.")
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted T-SQL literal, and turns
    ''' Nothing into an empty string, so an unset property is stored as '' rather than NULL.
    ''' Example: it's becomes it''s, which the server reads back as it's.
    ''' </summary>
    Private Shared Function EscapeSql(Value As String) As String
        Return If(Value, String.Empty).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Builds a new entity from one row by column name. Each of the 59 columns read here must exist
    ''' in the row's table or Row.Item throws, which is why every query selects *. A DBNull column
    ''' is skipped, leaving that property at whatever a new CLS_RequisicionTrabajadorInfo starts
    ''' with. A value that CBool, CInt, CLng, CDbl or CDate cannot convert ends up in the catch
    ''' below.
    ''' </summary>
    Public Function GetEntityObjects(Row As DataRow) As CLS_RequisicionTrabajadorInfo
        Try
            Dim RequisicionTrabajadorInfo As New CLS_RequisicionTrabajadorInfo
            With RequisicionTrabajadorInfo
                If Not IsDBNull(Row.Item("activo")) Then .activo = CBool(Row.Item("activo"))
                ' año_Emisión and institución_Educativa are read with their accented names, so the
                ' table's columns must carry exactly the same characters; the write scripts use
                ' the same spellings.
                If Not IsDBNull(Row.Item("año_Emisión")) Then .año_Emisión = CInt(Row.Item("año_Emisión"))
                If Not IsDBNull(Row.Item("apellido_Materno")) Then .apellido_Materno = CStr(Row.Item("apellido_Materno"))
                If Not IsDBNull(Row.Item("apellido_Paterno")) Then .apellido_Paterno = CStr(Row.Item("apellido_Paterno"))
                If Not IsDBNull(Row.Item("avisar_A")) Then .avisar_A = CStr(Row.Item("avisar_A"))
                If Not IsDBNull(Row.Item("calle")) Then .calle = CStr(Row.Item("calle"))
                If Not IsDBNull(Row.Item("codigo_Postal")) Then .codigo_Postal = CStr(Row.Item("codigo_Postal"))
                If Not IsDBNull(Row.Item("colonia")) Then .colonia = CStr(Row.Item("colonia"))
                If Not IsDBNull(Row.Item("contrato_Por")) Then .contrato_Por = CStr(Row.Item("contrato_Por"))
                If Not IsDBNull(Row.Item("credito_FONACOT")) Then .Credito_FONACOT = CBool(Row.Item("credito_FONACOT"))
                If Not IsDBNull(Row.Item("credito_Infonavit")) Then .credito_Infonavit = CBool(Row.Item("credito_Infonavit"))
                If Not IsDBNull(Row.Item("cuenta_Banco")) Then .cuenta_Banco = CStr(Row.Item("cuenta_Banco"))
                If Not IsDBNull(Row.Item("CURP")) Then .CURP = CStr(Row.Item("CURP"))
                If Not IsDBNull(Row.Item("cve_Departamento")) Then .cve_Departamento = CStr(Row.Item("cve_Departamento"))
                If Not IsDBNull(Row.Item("cve_Puesto")) Then .cve_Puesto = CStr(Row.Item("cve_Puesto"))
                If Not IsDBNull(Row.Item("documento_Probatorio")) Then .documento_Probatorio = CStr(Row.Item("documento_Probatorio"))
                If Not IsDBNull(Row.Item("edad")) Then .edad = CInt(Row.Item("edad"))
                If Not IsDBNull(Row.Item("eMail")) Then .eMail = CStr(Row.Item("eMail"))
                If Not IsDBNull(Row.Item("estado")) Then .estado = CStr(Row.Item("estado"))
                If Not IsDBNull(Row.Item("estado_Civil")) Then .estado_Civil = CStr(Row.Item("estado_Civil"))
                ' The spelling fecha_Ingerso is shared by the column, the property and both write
                ' scripts, so all four must change together.
                If Not IsDBNull(Row.Item("fecha_Ingerso")) Then .fecha_Ingerso = CDate(Row.Item("fecha_Ingerso"))
                If Not IsDBNull(Row.Item("Fecha_Nacimiento")) Then .Fecha_Nacimiento = CDate(Row.Item("Fecha_Nacimiento"))
                If Not IsDBNull(Row.Item("fecha_Nacimiento_1")) Then .fecha_Nacimiento_1 = CDate(Row.Item("fecha_Nacimiento_1"))
                If Not IsDBNull(Row.Item("fecha_Nacimiento_2")) Then .fecha_Nacimiento_2 = CDate(Row.Item("fecha_Nacimiento_2"))
                If Not IsDBNull(Row.Item("fecha_Nacimiento_3")) Then .fecha_Nacimiento_3 = CDate(Row.Item("fecha_Nacimiento_3"))
                If Not IsDBNull(Row.Item("fecha_Nacimiento_4")) Then .fecha_Nacimiento_4 = CDate(Row.Item("fecha_Nacimiento_4"))
                If Not IsDBNull(Row.Item("fecha_Vencimiento")) Then .fecha_Vencimiento = CDate(Row.Item("fecha_Vencimiento"))
                If Not IsDBNull(Row.Item("ID")) Then .ID = CInt(Row.Item("ID"))
                If Not IsDBNull(Row.Item("IMSS")) Then .IMSS = CStr(Row.Item("IMSS"))
                If Not IsDBNull(Row.Item("institución_Educativa")) Then .institución_Educativa = CStr(Row.Item("institución_Educativa"))
                If Not IsDBNull(Row.Item("lugar_Nacimiento")) Then .lugar_Nacimiento = CStr(Row.Item("lugar_Nacimiento"))
                If Not IsDBNull(Row.Item("municipio")) Then .municipio = CStr(Row.Item("municipio"))
                If Not IsDBNull(Row.Item("nivel_Maximo_Estudios")) Then .nivel_Maximo_Estudios = CStr(Row.Item("nivel_Maximo_Estudios"))
                If Not IsDBNull(Row.Item("nombre_Carrera")) Then .nombre_Carrera = CStr(Row.Item("nombre_Carrera"))
                If Not IsDBNull(Row.Item("nombre_Conyugue")) Then .nombre_Conyugue = CStr(Row.Item("nombre_Conyugue"))
                ' Column nombre_Hijos_1 feeds property nombre_Hijos1, while the other three
                ' children keep the underscore in both names; the write scripts keep the same
                ' pairing.
                If Not IsDBNull(Row.Item("nombre_Hijos_1")) Then .nombre_Hijos1 = CStr(Row.Item("nombre_Hijos_1"))
                If Not IsDBNull(Row.Item("nombre_Hijos_2")) Then .nombre_Hijos_2 = CStr(Row.Item("nombre_Hijos_2"))
                If Not IsDBNull(Row.Item("nombre_Hijos_3")) Then .nombre_Hijos_3 = CStr(Row.Item("nombre_Hijos_3"))
                If Not IsDBNull(Row.Item("nombre_Hijos_4")) Then .nombre_Hijos_4 = CStr(Row.Item("nombre_Hijos_4"))
                If Not IsDBNull(Row.Item("nombre_Madre")) Then .nombre_Madre = CStr(Row.Item("nombre_Madre"))
                If Not IsDBNull(Row.Item("nombre_Padre")) Then .nombre_Padre = CStr(Row.Item("nombre_Padre"))
                If Not IsDBNull(Row.Item("Nombres")) Then .Nombres = CStr(Row.Item("Nombres"))
                If Not IsDBNull(Row.Item("numero_Credito_FONACOT")) Then .numero_Credito_FONACOT = CLng(Row.Item("numero_Credito_FONACOT"))
                If Not IsDBNull(Row.Item("numero_Credito_Infonavit")) Then .numero_Credito_Infonavit = CLng(Row.Item("numero_Credito_Infonavit"))
                If Not IsDBNull(Row.Item("numero_Exterior")) Then .numero_Exterior = CStr(Row.Item("numero_Exterior"))
                If Not IsDBNull(Row.Item("numero_interior")) Then .numero_interior = CStr(Row.Item("numero_interior"))
                If Not IsDBNull(Row.Item("RFC_y_Homoclave")) Then .RFC_y_Homoclave = CStr(Row.Item("RFC_y_Homoclave"))
                ' Money columns are converted with CDbl here, and the write scripts turn them back
                ' into text with String.Format's default numeric formatting.
                If Not IsDBNull(Row.Item("salario_Diario")) Then .salario_Diario = CDbl(Row.Item("salario_Diario"))
                If Not IsDBNull(Row.Item("salario_Diario_Integrado")) Then .salario_Diario_Integrado = CDbl(Row.Item("salario_Diario_Integrado"))
                If Not IsDBNull(Row.Item("cve_Sucursal")) Then .cve_Sucursal = CStr(Row.Item("cve_Sucursal"))
                If Not IsDBNull(Row.Item("sexo")) Then .sexo = CStr(Row.Item("sexo"))
                If Not IsDBNull(Row.Item("sueldo_Mensual")) Then .sueldo_Mensual = CDbl(Row.Item("sueldo_Mensual"))
                If Not IsDBNull(Row.Item("sustituye_A")) Then .sustituye_A = CStr(Row.Item("sustituye_A"))
                If Not IsDBNull(Row.Item("telefono")) Then .telefono = CStr(Row.Item("telefono"))
                If Not IsDBNull(Row.Item("tipo_Empleado")) Then .tipo_Empleado = CStr(Row.Item("tipo_Empleado"))
                ' Column UMFF feeds property UMF; the INSERT and UPDATE scripts write UMF back
                ' into UMFF.
                If Not IsDBNull(Row.Item("UMFF")) Then .UMF = CStr(Row.Item("UMFF"))
                ' Row(...) is the default-property form of Row.Item(...), so these two lines read
                ' the row the same way as the others.
                If Not IsDBNull(Row("cve_Empresa")) Then .cve_Empresa = CStr(Row("cve_Empresa"))
                If Not IsDBNull(Row("cve_Trabajador")) Then .cve_Trabajador = CStr(Row("cve_Trabajador"))
                If Not IsDBNull(Row.Item("tipo_Contrato")) Then .tipo_Contrato = CStr(Row.Item("tipo_Contrato"))
            End With
            Return RequisicionTrabajadorInfo
        Catch ex As Exception
            ' Only the message survives. Callers get a plain Exception without the original
            ' exception type, inner exception or stack trace, and every method in this class with
            ' a catch block does the same.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up one requisition by ID and maps the first returned row. It returns Nothing when no
    ''' row matches or the DataTable comes back as Nothing. Id is formatted into the text as a bare
    ''' number; for example, 42 gives SELECT * FROM dbREQTRABAJADOR WHERE ID = 42.
    ''' </summary>
    Public Function GetEntityObjects(Id As Integer) As CLS_RequisicionTrabajadorInfo
        Try
            Dim sSql As New StringBuilder
            With sSql
                .AppendLine(String.Format("SELECT * FROM {0} WHERE ID = {1}", BookName, Id))
            End With
            Dim DataTable As DataTable = SqlHelper.ExecuteDatatable(sSql.ToString(), Me.ConnectionString)

            If (Not DataTable Is Nothing) AndAlso DataTable.Rows.Count > 0 Then
                ' Only Rows(0) is mapped; any further rows carrying the same ID are ignored.
                Return GetEntityObjects(DataTable.Rows(0))
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        ' Reached only when nothing matched, since a found row returns from inside the Try block.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns every row of the table in whatever order the server supplies, since there is no
    ''' ORDER BY. An empty table gives an empty list, not Nothing.
    ''' </summary>
    Public Function GetEntityObjects() As List(Of CLS_RequisicionTrabajadorInfo)
        Try
            Dim strSql = String.Format("SELECT * FROM {0}", BookName)
            Dim dTable As DataTable = SqlHelper.ExecuteDatatable(strSql, Me.ConnectionString)
            Dim RequisicionTrabajadorInfo_s As New List(Of CLS_RequisicionTrabajadorInfo)
            ' Each row goes through the same mapping overload, so the per-column null handling and
            ' conversions above apply to every element.
            For Each Row As DataRow In dTable.Rows
                RequisicionTrabajadorInfo_s.Add(GetEntityObjects(Row))
            Next
            Return RequisicionTrabajadorInfo_s
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Function Insert(RequisicionTrabajadorInfo As CLS_RequisicionTrabajadorInfo) As Integer
        Try
            ' A Nothing entity is rejected before any SQL is built, and its message is then
            ' rewrapped by the catch below like any other failure.
            If RequisicionTrabajadorInfo Is Nothing Then
                Throw New Exception("no recibí el objeto RequisicionTrabajadorInfo")
            End If
            ' The whole script is built before anything reaches the server, so a failure while
            ' formatting a value leaves the table untouched.
            Return SqlHelper.ExecuteScalar(GetInsertScript(RequisicionTrabajadorInfo), Me.ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the INSERT text. The 58 bracketed column names and the 58 VALUES lines are matched
    ''' purely by position, so adding, removing or reordering a column means editing both lists at
    ''' the same index. Every value, including numbers and flags, is written inside single quotes
    ''' and left to the server to convert to the column type.
    ''' </summary>
    Private Function GetInsertScript(RequisicionTrabajadorInfo As CLS_RequisicionTrabajadorInfo) As String
        Try
            Dim strSql As New StringBuilder
            With strSql
                .AppendLine("INSERT INTO dbREQTRABAJADOR")
                .AppendLine("([cve_Departamento],[cve_Puesto],[fecha_Ingerso],[tipo_Empleado]")
                .AppendLine(",[contrato_Por],[fecha_Vencimiento],[sustituye_A],[apellido_Paterno],[apellido_Materno]")
                .AppendLine(",[Nombres],[Fecha_Nacimiento],[lugar_Nacimiento],[edad],[estado_Civil],[sexo]")
                .AppendLine(",[nivel_Maximo_Estudios],[documento_Probatorio],[año_Emisión],[institución_Educativa]")
                .AppendLine(",[nombre_Carrera],[IMSS],[UMFF],[RFC_y_Homoclave],[credito_Infonavit],[numero_Credito_Infonavit]")
                .AppendLine(",[credito_FONACOT],[numero_Credito_FONACOT],[calle],[numero_Exterior],[numero_interior]")
                .AppendLine(",[colonia],[municipio],[estado],[codigo_Postal],[telefono],[cuenta_Banco],[eMail]")
                .AppendLine(",[CURP],[nombre_Madre],[nombre_Padre],[avisar_A],[nombre_Conyugue],[nombre_Hijos_1]")
                .AppendLine(",[nombre_Hijos_2],[nombre_Hijos_3],[nombre_Hijos_4],[fecha_Nacimiento_1],[fecha_Nacimiento_2]")
                .AppendLine(",[fecha_Nacimiento_3],[fecha_Nacimiento_4],[sueldo_Mensual],[salario_Diario],[salario_Diario_Integrado],[activo],[cve_Empresa],[cve_Sucursal],[cve_Trabajador],[tipo_Contrato] )")
                .AppendLine("VALUES")
                ' The first value opens the parenthesis. Each later line starts with a comma, and
                ' the last one closes the list before the SELECT.
                .AppendLine(String.Format("('{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Departamento)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Puesto)))
                ' Dates are written year first, with a four-digit year and two-digit month and
                ' day, and with no time part, so any time of day on the entity is dropped.
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Ingerso.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.tipo_Empleado)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.contrato_Por)))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Vencimiento.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.sustituye_A)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.apellido_Paterno)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.apellido_Materno)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.Nombres)))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.Fecha_Nacimiento.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.lugar_Nacimiento)))
                ' Integers are formatted with String.Format's default conversion and still quoted;
                ' for example, an edad of 35 is written as ,'35'.
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.edad))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.estado_Civil)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.sexo)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.nivel_Maximo_Estudios)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.documento_Probatorio)))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.año_Emisión))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.institución_Educativa)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Carrera)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.IMSS)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.UMF)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.RFC_y_Homoclave)))
                ' A Boolean formats as True or False, so the server receives the text 'True' or
                ' 'False' and converts it to the column's value.
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.credito_Infonavit))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.numero_Credito_Infonavit))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.Credito_FONACOT))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.numero_Credito_FONACOT))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.calle)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.numero_Exterior)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.numero_interior)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.colonia)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.municipio)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.estado)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.codigo_Postal)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.telefono)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.cuenta_Banco)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.eMail)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.CURP)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Madre)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Padre)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.avisar_A)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Conyugue)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Hijos1)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Hijos_2)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Hijos_3)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Hijos_4)))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_1.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_2.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_3.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_4.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.sueldo_Mensual))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.salario_Diario))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.salario_Diario_Integrado))
                .AppendLine(String.Format(",'{0}'", RequisicionTrabajadorInfo.activo))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Empresa)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Sucursal)))
                .AppendLine(String.Format(",'{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Trabajador)))
                ' The semicolon ends the INSERT, and the trailing SELECT @@Identity makes the
                ' batch return a single scalar, which Insert passes back as its result.
                .AppendLine(String.Format(",'{0}'); Select @@Identity", EscapeSql(RequisicionTrabajadorInfo.tipo_Contrato)))
            End With
            Return strSql.ToString
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Function Update(RequisicionTrabajadorInfo As CLS_RequisicionTrabajadorInfo) As Integer
        Try
            If RequisicionTrabajadorInfo Is Nothing Then
                Throw New Exception("no recibí el objeto RequisicionTrabajadorInfo")
            End If
            Return SqlHelper.ExecuteScalar(GetUpdateString(RequisicionTrabajadorInfo), Me.ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assigns the same 58 columns the INSERT writes, with the same quoting and date format. Here
    ''' each column is named beside its value, so order does not matter, which is why activo and
    ''' salario_Diario_Integrado can sit in a different order than in the INSERT.
    ''' </summary>
    Private Function GetUpdateString(RequisicionTrabajadorInfo As CLS_RequisicionTrabajadorInfo) As String
        Try
            Dim strSql As New StringBuilder
            With strSql
                .AppendLine(String.Format("UPDATE dbREQTRABAJADOR"))
                .AppendLine(String.Format("SET [cve_Departamento] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Departamento)))
                .AppendLine(String.Format(",[cve_Puesto] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Puesto)))
                .AppendLine(String.Format(",[fecha_Ingerso] = '{0}'", RequisicionTrabajadorInfo.fecha_Ingerso.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[tipo_Empleado] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.tipo_Empleado)))
                .AppendLine(String.Format(",[contrato_Por] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.contrato_Por)))
                .AppendLine(String.Format(",[fecha_Vencimiento] = '{0}'", RequisicionTrabajadorInfo.fecha_Vencimiento.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[sustituye_A] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.sustituye_A)))
                .AppendLine(String.Format(",[apellido_Paterno] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.apellido_Paterno)))
                .AppendLine(String.Format(",[apellido_Materno] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.apellido_Materno)))
                .AppendLine(String.Format(",[Nombres] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.Nombres)))
                .AppendLine(String.Format(",[Fecha_Nacimiento] = '{0}'", RequisicionTrabajadorInfo.Fecha_Nacimiento.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[lugar_Nacimiento] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.lugar_Nacimiento)))
                .AppendLine(String.Format(",[edad] = '{0}'", RequisicionTrabajadorInfo.edad))
                .AppendLine(String.Format(",[estado_Civil] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.estado_Civil)))
                .AppendLine(String.Format(",[sexo] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.sexo)))
                .AppendLine(String.Format(",[nivel_Maximo_Estudios] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.nivel_Maximo_Estudios)))
                .AppendLine(String.Format(",[documento_Probatorio] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.documento_Probatorio)))
                .AppendLine(String.Format(",[año_Emisión] = '{0}'", RequisicionTrabajadorInfo.año_Emisión))
                .AppendLine(String.Format(",[institución_Educativa] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.institución_Educativa)))
                .AppendLine(String.Format(",[nombre_Carrera] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Carrera)))
                .AppendLine(String.Format(",[IMSS] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.IMSS)))
                .AppendLine(String.Format(",[UMFF] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.UMF)))
                .AppendLine(String.Format(",[RFC_y_Homoclave] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.RFC_y_Homoclave)))
                .AppendLine(String.Format(",[credito_Infonavit] = '{0}'", RequisicionTrabajadorInfo.credito_Infonavit))
                .AppendLine(String.Format(",[numero_Credito_Infonavit] = '{0}'", RequisicionTrabajadorInfo.numero_Credito_Infonavit))
                .AppendLine(String.Format(",[credito_FONACOT] = '{0}'", RequisicionTrabajadorInfo.Credito_FONACOT))
                .AppendLine(String.Format(",[numero_Credito_FONACOT] = '{0}'", RequisicionTrabajadorInfo.numero_Credito_FONACOT))
                .AppendLine(String.Format(",[calle] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.calle)))
                .AppendLine(String.Format(",[numero_Exterior] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.numero_Exterior)))
                .AppendLine(String.Format(",[numero_interior] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.numero_interior)))
                .AppendLine(String.Format(",[colonia] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.colonia)))
                .AppendLine(String.Format(",[municipio] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.municipio)))
                .AppendLine(String.Format(",[estado] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.estado)))
                .AppendLine(String.Format(",[codigo_Postal] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.codigo_Postal)))
                .AppendLine(String.Format(",[telefono] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.telefono)))
                .AppendLine(String.Format(",[cuenta_Banco] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.cuenta_Banco)))
                .AppendLine(String.Format(",[eMail] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.eMail)))
                .AppendLine(String.Format(",[CURP] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.CURP)))
                .AppendLine(String.Format(",[nombre_Madre] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Madre)))
                .AppendLine(String.Format(",[nombre_Padre] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Padre)))
                .AppendLine(String.Format(",[avisar_A] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.avisar_A)))
                .AppendLine(String.Format(",[nombre_Conyugue] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Conyugue)))
                .AppendLine(String.Format(",[nombre_Hijos_1] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Hijos1)))
                .AppendLine(String.Format(",[nombre_Hijos_2] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Hijos_2)))
                .AppendLine(String.Format(",[nombre_Hijos_3] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Hijos_3)))
                .AppendLine(String.Format(",[nombre_Hijos_4] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.nombre_Hijos_4)))
                .AppendLine(String.Format(",[fecha_Nacimiento_1] = '{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_1.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[fecha_Nacimiento_2] = '{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_2.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[fecha_Nacimiento_3] = '{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_3.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[fecha_Nacimiento_4] = '{0}'", RequisicionTrabajadorInfo.fecha_Nacimiento_4.ToString("yyyy/MM/dd")))
                .AppendLine(String.Format(",[sueldo_Mensual] = '{0}'", RequisicionTrabajadorInfo.sueldo_Mensual))
                .AppendLine(String.Format(",[salario_Diario] = '{0}'", RequisicionTrabajadorInfo.salario_Diario))
                .AppendLine(String.Format(",[activo] = '{0}'", RequisicionTrabajadorInfo.activo))
                .AppendLine(String.Format(",[salario_Diario_Integrado] = '{0}'", RequisicionTrabajadorInfo.salario_Diario_Integrado))
                .AppendLine(String.Format(",[cve_Empresa] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Empresa)))
                .AppendLine(String.Format(",[cve_Sucursal] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Sucursal)))
                .AppendLine(String.Format(",[cve_Trabajador] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.cve_Trabajador)))
                .AppendLine(String.Format(",[tipo_Contrato] = '{0}'", EscapeSql(RequisicionTrabajadorInfo.tipo_Contrato)))
                ' ID is quoted like the other values and left to the server to compare against the
                ' column. It is the only column used to pick the row and is never itself updated.
                .AppendLine(String.Format("WHERE ID = '{0}';", RequisicionTrabajadorInfo.ID))
                ' @@RowCount is read in the same batch right after the UPDATE, so it reports the
                ' rows that statement changed.
                .AppendLine(String.Format("SELECT @@RowCount"))
            End With
            Return strSql.ToString
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    Public Function Delete(Id As Integer) As Integer
        Try
            Dim strSql As New StringBuilder
            With strSql
                .AppendLine(String.Format("DELETE FROM dbREQTRABAJADOR"))
                ' Id is an Integer, so the formatted text holds only digits and possibly a leading
                ' minus sign.
                .AppendLine(String.Format("WHERE ID = '{0}'; Select @@RowCount", Id))
            End With

            Return SqlHelper.ExecuteScalar(strSql.ToString, Me.ConnectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows whose activo column equals 1, each mapped through GetEntityObjects(Row); no
    ''' match gives an empty list.
    ''' </summary>
    Public Function GetActiveEntityObject() As List(Of CLS_RequisicionTrabajadorInfo)
        Try
            Dim strSql = String.Format("Select * from {0} where [activo] = 1 ", BookName)
            Dim dTable As DataTable = SqlHelper.ExecuteDatatable(strSql, Me.ConnectionString)
            Dim RequisicionTrabajadorInfo_s As New List(Of CLS_RequisicionTrabajadorInfo)
            For Each Row As DataRow In dTable.Rows
                RequisicionTrabajadorInfo_s.Add(GetEntityObjects(Row))
            Next
            Return RequisicionTrabajadorInfo_s
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of GetActiveEntityObject, returning rows where activo equals 0. A row whose
    ''' activo is NULL matches neither comparison, so it appears in neither list, although
    ''' GetEntityObjects() still returns it.
    ''' </summary>
    Public Function GetInActiveEntityObject() As List(Of CLS_RequisicionTrabajadorInfo)
        Try
            Dim strSql = String.Format("Select * from {0} where [activo] = 0 ", BookName)
            Dim dTable As DataTable = SqlHelper.ExecuteDatatable(strSql, Me.ConnectionString)
            Dim RequisicionTrabajadorInfo_s As New List(Of CLS_RequisicionTrabajadorInfo)
            For Each Row As DataRow In dTable.Rows
                RequisicionTrabajadorInfo_s.Add(GetEntityObjects(Row))
            Next
            Return RequisicionTrabajadorInfo_s
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
End Namespace
