' Reads, inserts and updates a header-only book record that holds one date and four numeric
' values. GetEntityObject fills the entity from a single header row found by document number.
' Insert and Update map the same properties back to their columns and pass Nothing for the detail
' lists. Failures are rethrown with the class and method name prefixed to the message.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer

Public Class CLS_HistorialMinimosDAL
    ''' <summary>
    ''' This is the key used by the book functions to resolve the table and to store records.
    ''' </summary>
    Public Const BookName As String = "historial de minimos"
    Public Const SubSetName As String = "SubSet-historial de minimos"
    Public Const HeaderTableName As String = "dbENC11"
    Public Const DetailTableName As String = "dbDET11"

    Public Function GetEntityObject(Num_Doc As Integer) As CLS_HistorialMinimosInfo
        Try
            Dim sHeaderTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' The table name is resolved from the book name at run time, and then the table is
            ' queried by document number.
            Dim dtData As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", sHeaderTableName, Num_Doc), CONFIG.SystemConnectionString)
            Dim oEntityObject As New CLS_HistorialMinimosInfo
            ' If no row matches, the returned entity keeps all its default values, including Id.
            If Not dtData Is Nothing AndAlso dtData.Rows.Count > 0 Then
                With oEntityObject
                    ' Id is taken from the argument, not from the Num_Doc column, so it is set
                    ' only when a row was found.
                    .Id = Num_Doc
                    ' A null column becomes an empty string before it is converted to the
                    ' property's type.
                    .Fecha = IIf(IsDBNull(dtData.Rows(0).Item("fha17")), "", dtData.Rows(0).Item("fha17"))
                    .ZonaA = IIf(IsDBNull(dtData.Rows(0).Item("num17")), "", dtData.Rows(0).Item("num17"))
                    .ZonaB = IIf(IsDBNull(dtData.Rows(0).Item("num18")), "", dtData.Rows(0).Item("num18"))
                    .ZonaC = IIf(IsDBNull(dtData.Rows(0).Item("num19")), "", dtData.Rows(0).Item("num19"))
                    .Tope = IIf(IsDBNull(dtData.Rows(0).Item("num20")), "", dtData.Rows(0).Item("num20"))
                End With
            End If
            Return oEntityObject
        Catch ex As Exception
            Dim sMsg = String.Format("CLS_HistorialMinimosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    Public Function Insert(ByVal EntityObject As CLS_HistorialMinimosInfo) As Integer
        Try

            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Historial De Minimos.")

            Dim HeaderFieldValues As New List(Of CLS_FieldValues)

            With EntityObject
                ' Here Num_Doc is written from Id as an ordinary header field, unlike the
                ' header-and-detail DAL above.
                HeaderFieldValues.Add(New CLS_FieldValues("Num_Doc", .Id))
                HeaderFieldValues.Add(New CLS_FieldValues("fha17", .Fecha, ModEnums.FieldType.cDate))
                ' The four numeric values are all sent with the cFloat field type.
                HeaderFieldValues.Add(New CLS_FieldValues("num17", .ZonaA, ModEnums.FieldType.cFloat))
                HeaderFieldValues.Add(New CLS_FieldValues("num18", .ZonaB, ModEnums.FieldType.cFloat))
                HeaderFieldValues.Add(New CLS_FieldValues("num19", .ZonaC, ModEnums.FieldType.cFloat))
                HeaderFieldValues.Add(New CLS_FieldValues("num20", .Tope, ModEnums.FieldType.cFloat))
            End With
            ' Nothing is passed for the detail lists because this book stores header rows only.
            Return Functions.InsertinBook(BookName, HeaderFieldValues, Nothing, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim sMsg = String.Format("CLS_HistorialMinimosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    Public Function Update(ByVal EntityObject As CLS_HistorialMinimosInfo) As Integer
        Try

            If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Historial De Minimos.")

            Dim HeaderFieldValues As New List(Of CLS_FieldValues)
            With EntityObject
                HeaderFieldValues.Add(New CLS_FieldValues("Num_Doc", .Id))
                HeaderFieldValues.Add(New CLS_FieldValues("fha17", .Fecha, ModEnums.FieldType.cDate))
                HeaderFieldValues.Add(New CLS_FieldValues("num17", .ZonaA, ModEnums.FieldType.cFloat))
                HeaderFieldValues.Add(New CLS_FieldValues("num18", .ZonaB, ModEnums.FieldType.cFloat))
                HeaderFieldValues.Add(New CLS_FieldValues("num19", .ZonaC, ModEnums.FieldType.cFloat))
                HeaderFieldValues.Add(New CLS_FieldValues("num20", .Tope, ModEnums.FieldType.cFloat))
            End With

            ' Id is used both as the Num_Doc field value and as the key of the record being
            ' updated.
            Return Functions.UpdateinBook(BookName, HeaderFieldValues, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)

        Catch ex As Exception
            Dim sMsg = String.Format("CLS_HistorialMinimosDAL.Update: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function
End Class
End Namespace
