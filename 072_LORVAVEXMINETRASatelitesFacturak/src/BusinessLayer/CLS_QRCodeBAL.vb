' Stand-in del satélite Facturak (LORVAVEX.MINETRA.Satelites.Facturak): sólo lo que
' ReciboNETCore llama de él.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
    ''' <summary>
    ''' Códigos QR de los comprobantes. Generar la imagen QR del CFDI es trabajo del Facturak real, que no está:
    ''' BuildAndInsertQRCode lo dice con una excepción en lugar de fingir que lo hizo.
    ''' </summary>
    Public Class CLS_QRCodeBAL

        Public Sub BuildAndInsertQRCode(ByVal Comprobante As CLS_ComprobanteInfo)
            Throw New NotSupportedException(String.Format("BuildAndInsertQRCode: el código QR del comprobante {0} (libro {1}) lo genera Facturak, que no está instalado.", Comprobante.Id, Comprobante.ComprobanteBookId))
        End Sub

    End Class
End Namespace
