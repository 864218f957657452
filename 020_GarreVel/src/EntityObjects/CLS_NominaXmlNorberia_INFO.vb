' Supplies only column-name constants under FieldNames.Header for rows holding a receipt id,
' issuer RFC, UUID, XML content and cancellation data; the class declares no properties.
Namespace EntityObjects
Public Class CLS_NominaXmlNorberia_INFO

#Region " Field Names "

  Public Class FieldNames

    ''' <summary>
    ''' Atributos mapeados con la base de datos sqlserver
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Header
      Public Const Id As String = "Num_Doc"
      Public Const IdRecibo As String = "IdReciboNomina"
      Public Const EmisorRFC As String = "EmisorRFC"
      Public Const UUID As String = "UUID"
      ''' <summary>
      ''' The constant named xml resolves to XmlSat, so the member name cannot be used as the
      ''' column.
      ''' </summary>
      Public Const xml As String = "XmlSat"
      Public Const Cancelado As String = "Cancelado"
      Public Const FechaCancelacion As String = "FechaCancelacion"

    End Class

  End Class

#End Region

#Region " Propiedades principales del objeto "


#End Region

End Class

End Namespace
