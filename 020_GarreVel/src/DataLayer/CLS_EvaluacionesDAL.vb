' Loads and saves an evaluation record made of one header row plus any number of detail rows,
' going through the eBOOK book functions keyed by BookName. GetEntityObject looks up the header
' and detail table names for the book, reads the header row whose num_doc equals the id, then
' reads every detail row with that num_doc, and fills one entity object with a list of detail
' objects. Insert and Update work the other way: they turn the single header field and each
' detail's five fields into CLS_FieldValues lists (column, value, field type). They pass those
' lists to InsertinBook or UpdateinBook and return that function's integer result. Every method
' writes any failure to the console and rethrows it as a new Exception whose message starts with
' the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.EVRERA
Imports System.Data.SqlClient
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

Public Class CLS_EvaluacionesDAL

#Region " Constantes de CLS_Evaluaciones "

    Public Const BookName As String = "Evaluaciones"
    Public Const SubSetName As String = "SubSet-Evaluaciones"
    Public Const HeaderTableName As String = "dbENC190"
    Public Const DetailTableName As String = "dbDET190"

#End Region

#Region " Metodos de CLS_Evaluaciones "

    Public Function GetEntityObject(ByVal Id As Integer) As CLS_EvaluacionesInfo

        Try

            ' Both table names are looked up through the system connection on each call, so the
            ' queries below follow whatever tables the book is mapped to.
            Dim HeaderTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim DetailTable As String = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)

            Dim sSQL As String
            ' Id is an Integer, so the formatted query holds only digits; for example, Id 15 gives
            ' "Select * from <header table> where num_doc = 15".
            sSQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
            Dim Tabla As DataTable = DataAccess.SqlHelper.ExecuteDatatable(sSQL, [GLOBAL].CONFIG.SystemConnectionString)

            Dim EntityObject As New CLS_EvaluacionesInfo

            ' When no header row matches, the entity keeps its default values, but the detail
            ' query below still runs.
            If Not (Tabla Is Nothing) Then
                If Tabla.Rows.Count > 0 Then
                    ' Each IIf replaces a DBNull with a default ("" or 0) before assignment; IIf
                    ' evaluates both branches, so the Rows(0) lookup runs in either case.
                    EntityObject.Id = IIf(IsDBNull(Tabla.Rows(0)("Num_Doc")), "", Tabla.Rows(0)("Num_Doc"))
                    EntityObject.PresioneF9 = IIf(IsDBNull(Tabla.Rows(0)("cve240")), "", Tabla.Rows(0)("cve240"))

                End If
            End If

            ' The extra num_doc>0 test means an Id of 0 or less never returns detail rows.
            sSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTable, Id)
            Tabla = DataAccess.SqlHelper.ExecuteDatatable(sSQL, [GLOBAL].CONFIG.SystemConnectionString)

            Dim Detalle As New List(Of CLS_EvaluacionesDETInfo)
            Dim EVALUACIONESDETInfo As CLS_EvaluacionesDETInfo

            If Not (Tabla Is Nothing) Then
                If Tabla.Rows.Count > 0 Then

                    ' Each row becomes a new detail object appended to EntityObject.Detalle in the
                    ' order the table returns them; the query sets no ORDER BY.
                    For Each Row As DataRow In Tabla.Rows

                        EVALUACIONESDETInfo = New CLS_EvaluacionesDETInfo

                        EVALUACIONESDETInfo.CveTrabajador = IIf(IsDBNull(Row("cve241")), 0, Row("cve241"))
                        EVALUACIONESDETInfo.Nombre = IIf(IsDBNull(Row("txt495")), "", Row("txt495"))
                        EVALUACIONESDETInfo.Aprobado = IIf(IsDBNull(Row("txt490")), "", Row("txt490"))
                        EVALUACIONESDETInfo.Calificacion = IIf(IsDBNull(Row("num270")), 0, Row("num270"))
                        EVALUACIONESDETInfo.Nota = IIf(IsDBNull(Row("txt491")), "", Row("txt491"))
                        EntityObject.Detalle.Add(EVALUACIONESDETInfo)
                    Next

                End If
            End If

            Return EntityObject

        Catch ex As Exception
            ' Callers get a plain Exception with a message such as
            ' "CLS_EvaluacionesDAL.GetEntityObject: <message>"; the caught exception is not
            ' attached to it.
            Dim sMsg As String = String.Format("CLS_EvaluacionesDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try

    End Function

    Public Function Insert(ByVal EntityObject As CLS_EvaluacionesInfo) As Integer

        Try

            ' A Nothing argument goes to the Else branch; that exception is caught below and
            ' rethrown with the "CLS_EvaluacionesDAL.Insert: " prefix.
            If Not (EntityObject Is Nothing) Then

                ' Insertar el encabezado
                With EntityObject

                    Dim ListFV As New List(Of CLS_FieldValues)
                    With EntityObject
                        ListFV.Add(New CLS_FieldValues("cve240", .PresioneF9, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_ALFA))
                    End With


                    ' Insertar el detalle
                    Dim ListListDetail As New List(Of List(Of CLS_FieldValues))
                    ' Builds one inner list per detail item, in the order of EntityObject.Detalle;
                    ' an empty Detalle gives an empty outer list rather than Nothing.
                    For Each mov As CLS_EvaluacionesDETInfo In EntityObject.Detalle
                        Dim ListDetail As New List(Of CLS_FieldValues)
                        With mov
                            ListDetail.Add(New CLS_FieldValues("cve241", .CveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_ALFA))
                            ListDetail.Add(New CLS_FieldValues("txt495", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                            ListDetail.Add(New CLS_FieldValues("txt490", .Aprobado, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))

                            ' Calificacion is the only detail value sent with the numeric field
                            ' type; the other four are sent as alpha or text.
                            ListDetail.Add(New CLS_FieldValues("num270", .Calificacion, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_NUMERIC))
                            ListDetail.Add(New CLS_FieldValues("txt491", .Nota, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                        End With
                        ListListDetail.Add(ListDetail)

                    Next

                    ' The returned integer is whatever InsertinBook yields for the header and
                    ' detail lists built above.
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, ListFV, ListListDetail, [GLOBAL].CONFIG.SystemConnectionString)

                End With

            Else
                Throw New Exception("No recibí un parámetro valido para Evaluaciones.")
            End If


        Catch ex As Exception
            Dim sMsg As String = String.Format("CLS_EvaluacionesDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try

    End Function

    ''' <summary>
    ''' The field lists here match Insert column for column, so a column added to one method also
    ''' has to be added to the other and to GetEntityObject for the record to round-trip.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_EvaluacionesInfo) As Integer

        Try
            If Not (EntityObject Is Nothing) Then
                ' Actualizar el encabezado
                With EntityObject

                    Dim ListFV As New List(Of CLS_FieldValues)
                    With EntityObject
                        ListFV.Add(New CLS_FieldValues("cve240", .PresioneF9, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_ALFA))
                    End With

                    ' Actualizar el detalle
                    Dim ListListDetail As New List(Of List(Of CLS_FieldValues))
                    For Each mov As CLS_EvaluacionesDETInfo In EntityObject.Detalle
                        Dim ListDetail As New List(Of CLS_FieldValues)
                        With mov
                            ListDetail.Add(New CLS_FieldValues("cve241", .CveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_ALFA))
                            ListDetail.Add(New CLS_FieldValues("txt495", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                            ListDetail.Add(New CLS_FieldValues("txt490", .Aprobado, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))

                            ListDetail.Add(New CLS_FieldValues("num270", .Calificacion, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_NUMERIC))
                            ListDetail.Add(New CLS_FieldValues("txt491", .Nota, eBOOK.DataLayer.ModEnums.FieldType.cFIELD_TEXT))
                        End With
                        ListListDetail.Add(ListDetail)
                    Next

                    ' .Id picks the book record to update; it is the value that GetEntityObject
                    ' reads from Num_Doc.
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, ListFV, ListListDetail, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With

            Else
                Throw New Exception("No recibí un parámetro valido para Evaluaciones.")
            End If


        Catch ex As Exception
            ' The message is logged to the console first and then rethrown with this method's
            ' prefix.
            Dim sMsg As String = String.Format("CLS_EvaluacionesDAL.Update: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try

    End Function

#End Region

End Class
End Namespace
