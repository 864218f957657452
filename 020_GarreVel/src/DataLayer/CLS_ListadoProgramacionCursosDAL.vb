' Loads and saves a course-programming record made of one header row and a list of detail rows,
' kept in a generic book whose physical header and detail table names are looked up at runtime
' from the book name. GetEntityObject reads the header row by document number, then the detail
' rows with that number, and builds an info object whose Detalle list holds one entry per detail
' row. Insert and Update work the other way: they flatten the object into one header field list
' and one field list per detail item, each field tagged with its column name and type, and pass
' them to the book's insert or update function. All three methods use the same system connection
' string. On any failure they write a message prefixed with class and method name to the console
' and throw a new exception carrying it.
#Region "Imports"

Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.PROCNASA.DataAccess


#End Region

Namespace DataLayer
    ''' <summary>
    ''' Holds no instance state beyond the constants, so one instance can serve any number of calls;
    ''' the column names used in the read and in both writes must stay in step with each other.
    ''' </summary>
    Public Class CLS_ListadoProgramacionCursosDAL

#Region "Constantes"

        ''' <summary>
        ''' BookName is the key for every table-name lookup and for the InsertinBook and
        ''' UpdateinBook calls, so renaming it redirects all reads and writes of this class.
        ''' </summary>
        Public Const BookName As String = "Listado Programación Cursos"
        Public Const SubSetName As String = "SubSet-Listado Programación Cursos"
        Public Const HeaderTableName As String = "dbENC187"
        Public Const DetailTableName As String = "dbDET187"

#End Region ' Constantes

