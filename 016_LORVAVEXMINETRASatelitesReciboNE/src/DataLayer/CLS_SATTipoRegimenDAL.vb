' Adds new keys from a two-column DataTable to the SATTipoRegimen table and lists stored keys.
' VerifyData builds a batch of guarded inserts. It then assigns num_doc to the inserted rows and
' sets the dbconf_bloq folio one past the maximum, executing it through SqlHelper. GetCatalogo
' selects Clave where num_doc is positive. ConnectionString is copied from the global
' configuration when one is present.
Imports System.Data.SqlClient
Imports System.Text
Imports LORVAVEX.PROCNASA

Namespace DataLayer

    Public Class CLS_SATTipoRegimenDAL

        ''' <summary>
        ''' Names the table and the des_bloq row whose folio is updated.
        ''' </summary>
        Private m_BookName As String = "SATTipoRegimen"
        Private _ConnectionString As String
        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' If the configuration is absent or holds an empty string, ConnectionString remains
        ''' Nothing.
        ''' </summary>
        Public Sub New()
            If [GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Uses column 0 as Clave and column 1 as Descripcion, doubling single quotes. A null or
        ''' empty table still has its empty batch executed. Returns True unless ExecuteNonQuery
        ''' throws.
        ''' </summary>
        Public Function VerifyData(ByVal TablaTipoRegimen As DataTable) As Boolean

            Dim SqlString As New StringBuilder
            If TablaTipoRegimen IsNot Nothing AndAlso TablaTipoRegimen.Rows.Count > 0 Then
                For Each Row As DataRow In TablaTipoRegimen.Rows
                    ' Skips keys already in the table or inserted by an earlier row in this batch.
                    SqlString.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(Row.Item(0).ToString(), "'", "''"), m_BookName))
                    SqlString.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion)", m_BookName))
                    SqlString.AppendLine(String.Format("values('{0}', '{1}', '{2}')", [GLOBAL].gUsuario.Iniciales, Replace(Row(0).ToString(), "'", "''"), Replace(Row(1).ToString(), "'", "''")))
                Next

                ' Until num_doc is filled here, new rows fail GetCatalogo's num_doc > 0 test.
                SqlString.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))
                SqlString.AppendLine("declare @NextFolio int")
                SqlString.AppendLine(String.Format("select @NextFolio = Max(num_doc) from {0} ", m_BookName))
                ' A maximum num_doc of 11 produces fol_act 12.
                SqlString.AppendLine(String.Format("update dbconf_bloq set fol_act = @NextFolio + 1 where des_bloq = '{0}'", m_BookName))

            End If

            DataAccess.SqlHelper.ExecuteNonQuery(SqlString.ToString(), Me.ConnectionString)


            Return True
        End Function

        Public Function GetCatalogo() As DataTable
            Return DataAccess.SqlHelper.ExecuteDatatable(String.Format("select {1} from {0} where num_doc > 0", m_BookName, "Clave"), Me.ConnectionString)
        End Function
    End Class

End Namespace
