' Reads and writes concept records kept in a book-based store. Lookups run raw SQL against the
' book's header table through SqlHelper.ExecuteDatatable. Inserts and updates instead send a list
' of column, value and field-type entries to Functions.InsertinBook and Functions.UpdateinBook,
' keyed by BookName. Three GetEntityObject overloads fetch one record by document number, one
' record by its key column cve93, or a key/description table of all records; GetConceptosByTipo
' returns a filtered, display-ready table. The record id links the write paths: Insert returns it,
' and Update reads it from EntityObject.Id to find the row to rewrite. The class keeps no state
' other than its constants, and every method reports failure by rethrowing a plain Exception with
' a prefixed message.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
''' <summary>
''' Each method opens its own query with SystemConnectionString and shares nothing with the others,
''' so instances can be created per call and methods called in any order. BookName is the key the
''' other methods pass to the book Functions; HeaderTableName is read only by GetConceptosByTipo.
''' </summary>
Public Class CLS_ConceptosDAL
    ' Identificador del libro
    Public Const BookName As String = "Conceptos"

    ' Identificador del conjunto
    Public Const SubSetName As String = "SubSet-Conceptos"

    ' Nombre de la tabla del encabezado
    Public Const HeaderTableName As String = "dbENC49"

    ' Nombre de la tabla de detalle
    Public Const DetailTableName As String = "dbDET49"

    ''' <summary>
    ''' Obtiene un objeto de la base
    ''' </summary>
    ''' <returns>Devuelve un objeto de la base</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ConceptosInfo
        ' Looks up a single concept by its document number. Id is an Integer, so it goes straight
        ' into the WHERE clause without quotes; for Id 15 the query ends "where Num_doc = 15".
        Try

            ' The physical header table is resolved from BookName at run time rather than taken
            ' from HeaderTableName, so this query follows whatever table the book is mapped to.
            Dim headerTable As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, SystemConnectionString)
            Dim sql As String = String.Format("Select * " & _
                                              "from {0} " & _
                                              "where Num_doc = {1}", _
                                                headerTable, Id)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(sql, SystemConnectionString)
            ' The object is created before the row check, so a missing document yields an empty
            ' CLS_ConceptosInfo rather than Nothing; callers detect "not found" from its unset
            ' fields.
            Dim EntityObject As New CLS_ConceptosInfo()
            If Not dt Is Nothing Then
                ' Only the first row is read; any further rows are ignored.
                If dt.Rows.Count > 0 Then
                    ' IIf evaluates both branches and returns Object, so each DBNull column
                    ' becomes "" and any other value is assigned through late-bound conversion to
                    ' the property type. Only these eight columns are copied; the other properties
                    ' that Insert and Update write are not set by this method.
                    EntityObject.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                    EntityObject.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt79")), "", dt.Rows(0)("txt79"))
                    EntityObject.Concepto1 = IIf(IsDBNull(dt.Rows(0)("txt80")), "", dt.Rows(0)("txt80"))
                    EntityObject.Concepto2 = IIf(IsDBNull(dt.Rows(0)("txt81")), "", dt.Rows(0)("txt81"))
                    EntityObject.Concepto3 = IIf(IsDBNull(dt.Rows(0)("txt82")), "", dt.Rows(0)("txt82"))
                    EntityObject.Clave = IIf(IsDBNull(dt.Rows(0)("cve93")), "", dt.Rows(0)("cve93"))
                    EntityObject.TipoConcepto = IIf(IsDBNull(dt.Rows(0)("cve94")), "", dt.Rows(0)("cve94"))
                    EntityObject.Vigente = IIf(IsDBNull(dt.Rows(0)("cve95")), "", dt.Rows(0)("cve95"))
                End If
            End If
            Return EntityObject
        Catch ex As Exception
            ' Every method here handles failure the same way: the message is prefixed with the
            ' class and method name, echoed to the console and rethrown as a plain Exception.
            ' Callers see only the message text, since the original exception is not attached as
            ' InnerException.
            Dim msg As String = String.Format("CLS_ConceptosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene un objeto de la base
    ''' </summary>
    ''' <returns>Devuelve un objeto de la base</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetEntityObject(ByVal Clave As String) As CLS_ConceptosInfo
        ' Looks up a concept by its key column cve93, skipping rows whose num_doc is not positive.
        Try
            Dim headerTable As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, SystemConnectionString)
            ' Clave is placed inside quotes, so every single quote in it is doubled first; for
            ' Clave O'K the condition becomes cve93 = 'O''K'.
            Dim sql As String = String.Format("Select * " & _
                                              "from {0} " & _
                                              "where num_doc > 0 and cve93 = '{1}'", _
                                                headerTable, Replace(Clave, "'", "''"))
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(sql, SystemConnectionString)
            ' As in the lookup by number, no match returns an empty object, not Nothing.
            Dim EntityObject As New CLS_ConceptosInfo()
            If Not dt Is Nothing Then
                ' The query has no ORDER BY, so if several rows share the same key, the one copied
                ' is whichever the database returns first.
                If dt.Rows.Count > 0 Then
                    ' Same eight-column mapping as the lookup by number; a change to the columns
                    ' read must be made in both overloads.
                    EntityObject.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                    EntityObject.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt79")), "", dt.Rows(0)("txt79"))
                    EntityObject.Concepto1 = IIf(IsDBNull(dt.Rows(0)("txt80")), "", dt.Rows(0)("txt80"))
                    EntityObject.Concepto2 = IIf(IsDBNull(dt.Rows(0)("txt81")), "", dt.Rows(0)("txt81"))
                    EntityObject.Concepto3 = IIf(IsDBNull(dt.Rows(0)("txt82")), "", dt.Rows(0)("txt82"))
                    EntityObject.Clave = IIf(IsDBNull(dt.Rows(0)("cve93")), "", dt.Rows(0)("cve93"))
                    EntityObject.TipoConcepto = IIf(IsDBNull(dt.Rows(0)("cve94")), "", dt.Rows(0)("cve94"))
                    EntityObject.Vigente = IIf(IsDBNull(dt.Rows(0)("cve95")), "", dt.Rows(0)("cve95"))
                End If
            End If
            Return EntityObject
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene la lista de claves y descripciones de la base
    ''' </summary>
    ''' <returns>Devuelve una tabla con las claves y descripciones</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetEntityObject() As DataTable
        ' Returns key/description pairs for every concept with a positive num_doc, as a DataTable
        ' rather than as entity objects.
        Try
            Dim headerTable As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, SystemConnectionString)
            ' The column names are passed as format arguments {1} and {2}, so the result columns
            ' are aliased Clave and Descripcion. ORDER BY uses that alias, which sorts rows by
            ' cve93.
            Dim sql As String = String.Format("Select {1} as Clave, {2} as Descripcion " & _
                                              "from {0} " & _
                                              "where num_doc > 0 " & _
                                              "order by clave ", _
                                                headerTable, "cve93", "txt79")
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(sql, SystemConnectionString)
            ' The table from SqlHelper is returned unchanged, with no check for Nothing or for an
            ' empty result.
            Return dt
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Agrega un registro en la base de datos              
    ''' </summary>
    ''' <param name="EntityObject">Objeto de la clase a agregar</param>
    ''' <returns>Identificador del registro agregado</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function Insert(ByVal EntityObject As CLS_ConceptosInfo) As Integer
        ' Builds the column list for a new concept and hands it to the book layer, which creates
        ' the record and returns its id.
        Try
            ' A Nothing argument raises an exception here, which the Catch below rewraps, so the
            ' caller sees it with the "CLS_ConceptosDAL.Insert:" prefix.
            If Not (EntityObject Is Nothing) Then
                With EntityObject
                    Dim fieldbook As New List(Of CLS_FieldValues)
                    ' Inside this block each dot reference resolves to EntityObject, the target of
                    ' the innermost With.
                    With EntityObject
                        ' Each entry pairs a column name, the property value and a FieldType (txt,
                        ' cve or num) that tells the book layer how to treat the value. For coded
                        ' columns the prefix matches the type, but named columns such as
                        ' APLICA_FINIQUITO and RENGLONDEM are sent as num.
                        fieldbook.Add(New CLS_FieldValues("txt79", .Descripcion, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("txt80", .Concepto1, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("txt81", .Concepto2, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("txt82", .Concepto3, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("cve93", .Clave, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve94", .TipoConcepto, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve95", .Vigente, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve96", .Volumen, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve97", .Frecuencia, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve98", .Impresion, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve99", .CalculoISPT, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve100", .CuentaAbono, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve101", .CuentaCargo, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("num62", .CantExentaPesos, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("num63", .CantExentaSalMin, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("num64", .OrdenCalculo, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("txt509", .Variabilidad, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("cve338", .AplicaParaFiniquito, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve344", .AplicaParaSaldos, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve345", .Resta, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("txt571", .TipoCaptura, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("num340", .OrdenImpresion, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("cve350", .Totaliza, ModEnums.FieldType.cve))
                        ' From here on, the columns use plain names rather than the coded
                        ' txt/cve/num names, and their types must be set by hand.
                        fieldbook.Add(New CLS_FieldValues("APLICA_FINIQUITO", .APLICA_FINIQUITO, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("RENGLONDEM", .RENGLONDEM, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("RUBRODEM", .RUBRODEM, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("EGPGrupo", .EGPGrupo, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("GTOAUSE", .GTOAUSE, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("APLICA_PSN", .APLICA_PSN, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REF_CRUZADA", .REF_CRUZADA, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("CAPTURAS_CEROS", .CAPTURAS_CEROS, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("APLICA_IETU", .APLICA_IETU, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REFERENCIA_SAT", .REFERENCIA_SAT, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("APLICA_POLIZA", .APLICA_POLIZA, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_nomina", .aplicar_nomina, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_ptu", .aplicar_ptu, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_aguinaldo", .aplicar_aguinaldo, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_fondoahorro", .aplicar_fondoahorro, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_especial", .aplicar_especial, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("criterio_calculo", .criterio_calculo, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REC_NOM", .REC_NOM, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REC_PA", .REC_PA, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REC_SIN", .REC_SIN, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("CATEGORIA", .CATEGORIA, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("APLICA_DEPTO", .APLICA_DEPTO, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("AUXILIAR1", .AUXILIAR1, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("AUXILIAR2", .AUXILIAR2, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("DESGLOZAR", .DESGLOZAR, ModEnums.FieldType.txt))
                    End With

                    'Agrega los registros de editor
                    Dim Id As Integer = Functions.InsertinBook(BookName, fieldbook, Nothing, SystemConnectionString)

                    ' The id from InsertinBook is passed through as is; Update later needs it in
                    ' EntityObject.Id to reach the same record.
                    Return Id
                End With
            Else
                Throw New Exception("No recibí el parámetro de .")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            ' Validation and database errors alike end up here, so every failure of Insert
            ' surfaces with the same prefix.
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Actualiza un registro en la base de datos
    ''' </summary>
    ''' <param name="EntityObject">Objeto de la clase a actualizar</param>
    ''' <returns>Número de registros afectados</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function Update(ByVal EntityObject As CLS_ConceptosInfo) As Integer
        ' Rewrites the concept identified by EntityObject.Id with every column in the list, the
        ' same set that Insert writes.
        Try
            If Not (EntityObject Is Nothing) Then
                With EntityObject
                    Dim fieldbook As New List(Of CLS_FieldValues)

                    ' This list mirrors Insert entry for entry. A column added to one and not the
                    ' other makes new and edited records store different sets of fields.
                    With EntityObject
                        fieldbook.Add(New CLS_FieldValues("txt79", .Descripcion, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("txt80", .Concepto1, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("txt81", .Concepto2, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("txt82", .Concepto3, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("cve93", .Clave, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve94", .TipoConcepto, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve95", .Vigente, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve96", .Volumen, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve97", .Frecuencia, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve98", .Impresion, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve99", .CalculoISPT, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve100", .CuentaAbono, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve101", .CuentaCargo, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("num62", .CantExentaPesos, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("num63", .CantExentaSalMin, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("num64", .OrdenCalculo, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("txt509", .Variabilidad, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("cve338", .AplicaParaFiniquito, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve344", .AplicaParaSaldos, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("cve345", .Resta, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("txt571", .TipoCaptura, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("num340", .OrdenImpresion, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("cve350", .Totaliza, ModEnums.FieldType.cve))
                        fieldbook.Add(New CLS_FieldValues("APLICA_FINIQUITO", .APLICA_FINIQUITO, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("RENGLONDEM", .RENGLONDEM, ModEnums.FieldType.num))
                        fieldbook.Add(New CLS_FieldValues("RUBRODEM", .RUBRODEM, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("EGPGrupo", .EGPGrupo, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("GTOAUSE", .GTOAUSE, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("APLICA_PSN", .APLICA_PSN, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REF_CRUZADA", .REF_CRUZADA, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("CAPTURAS_CEROS", .CAPTURAS_CEROS, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("APLICA_IETU", .APLICA_IETU, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REFERENCIA_SAT", .REFERENCIA_SAT, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("APLICA_POLIZA", .APLICA_POLIZA, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_nomina", .aplicar_nomina, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_ptu", .aplicar_ptu, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_aguinaldo", .aplicar_aguinaldo, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_fondoahorro", .aplicar_fondoahorro, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("aplicar_especial", .aplicar_especial, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("criterio_calculo", .criterio_calculo, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REC_NOM", .REC_NOM, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REC_PA", .REC_PA, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("REC_SIN", .REC_SIN, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("CATEGORIA", .CATEGORIA, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("APLICA_DEPTO", .APLICA_DEPTO, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("AUXILIAR1", .AUXILIAR1, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("AUXILIAR2", .AUXILIAR2, ModEnums.FieldType.txt))
                        fieldbook.Add(New CLS_FieldValues("DESGLOZAR", .DESGLOZAR, ModEnums.FieldType.txt))
                    End With

                    ' After the inner With ends, .Id refers to the outer With, which is the same
                    ' EntityObject; the result of UpdateinBook is returned unchanged.
                    Return Functions.UpdateinBook(BookName, fieldbook, Nothing, .Id, SystemConnectionString)
                End With
            Else
                ' As in Insert, this error is caught by the Catch below and comes back with the
                ' "CLS_ConceptosDAL.Update:" prefix.
                Throw New Exception("No recibí el parámetro de .")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ConceptosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene un conjunto de objetos de la base
    ''' </summary>
    ''' <returns>Devuelve un conjunto de objetos de la base</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetConceptosByTipo(ByVal TIPO As String) As DataTable

        ' Lists concepts as a DataTable, optionally narrowed to one value of cve94, with extra
        ' computed columns for display labels and combined keys.
        Try

            'Genera el query
            Dim sb As New StringBuilder
            ' The fragments are joined with no separators beyond the commas and trailing spaces
            ' they carry, so each one must end with "," or " " to keep SQL tokens apart. Only
            ' SELECT and WHERE are followed by a line break.
            sb.AppendLine("SELECT ")
            sb.AppendFormat("{0} AS CLAVE_CONCEPTO,", "cve93")
            sb.AppendFormat("{0} AS DESCRIPCION,", "txt79")
            sb.AppendFormat("{0} AS concepto_pdc,", "cve94")
            ' Builds a display label from key and description; for cve93 "5 " and txt79 "Sueldo"
            ' the result is "5 - Sueldo". CONVERT to nvarchar(10) cuts any key longer than ten
            ' characters.
            sb.AppendFormat("RTRIM (CONVERT (nvarchar (10),{0})) + ' - ' + RTRIM ({1}) AS clave_nombre, ", "cve93", "txt79")
            ' Joins the key and cve94 with an underscore, so "5" and "P" give "5_P". Under SQL
            ' Server's default null handling, a NULL in either column makes CLAVE_TIPO NULL.
            sb.AppendFormat("{0}+'_'+{1} AS CLAVE_TIPO ", "cve93", "cve94")
            ' Unlike the other lookups, this query reads the constant HeaderTableName instead of
            ' resolving the table from BookName.
            sb.AppendFormat("FROM {0} ", HeaderTableName)
            sb.AppendLine("WHERE ")
            ' Rows whose cve93 is '60' are always excluded, whether or not TIPO is given.
            sb.AppendFormat("{0} <> '60' ", "cve93")

            ' A Nothing, empty or whitespace-only TIPO adds no filter, so all concepts except key
            ' '60' are returned.
            If Not String.IsNullOrWhiteSpace(TIPO) Then
                ' TIPO goes inside quotes, so each single quote in it is doubled before it is
                ' appended.
                sb.AppendFormat("AND {0}='{1}' ", "cve94", TIPO.Replace("'", "''"))
            End If

            ' ORDER BY is appended after the optional filter so it stays the last clause in both
            ' forms of the query.
            sb.AppendFormat("ORDER BY {0} ASC ", "cve93")

            'Regresa el resultado del query
            Return SqlHelper.ExecuteDatatable(sb.ToString, SystemConnectionString)


        Catch ex As Exception
            ' The prefix here names CLS_CatalogoConceptosDAL, not this class, so searches of
            ' console output for this method's failures must use that text.
            Dim msg As String = String.Format("CLS_CatalogoConceptosDAL.GetConceptosByTipo: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

End Class
End Namespace
