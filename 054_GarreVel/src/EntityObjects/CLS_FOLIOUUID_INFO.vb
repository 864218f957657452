' Holds seventeen string constants in the FieldNames.Header layout, with no instance members. They
' repeat the first seventeen constants of CLS_ReciboNomina_INFO.FieldNames.Header, with identical
' names and text.
Namespace EntityObjects
Public Class CLS_FOLIOUUID_INFO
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
            ''' Spelled "Num_Doc" here, unlike the "NUM_DOC" in most sibling classes, so a
            ''' case-sensitive comparison between the two texts does not match.
            ''' </summary>
            Public Const Id As String = "Num_Doc"
            Public Const Version As String = "Version"
            Public Const Serie As String = "Serie"
            Public Const Folio As String = "Folio"
            Public Const Fecha As String = "Fecha"
            Public Const UUID As String = "UUID"
            ''' <summary>
            ''' Sello gives "SATSello", not "Sello"; every constant below gives text equal to its
            ''' name.
            ''' </summary>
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
        End Class
#End Region

    End Class
#End Region

End Class
End Namespace
