Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

' Los demás libros de Facturak que instala ReciboNET (CLS_ReciboNet) y lo que su verificación deja en ellos: plantillas
' y reglas de correo, addendas, códigos QR, cancelaciones, folios consumidos, motivos de cancelación y formas de pago.
Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects

    ''' <summary>Una plantilla de correo con que se envía un tipo de comprobante.</summary>
    Public Class CLS_MailTemplateInfo
        Public Property Id As Integer
        Public Property OperationType As Integer
        Public Property DisplayName As String = ""
        Public Property Subject As String = ""
        Public Property Body As String = ""
    End Class

End Namespace

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer

    ''' <summary>Plantillas de correo por tipo de comprobante (libro eFact_MailTemplates).</summary>
    Public Class CLS_MailTemplateBAL
        Public Const BookName As String = "eFact_MailTemplates"

        Public Function GetEmailBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {
                {"OperationType", "NUMERO", "E"}, {"DisplayName", "TEXTO", "E"}, {"Subject", "TEXTO", "E"}, {"Body", "TEXTO", "E"}})
        End Function

        ''' <summary>Una plantilla por cada tipo de comprobante que no la tenga.</summary>
        Public Shared Sub VerifyDefaultTemplatesCfg()
            Dim Libro As New CLS_LibroFacturak(BookName, "")
            For Each Tipo As DataRow In New CLS_LibroFacturak(CLS_TipoComprobanteBAL.BookName, "").Filas("").Rows
                If Libro.Filas("OperationType = @TIPO", "@TIPO", Tipo("NUM_DOC")).Rows.Count = 0 Then
                    Libro.Inserta(New Dictionary(Of String, Object) From {{"OperationType", Tipo("NUM_DOC")}, {"DisplayName", CLS_LibroFacturak.Texto(Tipo, "TypeDescription")},
                                                                          {"Subject", "Comprobante fiscal digital"}, {"Body", "Le enviamos su comprobante fiscal digital (XML y PDF)."}})
                End If
            Next
        End Sub

        Public Function GetMailTemplates() As List(Of EntityObjects.CLS_MailTemplateInfo)
            Return New CLS_LibroFacturak(BookName, "").Filas("").Rows.Cast(Of DataRow).Select(Function(F) New EntityObjects.CLS_MailTemplateInfo With {
                .Id = CInt(F("NUM_DOC")), .OperationType = CInt(CLS_LibroFacturak.Numero(F, "OperationType")), .DisplayName = CLS_LibroFacturak.Texto(F, "DisplayName"),
                .Subject = CLS_LibroFacturak.Texto(F, "Subject"), .Body = CLS_LibroFacturak.Texto(F, "Body")}).ToList()
        End Function

        Public Function Save(ByVal Plantilla As EntityObjects.CLS_MailTemplateInfo) As Integer
            Dim Valores As New Dictionary(Of String, Object) From {{"OperationType", Plantilla.OperationType}, {"DisplayName", Plantilla.DisplayName}, {"Subject", Plantilla.Subject}, {"Body", Plantilla.Body}}
            Dim Libro As New CLS_LibroFacturak(BookName, "")
            If Plantilla.Id > 0 Then
                Libro.Actualiza(Plantilla.Id, Valores)
            Else
                Plantilla.Id = Libro.Inserta(Valores)
            End If
            Return Plantilla.Id
        End Function
    End Class

    ''' <summary>A quién se copian los correos de cada serie (libro eFact_EmailRules).</summary>
    Public Class CLS_EmailRulerBAL
        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, "eFact_EmailRules", "eFact_EmailRules", "eFact_EmailRules_DET", "1.0.0.0", New String(,) {{"Serie", "TEXTO", "E"}, {"Email", "TEXTO", "E"}, {"CopiaOculta", "SINO", "E"}})
        End Function
    End Class

    ''' <summary>Addendas que se agregan a los comprobantes de un receptor (libro eFact_Addenda).</summary>
    Public Class CLS_AddendaBAL
        Public Const BookName As String = "eFact_Addenda"

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.1", New String(,) {
                {"Rfc", "TEXTO", "E"}, {"AddendaType", "NUMERO", "E"}, {"Contenido", "TEXTO", "E"}, {"Activa", "SINO", "E"}})
        End Function

        ''' <summary>La columna de activación, que la primera versión del libro no tenía.</summary>
        Public Sub AlterTableFieldAddenda()
            Call New CLS_LibroFacturak(BookName, "").AgregaColumna("Activa", "smallint")
        End Sub
    End Class

    ''' <summary>Tipos de addenda (libro eFact_AddendaType).</summary>
    Public Class CLS_AddendaTypeBAL
        Public Const BookName As String = "eFact_AddendaType"

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {{"Clave", "TEXTO", "E"}, {"Descripcion", "TEXTO", "E"}})
        End Function

        ''' <summary>El tipo "sin addenda" si el libro está vacío.</summary>
        Public Shared Sub VerifyData()
            Dim Libro As New CLS_LibroFacturak(BookName, "")
            If Libro.Filas("").Rows.Count = 0 Then Libro.Inserta(New Dictionary(Of String, Object) From {{"Clave", "NINGUNA"}, {"Descripcion", "Sin addenda"}})
        End Sub
    End Class

    ''' <summary>Las imágenes QR de los comprobantes (libro eFact_QRCode, una por comprobante).</summary>
    Partial Public Class CLS_QRCodeBAL
        Public Const BookName As String = "eFact_QRCode"

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.1", New String(,) {
                {"ComprobanteId", "NUMERO", "E"}, {"ComprobanteBookId", "NUMERO", "E"}, {"UUID", "TEXTO", "E"}, {"QRCode", "ARCHIVO", "E"}})
        End Function

        ''' <summary>La columna del UUID, que la primera versión del libro no guardaba.</summary>
        Public Shared Sub AlterTableFieldQRCode()
            Call New CLS_LibroFacturak(BookName, "").AgregaColumna("UUID", "nvarchar(40)")
        End Sub

        ''' <summary>El procedimiento con que los formatos de impresión leen el QR de un comprobante.</summary>
        Public Sub VerifyQRCodeProcedure()
            If SqlHelper.StoreProcedureExists("USP_GetQRCode") Then Return
            SqlHelper.ExecuteNonQuery(String.Format("CREATE PROCEDURE USP_GetQRCode @ComprobanteId int, @ComprobanteBookId int AS SELECT UUID, QRCode FROM {0} " &
                                                    "WHERE NUM_DOC > 0 AND ComprobanteId = @ComprobanteId AND ComprobanteBookId = @ComprobanteBookId", New CLS_LibroFacturak(BookName, "").Tabla()))
        End Sub
    End Class

    ''' <summary>Solicitudes de cancelación de comprobantes ante el SAT (libro eFact_FacturasCancelacion).</summary>
    Public Class CLS_FacturasCancelacion_BAL
        Public Const BookName As String = "eFact_FacturasCancelacion"

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.1", New String(,) {
                {"UUID", "TEXTO", "E"}, {"Serie", "TEXTO", "E"}, {"Folio", "NUMERO", "E"}, {"Motivo", "TEXTO", "E"}, {"FolioSustitucion", "TEXTO", "E"},
                {"FechaSolicitud", "FECHA", "E"}, {"Estatus", "TEXTO", "E"}, {"Acuse", "TEXTO", "E"}})
        End Function

        ''' <summary>Motivo y folio de sustitución (cancelación con CFDI 4.0), que la primera versión del libro no tenía.</summary>
        Public Sub UpdateFields()
            Dim Libro As New CLS_LibroFacturak(BookName, "")
            Libro.AgregaColumna("Motivo", "nvarchar(2)")
            Libro.AgregaColumna("FolioSustitucion", "nvarchar(40)")
        End Sub
    End Class

    ''' <summary>Cancelaciones emitidas.</summary>
    Public Class CLS_CancelacionCFDI
        ''' <summary>Completa la serie de las solicitudes de cancelación que no la tienen, con la del recibo del mismo UUID.</summary>
        Public Shared Sub VerifySeriesCancelacionEmitidas()
            Dim Tabla As String = New CLS_LibroFacturak(CLS_FacturasCancelacion_BAL.BookName, "").Tabla()
            Dim Cfds As String = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ""}.GetHeaderTableName("eFact_Cfds_R")
            If String.IsNullOrEmpty(Cfds) Then Return
            SqlHelper.ExecuteNonQuery(String.Format("UPDATE {0} SET Serie = (SELECT MAX(C.FolioSeries) FROM {1} C WHERE C.UUID = {0}.UUID) WHERE ISNULL(Serie, '') = ''", Tabla, Cfds))
        End Sub
    End Class

    ''' <summary>Folios consumidos por mes (libro eFact_FoliosConsumidos).</summary>
    Public Class CLS_FoliosConsumidos_BAL
        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, "eFact_FoliosConsumidos", "eFact_FoliosConsumidos", "eFact_FoliosConsumidos_DET", "1.0.0.0", New String(,) {{"Anio", "NUMERO", "E"}, {"Mes", "NUMERO", "E"}, {"Consumidos", "NUMERO", "E"}})
        End Function
    End Class

