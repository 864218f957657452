' Reads, inserts and updates the records of the "Períodos" book, and runs lookup queries that
' return periods, ejercicio values and poliza rows as raw DataTables. GetEntityObject maps one
' header row's coded columns onto a CLS_PeriodosInfo. Insert and Update map the same properties
' back onto the same column codes, as CLS_FieldValues lists handed to the shared book functions.
' The query methods build SQL text or stored procedure calls with string values wrapped in single
' quotes and any embedded quote doubled. Every method catches failures, writes a prefixed message
' to the console and throws a new exception carrying that message.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects

Namespace DataLayer

Public Class CLS_PeriodosDAL
    ''' <summary>
    ''' Book key passed to the shared Functions helpers. GetEntityObject, Insert and Update all go
    ''' through it, so changing it redirects all three.
    ''' </summary>
    Public Const BookName As String = "Períodos"
    Public Const SubSetName As String = "SubSet-Períodos"
    ''' <summary>
    ''' nombre de la tabla de encabezado
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC120"
    ''' <summary>
    ''' nombre de la tabla de detalle.
    ''' </summary>
    Public Const DetailTableName As String = "dbDET120"

    ''' <summary>
    ''' Obtiene un objeto de tipo CLS_PeriodosInfo
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_PeriodosInfo
        Try
            ' The header table is resolved from the book name at run time rather than taken from
            ' HeaderTableName.
            Dim TableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer, so its text can only be digits and an optional minus sign, and it
            ' is placed in the query without quotes.
            Dim Tabla As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", TableName, CStr(Id)), CONFIG.SystemConnectionString)
            Dim entity As New CLS_PeriodosInfo
            ' When no row matches, the new entity is returned with its default property values.
            ' The caller therefore receives an object rather than Nothing and must inspect its
            ' fields to detect a miss.
            If (Not Tabla Is Nothing) AndAlso (Tabla.Rows.Count > 0) Then
                entity.Id = CInt(IIf(IsDBNull(Tabla.Rows(0).Item("Num_Doc")), "", Tabla.Rows(0).Item("Num_Doc")))
                ' The assignments below share one pattern: a database null becomes an empty
                ' string, and any other value is converted to the property's type on assignment.
                ' These column codes must stay in step with those in Insert and Update.
                entity.Periodo = IIf(IsDBNull(Tabla.Rows(0).Item("cve174")), "", Tabla.Rows(0).Item("cve174"))
                entity.TipoNomina = IIf(IsDBNull(Tabla.Rows(0).Item("cve170")), "", Tabla.Rows(0).Item("cve170"))
                entity.Descripcion = IIf(IsDBNull(Tabla.Rows(0).Item("txt270")), "", Tabla.Rows(0).Item("txt270"))
                entity.Status = IIf(IsDBNull(Tabla.Rows(0).Item("txt271")), "", Tabla.Rows(0).Item("txt271"))
                entity.FechaInicio = IIf(IsDBNull(Tabla.Rows(0).Item("fha272")), "", Tabla.Rows(0).Item("fha272"))
                entity.FechaFinal = IIf(IsDBNull(Tabla.Rows(0).Item("fha273")), "", Tabla.Rows(0).Item("fha273"))
                entity.Dias = IIf(IsDBNull(Tabla.Rows(0).Item("num130")), "", Tabla.Rows(0).Item("num130"))
                entity.AnoInicio = IIf(IsDBNull(Tabla.Rows(0).Item("txt274")), "", Tabla.Rows(0).Item("txt274"))
                entity.AnoFinal = IIf(IsDBNull(Tabla.Rows(0).Item("txt275")), "", Tabla.Rows(0).Item("txt275"))
                entity.MesInicio = IIf(IsDBNull(Tabla.Rows(0).Item("txt276")), "", Tabla.Rows(0).Item("txt276"))
                entity.MesFinal = IIf(IsDBNull(Tabla.Rows(0).Item("txt277")), "", Tabla.Rows(0).Item("txt277"))
                entity.MesAcumulacion = IIf(IsDBNull(Tabla.Rows(0).Item("txt278")), "", Tabla.Rows(0).Item("txt278"))
                entity.BimestreInicio = IIf(IsDBNull(Tabla.Rows(0).Item("txt279")), "", Tabla.Rows(0).Item("txt279"))
                entity.BimestreFinal = IIf(IsDBNull(Tabla.Rows(0).Item("txt280")), "", Tabla.Rows(0).Item("txt280"))
                entity.Especial1 = IIf(IsDBNull(Tabla.Rows(0).Item("txt281")), "", Tabla.Rows(0).Item("txt281"))
                entity.Especial2 = IIf(IsDBNull(Tabla.Rows(0).Item("txt282")), "", Tabla.Rows(0).Item("txt282"))
                entity.Descanso1 = IIf(IsDBNull(Tabla.Rows(0).Item("txt283")), "", Tabla.Rows(0).Item("txt283"))
                entity.Descanso2 = IIf(IsDBNull(Tabla.Rows(0).Item("txt284")), "", Tabla.Rows(0).Item("txt284"))
            End If
            Return entity
        Catch ex As Exception
            ' Only the message of the original exception survives, behind this prefix; the
            ' exception itself is not attached.
            Dim Msg As String = String.Format("CLS_PeriodosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Inserta un nuevo detalle de documento
    ''' </summary>
    ''' <param name="EntityObject">Clase documento</param>
    ''' <returns>Id del documento</returns>
    Public Function Insert(ByVal EntityObject As CLS_PeriodosInfo) As Integer
        Try
            ' A Nothing entity skips the field mapping and goes straight to the Throw in the Else
            ' branch.
            If Not EntityObject Is Nothing Then
                Dim Fields As New List(Of CLS_FieldValues)
                With EntityObject
                    ' These column codes and field types mirror the list in Update and the reads
                    ' in GetEntityObject. Adding or renaming a column means changing all three
                    ' places together.
                    Fields.Add(New CLS_FieldValues("cve174", .Periodo, ModEnums.FieldType.eCatalog))
                    Fields.Add(New CLS_FieldValues("cve170", .TipoNomina, ModEnums.FieldType.eCatalog))
                    Fields.Add(New CLS_FieldValues("txt270", .Descripcion, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt271", .Status, ModEnums.FieldType.eText))
                    ' Dates and the day count are turned into text with CStr, so their form
                    ' follows VB's culture-aware conversion. The FieldType tag tells the book
                    ' helper how to treat each value.
                    Fields.Add(New CLS_FieldValues("fha272", CStr(.FechaInicio), ModEnums.FieldType.eDate))
                    Fields.Add(New CLS_FieldValues("fha273", CStr(.FechaFinal), ModEnums.FieldType.eDate))
                    Fields.Add(New CLS_FieldValues("num130", CStr(.Dias), ModEnums.FieldType.eNumber))
                    Fields.Add(New CLS_FieldValues("txt274", .AnoInicio, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt275", .AnoFinal, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt276", .MesInicio, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt277", .MesFinal, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt278", .MesAcumulacion, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt279", .BimestreInicio, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt280", .BimestreFinal, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt281", .Especial1, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt282", .Especial2, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt283", .Descanso1, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt284", .Descanso2, ModEnums.FieldType.eText))
                End With
                ' The value from InsertinBook is returned unchanged as the new document Id.
                Return Functions.InsertinBook(BookName, Fields, Nothing, CONFIG.SystemConnectionString)
            Else
                ' This exception is caught by the Catch below and wrapped again, so the caller
                ' sees the message behind the method prefix.
                Throw New Exception("No recibí el parámetro de Periodos.")
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format("CLS_PeriodosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function


    ''' <summary>
    ''' Modifica el documento
    ''' </summary>
    ''' <param name="EntityObject">Clase documento</param>
    ''' <returns>Número de documentos modificados</returns>
    Public Function Update(ByVal EntityObject As CLS_PeriodosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim Fields As New List(Of CLS_FieldValues)
                With EntityObject
                    Fields.Add(New CLS_FieldValues("cve174", .Periodo, ModEnums.FieldType.eCatalog))
                    Fields.Add(New CLS_FieldValues("cve170", .TipoNomina, ModEnums.FieldType.eCatalog))
                    Fields.Add(New CLS_FieldValues("txt270", .Descripcion, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt271", .Status, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("fha272", CStr(.FechaInicio), ModEnums.FieldType.eDate))
                    Fields.Add(New CLS_FieldValues("fha273", CStr(.FechaFinal), ModEnums.FieldType.eDate))
                    Fields.Add(New CLS_FieldValues("num130", CStr(.Dias), ModEnums.FieldType.eNumber))
                    Fields.Add(New CLS_FieldValues("txt274", .AnoInicio, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt275", .AnoFinal, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt276", .MesInicio, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt277", .MesFinal, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt278", .MesAcumulacion, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt279", .BimestreInicio, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt280", .BimestreFinal, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt281", .Especial1, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt282", .Especial2, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt283", .Descanso1, ModEnums.FieldType.eText))
                    Fields.Add(New CLS_FieldValues("txt284", .Descanso2, ModEnums.FieldType.eText))
                End With
                ' Update sends the same field list and adds EntityObject.Id to select the
                ' document; the count returned comes straight from UpdateinBook.
                Return Functions.UpdateinBook(BookName, Fields, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de Periodos.")
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format("CLS_PeriodosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever rows and columns the stored procedure selects for the given TipoNomina,
    ''' Empresa and Grupo, without mapping them to CLS_PeriodosInfo.
    ''' </summary>
    Public Function GetPeriodo(ByVal TipoNomina As String, ByVal Empresa As String, ByVal Grupo As String) As DataTable
        Try
            ' Each argument is wrapped in single quotes with embedded quotes doubled, so a value
            ' A'B becomes 'A''B' and stays one string literal in the EXEC text.
            Dim sqlstr As String = String.Format("EXEC sp_rpt_GetPeriodosByTipoNominaEmpresaByGrupo_ '{0}','{1}','{2}'", Replace(TipoNomina, "'", "''"), Replace(Empresa, "'", "''"), Replace(Grupo, "'", "''"))

            Dim Reader As DataTable = SqlHelper.ExecuteDatatable(sqlstr, CONFIG.SystemConnectionString, 3000)
            Return Reader
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoPeriodoDAL.GetPeriodos: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Same quoting and call shape as GetPeriodo, but the third filter is the ejercicio value
    ''' instead of a group.
    ''' </summary>
    Public Function GetPeriodobyTipoNominaEmpresaEjercicio(ByVal TipoNomina As String, ByVal Empresa As String, ByVal ejercicio As String) As DataTable
        Try
            Dim sqlstr As String = String.Format("EXEC sp_rpt_GetPeriodosByTipoNominaEmpresaEjercicio_ '{0}','{1}','{2}'", Replace(TipoNomina, "'", "''"), Replace(Empresa, "'", "''"), Replace(ejercicio, "'", "''"))

            Dim Reader As DataTable = SqlHelper.ExecuteDatatable(sqlstr, CONFIG.SystemConnectionString, 3000)
            Return Reader
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoPeriodoDAL.GetPeriodobyTipoNominaEmpresaEjercicio: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function GetEjerciciobyTipoNominaEmpresa(ByVal TipoNomina As String, ByVal Empresa As String) As DataTable
        Try
            Dim sqlstr As String
            If Not TipoNomina.Trim = "TODOS" Then
                ' For a specific TipoNomina, the query lists distinct ejercicio values, newest
                ' first, from detail rows whose cve64 is longer than three characters. Example:
                ' TipoNomina Q1 and Empresa E01 produce E.cve63 in('Q1') AND E.clave_empresa =
                ' 'E01'.
                sqlstr = String.Format("SELECT D.ejercicio FROM dbENC46 E INNER JOIN dbDET46 D ON E.num_doc = D.num_doc WHERE (LEN(D.cve64) > 3) AND (E.cve63 in('{0}')) AND (E.clave_empresa = '{1}') GROUP BY D.ejercicio ORDER BY D.ejercicio DESC", Replace(TipoNomina, "'", "''"), Replace(Empresa, "'", "''"))

            Else
                sqlstr = String.Format("SELECT ANIO AS ejercicio from dbtrabacum_m {0} group by anio", IIf(Empresa.Trim = "TODOS", "", "where clave_empresa='" & Empresa.Trim.Replace("'", "''") & "'"))

            End If
            Dim Reader As DataTable = SqlHelper.ExecuteDatatable(sqlstr, CONFIG.SystemConnectionString, 3000)
            Return Reader
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoPeriodoDAL.GetPeriodobyTipoNominaEmpresa: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' The ten arguments are written positionally into the EXEC text, so their order there must
    ''' match the stored procedure's parameter order.
    ''' </summary>
    Public Function GetPoliza(ByVal cveempresa As String, ByVal cvesucursal As String,
                              ByVal tipoconsulta As String,
                              ByVal periodo_mes As String,
                              ByVal tiponomina As String,
                              ByVal Agrupado As Boolean, ByVal FhaIni As Date, ByVal FhaFin As Date, ByVal Estado As Integer, ejercicio As String) As DataTable

        Try
            ' FhaIni and FhaFin are formatted month first, then day, then a four-digit year. The
            ' slash in that pattern is the current culture's date separator. Agrupado goes in
            ' unquoted as True or False, and Estado as a bare integer. The remaining strings get
            ' the same quote doubling as the other queries.
            Dim Reader As DataTable = SqlHelper.ExecuteDatatable($"EXEC sp_CLS_CONTABILIDAD_GetPolizaGalneVia_ '{Replace(cveempresa, "'", "''")}','{Replace(cvesucursal, "'", "''")}','{Replace(tipoconsulta, "'", "''")}','{Replace(periodo_mes, "'", "''")}','{Replace(tiponomina, "'", "''")}', {Agrupado},'{FhaIni.ToString("MM/dd/yyyy")}','{FhaFin.ToString("MM/dd/yyyy")}',{Estado},'{Replace(ejercicio, "'", "''")}'", CONFIG.SystemConnectionString, 70000)

            ' The DataTable is returned as the procedure produced it; callers read its columns by
            ' whatever names the procedure selects.
            Return Reader
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoPeriodoDAL.GetPoliza: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
End Class
End Namespace
