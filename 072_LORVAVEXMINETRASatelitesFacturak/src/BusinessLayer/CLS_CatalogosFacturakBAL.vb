Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataLayer

' Los libros de Facturak que instala ReciboNET (CLS_ReciboNet.GetDefaultBookStruct) y lo que su timbrado lee de ellos:
' tipos de comprobante y de operación, certificados de sello digital y formatos de impresión.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak

    ''' <summary>
    ''' Tipos de comprobante que emite el cliente (libro eFact_OperType): clave, descripción, tipo de CFDI del SAT y el
    ''' libro donde quedan sus comprobantes. Los recibos de nómina son la clave R ("RECIBOS DE NOMINA", libro eFact_Cfds_R).
    ''' </summary>
    Public Class CLS_TipoComprobanteBAL
        Public Const BookName As String = "eFact_OperType"
        Public Const ReciboNomina As String = "RECIBOS DE NOMINA"
        Public Property ConnectionString As String = ""

        Public Function GetTipoOperacionBookStructure() As CLS_BookStructure
            Return CLS_BookStructure.Create("Facturak", BookName, BookName, BookName & "_DET", "1.0.0.1", New String(,) {
                {"TypeKey", "TEXTO", "E"}, {"TypeDescription", "TEXTO", "E"}, {"CfdType", "TEXTO", "E"}, {"ComprobanteBookId", "NUMERO", "E"}, {"ReportName", "TEXTO", "E"}})
        End Function

        Public Function GetTipoComprobante(ByVal Id As Integer) As CLS_TipoComprobanteInfo
            Return Primero(New CLS_LibroFacturak(BookName, ConnectionString).Filas("NUM_DOC = @ID", "@ID", Id))
        End Function

        Public Function GetTipoComprobanteByClave(ByVal Clave As String) As CLS_TipoComprobanteInfo
            Return Primero(New CLS_LibroFacturak(BookName, ConnectionString).Filas("TypeKey = @CLAVE", "@CLAVE", Clave))
        End Function

        ''' <summary>La columna del formato de impresión de cada tipo (agregada después de la primera versión del libro).</summary>
        Public Sub AlterTableFieldReport()
            Call New CLS_LibroFacturak(BookName, ConnectionString).AgregaColumna("ReportName", "nvarchar(250)")
        End Sub

        ''' <summary>Deja el tipo R (recibos de nómina, CFDI tipo N) con su libro de comprobantes eFact_Cfds_R.</summary>
        Public Sub VerifyReciboNEtCFDTypes()
            Dim Libro As New CLS_LibroFacturak(BookName, ConnectionString)
            Dim LibroCfds As Integer = BusinessLayer.CLS_ComprobanteBAL.GetBookStructure("eFact_Cfds_R", "ReciboNET").Execute(ConnectionString)
            ' Los libros de comprobantes (tablas DBENC<clave>) van en las claves desde 5000: las bajas son de los catálogos
            ' que los instaladores de la nómina fijan con ChangeBookId.
            If LibroCfds < 5000 Then
                Call New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.ChangeBookId("eFact_Cfds_R", 5001)
                LibroCfds = 5001
            End If
            Dim Tipo As CLS_TipoComprobanteInfo = GetTipoComprobanteByClave("R")
            Dim Valores As New Dictionary(Of String, Object) From {{"TypeKey", "R"}, {"TypeDescription", ReciboNomina}, {"CfdType", "N"}, {"ComprobanteBookId", LibroCfds}}
            If Tipo Is Nothing Then
                Libro.Inserta(Valores)
            Else
                Libro.Actualiza(Tipo.Id, Valores)
            End If
        End Sub

        Private Shared Function Primero(ByVal Filas As DataTable) As CLS_TipoComprobanteInfo
            If Filas.Rows.Count = 0 Then Return Nothing
            Dim Fila As DataRow = Filas.Rows(0)
            Return New CLS_TipoComprobanteInfo With {.Id = CInt(Fila("NUM_DOC")), .Clave = CLS_LibroFacturak.Texto(Fila, "TypeKey"), .Descripcion = CLS_LibroFacturak.Texto(Fila, "TypeDescription"),
                                                    .BookId = CInt(CLS_LibroFacturak.Numero(Fila, "ComprobanteBookId")), .ReportName = CLS_LibroFacturak.Texto(Fila, "ReportName")}
        End Function
    End Class

    ''' <summary>Tipos de comprobante del SAT (c_TipoDeComprobante, libro eFact_CFDType).</summary>
    Public Class CLS_TipoOperacionBAL
        Public Const BookName As String = "eFact_CFDType"
        Public Property ConnectionString As String = ""

        Public Function GetTipoOperacionBookStructure() As CLS_BookStructure
            Return CLS_BookStructure.Create("Facturak", BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {{"Clave", "TEXTO", "E"}, {"Descripcion", "TEXTO", "E"}})
        End Function

        Public Sub VerifyDefaultCFDTypes()
            Dim Libro As New CLS_LibroFacturak(BookName, ConnectionString)
            For Each Tipo As String() In {New String() {"I", "Ingreso"}, New String() {"E", "Egreso"}, New String() {"T", "Traslado"}, New String() {"N", "Nómina"}, New String() {"P", "Pago"}}
                If Libro.Filas("Clave = @CLAVE", "@CLAVE", Tipo(0)).Rows.Count = 0 Then Libro.Inserta(New Dictionary(Of String, Object) From {{"Clave", Tipo(0)}, {"Descripcion", Tipo(1)}})
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Certificados de sello digital del emisor (libro eFact_Certificados): el certificado (DER) y la llave (PKCS#12)
    ''' en base 64, su número de serie (NoCertificado) y su vigencia.
    ''' </summary>
    Public Class CLS_CertificadoBAL
        Public Const BookName As String = "eFact_Certificados"
        Public Property ConnectionString As String = ""
        ''' <summary>Carpeta donde RestoreCertificadoFileFromDb deja la llave.</summary>
        Public Property TempPath As String = ""

        Public Function GetCertificateBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.1", New String(,) {
                {"SerialNumber", "TEXTO", "E"}, {"Certificado", "ARCHIVO", "E"}, {"Llave", "ARCHIVO", "E"}, {"ValidFrom", "FECHA", "E"},
                {"ValidTo", "FECHA", "E"}, {"Active", "SINO", "E"}, {"PrivateKeyLength", "NUMERO", "E"}})
        End Function

        ''' <summary>La longitud de la llave, que la primera versión del libro no guardaba.</summary>
        Public Sub AlterTableCertificateTable()
            Call New CLS_LibroFacturak(BookName, ConnectionString).AgregaColumna("PrivateKeyLength", "float")
        End Sub

        ''' <summary>El certificado activo vigente en la fecha; Nothing si no hay.</summary>
        Public Function GetCertificadoActivo(ByVal Fecha As Date) As CLS_CertificadoInfo
            Dim Filas As DataTable = New CLS_LibroFacturak(BookName, ConnectionString).Filas("Active = 1 AND ValidFrom <= @FECHA AND ValidTo >= @FECHA", "@FECHA", Fecha)
            If Filas.Rows.Count = 0 Then Return Nothing
            Dim Fila As DataRow = Filas.Rows(Filas.Rows.Count - 1)
            Return New CLS_CertificadoInfo With {.Id = CInt(Fila("NUM_DOC")), .SerialNumber = CLS_LibroFacturak.Texto(Fila, "SerialNumber"),
                                                 .Data = Convert.FromBase64String(CLS_LibroFacturak.Texto(Fila, "Certificado")), .KeyData = Convert.FromBase64String(CLS_LibroFacturak.Texto(Fila, "Llave")),
                                                 .ValidFrom = CLS_LibroFacturak.Fecha(Fila, "ValidFrom"), .ValidTo = CLS_LibroFacturak.Fecha(Fila, "ValidTo"), .Active = True,
                                                 .PrivateKeyLength = CInt(CLS_LibroFacturak.Numero(Fila, "PrivateKeyLength"))}
        End Function

        ''' <summary>Escribe la llave del certificado en TempPath (&lt;NoCertificado&gt;.pfx) y regresa la ruta.</summary>
        Public Function RestoreCertificadoFileFromDb(ByVal Certificado As CLS_CertificadoInfo) As String
            Dim Carpeta As String = If(String.IsNullOrEmpty(TempPath), IO.Path.GetTempPath(), TempPath)
            Dim Archivo As String = IO.Path.Combine(Carpeta, Certificado.SerialNumber & ".pfx")
            IO.File.WriteAllBytes(Archivo, Certificado.KeyData)
            Return Archivo
        End Function

        ''' <summary>Avisa en la bitácora si al certificado le quedan menos de 30 días; True si avisó.</summary>
        Public Function NotifyCertificateExpiration(ByVal Certificado As CLS_CertificadoInfo, ByVal Configuracion As CoreFoundation.Estuder.EntityObjects.CLS_ClientConfigurationInfo) As Boolean
            If Certificado.ValidTo > Date.Today.AddDays(30) Then Return False
            Call New CoreFoundation.Estuder.BusinessLayer.CLS_Bitacora().PushBitacora(1, CoreFoundation.Estuder.EntityObjects.CLS_BitacoraInfo.eType.BIT_WARNING,
                String.Format("El certificado {0} vence el {1:dd/MM/yyyy}.", Certificado.SerialNumber, Certificado.ValidTo))
            Return True
        End Function
    End Class

    ''' <summary>Formatos de impresión de los comprobantes por tipo (libro eFact_PrintTemplates).</summary>
    Public Class CLS_PrintTemplateBAL
        Public Const BookName As String = "eFact_PrintTemplates"

        Public Function GetPrintTemplatesBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.1", New String(,) {
                {"OperationType", "NUMERO", "E"}, {"Name", "TEXTO", "E"}, {"FileName", "TEXTO", "E"}, {"Template", "ARCHIVO", "E"}})
        End Function

        ''' <summary>El archivo del formato, que la primera versión del libro no guardaba.</summary>
        Public Sub AlterTableFieldTemplate()
            Call New CLS_LibroFacturak(BookName, "").AgregaColumna("Template", "nvarchar(max)")
        End Sub
    End Class

    ''' <summary>Qué formato se imprime para cada serie (libro eFact_PrintRules).</summary>
    Public Class CLS_PrintRuleBAL
        Public Function GetPrintRulesBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, "eFact_PrintRules", "eFact_PrintRules", "eFact_PrintRules_DET", "1.0.0.0", New String(,) {
                {"Serie", "TEXTO", "E"}, {"PrintTemplate", "NUMERO", "E"}, {"Copias", "NUMERO", "E"}})
        End Function
    End Class

End Namespace
