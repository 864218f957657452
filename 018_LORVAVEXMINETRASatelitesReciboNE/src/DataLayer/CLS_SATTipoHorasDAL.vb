' Fills the SATTipoHoras catalogue from a DataTable and returns the keys it stores. Each
' VerifyData call sends one T-SQL batch with an if-not-exists insert for each input row. The batch
' then numbers the new rows from cve_enc and writes the next folio to dbconf_bloq under this
' table's name.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_SATTipoHorasDAL

        Private m_BookName As String = "SATTipoHoras"
        Public Property ConnectionString As String
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaTipoHoras As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            If TablaTipoHoras IsNot Nothing AndAlso TablaTipoHoras.Rows.Count > 0 Then
                For Each R As DataRow In TablaTipoHoras.Rows
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion)", m_BookName))
                    ' Row column 0 is Clave and column 1 is Descripcion; any further columns are
                    ' ignored.
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''")))
                Next

                ' A row already holding num_doc keeps it, so earlier entries are never renumbered.
                sSQL.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))

                sSQL.AppendLine("declare @NextFolio int")
                sSQL.AppendLine(String.Format("select @NextFolio = Max(num_doc) from {0} ", m_BookName))
                ' des_bloq is matched by the table name, so the folio row for SATTipoHoras must
                ' already exist in dbconf_bloq or nothing is updated.
                sSQL.AppendLine(String.Format("update dbconf_bloq set fol_act = @NextFolio + 1 where des_bloq = '{0}'", m_BookName))
            End If
            SqlHelper.ExecuteNonQuery(sSQL.ToString, ConnectionString)
            Return True
        End Function

        Public Function GetCatalogo() As DataTable
            Dim sSql As String = String.Format("select {1} from {0} where num_doc > 0", m_BookName, "Clave")
            Return SqlHelper.ExecuteDatatable(sSql, ConnectionString)
        End Function
    End Class
End Namespace
