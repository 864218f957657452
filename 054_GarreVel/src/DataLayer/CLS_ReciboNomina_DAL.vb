' Sets the cancellation state of payroll receipts in the REciboNomina_INV table, matched by UUID.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_ReciboNomina_DAL

    Public Const BookName As String = "REciboNomina_INV"

    Public Function GetSumConceptos(RFc As String, Periodo As Integer, Mes As Integer)
    End Function

    Public Sub EstatusRecibo(Status As String, UUID As String)
        ' Any status other than exactly VIGENTE, compared case-sensitively, counts as cancelled;
        ' for example, "vigente" gives 1, which also stamps FechaCancelacion with the server's
        ' current time.
        Dim Estado = IIf(Status.Equals("VIGENTE"), 0, 1)
        'NO CANCELADO = 0
        'CANCELADO = 1
        Dim Query As String = String.Format("UPDATE {0} SET Cancelado = {1} ", BookName, Estado)
        If Estado = 1 Then
            Query += ",FechaCancelacion = GETDATE() "
        End If
        Query += String.Format(" WHERE UUID='{0}'", If(UUID, "").Replace("'", "''"))
        SqlHelper.ExecuteNonQuery(Query, CONFIG.SystemConnectionString)
    End Sub
End Class
End Namespace
