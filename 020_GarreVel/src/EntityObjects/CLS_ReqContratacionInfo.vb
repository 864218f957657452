' Holds one String value per hiring requirement for a single document number. FieldNames maps each
' property to its stored field name through a matching identifier, and the class carries no logic
' of its own.
Namespace EntityObjects
Public Class CLS_ReqContratacionInfo

  Public Property Id() As Integer
  Public Property ActadeNacimiento() As String
  Public Property CartillaMilitar() As String
  Public Property Fotos() As String
  Public Property Solicitud() As String
  Public Property CartaRecomenda() As String
  Public Property CompDomicilio() As String
  Public Property CompEstudios() As String
  Public Property AfiliacionIMSS() As String
  Public Property Identificacion() As String
  Public Property CuentaAfore() As String
  Public Property ClaveCURP() As String
  Public Property ClaveRFC() As String
  Public Property CartaAntecedentes() As String
  Public Property LicenciaManejo() As String
  Public Property ConstanciaPerDed() As String

  Public Class FieldNames
    ''' <summary>
    ''' Id is the only field here without a cve prefix. Apart from ActadeNacimiento at cve128, the
    ''' requirement fields run consecutively in declaration order from cve242 (CartillaMilitar) to
    ''' cve255 (ConstanciaPerDed).
    ''' </summary>
    Public Const Id As String = "Num_Doc"
    Public Const ActadeNacimiento As String = "cve128"
    Public Const CartillaMilitar As String = "cve242"
    Public Const Fotos As String = "cve243"
    Public Const Solicitud As String = "cve244"
    Public Const CartaRecomenda As String = "cve245"
    Public Const CompDomicilio As String = "cve246"
    Public Const CompEstudios As String = "cve247"
    Public Const AfiliacionIMSS As String = "cve248"
    Public Const Identificacion As String = "cve249"
    Public Const CuentaAfore As String = "cve250"
    Public Const ClaveCURP As String = "cve251"
    Public Const ClaveRFC As String = "cve252"
    Public Const CartaAntecedentes As String = "cve253"
    Public Const LicenciaManejo As String = "cve254"
    Public Const ConstanciaPerDed As String = "cve255"
  End Class
End Class
End Namespace
