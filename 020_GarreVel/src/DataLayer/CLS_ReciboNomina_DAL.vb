' Sets the Cancelado flag of REciboNomina_INV rows that match a UUID, doubling quotes in the UUID.
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
Public Class CLS_ReciboNomina_DAL
    Public Const BookName As String = "REciboNomina_INV"


    Function GetSumConceptos(RFc As String, Periodo As Integer, Mes As Integer)
        Return Nothing
    End Function

    Sub EstatusRecibo(Status As String, UUID As String)
        ' Only the exact, case-sensitive text VIGENTE sets Cancelado to 0; any other status sets 1
        ' and stamps FechaCancelacion with the server's current date.
        Dim total As Object = IIf(Status.Equals("VIGENTE"), 0, 1)
        Dim sSQL As String = String.Format("UPDATE {0} SET Cancelado = {1} ", BookName, total)
        If total = 1 Then sSQL += ",FechaCancelacion = GETDATE() "
        sSQL += String.Format(" WHERE UUID='{0}'", If(UUID, "").Replace("'", "''"))
        LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sSQL, CONFIG.SystemConnectionString)
    End Sub


End Class
End Namespace
