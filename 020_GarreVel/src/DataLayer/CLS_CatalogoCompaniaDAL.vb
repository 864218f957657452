' Fetches company catalog rows for a user, optionally narrowed by group, by running stored
' procedures on the system connection and returning the result as a DataTable. Both functions
' build the EXEC string by hand, doubling single quotes so each argument stays inside its quoted
' literal. On failure they write the error to the console and throw a new exception prefixed with
' the class and method name.
Imports LORVAVEX

Namespace DataLayer
    Public Class CLS_CatalogoCompaniaDAL

        Public Function GetCatalogoCompaniasByGrupo_Pfl_(ByVal UserName As String, ByVal CveGrupo As String, ByVal Todos As String) As DataTable
            Try
                Dim Query As String

                ' Quote doubling example: a user name O'Neil is sent as 'O''Neil', which the
                ' server reads back as O'Neil.
                Query = String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoCompaniasByGrupo_Pfl_ '{0}','{1}','{2}'", Replace(UserName, "'", "''"), Replace(CveGrupo, "'", "''"), Replace(Todos, "'", "''"))
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 3000)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoCompaniaDAL.GetCatalogoCompaniasByGrupo_Pfl_: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function GetCatalogoCompanias(ByVal UserName As String) As DataTable
            Try
                Dim Query As String

                Query = String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoCompanias_Pfl_ '{0}'", Replace(UserName, "'", "''"))
                Return PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(Query, PROCNASA.GLOBAL.CONFIG.SystemConnectionString, 3000)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoCompaniaDAL.GetCatalogoCompanias: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
    End Class
End Namespace
