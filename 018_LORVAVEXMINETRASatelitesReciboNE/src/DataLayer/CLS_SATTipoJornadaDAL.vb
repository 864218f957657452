' Loads the SATTipoJornada catalogue from a DataTable into its table and reads the stored keys.
' VerifyData's batch runs three phases in a fixed order. First come the guarded inserts, then
' num_doc from cve_enc for rows still lacking it, and last the dbconf_bloq folio update, which
' depends on those numbers.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_SATTipoJornadaDAL

        Private m_BookName As String = "SATTipoJornada"
        ''' <summary>
        ''' This is filled from CONFIG.SystemConnectionString when that is available; otherwise the
        ''' caller has to assign it before calling VerifyData or GetCatalogo.
        ''' </summary>
        Public Property ConnectionString As String
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaTipoJornada As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            If TablaTipoJornada IsNot Nothing AndAlso TablaTipoJornada.Rows.Count > 0 Then
                For Each R As DataRow In TablaTipoJornada.Rows
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion)", m_BookName))
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''")))
                Next

                ' Before this step the new rows have no num_doc, so running the folio query first
                ' would miss them, and GetCatalogo would leave them out.
                sSQL.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))

                sSQL.AppendLine("declare @NextFolio int")
                sSQL.AppendLine(String.Format("select @NextFolio = Max(num_doc) from {0} ", m_BookName))
                sSQL.AppendLine(String.Format("update dbconf_bloq set fol_act = @NextFolio + 1 where des_bloq = '{0}'", m_BookName))
            End If
            SqlHelper.ExecuteNonQuery(sSQL.ToString, ConnectionString)
            Return True
        End Function

        Public Function GetCatalogo() As DataTable
            Dim sSql As String = String.Format("select {1} from {0} where num_doc > 0", m_BookName, "Clave")
            ' Returns a one-column table of Clave values.
            Return SqlHelper.ExecuteDatatable(sSql, ConnectionString)
        End Function
    End Class
End Namespace
