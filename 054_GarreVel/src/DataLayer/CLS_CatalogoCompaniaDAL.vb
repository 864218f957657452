' Fetches company catalog rows as DataTables by running stored procedures through SqlHelper on the
' system connection string, passing 3000 as the timeout argument; failures are printed to the
' console and rethrown with the method name prepended.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
Public Class CLS_CatalogoCompaniaDAL


    Public Function GetCatalogoCompaniasByGrupo_Pfl_(ByVal UserName As String, ByVal CveGrupo As String, ByVal Todos As String) As DataTable
        Try
            ' Each argument sits inside single quotes in the EXEC text, so any quote in it is
            ' doubled first: O'Neil is sent as 'O''Neil'.
            Dim _Result As DataTable = SqlHelper.ExecuteDatatable(String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoCompaniasByGrupo_Pfl_ '{0}','{1}','{2}'", Replace(UserName, "'", "''"), Replace(CveGrupo, "'", "''"), Replace(Todos, "'", "''")), CONFIG.SystemConnectionString, 3000)
            Return _Result
        Catch ex As Exception
            Dim _Description As String = String.Format("CLS_CatalogoCompaniaDAL.GetCatalogoCompaniasByGrupo_Pfl_: {0}", ex.Message)
            Console.WriteLine(_Description)
            ' The new exception carries only the message text, not the original exception as its
            ' inner exception.
            Throw New Exception(_Description)
        End Try
    End Function


    Public Function GetCatalogoCompanias(ByVal UserName As String) As DataTable
        Try

            Dim _Result As DataTable = SqlHelper.ExecuteDatatable(String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_ '{0}'", Replace(UserName, "'", "''")), CONFIG.SystemConnectionString, 3000)

            Return _Result
        Catch ex As Exception
            Dim _Description As String = String.Format("CLS_CatalogoCompaniaDAL.GetCatalogoCompanias: {0}", ex.Message)
            Console.WriteLine(_Description)
            Throw New Exception(_Description)
        End Try
    End Function

End Class
End Namespace
