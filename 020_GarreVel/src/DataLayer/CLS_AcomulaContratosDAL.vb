' Reads, inserts and updates one "Acumula Contratos" record, which is a header row plus its detail
' rows, in the book storage reached through the shared `Functions` and `SqlHelper` helpers.
' Reading runs two SQL queries against table names looked up from `BookName`. It maps the header
' columns onto a `CLS_AcomulaContratosInfo` and each detail row onto a
' `CLS_AcomulaContratosDETInfo`. Writing goes the other way: it flattens the entity into
' column-name/value/type triples and hands them to `InsertinBook` or `UpdateinBook`. All three
' methods use the same column-to-property mapping and the same system connection string, so a
' column change must be made in all of them.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects

Namespace DataLayer

''' <summary>
''' Holds no instance state, so each call stands alone and opens its own queries through the
''' helpers.
''' </summary>
Public Class CLS_AcomulaContratosDAL

    ''' <summary>
    ''' `BookName` is the key every `Functions` call receives; it selects both the tables read and
    ''' the book written.
    ''' </summary>
    Public Const BookName As String = "Acumula Contratos"
    Public Const SubSetName As String = "SubSet-Acumula Contratos"
    Public Const HeaderTableName As String = "dbENC165"
    Public Const DetailTableName As String = "dbDET165"

    ''' <summary>
    ''' Builds the entity from the header row whose `num_doc` equals `Id`, then appends every detail
    ''' row with the same `num_doc`.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_AcomulaContratosInfo
        Try
            ' Table names are resolved from `BookName` on every call rather than taken from the
            ' constants above.
            Dim Head As String = Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
            Dim Details As String = Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

            ' For `Id` = 5 this yields "Select * from <header table> where num_doc = 5".
            Dim mysql As String = String.Format("Select * from {0} where num_doc = {1}", Head, Id)
            Dim dtHead As DataTable = SqlHelper.ExecuteDatatable(mysql, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
            ' A new, empty entity is returned rather than `Nothing` when no header row matches, so
            ' callers cannot tell "missing" from "blank" by a null check.
            Dim resultado As New CLS_AcomulaContratosInfo()


            ' Only the first matching header row is read; any further rows with the same `num_doc`
            ' are ignored.
            If Not dtHead Is Nothing AndAlso dtHead.Rows.Count > 0 Then
                With dtHead.Rows(0)
                    resultado.Id = CInt(IIf(IsDBNull(.Item("Num_Doc")), "", .Item("Num_Doc")))
                    resultado.Descripcion = CStr(IIf(IsDBNull(.Item("txt390")), "", .Item("txt390")))
                End With
            End If

            ' The `num_doc>0` test means an `Id` of 0 or below returns no detail rows even if such
            ' rows exist.
            mysql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", Details, Id)
            dtHead = SqlHelper.ExecuteDatatable(mysql, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

            Dim lstDetalle As New List(Of CLS_AcomulaContratosDETInfo)()

            If Not dtHead Is Nothing AndAlso dtHead.Rows.Count > 0 Then
                ' Rows are appended in the order the database returns them, since the query has no
                ' ORDER BY.
                For Each row As DataRow In dtHead.Rows
                    Dim det As New CLS_AcomulaContratosDETInfo()

                    With row
                        det.Clave = CStr(IIf(IsDBNull(.Item("cve214")), "", .Item("cve214")))
                        det.Paterno = CStr(IIf(IsDBNull(.Item("txt391")), "", .Item("txt391")))
                        det.Materno = CStr(IIf(IsDBNull(.Item("txt392")), "", .Item("txt392")))
                        det.Nombre = CStr(IIf(IsDBNull(.Item("txt393")), "", .Item("txt393")))
                        ' A null date column becomes `Date`'s default value through
                        ' `CDate(Nothing)`, a null number becomes 0, and a null text column
                        ' becomes "".
                        det.UltimoContrato = CDate(IIf(IsDBNull(.Item("fha394")), Nothing, .Item("fha394")))
                        det.Duracion = CDbl(IIf(IsDBNull(.Item("num214")), 0, .Item("num214")))
                        det.FechaFin = CDate(IIf(IsDBNull(.Item("fha395")), Nothing, .Item("fha395")))
                        det.Estado = CStr(IIf(IsDBNull(.Item("txt396")), "", .Item("txt396")))
                        det.DiasAcomulados = CDbl(IIf(IsDBNull(.Item("num215")), 0, .Item("num215")))
                        det.FechaUltimoContrato = CDate(IIf(IsDBNull(.Item("fha397")), Nothing, .Item("fha397")))
                    End With

                    resultado.Detalle.Add(det)
                Next
            End If

            Return resultado
        Catch ex As Exception
            ' Every failure is rethrown as a plain `Exception` whose message is prefixed with the
            ' class and method name, after being echoed to the console.
            Dim msg As String = String.Format("CLS_AcomulaContratosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)

        End Try
    End Function

    ''' <summary>
    ''' Returns whatever `InsertinBook` returns for the new record.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_AcomulaContratosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim HeadValues As New List(Of CLS_FieldValues)()
                    With EntityObject
                        ' Only the description goes into the header; `Id` is not sent on insert.
                        HeadValues.Add(New CLS_FieldValues("txt390", .Descripcion, ModEnums.FieldType.TextoLibre))
                    End With

                    Dim ListOfRowValues As New List(Of List(Of CLS_FieldValues))()
                    ' `Detalle` must not be `Nothing`, or the loop fails and the Catch block wraps
                    ' the error.
                    For Each det As CLS_AcomulaContratosDETInfo In EntityObject.Detalle
                        Dim RowValues As New List(Of CLS_FieldValues)()

                        With det
                            ' Column names and types here must match those read in
                            ' `GetEntityObject`, so values round-trip to the same properties.
                            RowValues.Add(New CLS_FieldValues("cve214", .Clave, ModEnums.FieldType.Clave))
                            RowValues.Add(New CLS_FieldValues("txt391", .Paterno, ModEnums.FieldType.TextoLibre))
                            RowValues.Add(New CLS_FieldValues("txt392", .Materno, ModEnums.FieldType.TextoLibre))
                            RowValues.Add(New CLS_FieldValues("txt393", .Nombre, ModEnums.FieldType.TextoLibre))
                            ' Dates and doubles are passed as text produced by `CStr`, paired with
                            ' a `Fecha` or `Numero` type for the helper to interpret.
                            RowValues.Add(New CLS_FieldValues("fha394", CStr(.UltimoContrato), ModEnums.FieldType.Fecha))
                            RowValues.Add(New CLS_FieldValues("num214", CStr(.Duracion), ModEnums.FieldType.Numero))
                            RowValues.Add(New CLS_FieldValues("fha395", CStr(.FechaFin), ModEnums.FieldType.Fecha))
                            RowValues.Add(New CLS_FieldValues("txt396", .Estado, ModEnums.FieldType.TextoLibre))
                            RowValues.Add(New CLS_FieldValues("num215", CStr(.DiasAcomulados), ModEnums.FieldType.Numero))
                            RowValues.Add(New CLS_FieldValues("fha397", CStr(.FechaUltimoContrato), ModEnums.FieldType.Fecha))

                        End With
                        ListOfRowValues.Add(RowValues)
                    Next

                    Return Functions.InsertinBook(BookName, HeadValues, ListOfRowValues, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                End With
            Else
                ' This throw is caught by the Catch below, so the caller sees the message prefixed
                ' with "CLS_AcomulaContratosDAL.Insert:".
                Throw New Exception("No recibí un parámetro valido para AcomulaContratos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_AcomulaContratosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same header and detail value lists as `Insert` and returns `UpdateinBook`'s
    ''' result.
    ''' </summary>
    Public Function Update(EntityObject As CLS_AcomulaContratosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim HeadValues As New List(Of CLS_FieldValues)()
                    With EntityObject
                        HeadValues.Add(New CLS_FieldValues("txt390", .Descripcion, ModEnums.FieldType.TextoLibre))
                    End With

                    Dim ListOfRowValues As New List(Of List(Of CLS_FieldValues))()
                    For Each det As CLS_AcomulaContratosDETInfo In EntityObject.Detalle
                        Dim RowValues As New List(Of CLS_FieldValues)()

                        With det
                            RowValues.Add(New CLS_FieldValues("cve214", .Clave, ModEnums.FieldType.Clave))
                            RowValues.Add(New CLS_FieldValues("txt391", .Paterno, ModEnums.FieldType.TextoLibre))
                            RowValues.Add(New CLS_FieldValues("txt392", .Materno, ModEnums.FieldType.TextoLibre))
                            RowValues.Add(New CLS_FieldValues("txt393", .Nombre, ModEnums.FieldType.TextoLibre))
                            RowValues.Add(New CLS_FieldValues("fha394", CStr(.UltimoContrato), ModEnums.FieldType.Fecha))
                            RowValues.Add(New CLS_FieldValues("num214", CStr(.Duracion), ModEnums.FieldType.Numero))
                            RowValues.Add(New CLS_FieldValues("fha395", CStr(.FechaFin), ModEnums.FieldType.Fecha))
                            RowValues.Add(New CLS_FieldValues("txt396", .Estado, ModEnums.FieldType.TextoLibre))
                            RowValues.Add(New CLS_FieldValues("num215", CStr(.DiasAcomulados), ModEnums.FieldType.Numero))
                            RowValues.Add(New CLS_FieldValues("fha397", CStr(.FechaUltimoContrato), ModEnums.FieldType.Fecha))

                        End With
                        ListOfRowValues.Add(RowValues)
                    Next

                    ' `.Id` (the `num_doc` read back by `GetEntityObject`) selects which record
                    ' `UpdateinBook` replaces.
                    Return Functions.UpdateinBook(BookName, HeadValues, ListOfRowValues, .Id, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

                End With
            Else
                Throw New Exception("No recibí un parámetro valido para AcomulaContratos.")
            End If
        Catch ex As Exception
            ' Uses the same wrapping as the other methods, so a `Nothing` argument surfaces with
            ' the "Update:" prefix.
            Dim msg As String = String.Format("CLS_AcomulaContratosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class

End Namespace
