' Reads, inserts and updates rows of the "Condicionales para consultar" book, and can empty it.
' The header table name is resolved from BookName at runtime, and every call uses
' CONFIG.SystemConnectionString. Reads query the header table directly by num_doc. Writes pass a
' field-value list to the book helpers, so Condicional is the only column they set. Failures are
' rethrown as a plain Exception whose message is prefixed with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.POLIZA.CORE.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.POLIZA.CORE.EntityObjects
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_CondicionalesAcum_M_Espirit_DAL
    Public Const BookName As String = "Condicionales para consultar"
    Public Const SubSetName As String = "SubSet-Condicionales para consultar"
    Public Const HeaderTableName As String = "dbCondicionalAcum"
    Public Const DetailTableName As String = "dbCondicionalAcumDet"

    Public Function GetEntityObject(Id As Integer) As CLS_CondicionalesAcum_M_Espirit_INFO
        Try
            ' The physical table name is looked up from BookName on each call.
            Dim HeaderTable As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim Tbl As DataTable = SqlHelper.ExecuteDatatable($"Select * from {HeaderTable} where num_doc = {Id}", CONFIG.SystemConnectionString)

            Dim _acumclstc As New CLS_CondicionalesAcum_M_Espirit_INFO
            ' When no row matches, a new INFO object with its default values is returned instead
            ' of Nothing.
            If Not Tbl Is Nothing AndAlso Tbl.Rows.Count > 0 Then
                With Tbl.Rows(0)
                    _acumclstc.Id = IIf(IsDBNull(.Item("Num_Doc")) = True, "", .Item("Num_Doc"))
                    ' A DBNull Condicional becomes an empty string.
                    _acumclstc.Condicional = IIf(IsDBNull(.Item("Condicional")) = True, "", .Item("Condicional"))
                End With
            End If
            Return _acumclstc
        Catch ex As Exception
            Dim msgEx As String = $"CLS_CondicionalesAcum_M_Espirit_DAL.GetEntityObject: {ex.Message}"
            Console.WriteLine(msgEx)
            Throw New Exception(msgEx)
        End Try
    End Function


    Public Function Insert(EntityObject As CLS_CondicionalesAcum_M_Espirit_INFO) As Integer
        Try
            If EntityObject Is Nothing Then
                Throw New Exception($"No recibí el parámetro de acumulador mensual.")
            Else
                Dim NewVals As New List(Of CLS_FieldValues)
                With EntityObject
                    NewVals.Add(New CLS_FieldValues("Condicional", .Condicional))
                End With
                ' The omitted argument takes its default, and InsertinBook's return value is
                ' passed back as this method's result.
                Return Functions.InsertinBook(BookName, NewVals,, CONFIG.SystemConnectionString)
            End If
        Catch ex As Exception
            Dim msgEx As String = $"CLS_CondicionalesAcum_M_Espirit_DAL.Insert: {ex.Message}"
            Console.WriteLine(msgEx)
            Throw New Exception(msgEx)
        End Try
    End Function

    Public Function Update(EntityObject As CLS_CondicionalesAcum_M_Espirit_INFO) As Integer
        Try
            If EntityObject Is Nothing Then
                Throw New Exception($"No recibí el parámetro de condcional acumulador mensual.")
            Else
                Dim NewVals As New List(Of CLS_FieldValues)
                With EntityObject
                    NewVals.Add(New CLS_FieldValues("Condicional", .Condicional))
                End With
                ' The row to change is picked by EntityObject.Id.
                Functions.UpdateinBook(BookName, NewVals,, EntityObject.Id, CONFIG.SystemConnectionString)
                ' The result is the caller's own Id, not anything reported by UpdateinBook.
                Return EntityObject.Id
            End If
        Catch ex As Exception
            Dim msgEx As String = $"CLS_CondicionalesAcum_M_Espirit_DAL.Update: {ex.Message}"
            Console.WriteLine(msgEx)
            Throw New Exception(msgEx)
        End Try
    End Function


    Public Sub TrucateBook()
        Try
            Dim bk As New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString}
            Dim strQry As String = String.Empty
            ' The trailing space separates this statement from the UPDATE appended next, so both
            ' run as one batch in a single call.
            strQry &= String.Format("TRUNCATE TABLE {0} ", bk.GetHeaderTableName(BookName))
            ' Sets FOL_ACT to 1 on the DBCONF_BLOQ row whose DES_BLOQ equals BookName, alongside
            ' emptying the table.
            strQry &= String.Format("UPDATE DBCONF_BLOQ SET FOL_ACT= 1 WHERE DES_BLOQ IN ('{0}')", BookName)
            SqlHelper.ExecuteNonQuery(strQry, CONFIG.SystemConnectionString)
        Catch ex As Exception
            ' Unlike the other methods, this one does not write the message to the console before
            ' rethrowing.
            Throw New Exception($"CLS_CondicionalesAcum_M_Espirit_DAL:TrucateBook:{ex.Message}")
        End Try
    End Sub
End Class
End Namespace
