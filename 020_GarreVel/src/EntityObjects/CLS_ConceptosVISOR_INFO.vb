' Supplies only column-name constants, nested under FieldNames.Header, for concept rows carrying
' amount, base, period and regime data; the class declares no properties, so callers index rows by
' these strings directly.
Namespace EntityObjects
Public Class CLS_ConceptosVISOR_INFO

#Region " Field Names "

  Public Class FieldNames

    Public Class Header

      Public Const Id As String = "NUM_DOC"
      Public Const Concepto As String = "Concepto"
      ''' <summary>
      ''' The member names Branch and Import differ from their column texts, so lookups must use the
      ''' constant values.
      ''' </summary>
      Public Const Branch As String = "Dependecia"
      Public Const RFCEmpresa As String = "RFC"
      Public Const Bitacora As String = "Bitacora"
      Public Const Periodo As String = "Periodo"
      Public Const Clase As String = "Clase"
      Public Const Condicion As String = "Condicion"
      Public Const Tipo As String = "Tipo"
      Public Const Import As String = "Importe"
      Public Const Base As String = "Base"
      Public Const TipoRegimen As String = "TipoRegimen"
      Public Const Clave As String = "Clave"

    End Class

  End Class

#End Region

#Region " Properties "


#End Region
End Class

End Namespace
