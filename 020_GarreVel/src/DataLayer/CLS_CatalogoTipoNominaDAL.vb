' Fetches payroll-type catalogs as DataTables by running stored procedures: one filtered by user,
' company and group, and one by company only. Each argument is turned from Nothing into an empty
' string and has its single quotes doubled before it is placed inside quotes in the EXEC text, so
' A'B is sent as 'A''B'. Errors are rethrown as a plain Exception carrying the class and method
' name.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_CatalogoTipoNominaDAL

    Public Function GetCatalogoTipoNomina_(UserName As String, CveEmpresa As String, CveGrupo As String) As DataTable

        Try

            Dim sql As String = String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoTiposNominaByGrupo_Pfl_ '{0}','{1}','{2}'", If(UserName, "").Replace("'", "''"), If(CveEmpresa, "").Replace("'", "''"), If(CveGrupo, "").Replace("'", "''"))
            Dim record As DataTable
            ' The 3000 is passed to SqlHelper as its third argument, alongside the connection
            ' string.
            record = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString, 3000)
            Return record
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoTipoNominaDAL.GetCatalogoTipoNomina_: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function GetCatalogoTipoNominaByEmpresa(CveEmpresa As String) As DataTable

        Try

            ' Same quoting as above, applied to the single company argument.
            Dim sql As String = String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoTiposNominaByEmpresa_ '{0}'", If(CveEmpresa, "").Replace("'", "''"))
            Dim record As DataTable
            record = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString, 3000)
            Return record
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_CatalogoTipoNominaDAL.GetCatalogoTipoNominaByEmpresa: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
