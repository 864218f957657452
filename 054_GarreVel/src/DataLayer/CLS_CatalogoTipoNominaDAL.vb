' Reads payroll-type catalogues by running stored procedures, either filtered by user, company and
' group, or by company alone. Each method embeds its arguments as quoted SQL literals and returns
' the resulting DataTable. Errors are rethrown with a method-name prefix.
Imports LORVAVEX.EVRERA
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Namespace DataLayer
Public Class CLS_CatalogoTipoNominaDAL
    Function GetCatalogoTipoNomina_(UserName As String, CveEmpresa As String, CveGrupo As String) As DataTable
        Try
            ' Single quotes in each argument are doubled so the value stays inside its quoted
            ' literal. For example, O'Neil becomes 'O''Neil'. The 3000 is passed to SqlHelper as
            ' its extra argument.
            Return SqlHelper.ExecuteDatatable(String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoTiposNominaByGrupo_Pfl_ '{0}','{1}','{2}'", Replace(UserName, "'", "''"), Replace(CveEmpresa, "'", "''"), Replace(CveGrupo, "'", "''")), CONFIG.SystemConnectionString, 3000)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoTipoNominaDAL.GetCatalogoTipoNomina_: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetCatalogoTipoNomina_ with one company-key argument, whose quotes are
    ''' doubled the same way.
    ''' </summary>
    Function GetCatalogoTipoNominaByEmpresa(CveEmpresa As String) As DataTable
        Try
            Return SqlHelper.ExecuteDatatable(String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoTiposNominaByEmpresa_ '{0}'", Replace(CveEmpresa, "'", "''")), CONFIG.SystemConnectionString, 3000)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoTipoNominaDAL.GetCatalogoTipoNominaByEmpresa: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
