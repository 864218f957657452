' Entidades del satélite Facturak que ReciboNETCore arma para timbrar un recibo de nómina (NominaBLL.GetOperationInfo,
' TimbreNominaBAL): la operación (el comprobante por emitir) con su receptor, sucursal y conceptos, y lo que Facturak
' guarda de cada serie, certificado, tipo de comprobante y control de folios.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak

    ''' <summary>Una operación por facturar: encabezado, receptor, lugar de expedición y conceptos.</summary>
    Public Class CLS_OperacionInfo
        Public Property Id As Integer
        Public Property FechaFactura As Date
        Public Property InvoiceDate As Date
        Public Property FormaPago As String = ""
        Public Property CondicionesPago As String = ""
        Public Property MetodoPago As String = ""
        Public Property NumeroControl As String = ""
        Public Property MotivoDescuento As String = ""
        Public Property Moneda As String = "MXN"
        Public Property Paridad As Decimal = 1
        Public Property NumeroOrden As String = "0"
        Public Property NumeroRemision As String = "0"
        Public Property ExportacionSAT As String = "01"
        ''' <summary>Serie con que se timbra; FolioNumber 0 toma el siguiente folio de la serie.</summary>
        Public Property FolioSerie As String = ""
        Public Property FolioNumber As Integer
        Public Property TipoComprobante As New CLS_TipoComprobanteInfo
        Public Property Receptor As New CLS_ClienteInfo
        Public Property Sucursal As CLS_SurcursalInfo
        Public Property ExpedidoEn As CLS_SurcursalInfo
        ''' <summary>A quién se entrega el comprobante (vacío: al receptor).</summary>
        Public Property EntregarA As String = ""
        Public Property Subtotal As Decimal
        Public Property DescuentoImporte As Decimal
        Public Property TasaIva As Decimal
        Public Property TotalIva As Decimal
        Public Property TotalImporte As Decimal
        Public Property TipoRelacionCFDIRelacionado As String
        ''' <summary>UUID de los CFDI relacionados, separados por coma.</summary>
        Public Property UUIDCFDIRelacionado As String
        Public Property Impresiones As Integer
        Public Property IsEspecial As Boolean
        Public Property Detalle As New List(Of CLS_OperacionDetalleInfo)
    End Class

    ''' <summary>Un concepto de la operación.</summary>
    Public Class CLS_OperacionDetalleInfo
        Public Property Cantidad As Decimal
        Public Property Unidades As String
        Public Property Importe As Decimal
        Public Property Identificacion As String
        Public Property Descripcion As String
        Public Property ValorUnitario As Decimal
        Public Property ObjetoImp As String
        Public Property ClaveProdServ As String
        Public Property ClaveUnidad As String
    End Class

    ''' <summary>El receptor del comprobante.</summary>
    Public Class CLS_ClienteInfo
        Public Property Rfc As String = ""
        Public Property RazonSocial As String = ""
        Public Property Email As String = ""
        Public Property RegimenFiscalReceptor As String = ""
        Public Property UsoCFDI As String = ""
        Public Property DomicilioFical As New CLS_DomicilioInfo
    End Class

    Public Class CLS_DomicilioInfo
        Public Property Calle As String = ""
        Public Property noExterior As String = ""
        Public Property noInterior As String = ""
        Public Property Colonia As String = ""
        Public Property Localidad As String = ""
        Public Property Referencia As String = ""
        Public Property Municipio As String = ""
        Public Property Estado As String = ""
        Public Property Pais As String = ""
        Public Property CodigoPostal As String = ""
    End Class

    ''' <summary>Una sucursal (lugar de expedición) del emisor, libro eFact_Sucursales.</summary>
    Public Class CLS_SurcursalInfo
        Public Property Id As Integer
        Public Property Nombre As String = ""
        Public Property Serie As String = ""
        Public Property Domicilio As New CLS_DomicilioInfo
        Public ReadOnly Property CodigoPostal As String
            Get
                Return Domicilio.CodigoPostal
            End Get
        End Property
    End Class

    ''' <summary>Un tipo de comprobante (libro eFact_OperType): clave (R recibo de nómina, ...) y descripción.</summary>
    Public Class CLS_TipoComprobanteInfo
        Public Property Id As Integer
        Public Property Clave As String = ""
        Public Property Descripcion As String = ""
        Public Property ReportName As String = ""
        ''' <summary>Libro donde quedan los comprobantes de este tipo.</summary>
        Public Property BookId As Integer
    End Class

    ''' <summary>Una serie de folios (libro eFact_Series) y el libro de comprobantes donde quedan sus CFDI.</summary>
    Public Class CLS_SerieInfo
        Public Property Id As Integer
        Public Property Serie As String = ""
        Public Property Rfc As String = ""
        Public Property FirstFolio As Integer
        Public Property LastFolio As Integer
        Public Property NextFolio As Integer
        Public Property ApprovalNumber As Integer
        Public Property ApprovalYear As Integer
        Public Property SerialKey As String = ""
        ''' <summary>Tipo de comprobante (Id en eFact_OperType).</summary>
        Public Property OperationType As Integer
        ''' <summary>Clave del libro de comprobantes (eFact_Cfds).</summary>
        Public Property BookId As Integer
    End Class

    ''' <summary>Un certificado de sello digital (libro eFact_Certificados): Data el certificado, KeyData la llave (PKCS#12).</summary>
    Public Class CLS_CertificadoInfo
        Public Property Id As Integer
        Public Property SerialNumber As String = ""
        Public Property Data As Byte()
        Public Property KeyData As Byte()
        Public Property ValidFrom As Date
        Public Property ValidTo As Date
        Public Property Active As Boolean
        Public Property PrivateKeyLength As Integer
        ''' <summary>El archivo de la llave que RestoreCertificadoFileFromDb escribió.</summary>
        Public Property ResultKeyFile As String = ""
    End Class

    ''' <summary>Los folios comprados al PAC y los ya consumidos (libro eFact_FoliosControl).</summary>
    Public Class CLS_FoliosControlInfo
        Public Property Id As Integer
        Public Property FoliosComprados As Integer
        Public Property FolioConsumidos As Integer
    End Class

End Namespace
