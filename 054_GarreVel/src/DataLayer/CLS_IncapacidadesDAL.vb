' Maps one incapacity record between a header-and-detail "book" and a CLS_IncapacidadesInfo object
' that carries a Detalle list. GetEntityObject reads the header row and then the detail rows for
' one document number, turning each null column into an empty string or 0. Insert and Update go
' the other way: they flatten the object into CLS_FieldValues lists (one header list, plus one
' list per detail item) and hand them to eBOOK.DataLayer under BookName. The three methods use the
' same column names, so a field added in one must be added in all three to round-trip.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects
Namespace DataLayer
Public Class CLS_IncapacidadesDAL
    ''' <summary>
    ''' The key every eBOOK.DataLayer call in this class passes, both to resolve the physical table
    ''' names and to insert or update.
    ''' </summary>
    Public Const BookName As String = "Incapacidades"
    Public Const SubSetName As String = "SubSet-Incapacidades"
    Public Const HeaderTableName As String = "dbENC101"
    Public Const DetailTableName As String = "dbDET101"

    Public Function GetEntityObject(Id As Integer) As CLS_IncapacidadesInfo
        Try
            Dim TableName, DetailTable As String
            ' The table names are looked up from the book on every call, and it is these looked-up
            ' names that the queries below use.
            TableName = eBOOK.DataLayer.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            DetailTable = eBOOK.DataLayer.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
            Dim dt As DataTable
            '' busco el encabezado
            dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", TableName, Id), CONFIG.SystemConnectionString)
            '' lleno el dbmt
            Dim IncapacidadesInfo As New CLS_IncapacidadesInfo
            ' Only the first matching header row is read. If no row matches, the returned object
            ' keeps its constructed defaults, but the detail query below still runs and can still
            ' add items.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Each header column that is DBNull becomes "", dates and numbers included. IIf
                ' evaluates both branches before choosing, so the row value is read even when it
                ' is null.
                IncapacidadesInfo.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")) = True, "", dt.Rows(0)("Num_Doc"))
                IncapacidadesInfo.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("cve149")) = True, "", dt.Rows(0)("cve149"))
                IncapacidadesInfo.Paterno = IIf(IsDBNull(dt.Rows(0)("txt197")) = True, "", dt.Rows(0)("txt197"))
                IncapacidadesInfo.Materno = IIf(IsDBNull(dt.Rows(0)("txt198")) = True, "", dt.Rows(0)("txt198"))
                IncapacidadesInfo.Nombre = IIf(IsDBNull(dt.Rows(0)("txt199")) = True, "", dt.Rows(0)("txt199"))
                IncapacidadesInfo.FolioIncapacidad = IIf(IsDBNull(dt.Rows(0)("txt201")) = True, "", dt.Rows(0)("txt201"))
                IncapacidadesInfo.FechaInicio = IIf(IsDBNull(dt.Rows(0)("fha200")) = True, "", dt.Rows(0)("fha200"))
                IncapacidadesInfo.Duracion = IIf(IsDBNull(dt.Rows(0)("num107")) = True, "", dt.Rows(0)("num107"))
                IncapacidadesInfo.TipoIncapacidad = IIf(IsDBNull(dt.Rows(0)("cve150")) = True, "", dt.Rows(0)("cve150"))
                IncapacidadesInfo.Clasificacion = IIf(IsDBNull(dt.Rows(0)("cve151")) = True, "", dt.Rows(0)("cve151"))
                IncapacidadesInfo.Nota = IIf(IsDBNull(dt.Rows(0)("txt202")) = True, "", dt.Rows(0)("txt202"))
                IncapacidadesInfo.FechaFinal = IIf(IsDBNull(dt.Rows(0)("fha325")) = True, "", dt.Rows(0)("fha325"))
            End If
            ''''''BUSCA DETALLES
            dt = SqlHelper.ExecuteDatatable($"select * from {DetailTable} where (num_doc>0)and(num_doc={Id})", CONFIG.SystemConnectionString)
            Dim DoctosEntity As New List(Of CLS_IncapacidadesDETInfo)
            ' The query also requires num_doc > 0. For example, with Id = 0 the condition
            ' "num_doc>0 and num_doc=0" matches nothing, so no detail items are added.
            If (dt IsNot Nothing AndAlso dt.Rows.Count > 0) Then
                For Each row As DataRow In dt.Rows
                    Dim IncapacidadesDETInfo_X_Obj As CLS_IncapacidadesDETInfo
                    IncapacidadesDETInfo_X_Obj = New CLS_IncapacidadesDETInfo

                    ' Null detail text columns become "" here, as in the header; other null detail
                    ' columns become 0.
                    IncapacidadesDETInfo_X_Obj.FoliodeIncapacidad = IIf(IsDBNull(row("txt530")) = True, "", row("txt530"))
                    IncapacidadesDETInfo_X_Obj.TipoIncapacidad = IIf(IsDBNull(row("cve267")) = True, 0, row("cve267"))
                    IncapacidadesDETInfo_X_Obj.Clasificacion = IIf(IsDBNull(row("cve268")) = True, 0, row("cve268"))
                    IncapacidadesDETInfo_X_Obj.txt201 = IIf(IsDBNull(row("txt201")) = True, "", row("txt201"))
                    IncapacidadesDETInfo_X_Obj.fha200 = IIf(IsDBNull(row("fha200")) = True, 0, row("fha200"))
                    IncapacidadesDETInfo_X_Obj.fha325 = IIf(IsDBNull(row("fha325")) = True, 0, row("fha325"))
                    IncapacidadesDETInfo_X_Obj.txt202 = IIf(IsDBNull(row("txt202")) = True, "", row("txt202"))
                    IncapacidadesDETInfo_X_Obj.num107 = IIf(IsDBNull(row("num107")) = True, 0, row("num107"))
                    ' Items are appended to the object's Detalle in the order the rows come back
                    ' from the query.
                    IncapacidadesInfo.Detalle.Add(IncapacidadesDETInfo_X_Obj)

                Next
            End If

            ' Returned even when neither query found rows.
            Return IncapacidadesInfo
        Catch ex As Exception
            ' Every failure in this method, including a failed conversion in the mapping above, is
            ' logged to the console and rethrown as a new Exception. That exception carries only
            ' the message text, prefixed with the class and method name.
            Dim message = $"CLS_IncapacidadesDAL.GetEntityObject: {ex.Message}"
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the field lists for a new record and passes them to the book. It returns whatever
    ''' Integer eBOOK.DataLayer.InsertinBook returns.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_IncapacidadesInfo) As Integer
        Try
            ' The missing-argument exception is thrown inside the Try, so the caller receives
            ' "CLS_IncapacidadesDAL.Insert: No recibí el parámetro de Incapacidades."
            If EntityObject IsNot Nothing Then
                '''''' EL DATOS MAESTRO
                Dim Header As New List(Of CLS_FieldValues)
                Dim detailsCol As List(Of List(Of CLS_FieldValues))
                Dim Detail As List(Of CLS_FieldValues)
                With EntityObject
                    ' The 11 header columns match the ones GetEntityObject reads. Clave and Texto
                    ' values are passed as they are, while Fecha and Numero values go through CStr
                    ' and are tagged with their field type.
                    Header.Add(New CLS_FieldValues($"cve149", .ClaveTrabajador, ModEnums.FieldType.Clave))
                    Header.Add(New CLS_FieldValues($"txt197", .Paterno, ModEnums.FieldType.Texto))
                    Header.Add(New CLS_FieldValues($"txt198", .Materno, ModEnums.FieldType.Texto))
                    Header.Add(New CLS_FieldValues($"txt199", .Nombre, ModEnums.FieldType.Texto))
                    Header.Add(New CLS_FieldValues($"txt201", .FolioIncapacidad, ModEnums.FieldType.Texto))
                    Header.Add(New CLS_FieldValues($"fha200", CStr(.FechaInicio), ModEnums.FieldType.Fecha))
                    Header.Add(New CLS_FieldValues($"num107", CStr(.Duracion), ModEnums.FieldType.Numero))
                    Header.Add(New CLS_FieldValues($"cve150", .TipoIncapacidad, ModEnums.FieldType.Clave))
                    Header.Add(New CLS_FieldValues($"cve151", .Clasificacion, ModEnums.FieldType.Clave))
                    Header.Add(New CLS_FieldValues($"txt202", .Nota, ModEnums.FieldType.Texto))
                    Header.Add(New CLS_FieldValues($"fha325", CStr(.FechaFinal), ModEnums.FieldType.Fecha))
                End With
                '''''GENERACION DE DETAILS
                detailsCol = New List(Of List(Of CLS_FieldValues))
                ' One list of 8 field values is built per detail item, in the same column order as
                ' Update, and gathered into detailsCol. If Detalle is empty, an empty collection
                ' is passed.
                For Each lstx_PartidasNomX_Obj As CLS_IncapacidadesDETInfo In EntityObject.Detalle
                    Detail = New List(Of CLS_FieldValues)
                    With lstx_PartidasNomX_Obj
                        Detail.Add(New CLS_FieldValues($"txt530", .FoliodeIncapacidad, ModEnums.FieldType.Texto))
                        Detail.Add(New CLS_FieldValues($"cve267", .TipoIncapacidad, ModEnums.FieldType.Clave))
                        Detail.Add(New CLS_FieldValues($"cve268", .Clasificacion, ModEnums.FieldType.Clave))
                        Detail.Add(New CLS_FieldValues($"txt201", .txt201, ModEnums.FieldType.Texto))
                        Detail.Add(New CLS_FieldValues($"fha200", CStr(.fha200), ModEnums.FieldType.Fecha))
                        Detail.Add(New CLS_FieldValues($"fha325", CStr(.fha325), ModEnums.FieldType.Fecha))
                        Detail.Add(New CLS_FieldValues($"txt202", .txt202, ModEnums.FieldType.Texto))
                        Detail.Add(New CLS_FieldValues($"num107", CStr(.num107), ModEnums.FieldType.Numero))
                    End With

                    detailsCol.Add(Detail)
                Next
                ' The header and all details go in a single call, so this method does not split
                ' them into separate inserts.
                Return eBOOK.DataLayer.InsertinBook(BookName, Header, detailsCol, CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de Incapacidades.")
            End If
        Catch ex As Exception
            Dim message = $"CLS_IncapacidadesDAL.Insert: {ex.Message}"
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same header and detail field lists as Insert and sends them with the object's Id,
    ''' which identifies the record to update.
    ''' </summary>
    Public Function Update(EntityObject As CLS_IncapacidadesInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' The outer With supplies .Id for the UpdateinBook call at the end. The inner With
                ' on the same object only serves the header fields.
                With EntityObject
                    '''''FIELDS ENCABEZADO
                    Dim fields As New List(Of CLS_FieldValues)
                    '''''VALORES DE ENCABEZADO
                    With EntityObject
                        fields.Add(New CLS_FieldValues($"cve149", .ClaveTrabajador, ModEnums.FieldType.Clave))
                        fields.Add(New CLS_FieldValues($"txt197", .Paterno, ModEnums.FieldType.Texto))
                        fields.Add(New CLS_FieldValues($"txt198", .Materno, ModEnums.FieldType.Texto))
                        fields.Add(New CLS_FieldValues($"txt199", .Nombre, ModEnums.FieldType.Texto))
                        fields.Add(New CLS_FieldValues($"txt201", .FolioIncapacidad, ModEnums.FieldType.Texto))
                        fields.Add(New CLS_FieldValues($"fha200", CStr(.FechaInicio), ModEnums.FieldType.Fecha))
                        fields.Add(New CLS_FieldValues($"num107", CStr(.Duracion), ModEnums.FieldType.Numero))
                        fields.Add(New CLS_FieldValues($"cve150", .TipoIncapacidad, ModEnums.FieldType.Clave))
                        fields.Add(New CLS_FieldValues($"cve151", .Clasificacion, ModEnums.FieldType.Clave))
                        fields.Add(New CLS_FieldValues($"txt202", .Nota, ModEnums.FieldType.Texto))
                        fields.Add(New CLS_FieldValues($"fha325", CStr(.FechaFinal), ModEnums.FieldType.Fecha))
                    End With
                    '''FIELDS DETALLE
                    Dim DetailCol As New List(Of List(Of CLS_FieldValues))
                    Dim DetailFields As List(Of CLS_FieldValues)
                    ' Every current Detalle item is sent. If Detalle is empty, an empty DetailCol
                    ' is passed to UpdateinBook.
                    For Each partida In EntityObject.Detalle
                        DetailFields = New List(Of CLS_FieldValues)
                        With partida
                            DetailFields.Add(New CLS_FieldValues($"txt530", .FoliodeIncapacidad, ModEnums.FieldType.Texto))
                            DetailFields.Add(New CLS_FieldValues($"cve267", .TipoIncapacidad, ModEnums.FieldType.Clave))
                            DetailFields.Add(New CLS_FieldValues($"cve268", .Clasificacion, ModEnums.FieldType.Clave))
                            DetailFields.Add(New CLS_FieldValues($"txt201", .txt201, ModEnums.FieldType.Texto))
                            DetailFields.Add(New CLS_FieldValues($"fha200", CStr(.fha200), ModEnums.FieldType.Fecha))
                            DetailFields.Add(New CLS_FieldValues($"fha325", CStr(.fha325), ModEnums.FieldType.Fecha))
                            DetailFields.Add(New CLS_FieldValues($"txt202", .txt202, ModEnums.FieldType.Texto))
                            DetailFields.Add(New CLS_FieldValues($"num107", CStr(.num107), ModEnums.FieldType.Numero))
                        End With
                        DetailCol.Add(DetailFields)
                    Next
                    ' The header fields, the detail collection and .Id are all passed together in
                    ' this one call, and its Integer result is returned unchanged.
                    Return eBOOK.DataLayer.UpdateinBook(BookName, fields, DetailCol, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de Incapacidades.")
            End If
        Catch ex As Exception
            Dim message = $"CLS_IncapacidadesDAL.Update: {ex.Message}"
            Console.WriteLine(message)
            ' Like the other methods, a null argument ends here as "CLS_IncapacidadesDAL.Update:
            ' No recibí el parámetro de Incapacidades."
            Throw New Exception(message)
        End Try
    End Function


End Class
End Namespace
