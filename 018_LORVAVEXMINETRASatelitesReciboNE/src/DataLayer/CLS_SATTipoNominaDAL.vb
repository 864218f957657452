' Stores the SATTipoNomina catalogue supplied as a DataTable and reads its keys back. Every input
' row becomes a guarded insert in one StringBuilder. Once the loop ends, numbering and the
' dbconf_bloq folio update are appended, and the whole text is executed in a single call.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_SATTipoNominaDAL

        ''' <summary>
        ''' Used both as the table name in every statement and as the des_bloq value for the folio
        ''' row.
        ''' </summary>
        Private m_BookName As String = "SATTipoNomina"
        Public Property ConnectionString As String
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaTipoNomina As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            If TablaTipoNomina IsNot Nothing AndAlso TablaTipoNomina.Rows.Count > 0 Then
                For Each R As DataRow In TablaTipoNomina.Rows
                    ' Existence is checked by Clave alone, so a changed Descripcion for a stored
                    ' key is not applied.
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion)", m_BookName))
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''")))
                Next

                sSQL.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))

                sSQL.AppendLine("declare @NextFolio int")
                sSQL.AppendLine(String.Format("select @NextFolio = Max(num_doc) from {0} ", m_BookName))
                ' If dbconf_bloq has no row whose des_bloq is SATTipoNomina, this update changes
                ' nothing.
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
