' Stand-in del satélite Facturak (LORVAVEX.MINETRA.Satelites.Facturak), que el primer commit no trae: sólo lo que
' ReciboNETCore llama de él.
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
    ''' <summary>
    ''' Comprobantes de Facturak. Cada libro de comprobantes guarda sus encabezados en DBENC&lt;clave del libro&gt;
    ''' (como los lee CLS_ReciboDAL.GetIdBookandIdComprobantesRecibos).
    ''' </summary>
    Public Class CLS_ComprobanteBAL

        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>El comprobante Id del libro ComprobanteBookId si existe y está vivo (NUM_DOC &gt; 0); si no, Nothing.</summary>
        Public Function GetComprobante(ByVal Comprobante As CLS_ComprobanteInfo) As CLS_ComprobanteInfo
            Try
                If Comprobante Is Nothing OrElse Comprobante.Id <= 0 OrElse Comprobante.ComprobanteBookId <= 0 Then Return Nothing
                Using Conexion As New SqlConnection(ConnectionString)
                    Using Comando As New SqlCommand(String.Format("SELECT COUNT(*) FROM DBENC{0} WHERE NUM_DOC = @Id", Comprobante.ComprobanteBookId), Conexion)
                        Comando.Parameters.AddWithValue("@Id", Comprobante.Id)
                        Conexion.Open()
                        If CInt(Comando.ExecuteScalar()) = 0 Then Return Nothing
                    End Using
                End Using
                Return New CLS_ComprobanteInfo With {.Id = Comprobante.Id, .ComprobanteBookId = Comprobante.ComprobanteBookId}
            Catch ex As Exception
                Throw New Exception(String.Format("GetComprobante: {0}", ex.Message))
            End Try
        End Function

    End Class
End Namespace
