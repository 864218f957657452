' Stand-in for CFDlibSerializer (outside CFDI 4.0 serializer): the classes of a CFDI 4.0 voucher, as in SAT's
' public CFDI 4.0 specification (namespace http://www.sat.gob.mx/cfd/4). Only the attributes and nodes the suite's
' callers read (054 CLS_ImportNomiva_BAL); XmlSerializer skips the others.
Namespace Entities.Cfd40

    ''' <summary>Nodo raíz cfdi:Comprobante.</summary>
    <XmlRoot("Comprobante", [Namespace]:=Comprobante.Namespace40), XmlType([Namespace]:=Comprobante.Namespace40)>
    Public Class Comprobante
        ''' <summary>Espacio de nombres de CFDI 4.0 del SAT.</summary>
        Public Const Namespace40 As String = "http://www.sat.gob.mx/cfd/4"

        <XmlAttribute> Public Property Version As String
        <XmlAttribute> Public Property Serie As String
        <XmlAttribute> Public Property Folio As String
        <XmlAttribute> Public Property Fecha As String
        <XmlAttribute> Public Property NoCertificado As String
        <XmlAttribute> Public Property Sello As String
        <XmlAttribute> Public Property SubTotal As Decimal
        <XmlAttribute> Public Property Descuento As Decimal
        <XmlAttribute> Public Property Moneda As String
        <XmlAttribute> Public Property TipoCambio As Decimal
        <XmlAttribute> Public Property Total As Decimal
        <XmlAttribute> Public Property TipoDeComprobante As String
        <XmlAttribute> Public Property MetodoPago As String
        <XmlAttribute> Public Property LugarExpedicion As String

        <XmlElement("Emisor")> Public Property Emisor As ComprobanteEmisor
        <XmlElement("Receptor")> Public Property Receptor As ComprobanteReceptor
        <XmlArray("Conceptos"), XmlArrayItem("Concepto")> Public Property Conceptos As ComprobanteConcepto()
        <XmlElement("Complemento")> Public Property Complemento As ComprobanteComplemento
    End Class

    ''' <summary>Nodo cfdi:Emisor.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace40)>
    Public Class ComprobanteEmisor
        <XmlAttribute> Public Property Rfc As String
        <XmlAttribute> Public Property Nombre As String
        <XmlAttribute> Public Property RegimenFiscal As String
    End Class

    ''' <summary>Nodo cfdi:Receptor.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace40)>
    Public Class ComprobanteReceptor
        <XmlAttribute> Public Property Rfc As String
        <XmlAttribute> Public Property Nombre As String
        <XmlAttribute> Public Property UsoCFDI As String
    End Class

    ''' <summary>Nodo cfdi:Concepto.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace40)>
    Public Class ComprobanteConcepto
        <XmlAttribute> Public Property ClaveProdServ As String
        <XmlAttribute> Public Property Cantidad As Decimal
        <XmlAttribute> Public Property ClaveUnidad As String
        <XmlAttribute> Public Property Descripcion As String
        <XmlAttribute> Public Property ValorUnitario As Decimal
        <XmlAttribute> Public Property Importe As Decimal
    End Class

    ''' <summary>Nodo cfdi:Complemento: los complementos (timbre, nómina, ...) tal como vienen, uno por elemento.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace40)>
    Public Class ComprobanteComplemento
        <XmlAnyElement> Public Property Any As XmlElement()
    End Class

End Namespace
