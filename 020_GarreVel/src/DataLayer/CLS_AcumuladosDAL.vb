' Reads, inserts and updates single records of the "Acumulados" book, mapping each record between
' database columns and a CLS_AcumuladosInfo object. GetEntityObject resolves the book's header
' table, selects one row by num_doc and copies its columns into a new object. Insert and Update go
' the other way: they pair each property with its column name and a field type, then hand that
' list to the shared book functions. All three use the same system connection string and the same
' column-to-property map, so a column added or renamed must be changed in all three methods. Each
' failure is written to the console and rethrown with the method name prefixed.
Imports LORVAVEX.EVRERA
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects


Namespace DataLayer
Public Class CLS_AcumuladosDAL
    ''' <summary>
    ''' Key passed to GetHeaderTableName, InsertinBook and UpdateinBook, so every read and write
    ''' here addresses the book through this one value.
    ''' </summary>
    Public Const BookName As String = "Acumulados"
    Public Const SubSetName As String = "SubSet-Acumulados"
    ' Nombres de las tablas
    Public Const HeaderTableName As String = "dbENC152"
    Public Const DetailTableName As String = "dbDET152"

    ''' <summary>
    ''' Loads one record by its document number. If no row matches, it returns a new, unfilled
    ''' CLS_AcumuladosInfo rather than Nothing, so callers cannot tell "not found" from an empty
    ''' record by a null check.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_AcumuladosInfo
        Try
            ' The table name is looked up from the book name on every call, through the system
            ' connection, instead of being taken from a constant.
            Dim tableName As String = Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Id is an Integer, so it is formatted as digits. For example, Id 42 with a resolved
            ' table name T gives "Select * from T where num_doc = 42".
            Dim query As String = String.Format("Select * from {0} where num_doc = {1}", tableName, Id)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(query, [GLOBAL].CONFIG.SystemConnectionString)
            Dim obj As New CLS_AcumuladosInfo
            ' Covers both a Nothing result and an empty table; in either case the object keeps its
            ' default property values.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Only the first row is read, even if several share the same num_doc. DataTable
                ' column lookup ignores case, so "Num_Doc" finds the num_doc column. IIf evaluates
                ' both branches and returns Object, so a null column becomes "" and is then
                ' converted to the property's type on assignment.
                obj.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                obj.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("cve189")), "", dt.Rows(0)("cve189"))
                obj.ClaveConcepto = IIf(IsDBNull(dt.Rows(0)("txt354")), "", dt.Rows(0)("txt354"))
                obj.Ano = IIf(IsDBNull(dt.Rows(0)("txt355")), "", dt.Rows(0)("txt355"))
                ' num162 to num173 hold the twelve monthly values in calendar order, num174 to
                ' num179 the six bimestre values, and num180 the annual value. Insert and Update
                ' use the same numbering.
                obj.AcumEnero = IIf(IsDBNull(dt.Rows(0)("num162")), "", dt.Rows(0)("num162"))
                obj.AcumFebreo = IIf(IsDBNull(dt.Rows(0)("num163")), "", dt.Rows(0)("num163"))
                obj.AcumMarzo = IIf(IsDBNull(dt.Rows(0)("num164")), "", dt.Rows(0)("num164"))
                obj.AcumAbril = IIf(IsDBNull(dt.Rows(0)("num165")), "", dt.Rows(0)("num165"))
                obj.AcumMayo = IIf(IsDBNull(dt.Rows(0)("num166")), "", dt.Rows(0)("num166"))
                obj.AcumJunio = IIf(IsDBNull(dt.Rows(0)("num167")), "", dt.Rows(0)("num167"))
                obj.AcumJulio = IIf(IsDBNull(dt.Rows(0)("num168")), "", dt.Rows(0)("num168"))
                obj.AcumAgosto = IIf(IsDBNull(dt.Rows(0)("num169")), "", dt.Rows(0)("num169"))
                obj.AcumSeptiembre = IIf(IsDBNull(dt.Rows(0)("num170")), "", dt.Rows(0)("num170"))
                obj.AcumOctubre = IIf(IsDBNull(dt.Rows(0)("num171")), "", dt.Rows(0)("num171"))
                obj.AcumNoviembre = IIf(IsDBNull(dt.Rows(0)("num172")), "", dt.Rows(0)("num172"))
                obj.AcumDiciembre = IIf(IsDBNull(dt.Rows(0)("num173")), "", dt.Rows(0)("num173"))
                obj.Bimestre1 = IIf(IsDBNull(dt.Rows(0)("num174")), "", dt.Rows(0)("num174"))
                obj.Bimestre2 = IIf(IsDBNull(dt.Rows(0)("num175")), "", dt.Rows(0)("num175"))
                obj.Bimestre3 = IIf(IsDBNull(dt.Rows(0)("num176")), "", dt.Rows(0)("num176"))
                obj.Bimestre4 = IIf(IsDBNull(dt.Rows(0)("num177")), "", dt.Rows(0)("num177"))
                obj.Bimestre5 = IIf(IsDBNull(dt.Rows(0)("num178")), "", dt.Rows(0)("num178"))
                obj.Bimestre6 = IIf(IsDBNull(dt.Rows(0)("num179")), "", dt.Rows(0)("num179"))
                obj.Anual = IIf(IsDBNull(dt.Rows(0)("num180")), "", dt.Rows(0)("num180"))
            End If
            Return obj
        Catch ex As Exception
            ' Only the message text is carried forward, not the original exception. For example, a
            ' failed query surfaces as "CLS_AcumuladosDAL.GetEntityObject: " followed by the
            ' original message.
            Dim msg As String = String.Format("CLS_AcumuladosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the column list from the entity and passes whatever integer InsertinBook returns back
    ''' to the caller unchanged. The Id property is not sent, so it plays no part in the insert.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_AcumuladosInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim ListFieldValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        'Cambiado la clave de Trabajador por archivo
                        ListFieldValues.Add(New CLS_FieldValues("cve189", .ClaveTrabajador, ModEnums.FieldType.TEXT))
                        ' The first three columns carry different field types: cve189 is sent as
                        ' TEXT, while txt354 and txt355 are sent as DISPLAYTEXT. Every later
                        ' column is NUMERIC, so the book functions receive the type for each value
                        ' along with it.
                        ListFieldValues.Add(New CLS_FieldValues("txt354", .ClaveConcepto, ModEnums.FieldType.DISPLAYTEXT))
                        ListFieldValues.Add(New CLS_FieldValues("txt355", .Ano, ModEnums.FieldType.DISPLAYTEXT))
                        ' The list order follows GetEntityObject's read order; keeping the two in
                        ' step makes it easier to check that a round trip touches the same
                        ' columns.
                        ListFieldValues.Add(New CLS_FieldValues("num162", .AcumEnero, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num163", .AcumFebreo, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num164", .AcumMarzo, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num165", .AcumAbril, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num166", .AcumMayo, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num167", .AcumJunio, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num168", .AcumJulio, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num169", .AcumAgosto, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num170", .AcumSeptiembre, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num171", .AcumOctubre, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num172", .AcumNoviembre, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num173", .AcumDiciembre, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num174", .Bimestre1, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num175", .Bimestre2, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num176", .Bimestre3, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num177", .Bimestre4, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num178", .Bimestre5, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num179", .Bimestre6, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num180", .Anual, ModEnums.FieldType.NUMERIC))
                    End With
                    ' The third argument is Nothing here and in Update, so both writes go through
                    ' the book functions in the same way.
                    Return Functions.InsertinBook(BookName, ListFieldValues, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            End If
            ' Reached only when EntityObject is Nothing. Because it is thrown inside the Try, the
            ' Catch below rewraps it, so the caller sees "CLS_AcumuladosDAL.Insert: No recibí el
            ' parámetro de Acumulados."
            Throw New Exception("No recibí el parámetro de Acumulados.")
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_AcumuladosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
    ''' <summary>
    ''' Sends the same full set of columns as Insert, so every mapped column is overwritten with the
    ''' entity's current values, including ones the caller did not change.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_AcumuladosInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim ListFieldValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        'Cambiado la clave de Trabajador por archivo
                        ListFieldValues.Add(New CLS_FieldValues("cve189", .ClaveTrabajador, ModEnums.FieldType.TEXT))
                        ListFieldValues.Add(New CLS_FieldValues("txt354", .ClaveConcepto, ModEnums.FieldType.DISPLAYTEXT))
                        ListFieldValues.Add(New CLS_FieldValues("txt355", .Ano, ModEnums.FieldType.DISPLAYTEXT))
                        ListFieldValues.Add(New CLS_FieldValues("num162", .AcumEnero, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num163", .AcumFebreo, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num164", .AcumMarzo, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num165", .AcumAbril, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num166", .AcumMayo, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num167", .AcumJunio, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num168", .AcumJulio, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num169", .AcumAgosto, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num170", .AcumSeptiembre, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num171", .AcumOctubre, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num172", .AcumNoviembre, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num173", .AcumDiciembre, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num174", .Bimestre1, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num175", .Bimestre2, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num176", .Bimestre3, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num177", .Bimestre4, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num178", .Bimestre5, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num179", .Bimestre6, ModEnums.FieldType.NUMERIC))
                        ListFieldValues.Add(New CLS_FieldValues("num180", .Anual, ModEnums.FieldType.NUMERIC))
                    End With
                    ' .Id, filled from Num_Doc by GetEntityObject, selects which record
                    ' UpdateinBook changes. An object from a "not found" lookup keeps its default
                    ' Id.
                    Return Functions.UpdateinBook(BookName, ListFieldValues, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With
            End If
            ' A Nothing argument ends here, and the error is rewrapped by the Catch below, just as
            ' in Insert.
            Throw New Exception("No recibí el parámetro de Acumulados.")
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_AcumuladosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
End Class
End Namespace
