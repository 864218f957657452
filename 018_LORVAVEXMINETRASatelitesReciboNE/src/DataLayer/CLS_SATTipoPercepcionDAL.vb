' Replaces the SATTipoPercepcion catalogue with the rows of a DataTable and returns the stored
' keys. VerifyData wraps the truncate, the inserts, num_doc numbering and the dbconf_bloq folio
' update in one transaction sent as a single batch. GetCatalogo then reads Clave for numbered
' rows.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_SATTipoPercepcionDAL

        Public Const m_BookName As String = "SATTipoPercepcion"
        Public Property ConnectionString As String
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaTipoPercepcion As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            If TablaTipoPercepcion IsNot Nothing AndAlso TablaTipoPercepcion.Rows.Count > 0 Then
                ' The truncate runs in the same transaction as the inserts, so if the insert batch
                ' fails the previous rows are kept.
                sSQL.AppendLine("set xact_abort on")
                ' With xact_abort set just before, a runtime error in any later statement rolls
                ' back the whole transaction instead of letting the batch continue.
                sSQL.AppendLine("begin tran")
                sSQL.AppendLine(String.Format("truncate table {0}", m_BookName))

                For Each R As DataRow In TablaTipoPercepcion.Rows
                    ' After the truncate, the guard only catches a key repeated in the input, and
                    ' its second copy is skipped.
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion, AgrupadorSAT)", m_BookName))
                    ' Column 2 goes to AgrupadorSAT, after Clave and Descripcion.
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}', '{3}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''"), Replace(R(2).ToString, "'", "''")))
                Next

                sSQL.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))

                sSQL.AppendLine("declare @NextFolio int")
                sSQL.AppendLine(String.Format("select @NextFolio = Max(num_doc) from {0} ", m_BookName))
                sSQL.AppendLine(String.Format("update dbconf_bloq set fol_act = @NextFolio + 1 where des_bloq = '{0}'", m_BookName))
                ' The commit sits inside the guarded block, matching the begin tran, so no
                ' transaction is opened for an empty input.
                sSQL.AppendLine("commit tran")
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
