' Reads, writes and compares monthly per-employee accumulations kept by concept, with one amount
' column per month. GetEntityObject, Insert and Update work through the CoreFoundation.eBOOK book
' functions under BookName. They map a header of employee and year plus detail lines holding
' twelve monthly amounts. The other public methods build T-SQL text in a StringBuilder and run it
' through EVRERA.DataAccess.SqlHelper.ExecuteDatatable, and their multi-step work relies on #temp
' tables that are created, filled and dropped inside one batch. String arguments pass through the
' private Sql helpers, which escape or validate them before they enter that text, and
' ConfrontaInvertvsNomina and its two variants pair Norberia rows with payroll rows by employee,
' concept and type.
Imports LORVAVEX
Imports LORVAVEX.MINETRA

Namespace DataLayer
Public Class CLS_AcumuladosMensualDAL
    ''' <summary>
    ''' BookName is the key handed to the CoreFoundation.eBOOK functions. GetEntityObject uses it to
    ''' look up its header and detail table names, and Insert and Update pass it along with their
    ''' field lists.
    ''' </summary>
    Public Const BookName As String = "Acumulados Mensual"
    Public Const BookNameNorberia As String = "Acumulados Mensual Norberia"
    Public Const BookNameNomina As String = "Acumulados Mensual Nomina"
    Public Const SubSetName As String = "SubSet-Acumulados Mensual"

    ''' <summary>
    ''' Header table of the Norberia side. The queries here read its amounts either from columns
    ''' named Enero through Diciembre or from the column named by a validated Mes argument, together
    ''' with CLAVE_TRABAJADOR, CLAVE_CONCEPTO, Tipo, clave_sat, anio and clave_empresa.
    ''' </summary>
    Public Const HeaderTableNameNorberia As String = "dbNorberiaAcum_M"
    Public Const DetailTableNameNorberia As String = "dbNorberiaAcum_M_det"

    ''' <summary>
    ''' Header table of the payroll side, read with the same column layout as the Norberia table.
    ''' GetNumTrab, GetYears, GetAcumAnterioContabla and the second GetAcum overload read only this
    ''' side.
    ''' </summary>
    Public Const HeaderTableNameNomina As String = "dbTrabAcum_M"
    Public Const DetailTableNameNomina As String = "dbTrabAcum_M_det"

    ''' <summary>
    ''' Connection used by the second GetAcum overload, GetAcumAnterioContabla, GetNumTrab and
    ''' GetYears. GetEntityObject, Insert, Update, GetAniosProcesos, the Confronta methods, the
    ''' first GetAcum overload and aGRUP_SAT read EVRERA.GLOBAL.CONFIG.SystemConnectionString
    ''' instead, so setting this property does not redirect them.
    ''' </summary>
    Private m_ConnectionString As String
    Public Property ConnectionString As String
        Get
            Return m_ConnectionString
        End Get
        Set(value As String)
            m_ConnectionString = value
        End Set
    End Property
    ''' <summary>
    ''' A fresh instance has no value in m_ConnectionString, so this test always succeeds and the
    ''' system connection string is copied in once, here. A later change to the configured string
    ''' does not reach an instance that already exists.
    ''' </summary>
    Public Sub New()
        If String.IsNullOrWhiteSpace(ConnectionString) Then
            ConnectionString = EVRERA.GLOBAL.CONFIG.SystemConnectionString
        End If
    End Sub
    ''' <summary>
    ''' Keeps the argument exactly as given, Nothing or blank included. It does not fall back to the
    ''' system connection string as the parameterless constructor does.
    ''' </summary>
    Public Sub New(Connection As String)
        ConnectionString = Connection
    End Sub

    ''' <summary>
    ''' Doubles each single quote so a value can be placed between quotes in a T-SQL literal: O'Neil
    ''' becomes O''Neil, which the server reads back as O'Neil. Nothing comes back as Nothing, which
    ''' String.Format then writes as an empty string.
    ''' </summary>
    Private Shared Function SqlText(text As String) As String
        If text Is Nothing Then Return text
        Return text.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Whitelist for SqlComparison. It covers the standard comparisons plus the T-SQL forms !=,
    ''' !&lt; and !&gt;. Matching is exact after trimming, so a longer text such as '&gt;= 0' is
    ''' rejected as a whole rather than split.
    ''' </summary>
    Private Shared ReadOnly SqlComparisonOperators As String() = {"=", "<>", "!=", "<", ">", "<=", ">=", "!<", "!>"}

    ''' <summary>
    ''' Returns the trimmed operator when it is one of SqlComparisonOperators and throws
    ''' ArgumentException otherwise, so ' &gt;= ' comes back as '&gt;='. Nothing is treated as empty
    ''' and therefore throws, which is why callers test for a blank Operation before calling.
    ''' </summary>
    Private Shared Function SqlComparison(operation As String) As String
        Dim op As String = If(operation, String.Empty).Trim()
        If Array.IndexOf(SqlComparisonOperators, op) < 0 Then
            Throw New ArgumentException("Operación de comparación no válida.")
        End If
        Return op
    End Function

    ''' <summary>
    ''' Parses with invariant culture and NumberStyles.Number, which accepts a sign, a decimal point
    ''' and comma group separators but no exponent or currency symbol, then prints the Decimal back
    ''' in invariant form. For example, '2,023' yields '2023' and ' -1.50 ' yields '-1.50' with its
    ''' scale kept. Inputs such as '1e3', 'abc' or Nothing throw ArgumentException. The output is
    ''' always a bare numeric literal.
    ''' </summary>
    Private Shared Function SqlNumber(text As String) As String
        Dim number As Decimal
        If text Is Nothing OrElse Not Decimal.TryParse(text.Trim(), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, number) Then
            Throw New ArgumentException("Valor numérico no válido.")
        End If
        Return number.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Accepts only names made of letters, digits and underscores, because the result is placed
    ''' unquoted as a column name. Char.IsLetterOrDigit also accepts accented letters, so 'Enero'
    ''' and 'Año' pass. 'Enero ' with its trailing space, 'dbo.Enero' and an empty string all throw
    ''' ArgumentException.
    ''' </summary>
    Private Shared Function SqlName(name As String) As String
        If String.IsNullOrEmpty(name) Then
            Throw New ArgumentException("Nombre de columna no válido.")
        End If
        For Each ch As Char In name
            If Not (Char.IsLetterOrDigit(ch) OrElse ch = "_"c) Then
                Throw New ArgumentException("Nombre de columna no válido.")
            End If
        Next
        Return name
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list as quoted T-SQL literals for an IN clause. Each item is
    ''' trimmed, then escaped and requoted: the text 001, '002',O'X becomes '001','002','O''X'. A
    ''' blank list gives '' (one empty literal), so the IN clause is never empty. Nothing returns
    ''' Nothing. A key that itself contains a comma is split into two items.
    ''' </summary>
    Private Shared Function SqlList(list As String) As String
        If list Is Nothing Then Return list
        Dim items As New List(Of String)
        For Each item As String In list.Split(","c)
            Dim v As String = item.Trim()
            ' Unwrapping before escaping keeps already-quoted input from being quoted twice: '002'
            ' becomes 002 and then '002', not '''002'''. An item made of a single quote character
            ' is shorter than two, so it is escaped as data and becomes ''''.
            If v.Length >= 2 AndAlso v.StartsWith("'") AndAlso v.EndsWith("'") Then
                v = v.Substring(1, v.Length - 2).Replace("''", "'")
            End If
            items.Add("'" & SqlText(v) & "'")
        Next
        Return String.Join(",", items)
    End Function

    ''' <summary>
    ''' Returns a new dictionary whose keys are escaped with SqlText and whose values are rebuilt by
    ''' SqlList, leaving the caller's dictionary untouched. A Nothing dictionary throws when the
    ''' loop starts, and a Nothing value stays Nothing.
    ''' </summary>
    Private Shared Function SqlConcepts(concepts As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For Each c As KeyValuePair(Of String, String) In concepts
            result.Add(SqlText(c.Key), SqlList(c.Value))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Loads one record by its document number. The header row supplies Id, ClaveTrabajador and
    ''' Ano, and every detail row with the same num_doc becomes one Detalle entry. Both table names
    ''' come from the book layer for BookName, not from the constants above. When no header row
    ''' exists, the object keeps its default header values and the detail query still runs. An
    ''' unknown Id therefore yields an object without header data rather than Nothing or an
    ''' exception.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_AcumuladosMensualInfo
        Try

            Dim tableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, EVRERA.GLOBAL.CONFIG.SystemConnectionString)
            Dim detailTableName As String = CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, EVRERA.GLOBAL.CONFIG.SystemConnectionString)
            ' Id is an Integer, so String.Format writes it as a plain number and it needs no
            ' escaping. If several header rows match, only the first is read.
            Dim dtResult As DataTable = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", tableName, Id), EVRERA.GLOBAL.CONFIG.SystemConnectionString)
            Dim result As New EntityObjects.CLS_AcumuladosMensualInfo

            If Not dtResult Is Nothing Then

                If dtResult.Rows.Count > 0 Then

                    ' A DBNull header value is replaced with an empty string. IIf returns Object,
                    ' so the conversion to each property's type happens on assignment.
                    result.Id = IIf(IsDBNull(dtResult.Rows(0)("Num_Doc")), "", dtResult.Rows(0)("Num_Doc"))
                    result.ClaveTrabajador = IIf(IsDBNull(dtResult.Rows(0)("CLAVE_TRABAJADOR")), "", dtResult.Rows(0)("CLAVE_TRABAJADOR"))
                    result.Ano = IIf(IsDBNull(dtResult.Rows(0)("anio")), "", dtResult.Rows(0)("anio"))

                End If

            End If

            ' The num_doc>0 test excludes zero and negative document numbers, so an Id of 0 or
            ' below returns no details even if rows carry that number.
            dtResult = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", detailTableName, Id), EVRERA.GLOBAL.CONFIG.SystemConnectionString)
            Dim details As New List(Of EntityObjects.CLS_AcumuladosMensualDETInfo)

            If Not dtResult Is Nothing Then

                If dtResult.Rows.Count > 0 Then

                    For Each dtRow As DataRow In dtResult.Rows

                        Dim detail As New EntityObjects.CLS_AcumuladosMensualDETInfo

                        ' Columns map to properties as follows: cve209 to ClaveConcepto, txt562 to
                        ' Descripcion, and num189 through num200 to Enero through Diciembre in
                        ' month order. Insert and Update write the same names, so the three
                        ' methods must change together. A DBNull in any of these columns, the text
                        ' ones included, is read as 0.
                        detail.ClaveConcepto = IIf(IsDBNull(dtRow("cve209")), 0, dtRow("cve209"))
                        detail.Descripcion = IIf(IsDBNull(dtRow("txt562")), 0, dtRow("txt562"))
                        detail.Enero = IIf(IsDBNull(dtRow("num189")), 0, dtRow("num189"))
                        detail.Febrero = IIf(IsDBNull(dtRow("num190")), 0, dtRow("num190"))
                        detail.Marzo = IIf(IsDBNull(dtRow("num191")), 0, dtRow("num191"))
                        detail.Abril = IIf(IsDBNull(dtRow("num192")), 0, dtRow("num192"))
                        detail.Mayo = IIf(IsDBNull(dtRow("num193")), 0, dtRow("num193"))
                        detail.Junio = IIf(IsDBNull(dtRow("num194")), 0, dtRow("num194"))
                        detail.Julio = IIf(IsDBNull(dtRow("num195")), 0, dtRow("num195"))
                        detail.Agosto = IIf(IsDBNull(dtRow("num196")), 0, dtRow("num196"))
                        detail.Septiembre = IIf(IsDBNull(dtRow("num197")), 0, dtRow("num197"))
                        detail.Octubre = IIf(IsDBNull(dtRow("num198")), 0, dtRow("num198"))
                        detail.Noviembre = IIf(IsDBNull(dtRow("num199")), 0, dtRow("num199"))
                        detail.Diciembre = IIf(IsDBNull(dtRow("num200")), 0, dtRow("num200"))
                        ' Details are appended in the order the detail query returns them, and
                        ' that query has no ORDER BY.
                        result.Detalle.Add(detail)

                    Next

                End If

            End If

            Return result

        Catch ex As Exception

            ' The new exception carries only the prefixed message text; the original exception
            ' object and its stack are not attached. The same text is also written to the console.
            Dim errorText As String = $"CLS_AcumuladosMensualDAL.GetEntityObject: {ex.Message}"
            Console.WriteLine(errorText)
            Throw New Exception(errorText)

        End Try

    End Function

    ''' <summary>
    ''' Builds the header and detail field lists from the entity and hands them to InsertinBook,
    ''' returning its integer result unchanged. The entity's Id is not part of either list.
    ''' </summary>
    Public Function Insert(EntityObject As EntityObjects.CLS_AcumuladosMensualInfo) As Integer

        Try

            If Not EntityObject Is Nothing Then

                Dim headerFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                With EntityObject

                    ' Header fields are CLAVE_TRABAJADOR as TEXT and anio as NUMERICO. The names
                    ' and types must match Update and the columns GetEntityObject reads.
                    headerFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TEXT))
                    headerFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("anio", .Ano, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))

                End With


                Dim detailsFields As New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                Dim detailFields As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                ' Each Detalle entry becomes its own field list inside the outer list, in the
                ' entity's order. An empty Detalle sends a header with no detail lists.
                For Each detail As EntityObjects.CLS_AcumuladosMensualDETInfo In EntityObject.Detalle

                    detailFields = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                    With detail
                        ' Field order is concept key, description, then the twelve months num189
                        ' through num200. cve209 is sent as TEXT, txt562 as DATO, and every month
                        ' as NUMERICO.
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve209", .ClaveConcepto, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TEXT))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt562", .Descripcion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DATO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num189", .Enero, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num190", .Febrero, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num191", .Marzo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num192", .Abril, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num193", .Mayo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num194", .Junio, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num195", .Julio, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num196", .Agosto, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num197", .Septiembre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num198", .Octubre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num199", .Noviembre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num200", .Diciembre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                    End With

                    detailsFields.Add(detailFields)

                Next

                Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, headerFields, detailsFields, EVRERA.GLOBAL.CONFIG.SystemConnectionString)

            Else

                ' A Nothing entity is rejected here, and the Catch below rethrows it with the
                ' Insert prefix. Callers therefore see a message beginning
                ' 'CLS_AcumuladosMensualDAL.Insert: No recibí'.
                Throw New Exception("No recibí un parámetro valido para Acumulados Mensual.")

            End If

        Catch ex As Exception

            Dim errorText As String = $"CLS_AcumuladosMensualDAL.Insert: {ex.Message}"
            Console.WriteLine(errorText)
            Throw New Exception(errorText)

        End Try

    End Function
    ''' <summary>
    ''' Sends the same field lists as Insert to UpdateinBook, using EntityObject.Id to pick the
    ''' record, and returns UpdateinBook's integer result unchanged. Any change to the field names
    ''' or types in Insert has to be repeated here.
    ''' </summary>
    Public Function Update(EntityObject As EntityObjects.CLS_AcumuladosMensualInfo) As Integer

        Try

            If Not EntityObject Is Nothing Then

                Dim headerFields As New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                With EntityObject

                    headerFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("CLAVE_TRABAJADOR", .ClaveTrabajador, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TEXT))
                    headerFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("anio", .Ano, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))

                End With


                Dim detailsFields As New List(Of List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                Dim detailFields As List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                For Each detail As EntityObjects.CLS_AcumuladosMensualDETInfo In EntityObject.Detalle

                    detailFields = New List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)

                    With detail
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve209", .ClaveConcepto, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.TEXT))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt562", .Descripcion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DATO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num189", .Enero, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num190", .Febrero, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num191", .Marzo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num192", .Abril, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num193", .Mayo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num194", .Junio, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num195", .Julio, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num196", .Agosto, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num197", .Septiembre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num198", .Octubre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num199", .Noviembre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                        detailFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num200", .Diciembre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMERICO))
                    End With

                    detailsFields.Add(detailFields)

                Next

                Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, headerFields, detailsFields, EntityObject.Id, EVRERA.GLOBAL.CONFIG.SystemConnectionString)

            Else

                Throw New Exception("No recibí un parámetro valido para Acumulados Mensual.")

            End If

        Catch ex As Exception

            Dim errorText As String = $"CLS_AcumuladosMensualDAL.Update: {ex.Message}"
            Console.WriteLine(errorText)
            Throw New Exception(errorText)

        End Try

    End Function

    ''' <summary>
    ''' Lists the distinct years in which either table holds rows of the given company, newest
    ''' first. Each half groups by anio, and UNION removes years found on both sides, so a year
    ''' present in both tables appears once.
    ''' </summary>
    Public Function GetAniosProcesos(Business As String) As DataTable
        Try

            Dim sb As New System.Text.StringBuilder

            sb.AppendLine("SELECT ")
            sb.AppendFormat("{0} ", "anio")
            sb.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
            ' The company key is escaped with SqlText and compared as a quoted literal, the same
            ' way on both halves.
            sb.AppendFormat("WHERE {0}.{1} = '{2}' ", HeaderTableNameNorberia, "clave_empresa", SqlText(Business))
            sb.AppendFormat("GROUP BY {0} ", "anio")
            sb.AppendLine("UNION ")
            sb.AppendLine("SELECT ")
            sb.AppendFormat("{0} ", "anio")
            sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
            sb.AppendFormat("WHERE {0}.{1} = '{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(Business))
            sb.AppendFormat("GROUP BY {0} ", "anio")
            ' This ORDER BY follows the second SELECT but sorts the whole UNION result, which is
            ' how T-SQL applies a trailing ORDER BY.
            sb.AppendFormat("ORDER BY {0} DESC ", "anio")

            Return EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString, EVRERA.GLOBAL.CONFIG.SystemConnectionString)

        Catch ex As Exception
            ' Only the message is kept, prefixed with the method name.
            Throw New Exception(String.Format("GetAniosProcesos:{0} ", ex.Message))
        End Try

    End Function


    ''' <summary>
    ''' Builds a Norberia-versus-payroll comparison batch of the same shape as
    ''' ConfrontaInvertvsNomina, with these differences. Each row's SAT key comes from
    ''' dbPERCDEDUSAT.Clave, reached through the concept catalog's REFERENCIA_SAT. The netting step
    ''' runs whenever RestarMontosPerc is set, BySat included. The concept-mode result uses an inner
    ''' join. The returned rows carry no tottrab column.
    ''' </summary>
    Public Function ConfrontaInvertvsNomina_BACK(Empresa As String, Anio As String, Mes As String, Concepts As Dictionary(Of String, String), ByVal BySat As Boolean, Optional Operation As String = "", Optional Value As String = "") As DataTable
        Try
            ' Same argument checks as ConfrontaInvertvsNomina, done before any SQL text exists or
            ' the configuration is read.
            Anio = SqlNumber(Anio)
            Mes = SqlName(Mes)
            Concepts = SqlConcepts(Concepts)
            If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                Operation = SqlComparison(Operation)
                Value = SqlNumber(Value)
            End If

            Dim ConfigInfo As New EntityObjects.CLS_NorberiaConfig_INFO()

            Dim ConfigBAL As New BusinessLayer.CLS_NorberiaConfig_BAL()
            ' GetConfig supplies TypeImport, which decides RestarMontosPerc on every non-C pass
            ' below.
            ConfigInfo = ConfigBAL.GetConfig()

            Dim sb As New System.Text.StringBuilder()

            ' #INVERTACUM and #TRABACUM collect the Norberia and payroll sides, each with a
            ' trailing NOEXISTEEN flag. #DET stages one Norberia pass and lacks that column, which
            ' the SELECT *,'' copies below add.
            sb.AppendLine("CREATE TABLE #INVERTACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250),  TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
            sb.AppendLine("CREATE TABLE #TRABACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
            sb.AppendLine("CREATE TABLE #DET(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2) ) ")

            If BySat Then

                sb.AppendLine("CREATE TABLE #INVERTEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
                sb.AppendLine("CREATE TABLE #NOMINAEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")

            End If

            For Each c As KeyValuePair(Of String, String) In Concepts

                sb.AppendLine("INSERT INTO #DET SELECT ")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNorberia, "CLAVE_TRABAJADOR")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNorberia, "CLAVE_CONCEPTO")
                ' Here the SAT key is dbPERCDEDUSAT.Clave, found through the catalog row's
                ' REFERENCIA_SAT, not the clave_sat stored on the accumulation row.
                sb.AppendFormat("{0}.{1}, ", "dbPERCDEDUSAT", "Clave")
                sb.AppendFormat("{0}.{1}, ", "dbENC49", "txt79")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNorberia, "Tipo")
                sb.AppendFormat("{0}.{1} ", HeaderTableNameNorberia, Mes)
                sb.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
                sb.AppendFormat("LEFT JOIN {0} ON ", "dbENC49")
                sb.AppendFormat("{0}.{2} = {1}.{3}", HeaderTableNameNorberia, "dbENC49", "CLAVE_CONCEPTO", "cve93")
                sb.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNorberia, "dbENC49", "Tipo", "cve94")
                sb.AppendFormat("{0} JOIN {1} ON ", If(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                sb.AppendFormat("{0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", "dbENC49", "clave", "REFERENCIA_SAT")
                sb.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", HeaderTableNameNorberia, "TIPO", "Tipo")
                sb.AppendLine("WHERE ")
                sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNorberia, "Num_Doc", 0)
                sb.AppendFormat("{0}.{1} ='{2}' ", HeaderTableNameNorberia, "clave_empresa", SqlText(Empresa))
                sb.AppendFormat("AND {0}.{1} ={2} ", HeaderTableNameNorberia, "anio", Anio)
                sb.AppendFormat("AND {0}.{1}='{2}' ", HeaderTableNameNorberia, "Tipo", c.Key)
                If BySat = False Then
                    sb.AppendFormat("AND {0}.{1} IN ({2}) ", HeaderTableNameNorberia, "CLAVE_CONCEPTO", c.Value)
                End If

                If c.Key.Equals("C") = False Then
                    If BySat AndAlso c.Key.Equals("P") Then

                        sb.AppendLine("SELECT ")
                        sb.AppendFormat("{0}.{1},", HeaderTableNameNorberia, "CLAVE_TRABAJADOR")
                        sb.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNorberia, "CLAVE_CONCEPTO")
                        sb.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                        sb.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNorberia, Mes)
                        sb.AppendLine("INTO #EXENTOP_NORBERIA ")
                        sb.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNorberia, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                        sb.AppendFormat("WHERE ")
                        sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNorberia, "Num_Doc", 0)
                        sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNorberia, "Tipo", "C")
                        sb.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNorberia, "CLAVE_CONCEPTO", "C")

                        sb.AppendLine("SELECT ")
                        sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                        sb.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                        sb.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                        sb.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNomina, Mes)
                        sb.AppendLine("INTO #EXENTOP_NOMINA ")
                        sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNomina, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                        sb.AppendFormat("WHERE ")
                        sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                        sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", "C")
                        sb.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNomina, "CLAVE_CONCEPTO", "C")
                    End If
                    ConfigInfo.RestarMontosPerc = If(ConfigInfo.TypeImport.Trim.ToUpper = "CATALOGOSAT", False, True)
                    ' Unlike the other two Confronta methods, this one runs the netting even when
                    ' BySat is True.
                    If ConfigInfo.RestarMontosPerc Then

                        Dim table1 As String = IIf(c.Key.Equals("P"), "#SOLOPER", "#SOLODED")
                        Dim table2 As String = IIf(c.Key.Equals("P"), "#INVERTTMPP", "#INVERTTMPD")

                        sb.AppendFormat("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,{1} AS IMPORTE INTO {2} FROM DBINVERTACUM_M WHERE TIPO {0} AND EXISTS( SELECT * FROM #DET WHERE CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_CONCEPTO) ", IIf(c.Key.Equals("P"), "= 'D' ", " IN ('P','O') "), Mes, table1)
                        sb.AppendFormat("SELECT #DET.CLAVE_TRABAJADOR, #DET.CLAVE_CONCEPTO,#DET.clave_sat, #DET.TXT79,CASE WHEN #DET.IMPORTE {0} isnull(TDTIPO.IMPORTE,-1) THEN 'P' ELSE 'D' END AS TIPO, ABS(#DET.IMPORTE - ISNULL(TDTIPO.IMPORTE,0)) AS IMPORTE INTO {1} FROM #DET ", If(c.Key.Equals("P"), ">", "<"), table2)
                        sb.AppendFormat("LEFT JOIN {0} AS TDTIPO ON TDTIPO.CLAVE_TRABAJADOR = #DET.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT AND TDTIPO.CLAVE_CONCEPTO = #DET.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT ", table1)
                        sb.AppendLine("WHERE #DET.IMPORTE > isnull(TDTIPO.IMPORTE,-1) ")
                        sb.AppendLine("TRUNCATE TABLE #DET ")
                        sb.AppendLine("INSERT INTO #INVERTACUM ")
                        sb.AppendFormat("SELECT *,'' FROM {0} ", table2)
                        sb.AppendFormat("DROP TABLE {0} ", table1)
                        sb.AppendFormat("DROP TABLE {0} ", table2)
                    Else
                        sb.AppendLine("INSERT INTO #INVERTACUM ")
                        sb.AppendLine("SELECT *,'' FROM #DET ")
                        sb.AppendLine("TRUNCATE TABLE #DET ")
                    End If
                Else
                    sb.AppendLine("INSERT INTO #INVERTACUM ")
                    sb.AppendLine("SELECT *,'' FROM #DET ")
                    sb.AppendLine("TRUNCATE TABLE #DET ")
                End If

                sb.AppendLine("INSERT INTO #TRABACUM SELECT ")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                sb.AppendFormat("{0}.{1}, ", "dbPERCDEDUSAT", "Clave")
                sb.AppendFormat("{0}.{1}, ", "dbENC49", "txt79")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "Tipo")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, Mes)
                sb.AppendLine("'' as NOENEXISTE ")
                sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                sb.AppendFormat("LEFT JOIN {0} ON ", "dbENC49")
                sb.AppendFormat("{0}.{2} = {1}.{3}", HeaderTableNameNomina, "dbENC49", "CLAVE_CONCEPTO", "cve93")
                sb.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNomina, "dbENC49", "Tipo", "cve94")
                sb.AppendFormat("{0} JOIN {1} ON ", If(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                sb.AppendFormat("{0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", "dbENC49", "clave", "REFERENCIA_SAT")
                sb.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", HeaderTableNameNomina, "TIPO", "Tipo")
                sb.AppendLine("WHERE ")
                sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                sb.AppendFormat("{0}.{1} ='{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(Empresa))
                sb.AppendFormat("AND {0}.{1} ={2} ", HeaderTableNameNomina, "anio", Anio)
                sb.AppendFormat("AND {0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", c.Key)
                If BySat = False Then
                    sb.AppendFormat("AND {0}.{1} IN ({2}) ", HeaderTableNameNomina, "CLAVE_CONCEPTO", c.Value)
                End If

            Next
            sb.AppendLine("INSERT INTO #INVERTACUM ")
            ' Payroll-only keys are matched on employee, concept and type here, without the SAT
            ' key.
            sb.AppendLine("SELECT  CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'I'  FROM #TRABACUM ")
            sb.AppendLine("WHERE NOT EXISTS(SELECT * FROM #INVERTACUM WHERE CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#TRABACUM.CLAVE_CONCEPTO AND TIPO = #TRABACUM.TIPO) ")
            sb.AppendLine("INSERT INTO #TRABACUM ")
            sb.AppendLine("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'N'  FROM #INVERTACUM ")
            sb.AppendLine("WHERE NOT EXISTS(SELECT * FROM #TRABACUM WHERE CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = TIPO) ")

            If Not BySat Then
                sb.AppendLine("SELECT ISNULL(#INVERTACUM.CLAVE_TRABAJADOR,'') AS CLAVE_TRABAJADOR ,ISNULL(#INVERTACUM.CLAVE_CONCEPTO,'') AS CLAVE_CONCEPTO, ISNULL(#INVERTACUM.txt79,'') AS txt79,ISNULL(#INVERTACUM.IMPORTE,0) AS NORBERIA, ISNULL(#TRABACUM.IMPORTE,0) AS NOMINA, ISNULL(#INVERTACUM.IMPORTE,0) - ISNULL(#TRABACUM.IMPORTE,0) AS DIFERENCIA, #INVERTACUM.TIPO, #INVERTACUM.NOEXISTEEN+''+#TRABACUM.NOEXISTEEN as NOEXISTEEN INTO #RES  FROM #INVERTACUM ")
                ' The INNER JOIN keeps only keys present on both sides. The two fill steps above
                ' add a zero-amount counterpart for keys found on only one side, so such keys
                ' still reach #RES.
                sb.AppendLine("INNER JOIN #TRABACUM ON #TRABACUM.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND #TRABACUM.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = #TRABACUM.TIPO")
            Else

                For Each c As KeyValuePair(Of String, String) In Concepts

                    If c.Key.Equals("P") Then

                        sb.AppendLine("INSERT INTO #INVERTEXENTO ")
                        sb.Append("SELECT #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO, SUM(ISNULL(#INVERTACUM.IMPORTE,0)-ISNULL(#EXENTOP_NORBERIA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NORBERIA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#INVERTACUM.IMPORTE,0)) AS IMPORTE FROM #INVERTACUM  ")
                        sb.Append("LEFT JOIN #EXENTOP_NORBERIA ON #EXENTOP_NORBERIA.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                        sb.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                        sb.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #INVERTACUM.TIPO = 'P' ")
                        sb.Append("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO ,DBPERCDEDUSAT.DESCRIPCION ")

                        sb.AppendLine("INSERT INTO #NOMINAEXENTO ")
                        sb.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO, SUM(ISNULL(#TRABACUM.IMPORTE,0)-ISNULL(#EXENTOP_NOMINA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NOMINA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#TRABACUM.IMPORTE,0)) AS IMPORTE FROM #TRABACUM ")
                        sb.AppendLine("LEFT JOIN #EXENTOP_NOMINA ON #EXENTOP_NOMINA.CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE_CONCEPTO = #TRABACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                        sb.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                        sb.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #TRABACUM.TIPO = 'P' ")
                        sb.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,#TRABACUM.TIPO, DBPERCDEDUSAT.DESCRIPCION ")

                    Else
                        sb.AppendLine("INSERT INTO #INVERTEXENTO ")
                        sb.AppendLine("SELECT #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO,0,0,SUM(#INVERTACUM.IMPORTE) FROM #INVERTACUM ")
                        sb.AppendLine("INNER JOIN dbPERCDEDUSAT ON #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                        sb.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #INVERTACUM.TIPO = 'D' ")
                        sb.AppendLine("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION ")

                        sb.AppendLine("INSERT INTO #NOMINAEXENTO ")
                        sb.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO,0,0,SUM(#TRABACUM.IMPORTE) FROM #TRABACUM ")
                        sb.AppendLine("INNER JOIN dbPERCDEDUSAT ON #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                        sb.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #TRABACUM.TIPO = 'D' ")
                        sb.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, #TRABACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION")
                    End If
                Next
                sb.AppendLine("SELECT ISNULL(#INVERTEXENTO.CLAVE_TRABAJADOR,#NOMINAEXENTO.CLAVE_TRABAJADOR) AS CLAVE_TRABAJADOR,#INVERTEXENTO.CLAVE_SAT AS CLAVE_CONCEPTO,#INVERTEXENTO.DESCRIPCION ,#INVERTEXENTO.TIPO,#INVERTEXENTO.GRAVADO as GRAVADO_NORBERIA, #INVERTEXENTO.EXENTO EXENTO_NORBERIA, #INVERTEXENTO.IMPORTE AS IMPORTE_NORBERIA,#NOMINAEXENTO.GRAVADO AS GRAVADO_NOMINA, #NOMINAEXENTO.EXENTO EXENTO_NOMINA , #NOMINAEXENTO.IMPORTE AS IMPORTE_NOMINA, #INVERTEXENTO.IMPORTE-#NOMINAEXENTO.IMPORTE AS DIFERENCIA INTO #RES FROM #INVERTEXENTO ")
                sb.AppendLine("LEFT JOIN #NOMINAEXENTO ON #NOMINAEXENTO.CLAVE_TRABAJADOR = #INVERTEXENTO.CLAVE_TRABAJADOR AND #NOMINAEXENTO.CLAVE_SAT = #INVERTEXENTO.CLAVE_SAT  AND #INVERTEXENTO.TIPO = #NOMINAEXENTO.TIPO ")

            End If

            ' The final SELECT DISTINCT returns the rows directly, without a #result table or
            ' tottrab column.
            sb.Append(" SELECT DISTINCT #RES.*, DBENC77.txt91+' '+DBENC77.txt92+' '+DBENC77.txt93  as Nombre FROM #RES 
                           LEFT JOIN DBENC77 ON DBENC77.CVE107 = #RES.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")
            If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                sb.AppendFormat("WHERE DIFERENCIA {0} {1} ", Operation, Value)
            End If
            sb.AppendLine(" ORDER BY CLAVE_TRABAJADOR ASC, CLAVE_CONCEPTO ASC ")
            sb.AppendLine("DROP TABLE #INVERTACUM ")
            sb.AppendLine("DROP TABLE #TRABACUM ")
            sb.AppendLine("DROP TABLE #RES ")
            sb.AppendLine("DROP TABLE #DET ")
            If BySat Then
                sb.AppendLine("DROP TABLE #EXENTOP_NORBERIA ")
                sb.AppendLine("DROP TABLE #EXENTOP_NOMINA ")
                sb.AppendLine("DROP TABLE #INVERTEXENTO ")
                sb.AppendLine("DROP TABLE #NOMINAEXENTO ")
            End If

            Dim val As String = sb.ToString()

            Dim dt = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString, EVRERA.GLOBAL.CONFIG.SystemConnectionString)

            Return dt

        Catch ex As Exception
            Throw New Exception(String.Format("ConfrontaInvertvsNomina:{0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Builds the comparison batch using the same Norberia staging query as
    ''' ConfrontaInvertvsNomina: aliases NORBERIA, CONCEPTOS and SAT, each row's own clave_sat as
    ''' SAT key, netting only when BySat is False, and a concept-mode left join that also matches
    ''' CLAVE_SAT. It differs from ConfrontaInvertvsNomina in three ways. Neither the payroll insert
    ''' nor the Norberia exempt query compares the catalog's REFERENCIA_SAT with clave_sat. The
    ''' result carries no tottrab column.
    ''' </summary>
    Public Function ConfrontaInvertvsNomina_BACK2(Empresa As String, Anio As String, Mes As String, Concepts As Dictionary(Of String, String), ByVal BySat As Boolean, Optional Operation As String = "", Optional Value As String = "") As DataTable
        Try
            Anio = SqlNumber(Anio)
            Mes = SqlName(Mes)
            Concepts = SqlConcepts(Concepts)
            If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                Operation = SqlComparison(Operation)
                Value = SqlNumber(Value)
            End If

            Dim ConfigInfo As New EntityObjects.CLS_NorberiaConfig_INFO()

            Dim ConfigBAL As New BusinessLayer.CLS_NorberiaConfig_BAL()
            ConfigInfo = ConfigBAL.GetConfig()

            Dim sb As New System.Text.StringBuilder()

            sb.AppendLine("CREATE TABLE #INVERTACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250),  TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
            sb.AppendLine("CREATE TABLE #TRABACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
            sb.AppendLine("CREATE TABLE #DET(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2) ) ")

            If BySat Then

                sb.AppendLine("CREATE TABLE #INVERTEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
                sb.AppendLine("CREATE TABLE #NOMINAEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")

            End If

            For Each c As KeyValuePair(Of String, String) In Concepts

                sb.AppendLine("INSERT INTO #DET SELECT ")
                ' The select list must line up with #DET: employee, concept, SAT key, description,
                ' type and the month amount.
                sb.AppendFormat("NORBERIA.{0}, ", "CLAVE_TRABAJADOR")
                sb.AppendFormat("NORBERIA.{0}, ", "CLAVE_CONCEPTO")
                sb.AppendFormat("NORBERIA.{0}, ", "clave_sat")
                sb.AppendFormat("CONCEPTOS.{0}, ", "txt79")
                sb.AppendFormat("NORBERIA.{0}, ", "Tipo")
                sb.AppendFormat("NORBERIA.{0} ", Mes)
                sb.AppendFormat("FROM {0} NORBERIA ", "dbNorberiaAcum_M")
                sb.AppendFormat("LEFT JOIN {0} AS CONCEPTOS ON ", "dbENC49")
                sb.AppendFormat("CONCEPTOS.{1} = NORBERIA.{0} ", "CLAVE_CONCEPTO", "cve93")
                sb.AppendFormat(" AND CONCEPTOS.{1} = NORBERIA.{0} ", "Tipo", "cve94")
                sb.AppendFormat(" AND CONCEPTOS.{1} = NORBERIA.{0} ", "clave_sat", "REFERENCIA_SAT")
                sb.AppendFormat("{0} JOIN {1} as SAT ON ", If(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                sb.AppendFormat("SAT.{0} = NORBERIA.{1} ", "clave", "clave_sat")
                sb.AppendFormat("AND SAT.{0} = NORBERIA.{1} ", "TIPO", "Tipo")
                sb.AppendLine("WHERE ")
                sb.AppendFormat("NORBERIA.{0} > 0 AND ", "Num_Doc", 0)
                sb.AppendFormat("NORBERIA.{0} ='{1}' ", "clave_empresa", SqlText(Empresa))
                sb.AppendFormat("AND NORBERIA.{0} ={1} ", "anio", Anio)
                sb.AppendFormat("AND NORBERIA.{0}='{1}' ", "Tipo", c.Key)
                If BySat = False Then
                    sb.AppendFormat("AND NORBERIA.{0} IN ({1}) ", "CLAVE_CONCEPTO", c.Value)
                End If

                If c.Key.Equals("C") = False Then
                    If BySat AndAlso c.Key.Equals("P") Then

                        sb.AppendLine("SELECT ")
                        sb.AppendFormat("{0}.{1},", HeaderTableNameNorberia, "CLAVE_TRABAJADOR")
                        sb.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNorberia, "CLAVE_CONCEPTO")
                        sb.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                        sb.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNorberia, Mes)
                        sb.AppendLine("INTO #EXENTOP_NORBERIA ")
                        sb.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNorberia, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                        sb.AppendFormat("WHERE ")
                        sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNorberia, "Num_Doc", 0)
                        sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNorberia, "Tipo", "C")
                        sb.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNorberia, "CLAVE_CONCEPTO", "C")

                        sb.AppendLine("SELECT ")
                        sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                        sb.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                        sb.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                        sb.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNomina, Mes)
                        sb.AppendLine("INTO #EXENTOP_NOMINA ")
                        sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNomina, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                        sb.AppendFormat("WHERE ")
                        sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                        sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", "C")
                        sb.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNomina, "CLAVE_CONCEPTO", "C")

                    End If
                    ConfigInfo.RestarMontosPerc = If(ConfigInfo.TypeImport.Trim.ToUpper = "CATALOGOSAT", False, True)
                    If ConfigInfo.RestarMontosPerc And BySat = False Then

                        Dim table1 As String = IIf(c.Key.Equals("P"), "#SOLOPER", "#SOLODED")
                        Dim table2 As String = IIf(c.Key.Equals("P"), "#INVERTTMPP", "#INVERTTMPD")

                        sb.AppendFormat("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,{1} AS IMPORTE INTO {2} FROM DBINVERTACUM_M WHERE TIPO {0} AND EXISTS( SELECT * FROM #DET WHERE CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_CONCEPTO) ", IIf(c.Key.Equals("P"), "= 'D' ", " IN ('P','O') "), Mes, table1)
                        sb.AppendFormat("SELECT #DET.CLAVE_TRABAJADOR, #DET.CLAVE_CONCEPTO,#DET.clave_sat, #DET.TXT79,CASE WHEN #DET.IMPORTE {0} isnull(TDTIPO.IMPORTE,-1) THEN 'P' ELSE 'D' END AS TIPO, ABS(#DET.IMPORTE - ISNULL(TDTIPO.IMPORTE,0)) AS IMPORTE INTO {1} FROM #DET ", If(c.Key.Equals("P"), ">", "<"), table2)
                        sb.AppendFormat("LEFT JOIN {0} AS TDTIPO ON TDTIPO.CLAVE_TRABAJADOR = #DET.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT AND TDTIPO.CLAVE_CONCEPTO = #DET.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT ", table1)
                        sb.AppendLine("WHERE #DET.IMPORTE > isnull(TDTIPO.IMPORTE,-1) ")
                        sb.AppendLine("TRUNCATE TABLE #DET ")
                        sb.AppendLine("INSERT INTO #INVERTACUM ")
                        sb.AppendFormat("SELECT *,'' FROM {0} ", table2)
                        sb.AppendFormat("DROP TABLE {0} ", table1)
                        sb.AppendFormat("DROP TABLE {0} ", table2)
                    Else
                        sb.AppendLine("INSERT INTO #INVERTACUM ")
                        sb.AppendLine("SELECT *,'' FROM #DET ")
                        sb.AppendLine("TRUNCATE TABLE #DET ")
                    End If
                Else
                    sb.AppendLine("INSERT INTO #INVERTACUM ")
                    sb.AppendLine("SELECT *,'' FROM #DET ")
                    sb.AppendLine("TRUNCATE TABLE #DET ")
                End If

                sb.AppendLine("INSERT INTO #TRABACUM SELECT ")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                ' The payroll SAT key is also taken from the row's own clave_sat column.
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "clave_sat")
                sb.AppendFormat("{0}.{1}, ", "dbENC49", "txt79")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "Tipo")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, Mes)
                sb.AppendLine("'' as NOENEXISTE ")
                sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                sb.AppendFormat("LEFT JOIN {0} ON ", "dbENC49")
                sb.AppendFormat("{0}.{2} = {1}.{3}", HeaderTableNameNomina, "dbENC49", "CLAVE_CONCEPTO", "cve93")
                sb.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNomina, "dbENC49", "Tipo", "cve94")
                sb.AppendFormat("{0} JOIN {1} ON ", If(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                sb.AppendFormat("{0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", "dbENC49", "clave", "REFERENCIA_SAT")
                sb.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", HeaderTableNameNomina, "TIPO", "Tipo")
                sb.AppendLine("WHERE ")
                sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                sb.AppendFormat("{0}.{1} ='{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(Empresa))
                sb.AppendFormat("AND {0}.{1} ={2} ", HeaderTableNameNomina, "anio", Anio)
                sb.AppendFormat("AND {0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", c.Key)
                If BySat = False Then
                    sb.AppendFormat("AND {0}.{1} IN ({2}) ", HeaderTableNameNomina, "CLAVE_CONCEPTO", c.Value)
                End If

            Next
            sb.AppendLine("INSERT INTO #INVERTACUM ")
            sb.AppendLine("SELECT  CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'I'  FROM #TRABACUM ")
            ' A payroll key is copied as 'I' only when no Norberia row matches its employee,
            ' concept, type and SAT key. The reverse copy below checks only employee, concept and
            ' type.
            sb.AppendLine("WHERE NOT EXISTS(SELECT * FROM #INVERTACUM WHERE CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#TRABACUM.CLAVE_CONCEPTO AND TIPO = #TRABACUM.TIPO  AND CLAVE_SAT = #TRABACUM.CLAVE_SAT ) ")
            sb.AppendLine("INSERT INTO #TRABACUM ")
            sb.AppendLine("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'N'  FROM #INVERTACUM ")
            sb.AppendLine("WHERE NOT EXISTS(SELECT * FROM #TRABACUM WHERE CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = TIPO) ")

            If Not BySat Then
                sb.AppendLine("SELECT ISNULL(#INVERTACUM.CLAVE_TRABAJADOR,'') AS CLAVE_TRABAJADOR ,ISNULL(#INVERTACUM.CLAVE_CONCEPTO,'') AS CLAVE_CONCEPTO, ISNULL(#INVERTACUM.txt79,'') AS txt79,ISNULL(#INVERTACUM.IMPORTE,0) AS NORBERIA, ISNULL(#TRABACUM.IMPORTE,0) AS NOMINA, ISNULL(#INVERTACUM.IMPORTE,0) - ISNULL(#TRABACUM.IMPORTE,0) AS DIFERENCIA, #INVERTACUM.TIPO, #INVERTACUM.NOEXISTEEN+''+#TRABACUM.NOEXISTEEN as NOEXISTEEN INTO #RES  FROM #INVERTACUM ")
                sb.AppendLine("LEFT JOIN #TRABACUM ON #TRABACUM.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND #TRABACUM.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = #TRABACUM.TIPO AND #INVERTACUM.CLAVE_SAT = #TRABACUM.CLAVE_SAT ")
            Else

                For Each c As KeyValuePair(Of String, String) In Concepts

                    If c.Key.Equals("P") Then

                        sb.AppendLine("INSERT INTO #INVERTEXENTO ")
                        sb.Append("SELECT #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO, SUM(ISNULL(#INVERTACUM.IMPORTE,0)-ISNULL(#EXENTOP_NORBERIA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NORBERIA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#INVERTACUM.IMPORTE,0)) AS IMPORTE FROM #INVERTACUM  ")
                        sb.Append("LEFT JOIN #EXENTOP_NORBERIA ON #EXENTOP_NORBERIA.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                        sb.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                        sb.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #INVERTACUM.TIPO = 'P' ")
                        sb.Append("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO ,DBPERCDEDUSAT.DESCRIPCION ")

                        sb.AppendLine("INSERT INTO #NOMINAEXENTO ")
                        sb.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO, SUM(ISNULL(#TRABACUM.IMPORTE,0)-ISNULL(#EXENTOP_NOMINA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NOMINA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#TRABACUM.IMPORTE,0)) AS IMPORTE FROM #TRABACUM ")
                        sb.AppendLine("LEFT JOIN #EXENTOP_NOMINA ON #EXENTOP_NOMINA.CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE_CONCEPTO = #TRABACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                        sb.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                        sb.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #TRABACUM.TIPO = 'P' ")
                        sb.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,#TRABACUM.TIPO, DBPERCDEDUSAT.DESCRIPCION ")

                    Else
                        sb.AppendLine("INSERT INTO #INVERTEXENTO ")
                        sb.AppendLine("SELECT #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO,0,0,SUM(#INVERTACUM.IMPORTE) FROM #INVERTACUM ")
                        sb.AppendLine("INNER JOIN dbPERCDEDUSAT ON #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                        sb.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #INVERTACUM.TIPO = 'D' ")
                        sb.AppendLine("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION ")

                        sb.AppendLine("INSERT INTO #NOMINAEXENTO ")
                        sb.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO,0,0,SUM(#TRABACUM.IMPORTE) FROM #TRABACUM ")
                        sb.AppendLine("INNER JOIN dbPERCDEDUSAT ON #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                        sb.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #TRABACUM.TIPO = 'D' ")
                        sb.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, #TRABACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION")
                    End If
                Next
                ' Each amount is wrapped in ISNULL, so a Norberia group with no payroll match
                ' shows zeros on the payroll side, and its DIFERENCIA equals the Norberia amount.
                sb.AppendLine("SELECT ISNULL(#INVERTEXENTO.CLAVE_TRABAJADOR,#NOMINAEXENTO.CLAVE_TRABAJADOR) AS CLAVE_TRABAJADOR,#INVERTEXENTO.CLAVE_SAT AS CLAVE_CONCEPTO,#INVERTEXENTO.DESCRIPCION ,#INVERTEXENTO.TIPO,ISNULL(#INVERTEXENTO.GRAVADO,0) as GRAVADO_NORBERIA, ISNULL(#INVERTEXENTO.EXENTO,0) AS EXENTO_NORBERIA, ISNULL(#INVERTEXENTO.IMPORTE,0) AS IMPORTE_NORBERIA,ISNULL(#NOMINAEXENTO.GRAVADO,0) AS GRAVADO_NOMINA, ISNULL(#NOMINAEXENTO.EXENTO,0) AS EXENTO_NOMINA , ISNULL(#NOMINAEXENTO.IMPORTE,0) AS IMPORTE_NOMINA, ISNULL(#INVERTEXENTO.IMPORTE,0)-ISNULL(#NOMINAEXENTO.IMPORTE,0) AS DIFERENCIA INTO #RES FROM #INVERTEXENTO ")
                'De manera natural la condición debería ser en ambos lados en #invertexento y #nominaexento. Se hace así por el uso que se le da.
                sb.AppendLine("LEFT JOIN #NOMINAEXENTO ON #NOMINAEXENTO.CLAVE_TRABAJADOR = #INVERTEXENTO.CLAVE_TRABAJADOR AND #NOMINAEXENTO.CLAVE_SAT = #INVERTEXENTO.CLAVE_SAT  AND #INVERTEXENTO.TIPO = #NOMINAEXENTO.TIPO ")

            End If

            sb.Append(" SELECT DISTINCT #RES.*, DBENC77.txt91+' '+DBENC77.txt92+' '+DBENC77.txt93  as Nombre FROM #RES 
                           LEFT JOIN DBENC77 ON DBENC77.CVE107 = #RES.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")
            If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                sb.AppendFormat("WHERE DIFERENCIA {0} {1} ", Operation, Value)
            End If
            sb.AppendLine(" ORDER BY CLAVE_TRABAJADOR ASC, CLAVE_CONCEPTO ASC ")
            sb.AppendLine("DROP TABLE #INVERTACUM ")
            sb.AppendLine("DROP TABLE #TRABACUM ")
            sb.AppendLine("DROP TABLE #RES ")
            sb.AppendLine("DROP TABLE #DET ")
            If BySat Then
                sb.AppendLine("DROP TABLE #EXENTOP_NORBERIA ")
                sb.AppendLine("DROP TABLE #EXENTOP_NOMINA ")
                sb.AppendLine("DROP TABLE #INVERTEXENTO ")
                sb.AppendLine("DROP TABLE #NOMINAEXENTO ")
            End If

            Dim val As String = sb.ToString()

            Dim dt = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString, EVRERA.GLOBAL.CONFIG.SystemConnectionString)

            Return dt

        Catch ex As Exception
            Throw New Exception(String.Format("ConfrontaInvertvsNomina:{0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' For one company, year and month column, this compares each employee's imported amounts
    ''' (dbNorberiaAcum_M) with the payroll amounts (dbTrabAcum_M) for the types in Concepts. It
    ''' returns one row per employee and concept with both amounts, their difference, the employee
    ''' name and a tottrab count. All the work runs as a single SQL batch built as text on the
    ''' system connection, and every #table lives only in that session. Concepts keys are the
    ''' letters P, D or C, compared case-sensitively. Values are comma-separated concept keys, or
    ''' clave_sat values when BySat is True. Concepts must not be Nothing.
    ''' </summary>
    Public Function ConfrontaInvertvsNomina(Empresa As String, Anio As String, Mes As String, Concepts As Dictionary(Of String, String), ByVal BySat As Boolean, Optional Operation As String = "", Optional Value As String = "") As DataTable
        Try
            ' Validation runs before any SQL text is built or the configuration is read, so a bad
            ' year, month column, comparison or number raises ArgumentException, which the Catch
            ' below rewraps with the method prefix. Operation and Value are checked and used only
            ' when both are non-blank. If either is blank, no DIFERENCIA filter is added.
            Anio = SqlNumber(Anio)
            ' Mes is placed unquoted as a column name on both tables, so SqlName must accept it;
            ' 'Enero' reads that month's column.
            Mes = SqlName(Mes)
            ' From here on, Concepts is the escaped copy, so c.Key can sit between quotes and
            ' c.Value inside IN (...) without further escaping.
            Concepts = SqlConcepts(Concepts)
            If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                Operation = SqlComparison(Operation)
                Value = SqlNumber(Value)
            End If

            Dim ConfigInfo As New EntityObjects.CLS_NorberiaConfig_INFO()

            Dim ConfigBAL As New BusinessLayer.CLS_NorberiaConfig_BAL()
            ' Only TypeImport is read from this configuration below. The object's RestarMontosPerc
            ' is overwritten from TypeImport on every non-C pass.
            ConfigInfo = ConfigBAL.GetConfig()

            Dim sb As New System.Text.StringBuilder()

            ' #INVERTACUM and #TRABACUM hold the Norberia and payroll sides in the same
            ' seven-column shape, ending with the NOEXISTEEN flag. #DET stages one Norberia pass
            ' with the first six of those columns, which is why its copies below append ''. All
            ' three are created before the loop because every pass inserts into them.
            sb.AppendLine("CREATE TABLE #INVERTACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250),  TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
            sb.AppendLine("CREATE TABLE #TRABACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
            sb.AppendLine("CREATE TABLE #DET(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2) ) ")

            If BySat Then
                ' The two SAT tables receive one aggregated row per employee, SAT key and type,
                ' with GRAVADO, EXENTO and IMPORTE. They exist only when BySat is True, matching
                ' the drops at the end.
                sb.AppendLine("CREATE TABLE #INVERTEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
                sb.AppendLine("CREATE TABLE #NOMINAEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
            End If

            ' One pass per concept type. Each pass stages the Norberia rows of that type in #DET
            ' and moves them into #INVERTACUM, either directly or after netting. It then appends
            ' the payroll rows of the same type to #TRABACUM.
            For Each c As KeyValuePair(Of String, String) In Concepts

                ' #DET must be empty at the start of each pass. Every branch below truncates it
                ' after copying, which keeps one pass's rows out of the next.
                sb.AppendLine("INSERT INTO #DET SELECT ")
                sb.AppendFormat("NORBERIA.{0}, ", "CLAVE_TRABAJADOR")
                sb.AppendFormat("NORBERIA.{0}, ", "CLAVE_CONCEPTO")
                sb.AppendFormat("NORBERIA.{0}, ", "clave_sat")
                sb.AppendFormat("CONCEPTOS.{0}, ", "txt79")
                sb.AppendFormat("NORBERIA.{0}, ", "Tipo")
                ' The validated month column becomes the single amount of each staged row; the
                ' other months are not read.
                sb.AppendFormat("NORBERIA.{0} ", Mes)
                sb.AppendFormat("FROM {0} NORBERIA ", "dbNorberiaAcum_M")
                ' The catalog join matches concept, type and SAT reference. Because the join is
                ' LEFT, a row with no matching catalog entry is kept with a NULL description.
                sb.AppendFormat("LEFT JOIN {0} AS CONCEPTOS ON ", "dbENC49")
                sb.AppendFormat("CONCEPTOS.{1} = NORBERIA.{0} ", "CLAVE_CONCEPTO", "cve93")
                sb.AppendFormat(" AND CONCEPTOS.{1} = NORBERIA.{0} ", "Tipo", "cve94")
                sb.AppendFormat(" AND CONCEPTOS.{1} = NORBERIA.{0} ", "clave_sat", "REFERENCIA_SAT")
                ' With BySat, the INNER join drops Norberia rows whose clave_sat and Tipo have no
                ' dbPERCDEDUSAT entry. Otherwise the LEFT join keeps them.
                sb.AppendFormat("{0} JOIN {1} as SAT ON ", If(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                sb.AppendFormat("SAT.{0} = NORBERIA.{1} ", "clave", "clave_sat")
                sb.AppendFormat("AND SAT.{0} = NORBERIA.{1} ", "TIPO", "Tipo")
                sb.AppendLine("WHERE ")
                ' Only rows with a positive Num_Doc, the given company and year, and the pass's
                ' type are staged.
                sb.AppendFormat("NORBERIA.{0} > 0 AND ", "Num_Doc", 0)
                sb.AppendFormat("NORBERIA.{0} ='{1}' ", "clave_empresa", SqlText(Empresa))
                sb.AppendFormat("AND NORBERIA.{0} ={1} ", "anio", Anio)
                sb.AppendFormat("AND NORBERIA.{0}='{1}' ", "Tipo", c.Key)

                If BySat = False Then
                    ' In concept mode, the pass is limited to the listed concept keys. In SAT
                    ' mode, no concept filter applies here; the SAT keys in c.Value are applied
                    ' later, when the SAT tables are filled.
                    sb.AppendFormat("AND NORBERIA.{0} IN ({1}) ", "CLAVE_CONCEPTO", c.Value)
                End If

                ' Type C rows skip both the exempt extraction and the netting and are copied as
                ' they are.
                If c.Key.Equals("C") = False Then

                    ' Exempt amounts are stored as type C rows whose concept starts with EX.
                    ' Removing EX gives the perception concept they belong to. For example, a C
                    ' row EX001 with 300 in the month is tied to perception 001. If 001 carries
                    ' 1000, the result shows EXENTO 300, GRAVADO 700 and IMPORTE 1000. REPLACE
                    ' removes every EX in the key, not only the prefix. SELECT INTO creates
                    ' #EXENTOP_NORBERIA and #EXENTOP_NOMINA, so this block can run only once per
                    ' batch. A Dictionary holds the P key at most once.
                    If BySat AndAlso c.Key.Equals("P") Then

                        sb.AppendLine("SELECT ")
                        sb.AppendFormat("{0}.{1},", HeaderTableNameNorberia, "CLAVE_TRABAJADOR")
                        sb.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNorberia, "CLAVE_CONCEPTO")
                        sb.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                        sb.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNorberia, Mes)
                        sb.AppendLine("INTO #EXENTOP_NORBERIA ")
                        sb.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNorberia, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                        ' On the Norberia side, the exempt row must also carry the SAT reference
                        ' of its perception's catalog entry. An EX row whose clave_sat differs
                        ' from that reference does not join.
                        sb.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbENC49", HeaderTableNameNorberia, "REFERENCIA_SAT", "clave_sat")
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                        sb.AppendFormat("WHERE ")
                        sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNorberia, "Num_Doc", 0)
                        sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNorberia, "Tipo", "C")
                        sb.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNorberia, "CLAVE_CONCEPTO", "C")

                        sb.AppendLine("SELECT ")
                        sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                        sb.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                        sb.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                        sb.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNomina, Mes)
                        sb.AppendLine("INTO #EXENTOP_NOMINA ")
                        sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                        ' The payroll exempt query matches the catalog on the stripped concept and
                        ' type P only, without comparing clave_sat.
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNomina, "cve93", "CLAVE_CONCEPTO", "cve94")
                        sb.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                        sb.AppendFormat("WHERE ")

                        sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                        sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", "C")
                        sb.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNomina, "CLAVE_CONCEPTO", "C")
                    End If
                    ' TypeImport is trimmed and upper-cased first, so 'catalogoSat ' also switches
                    ' netting off. Any other value switches it on, and a Nothing TypeImport throws
                    ' at Trim.
                    ConfigInfo.RestarMontosPerc = If(ConfigInfo.TypeImport.Trim.ToUpper = "CATALOGOSAT", False, True)
                    ' Netting applies only in concept mode. In SAT mode the staged rows go to
                    ' #INVERTACUM unchanged.
                    If ConfigInfo.RestarMontosPerc And BySat = False Then

                        Dim table1 As String = IIf(c.Key.Equals("P"), "#SOLOPER", "#SOLODED")
                        Dim table2 As String = IIf(c.Key.Equals("P"), "#INVERTTMPP", "#INVERTTMPD")

                        ' This collects the opposite side for each employee and concept now in
                        ' #DET. A P pass takes the D rows, and a D pass takes the P and O rows.
                        ' They are read from DBINVERTACUM_M, the table named by
                        ' HeaderTableNameNorberia, and matched on employee and concept only. This
                        ' must run before #DET is truncated, because the EXISTS reads #DET.
                        sb.AppendFormat("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,{1} AS IMPORTE INTO {2} FROM DBINVERTACUM_M WHERE TIPO {0} AND EXISTS( SELECT * FROM #DET WHERE CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_CONCEPTO) ", IIf(c.Key.Equals("P"), "= 'D' ", " IN ('P','O') "), Mes, table1)
                        ' Each staged row is compared with the opposite-side amount for the same
                        ' employee and concept. In a P pass, a perception of 1000 against a
                        ' deduction of 300 gives TIPO P and IMPORTE 700. In a D pass, a deduction
                        ' of 500 against a perception of 200 gives TIPO D and IMPORTE 300. With no
                        ' opposite row, ISNULL uses -1 for the comparisons and 0 for the
                        ' subtraction, so the amount passes through unchanged.
                        sb.AppendFormat("SELECT #DET.CLAVE_TRABAJADOR, #DET.CLAVE_CONCEPTO,#DET.clave_sat, #DET.TXT79,CASE WHEN #DET.IMPORTE {0} isnull(TDTIPO.IMPORTE,-1) THEN 'P' ELSE 'D' END AS TIPO, ABS(#DET.IMPORTE - ISNULL(TDTIPO.IMPORTE,0)) AS IMPORTE INTO {1} FROM #DET ", If(c.Key.Equals("P"), ">", "<"), table2)
                        sb.AppendFormat("LEFT JOIN {0} AS TDTIPO ON TDTIPO.CLAVE_TRABAJADOR = #DET.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT AND TDTIPO.CLAVE_CONCEPTO = #DET.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT ", table1)
                        ' Rows not above the opposite amount are dropped. A D pass therefore drops
                        ' a deduction of 300 facing a perception of 1000, which the P pass already
                        ' nets to 700. Because kept rows always exceed the opposite amount, the
                        ' CASE above always yields the pass's own type. With no opposite row, a
                        ' staged amount must exceed -1 to be kept.
                        sb.AppendLine("WHERE #DET.IMPORTE > isnull(TDTIPO.IMPORTE,-1) ")
                        ' #DET is emptied only after the two SELECTs above have read it, so it is
                        ' ready for the next pass.
                        sb.AppendLine("TRUNCATE TABLE #DET ")
                        sb.AppendLine("INSERT INTO #INVERTACUM ")
                        ' table2 has #DET's six columns, so appending '' fills #INVERTACUM's
                        ' NOEXISTEEN with an empty flag.
                        sb.AppendFormat("SELECT *,'' FROM {0} ", table2)
                        ' Both tables are created by SELECT INTO, which fails if the name already
                        ' exists. Dropping them here lets a later pass reuse the same names.
                        sb.AppendFormat("DROP TABLE {0} ", table1)
                        sb.AppendFormat("DROP TABLE {0} ", table2)
                    Else
                        ' Without netting, the staged rows are copied one for one with an empty
                        ' flag.
                        sb.AppendLine("INSERT INTO #INVERTACUM ")
                        sb.AppendLine("SELECT *,'' FROM #DET ")
                        sb.AppendLine("TRUNCATE TABLE #DET ")
                    End If
                Else
                    sb.AppendLine("INSERT INTO #INVERTACUM ")
                    sb.AppendLine("SELECT *,'' FROM #DET ")
                    sb.AppendLine("TRUNCATE TABLE #DET ")
                End If

                ' The payroll side is never netted. Its rows for the same company, year and type
                ' go straight to #TRABACUM with an empty NOEXISTEEN, through catalog and SAT joins
                ' that mirror the Norberia staging query.
                sb.AppendLine("INSERT INTO #TRABACUM SELECT ")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "clave_sat")
                sb.AppendFormat("{0}.{1}, ", "dbENC49", "txt79")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "Tipo")
                sb.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, Mes)
                sb.AppendLine("'' as NOENEXISTE ")
                sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                sb.AppendFormat("LEFT JOIN {0} ON ", "dbENC49")
                sb.AppendFormat("{0}.{2} = {1}.{3}", HeaderTableNameNomina, "dbENC49", "CLAVE_CONCEPTO", "cve93")
                sb.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNomina, "dbENC49", "Tipo", "cve94")
                ' The payroll catalog join also compares clave_sat with REFERENCIA_SAT, as the
                ' Norberia staging query does.
                sb.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNomina, "dbENC49", "clave_sat", "REFERENCIA_SAT")
                sb.AppendFormat("{0} JOIN {1} ON ", If(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                sb.AppendFormat("{0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", "dbENC49", "clave", "REFERENCIA_SAT")
                sb.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", HeaderTableNameNomina, "TIPO", "Tipo")
                sb.AppendLine("WHERE ")
                sb.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                sb.AppendFormat("{0}.{1} ='{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(Empresa))
                sb.AppendFormat("AND {0}.{1} ={2} ", HeaderTableNameNomina, "anio", Anio)
                sb.AppendFormat("AND {0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", c.Key)
                If BySat = False Then
                    sb.AppendFormat("AND {0}.{1} IN ({2}) ", HeaderTableNameNomina, "CLAVE_CONCEPTO", c.Value)
                End If

            Next
            ' After all passes, each payroll key with no Norberia row of the same employee,
            ' concept, type and SAT key is added to #INVERTACUM with amount 0 and flag I. It then
            ' appears in the comparison with 0 on the Norberia side.
            sb.AppendLine("INSERT INTO #INVERTACUM ")
            sb.AppendLine("SELECT  CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'I'  FROM #TRABACUM ")
            sb.AppendLine("WHERE NOT EXISTS(SELECT * FROM #INVERTACUM WHERE CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#TRABACUM.CLAVE_CONCEPTO AND TIPO = #TRABACUM.TIPO  AND CLAVE_SAT = #TRABACUM.CLAVE_SAT ) ")
            sb.AppendLine("INSERT INTO #TRABACUM ")
            sb.AppendLine("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'N'  FROM #INVERTACUM ")
            sb.AppendLine("WHERE NOT EXISTS(SELECT * FROM #TRABACUM WHERE CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = TIPO) ")

            If Not BySat Then
                sb.AppendLine("SELECT ISNULL(#INVERTACUM.CLAVE_TRABAJADOR,'') AS CLAVE_TRABAJADOR ,ISNULL(#INVERTACUM.CLAVE_CONCEPTO,'') AS CLAVE_CONCEPTO, ISNULL(#INVERTACUM.txt79,'') AS txt79,ISNULL(#INVERTACUM.IMPORTE,0) AS NORBERIA, ISNULL(#TRABACUM.IMPORTE,0) AS NOMINA, ISNULL(#INVERTACUM.IMPORTE,0) - ISNULL(#TRABACUM.IMPORTE,0) AS DIFERENCIA, #INVERTACUM.TIPO, #INVERTACUM.NOEXISTEEN+''+#TRABACUM.NOEXISTEEN as NOEXISTEEN INTO #RES  FROM #INVERTACUM ")
                sb.AppendLine("LEFT JOIN #TRABACUM ON #TRABACUM.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND #TRABACUM.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = #TRABACUM.TIPO AND #INVERTACUM.CLAVE_SAT = #TRABACUM.CLAVE_SAT ")
            Else

                ' In SAT mode, each type is aggregated per employee and SAT key on both sides,
                ' keeping only the SAT keys listed in c.Value. Only the P key uses the exempt
                ' tables; any other key takes the deduction branch, which reads only rows of type
                ' D.
                For Each c As KeyValuePair(Of String, String) In Concepts

                    If c.Key.Equals("P") Then

                        sb.AppendLine("INSERT INTO #INVERTEXENTO ")
                        ' The exempt table is matched on employee, stripped concept and SAT key,
                        ' and a perception with no exempt match counts wholly as GRAVADO with
                        ' EXENTO 0. The description comes from the P entry of dbPERCDEDUSAT and is
                        ' NULL when that entry is missing, because this join is LEFT.
                        sb.Append("SELECT #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO, SUM(ISNULL(#INVERTACUM.IMPORTE,0)-ISNULL(#EXENTOP_NORBERIA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NORBERIA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#INVERTACUM.IMPORTE,0)) AS IMPORTE FROM #INVERTACUM  ")
                        sb.Append("LEFT JOIN #EXENTOP_NORBERIA ON #EXENTOP_NORBERIA.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                        sb.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                        sb.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #INVERTACUM.TIPO = 'P' ")
                        sb.Append("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO ,DBPERCDEDUSAT.DESCRIPCION ")

                        sb.AppendLine("INSERT INTO #NOMINAEXENTO ")
                        sb.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO, SUM(ISNULL(#TRABACUM.IMPORTE,0)-ISNULL(#EXENTOP_NOMINA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NOMINA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#TRABACUM.IMPORTE,0)) AS IMPORTE FROM #TRABACUM ")
                        sb.AppendLine("LEFT JOIN #EXENTOP_NOMINA ON #EXENTOP_NOMINA.CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE_CONCEPTO = #TRABACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                        sb.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                        sb.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #TRABACUM.TIPO = 'P' ")
                        sb.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,#TRABACUM.TIPO, DBPERCDEDUSAT.DESCRIPCION ")

                    Else
                        ' Deductions carry 0 for GRAVADO and EXENTO and only the summed IMPORTE.
                        ' The INNER join to the D entry of dbPERCDEDUSAT drops SAT keys that have
                        ' no such entry.
                        sb.AppendLine("INSERT INTO #INVERTEXENTO ")
                        sb.AppendLine("SELECT #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO,0,0,SUM(#INVERTACUM.IMPORTE) FROM #INVERTACUM ")
                        sb.AppendLine("INNER JOIN dbPERCDEDUSAT ON #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                        sb.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #INVERTACUM.TIPO = 'D' ")
                        sb.AppendLine("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION ")

                        sb.AppendLine("INSERT INTO #NOMINAEXENTO ")
                        sb.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO,0,0,SUM(#TRABACUM.IMPORTE) FROM #TRABACUM ")
                        sb.AppendLine("INNER JOIN dbPERCDEDUSAT ON #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                        sb.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                        sb.AppendLine("AND #TRABACUM.TIPO = 'D' ")
                        sb.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, #TRABACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION")
                    End If
                Next
                ' The SAT result starts from #INVERTEXENTO, so a group present only in
                ' #NOMINAEXENTO does not appear. ISNULL turns a missing payroll side into zeros,
                ' which makes DIFERENCIA equal the Norberia amount.
                sb.AppendLine("SELECT ISNULL(#INVERTEXENTO.CLAVE_TRABAJADOR,#NOMINAEXENTO.CLAVE_TRABAJADOR) AS CLAVE_TRABAJADOR,#INVERTEXENTO.CLAVE_SAT AS CLAVE_CONCEPTO,#INVERTEXENTO.DESCRIPCION ,#INVERTEXENTO.TIPO,ISNULL(#INVERTEXENTO.GRAVADO,0) as GRAVADO_NORBERIA, ISNULL(#INVERTEXENTO.EXENTO,0) AS EXENTO_NORBERIA, ISNULL(#INVERTEXENTO.IMPORTE,0) AS IMPORTE_NORBERIA,ISNULL(#NOMINAEXENTO.GRAVADO,0) AS GRAVADO_NOMINA, ISNULL(#NOMINAEXENTO.EXENTO,0) AS EXENTO_NOMINA , ISNULL(#NOMINAEXENTO.IMPORTE,0) AS IMPORTE_NOMINA, ISNULL(#INVERTEXENTO.IMPORTE,0)-ISNULL(#NOMINAEXENTO.IMPORTE,0) AS DIFERENCIA INTO #RES FROM #INVERTEXENTO ")
                'De manera natural la condición debería ser en ambos lados en #invertexento y #nominaexento. Se hace así por el uso que se le da.
                sb.AppendLine("LEFT JOIN #NOMINAEXENTO ON #NOMINAEXENTO.CLAVE_TRABAJADOR = #INVERTEXENTO.CLAVE_TRABAJADOR AND #NOMINAEXENTO.CLAVE_SAT = #INVERTEXENTO.CLAVE_SAT  AND #INVERTEXENTO.TIPO = #NOMINAEXENTO.TIPO ")

            End If

            ' Adds the employee name from DBENC77, joined on CVE107, as txt91, txt92 and txt93
            ' separated by spaces. DISTINCT removes rows that the join makes identical. The result
            ' goes to #result so it can be counted below.
            sb.Append(" SELECT DISTINCT #RES.*, DBENC77.txt91+' '+DBENC77.txt92+' '+DBENC77.txt93  as Nombre into #result FROM #RES 
                           LEFT JOIN DBENC77 ON DBENC77.CVE107 = #RES.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")
            If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                ' The filter compares DIFERENCIA with the validated operator and number. For
                ' example, 'DIFERENCIA > 100' keeps rows where the Norberia amount exceeds the
                ' payroll amount by more than 100.
                sb.AppendFormat("WHERE DIFERENCIA {0} {1} ", Operation, Value)
            End If
            sb.AppendLine(" ORDER BY CLAVE_TRABAJADOR ASC, CLAVE_CONCEPTO ASC ")
            ' tottrab is the number of distinct employees in #result, repeated on every row: rows
            ' for employees 001, 001 and 002 give 2. The count is taken after the DIFERENCIA
            ' filter, so only employees with a surviving row are counted.
            sb.AppendLine(" DECLARE @tot  as decimal ")
            sb.AppendLine(" select CLAVE_TRABAJADOR into #trab01  from #result ")
            sb.AppendLine(" group by CLAVE_TRABAJADOR ")
            sb.AppendLine(" select @tot = count(*) from #trab01 ")
            ' This is the only statement in the batch that returns rows. Every other statement
            ' creates, fills or drops a table or assigns a variable, so the DataTable holds this
            ' set.
            sb.AppendLine(" select *, @tot as tottrab from #result ")

            ' The drops free these names within the same session. The BySat drops match the tables
            ' used only in SAT mode.
            sb.AppendLine("DROP TABLE #INVERTACUM ")
            sb.AppendLine("DROP TABLE #TRABACUM ")
            sb.AppendLine("DROP TABLE #RES ")
            sb.AppendLine("DROP TABLE #DET ")
            If BySat Then
                sb.AppendLine("DROP TABLE #EXENTOP_NORBERIA ")
                sb.AppendLine("DROP TABLE #EXENTOP_NOMINA ")
                sb.AppendLine("DROP TABLE #INVERTEXENTO ")
                sb.AppendLine("DROP TABLE #NOMINAEXENTO ")
            End If
            sb.AppendLine("DROP TABLE #result ")
            sb.AppendLine("DROP table #trab01 ")

            Dim val As String = sb.ToString()

            ' The whole batch runs as one command on the system connection, so every #table is
            ' visible to all of its statements.
            Dim dt = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString, EVRERA.GLOBAL.CONFIG.SystemConnectionString)

            Return dt

        Catch ex As Exception
            ' Only the message survives, prefixed with ConfrontaInvertvsNomina.
            Throw New Exception(String.Format("ConfrontaInvertvsNomina:{0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' This returns one employee's monthly accumulations for a year from either side. "NORBERIA", in
    ''' any case, selects the imported table, and any other Tipo selects the payroll table. A
    ''' Nothing Tipo throws.
    ''' </summary>
    Public Function GetAcum(NumEmpleado As String, Empresa As String, Anio As Integer, Tipo As String) As DataTable

        Try

            Dim sb As New System.Text.StringBuilder

            sb.AppendLine("SELECT ")
            ' Every table reference below repeats the same IIf on Tipo, so the select list, FROM,
            ' join and filters always name the same table. The month amounts come from columns
            ' literally named Enero through Diciembre.
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "CLAVE_CONCEPTO")
            sb.AppendFormat("{0}.{1},", "dbENC49", "txt79")
            sb.AppendFormat("{0}.{1},", "dbENC49", "cve94")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Enero")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Febrero")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Marzo")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Abril")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Mayo")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Junio")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Julio")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Agosto")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Septiembre")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Octubre")
            sb.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Noviembre")
            sb.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Diciembre")
            sb.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Tipo")
            ' Type C rows report clave_sat as '000' instead of their stored value; all other rows
            ' report their own clave_sat.
            sb.AppendFormat(" CASE WHEN {0}.TIPO = 'C' then '000' else {0}.{1} end as {1} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "clave_sat")

            sb.AppendFormat("FROM {0} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina))

            sb.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4} = {2}.{5} ", "dbENC49", "cve93", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "CLAVE_CONCEPTO", "cve94", "Tipo")
            ' The catalog join applies the same substitution, so a type C concept matches only a
            ' dbENC49 entry whose REFERENCIA_SAT is '000', while other concepts must match their
            ' own clave_sat. Because the join is INNER, concepts with no matching catalog row are
            ' left out.
            sb.AppendFormat(" and {0}.{2} = CASE WHEN {1}.TIPO = 'C' then '000' else  {1}.{3} end ", "dbENC49", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "REFERENCIA_SAT", "clave_sat")

            sb.AppendFormat("WHERE ")
            ' Only rows with a positive Num_Doc for the escaped employee key and the given year
            ' are returned. anio is compared with the year written as a quoted literal.
            sb.AppendFormat("{0}.{1} > 0 AND ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Num_Doc", 0)
            sb.AppendFormat("{0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "CLAVE_TRABAJADOR", SqlText(NumEmpleado))
            sb.AppendFormat("AND {0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "anio", Anio)

            Dim dt = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString, EVRERA.GLOBAL.CONFIG.SystemConnectionString)

            Return dt

        Catch ex As Exception
            Throw ex
        End Try

    End Function


    Public Function GetAcum(Empresa As String, Anio As Integer, NumTrab As String) As DataTable

        Try

            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("DECLARE @RFC NVARCHAR(40) ")
            ' @RFC receives txt205 of the DBENC102 row whose cve153 equals the trimmed company
            ' key. If no row matches, @RFC stays NULL and RFC_EMPRESA is NULL on every row.
            sb.AppendFormat("SELECT @RFC = dbENC102.txt205 FROM DBENC102 WHERE cve153 = '{0}' ", SqlText(Empresa.Trim))
            sb.AppendLine("CREATE TABLE #TMPTRAB(CLAVE_TRABAJADOR NVARCHAR(15)) ")
            sb.AppendLine("INSERT INTO #TMPTRAB VALUES ")
            Dim cont As Integer = 0
            ' NumTrab is split on commas into a multi-row VALUES list, restarted with a new INSERT
            ' every 1000 rows because a T-SQL VALUES list takes at most 1000 rows. Tracing cont:
            ' the first key writes no comma, and keys 2 to 1000 are each preceded by a comma. Key
            ' 1001 sees cont = 1000, gets a fresh INSERT instead of a comma, and resets cont to 0
            ' before it is counted. A blank NumTrab still inserts one empty key, and a Nothing
            ' NumTrab throws.
            For Each trab In NumTrab.Split(",")
                If cont > 0 AndAlso cont <= 999 Then
                    sb.AppendLine(",")
                End If
                If cont = 1000 Then
                    sb.AppendLine("INSERT INTO #TMPTRAB VALUES ")
                    cont = 0
                End If
                sb.AppendFormat(" ('{0}') ", SqlText(trab.ToString.Trim))
                cont += 1
            Next
            ' Both joins are INNER. A listed employee is dropped if it has no dbENC77 row on
            ' cve107, or if dbENC77.num75 points to no dbENC73 row.
            sb.AppendLine("SELECT #TMPTRAB.*, dbENC73.txt123 INTO #TMPTRAB1 FROM #TMPTRAB ")
            sb.AppendLine("INNER JOIN dbENC77 ON dbENC77.cve107 = #TMPTRAB.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")
            sb.AppendLine("INNER JOIN dbENC73 ON dbENC73.Num_Doc = dbENC77.num75  ")
            sb.AppendFormat("SELECT P.CLAVE_CONCEPTO,P.CLAVE_TRABAJADOR,P.ANIO,P.Enero,P.Febrero,P.Marzo,P.Abril,P.Mayo, P.Junio, P.Julio,P.Agosto,P.Septiembre,P.Octubre,P.Noviembre,P.Diciembre,@RFC AS RFC_EMPRESA,P.clave_empresa,T.txt123 AS RFC_TRABAJADOR  ")

            ' Payroll rows are limited to the given year, the company and the listed employees.
            ' The key comparison uses the database default collation because #temp columns take
            ' tempdb's collation.
            sb.AppendFormat("INTO  #ACUM_MONTOS  FROM  {0} P ", HeaderTableNameNomina)
            sb.AppendFormat("INNER JOIN #TMPTRAB1  T ON T.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT = P.CLAVE_TRABAJADOR ")
            sb.AppendFormat("WHERE P.anio ={0} AND P.clave_empresa = '{1}'  ", Anio, SqlText(Empresa.Trim))

            ' Concept 51A is reported with TIPO O, and every other concept takes its type from the
            ' catalog's cve94. The catalog is matched on concept key only, so a concept listed
            ' under several types in dbENC49 yields one row per type.
            sb.AppendFormat("SELECT V.CLAVE_CONCEPTO,V.CLAVE_TRABAJADOR,V.ANIO,dbENC49.txt79 AS DESCRIPCION, CASE WHEN dbenc49.cve93 = '51A' then 'O' ELSE dbENC49.cve94 END AS TIPO,V.Enero,V.Febrero,V.Marzo,V.Abril,V.Mayo,V.Junio,V.Julio,V.Agosto,V.Septiembre,V.Octubre,V.Noviembre,V.Diciembre,V.RFC_EMPRESA,V.clave_empresa,V.RFC_TRABAJADOR,dbENC49.REFERENCIA_SAT  ")

            sb.AppendFormat("FROM  #ACUM_MONTOS V ")
            sb.AppendFormat("INNER JOIN dbENC49 ON dbENC49.cve93 = V.CLAVE_CONCEPTO  ")
            ' Grouping on every selected column acts as DISTINCT, merging rows that agree in all
            ' of them.
            sb.AppendFormat("GROUP BY V.CLAVE_CONCEPTO,V.CLAVE_TRABAJADOR,V.ANIO, dbENC49.txt79,dbenc49.cve93,dbENC49.cve94,V.Enero,V.Febrero,V.Marzo,V.Abril,V.Mayo,V.Junio,V.Julio,V.Agosto,V.Septiembre,V.Octubre,V.Noviembre,V.Diciembre,V.RFC_EMPRESA,V.clave_empresa,V.RFC_TRABAJADOR,dbENC49.REFERENCIA_SAT  ")


            sb.AppendLine("DROP TABLE #TMPTRAB ")
            sb.AppendLine("DROP TABLE #TMPTRAB1 ")
            sb.AppendLine("DROP TABLE  #ACUM_MONTOS ")

            ' The full batch text is written to rror.txt through CLS_FileAccess.WriteTextFile
            ' before it runs.
            EVRERA.BusinessLayer.CLS_FileAccess.WriteTextFile("rror.txt", sb.ToString())
            ' Runs on the instance connection string, not the system one. The final SELECT is the
            ' only statement in the batch that returns rows.
            Dim dt = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString, m_ConnectionString)
            Return dt
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    Public Function GetAcumAnterioContabla(Empresa As String, Anio As Integer, NumTrab As String, Meses As String) As DataTable
        Try
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine("DECLARE @RFC NVARCHAR(40) ")
            sb.AppendFormat("SELECT @RFC = dbENC102.txt205 FROM DBENC102 WHERE cve153 = '{0}' ", SqlText(Empresa.Trim))
            sb.AppendFormat("DECLARE  @QUERY NVARCHAR(MAX) ")
            sb.AppendFormat(" CREATE TABLE #TMPCONCEPT (CLAVE_CONCEPTO NVARCHAR(50) COLLATE DATABASE_DEFAULT,CLAVE_TRABAJADOR NVARCHAR(10) COLLATE DATABASE_DEFAULT,ANIO NVARCHAR(10),DESCRIPCION NVARCHAR(100) COLLATE DATABASE_DEFAULT,TIPO NVARCHAR(20) COLLATE DATABASE_DEFAULT,Enero FLOAT,Febrero FLOAT,Marzo FLOAT,Abril FLOAT,Mayo FLOAT,Junio FLOAT,Julio  FLOAT,Agosto FLOAT,Septiembre  FLOAT,Octubre FLOAT,Noviembre  FLOAT,Diciembre FLOAT,EMPRESA NVARCHAR(50) COLLATE DATABASE_DEFAULT,RFC_TRABAJADOR NVARCHAR(50)COLLATE DATABASE_DEFAULT) ")
            sb.AppendLine("CREATE TABLE #TMPTRAB(CLAVE_TRABAJADOR NVARCHAR(15)) ")
            sb.AppendLine("INSERT INTO #TMPTRAB VALUES ")
            Dim cont As Integer = 0
            For Each trab In NumTrab.Split(",")
                If cont > 0 AndAlso cont <= 999 Then
                    sb.AppendLine(",")
                End If
                If cont = 1000 Then
                    sb.AppendLine("INSERT INTO #TMPTRAB VALUES ")
                    cont = 0
                End If
                sb.AppendFormat(" ('{0}') ", SqlText(trab.ToString.Trim))
                cont += 1
            Next
            sb.AppendLine("SELECT #TMPTRAB.*, dbENC73.txt123 INTO #TMPTRAB1 FROM #TMPTRAB ")
            sb.AppendLine("INNER JOIN dbENC77 ON dbENC77.cve107 = #TMPTRAB.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")
            sb.AppendLine("INNER JOIN dbENC73 ON dbENC73.Num_Doc = dbENC77.num75  ")
            sb.AppendLine(" SELECT ")
            ' The concept key is trimmed, left-padded with zeros and cut to its last three
            ' characters. For example, '7' gives '007' and '12' gives '012', while a longer key
            ' such as '1234' keeps only '234'.
            sb.AppendFormat("RIGHT('0000' + Ltrim(Rtrim(MAX({0}.{1}))),3) as {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")
            sb.AppendFormat("{0}.{1} AS DESCRIPCION,", "dbENC49", "txt79")
            sb.AppendFormat("{0}.{1} AS TIPO,", "dbENC49", "cve94")
            ' Meses is searched by substring with String.Contains, which is case-sensitive.
            ' 'Enero,Marzo' keeps those two columns, while 'enero' selects none, so that month
            ' reads 0. Every branch of the UNION repeats these twelve checks so the columns stay
            ' aligned.
            If Meses.Contains("Enero") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Enero")
            Else
                sb.AppendFormat(" 0 as {0},", "Enero")
            End If
            If Meses.Contains("Febrero") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Febrero")
            Else
                sb.AppendFormat(" 0 as {0},", "Febrero")
            End If
            If Meses.Contains("Marzo") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Marzo")
            Else
                sb.AppendFormat(" 0 as {0},", "Marzo")
            End If
            If Meses.Contains("Abril") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Abril")
            Else
                sb.AppendFormat(" 0 as {0},", "Abril")
            End If
            If Meses.Contains("Mayo") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Mayo")
            Else
                sb.AppendFormat(" 0 as {0},", "Mayo")
            End If
            If Meses.Contains("Junio") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Junio")
            Else
                sb.AppendFormat(" 0 as {0},", "Junio")
            End If
            If Meses.Contains("Julio") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Julio")
            Else
                sb.AppendFormat(" 0 as {0},", "Julio")
            End If
            If Meses.Contains("Agosto") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Agosto")
            Else
                sb.AppendFormat(" 0 as {0},", "Agosto")
            End If
            If Meses.Contains("Septiembre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Septiembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Septiembre")
            End If
            If Meses.Contains("Octubre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Octubre")
            Else
                sb.AppendFormat(" 0 as {0},", "Octubre")
            End If
            If Meses.Contains("Noviembre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Noviembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Noviembre")
            End If
            If Meses.Contains("Diciembre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Diciembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Diciembre")
            End If
            sb.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")
            sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
            sb.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
            ' The catalog is matched on cve93 equal to the concept key only; type is not compared.
            sb.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
            sb.AppendFormat("WHERE ")
            sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
            sb.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
            ' This branch excludes concept 51, which the fourth branch sums, and catalog entries
            ' whose REFERENCIA_SAT is '000'.
            sb.AppendFormat("AND NOT {0}.{1} = '{2}' ", HeaderTableNameNomina, "CLAVE_CONCEPTO", "51")
            sb.AppendFormat("AND {0}.{1} <> '000' ", "dbENC49", "REFERENCIA_SAT")
            sb.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_CONCEPTO,dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO, dbENC49.txt79,dbENC49.cve94,dbTrabAcum_M.Enero,dbTrabAcum_M.Febrero,dbTrabAcum_M.Marzo,dbTrabAcum_M.Abril,dbTrabAcum_M.Mayo,dbTrabAcum_M.Junio,dbTrabAcum_M.Julio,dbTrabAcum_M.Agosto,dbTrabAcum_M.Septiembre,dbTrabAcum_M.Octubre,dbTrabAcum_M.Noviembre,dbTrabAcum_M.Diciembre,#TMPTRAB1.txt123 ")
            ' UNION ALL keeps duplicates and takes its column names from this first branch. Every
            ' branch must supply the same nineteen columns in the same order: concept, employee,
            ' year, description, type, twelve months, EMPRESA and RFC_TRABAJADOR.
            sb.Append("UNION ALL ")
            sb.AppendLine(" SELECT ")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")
            sb.AppendFormat("{0}.{1} AS DESCRIPCION,", "dbENC49", "txt79")
            sb.AppendFormat("{0}.{1} AS TIPO,", "dbENC49", "cve94")
            If Meses.Contains("Enero") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Enero")
            Else
                sb.AppendFormat(" 0 as {0},", "Enero")
            End If
            If Meses.Contains("Febrero") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Febrero")
            Else
                sb.AppendFormat(" 0 as {0},", "Febrero")
            End If
            If Meses.Contains("Marzo") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Marzo")
            Else
                sb.AppendFormat(" 0 as {0},", "Marzo")
            End If
            If Meses.Contains("Abril") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Abril")
            Else
                sb.AppendFormat(" 0 as {0},", "Abril")
            End If
            If Meses.Contains("Mayo") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Mayo")
            Else
                sb.AppendFormat(" 0 as {0},", "Mayo")
            End If
            If Meses.Contains("Junio") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Junio")
            Else
                sb.AppendFormat(" 0 as {0},", "Junio")
            End If
            If Meses.Contains("Julio") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Julio")
            Else
                sb.AppendFormat(" 0 as {0},", "Julio")
            End If
            If Meses.Contains("Agosto") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Agosto")
            Else
                sb.AppendFormat(" 0 as {0},", "Agosto")
            End If
            If Meses.Contains("Septiembre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Septiembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Septiembre")
            End If
            If Meses.Contains("Octubre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Octubre")
            Else
                sb.AppendFormat(" 0 as {0},", "Octubre")
            End If
            If Meses.Contains("Noviembre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Noviembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Noviembre")
            End If
            If Meses.Contains("Diciembre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Diciembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Diciembre")
            End If
            sb.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")
            sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
            sb.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
            sb.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
            sb.AppendFormat("WHERE ")
            sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
            sb.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
            ' Second branch: concepts whose catalog key is EXEN, kept with their key unchanged and
            ' without the zero padding.
            sb.AppendFormat("AND dbENC49.cve93 ='EXEN'  ", "dbENC49", "REFERENCIA_SAT")
            sb.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_CONCEPTO,dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO, dbENC49.txt79,dbENC49.cve94,dbTrabAcum_M.Enero,dbTrabAcum_M.Febrero,dbTrabAcum_M.Marzo,dbTrabAcum_M.Abril,dbTrabAcum_M.Mayo,dbTrabAcum_M.Junio,dbTrabAcum_M.Julio,dbTrabAcum_M.Agosto,dbTrabAcum_M.Septiembre,dbTrabAcum_M.Octubre,dbTrabAcum_M.Noviembre,dbTrabAcum_M.Diciembre,#TMPTRAB1.txt123 ")
            sb.Append("UNION ALL ")
            'solucion para las "EX_" ya que solo se usaban las EX00X y no las "EX_" 09/11/2022
            sb.AppendLine(" SELECT ")
            ' EX concepts are renamed by taking the last three characters of the trimmed key,
            ' replacing each X with 0, and prefixing EX. The result EX049 is then reported as
            ' EX045. For example, EXX05 gives X05, then 005, then EX005, and EXX49 ends as EX045.
            ' A NULL key is treated as 001 and becomes EX001.
            sb.AppendFormat("CASE WHEN concat('EX',REPLACE(RIGHT(Ltrim(Rtrim(isnull(dbTrabAcum_M.CLAVE_CONCEPTO, '001'))),3),'X',0))='EX049'THEN'EX045' Else 
                 concat('EX',REPLACE(RIGHT(Ltrim(Rtrim(isnull({0}.{1}, '001'))),3),'X',0)) END AS CLAVE_CONCEPTO,", HeaderTableNameNomina, "CLAVE_CONCEPTO")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")
            sb.AppendFormat("{0}.{1} AS DESCRIPCION,", "dbENC49", "txt79")
            sb.AppendFormat("{0}.{1} AS TIPO,", "dbENC49", "cve94")
            If Meses.Contains("Enero") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Enero")
            Else
                sb.AppendFormat(" 0 as {0},", "Enero")
            End If
            If Meses.Contains("Febrero") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Febrero")
            Else
                sb.AppendFormat(" 0 as {0},", "Febrero")
            End If
            If Meses.Contains("Marzo") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Marzo")
            Else
                sb.AppendFormat(" 0 as {0},", "Marzo")
            End If
            If Meses.Contains("Abril") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Abril")
            Else
                sb.AppendFormat(" 0 as {0},", "Abril")
            End If
            If Meses.Contains("Mayo") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Mayo")
            Else
                sb.AppendFormat(" 0 as {0},", "Mayo")
            End If
            If Meses.Contains("Junio") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Junio")
            Else
                sb.AppendFormat(" 0 as {0},", "Junio")
            End If
            If Meses.Contains("Julio") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Julio")
            Else
                sb.AppendFormat(" 0 as {0},", "Julio")
            End If
            If Meses.Contains("Agosto") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Agosto")
            Else
                sb.AppendFormat(" 0 as {0},", "Agosto")
            End If
            If Meses.Contains("Septiembre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Septiembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Septiembre")
            End If
            If Meses.Contains("Octubre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Octubre")
            Else
                sb.AppendFormat(" 0 as {0},", "Octubre")
            End If
            If Meses.Contains("Noviembre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Noviembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Noviembre")
            End If
            If Meses.Contains("Diciembre") Then
                sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Diciembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Diciembre")
            End If
            sb.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")
            sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
            sb.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
            sb.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
            sb.AppendFormat("WHERE ")
            sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
            sb.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
            ' The pattern needs EX, any one character and then a digit somewhere in the catalog
            ' key. EXX05 and EX_12 qualify. EXEN does not, so it is not counted again after the
            ' branch above.
            sb.AppendFormat("AND dbENC49.cve93 like '%EX_[0-9]%'  ", "dbENC49", "REFERENCIA_SAT")
            sb.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_CONCEPTO,dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO, dbENC49.txt79,dbENC49.cve94,dbTrabAcum_M.Enero,dbTrabAcum_M.Febrero,dbTrabAcum_M.Marzo,dbTrabAcum_M.Abril,dbTrabAcum_M.Mayo,dbTrabAcum_M.Junio,dbTrabAcum_M.Julio,dbTrabAcum_M.Agosto,dbTrabAcum_M.Septiembre,dbTrabAcum_M.Octubre,dbTrabAcum_M.Noviembre,dbTrabAcum_M.Diciembre,#TMPTRAB1.txt123 ")
            sb.Append("UNION ALL ")
            'solucion para el ISPT 16/01/2023
            sb.AppendLine(" SELECT ")
            ' Fourth branch: one row per employee with concept '051' and description 'ISPT',
            ' summing the selected months of the rows chosen below.
            sb.AppendFormat("'051' AS  CLAVE_CONCEPTO,", HeaderTableNameNomina, "CLAVE_CONCEPTO")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")
            sb.AppendFormat("'ISPT' AS DESCRIPCION,", "dbENC49", "txt79")
            sb.AppendFormat("{0}.{1} AS TIPO,", "dbENC49", "cve94")
            If Meses.Contains("Enero") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Enero")
            Else
                sb.AppendFormat(" 0 as {0},", "Enero")
            End If
            If Meses.Contains("Febrero") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Febrero")
            Else
                sb.AppendFormat(" 0 as {0},", "Febrero")
            End If
            If Meses.Contains("Marzo") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Marzo")
            Else
                sb.AppendFormat(" 0 as {0},", "Marzo")
            End If
            If Meses.Contains("Abril") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Abril")
            Else
                sb.AppendFormat(" 0 as {0},", "Abril")
            End If
            If Meses.Contains("Mayo") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Mayo")
            Else
                sb.AppendFormat(" 0 as {0},", "Mayo")
            End If
            If Meses.Contains("Junio") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Junio")
            Else
                sb.AppendFormat(" 0 as {0},", "Junio")
            End If
            If Meses.Contains("Julio") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Julio")
            Else
                sb.AppendFormat(" 0 as {0},", "Julio")
            End If
            If Meses.Contains("Agosto") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Agosto")
            Else
                sb.AppendFormat(" 0 as {0},", "Agosto")
            End If
            If Meses.Contains("Septiembre") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Septiembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Septiembre")
            End If
            If Meses.Contains("Octubre") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Octubre")
            Else
                sb.AppendFormat(" 0 as {0},", "Octubre")
            End If
            If Meses.Contains("Noviembre") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Noviembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Noviembre")
            End If
            If Meses.Contains("Diciembre") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Diciembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Diciembre")
            End If
            sb.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")
            sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
            sb.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
            sb.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
            sb.AppendFormat("WHERE ")
            sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
            sb.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
            ' The summed rows are payroll concepts starting with 51, except 51A, whose catalog
            ' type is D. With 51 at 100 and 51B at 20 in Enero, the row shows Enero 120. Grouping
            ' by employee, year, type and txt123 gives one row per employee and type.
            sb.AppendFormat("AND dbTrabAcum_M.CLAVE_CONCEPTO LIKE '51%' AND  NOT dbTrabAcum_M.CLAVE_CONCEPTO='51A' AND dbENC49.cve94='D'  ", "dbENC49", "REFERENCIA_SAT")
            sb.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO,dbENC49.cve94,#TMPTRAB1.txt123 ")
            sb.Append("UNION ALL ")
            'Solucion para la TARJETA y los pagos con check Fecha:06122022
            sb.AppendLine(" SELECT ")
            ' Fifth branch: one row per employee keyed TARJ with type C, summing concepts TARJ and
            ' TOTA month by month. Its rows are grouped only by employee, year and txt123.
            sb.AppendFormat("'TARJ' as {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
            sb.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")
            sb.AppendFormat("'PAGO EN ELECTRONICO'  AS DESCRIPCION, ")
            sb.AppendFormat("'C' AS TIPO,")
            If Meses.Contains("Enero") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Enero")
            Else
                sb.AppendFormat(" 0 as {0},", "Enero")
            End If
            If Meses.Contains("Febrero") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Febrero")
            Else
                sb.AppendFormat(" 0 as {0},", "Febrero")
            End If
            If Meses.Contains("Marzo") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Marzo")
            Else
                sb.AppendFormat(" 0 as {0},", "Marzo")
            End If
            If Meses.Contains("Abril") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Abril")
            Else
                sb.AppendFormat(" 0 as {0},", "Abril")
            End If
            If Meses.Contains("Mayo") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Mayo")
            Else
                sb.AppendFormat(" 0 as {0},", "Mayo")
            End If
            If Meses.Contains("Junio") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Junio")
            Else
                sb.AppendFormat(" 0 as {0},", "Junio")
            End If
            If Meses.Contains("Julio") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Julio")
            Else
                sb.AppendFormat(" 0 as {0},", "Julio")
            End If
            If Meses.Contains("Agosto") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Agosto")
            Else
                sb.AppendFormat(" 0 as {0},", "Agosto")
            End If
            If Meses.Contains("Septiembre") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Septiembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Septiembre")
            End If
            If Meses.Contains("Octubre") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Octubre")
            Else
                sb.AppendFormat(" 0 as {0},", "Octubre")
            End If
            If Meses.Contains("Noviembre") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Noviembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Noviembre")
            End If
            If Meses.Contains("Diciembre") Then
                sb.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Diciembre")
            Else
                sb.AppendFormat(" 0 as {0},", "Diciembre")
            End If
            sb.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")
            sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
            sb.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
            sb.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
            sb.AppendFormat("WHERE ")
            sb.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
            sb.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
            ' Both catalog keys feed the same sums: an employee with TARJ 500 and TOTA 200 in
            ' Marzo gets Marzo 700 in this row.
            sb.AppendFormat("AND (dbENC49.cve93 = 'TARJ' OR dbENC49.cve93 = 'TOTA') ", "dbENC49", "REFERENCIA_SAT")
            sb.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO,#TMPTRAB1.txt123 ")


            sb.AppendLine("DROP TABLE #TMPTRAB ")
            sb.AppendLine("DROP TABLE #TMPTRAB1 ")

            ' As in the second GetAcum overload, the batch text is written to rror.txt and then
            ' runs on the instance connection string.
            EVRERA.BusinessLayer.CLS_FileAccess.WriteTextFile("rror.txt", sb.ToString())
            Dim dt = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString, m_ConnectionString)
            Return dt
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Returns the distinct employee keys that have payroll rows for the company and year, sorted
    ''' ascending. A non-numeric year throws ArgumentException before the query runs, and the Catch
    ''' rewraps it with only its message.
    ''' </summary>
    Public Function GetNumTrab(Business As String, Anio As String) As DataTable
        Try
            Anio = SqlNumber(Anio)
            Dim sb As New System.Text.StringBuilder

            sb.AppendLine("SELECT ")
            sb.AppendFormat("{0} ", "CLAVE_TRABAJADOR")
            sb.AppendFormat("FROM {0} ", HeaderTableNameNomina)
            sb.AppendLine("WHERE ")
            sb.AppendFormat("{0} = '{1}' ", "clave_empresa", SqlText(Business))
            sb.AppendFormat("AND {0} = {1} ", "anio", Anio)
            sb.AppendFormat("group by {0} ", "CLAVE_TRABAJADOR")
            sb.AppendFormat("Order by {0}", "CLAVE_TRABAJADOR")

            Dim dt = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sb.ToString, m_ConnectionString)

            Return dt
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns each payroll year of the company, newest first, with that year's row count in a
    ''' second, unnamed column.
    ''' </summary>
    Public Function GetYears(ClaveEmpresa As String) As DataTable
        Try
            Dim sbQuery As New System.Text.StringBuilder
            sbQuery.AppendFormat("SELECT {0}.{1} AS Anio,COUNT({0}.{1}) FROM {0} ", HeaderTableNameNomina, "anio")
            sbQuery.AppendFormat("WHERE {0}.{1}='{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(ClaveEmpresa))
            sbQuery.AppendFormat("GROUP BY {0}.{1} ", HeaderTableNameNomina, "anio")
            sbQuery.AppendFormat("ORDER BY {0}.{1} DESC ", HeaderTableNameNomina, "anio")
            Dim result As DataTable = EVRERA.DataAccess.SqlHelper.ExecuteDatatable(sbQuery.ToString(), m_ConnectionString)
            Return result
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the AGRUP_SAT resource query after filling in its placeholders. Only one type and one
    ''' concept list are used, because the loop keeps the last pair Concepts yields. With one entry
    ''' that entry is used; with an empty dictionary TIPO is blank and the concept list becomes ''.
    ''' </summary>
    Public Function aGRUP_SAT(CLAVE_EMPRESA As String, ANIO As Integer, MES As String, Concepts As Dictionary(Of String, String), Optional OPERACION As String = "", Optional VAL As String = "") As DataTable
        Try
            Dim TIPO As String = String.Empty
            Dim CONCEPTOS As String = String.Empty

            For Each c As KeyValuePair(Of String, String) In Concepts
                TIPO = c.Key
                CONCEPTOS = c.Value
            Next
            ' The template text comes from the project resources, and String.Replace below
            ' replaces every occurrence of each placeholder.
            Dim QUERY As String = My.Resources.AGRUP_SAT
            ' @EM@ and @TIP@ become quoted, escaped literals, @AN@ becomes the integer year, and
            ' @MES@ the validated column name.
            QUERY = QUERY.Replace("@EM@", String.Format("'{0}'", SqlText(CLAVE_EMPRESA)))
            QUERY = QUERY.Replace("@AN@", CStr(ANIO))
            QUERY = QUERY.Replace("@TIP@", String.Format("'{0}'", SqlText(TIPO)))
            QUERY = QUERY.Replace("@MES@", String.Format("{0}", SqlName(MES)))
            ' @CONCEPTO@ is replaced by a whole WHERE clause on #RETURN.CLAVE_CONCEPTO, and
            ' @CONDICION@ below by an AND clause or by nothing.
            QUERY = QUERY.Replace("@CONCEPTO@", String.Format(" WHERE #RETURN.CLAVE_CONCEPTO IN({0})", SqlList(CONCEPTOS)))
            If Not String.IsNullOrWhiteSpace(OPERACION) Then
                ' A non-blank OPERACION makes VAL mandatory. A blank or non-numeric VAL throws
                ' from SqlNumber and surfaces as 'aGRUP_SAT : Valor numérico no válido.'.
                QUERY = QUERY.Replace("@CONDICION@", String.Format(" AND DIFERENCIA {0} {1} ", SqlComparison(OPERACION), SqlNumber(VAL)))
            Else
                ' Formatting an empty pattern yields an empty string, so the placeholder is simply
                ' removed.
                QUERY = QUERY.Replace("@CONDICION@", String.Format("", OPERACION, VAL))
            End If
            Return EVRERA.DataAccess.SqlHelper.ExecuteDatatable(QUERY, EVRERA.GLOBAL.CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception("aGRUP_SAT : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs a resource query for the payroll comparison, choosing the SAT-key template when
    ''' xclaveSat is True. As in aGRUP_SAT, only the last type and concept list that Concepts yields
    ''' are used.
    ''' </summary>
    Public Function ConfrontaNomina(Empresa As String, Anio As String, Mes As String, Concepts As Dictionary(Of String, String), xclaveSat As Boolean, Optional Operation As String = "", Optional Value As String = "") As DataTable
        Try
            Dim TIPO As String = String.Empty
            Dim CONCEPTOS As String = String.Empty
            For Each c As KeyValuePair(Of String, String) In Concepts
                TIPO = c.Key
                CONCEPTOS = c.Value
            Next
            Dim QUERY As String = String.Empty
            If xclaveSat Then
                QUERY = My.Resources.ConfrontaNOMINAXCLAVESAT
            Else
                QUERY = My.Resources.ConfrontaNOMINA
            End If

            ' @EMPRESA and @TIPO become quoted, escaped literals, @PERIODO the validated year, and
            ' @NMES the validated month column. @NCONCEPTOS becomes the requoted list without
            ' surrounding parentheses.
            QUERY = QUERY.Replace("@EMPRESA", String.Format("'{0}'", SqlText(Empresa)))
            QUERY = QUERY.Replace("@PERIODO", SqlNumber(Anio))
            QUERY = QUERY.Replace("@TIPO", String.Format("'{0}'", SqlText(TIPO)))
            QUERY = QUERY.Replace("@NMES", String.Format("{0}", SqlName(Mes)))
            QUERY = QUERY.Replace("@NCONCEPTOS", SqlList(CONCEPTOS))
            If Not String.IsNullOrWhiteSpace(Operation) Then
                QUERY = QUERY.Replace("@NCONDICION", String.Format(" WHERE ISNULL(I.IMPORTE,0) - ISNULL(N.IMPORTE,0) {0} {1} ", SqlComparison(Operation), SqlNumber(Value)))
            Else
                QUERY = QUERY.Replace("@NCONDICION", "")
            End If
            Return EVRERA.DataAccess.SqlHelper.ExecuteDatatable(QUERY, EVRERA.GLOBAL.CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception("aGRUP_SAT : " + ex.Message)
        End Try

    End Function
End Class
End Namespace
