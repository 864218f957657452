Imports System.Text
Imports System.Globalization
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.Wizard
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace DataLayer
    ''' <summary>
    ''' Every public method builds its SQL or field lists from scratch on each call and keeps no
    ''' results between calls. All of them except the four-argument GetAcum turn a failure into a
    ''' new Exception that carries only a text message, so callers catch Exception and read Message.
    ''' </summary>
    Public Class CLS_AcumuladosMensualDAL

        ''' <summary>
        ''' Book name handed to Functions for table lookup, insert and update. GetEntityObject,
        ''' Insert and Update all pass this same name, so changing it moves all three together. The
        ''' comparison and query methods do not use it and name their tables through the constants
        ''' below.
        ''' </summary>
        Public Const BookName As String = "Acumulados Mensual"
        Public Const BookNameNorberia As String = "Acumulados Mensual Norberia"
        Public Const BookNameNomina As String = "Acumulados Mensual Nomina"
        Public Const SubSetName As String = "SubSet-Acumulados Mensual"
#Region "Campos de la DataTable"
        ''' <summary>
        ''' Norberia header table. It is the left-hand side of every comparison method, one of the
        ''' two sources of GetAniosProcesos, and the table GetAcum reads when its Tipo is NORBERIA.
        ''' Its rows carry CLAVE_TRABAJADOR, CLAVE_CONCEPTO, Tipo, clave_sat, anio, clave_empresa,
        ''' Num_Doc and one amount column per month named Enero to Diciembre. Because of those month
        ''' columns, a month name can be used directly as a column in the comparison queries.
        ''' </summary>
        Public Const HeaderTableNameNorberia As String = "dbNorberiaAcum_M"
        Public Const DetailTableNameNorberia As String = "dbNorberiaAcum_M_det"

        ''' <summary>
        ''' Nomina header table. It is the right-hand side of every comparison and the only source
        ''' of GetNumTrab, GetYears and GetAcumAnterioContabla. The three-argument GetAcum and
        ''' several clauses of GetAcumAnterioContabla write it literally as dbTrabAcum_M, so a
        ''' rename of this constant has to be repeated there.
        ''' </summary>
        Public Const HeaderTableNameNomina As String = "dbTrabAcum_M"
        Public Const DetailTableNameNomina As String = "dbTrabAcum_M_det"
#End Region

#Region "Propiedades"
        ''' <summary>
        ''' Backing field of ConnectionString; it stays Nothing until one of the constructors
        ''' assigns it.
        ''' </summary>
        Private m_ConnectionString As String
        ''' <summary>
        ''' Only the three-argument GetAcum, GetAcumAnterioContabla, GetNumTrab and GetYears read
        ''' this property. Every other method reads
        ''' LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString directly, so pointing this
        ''' property at another database does not redirect them.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_ConnectionString
            End Get
            Set(ByVal value As String)
                m_ConnectionString = value
            End Set
        End Property
        ''' <summary>
        ''' At this point the backing field is still Nothing, so the blank test always passes and
        ''' the property takes the global system connection string.
        ''' </summary>
        Sub New()
            If String.IsNullOrWhiteSpace(ConnectionString) Then
                ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
        End Sub
        ''' <summary>
        ''' Stores the argument as given. A blank or Nothing value is kept and is not replaced by
        ''' the global connection string, so the four methods that read ConnectionString then run
        ''' with that value.
        ''' </summary>
        Sub New(ByVal Connection As String)
            ConnectionString = Connection
        End Sub
#End Region

