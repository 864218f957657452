' Reads and writes one affiliation-movement document, made of a header row and its detail rows, in
' the tables tied to the book named by BookName. GetEntityObject looks up the real table names,
' queries the header and detail rows by document number and maps nullable columns onto
' CLS_MovAfiliatoriosInfo and its Detalle list. Insert and Update go the other way. They turn the
' entity into lists of column, value and type triples, one header list and one list per detail,
' and pass them with BookName to InsertInBook or UpdateInBook. Each method logs a failure to the
' console and rethrows it with the class and method name prefixed.
Imports GarreVel.EntityObjects

Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_MovAfiliatoriosDAL
        ''' <summary>
        ''' This is the book key that all three methods pass to the table-name lookups and to
        ''' InsertInBook or UpdateInBook, so changing it moves every read and write to another book.
        ''' </summary>
        Public Const BookName = "Mov Afiliatorios"
        Public Const SubSetName = "SubSet-Mov Afiliatorios"

        ''' <summary>
        ''' GetEntityObject declares local variables with these same names, so its queries use the
        ''' names returned by GetHeaderTableName and GetDetailTableName, not these literals.
        ''' </summary>
        Public Const HeaderTableName = "dbENC89"
        Public Const DetailTableName = "dbDET89"
        ''' <summary>
        ''' Builds the entity for document number Id in two queries, first the header and then the
        ''' details. It returns an entity with default header fields rather than Nothing when no
        ''' header row matches.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_MovAfiliatoriosInfo
            Try
                Dim EntityObject As EntityObjects.CLS_MovAfiliatoriosInfo
                Dim SQLQuery As String
                Dim DT As DataTable

                ' The table names are resolved at run time from BookName through the system
                ' connection. The SQL below works only after both lookups succeed.
                Dim HeaderTableName As String = GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim DetailTableName As String = GetDetailTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                ' Id is an Integer, so it is formatted into the SQL text as plain digits. The
                ' filter is on the num_doc column.
                SQLQuery = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)

                DT = SqlHelper.ExecuteDatatable(SQLQuery, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                EntityObject = New EntityObjects.CLS_MovAfiliatoriosInfo
                ' Only the first matching row is read. If no row comes back, the header fields
                ' keep whatever the new entity starts with, and the detail query still runs.
                If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                    ' A null in any header column is replaced with an empty string before it is
                    ' assigned.
                    EntityObject.Id = IIf(IsDBNull(DT.Rows(0).Item("Num_Doc")), "", DT.Rows(0).Item("Num_Doc"))
                    EntityObject.Nombre = IIf(IsDBNull(DT.Rows(0).Item("txt170")), "", DT.Rows(0).Item("txt170"))
                    EntityObject.ClaveTrabajador = IIf(IsDBNull(DT.Rows(0).Item("cve139")), "", DT.Rows(0).Item("cve139"))
                    EntityObject.ApellidoPaterno = IIf(IsDBNull(DT.Rows(0).Item("txt230")), "", DT.Rows(0).Item("txt230"))
                    EntityObject.ApellidoMaterno = IIf(IsDBNull(DT.Rows(0).Item("txt231")), "", DT.Rows(0).Item("txt231"))
                    EntityObject.ClaveEmpresa = IIf(IsDBNull(DT.Rows(0).Item("clave_empresa")), "", DT.Rows(0).Item("clave_empresa"))
                End If

                ' The num_doc>0 guard means an Id of 0 or less returns no detail rows. For
                ' example, Id = 0 leaves Detalle empty even when rows stored with num_doc 0 exist.
                SQLQuery = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
                DT = SqlHelper.ExecuteDatatable(SQLQuery, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim DETInfo As CLS_MovAfiliatoriosDETInfo
                Dim Detail As List(Of CLS_MovAfiliatoriosDETInfo)
                Detail = New List(Of CLS_MovAfiliatoriosDETInfo)
                If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                    ' Each returned row becomes one detail object, appended in the order the query
                    ' returns them. The query has no ORDER BY, so that order is whatever the
                    ' database gives.
                    For Each Row As DataRow In DT.Rows
                        DETInfo = New CLS_MovAfiliatoriosDETInfo

                        ' Any null detail column becomes 0, except the text column txt190, which becomes "".
                        ' Dates are written as cLong in Insert and Update, so a missing date reads
                        ' back as 0.
                        DETInfo.Fecha = IIf(IsDBNull(Row.Item("fha188")), 0, Row.Item("fha188"))
                        DETInfo.FechaIMSS = IIf(IsDBNull(Row.Item("fha189")), 0, Row.Item("fha189"))
                        DETInfo.Movimiento = IIf(IsDBNull(Row.Item("cve144")), 0, Row.Item("cve144"))
                        DETInfo.Baja = IIf(IsDBNull(Row.Item("cve145")), 0, Row.Item("cve145"))
                        DETInfo.DescripcionBaja = IIf(IsDBNull(Row.Item("txt190")), "", Row.Item("txt190"))
                        DETInfo.Diario = IIf(IsDBNull(Row.Item("num102")), 0, Row.Item("num102"))
                        DETInfo.Variable = IIf(IsDBNull(Row.Item("num103")), 0, Row.Item("num103"))
                        DETInfo.Integrado = IIf(IsDBNull(Row.Item("num104")), 0, Row.Item("num104"))
                        DETInfo.IntegradoReal = IIf(IsDBNull(Row.Item("num105")), 0, Row.Item("num105"))
                        DETInfo.DiarioIntegradoInfonavit = IIf(IsDBNull(Row.Item("num272")), 0, Row.Item("num272"))
                        DETInfo.Periodo = IIf(IsDBNull(Row.Item("cve347")), 0, Row.Item("cve347"))
                        DETInfo.ClasificacionBaja = IIf(IsDBNull(Row.Item("cve352")), 0, Row.Item("cve352"))
                        DETInfo.TipoMovimiento = IIf(IsDBNull(Row.Item("cve355")), 0, Row.Item("cve355"))


                        ' These columns follow the same rule as above. A null in tipo_sueldo,
                        ' reg_pat, GEN_IDSE, LOTE or FECHA_LOTE reads back as 0, even though
                        ' Insert and Update write the last four as strings.
                        DETInfo.TipoSueldo = IIf(IsDBNull(Row.Item("tipo_sueldo")), 0, Row.Item("tipo_sueldo"))
                        DETInfo.RegPat = IIf(IsDBNull(Row.Item("reg_pat")), 0, Row.Item("reg_pat"))
                        DETInfo.GEN_IDSE = IIf(IsDBNull(Row.Item("GEN_IDSE")), 0, Row.Item("GEN_IDSE"))

                        DETInfo.Lote = IIf(IsDBNull(Row.Item("LOTE")), 0, Row.Item("LOTE"))
                        DETInfo.FechaLote = IIf(IsDBNull(Row.Item("FECHA_LOTE")), 0, Row.Item("FECHA_LOTE"))


                        ' The details are added to the entity's own Detalle collection, so callers
                        ' get header and details in a single object.
                        EntityObject.Detalle.Add(DETInfo)

                    Next
                End If
                Return EntityObject
            Catch ex As Exception
                ' The console line and the rethrown exception carry only the message text. The new
                ' exception does not wrap the original as its inner exception.
                Console.WriteLine(String.Format("{0}.GetEntityObject: {1}", "CLS_MovAfiliatoriosDAL", ex.Message))
                Throw New Exception(String.Format("{0}.GetEntityObject: {1}", "CLS_MovAfiliatoriosDAL", ex.Message))
            End Try

        End Function

        ''' <summary>
        ''' Converts the entity into field lists and lets InsertInBook create the header and detail
        ''' rows. It returns the Integer that InsertInBook gives back.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As EntityObjects.CLS_MovAfiliatoriosInfo) As Integer
            Try
                ' A Nothing argument reaches the Else branch. The exception thrown there is caught
                ' below and rethrown with the "CLS_MovAfiliatoriosDAL.Insert:" prefix.
                If Not EntityObject Is Nothing Then
                    Dim EntityClass As EntityObjects.CLS_MovAfiliatoriosInfo = EntityObject
                    Dim HeaderList As New List(Of CLS_FieldValues)

                    Dim EO As EntityObjects.CLS_MovAfiliatoriosInfo = EntityObject
                    'Encabezado
                    HeaderList.Add(New CLS_FieldValues("txt170", EO.Nombre, FieldType.cString))
                    HeaderList.Add(New CLS_FieldValues("cve139", EO.ClaveTrabajador, FieldType.cCatalog))
                    HeaderList.Add(New CLS_FieldValues("txt230", EO.ApellidoPaterno, FieldType.cString))
                    HeaderList.Add(New CLS_FieldValues("txt231", EO.ApellidoMaterno, FieldType.cString))
                    HeaderList.Add(New CLS_FieldValues("clave_empresa", EO.ClaveEmpresa, FieldType.cCatalog))
                    'Limpia EO
                    EO = Nothing
                    'Detalle
                    Dim DetailList As New List(Of List(Of CLS_FieldValues))
                    Dim ValuesList As List(Of CLS_FieldValues)
                    ' Each detail produces its own list of values, so DetailList has one entry per
                    ' Detalle item. An empty Detalle gives an empty DetailList with only the
                    ' header to insert.
                    For Each det As EntityObjects.CLS_MovAfiliatoriosDETInfo In EntityObject.Detalle
                        ValuesList = New List(Of CLS_FieldValues)
                        With det
                            ' The dates are sent as cLong, the amounts (num102 to num105, num272
                            ' and tipo_sueldo) as cDouble, and the catalog keys as cCatalog. The
                            ' column names must match the ones GetEntityObject reads, or a saved
                            ' value will not load back into the same property.
                            ValuesList.Add(New CLS_FieldValues("fha188", .Fecha, FieldType.cLong))
                            ValuesList.Add(New CLS_FieldValues("fha189", .FechaIMSS, FieldType.cLong))
                            ValuesList.Add(New CLS_FieldValues("cve144", .Movimiento, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("cve145", .Baja, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("txt190", .DescripcionBaja, FieldType.cString))
                            ValuesList.Add(New CLS_FieldValues("num102", .Diario, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("num103", .Variable, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("num104", .Integrado, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("num105", .IntegradoReal, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("num272", .DiarioIntegradoInfonavit, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("cve347", .Periodo, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("cve352", .ClasificacionBaja, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("cve355", .TipoMovimiento, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("tipo_sueldo", .TipoSueldo, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("reg_pat", .RegPat, FieldType.cString))
                            ValuesList.Add(New CLS_FieldValues("GEN_IDSE", .GEN_IDSE, FieldType.cString))
                            ValuesList.Add(New CLS_FieldValues("LOTE", .Lote, FieldType.cString))
                            ValuesList.Add(New CLS_FieldValues("FECHA_LOTE", .FechaLote, FieldType.cString))

                        End With
                        DetailList.Add(ValuesList)
                    Next
                    'Terminar
                    Return InsertInBook(BookName, HeaderList, DetailList, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí un parámetro valido para MovAfiliatorios.")
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format("{0}.Insert: {1}", "CLS_MovAfiliatoriosDAL", ex.Message))
                ' The message is prefixed again here, so the null-argument case surfaces as
                ' "CLS_MovAfiliatoriosDAL.Insert: No recibí un parámetro valido para
                ' MovAfiliatorios."
                Throw New Exception(String.Format("{0}.Insert: {1}", "CLS_MovAfiliatoriosDAL", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Builds exactly the same header and detail lists as Insert. The difference is that
        ''' UpdateInBook is called with the entity's Id, so the existing document is rewritten in
        ''' place rather than a new one being created.
        ''' </summary>
        Public Function Update(ByVal EntityObject As EntityObjects.CLS_MovAfiliatoriosInfo) As Integer
            Try
                ' As in Insert, a Nothing argument throws inside the Try block and comes out
                ' carrying the Update prefix.
                If Not EntityObject Is Nothing Then
                    Dim EntityClass As EntityObjects.CLS_MovAfiliatoriosInfo = EntityObject
                    Dim HeaderList As New List(Of CLS_FieldValues)

                    Dim EO As EntityObjects.CLS_MovAfiliatoriosInfo = EntityObject
                    'Encabezado
                    HeaderList.Add(New CLS_FieldValues("txt170", EO.Nombre, FieldType.cString))
                    HeaderList.Add(New CLS_FieldValues("cve139", EO.ClaveTrabajador, FieldType.cCatalog))
                    HeaderList.Add(New CLS_FieldValues("txt230", EO.ApellidoPaterno, FieldType.cString))
                    HeaderList.Add(New CLS_FieldValues("txt231", EO.ApellidoMaterno, FieldType.cString))
                    HeaderList.Add(New CLS_FieldValues("clave_empresa", EO.ClaveEmpresa, FieldType.cCatalog))
                    'Limpia EO
                    EO = Nothing
                    'Detalle
                    Dim DetailList As New List(Of List(Of CLS_FieldValues))
                    Dim ValuesList As List(Of CLS_FieldValues)
                    ' Every current Detalle item is sent. Any detail rows removed from the
                    ' collection are simply missing from DetailList, and what happens to them is
                    ' up to UpdateInBook.
                    For Each det As EntityObjects.CLS_MovAfiliatoriosDETInfo In EntityObject.Detalle
                        ValuesList = New List(Of CLS_FieldValues)
                        With det
                            ValuesList.Add(New CLS_FieldValues("fha188", .Fecha, FieldType.cLong))
                            ValuesList.Add(New CLS_FieldValues("fha189", .FechaIMSS, FieldType.cLong))
                            ValuesList.Add(New CLS_FieldValues("cve144", .Movimiento, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("cve145", .Baja, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("txt190", .DescripcionBaja, FieldType.cString))
                            ValuesList.Add(New CLS_FieldValues("num102", .Diario, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("num103", .Variable, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("num104", .Integrado, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("num105", .IntegradoReal, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("num272", .DiarioIntegradoInfonavit, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("cve347", .Periodo, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("cve352", .ClasificacionBaja, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("cve355", .TipoMovimiento, FieldType.cCatalog))
                            ValuesList.Add(New CLS_FieldValues("tipo_sueldo", .TipoSueldo, FieldType.cDouble))
                            ValuesList.Add(New CLS_FieldValues("reg_pat", .RegPat, FieldType.cString))
                            ValuesList.Add(New CLS_FieldValues("GEN_IDSE", .GEN_IDSE, FieldType.cString))
                            ValuesList.Add(New CLS_FieldValues("LOTE", .Lote, FieldType.cString))
                            ValuesList.Add(New CLS_FieldValues("FECHA_LOTE", .FechaLote, FieldType.cString))

                        End With
                        DetailList.Add(ValuesList)
                    Next
                    'Terminar
                    Return UpdateInBook(BookName, HeaderList, DetailList, EntityClass.Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Else
                    Throw New Exception("No recibí un parámetro valido para MovAfiliatorios.")
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format("{0}.Update: {1}", "CLS_MovAfiliatoriosDAL", ex.Message))
                ' This is the same log-and-rethrow pattern as the other methods. Callers see the
                ' new exception with only the original message text.
                Throw New Exception(String.Format("{0}.Update: {1}", "CLS_MovAfiliatoriosDAL", ex.Message))
            End Try
        End Function

    End Class
End Namespace
