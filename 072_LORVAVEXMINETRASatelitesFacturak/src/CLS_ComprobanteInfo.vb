' Stand-in del satélite Facturak (LORVAVEX.MINETRA.Satelites.Facturak), que el primer commit no trae: sólo lo que
' ReciboNETCore llama de él.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak
    ''' <summary>
    ''' Un comprobante (CFDI) de Facturak: su número de documento en el libro de comprobantes y el libro
    ''' (eFact_Cfds...) en el que está.
    ''' </summary>
    Public Class CLS_ComprobanteInfo
        Public Property Id As Integer
        Public Property ComprobanteBookId As Integer
    End Class
End Namespace
