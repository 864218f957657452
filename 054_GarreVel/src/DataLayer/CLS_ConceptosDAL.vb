' Reads and writes rows of the concepts table through a book-based data layer, with every call
' going to CONFIG.SystemConnectionString. The lookups by Id or Clave and the key/description list
' ask Functions.GetHeaderTableName for the table behind BookName at run time, while
' GetConceptosByTipo queries the fixed HeaderTableName constant. Insert and Update build the same
' ordered list of column, value and field-type triples from a CLS_ConceptosInfo and hand it to
' Functions.InsertinBook or Functions.UpdateinBook. The class keeps no state of its own beyond
' constants. Every method logs a failure to the console and throws a new plain Exception whose
' message is the method name followed by the original message.
Imports System.Text
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Namespace DataLayer
''' <summary>
''' Instances hold no fields, so a fresh instance per call behaves the same as a shared one.
''' </summary>
Public Class CLS_ConceptosDAL
    '***************************************************************
    '*** Descripción: La clase CLS_ConceptosDAL es la clase DAL para la tabla Conceptos 
    '***              en SQLSERVER, y proporciona métodos para realizar operaciones de 
    '***              inserción, actualización y obtención de registros de la misma.
    '*** Propiedades:
    '***     BookName: Libro en el cual se buscará la tabla
    '***     HeaderTableName: Nombre de la tabla de encabezado del libro.
    Public Const BookName As String = "Conceptos"
    Public Const SubSetName As String = "SubSet-Conceptos"

    ''' <summary>
    ''' Only GetConceptosByTipo reads this constant directly; the other queries ask
    ''' Functions.GetHeaderTableName for the table behind BookName instead.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC49"
    Public Const DetailTableName As String = "dbDET49"

    ''' <summary>
    ''' Looks up one record by its num_doc and maps only the first row returned; when nothing
    ''' matches it still returns a new, unfilled CLS_ConceptosInfo rather than Nothing.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_ConceptosInfo
        Try

            ' The table name is resolved again on every call, so each lookup costs one extra round
            ' trip before the real query.
            Dim TableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

            ' Id is an Integer, so the formatted text can only hold digits and a sign; for
            ' example, 15 gives "where Num_doc = 15".
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where Num_doc = {1}", TableName, Id), CONFIG.SystemConnectionString)
            Dim entityObject As New CLS_ConceptosInfo
            ' A miss leaves every property at its default, so callers detect "not found" by
            ' inspecting the returned object, not by checking for Nothing.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                'Aquí va el mapeo de DataTable a EntityObject
                entityObject.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                ' Each NULL column becomes an empty string before assignment, so the property's
                ' type decides how "" is converted; IIf evaluates both branches, so the row value
                ' is read even when it is DBNull.
                entityObject.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt79")), "", dt.Rows(0)("txt79"))
                entityObject.Concepto1 = IIf(IsDBNull(dt.Rows(0)("txt80")), "", dt.Rows(0)("txt80"))
                entityObject.Concepto2 = IIf(IsDBNull(dt.Rows(0)("txt81")), "", dt.Rows(0)("txt81"))
                entityObject.Concepto3 = IIf(IsDBNull(dt.Rows(0)("txt82")), "", dt.Rows(0)("txt82"))
                entityObject.Clave = IIf(IsDBNull(dt.Rows(0)("cve93")), "", dt.Rows(0)("cve93"))
                entityObject.TipoConcepto = IIf(IsDBNull(dt.Rows(0)("cve94")), "", dt.Rows(0)("cve94"))
                ' Only these eight columns are read back, while Insert and Update write many more;
                ' properties such as Volumen or Frecuencia stay unset here, and passing this
                ' object straight to Update would send those unset values too.
                entityObject.Vigente = IIf(IsDBNull(dt.Rows(0)("cve95")), "", dt.Rows(0)("cve95"))
            End If
            Return entityObject
        Catch ex As Exception
            ' The new exception carries only the message text, so the original exception type and
            ' stack trace do not reach the caller; the same pattern repeats in every method below.
            Dim Mensaje As String = $"CLS_ConceptosDAL.GetEntityObject: {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Looks up a record by its cve93 key, skipping rows whose num_doc is zero or negative; if
    ''' several rows share the key, the first one the server returns is mapped, since the query has
    ''' no ORDER BY.
    ''' </summary>
    Public Function GetEntityObject(Clave As String) As CLS_ConceptosInfo
        Try

            Dim TableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

            ' Nothing is treated as an empty key, and each single quote is doubled so it stays
            ' inside the literal; for example, A'1 becomes 'A''1'.
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc > 0 and cve93 = '{1}'",
TableName, If(Clave, "").Replace("'", "''")), CONFIG.SystemConnectionString)
            Dim entityObject As New CLS_ConceptosInfo
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                'Aquí va el mapeo de DataTable a EntityObject
                entityObject.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                entityObject.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt79")), "", dt.Rows(0)("txt79"))
                entityObject.Concepto1 = IIf(IsDBNull(dt.Rows(0)("txt80")), "", dt.Rows(0)("txt80"))
                entityObject.Concepto2 = IIf(IsDBNull(dt.Rows(0)("txt81")), "", dt.Rows(0)("txt81"))
                entityObject.Concepto3 = IIf(IsDBNull(dt.Rows(0)("txt82")), "", dt.Rows(0)("txt82"))
                entityObject.Clave = IIf(IsDBNull(dt.Rows(0)("cve93")), "", dt.Rows(0)("cve93"))
                entityObject.TipoConcepto = IIf(IsDBNull(dt.Rows(0)("cve94")), "", dt.Rows(0)("cve94"))
                entityObject.Vigente = IIf(IsDBNull(dt.Rows(0)("cve95")), "", dt.Rows(0)("cve95"))
            End If
            Return entityObject
        Catch ex As Exception
            Dim Mensaje As String = $"CLS_ConceptosDAL.GetEntityObject: {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Returns every row with a positive num_doc as a two-column table, Clave from cve93 and
    ''' Descripcion from txt79, sorted by key.
    ''' </summary>
    Public Function GetEntityObject() As DataTable
        Try

            Dim TableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Placeholder {0} takes the resolved table name and {1} and {2} the column names; the
            ' ORDER BY uses the Clave alias, so it sorts by cve93.
            Return SqlHelper.ExecuteDatatable(String.Format("Select {1} as Clave, {2} as Descripcion " &
"from {0} where num_doc > 0 " &
"order by clave ",
TableName, "cve93", "txt79"), CONFIG.SystemConnectionString)

        Catch ex As Exception
            Dim Mensaje As String = $"CLS_ConceptosDAL.GetEntityObject: {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Sends a new record to the book layer and returns the Integer that Functions.InsertinBook
    ''' produces, unchanged; Id is not among the values sent.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_ConceptosInfo) As Integer
        Try
            ' The exception thrown here is caught by this method's own Catch, so the caller sees
            ' it prefixed with "CLS_ConceptosDAL.Insert: ".
            If EntityObject Is Nothing Then
                Throw New Exception("No recibí el parámetro de .")
            Else

                ' Each entry pairs a table column with a property and a FieldType; Update builds
                ' the same columns in the same order, so a column added or retyped here must be
                ' changed there as well.
                Dim fieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    fieldValues.Add(New CLS_FieldValues("txt79", .Descripcion, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("txt80", .Concepto1, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("txt81", .Concepto2, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("txt82", .Concepto3, ModEnums.FieldType.Texto))
                    ' Every cve column is sent as Llave, every num column as Numerico, and every
                    ' txt column as Texto.
                    fieldValues.Add(New CLS_FieldValues("cve93", .Clave, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve94", .TipoConcepto, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve95", .Vigente, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve96", .Volumen, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve97", .Frecuencia, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve98", .Impresion, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve99", .CalculoISPT, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve100", .CuentaAbono, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve101", .CuentaCargo, ModEnums.FieldType.Llave))
                    ' The amount and order columns use Numerico, so the values placed in these
                    ' properties must be usable as numbers by the book layer.
                    fieldValues.Add(New CLS_FieldValues("num62", .CantExentaPesos, ModEnums.FieldType.Numerico))
                    fieldValues.Add(New CLS_FieldValues("num63", .CantExentaSalMin, ModEnums.FieldType.Numerico))
                    fieldValues.Add(New CLS_FieldValues("num64", .OrdenCalculo, ModEnums.FieldType.Numerico))
                    fieldValues.Add(New CLS_FieldValues("txt509", .Variabilidad, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("cve338", .AplicaParaFiniquito, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve344", .AplicaParaSaldos, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("cve345", .Resta, ModEnums.FieldType.Llave))
                    fieldValues.Add(New CLS_FieldValues("txt571", .TipoCaptura, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("num340", .OrdenImpresion, ModEnums.FieldType.Numerico))
                    fieldValues.Add(New CLS_FieldValues("cve350", .Totaliza, ModEnums.FieldType.Llave))
                    ' APLICA_FINIQUITO is a separate column from cve338, which holds
                    ' AplicaParaFiniquito, and it is sent as Numerico rather than Llave.
                    fieldValues.Add(New CLS_FieldValues("APLICA_FINIQUITO", .APLICA_FINIQUITO, ModEnums.FieldType.Numerico))
                    fieldValues.Add(New CLS_FieldValues("RENGLONDEM", .RENGLONDEM, ModEnums.FieldType.Numerico))
                    fieldValues.Add(New CLS_FieldValues("RUBRODEM", .RUBRODEM, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("EGPGrupo", .EGPGrupo, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("GTOAUSE", .GTOAUSE, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("APLICA_PSN", .APLICA_PSN, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("REF_CRUZADA", .REF_CRUZADA, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("CAPTURAS_CEROS", .CAPTURAS_CEROS, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("APLICA_IETU", .APLICA_IETU, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("REFERENCIA_SAT", .REFERENCIA_SAT, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("APLICA_POLIZA", .APLICA_POLIZA, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("aplicar_nomina", .aplicar_nomina, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("aplicar_ptu", .aplicar_ptu, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("aplicar_aguinaldo", .aplicar_aguinaldo, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("aplicar_fondoahorro", .aplicar_fondoahorro, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("aplicar_especial", .aplicar_especial, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("criterio_calculo", .criterio_calculo, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("REC_NOM", .REC_NOM, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("REC_PA", .REC_PA, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("REC_SIN", .REC_SIN, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("CATEGORIA", .CATEGORIA, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("APLICA_DEPTO", .APLICA_DEPTO, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("AUXILIAR1", .AUXILIAR1, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("AUXILIAR2", .AUXILIAR2, ModEnums.FieldType.Texto))
                    fieldValues.Add(New CLS_FieldValues("DESGLOZAR", .DESGLOZAR, ModEnums.FieldType.Texto))
                End With

                ' The list goes to the book named by BookName rather than to a table name, and
                ' Nothing is passed as the third argument.
                Return Functions.InsertinBook(BookName, fieldValues, Nothing, CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            Dim Mensaje As String = $"CLS_ConceptosDAL.Insert: {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the record identified by EntityObject.Id with the full column list and returns the
    ''' Integer produced by Functions.UpdateinBook.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_ConceptosInfo) As Integer
        Try
            ' As in Insert, this exception is caught and rewrapped below, so the caller sees it
            ' prefixed with "CLS_ConceptosDAL.Update: ".
            If EntityObject Is Nothing Then
                Throw New Exception("No recibí el parámetro de .")
            Else
                With EntityObject
                    Dim fieldValues As New List(Of CLS_FieldValues)
                    ' Both With blocks refer to the same EntityObject, so the leading-dot members
                    ' here and .Id below all read from that one object.
                    With EntityObject
                        fieldValues.Add(New CLS_FieldValues("txt79", .Descripcion, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("txt80", .Concepto1, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("txt81", .Concepto2, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("txt82", .Concepto3, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("cve93", .Clave, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve94", .TipoConcepto, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve95", .Vigente, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve96", .Volumen, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve97", .Frecuencia, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve98", .Impresion, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve99", .CalculoISPT, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve100", .CuentaAbono, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve101", .CuentaCargo, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("num62", .CantExentaPesos, ModEnums.FieldType.Numerico))
                        fieldValues.Add(New CLS_FieldValues("num63", .CantExentaSalMin, ModEnums.FieldType.Numerico))
                        fieldValues.Add(New CLS_FieldValues("num64", .OrdenCalculo, ModEnums.FieldType.Numerico))
                        fieldValues.Add(New CLS_FieldValues("txt509", .Variabilidad, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("cve338", .AplicaParaFiniquito, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve344", .AplicaParaSaldos, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("cve345", .Resta, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("txt571", .TipoCaptura, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("num340", .OrdenImpresion, ModEnums.FieldType.Numerico))
                        fieldValues.Add(New CLS_FieldValues("cve350", .Totaliza, ModEnums.FieldType.Llave))
                        fieldValues.Add(New CLS_FieldValues("APLICA_FINIQUITO", .APLICA_FINIQUITO, ModEnums.FieldType.Numerico))
                        fieldValues.Add(New CLS_FieldValues("RENGLONDEM", .RENGLONDEM, ModEnums.FieldType.Numerico))
                        fieldValues.Add(New CLS_FieldValues("RUBRODEM", .RUBRODEM, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("EGPGrupo", .EGPGrupo, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("GTOAUSE", .GTOAUSE, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("APLICA_PSN", .APLICA_PSN, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("REF_CRUZADA", .REF_CRUZADA, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("CAPTURAS_CEROS", .CAPTURAS_CEROS, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("APLICA_IETU", .APLICA_IETU, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("REFERENCIA_SAT", .REFERENCIA_SAT, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("APLICA_POLIZA", .APLICA_POLIZA, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("aplicar_nomina", .aplicar_nomina, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("aplicar_ptu", .aplicar_ptu, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("aplicar_aguinaldo", .aplicar_aguinaldo, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("aplicar_fondoahorro", .aplicar_fondoahorro, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("aplicar_especial", .aplicar_especial, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("criterio_calculo", .criterio_calculo, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("REC_NOM", .REC_NOM, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("REC_PA", .REC_PA, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("REC_SIN", .REC_SIN, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("CATEGORIA", .CATEGORIA, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("APLICA_DEPTO", .APLICA_DEPTO, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("AUXILIAR1", .AUXILIAR1, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("AUXILIAR2", .AUXILIAR2, ModEnums.FieldType.Texto))
                        fieldValues.Add(New CLS_FieldValues("DESGLOZAR", .DESGLOZAR, ModEnums.FieldType.Texto))
                    End With
                    ' The row to change is picked only by .Id; an object returned by a failed
                    ' lookup keeps its default Id.
                    Return Functions.UpdateinBook(BookName, fieldValues, Nothing, .Id, CONFIG.SystemConnectionString)
                End With
            End If
        Catch ex As Exception
            Dim Mensaje As String = $"CLS_ConceptosDAL.Update: {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

    ''' <summary>
    ''' Lists concepts from the fixed HeaderTableName table, optionally filtered by type in cve94
    ''' and sorted by key, with columns CLAVE_CONCEPTO, DESCRIPCION, concepto_pdc, clave_nombre and
    ''' CLAVE_TIPO.
    ''' </summary>
    Public Function GetConceptosByTipo(TIPO As String) As DataTable
        Try
            Dim sql As New StringBuilder

            ' AppendLine ends the SELECT keyword with a line break, while each AppendFormat
            ' fragment supplies its own trailing comma or space so the pieces join into valid SQL.
            sql.AppendLine("SELECT ")
            sql.AppendFormat("{0} AS CLAVE_CONCEPTO,", "cve93")
            sql.AppendFormat("{0} AS DESCRIPCION,", "txt79")
            sql.AppendFormat("{0} AS concepto_pdc,", "cve94")
            ' Builds a display label such as "7 - Sueldo" from key "7 " and description "Sueldo";
            ' RTRIM drops trailing spaces, and CONVERT to nvarchar(10) keeps only the first ten
            ' characters of a longer key.
            sql.AppendFormat("RTRIM (CONVERT (nvarchar (10),{0})) + ' - ' + RTRIM ({1}) AS clave_nombre, ", "cve93", "txt79")
            ' Joins key and type with an underscore, for example key 7 and type P give "7_P"; with
            ' SQL Server's default null handling, a NULL in either column makes this value NULL.
            sql.AppendFormat("{0}+'_'+{1} AS CLAVE_TIPO ", "cve93", "cve94")
            sql.AppendFormat("FROM {0} ", HeaderTableName)
            sql.AppendLine("WHERE ")
            ' The row with key '60' is always left out, whatever TIPO is; unlike the other
            ' queries, there is no num_doc > 0 condition here.
            sql.AppendFormat("{0} <> '60' ", "cve93")
            ' A TIPO that is Nothing, empty or only whitespace adds no filter, so every type is
            ' returned; otherwise its single quotes are doubled before it is placed in the
            ' literal.
            If Not String.IsNullOrWhiteSpace(TIPO) Then
                sql.AppendFormat("AND {0}='{1}' ", "cve94", TIPO.Replace("'", "''"))
            End If
            ' Because cve93 is compared and concatenated as text, ascending order here follows the
            ' column's own type and collation.
            sql.AppendFormat("ORDER BY {0} ASC ", "cve93")
            Return SqlHelper.ExecuteDatatable(sql.ToString(), CONFIG.SystemConnectionString)
        Catch ex As Exception
            ' This message names CLS_CatalogoConceptosDAL rather than CLS_ConceptosDAL, so a
            ' search of the console log for this method's failures must use that prefix.
            Dim Mensaje As String = $"CLS_CatalogoConceptosDAL.GetConceptosByTipo: {ex.Message}"
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function

End Class
End Namespace
