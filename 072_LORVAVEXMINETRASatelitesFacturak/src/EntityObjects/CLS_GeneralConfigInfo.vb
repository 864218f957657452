' La configuración de facturación de Facturak (libro eFact_GeneralConfig): versión de CFDI, PAC, decimales y si se
' timbra en producción. La cargan CLS_GeneralConfigBAL.LoadGeneralConfiguracion y MOD_General.gGeneralConfig; el
' timbrado de ReciboNETCore (TimbreNominaBAL) la lee con este nombre.
Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak

    Public Class CLS_GeneralConfigInfo

        ''' <summary>Versión del comprobante que se emite (guardada como su número).</summary>
        Public Enum eCFDVersion
            CFD = 0
            CFD3 = 1
            CFD32 = 2
            CFD33 = 3
            CFD40 = 4
        End Enum

        ''' <summary>Proveedor (PAC) con que se timbra (guardado como su número).</summary>
        Public Enum ePSECFDI
            PSE_EDICOM = 0
            PSE_KONESH = 1
            PSE_ECODEX = 2
            PSE_SOLUCION_FACTIBLE = 3
            PSE_COMERCIO_DIGITAL_MEXICO_HTML = 4
            PSE_FACTURA_INTELIGENTE = 5
            PSE_FACTUREHOY = 6
            PSE_INVOICE_ONE = 7
        End Enum

        Public Property Id As Integer
        Public Property CFDVersion As eCFDVersion = eCFDVersion.CFD40
        Public Property PSECFDI As ePSECFDI = ePSECFDI.PSE_SOLUCION_FACTIBLE
        Public Property CFDIEnProduccion As Boolean
        Public Property NoDecimalesCFD As Integer = 2
        Public Property HideExchangeRateXML As Boolean
        ''' <summary>Régimen fiscal del emisor (catálogo c_RegimenFiscal, p. ej. 601).</summary>
        Public Property RegimenFiscal As String = ""
        Public Property IdIntegrador As String = ""
        Public Property Konesh_token As String = ""
        Public Property Konesh_cuenta As String = ""
        Public Property Konesh_usuario As String = ""
        Public Property Konesh_password As String = ""

    End Class

End Namespace
