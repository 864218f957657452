' El comprobante (CFDI) que Facturak guarda en su libro de comprobantes (eFact_Cfds): lo que ReciboNETCore lee
' (Id y libro) y lo que su timbrado llena (TimbreNominaBAL) antes de CLS_ComprobanteBAL.Save.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak
    ''' <summary>
    ''' Un comprobante (CFDI) de Facturak: su número de documento en el libro de comprobantes y el libro
    ''' (eFact_Cfds...) en el que está, con su XML timbrado y los datos de su emisión.
    ''' </summary>
    Public Class CLS_ComprobanteInfo
        Public Property Id As Integer
        Public Property ComprobanteBookId As Integer
        Public Property Version As String = ""
        Public Property FolioSeries As String = ""
        Public Property FolioNumber As Integer
        Public Property FolioApprovalNumber As Integer
        Public Property FolioApprovalYear As Integer
        Public Property InvoiceDate As Date
        Public Property CertificateSerialNumber As String = ""
        Public Property DigitalSeal As String = ""
        Public Property OriginalString As String = ""
        Public Property CFDXML As String = ""
        Public Property UUID As String = ""
        Public Property FechaTimbrado As Date
        ''' <summary>PAC que timbró (0 Edicom, 1 Konesh, 2 Ecodex, 3 Solución Factible, ...).</summary>
        Public Property PSECFDI As Integer
        Public Property EmisorRFC As String = ""
        Public Property EmisorName As String = ""
        Public Property ReceptorRfc As String = ""
        Public Property ReceptorName As String = ""
        Public Property Email As String = ""
        Public Property SubTotal As Decimal
        Public Property Iva As Decimal
        Public Property Total As Decimal
        Public Property Moneda As String = ""
        Public Property Paridad As Decimal
        Public Property IsCancelled As Boolean
        Public Property IsSent As Boolean
        Public Property IsPaid As Boolean
        Public Property IsEspecial As Boolean
        Public Property Impresiones As Integer
        Public Property OperationType As Integer
        Public Property OperationBookId As Integer
        Public Property OperationId As Integer
        Public Property SerieId As Integer
        Public Property NumeroControl As String = ""
        Public Property NumeroOrden As String = ""
        Public Property NumeroRemision As String = ""
    End Class
End Namespace
