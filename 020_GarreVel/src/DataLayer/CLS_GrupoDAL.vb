Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_GrupoDAL
    Private Tablename = "dbCAT_GRUPOS"
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Obtiene el catálogo de grupos
    ''' </summary>
    ''' <returns>Tabla con la clave y el nombre de los grupos</returns>
    ''' <remarks>No Aplica</remarks>
    Public Function GetGrupo() As DataTable
        Try
            ' Rows with id 0 or below are left out of the catalog.
            Dim strSql As String = String.Format("Select {0}, {1} FROM {2} WHERE id > 0", "Clave", "Nombre", Tablename)
            ' This always reads the system database from global config, never a passed connection.
            Return SqlHelper.ExecuteDatatable(strSql, [GLOBAL].CONFIG.SystemConnectionString)
        Catch oEx As Exception
            Dim strMessage As String = String.Format("CLS_GrupoDAL.GetGrupo: {0}", oEx.Message)
            Console.WriteLine(strMessage)
            Throw New Exception(strMessage)
        End Try
    End Function
End Class
End Namespace
