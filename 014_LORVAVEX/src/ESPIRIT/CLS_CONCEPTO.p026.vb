Namespace ESPIRIT
' Lo que FINIQUITOS (026, NC620010_01) pide a CLS_CONCEPTO: el texto de la captura del
' concepto, que la forma lleva y trae entre la tabla de conceptos del finiquito y el concepto.
Partial Public Class CLS_CONCEPTO

    Public Property Captura As String

End Class
End Namespace
