' Comprobante fiscal digital CFDI 3.3 del SAT (espacio de nombres http://www.sat.gob.mx/cfd/3), según la
' especificación pública del SAT: sólo los atributos y nodos que leen los llamadores del suite (GarreVel
' CLS_ImportNomiva_BAL y CLS_ReciboBAL.CreateNomina12Object3_3_List); XmlSerializer salta los demás.
Namespace EntityObjects.cfdv3_3

    ''' <summary>Nodo raíz cfdi:Comprobante.</summary>
    <XmlRoot("Comprobante", [Namespace]:=Comprobante.Namespace33), XmlType([Namespace]:=Comprobante.Namespace33)>
    Public Class Comprobante
        ''' <summary>Espacio de nombres de CFDI 3.3 del SAT.</summary>
        Public Const Namespace33 As String = "http://www.sat.gob.mx/cfd/3"

        Private Shared ReadOnly m_Serializer As New XmlSerializer(GetType(Comprobante))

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

        <XmlElement("CfdiRelacionados")> Public Property CfdiRelacionados As ComprobanteCfdiRelacionados
        <XmlElement("Emisor")> Public Property Emisor As ComprobanteEmisor
        <XmlElement("Receptor")> Public Property Receptor As ComprobanteReceptor
        <XmlArray("Conceptos"), XmlArrayItem("Concepto")> Public Property Conceptos As ComprobanteConcepto()
        ''' <summary>En CFDI 3.3 el nodo Complemento puede repetirse: uno por nodo.</summary>
        <XmlElement("Complemento")> Public Property Complemento As ComprobanteComplemento()

        ''' <summary>Comprobante del texto XML dado.</summary>
        Public Shared Function Deserialize(ByVal Xml As String) As Comprobante
            Using Lector As New StringReader(Xml)
                Return CType(m_Serializer.Deserialize(Lector), Comprobante)
            End Using
        End Function

        ''' <summary>Comprobante del archivo XML dado (la codificación la declara el propio XML).</summary>
        Public Shared Function LoadFromFile(ByVal FileName As String) As Comprobante
            Using Flujo As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Return CType(m_Serializer.Deserialize(Flujo), Comprobante)
            End Using
        End Function
    End Class

    ''' <summary>Nodo cfdi:CfdiRelacionados: el tipo de relación y los UUID relacionados.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace33)>
    Public Class ComprobanteCfdiRelacionados
        <XmlAttribute> Public Property TipoRelacion As String
        <XmlElement("CfdiRelacionado")> Public Property CfdiRelacionado As ComprobanteCfdiRelacionadosCfdiRelacionado()
    End Class

    ''' <summary>Nodo cfdi:CfdiRelacionado.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace33)>
    Public Class ComprobanteCfdiRelacionadosCfdiRelacionado
        <XmlAttribute> Public Property UUID As String
    End Class

    ''' <summary>Nodo cfdi:Emisor.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace33)>
    Public Class ComprobanteEmisor
        <XmlAttribute> Public Property Rfc As String
        <XmlAttribute> Public Property Nombre As String
        <XmlAttribute> Public Property RegimenFiscal As String
    End Class

    ''' <summary>Nodo cfdi:Receptor.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace33)>
    Public Class ComprobanteReceptor
        <XmlAttribute> Public Property Rfc As String
        <XmlAttribute> Public Property Nombre As String
        <XmlAttribute> Public Property UsoCFDI As String
    End Class

    ''' <summary>Nodo cfdi:Concepto.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace33)>
    Public Class ComprobanteConcepto
        <XmlAttribute> Public Property ClaveProdServ As String
        <XmlAttribute> Public Property Cantidad As Decimal
        <XmlAttribute> Public Property ClaveUnidad As String
        <XmlAttribute> Public Property Descripcion As String
        <XmlAttribute> Public Property ValorUnitario As Decimal
        <XmlAttribute> Public Property Importe As Decimal
    End Class

    ''' <summary>Nodo cfdi:Complemento: los complementos (timbre, nómina, ...) tal como vienen, uno por elemento.</summary>
    <XmlType([Namespace]:=Comprobante.Namespace33)>
    Public Class ComprobanteComplemento
        <XmlAnyElement> Public Property Any As XmlElement()
    End Class

End Namespace
