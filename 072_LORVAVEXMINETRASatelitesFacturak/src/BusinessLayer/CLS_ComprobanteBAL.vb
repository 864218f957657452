' Los comprobantes de Facturak: su libro (uno por tipo de comprobante) y su alta y lectura.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataLayer

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
    ''' <summary>
    ''' Comprobantes de Facturak. Cada libro de comprobantes guarda sus encabezados en DBENC&lt;clave del libro&gt;
    ''' (como los lee CLS_ReciboDAL.GetIdBookandIdComprobantesRecibos).
    ''' </summary>
    Public Class CLS_ComprobanteBAL

        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Un libro de comprobantes (sus tablas son DBENC&lt;clave&gt;): los datos del CFDI emitido y su XML timbrado, y su
        ''' estado ante el SAT (cancelado, cuándo y la última consulta) que leen GarreVel y los reportes de ReciboNET.</summary>
        Public Shared Function GetBookStructure(ByVal BookName As String, ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, "", "", "1.0.0.0", New String(,) {
                {"Version", "TEXTO", "E"}, {"FolioSeries", "TEXTO", "E"}, {"FolioNumber", "NUMERO", "E"}, {"InvoiceDate", "FECHA", "E"}, {"UUID", "TEXTO", "E"},
                {"FechaTimbrado", "FECHA", "E"}, {"PSECFDI", "NUMERO", "E"}, {"CertificateSerialNumber", "TEXTO", "E"}, {"DigitalSeal", "TEXTO", "E"},
                {"OriginalString", "TEXTO", "E"}, {"CFDXML", "TEXTO", "E"}, {"EmisorRFC", "TEXTO", "E"}, {"EmisorName", "TEXTO", "E"}, {"ReceptorRfc", "TEXTO", "E"},
                {"ReceptorName", "TEXTO", "E"}, {"Email", "TEXTO", "E"}, {"SubTotal", "NUMERO", "E"}, {"Iva", "NUMERO", "E"}, {"Total", "NUMERO", "E"}, {"Moneda", "TEXTO", "E"},
                {"Paridad", "NUMERO", "E"}, {"IsCancelled", "SINO", "E"}, {"IsSent", "SINO", "E"}, {"IsPaid", "SINO", "E"}, {"IsEspecial", "SINO", "E"}, {"Impresiones", "NUMERO", "E"},
                {"OperationType", "NUMERO", "E"}, {"OperationId", "NUMERO", "E"}, {"SerieId", "NUMERO", "E"}, {"NumeroControl", "TEXTO", "E"}, {"NumeroOrden", "TEXTO", "E"},
                {"NumeroRemision", "TEXTO", "E"}, {"IsCancelledSAT", "SINO", "E"}, {"CancelledOnSAT", "FECHA", "E"}, {"FechaActualizacionSAT", "FECHA", "E"}})
        End Function

        ''' <summary>
        ''' Guarda el comprobante en el libro de comprobantes de su tipo (OperationBookId) y deja en él su Id y su libro;
        ''' regresa el Id (0 si no se guardó). FechaCancelacion no se usa al dar de alta.
        ''' </summary>
        Public Function Save(ByVal Comprobante As CLS_ComprobanteInfo, ByVal FechaCancelacion As Date) As Integer
            Try
                Dim Libro As String = CStr(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(String.Format("SELECT DES_BLOQ FROM dbCONF_BLOQ WHERE CVE_BLOQ = {0}", Comprobante.OperationBookId), ConnectionString))
                If String.IsNullOrEmpty(Libro) Then Throw New Exception(String.Format("No existe el libro de comprobantes {0}.", Comprobante.OperationBookId))
                With Comprobante
                    .Id = New CLS_LibroFacturak(Libro, ConnectionString).Inserta(New Dictionary(Of String, Object) From {
                        {"Version", .Version}, {"FolioSeries", .FolioSeries}, {"FolioNumber", .FolioNumber}, {"InvoiceDate", .InvoiceDate}, {"UUID", .UUID},
                        {"FechaTimbrado", If(.FechaTimbrado = Date.MinValue, CObj(DBNull.Value), .FechaTimbrado)}, {"PSECFDI", .PSECFDI}, {"CertificateSerialNumber", .CertificateSerialNumber},
                        {"DigitalSeal", .DigitalSeal}, {"OriginalString", .OriginalString}, {"CFDXML", .CFDXML}, {"EmisorRFC", .EmisorRFC}, {"EmisorName", .EmisorName},
                        {"ReceptorRfc", .ReceptorRfc}, {"ReceptorName", .ReceptorName}, {"Email", .Email}, {"SubTotal", .SubTotal}, {"Iva", .Iva}, {"Total", .Total},
                        {"Moneda", .Moneda}, {"Paridad", .Paridad}, {"IsCancelled", If(.IsCancelled, 1, 0)}, {"IsSent", If(.IsSent, 1, 0)}, {"IsPaid", If(.IsPaid, 1, 0)},
                        {"IsEspecial", If(.IsEspecial, 1, 0)}, {"Impresiones", .Impresiones}, {"OperationType", .OperationType}, {"OperationId", .OperationId}, {"SerieId", .SerieId},
                        {"NumeroControl", .NumeroControl}, {"NumeroOrden", .NumeroOrden}, {"NumeroRemision", .NumeroRemision}, {"IsCancelledSAT", 0}})
                    .ComprobanteBookId = .OperationBookId
                    Return .Id
                End With
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_ComprobanteBAL.Save: {0}", ex.Message))
            End Try
        End Function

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
