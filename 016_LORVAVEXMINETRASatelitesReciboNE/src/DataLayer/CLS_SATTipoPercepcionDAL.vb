' Rebuilds the SATTipoPercepcion table from a three-column DataTable and lists its keys.
' VerifyData builds one batch that empties the table and inserts each row. The same batch then
' backfills num_doc and sets the dbconf_bloq folio past the highest num_doc, and SqlHelper runs
' it. GetCatalogo returns Clave for rows with positive num_doc. ConnectionString comes from the
' global configuration when set.
Imports System.Data.SqlClient
Imports System.Text
Imports LORVAVEX.PROCNASA

Namespace DataLayer

    Public Class CLS_SATTipoPercepcionDAL
        Private _ConnectionString As String
        ''' <summary>
        ''' Public constant naming both the table and its dbconf_bloq entry.
        ''' </summary>
        Public Const m_BookName As String = "SATTipoPercepcion"

        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Without a non-empty configured connection string, callers must assign ConnectionString
        ''' themselves.
        ''' </summary>
        Public Sub New()
            If [GLOBAL].CONFIG IsNot Nothing AndAlso Not String.IsNullOrEmpty([GLOBAL].CONFIG.SystemConnectionString) Then
                Me.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Reads Clave, Descripcion and AgrupadorSAT from columns 0, 1 and 2, doubling single
        ''' quotes. A null or empty table sends an empty batch and leaves the table untouched.
        ''' Returns True unless execution throws.
        ''' </summary>
        Public Function VerifyData(ByVal TablaTipoPercepcion As DataTable) As Boolean

            Dim SqlString As New StringBuilder
            If TablaTipoPercepcion IsNot Nothing AndAlso TablaTipoPercepcion.Rows.Count > 0 Then
                ' Runs in one transaction with the inserts, so a failure leaves the table as it was.
                SqlString.AppendLine("set xact_abort on")
                SqlString.AppendLine("begin transaction")
                ' Emptying the table first makes the result match the input rather than merge with
                ' earlier contents.
                SqlString.AppendLine(String.Format("truncate table {0}", m_BookName))

                For Each Row As DataRow In TablaTipoPercepcion.Rows
                    ' After the truncate, this only removes duplicates within the input. For
                    ' example, two rows with Clave 001 give one insert.
                    SqlString.AppendLine(String.Format("if not exists(select num_doc from {1} where Clave = '{0}') ", Replace(Row.Item(0).ToString(), "'", "''"), m_BookName))
                    SqlString.AppendLine(String.Format("insert into {0}(Usuario, Clave, Descripcion, AgrupadorSAT)", m_BookName))
                    SqlString.AppendLine(String.Format("values('{0}', '{1}', '{2}', '{3}')", [GLOBAL].gUsuario.Iniciales, Replace(Row(0).ToString(), "'", "''"), Replace(Row(1).ToString(), "'", "''"), Replace(Row(2).ToString(), "'", "''")))
                Next

                ' The inserts leave num_doc null; this fills it so GetCatalogo returns the rows.
                SqlString.AppendLine(String.Format("update {0} set num_doc = cve_enc where num_doc is null", m_BookName))
                SqlString.AppendLine("declare @NextFolio int")
                SqlString.AppendLine(String.Format("select @NextFolio = Max(num_doc) from {0} ", m_BookName))
                ' If the largest num_doc is 38, fol_act becomes 39.
                SqlString.AppendLine(String.Format("update dbconf_bloq set fol_act = @NextFolio + 1 where des_bloq = '{0}'", m_BookName))
                SqlString.AppendLine("commit transaction")
            End If

            DataAccess.SqlHelper.ExecuteNonQuery(SqlString.ToString(), Me.ConnectionString)
            Return True
        End Function

        Public Function GetCatalogo() As DataTable
            Return DataAccess.SqlHelper.ExecuteDatatable(String.Format("select {1} from {0} where num_doc > 0", m_BookName, "Clave"), Me.ConnectionString)
        End Function

    End Class

End Namespace
