' Reads and writes one document of the "Kardex Ind Cursos" book: a header row with a worker key
' and name parts, plus detail rows of course entries. GetEntityObject runs two queries against
' header and detail tables whose names it looks up from BookName, and maps their columns into
' CLS_KardexIndCursosInfo and its Detalle list. Insert and Update go the other way: they turn the
' entity into a header field list and one field list per detail item, each value tagged with a
' field type, and hand them to the book library. Update also passes the entity's Id. All three
' methods use the same column codes, so a column change must be made in each one, and each wraps
' any error in a new Exception prefixed with its own method name.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer
    ''' <summary>
    ''' Holds no instance state; every method reads the connection string from
    ''' CONFIG.SystemConnectionString on each call, so calls do not depend on one another's order.
    ''' </summary>
    Public Class CLS_KardexIndCursosDAL


        '\\Descripcion \\Descripcion \\Descripcion \\Descripcion \\Descripcion \\Descripcion \\Descripcion \\Descripcion \\Descripcion 
        '-------------------------------------------------------------------------------------------------------------------------
        Public Const BookName As String = "Kardex Ind Cursos"
        Public Const SubSetName As String = "SubSet-Kardex Ind Cursos"
        ''' <summary>
        ''' Fixed table names; GetEntityObject looks its table names up at run time from BookName
        ''' instead of reading these.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC168"
        Public Const DetailTableName As String = "dbDET168"
        '--------------------------------------------------------------------------------------------------------------------------
        '\\Metodos generador \\Metodos generador\\Metodos generador\\Metodos generador\\Metodos generador\\Metodos generador\\Metodos generador\\Metodos generador\\Metodos generador\\Metodos generador\\Metodos generador\\

        Public Function GetEntityObject(ByVal Id As Int32) As CLS_KardexIndCursosInfo
            Try
                ' Table names are looked up from BookName on every call; these locals hide the
                ' class constants of the same name within this method.
                Dim HeaderTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_KardexIndCursosDAL.BookName, CONFIG.SystemConnectionString)
                Dim DetailTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(CLS_KardexIndCursosDAL.BookName, CONFIG.SystemConnectionString)
                Dim SqlText As String
                Dim DataTable As DataTable

                ' Id is an Int32 written straight into the text, so the condition holds only a
                ' number; e.g. Id 15 gives "where num_doc = 15" and Id -3 gives "where num_doc =
                ' -3".
                SqlText = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
                DataTable = SqlHelper.ExecuteDatatable(SqlText, CONFIG.SystemConnectionString)
                Dim EntityObject As New GarreVel.EntityObjects.CLS_KardexIndCursosInfo()
                ' With no matching header row the entity keeps its default values, yet the detail
                ' query below still runs and the entity is returned rather than Nothing; if
                ' several rows match, only the first is read.
                If (DataTable IsNot Nothing AndAlso DataTable.Rows.Count > 0) Then
                    ' IIf evaluates both branches and returns Object, so the DBNull check only
                    ' picks which value is kept; that value is converted to the property's type on
                    ' assignment.
                    EntityObject.Id = IIf(IsDBNull(DataTable.Rows(0)("Num_Doc")), "", DataTable.Rows(0)("Num_Doc"))
                    EntityObject.ClaveTrabajador = IIf(IsDBNull(DataTable.Rows(0)("cve218")), "", DataTable.Rows(0)("cve218"))
                    EntityObject.ApellidoPaterno = IIf(IsDBNull(DataTable.Rows(0)("txt405")), "", DataTable.Rows(0)("txt405"))
                    EntityObject.ApellidoMaterno = IIf(IsDBNull(DataTable.Rows(0)("txt406")), "", DataTable.Rows(0)("txt406"))
                    EntityObject.Nombre = IIf(IsDBNull(DataTable.Rows(0)("txt407")), "", DataTable.Rows(0)("txt407"))
                End If

                ' The num_doc>0 guard means an Id of 0 or below never loads detail rows: with Id
                ' 0, (0>0) is false, so Detalle stays empty even if rows with num_doc 0 exist.
                SqlText = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)

                DataTable = SqlHelper.ExecuteDatatable(SqlText, CONFIG.SystemConnectionString)
                Dim Detalle As New List(Of CLS_KardexIndCursosDETInfo)
                If DataTable IsNot Nothing AndAlso DataTable.Rows.Count > 0 Then
                    For Each Row As DataRow In DataTable.Rows
                        Dim DetailEntity As New CLS_KardexIndCursosDETInfo
                        ' Null detail columns fall back to 0, except the description, approval and
                        ' note text, which fall back to "".
                        DetailEntity.Estado = IIf(IsDBNull(Row("txt408")), 0, Row("txt408"))
                        DetailEntity.ClaveCurso = IIf(IsDBNull(Row("cve219")), 0, Row("cve219"))
                        DetailEntity.Descripcion = IIf(IsDBNull(Row("txt409")), "", Row("txt409"))
                        DetailEntity.Fecha1 = IIf(IsDBNull(Row("fha410")), 0, Row("fha410"))
                        DetailEntity.Aprobado = IIf(IsDBNull(Row("txt411")), "", Row("txt411"))
                        DetailEntity.Calificacion = IIf(IsDBNull(Row("num218")), 0, Row("num218"))
                        DetailEntity.Nota = IIf(IsDBNull(Row("txt412")), "", Row("txt412"))
                        ' Rows are appended to the entity's own Detalle collection in the order
                        ' the query returns them.
                        EntityObject.Detalle.Add(DetailEntity)
                    Next
                End If
                Return EntityObject
            Catch ex As Exception
                ' Any failure, including a column name that is missing from a row, is written to
                ' the console and rethrown as a plain Exception with this method's name prefixed;
                ' the original exception is not attached as its inner exception.
                Dim msg As String = String.Format("CLS_KardexIndCursosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        '--------------------------------------------------------------------------------------------------------------------------
        Public Function Insert(ByVal EntityObject As CLS_KardexIndCursosInfo) As Int32
            Try
                ' A Nothing entity throws inside the Try, so the caller receives the message
                ' prefixed with "CLS_KardexIndCursosDAL.Insert: " once the Catch below rewraps it.
                If EntityObject IsNot Nothing Then
                    Dim ResultInfo As CLS_KardexIndCursosInfo = EntityObject

                    ' Header columns must match those read in GetEntityObject: the worker key is
                    ' tagged ftKey and the three name parts ftString; no document number is sent
                    ' for an insert.
                    Dim HeaderFieldList As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)()
                    With EntityObject
                        HeaderFieldList.Add(New CLS_FieldValues("cve218", .ClaveTrabajador, ModEnums.FieldType.ftKey))
                        HeaderFieldList.Add(New CLS_FieldValues("txt405", .ApellidoPaterno, ModEnums.FieldType.ftString))
                        HeaderFieldList.Add(New CLS_FieldValues("txt406", .ApellidoMaterno, ModEnums.FieldType.ftString))
                        HeaderFieldList.Add(New CLS_FieldValues("txt407", .Nombre, ModEnums.FieldType.ftString))
                    End With

                    Dim DetailFieldListCollection As List(Of List(Of CLS_FieldValues)) = New List(Of List(Of CLS_FieldValues))()
                    ' One field list per detail item, in Detalle order; an empty Detalle sends an
                    ' empty collection alongside the header list.
                    For Each DetailItem As CLS_KardexIndCursosDETInfo In EntityObject.Detalle
                        Dim DetailFieldList As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)()
                        With DetailItem
                            DetailFieldList.Add(New CLS_FieldValues("txt408", .Estado, ModEnums.FieldType.ftString))
                            ' ClaveCurso is the only detail field tagged ftKey; the field type
                            ' travels with each value to the book library.
                            DetailFieldList.Add(New CLS_FieldValues("cve219", .ClaveCurso, ModEnums.FieldType.ftKey))
                            DetailFieldList.Add(New CLS_FieldValues("txt409", .Descripcion, ModEnums.FieldType.ftString))
                            DetailFieldList.Add(New CLS_FieldValues("fha410", .Fecha1, ModEnums.FieldType.ftDate))
                            DetailFieldList.Add(New CLS_FieldValues("txt411", .Aprobado, ModEnums.FieldType.ftString))
                            DetailFieldList.Add(New CLS_FieldValues("num218", .Calificacion, ModEnums.FieldType.ftNumeric))
                            DetailFieldList.Add(New CLS_FieldValues("txt412", .Nota, ModEnums.FieldType.ftString))
                        End With
                        DetailFieldListCollection.Add(DetailFieldList)
                    Next
                    ' The Int32 result of InsertinBook is returned unchanged.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(CLS_KardexIndCursosDAL.BookName, HeaderFieldList, DetailFieldListCollection, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí un parámetro valido para Kardex Ind Cursos.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_KardexIndCursosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''--------------------------------------------------------------------------------------------------------------------------
        Public Function Update(ByVal EntityObject As CLS_KardexIndCursosInfo) As Int32
            Try
                If EntityObject IsNot Nothing Then
                    Dim ResultInfo As CLS_KardexIndCursosInfo = EntityObject

                    ' Same header mapping as Insert; keep the two in step with each other and with
                    ' the columns read in GetEntityObject.
                    Dim HeaderFieldList As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)()
                    With EntityObject
                        HeaderFieldList.Add(New CLS_FieldValues("cve218", .ClaveTrabajador, ModEnums.FieldType.ftKey))
                        HeaderFieldList.Add(New CLS_FieldValues("txt405", .ApellidoPaterno, ModEnums.FieldType.ftString))
                        HeaderFieldList.Add(New CLS_FieldValues("txt406", .ApellidoMaterno, ModEnums.FieldType.ftString))
                        HeaderFieldList.Add(New CLS_FieldValues("txt407", .Nombre, ModEnums.FieldType.ftString))
                    End With

                    Dim DetailFieldListCollection As List(Of List(Of CLS_FieldValues)) = New List(Of List(Of CLS_FieldValues))()
                    ' Detail lists are built exactly as in Insert, one per item and in Detalle
                    ' order, so any change to detail columns must be made in both places.
                    For Each DetailItem As CLS_KardexIndCursosDETInfo In EntityObject.Detalle
                        Dim DetailFieldList As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)()
                        With DetailItem
                            DetailFieldList.Add(New CLS_FieldValues("txt408", .Estado, ModEnums.FieldType.ftString))
                            DetailFieldList.Add(New CLS_FieldValues("cve219", .ClaveCurso, ModEnums.FieldType.ftKey))
                            DetailFieldList.Add(New CLS_FieldValues("txt409", .Descripcion, ModEnums.FieldType.ftString))
                            DetailFieldList.Add(New CLS_FieldValues("fha410", .Fecha1, ModEnums.FieldType.ftDate))
                            DetailFieldList.Add(New CLS_FieldValues("txt411", .Aprobado, ModEnums.FieldType.ftString))
                            DetailFieldList.Add(New CLS_FieldValues("num218", .Calificacion, ModEnums.FieldType.ftNumeric))
                            DetailFieldList.Add(New CLS_FieldValues("txt412", .Nota, ModEnums.FieldType.ftString))
                        End With
                        DetailFieldListCollection.Add(DetailFieldList)
                    Next
                    ' Unlike Insert, this passes ResultInfo.Id, which refers to the same object as
                    ' EntityObject, to pick the document to update; the Int32 result of
                    ' UpdateinBook is returned unchanged.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(CLS_KardexIndCursosDAL.BookName, HeaderFieldList, DetailFieldListCollection, ResultInfo.Id, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí un parámetro valido para Kardex Ind Cursos.")
                End If
            Catch ex As Exception
                ' The prefix here names Update, so a Nothing entity reaches callers with a message
                ' starting "CLS_KardexIndCursosDAL.Update: ".
                Dim msg As String = String.Format("CLS_KardexIndCursosDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
        '--------------------------------------------------------------------------------------------------------------------------

    End Class
End Namespace