End Namespace

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.AssemblyStructures

    ''' <summary>La instalación del módulo de facturación electrónica.</summary>
    Public Class CLS_eFacturacion
        ''' <summary>
        ''' El sellado no usa el OpenSSL de Windows (CFDLib firma con las clases de criptografía de .NET): no hay nada que
        ''' instalar.
        ''' </summary>
        Public Shared Sub InstallOpenSSLLibrary()
        End Sub
    End Class

End Namespace

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.Business

    ''' <summary>Catálogo del SAT de motivos de cancelación (c_MotivoCancelacion, libro MotivoCancelacion).</summary>
    Public Class CLS_CFDIMotivoCancelacionBAL
        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, "MotivoCancelacion", "MotivoCancelacion", "MotivoCancelacion_DET", "1.0.0.0", New String(,) {{"Clave", "TEXTO", "E"}, {"Descripcion", "TEXTO", "E"}})
        End Function

        ''' <summary>Los cuatro motivos del catálogo del SAT (Anexo 20, CFDI 4.0).</summary>
        Public Function GetData() As DataTable
            Dim Tabla As New DataTable
            Tabla.Columns.Add("Clave")
            Tabla.Columns.Add("Descripcion")
            Tabla.Rows.Add("01", "Comprobante emitido con errores con relación")
            Tabla.Rows.Add("02", "Comprobante emitido con errores sin relación")
            Tabla.Rows.Add("03", "No se llevó a cabo la operación")
            Tabla.Rows.Add("04", "Operación nominativa relacionada en una factura global")
            Return Tabla
        End Function
    End Class

End Namespace

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak

    ''' <summary>Formas de pago del SAT con que se cobra un comprobante (c_FormaPago, libro eFact_CuentaPago).</summary>
    Public Class CLS_CuentaPagoBAL
        Public Const BookName As String = "eFact_CuentaPago"

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {{"Clave", "TEXTO", "E"}, {"Descripcion", "TEXTO", "E"}})
        End Function

        ''' <summary>Las formas de pago que usa la nómina (99 por definir, 03 transferencia, 01 efectivo) si no están.</summary>
        Public Sub GetDefaultData()
            Dim Libro As New Satelites.Facturak.DataLayer.CLS_LibroFacturak(BookName, "")
            For Each Forma As String() In {New String() {"01", "Efectivo"}, New String() {"03", "Transferencia electrónica de fondos"}, New String() {"99", "Por definir"}}
                If Libro.Filas("Clave = @CLAVE", "@CLAVE", Forma(0)).Rows.Count = 0 Then Libro.Inserta(New Dictionary(Of String, Object) From {{"Clave", Forma(0)}, {"Descripcion", Forma(1)}})
            Next
        End Sub
    End Class

End Namespace
