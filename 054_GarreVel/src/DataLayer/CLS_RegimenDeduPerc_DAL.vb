' Runs the stored procedure usp_RPT_VALIDAXMLREGIMEN on the system connection and returns its
' result table for one RFC and year.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_RegimenDeduPerc_DAL

    Public Function GetValidaXML(RFc As String, Periodo As Integer)
        Try
            Dim param As New Hashtable
            param.Add("@RFC", RFc)
            ' The Periodo argument is sent as the procedure's @ANIO parameter.
            param.Add("@ANIO", Periodo)
            Return SqlHelper.GetTableFromStoredProcedure("usp_RPT_VALIDAXMLREGIMEN", param, CONFIG.SystemConnectionString, 9999)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
End Namespace
