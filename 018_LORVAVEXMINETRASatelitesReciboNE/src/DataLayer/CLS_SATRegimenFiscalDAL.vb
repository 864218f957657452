' Loads a SAT tax-regime catalogue into the SATRegimenFiscal table and reads its keys back.
' VerifyData turns the rows of a DataTable into one T-SQL batch and sends it in a single call. The
' batch inserts keys not yet stored, fills num_doc on the new rows and moves the folio in
' dbconf_bloq past the highest num_doc. GetCatalogo then lists the stored keys.
Imports System.Text
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_SATRegimenFiscalDAL

        Private m_BookName As String = "SATRegimenFiscal"
        Public Property ConnectionString As String
        ''' <summary>
        ''' ConnectionString stays Nothing unless CONFIG exists with a non-empty
        ''' SystemConnectionString; callers can still assign it afterwards.
        ''' </summary>
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaRegimenFiscal As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            If TablaRegimenFiscal IsNot Nothing AndAlso TablaRegimenFiscal.Rows.Count > 0 Then
                For Each R As DataRow In TablaRegimenFiscal.Rows
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion, Fisica, Moral)", m_BookName))
                    ' Columns are taken by position: 0 Clave, 1 Descripcion, 2 Fisica, 3 Moral.
                    ' Each value has its quotes doubled, so ab'c is written as 'ab''c'.
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}', '{3}', '{4}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''"), Replace(R(2).ToString, "'", "''"), Replace(R(3).ToString, "'", "''")))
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