#Region "Metodos"

        ''' <summary>
        ''' Always returns a new info object, even when no header row matches: Id and Descripcion0
        ''' then keep their defaults, and the detail query still runs.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_ListadoProgramacionCursosInfo
            Try

                ' The physical table names are resolved from the book on every call, which costs
                ' two lookups before the two data queries.
                Dim s_Header As String = CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                Dim s_Detail As String = CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                Dim s_Sql As String

                ' The integer Id is formatted straight into the SQL text; for example, Id 15 gives
                ' "Select * from <header table> where num_doc = 15".
                s_Sql = String.Format("Select * from {0} where num_doc = {1}", s_Header, Id)

                Dim dt_Result As DataTable = SqlHelper.ExecuteDatatable(s_Sql, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

                Dim o_Result As New EntityObjects.CLS_ListadoProgramacionCursosInfo
                ' Only the first returned row is used if more than one header row shares the
                ' document number.
                If dt_Result IsNot Nothing AndAlso dt_Result.Rows.Count > 0 Then
                    ' IIf evaluates both branches before choosing and returns Object, so each
                    ' assignment depends on implicit conversion to the property's type, for
                    ' example a null Num_Doc becomes "" before being assigned to Id.
                    o_Result.Id = IIf(IsDBNull(dt_Result.Rows(0)("Num_Doc")), "", dt_Result.Rows(0)("Num_Doc"))
                    o_Result.Descripcion0 = IIf(IsDBNull(dt_Result.Rows(0)("txt468")), "", dt_Result.Rows(0)("txt468")) 'Descripcion 
                End If

                ' The num_doc>0 condition means an Id of 0 or below returns no detail rows at all,
                ' so for Id 0 Detalle stays empty even if detail rows with num_doc 0 exist.
                s_Sql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", s_Detail, Id)


                dt_Result = SqlHelper.ExecuteDatatable(s_Sql, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

                Dim oDetail As New Generic.List(Of EntityObjects.CLS_ListadoProgramacionCursosDETInfo)
                If dt_Result IsNot Nothing AndAlso dt_Result.Rows.Count > 0 Then
                    ' No ORDER BY is given, so the order of Detalle follows whatever order the
                    ' database returns the rows in.
                    For Each row As DataRow In dt_Result.Rows
                        Dim ob_entity As New EntityObjects.CLS_ListadoProgramacionCursosDETInfo
                        ' Null numeric and date columns fall back to 0, and null text columns
                        ' to an empty string. Each column-to-property pairing here
                        ' must match the field lists in Insert and Update.
                        ob_entity.ClavedeCurso = IIf(IsDBNull(row("cve233")), 0, row("cve233"))
                        ob_entity.Curso = IIf(IsDBNull(row("num248")), 0, row("num248"))
                        ob_entity.FechaInicio = IIf(IsDBNull(row("fha469")), 0, row("fha469"))
                        ob_entity.Estatus = IIf(IsDBNull(row("txt475")), "", row("txt475"))
                        ob_entity.Descripcion = IIf(IsDBNull(row("txt470")), "", row("txt470"))
                        ob_entity.ClaveInstructor = IIf(IsDBNull(row("cve234")), 0, row("cve234"))
                        ob_entity.Nombre = IIf(IsDBNull(row("txt471")), "", row("txt471"))
                        ob_entity.FechaTermino = IIf(IsDBNull(row("fha472")), 0, row("fha472"))
                        ob_entity.DurHoras = IIf(IsDBNull(row("num249")), 0, row("num249"))
                        ob_entity.DurDias = IIf(IsDBNull(row("num250")), 0, row("num250"))
                        ob_entity.CupoMinimo = IIf(IsDBNull(row("num251")), 0, row("num251"))
                        ob_entity.CupoMaximo = IIf(IsDBNull(row("num252")), 0, row("num252"))
                        ob_entity.CostoInstructor = IIf(IsDBNull(row("num253")), 0, row("num253"))
                        ob_entity.CostoxPersona = IIf(IsDBNull(row("num254")), 0, row("num254"))
                        ob_entity.Lugar = IIf(IsDBNull(row("txt474")), "", row("txt474"))
                        ob_entity.Gastos = IIf(IsDBNull(row("num255")), 0, row("num255"))
                        ' Relies on a newly constructed info object already having a Detalle list
                        ' to add to.
                        o_Result.Detalle.Add(ob_entity)
                    Next
                End If

                Return o_Result

            Catch ex As Exception
                ' Any error from the lookups, queries or conversions ends up here; the new
                ' exception keeps only the message text, prefixed with the method name.
                Dim sError As String = String.Format("CLS_ListadoProgramacionCursosDAL.GetEntityObject: {0}", ex.Message)
                System.Console.WriteLine(sError)
                Throw New Exception(sError)
            End Try
        End Function

        ''' <summary>
        ''' Returns whatever InsertinBook returns for the new record; the header list carries only
        ''' Descripcion0, so the entity's Id is not sent on insert.
        ''' </summary>
        Public Function Insert(EntityObject As EntityObjects.CLS_ListadoProgramacionCursosInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim Header_ListOfFields As New Generic.List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        With EntityObject
                            Header_ListOfFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt468", .Descripcion0, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                        End With
                        ' Builds one inner field list per detail item, in Detalle order; an entity
                        ' with an empty Detalle sends an empty outer list alongside the header.
                        Dim Detail_ListOfFields As New Generic.List(Of Generic.List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                        For Each ob In EntityObject.Detalle
                            Dim fields As New Generic.List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                            With ob
                                ' The column type tags follow the column prefix: cve columns as
                                ' Integer, num as Decimal, fha as Date, txt as String; these
                                ' pairings and their order are repeated unchanged in Update.
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve233", .ClavedeCurso, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Integer_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num248", .Curso, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("fha469", .FechaInicio, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Date_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt475", .Estatus, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt470", .Descripcion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve234", .ClaveInstructor, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Integer_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt471", .Nombre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("fha472", .FechaTermino, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Date_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num249", .DurHoras, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num250", .DurDias, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num251", .CupoMinimo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num252", .CupoMaximo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num253", .CostoInstructor, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num254", .CostoxPersona, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt474", .Lugar, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num255", .Gastos, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                            End With
                            Detail_ListOfFields.Add(fields)
                        Next
                        ' Header and detail lists go to the book together with the book name, so
                        ' the book resolves its own physical tables for the write.
                        Return CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Header_ListOfFields, Detail_ListOfFields, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                    End With
                Else
                    ' This exception is caught by the Catch below and rethrown, so a Nothing
                    ' argument surfaces as "CLS_ListadoProgramacionCursosDAL.Insert: No recibí un
                    ' parámetro valido para Listado Programacion Cursos."
                    Throw New Exception(String.Format("No recibí un parámetro valido para Listado Programacion Cursos."))
                End If
            Catch ex As Exception
                ' Same wrapping as in GetEntityObject: the console gets the prefixed message, and
                ' the caller receives a new exception carrying only that text.
                Dim sError As String = String.Format("CLS_ListadoProgramacionCursosDAL.Insert: {0}", ex.Message)
                System.Console.WriteLine(sError)
                Throw New Exception(sError)
            End Try
        End Function

        ''' <summary>
        ''' Builds exactly the same header and detail field lists as Insert, and differs only in
        ''' passing the entity's Id so the book knows which record to replace.
        ''' </summary>
        Public Function Update(EntityObject As EntityObjects.CLS_ListadoProgramacionCursosInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim Header_ListOfFields As New Generic.List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        With EntityObject
                            Header_ListOfFields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt468", .Descripcion0, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                        End With
                        Dim Detail_ListOfFields As New Generic.List(Of Generic.List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues))
                        ' Every detail item currently in Detalle is sent, so the detail lists
                        ' passed to UpdateinBook describe the record's full set of detail rows,
                        ' not just changed ones.
                        For Each ob In EntityObject.Detalle
                            Dim fields As New Generic.List(Of CoreFoundation.Common.DataLayer.CLS_FieldValues)
                            With ob
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve233", .ClavedeCurso, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Integer_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num248", .Curso, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("fha469", .FechaInicio, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Date_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt475", .Estatus, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt470", .Descripcion, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("cve234", .ClaveInstructor, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Integer_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt471", .Nombre, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("fha472", .FechaTermino, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Date_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num249", .DurHoras, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num250", .DurDias, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num251", .CupoMinimo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num252", .CupoMaximo, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num253", .CostoInstructor, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num254", .CostoxPersona, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("txt474", .Lugar, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.String_Type))
                                fields.Add(New CoreFoundation.Common.DataLayer.CLS_FieldValues("num255", .Gastos, CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal_Type))
                            End With
                            Detail_ListOfFields.Add(fields)
                        Next
                        ' .Id here binds to EntityObject through the outer With block, because the
                        ' inner With ob block has already ended.
                        Return CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, Header_ListOfFields, Detail_ListOfFields, .Id, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                    End With
                Else
                    ' Rewrapped by the Catch below in the same way as in Insert, with the Update
                    ' prefix on the message.
                    Throw New Exception(String.Format("No recibí un parámetro valido para Listado Programacion Cursos."))
                End If
            Catch ex As Exception
                ' Errors raised inside UpdateinBook reach the caller through this wrapper with the
                ' same prefixed message that is written to the console.
                Dim sError As String = String.Format("CLS_ListadoProgramacionCursosDAL.Update: {0}", ex.Message)
                System.Console.WriteLine(sError)
                Throw New Exception(sError)
            End Try
        End Function

#End Region ' Metodos

    End Class ' CLS_ListadoProgramacionCursosDAL
End Namespace
