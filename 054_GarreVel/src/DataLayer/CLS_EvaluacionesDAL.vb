' Reads and writes "Evaluaciones" records, each stored as one header row plus any number of detail
' rows that share its num_doc. GetEntityObject asks Functions for the book's header and detail
' table names. It copies the header row into a CLS_EvaluacionesInfo and appends one
' CLS_EvaluacionesDETInfo per detail row to its Detalle list. Insert and Update go the other way,
' turning the entity into a header field list and one field list per detail row, using the same
' column codes, and hand them to the book functions. Every method wraps any failure in a new
' exception whose message starts with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects
Namespace DataLayer
Public Class CLS_EvaluacionesDAL

#Region "Declaraciones"
    Public Const BookName As String = "Evaluaciones"
    Public Const SubSetName As String = "SubSet-Evaluaciones"
    ''' <summary>
    ''' No method below reads these two constants; GetEntityObject resolves the table names through
    ''' Functions, and Insert and Update pass only BookName.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC190"
    Public Const DetailTableName As String = "dbDET190"
#End Region

#Region "Constructores"
#End Region

#Region "Funciones"
    Public Function GetEntityObject(Id As Integer) As CLS_EvaluacionesInfo
        Try
            ' These locals shadow the class constants, so the queries use whatever names Functions
            ' returns for BookName.
            Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim DetailTableName As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer, so it is formatted into the query as a plain numeric literal.
            Dim myDataTable As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id), CONFIG.SystemConnectionString)
            Dim entity As New CLS_EvaluacionesInfo

            ' With no header row the entity keeps its defaults, but the detail query below still
            ' runs, so detail rows with that num_doc are returned even without a header.
            If Not myDataTable Is Nothing AndAlso myDataTable.Rows.Count > 0 Then
                entity.Id = IIf(IsDBNull(myDataTable.Rows(0)("Num_Doc")), "", myDataTable.Rows(0)("Num_Doc"))
                entity.PresioneF9 = IIf(IsDBNull(myDataTable.Rows(0)("cve240")), "", myDataTable.Rows(0)("cve240"))

            End If

            ' The num_doc>0 condition means an Id of zero or less never loads detail rows; for
            ' example, Id = 0 always gives an empty Detalle.
            myDataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id), CONFIG.SystemConnectionString)
            Dim detail As New List(Of CLS_EvaluacionesDETInfo)
            Dim item As CLS_EvaluacionesDETInfo

            If Not myDataTable Is Nothing AndAlso myDataTable.Rows.Count > 0 Then
                For Each _myrow As DataRow In myDataTable.Rows
                    item = New CLS_EvaluacionesDETInfo
                    ' Null columns become 0 for numeric fields and "" for text fields; IIf
                    ' evaluates both branches, so each column is read twice.
                    item.CveTrabajador = IIf(IsDBNull(_myrow("cve241")), 0, _myrow("cve241"))
                    item.Nombre = IIf(IsDBNull(_myrow("txt495")), "", _myrow("txt495"))

                    item.Aprobado = IIf(IsDBNull(_myrow("txt490")), "", _myrow("txt490"))
                    item.Calificacion = IIf(IsDBNull(_myrow("num270")), 0, _myrow("num270"))
                    item.Nota = IIf(IsDBNull(_myrow("txt491")), "", _myrow("txt491"))
                    ' Rows are appended in the order the query returns them, since it gives no
                    ' ORDER BY.
                    entity.Detalle.Add(item)
                Next
            End If

            Return entity
        Catch ex As Exception
            ' The new exception carries only this prefixed text, for example
            ' "CLS_EvaluacionesDAL.GetEntityObject: <original message>", and the original
            ' exception is not attached.
            Dim myError As String = String.Format("CLS_EvaluacionesDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(myError)
            Throw New Exception(myError)
        End Try
    End Function

    Public Function Insert(ByVal EntityObject As CLS_EvaluacionesInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim HeaderFields As New List(Of CLS_FieldValues)
                With EntityObject
                    ' Id is not part of the header fields, and Insert passes no key to
                    ' InsertinBook.
                    HeaderFields.Add(New CLS_FieldValues("cve240", .PresioneF9, ModEnums.FieldType.cString))

                End With
                Dim DetailFields As New List(Of List(Of CLS_FieldValues))
                Dim DetailItem As List(Of CLS_FieldValues)
                For Each _item In EntityObject.Detalle
                    DetailItem = New List(Of CLS_FieldValues)
                    With _item
                        ' These column codes and field types must stay in step with Update and
                        ' with the reads in GetEntityObject, or a saved record will not load back
                        ' the same way.
                        DetailItem.Add(New CLS_FieldValues("cve241", .CveTrabajador, ModEnums.FieldType.cString))

                        DetailItem.Add(New CLS_FieldValues("txt495", .Nombre, ModEnums.FieldType.cRemarks))
                        DetailItem.Add(New CLS_FieldValues("txt490", .Aprobado, ModEnums.FieldType.cRemarks))
                        DetailItem.Add(New CLS_FieldValues("num270", .Calificacion, ModEnums.FieldType.cAmount))
                        DetailItem.Add(New CLS_FieldValues("txt491", .Nota, ModEnums.FieldType.cRemarks))

                    End With
                    DetailFields.Add(DetailItem)
                Next

                ' Returns whatever InsertinBook returns; an empty Detalle sends an empty list
                ' rather than Nothing.
                Return Functions.InsertinBook(BookName, HeaderFields, DetailFields, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                ' This exception is raised inside the Try, so the caller receives
                ' "CLS_EvaluacionesDAL.Insert: No recibí un parámetro valido para Evaluaciones."
                Throw New Exception("No recibí un parámetro valido para Evaluaciones.")
            End If
        Catch ex As Exception
            Dim myError As String = String.Format("CLS_EvaluacionesDAL.Insert: {0}", ex.Message)
            Console.WriteLine(myError)
            Throw New Exception(myError)
        End Try
    End Function

    Public Function Update(ByVal EntityObject As CLS_EvaluacionesInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim HeaderFields As New List(Of CLS_FieldValues)
                    HeaderFields.Add(New CLS_FieldValues("cve240", EntityObject.PresioneF9, ModEnums.FieldType.cString))

                    Dim DetailFields As New List(Of List(Of CLS_FieldValues))
                    Dim DetailItem As List(Of CLS_FieldValues)
                    ' Builds the same per-row field lists as Insert, from the entity's current
                    ' Detalle contents.
                    For Each item In EntityObject.Detalle
                        DetailItem = New List(Of CLS_FieldValues)
                        With item
                            DetailItem.Add(New CLS_FieldValues("cve241", .CveTrabajador, ModEnums.FieldType.cString))

                            DetailItem.Add(New CLS_FieldValues("txt495", .Nombre, ModEnums.FieldType.cRemarks))
                            DetailItem.Add(New CLS_FieldValues("txt490", .Aprobado, ModEnums.FieldType.cRemarks))
                            DetailItem.Add(New CLS_FieldValues("num270", .Calificacion, ModEnums.FieldType.cAmount))
                            DetailItem.Add(New CLS_FieldValues("txt491", .Nota, ModEnums.FieldType.cRemarks))

                        End With
                        DetailFields.Add(DetailItem)
                    Next

                    ' .Id, taken from the enclosing With on EntityObject, selects which record
                    ' UpdateinBook changes.
                    Return Functions.UpdateinBook(BookName, HeaderFields, DetailFields, .Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para Evaluaciones.")
            End If
        Catch ex As Exception
            Dim myError As String = String.Format("CLS_EvaluacionesDAL.Update: {0}", ex.Message)
            Console.WriteLine(myError)
            Throw New Exception(myError)
        End Try
    End Function


#End Region

End Class
End Namespace
