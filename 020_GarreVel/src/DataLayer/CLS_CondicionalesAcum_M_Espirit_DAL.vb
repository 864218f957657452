' Reads, inserts, updates and clears records of one book, identified by BookName, whose only
' written field is Condicional. Reads and the truncate resolve the book's header table by book
' name at run time instead of using the table-name constants. Insert and Update pass field lists
' to the book helpers, while reads and the truncate run SQL directly, all against
' CONFIG.SystemConnectionString. Each failure is rethrown as a new Exception whose message is
' prefixed with the class and method name.
Imports GarreVel.EntityObjects
Imports System.Windows.Forms
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Xml.Serialization
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA

Namespace DataLayer
    Public Class CLS_CondicionalesAcum_M_Espirit_DAL
        Public Const BookName As String = "Condicionales para consultar"
        ''' <summary>
        ''' Built from BookName, giving "SubSet-" followed by the book's name.
        ''' </summary>
        Public Const SubSetName = "SubSet-" & BookName
        Public Const HeaderTableName As String = "dbCondicionalAcum"
        Public Const DetailTableName As String = "dbCondicionalAcumDet"

        Public Function GetEntityObject(ByVal Id As Integer) As CLS_CondicionalesAcum_M_Espirit_INFO
            Try
                ' The physical header table is looked up from the book name, so HeaderTableName is
                ' not used for this query.
                Dim headerTableName = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim sSql = String.Format("Select * from {0} where num_doc = {1}", headerTableName, Id)
                Dim table = SqlHelper.ExecuteDatatable(sSql, CONFIG.SystemConnectionString)
                Dim AcumMensualInfo = New CLS_CondicionalesAcum_M_Espirit_INFO
                ' When no row matches, the new empty INFO object is returned rather than Nothing,
                ' so a miss cannot be detected by a null check.
                If Not table Is Nothing AndAlso table.Rows.Count > 0 Then
                    With AcumMensualInfo
                        ' Only the first row is read; a null column falls back to an empty string.
                        .Id = IIf(IsDBNull(table.Rows(0)("Num_Doc")), "", table.Rows(0)("Num_Doc"))
                        .Condicional = IIf(IsDBNull(table.Rows(0)("Condicional")), "", table.Rows(0)("Condicional"))
                    End With
                End If
                Return AcumMensualInfo
            Catch ex As Exception
                ' Every failure, including a failed lookup or query, is logged to the console and
                ' rethrown with this method's prefix.
                Dim errMsg As String
                errMsg = $"CLS_CondicionalesAcum_M_Espirit_DAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
        End Function

        Public Function Insert(ByVal EntityObject As CLS_CondicionalesAcum_M_Espirit_INFO) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim LisFields As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        With EntityObject
                            ' Condicional is the only field sent, marked as a Normal field type.
                            LisFields.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("Condicional", .Condicional, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Normal))
                        End With
                        ' Whatever the insert helper returns is passed straight back to the
                        ' caller.
                        Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, LisFields, Nothing, CONFIG.SystemConnectionString)
                    End With

                End If
                ' Reached only when EntityObject is Nothing; the Catch below rewraps this message
                ' with the method prefix.
                Throw New Exception("No recibí el parámetro de acumulador mensual.")
            Catch ex As Exception
                Dim errMsg As String
                errMsg = $"CLS_CondicionalesAcum_M_Espirit_DAL.Insert: {ex.Message}"
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
        End Function

        Public Function Update(ByVal EntityObject As CLS_CondicionalesAcum_M_Espirit_INFO) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim LisFields As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)

                        With EntityObject
                            LisFields.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("Condicional", .Condicional, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Normal))
                        End With
                        ' The row to change is chosen by the entity's Id; the helper's outcome is
                        ' not inspected, and the method returns that same Id.
                        Call LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, LisFields, Nothing, .Id, CONFIG.SystemConnectionString)
                        Return .Id
                    End With
                End If
                Throw New Exception("No recibí el parámetro de condcional acumulador mensual.")
            Catch ex As Exception
                Dim errMsg As String
                errMsg = $"CLS_CondicionalesAcum_M_Espirit_DAL.Update: {ex.Message}"
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
        End Function

        Public Sub TrucateBook()
            Try
                Dim MaestraDAL = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {
                                  .ConnectionString = CONFIG.SystemConnectionString
                                 }
                Dim sSql = String.Empty
                ' Both statements run as one batch; the trailing space keeps TRUNCATE and UPDATE
                ' apart.
                sSql += String.Format("TRUNCATE TABLE {0} ", MaestraDAL.GetHeaderTableName(BookName))
                ' Sets FOL_ACT to 1 for this book's row in DBCONF_BLOQ in the same call that
                ' empties its header table.
                sSql += String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", BookName)

                SqlHelper.ExecuteNonQuery(sSql, CONFIG.SystemConnectionString)
            Catch ex As Exception
                ' Unlike the other methods, the error is not written to the console before being
                ' rethrown.
                Throw New Exception(String.Format("CLS_CondicionalesAcum_M_Espirit_DAL:TrucateBook:{0}", ex.Message))
            End Try

        End Sub
    End Class

End Namespace
