' Holds one record's values as auto-properties, with a nested FieldNames class whose string
' constants give the stored field name for each property of the same name. The two halves are
' linked only by matching identifiers, so adding or renaming a property means changing the
' matching constant by hand.
Namespace  EntityObjects
Public Class CLS_RegistrosPatronalesInfo

  Public Property Id() As Integer
  Public Property Nombre() As String
  Public Property GuiaMagnetica() As String
  Public Property Actividad() As String
  Public Property RepresentanteLegal() As String
  Public Property Clave() As String
  Public Property ZonaEconomica() As String
  Public Property OcupacionRepLegal() As String
  Public Property Poblacion() As String
  Public Property Municipio() As String
  Public Property Estado() As String
  Public Property Calle() As String
  Public Property Colonia() As String
  Public Property CodigoPostal() As Double
  Public Property RiesgodeTrabajo() As Double
  Public Property Clase() As String
  Public Property Telefono1() As String
  Public Property Telefono2() As String
  Public Property Telefono3() As String
  Public Property RFC() As String
  Public Property Refunica() As Integer
  ''' <summary>
  ''' The num-prefixed constants, num154 and num156, belong to the two Double properties. Refunica
  ''' is the only Integer field besides Id and keeps its own lowercase name.
  ''' </summary>
  Public Class FieldNames
    Public Const Id As String = "Num_Doc"
    Public Const Nombre As String = "txt8"
    Public Const GuiaMagnetica As String = "txt9"
    Public Const Actividad As String = "txt10"
    Public Const RepresentanteLegal As String = "txt11"
    Public Const Clave As String = "cve13"
    Public Const ZonaEconomica As String = "cve14"
    Public Const OcupacionRepLegal As String = "txt319"
    Public Const Poblacion As String = "txt320"
    Public Const Municipio As String = "txt321"
    Public Const Estado As String = "txt322"
    Public Const Calle As String = "txt323"
    Public Const Colonia As String = "txt324"
    Public Const CodigoPostal As String = "num154"
    Public Const RiesgodeTrabajo As String = "num156"
    Public Const Clase As String = "txt329"
    Public Const Telefono1 As String = "txt330"
    Public Const Telefono2 As String = "txt331"
    Public Const Telefono3 As String = "txt332"
    Public Const RFC As String = "txt494"
    Public Const Refunica As String = "refunica"
  End Class
End Class
End Namespace
