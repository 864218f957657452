' Only checks that the root is a Comprobante with a non-empty Sello and NoCertificado and no
' timbre yet. Unlike a real PAC, it does not verify the seal against the certificate, does not
' validate the schema, RFC or amounts, and asks for no credentials.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

' Stand-in del servicio de timbrado de un PAC: recibe el CFDI sellado (POST /timbrar, el XML en el cuerpo) y lo
' regresa con su tfd:TimbreFiscalDigital 1.1 dentro de cfdi:Complemento: UUID nuevo y FechaTimbrado de la hora de la
' llamada; SelloCFD es el Sello del comprobante y SelloSAT un resumen SHA-256 (no hay llave del SAT). Rechaza (400)
' lo que no es un comprobante sellado, y lo ya timbrado.
Public Module Program

    Private Const NsTfd As String = "http://www.sat.gob.mx/TimbreFiscalDigital"
    Private Const NsXsi As String = "http://www.w3.org/2001/XMLSchema-instance"

    Public Sub Main(ByVal Args As String())
        Dim Puerto As Integer = If(Args.Length > 0, Integer.Parse(Args(0), CultureInfo.InvariantCulture), 14500)
        Dim Servidor As New HttpListener
        Servidor.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", Puerto))
        Servidor.Start()
        Console.WriteLine("PAC stand-in en http://127.0.0.1:{0}/timbrar", Puerto)
        Do
            Dim Llamada As HttpListenerContext = Servidor.GetContext()
            Try
                Atiende(Llamada)
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
            End Try
        Loop
    End Sub

    Private Sub Atiende(ByVal Llamada As HttpListenerContext)
        Dim Estado As Integer = 200
        Dim Respuesta As String
        Try
            If Llamada.Request.HttpMethod <> "POST" OrElse Not Llamada.Request.Url.AbsolutePath.TrimEnd("/"c).EndsWith("/timbrar") Then
                Throw New InvalidOperationException("Sólo POST /timbrar.")
            End If
            Dim Xml As String
            Using Lector As New StreamReader(Llamada.Request.InputStream, Encoding.UTF8)
                Xml = Lector.ReadToEnd()
            End Using
            Respuesta = Timbra(Xml)
        Catch ex As Exception
            Estado = 400
            Respuesta = ex.Message
        End Try
        Console.WriteLine("{0:HH:mm:ss} timbrar {1}", Date.Now, Estado)
        Dim Bytes As Byte() = Encoding.UTF8.GetBytes(Respuesta)
        Llamada.Response.StatusCode = Estado
        Llamada.Response.ContentType = If(Estado = 200, "application/xml; charset=utf-8", "text/plain; charset=utf-8")
        Llamada.Response.ContentLength64 = Bytes.Length
        Llamada.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
        Llamada.Response.Close()
    End Sub

    ''' <summary>El comprobante con su timbre.</summary>
    Public Function Timbra(ByVal Xml As String) As String
        Dim Doc As New XmlDocument With {.PreserveWhitespace = True}
        Doc.LoadXml(Xml)
        Dim Raiz As XmlElement = Doc.DocumentElement
        If Raiz.LocalName <> "Comprobante" Then Throw New InvalidOperationException("No es un CFDI (falta cfdi:Comprobante).")
        Dim Sello As String = Raiz.GetAttribute("Sello")
        If String.IsNullOrEmpty(Sello) OrElse String.IsNullOrEmpty(Raiz.GetAttribute("NoCertificado")) Then Throw New InvalidOperationException("El comprobante no está sellado.")
        If Doc.GetElementsByTagName("TimbreFiscalDigital", NsTfd).Count > 0 Then Throw New InvalidOperationException("El comprobante ya está timbrado.")
        Dim Complemento As XmlElement = Nothing
        For Each Nodo As XmlNode In Raiz.ChildNodes
            If Nodo.LocalName = "Complemento" Then Complemento = CType(Nodo, XmlElement)
        Next
        If Complemento Is Nothing Then Complemento = CType(Raiz.AppendChild(Doc.CreateElement(Raiz.Prefix, "Complemento", Raiz.NamespaceURI)), XmlElement)
        Dim Uuid As String = Guid.NewGuid().ToString().ToUpperInvariant()
        Dim Fecha As String = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
        Dim Tfd As XmlElement = Doc.CreateElement("tfd", "TimbreFiscalDigital", NsTfd)
        Tfd.SetAttribute("xmlns:xsi", NsXsi)
        Tfd.SetAttribute("schemaLocation", NsXsi, NsTfd & " http://www.sat.gob.mx/sitio_internet/cfd/TimbreFiscalDigital/TimbreFiscalDigitalv11.xsd")
        Tfd.SetAttribute("Version", "1.1")
        Tfd.SetAttribute("UUID", Uuid)
        Tfd.SetAttribute("FechaTimbrado", Fecha)
        ' Every stamp carries the same RfcProvCertif and NoCertificadoSAT, where a real PAC writes
        ' its own RFC and the number of the SAT certificate that sealed the timbre.
        Tfd.SetAttribute("RfcProvCertif", "AAA010101AAA")
        Tfd.SetAttribute("SelloCFD", Sello)
        Tfd.SetAttribute("NoCertificadoSAT", "00001000000000000001")
        Using Resumen As SHA256 = SHA256.Create()
            Tfd.SetAttribute("SelloSAT", Convert.ToBase64String(Resumen.ComputeHash(Encoding.UTF8.GetBytes(String.Join("|", "1.1", Uuid, Fecha, Sello)))))
        End Using
        Complemento.AppendChild(Tfd)
        Using Salida As New StringWriter(CultureInfo.InvariantCulture)
            Using Escritor As XmlWriter = XmlWriter.Create(Salida, New XmlWriterSettings With {.OmitXmlDeclaration = True})
                Doc.DocumentElement.WriteTo(Escritor)
            End Using
            Return "<?xml version=""1.0"" encoding=""UTF-8""?>" & Salida.ToString()
        End Using
    End Function

End Module
