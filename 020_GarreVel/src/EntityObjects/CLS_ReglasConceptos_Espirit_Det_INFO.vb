' Holds one detail line of a concept rule; CLS_ReglasConceptos_Espirit_INFO keeps a list of these
' in Detalle.
Namespace EntityObjects
Public Class CLS_ReglasConceptos_Espirit_Det_INFO
#Region " Field Names "

  Public Class FieldNames
    Public Const Id As String = "Num_Doc"
    ''' <summary>
    ''' Several of these columns carry a _DET suffix that the property names lack, so mapping must
    ''' use the constants.
    ''' </summary>
    Public Const CLAVE_CONCEPTO As String = "CLAVE_CONCEPTO_DET"
    Public Const CONCEPTO As String = "CONCEPTO_DET"
    Public Const TIPO As String = "TIPO_DET"
    Public Const OPERACION As String = "OPERACION"
    Public Const CONSERVAR As String = "CONSERVAR"
    Public Const EXISTCONCEPTO As String = "EXISTCONCEPTO"
    Public Const CATALOGO As String = "CATALOGO_DET"
  End Class

#End Region
  Public Property Id As Integer
  Public Property CLAVE_CONCEPTO As String
  Public Property CONCEPTO As String
  Public Property TIPO As String
  ''' <summary>
  ''' The three Boolean flags start as False when a row does not set them.
  ''' </summary>
  Public Property OPERACION As Boolean
  Public Property CONSERVAR As Boolean
  Public Property EXISTCONCEPTO As Boolean
  Public Property CATALOGO As String

End Class
End Namespace
