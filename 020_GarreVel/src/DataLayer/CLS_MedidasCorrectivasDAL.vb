' Reads, inserts and updates one corrective-measures record kept in a generic book store.
' GetEntityObject looks up the book's header table from BookName at run time, selects the row for
' a document number and maps four columns onto the entity. Insert and Update build the same
' three-column field list and pass it to the book functions; Update also passes the entity's Id as
' the record key. All three methods share BookName and the system connection string, and rethrow
' failures as a new Exception with a prefixed message.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK

Namespace DataLayer
    Public Class CLS_MedidasCorrectivasDAL
        ''' <summary>
        ''' BookName is the key every book call in this class passes; SubSetName evaluates to
        ''' "SubSet-medidas correctivas".
        ''' </summary>
        Public Const BookName As String = "medidas correctivas"
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const HeaderTableName As String = "dbENC18"
        Public Const DetailTableName As String = "dbDET18"


        ''' <summary>
        ''' Returns a filled entity when a row with the given num_doc exists. When the result is
        ''' Nothing or has no rows, it returns a newly constructed entity with default values rather
        ''' than Nothing, so callers must inspect the fields to tell the cases apart.
        ''' </summary>
        Public Function GetEntityObject(ByVal Num_Doc As Integer) As GarreVel.EntityObjects.CLS_MedidasCorrectivasInfo
            Try
                ' The table is resolved from BookName through GetHeaderTableName, not taken from
                ' the HeaderTableName constant.
                Dim sTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
                ' Num_Doc is an Integer and goes into the text as a bare number, so 42 gives "...
                ' where num_doc = 42".
                Dim sSQL As String = String.Format("Select * from {0} where num_doc = {1}", sTable, Num_Doc)
                Dim dtResult As DataTable = SqlHelper.ExecuteDatatable(sSQL, [GLOBAL].CONFIG.SystemConnectionString)
                Dim anObject As New GarreVel.EntityObjects.CLS_MedidasCorrectivasInfo
                If (Not (dtResult Is Nothing)) AndAlso (dtResult.Rows.Count > 0) Then
                    With anObject
                        ' Only the first row is read. IIf evaluates both branches, so each column
                        ' is looked up even when it holds DBNull, and a DBNull is turned into an
                        ' empty string before assignment.
                        .Id = IIf(IsDBNull(dtResult.Rows(0).Item("num_doc")), "", dtResult.Rows(0).Item("num_doc"))
                        .Clave = IIf(IsDBNull(dtResult.Rows(0).Item("cve30")), "", dtResult.Rows(0).Item("cve30"))
                        .Descripcion = IIf(IsDBNull(dtResult.Rows(0).Item("txt21")), "", dtResult.Rows(0).Item("txt21"))
                        .Origen = IIf(IsDBNull(dtResult.Rows(0).Item("cve31")), "", dtResult.Rows(0).Item("cve31"))
                    End With
                End If
                Return anObject
            Catch ex As Exception
                ' Any failure, including a missing column, is written to the console and rethrown
                ' as a new Exception whose message is "CLS_MedidasCorrectivasDAL.GetEntityObject:
                ' " plus the original text; the original exception is not attached.
                Dim sMessage As String
                sMessage = String.Format("CLS_MedidasCorrectivasDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function
        ''' <summary>
        ''' Returns the Integer from InsertinBook. Id is not among the fields sent.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As GarreVel.EntityObjects.CLS_MedidasCorrectivasInfo) As Integer
            Try
                If Not (EntityObject Is Nothing) Then
                    With EntityObject
                        Dim fields As New List(Of CLS_FieldValues)()
                        With EntityObject
                            ' Clave and Origen are tagged as catalog fields and Descripcion as a
                            ' string; these column names must match the ones GetEntityObject reads
                            ' (cve30, txt21, cve31).
                            fields.Add(New CLS_FieldValues("cve30", .Clave, eBOOK.DataLayer.ModEnums.FieldType.FT_CATALOG))
                            fields.Add(New CLS_FieldValues("txt21", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            fields.Add(New CLS_FieldValues("cve31", .Origen, eBOOK.DataLayer.ModEnums.FieldType.FT_CATALOG))
                        End With
                        Return Functions.InsertinBook(BookName, fields, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
                    End With
                Else
                    ' Thrown inside the Try, so the caller receives it rewrapped as
                    ' "CLS_MedidasCorrectivasDAL.Insert: No recibí el parámetro de
                    ' MedidasCorrectivas."
                    Throw New Exception("No recibí el parámetro de MedidasCorrectivas.")
                End If
            Catch ex As Exception
                Dim sMessage As String
                sMessage = String.Format("CLS_MedidasCorrectivasDAL.Insert: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function
        ''' <summary>
        ''' Sends the same three fields and types as Insert and picks the record by the entity's Id;
        ''' the Integer returned is whatever UpdateinBook reports.
        ''' </summary>
        Public Function Update(ByVal EntityObject As GarreVel.EntityObjects.CLS_MedidasCorrectivasInfo) As Integer
            Try
                If Not (EntityObject Is Nothing) Then
                    With EntityObject
                        Dim fields As New List(Of CLS_FieldValues)()
                        With EntityObject
                            fields.Add(New CLS_FieldValues("cve30", .Clave, eBOOK.DataLayer.ModEnums.FieldType.FT_CATALOG))
                            fields.Add(New CLS_FieldValues("txt21", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            fields.Add(New CLS_FieldValues("cve31", .Origen, eBOOK.DataLayer.ModEnums.FieldType.FT_CATALOG))
                        End With
                        Return Functions.UpdateinBook(BookName, fields, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de MedidasCorrectivas.")
                End If
            Catch ex As Exception
                Dim sMessage As String
                sMessage = String.Format("CLS_MedidasCorrectivasDAL.Insert: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function
    End Class
End Namespace
