' Rebuilds the SATTipoDeduccion catalogue from a DataTable and reads it back by all keys or by one
' numeric key. VerifyData first widens Descripcion and empties the table in one call. It then
' sends a second batch of inserts, num_doc numbering and the dbconf_bloq folio update.
' GetCatalogue parses its key before querying and rethrows any error under its own name.
Imports System.Text
Imports System.Globalization
Imports LORVAVEX.PROCNASA

Namespace DataLayer
    Public Class CLS_SATTipoDeduccionDAL

        Public Const m_BookName As String = "SATTipoDeduccion"
        Public Property ConnectionString As String
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso
                    Not String.IsNullOrEmpty(CONFIG.SystemConnectionString) Then ConnectionString = CONFIG.SystemConnectionString
        End Sub

        Public Function VerifyData(TablaTipoDeduccion As DataTable) As Boolean
            Dim sSQL As New StringBuilder
            If TablaTipoDeduccion IsNot Nothing AndAlso TablaTipoDeduccion.Rows.Count > 0 Then
                sSQL.AppendLine(String.Format("alter table {0} alter column Descripcion nvarchar(500)", m_BookName))
                sSQL.AppendLine(String.Format("truncate table {0}", m_BookName))

                ' This first batch runs on its own, so the table is already empty when the inserts
                ' run and the if-not-exists guards only skip keys repeated within the input.
                DataAccess.SqlHelper.ExecuteNonQuery(sSQL.ToString, ConnectionString)
                sSQL = New StringBuilder

                For Each R As DataRow In TablaTipoDeduccion.Rows
                    sSQL.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(R(0).ToString, "'", "''"), m_BookName))
                    sSQL.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion, AgrupadorSAT)", m_BookName))
                    ' Column 2 of each row goes to AgrupadorSAT, after Clave and Descripcion.
                    sSQL.AppendLine(String.Format("values('{0}', '{1}', '{2}', '{3}')", Replace(gUsuario.Iniciales, "'", "''"), Replace(R(0).ToString, "'", "''"), Replace(R(1).ToString, "'", "''"), Replace(R(2).ToString, "'", "''")))
                Next

                sSQL.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))

                sSQL.AppendLine("declare @NextFolio int")
                ' This line names the table literally instead of using m_BookName, so a change to
                ' the constant must be repeated here.
                sSQL.AppendLine("select @NextFolio = Max(num_doc) from SATTipoDeduccion ")
                sSQL.AppendLine(String.Format("update dbconf_bloq set fol_act = @NextFolio + 1 where des_bloq = '{0}'", m_BookName))
            End If
            DataAccess.SqlHelper.ExecuteNonQuery(sSQL.ToString, ConnectionString)
            Return True
        End Function

        Public Function GetCatalogo() As DataTable
            Dim sSql As String = String.Format("select {1} from {0} where num_doc > 0", m_BookName, "Clave")
            Return DataAccess.SqlHelper.ExecuteDatatable(sSql, ConnectionString)
        End Function
        Public Function GetCatalogue(Key As String) As DataTable
            Try
                Dim KeyValue As Decimal
                ' Invariant parsing with NumberStyles.Number reads "1,000" as 1000 and "007" as 7,
                ' so the query compares Clave with the number, as in Clave = 7.
                If Not Decimal.TryParse(Key, NumberStyles.Number, CultureInfo.InvariantCulture, KeyValue) Then Throw New ArgumentException("Key")
                Dim sSql As String = String.Format("SELECT * FROM {0} where num_doc > 0 and {1} = {2}", m_BookName, "Clave", KeyValue.ToString(CultureInfo.InvariantCulture))
                Return DataAccess.SqlHelper.ExecuteDatatable(sSql, ConnectionString, 999)
            Catch ex As Exception
                ' Callers get a plain Exception with a prefixed message; a bad key gives
                ' "GetCatalogue:Key".
                Throw New Exception(String.Format("GetCatalogue:{0}", ex.Message))
            End Try
        End Function
    End Class
End Namespace
