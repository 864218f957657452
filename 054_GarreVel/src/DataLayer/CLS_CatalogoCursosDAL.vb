' Reads and writes course catalogue records, each made of one header row and any number of detail
' rows, in a book-based store. GetEntityObject resolves the book's actual header and detail table
' names at run time. It then queries both tables by document number and maps the columns onto a
' CLS_CatalogoCursosInfo and its Detalle list. Insert and Update go the other way: they turn the
' same object into column/value/type lists and hand them to the book layer's InsertinBook or
' UpdateinBook. The column codes used for reading and writing must stay in step, because each one
' is tied to a specific property in both directions.
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_CatalogoCursosDAL

#Region " Definitions "

    ''' <summary>
    ''' Book identifier that each method passes to the book layer to locate this catalogue's tables.
    ''' </summary>
    Public Const BookName As String = "Catalogo Cursos"
    Public Const SubSetName As String = "SubSet-Catalogo Cursos"

    ''' <summary>
    ''' These constants are not used by the queries below, because GetEntityObject declares locals
    ''' with the same names that shadow them.
    ''' </summary>
    Public Const HeaderTableName = "dbENC171"
    Public Const DetailTableName = "dbDET171"


#End Region

#Region "Functions"

    ''' <summary>
    ''' Builds a course from the header row whose num_doc equals Id, plus every matching detail row.
    ''' If no header row exists, the object comes back with default property values, but the detail
    ''' query still runs and can still add rows.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_CatalogoCursosInfo

        Try
            ' The table names are looked up through the book name rather than taken from the
            ' constants, so the SQL targets whatever tables the book is configured to use.
            Dim HeaderTableName As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim DetailTableName As String = GetDetailTableName(BookName, CONFIG.SystemConnectionString)

            Dim Dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id), CONFIG.SystemConnectionString)
            Dim UbicacionHabitacion As CLS_CatalogoCursosInfo = New CLS_CatalogoCursosInfo
            ' Only the first returned row is read; any further header rows with the same num_doc
            ' are ignored.
            If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                ' Each DBNull column becomes an empty string, even for numeric columns such as
                ' num223 or num224. Otherwise the raw column value is assigned to the property.
                UbicacionHabitacion.Id = IIf(IsDBNull(Dt.Rows(0).Item("Num_Doc")), "", Dt.Rows(0).Item("Num_Doc"))
                UbicacionHabitacion.ClaveCurso = IIf(IsDBNull(Dt.Rows(0).Item("cve222")), "", Dt.Rows(0).Item("cve222"))
                UbicacionHabitacion.Descripcion = IIf(IsDBNull(Dt.Rows(0).Item("txt427")), "", Dt.Rows(0).Item("txt427"))
                UbicacionHabitacion.TipoCurso = IIf(IsDBNull(Dt.Rows(0).Item("txt428")), "", Dt.Rows(0).Item("txt428"))
                UbicacionHabitacion.Obligatorio = IIf(IsDBNull(Dt.Rows(0).Item("txt429")), "", Dt.Rows(0).Item("txt429"))
                UbicacionHabitacion.Puesto = IIf(IsDBNull(Dt.Rows(0).Item("cve223")), "", Dt.Rows(0).Item("cve223"))
                UbicacionHabitacion.Requisitos = IIf(IsDBNull(Dt.Rows(0).Item("txt430")), "", Dt.Rows(0).Item("txt430"))
                UbicacionHabitacion.ValorCurricular = IIf(IsDBNull(Dt.Rows(0).Item("txt431")), "", Dt.Rows(0).Item("txt431"))
                UbicacionHabitacion.CupoMinimo = IIf(IsDBNull(Dt.Rows(0).Item("num223")), "", Dt.Rows(0).Item("num223"))
                UbicacionHabitacion.CupoMaximo = IIf(IsDBNull(Dt.Rows(0).Item("num224")), "", Dt.Rows(0).Item("num224"))
                UbicacionHabitacion.Objetivo = IIf(IsDBNull(Dt.Rows(0).Item("txt432")), "", Dt.Rows(0).Item("txt432"))
                UbicacionHabitacion.Dirigidoa = IIf(IsDBNull(Dt.Rows(0).Item("txt433")), "", Dt.Rows(0).Item("txt433"))
                UbicacionHabitacion.Temario = IIf(IsDBNull(Dt.Rows(0).Item("txt434")), "", Dt.Rows(0).Item("txt434"))
                UbicacionHabitacion.RecursosNecesarios = IIf(IsDBNull(Dt.Rows(0).Item("num241")), "", Dt.Rows(0).Item("num241"))
                UbicacionHabitacion.Conocimientos = IIf(IsDBNull(Dt.Rows(0).Item("num233")), "", Dt.Rows(0).Item("num233"))

            End If

            Dim CursosDetalles As List(Of CLS_CatalogoCursosDETInfo) = New List(Of CLS_CatalogoCursosDETInfo)
            ' The num_doc>0 condition means an Id of zero or below matches no detail rows, even if
            ' such rows exist. For example, Id = 0 yields an empty detail list.
            Dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id), CONFIG.SystemConnectionString)
            If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                For Each Reg As DataRow In Dt.Rows
                    Dim Temp As CLS_CatalogoCursosDETInfo = New CLS_CatalogoCursosDETInfo
                    ' Unlike the header mapping, DBNull detail values become 0 rather than an
                    ' empty string.
                    Temp.Departamento = IIf(IsDBNull(Reg.Item("cve224")), 0, Reg.Item("cve224"))
                    Temp.Requerido = IIf(IsDBNull(Reg.Item("txt435")), 0, Reg.Item("txt435"))

                    ' Detail rows are appended in the order the query returns them; no ORDER BY is
                    ' given.
                    UbicacionHabitacion.Detalle.Add(Temp)
                Next
            End If

            Return UbicacionHabitacion

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoCursosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try


    End Function

    ''' <summary>
    ''' Converts a course into header field values and one field-value list per detail line, then
    ''' lets InsertinBook create the record. Id is not sent, so the book layer decides the document
    ''' number, and its Integer result is returned unchanged.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_CatalogoCursosInfo) As Integer

        Try
            If EntityObject IsNot Nothing Then
                Dim Headers As New List(Of CLS_FieldValues)

                With EntityObject

                    ' The column codes and FieldType values here must match the columns
                    ' GetEntityObject reads. For example, num223 is sent as Numeric and read back
                    ' into CupoMinimo.
                    Headers.Add(New CLS_FieldValues("cve222", .ClaveCurso, FieldType.String))
                    Headers.Add(New CLS_FieldValues("txt427", .Descripcion, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt428", .TipoCurso, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt429", .Obligatorio, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("cve223", .Puesto, FieldType.String))
                    Headers.Add(New CLS_FieldValues("txt430", .Requisitos, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt431", .ValorCurricular, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("num223", .CupoMinimo, FieldType.Numeric))
                    Headers.Add(New CLS_FieldValues("num224", .CupoMaximo, FieldType.Numeric))
                    Headers.Add(New CLS_FieldValues("txt432", .Objetivo, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt433", .Dirigidoa, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt434", .Temario, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("num241", .RecursosNecesarios, FieldType.Numeric))
                    Headers.Add(New CLS_FieldValues("num233", .Conocimientos, FieldType.Numeric))

                End With

                ' Each inner list is one detail row. An empty Detalle collection produces an empty
                ' outer list, so only the header is written.
                Dim Details As New List(Of List(Of CLS_FieldValues))
                For Each detalle As CLS_CatalogoCursosDETInfo In EntityObject.Detalle
                    Dim Row As New List(Of CLS_FieldValues)
                    With detalle
                        Row.Add(New CLS_FieldValues("cve224", .Departamento, FieldType.String))
                        Row.Add(New CLS_FieldValues("txt435", .Requerido, FieldType.Memo))

                    End With

                    Details.Add(Row)
                Next

                Return InsertinBook(BookName, Headers, Details, CONFIG.SystemConnectionString)

            Else
                ' This throw is inside the Try, so the caller sees it with the
                ' "CLS_CatalogoCursosDAL.Insert:" prefix added.
                Throw New Exception("No recibí un parámetro valido para CatalogoCursos.")
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoCursosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

    ''' <summary>
    ''' Builds the same header and detail field lists as Insert, but passes EntityObject.Id so
    ''' UpdateinBook targets an existing document number. Its Integer result is returned unchanged.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_CatalogoCursosInfo) As Integer

        Try
            If EntityObject IsNot Nothing Then
                Dim Headers As New List(Of CLS_FieldValues)

                With EntityObject

                    Headers.Add(New CLS_FieldValues("cve222", .ClaveCurso, FieldType.String))
                    Headers.Add(New CLS_FieldValues("txt427", .Descripcion, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt428", .TipoCurso, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt429", .Obligatorio, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("cve223", .Puesto, FieldType.String))
                    Headers.Add(New CLS_FieldValues("txt430", .Requisitos, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt431", .ValorCurricular, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("num223", .CupoMinimo, FieldType.Numeric))
                    Headers.Add(New CLS_FieldValues("num224", .CupoMaximo, FieldType.Numeric))
                    Headers.Add(New CLS_FieldValues("txt432", .Objetivo, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt433", .Dirigidoa, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("txt434", .Temario, FieldType.Memo))
                    Headers.Add(New CLS_FieldValues("num241", .RecursosNecesarios, FieldType.Numeric))
                    Headers.Add(New CLS_FieldValues("num233", .Conocimientos, FieldType.Numeric))

                End With

                Dim Details As New List(Of List(Of CLS_FieldValues))
                For Each detalle As CLS_CatalogoCursosDETInfo In EntityObject.Detalle
                    Dim Row As New List(Of CLS_FieldValues)
                    With detalle
                        Row.Add(New CLS_FieldValues("cve224", .Departamento, FieldType.String))
                        Row.Add(New CLS_FieldValues("txt435", .Requerido, FieldType.Memo))

                    End With

                    Details.Add(Row)
                Next

                ' What happens to detail rows already stored for this Id is decided by
                ' UpdateinBook; this method only supplies the new list.
                Return UpdateinBook(BookName, Headers, Details, EntityObject.Id, CONFIG.SystemConnectionString)

            Else
                Throw New Exception("No recibí un parámetro valido para CatalogoCursos.")
            End If

        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoCursosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try

    End Function

#End Region
End Class

End Namespace
