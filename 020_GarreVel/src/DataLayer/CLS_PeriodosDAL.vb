' Reads and writes payroll period records of the Períodos book, and runs the period, fiscal-year
' and accounting queries built around them. GetEntityObject, Insert and Update share one mapping
' between CLS_PeriodosInfo properties and the book's column codes. A column added to one of them
' must be added to the other two, or reads and writes fall out of step. Record access goes through
' the shared Functions helpers keyed by BookName. The query methods build SQL text or
' stored-procedure calls and pass them to SqlHelper.ExecuteDatatable with
' CONFIG.SystemConnectionString. Each public method catches any exception, writes a message with a
' class and method prefix to the console, and throws a new Exception carrying only that message.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK

Namespace DataLayer

    Public Class CLS_PeriodosDAL

#Region " Declarations "
        ''' <summary>
        ''' BookName is the key passed to Functions.GetHeaderTableName, InsertinBook and
        ''' UpdateinBook. Changing it changes which book every read and write in this class targets.
        ''' </summary>
        Public Const BookName As String = "Períodos"
        Public Const SubSetName As String = "SubSet-Períodos"
        Public Const HeaderTableName As String = "dbENC120"
        Public Const DetailTableName As String = "dbDET120"

#End Region

#Region " Special Methods "
        ''' <summary>
        ''' Doubles each single quote so that a value spliced between quotes in the SQL text stays
        ''' one literal; for example, a'b becomes a''b. Nothing passes through as Nothing, which
        ''' String.Format then renders as empty text between the quotes.
        ''' </summary>
        Private Shared Function EscapeSql(ByVal value As String) As String
            If value Is Nothing Then Return Nothing
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Returns a new CLS_PeriodosInfo filled from the first matching header row. When no row
        ''' matches, the entity comes back with its default property values instead of Nothing, so
        ''' callers must inspect a field such as Id to detect a miss.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_PeriodosInfo
            Try
                ' The header table name is resolved from the book at run time on every call,
                ' rather than taken from the HeaderTableName constant.
                Dim headerTable As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so it is formatted into the text without quotes or escaping.
                Dim sql As String = String.Format("Select * from {0} where num_doc = {1}", headerTable, Id)
                Dim _Table As DataTable = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)
                Dim entity As New GarreVel.EntityObjects.CLS_PeriodosInfo
                If Not _Table Is Nothing AndAlso _Table.Rows.Count > 0 Then
                    ' Each column is read through IIf, which evaluates both branches. A DBNull
                    ' becomes an empty string, which is then converted implicitly to the
                    ' property's type. The column-to-property pairs here mirror the field lists in
                    ' Insert and Update.
                    entity.Id = IIf(IsDBNull(_Table.Rows(0).Item("Num_Doc")), "", _Table.Rows(0).Item("Num_Doc"))
                    entity.Periodo = IIf(IsDBNull(_Table.Rows(0).Item("cve174")), "", _Table.Rows(0).Item("cve174"))
                    entity.TipoNomina = IIf(IsDBNull(_Table.Rows(0).Item("cve170")), "", _Table.Rows(0).Item("cve170"))
                    entity.Descripcion = IIf(IsDBNull(_Table.Rows(0).Item("txt270")), "", _Table.Rows(0).Item("txt270"))
                    entity.Status = IIf(IsDBNull(_Table.Rows(0).Item("txt271")), "", _Table.Rows(0).Item("txt271"))
                    entity.FechaInicio = IIf(IsDBNull(_Table.Rows(0).Item("fha272")), "", _Table.Rows(0).Item("fha272"))
                    entity.FechaFinal = IIf(IsDBNull(_Table.Rows(0).Item("fha273")), "", _Table.Rows(0).Item("fha273"))
                    entity.Dias = IIf(IsDBNull(_Table.Rows(0).Item("num130")), "", _Table.Rows(0).Item("num130"))
                    entity.AnoInicio = IIf(IsDBNull(_Table.Rows(0).Item("txt274")), "", _Table.Rows(0).Item("txt274"))
                    entity.AnoFinal = IIf(IsDBNull(_Table.Rows(0).Item("txt275")), "", _Table.Rows(0).Item("txt275"))
                    entity.MesInicio = IIf(IsDBNull(_Table.Rows(0).Item("txt276")), "", _Table.Rows(0).Item("txt276"))
                    entity.MesFinal = IIf(IsDBNull(_Table.Rows(0).Item("txt277")), "", _Table.Rows(0).Item("txt277"))
                    entity.MesAcumulacion = IIf(IsDBNull(_Table.Rows(0).Item("txt278")), "", _Table.Rows(0).Item("txt278"))
                    entity.BimestreInicio = IIf(IsDBNull(_Table.Rows(0).Item("txt279")), "", _Table.Rows(0).Item("txt279"))
                    entity.BimestreFinal = IIf(IsDBNull(_Table.Rows(0).Item("txt280")), "", _Table.Rows(0).Item("txt280"))
                    entity.Especial1 = IIf(IsDBNull(_Table.Rows(0).Item("txt281")), "", _Table.Rows(0).Item("txt281"))
                    entity.Especial2 = IIf(IsDBNull(_Table.Rows(0).Item("txt282")), "", _Table.Rows(0).Item("txt282"))
                    entity.Descanso1 = IIf(IsDBNull(_Table.Rows(0).Item("txt283")), "", _Table.Rows(0).Item("txt283"))
                    entity.Descanso2 = IIf(IsDBNull(_Table.Rows(0).Item("txt284")), "", _Table.Rows(0).Item("txt284"))
                End If
                Return entity
            Catch ex As Exception
                ' Only the original message text is kept; the new Exception is created without an
                ' inner exception, so callers do not see the original stack trace.
                Dim msg As String = String.Format("CLS_PeriodosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Inserta en la BBDD el  entityObject Pasado como parámetro
        ''' </summary>
        ''' <param name="EntityObject">Objeto que se desea almacenar en la BBDD.</param>
        ''' <returns>Retorna el Id del nuevo registro.</returns>
        Public Function Insert(ByVal EntityObject As GarreVel.EntityObjects.CLS_PeriodosInfo) As Integer
            Try
                ' A Nothing argument throws here, and that exception is then rewrapped by the
                ' Catch below with the method prefix.
                If EntityObject Is Nothing Then
                    Throw New Exception("No recibí el parámetro de Periodos.")
                Else
                    With EntityObject
                        ' Each data column is paired with its property value and a FieldType.
                        ' Num_Doc is not in the list, so the record key is left to
                        ' Functions.InsertinBook.
                        Dim ListOfFields As New List(Of CLS_FieldValues)
                        With EntityObject
                            ListOfFields.Add(New CLS_FieldValues("cve174", .Periodo, FieldType.TipoCadena))
                            ListOfFields.Add(New CLS_FieldValues("cve170", .TipoNomina, FieldType.TipoCadena))
                            ListOfFields.Add(New CLS_FieldValues("txt270", .Descripcion, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt271", .Status, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("fha272", .FechaInicio, FieldType.CampoFecha))
                            ListOfFields.Add(New CLS_FieldValues("fha273", .FechaFinal, FieldType.CampoFecha))
                            ListOfFields.Add(New CLS_FieldValues("num130", .Dias, FieldType.CampoNumerico))
                            ListOfFields.Add(New CLS_FieldValues("txt274", .AnoInicio, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt275", .AnoFinal, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt276", .MesInicio, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt277", .MesFinal, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt278", .MesAcumulacion, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt279", .BimestreInicio, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt280", .BimestreFinal, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt281", .Especial1, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt282", .Especial2, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt283", .Descanso1, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt284", .Descanso2, FieldType.CampoTexto))

                        End With
                        ' Nothing is passed as the third argument. Whatever Functions.InsertinBook
                        ' returns is handed straight back, documented above as the new record's
                        ' Id.
                        Return Functions.InsertinBook(BookName, ListOfFields, Nothing, CONFIG.SystemConnectionString)
                    End With
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_PeriodosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        ''' <summary>
        ''' Modifica en la BBDD el  entityObject Pasado como parámetro
        ''' </summary>
        ''' <param name="EntityObject">Objeto que se desea Modificar en la BBDD.</param>
        ''' <returns>Retorna el número de registros modificados.</returns>
        Public Function Update(ByVal EntityObject As GarreVel.EntityObjects.CLS_PeriodosInfo) As Integer
            Try
                ' As in Insert, a Nothing argument is rejected before any field list is built.
                If EntityObject Is Nothing Then
                    Throw New Exception("No recibí el parámetro de Periodos.")
                Else
                    With EntityObject
                        Dim ListOfFields As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' The columns and FieldTypes must match Insert one for one; only the
                            ' purpose of the call differs.
                            ListOfFields.Add(New CLS_FieldValues("cve174", .Periodo, FieldType.TipoCadena))
                            ListOfFields.Add(New CLS_FieldValues("cve170", .TipoNomina, FieldType.TipoCadena))
                            ListOfFields.Add(New CLS_FieldValues("txt270", .Descripcion, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt271", .Status, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("fha272", .FechaInicio, FieldType.CampoFecha))
                            ListOfFields.Add(New CLS_FieldValues("fha273", .FechaFinal, FieldType.CampoFecha))
                            ListOfFields.Add(New CLS_FieldValues("num130", .Dias, FieldType.CampoNumerico))
                            ListOfFields.Add(New CLS_FieldValues("txt274", .AnoInicio, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt275", .AnoFinal, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt276", .MesInicio, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt277", .MesFinal, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt278", .MesAcumulacion, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt279", .BimestreInicio, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt280", .BimestreFinal, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt281", .Especial1, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt282", .Especial2, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt283", .Descanso1, FieldType.CampoTexto))
                            ListOfFields.Add(New CLS_FieldValues("txt284", .Descanso2, FieldType.CampoTexto))

                        End With
                        ' The entity's Id selects the record to change; Num_Doc itself is not
                        ' among the fields written.
                        Return Functions.UpdateinBook(BookName, ListOfFields, Nothing, .Id, CONFIG.SystemConnectionString)
                    End With
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_PeriodosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function GetPeriodo(ByVal TipoNomina As String, Empresa As String, Grupo As String) As DataTable
            Try
                ' Each text argument is escaped and wrapped in single quotes. A caller passing
                ' Nothing therefore sends an empty string literal to the stored procedure.
                Dim sql As String = String.Format("EXEC sp_rpt_GetPeriodosByTipoNominaEmpresaByGrupo_ '{0}','{1}','{2}'", EscapeSql(TipoNomina), EscapeSql(Empresa), EscapeSql(Grupo))
                ' The third argument, 3000, is the same value used by the other period queries;
                ' GetPoliza passes a much larger one.
                Return SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString, 3000)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoPeriodoDAL.GetPeriodos: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        Public Function GetPeriodobyTipoNominaEmpresaEjercicio(ByVal TipoNomina As String, Empresa As String, ejercicio As String) As DataTable
            Try
                ' Same pattern as GetPeriodo, with the fiscal year in place of the group as the
                ' third procedure argument.
                Dim sql As String = String.Format("EXEC sp_rpt_GetPeriodosByTipoNominaEmpresaEjercicio_ '{0}','{1}','{2}'", EscapeSql(TipoNomina), EscapeSql(Empresa), EscapeSql(ejercicio))
                Return SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString, 3000)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoPeriodoDAL.GetPeriodobyTipoNominaEmpresaEjercicio: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        Public Function GetEjerciciobyTipoNominaEmpresa(ByVal TipoNomina As String, Empresa As String) As DataTable
            Try
                Dim Sql As String
                If TipoNomina.Trim <> "TODOS" Then
                    ' Years come from dbDET46 rows joined to their dbENC46 header, keeping only
                    ' rows whose cve64 is longer than three characters. Results are filtered to
                    ' one payroll type and one company, grouped so each year appears once, and
                    ' sorted newest first.
                    Sql = String.Format("SELECT D.ejercicio FROM dbENC46 E INNER JOIN dbDET46 D ON E.num_doc = D.num_doc WHERE (LEN(D.cve64) > 3) AND (E.cve63 in('{0}')) AND (E.clave_empresa = '{1}') GROUP BY D.ejercicio ORDER BY D.ejercicio DESC", EscapeSql(TipoNomina), EscapeSql(Empresa))
                Else
                    Sql = String.Format("SELECT ANIO AS ejercicio from dbtrabacum_m {0} group by anio", IIf(Empresa.Trim = "TODOS", "", "where clave_empresa='" & EscapeSql(Empresa.Trim) & "'"))
                End If

                ' Both branches return a single column named ejercicio, so callers can bind to it
                ' without knowing which source table answered.
                Return SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString, 3000)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoPeriodoDAL.GetPeriodobyTipoNominaEmpresa: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        Public Function GetPoliza(ByVal cveempresa As String, ByVal cvesucursal As String, ByVal tipoconsulta As String, ByVal periodo_mes As String, ByVal tiponomina As String, Agrupado As Boolean, FhaIni As Date, FhaFin As Date, Estado As Integer, ejercicio As String) As DataTable
            Try
                ' Text arguments are escaped and quoted. Agrupado is rendered by String.Format as
                ' the unquoted word True or False, and Estado as an unquoted integer. Both dates
                ' are month-first MM/dd/yyyy text in quotes; the slash in that format is replaced
                ' by the current culture's date separator.
                Dim Sql As String = String.Format("EXEC sp_CLS_CONTABILIDAD_GetPolizaGalneVia_ '{0}','{1}','{2}','{3}','{4}', {5},'{6}','{7}',{8},'{9}'", EscapeSql(cveempresa), EscapeSql(cvesucursal), EscapeSql(tipoconsulta), EscapeSql(periodo_mes), EscapeSql(tiponomina), Agrupado, FhaIni.ToString("MM/dd/yyyy"), FhaFin.ToString("MM/dd/yyyy"), Estado, EscapeSql(ejercicio))
                ' The third argument here, 70000, is the largest value this class passes to
                ' SqlHelper.ExecuteDatatable.
                Return SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString, 70000)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoPeriodoDAL.GetPoliza: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
#End Region

    End Class

End Namespace
