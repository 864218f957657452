' Maintains the payroll receipt tables in SQL Server. Each method builds a T-SQL batch as a string
' and hands it to SqlHelper with CONFIG.SystemConnectionString. Cleanup methods do one of two
' things: they delete duplicate or already-imported receipts together with their complement,
' line-item and XML child rows, or they truncate whole groups of tables and set FOL_ACT back to 1
' in DBCONF_BLOQ for the matching DES_BLOQ names. Setup methods drop and rerun import procedure
' scripts held in resources, then record report entries through CLS_ReportBAL; each entry's SQL is
' either an EXEC of that procedure or the resource text itself. Query methods return import
' totals, a monthly summary of perceptions, deductions and other payments, validation errors for
' TrabAcumuladosNomina, and deduction sums for one issuer and year. Each batch that uses #
' temporary tables creates and drops them within the same call, because they exist only for that
' session.
Imports System.Text
Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
    ''' <summary>
    ''' Data-access class with no fields, so calls do not depend on one another's state. Most
    ''' methods catch any exception and throw a new plain Exception whose message is a text prefix
    ''' followed by the original message. The inner exception is not attached, so callers get only
    ''' the text.
    ''' </summary>
    Public Class CLS_ImportINomina_DAL
        ''' <summary>
        ''' Removes every receipt that shares its UUID with a receipt of lower CVE_ENC, together
        ''' with its NominaXml rows and its complements, and the complements' deduction, perception,
        ''' other-payment and disability rows. For one UUID with CVE_ENC 1, 2 and 3, the self-join
        ''' yields the row with 2 once and the row with 3 twice, so both are deleted and the row
        ''' with 1 stays. Rows that tie on CVE_ENC match in neither direction and are all kept.
        ''' </summary>
        Public Sub DropDuplicates()
            Try
                Dim Query As New StringBuilder
                ' AppendLine puts every statement into one batch sent by a single call, so
                ' #BORRADORECIBO and #BORRADOCOMPLEMENTO stay visible from their SELECT INTO until
                ' the DROP TABLE statements at the end.
                Query.AppendLine("Select A.NUM_DOC INTO #BORRADORECIBO " & _
                                 " FROM RECIBONOMINA As A INNER Join RECIBONOMINA AS B ON B.UUID = A.UUID And A.CVE_ENC > B.CVE_ENC ")
                ' Complement ids are captured before any delete runs. Once the ComplementoNomina
                ' rows are gone, their NUM_DOC values could no longer be found to clear the child
                ' tables below.
                Query.AppendLine("Select COMPLEMENTONOMINA.NUM_DOC INTO #BORRADOCOMPLEMENTO FROM COMPLEMENTONOMINA " & _
                                 "INNER Join #BORRADORECIBO ON #BORRADORECIBO.NUM_DOC = COMPLEMENTONOMINA.IDRECIBONOMINA ")

                ' From here the order of the deletes does not matter, because each one joins a
                ' temp table filled earlier rather than the parent rows being removed.
                Query.AppendLine("DELETE RECIBONOMINA FROM RECIBONOMINA " & _
                                 "INNER Join #BORRADORECIBO ON #BORRADORECIBO.NUM_DOC = RECIBONOMINA.NUM_DOC ")
                ' Complements are matched through IdReciboNomina against the saved receipt NUM_DOC
                ' values, the same link that was used to fill #BORRADOCOMPLEMENTO.
                Query.AppendLine("DELETE COMPLEMENTONOMINA FROM COMPLEMENTONOMINA " & _
                                 "INNER Join #BORRADORECIBO ON #BORRADORECIBO.NUM_DOC = COMPLEMENTONOMINA.IdReciboNomina ")

                ' The four line-item tables are cleared through IDCOMPLEMENTONOMINA against the
                ' saved complement ids, so only children of duplicate receipts are touched.
                Query.AppendLine("DELETE DeduccionesNomina FROM DeduccionesNomina " & _
                                 "INNER Join #BORRADOCOMPLEMENTO ON #BORRADOCOMPLEMENTO.NUM_DOC = DeduccionesNomina.IDCOMPLEMENTONOMINA ")
                Query.AppendLine("DELETE PercepcionesNomina FROM PercepcionesNomina " & _
                                 "INNER Join #BORRADOCOMPLEMENTO ON #BORRADOCOMPLEMENTO.NUM_DOC = PercepcionesNomina.IDCOMPLEMENTONOMINA ")
                Query.AppendLine("DELETE OtrosPagosNomina FROM OtrosPagosNomina " & _
                                 "INNER Join #BORRADOCOMPLEMENTO ON #BORRADOCOMPLEMENTO.NUM_DOC = OtrosPagosNomina.IDCOMPLEMENTONOMINA ")
                Query.AppendLine("DELETE IncapacidadesNomina FROM IncapacidadesNomina " & _
                                 "INNER Join #BORRADOCOMPLEMENTO ON #BORRADOCOMPLEMENTO.NUM_DOC = IncapacidadesNomina.IDCOMPLEMENTONOMINA ")
                ' NominaXml hangs off the receipt, not the complement, so it joins #BORRADORECIBO.
                Query.AppendLine("DELETE NominaXml FROM NominaXml " & _
                                 "INNER Join #BORRADORECIBO ON #BORRADORECIBO.NUM_DOC = NominaXml.IdReciboNomina ")
                Query.AppendLine("DROP TABLE #BORRADOCOMPLEMENTO ")
                Query.AppendLine("DROP TABLE #BORRADORECIBO ")
                ' If any statement fails, the exception is caught below and its message comes back
                ' prefixed with DropDuplicates.
                SqlHelper.ExecuteNonQuery(Query.ToString(), CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("DropDuplicates:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Deletes each ReciboNomina row that already has a row in ReciboNomina_INV with the same
        ''' UUID and the same Cancelado value. It then removes that receipt's complements, their
        ''' perception, deduction and other-payment rows, and its NominaXml rows. The match uses
        ''' plain equality, so a receipt whose UUID or Cancelado is NULL on either side never
        ''' matches and stays in place.
        ''' </summary>
        Public Sub ValidaReciboUNICO()
            Try
                Dim Query As New StringBuilder
                'Validamos Recibos Existentes para pasarlos a temporal y borrarlos
                Query.AppendFormat("SELECT NUM_DOC INTO #VALIDARECIBO FROM {0} WHERE EXISTS(SELECT * FROM {1} WHERE {1}.{2} = {0}.{2} AND {1}.{3} = {0}.{3}) ", {"ReciboNomina", "ReciboNomina_INV", "UUID", "Cancelado"})
                ' Complement ids are saved before the complement delete, because the child deletes
                ' below still need them after the parent rows are gone.
                Query.AppendFormat("SELECT {0}.NUM_DOC INTO #VALIDACOMPLEMENTO FROM {0} INNER JOIN #VALIDARECIBO ON #VALIDARECIBO.NUM_DOC = {0}.{1} ", "ComplementoNomina", "IdReciboNomina")

                ' The receipt and complement deletes both join #VALIDARECIBO, so they can run in
                ' either order relative to each other.
                Query.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDARECIBO ON #VALIDARECIBO.NUM_DOC = {0}.NUM_DOC ", "ReciboNomina")
                Query.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDARECIBO ON #VALIDARECIBO.NUM_DOC = {0}.{1} ", "ComplementoNomina", "IdReciboNomina")

                'Delete Hija por Complemento
                Query.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDACOMPLEMENTO ON #VALIDACOMPLEMENTO.NUM_DOC = {0}.{1} ", "PercepcionesNomina", "IdComplementoNomina")
                Query.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDACOMPLEMENTO ON #VALIDACOMPLEMENTO.NUM_DOC = {0}.{1} ", "DeduccionesNomina", "IdComplementoNomina")
                Query.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDACOMPLEMENTO ON #VALIDACOMPLEMENTO.NUM_DOC = {0}.{1} ", "OtrosPagosNomina", "IdComplementoNomina")

                'ES UNA HIJA DEL RECIBO NOMINA
                Query.AppendFormat("DELETE {0} FROM {0} INNER JOIN #VALIDARECIBO ON #VALIDARECIBO.NUM_DOC = {0}.{1} ", "NominaXml", "IdReciboNomina")
                ' The temp tables are dropped at the end of the batch, so a repeat call in the
                ' same session can create them again with SELECT INTO.
                Query.AppendFormat("DROP TABLE #VALIDARECIBO ")
                Query.AppendFormat("DROP TABLE #VALIDACOMPLEMENTO ")

                SqlHelper.ExecuteNonQuery(Query.ToString(), CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("ValidaReciboUNICO:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Empties eight receipt-related tables and then sets FOL_ACT to 1 for the six DES_BLOQ
        ''' names listed. Each physical table name comes from CLS_MAESTRA.GetHeaderTableName, using
        ''' a CLS_MAESTRA instance built with the system connection. All the statements are
        ''' concatenated into one string and sent in a single ExecuteNonQuery call. SQL Server
        ''' refuses TRUNCATE on a table referenced by a foreign key, and such an error comes back
        ''' with the TrucateBooks prefix.
        ''' </summary>
        Public Sub TrucateBooks()
            Try
                Dim ReciboDAL As New CLS_MAESTRA() With {.ConnectionString = CONFIG.SystemConnectionString}
                Dim Query As String = String.Empty
                ' Each fragment ends with a space so the concatenated TRUNCATE statements stay
                ' separate.
                Query &= String.Format("TRUNCATE TABLE {0} ", ReciboDAL.GetHeaderTableName("ReciboNomina"))
                Query &= String.Format("TRUNCATE TABLE {0} ", ReciboDAL.GetHeaderTableName("ComplementoNomina"))
                Query &= String.Format("TRUNCATE TABLE {0} ", ReciboDAL.GetHeaderTableName("PercepcionesNomina"))
                Query &= String.Format("TRUNCATE TABLE {0} ", ReciboDAL.GetHeaderTableName("DeduccionesNomina"))
                Query &= String.Format("TRUNCATE TABLE {0} ", ReciboDAL.GetHeaderTableName("OtrosPagosNomina"))
                Query &= String.Format("TRUNCATE TABLE {0} ", ReciboDAL.GetHeaderTableName("IncapacidadesNomina"))
                Query &= String.Format("TRUNCATE TABLE {0} ", ReciboDAL.GetHeaderTableName("dbLogsErrorNomina"))
                Query &= String.Format("TRUNCATE TABLE {0} ", ReciboDAL.GetHeaderTableName("NominaXml"))
                ' The DES_BLOQ names are literal strings. They are not the names returned by
                ' GetHeaderTableName, so the reset matches rows by these exact texts.
                Query &= String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN " +
                                       "('{0}', '{1}', '{2}', '{3}', '{4}','{5}')",
                                       "ReciboNomina",
                                       "ComplementoNomina",
                                       "DeduccionesNomina",
                                       "PercepcionesNomina",
                                       "OtrosPagosNomina",
                                       "NominaXml")
                SqlHelper.ExecuteNonQuery(Query, CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("TrucateBooks:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Truncates the table that GetHeaderTableName returns for TrabAcumuladosNomina, then sets
        ''' FOL_ACT to 1 where DES_BLOQ is the literal name TrabAcumuladosNomina. Both statements go
        ''' in one call.
        ''' </summary>
        Public Sub TrucateBooksAcumuladosNOMINA()
            Try
                Dim ReciboDAL As New CLS_MAESTRA() With {.ConnectionString = CONFIG.SystemConnectionString}
                Dim Query As String = String.Empty
                Query &= String.Format("TRUNCATE TABLE {0} ", ReciboDAL.GetHeaderTableName("TrabAcumuladosNomina"))
                Query &= String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ = '{0}'",
                                       "TrabAcumuladosNomina")
                SqlHelper.ExecuteNonQuery(Query, CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("TrucateBooksAcumuladosNOMINA:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Truncates dbTRABACUM_A, dbTRABACUM_B and dbTRABACUM_M by fixed name. In the same batch
        ''' it sets FOL_ACT to 1 for the three DES_BLOQ entries Acumulados Anual, Mensual and
        ''' Bimestral. LimpiaTablas runs it as its second step.
        ''' </summary>
        Public Sub LimpiarAcumuladosNomina()
            Try
                Dim Query As String = String.Empty
                Query &= String.Format("TRUNCATE TABLE dbTRABACUM_A ")
                Query &= String.Format("TRUNCATE TABLE dbTRABACUM_B ")
                Query &= String.Format("TRUNCATE TABLE dbTRABACUM_M ")
                Query &= String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}','{1}','{2}')", "Acumulados Anual", "Acumulados Mensual", "Acumulados Bimestral")
                SqlHelper.ExecuteNonQuery(Query, CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("TrucateBooksAcumuladosNOMINA:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Returns whether any object with this exact name appears in sysobjects. The query has no
        ''' type filter, so a table or view with that name also yields True. A null name is treated
        ''' as empty, and each single quote is doubled before the name goes inside the SQL literal,
        ''' so O'X is sent as O''X. The batch selects 1 or 0, and Convert.ToBoolean turns 1 into
        ''' True and 0 into False.
        ''' </summary>
        Public Function VerifiStoreExist(ByVal StoredName As String) As Boolean
            Try
                Dim Query As New StringBuilder

                Query.AppendFormat("IF EXISTS (SELECT * FROM sysobjects WHERE name='{0}') BEGIN ", If(StoredName, String.Empty).Replace("'", "''"))
                Query.AppendLine("SELECT 1 ")
                Query.AppendLine("END ")
                Query.AppendLine("ELSE BEGIN ")
                Query.AppendLine("SELECT 0 ")
                Query.AppendLine("END ")
                Dim Result As Boolean = Convert.ToBoolean(SqlHelper.ExecuteScalar(Query.ToString(), CONFIG.SystemConnectionString))
                Return Result
            Catch ex As Exception
                Throw New Exception(String.Format("VerifiStoreExist:{0}", ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Drops SP_PROCESSMIGRATE if it exists, runs the QUERY_PRINICIPAL_MIGRACION3 resource
        ''' script, then saves the IMPORTNOMINAMAX report entry of type Administrador, whose SQL is
        ''' an EXEC of that procedure. The three steps are separate calls, so if a later step fails
        ''' the earlier ones are already applied.
        ''' </summary>
        Public Sub CreateProcedureImport()
            Try
                ' The existence check comes first, so DROP PROC is sent only when an object with
                ' that name is present, and the resource script then runs against a database
                ' without it.
                If VerifiStoreExist("SP_PROCESSMIGRATE") Then SqlHelper.ExecuteNonQuery("DROP PROC SP_PROCESSMIGRATE", CONFIG.SystemConnectionString)


                ' The resource text is sent unchanged as one batch through the system connection.
                SqlHelper.ExecuteNonQuery(My.Resources.QUERY_PRINICIPAL_MIGRACION3, CONFIG.SystemConnectionString)

                ' The report entry stores only this EXEC text. It refers to the procedure by name
                ' and does not hold its body.
                Dim Query As String = "EXEC SP_PROCESSMIGRATE"
                Dim BLL As New CONSOFT.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                ' An existing IMPORTNOMINAMAX entry is reused and overwritten. A new
                ' CLS_ReportInfo is built only when GetReport returns Nothing, and in both cases
                ' the same four fields are set before Save.
                Dim Report As CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = BLL.GetReport("IMPORTNOMINAMAX")
                If Report Is Nothing Then
                    Report = New CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                End If
                Report.Name = "IMPORTNOMINAMAX"
                Report.Description = "Reporte para importacion de recibos de nomina"
                Report.ReportType = CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.Administrador
                Report.SQLStatement = Query
                BLL.Save(Report, Nothing)
            Catch ex As Exception
                Throw New Exception(String.Format("Create Import:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Same three steps as CreateProcedureImport, applied to SP_PROCESSMIGRATENOMINA, the
        ''' ACUMULADOS_NOMINA_2 resource script and the IMPORTACUMULADOSNOMINA report entry.
        ''' </summary>
        Public Sub CreateProcedureImportAcumuladosNomina()
            Try
                If VerifiStoreExist("SP_PROCESSMIGRATENOMINA") Then SqlHelper.ExecuteNonQuery("DROP PROC SP_PROCESSMIGRATENOMINA", CONFIG.SystemConnectionString)

                SqlHelper.ExecuteNonQuery(My.Resources.ACUMULADOS_NOMINA_2, CONFIG.SystemConnectionString)

                Dim Query As String = "EXEC SP_PROCESSMIGRATENOMINA"
                Dim BLL As New CONSOFT.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                ' Looking the entry up by name first means repeated runs update one
                ' IMPORTACUMULADOSNOMINA entry instead of building a second object.
                Dim Report As CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = BLL.GetReport("IMPORTACUMULADOSNOMINA")
                If Report Is Nothing Then
                    Report = New CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                End If
                Report.Name = "IMPORTACUMULADOSNOMINA"
                Report.Description = "Reporte para importacion ACUMULADOS de nomina"
                Report.ReportType = CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.Administrador
                Report.SQLStatement = Query
                BLL.Save(Report, Nothing)
            Catch ex As Exception
                Throw New Exception(String.Format("CreateProcedureImportAcumuladosNomina:{0}", ex.Message))
            End Try
        End Sub
        ''' <summary>
        ''' Unlike the import setups, nothing is executed against the database here. The
        ''' QUERY_PARA_REVERTACUM resource text itself becomes the SQL statement of the REVERTACUMS
        ''' entry, which is created or overwritten through CLS_ReportBAL.
        ''' </summary>
        Public Sub CreateStoreSustituirAcum()
            Try
                Dim Query As String = My.Resources.QUERY_PARA_REVERTACUM
                Dim BLL As New CONSOFT.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim Report As CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = BLL.GetReport("REVERTACUMS")
                If Report Is Nothing Then
                    Report = New CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                End If
                Report.Name = "REVERTACUMS"
                Report.Description = "Reporte para hacer el procesos de verificacion de acumulados a revertir por anio y empresa"
                Report.ReportType = CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.Administrador
                Report.SQLStatement = Query
                BLL.Save(Report, Nothing)

            Catch ex As Exception
                Throw New Exception(String.Format("CreateStoreSustituirAcum:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Stores the CANCEL_TRABACUM resource text as the SQL of the CANCELTRABACUM report entry,
        ''' reusing an existing entry or creating one as the other setups do. No SQL runs directly.
        ''' </summary>
        Public Sub CreateProcedureCancelAcum()
            Try
                Dim Query As String = My.Resources.CANCEL_TRABACUM
                Dim BLL As New CONSOFT.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim Report As CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = BLL.GetReport("CANCELTRABACUM")
                If Report Is Nothing Then
                    Report = New CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                End If
                Report.Name = "CANCELTRABACUM"
                Report.Description = "Reporte para hacer el procesos cancelacion de acumulados trabajador"
                Report.ReportType = CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.Administrador
                Report.SQLStatement = Query
                BLL.Save(Report, Nothing)

            Catch ex As Exception
                Throw New Exception(String.Format("CreateStoreSustituirAcum:{0}", ex.Message))
            End Try
        End Sub


        ''' <summary>
        ''' Variant of CreateProcedureImportAcumuladosNomina. It drops
        ''' SP_PROCESSMIGRATENOMINA_SIN_RFC if present, runs the ACUMULADOS_NOMINA_2_SIN_RFC script,
        ''' and records the IMPORTACUMULADOSNOMINASINRFC entry whose SQL is an EXEC of that
        ''' procedure.
        ''' </summary>
        Public Sub CreateProcedureImportAcumuladosNominaTMP()
            Try
                If VerifiStoreExist("SP_PROCESSMIGRATENOMINA_SIN_RFC") Then SqlHelper.ExecuteNonQuery("DROP PROC SP_PROCESSMIGRATENOMINA_SIN_RFC", CONFIG.SystemConnectionString)

                SqlHelper.ExecuteNonQuery(My.Resources.ACUMULADOS_NOMINA_2_SIN_RFC, CONFIG.SystemConnectionString)

                Dim Query As String = "EXEC SP_PROCESSMIGRATENOMINA_SIN_RFC"
                Dim BLL As New CONSOFT.CoreFoundation.eBook.BusinessLayer.CLS_ReportBAL
                Dim Report As CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo = BLL.GetReport("IMPORTACUMULADOSNOMINASINRFC")
                If Report Is Nothing Then
                    Report = New CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo
                End If
                Report.Name = "IMPORTACUMULADOSNOMINASINRFC"
                Report.Description = "Reporte para importacion ACUMULADOS de nomina SIN RFC"
                Report.ReportType = CONSOFT.CoreFoundation.eBook.EntityObjects.CLS_ReportInfo.eReportType.Administrador
                Report.SQLStatement = Query
                BLL.Save(Report, Nothing)
            Catch ex As Exception
                Throw New Exception(String.Format("CreateProcedureImportAcumuladosNominaTMP:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Empties the catalog, folio and _INV import tables listed, plus BitacoraImportacion, in
        ''' one batch. It then sets FOL_ACT to 1 for the DES_BLOQ names gathered in the IN list
        ''' below. LimpiaTablas runs it first.
        ''' </summary>
        Public Sub LimpiarTablasXML()
            Try
                Dim Query As New StringBuilder
                ' AppendLine and AppendFormat fragments are mixed. Each ends with a line break or
                ' a space, which keeps the statements apart in the single batch.
                Query.AppendLine("TRUNCATE TABLE dbENC46 ")
                Query.AppendLine("TRUNCATE TABLE dbENC45 ")
                Query.AppendLine("TRUNCATE TABLE dbINVERTACUM_A ")
                Query.AppendLine("TRUNCATE TABLE dbINVERTACUM_B ")
                Query.AppendLine("TRUNCATE TABLE dbINVERTACUM_M ")
                Query.AppendLine("TRUNCATE TABLE dbCAT_GRUPOS ")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC128")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC7")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC102")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC2")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC5")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC73")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC77")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC49")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC45")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC46")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbDET46")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC10")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC84")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC105")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC129")
                Query.AppendLine("TRUNCATE TABLE dbHORARIOS ")
                Query.AppendLine("TRUNCATE TABLE dbENC1 ")
                Query.AppendLine("TRUNCATE TABLE dbDIVISIONES ")
                Query.AppendLine("TRUNCATE TABLE dbperfiles_det ")
                Query.AppendLine("TRUNCATE TABLE dbENC4 ")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC70")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC76")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC78")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC97")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC123")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC122")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "dbENC121")
                Query.AppendLine("TRUNCATE TABLE DBFOLIOUUID ")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "ReciboNomina_INV")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "ComplementoNomina_INV")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "DeduccionesNomina_INV")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "PercepcionesNomina_INV")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "OtrosPagosNomina_INV")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "BitacoraImportacion")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "NominaXml_INV")


                ' The IN list is built piece by piece. Every entry ends with a comma except the
                ' final one, so a new entry added after the last must also add a comma to the
                ' entry before it. A name repeated in the list does not change which rows are
                ' updated.
                Query.AppendLine("UPDATE DBCONF_BLOQ ")
                Query.AppendLine("SET FOL_ACT= 1 ")
                Query.AppendLine("WHERE ")
                Query.AppendLine("DES_BLOQ IN ( ")
                Query.AppendFormat("'{0}',", "ReciboNomina_INV")
                Query.AppendFormat("'{0}',", "ComplementoNomina_INV")
                Query.AppendFormat("'{0}',", "DeduccionesNomina_INV")
                Query.AppendFormat("'{0}',", "PercepcionesNomina_INV")
                Query.AppendFormat("'{0}',", "OtrosPagosNomina_INV")
                Query.AppendFormat("'{0}',", "parametros")
                Query.AppendFormat("'{0}',", "NominaXml_INV")
                Query.AppendFormat("'{0}',", "Datos de Empresas")
                Query.AppendFormat("'{0}',", "registros patronales")
                Query.AppendFormat("'{0}',", "departamentos")
                Query.AppendFormat("'{0}',", "puestos")
                Query.AppendFormat("'{0}',", "sucursal")

                '---Nomina
                Query.AppendFormat("'{0}',", "Datos de Nomina")
                Query.AppendFormat("'{0}',", "ABC de Trabajadores")
                Query.AppendFormat("'{0}',", "Conceptos")
                Query.AppendFormat("'{0}',", "parametros")
                Query.AppendFormat("'{0}',", "tipo de nomina")
                Query.AppendFormat("'{0}',", "tipos de bajas")
                Query.AppendFormat("'{0}',", "Clasificacion Baja")
                Query.AppendFormat("'{0}',", "Causas de Cambio de Puesto")
                Query.AppendFormat("'{0}',", "Ausentismo Trabajador")
                Query.AppendFormat("'{0}',", "Imss e Infonavit")
                Query.AppendFormat("'{0}',", "Datos de Rec Humanos")
                Query.AppendFormat("'{0}',", "Hist Trab Depto")
                Query.AppendFormat("'{0}',", "Hist Trab Puestos")
                Query.AppendFormat("'{0}',", "Hist Trab Sucursales")
                Query.AppendFormat("'{0}'", "tipo de nomina")
                '---Fin de Nomina
                Query.AppendLine(")")
                SqlHelper.ExecuteNonQuery(Query.ToString(), CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("VerifiStoreExist:{0}", ex.Message))
            End Try

        End Sub

        ''' <summary>
        ''' Truncates DetalleVisorSATNomina and DetalleVisorNomina, then sets FOL_ACT to 1 for the
        ''' DES_BLOQ entries with those same two names, in one call.
        ''' </summary>
        Public Sub LimpiarTablasvISOR()
            Try
                Dim Query As New StringBuilder
                Query.AppendFormat("TRUNCATE TABLE {0} ", "DetalleVisorSATNomina")
                Query.AppendFormat("TRUNCATE TABLE {0} ", "DetalleVisorNomina")
                Query.AppendFormat("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}', '{1}')", "DetalleVisorSATNomina", "DetalleVisorNomina")
                SqlHelper.ExecuteNonQuery(Query.ToString(), CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("VerifiStoreExist:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Runs six cleanup steps in a fixed order, each as its own database call. If one throws,
        ''' the remaining steps are skipped and the steps already run are not undone. The error is
        ''' wrapped again, so the message carries this method's prefix ahead of the failing step's
        ''' prefix.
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
        ''' Truncates NominaXml and sets FOL_ACT to 1 for DES_BLOQ 'NominaXml', as the last step of
        ''' LimpiaTablas.
        ''' </summary>
        Private Sub LimpiaTablaNominaxml()
            Try
                Dim Query As New StringBuilder
                Query.AppendFormat("TRUNCATE TABLE {0} ", "NominaXml")
                Query.AppendFormat("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", "NominaXml")
                SqlHelper.ExecuteNonQuery(Query.ToString(), CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("LimpiaTablaNominaxml:{0}", ex.Message))
            End Try
        End Sub
        ''' <summary>
        ''' Truncates NorberiaConfig and resets its DES_BLOQ entry. GetSummaryDetails reads
        ''' TYPEIMPORT from this table, so after this step its summaries take Clave and Concepto
        ''' from the payroll tables.
        ''' </summary>
        Private Sub LimpiaTablaConfiguracion()
            Try
                Dim Query As New StringBuilder
                Query.AppendFormat("TRUNCATE TABLE {0} ", "NorberiaConfig")
                Query.AppendFormat("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", "NorberiaConfig")
                SqlHelper.ExecuteNonQuery(Query.ToString(), CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("LimpiaTablaConfiguracion:{0}", ex.Message))
            End Try
        End Sub
        ''' <summary>
        ''' Truncates EmpleadosSubsidio and sets FOL_ACT to 1 for the DES_BLOQ of the same name, in
        ''' one call.
        ''' </summary>
        Private Sub LimpiaTablaSubsidioEmpleado()
            Try
                Dim Query As New StringBuilder
                Query.AppendFormat("TRUNCATE TABLE {0} ", "EmpleadosSubsidio")
                Query.AppendFormat("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", "EmpleadosSubsidio")
                SqlHelper.ExecuteNonQuery(Query.ToString(), CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("LimpiaTablaConfiguracion:{0}", ex.Message))
            End Try
        End Sub
        ''' <summary>
        ''' Returns two counts for the imported receipts. Empleado is the number of distinct
        ''' NumEmpleado values in ComplementoNomina, and Recibos is the total number of rows in
        ''' ReciboNomina.
        ''' </summary>
        Public Function GetTotals() As List(Of DictionaryEntry)
            Try
                Dim Totals As New List(Of DictionaryEntry)
                Dim Query As New StringBuilder
                Query.AppendLine("SELECT ")
                Query.AppendFormat("DISTINCT {0}.{1} ", "ComplementoNomina", "NumEmpleado")
                Query.AppendFormat("FROM {0} ", "ComplementoNomina")
                ' The whole distinct list is loaded only to count its rows. Complements for
                ' employees 10, 10 and 12 give two rows, so Empleado is 2. A NULL NumEmpleado
                ' counts as one more distinct value.
                Dim DT As Data.DataTable = SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString)
                Totals.Add(New DictionaryEntry("Empleado", DT.Rows.Count))
                ' Clear reuses the builder, so the second query starts from empty text.
                Query.Clear()
                Query.AppendLine("SELECT ")
                Query.AppendFormat("count(*) as Total ", "ComplementoNomina", "NumEmpleado")
                Query.AppendFormat("FROM {0} ", "ReciboNomina")
                ' count(*) counts every ReciboNomina row, including receipts that have no
                ' complement. Convert.ToInt32 turns the scalar into the Integer stored in the
                ' entry.
                Dim Recibos As Integer = Convert.ToInt32(SqlHelper.ExecuteScalar(Query.ToString, CONFIG.SystemConnectionString, 999))
                Totals.Add(New DictionaryEntry("Recibos", Recibos))
                ' The entries come back in a fixed order, Empleado then Recibos, each with an
                ' Integer as its Value.
                Return Totals
            Catch ex As Exception
                Throw New Exception(String.Format("GetTotals:{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Returns one table with monthly totals of perceptions (Tipo P), deductions (D) and other
        ''' payments (O), joined by UNION ALL. Rows are grouped by payment year and month, by key
        ''' and concept, and by catalog code and description. When TypeReport is True they are also
        ''' grouped per employee.
        ''' </summary>
        Public Function GetSummaryDetails(ByVal TypeReport As Boolean) As Data.DataTable
            Try
                Dim Query As New StringBuilder
                ' @TYPEIMPORT is read from the first NorberiaConfig row returned. When it equals
                ' CATALOGOSAT, Clave and Concepto come from dbPERCDEDUSAT; otherwise they come
                ' from the payroll line table. With NorberiaConfig empty the variable stays NULL,
                ' the comparison is not true, and the ELSE branch is used.
                Query.AppendLine("DECLARE @IMPORTSAT NVARCHAR(15)='CATALOGOSAT' ")
                Query.AppendLine("DECLARE @TYPEIMPORT NVARCHAR(15) ")
                Query.AppendFormat("SELECT TOP 1 @TYPEIMPORT = TYPEIMPORT FROM NorberiaConfig  ")
                Query.AppendLine("SELECT ")
                ''---PERCEPCIONES-----
                Query.AppendLine("'P' AS Tipo, ")
                Query.AppendFormat("YEAR({0}.{1}) as Anio, ", "ComplementoNomina", "FechaPago")
                Query.AppendFormat("MONTH({0}.{1}) AS Mes, ", "ComplementoNomina", "FechaPago")
                ' TypeReport adds NumEmpleado as the fourth column. The same flag is tested in all
                ' three branches, so every SELECT of the UNION ALL has the same column count:
                ' eleven with the flag and ten without.
                If TypeReport Then
                    Query.AppendFormat("{0}.{1}, ", "ComplementoNomina", "NumEmpleado")
                End If
                Query.AppendFormat("CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Clave, ", {"dbPERCDEDUSAT", "Clave", "PercepcionesNomina", "Clave"})
                Query.AppendFormat("CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Concepto, ", {"dbPERCDEDUSAT", "Descripcion", "PercepcionesNomina", "Concepto"})
                ' Example: two perception rows in the same month and key, with exempt 100 and 200
                ' and taxed 250 and 300, give ImporteExento 300, ImporteGravado 550 and Importe
                ' 850.
                Query.AppendFormat("SUM({0}.{1}) as {1}, ", "PercepcionesNomina", "ImporteExento")
                Query.AppendFormat("SUM({0}.{1}) as {1}, ", "PercepcionesNomina", "ImporteGravado")
                Query.AppendFormat("SUM({0}.{1} + {0}.{2}) as Importe, ", "PercepcionesNomina", "ImporteExento", "ImporteGravado")
                Query.AppendFormat("{0}.{1} as ClaveSat ,", "PercepcionesNomina", "TipoPercepcion")
                Query.AppendFormat("{0}.{1} as DescripcionSat ", "dbPERCDEDUSAT", "Descripcion")
                Query.AppendFormat("FROM {0} ", "ComplementoNomina")
                Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", {"PercepcionesNomina", "IdComplementoNomina", "ComplementoNomina", "NUM_DOC"})
                ' The inner join on dbPERCDEDUSAT with Tipo 'P' drops any perception whose
                ' TipoPercepcion has no matching catalog Clave. Such rows are missing from the
                ' totals in both import modes.
                Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='P' ", {"dbPERCDEDUSAT", "Clave", "PercepcionesNomina", "TipoPercepcion", "Tipo"})
                Query.AppendLine("WHERE ")
                ' Only rows with NUM_DOC above zero on both the complement and the line are
                ' counted.
                Query.AppendFormat("{0}.{1} > 0 ", "ComplementoNomina", "NUM_DOC")
                Query.AppendFormat("AND {0}.{1} > 0 ", "PercepcionesNomina", "NUM_DOC")
                If TypeReport Then
                    ' The two GROUP BY forms fill their placeholders from arrays in different
                    ' orders, but each rebuilds exactly the non-aggregated SELECT expressions.
                    ' With the flag, {3} is NumEmpleado and {9} is TipoPercepcion; without it, {3}
                    ' is Clave and {5} is TipoPercepcion. Any change to a SELECT CASE must be
                    ' repeated here, or SQL Server rejects the non-grouped column.
                    Query.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) , {0}.{3}, CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END, CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{5} END, {6}.{8},{1}.{9} ",
                                           {"ComplementoNomina", "PercepcionesNomina", "FechaPago", "NumEmpleado", "Clave", "Concepto", "dbPERCDEDUSAT", "Clave", "Descripcion", "TipoPercepcion"})
                Else
                    Query.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) ,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{3} END,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END,{1}.{5},{6}.{7} ",
                                           {"ComplementoNomina", "PercepcionesNomina", "FechaPago", "Clave", "Concepto", "TipoPercepcion", "dbPERCDEDUSAT", "Descripcion", "Clave"})
                End If
                ''---DEDUCCIONES----
                Query.AppendLine("UNION ALL ")
                ' A UNION ALL takes its column names from the first SELECT, so the aliases in this
                ' branch rename nothing; only the position of each column matters.
                Query.AppendLine("SELECT ")
                Query.AppendLine("'D' AS Tipo, ")
                Query.AppendFormat("YEAR({0}.{1}) as Anio, ", "ComplementoNomina", "FechaPago")
                Query.AppendFormat("MONTH({0}.{1}) AS Mes, ", "ComplementoNomina", "FechaPago")
                If TypeReport Then
                    Query.AppendFormat("{0}.{1}, ", "ComplementoNomina", "NumEmpleado")
                End If
                Query.AppendFormat("Case WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Clave, ", {"dbPERCDEDUSAT", "Clave", "DeduccionesNomina", "Clave"})
                Query.AppendFormat("CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Concepto, ", {"dbPERCDEDUSAT", "Descripcion", "DeduccionesNomina", "Concepto"})
                ' Deductions have no exempt or taxed split. The text '0' fills both positions and
                ' is converted to the type of the perception branch's sums under SQL Server's type
                ' precedence.
                Query.AppendFormat("'0' as {0}, ", "PercepcionesNomina", "ImporteExento")
                Query.AppendFormat("'0' as {0},  ", "PercepcionesNomina", "ImporteGravado")
                Query.AppendFormat("SUM({0}.{1}) as Importe ,", "DeduccionesNomina", "Importe")
                Query.AppendFormat("{0}.{1} as ClaveSat ,", "DeduccionesNomina", "TipoDeduccion")
                Query.AppendFormat("{0}.{1} as DescripcionSat ", "dbPERCDEDUSAT", "Descripcion")
                Query.AppendFormat("FROM {0} ", "ComplementoNomina")
                Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", {"DeduccionesNomina", "IdComplementoNomina", "ComplementoNomina", "NUM_DOC"})
                ' Deductions join the catalog on TipoDeduccion with Tipo 'D', so the same key can
                ' mean different entries for perceptions and deductions.
                Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='D' ", {"dbPERCDEDUSAT", "Clave", "DeduccionesNomina", "TipoDeduccion", "Tipo"})
                Query.AppendLine("WHERE ")
                Query.AppendFormat("{0}.{1} > 0 ", "ComplementoNomina", "NUM_DOC")
                Query.AppendFormat("AND {0}.{1} > 0 ", "DeduccionesNomina", "NUM_DOC")
                If TypeReport Then
                    ' Same pattern as the perception grouping, with DeduccionesNomina in {1} and
                    ' TipoDeduccion in the last slot of each array.
                    Query.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) , {0}.{3},Case WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END, Case WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{5} END,{6}.{8},{1}.{9} ",
                                           {"ComplementoNomina", "DeduccionesNomina", "FechaPago", "NumEmpleado", "Clave", "Concepto", "dbPERCDEDUSAT", "Clave", "Descripcion", "TipoDeduccion"})
                Else
                    Query.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) ,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{3} END,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END,{1}.{5},{6}.{7} ",
                                           {"ComplementoNomina", "DeduccionesNomina", "FechaPago", "Clave", "Concepto", "TipoDeduccion", "dbPERCDEDUSAT", "Descripcion", "Clave"})
                End If

                ''---OTROS PAGOS----
                Query.AppendLine("UNION ALL ")
                Query.AppendLine("SELECT ")
                ' The other-payments branch mirrors the deduction branch: zero placeholders for
                ' the split, SUM of Importe, and a catalog join on TipoOtroPago with Tipo 'O'.
                Query.AppendLine("'O' AS Tipo, ")
                Query.AppendFormat("YEAR({0}.{1}) as Anio, ", "ComplementoNomina", "FechaPago")
                Query.AppendFormat("MONTH({0}.{1}) AS Mes, ", "ComplementoNomina", "FechaPago")
                If TypeReport Then
                    Query.AppendFormat("{0}.{1}, ", "ComplementoNomina", "NumEmpleado")
                End If
                Query.AppendFormat("Case WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Clave, ", {"dbPERCDEDUSAT", "Clave", "OtrosPagosNomina", "Clave"})
                Query.AppendFormat("CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {0}.{1} ELSE {2}.{3} END AS Concepto, ", {"dbPERCDEDUSAT", "Descripcion", "OtrosPagosNomina", "Concepto"})
                Query.AppendFormat("'0' as {0}, ", "PercepcionesNomina", "ImporteExento")
                Query.AppendFormat("'0' as {0},  ", "PercepcionesNomina", "ImporteGravado")
                Query.AppendFormat("SUM({0}.{1}) as Importe, ", "OtrosPagosNomina", "Importe")
                Query.AppendFormat("{0}.{1} as ClaveSat ,", "OtrosPagosNomina", "TipoOtroPago")
                Query.AppendFormat("{0}.{1} as DescripcionSat ", "dbPERCDEDUSAT", "Descripcion")
                Query.AppendFormat("FROM {0} ", "ComplementoNomina")
                Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} ", {"OtrosPagosNomina", "IdComplementoNomina", "ComplementoNomina", "NUM_DOC"})
                Query.AppendFormat("INNER JOIN {0} ON {0}.{1} = {2}.{3} AND {0}.{4}='O' ", {"dbPERCDEDUSAT", "Clave", "OtrosPagosNomina", "TipoOtroPago", "Tipo"})
                Query.AppendLine("WHERE ")
                Query.AppendFormat("{0}.{1} > 0 ", "ComplementoNomina", "NUM_DOC")
                Query.AppendFormat("AND {0}.{1} > 0 ", "OtrosPagosNomina", "NUM_DOC")
                If TypeReport Then
                    ' The grouping must list the same expressions as this branch's SELECT, in the
                    ' same way as the two branches above.
                    Query.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) , {0}.{3}, CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{5} END,{6}.{8},{1}.{9}",
                                     {"ComplementoNomina", "OtrosPagosNomina", "FechaPago", "NumEmpleado", "Clave", "Concepto", "dbPERCDEDUSAT", "Clave", "Descripcion", "TipoOtroPago"})

                Else
                    Query.AppendFormat("GROUP BY Year({0}.{2}), Month({0}.{2}) ,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{8} ELSE {1}.{3} END,CASE WHEN  @TYPEIMPORT=@IMPORTSAT THEN {6}.{7} ELSE {1}.{4} END,{1}.{5},{6}.{7} ",
                                 {"ComplementoNomina", "OtrosPagosNomina", "FechaPago", "Clave", "Concepto", "TipoOtroPago", "dbPERCDEDUSAT", "Descripcion", "Clave"})
                End If
                ' The batch's only result set is the UNION ALL, so the returned table holds P, D
                ' and O rows together, in no ORDER BY order.
                Return SqlHelper.ExecuteDatatable(Query.ToString, CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(String.Format("GetSummaryDetails:{0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Adds a TIPO NVARCHAR(1) column to each of the six accumulation tables that lacks one.
        ''' Each ALTER is guarded by an INFORMATION_SCHEMA.COLUMNS check, so running it again leaves
        ''' tables that already have the column unchanged. The match is by table name only, without
        ''' a schema.
        ''' </summary>
        Public Sub AddColumnTipo()
            Try
                Dim Query As New StringBuilder
                Query.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBTRABACUM_A' AND COLUMN_NAME = 'TIPO') ")
                Query.AppendLine("BEGIN ")
                Query.AppendLine("ALTER TABLE DBTRABACUM_A add TIPO NVARCHAR(1) ")
                Query.AppendLine("END ")

                Query.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBTRABACUM_B' AND COLUMN_NAME = 'TIPO') ")
                Query.AppendLine("BEGIN ")
                Query.AppendLine("ALTER TABLE DBTRABACUM_B add TIPO NVARCHAR(1) ")
                Query.AppendLine("END ")

                Query.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBTRABACUM_M' AND COLUMN_NAME = 'TIPO') ")
                Query.AppendLine("BEGIN ")
                Query.AppendLine("ALTER TABLE DBTRABACUM_M add TIPO NVARCHAR(1) ")
                Query.AppendLine("END ")

                Query.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBINVERTACUM_A' AND COLUMN_NAME = 'TIPO') ")
                Query.AppendLine("BEGIN ")
                Query.AppendLine("ALTER TABLE DBINVERTACUM_A add TIPO NVARCHAR(1) ")
                Query.AppendLine("END ")

                Query.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBINVERTACUM_B' AND COLUMN_NAME = 'TIPO') ")
                Query.AppendLine("BEGIN ")
                Query.AppendLine("ALTER TABLE DBINVERTACUM_B add TIPO NVARCHAR(1) ")
                Query.AppendLine("END ")

                Query.AppendLine("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME =  'DBINVERTACUM_M' AND COLUMN_NAME = 'TIPO') ")
                Query.AppendLine("BEGIN ")
                Query.AppendLine("ALTER TABLE DBINVERTACUM_M add TIPO NVARCHAR(1) ")
                Query.AppendLine("END ")
                SqlHelper.ExecuteNonQuery(Query.ToString, CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("AddColumnTipo:{0}", ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Runs the stored procedure usp_RPT_REVERTACUMS with no parameters and returns its table.
        ''' Errors are rethrown with the original message and no prefix.
        ''' </summary>
        Public Function GetValidaRevertAcum() As Data.DataTable
            Try
                Return SqlHelper.GetTableFromStoredProcedure("usp_RPT_REVERTACUMS", Nothing, CONFIG.SystemConnectionString, 9999)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Checks the staged TrabAcumuladosNomina rows against the catalogs. It returns one row per
        ''' company, worker or concept that cannot be found, with Tipo set to Empresa, Trabajador or
        ''' Concepto and a fixed Error text. ByRFC selects which dbenc102 column identifies a
        ''' company, and whether workers must also match on RFC_TRABAJADOR.
        ''' </summary>
        Public Function ValidaAcumuladosNomina(ByVal ByRFC As Boolean) As Data.DataTable
            Try
                Dim Query As StringBuilder = New StringBuilder()
                Dim QueryRevert As StringBuilder = New StringBuilder()
                ' Column sizes limit the values kept. A company value longer than 16 characters or
                ' a concept key longer than 10 makes the INSERT fail under SQL Server's default
                ' settings.
                QueryRevert.AppendLine("CREATE TABLE #VALIDACAT(NumEmpleado nvarchar(25), Empresa nvarchar(16), clave nvarchar(10), Tipo nvarchar(15), Error nvarchar(250))  ")
                QueryRevert.AppendLine("CREATE TABLE #NOTCONCEPTOS(CLAVE_CONCEPTO nvarchar(10), TIPO nvarchar(1)) ")
                QueryRevert.AppendLine("select Empresa into #NOTEMPRESAS from TrabAcumuladosNomina ")
                ' IIf picks txt205 when ByRFC is True and cve153 otherwise. The same choice is
                ' repeated in the worker join below, so both checks compare the company against
                ' one column.
                QueryRevert.AppendFormat("where not exists(select * from dbenc102 where {0} = TrabAcumuladosNomina.Empresa) ", IIf(ByRFC, "txt205", "cve153"))
                QueryRevert.AppendLine("group by Empresa ")
                ' @@ROWCOUNT here holds the number of rows the preceding SELECT INTO wrote to
                ' #NOTEMPRESAS, so the insert runs only when at least one company is unknown,
                ' giving one row per company.
                QueryRevert.Append("IF @@ROWCOUNT > 0 BEGIN 
	                            INSERT INTO #VALIDACAT
	                            select '', TrabAcumuladosNomina.EMPRESA,'','Empresa','Empresa no existe'
	                            from TrabAcumuladosNomina 
	                            INNER JOIN #NOTEMPRESAS ON #NOTEMPRESAS.EMPRESA = TrabAcumuladosNomina.EMPRESA
	                            GROUP BY TrabAcumuladosNomina.EMPRESA
                            END

                            select CLAVE_TRABAJADOR, EMPRESA INTO #NOTRABAJADOR
                            from TrabAcumuladosNomina ")
                ' The LEFT JOIN keeps rows whose company is unknown. For those rows
                ' dbenc102.cve153 is NULL, Cve340 can never equal it, and every worker of an
                ' unknown company is also reported as not existing.
                QueryRevert.AppendFormat("LEFT join dbenc102 on dbenc102.{0} = TrabAcumuladosNomina.Empresa ", IIf(ByRFC, "txt205", "cve153"))
                QueryRevert.AppendLine("where not exists(select * from dbenc77 ")
                ' With ByRFC, a worker counts as found only if the dbenc73 row reached through
                ' num75 also has txt123 equal to RFC_TRABAJADOR. A worker key that matches under a
                ' different RFC is reported.
                If ByRFC Then QueryRevert.AppendLine("inner join dbenc73 on dbenc73.num_doc = dbenc77.num75 ")
                QueryRevert.AppendFormat("where CVE107 = TrabAcumuladosNomina.CLAVE_TRABAJADOR AND Cve340 =dbenc102.cve153 {0} )", IIf(ByRFC, "and dbenc73.txt123= TrabAcumuladosNomina.RFC_TRABAJADOR ", ""))
                QueryRevert.AppendLine("group by  CLAVE_TRABAJADOR, EMPRESA ")
                ' The concept check depends on how many staged rows have a non-null tipo. When
                ' more than one does, concepts must match dbenc49 on both CVE93 and cve94; with
                ' one or none, only CVE93 is compared. COLLATE DATABASE_DEFAULT is needed because
                ' #NOTCONCEPTOS is created in tempdb with tempdb's collation, and comparing it
                ' with user-database columns could otherwise raise a collation conflict.
                QueryRevert.Append(" IF @@ROWCOUNT > 0 BEGIN 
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
	                            IF @@ROWCOUNT > 1 BEGIN 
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
	                            IF @@ROWCOUNT > 1 BEGIN 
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

                Query.Append("CREATE TABLE #VALIDACAT(NumEmpleado nvarchar(25), Empresa nvarchar(16), clave nvarchar(10), Tipo nvarchar(15), Error nvarchar(250)) 
                            CREATE TABLE #NOTCONCEPTOS(CLAVE_CONCEPTO nvarchar(10), TIPO nvarchar(1))
                            select Empresa into #NOTEMPRESAS from TrabAcumuladosNomina 
                                where not exists(select * from dbenc102 where txt205 = TrabAcumuladosNomina.Empresa) 
                                group by Empresa
                            IF @@ROWCOUNT > 0 BEGIN 
	                            INSERT INTO #VALIDACAT
	                            select '', TrabAcumuladosNomina.EMPRESA,'','Empresa','Empresa no existe'
	                            from TrabAcumuladosNomina 
	                            INNER JOIN #NOTEMPRESAS ON #NOTEMPRESAS.EMPRESA = TrabAcumuladosNomina.EMPRESA
	                            GROUP BY TrabAcumuladosNomina.EMPRESA
                            END

                            select CLAVE_TRABAJADOR, EMPRESA INTO #NOTRABAJADOR
                            from TrabAcumuladosNomina 
                            LEFT join dbenc102 on dbenc102.txt205 = TrabAcumuladosNomina.Empresa
                            where not exists(select * from dbenc77 
                            inner join dbenc73 on dbenc73.num_doc = dbenc77.num75
                            where CVE107 = TrabAcumuladosNomina.CLAVE_TRABAJADOR AND Cve340 =dbenc102.cve153 and dbenc73.txt123= TrabAcumuladosNomina.RFC_TRABAJADOR )
                            group by  CLAVE_TRABAJADOR, EMPRESA

                            IF @@ROWCOUNT > 0 BEGIN 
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
	                            IF @@ROWCOUNT > 1 BEGIN 
		                            INSERT INTO #VALIDACAT 
		                            SELECT '', '',TrabAcumuladosNomina.CLAVE_CONCEPTO,'Concepto','Concepto no existe' 
		                            from TrabAcumuladosNomina 
		                            INNER JOIN #NOTCONCEPTOS  ON #NOTCONCEPTOS.CLAVE_CONCEPTO = TrabAcumuladosNomina.CLAVE_CONCEPTO AND #NOTCONCEPTOS.TIPO = TrabAcumuladosNomina.TIPO
		                            group by TrabAcumuladosNomina.CLAVE_CONCEPTO
	                            END	
                            END 
                            ELSE 
                            BEGIN 
	                            INSERT INTO #NOTCONCEPTOS
	                            SELECT TrabAcumuladosNomina.CLAVE_CONCEPTO , ''
	                            from TrabAcumuladosNomina where not exists(select * from dbenc49 where CVE93 = TrabAcumuladosNomina.CLAVE_CONCEPTO) 
	                            group by TrabAcumuladosNomina.CLAVE_CONCEPTO
	                            IF @@ROWCOUNT > 1 BEGIN 
		                            INSERT INTO #VALIDACAT 
		                            SELECT '', '',TrabAcumuladosNomina.CLAVE_CONCEPTO,'Concepto','Concepto no existe' 
		                            from TrabAcumuladosNomina 
		                            INNER JOIN #NOTCONCEPTOS  ON #NOTCONCEPTOS.CLAVE_CONCEPTO = TrabAcumuladosNomina.CLAVE_CONCEPTO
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

                ' Only the QueryRevert batch is sent. Its one row-returning statement is the final
                ' SELECT, sorted by NumEmpleado, Empresa and clave, so an empty table means no
                ' company, worker or concept was flagged.
                Return SqlHelper.ExecuteDatatable(QueryRevert.ToString, CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("ValidaAcumuladosNomina:{0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Returns the summed deductions of type 002 for receipts whose EmisorRFC equals RFC and
        ''' whose complement payment date falls in year Anio, with one row per payment month, Clave
        ''' and Concepto. There is no Try block, so database errors reach the caller unwrapped.
        ''' </summary>
        Public Function GetISRDetails(ByVal RFC As String, Anio As Integer, mes As Integer)
            Dim Query As New StringBuilder
            ' A null RFC is treated as empty and single quotes are doubled before the value goes
            ' inside the SQL literal.
            Query.AppendLine(String.Format("SELECT NUM_DOC INTO #RECIBO FROM ReciboNomina_INV WHERE EmisorRFC = '{0}'", If(RFC, String.Empty).Replace("'", "''")))
            ' Only the month number of FECHAPAGO is kept, so the final grouping is per month
            ' within the year. Anio is an Integer and is written into the text as a number.
            Query.AppendLine(String.Format("SELECT C.NUM_DOC, DATEPART(MONTH,C.FECHAPAGO) [FECHAPAGO] INTO #COMPLEMENTO FROM ComplementoNomina_INV C 
                                JOIN #RECIBO R ON R.NUM_DOC = C.IdReciboNomina
                                WHERE DATEPART(YEAR,C.FECHAPAGO) = {0}", Anio))
            Query.AppendLine("SELECT D.Clave,D.TipoDeduccion, D.Concepto, D.Importe,C.FECHAPAGO INTO #DEDUCIONES FROM DeduccionesNomina_INV D
                            JOIN #COMPLEMENTO C ON C.NUM_DOC = D.IdComplementoNomina")

            ' Example: two 002 deductions in March of 300 and 200 with the same Clave and Concepto
            ' become one row with FECHAPAGO 3 and Importe 500. Deductions of any other
            ' TipoDeduccion are read into #DEDUCIONES but left out here.
            Query.AppendLine("SELECT D.FECHAPAGO, D.TipoDeduccion,D.Clave,D.Concepto ,SUM(D.Importe) [Importe] FROM #DEDUCIONES D
                            WHERE D.TipoDeduccion = '002'
                            GROUP BY D.TipoDeduccion, D.FECHAPAGO, D.Clave,D.Concepto")
            ' The three temp tables are dropped in the same batch after the result-producing
            ' SELECT, so the returned table is the only result set.
            Query.AppendLine("DROP TABLE #RECIBO
							DROP TABLE #COMPLEMENTO
							DROP TABLE #DEDUCIONES")
            Return SqlHelper.ExecuteDatatable(Query.ToString(), CONFIG.SystemConnectionString)
        End Function

    End Class

End Namespace
