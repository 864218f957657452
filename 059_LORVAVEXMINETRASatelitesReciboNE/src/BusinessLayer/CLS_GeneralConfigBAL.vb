Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer

Namespace BusinessLayer

    ''' <summary>
    ''' La configuración general de ReciboNET (libro GeneralConfig, tabla RECIBOGENERALCONFIG, un renglón): versión de la
    ''' nómina, layout con que se importan los recibos, proyecto Guardata y orden de impresión. Hereda la de facturación
    ''' de Facturak (LoadGeneralConfiguracion), que el timbrado de los recibos lee por este mismo nombre.
    ''' </summary>
    Public Class CLS_GeneralConfigBAL
        Inherits Facturak.BusinessLayer.CLS_GeneralConfigBAL

        Public Shadows Const BookName As String = "GeneralConfig"

        Public Shadows Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            Return CLS_BookStructure.Create(AssemblyName, BookName, "RECIBOGENERALCONFIG", "RECIBOGENERALCONFIG_DET", "1.0.0.2", New String(,) {
                {CLS_GeneralConfigInfo.DataBaseFieldName.Version, "NUMERO", "E"}, {CLS_GeneralConfigInfo.DataBaseFieldName.TipoInterfaz, "NUMERO", "E"},
                {CLS_GeneralConfigInfo.DataBaseFieldName.IdGuardataProject, "NUMERO", "E"}, {CLS_GeneralConfigInfo.DataBaseFieldName.IsAutomaticSending2Guardata, "SINO", "E"},
                {CLS_GeneralConfigInfo.DataBaseFieldName.PrintOrderPrincipal, "TEXTO", "E"}, {CLS_GeneralConfigInfo.DataBaseFieldName.PrintOrderSecondary, "TEXTO", "E"}})
        End Function

        ''' <summary>La configuración guardada (Nothing si no hay renglón).</summary>
        Public Function GetGeneralConfig() As CLS_GeneralConfigInfo
            Dim Filas As DataTable = SqlHelper.ExecuteDatatable("SELECT * FROM RECIBOGENERALCONFIG WHERE NUM_DOC > 0 ORDER BY NUM_DOC", If(String.IsNullOrEmpty(ConnectionString), CONFIG.SystemConnectionString, ConnectionString))
            If Filas.Rows.Count = 0 Then Return Nothing
            Dim F As DataRow = Filas.Rows(0)
            Dim Numero = Function(Columna As String) If(IsDBNull(F(Columna)), 0, CInt(F(Columna)))
            Return New CLS_GeneralConfigInfo With {.Id = CInt(F("NUM_DOC")), .Version = CType(Numero(CLS_GeneralConfigInfo.DataBaseFieldName.Version), CLS_GeneralConfigInfo.eVersion),
                .TipoInterfaz = Numero(CLS_GeneralConfigInfo.DataBaseFieldName.TipoInterfaz), .IdGuardataProject = Numero(CLS_GeneralConfigInfo.DataBaseFieldName.IdGuardataProject),
                .IsAutomaticSending2Guardata = Numero(CLS_GeneralConfigInfo.DataBaseFieldName.IsAutomaticSending2Guardata) <> 0,
                .PrintOrderPrincipal = If(IsDBNull(F(CLS_GeneralConfigInfo.DataBaseFieldName.PrintOrderPrincipal)), "", CStr(F(CLS_GeneralConfigInfo.DataBaseFieldName.PrintOrderPrincipal))),
                .PrintOrderSecondary = If(IsDBNull(F(CLS_GeneralConfigInfo.DataBaseFieldName.PrintOrderSecondary)), "", CStr(F(CLS_GeneralConfigInfo.DataBaseFieldName.PrintOrderSecondary)))}
        End Function

        ''' <summary>Deja el renglón de la configuración (nómina 1.2, layout de texto 1.2, sin Guardata) si no existe.</summary>
        Public Sub UpdateParams()
            Dim Cadena As String = If(String.IsNullOrEmpty(ConnectionString), CONFIG.SystemConnectionString, ConnectionString)
            If CInt(SqlHelper.ExecuteScalar("SELECT COUNT(*) FROM RECIBOGENERALCONFIG WHERE NUM_DOC > 0", Cadena)) > 0 Then Return
            SqlHelper.ExecuteNonQuery(String.Format("INSERT INTO RECIBOGENERALCONFIG (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, Version, TipoInterfaz, IdGuardataProject, IsAutomaticSending2Guardata, PrintOrderPrincipal, PrintOrderSecundary) " &
                                                    "SELECT 1, CVE_BLOQ, 1, GETDATE(), '', {0}, {1}, 0, 0, 'NumEmpleado', 'RFC' FROM dbMAESTRA WHERE TAB_ENC = 'RECIBOGENERALCONFIG'",
                                                    CInt(CLS_GeneralConfigInfo.eVersion.Nomina1_2), CInt(CLS_GeneralConfigInfo.InterfaceType.Texto_1_2)), Cadena)
            SqlHelper.ExecuteNonQuery("UPDATE dbCONF_BLOQ SET FOL_ACT = 1 WHERE DES_BLOQ = 'GeneralConfig'", Cadena)
        End Sub

    End Class

End Namespace

Namespace BusinessLayer.SendToGuardata

    ''' <summary>
    ''' Envío de recibos timbrados a Guardata (el archivo documental en la nube del proveedor). Ese servicio no está a
    ''' la mano: el envío prepara el XML de cada recibo (CLS_Import2GuardataBAL) y avisa que no lo pudo subir.
    ''' </summary>
    Public Class CLS_SendRecibos2GuardataBAL

        Public Sub SendRecibos2Guardata(ByVal Recibos As List(Of EntityLayer.Dto.CLS_RecibosSelectDtoInfo))
            Dim Guardata As New CLS_Import2GuardataBAL
            For Each Recibo In Recibos
                Dim Libro As String = Guardata.GetBookNameFromeFact_Cfds(Recibo.ComprobanteBookId)
                Guardata.CreateXMLFile(String.Format("{0}_{1}.xml", Recibo.ComprobanteBookId, Recibo.ComprobanteId), Guardata.GetFieldXML(Recibo.ComprobanteBookId, Recibo.ComprobanteId, Libro))
            Next
            Throw New NotSupportedException("No hay conexión con el servicio de Guardata: los recibos quedan en la carpeta Temp.")
        End Sub

    End Class

End Namespace
