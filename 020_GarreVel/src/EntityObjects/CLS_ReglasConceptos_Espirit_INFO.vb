' Holds one concept rule header with its flags and catalog, plus a Detalle list of detail lines of
' type CLS_ReglasConceptos_Espirit_Det_INFO. FieldNames covers only the header columns, so the
' header fields and the Detail list must be filled from separate sources.
Namespace EntityObjects
Public Class CLS_ReglasConceptos_Espirit_INFO
#Region " Field Names "

  Public Class FieldNames
    Public Const Id As String = "Num_Doc"
    Public Const CLAVE_CONCEPTO As String = "CLAVE_CONCEPTO"
    Public Const CONCEPTO As String = "CONCEPTO"
    Public Const TIPO As String = "TIPO"
    ''' <summary>
    ''' This column is EXISTECONCEPTO, while the detail class uses EXISTCONCEPTO; the two strings
    ''' differ and are not interchangeable.
    ''' </summary>
    Public Const EXISTECONCEPTO As String = "EXISTECONCEPTO"
    Public Const EXCLUSIVO_TRABAJADOR As String = "EXCLUSIVO_TRABAJADOR"
    Public Const DOBLE_REFERENCIA As String = "DOBLE_REFERENCIA"
    Public Const CONSERVARTODO As String = "CONSERVARTODO"
    Public Const CATALOGO As String = "CATALOGO"
  End Class

#End Region
  Public Property Id As Integer
  Public Property CLAVE_CONCEPTO As String
  Public Property CONCEPTO As String
  Public Property TIPO As String
  Public Property EXISTECONCEPTO As Boolean
  ''' <summary>
  ''' EXCLUSIVO_TRABAJADOR and DOBLE_REFERENCIA are strings here, unlike the Boolean flags beside
  ''' them.
  ''' </summary>
  Public Property EXCLUSIVO_TRABAJADOR As String
  Public Property DOBLE_REFERENCIA As String
  Public Property CONSERVARTODO As Boolean
  Public Property CATALOGO As String

  ''' <summary>
  ''' Detalle is Nothing until a list is assigned, so it must be created before items are added.
  ''' </summary>
  Public Property Detalle As List(Of CLS_ReglasConceptos_Espirit_Det_INFO)

End Class
End Namespace
