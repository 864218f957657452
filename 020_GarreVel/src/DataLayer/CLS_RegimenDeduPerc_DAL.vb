' Runs the stored procedure usp_RPT_VALIDAXMLREGIMEN with the RFC as @RFC and Periodo as @ANIO,
' and returns its result as an untyped Object.
Namespace DataLayer
Public Class CLS_RegimenDeduPerc_DAL

    Public Function GetValidaXML(RFc As String, Periodo As Integer) As Object
        Try
            Dim iSQL As New Hashtable
            iSQL.Add("@RFC", RFc) : iSQL.Add("@ANIO", Periodo)
            Dim odt As Object = LORVAVEX.PROCNASA.DataAccess.SqlHelper.GetTableFromStoredProcedure("usp_RPT_VALIDAXMLREGIMEN", iSQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 9999)
            Return odt
        Catch ex As Exception
            Throw ex
        End Try
    End Function


End Class
End Namespace
