' Stand-in for CFDLib (outside CFDI library): the entities its callers hand to CFD40.GeneraFacturaEx and get back
' from it and from the PAC stamping (ReciboNETCore's TimbreNominaBAL), and the CFDI 4.0 voucher model
' (http://www.sat.gob.mx/cfd/4) as CFDLib.Entities.Cfd40 names it. Only the members those callers fill or read.
Namespace CFDLib.Entities

    ''' <summary>Cómo se arma y sella el comprobante, y el proxy y las cuentas de los PAC.</summary>
    Public Class ConfiguracionEntity
        Public Property CantidadDecimalesEnCFD As Integer = 2
        Public Property HideExchangeRate As Boolean
        Public Property SellarComprobante As Boolean = True
        Public Property IdIntegrator As String
        Public Property Konesh_token As String
        Public Property Konesh_cuenta As String
        Public Property Konesh_usuario As String
        Public Property Konesh_password As String
        Public Property IsProxy As Boolean
        Public Property ProxyServer As String
        Public Property ProxyPort As Integer
        Public Property ProxyUser As String
        Public Property ProxyPassword As String
        Public Property UsuarioPAC As String
        Public Property PasswordPAC As String
    End Class

    ''' <summary>El certificado de sello digital (CSD) del emisor: Data es el certificado (DER).</summary>
    Public Class CertificadoEntity
        Public Property Active As Boolean
        Public Property Data As Byte()
        Public Property SerialNumber As String
        Public Property ValidFrom As Date
        Public Property ValidTo As Date
        Public Property PrivateKeyLength As Integer
    End Class

    ''' <summary>La serie y el folio con que sale el comprobante.</summary>
    Public Class FoliosEntity
        Public Property ApprovalNumber As Integer
        Public Property ApprovalYear As Integer
        Public Property FirstFolio As Integer
        Public Property LastFolio As Integer
        Public Property NextFolio As Integer
        Public Property Rfc As String
        Public Property SerialKey As String
        Public Property Serie As String
    End Class

    ''' <summary>El comprobante sellado (y, después del PAC, timbrado): su XML, sello y cadena original.</summary>
    Public Class CfdEntity
        Public Property Version As String
        Public Property Serie As String
        Public Property Folio As Integer
        Public Property Fecha As Date
        Public Property NoCertificado As String
        Public Property Sello As String
        Public Property CadenaOriginal As String
        Public Property CFDXML As String
        Public Property ApprovalNumber As Integer
        Public Property ApprovalYear As Integer
        ''' <summary>Nothing hasta que el PAC timbra.</summary>
        Public Property TimbreFiscalDigital As TimbreFiscalDigitalEntity
    End Class

    ''' <summary>Nodo tfd:TimbreFiscalDigital que agrega el PAC.</summary>
    Public Class TimbreFiscalDigitalEntity
        Public Property Version As String
        Public Property UUID As String
        Public Property FechaTimbrado As Date
        Public Property RfcProvCertif As String
        Public Property SelloCFD As String
        Public Property NoCertificadoSAT As String
        Public Property SelloSAT As String
    End Class

End Namespace

Namespace CFDLib.Entities.Cfd40

    ''' <summary>Nodo cfdi:Comprobante de CFDI 4.0.</summary>
    Public Class Comprobante
        Public Property Version As String = "4.0"
        Public Property Serie As String
        Public Property Folio As String
        Public Property Fecha As Date
        Public Property FormaPago As String
        Public Property SubTotal As Decimal
        Public Property Descuento As Decimal
        Public Property Moneda As String
        Public Property Total As Decimal
        Public Property TipoDeComprobante As String
        Public Property ExportacionSAT As String
        Public Property MetodoPago As String
        Public Property LugarExpedicion As String
        Public Property CfdiRelacionados As CfdiRelacionados
        Public Property Emisor As Emisor
        Public Property Receptor As Receptor
        Public Property Conceptos As Conceptos
        Public Property Complemento As Complemento
    End Class

    ''' <summary>Nodo cfdi:CfdiRelacionados (sólo se escribe si trae TipoRelacion y UUID).</summary>
    Public Class CfdiRelacionados
        Public Property TipoRelacion As String
        Public Property CfdiRelacionado As List(Of CfdiRelacionado)
    End Class

    Public Class CfdiRelacionado
        Public Property UUID As String
    End Class

    Public Class Emisor
        Public Property Rfc As String
        Public Property Nombre As String
        Public Property RegimenFiscal As String
    End Class

    Public Class Receptor
        Public Property Rfc As String
        Public Property Nombre As String
        Public Property DomicilioFiscalReceptor As String
        Public Property RegimenFiscalReceptor As String
        Public Property UsoCFDI As String
    End Class

    Public Class Conceptos
        Public Property Concepto As List(Of Concepto)
    End Class

    Public Class Concepto
        Public Property ClaveProdServ As String
        Public Property Cantidad As Decimal
        Public Property ClaveUnidad As String
        Public Property Descripcion As String
        Public Property ValorUnitario As Decimal
        Public Property Importe As Decimal
        Public Property Descuento As Decimal
        Public Property ObjetoImpuesto As String
    End Class

    ''' <summary>Nodo cfdi:Complemento: los complementos de nómina 1.2 del comprobante.</summary>
    Public Class Complemento
        Public Property NominaEntity12 As List(Of Complementos.Nomina12.NominaEntity)
    End Class

End Namespace

Namespace CFDLib.PacService

    ''' <summary>La cuenta con que se entra al servicio de timbrado de un PAC.</summary>
    Public Class CLS_Credentials_Info
        Public Property Username As String
        Public Property Password As String
    End Class

End Namespace
