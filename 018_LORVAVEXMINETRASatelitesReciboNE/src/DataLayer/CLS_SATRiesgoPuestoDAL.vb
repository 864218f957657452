' Synchronises the SATRiesgoPuesto catalogue table with rows supplied in a DataTable and returns
' its stored keys. Each row whose Clave is missing is inserted with Usuario taken from
' gUsuario.Iniciales. Afterwards new rows get num_doc from cve_enc and dbconf_bloq gets the next
' folio, all in one batch.
Imports System.Text
Imports LORVAVEX.PROCNASA

Namespace DataLayer
    Public Class CLS_SATRiesgoPuestoDAL

        Public Property ConnectionString As String

        Private m_BookName As String = "SATRiesgoPuesto"
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaRiesgoPuesto As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            If TablaRiesgoPuesto IsNot Nothing AndAlso TablaRiesgoPuesto.Rows.Count > 0 Then


                For Each R As DataRow In TablaRiesgoPuesto.Rows
                    ' The T-SQL if covers just the following statement, the insert split over the
                    ' next two appended lines, so an existing Clave is skipped rather than
                    ' updated.
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion)", m_BookName))
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''")))
                Next

                ' This must follow the inserts, since only rows still without num_doc, the new
                ' ones, are touched.
                sSQL.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))

                sSQL.AppendLine("declare @NextFolio int")
                sSQL.AppendLine(String.Format("select @NextFolio = Max(num_doc) from {0} ", m_BookName))
                ' With a highest num_doc of 40, fol_act for this table becomes 41.
                sSQL.AppendLine(String.Format("update dbconf_bloq set fol_act = @NextFolio + 1 where des_bloq = '{0}'", m_BookName))
            End If
            DataAccess.SqlHelper.ExecuteNonQuery(sSQL.ToString, ConnectionString)
            Return True
        End Function

        Public Function GetCatalogo() As DataTable
            Dim sSql As String = String.Format("select {1} from {0} where num_doc > 0", m_BookName, "Clave")
            Return DataAccess.SqlHelper.ExecuteDatatable(sSql, ConnectionString)
        End Function

    End Class
End Namespace
