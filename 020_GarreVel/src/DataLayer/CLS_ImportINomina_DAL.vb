' Maintains the payroll import tables in the system database by building SQL batches as strings
' and sending them through DataAccess.SqlHelper on [GLOBAL].CONFIG.SystemConnectionString. Cleanup
' methods remove duplicate or already-imported receipts together with their complement,
' perception, deduction, other-payment, incapacity and XML rows. Other cleanup methods truncate
' whole table groups and set FOL_ACT to 1 in DBCONF_BLOQ for the matching DES_BLOQ names. Setup
' methods drop an import procedure if present, run a resource script and register report entries
' through CLS_ReportBAL, and they add TIPO columns. Read methods return employee and receipt
' totals, monthly concept summaries, validation errors for accumulated payroll data and per-month
' deduction sums. Most methods wrap failures in a new Exception whose message starts with a label,
' GetValidaRevertAcum keeps only the message, and GetISRDetails lets failures pass unchanged.
Imports LORVAVEX
Imports LORVAVEX.EVRERA
Imports LORVAVEX.MINETRA.CoreFoundation
Namespace DataLayer
''' <summary>
''' Holds no fields and keeps no state between calls: every method reads the connection string from
''' [GLOBAL].CONFIG at call time, so instances are interchangeable and methods can be called in any
''' order.
''' </summary>
Public Class CLS_ImportINomina_DAL
    ''' <summary>
    ''' For each UUID in RECIBONOMINA, keeps only the receipt with the lowest CVE_ENC and deletes
    ''' the others with their dependent rows. The self-join selects every row A that has a row B
    ''' with the same UUID and a smaller CVE_ENC. With CVE_ENC 5, 7 and 9 on one UUID, rows 7 and 9
    ''' are chosen, and 9 appears twice, once for each smaller partner. That repeat does no harm
    ''' because the set is only used in joins. Rows tied on the lowest CVE_ENC select neither of
    ''' them.
    ''' </summary>
    Public Sub DropDuplicates()
        Try
            Dim Sql As New System.Text.StringBuilder
            Sql.AppendLine("Select A.NUM_DOC INTO #BORRADORECIBO " &
                           " FROM RECIBONOMINA As A INNER Join RECIBONOMINA AS B ON B.UUID = A.UUID And A.CVE_ENC > B.CVE_ENC ")
            ' Complement ids must be captured before COMPLEMENTONOMINA is deleted, because the
            ' deduction, perception, other-payment and incapacity deletes below join on this list
            ' rather than on the receipts.
            Sql.AppendLine("Select COMPLEMENTONOMINA.NUM_DOC INTO #BORRADOCOMPLEMENTO " &
                           "FROM COMPLEMENTONOMINA INNER Join #BORRADORECIBO ON #BORRADORECIBO.NUM_DOC = COMPLEMENTONOMINA.IDRECIBONOMINA ")
            ' Receipts are deleted before their complements. The complement delete still finds its
            ' rows because it joins on #BORRADORECIBO, not on RECIBONOMINA.
            Sql.AppendLine("DELETE RECIBONOMINA FROM RECIBONOMINA INNER Join #BORRADORECIBO ON #BORRADORECIBO.NUM_DOC = RECIBONOMINA.NUM_DOC ")
            Sql.AppendLine("DELETE COMPLEMENTONOMINA FROM COMPLEMENTONOMINA INNER Join #BORRADORECIBO ON #BORRADORECIBO.NUM_DOC = COMPLEMENTONOMINA.IdReciboNomina ")
            Sql.AppendLine("DELETE DeduccionesNomina FROM DeduccionesNomina INNER Join #BORRADOCOMPLEMENTO ON #BORRADOCOMPLEMENTO.NUM_DOC = DeduccionesNomina.IDCOMPLEMENTONOMINA ")
            Sql.AppendLine("DELETE PercepcionesNomina FROM PercepcionesNomina INNER Join #BORRADOCOMPLEMENTO ON #BORRADOCOMPLEMENTO.NUM_DOC = PercepcionesNomina.IDCOMPLEMENTONOMINA ")
            Sql.AppendLine("DELETE OtrosPagosNomina FROM OtrosPagosNomina INNER Join #BORRADOCOMPLEMENTO ON #BORRADOCOMPLEMENTO.NUM_DOC = OtrosPagosNomina.IDCOMPLEMENTONOMINA ")
            Sql.AppendLine("DELETE IncapacidadesNomina FROM IncapacidadesNomina INNER Join #BORRADOCOMPLEMENTO ON #BORRADOCOMPLEMENTO.NUM_DOC = IncapacidadesNomina.IDCOMPLEMENTONOMINA ")
            ' NominaXml rows hang directly off the receipt, so they are cleared through
            ' #BORRADORECIBO rather than through the complement list.
            Sql.AppendLine("DELETE NominaXml FROM NominaXml INNER Join #BORRADORECIBO ON #BORRADORECIBO.NUM_DOC = NominaXml.IdReciboNomina ")
            Sql.AppendLine("DROP TABLE #BORRADOCOMPLEMENTO ")
            Sql.AppendLine("DROP TABLE #BORRADORECIBO ")
            ' The whole script goes to the server as one batch in one call. That is why the
            ' session-scoped temporary tables can be created, joined and dropped across its
            ' statements.
            DataAccess.SqlHelper.ExecuteNonQuery(Sql.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            ' Only the message text is carried into the new exception. The original exception
            ' object is not attached as an inner exception.
            Throw New Exception(String.Format("DropDuplicates:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Deletes from ReciboNomina, and from its dependent tables, every receipt whose UUID and
    ''' Cancelado both equal those of some row in ReciboNomina_INV. Because the match uses =, a NULL
    ''' UUID or NULL Cancelado on either side never matches, so such receipts stay. A receipt that
    ''' matches on UUID but differs in Cancelado is also kept.
    ''' </summary>
    Public Sub ValidaReciboUNICO()
        Try
            Dim Sql As New System.Text.StringBuilder
            ' AppendFormat adds no line break, so each fragment ends with a space to keep the
            ' statements apart in the batch.
            Sql.AppendFormat("SELECT NUM_DOC INTO #VALIDARECIBO FROM {0} WHERE EXISTS(SELECT * FROM {1} WHERE {1}.{2} = {0}.{2} AND {1}.{3} = {0}.{3}) ", "ReciboNomina", "ReciboNomina_INV", "UUID", "Cancelado")
            ' This list is built before any delete runs, for the same reason as in DropDuplicates:
            ' the child deletes need the complement ids after the parent rows are gone.
            Sql.AppendFormat("SELECT {0}.NUM_DOC INTO #VALIDACOMPLEMENTO FROM {0} INNER JOIN #VALIDARECIBO ON #VALIDARECIBO.NUM_DOC = {0}.{1} ", "ComplementoNomina", "IdReciboNomina")
            Sql.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDARECIBO ON #VALIDARECIBO.NUM_DOC = {0}.NUM_DOC ", "ReciboNomina")
            ' Complements are deleted by joining on #VALIDARECIBO, so this works even though the
            ' receipts themselves were removed by the previous statement.
            Sql.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDARECIBO ON #VALIDARECIBO.NUM_DOC = {0}.{1} ", "ComplementoNomina", "IdReciboNomina")
            Sql.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDACOMPLEMENTO ON #VALIDACOMPLEMENTO.NUM_DOC = {0}.{1} ", "PercepcionesNomina", "IdComplementoNomina")
            Sql.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDACOMPLEMENTO ON #VALIDACOMPLEMENTO.NUM_DOC = {0}.{1} ", "DeduccionesNomina", "IdComplementoNomina")
            Sql.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDACOMPLEMENTO ON #VALIDACOMPLEMENTO.NUM_DOC = {0}.{1} ", "OtrosPagosNomina", "IdComplementoNomina")
            Sql.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDACOMPLEMENTO ON #VALIDACOMPLEMENTO.NUM_DOC = {0}.{1} ", "IncapacidadesNomina", "IdComplementoNomina")
            Sql.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDARECIBO ON #VALIDARECIBO.NUM_DOC = {0}.{1} ", "NominaXml", "IdReciboNomina")
            ' These DROP lines pass no arguments, so AppendFormat copies the text as is. A literal
            ' brace added here would make it throw a FormatException.
            Sql.AppendFormat("DROP TABLE #VALIDARECIBO ")
            Sql.AppendFormat("DROP TABLE #VALIDACOMPLEMENTO ")
            DataAccess.SqlHelper.ExecuteNonQuery(Sql.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("ValidaReciboUNICO:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Empties all payroll receipt tables outright instead of deleting row by row. The actual table
    ''' names come from CLS_MAESTRA.GetHeaderTableName for each logical name, using the same system
    ''' connection string.
    ''' </summary>
    Public Sub TrucateBooks()
        Try
            Dim oMaestraDAL = New MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString}
            Dim strSql As String = String.Empty
            ' The pieces are concatenated with trailing spaces into one batch that runs in a
            ' single ExecuteNonQuery call. Unlike the delete methods above, no third argument is
            ' passed.
            strSql += String.Format("TRUNCATE TABLE {0} ", oMaestraDAL.GetHeaderTableName("ReciboNomina"))
            strSql += String.Format("TRUNCATE TABLE {0} ", oMaestraDAL.GetHeaderTableName("ComplementoNomina"))
            strSql += String.Format("TRUNCATE TABLE {0} ", oMaestraDAL.GetHeaderTableName("PercepcionesNomina"))
            strSql += String.Format("TRUNCATE TABLE {0} ", oMaestraDAL.GetHeaderTableName("DeduccionesNomina"))
            strSql += String.Format("TRUNCATE TABLE {0} ", oMaestraDAL.GetHeaderTableName("OtrosPagosNomina"))
            strSql += String.Format("TRUNCATE TABLE {0} ", oMaestraDAL.GetHeaderTableName("IncapacidadesNomina"))
            strSql += String.Format("TRUNCATE TABLE {0} ", oMaestraDAL.GetHeaderTableName("dbLogsErrorNomina"))
            strSql += String.Format("TRUNCATE TABLE {0} ", oMaestraDAL.GetHeaderTableName("NominaXml"))
            ' Only six DES_BLOQ entries are reset here. The dbLogsErrorNomina and
            ' IncapacidadesNomina truncations have no matching name in this list.
            strSql += String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}', '{1}', '{2}', '{3}', '{4}','{5}')", "ReciboNomina", "ComplementoNomina", "DeduccionesNomina", "PercepcionesNomina", "OtrosPagosNomina", "NominaXml")
            DataAccess.SqlHelper.ExecuteNonQuery(strSql, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("TrucateBooks:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Follows the TrucateBooks pattern for the single TrabAcumuladosNomina table. It truncates the
    ''' table resolved by GetHeaderTableName, then sets FOL_ACT to 1 for that DES_BLOQ entry in the
    ''' same batch.
    ''' </summary>
    Public Sub TrucateBooksAcumuladosNOMINA()
        Try
            Dim oMaestraDAL = New MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString}
            Dim strSql As String = String.Empty
            strSql += String.Format("TRUNCATE TABLE {0} ", oMaestraDAL.GetHeaderTableName("TrabAcumuladosNomina"))
            strSql += String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ = '{0}'", "TrabAcumuladosNomina")
            DataAccess.SqlHelper.ExecuteNonQuery(strSql, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("TrucateBooksAcumuladosNOMINA:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Truncates the three dbTRABACUM tables by their literal names, without going through
    ''' GetHeaderTableName. It then resets three DES_BLOQ rows that are named by description rather
    ''' than by table name.
    ''' </summary>
    Public Sub LimpiarAcumuladosNomina()
        Try
            Dim strSql As String = String.Empty
            strSql += String.Format("TRUNCATE TABLE dbTRABACUM_A ")
            strSql += String.Format("TRUNCATE TABLE dbTRABACUM_B ")
            strSql += String.Format("TRUNCATE TABLE dbTRABACUM_M ")
            strSql += String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}','{1}','{2}')", "Acumulados Anual", "Acumulados Mensual", "Acumulados Bimestral")
            DataAccess.SqlHelper.ExecuteNonQuery(strSql, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("TrucateBooksAcumuladosNOMINA:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when sysobjects holds any object with the given name. The check is on name
    ''' only, so a table or view with that name also yields True.
    ''' </summary>
    Public Function VerifiStoreExist(StoredName As String) As Boolean
        Try
            Dim Sql As New System.Text.StringBuilder
            ' Single quotes are doubled before the name is embedded, so the input a'b becomes
            ' 'a''b' in the literal and the statement stays well formed.
            Sql.AppendFormat("IF EXISTS (SELECT * FROM sysobjects WHERE name='{0}') BEGIN ", Replace(StoredName, "'", "''"))
            Sql.AppendLine("SELECT 1 ")
            Sql.AppendLine("END ")
            Sql.AppendLine("ELSE BEGIN ")
            Sql.AppendLine("SELECT 0 ")
            Sql.AppendLine("END ")
            ' The batch returns 1 or 0, which Convert.ToBoolean turns into True or False.
            Return Convert.ToBoolean(DataAccess.SqlHelper.ExecuteScalar(Sql.ToString, [GLOBAL].CONFIG.SystemConnectionString))
        Catch ex As Exception
            Throw New Exception(String.Format("VerifiStoreExist:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Installs SP_PROCESSMIGRATE and publishes it as the IMPORTNOMINAMAX report. Any existing
    ''' SP_PROCESSMIGRATE is dropped first, and then the QUERY_PRINICIPAL_MIGRACION3 resource script
    ''' runs. Only after that is the report entry saved with the EXEC statement that calls the
    ''' procedure, so repeated calls start from no procedure of that name.
    ''' </summary>
    Public Sub CreateProcedureImport()
        Try
            If VerifiStoreExist("SP_PROCESSMIGRATE") Then
                DataAccess.SqlHelper.ExecuteNonQuery("DROP PROC SP_PROCESSMIGRATE", [GLOBAL].CONFIG.SystemConnectionString)
            End If
            DataAccess.SqlHelper.ExecuteNonQuery(My.Resources.QUERY_PRINICIPAL_MIGRACION3, [GLOBAL].CONFIG.SystemConnectionString)

            Dim strQuery As String = "EXEC SP_PROCESSMIGRATE"
            Dim oReportBAL = New MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL()
            Dim oReportINFO As MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            ' An existing IMPORTNOMINAMAX entry is loaded, so that same object is saved again with
            ' its name, description, type and statement overwritten. A new entry is built only
            ' when GetReport returns Nothing.
            oReportINFO = oReportBAL.GetReport("IMPORTNOMINAMAX")
            If oReportINFO Is Nothing Then
                oReportINFO = New MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            End If
            oReportINFO.Name = "IMPORTNOMINAMAX"
            oReportINFO.Description = "Reporte para importacion de recibos de nomina"
            oReportINFO.ReportType = MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.StoredProcedure
            oReportINFO.SQLStatement = strQuery
            oReportBAL.Save(oReportINFO, Nothing)
        Catch ex As Exception
            Throw New Exception(String.Format("Create Import:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same sequence as CreateProcedureImport for accumulated payroll. It drops
    ''' SP_PROCESSMIGRATENOMINA if present, runs the ACUMULADOS_NOMINA_2 resource, then saves the
    ''' IMPORTACUMULADOSNOMINA entry whose statement executes that procedure.
    ''' </summary>
    Public Sub CreateProcedureImportAcumuladosNomina()
        Try
            If VerifiStoreExist("SP_PROCESSMIGRATENOMINA") Then
                DataAccess.SqlHelper.ExecuteNonQuery("DROP PROC SP_PROCESSMIGRATENOMINA", [GLOBAL].CONFIG.SystemConnectionString)
            End If
            DataAccess.SqlHelper.ExecuteNonQuery(My.Resources.ACUMULADOS_NOMINA_2, [GLOBAL].CONFIG.SystemConnectionString)

            Dim strQuery As String = "EXEC SP_PROCESSMIGRATENOMINA"
            Dim oReportBAL = New MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL()
            Dim oReportINFO As MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            ' As in CreateProcedureImport, the entry is reused when found and created only when
            ' GetReport returns Nothing, and its four fields are always overwritten.
            oReportINFO = oReportBAL.GetReport("IMPORTACUMULADOSNOMINA")
            If oReportINFO Is Nothing Then
                oReportINFO = New MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            End If
            oReportINFO.Name = "IMPORTACUMULADOSNOMINA"
            oReportINFO.Description = "Reporte para importacion ACUMULADOS de nomina"
            oReportINFO.ReportType = MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.StoredProcedure
            oReportINFO.SQLStatement = strQuery
            oReportBAL.Save(oReportINFO, Nothing)
        Catch ex As Exception
            Throw New Exception(String.Format("CreateProcedureImportAcumuladosNomina:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Registers the REVERTACUMS report without dropping or running any procedure script. Unlike
    ''' the import methods, the stored statement is the full QUERY_PARA_REVERTACUM resource text
    ''' rather than an EXEC of a procedure name, although the entry is still typed as
    ''' StoredProcedure.
    ''' </summary>
    Public Sub CreateStoreSustituirAcum()
        Try
            Dim strQuery As String = My.Resources.QUERY_PARA_REVERTACUM
            Dim oReportBAL = New MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL()
            Dim oReportINFO As MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            oReportINFO = oReportBAL.GetReport("REVERTACUMS")
            If oReportINFO Is Nothing Then
                oReportINFO = New MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            End If
            oReportINFO.Name = "REVERTACUMS"
            oReportINFO.Description = "Reporte para hacer el procesos de verificacion de acumulados a revertir por anio y empresa"
            oReportINFO.ReportType = MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.StoredProcedure
            oReportINFO.SQLStatement = strQuery
            oReportBAL.Save(oReportINFO, Nothing)
        Catch ex As Exception
            Throw New Exception(String.Format("CreateStoreSustituirAcum:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Works like CreateStoreSustituirAcum, but for the CANCELTRABACUM entry, whose statement is
    ''' the CANCEL_TRABACUM resource text stored as is.
    ''' </summary>
    Public Sub CreateProcedureCancelAcum()
        Try
            Dim strQuery As String = My.Resources.CANCEL_TRABACUM
            Dim oReportBAL = New MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL()
            Dim oReportINFO As MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            oReportINFO = oReportBAL.GetReport("CANCELTRABACUM")
            If oReportINFO Is Nothing Then
                oReportINFO = New MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            End If
            oReportINFO.Name = "CANCELTRABACUM"
            oReportINFO.Description = "Reporte para hacer el procesos cancelacion de acumulados trabajador"
            oReportINFO.ReportType = MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.StoredProcedure
            oReportINFO.SQLStatement = strQuery
            oReportBAL.Save(oReportINFO, Nothing)
        Catch ex As Exception
            Throw New Exception(String.Format("CreateStoreSustituirAcum:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' A variant of CreateProcedureImportAcumuladosNomina. It installs
    ''' SP_PROCESSMIGRATENOMINA_SIN_RFC from the ACUMULADOS_NOMINA_2_SIN_RFC resource and publishes
    ''' it as IMPORTACUMULADOSNOMINASINRFC, leaving the other procedure and entry untouched.
    ''' </summary>
    Public Sub CreateProcedureImportAcumuladosNominaTMP()
        Try
            If VerifiStoreExist("SP_PROCESSMIGRATENOMINA_SIN_RFC") Then
                DataAccess.SqlHelper.ExecuteNonQuery("DROP PROC SP_PROCESSMIGRATENOMINA_SIN_RFC", [GLOBAL].CONFIG.SystemConnectionString)
            End If
            DataAccess.SqlHelper.ExecuteNonQuery(My.Resources.ACUMULADOS_NOMINA_2_SIN_RFC, [GLOBAL].CONFIG.SystemConnectionString)

            Dim strQuery As String = "EXEC SP_PROCESSMIGRATENOMINA_SIN_RFC"
            Dim oReportBAL = New MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL()
            Dim oReportINFO As MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            oReportINFO = oReportBAL.GetReport("IMPORTACUMULADOSNOMINASINRFC")
            If oReportINFO Is Nothing Then
                oReportINFO = New MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
            End If
            oReportINFO.Name = "IMPORTACUMULADOSNOMINASINRFC"
            oReportINFO.Description = "Reporte para importacion ACUMULADOS de nomina SIN RFC"
            oReportINFO.ReportType = MINETRA.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.StoredProcedure
            oReportINFO.SQLStatement = strQuery
            oReportBAL.Save(oReportINFO, Nothing)
        Catch ex As Exception
            Throw New Exception(String.Format("CreateProcedureImportAcumuladosNominaTMP:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Empties the catalog tables, the _INV receipt tables, the BitacoraImportacion and DBFOLIOUUID
    ''' tables and related tables in one batch. It then sets FOL_ACT to 1 for a fixed list of
    ''' DES_BLOQ names.
    ''' </summary>
    Public Sub LimpiarTablasXML()
        Try
            Dim sql As New System.Text.StringBuilder
            ' AppendLine and AppendFormat are mixed in this batch. Each AppendFormat fragment ends
            ' in a space so that adjacent TRUNCATE statements stay separate without a line break.
            sql.AppendLine("TRUNCATE TABLE dbENC46 ")
            sql.AppendLine("TRUNCATE TABLE dbENC45 ")
            sql.AppendLine("TRUNCATE TABLE dbINVERTACUM_A ")
            sql.AppendLine("TRUNCATE TABLE dbINVERTACUM_B ")
            sql.AppendLine("TRUNCATE TABLE dbINVERTACUM_M ")
            sql.AppendLine("TRUNCATE TABLE dbCAT_GRUPOS ")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC128")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC7")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC102")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC2")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC5")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC73")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC77")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC49")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC45")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC46")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbDET46")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC10")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC84")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC105")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC129")
            sql.AppendLine("TRUNCATE TABLE dbHORARIOS ")
            sql.AppendLine("TRUNCATE TABLE dbENC1 ")
            sql.AppendLine("TRUNCATE TABLE dbDIVISIONES ")
            sql.AppendLine("TRUNCATE TABLE dbperfiles_det ")
            sql.AppendLine("TRUNCATE TABLE dbENC4 ")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC70")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC76")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC78")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC97")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC123")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC122")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "dbENC121")
            sql.AppendLine("TRUNCATE TABLE DBFOLIOUUID ")
            ' ValidaReciboUNICO compares against ReciboNomina_INV and GetISRDetails reads from it.
            ' After this call, ValidaReciboUNICO deletes nothing and GetISRDetails returns no rows
            ' until the table is filled again.
            sql.AppendFormat("TRUNCATE TABLE {0} ", "ReciboNomina_INV")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "ComplementoNomina_INV")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "DeduccionesNomina_INV")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "PercepcionesNomina_INV")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "OtrosPagosNomina_INV")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "BitacoraImportacion")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "NominaXml_INV")
            ' The IN list is assembled item by item. Each entry carries a trailing comma except
            ' the last, so a new entry must go before the final one, or the list would end in a
            ' comma.
            sql.AppendLine("UPDATE DBCONF_BLOQ ")
            sql.AppendLine("SET FOL_ACT= 1 ")
            sql.AppendLine("WHERE ")
            sql.AppendLine("DES_BLOQ IN ( ")
            sql.AppendFormat("'{0}',", "ReciboNomina_INV")
            sql.AppendFormat("'{0}',", "ComplementoNomina_INV")
            sql.AppendFormat("'{0}',", "DeduccionesNomina_INV")
            sql.AppendFormat("'{0}',", "PercepcionesNomina_INV")
            sql.AppendFormat("'{0}',", "OtrosPagosNomina_INV")
            sql.AppendFormat("'{0}',", "parametros")
            sql.AppendFormat("'{0}',", "NominaXml_INV")
            sql.AppendFormat("'{0}',", "Datos de Empresas")
            sql.AppendFormat("'{0}',", "registros patronales")
            sql.AppendFormat("'{0}',", "departamentos")
            sql.AppendFormat("'{0}',", "puestos")
            sql.AppendFormat("'{0}',", "sucursal")
            sql.AppendFormat("'{0}',", "Datos de Nomina")
            sql.AppendFormat("'{0}',", "ABC de Trabajadores")
            sql.AppendFormat("'{0}',", "Conceptos")
            sql.AppendFormat("'{0}',", "parametros")
            sql.AppendFormat("'{0}',", "tipo de nomina")
            sql.AppendFormat("'{0}',", "tipos de bajas")
            sql.AppendFormat("'{0}',", "Clasificacion Baja")
            sql.AppendFormat("'{0}',", "Causas de Cambio de Puesto")
            sql.AppendFormat("'{0}',", "Ausentismo Trabajador")
            sql.AppendFormat("'{0}',", "Imss e Infonavit")
            sql.AppendFormat("'{0}',", "Datos de Rec Humanos")
            sql.AppendFormat("'{0}',", "Hist Trab Depto")
            sql.AppendFormat("'{0}',", "Hist Trab Puestos")
            sql.AppendFormat("'{0}',", "Hist Trab Sucursales")
            sql.AppendFormat("'{0}'", "tipo de nomina")
            sql.AppendLine(")")
            DataAccess.SqlHelper.ExecuteNonQuery(sql.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("VerifiStoreExist:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Truncates DetalleVisorSATNomina and DetalleVisorNomina and resets their two DES_BLOQ entries
    ''' in the same batch.
    ''' </summary>
    Public Sub LimpiarTablasvISOR()
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendFormat("TRUNCATE TABLE {0} ", "DetalleVisorSATNomina")
            sql.AppendFormat("TRUNCATE TABLE {0} ", "DetalleVisorNomina")
            sql.AppendFormat("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}', '{1}')", "DetalleVisorSATNomina", "DetalleVisorNomina")
            DataAccess.SqlHelper.ExecuteNonQuery(sql.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("VerifiStoreExist:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Runs the six cleanup methods in sequence. Each one sends its own batch, so if one throws,
    ''' the later ones do not run and the earlier ones are not undone here. The caught message is
    ''' wrapped again, so it carries the inner method's label after this one.
    ''' </summary>
    Public Sub LimpiaTablas()
        Try
            LimpiarTablasXML()
            LimpiarAcumuladosNomina()
            LimpiarTablasvISOR()
            LimpiaTablaConfiguracion()
            LimpiaTablaSubsidioEmpleado()
            LimpiaTablaNominaxml()
        Catch ex As Exception
            Throw New Exception(String.Format("VerifiStoreExist:{0}", ex.Message))
        End Try
    End Sub


    ''' <summary>
    ''' Clears NominaXml on its own. LimpiaTablas calls this last, after the other table groups.
    ''' </summary>
    Private Sub LimpiaTablaNominaxml()
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendFormat("TRUNCATE TABLE {0} ", "NominaXml")
            sql.AppendFormat("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", "NominaXml")
            DataAccess.SqlHelper.ExecuteNonQuery(sql.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("LimpiaTablaNominaxml:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Truncates NorberiaConfig, the table GetSummaryDetails reads TYPEIMPORT from. After this
    ''' call, GetSummaryDetails takes Clave and Concepto from the payroll lines instead of the
    ''' catalog.
    ''' </summary>
    Private Sub LimpiaTablaConfiguracion()
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendFormat("TRUNCATE TABLE {0} ", "NorberiaConfig")
            sql.AppendFormat("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", "NorberiaConfig")
            DataAccess.SqlHelper.ExecuteNonQuery(sql.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("LimpiaTablaConfiguracion:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Truncates EmpleadosSubsidio and resets its DES_BLOQ entry, following the same single-table
    ''' pattern as LimpiaTablaNominaxml.
    ''' </summary>
    Private Sub LimpiaTablaSubsidioEmpleado()
        Try
            Dim sql As New System.Text.StringBuilder
            sql.AppendFormat("TRUNCATE TABLE {0} ", "EmpleadosSubsidio")
            sql.AppendFormat("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", "EmpleadosSubsidio")
            DataAccess.SqlHelper.ExecuteNonQuery(sql.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("LimpiaTablaConfiguracion:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Returns two entries, Empleado first and then Recibos. They hold the number of distinct
    ''' NumEmpleado values in ComplementoNomina and the row count of ReciboNomina. With complements
    ''' for employees 10, 10 and 12 and three receipts, the result is Empleado=2 and Recibos=3.
    ''' </summary>
    Public Function GetTotals() As Generic.List(Of DictionaryEntry)
        Try
            Dim totals As New Generic.List(Of DictionaryEntry)
            Dim Sql As New System.Text.StringBuilder
            Sql.AppendLine("SELECT ")
            Sql.AppendFormat("DISTINCT {0}.{1} ", "ComplementoNomina", "NumEmpleado")
            Sql.AppendFormat("FROM {0} ", "ComplementoNomina")
            ' The employee count is the row count of the returned table, so every distinct value
            ' is brought to the client. A NULL NumEmpleado counts as one more distinct row.
            Dim percep As DataTable = DataAccess.SqlHelper.ExecuteDatatable(Sql.ToString, [GLOBAL].CONFIG.SystemConnectionString)
            totals.Add(New DictionaryEntry("Empleado", percep.Rows.Count))
            Sql.Clear()
            Sql.AppendLine("SELECT ")
            ' This string has no placeholders, so AppendFormat ignores the two extra arguments.
            Sql.AppendFormat("count(*) as Total ", "ComplementoNomina", "NumEmpleado")
            Sql.AppendFormat("FROM {0} ", "ReciboNomina")
            Dim Totalrecibos As Integer = Convert.ToInt32(DataAccess.SqlHelper.ExecuteScalar(Sql.ToString, [GLOBAL].CONFIG.SystemConnectionString, 999))
            totals.Add(New DictionaryEntry("Recibos", Totalrecibos))
            Return totals
        Catch ex As Exception
            Throw New Exception(String.Format("GetTotals:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Builds one UNION ALL query with three branches: perceptions (Tipo P), deductions (D) and
    ''' other payments (O). Each branch is summed by payment year and month, concept and SAT type.
    ''' When TypeReport is True, every branch also outputs and groups by
    ''' ComplementoNomina.NumEmpleado, giving one row per employee and concept. The flag is tested
    ''' in each branch because all branches must yield the same number of columns.
    ''' </summary>
    Public Function GetSummaryDetails(TypeReport As Boolean) As DataTable
        Try
            Dim Sql As New System.Text.StringBuilder
            ' If NorberiaConfig has no row, @TYPEIMPORT stays NULL and no CASE test is true. Clave
            ' and Concepto then come from the payroll lines rather than dbPERCDEDUSAT.
            Sql.AppendLine("DECLARE @IMPORTSAT NVARCHAR(15)='CATALOGOSAT' ")
            Sql.AppendLine("DECLARE @TYPEIMPORT NVARCHAR(15) ")
            ' @TYPEIMPORT takes its value from whichever single NorberiaConfig row TOP 1 returns.
            Sql.AppendFormat("SELECT TOP 1 @TYPEIMPORT = TYPEIMPORT FROM NorberiaConfig  ")

            Sql.AppendLine("SELECT ")
            Sql.AppendLine("'P' AS Tipo, ")
            Sql.AppendFormat("YEAR({0}.{1}) as Anio, ", "ComplementoNomina", "FechaPago")
            Sql.AppendFormat("MONTH({0}.{1}) AS Mes, ", "ComplementoNomina", "FechaPago")
            If TypeReport Then
                Sql.AppendFormat("{0}.{1}, ", "ComplementoNomina", "NumEmpleado")
            End If
            ' Clave and Concepto switch to the dbPERCDEDUSAT catalog when TYPEIMPORT equals
            ' CATALOGOSAT. The same CASE text must appear in the GROUP BY below, because SQL
            ' Server requires each non-aggregated select expression to be grouped.
            Sql.AppendFormat("CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Clave, ", "dbPERCDEDUSAT", "Clave", "PercepcionesNomina", "Clave")
            Sql.AppendFormat("CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Concepto, ", "dbPERCDEDUSAT", "Descripcion", "PercepcionesNomina", "Concepto")
            Sql.AppendFormat("SUM({0}.{1}) as {1}, ", "PercepcionesNomina", "ImporteExento")
            Sql.AppendFormat("SUM({0}.{1}) as {1}, ", "PercepcionesNomina", "ImporteGravado")
            ' Importe is exempt plus taxed. Lines with exempt amounts 100 and 50 and taxed amounts
            ' 200 and 0 in one group give ImporteExento 150, ImporteGravado 200 and Importe 350.
            Sql.AppendFormat("SUM({0}.{1} + {0}.{2}) as Importe, ", "PercepcionesNomina", "ImporteExento", "ImporteGravado")
            Sql.AppendFormat("{0}.{1} as ClaveSat ,", "PercepcionesNomina", "TipoPercepcion")
            Sql.AppendFormat("{0}.{1} as DescripcionSat ", "dbPERCDEDUSAT", "Descripcion")
            Sql.AppendFormat("FROM {0} ", "ComplementoNomina")
            Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "PercepcionesNomina", "IdComplementoNomina", "ComplementoNomina", "NUM_DOC")
            ' This is an inner join, so a perception whose TipoPercepcion has no dbPERCDEDUSAT row
            ' with Tipo P is left out of the summary entirely.
            Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='P' ", "dbPERCDEDUSAT", "Clave", "PercepcionesNomina", "TipoPercepcion", "Tipo")
            Sql.AppendLine("WHERE ")
            ' Rows whose NUM_DOC is 0 or below on either table are excluded.
            Sql.AppendFormat("{0}.{1} > 0 ", "ComplementoNomina", "NUM_DOC")
            Sql.AppendFormat("AND {0}.{1} > 0 ", "PercepcionesNomina", "NUM_DOC")
            If TypeReport Then
                ' In this argument list, {6}.{7} is dbPERCDEDUSAT.Clave and {6}.{8} is its
                ' Descripcion, so the CASE pair matches the Clave and Concepto expressions
                ' selected above.
                Sql.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) , {0}.{3}, CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END, CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{5} END, {6}.{8},{1}.{9} ", "ComplementoNomina", "PercepcionesNomina", "FechaPago", "NumEmpleado", "Clave", "Concepto", "dbPERCDEDUSAT", "Clave", "Descripcion", "TipoPercepcion")
            Else
                ' Here the argument order differs from the employee variant: {6}.{8} is
                ' dbPERCDEDUSAT.Clave and {6}.{7} is its Descripcion. Check the indexes against
                ' the list whenever either GROUP BY is edited.
                Sql.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) ,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{3} END,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END,{1}.{5},{6}.{7} ", "ComplementoNomina", "PercepcionesNomina", "FechaPago", "Clave", "Concepto", "TipoPercepcion", "dbPERCDEDUSAT", "Descripcion", "Clave")
            End If
            Sql.AppendLine("UNION ALL ")
            Sql.AppendLine("SELECT ")
            Sql.AppendLine("'D' AS Tipo, ")
            Sql.AppendFormat("YEAR({0}.{1}) as Anio, ", "ComplementoNomina", "FechaPago")
            Sql.AppendFormat("MONTH({0}.{1}) AS Mes, ", "ComplementoNomina", "FechaPago")
            If TypeReport Then
                Sql.AppendFormat("{0}.{1}, ", "ComplementoNomina", "NumEmpleado")
            End If
            Sql.AppendFormat("Case WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Clave, ", "dbPERCDEDUSAT", "Clave", "DeduccionesNomina", "Clave")
            Sql.AppendFormat("CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Concepto, ", "dbPERCDEDUSAT", "Descripcion", "DeduccionesNomina", "Concepto")
            ' Deductions have no exempt or taxed split, so the literal '0' fills those two
            ' positions. In a UNION ALL, result column names come from the first branch, so the
            ' alias written here from {0} does not rename anything.
            Sql.AppendFormat("'0' as {0}, ", "PercepcionesNomina", "ImporteExento")
            Sql.AppendFormat("'0' as {0},  ", "PercepcionesNomina", "ImporteGravado")
            Sql.AppendFormat("SUM({0}.{1}) as Importe ,", "DeduccionesNomina", "Importe")
            Sql.AppendFormat("{0}.{1} as ClaveSat ,", "DeduccionesNomina", "TipoDeduccion")
            Sql.AppendFormat("{0}.{1} as DescripcionSat ", "dbPERCDEDUSAT", "Descripcion")
            Sql.AppendFormat("FROM {0} ", "ComplementoNomina")
            Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "DeduccionesNomina", "IdComplementoNomina", "ComplementoNomina", "NUM_DOC")
            ' Deductions are matched to catalog rows with Tipo D, so the same Clave can describe a
            ' perception and a deduction separately.
            Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='D' ", "dbPERCDEDUSAT", "Clave", "DeduccionesNomina", "TipoDeduccion", "Tipo")
            Sql.AppendLine("WHERE ")
            Sql.AppendFormat("{0}.{1} > 0 ", "ComplementoNomina", "NUM_DOC")
            Sql.AppendFormat("AND {0}.{1} > 0 ", "DeduccionesNomina", "NUM_DOC")
            If TypeReport Then
                Sql.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) , {0}.{3},Case WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END, Case WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{5} END,{6}.{8},{1}.{9} ", "ComplementoNomina", "DeduccionesNomina", "FechaPago", "NumEmpleado", "Clave", "Concepto", "dbPERCDEDUSAT", "Clave", "Descripcion", "TipoDeduccion")
            Else
                Sql.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) ,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{3} END,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END,{1}.{5},{6}.{7} ", "ComplementoNomina", "DeduccionesNomina", "FechaPago", "Clave", "Concepto", "TipoDeduccion", "dbPERCDEDUSAT", "Descripcion", "Clave")
            End If
            Sql.AppendLine("UNION ALL ")
            Sql.AppendLine("SELECT ")
            Sql.AppendLine("'O' AS Tipo, ")
            Sql.AppendFormat("YEAR({0}.{1}) as Anio, ", "ComplementoNomina", "FechaPago")
            Sql.AppendFormat("MONTH({0}.{1}) AS Mes, ", "ComplementoNomina", "FechaPago")
            If TypeReport Then
                Sql.AppendFormat("{0}.{1}, ", "ComplementoNomina", "NumEmpleado")
            End If
            Sql.AppendFormat("Case WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Clave, ", "dbPERCDEDUSAT", "Clave", "OtrosPagosNomina", "Clave")
            Sql.AppendFormat("CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Concepto, ", "dbPERCDEDUSAT", "Descripcion", "OtrosPagosNomina", "Concepto")
            ' The same zero fillers as in the deduction branch keep the column count and order
            ' aligned with the perception branch.
            Sql.AppendFormat("'0' as {0}, ", "PercepcionesNomina", "ImporteExento")
            Sql.AppendFormat("'0' as {0},  ", "PercepcionesNomina", "ImporteGravado")
            Sql.AppendFormat("SUM({0}.{1}) as Importe, ", "OtrosPagosNomina", "Importe")
            Sql.AppendFormat("{0}.{1} as ClaveSat ,", "OtrosPagosNomina", "TipoOtroPago")
            Sql.AppendFormat("{0}.{1} as DescripcionSat ", "dbPERCDEDUSAT", "Descripcion")
            Sql.AppendFormat("FROM {0} ", "ComplementoNomina")
            Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", "OtrosPagosNomina", "IdComplementoNomina", "ComplementoNomina", "NUM_DOC")
            ' Other payments are matched to catalog rows with Tipo O, through TipoOtroPago.
            Sql.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='O' ", "dbPERCDEDUSAT", "Clave", "OtrosPagosNomina", "TipoOtroPago", "Tipo")
            Sql.AppendLine("WHERE ")
            Sql.AppendFormat("{0}.{1} > 0 ", "ComplementoNomina", "NUM_DOC")
            Sql.AppendFormat("AND {0}.{1} > 0 ", "OtrosPagosNomina", "NUM_DOC")
            If TypeReport Then
                Sql.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) , {0}.{3}, CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{5} END,{6}.{8},{1}.{9}", "ComplementoNomina", "OtrosPagosNomina", "FechaPago", "NumEmpleado", "Clave", "Concepto", "dbPERCDEDUSAT", "Clave", "Descripcion", "TipoOtroPago")
            Else
                Sql.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) ,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{3} END,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END,{1}.{5},{6}.{7} ", "ComplementoNomina", "OtrosPagosNomina", "FechaPago", "Clave", "Concepto", "TipoOtroPago", "dbPERCDEDUSAT", "Descripcion", "Clave")
            End If
            Return DataAccess.SqlHelper.ExecuteDatatable(Sql.ToString, [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(String.Format("GetSummaryDetails:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Adds a nullable one-character TIPO column to each of the six accumulation tables that lack
    ''' it, so calling the method again changes nothing. Each IF checks INFORMATION_SCHEMA.COLUMNS
    ''' by table and column name only, without a schema, so a same-named table in another schema
    ''' also satisfies the check.
    ''' </summary>
    Public Sub AddColumnTipo()
        Try
            Dim strSql As New System.Text.StringBuilder()
            strSql.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBTRABACUM_A' AND COLUMN_NAME = 'TIPO') ")
            strSql.AppendLine("BEGIN ")
            strSql.AppendLine("ALTER TABLE DBTRABACUM_A add TIPO NVARCHAR(1) ")
            strSql.AppendLine("END ")
            strSql.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBTRABACUM_B' AND COLUMN_NAME = 'TIPO') ")
            strSql.AppendLine("BEGIN ")
            strSql.AppendLine("ALTER TABLE DBTRABACUM_B add TIPO NVARCHAR(1) ")
            strSql.AppendLine("END ")
            strSql.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBTRABACUM_M' AND COLUMN_NAME = 'TIPO') ")
            strSql.AppendLine("BEGIN ")
            strSql.AppendLine("ALTER TABLE DBTRABACUM_M add TIPO NVARCHAR(1) ")
            strSql.AppendLine("END ")
            strSql.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBINVERTACUM_A' AND COLUMN_NAME = 'TIPO') ")
            strSql.AppendLine("BEGIN ")
            strSql.AppendLine("ALTER TABLE DBINVERTACUM_A add TIPO NVARCHAR(1) ")
            strSql.AppendLine("END ")
            strSql.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBINVERTACUM_B' AND COLUMN_NAME = 'TIPO') ")
            strSql.AppendLine("BEGIN ")
            strSql.AppendLine("ALTER TABLE DBINVERTACUM_B add TIPO NVARCHAR(1) ")
            strSql.AppendLine("END ")
            strSql.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBINVERTACUM_M' AND COLUMN_NAME = 'TIPO') ")
            strSql.AppendLine("BEGIN ")
            strSql.AppendLine("ALTER TABLE DBINVERTACUM_M add TIPO NVARCHAR(1) ")
            strSql.AppendLine("END ")
            DataAccess.SqlHelper.ExecuteNonQuery(strSql.ToString, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("AddColumnTipo:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Runs usp_RPT_REVERTACUMS with no parameters and returns the table the helper builds from it.
    ''' On failure, only the message is rethrown, with no method label in front.
    ''' </summary>
    Public Function GetValidaRevertAcum() As DataTable
        Try
            Return DataAccess.SqlHelper.GetTableFromStoredProcedure("usp_RPT_REVERTACUMS", CType(Nothing, Hashtable), [GLOBAL].CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Checks the staged TrabAcumuladosNomina rows against the company catalog (dbenc102), the
    ''' worker catalog (dbenc77) and the concept catalog (dbenc49). It returns one row per problem,
    ''' with columns NumEmpleado, Empresa, clave, Tipo and Error, and an empty table means every
    ''' company, worker and concept was found. ByRFC switches the company key from cve153 to txt205
    ''' and adds an RFC match for workers.
    ''' </summary>
    Public Function ValidaAcumuladosNomina(ByRFC As Boolean) As DataTable
        Try
            Dim sblValoresTabla As New System.Text.StringBuilder
            ' Temporary tables live in tempdb and take its default collation. The COLLATE
            ' DATABASE_DEFAULT in the concept joins below avoids collation conflicts when their
            ' text is compared with TrabAcumuladosNomina.
            sblValoresTabla.AppendLine("CREATE TABLE #VALIDACAT(NumEmpleado nvarchar(25), Empresa nvarchar(16), clave nvarchar(10), Tipo nvarchar(15), Error nvarchar(250))  ")
            sblValoresTabla.AppendLine("CREATE TABLE #NOTCONCEPTOS(CLAVE_CONCEPTO nvarchar(10), TIPO nvarchar(1)) ")

            sblValoresTabla.AppendLine("select Empresa into #NOTEMPRESAS from TrabAcumuladosNomina ")
            ' IIf yields an Object, and AppendFormat writes the chosen column name into the WHERE
            ' clause.
            sblValoresTabla.AppendFormat("where not exists(select * from dbenc102 where {0} = TrabAcumuladosNomina.Empresa) ", IIf(ByRFC, "txt205", "cve153"))
            sblValoresTabla.AppendLine("group by Empresa ")
            ' @@ROWCOUNT here is the number of rows the SELECT INTO just wrote, one per unknown
            ' company. The company error rows are therefore inserted only when at least one such
            ' company exists.
            sblValoresTabla.Append("IF @@ROWCOUNT > 0 BEGIN 
	                            INSERT INTO #VALIDACAT
	                            select '', TrabAcumuladosNomina.EMPRESA,'','Empresa','Empresa no existe'
	                            from TrabAcumuladosNomina 
	                            INNER JOIN #NOTEMPRESAS ON #NOTEMPRESAS.EMPRESA = TrabAcumuladosNomina.EMPRESA
	                            GROUP BY TrabAcumuladosNomina.EMPRESA
                            END

                            select CLAVE_TRABAJADOR, EMPRESA INTO #NOTRABAJADOR
                            from TrabAcumuladosNomina ")

            ' This is a LEFT join. For a company not in dbenc102, dbenc102.cve153 is NULL, so
            ' Cve340 = NULL is never true, and every worker of that company is also reported as
            ' missing.
            sblValoresTabla.AppendFormat("LEFT join dbenc102 on dbenc102.{0} = TrabAcumuladosNomina.Empresa ", IIf(ByRFC, "txt205", "cve153"))

            sblValoresTabla.AppendLine("where not exists(select * from dbenc77 ")
            If ByRFC Then
                ' With ByRFC, the worker must also have a dbenc73 record, reached through num75,
                ' whose txt123 equals RFC_TRABAJADOR. A matching CVE107 with a different RFC
                ' therefore counts as missing.
                sblValoresTabla.AppendLine("inner join dbenc73 on dbenc73.num_doc = dbenc77.num75 ")
            End If
            sblValoresTabla.AppendFormat("where CVE107 = TrabAcumuladosNomina.CLAVE_TRABAJADOR AND Cve340 =dbenc102.cve153 {0} )", IIf(ByRFC, "and dbenc73.txt123= TrabAcumuladosNomina.RFC_TRABAJADOR ", ""))
            sblValoresTabla.AppendLine("group by  CLAVE_TRABAJADOR, EMPRESA ")
            ' When more than one TrabAcumuladosNomina row has a non-null TIPO, concepts are
            ' matched on CVE93 and cve94. Otherwise they are matched on CVE93 alone. In both
            ' paths, "Concepto no existe" rows are written when at least one missing concept
            ' group was found.
            sblValoresTabla.Append(" IF @@ROWCOUNT > 0 BEGIN 
	                            INSERT INTO #VALIDACAT 
	                            SELECT TrabAcumuladosNomina.CLAVE_TRABAJADOR, TrabAcumuladosNomina.EMPRESA,'','Trabajador','Trabajador no existe' 
	                            FROM TrabAcumuladosNomina
	                            INNER JOIN #NOTRABAJADOR ON #NOTRABAJADOR.CLAVE_TRABAJADOR = TrabAcumuladosNomina.CLAVE_TRABAJADOR AND #NOTRABAJADOR.EMPRESA = TrabAcumuladosNomina.EMPRESA
	                            GROUP BY TrabAcumuladosNomina.CLAVE_TRABAJADOR, TrabAcumuladosNomina.EMPRESA
                            END

                            select num_doc into #Count from TrabAcumuladosNomina where not tipo is null
                            IF @@ROWCOUNT > 1 BEGIN 
	                            INSERT INTO #NOTCONCEPTOS
	                            SELECT TrabAcumuladosNomina.CLAVE_CONCEPTO, TrabAcumuladosNomina.TIPO
	                            from TrabAcumuladosNomina where not exists(select * from dbenc49 where CVE93 = TrabAcumuladosNomina.CLAVE_CONCEPTO AND cve94 =TrabAcumuladosNomina.Tipo ) 
	                            group by TrabAcumuladosNomina.CLAVE_CONCEPTO, TrabAcumuladosNomina.TIPO
	                            IF @@ROWCOUNT > 0 BEGIN 
		                            INSERT INTO #VALIDACAT 
		                            SELECT '', '',TrabAcumuladosNomina.CLAVE_CONCEPTO,'Concepto','Concepto no existe' 
		                            from TrabAcumuladosNomina 
		                            INNER JOIN #NOTCONCEPTOS  ON #NOTCONCEPTOS.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT = TrabAcumuladosNomina.CLAVE_CONCEPTO AND #NOTCONCEPTOS.TIPO COLLATE DATABASE_DEFAULT = TrabAcumuladosNomina.TIPO
		                            group by TrabAcumuladosNomina.CLAVE_CONCEPTO
	                            END	
                            END 
                            ELSE 
                            BEGIN 
	                            INSERT INTO #NOTCONCEPTOS
	                            SELECT TrabAcumuladosNomina.CLAVE_CONCEPTO , ''
	                            from TrabAcumuladosNomina where not exists(select * from dbenc49 where CVE93 = TrabAcumuladosNomina.CLAVE_CONCEPTO) 
	                            group by TrabAcumuladosNomina.CLAVE_CONCEPTO
	                            IF @@ROWCOUNT > 0 BEGIN 
		                            INSERT INTO #VALIDACAT 
		                            SELECT '', '',TrabAcumuladosNomina.CLAVE_CONCEPTO,'Concepto','Concepto no existe' 
		                            from TrabAcumuladosNomina 
		                            INNER JOIN #NOTCONCEPTOS  ON #NOTCONCEPTOS.CLAVE_CONCEPTO COLLATE DATABASE_DEFAULT = TrabAcumuladosNomina.CLAVE_CONCEPTO
		                            group by TrabAcumuladosNomina.CLAVE_CONCEPTO
	                            END	
                            END
 
                            select * from #VALIDACAT ORDER BY NumEmpleado ASC, EMPRESA ASC, CLAVE ASC 
                            DROP TABLE #VALIDACAT 
                            DROP TABLE #NOTEMPRESAS
                            DROP TABLE #NOTRABAJADOR
                            DROP TABLE #NOTCONCEPTOS
                            DROP TABLE #Count
                           ")

            ' Rows come back sorted by NumEmpleado, Empresa and clave. Concept errors carry an
            ' empty NumEmpleado and Empresa, and company errors an empty NumEmpleado, so concept
            ' rows sort first, then company rows, then worker rows.
            Return DataAccess.SqlHelper.ExecuteDatatable(sblValoresTabla.ToString, [GLOBAL].CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("ValidaAcumuladosNomina:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' For each payment month, sums the DeduccionesNomina_INV lines with TipoDeduccion '002'. Only
    ''' receipts in ReciboNomina_INV whose EmisorRFC equals RFC, and whose complement FechaPago
    ''' falls in year Anio, are included. The query narrows in steps through temporary tables:
    ''' receipts, then their complements with the month extracted, then those complements'
    ''' deductions. There is no Try block, so exceptions reach the caller unwrapped.
    ''' </summary>
    Public Function GetISRDetails(RFC As String, Anio As Integer, mes As Integer) As Object
        Dim Sql As New System.Text.StringBuilder
        ' Quotes in RFC are doubled before embedding. Anio is an Integer and is formatted straight
        ' into the year filter of the next statement.
        Sql.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO FROM ReciboNomina_INV WHERE EmisorRFC = '{0}'", Replace(RFC, "'", "''")))
        ' The FECHAPAGO column of #COMPLEMENTO holds only the month number, 1 to 12, which the
        ' final grouping and output use.
        Sql.AppendLine(String.Format("SELECT C.NUM_DOC, DATEPART(MONTH,C.FECHAPAGO) [FECHAPAGO] INTO #COMPLEMENTO FROM ComplementoNomina_INV C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {0}", Anio))
        Sql.AppendLine("SELECT D.Clave,D.TipoDeduccion, D.Concepto, D.Importe,C.FECHAPAGO INTO #DEDUCIONES FROM DeduccionesNomina_INV D
                            JOIN #COMPLEMENTO C ON C.NUM_DOC = D.IdComplementoNomina")
        ' Two '002' deductions in month 4 with the same Clave and Concepto, for 300 and 120, come
        ' out as one row with FECHAPAGO 4 and Importe 420. Lines of other types are dropped at
        ' this step.
        Sql.AppendLine("SELECT D.FECHAPAGO, D.TipoDeduccion,D.Clave,D.Concepto ,SUM(D.Importe) [Importe] FROM #DEDUCIONES D
                            WHERE D.TipoDeduccion = '002'
                            GROUP BY D.TipoDeduccion, D.FECHAPAGO, D.Clave,D.Concepto")
        Sql.AppendLine("DROP TABLE #RECIBO
							DROP TABLE #COMPLEMENTO
							DROP TABLE #DEDUCIONES")

        ' The SELECT INTO statements return no rows, so the table handed back comes from the
        ' grouped SELECT, returned with the declared type Object.
        Return DataAccess.SqlHelper.ExecuteDatatable(Sql.ToString, [GLOBAL].CONFIG.SystemConnectionString)
    End Function

End Class
End Namespace
