' Stand-in del satélite Facturak (LORVAVEX.MINETRA.Satelites.Facturak): su clase del
' CFDI 3.2 (esquema del SAT cfdv32.xsd, espacio http://www.sat.gob.mx/cfd/3), reducida a lo que ReciboNETCore lee.
Imports System.IO
Imports System.Xml.Serialization

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.cfdv3_2
    ''' <summary>Un comprobante fiscal digital 3.2 leído de su XML.</summary>
    <XmlRoot("Comprobante", [Namespace]:=Comprobante.EspacioCfd)>
    Public Class Comprobante
        ''' <summary>
        ''' Comprobante, ComprobanteEmisor, ComprobanteReceptor and t_Ubicacion all point their
        ''' XmlRoot or XmlType at this constant.
        ''' </summary>
        Friend Const EspacioCfd As String = "http://www.sat.gob.mx/cfd/3"

        ''' <summary>
        ''' The attribute names match the lower-case spelling in the XML, and XmlSerializer compares
        ''' them by case. Attributes not listed here are skipped.
        ''' </summary>
        <XmlAttribute("folio")> Public Property folio As String
        <XmlAttribute("formaDePago")> Public Property formaDePago As String
        <XmlAttribute("condicionesDePago")> Public Property condicionesDePago As String
        ''' <summary>
        ''' subTotal and total are Decimal, so a missing attribute leaves 0 and non-numeric text
        ''' makes Deserialize throw. TipoCambio is a String and accepts any text.
        ''' </summary>
        <XmlAttribute("subTotal")> Public Property subTotal As Decimal
        <XmlAttribute("TipoCambio")> Public Property TipoCambio As String
        <XmlAttribute("Moneda")> Public Property Moneda As String
        <XmlAttribute("total")> Public Property total As Decimal
        <XmlAttribute("metodoDePago")> Public Property metodoDePago As String
        <XmlElement("Emisor")> Public Property Emisor As ComprobanteEmisor
        <XmlElement("Receptor")> Public Property Receptor As ComprobanteReceptor

        ''' <summary>Lee el comprobante del archivo XML FileName.</summary>
        Public Shared Function LoadFromFile(ByVal FileName As String) As Comprobante
            ' StreamReader decodes the file as UTF-8 unless a byte-order mark says otherwise.
            Using Lector As New StreamReader(FileName)
                ' A new serializer is built on every call. A root other than Comprobante in this
                ' namespace makes Deserialize throw InvalidOperationException.
                Return CType(New XmlSerializer(GetType(Comprobante)).Deserialize(Lector), Comprobante)
            End Using
        End Function
    End Class

    <XmlType([Namespace]:=Comprobante.EspacioCfd)>
    Public Class ComprobanteEmisor
        <XmlAttribute("rfc")> Public Property rfc As String
    End Class

    <XmlType([Namespace]:=Comprobante.EspacioCfd)>
    Public Class ComprobanteReceptor
        <XmlAttribute("rfc")> Public Property rfc As String
        <XmlAttribute("nombre")> Public Property nombre As String
        ''' <summary>
        ''' A receptor with no Domicilio element leaves this property Nothing.
        ''' </summary>
        <XmlElement("Domicilio")> Public Property Domicilio As t_Ubicacion
    End Class

    ''' <summary>El domicilio del receptor (tipo t_Ubicacion del esquema).</summary>
    <XmlType([Namespace]:=Comprobante.EspacioCfd)>
    Public Class t_Ubicacion
        <XmlAttribute("calle")> Public Property calle As String
        <XmlAttribute("noExterior")> Public Property noExterior As String
        <XmlAttribute("noInterior")> Public Property noInterior As String
        <XmlAttribute("colonia")> Public Property colonia As String
        <XmlAttribute("localidad")> Public Property localidad As String
        <XmlAttribute("referencia")> Public Property referencia As String
        <XmlAttribute("estado")> Public Property estado As String
        <XmlAttribute("pais")> Public Property pais As String
        <XmlAttribute("codigoPostal")> Public Property codigoPostal As String
    End Class
End Namespace