#Region "Métodos"
        ''' <summary>
        ''' Doubles every single quote so the value can sit between quotes in T-SQL text; for
        ''' example ab'c becomes ab''c. Nothing passes through as Nothing. String.Format renders a
        ''' Nothing argument as empty text, so a quoted placeholder then becomes ''.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            If value Is Nothing Then
                Return value
            End If
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Parses with the invariant culture and writes the number back out, so only an optional
        ''' minus sign and digits reach the SQL. NumberStyles.Integer allows surrounding spaces and
        ''' a leading sign, so " +2024 " gives "2024". "2024.0", an empty string or a value beyond
        ''' Int32 throws, and so does Nothing. The exception reaches the catch block of the calling
        ''' method.
        ''' </summary>
        Private Shared Function SqlInteger(ByVal value As String) As String
            Return Integer.Parse(value, NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Parses a decimal with the invariant culture and writes it back, so the SQL receives a
        ''' plain number with a period as the decimal mark. NumberStyles.Number also accepts commas
        ''' as group separators without checking where they sit: "1,250.50" gives "1250.50", and
        ''' "1250,5" gives "12505". Decimal keeps the scale as written, so "5.00" stays "5.00".
        ''' Blank or Nothing input throws.
        ''' </summary>
        Private Shared Function SqlNumber(ByVal value As String) As String
            Return Decimal.Parse(value, NumberStyles.Number, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Accepts only the seven comparison operators listed, after trimming, so " &gt;= " becomes
        ''' "&gt;=". Anything else throws ArgumentException naming the rejected text, and Nothing
        ''' throws from Trim. The caller's catch then wraps that message.
        ''' </summary>
        Private Shared Function SqlOperator(ByVal value As String) As String
            Dim op As String = value.Trim
            Select Case op
                Case "<", ">", "=", "<=", ">=", "<>", "!="
                    Return op
            End Select
            Throw New ArgumentException(String.Format("Operador no válido: {0}", op))
        End Function

        ''' <summary>
        ''' Checks that the trimmed name has only letters, digits and underscores, because the
        ''' result is written unquoted as a column name, such as the month column Enero.
        ''' Char.IsLetterOrDigit accepts any Unicode letter, so a name like Año passes, while
        ''' "Enero]" or "Enero x" throws. Only the characters are checked; a name that is not a real
        ''' column fails later, when SQL Server runs the batch.
        ''' </summary>
        Private Shared Function SqlColumnName(ByVal value As String) As String
            Dim name As String = value.Trim
            If name.Length = 0 Then
                Throw New ArgumentException("Nombre de columna vacío.")
            End If
            For Each ch As Char In name
                If Not (Char.IsLetterOrDigit(ch) OrElse ch = "_"c) Then
                    Throw New ArgumentException(String.Format("Nombre de columna no válido: {0}", name))
                End If
            Next
            Return name
        End Function

        ''' <summary>
        ''' Rebuilds a comma-separated list for an IN clause one item at a time, trimming each item.
        ''' Quoted items and plain words come out quoted and escaped, and numbers come out bare: "
        ''' 23, '7A' ,abc,O'X" becomes "23,'7A','abc','O''X'". Commas inside quotes still split an
        ''' item. Nothing or a blank string is returned unchanged.
        ''' </summary>
        Private Shared Function SqlList(ByVal value As String) As String
            If String.IsNullOrWhiteSpace(value) Then
                Return value
            End If
            Dim items As New List(Of String)
            Dim number As Decimal
            For Each item As String In value.Split(","c)
                Dim text As String = item.Trim
                ' An item wrapped in quotes is unquoted, its doubled quotes are collapsed, and
                ' then it is escaped again. This way an item sent already escaped is not doubled a
                ' second time: 'O''X' yields the inner O'X and then 'O''X' again. Requiring a
                ' length above one keeps a lone quote character out of this branch.
                If text.Length > 1 AndAlso text.StartsWith("'") AndAlso text.EndsWith("'") Then
                    items.Add(String.Format("'{0}'", SqlText(text.Substring(1, text.Length - 2).Replace("''", "'"))))
                ElseIf Decimal.TryParse(text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, number) Then
                    items.Add(text)
                Else
                    ' Everything else, including an empty item between two commas, is quoted after
                    ' escaping, so "a,,b" gives 'a','','b'.
                    items.Add(String.Format("'{0}'", SqlText(text)))
                End If
            Next
            Return String.Join(",", items)
        End Function

        ''' <summary>
        ''' Returns a new dictionary and leaves the caller's unchanged. Each key is escaped by
        ''' SqlText and each value is rebuilt by SqlList, and the calling methods assign the result
        ''' back to their parameter. Keys without quotes come through unchanged, so the later
        ''' comparisons with "P" and "C" still match. A Nothing dictionary throws when it is
        ''' enumerated.
        ''' </summary>
        Private Shared Function SqlConcepts(ByVal concepts As Dictionary(Of String, String)) As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            For Each c In concepts
                result(SqlText(c.Key)) = SqlList(c.Value)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Obtiene un objeto tipo Entity de los Acumulados mensuales
        ''' </summary>
        ''' <param name="Id">Identificador de los acumulados</param>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_AcumuladosMensualInfo
            ' Reads the header row and then the detail rows for one document number. Both table
            ' names are looked up through Functions from BookName on every call. Id is an Integer,
            ' so it goes into the SQL without quotes.
            Try
                Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim DetailTableName As String = Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Only the first returned row is read; any further header rows with the same
                ' num_doc are ignored.
                Dim Query As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
                Dim MyDT As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim entity As New CLS_AcumuladosMensualInfo
                ' When no header row exists, the entity keeps the values set by its constructor
                ' and no error is raised. The detail query below still runs, so an Id that has
                ' details but no header returns those details under an entity whose header fields
                ' were never read.
                If Not MyDT Is Nothing AndAlso MyDT.Rows.Count > 0 Then
                    ' IIf evaluates both arguments before choosing, so each column is read twice.
                    ' DBNull is replaced by an empty string before it is assigned to the entity
                    ' property.
                    entity.Id = IIf(IsDBNull(MyDT.Rows(0).Item("Num_Doc")), "", MyDT.Rows(0).Item("Num_Doc"))
                    entity.ClaveTrabajador = IIf(IsDBNull(MyDT.Rows(0).Item("CLAVE_TRABAJADOR")), "", MyDT.Rows(0).Item("CLAVE_TRABAJADOR"))
                    entity.Ano = IIf(IsDBNull(MyDT.Rows(0).Item("anio")), "", MyDT.Rows(0).Item("anio"))
                End If
                ' The num_doc>0 guard means an Id of zero or below never returns detail rows, even
                ' if such rows exist.
                Query = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
                MyDT = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim Det As New List(Of CLS_AcumuladosMensualDETInfo)
                Dim detEnt As CLS_AcumuladosMensualDETInfo
                If Not MyDT Is Nothing AndAlso MyDT.Rows.Count > 0 Then
                    For Each Row As DataRow In MyDT.Rows
                        detEnt = New CLS_AcumuladosMensualDETInfo
                        ' Fixed column mapping: cve209 is the concept key, txt562 the description,
                        ' and num189 through num200 hold January through December in that order.
                        ' Insert and Update write the same column names, so any change here has to
                        ' be made in all three methods.
                        detEnt.ClaveConcepto = IIf(IsDBNull(Row.Item("cve209")), 0, Row.Item("cve209"))

                        ' Unlike the header fields, a NULL description becomes 0, not an empty
                        ' string.
                        detEnt.Descripcion = IIf(IsDBNull(Row.Item("txt562")), 0, Row.Item("txt562"))
                        detEnt.Enero = IIf(IsDBNull(Row.Item("num189")), 0, Row.Item("num189"))
                        detEnt.Febrero = IIf(IsDBNull(Row.Item("num190")), 0, Row.Item("num190"))
                        detEnt.Marzo = IIf(IsDBNull(Row.Item("num191")), 0, Row.Item("num191"))
                        detEnt.Abril = IIf(IsDBNull(Row.Item("num192")), 0, Row.Item("num192"))
                        detEnt.Mayo = IIf(IsDBNull(Row.Item("num193")), 0, Row.Item("num193"))
                        detEnt.Junio = IIf(IsDBNull(Row.Item("num194")), 0, Row.Item("num194"))
                        detEnt.Julio = IIf(IsDBNull(Row.Item("num195")), 0, Row.Item("num195"))
                        detEnt.Agosto = IIf(IsDBNull(Row.Item("num196")), 0, Row.Item("num196"))
                        detEnt.Septiembre = IIf(IsDBNull(Row.Item("num197")), 0, Row.Item("num197"))
                        detEnt.Octubre = IIf(IsDBNull(Row.Item("num198")), 0, Row.Item("num198"))
                        detEnt.Noviembre = IIf(IsDBNull(Row.Item("num199")), 0, Row.Item("num199"))
                        detEnt.Diciembre = IIf(IsDBNull(Row.Item("num200")), 0, Row.Item("num200"))
                        ' The query has no ORDER BY, so details are added in whatever order SQL
                        ' Server returns them.
                        entity.Detalle.Add(detEnt)
                    Next
                End If
                Return entity
            Catch ex As Exception
                Dim mensaje As String = String.Format("CLS_AcumuladosMensualDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Inserta un nuevo registro de acumulados mensuales
        ''' </summary>
        ''' <param name="EntityObject">Información de los acumulados mensuales</param>
        Public Function Insert(ByVal EntityObject As CLS_AcumuladosMensualInfo) As Integer
            ' Builds a header field list and one field list per detail row, then hands both to
            ' Functions.InsertinBook under BookName and returns its result unchanged. The entity's
            ' Id is not sent; the header list carries only CLAVE_TRABAJADOR as text and anio as a
            ' number.
            Try
                If Not EntityObject Is Nothing Then
                    Dim Entity As CLS_AcumuladosMensualInfo = EntityObject
                    Dim Lstparametros = New List(Of CLS_FieldValues)

                    ' TryCast to the same type yields the same reference. Setting Item to Nothing
                    ' afterwards only clears this local variable.
                    Dim Item = TryCast(EntityObject, CLS_AcumuladosMensualInfo)
                    Lstparametros.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", Item.ClaveTrabajador, ModEnums.FieldType.StringType))
                    Lstparametros.Add(New CLS_FieldValues("anio", Item.Ano, ModEnums.FieldType.NumericType))
                    Item = Nothing
                    'Detail
                    Dim LstDet As New List(Of List(Of CLS_FieldValues))
                    ' Produces one inner list per Detalle entry, in Detalle's order. An empty
                    ' Detalle sends an empty outer list along with the header.
                    For Each det In EntityObject.Detalle
                        Dim LstparametrosDet = New List(Of CLS_FieldValues)
                        Dim detItem = det
                        LstparametrosDet.Add(New CLS_FieldValues("cve209", detItem.ClaveConcepto, ModEnums.FieldType.StringType))
                        LstparametrosDet.Add(New CLS_FieldValues("txt562", detItem.Descripcion, CType(0, ModEnums.FieldType)))
                        ' The twelve month properties go to num189 through num200, the same
                        ' mapping GetEntityObject reads, so a row written here reads back into the
                        ' same months.
                        LstparametrosDet.Add(New CLS_FieldValues("num189", detItem.Enero, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num190", detItem.Febrero, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num191", detItem.Marzo, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num192", detItem.Abril, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num193", detItem.Mayo, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num194", detItem.Junio, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num195", detItem.Julio, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num196", detItem.Agosto, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num197", detItem.Septiembre, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num198", detItem.Octubre, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num199", detItem.Noviembre, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num200", detItem.Diciembre, ModEnums.FieldType.NumericType))
                        detItem = Nothing
                        LstDet.Add(LstparametrosDet)
                    Next

                    ' The global system connection is passed here, not this object's
                    ' ConnectionString.
                    Return Functions.InsertinBook(BookName, Lstparametros, LstDet, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    ' This throw happens inside the Try, so the caller receives it through the
                    ' catch below, with the Insert prefix added to the message.
                    Throw New Exception("No recibí un parámetro valido para Acumulados Mensual.")
                End If
            Catch ex As Exception
                Dim mensaje As String = String.Format("CLS_AcumuladosMensualDAL.Insert: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Actualiza un registro
        ''' </summary>
        ''' <param name="EntityObject">Objeto de acumulados mensuales</param>
        ''' <returns>Numero de registros afectados</returns>
        Public Function Update(ByVal EntityObject As CLS_AcumuladosMensualInfo) As Integer
            ' Builds the same header and detail field lists as Insert, field for field, and passes
            ' them with Entity.Id to Functions.UpdateinBook, returning its result. The two
            ' builders are written out separately, so a column added to one must also be added to
            ' the other.
            Try
                If Not EntityObject Is Nothing Then
                    Dim Entity As CLS_AcumuladosMensualInfo = EntityObject
                    Dim Lstparametros = New List(Of CLS_FieldValues)

                    Dim Item = TryCast(EntityObject, CLS_AcumuladosMensualInfo)
                    Lstparametros.Add(New CLS_FieldValues("CLAVE_TRABAJADOR", Item.ClaveTrabajador, ModEnums.FieldType.StringType))
                    Lstparametros.Add(New CLS_FieldValues("anio", Item.Ano, ModEnums.FieldType.NumericType))
                    Item = Nothing
                    'Detail
                    Dim LstDet As New List(Of List(Of CLS_FieldValues))
                    For Each det In EntityObject.Detalle
                        Dim LstparametrosDet = New List(Of CLS_FieldValues)
                        Dim detItem = det
                        ' Detail column names and field types match Insert exactly, and the list
                        ' order follows Detalle.
                        LstparametrosDet.Add(New CLS_FieldValues("cve209", detItem.ClaveConcepto, ModEnums.FieldType.StringType))
                        LstparametrosDet.Add(New CLS_FieldValues("txt562", detItem.Descripcion, CType(0, ModEnums.FieldType)))
                        LstparametrosDet.Add(New CLS_FieldValues("num189", detItem.Enero, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num190", detItem.Febrero, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num191", detItem.Marzo, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num192", detItem.Abril, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num193", detItem.Mayo, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num194", detItem.Junio, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num195", detItem.Julio, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num196", detItem.Agosto, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num197", detItem.Septiembre, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num198", detItem.Octubre, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num199", detItem.Noviembre, ModEnums.FieldType.NumericType))
                        LstparametrosDet.Add(New CLS_FieldValues("num200", detItem.Diciembre, ModEnums.FieldType.NumericType))
                        detItem = Nothing
                        LstDet.Add(LstparametrosDet)
                    Next

                    ' Entity.Id travels as a separate argument, not as one of the header fields.
                    Return Functions.UpdateinBook(BookName, Lstparametros, LstDet, Entity.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí un parámetro valido para Acumulados Mensual.")
                End If
            Catch ex As Exception
                Dim mensaje As String = String.Format("CLS_AcumuladosMensualDAL.Update: {0}", ex.Message)
                Console.WriteLine(mensaje)
                Throw New Exception(mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Consulta de Años019  captura acumulados mensual  Defaul.Xml
        ''' </summary>
        ''' <param name="Business">Clave de la empresa</param>
        Public Function GetAniosProcesos(ByVal Business As String) As DataTable
            ' This lists every year with data for the company in either the Norberia or the Nomina
            ' table. UNION removes a year found in both tables, and the ORDER BY applies to the
            ' combined result.
            Try
                Dim sql As New StringBuilder
                sql.AppendLine("SELECT ")
                sql.AppendFormat("{0} ", "anio")
                sql.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
                ' The company key is escaped with SqlText before it is quoted, and both halves of
                ' the UNION filter on the same key.
                sql.AppendFormat("WHERE {0}.{1} = '{2}' ", HeaderTableNameNorberia, "clave_empresa", SqlText(Business))
                sql.AppendFormat("GROUP BY {0} ", "anio")
                sql.AppendLine("UNION ")
                sql.AppendLine("SELECT ")
                sql.AppendFormat("{0} ", "anio")
                sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                sql.AppendFormat("WHERE {0}.{1} = '{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(Business))
                sql.AppendFormat("GROUP BY {0} ", "anio")
                ' DESC sorts the merged years newest first. For example, 2022 and 2024 from one
                ' table plus 2023 from the other come out as 2024, 2023, 2022.
                sql.AppendFormat("ORDER BY {0} DESC ", "anio")
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Catch ex As Exception
                ' Only the message of the failure is kept, prefixed with the method name.
                Throw New Exception(String.Format("GetAniosProcesos:{0} ", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Confronta los datos i
        ''' </summary>
        ''' <param name="Empresa">Clave de la empresa definida en ACUMULADOS MENSUAL NORBERIA</param>
        ''' <param name="Anio">ANIO de los datos</param>
        ''' <param name="Mes">Mes a confrontar</param>
        ''' <param name="Concepts">Tipo = P,D,C Values= 23,78,90</param>
        ''' <param name="Operation">Operación "<,>,=" a procesar</param>
        ''' <param name="Value">Valor a comparar</param>
        Public Function ConfrontaInvertvsNomina_BACK(ByVal Empresa As String, ByVal Anio As String, ByVal Mes As String, ByVal Concepts As Dictionary(Of String, String), ByVal BySat As Boolean, Optional ByVal Operation As String = "", Optional ByVal Value As String = "") As DataTable
            ' Normalizes the inputs exactly as ConfrontaInvertvsNomina does. Anio becomes integer
            ' text, Mes must look like a column name, the Concepts keys and lists are escaped, and
            ' Operation and Value are validated only when both are non-blank. Unlike that method,
            ' this variant takes each row's SAT key from dbPERCDEDUSAT.Clave through the concept
            ' catalog. It also runs the amount netting in BySat mode and pairs the two sides
            ' without the SAT key.
            Try
                Anio = SqlInteger(Anio)
                Mes = SqlColumnName(Mes)
                Concepts = SqlConcepts(Concepts)
                ' The test needs both values. When only one is given, neither is validated, and
                ' the same test at the end skips the DIFERENCIA filter, so no error is raised.
                If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                    Operation = SqlOperator(Operation)
                    Value = SqlNumber(Value)
                End If
                ' The configuration object is created and then replaced by GetConfig's result.
                ' Only its TypeImport and RestarMontosPerc are used, inside the loop.
                Dim invertconfig As New CLS_NorberiaConfig_INFO
                Dim configbal As New BusinessLayer.CLS_NorberiaConfig_BAL
                invertconfig = configbal.GetConfig
                Dim Sql As New StringBuilder

                ' #INVERTACUM gathers the Norberia side, #TRABACUM the Nomina side, and #DET
                ' stages one entry's Norberia rows before they move on. NOEXISTEEN holds the
                ' one-letter flag set by the cross-fill. DECIMAL(18,2) rounds every amount to two
                ' decimals as it is inserted.
                Sql.AppendLine("CREATE TABLE #INVERTACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250),  TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
                Sql.AppendLine("CREATE TABLE #TRABACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
                Sql.AppendLine("CREATE TABLE #DET(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2) ) ")
                ' Only BySat needs these two tables, which hold per-worker sums for each SAT key,
                ' split into GRAVADO, EXENTO and IMPORTE.
                If BySat Then
                    Sql.AppendLine("CREATE TABLE #INVERTEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
                    Sql.AppendLine("CREATE TABLE #NOMINAEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
                End If
                ' Each Concepts entry adds three things in this order: a staging insert of its
                ' Norberia rows into #DET, a step that moves them to #INVERTACUM with or without
                ' netting, and a direct insert of its Nomina rows into #TRABACUM. Everything is
                ' appended to one script, so the whole comparison runs as a single batch.
                For Each c In Concepts
                    Sql.AppendLine("INSERT INTO #DET SELECT ")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNorberia, "CLAVE_TRABAJADOR")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNorberia, "CLAVE_CONCEPTO")
                    ' In this variant the SAT key column is the catalog key found through
                    ' dbENC49.REFERENCIA_SAT, not the row's clave_sat. Outside BySat mode, a
                    ' concept without a catalog entry therefore gets a NULL SAT key.
                    Sql.AppendFormat("{0}.{1}, ", "dbPERCDEDUSAT", "Clave")
                    Sql.AppendFormat("{0}.{1}, ", "dbENC49", "txt79")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNorberia, "Tipo")
                    Sql.AppendFormat("{0}.{1} ", HeaderTableNameNorberia, Mes)
                    Sql.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
                    Sql.AppendFormat("LEFT JOIN {0} ON ", "dbENC49")
                    Sql.AppendFormat("{0}.{2} = {1}.{3}", HeaderTableNameNorberia, "dbENC49", "CLAVE_CONCEPTO", "cve93")
                    Sql.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNorberia, "dbENC49", "Tipo", "cve94")
                    ' Under BySat the INNER join removes Norberia rows whose concept reaches no
                    ' SAT catalog entry of the same type. Otherwise those rows stay, with NULL SAT
                    ' data.
                    Sql.AppendFormat("{0} JOIN {1} ON ", IIf(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                    Sql.AppendFormat("{0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", "dbENC49", "clave", "REFERENCIA_SAT")
                    Sql.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", HeaderTableNameNorberia, "TIPO", "Tipo")
                    Sql.AppendLine("WHERE ")
                    Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNorberia, "Num_Doc", 0)
                    Sql.AppendFormat("{0}.{1} ='{2}' ", HeaderTableNameNorberia, "clave_empresa", SqlText(Empresa))
                    Sql.AppendFormat("AND {0}.{1} ={2} ", HeaderTableNameNorberia, "anio", Anio)
                    ' c.Key is placed in quotes as a literal; SqlConcepts has already escaped it.
                    Sql.AppendFormat("AND {0}.{1}='{2}' ", HeaderTableNameNorberia, "Tipo", c.Key)
                    ' Outside BySat the entry's list holds concept keys and filters here. With
                    ' BySat every concept of the type is staged, and the list is applied later as
                    ' SAT keys, in the grouping step.
                    If Not BySat Then : Sql.AppendFormat("AND {0}.{1} IN ({2}) ", HeaderTableNameNorberia, "CLAVE_CONCEPTO", c.Value) : End If
                    ' Type C entries skip both the exempt tables and the netting and are copied
                    ' straight across.
                    If Not c.Key.Equals("C") Then
                        ' The exempt tables are made with SELECT INTO, so they exist only after a
                        ' P entry has been processed, and the later grouping step for P reads
                        ' them. Dictionary keys are unique, so at most one P entry creates them.
                        If BySat AndAlso c.Key.Equals("P") Then
                            Sql.AppendLine("SELECT ")
                            Sql.AppendFormat("{0}.{1},", HeaderTableNameNorberia, "CLAVE_TRABAJADOR")
                            Sql.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNorberia, "CLAVE_CONCEPTO")
                            Sql.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                            Sql.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNorberia, Mes)
                            Sql.AppendLine("INTO #EXENTOP_NORBERIA ")
                            Sql.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNorberia, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                            Sql.AppendFormat("WHERE ")
                            Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNorberia, "Num_Doc", 0)
                            Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNorberia, "Tipo", "C")
                            Sql.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNorberia, "CLAVE_CONCEPTO", "C")

                            Sql.AppendLine("SELECT ")
                            Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                            Sql.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                            Sql.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                            Sql.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNomina, Mes)
                            Sql.AppendLine("INTO #EXENTOP_NOMINA ")
                            Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNomina, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                            Sql.AppendFormat("WHERE ")
                            Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                            Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", "C")
                            Sql.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNomina, "CLAVE_CONCEPTO", "C")
                        End If
                        ' A TypeImport equal to CATALOGOSAT, ignoring case and surrounding spaces,
                        ' turns netting off, and any other value turns it on. A Nothing TypeImport
                        ' throws here. In this variant the result applies even when BySat is set.
                        invertconfig.RestarMontosPerc = If(invertconfig.TypeImport.Trim.ToUpper = "CATALOGOSAT", False, True)
                        If invertconfig.RestarMontosPerc Then
                            Dim TableTemp As String = IIf(c.Key.Equals("P"), "#SOLOPER", "#SOLODED")
                            Dim TableNorberia As String = IIf(c.Key.Equals("P"), "#INVERTTMPP", "#INVERTTMPD")
                            ' Offset amounts come from the literal table DBINVERTACUM_M, in the
                            ' chosen month column. They are taken for the opposite type and only
                            ' for worker and concept pairs staged in #DET.
                            Sql.AppendFormat("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,{1} AS IMPORTE INTO {2} FROM DBINVERTACUM_M WHERE TIPO {0} AND EXISTS( SELECT * FROM #DET WHERE CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_CONCEPTO) ", IIf(c.Key.Equals("P"), "= 'D' ", " IN ('P','O') "), Mes, TableTemp)
                            ' A kept row's amount is the absolute difference from its offset, or
                            ' the amount itself when there is no offset.
                            Sql.AppendFormat("SELECT #DET.CLAVE_TRABAJADOR, #DET.CLAVE_CONCEPTO,#DET.clave_sat, #DET.TXT79,CASE WHEN #DET.IMPORTE {0} isnull(TDTIPO.IMPORTE,-1) THEN 'P' ELSE 'D' END AS TIPO, ABS(#DET.IMPORTE - ISNULL(TDTIPO.IMPORTE,0)) AS IMPORTE INTO {1} FROM #DET ", IIf(c.Key.Equals("P"), ">", "<"), TableNorberia)
                            Sql.AppendFormat("LEFT JOIN {0} AS TDTIPO ON TDTIPO.CLAVE_TRABAJADOR = #DET.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT AND TDTIPO.CLAVE_CONCEPTO = #DET.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT ", TableTemp)
                            Sql.AppendLine("WHERE #DET.IMPORTE > isnull(TDTIPO.IMPORTE,-1) ")
                            ' Emptying #DET after its rows move on keeps the next entry from
                            ' copying them a second time.
                            Sql.AppendLine("TRUNCATE TABLE #DET ")
                            Sql.AppendLine("INSERT INTO #INVERTACUM ")
                            ' SELECT * relies on the netted table having the same first six
                            ' columns, in the same order, as #INVERTACUM; the added '' fills
                            ' NOEXISTEEN.
                            Sql.AppendFormat("SELECT *,'' FROM {0} ", TableNorberia)
                            ' Both tables are dropped inside the iteration, so a later entry can
                            ' create a table of the same name with SELECT INTO.
                            Sql.AppendFormat("DROP TABLE {0} ", TableTemp)
                            Sql.AppendFormat("DROP TABLE {0} ", TableNorberia)

                        Else
                            Sql.AppendLine("INSERT INTO #INVERTACUM ")
                            Sql.AppendLine("SELECT *,'' FROM #DET ")
                            Sql.AppendLine("TRUNCATE TABLE #DET ")
                        End If
                    Else
                        Sql.AppendLine("INSERT INTO #INVERTACUM ")
                        Sql.AppendLine("SELECT *,'' FROM #DET ")
                        Sql.AppendLine("TRUNCATE TABLE #DET ")
                    End If
                    ' Nomina rows go straight into #TRABACUM with no netting, and their SAT key
                    ' again comes from the catalog through REFERENCIA_SAT.
                    Sql.AppendLine("INSERT INTO #TRABACUM SELECT ")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                    Sql.AppendFormat("{0}.{1}, ", "dbPERCDEDUSAT", "Clave")
                    Sql.AppendFormat("{0}.{1}, ", "dbENC49", "txt79")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "Tipo")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, Mes)
                    Sql.AppendLine("'' as NOENEXISTE ")
                    Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                    Sql.AppendFormat("LEFT JOIN {0} ON ", "dbENC49")
                    Sql.AppendFormat("{0}.{2} = {1}.{3}", HeaderTableNameNomina, "dbENC49", "CLAVE_CONCEPTO", "cve93")
                    Sql.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNomina, "dbENC49", "Tipo", "cve94")
                    Sql.AppendFormat("{0} JOIN {1} ON ", IIf(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                    Sql.AppendFormat("{0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", "dbENC49", "clave", "REFERENCIA_SAT")
                    Sql.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", HeaderTableNameNomina, "TIPO", "Tipo")
                    Sql.AppendLine("WHERE ")
                    Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                    Sql.AppendFormat("{0}.{1} ='{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(Empresa))
                    Sql.AppendFormat("AND {0}.{1} ={2} ", HeaderTableNameNomina, "anio", Anio)
                    Sql.AppendFormat("AND {0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", c.Key)
                    If Not BySat Then : Sql.AppendFormat("AND {0}.{1} IN ({2}) ", HeaderTableNameNomina, "CLAVE_CONCEPTO", c.Value) : End If
                Next

                ' Cross-fill: each Nomina row with no Norberia row of the same worker, concept and
                ' type gets a Norberia copy with amount 0 and flag I.
                Sql.AppendLine("INSERT INTO #INVERTACUM ")
                Sql.AppendLine("SELECT  CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'I'  FROM #TRABACUM ")
                Sql.AppendLine("WHERE NOT EXISTS(SELECT * FROM #INVERTACUM WHERE CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#TRABACUM.CLAVE_CONCEPTO AND TIPO = #TRABACUM.TIPO) ")

                ' Reverse cross-fill with flag N, matched on the same three columns. After both
                ' steps, every row on each side has at least one partner on the other side.
                Sql.AppendLine("INSERT INTO #TRABACUM ")
                Sql.AppendLine("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'N'  FROM #INVERTACUM ")
                Sql.AppendLine("WHERE NOT EXISTS(SELECT * FROM #TRABACUM WHERE CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = TIPO) ")
                If Not BySat Then
                    Sql.AppendLine("SELECT ISNULL(#INVERTACUM.CLAVE_TRABAJADOR,'') AS CLAVE_TRABAJADOR ,ISNULL(#INVERTACUM.CLAVE_CONCEPTO,'') AS CLAVE_CONCEPTO, ISNULL(#INVERTACUM.txt79,'') AS txt79,ISNULL(#INVERTACUM.IMPORTE,0) AS NORBERIA, ISNULL(#TRABACUM.IMPORTE,0) AS NOMINA, ISNULL(#INVERTACUM.IMPORTE,0) - ISNULL(#TRABACUM.IMPORTE,0) AS DIFERENCIA, #INVERTACUM.TIPO, #INVERTACUM.NOEXISTEEN+''+#TRABACUM.NOEXISTEEN as NOEXISTEEN INTO #RES  FROM #INVERTACUM ")
                    Sql.AppendLine("INNER JOIN #TRABACUM ON #TRABACUM.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND #TRABACUM.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = #TRABACUM.TIPO")

                Else
                    ' BySat: each entry is grouped per worker and SAT key. P entries add exempt
                    ' amounts from the EX tables; every other key, C included, goes through the
                    ' branch that reads only type D rows.
                    For Each c In Concepts
                        If c.Key.Equals("P") Then
                            Sql.AppendLine("INSERT INTO #INVERTEXENTO ")
                            Sql.Append("SELECT #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO, SUM(ISNULL(#INVERTACUM.IMPORTE,0)-ISNULL(#EXENTOP_NORBERIA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NORBERIA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#INVERTACUM.IMPORTE,0)) AS IMPORTE FROM #INVERTACUM  ")
                            Sql.Append("LEFT JOIN #EXENTOP_NORBERIA ON #EXENTOP_NORBERIA.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                            Sql.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                            Sql.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #INVERTACUM.TIPO = 'P' ")
                            Sql.Append("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO ,DBPERCDEDUSAT.DESCRIPCION ")

                            Sql.AppendLine("INSERT INTO #NOMINAEXENTO ")
                            Sql.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO, SUM(ISNULL(#TRABACUM.IMPORTE,0)-ISNULL(#EXENTOP_NOMINA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NOMINA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#TRABACUM.IMPORTE,0)) AS IMPORTE FROM #TRABACUM ")
                            Sql.AppendLine("LEFT JOIN #EXENTOP_NOMINA ON #EXENTOP_NOMINA.CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE_CONCEPTO = #TRABACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                            Sql.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                            Sql.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #TRABACUM.TIPO = 'P' ")
                            Sql.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,#TRABACUM.TIPO, DBPERCDEDUSAT.DESCRIPCION ")
                        Else
                            Sql.AppendLine("INSERT INTO #INVERTEXENTO ")
                            Sql.AppendLine("SELECT #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO,0,0,SUM(#INVERTACUM.IMPORTE) FROM #INVERTACUM ")
                            Sql.AppendLine("INNER JOIN dbPERCDEDUSAT ON #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                            Sql.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #INVERTACUM.TIPO = 'D' ")
                            Sql.AppendLine("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION ")

                            Sql.AppendLine("INSERT INTO #NOMINAEXENTO ")
                            Sql.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO,0,0,SUM(#TRABACUM.IMPORTE) FROM #TRABACUM ")
                            Sql.AppendLine("INNER JOIN dbPERCDEDUSAT ON #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                            Sql.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #TRABACUM.TIPO = 'D' ")
                            Sql.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, #TRABACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION")

                        End If

                    Next
                    ' This variant applies no ISNULL here. When the LEFT JOIN finds no Nomina
                    ' group, the Nomina columns and DIFERENCIA are NULL. Any DIFERENCIA filter
                    ' added below then drops such rows, because a comparison with NULL is never
                    ' true.
                    Sql.AppendLine("SELECT ISNULL(#INVERTEXENTO.CLAVE_TRABAJADOR,#NOMINAEXENTO.CLAVE_TRABAJADOR) AS CLAVE_TRABAJADOR,#INVERTEXENTO.CLAVE_SAT AS CLAVE_CONCEPTO,#INVERTEXENTO.DESCRIPCION ,#INVERTEXENTO.TIPO,#INVERTEXENTO.GRAVADO as GRAVADO_NORBERIA, #INVERTEXENTO.EXENTO EXENTO_NORBERIA, #INVERTEXENTO.IMPORTE AS IMPORTE_NORBERIA,#NOMINAEXENTO.GRAVADO AS GRAVADO_NOMINA, #NOMINAEXENTO.EXENTO EXENTO_NOMINA , #NOMINAEXENTO.IMPORTE AS IMPORTE_NOMINA, #INVERTEXENTO.IMPORTE-#NOMINAEXENTO.IMPORTE AS DIFERENCIA INTO #RES FROM #INVERTEXENTO ")
                    Sql.AppendLine("LEFT JOIN #NOMINAEXENTO ON #NOMINAEXENTO.CLAVE_TRABAJADOR = #INVERTEXENTO.CLAVE_TRABAJADOR AND #NOMINAEXENTO.CLAVE_SAT = #INVERTEXENTO.CLAVE_SAT  AND #INVERTEXENTO.TIPO = #NOMINAEXENTO.TIPO ")

                End If
                ' DISTINCT removes identical result rows. Nombre joins three text fields of
                ' DBENC77 found by worker key. Under the default concatenation setting, a NULL
                ' part makes the whole name NULL, and a worker missing from DBENC77 still appears,
                ' with a NULL name.
                Sql.Append(" SELECT DISTINCT #RES.*, DBENC77.txt91+' '+DBENC77.txt92+' '+DBENC77.txt93  as Nombre FROM #RES " & vbLf & "                           LEFT JOIN DBENC77 ON DBENC77.CVE107 = #RES.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")  ' ESTA CONSULTA SE HACE PESADA

                If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                    ' The filter comes after the join with DBENC77, so it applies to the final
                    ' rows. DIFERENCIA needs no table prefix because only #RES has that column.
                    Sql.AppendFormat("WHERE DIFERENCIA {0} {1} ", Operation, Value)

                End If
                Sql.AppendLine(" ORDER BY CLAVE_TRABAJADOR ASC, CLAVE_CONCEPTO ASC ")
                ' The temp tables are dropped after the final SELECT, in the same batch that
                ' created them.
                Sql.AppendLine("DROP TABLE #INVERTACUM ")
                Sql.AppendLine("DROP TABLE #TRABACUM ")
                Sql.AppendLine("DROP TABLE #RES ")
                Sql.AppendLine("DROP TABLE #DET ")
                If BySat Then
                    Sql.AppendLine("DROP TABLE #EXENTOP_NORBERIA ")
                    Sql.AppendLine("DROP TABLE #EXENTOP_NOMINA ")
                    Sql.AppendLine("DROP TABLE #INVERTEXENTO ")
                    Sql.AppendLine("DROP TABLE #NOMINAEXENTO ")
                End If
                Dim cadena As String = Sql.ToString
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Sql.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("ConfrontaInvertvsNomina:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' This runs the same comparison as ConfrontaInvertvsNomina, except in its concept lookups.
        ''' The Nomina description join ignores clave_sat. The Norberia exempt join ignores clave_sat.
        ''' The Nomina exempt join keeps only type "P" concepts.
        ''' </summary>
        Public Function ConfrontaInvertvsNomina_BACK2(ByVal Empresa As String, ByVal Anio As String, ByVal Mes As String, ByVal Concepts As Dictionary(Of String, String), ByVal BySat As Boolean, Optional ByVal Operation As String = "", Optional ByVal Value As String = "") As DataTable
            ' Applies the same input checks as the other two comparison methods. In this variant
            ' each row's SAT key is read from its own clave_sat column, the Norberia description
            ' must match that key too, and netting is skipped under BySat.
            Try
                Anio = SqlInteger(Anio)
                Mes = SqlColumnName(Mes)
                Concepts = SqlConcepts(Concepts)
                If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                    Operation = SqlOperator(Operation)
                    Value = SqlNumber(Value)
                End If
                Dim invertconfig As New CLS_NorberiaConfig_INFO
                Dim configbal As New BusinessLayer.CLS_NorberiaConfig_BAL
                invertconfig = configbal.GetConfig
                Dim Sql As New StringBuilder

                Sql.AppendLine("CREATE TABLE #INVERTACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250),  TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
                Sql.AppendLine("CREATE TABLE #TRABACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
                Sql.AppendLine("CREATE TABLE #DET(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2) ) ")
                If BySat Then
                    Sql.AppendLine("CREATE TABLE #INVERTEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
                    Sql.AppendLine("CREATE TABLE #NOMINAEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
                End If
                For Each c In Concepts
                    Sql.AppendLine("INSERT INTO #DET SELECT ")
                    Sql.AppendFormat("NORBERIA.{0}, ", "CLAVE_TRABAJADOR")
                    Sql.AppendFormat("NORBERIA.{0}, ", "CLAVE_CONCEPTO")
                    ' The SAT key here is the row's own clave_sat, and the catalog join below uses
                    ' it directly.
                    Sql.AppendFormat("NORBERIA.{0}, ", "clave_sat")
                    Sql.AppendFormat("CONCEPTOS.{0}, ", "txt79")
                    Sql.AppendFormat("NORBERIA.{0}, ", "Tipo")
                    Sql.AppendFormat("NORBERIA.{0} ", Mes)
                    Sql.AppendFormat("FROM {0} NORBERIA ", HeaderTableNameNorberia)
                    Sql.AppendFormat("LEFT JOIN {0} AS CONCEPTOS ON ", "dbENC49")
                    Sql.AppendFormat("CONCEPTOS.{1} = NORBERIA.{0} ", "CLAVE_CONCEPTO", "cve93")
                    Sql.AppendFormat(" AND CONCEPTOS.{1} = NORBERIA.{0} ", "Tipo", "cve94")
                    ' The description comes only from a catalog entry whose REFERENCIA_SAT equals
                    ' the row's clave_sat; otherwise txt79 is NULL.
                    Sql.AppendFormat(" AND CONCEPTOS.{1} = NORBERIA.{0} ", "clave_sat", "REFERENCIA_SAT")
                    Sql.AppendFormat("{0} JOIN {1} as SAT ON ", IIf(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                    Sql.AppendFormat("SAT.{0} = NORBERIA.{1} ", "clave", "clave_sat")
                    Sql.AppendFormat("AND SAT.{0} = NORBERIA.{1} ", "TIPO", "Tipo")
                    Sql.AppendLine("WHERE ")
                    Sql.AppendFormat("NORBERIA.{0} > 0 AND ", "Num_Doc", 0)
                    Sql.AppendFormat("NORBERIA.{0} ='{1}' ", "clave_empresa", SqlText(Empresa))
                    Sql.AppendFormat("AND NORBERIA.{0} ={1} ", "anio", Anio)
                    Sql.AppendFormat("AND NORBERIA.{0}='{1}' ", "Tipo", c.Key)
                    If Not BySat Then : Sql.AppendFormat("AND NORBERIA.{0} IN ({1}) ", "CLAVE_CONCEPTO", c.Value) : End If
                    If Not c.Key.Equals("C") Then
                        If BySat AndAlso c.Key.Equals("P") Then
                            Sql.AppendLine("SELECT ")
                            Sql.AppendFormat("{0}.{1},", HeaderTableNameNorberia, "CLAVE_TRABAJADOR")
                            Sql.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNorberia, "CLAVE_CONCEPTO")
                            Sql.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                            Sql.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNorberia, Mes)
                            Sql.AppendLine("INTO #EXENTOP_NORBERIA ")
                            Sql.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNorberia, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                            Sql.AppendFormat("WHERE ")
                            Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNorberia, "Num_Doc", 0)
                            Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNorberia, "Tipo", "C")
                            Sql.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNorberia, "CLAVE_CONCEPTO", "C")

                            Sql.AppendLine("SELECT ")
                            Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                            Sql.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                            Sql.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                            Sql.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNomina, Mes)
                            Sql.AppendLine("INTO #EXENTOP_NOMINA ")
                            Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNomina, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                            Sql.AppendFormat("WHERE ")
                            Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                            Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", "C")
                            Sql.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNomina, "CLAVE_CONCEPTO", "C")
                        End If
                        invertconfig.RestarMontosPerc = If(invertconfig.TypeImport.Trim.ToUpper = "CATALOGOSAT", False, True)
                        ' Netting runs only when the configuration enables it and BySat is off. In
                        ' BySat mode the staged rows are copied across unchanged.
                        If invertconfig.RestarMontosPerc And Not BySat Then
                            Dim TableTemp As String = IIf(c.Key.Equals("P"), "#SOLOPER", "#SOLODED")
                            Dim TableNorberia As String = IIf(c.Key.Equals("P"), "#INVERTTMPP", "#INVERTTMPD")
                            Sql.AppendFormat("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,{1} AS IMPORTE INTO {2} FROM DBINVERTACUM_M WHERE TIPO {0} AND EXISTS( SELECT * FROM #DET WHERE CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_CONCEPTO) ", IIf(c.Key.Equals("P"), "= 'D' ", " IN ('P','O') "), Mes, TableTemp)
                            Sql.AppendFormat("SELECT #DET.CLAVE_TRABAJADOR, #DET.CLAVE_CONCEPTO,#DET.clave_sat, #DET.TXT79,CASE WHEN #DET.IMPORTE {0} isnull(TDTIPO.IMPORTE,-1) THEN 'P' ELSE 'D' END AS TIPO, ABS(#DET.IMPORTE - ISNULL(TDTIPO.IMPORTE,0)) AS IMPORTE INTO {1} FROM #DET ", IIf(c.Key.Equals("P"), ">", "<"), TableNorberia)
                            Sql.AppendFormat("LEFT JOIN {0} AS TDTIPO ON TDTIPO.CLAVE_TRABAJADOR = #DET.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT AND TDTIPO.CLAVE_CONCEPTO = #DET.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT ", TableTemp)
                            Sql.AppendLine("WHERE #DET.IMPORTE > isnull(TDTIPO.IMPORTE,-1) ")
                            Sql.AppendLine("TRUNCATE TABLE #DET ")
                            Sql.AppendLine("INSERT INTO #INVERTACUM ")
                            Sql.AppendFormat("SELECT *,'' FROM {0} ", TableNorberia)
                            Sql.AppendFormat("DROP TABLE {0} ", TableTemp)
                            Sql.AppendFormat("DROP TABLE {0} ", TableNorberia)

                        Else
                            Sql.AppendLine("INSERT INTO #INVERTACUM ")
                            Sql.AppendLine("SELECT *,'' FROM #DET ")
                            Sql.AppendLine("TRUNCATE TABLE #DET ")
                        End If
                    Else
                        Sql.AppendLine("INSERT INTO #INVERTACUM ")
                        Sql.AppendLine("SELECT *,'' FROM #DET ")
                        Sql.AppendLine("TRUNCATE TABLE #DET ")
                    End If
                    Sql.AppendLine("INSERT INTO #TRABACUM SELECT ")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "clave_sat")
                    Sql.AppendFormat("{0}.{1}, ", "dbENC49", "txt79")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "Tipo")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, Mes)
                    Sql.AppendLine("'' as NOENEXISTE ")
                    Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                    Sql.AppendFormat("LEFT JOIN {0} ON ", "dbENC49")
                    Sql.AppendFormat("{0}.{2} = {1}.{3}", HeaderTableNameNomina, "dbENC49", "CLAVE_CONCEPTO", "cve93")
                    Sql.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNomina, "dbENC49", "Tipo", "cve94")
                    Sql.AppendFormat("{0} JOIN {1} ON ", IIf(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                    Sql.AppendFormat("{0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", "dbENC49", "clave", "REFERENCIA_SAT")
                    Sql.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", HeaderTableNameNomina, "TIPO", "Tipo")
                    Sql.AppendLine("WHERE ")
                    Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                    Sql.AppendFormat("{0}.{1} ='{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(Empresa))
                    Sql.AppendFormat("AND {0}.{1} ={2} ", HeaderTableNameNomina, "anio", Anio)
                    Sql.AppendFormat("AND {0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", c.Key)
                    If Not BySat Then : Sql.AppendFormat("AND {0}.{1} IN ({2}) ", HeaderTableNameNomina, "CLAVE_CONCEPTO", c.Value) : End If
                Next

                Sql.AppendLine("INSERT INTO #INVERTACUM ")
                Sql.AppendLine("SELECT  CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'I'  FROM #TRABACUM ")
                Sql.AppendLine("WHERE NOT EXISTS(SELECT * FROM #INVERTACUM WHERE CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#TRABACUM.CLAVE_CONCEPTO AND TIPO = #TRABACUM.TIPO  AND CLAVE_SAT = #TRABACUM.CLAVE_SAT ) ")

                Sql.AppendLine("INSERT INTO #TRABACUM ")
                Sql.AppendLine("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'N'  FROM #INVERTACUM ")
                ' The N copy ignores the SAT key. A Norberia row whose worker, concept and type
                ' appear in Nomina under any SAT key gets no copy.
                Sql.AppendLine("WHERE NOT EXISTS(SELECT * FROM #TRABACUM WHERE CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = TIPO) ")
                If Not BySat Then
                    Sql.AppendLine("SELECT ISNULL(#INVERTACUM.CLAVE_TRABAJADOR,'') AS CLAVE_TRABAJADOR ,ISNULL(#INVERTACUM.CLAVE_CONCEPTO,'') AS CLAVE_CONCEPTO, ISNULL(#INVERTACUM.txt79,'') AS txt79,ISNULL(#INVERTACUM.IMPORTE,0) AS NORBERIA, ISNULL(#TRABACUM.IMPORTE,0) AS NOMINA, ISNULL(#INVERTACUM.IMPORTE,0) - ISNULL(#TRABACUM.IMPORTE,0) AS DIFERENCIA, #INVERTACUM.TIPO, #INVERTACUM.NOEXISTEEN+''+#TRABACUM.NOEXISTEEN as NOEXISTEEN INTO #RES  FROM #INVERTACUM ")
                    ' Pairing includes the SAT key and is a LEFT JOIN. A Norberia row with no
                    ' partner under the same SAT key keeps a NULL Nomina side, which ISNULL turns
                    ' into 0.
                    Sql.AppendLine("LEFT JOIN #TRABACUM ON #TRABACUM.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND #TRABACUM.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = #TRABACUM.TIPO AND #INVERTACUM.CLAVE_SAT = #TRABACUM.CLAVE_SAT ")

                Else
                    For Each c In Concepts
                        If c.Key.Equals("P") Then
                            Sql.AppendLine("INSERT INTO #INVERTEXENTO ")
                            Sql.Append("SELECT #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO, SUM(ISNULL(#INVERTACUM.IMPORTE,0)-ISNULL(#EXENTOP_NORBERIA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NORBERIA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#INVERTACUM.IMPORTE,0)) AS IMPORTE FROM #INVERTACUM  ")
                            Sql.Append("LEFT JOIN #EXENTOP_NORBERIA ON #EXENTOP_NORBERIA.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                            Sql.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                            Sql.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #INVERTACUM.TIPO = 'P' ")
                            Sql.Append("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO ,DBPERCDEDUSAT.DESCRIPCION ")

                            Sql.AppendLine("INSERT INTO #NOMINAEXENTO ")
                            Sql.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO, SUM(ISNULL(#TRABACUM.IMPORTE,0)-ISNULL(#EXENTOP_NOMINA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NOMINA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#TRABACUM.IMPORTE,0)) AS IMPORTE FROM #TRABACUM ")
                            Sql.AppendLine("LEFT JOIN #EXENTOP_NOMINA ON #EXENTOP_NOMINA.CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE_CONCEPTO = #TRABACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                            Sql.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                            Sql.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #TRABACUM.TIPO = 'P' ")
                            Sql.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,#TRABACUM.TIPO, DBPERCDEDUSAT.DESCRIPCION ")
                        Else
                            Sql.AppendLine("INSERT INTO #INVERTEXENTO ")
                            Sql.AppendLine("SELECT #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO,0,0,SUM(#INVERTACUM.IMPORTE) FROM #INVERTACUM ")
                            Sql.AppendLine("INNER JOIN dbPERCDEDUSAT ON #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                            Sql.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #INVERTACUM.TIPO = 'D' ")
                            Sql.AppendLine("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION ")

                            Sql.AppendLine("INSERT INTO #NOMINAEXENTO ")
                            Sql.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO,0,0,SUM(#TRABACUM.IMPORTE) FROM #TRABACUM ")
                            Sql.AppendLine("INNER JOIN dbPERCDEDUSAT ON #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                            Sql.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #TRABACUM.TIPO = 'D' ")
                            Sql.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, #TRABACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION")

                        End If

                    Next
                    ' ISNULL turns a missing Nomina group into zeros, so DIFERENCIA stays numeric
                    ' and in that case equals the Norberia total.
                    Sql.AppendLine("SELECT ISNULL(#INVERTEXENTO.CLAVE_TRABAJADOR,#NOMINAEXENTO.CLAVE_TRABAJADOR) AS CLAVE_TRABAJADOR,#INVERTEXENTO.CLAVE_SAT AS CLAVE_CONCEPTO,#INVERTEXENTO.DESCRIPCION ,#INVERTEXENTO.TIPO,ISNULL(#INVERTEXENTO.GRAVADO,0) as GRAVADO_NORBERIA, ISNULL(#INVERTEXENTO.EXENTO,0) AS EXENTO_NORBERIA, ISNULL(#INVERTEXENTO.IMPORTE,0) AS IMPORTE_NORBERIA,ISNULL(#NOMINAEXENTO.GRAVADO,0) AS GRAVADO_NOMINA, ISNULL(#NOMINAEXENTO.EXENTO,0) AS EXENTO_NOMINA , ISNULL(#NOMINAEXENTO.IMPORTE,0) AS IMPORTE_NOMINA, ISNULL(#INVERTEXENTO.IMPORTE,0)-ISNULL(#NOMINAEXENTO.IMPORTE,0) AS DIFERENCIA INTO #RES FROM #INVERTEXENTO ")
                    Sql.AppendLine("LEFT JOIN #NOMINAEXENTO ON #NOMINAEXENTO.CLAVE_TRABAJADOR = #INVERTEXENTO.CLAVE_TRABAJADOR AND #NOMINAEXENTO.CLAVE_SAT = #INVERTEXENTO.CLAVE_SAT  AND #INVERTEXENTO.TIPO = #NOMINAEXENTO.TIPO ")

                End If
                Sql.Append(" SELECT DISTINCT #RES.*, DBENC77.txt91+' '+DBENC77.txt92+' '+DBENC77.txt93  as Nombre FROM #RES " & vbLf & "                           LEFT JOIN DBENC77 ON DBENC77.CVE107 = #RES.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")  ' ESTA CONSULTA SE HACE PESADA

                If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                    Sql.AppendFormat("WHERE DIFERENCIA {0} {1} ", Operation, Value)

                End If
                Sql.AppendLine(" ORDER BY CLAVE_TRABAJADOR ASC, CLAVE_CONCEPTO ASC ")
                Sql.AppendLine("DROP TABLE #INVERTACUM ")
                Sql.AppendLine("DROP TABLE #TRABACUM ")
                Sql.AppendLine("DROP TABLE #RES ")
                Sql.AppendLine("DROP TABLE #DET ")
                If BySat Then
                    Sql.AppendLine("DROP TABLE #EXENTOP_NORBERIA ")
                    Sql.AppendLine("DROP TABLE #EXENTOP_NOMINA ")
                    Sql.AppendLine("DROP TABLE #INVERTEXENTO ")
                    Sql.AppendLine("DROP TABLE #NOMINAEXENTO ")
                End If
                Dim cadena As String = Sql.ToString
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Sql.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("ConfrontaInvertvsNomina:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' This compares one month of accumulated amounts between the Norberia and Nomina tables for
        ''' a company and year. It returns one row per worker and concept, or per worker and SAT key
        ''' when BySat is True, with both amounts and DIFERENCIA. Concepts maps a type key ("P", "D"
        ''' or "C") to a comma list: concept keys when BySat is False, SAT keys when it is True. The
        ''' whole script runs as one batch, so every # table lives only for this call.
        ''' </summary>
        Public Function ConfrontaInvertvsNomina(ByVal Empresa As String, ByVal Anio As String, ByVal Mes As String, ByVal Concepts As Dictionary(Of String, String), ByVal BySat As Boolean, Optional ByVal Operation As String = "", Optional ByVal Value As String = "") As DataTable
            Try
                ' Anio must parse as an integer, Mes must be a column name such as Enero, and each
                ' Concepts value is rebuilt as an escaped list. Operation and Value are checked
                ' only when both are non-blank. A bad operator or number throws here and reaches
                ' the catch at the end.
                Anio = SqlInteger(Anio)
                Mes = SqlColumnName(Mes)
                Concepts = SqlConcepts(Concepts)
                If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                    Operation = SqlOperator(Operation)
                    Value = SqlNumber(Value)
                End If
                ' Only TypeImport from this configuration matters; below, it decides whether
                ' netting runs.
                Dim invertconfig As New CLS_NorberiaConfig_INFO
                Dim configbal As New BusinessLayer.CLS_NorberiaConfig_BAL
                invertconfig = configbal.GetConfig
                Dim Sql As New StringBuilder

                ' Temp tables for the Norberia side, the Nomina side and per-entry staging are
                ' created at the start of the batch. The SELECT * copies further down depend on
                ' their column order, and DECIMAL(18,2) rounds amounts to two decimals on insert.
                Sql.AppendLine("CREATE TABLE #INVERTACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250),  TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
                Sql.AppendLine("CREATE TABLE #TRABACUM(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2),NOEXISTEEN NVARCHAR(1) ) ")
                Sql.AppendLine("CREATE TABLE #DET(CLAVE_TRABAJADOR nvarchar(20), CLAVE_CONCEPTO NVARCHAR(20),CLAVE_SAT NVARCHAR(20),txt79 nvarchar(250), TIPO nvarchar(1),IMPORTE DECIMAL(18,2) ) ")
                ' The two grouping tables exist only for BySat; the drops at the end are guarded
                ' by the same flag.
                If BySat Then
                    Sql.AppendLine("CREATE TABLE #INVERTEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
                    Sql.AppendLine("CREATE TABLE #NOMINAEXENTO(CLAVE_TRABAJADOR nvarchar(20),CLAVE_SAT NVARCHAR(20),DESCRIPCION nvarchar(250),TIPO nvarchar(1),GRAVADO DECIMAL(18,2),EXENTO DECIMAL(18,2),IMPORTE DECIMAL(18,2) )  ")
                End If
                ' For each entry, Norberia rows are staged in #DET, moved into #INVERTACUM with or
                ' without netting, and then the entry's Nomina rows are added to #TRABACUM.
                ' Iteration order follows the dictionary; the cross-fill after the loop works on
                ' everything gathered.
                For Each c In Concepts
                    Sql.AppendLine("INSERT INTO #DET SELECT ")
                    Sql.AppendFormat("NORBERIA.{0}, ", "CLAVE_TRABAJADOR")
                    Sql.AppendFormat("NORBERIA.{0}, ", "CLAVE_CONCEPTO")
                    ' CLAVE_SAT on the Norberia side is the row's own clave_sat.
                    Sql.AppendFormat("NORBERIA.{0}, ", "clave_sat")
                    Sql.AppendFormat("CONCEPTOS.{0}, ", "txt79")
                    Sql.AppendFormat("NORBERIA.{0}, ", "Tipo")
                    Sql.AppendFormat("NORBERIA.{0} ", Mes)
                    Sql.AppendFormat("FROM {0} NORBERIA ", HeaderTableNameNorberia)
                    Sql.AppendFormat("LEFT JOIN {0} AS CONCEPTOS ON ", "dbENC49")
                    ' txt79 is found only when the catalog has the concept under the same type
                    ' with REFERENCIA_SAT equal to the row's SAT key. Because the join is LEFT, it
                    ' is NULL otherwise.
                    Sql.AppendFormat("CONCEPTOS.{1} = NORBERIA.{0} ", "CLAVE_CONCEPTO", "cve93")
                    Sql.AppendFormat(" AND CONCEPTOS.{1} = NORBERIA.{0} ", "Tipo", "cve94")
                    Sql.AppendFormat(" AND CONCEPTOS.{1} = NORBERIA.{0} ", "clave_sat", "REFERENCIA_SAT")
                    ' With BySat the SAT catalog join is INNER, so Norberia rows whose clave_sat has
                    ' no catalog entry of the same type are dropped. Otherwise the join is LEFT
                    ' and those rows stay.
                    Sql.AppendFormat("{0} JOIN {1} as SAT ON ", IIf(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                    Sql.AppendFormat("SAT.{0} = NORBERIA.{1} ", "clave", "clave_sat")
                    Sql.AppendFormat("AND SAT.{0} = NORBERIA.{1} ", "TIPO", "Tipo")
                    Sql.AppendLine("WHERE ")
                    ' Only rows with Num_Doc above zero are compared.
                    Sql.AppendFormat("NORBERIA.{0} > 0 AND ", "Num_Doc", 0)
                    Sql.AppendFormat("NORBERIA.{0} ='{1}' ", "clave_empresa", SqlText(Empresa))
                    ' Anio was reduced to integer text, so it goes in unquoted.
                    Sql.AppendFormat("AND NORBERIA.{0} ={1} ", "anio", Anio)
                    ' The type filter uses the entry's key, so each pass stages only rows of that
                    ' type.
                    Sql.AppendFormat("AND NORBERIA.{0}='{1}' ", "Tipo", c.Key)
                    ' Outside BySat the concept list filters here. In BySat mode all concepts of
                    ' the type are staged, and the entry's list is applied later as SAT keys.
                    If Not BySat Then : Sql.AppendFormat("AND NORBERIA.{0} IN ({1}) ", "CLAVE_CONCEPTO", c.Value) : End If
                    If Not c.Key.Equals("C") Then
                        ' This builds #EXENTOP_NORBERIA and #EXENTOP_NOMINA from type "C" rows whose
                        ' concept starts with EX. Stripping EX gives the perception concept they
                        ' belong to, e.g. EX023 links to 023. REPLACE removes every EX in the key,
                        ' not only a leading one. These tables exist only when Concepts has a "P"
                        ' key, and the "P" grouping step further down reads them.
                        If BySat AndAlso c.Key.Equals("P") Then
                            Sql.AppendLine("SELECT ")
                            Sql.AppendFormat("{0}.{1},", HeaderTableNameNorberia, "CLAVE_TRABAJADOR")
                            Sql.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNorberia, "CLAVE_CONCEPTO")
                            Sql.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                            Sql.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNorberia, Mes)
                            Sql.AppendLine("INTO #EXENTOP_NORBERIA ")
                            Sql.AppendFormat("FROM {0} ", HeaderTableNameNorberia)
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNorberia, "cve93", "CLAVE_CONCEPTO", "cve94", "Tipo")
                            ' On the Norberia side the exempt concept must also carry the row's own
                            ' clave_sat as its REFERENCIA_SAT.
                            Sql.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbENC49", HeaderTableNameNorberia, "REFERENCIA_SAT", "clave_sat")
                            ' The SAT catalog entry must match the concept's REFERENCIA_SAT and
                            ' type, so exempt rows whose concept has no SAT entry are left out of
                            ' #EXENTOP_NORBERIA.
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                            Sql.AppendFormat("WHERE ")
                            Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNorberia, "Num_Doc", 0)
                            Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNorberia, "Tipo", "C")
                            Sql.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNorberia, "CLAVE_CONCEPTO", "C")

                            Sql.AppendLine("SELECT ")
                            Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                            Sql.AppendFormat("REPLACE({0}.{1},'EX','') AS {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                            Sql.AppendFormat("{0}.{1},", "dbPERCDEDUSAT", "Clave")
                            Sql.AppendFormat("{0}.{1} AS IMPORTE ", HeaderTableNameNomina, Mes)
                            Sql.AppendLine("INTO #EXENTOP_NOMINA ")
                            Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                            ' The Nomina side joins the catalog by the stripped concept key and
                            ' type P only, with no SAT key condition.
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = REPLACE({1}.{3},'EX','') AND {0}.{4} = 'P' ", "dbENC49", HeaderTableNameNomina, "cve93", "CLAVE_CONCEPTO", "cve94")
                            Sql.AppendFormat("INNER JOIN {0} ON {0}.{2} = {1}.{3} AND {0}.{4} = {1}.{5} ", "dbPERCDEDUSAT", "dbENC49", "Clave", "REFERENCIA_SAT", "Tipo", "cve94")
                            Sql.AppendFormat("WHERE ")
                            Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                            Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", "C")
                            Sql.AppendFormat("AND {0}.{1} like 'EX%' ", HeaderTableNameNomina, "CLAVE_CONCEPTO", "C")
                        End If
                        ' Netting is on for every TypeImport except CATALOGOSAT, compared after
                        ' trimming and upper-casing, and a Nothing TypeImport throws here. The
                        ' flag is recomputed on each pass but depends only on the configuration.
                        invertconfig.RestarMontosPerc = If(invertconfig.TypeImport.Trim.ToUpper = "CATALOGOSAT", False, True)
                        ' This nets each Norberia row against the same worker and concept of the
                        ' opposite kind. For "P" the offset comes from type "D" rows; for "D" it
                        ' comes from types "P" and "O". Only rows whose amount exceeds the offset
                        ' survive, and the kept amount is the difference. Example for "P": 1000
                        ' against an offset of 300 gives 700, and against 1200 the row is dropped.
                        ' In this method the netting never runs in BySat mode.
                        If invertconfig.RestarMontosPerc And Not BySat Then
                            Dim TableTemp As String = IIf(c.Key.Equals("P"), "#SOLOPER", "#SOLODED")
                            Dim TableNorberia As String = IIf(c.Key.Equals("P"), "#INVERTTMPP", "#INVERTTMPD")
                            ' The table is named literally as DBINVERTACUM_M, not through
                            ' HeaderTableNameNorberia, so a change to that constant does not reach
                            ' this statement.
                            Sql.AppendFormat("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,{1} AS IMPORTE INTO {2} FROM DBINVERTACUM_M WHERE TIPO {0} AND EXISTS( SELECT * FROM #DET WHERE CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT = DBINVERTACUM_M.CLAVE_CONCEPTO) ", IIf(c.Key.Equals("P"), "= 'D' ", " IN ('P','O') "), Mes, TableTemp)
                            ' Kept rows always satisfy amount > offset, so for P the CASE yields
                            ' P, and for D its < test is never true and yields D; each kept row
                            ' keeps its own type. For example, a D amount of 500 against a P or O
                            ' offset of 200 gives D 300. With no offset the test uses -1 and the
                            ' subtraction uses 0: any amount above -1 passes as its absolute
                            ' value, so 250 stays 250, and an amount of -1 or less is dropped.
                            Sql.AppendFormat("SELECT #DET.CLAVE_TRABAJADOR, #DET.CLAVE_CONCEPTO,#DET.clave_sat, #DET.TXT79,CASE WHEN #DET.IMPORTE {0} isnull(TDTIPO.IMPORTE,-1) THEN 'P' ELSE 'D' END AS TIPO, ABS(#DET.IMPORTE - ISNULL(TDTIPO.IMPORTE,0)) AS IMPORTE INTO {1} FROM #DET ", IIf(c.Key.Equals("P"), ">", "<"), TableNorberia)
                            ' The offset table can hold more than one row for a worker and
                            ' concept, such as a P and an O row for a D entry. In that case each
                            ' staged row is compared with each of them and can appear more than
                            ' once.
                            Sql.AppendFormat("LEFT JOIN {0} AS TDTIPO ON TDTIPO.CLAVE_TRABAJADOR = #DET.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT AND TDTIPO.CLAVE_CONCEPTO = #DET.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT ", TableTemp)
                            Sql.AppendLine("WHERE #DET.IMPORTE > isnull(TDTIPO.IMPORTE,-1) ")
                            ' #DET is emptied after its rows are copied into the netted table, so
                            ' the next entry stages into an empty table.
                            Sql.AppendLine("TRUNCATE TABLE #DET ")
                            Sql.AppendLine("INSERT INTO #INVERTACUM ")
                            ' SELECT *,'' depends on the netted table having #INVERTACUM's first
                            ' six columns in order; the '' fills NOEXISTEEN.
                            Sql.AppendFormat("SELECT *,'' FROM {0} ", TableNorberia)
                            ' Dropping both tables here lets a later entry recreate the same names
                            ' with SELECT INTO; P and D entries also use different names.
                            Sql.AppendFormat("DROP TABLE {0} ", TableTemp)
                            Sql.AppendFormat("DROP TABLE {0} ", TableNorberia)

                        Else
                            ' Without netting, the staged rows move across unchanged and the
                            ' staging table is emptied for the next entry.
                            Sql.AppendLine("INSERT INTO #INVERTACUM ")
                            Sql.AppendLine("SELECT *,'' FROM #DET ")
                            Sql.AppendLine("TRUNCATE TABLE #DET ")
                        End If
                    Else
                        ' Type C entries never net and never feed the exempt tables.
                        Sql.AppendLine("INSERT INTO #INVERTACUM ")
                        Sql.AppendLine("SELECT *,'' FROM #DET ")
                        Sql.AppendLine("TRUNCATE TABLE #DET ")
                    End If
                    ' NOMINA
                    Sql.AppendLine("INSERT INTO #TRABACUM SELECT ")
                    ' The Nomina side is never netted, and its NOEXISTEEN starts as an empty
                    ' string.
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "clave_sat")
                    Sql.AppendFormat("{0}.{1}, ", "dbENC49", "txt79")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, "Tipo")
                    Sql.AppendFormat("{0}.{1}, ", HeaderTableNameNomina, Mes)
                    Sql.AppendLine("'' as NOENEXISTE ")
                    Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                    Sql.AppendFormat("LEFT JOIN {0} ON ", "dbENC49")
                    Sql.AppendFormat("{0}.{2} = {1}.{3}", HeaderTableNameNomina, "dbENC49", "CLAVE_CONCEPTO", "cve93")
                    Sql.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNomina, "dbENC49", "Tipo", "cve94")
                    ' As on the Norberia side, the description needs a catalog entry with the same
                    ' concept, type and SAT key.
                    Sql.AppendFormat(" AND {0}.{2} = {1}.{3} ", HeaderTableNameNomina, "dbENC49", "clave_sat", "REFERENCIA_SAT")
                    ' In BySat mode the INNER join keeps only Nomina rows whose catalog entry
                    ' points to a SAT key of the same type.
                    Sql.AppendFormat("{0} JOIN {1} ON ", IIf(BySat, "INNER", "LEFT"), "dbPERCDEDUSAT")
                    Sql.AppendFormat("{0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", "dbENC49", "clave", "REFERENCIA_SAT")
                    Sql.AppendFormat("AND {0}.{2} = {1}.{3} ", "dbPERCDEDUSAT", HeaderTableNameNomina, "TIPO", "Tipo")
                    Sql.AppendLine("WHERE ")
                    Sql.AppendFormat("{0}.{1} > 0 AND ", HeaderTableNameNomina, "Num_Doc", 0)
                    Sql.AppendFormat("{0}.{1} ='{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(Empresa))
                    Sql.AppendFormat("AND {0}.{1} ={2} ", HeaderTableNameNomina, "anio", Anio)
                    Sql.AppendFormat("AND {0}.{1} = '{2}' ", HeaderTableNameNomina, "Tipo", c.Key)
                    ' The concept list filters only outside BySat, as on the Norberia side.
                    If Not BySat Then : Sql.AppendFormat("AND {0}.{1} IN ({2}) ", HeaderTableNameNomina, "CLAVE_CONCEPTO", c.Value) : End If
                Next

                Sql.AppendLine("INSERT INTO #INVERTACUM ")
                ' Cross-fill: each Nomina row without a Norberia match gets a 0-amount Norberia
                ' copy flagged I, so the final join has a left-hand row for it.
                Sql.AppendLine("SELECT  CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'I'  FROM #TRABACUM ")
                ' This match includes CLAVE_SAT and the reverse match below does not. A NULL
                ' CLAVE_SAT never compares equal, so a Nomina row with a NULL CLAVE_SAT is always
                ' copied here, even when Norberia has the same worker, concept and type.
                Sql.AppendLine("WHERE NOT EXISTS(SELECT * FROM #INVERTACUM WHERE CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#TRABACUM.CLAVE_CONCEPTO AND TIPO = #TRABACUM.TIPO  AND CLAVE_SAT = #TRABACUM.CLAVE_SAT ) ")

                Sql.AppendLine("INSERT INTO #TRABACUM ")
                ' Reverse cross-fill: each Norberia row without a match on worker, concept and
                ' type gets a 0-amount Nomina copy flagged N.
                Sql.AppendLine("SELECT CLAVE_TRABAJADOR, CLAVE_CONCEPTO,CLAVE_SAT, TXT79,TIPO,0,'N'  FROM #INVERTACUM ")
                ' This match leaves out CLAVE_SAT. Example: Norberia has worker, concept and type
                ' with SAT key A, and Nomina has the same three with SAT key B. The step above
                ' copies the Nomina row into #INVERTACUM with 0 and flag "I". This step copies
                ' nothing back. The final join then returns two rows: the Norberia row with NOMINA
                ' 0, and the copied row matched to its Nomina partner.
                Sql.AppendLine("WHERE NOT EXISTS(SELECT * FROM #TRABACUM WHERE CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND CLAVE_CONCEPTO=#INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = TIPO) ")
                If Not BySat Then
                    ' DIFERENCIA is Norberia minus Nomina; e.g. 1500 in Norberia and 1200 in Nomina
                    ' gives 300. NOEXISTEEN joins both flags, so an Norberia-only row reads "N" and
                    ' a Nomina-only row reads "I". When the LEFT JOIN finds no partner, the Nomina
                    ' flag is NULL, and under the default CONCAT_NULL_YIELDS_NULL setting so is
                    ' the joined flag.
                    Sql.AppendLine("SELECT ISNULL(#INVERTACUM.CLAVE_TRABAJADOR,'') AS CLAVE_TRABAJADOR ,ISNULL(#INVERTACUM.CLAVE_CONCEPTO,'') AS CLAVE_CONCEPTO, ISNULL(#INVERTACUM.txt79,'') AS txt79,ISNULL(#INVERTACUM.IMPORTE,0) AS NORBERIA, ISNULL(#TRABACUM.IMPORTE,0) AS NOMINA, ISNULL(#INVERTACUM.IMPORTE,0) - ISNULL(#TRABACUM.IMPORTE,0) AS DIFERENCIA, #INVERTACUM.TIPO, #INVERTACUM.NOEXISTEEN+''+#TRABACUM.NOEXISTEEN as NOEXISTEEN INTO #RES  FROM #INVERTACUM ")
                    Sql.AppendLine("LEFT JOIN #TRABACUM ON #TRABACUM.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR AND #TRABACUM.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO AND #INVERTACUM.TIPO = #TRABACUM.TIPO AND #INVERTACUM.CLAVE_SAT = #TRABACUM.CLAVE_SAT ")

                Else
                    ' BySat grouping runs one pass per entry. P entries split amounts using the
                    ' exempt tables; any other key, C included, goes to the branch that reads only
                    ' type D rows.
                    For Each c In Concepts
                        If c.Key.Equals("P") Then
                            Sql.AppendLine("INSERT INTO #INVERTEXENTO ")
                            ' For each worker and SAT key, IMPORTE sums the amounts, EXENTO sums
                            ' the matched exempt amounts, and GRAVADO sums their differences. For
                            ' example, 1000 with an exempt 400 gives GRAVADO 600, EXENTO 400 and
                            ' IMPORTE 1000.
                            Sql.Append("SELECT #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO, SUM(ISNULL(#INVERTACUM.IMPORTE,0)-ISNULL(#EXENTOP_NORBERIA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NORBERIA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#INVERTACUM.IMPORTE,0)) AS IMPORTE FROM #INVERTACUM  ")
                            ' The exempt match needs the worker, the stripped concept key and the
                            ' SAT key. If several exempt rows match one row, that row is repeated
                            ' and its amount is summed once per match.
                            Sql.Append("LEFT JOIN #EXENTOP_NORBERIA ON #EXENTOP_NORBERIA.CLAVE_TRABAJADOR = #INVERTACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE_CONCEPTO = #INVERTACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NORBERIA.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                            ' The SAT description is joined LEFT, so a key missing from the
                            ' catalog still forms a group, with a NULL description.
                            Sql.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                            ' Here the entry's list holds SAT keys. Each Concepts value must be
                            ' non-blank, because a blank list leaves IN () empty and SQL Server
                            ' rejects the batch.
                            Sql.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #INVERTACUM.TIPO = 'P' ")
                            Sql.Append("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR,#INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO ,DBPERCDEDUSAT.DESCRIPCION ")

                            Sql.AppendLine("INSERT INTO #NOMINAEXENTO ")
                            ' The Nomina side repeats the same grouping against #EXENTOP_NOMINA.
                            Sql.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,DBPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO, SUM(ISNULL(#TRABACUM.IMPORTE,0)-ISNULL(#EXENTOP_NOMINA.IMPORTE,0)) AS GRAVADO,SUM(ISNULL(#EXENTOP_NOMINA.IMPORTE,0))AS EXENTO,SUM(ISNULL(#TRABACUM.IMPORTE,0)) AS IMPORTE FROM #TRABACUM ")
                            Sql.AppendLine("LEFT JOIN #EXENTOP_NOMINA ON #EXENTOP_NOMINA.CLAVE_TRABAJADOR = #TRABACUM.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE_CONCEPTO = #TRABACUM.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT  AND #EXENTOP_NOMINA.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT ")
                            Sql.AppendLine("LEFT JOIN DBPERCDEDUSAT ON DBPERCDEDUSAT.CLAVE = #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT  AND DBPERCDEDUSAT.TIPO = 'P'")
                            Sql.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #TRABACUM.TIPO = 'P' ")
                            Sql.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR,#TRABACUM.CLAVE_SAT,#TRABACUM.TIPO, DBPERCDEDUSAT.DESCRIPCION ")
                        Else
                            ' For non-P entries, only type D rows with a type D catalog entry
                            ' count, since the catalog join is INNER. GRAVADO and EXENTO are
                            ' written as 0.
                            Sql.AppendLine("INSERT INTO #INVERTEXENTO ")
                            Sql.AppendLine("SELECT #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#INVERTACUM.TIPO,0,0,SUM(#INVERTACUM.IMPORTE) FROM #INVERTACUM ")
                            Sql.AppendLine("INNER JOIN dbPERCDEDUSAT ON #INVERTACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                            Sql.AppendFormat("WHERE NOT #INVERTACUM.CLAVE_SAT IS NULL AND #INVERTACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #INVERTACUM.TIPO = 'D' ")
                            Sql.AppendLine("GROUP BY #INVERTACUM.CLAVE_TRABAJADOR, #INVERTACUM.CLAVE_SAT,#INVERTACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION ")

                            Sql.AppendLine("INSERT INTO #NOMINAEXENTO ")
                            Sql.AppendLine("SELECT #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, dbPERCDEDUSAT.DESCRIPCION,#TRABACUM.TIPO,0,0,SUM(#TRABACUM.IMPORTE) FROM #TRABACUM ")
                            Sql.AppendLine("INNER JOIN dbPERCDEDUSAT ON #TRABACUM.CLAVE_SAT COLLATE DATABASE_DEFAULT = dbPERCDEDUSAT.CLAVE AND  dbPERCDEDUSAT.TIPO = 'D'")
                            Sql.AppendFormat("WHERE NOT #TRABACUM.CLAVE_SAT IS NULL AND #TRABACUM.CLAVE_SAT IN ({0}) ", c.Value)
                            Sql.AppendLine("AND #TRABACUM.TIPO = 'D' ")
                            Sql.AppendLine("GROUP BY #TRABACUM.CLAVE_TRABAJADOR, #TRABACUM.CLAVE_SAT, #TRABACUM.TIPO, dbPERCDEDUSAT.DESCRIPCION")

                        End If

                    Next
                    ' The result starts from #INVERTEXENTO. Nomina-only rows still appear because
                    ' the cross-fill above gave them an Norberia row with amount 0. ISNULL turns a
                    ' missing Nomina partner into 0, so DIFERENCIA then equals the Norberia amount.
                    Sql.AppendLine("SELECT ISNULL(#INVERTEXENTO.CLAVE_TRABAJADOR,#NOMINAEXENTO.CLAVE_TRABAJADOR) AS CLAVE_TRABAJADOR,#INVERTEXENTO.CLAVE_SAT AS CLAVE_CONCEPTO,#INVERTEXENTO.DESCRIPCION ,#INVERTEXENTO.TIPO,ISNULL(#INVERTEXENTO.GRAVADO,0) as GRAVADO_NORBERIA, ISNULL(#INVERTEXENTO.EXENTO,0) AS EXENTO_NORBERIA, ISNULL(#INVERTEXENTO.IMPORTE,0) AS IMPORTE_NORBERIA,ISNULL(#NOMINAEXENTO.GRAVADO,0) AS GRAVADO_NOMINA, ISNULL(#NOMINAEXENTO.EXENTO,0) AS EXENTO_NOMINA , ISNULL(#NOMINAEXENTO.IMPORTE,0) AS IMPORTE_NOMINA, ISNULL(#INVERTEXENTO.IMPORTE,0)-ISNULL(#NOMINAEXENTO.IMPORTE,0) AS DIFERENCIA INTO #RES FROM #INVERTEXENTO ")
                    Sql.AppendLine("LEFT JOIN #NOMINAEXENTO ON #NOMINAEXENTO.CLAVE_TRABAJADOR = #INVERTEXENTO.CLAVE_TRABAJADOR AND #NOMINAEXENTO.CLAVE_SAT = #INVERTEXENTO.CLAVE_SAT  AND #INVERTEXENTO.TIPO = #NOMINAEXENTO.TIPO ")

                End If
                ' DISTINCT drops identical rows. Nombre joins three name parts of DBENC77 by
                ' worker key, and a NULL part or a missing worker leaves Nombre NULL under the
                ' default concatenation setting.
                Sql.Append(" SELECT DISTINCT #RES.*, DBENC77.txt91+' '+DBENC77.txt92+' '+DBENC77.txt93  as Nombre FROM #RES " & vbLf & "                           LEFT JOIN DBENC77 ON DBENC77.CVE107 = #RES.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")  ' ESTA CONSULTA SE HACE PESADA

                If Not String.IsNullOrWhiteSpace(Operation) AndAlso Not String.IsNullOrWhiteSpace(Value) Then
                    ' Operation and Value were validated at the top, so the filter text is an
                    ' operator and a plain number, for example WHERE DIFERENCIA > 100.
                    Sql.AppendFormat("WHERE DIFERENCIA {0} {1} ", Operation, Value)

                End If
                ' Sorting happens after the DIFERENCIA filter, ascending by worker and then by
                ' concept or SAT key.
                Sql.AppendLine(" ORDER BY CLAVE_TRABAJADOR ASC, CLAVE_CONCEPTO ASC ")
                ' The drops follow the result SELECT in the same batch; the BySat group also drops
                ' the exempt and grouping tables.
                Sql.AppendLine("DROP TABLE #INVERTACUM ")
                Sql.AppendLine("DROP TABLE #TRABACUM ")
                Sql.AppendLine("DROP TABLE #RES ")
                Sql.AppendLine("DROP TABLE #DET ")
                If BySat Then
                    Sql.AppendLine("DROP TABLE #EXENTOP_NORBERIA ")
                    Sql.AppendLine("DROP TABLE #EXENTOP_NOMINA ")
                    Sql.AppendLine("DROP TABLE #INVERTEXENTO ")
                    Sql.AppendLine("DROP TABLE #NOMINAEXENTO ")
                End If
                Dim cadena As String = Sql.ToString
                ' The whole script runs in one ExecuteDatatable call on the global system
                ' connection, not on ConnectionString.
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Sql.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                ' Only the message survives, with a method-name prefix.
                Throw New Exception(String.Format("ConfrontaInvertvsNomina:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Consulta Acumulados contables Nomina  Norberia  ver. acumulados Defaul.Xml
        ''' </summary>
        ''' <param name="NumEmpleado">Cve107 Numero de empleado</param>
        ''' <param name="Empresa">Nombre de la empresa</param>
        Public Function GetAcum(ByVal NumEmpleado As String, ByVal Empresa As String, ByVal Anio As Integer, ByVal Tipo As String) As DataTable
            ' Returns one worker's twelve month amounts per concept for a year, from the table
            ' chosen by Tipo, with the concept description and type from dbENC49.
            Try
                Dim sql As New StringBuilder
                sql.AppendLine("SELECT ")
                ' "NORBERIA" in any case selects the Norberia table; any other Tipo selects Nomina.
                ' Tipo must not be Nothing.
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "CLAVE_CONCEPTO")
                sql.AppendFormat("{0}.{1},", "dbENC49", "txt79")
                sql.AppendFormat("{0}.{1},", "dbENC49", "cve94")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Enero")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Febrero")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Marzo")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Abril")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Mayo")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Junio")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Julio")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Agosto")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Septiembre")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Octubre")
                sql.AppendFormat("{0}.{1},", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Noviembre")
                sql.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Diciembre")
                sql.AppendFormat("{0}.{1}, ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Tipo")
                ' Type C rows report 000 as their SAT key instead of their stored clave_sat. The
                ' catalog join below uses the same rule, so a C concept appears only if it is
                ' catalogued with REFERENCIA_SAT 000.
                sql.AppendFormat(" CASE WHEN {0}.TIPO = 'C' then '000' else {0}.{1} end as {1} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "clave_sat")
                sql.AppendFormat("FROM {0} ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina))
                ' This is an INNER join, so a row appears only when dbENC49 has its concept under
                ' the same type.
                sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4} = {2}.{5} ", "dbENC49", "cve93", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "CLAVE_CONCEPTO", "cve94", "Tipo")
                sql.AppendFormat(" and {0}.{2} = CASE WHEN {1}.TIPO = 'C' then '000' else  {1}.{3} end ", "dbENC49", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "REFERENCIA_SAT", "clave_sat")
                sql.AppendFormat("WHERE ")
                sql.AppendFormat("{0}.{1} > 0 AND ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "Num_Doc", 0)
                ' The worker key is escaped with SqlText before it is quoted.
                sql.AppendFormat("{0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "CLAVE_TRABAJADOR", SqlText(NumEmpleado))
                ' Anio is an Integer written inside quotes; SQL Server converts the literal when
                ' comparing it with anio.
                sql.AppendFormat("AND {0}.{1} = '{2}' ", IIf(Tipo.ToUpper.Equals("NORBERIA"), HeaderTableNameNorberia, HeaderTableNameNomina), "anio", Anio)
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Catch ex As Exception
                ' The caught exception itself is rethrown, with no prefix added.
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns the listed workers' Nomina amounts for a company and year, one row per concept.
        ''' Each row carries the concept's description and type, the company RFC and the worker's
        ''' RFC.
        ''' </summary>
        Public Function GetAcum(ByVal Empresa As String, ByVal Anio As Integer, ByVal NumTrab As String) As DataTable
            Try
                Dim Sql As New StringBuilder
                ' @RFC holds dbENC102.txt205 for the company key. It stays NULL when no row
                ' matches, and keeps one of the values when several match.
                Sql.AppendLine("DECLARE @RFC NVARCHAR(40) ")
                Sql.AppendFormat("SELECT @RFC = dbENC102.txt205 FROM DBENC102 WHERE cve153 = '{0}' ", SqlText(Empresa.Trim))
                Sql.AppendLine("CREATE TABLE #TMPTRAB(CLAVE_TRABAJADOR NVARCHAR(15)) ")
                Sql.AppendLine("INSERT INTO #TMPTRAB VALUES ")
                Dim cont As Integer = 0
                ' NumTrab is split on commas, and each key is trimmed and escaped. SQL Server
                ' allows at most 1000 rows in one INSERT ... VALUES, so cont counts rows in the
                ' current statement. A comma precedes rows 2 to 1000, and the next row starts a
                ' new INSERT without a comma. For 1001 keys that gives one INSERT of 1000 rows and
                ' one of 1 row.
                For Each Trab In NumTrab.Split(",")
                    If cont > 0 AndAlso cont <= 999 Then
                        Sql.AppendLine(",")
                    End If
                    If cont = 1000 Then
                        Sql.AppendLine("INSERT INTO #TMPTRAB VALUES ")
                        cont = 0
                    End If
                    ' An empty NumTrab still splits into one empty key, which inserts a single ''
                    ' row. A Nothing NumTrab or Empresa throws before any SQL is sent.
                    Sql.AppendFormat(" ('{0}') ", SqlText(Trab.ToString.Trim))
                    cont += 1
                Next
                ' Workers are kept only when dbENC77 has their key and its num75 points to a
                ' dbENC73 document. txt123 from that document becomes RFC_TRABAJADOR.
                Sql.AppendLine("SELECT #TMPTRAB.*, dbENC73.txt123 INTO #TMPTRAB1 FROM #TMPTRAB ")
                Sql.AppendLine("INNER JOIN dbENC77 ON dbENC77.cve107 = #TMPTRAB.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")
                Sql.AppendLine("INNER JOIN dbENC73 ON dbENC73.Num_Doc = dbENC77.num75  ")
                ' Copies the company's rows for the year from dbTrabAcum_M, named literally, for
                ' the kept workers, along with both RFCs.
                Sql.AppendFormat("SELECT P.CLAVE_CONCEPTO,P.CLAVE_TRABAJADOR,P.ANIO,P.Enero,P.Febrero,P.Marzo,P.Abril,P.Mayo, P.Junio, P.Julio,P.Agosto,P.Septiembre,P.Octubre,P.Noviembre,P.Diciembre,@RFC AS RFC_EMPRESA,P.clave_empresa,T.txt123 AS RFC_TRABAJADOR  ")
                Sql.AppendFormat("INTO  #ACUM_MONTOS  FROM  dbTrabAcum_M P ")
                Sql.AppendFormat("INNER JOIN #TMPTRAB1  T ON T.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT = P.CLAVE_TRABAJADOR ")
                Sql.AppendFormat("WHERE P.anio ={0} AND P.clave_empresa = '{1}'  ", Anio, SqlText(Empresa.Trim))

                ' Concept 51A is reported with type O; every other concept takes cve94 from
                ' dbENC49.
                Sql.AppendFormat("SELECT V.CLAVE_CONCEPTO,V.CLAVE_TRABAJADOR,V.ANIO,dbENC49.txt79 AS DESCRIPCION, CASE WHEN dbenc49.cve93 = '51A' then 'O' ELSE dbENC49.cve94 END AS TIPO,V.Enero,V.Febrero,V.Marzo,V.Abril,V.Mayo,V.Junio,V.Julio,V.Agosto,V.Septiembre,V.Octubre,V.Noviembre,V.Diciembre,V.RFC_EMPRESA,V.clave_empresa,V.RFC_TRABAJADOR,dbENC49.REFERENCIA_SAT  ")
                Sql.AppendFormat("FROM  #ACUM_MONTOS V ")
                ' The catalog is matched on concept key alone, so a key catalogued under several
                ' types yields one row per type.
                Sql.AppendFormat("INNER JOIN dbENC49 ON dbENC49.cve93 = V.CLAVE_CONCEPTO  ")
                ' Grouping on every selected column collapses identical rows, which acts as
                ' DISTINCT.
                Sql.AppendFormat("GROUP BY V.CLAVE_CONCEPTO,V.CLAVE_TRABAJADOR,V.ANIO, dbENC49.txt79,dbenc49.cve93,dbENC49.cve94,V.Enero,V.Febrero,V.Marzo,V.Abril,V.Mayo,V.Junio,V.Julio,V.Agosto,V.Septiembre,V.Octubre,V.Noviembre,V.Diciembre,V.RFC_EMPRESA,V.clave_empresa,V.RFC_TRABAJADOR,dbENC49.REFERENCIA_SAT  ")
                ' The temp tables are dropped after the result SELECT, in the same batch.
                Sql.AppendLine("DROP TABLE #TMPTRAB ")
                Sql.AppendLine("DROP TABLE #TMPTRAB1 ")

                Sql.AppendLine("DROP TABLE  #ACUM_MONTOS ")
                ' The finished script is written through CLS_FileAccess.WriteTextFile before it
                ' runs.
                LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteTextFile("rror.txt", Sql.ToString)
                ' Runs on this object's ConnectionString, not on the global connection.
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Sql.ToString, ConnectionString)
            Catch ex As Exception
                ' The exception is rethrown with its message only; the original is not attached.
                Throw New Exception(ex.Message)

            End Try

        End Function
        ''' <summary>
        ''' Returns Nomina amounts for the listed workers, company and year as five UNION ALL parts.
        ''' The parts are: regular concepts, EXEN concepts copied as they are, exempt concepts
        ''' renamed to EX keys, one summed ISPT row per worker, and one summed TARJ row per worker.
        ''' Months not named in Meses come out as 0.
        ''' </summary>
        Public Function GetAcumAnterioContabla(ByVal Empresa As String, ByVal Anio As Integer, ByVal NumTrab As String, ByVal Meses As String) As DataTable
            Try
                Dim Sql As New StringBuilder
                ' @RFC takes the company's txt205 from DBENC102 and is returned as EMPRESA in
                ' every part.
                Sql.AppendLine("DECLARE @RFC NVARCHAR(40) ")
                Sql.AppendFormat("SELECT @RFC = dbENC102.txt205 FROM DBENC102 WHERE cve153 = '{0}' ", SqlText(Empresa.Trim))
                Sql.AppendFormat("DECLARE  @QUERY NVARCHAR(MAX) ")
                Sql.AppendFormat(" CREATE TABLE #TMPCONCEPT (CLAVE_CONCEPTO NVARCHAR(50) COLLATE DATABASE_DEFAULT,CLAVE_TRABAJADOR NVARCHAR(10) COLLATE DATABASE_DEFAULT,ANIO NVARCHAR(10),DESCRIPCION NVARCHAR(100) COLLATE DATABASE_DEFAULT,TIPO NVARCHAR(20) COLLATE DATABASE_DEFAULT,Enero FLOAT,Febrero FLOAT,Marzo FLOAT,Abril FLOAT,Mayo FLOAT,Junio FLOAT,Julio  FLOAT,Agosto FLOAT,Septiembre  FLOAT,Octubre FLOAT,Noviembre  FLOAT,Diciembre FLOAT,EMPRESA NVARCHAR(50) COLLATE DATABASE_DEFAULT,RFC_TRABAJADOR NVARCHAR(50)COLLATE DATABASE_DEFAULT) ")
                Sql.AppendLine("CREATE TABLE #TMPTRAB(CLAVE_TRABAJADOR NVARCHAR(15)) ")
                Sql.AppendLine("INSERT INTO #TMPTRAB VALUES ")
                Dim cont As Integer = 0
                ' Worker keys are loaded in INSERT statements of at most 1000 rows each, as in the
                ' three-argument GetAcum.
                For Each Trab In NumTrab.Split(",")
                    If cont > 0 AndAlso cont <= 999 Then
                        Sql.AppendLine(",")
                    End If
                    If cont = 1000 Then
                        Sql.AppendLine("INSERT INTO #TMPTRAB VALUES ")
                        cont = 0
                    End If
                    Sql.AppendFormat(" ('{0}') ", SqlText(Trab.ToString.Trim))
                    cont += 1
                Next
                ' Only workers found in dbENC77 and linked to dbENC73 survive, and their txt123
                ' becomes RFC_TRABAJADOR in every part.
                Sql.AppendLine("SELECT #TMPTRAB.*, dbENC73.txt123 INTO #TMPTRAB1 FROM #TMPTRAB ")
                Sql.AppendLine("INNER JOIN dbENC77 ON dbENC77.cve107 = #TMPTRAB.CLAVE_TRABAJADOR COLLATE DATABASE_DEFAULT ")
                Sql.AppendLine("INNER JOIN dbENC73 ON dbENC73.Num_Doc = dbENC77.num75  ")

                Sql.AppendLine(" SELECT ")
                ' Concept keys are trimmed, left-padded with zeros and cut to three characters: 23
                ' becomes 023, 5 becomes 005, and 1234 becomes 234. MAX over a grouped column
                ' returns that column's own value.
                Sql.AppendFormat("RIGHT('0000' + Ltrim(Rtrim(MAX({0}.{1}))),3) as {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")

                Sql.AppendFormat("{0}.{1} AS DESCRIPCION,", "dbENC49", "txt79")
                Sql.AppendFormat("{0}.{1} AS TIPO,", "dbENC49", "cve94")
                ' Meses is tested by case-sensitive substring: "Enero,Marzo" selects those two
                ' months. Every other month becomes a constant 0 under the same column name, so
                ' all five parts keep the same column list.
                If Meses.Contains("Enero") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Enero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Enero")
                End If
                If Meses.Contains("Febrero") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Febrero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Febrero")
                End If
                If Meses.Contains("Marzo") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Marzo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Marzo")
                End If
                If Meses.Contains("Abril") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Abril")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Abril")
                End If
                If Meses.Contains("Mayo") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Mayo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Mayo")
                End If
                If Meses.Contains("Junio") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Junio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Junio")
                End If
                If Meses.Contains("Julio") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Julio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Julio")
                End If
                If Meses.Contains("Agosto") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Agosto")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Agosto")
                End If
                If Meses.Contains("Septiembre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Septiembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Septiembre")
                End If
                If Meses.Contains("Octubre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Octubre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Octubre")
                End If
                If Meses.Contains("Noviembre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Noviembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Noviembre")
                End If
                If Meses.Contains("Diciembre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Diciembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Diciembre")
                End If
                Sql.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")

                Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                ' This clause and several below name the table literally rather than through
                ' HeaderTableNameNomina.
                Sql.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
                ' Only cve93 is joined, so a concept catalogued under more than one type yields
                ' one row per type.
                Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
                Sql.AppendFormat("WHERE ")
                ' Anio is written inside quotes and converted by SQL Server for the comparison.
                Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
                Sql.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
                ' Only the exact key 51 is left out. The ISPT part below separately sums type D
                ' keys starting with 51, other than 51A.
                Sql.AppendFormat("AND NOT {0}.{1} = '{2}' ", HeaderTableNameNomina, "CLAVE_CONCEPTO", "51")
                ' Concepts catalogued with REFERENCIA_SAT 000 are left out of this part, and so
                ' are those with a NULL REFERENCIA_SAT, because the <> test is not true for NULL.
                Sql.AppendFormat("AND {0}.{1} <> '000' ", "dbENC49", "REFERENCIA_SAT")
                ' Grouping by every output column, months included, removes identical rows.
                Sql.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_CONCEPTO,dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO, dbENC49.txt79,dbENC49.cve94,dbTrabAcum_M.Enero,dbTrabAcum_M.Febrero,dbTrabAcum_M.Marzo,dbTrabAcum_M.Abril,dbTrabAcum_M.Mayo,dbTrabAcum_M.Junio,dbTrabAcum_M.Julio,dbTrabAcum_M.Agosto,dbTrabAcum_M.Septiembre,dbTrabAcum_M.Octubre,dbTrabAcum_M.Noviembre,dbTrabAcum_M.Diciembre,#TMPTRAB1.txt123 ")
                ' UNION ALL keeps duplicates and matches columns by position. Each part must
                ' therefore list the same number of columns in the same order, month columns
                ' included.
                Sql.Append("UNION ALL ")


                'Duplica exentos en concepto exento
                Sql.AppendLine(" SELECT ")
                ' This part copies the concept key unpadded, for rows whose catalog key is exactly
                ' EXEN.
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")

                Sql.AppendFormat("{0}.{1} AS DESCRIPCION,", "dbENC49", "txt79")
                Sql.AppendFormat("{0}.{1} AS TIPO,", "dbENC49", "cve94")

                If Meses.Contains("Enero") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Enero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Enero")
                End If
                If Meses.Contains("Febrero") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Febrero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Febrero")
                End If
                If Meses.Contains("Marzo") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Marzo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Marzo")
                End If
                If Meses.Contains("Abril") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Abril")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Abril")
                End If
                If Meses.Contains("Mayo") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Mayo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Mayo")
                End If
                If Meses.Contains("Junio") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Junio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Junio")
                End If
                If Meses.Contains("Julio") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Julio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Julio")
                End If
                If Meses.Contains("Agosto") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Agosto")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Agosto")
                End If
                If Meses.Contains("Septiembre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Septiembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Septiembre")
                End If
                If Meses.Contains("Octubre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Octubre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Octubre")
                End If
                If Meses.Contains("Noviembre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Noviembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Noviembre")
                End If
                If Meses.Contains("Diciembre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Diciembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Diciembre")
                End If

                Sql.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")
                Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                Sql.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
                Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
                Sql.AppendFormat("WHERE ")
                Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
                Sql.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
                ' UNION ALL does not remove repeats, so these rows also appear in the first part
                ' when their REFERENCIA_SAT is set and is not 000.
                Sql.AppendFormat("AND dbENC49.cve93 ='EXEN'  ", "dbENC49", "REFERENCIA_SAT")
                Sql.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_CONCEPTO,dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO, dbENC49.txt79,dbENC49.cve94,dbTrabAcum_M.Enero,dbTrabAcum_M.Febrero,dbTrabAcum_M.Marzo,dbTrabAcum_M.Abril,dbTrabAcum_M.Mayo,dbTrabAcum_M.Junio,dbTrabAcum_M.Julio,dbTrabAcum_M.Agosto,dbTrabAcum_M.Septiembre,dbTrabAcum_M.Octubre,dbTrabAcum_M.Noviembre,dbTrabAcum_M.Diciembre,#TMPTRAB1.txt123 ")

                Sql.Append("UNION ALL ")


                Sql.AppendLine(" SELECT ")
                ' Exempt concepts get a new key: the last three characters of the trimmed key,
                ' with every X turned into 0, prefixed with EX. EX023 stays EX023, a key ending in
                ' XX1 becomes EX001, and a result of EX049 is reported as EX045. A NULL key is
                ' treated as 001.
                Sql.AppendFormat("CASE WHEN concat('EX',REPLACE(RIGHT(Ltrim(Rtrim(isnull(dbTrabAcum_M.CLAVE_CONCEPTO, '001'))),3),'X',0))='EX049'THEN'EX045' Else " & vbCrLf & "                 concat('EX',REPLACE(RIGHT(Ltrim(Rtrim(isnull({0}.{1}, '001'))),3),'X',0)) END AS CLAVE_CONCEPTO,", HeaderTableNameNomina, "CLAVE_CONCEPTO")

                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")

                Sql.AppendFormat("{0}.{1} AS DESCRIPCION,", "dbENC49", "txt79")
                Sql.AppendFormat("{0}.{1} AS TIPO,", "dbENC49", "cve94")

                If Meses.Contains("Enero") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Enero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Enero")
                End If
                If Meses.Contains("Febrero") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Febrero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Febrero")
                End If
                If Meses.Contains("Marzo") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Marzo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Marzo")
                End If
                If Meses.Contains("Abril") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Abril")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Abril")
                End If
                If Meses.Contains("Mayo") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Mayo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Mayo")
                End If
                If Meses.Contains("Junio") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Junio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Junio")
                End If
                If Meses.Contains("Julio") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Julio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Julio")
                End If
                If Meses.Contains("Agosto") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Agosto")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Agosto")
                End If
                If Meses.Contains("Septiembre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Septiembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Septiembre")
                End If
                If Meses.Contains("Octubre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Octubre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Octubre")
                End If
                If Meses.Contains("Noviembre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Noviembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Noviembre")
                End If
                If Meses.Contains("Diciembre") Then
                    Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "Diciembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Diciembre")
                End If

                Sql.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")
                Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                Sql.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
                Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
                Sql.AppendFormat("WHERE ")
                Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
                Sql.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
                ' The pattern needs EX, any one character, and then a digit, as in EX023. EXEN has
                ' no digit, so it matches only the previous part.
                Sql.AppendFormat("AND dbENC49.cve93 like '%EX_[0-9]%'  ", "dbENC49", "REFERENCIA_SAT")


                Sql.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_CONCEPTO,dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO, dbENC49.txt79,dbENC49.cve94,dbTrabAcum_M.Enero,dbTrabAcum_M.Febrero,dbTrabAcum_M.Marzo,dbTrabAcum_M.Abril,dbTrabAcum_M.Mayo,dbTrabAcum_M.Junio,dbTrabAcum_M.Julio,dbTrabAcum_M.Agosto,dbTrabAcum_M.Septiembre,dbTrabAcum_M.Octubre,dbTrabAcum_M.Noviembre,dbTrabAcum_M.Diciembre,#TMPTRAB1.txt123 ")
                Sql.Append("UNION ALL ")

                Sql.AppendLine(" SELECT ")
                ' A single ISPT row per worker and year, keyed 051, sums the chosen months of
                ' every type D concept whose key starts with 51, except 51A.
                Sql.AppendFormat("'051' AS  CLAVE_CONCEPTO,")
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")

                Sql.AppendFormat("'ISPT' AS DESCRIPCION,")
                Sql.AppendFormat("{0}.{1} AS TIPO,", "dbENC49", "cve94") ' Cuando se cruce cve94 tiene que ser D o P

                If Meses.Contains("Enero") Then
                    ' Here the months are summed across the matching concepts, and an unchosen
                    ' month is still a constant 0.
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Enero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Enero")
                End If
                If Meses.Contains("Febrero") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Febrero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Febrero")
                End If
                If Meses.Contains("Marzo") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Marzo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Marzo")
                End If
                If Meses.Contains("Abril") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Abril")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Abril")
                End If
                If Meses.Contains("Mayo") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Mayo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Mayo")
                End If
                If Meses.Contains("Junio") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Junio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Junio")
                End If
                If Meses.Contains("Julio") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Julio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Julio")
                End If
                If Meses.Contains("Agosto") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Agosto")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Agosto")
                End If
                If Meses.Contains("Septiembre") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Septiembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Septiembre")
                End If
                If Meses.Contains("Octubre") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Octubre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Octubre")
                End If
                If Meses.Contains("Noviembre") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Noviembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Noviembre")
                End If
                If Meses.Contains("Diciembre") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Diciembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Diciembre")
                End If

                Sql.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")
                Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                Sql.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
                Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
                Sql.AppendFormat("WHERE ")
                Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
                Sql.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
                Sql.AppendFormat("AND dbTrabAcum_M.CLAVE_CONCEPTO LIKE '51%' AND  NOT dbTrabAcum_M.CLAVE_CONCEPTO='51A' AND dbENC49.cve94='D'  ")
                ' The type is fixed to D, so grouping by worker, year, type and worker RFC gives
                ' one row per worker and year.
                Sql.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO,dbENC49.cve94,#TMPTRAB1.txt123 ")

                Sql.Append("UNION ALL ")

                'TOTA
                Sql.AppendLine(" SELECT ")
                ' One TARJ row per worker and year, with type C, sums the chosen months of
                ' concepts TARJ and TOTA together: TARJ 100 and TOTA 50 in January give 150.
                Sql.AppendFormat("'TARJ' as {1},", HeaderTableNameNomina, "CLAVE_CONCEPTO")
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "CLAVE_TRABAJADOR")
                Sql.AppendFormat("{0}.{1},", HeaderTableNameNomina, "ANIO")

                Sql.AppendFormat("'PAGO EN ELECTRONICO'  AS DESCRIPCION, ")
                Sql.AppendFormat("'C' AS TIPO,")
                If Meses.Contains("Enero") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Enero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Enero")
                End If
                If Meses.Contains("Febrero") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Febrero")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Febrero")
                End If
                If Meses.Contains("Marzo") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Marzo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Marzo")
                End If
                If Meses.Contains("Abril") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Abril")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Abril")
                End If
                If Meses.Contains("Mayo") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Mayo")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Mayo")
                End If
                If Meses.Contains("Junio") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Junio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Junio")
                End If
                If Meses.Contains("Julio") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Julio")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Julio")
                End If
                If Meses.Contains("Agosto") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Agosto")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Agosto")
                End If
                If Meses.Contains("Septiembre") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Septiembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Septiembre")
                End If
                If Meses.Contains("Octubre") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Octubre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Octubre")
                End If
                If Meses.Contains("Noviembre") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Noviembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Noviembre")
                End If
                If Meses.Contains("Diciembre") Then
                    Sql.AppendFormat("SUM({0}.{1}) AS {1},", HeaderTableNameNomina, "Diciembre")
                Else
                    Sql.AppendFormat(" 0 as {0},", "Diciembre")
                End If

                Sql.AppendLine(" @RFC AS EMPRESA,#TMPTRAB1.txt123 AS RFC_TRABAJADOR ")
                Sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                Sql.AppendLine("INNER JOIN #TMPTRAB1 ON #TMPTRAB1.CLAVE_TRABAJADOR  COLLATE DATABASE_DEFAULT = dbTRABACUM_M.CLAVE_TRABAJADOR")
                Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "dbENC49", "cve93", HeaderTableNameNomina, "CLAVE_CONCEPTO", "cve94", "Tipo")
                Sql.AppendFormat("WHERE ")
                Sql.AppendFormat("{0}.{1} = '{2}' ", HeaderTableNameNomina, "anio", Anio)
                Sql.AppendFormat("AND dbTRABACUM_M.clave_empresa = '{0}' ", SqlText(Empresa.Trim))
                Sql.AppendFormat("AND (dbENC49.cve93 = 'TARJ' OR dbENC49.cve93 = 'TOTA') ")
                ' No type column is grouped, so TARJ and TOTA rows of any type fall into the same
                ' sum.
                Sql.AppendLine(" GROUP BY dbTrabAcum_M.CLAVE_TRABAJADOR,dbTrabAcum_M.ANIO,#TMPTRAB1.txt123 ")


                ' The temp tables are dropped after the union, in the same batch.
                Sql.AppendLine("DROP TABLE #TMPTRAB ")
                Sql.AppendLine("DROP TABLE #TMPTRAB1 ")

                ' As in GetAcum, the finished script is written through
                ' CLS_FileAccess.WriteTextFile before it runs.
                LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteTextFile("rror.txt", Sql.ToString)
                ' There is no ORDER BY, so the row order across the five parts is up to SQL
                ' Server. The call uses this object's ConnectionString.
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Sql.ToString, ConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Impoacumt.xml Coonsulta los NumTrab captura acumulados mensual  Defaul.Xml
        ''' </summary>
        ''' <param name="Business">Clave de la empresa</param>
        Public Function GetNumTrab(ByVal Business As String, ByVal Anio As String) As DataTable
            ' Returns each worker key that has Nomina rows for the company and year, once each, in
            ' ascending order. Anio must parse as an integer, or the call throws.
            Try
                Dim sql As New StringBuilder
                sql.AppendLine("SELECT ")
                sql.AppendFormat("{0} ", "CLAVE_TRABAJADOR")
                sql.AppendFormat("FROM {0} ", HeaderTableNameNomina)
                sql.AppendLine("WHERE ")
                sql.AppendFormat("{0} = '{1}' ", "clave_empresa", SqlText(Business))
                sql.AppendFormat("AND {0} = {1} ", "anio", SqlInteger(Anio))
                sql.AppendFormat("group by {0} ", "CLAVE_TRABAJADOR")
                sql.AppendFormat("Order by {0}", "CLAVE_TRABAJADOR")
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql.ToString, ConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
        Public Function GetYears(ByVal ClaveEmpresa As String) As DataTable
            Try
                Dim Sql As New StringBuilder
                ' Returns each year with its number of Nomina rows for the company, newest first;
                ' the count column has no alias.
                Sql.AppendFormat("SELECT {0}.{1} AS Anio,COUNT({0}.{1}) FROM {0} ", HeaderTableNameNomina, "anio")
                Sql.AppendFormat("WHERE {0}.{1}='{2}' ", HeaderTableNameNomina, "clave_empresa", SqlText(ClaveEmpresa))
                Sql.AppendFormat("GROUP BY {0}.{1} ", HeaderTableNameNomina, "anio")
                Sql.AppendFormat("ORDER BY {0}.{1} DESC ", HeaderTableNameNomina, "anio")
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Sql.ToString, ConnectionString)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Public Function aGRUP_SAT(CLAVE_EMPRESA As String, ANIO As Integer, MES As String, Concepts As Dictionary(Of String, String), Optional OPERACION As String = "", Optional VAL As String = "") As DataTable
            ' Fills the AGRUP_SAT resource template by plain text replacement of @-delimited
            ' placeholders and runs it on the global system connection.
            Try
                MES = SqlColumnName(MES)
                Concepts = SqlConcepts(Concepts)
                ' Only OPERACION is tested, so a non-blank operator needs a numeric VAL: an empty
                ' VAL throws in SqlNumber, and the catch wraps the error.
                If Not String.IsNullOrWhiteSpace(OPERACION) Then
                    OPERACION = SqlOperator(OPERACION)
                    VAL = SqlNumber(VAL)
                End If
                Dim cTIPO As String = String.Empty
                Dim sConcepts As String = String.Empty
                ' The loop keeps only the last entry, so the template sees one type and one list.
                ' With several entries the earlier ones are ignored, and an empty dictionary
                ' leaves both strings empty.
                For Each c In Concepts
                    cTIPO = c.Key
                    sConcepts = c.Value
                Next
                Dim SQL As String = My.Resources.AGRUP_SAT
                ' @EM@ becomes the quoted, escaped company key, and @AN@ the year as digits.
                SQL = SQL.Replace("@EM@", String.Format("'{0}'", SqlText(CLAVE_EMPRESA)))
                SQL = SQL.Replace("@AN@", ANIO)
                ' The type key goes in quotes; SqlConcepts has already escaped it.
                SQL = SQL.Replace("@TIP@", String.Format("'{0}'", cTIPO))
                SQL = SQL.Replace("@MES@", String.Format("{0}", MES))
                ' This placeholder receives a whole WHERE clause on #RETURN.CLAVE_CONCEPTO; for
                ' example, the list 23,78 gives WHERE #RETURN.CLAVE_CONCEPTO IN(23,78).
                SQL = SQL.Replace("@CONCEPTO@", String.Format(" WHERE #RETURN.CLAVE_CONCEPTO IN({0})", sConcepts))
                If Not String.IsNullOrWhiteSpace(OPERACION) Then
                    ' The condition begins with AND, for example AND DIFERENCIA >= 100.
                    SQL = SQL.Replace("@CONDICION@", String.Format(" AND DIFERENCIA {0} {1} ", OPERACION, VAL))
                Else
                    ' Formatting an empty string yields an empty string, so the placeholder simply
                    ' disappears.
                    SQL = SQL.Replace("@CONDICION@", String.Format("", OPERACION, VAL))
                End If

                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                ' The message is prefixed with aGRUP_SAT, and the original exception is not
                ' attached.
                Throw New Exception("aGRUP_SAT : " & ex.Message)
            End Try
        End Function

        Public Function ConfrontaNomina(ByVal Empresa As String, ByVal Anio As String, ByVal Mes As String, ByVal Concepts As Dictionary(Of String, String), ByVal xclaveSat As Boolean, Optional ByVal Operation As String = "", Optional ByVal Value As String = "") As DataTable
            ' Applies the same checks as aGRUP_SAT, plus parsing Anio as an integer. The template
            ' comes from ConfrontaNOMINAXCLAVESAT when xclaveSat is set and from ConfrontaNOMINA
            ' otherwise, and the same replacements are applied to either one.
            Try
                Anio = SqlInteger(Anio)
                Mes = SqlColumnName(Mes)
                Concepts = SqlConcepts(Concepts)
                ' As in aGRUP_SAT, a non-blank Operation with a blank Value throws in SqlNumber.
                If Not String.IsNullOrWhiteSpace(Operation) Then
                    Operation = SqlOperator(Operation)
                    Value = SqlNumber(Value)
                End If
                Dim cTIPO As String = String.Empty
                Dim sConcepts As String = String.Empty
                ' Only the last dictionary entry is used.
                For Each c In Concepts
                    cTIPO = c.Key
                    sConcepts = c.Value
                Next
                Dim SQL As String = String.Empty
                If xclaveSat Then
                    SQL = My.Resources.ConfrontaNOMINAXCLAVESAT
                Else
                    SQL = My.Resources.ConfrontaNOMINA
                End If
                ' Replace is plain, case-sensitive text substitution, so each placeholder is
                ' replaced wherever its exact text occurs in the template.
                SQL = SQL.Replace("@EMPRESA", String.Format("'{0}'", SqlText(Empresa)))
                SQL = SQL.Replace("@PERIODO", Anio)
                SQL = SQL.Replace("@TIPO", String.Format("'{0}'", cTIPO))
                SQL = SQL.Replace("@NMES", String.Format("{0}", Mes))
                ' @NCONCEPTOS receives the bare list, with no IN or parentheses added. aGRUP_SAT,
                ' by contrast, inserts a full WHERE clause.
                SQL = SQL.Replace("@NCONCEPTOS", sConcepts)

                If Not String.IsNullOrWhiteSpace(Operation) Then
                    SQL = SQL.Replace("@NCONDICION", String.Format(" WHERE ISNULL(I.IMPORTE,0) - ISNULL(N.IMPORTE,0) {0} {1} ", Operation, Value))
                Else
                    SQL = SQL.Replace("@NCONDICION", "")
                End If

                ' Runs on the global system connection, not on ConnectionString.
                Return LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception("aGRUP_SAT : " & ex.Message)
            End Try
        End Function
#End Region

    End Class
End Namespace
