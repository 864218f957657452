' Maps a "Listado Programación Cursos" book between database rows and a
' CLS_ListadoProgramacionCursosInfo object that carries a list of detail records. GetEntityObject
' looks up the book's header and detail table names through Functions. It then reads the header
' row and the detail rows for one document number, turning nulls into 0 or an empty string. Insert
' and Update go the other way: they turn the object into a header field list plus one field list
' per detail record, tag each field with a type, and pass them to Functions.InsertinBook or
' Functions.UpdateinBook. The column names are written separately in all three methods, so a
' column change must be made in each of them. On failure, each method writes a message prefixed
' with its own name to the console and throws a new Exception.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
''' <summary>
''' Holds no instance state, and every call reads CONFIG.SystemConnectionString itself, so any
''' instance behaves like any other.
''' </summary>
Public Class CLS_ListadoProgramacionCursosDAL
#Region "<Private Members>"
    ''' <summary>
    ''' BookName is the key handed to Functions to find the table names and to insert or update, so
    ''' changing it points every method at a different book.
    ''' </summary>
    Public Const BookName As String = "Listado Programación Cursos"
    Public Const SubSetName As String = "SubSet-Listado Programación Cursos"
    Public Const HeaderTableName As String = "dbENC187"
    Public Const DetailTableName As String = "dbDET187"
#End Region

#Region "<Constructors>"
#End Region

