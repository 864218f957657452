' Keeps the SATTipoContrato catalogue in step with a DataTable of keys and descriptions, and lists
' the keys it holds. VerifyData builds a single batch of guarded inserts followed by num_doc
' numbering and a folio update in dbconf_bloq. GetCatalogo reads Clave back.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_SATTipoContratoDAL

        Private m_BookName As String = "SATTipoContrato"
        Public Property ConnectionString As String
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaTipoContrato As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            If TablaTipoContrato IsNot Nothing AndAlso TablaTipoContrato.Rows.Count > 0 Then

                For Each R As DataRow In TablaTipoContrato.Rows
                    ' A key repeated inside the input is inserted once, because by the time its
                    ' second guard runs the first copy already exists.
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion)", m_BookName))
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''")))
                Next

                sSQL.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))

                sSQL.AppendLine("declare @NextFolio int")
                sSQL.AppendLine(String.Format("select @NextFolio = Max(num_doc) from {0} ", m_BookName))
                sSQL.AppendLine(String.Format("update dbconf_bloq set fol_act = @NextFolio + 1 where des_bloq = '{0}'", m_BookName))
            End If
            SqlHelper.ExecuteNonQuery(sSQL.ToString, ConnectionString)
            ' True is returned whenever the call above returns, so the result does not report how
            ' many rows changed.
            Return True
        End Function

        Public Function GetCatalogo() As DataTable
            ' Only the Clave column comes back, and rows whose num_doc is null or not above zero
            ' are excluded.
            Dim sSql As String = String.Format("select {1} from {0} where num_doc > 0", m_BookName, "Clave")
            Return SqlHelper.ExecuteDatatable(sSql, ConnectionString)
        End Function
    End Class
End Namespace
