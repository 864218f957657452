' Reads and writes corrective-measure records kept in the book named by BookName. GetEntityObject
' resolves the book's header table through Functions.GetHeaderTableName, selects the row with the
' given num_doc and copies its cve30, txt21 and cve31 columns into a CLS_MedidasCorrectivasInfo.
' Insert and Update go the other way: they turn the same three properties into a list of column,
' value and field-type entries and pass that list to Functions. Each method writes any failure to
' the console and rethrows it as a plain Exception whose message begins with the class name and a
' method label.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.common.dataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    Public Class CLS_MedidasCorrectivasDAL

        ''' <summary>
        ''' Book key that this class passes to Functions, both to find the header table when reading
        ''' and to write records, so it has to match the name Functions knows the book by.
        ''' </summary>
        Public Const BookName As String = "medidas correctivas"
        Public Const SubSetName As String = "SubSet-medidas correctivas"

        Public Const HeaderTableName As String = "dbENC18"

        Public Const DetailTableName As String = "dbDET18"


        ''' <summary>
        ''' When no row has the given num_doc, this returns a new, empty CLS_MedidasCorrectivasInfo
        ''' rather than Nothing, so callers can't detect a missing record with a null check. Only
        ''' the first row of the result is read.
        ''' </summary>
        Public Function GetEntityObject(ByVal Num_Doc As Integer) As CLS_MedidasCorrectivasInfo
            Try
                Dim StrSQL As String
                Dim MedidasCorrectivasTable As DataTable
                Dim MedidasCorrectivasObject As New CLS_MedidasCorrectivasInfo
                Dim MedidasCorrectivasHeaderTableName As String

                ' The header table is resolved from the book name on each call, and that name is
                ' then placed directly in the query text.
                MedidasCorrectivasHeaderTableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

                ' Num_Doc is an Integer, so it is formatted as a plain number in the WHERE clause;
                ' for example, 15 gives "Select * from <table> where num_doc = 15".
                StrSQL = String.Format("Select * from {0} where num_doc = {1}",
                                       MedidasCorrectivasHeaderTableName, Num_Doc)

                MedidasCorrectivasTable = SqlHelper.ExecuteDatatable(StrSQL,
                                                                     CONFIG.SystemConnectionString)

                If Not MedidasCorrectivasTable Is Nothing Then
                    If MedidasCorrectivasTable.Rows.Count > 0 Then

                        ' A NULL column becomes an empty string before it is assigned. IIf
                        ' evaluates both branches, so the column is read even when it is null, and
                        ' its DBNull value is then discarded.
                        MedidasCorrectivasObject.Id = IIf(IsDBNull(MedidasCorrectivasTable.Rows(0)("num_doc")), "", MedidasCorrectivasTable.Rows(0)("num_doc"))
                        MedidasCorrectivasObject.Clave = IIf(IsDBNull(MedidasCorrectivasTable.Rows(0)("cve30")), "", MedidasCorrectivasTable.Rows(0)("cve30"))
                        MedidasCorrectivasObject.Descripcion = IIf(IsDBNull(MedidasCorrectivasTable.Rows(0)("txt21")), "", MedidasCorrectivasTable.Rows(0)("txt21"))
                        MedidasCorrectivasObject.Origen = IIf(IsDBNull(MedidasCorrectivasTable.Rows(0)("cve31")), "", MedidasCorrectivasTable.Rows(0)("cve31"))

                    End If
                End If

                Return MedidasCorrectivasObject

            Catch ex As Exception
                Dim strError As String = String.Format("CLS_MedidasCorrectivasDAL.GetEntityObject: {0}",
                                                       ex.Message)
                Console.WriteLine(strError)
                ' The new Exception carries only the message text, so the caller does not receive
                ' the original exception type or its stack trace.
                Throw New Exception(strError)
            End Try

        End Function

        ''' <summary>
        ''' Rejects a Nothing argument before anything is written. It then maps the three properties
        ''' to their columns and returns the integer that Functions.InsertinBook gives back.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_MedidasCorrectivasInfo) As Integer
            Try
                Dim FieldValueList As List(Of CLS_FieldValues)
                Dim Num_Doc As Integer
                If EntityObject Is Nothing Then
                    Throw New Exception("No recibí el parámetro de MedidasCorrectivas.")
                End If

                FieldValueList = New List(Of CLS_FieldValues)

                With EntityObject

                    ' These column names must stay in step with the ones GetEntityObject reads.
                    ' Clave and Origen are tagged Key_, while Descripcion is tagged String_.
                    FieldValueList.Add(New CLS_FieldValues("cve30", .Clave, ModEnums.FieldType.Key_))
                    FieldValueList.Add(New CLS_FieldValues("txt21", .Descripcion, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("cve31", .Origen, ModEnums.FieldType.Key_))

                End With

                Num_Doc = Functions.InsertinBook(BookName, FieldValueList, Nothing, CONFIG.SystemConnectionString)

                Return Num_Doc
            Catch ex As Exception
                Dim strError As String = String.Format("CLS_MedidasCorrectivasDAL.Insert: {0}",
                                                       ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function

        ''' <summary>
        ''' Builds the same three-entry column list as Insert, in the same order and with the same
        ''' field types.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_MedidasCorrectivasInfo) As Integer
            Try
                Dim FieldValueList As List(Of CLS_FieldValues)
                Dim Num_Doc As Integer
                If EntityObject Is Nothing Then
                    Throw New Exception("No recibí el parámetro de MedidasCorrectivas.")
                End If

                FieldValueList = New List(Of CLS_FieldValues)

                With EntityObject

                    FieldValueList.Add(New CLS_FieldValues("cve30", .Clave, ModEnums.FieldType.Key_))
                    FieldValueList.Add(New CLS_FieldValues("txt21", .Descripcion, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("cve31", .Origen, ModEnums.FieldType.Key_))

                End With

                Num_Doc = Functions.InsertinBook(BookName, FieldValueList, Nothing, CONFIG.SystemConnectionString)

                Return Num_Doc
            Catch ex As Exception
                Dim strError As String = String.Format("CLS_MedidasCorrectivasDAL.Insert: {0}",
                                                       ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function

    End Class
End Namespace
