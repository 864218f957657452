' Runs one stored procedure with fourteen string arguments and returns its result set as a
' DataTable. The arguments are bound as positional parameters @p0 to @p13 in the order of the
' method signature.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_ManifiestoDAL
    Public Function CalculaManifiesto(ByVal CveGrupo As String, ByVal CveEmpresa As String, ByVal TipoNomina As String, ByVal CvePeriodo As String, ByVal Opcion As String, ByVal Campos As String, ByVal DesConceptos As String, ByVal ConceptoValor As String, ByVal TotConceptos As String, ByVal Percepciones As String, ByVal Deducciones As String, ByVal CvesConcepto As String, ByVal filtro As String, ByVal sucursal As String) As DataTable

        Try
            ' The array order sets each argument's position, so adding or reordering an entry
            ' shifts every later value the procedure receives.
            Dim Valores() As String = {CveGrupo, CveEmpresa, TipoNomina, CvePeriodo, Opcion, Campos, DesConceptos, ConceptoValor, TotConceptos, Percepciones, Deducciones, CvesConcepto, filtro, sucursal}
            Dim Nombres As New List(Of String)
            Using Cnn As New SqlConnection(CONFIG.SystemConnectionString)
                Using Cmd As New SqlCommand()
                    Cmd.Connection = Cnn
                    ' The timeout is in seconds, so 30000 allows about 8 hours 20 minutes (30000 /
                    ' 3600 ≈ 8.3).
                    Cmd.CommandTimeout = 30000
                    For i As Integer = 0 To Valores.Length - 1
                        ' For example, index 3 (CvePeriodo) becomes @p3.
                        Dim Nombre As String = "@p" & i.ToString()
                        ' A size of -1 makes each value nvarchar(max). Nothing is sent as an empty
                        ' string, so the procedure never receives NULL here.
                        Cmd.Parameters.Add(Nombre, SqlDbType.NVarChar, -1).Value = If(Valores(i), String.Empty)
                        Nombres.Add(Nombre)
                    Next
                    ' Values are passed by position, as in "@p0,@p1,...,@p13", so they must follow
                    ' the procedure's declared parameter order. The values stay parameters and are
                    ' not joined into the SQL text.
                    Cmd.CommandText = "EXEC sp_CLS_CALCULO_GetManifiestoDetalle_2 " & String.Join(",", Nombres)
                    Dim Tabla As New DataTable
                    Using Adaptador As New SqlDataAdapter(Cmd)
                        ' Fill opens the closed connection and closes it again when done.
                        Adaptador.Fill(Tabla)
                    End Using
                    Return Tabla
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, such as connecting, a timeout or an SQL error, is written to the
            ' console and thrown again as a plain Exception with only this prefixed message, so
            ' the original exception type is lost.
            Dim Msg As String = String.Format("CLS_ManifiestoDAL.CalculaManifiesto: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try

    End Function
End Class
End Namespace
