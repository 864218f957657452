' Holds the largest set of string constants in the FieldNames.Header layout, with no instance
' members. Its first seventeen match CLS_FOLIOUUID_INFO.FieldNames.Header exactly, and the rest
' add further header, party, line and status fields. Because the values are Const and inlined into
' referencing code, edits take effect only after that code is rebuilt.
Namespace EntityObjects
Public Class CLS_ReciboNomina_INFO
#Region "Variables"
#End Region

#Region "Propiedades"
#End Region

#Region "Propiedades sólo lectura"
#End Region

#Region "Metodos"
#End Region

#Region "FieldNames"
    Public Class FieldNames

#Region "Campos Header"
        Public Class Header
            ''' <summary>
            ''' Spelled "Num_Doc", matching CLS_FOLIOUUID_INFO but not the "NUM_DOC" used by the
            ''' other sibling classes.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const Version As String = "Version"
            Public Const Serie As String = "Serie"
            Public Const Folio As String = "Folio"
            Public Const Fecha As String = "Fecha"
            Public Const UUID As String = "UUID"
            Public Const Sello As String = "SATSello"
            Public Const NoCertificado As String = "NoCertificado"
            Public Const FechaTimbrado As String = "FechaTimbrado"
            Public Const Subtotal As String = "Subtotal"
            Public Const Descuento As String = "Descuento"
            Public Const Total As String = "Total"
            Public Const Moneda As String = "Moneda"
            Public Const TipodeCambio As String = "TipodeCambio"
            Public Const TipoComprobante As String = "TipoComprobante"
            Public Const MetodoPago As String = "MetodoPago"
            Public Const LugarExpedicion As String = "LugarExpedicion"
            ''' <summary>
            ''' The CfdiRelacionado prefix is on the name only here: CfdiRelacionadoTipoRelacion
            ''' gives "TipoRelacion", whereas CfdiRelacionadoUUID keeps its full name as its text.
            ''' </summary>
            Public Const CfdiRelacionadoTipoRelacion As String = "TipoRelacion"
            Public Const CfdiRelacionadoUUID As String = "CfdiRelacionadoUUID"
            Public Const EmisorRFC As String = "EmisorRFC"
            Public Const EmisorRazonSocial As String = "EmisorRazonSocial"
            Public Const RegimenFiscal As String = "RegimenFiscal"
            Public Const ReceptorRFC As String = "ReceptorRFC"
            Public Const Nombre As String = "Nombre"
            Public Const UsoCFDI As String = "UsoCFDI"
            Public Const SNombre As String = "SNombre"
            ''' <summary>
            ''' SApellidoM and SApellidoP drop the leading S in their text, giving "ApellidoM" and
            ''' "ApellidoP", while SNombre keeps it as "SNombre".
            ''' </summary>
            Public Const SApellidoM As String = "ApellidoM"
            Public Const SApellidoP As String = "ApellidoP"
            Public Const ClaveProdServ As String = "ClaveProdServ"
            Public Const Cantidad As String = "Cantidad"
            Public Const ClaveUnidad As String = "ClaveUnidad"
            Public Const Descripcion As String = "Descripcion"
            Public Const ValorUnitario As String = "ValorUnitario"
            Public Const Importe As String = "Importe"
            ''' <summary>
            ''' The lowercase name xml gives "XmlSat", the same text as the Xml constant in
            ''' CLS_LogsErrorNomina_INFO. Bitacora likewise gives "IdBitacora" in both classes.
            ''' </summary>
            Public Const xml As String = "XmlSat"
            Public Const Bitacora As String = "IdBitacora"
            Public Const Cancelado As String = "Cancelado"
            Public Const FechaCancelacion As String = "FechaCancelacion"

        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