#Region "<Interface Implementation>"

    Public Function GetEntityObject(Id As Integer) As CLS_ListadoProgramacionCursosInfo
        Try
            ' VB names ignore case, so both locals shadow the class constants HeaderTableName and
            ' DetailTableName inside this method, and the queries use the names looked up for
            ' BookName.
            Dim HeadertableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim DetailTableName As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

            ' Id is formatted straight into the SQL text; for Id 42 the query becomes "Select *
            ' from <header table> where num_doc = 42".
            Dim SQL As String = String.Format("Select * from {0} where num_doc = {1}", HeadertableName, Id)
            Dim dtHeader As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            Dim EntityObject As New CLS_ListadoProgramacionCursosInfo
            ' If no header row is found, the object keeps its default values and the detail query
            ' below still runs, so a missing header raises no error.
            If dtHeader IsNot Nothing AndAlso dtHeader.Rows.Count > 0 Then

                ' IIf evaluates both branches, so the row value is read even when it is null; the
                ' chosen Object is then converted on assignment to the property's type.
                EntityObject.Id = IIf(IsDBNull(dtHeader.Rows(0)("Num_Doc")), "", dtHeader.Rows(0)("Num_Doc"))
                EntityObject.Descripcion0 = IIf(IsDBNull(dtHeader.Rows(0)("txt468")), "", dtHeader.Rows(0)("txt468"))
            End If
            '---------------
            SQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
            ' Because of the num_doc>0 condition, an Id of 0 or less returns no detail rows; for
            ' example, Id 0 gives an empty Detalle even if rows with num_doc 0 exist.
            Dim dtDetail As DataTable = SqlHelper.ExecuteDatatable(SQL, CONFIG.SystemConnectionString)
            Dim ListDetail As New List(Of CLS_ListadoProgramacionCursosDETInfo)
            If dtDetail IsNot Nothing AndAlso dtDetail.Rows.Count > 0 Then
                ' Each detail row becomes one detail object added to EntityObject.Detalle in the
                ' order the database returns the rows, since the query has no ORDER BY.
                For Each row As DataRow In dtDetail.Rows
                    Dim ObjectD As New CLS_ListadoProgramacionCursosDETInfo
                    ' Null numeric and date detail columns map to 0 here; null text columns map to
                    ' an empty string, as in the header.
                    ObjectD.ClavedeCurso = IIf(IsDBNull(row("cve233")), 0, row("cve233"))
                    ObjectD.Curso = IIf(IsDBNull(row("num248")), 0, row("num248"))
                    ObjectD.FechaInicio = IIf(IsDBNull(row("fha469")), 0, row("fha469"))
                    ObjectD.Estatus = IIf(IsDBNull(row("txt475")), "", row("txt475"))
                    ObjectD.Descripcion = IIf(IsDBNull(row("txt470")), "", row("txt470"))
                    ObjectD.ClaveInstructor = IIf(IsDBNull(row("cve234")), 0, row("cve234"))
                    ObjectD.Nombre = IIf(IsDBNull(row("txt471")), "", row("txt471"))
                    ObjectD.FechaTermino = IIf(IsDBNull(row("fha472")), 0, row("fha472"))
                    ObjectD.DurHoras = IIf(IsDBNull(row("num249")), 0, row("num249"))
                    ObjectD.DurDias = IIf(IsDBNull(row("num250")), 0, row("num250"))
                    ObjectD.CupoMinimo = IIf(IsDBNull(row("num251")), 0, row("num251"))
                    ObjectD.CupoMaximo = IIf(IsDBNull(row("num252")), 0, row("num252"))
                    ObjectD.CostoInstructor = IIf(IsDBNull(row("num253")), 0, row("num253"))
                    ObjectD.CostoxPersona = IIf(IsDBNull(row("num254")), 0, row("num254"))
                    ObjectD.Lugar = IIf(IsDBNull(row("txt474")), "", row("txt474"))
                    ObjectD.Gastos = IIf(IsDBNull(row("num255")), 0, row("num255"))
                    EntityObject.Detalle.Add(ObjectD)
                Next
            End If
            '--------------
            Return EntityObject

        Catch ex As Exception
            ' Only the message text is carried over, not the original exception, so callers see,
            ' for example, "CLS_ListadoProgramacionCursosDAL.GetEntityObject: <original message>"
            ' without the inner stack trace.
            Dim msg = String.Format("CLS_ListadoProgramacionCursosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Insert(EntityObject As CLS_ListadoProgramacionCursosInfo) As Integer
        Try
            ' A Nothing argument throws inside the Try, so the catch below wraps it again and
            ' callers get "CLS_ListadoProgramacionCursosDAL.Insert: No recibí un parámetro
            ' valido...".
            If EntityObject IsNot Nothing Then
                Dim headertable As New List(Of CLS_FieldValues)
                With EntityObject
                    ' The header list carries only the description column; num_doc is not supplied
                    ' here.
                    headertable.Add(New CLS_FieldValues("txt468", .Descripcion0))
                End With
                Dim DetailTable As New List(Of List(Of CLS_FieldValues))
                ' Builds one inner list per detail record, in Detalle order; an empty Detalle
                ' sends an empty DetailTable.
                For Each objectD In EntityObject.Detalle
                    Dim detalle As New List(Of CLS_FieldValues)
                    With objectD
                        ' Field types follow the column prefixes: cve columns are sent as Number,
                        ' num as Decimal and fha as Date, while txt columns use the two-argument
                        ' constructor with no explicit type. These names must match the reads in
                        ' GetEntityObject and the list in Update.
                        detalle.Add(New CLS_FieldValues("cve233", .ClavedeCurso, ModEnums.FieldType.Number))
                        detalle.Add(New CLS_FieldValues("num248", .Curso, ModEnums.FieldType.Decimal))
                        detalle.Add(New CLS_FieldValues("fha469", .FechaInicio, ModEnums.FieldType.Date))
                        detalle.Add(New CLS_FieldValues("txt475", .Estatus))
                        detalle.Add(New CLS_FieldValues("txt470", .Descripcion))
                        detalle.Add(New CLS_FieldValues("cve234", .ClaveInstructor, ModEnums.FieldType.Number))
                        detalle.Add(New CLS_FieldValues("txt471", .Nombre))
                        detalle.Add(New CLS_FieldValues("fha472", .FechaTermino, ModEnums.FieldType.Date))
                        detalle.Add(New CLS_FieldValues("num249", .DurHoras, ModEnums.FieldType.Decimal))
                        detalle.Add(New CLS_FieldValues("num250", .DurDias, ModEnums.FieldType.Decimal))
                        detalle.Add(New CLS_FieldValues("num251", .CupoMinimo, ModEnums.FieldType.Decimal))
                        detalle.Add(New CLS_FieldValues("num252", .CupoMaximo, ModEnums.FieldType.Decimal))
                        detalle.Add(New CLS_FieldValues("num253", .CostoInstructor, ModEnums.FieldType.Decimal))
                        detalle.Add(New CLS_FieldValues("num254", .CostoxPersona, ModEnums.FieldType.Decimal))
                        detalle.Add(New CLS_FieldValues("txt474", .Lugar))
                        detalle.Add(New CLS_FieldValues("num255", .Gastos, ModEnums.FieldType.Decimal))
                    End With
                    DetailTable.Add(detalle)
                Next

                ' The Integer from InsertinBook is returned unchanged.
                Return Functions.InsertinBook(BookName, headertable, DetailTable, CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí un parámetro valido para Listado Programacion Cursos.")
            End If
        Catch ex As Exception
            Dim msg = String.Format("CLS_ListadoProgramacionCursosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Update(EntityObject As CLS_ListadoProgramacionCursosInfo) As Integer
        Try
            ' A Nothing argument is handled as in Insert, except that the message carries the
            ' Update prefix.
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim headertable As New List(Of CLS_FieldValues)
                    headertable.Add(New CLS_FieldValues("txt468", .Descripcion0))
                    Dim DetailTable As New List(Of List(Of CLS_FieldValues))
                    For Each objectD In EntityObject.Detalle
                        Dim detalle As New List(Of CLS_FieldValues)
                        With objectD
                            ' This list repeats the one in Insert, so a column that is added or
                            ' renamed must be changed in both places and in GetEntityObject.
                            detalle.Add(New CLS_FieldValues("cve233", .ClavedeCurso, ModEnums.FieldType.Number))
                            detalle.Add(New CLS_FieldValues("num248", .Curso, ModEnums.FieldType.Decimal))
                            detalle.Add(New CLS_FieldValues("fha469", .FechaInicio, ModEnums.FieldType.Date))
                            detalle.Add(New CLS_FieldValues("txt475", .Estatus))
                            detalle.Add(New CLS_FieldValues("txt470", .Descripcion))
                            detalle.Add(New CLS_FieldValues("cve234", .ClaveInstructor, ModEnums.FieldType.Number))
                            detalle.Add(New CLS_FieldValues("txt471", .Nombre))
                            detalle.Add(New CLS_FieldValues("fha472", .FechaTermino, ModEnums.FieldType.Date))
                            detalle.Add(New CLS_FieldValues("num249", .DurHoras, ModEnums.FieldType.Decimal))
                            detalle.Add(New CLS_FieldValues("num250", .DurDias, ModEnums.FieldType.Decimal))
                            detalle.Add(New CLS_FieldValues("num251", .CupoMinimo, ModEnums.FieldType.Decimal))
                            detalle.Add(New CLS_FieldValues("num252", .CupoMaximo, ModEnums.FieldType.Decimal))
                            detalle.Add(New CLS_FieldValues("num253", .CostoInstructor, ModEnums.FieldType.Decimal))
                            detalle.Add(New CLS_FieldValues("num254", .CostoxPersona, ModEnums.FieldType.Decimal))
                            detalle.Add(New CLS_FieldValues("txt474", .Lugar))
                            detalle.Add(New CLS_FieldValues("num255", .Gastos, ModEnums.FieldType.Decimal))
                        End With
                        DetailTable.Add(detalle)
                    Next

                    ' .Id resolves to EntityObject.Id through the outer With and tells
                    ' UpdateinBook which document to change; its Integer result is returned
                    ' unchanged.
                    Return Functions.UpdateinBook(BookName, headertable, DetailTable, .Id, CONFIG.SystemConnectionString)
                End With

            Else
                Throw New Exception("No recibí un parámetro valido para Listado Programacion Cursos.")
            End If
        Catch ex As Exception
            ' The message is wrapped as in GetEntityObject, so the original exception's stack
            ' trace does not reach the caller.
            Dim msg = String.Format("CLS_ListadoProgramacionCursosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
#End Region

End Class
End Namespace
