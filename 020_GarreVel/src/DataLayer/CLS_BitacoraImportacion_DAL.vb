' Keeps an import log in the "BitacoraImportacion" book, building SQL as text and running it
' through SqlHelper on CONFIG.SystemConnectionString. Save turns an entity into field/value pairs
' and hands them to the book insert or update helpers. Delete and ActiveCargaInit never remove
' rows: they negate NUM_DOC, and GetBitacoraCI and GetRegist read only positive NUM_DOC, so
' negated rows drop out of them. MonthsBitacora and GetHistoryBitacoraALL apply no such filter.
' Every method catches any failure and throws a new Exception that carries only the message text.
Imports System.Text
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
Public Class CLS_BitacoraImportacion_DAL
    ''' <summary>
    ''' Used both as the table name spliced into raw SQL and as the book name passed to InsertinBook
    ''' and UpdateinBook.
    ''' </summary>
    Public Const BookName As String = "BitacoraImportacion"
    ''' <summary>
    ''' Marks one log row as deleted by flipping its NUM_DOC sign, then returns the caller's Id
    ''' whether or not a row matched; e.g. Id 42 turns NUM_DOC 42 into -42, and a second call
    ''' matches nothing but still returns 42.
    ''' </summary>
    Public Function Delete(Bitacora As CLS_BitacoraImportacion_INFO) As Integer
        Try
            If Bitacora IsNot Nothing Then
                With Bitacora
                    Dim customFields As New List(Of CLS_FieldValues)()
                    customFields.Add(New CLS_FieldValues("Fecha", .Fecha.ToString("yyyy-MM-dd HH:mm"), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DATETIME))
                    customFields.Add(New CLS_FieldValues("TipoImportacion", .TipoImportacion, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("OrigenDato", .Origen, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("Estatus", .Estatus, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("Meses", .Meses, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("anio", CStr(.Anio), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("IdProyecto", CStr(.Idproyecto), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("UsuarioLogin", .UsuarioLogin, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("Proceso", .Proceso, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("Progreso", CStr(.Progreso), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("TotalComprobantes", CStr(.TotalComprobantes), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("TotalTrabajadores", CStr(.TotalTrabajadores), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("DiasImportacion", CStr(.DiaImportMesActual), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    Dim QueryBuilder As New StringBuilder
                    QueryBuilder.AppendFormat("UPDATE {0} SET ", BookName)
                    ' Negating the key keeps the row but moves it out of the positive range that
                    ' the filtered readers accept.
                    QueryBuilder.AppendLine("NUM_DOC =( NUM_DOC * -1),")
                    QueryBuilder.AppendLine("FHA_CAMBIO=GETDATE()")
                    ' A null login becomes an empty string, and single quotes are doubled so a
                    ' login such as O'Neil is written as O''Neil inside the SQL literal.
                    QueryBuilder.AppendFormat(",ULTIMOUSR='{0}' ", If(gUsuario.Login, String.Empty).Replace("'", "''"))
                    ' The NUM_DOC > 0 guard makes repeated calls no-ops, and an Id of 0 or below
                    ' never matches a row.
                    QueryBuilder.AppendFormat("WHERE NUM_DOC = {0} AND NUM_DOC > 0", .Id)
                    ' ExecuteScalar runs the UPDATE and its return value is ignored, so the caller
                    ' cannot tell how many rows changed.
                    SqlHelper.ExecuteScalar(QueryBuilder.ToString(), CONFIG.SystemConnectionString)
                    Return .Id

                End With
            Else
                ' A null argument ends up in the Catch below and reaches the caller as this
                ' message with a leading colon.
                Throw New Exception("No recibí al menos un parámetro valido para insertar en Calculo.")
            End If

        Catch ex As Exception
            ' The original exception is not attached as an inner exception, so its type and stack
            ' trace are lost and only its message survives.
            Throw New Exception(String.Format(":{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Creates the row when the entity's Id is 0 and otherwise overwrites the row with that Id,
    ''' using the same thirteen field/value pairs in both cases.
    ''' </summary>
    Public Function Save(Bitacora As CLS_BitacoraImportacion_INFO) As Integer
        Try
            If Bitacora IsNot Nothing Then
                With Bitacora
                    Dim customFields As New List(Of CLS_FieldValues)()
                    ' The format stops at minutes, so a Fecha of 14:05:37 is stored as 14:05 and
                    ' seconds are lost.
                    customFields.Add(New CLS_FieldValues("Fecha", .Fecha.ToString("yyyy-MM-dd HH:mm"), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.DATETIME))
                    customFields.Add(New CLS_FieldValues("TipoImportacion", .TipoImportacion, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("OrigenDato", .Origen, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("Estatus", .Estatus, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("Meses", .Meses, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    ' Numeric properties are passed as strings through CStr, and the NUMBER field
                    ' type tells the book helper how to write them.
                    customFields.Add(New CLS_FieldValues("anio", CStr(.Anio), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("IdProyecto", CStr(.Idproyecto), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("UsuarioLogin", .UsuarioLogin, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("Proceso", .Proceso, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.STRING))
                    customFields.Add(New CLS_FieldValues("Progreso", CStr(.Progreso), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("TotalComprobantes", CStr(.TotalComprobantes), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("TotalTrabajadores", CStr(.TotalTrabajadores), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    customFields.Add(New CLS_FieldValues("DiasImportacion", CStr(.DiaImportMesActual), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.NUMBER))
                    ' Id 0 is the only value that means "new"; a negative Id takes the update
                    ' path.
                    If .Id = 0 Then
                        ' The integer that InsertinBook returns becomes the method result, in
                        ' place of the entity's Id of 0.
                        Return InsertinBook(BookName, customFields, Nothing, CONFIG.SystemConnectionString)
                    Else
                        ' The helper's result is discarded and the entity's own Id is returned
                        ' unchanged.
                        Call UpdateinBook(BookName, customFields, Nothing, .Id, CONFIG.SystemConnectionString)
                        Return .Id
                    End If

                End With
            Else
                Throw New Exception("No recibí al menos un parámetro valido para insertar en Calculo.")
            End If

        Catch ex As Exception
            Throw New Exception(String.Format(":{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Soft-deletes, in one statement, every active row whose Estatus is OK and whose
    ''' TipoImportacion is CI, using the same NUM_DOC negation as Delete. After this call
    ''' GetBitacoraCI returns False until such a row is saved again.
    ''' </summary>
    Public Sub ActiveCargaInit()
        Try
            Dim QueryBuilder As New StringBuilder
            QueryBuilder.AppendFormat("UPDATE {0} SET ", BookName)
            QueryBuilder.AppendLine("NUM_DOC =( NUM_DOC * -1),")
            QueryBuilder.AppendLine("FHA_CAMBIO=GETDATE()")
            QueryBuilder.AppendFormat(",ULTIMOUSR='{0}' ", If(gUsuario.Login, String.Empty).Replace("'", "''"))
            QueryBuilder.AppendLine("WHERE ")
            QueryBuilder.AppendLine("NUM_DOC > 0 ")
            ' The column names and values here are fixed literals, so no quote doubling is
            ' applied.
            QueryBuilder.AppendFormat("AND {0} = '{1}' ", "Estatus", "OK")
            QueryBuilder.AppendFormat("AND {0} = 'CI'", "TipoImportacion")
            SqlHelper.ExecuteScalar(QueryBuilder.ToString(), CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format(":{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether any active row has Estatus OK and TipoImportacion CI. The CASE collapses the
    ''' count to 1 or 0, and Convert.ToBoolean maps it: three matching rows give 1 and True, and
    ''' none gives 0 and False.
    ''' </summary>
    Public Function GetBitacoraCI() As Boolean
        Try
            Dim QueryBuilder As New StringBuilder
            QueryBuilder.AppendLine("SELECT ")
            QueryBuilder.AppendLine("CASE WHEN COUNT(*) > 0 THEN 1 ELSE 0 END AS CI ")
            QueryBuilder.AppendFormat("FROM {0} ", BookName)
            QueryBuilder.AppendLine("WHERE ")
            QueryBuilder.AppendLine("NUM_DOC > 0 ")
            QueryBuilder.AppendFormat("AND {0} = '{1}' ", "Estatus", "OK")
            QueryBuilder.AppendFormat("AND {0} = 'CI'", "TipoImportacion")
            Return Convert.ToBoolean(SqlHelper.ExecuteScalar(QueryBuilder.ToString(), CONFIG.SystemConnectionString))
        Catch ex As Exception
            Throw New Exception(String.Format(":{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Counts ComplementoNomina rows per month and year of FechaPago. COUNT on NUM_DOC skips rows
    ''' where NUM_DOC is null, and rows with a negative NUM_DOC are still counted.
    ''' </summary>
    Public Function MonthsComprobante() As DataTable
        Try
            Dim QueryBuilder As New StringBuilder
            QueryBuilder.Append(" SELECT")
            QueryBuilder.AppendFormat(" COUNT (C.{0}) As TotalComprobantes ,", "NUM_DOC")
            QueryBuilder.AppendFormat("MONTH(C.{0}) As Mes, ", "FechaPago")
            QueryBuilder.AppendFormat("YEAR(C.{0}) As Anio ", "FechaPago")
            QueryBuilder.AppendFormat("FROM {0} AS  C ", "ComplementoNomina")
            ' Sorting is by month only, so January of every year comes before February of any
            ' year, and the year order within a month is not fixed.
            QueryBuilder.AppendFormat("GROUP BY MONTH(C.{0}),YEAR(C.{0}) ORDER BY MONTH(C.{0}) ASC ", "FechaPago")
            Return SqlHelper.ExecuteDatatable(QueryBuilder.ToString(), CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("MonthsComprobante:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Lists log rows for one data origin, newest first by FHA_ALTA, then by anio and Meses
    ''' descending. Soft-deleted rows are included and show a negative NUM_DOC.
    ''' </summary>
    Public Function MonthsBitacora(Origen As String, Idproyecto As Integer) As DataTable
        Try
            Dim QueryBuilder As New StringBuilder
            QueryBuilder.Append("SELECT ")
            QueryBuilder.AppendFormat("B.{0}, ", "NUM_DOC")
            QueryBuilder.AppendFormat("B.{0}, ", "IdProyecto")
            QueryBuilder.AppendFormat("B.{0}, ", "OrigenDato")
            QueryBuilder.AppendFormat("B.{0}, ", "anio")
            QueryBuilder.AppendFormat("B.{0}, ", "Meses")
            QueryBuilder.AppendFormat("B.{0}, ", "Progreso")
            QueryBuilder.AppendFormat("B.{0}, ", "DiasImportacion")
            QueryBuilder.AppendFormat("B.{0} ", "Estatus")
            QueryBuilder.AppendFormat("From {0} AS B ", BookName)
            QueryBuilder.AppendLine("WHERE 1=1 ")
            ' Origin "XML" skips the project filter and returns every project's rows. A null
            ' Origen throws here and is rewrapped by the Catch.
            If Origen.Equals("XML") = False Then
                QueryBuilder.AppendFormat("AND B.{0} = {1} ", "IdProyecto", Idproyecto)
            End If
            ' Quotes in Origen are doubled before it is placed in the literal, while Idproyecto
            ' above is an Integer and goes in unquoted.
            QueryBuilder.AppendFormat("AND B.{0} = '{1}' ", "OrigenDato", Origen.Replace("'", "''"))
            QueryBuilder.AppendFormat("ORDER BY B.FHA_ALTA desc, B.{0} desc,B.{1} desc ", "anio", "Meses")
            Return SqlHelper.ExecuteDatatable(QueryBuilder.ToString(), CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("MonthsBitacora:{0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Returns the whole log with no NUM_DOC filter. Because of the descending NUM_DOC sort,
    ''' soft-deleted rows with negative keys come after all active ones.
    ''' </summary>
    Public Function GetHistoryBitacoraALL() As DataTable
        Try
            Dim QueryBuilder As New StringBuilder
            QueryBuilder.Append("SELECT ")
            QueryBuilder.AppendFormat("C.{0}, ", "NUM_DOC")
            QueryBuilder.AppendFormat("C.{0}, ", "Fecha")
            QueryBuilder.AppendFormat("C.{0}, ", "UsuarioLogin")
            QueryBuilder.AppendFormat("C.{0}, ", "TipoImportacion")
            QueryBuilder.AppendFormat("C.{0}, ", "OrigenDato")
            ' A stored 0 is returned as NULL, so a row saved without a project or year shows those
            ' cells as empty rather than zero.
            QueryBuilder.AppendFormat("CASE WHEN  C.{0} = 0 THEN Null ELSE  C.{0} END AS IdProyecto, ", "IdProyecto")
            QueryBuilder.AppendFormat("C.{0}, ", "Meses")
            QueryBuilder.AppendFormat("CASE WHEN  C.{0} = 0 THEN Null ELSE  C.{0} END AS anio, ", "anio")
            QueryBuilder.AppendFormat("C.{0}, ", "Proceso")
            QueryBuilder.AppendFormat("C.{0}, ", "Progreso")
            QueryBuilder.AppendFormat("C.{0}, ", "TotalComprobantes")
            QueryBuilder.AppendFormat("C.{0}, ", "TotalTrabajadores")
            QueryBuilder.AppendFormat("C.{0}, ", "DiasImportacion")
            QueryBuilder.AppendFormat("C.{0} ", "Estatus")
            QueryBuilder.AppendFormat("FROM {0} AS  C ", BookName)
            QueryBuilder.AppendFormat("ORDER BY  C.{0} DESC ", "NUM_DOC")
            Return SqlHelper.ExecuteDatatable(QueryBuilder.ToString(), CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetHistoryBitacora:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Fetches one active row by its key. The result is an empty table when the Id is 0 or below,
    ''' does not exist, or has been negated by Delete. NUM_DOC itself is not among the returned
    ''' columns.
    ''' </summary>
    Public Function GetRegist(IdBitacora As Integer) As DataTable
        Try
            Dim QueryBuilder As New StringBuilder
            QueryBuilder.Append("SELECT ")
            QueryBuilder.AppendFormat("C.{0}, ", "Fecha")
            QueryBuilder.AppendFormat("C.{0}, ", "UsuarioLogin")
            QueryBuilder.AppendFormat("C.{0}, ", "TipoImportacion")
            QueryBuilder.AppendFormat("C.{0}, ", "OrigenDato")
            QueryBuilder.AppendFormat("C.{0}, ", "IdProyecto")
            QueryBuilder.AppendFormat("C.{0}, ", "Meses")
            QueryBuilder.AppendFormat("C.{0}, ", "anio")
            QueryBuilder.AppendFormat("C.{0}, ", "Proceso")
            QueryBuilder.AppendFormat("C.{0}, ", "Progreso")
            QueryBuilder.AppendFormat("C.{0}, ", "TotalComprobantes")
            QueryBuilder.AppendFormat("C.{0}, ", "TotalTrabajadores")
            QueryBuilder.AppendFormat("C.{0}, ", "DiasImportacion")
            QueryBuilder.AppendFormat("C.{0} ", "Estatus")
            QueryBuilder.AppendFormat("FROM {0} AS  C ", BookName)
            QueryBuilder.AppendFormat("WHERE  C.{0}={1} AND C.{0}>0 ", "NUM_DOC", IdBitacora)
            Return SqlHelper.ExecuteDatatable(QueryBuilder.ToString(), CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("GetRegist:{0}", ex.Message))
        End Try
    End Function
End Class
End Namespace
