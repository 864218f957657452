' Supplies only column-name constants under FieldNames.Header for rows with two RFCs, Ejercicio,
' Periodo and MontosPe; the class declares no properties.
Namespace EntityObjects
Public Class CLS_EmpleadosSubsidio_INFO

#Region " Field Names "

  Public Class FieldNames

    Public Class Header

      Public Const Id As String = "NUM_DOC"
      Public Const RFCEmisor As String = "RFCEmisor"
      Public Const RFCReceptor As String = "RFCReceptor"
      Public Const Ejercicio As String = "Ejercicio"
      Public Const Periodo As String = "Periodo"
      Public Const MontosPe As String = "MontosPe"

    End Class

  End Class

#End Region

#Region " Properties "


#End Region

End Class

End Namespace
