' Holds one row of monthly amounts for a worker and concept pair within a year, together with
' company and worker identifiers, a description and a type. Each property has a FieldNames
' constant of the same name holding its column text, and for most of them the two strings match
' exactly. Code loading or saving this record reads each column through its constant into the
' matching property.
Namespace EntityObjects
Public Class CLS_Acum_M_Espirit_INFO
#Region " Field Names "

  Public Class FieldNames
    Public Const Id As String = "Num_Doc"
    Public Const ClaveTrabajador As String = "CLAVE_TRABAJADOR"
    Public Const ClaveConcepto As String = "CLAVE_CONCEPTO"
    Public Const ANIO As String = "ANIO"
    Public Const Enero As String = "Enero"
    Public Const Febrero As String = "Febrero"
    Public Const Marzo As String = "Marzo"
    Public Const Abril As String = "Abril"
    Public Const Mayo As String = "Mayo"
    Public Const Junio As String = "Junio"
    Public Const Julio As String = "Julio"
    Public Const Agosto As String = "Agosto"
    Public Const Septiembre As String = "Septiembre"
    Public Const Octubre As String = "Octubre"
    Public Const Noviembre As String = "Noviembre"
    Public Const Diciembre As String = "Diciembre"
    Public Const clave_empresa As String = "clave_empresa"
    Public Const DESCRIPCION As String = "DESCRIPCION"
    Public Const TIPO As String = "TIPO"
    Public Const RFC_EMPRESA As String = "RFC_EMPRESA"
    Public Const RFC_TRABAJADOR As String = "RFC_TRABAJADOR"
    Public Const REFERENCIA_SAT As String = "REFERENCIA_SAT"
  End Class

#End Region

  Public Property Id As Integer
  Public Property ClaveTrabajador As String
  Public Property ClaveConcepto As String
  ''' <summary>
  ''' ANIO is typed Double like the month amounts, so a year value read from the row is stored as a
  ''' floating number.
  ''' </summary>
  Public Property ANIO As Double
  ''' <summary>
  ''' Each month property starts at 0 when not assigned, so a month absent from the source reads as
  ''' zero rather than as missing.
  ''' </summary>
  Public Property Enero As Double
  Public Property Febrero As Double
  Public Property Marzo As Double
  Public Property Abril As Double
  Public Property Mayo As Double
  Public Property Junio As Double
  Public Property Julio As Double
  Public Property Agosto As Double
  Public Property Septiembre As Double
  Public Property Octubre As Double
  Public Property Noviembre As Double
  Public Property Diciembre As Double

  ''' <summary>
  ''' These string properties stay Nothing until assigned, so callers that concatenate or compare
  ''' them should expect Nothing for unset values.
  ''' </summary>
  Public Property clave_empresa As String
  Public Property DESCRIPCION As String
  Public Property TIPO As String

  ''' <summary>
  ''' Both RFC values are plain strings, and no format or length is checked here.
  ''' </summary>
  Public Property RFC_EMPRESA As String
  Public Property RFC_TRABAJADOR As String

  Public Property REFERENCIA_SAT As String

End Class

End Namespace
