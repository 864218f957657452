' Defines, in FieldNames.Header, only the column texts for stored payroll receipts: the row and
' receipt ids, the issuer RFC, the UUID, the XML under the column "XmlSat", and a cancellation
' flag and date.
Namespace EntityObjects
Public Class CLS_NominaXmlNorberia_INFO
    Public Class FieldNames

        Public Class Header
            Public Const Id As String = "Num_Doc"
            Public Const IdRecibo As String = "IdReciboNomina"
            Public Const EmisorRFC As String = "EmisorRFC"
            Public Const UUID As String = "UUID"
            Public Const xml As String = "XmlSat"
            Public Const Cancelado As String = "Cancelado"
            Public Const FechaCancelacion As String = "FechaCancelacion"
        End Class
    End Class
End Class
End Namespace
