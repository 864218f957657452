' Replaces the SATTipoDeduccion table with the rows of a three-column DataTable and offers two
' read queries. VerifyData runs two batches in order. The first widens Descripcion and empties the
' table. The second inserts every row, backfills num_doc and moves the dbconf_bloq folio.
' GetCatalogo returns the keys, and GetCatalogue returns full rows for a single key.
' ConnectionString is taken from the global configuration when it has one.
Imports System.Data.SqlClient
Imports System.Text
Imports LORVAVEX.PROCNASA

Namespace DataLayer

    Public Class CLS_SATTipoDeduccionDAL
        Private _ConnectionString As String
        ''' <summary>
        ''' Public, so other code can refer to the table name.
        ''' </summary>
        Public Const m_BookName As String = "SATTipoDeduccion"

        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' ConnectionString is left unset when the global configuration is absent or empty.
        ''' </summary>
        Public Sub New()
            If [GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Columns are read by position: 0 is Clave, 1 is Descripcion and 2 is AgrupadorSAT. A null
        ''' or empty table skips both batches, but an empty string is still passed to
        ''' ExecuteNonQuery. Returns True whenever no exception escapes.
        ''' </summary>
        Public Function VerifyData(ByVal TablaTipoDeduccion As DataTable) As Boolean

            Dim SqlString As New StringBuilder
            If TablaTipoDeduccion IsNot Nothing AndAlso TablaTipoDeduccion.Rows.Count > 0 Then

                ' Descripcion is widened to nvarchar(500) before any insert, so descriptions up to
                ' that length fit.
                SqlString.AppendLine(String.Format("alter table {0} alter column Descripcion nvarchar(500)", m_BookName))
                SqlString.AppendLine(String.Format("truncate table {0}", m_BookName))
                ' This batch runs and completes on its own. The table is therefore already empty
                ' before the insert statements are even built.
                DataAccess.SqlHelper.ExecuteNonQuery(SqlString.ToString(), Me.ConnectionString)
                ' A fresh builder keeps the alter and truncate statements out of the second batch.
                SqlString = New StringBuilder

                For Each Row As DataRow In TablaTipoDeduccion.Rows
                    ' After the truncate, this check only filters repeated keys within the input.
                    ' For example, two rows with Clave 001 yield one insert.
                    SqlString.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(Row.Item(0).ToString(), "'", "''"), m_BookName))
                    SqlString.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion, AgrupadorSAT)", m_BookName))
                    SqlString.AppendLine(String.Format("values('{0}', '{1}', '{2}', '{3}')", [GLOBAL].gUsuario.Iniciales, Replace(Row(0).ToString(), "'", "''"), Replace(Row(1).ToString(), "'", "''"), Replace(Row(2).ToString(), "'", "''")))
                Next

                SqlString.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))
                SqlString.AppendLine("declare @NextFolio int")
                ' The table name is written literally here rather than taken from m_BookName, so
                ' renaming the constant also needs this line changed.
                SqlString.AppendLine("select @NextFolio = Max(num_doc) from SATTipoDeduccion ")
                ' If the largest num_doc is 20, fol_act becomes 21.
                SqlString.AppendLine(String.Format("update dbconf_bloq set fol_act = @NextFolio + 1 where des_bloq = '{0}'", m_BookName))

            End If

            DataAccess.SqlHelper.ExecuteNonQuery(SqlString.ToString(), Me.ConnectionString)
            Return True
        End Function

        Public Function GetCatalogo() As DataTable
            Return DataAccess.SqlHelper.ExecuteDatatable(String.Format("select {1} from {0} where num_doc > 0", m_BookName, "Clave"), Me.ConnectionString)
        End Function

        ''' <summary>
        ''' Obtiene un Catalogo
        ''' </summary>
        ''' <param name="Key">La Clave del catalogo</param>
        Public Function GetCatalogue(Key As String) As DataTable
            Try
                ' Returns all columns of the rows whose Clave equals Key and whose num_doc is
                ' positive. Quotes in Key are doubled before embedding. The third argument is
                ' passed through to SqlHelper unchanged.
                Return DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} where num_doc > 0 and {1} = '{2}'", m_BookName, "Clave", Replace(Key, "'", "''")), Me.ConnectionString, 999)
            Catch ex As Exception
                ' Any failure is rethrown with the original message after a "GetCatalogue:"
                ' prefix.
                Throw New Exception(String.Format("GetCatalogue:{0}", ex.Message))
            End Try
        End Function

    End Class

End Namespace
