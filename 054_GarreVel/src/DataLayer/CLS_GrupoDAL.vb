' Reads the group catalog table and returns the Clave and Nombre columns of rows with a positive
' id, rethrowing any failure with a method-prefixed message.
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_GrupoDAL

    Dim Tablename = "dbCAT_GRUPOS"

    Public Function GetGrupo() As DataTable
        Try
            ' Rows with id 0 or below are left out of the result.
            Return SqlHelper.ExecuteDatatable(String.Format("Select {0}, {1} FROM {2} WHERE id > 0",
                                                            "Clave", "Nombre", Tablename), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_GrupoDAL.GetGrupo: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class



End Namespace
