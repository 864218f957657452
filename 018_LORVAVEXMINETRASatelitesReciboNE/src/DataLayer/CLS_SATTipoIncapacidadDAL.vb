' Keeps the SATTipoIncapacidad catalogue table in line with incoming rows and exposes its keys.
' VerifyData adds each missing Clave with its Descripcion and the user's initials, numbers the
' additions and resets the folio counter in dbconf_bloq. The whole script goes in one
' ExecuteNonQuery call.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_SATTipoIncapacidadDAL

        Private m_BookName As String = "SATTipoIncapacidad"
        Public Property ConnectionString As String
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaTipoIncapacidad As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            ' The guard needs both a table and at least one row; otherwise no statements are
            ' appended.
            If TablaTipoIncapacidad IsNot Nothing AndAlso TablaTipoIncapacidad.Rows.Count > 0 Then

                For Each R As DataRow In TablaTipoIncapacidad.Rows
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion)", m_BookName))
                    ' Doubling single quotes keeps text such as ab'c inside its literal, written
                    ' as 'ab''c'.
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''")))
                Next

                sSQL.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))

                sSQL.AppendLine("declare @NextFolio int")
                ' Max covers every row, old and new, so the folio always lands just past the
                ' largest number in use.
                sSQL.AppendLine(String.Format("select @NextFolio = Max(num_doc) from {0} ", m_BookName))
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
