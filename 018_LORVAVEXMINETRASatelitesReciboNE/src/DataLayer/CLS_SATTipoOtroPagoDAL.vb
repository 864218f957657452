' Handles the SATTipoOtroPago catalogue. VerifyData inserts the keys from a DataTable that the
' table lacks and refreshes numbering and folio, and GetCatalogo returns the stored keys. The
' batch is assembled fully in memory and executed once.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_SATTipoOtroPagoDAL

        ''' <summary>
        ''' Declared as a public Const, so other code can refer to this table name without creating
        ''' an instance.
        ''' </summary>
        Public Const m_BookName As String = "SATTipoOtroPago"
        Public Property ConnectionString As String
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaTipoOtroPago As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            If TablaTipoOtroPago IsNot Nothing AndAlso TablaTipoOtroPago.Rows.Count > 0 Then

                For Each R As DataRow In TablaTipoOtroPago.Rows
                    ' Only column 0 decides whether a row is new; column 1 is written only when
                    ' the key is absent.
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion)", m_BookName))
                    ' Usuario is filled from gUsuario.Iniciales for each inserted row, with quotes
                    ' doubled like the row values.
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''")))
                Next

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
            Return SqlHelper.ExecuteDatatable(sSql, ConnectionString)
        End Function

    End Class
End Namespace
