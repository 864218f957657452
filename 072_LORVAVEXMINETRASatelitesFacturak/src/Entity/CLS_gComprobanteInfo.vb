' Stand-in: Facturak's CLS_gComprobanteInfo (LORVAVEX.MINETRA.Satelites.Facturak.Entity).
' Only the fields 014's CLS_ImportarXMLEspiritDAL reads: the CFDI's emisor, receptor and timbre.
Namespace Entity
    ''' <summary>
    ''' Datos generales de un CFDI (comprobante timbrado): emisor con su domicilio, receptor, serie/folio,
    ''' total y el timbre (UUID, fecha de timbrado). Un String sin asignar queda en Nothing.
    ''' </summary>
    Public Class CLS_gComprobanteInfo

        Public Property Serie As String
        Public Property Folio As String
        Public Property Total As Decimal
        Public Property UUID As String
        Public Property FechaTimbrado As Date

        Public Property EmisorRFC As String
        Public Property EmisorRazonSocial As String
        Public Property EmisorCalle As String
        Public Property EmisorNoExterior As String
        Public Property EmisorColonia As String
        Public Property EmisorMunicipio As String
        Public Property EmisorEstado As String
        Public Property EmisorCodigoPostal As String

        Public Property ReceptorRFC As String
        Public Property ReceptorRazonSocial As String

    End Class
End Namespace
