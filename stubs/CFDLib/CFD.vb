' CFD40.GeneraFacturaEx must run first: it sets Serie and Folio from the FoliosEntity, builds the
' tree with Escribe and EscribeNomina, takes the cadena original before Sello exists, signs it and
' returns the CfdEntity whose CFDXML is all that Timbra needs. Every CertifyInvoiceWith method
' hands only that entity, the user and the password to Timbra, which swaps CFDXML for the PAC's
' reply. m_Decimales is instance state changed only by a positive configured count, so with 3 an
' amount of 10.0005 is written 10.001, and a later call without configuration keeps 3. Empty text
' and optional zero amounts are left out of both the XML and the cadena.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports CFDLib.Entities
Imports CFDLib.Entities.Complementos.Nomina12

' Stand-in for CFDLib (outside CFDI library): the classes that build a CFDI, seal it and have a PAC stamp it.
' CFD40 does the work for CFDI 4.0 with the payroll complement 1.2: it writes the XML from Entities.Cfd40, builds
' the original string (the values of the attributes in document order, as SAT's XSLT does for the nodes written here),
' seals it with RSA-SHA256 with the issuer's key (a PKCS#12 file without password) and asks the PAC to stamp it.
' The PAC is the stand-in of stubs/PAC (its address in LORVAVEX_PAC, by default http://127.0.0.1:14500/): every
' CertifyInvoiceWith<PAC> posts the sealed XML to it and takes back the XML with its tfd:TimbreFiscalDigital.
' CFD, CFD3 and CFD33 (CFDI 2.x, 3.2 and 3.3, which SAT no longer accepts) answer that they are not supported.
Namespace CFDLib

    ''' <summary>CFD 2.x: ya no se emite.</summary>
    Public Class CFD
        Public Overridable Function GeneraFacturaEx(ByVal Certificado As CertificadoEntity, ByVal Folios As FoliosEntity, ByVal Comprobante As Object,
                                                    ByVal ArchivoLlave As String, ByVal ArchivoCfd As String, ByVal Configuracion As ConfiguracionEntity,
                                                    Optional ByVal Produccion As Boolean = False) As CfdEntity
            Throw New NotSupportedException(String.Format("{0}: el SAT sólo recibe CFDI 4.0; configure la versión CFD40.", [GetType]().Name))
        End Function
    End Class

    ''' <summary>CFDI 3.0 / 3.2: ya no se emite.</summary>
    Public Class CFD3
        Inherits CFD
    End Class

    ''' <summary>CFDI 3.3: ya no se emite.</summary>
    Public Class CFD33
        Inherits CFD
    End Class

    ''' <summary>CFDI 4.0 con complemento de nómina 1.2: arma, sella y timbra.</summary>
    Public Class CFD40
        Inherits CFD

        Public Const NsCfdi As String = "http://www.sat.gob.mx/cfd/4"
        Public Const NsNomina As String = "http://www.sat.gob.mx/nomina12"
        Public Const NsTfd As String = "http://www.sat.gob.mx/TimbreFiscalDigital"
        Private Const NsXsi As String = "http://www.w3.org/2001/XMLSchema-instance"

        Private m_Decimales As Integer = 2

        ''' <summary>
        ''' Arma el XML del comprobante (Entities.Cfd40.Comprobante) con la serie y el folio dados, lo sella con la llave
        ''' del archivo ArchivoLlave (PKCS#12) y lo escribe en ArchivoCfd.
        ''' </summary>
        Public Overrides Function GeneraFacturaEx(ByVal Certificado As CertificadoEntity, ByVal Folios As FoliosEntity, ByVal Comprobante As Object,
                                                  ByVal ArchivoLlave As String, ByVal ArchivoCfd As String, ByVal Configuracion As ConfiguracionEntity,
                                                  Optional ByVal Produccion As Boolean = False) As CfdEntity
            Dim Cfdi As Entities.Cfd40.Comprobante = TryCast(Comprobante, Entities.Cfd40.Comprobante)
            If Cfdi Is Nothing Then Throw New ArgumentException("CFD40.GeneraFacturaEx: el comprobante no es CFDI 4.0.")
            If Certificado Is Nothing OrElse Certificado.Data Is Nothing Then Throw New ArgumentException("CFD40.GeneraFacturaEx: falta el certificado.")
            If Configuracion IsNot Nothing AndAlso Configuracion.CantidadDecimalesEnCFD > 0 Then m_Decimales = Configuracion.CantidadDecimalesEnCFD
            Cfdi.Serie = Folios.Serie
            Cfdi.Folio = Folios.NextFolio.ToString(CultureInfo.InvariantCulture)

            Dim Documento As XmlDocument = Escribe(Cfdi, Certificado)
            Dim Cadena As String = CadenaOriginal(Documento.DocumentElement)
            Dim Sello As String = String.Empty
            If Configuracion Is Nothing OrElse Configuracion.SellarComprobante Then
                Using Llave As New X509Certificate2(File.ReadAllBytes(ArchivoLlave), String.Empty, X509KeyStorageFlags.Exportable)
                    Dim Rsa As RSA = Llave.GetRSAPrivateKey()
                    Sello = Convert.ToBase64String(Rsa.SignData(Encoding.UTF8.GetBytes(Cadena), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))
                End Using
            End If
            Documento.DocumentElement.SetAttribute("Sello", Sello)
            Dim Xml As String = Texto(Documento)
            If Not String.IsNullOrEmpty(ArchivoCfd) Then File.WriteAllText(ArchivoCfd, Xml, New UTF8Encoding(False))
            Return New CfdEntity With {.Version = "4.0", .Serie = Cfdi.Serie, .Folio = Folios.NextFolio, .Fecha = Cfdi.Fecha,
                                       .NoCertificado = Certificado.SerialNumber, .Sello = Sello, .CadenaOriginal = Cadena, .CFDXML = Xml,
                                       .ApprovalNumber = Folios.ApprovalNumber, .ApprovalYear = Folios.ApprovalYear}
        End Function

        Public Function CertifyInvoiceWithEdicom(ByVal Comprobante As Object, ByVal Cfd As CfdEntity, ByVal Configuracion As ConfiguracionEntity, ByVal Usuario As String, ByVal Password As String, ByVal Produccion As Boolean, ByVal LicenseCode As String, ByVal ProjectCode As String) As CfdEntity
            Return Timbra(Cfd, Usuario, Password)
        End Function
        Public Function CertifyInvoiceWithEcodexEx(ByVal Comprobante As Object, ByVal Cfd As CfdEntity, ByVal Configuracion As ConfiguracionEntity, ByVal Usuario As String, ByVal Password As String, ByVal Produccion As Boolean, ByVal LicenseCode As String, ByVal ProjectCode As String) As CfdEntity
            Return Timbra(Cfd, Usuario, Password)
        End Function
        Public Function CertifyInvoiceWithKonesh(ByVal Comprobante As Object, ByVal Cfd As CfdEntity, ByVal Configuracion As ConfiguracionEntity, ByVal Usuario As String, ByVal Password As String, ByVal Produccion As Boolean, ByVal LicenseCode As String, ByVal ProjectCode As String) As CfdEntity
            Return Timbra(Cfd, Usuario, Password)
        End Function
        Public Function CertifyInvoiceWithSolucionFactible(ByVal Comprobante As Object, ByVal Cfd As CfdEntity, ByVal Configuracion As ConfiguracionEntity, ByVal Usuario As String, ByVal Password As String, ByVal Produccion As Boolean, ByVal LicenseCode As String, ByVal ProjectCode As String) As CfdEntity
            Return Timbra(Cfd, Usuario, Password)
        End Function
        Public Function CertifyInvoiceWithComercioDigitalHTML(ByVal Comprobante As Object, ByVal Cfd As CfdEntity, ByVal Configuracion As ConfiguracionEntity, ByVal Usuario As String, ByVal Password As String, ByVal Produccion As Boolean, ByVal LicenseCode As String, ByVal ProjectCode As String) As CfdEntity
            Return Timbra(Cfd, Usuario, Password)
        End Function
        Public Function CertifyInvoiceWithInvoiceOne(ByVal Comprobante As Object, ByVal Cfd As CfdEntity, ByVal Configuracion As ConfiguracionEntity, ByVal Usuario As String, ByVal Password As String, ByVal Produccion As Boolean, ByVal LicenseCode As String, ByVal ProjectCode As String) As CfdEntity
            Return Timbra(Cfd, Usuario, Password)
        End Function
        Public Function CertifyInvoiceWithFacturaInteligente(ByVal Comprobante As Object, ByVal Cfd As CfdEntity, ByVal Configuracion As ConfiguracionEntity, ByVal Usuario As String, ByVal Password As String, ByVal Produccion As Boolean, ByVal LicenseCode As String, ByVal ProjectCode As String) As CfdEntity
            Return Timbra(Cfd, Usuario, Password)
        End Function
        Public Function CertifyInvoiceWithFactureHoy(ByVal Comprobante As Object, ByVal Cfd As CfdEntity, ByVal Configuracion As ConfiguracionEntity, ByVal Usuario As String, ByVal Password As String, ByVal Produccion As Boolean, ByVal LicenseCode As String, ByVal ProjectCode As String) As CfdEntity
            Return Timbra(Cfd, Usuario, Password)
        End Function

        ''' <summary>Dirección del servicio de timbrado (el stand-in de stubs/PAC).</summary>
        Public Shared Function DireccionPAC() As String
            Dim Env As String = Environment.GetEnvironmentVariable("LORVAVEX_PAC")
            Return If(String.IsNullOrWhiteSpace(Env), "http://127.0.0.1:14500/", Env)
        End Function

        ''' <summary>Manda el XML sellado al PAC y toma su timbre: el XML timbrado queda en Cfd.CFDXML.</summary>
        Private Function Timbra(ByVal Cfd As CfdEntity, ByVal Usuario As String, ByVal Password As String) As CfdEntity
            If Cfd Is Nothing OrElse String.IsNullOrEmpty(Cfd.CFDXML) Then Throw New ArgumentException("Timbrado: no hay comprobante sellado.")
            Dim Respuesta As String
            Using Cliente As New WebClient With {.Encoding = Encoding.UTF8}
                Cliente.Headers(HttpRequestHeader.ContentType) = "application/xml; charset=utf-8"
                Cliente.Headers("X-Usuario") = If(Usuario, String.Empty)
                Cliente.Headers("X-Password") = If(Password, String.Empty)
                Try
                    Respuesta = Cliente.UploadString(DireccionPAC() & "timbrar", "POST", Cfd.CFDXML)
                Catch ex As WebException When ex.Response IsNot Nothing
                    Using Lector As New StreamReader(ex.Response.GetResponseStream())
                        Throw New Exception("El PAC rechazó el comprobante: " & Lector.ReadToEnd())
                    End Using
                End Try
            End Using
            Dim Timbrado As New XmlDocument With {.PreserveWhitespace = True}
            Timbrado.LoadXml(Respuesta)
            Dim Espacios As New XmlNamespaceManager(Timbrado.NameTable)
            Espacios.AddNamespace("tfd", NsTfd)
            Dim Tfd As XmlElement = CType(Timbrado.SelectSingleNode("//tfd:TimbreFiscalDigital", Espacios), XmlElement)
            If Tfd Is Nothing Then Throw New Exception("El PAC no regresó el timbre fiscal.")
            Cfd.TimbreFiscalDigital = New TimbreFiscalDigitalEntity With {
                .Version = Tfd.GetAttribute("Version"), .UUID = Tfd.GetAttribute("UUID"),
                .FechaTimbrado = Date.ParseExact(Tfd.GetAttribute("FechaTimbrado"), "yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture),
                .RfcProvCertif = Tfd.GetAttribute("RfcProvCertif"), .SelloCFD = Tfd.GetAttribute("SelloCFD"),
                .NoCertificadoSAT = Tfd.GetAttribute("NoCertificadoSAT"), .SelloSAT = Tfd.GetAttribute("SelloSAT")}
            Cfd.CFDXML = Respuesta
            Return Cfd
        End Function

        ''' <summary>La cadena original: "||" y los valores de los atributos en el orden del documento, separados por "|".</summary>
        Public Shared Function CadenaOriginal(ByVal Nodo As XmlElement) As String
            Dim Valores As New List(Of String)
            Recorre(Nodo, Valores)
            Return "||" & String.Join("|", Valores) & "||"
        End Function

        Private Shared Sub Recorre(ByVal Nodo As XmlElement, ByVal Valores As List(Of String))
            For Each Atributo As XmlAttribute In Nodo.Attributes
                If Atributo.Prefix = "xmlns" OrElse Atributo.Name = "xmlns" OrElse Atributo.NamespaceURI = NsXsi Then Continue For
                If Nodo.LocalName = "Comprobante" AndAlso (Atributo.Name = "Sello" OrElse Atributo.Name = "Certificado") Then Continue For
                Valores.Add(String.Join(" ", Atributo.Value.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)))
            Next
            For Each Hijo As XmlNode In Nodo.ChildNodes
                If TypeOf Hijo Is XmlElement Then Recorre(CType(Hijo, XmlElement), Valores)
            Next
        End Sub

        Private Shared Function Texto(ByVal Documento As XmlDocument) As String
            Dim Salida As New StringBuilder
            Using Escritor As XmlWriter = XmlWriter.Create(New StringWriterUtf8(Salida), New XmlWriterSettings With {.Indent = False, .Encoding = New UTF8Encoding(False)})
                Documento.Save(Escritor)
            End Using
            Return Salida.ToString()
        End Function

        ''' <summary>StringWriter que declara UTF-8 en el encabezado del XML.</summary>
        Private Class StringWriterUtf8
            Inherits StringWriter
            Public Sub New(ByVal Destino As StringBuilder)
                MyBase.New(Destino, CultureInfo.InvariantCulture)
            End Sub
            Public Overrides ReadOnly Property Encoding As Encoding
                Get
                    Return New UTF8Encoding(False)
                End Get
            End Property
        End Class

        ' ---- Escritura del XML (atributos en el orden del esquema del SAT) ----

        Private Function Escribe(ByVal Cfdi As Entities.Cfd40.Comprobante, ByVal Certificado As CertificadoEntity) As XmlDocument
            Dim Doc As New XmlDocument
            Doc.AppendChild(Doc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))
            Dim Raiz As XmlElement = Doc.CreateElement("cfdi", "Comprobante", NsCfdi)
            Doc.AppendChild(Raiz)
            Raiz.SetAttribute("xmlns:xsi", NsXsi)
            Raiz.SetAttribute("xmlns:nomina12", NsNomina)
            Raiz.SetAttribute("schemaLocation", NsXsi, NsCfdi & " http://www.sat.gob.mx/sitio_internet/cfd/4/cfdv40.xsd " & NsNomina & " http://www.sat.gob.mx/sitio_internet/cfd/nomina/nomina12.xsd")
            Atr(Raiz, "Version", "4.0")
            Atr(Raiz, "Serie", Cfdi.Serie)
            Atr(Raiz, "Folio", Cfdi.Folio)
            Atr(Raiz, "Fecha", Cfdi.Fecha.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture))
            Atr(Raiz, "FormaPago", Cfdi.FormaPago)
            Atr(Raiz, "NoCertificado", Certificado.SerialNumber)
            Atr(Raiz, "Certificado", Convert.ToBase64String(Certificado.Data))
            Imp(Raiz, "SubTotal", Cfdi.SubTotal, True)
            Imp(Raiz, "Descuento", Cfdi.Descuento, False)
            Atr(Raiz, "Moneda", Cfdi.Moneda)
            Imp(Raiz, "Total", Cfdi.Total, True)
            Atr(Raiz, "TipoDeComprobante", Cfdi.TipoDeComprobante)
            Atr(Raiz, "Exportacion", Cfdi.ExportacionSAT)
            Atr(Raiz, "MetodoPago", Cfdi.MetodoPago)
            Atr(Raiz, "LugarExpedicion", Cfdi.LugarExpedicion)
            If Cfdi.CfdiRelacionados IsNot Nothing AndAlso Not String.IsNullOrEmpty(Cfdi.CfdiRelacionados.TipoRelacion) AndAlso Cfdi.CfdiRelacionados.CfdiRelacionado IsNot Nothing Then
                Dim Relacionados As XmlElement = Hijo(Raiz, "cfdi", "CfdiRelacionados", NsCfdi)
                Atr(Relacionados, "TipoRelacion", Cfdi.CfdiRelacionados.TipoRelacion)
                For Each Relacionado In Cfdi.CfdiRelacionados.CfdiRelacionado
                    Atr(Hijo(Relacionados, "cfdi", "CfdiRelacionado", NsCfdi), "UUID", Relacionado.UUID)
                Next
            End If
            Dim Emisor As XmlElement = Hijo(Raiz, "cfdi", "Emisor", NsCfdi)
            Atr(Emisor, "Rfc", Cfdi.Emisor.Rfc)
            Atr(Emisor, "Nombre", Cfdi.Emisor.Nombre)
            Atr(Emisor, "RegimenFiscal", Cfdi.Emisor.RegimenFiscal)
            Dim Receptor As XmlElement = Hijo(Raiz, "cfdi", "Receptor", NsCfdi)
            Atr(Receptor, "Rfc", Cfdi.Receptor.Rfc)
            Atr(Receptor, "Nombre", Cfdi.Receptor.Nombre)
            Atr(Receptor, "DomicilioFiscalReceptor", Cfdi.Receptor.DomicilioFiscalReceptor)
            Atr(Receptor, "RegimenFiscalReceptor", Cfdi.Receptor.RegimenFiscalReceptor)
            Atr(Receptor, "UsoCFDI", Cfdi.Receptor.UsoCFDI)
            Dim Conceptos As XmlElement = Hijo(Raiz, "cfdi", "Conceptos", NsCfdi)
            For Each C In Cfdi.Conceptos.Concepto
                Dim Concepto As XmlElement = Hijo(Conceptos, "cfdi", "Concepto", NsCfdi)
                Atr(Concepto, "ClaveProdServ", C.ClaveProdServ)
                Atr(Concepto, "Cantidad", C.Cantidad.ToString("0.######", CultureInfo.InvariantCulture))
                Atr(Concepto, "ClaveUnidad", C.ClaveUnidad)
                Atr(Concepto, "Descripcion", C.Descripcion)
                Imp(Concepto, "ValorUnitario", C.ValorUnitario, True)
                Imp(Concepto, "Importe", C.Importe, True)
                Imp(Concepto, "Descuento", C.Descuento, False)
                Atr(Concepto, "ObjetoImp", C.ObjetoImpuesto)
            Next
            If Cfdi.Complemento IsNot Nothing AndAlso Cfdi.Complemento.NominaEntity12 IsNot Nothing Then
                Dim Complemento As XmlElement = Hijo(Raiz, "cfdi", "Complemento", NsCfdi)
                For Each Nomina In Cfdi.Complemento.NominaEntity12
                    EscribeNomina(Hijo(Complemento, "nomina12", "Nomina", NsNomina), Nomina)
                Next
            End If
            Return Doc
        End Function

        Private Sub EscribeNomina(ByVal N As XmlElement, ByVal Nomina As NominaEntity)
            Atr(N, "Version", If(Nomina.Version, "1.2"))
            Atr(N, "TipoNomina", Nomina.TipoNomina)
            Atr(N, "FechaPago", Dia(Nomina.FechaPago))
            Atr(N, "FechaInicialPago", Dia(Nomina.FechaInicialPago))
            Atr(N, "FechaFinalPago", Dia(Nomina.FechaFinalPago))
            Atr(N, "NumDiasPagados", Nomina.NumDiasPagados.ToString("0.###", CultureInfo.InvariantCulture))
            Imp(N, "TotalPercepciones", Nomina.TotalPercepciones, Nomina.Percepciones IsNot Nothing)
            Imp(N, "TotalDeducciones", Nomina.TotalDeducciones, Nomina.Deducciones IsNot Nothing)
            Imp(N, "TotalOtrosPagos", Nomina.TotalOtrosPagos, Nomina.OtrosPagos IsNot Nothing)
            If Nomina.Emisor IsNot Nothing Then
                Dim E As XmlElement = Hijo(N, "nomina12", "Emisor", NsNomina)
                Atr(E, "Curp", Nomina.Emisor.Curp)
                Atr(E, "RegistroPatronal", Nomina.Emisor.RegistroPatronal)
                Atr(E, "RfcPatronOrigen", Nomina.Emisor.RfcPatronOrigen)
                If Nomina.Emisor.EntidadSNCF IsNot Nothing Then
                    Dim S As XmlElement = Hijo(E, "nomina12", "EntidadSNCF", NsNomina)
                    Atr(S, "OrigenRecurso", Nomina.Emisor.EntidadSNCF.OrigenRecurso)
                    Imp(S, "MontoRecursoPropio", Nomina.Emisor.EntidadSNCF.MontoRecursoPropio, False)
                End If
            End If
            Dim R As ReceptorEntity = Nomina.Receptor
            If R IsNot Nothing Then
                Dim X As XmlElement = Hijo(N, "nomina12", "Receptor", NsNomina)
                Atr(X, "Curp", R.Curp)
                Atr(X, "NumSeguridadSocial", R.NumSeguridadSocial)
                If R.FechaInicioRelLaboral <> Date.MinValue Then Atr(X, "FechaInicioRelLaboral", Dia(R.FechaInicioRelLaboral))
                Atr(X, "Antigüedad", R.Antigüedad)
                Atr(X, "TipoContrato", R.TipoContrato)
                Atr(X, "Sindicalizado", R.Sindicalizado)
                Atr(X, "TipoJornada", R.TipoJornada)
                Atr(X, "TipoRegimen", R.TipoRegimen)
                Atr(X, "NumEmpleado", R.NumEmpleado)
                Atr(X, "Departamento", R.Departamento)
                Atr(X, "Puesto", R.Puesto)
                Atr(X, "RiesgoPuesto", R.RiesgoPuesto)
                Atr(X, "PeriodicidadPago", R.PeriodicidadPago)
                Atr(X, "Banco", R.Banco)
                Atr(X, "CuentaBancaria", R.CuentaBancaria)
                Imp(X, "SalarioBaseCotApor", R.SalarioBaseCotApor, False)
                Imp(X, "SalarioDiarioIntegrado", R.SalarioDiarioIntegrado, False)
                Atr(X, "ClaveEntFed", R.ClaveEntFed)
                If R.SubContrataciones IsNot Nothing Then
                    For Each S In R.SubContrataciones
                        Dim Y As XmlElement = Hijo(X, "nomina12", "SubContratacion", NsNomina)
                        Atr(Y, "RfcLabora", S.RfcLabora)
                        Imp(Y, "PorcentajeTiempo", S.PorcentajeTiempo, True)
                    Next
                End If
            End If
            Dim P As PercepcionesEntity = Nomina.Percepciones
            If P IsNot Nothing Then
                Dim X As XmlElement = Hijo(N, "nomina12", "Percepciones", NsNomina)
                Imp(X, "TotalSueldos", P.TotalSueldos, P.TotalSueldos <> 0)
                Imp(X, "TotalSeparacionIndemnizacion", P.TotalSeparacionIndemnizacion, False)
                Imp(X, "TotalJubilacionPensionRetiro", P.TotalJubilacionPensionRetiro, False)
                Imp(X, "TotalGravado", P.TotalGravado, True)
                Imp(X, "TotalExento", P.TotalExento, True)
                If P.Percepciones IsNot Nothing Then
                    For Each Pe In P.Percepciones
                        Dim Y As XmlElement = Hijo(X, "nomina12", "Percepcion", NsNomina)
                        Atr(Y, "TipoPercepcion", Pe.TipoPercepcion)
                        Atr(Y, "Clave", Pe.Clave)
                        Atr(Y, "Concepto", Pe.Concepto)
                        Imp(Y, "ImporteGravado", Pe.ImporteGravado, True)
                        Imp(Y, "ImporteExento", Pe.ImporteExento, True)
                        If Pe.HorasExtra IsNot Nothing Then
                            For Each H In Pe.HorasExtra
                                Dim Z As XmlElement = Hijo(Y, "nomina12", "HorasExtra", NsNomina)
                                Atr(Z, "Dias", H.Dias.ToString(CultureInfo.InvariantCulture))
                                Atr(Z, "TipoHoras", H.TipoHoras)
                                Atr(Z, "HorasExtra", H.HorasExtra.ToString(CultureInfo.InvariantCulture))
                                Imp(Z, "ImportePagado", H.ImportePagado, True)
                            Next
                        End If
                    Next
                End If
                If P.JubilacionPensionRetiro IsNot Nothing Then
                    Dim J As XmlElement = Hijo(X, "nomina12", "JubilacionPensionRetiro", NsNomina)
                    Imp(J, "TotalUnaExhibicion", P.JubilacionPensionRetiro.TotalUnaExhibicion, False)
                    Imp(J, "TotalParcialidad", P.JubilacionPensionRetiro.TotalParcialidad, False)
                    Imp(J, "MontoDiario", P.JubilacionPensionRetiro.MontoDiario, False)
                    Imp(J, "IngresoAcumulable", P.JubilacionPensionRetiro.IngresoAcumulable, True)
                    Imp(J, "IngresoNoAcumulable", P.JubilacionPensionRetiro.IngresoNoAcumulable, True)
                End If
                If P.SeparacionIndemnizacion IsNot Nothing Then
                    Dim S As XmlElement = Hijo(X, "nomina12", "SeparacionIndemnizacion", NsNomina)
                    Imp(S, "TotalPagado", P.SeparacionIndemnizacion.TotalPagado, True)
                    Atr(S, "NumAñosServicio", P.SeparacionIndemnizacion.NumAñosServicio.ToString(CultureInfo.InvariantCulture))
                    Imp(S, "UltimoSueldoMensOrd", P.SeparacionIndemnizacion.UltimoSueldoMensOrd, True)
                    Imp(S, "IngresoAcumulable", P.SeparacionIndemnizacion.IngresoAcumulable, True)
                    Imp(S, "IngresoNoAcumulable", P.SeparacionIndemnizacion.IngresoNoAcumulable, True)
                End If
            End If
            Dim D As DeduccionesEntity = Nomina.Deducciones
            If D IsNot Nothing Then
                Dim X As XmlElement = Hijo(N, "nomina12", "Deducciones", NsNomina)
                Imp(X, "TotalOtrasDeducciones", D.TotalOtrasDeducciones, D.TotalOtrasDeducciones <> 0)
                Imp(X, "TotalImpuestosRetenidos", D.TotalImpuestosRetenidos, D.TotalImpuestosRetenidos <> 0)
                For Each De In D.Deducciones
                    Dim Y As XmlElement = Hijo(X, "nomina12", "Deduccion", NsNomina)
                    Atr(Y, "TipoDeduccion", De.TipoDeduccion)
                    Atr(Y, "Clave", De.Clave)
                    Atr(Y, "Concepto", De.Concepto)
                    Imp(Y, "Importe", De.Importe, True)
                Next
            End If
            If Nomina.OtrosPagos IsNot Nothing Then
                Dim X As XmlElement = Hijo(N, "nomina12", "OtrosPagos", NsNomina)
                For Each O In Nomina.OtrosPagos
                    Dim Y As XmlElement = Hijo(X, "nomina12", "OtroPago", NsNomina)
                    Atr(Y, "TipoOtroPago", O.TipoOtroPago)
                    Atr(Y, "Clave", O.Clave)
                    Atr(Y, "Concepto", O.Concepto)
                    Imp(Y, "Importe", O.Importe, True)
                    If O.SubsidioAlEmpleo IsNot Nothing Then Imp(Hijo(Y, "nomina12", "SubsidioAlEmpleo", NsNomina), "SubsidioCausado", O.SubsidioAlEmpleo.SubsidioCausado, True)
                    If O.CompensacionSaldosAFavor IsNot Nothing Then
                        Dim Z As XmlElement = Hijo(Y, "nomina12", "CompensacionSaldosAFavor", NsNomina)
                        Imp(Z, "SaldoAFavor", O.CompensacionSaldosAFavor.SaldoAFavor, True)
                        Atr(Z, "Año", O.CompensacionSaldosAFavor.Año.ToString(CultureInfo.InvariantCulture))
                        Imp(Z, "RemanenteSalFav", O.CompensacionSaldosAFavor.RemanenteSalFav, True)
                    End If
                Next
            End If
            If Nomina.Incapacidades IsNot Nothing AndAlso Nomina.Incapacidades.Count > 0 Then
                Dim X As XmlElement = Hijo(N, "nomina12", "Incapacidades", NsNomina)
                For Each I In Nomina.Incapacidades
                    Dim Y As XmlElement = Hijo(X, "nomina12", "Incapacidad", NsNomina)
                    Atr(Y, "DiasIncapacidad", I.DiasIncapacidad.ToString(CultureInfo.InvariantCulture))
                    Atr(Y, "TipoIncapacidad", I.TipoIncapacidad)
                    Imp(Y, "ImporteMonetario", I.ImporteMonetario, False)
                Next
            End If
        End Sub

        Private Shared Function Hijo(ByVal Padre As XmlElement, ByVal Prefijo As String, ByVal Nombre As String, ByVal Ns As String) As XmlElement
            Return CType(Padre.AppendChild(Padre.OwnerDocument.CreateElement(Prefijo, Nombre, Ns)), XmlElement)
        End Function

        ''' <summary>Atributo de texto; el vacío no se escribe.</summary>
        Private Shared Sub Atr(ByVal Nodo As XmlElement, ByVal Nombre As String, ByVal Valor As String)
            If Not String.IsNullOrWhiteSpace(Valor) Then Nodo.SetAttribute(Nombre, Valor.Trim())
        End Sub

        ''' <summary>Importe con los decimales del comprobante; el opcional en cero no se escribe.</summary>
        Private Sub Imp(ByVal Nodo As XmlElement, ByVal Nombre As String, ByVal Valor As Decimal, ByVal Requerido As Boolean)
            If Requerido OrElse Valor <> 0 Then Nodo.SetAttribute(Nombre, Math.Round(Valor, m_Decimales, MidpointRounding.AwayFromZero).ToString("F" & m_Decimales, CultureInfo.InvariantCulture))
        End Sub

        Private Shared Function Dia(ByVal Fecha As Date) As String
            Return Fecha.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
