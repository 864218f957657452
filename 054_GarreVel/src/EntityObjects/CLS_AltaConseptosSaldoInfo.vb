' Describes one concept record: its key, description, type and several coded settings, two exempt
' amounts, three concept texts, a calculation order and a related concept. Every value sits in a
' private field behind a property that stores and returns it unchanged, with no validation.
' FieldNames pairs each property with a same-named constant holding its column name. Id maps to
' Num_Doc, like the other entity classes.
Namespace EntityObjects
Public Class CLS_AltaConseptosSaldoInfo

#Region "Atributos Privados"
    ''' <summary>
    ''' Fields keep the language defaults until set: 0 for the Integer and Double ones, and Nothing
    ''' for the String ones.
    ''' </summary>
    Private _Id As Integer
    Private _Clave As String
    Private _Descripcion As String
    ''' <summary>
    ''' TipoConcepto, Vigente, Volumen, Frecuencia, Impresion and CalculoISPT are plain Strings, so
    ''' the class does not restrict which codes they accept. Any test of them must compare against
    ''' whatever text the data holds.
    ''' </summary>
    Private _TipoConcepto As String
    Private _Vigente As String
    Private _Volumen As String
    Private _Frecuencia As String
    Private _Impresion As String
    Private _CalculoISPT As String
    Private _CuentaAbono As String
    Private _CuentaCargo As String
    ''' <summary>
    ''' The two exempt amounts are independent Doubles, and neither is derived from the other here.
    ''' </summary>
    Private _CantExentaPesos As Double
    Private _CantExentaSalMin As Double
    Private _Consepto1 As String
    Private _Consepto2 As String
    Private _Consepto3 As String
    ''' <summary>
    ''' OrdendeCalculo is a Double, so a whole-number order such as 3 is stored as 3.0, and any sort
    ''' by it compares numerically rather than as text.
    ''' </summary>
    Private _OrdendeCalculo As Double
    Private _Variabilidad As String
    ''' <summary>
    ''' ConceptoRelacionado is a free String mapped to a cve column, like Clave, and nothing here
    ''' checks it against any other record.
    ''' </summary>
    Private _ConceptoRelacionado As String
#End Region

#Region "Propiedades Publicas"
    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property
    Public Property Clave As String
        Get
            Return _Clave
        End Get
        Set(value As String)
            _Clave = value
        End Set
    End Property
    Public Property Descripcion As String
        Get
            Return _Descripcion
        End Get
        Set(value As String)
            _Descripcion = value
        End Set
    End Property
    Public Property TipoConcepto As String
        Get
            Return _TipoConcepto
        End Get
        Set(value As String)
            _TipoConcepto = value
        End Set
    End Property
    Public Property Vigente As String
        Get
            Return _Vigente
        End Get
        Set(value As String)
            _Vigente = value
        End Set
    End Property
    Public Property Volumen As String
        Get
            Return _Volumen
        End Get
        Set(value As String)
            _Volumen = value
        End Set
    End Property
    Public Property Frecuencia As String
        Get
            Return _Frecuencia
        End Get
        Set(value As String)
            _Frecuencia = value
        End Set
    End Property
    Public Property Impresion As String
        Get
            Return _Impresion
        End Get
        Set(value As String)
            _Impresion = value
        End Set
    End Property
    Public Property CalculoISPT As String
        Get
            Return _CalculoISPT
        End Get
        Set(value As String)
            _CalculoISPT = value
        End Set
    End Property
    Public Property CuentaAbono As String
        Get
            Return _CuentaAbono
        End Get
        Set(value As String)
            _CuentaAbono = value
        End Set
    End Property
    Public Property CuentaCargo As String
        Get
            Return _CuentaCargo
        End Get
        Set(value As String)
            _CuentaCargo = value
        End Set
    End Property
    Public Property CantExentaPesos As Double
        Get
            Return _CantExentaPesos
        End Get
        Set(value As Double)
            _CantExentaPesos = value
        End Set
    End Property
    Public Property CantExentaSalMin As Double
        Get
            Return _CantExentaSalMin
        End Get
        Set(value As Double)
            _CantExentaSalMin = value
        End Set
    End Property
    ''' <summary>
    ''' Consepto1 to Consepto3 are three separate text slots mapped to the consecutive columns
    ''' txt541 to txt543. Code reading them must handle each one being Nothing when unset.
    ''' </summary>
    Public Property Consepto1 As String
        Get
            Return _Consepto1
        End Get
        Set(value As String)
            _Consepto1 = value
        End Set
    End Property
    Public Property Consepto2 As String
        Get
            Return _Consepto2
        End Get
        Set(value As String)
            _Consepto2 = value
        End Set
    End Property
    Public Property Consepto3 As String
        Get
            Return _Consepto3
        End Get
        Set(value As String)
            _Consepto3 = value
        End Set
    End Property
    Public Property OrdendeCalculo As Double
        Get
            Return _OrdendeCalculo
        End Get
        Set(value As Double)
            _OrdendeCalculo = value
        End Set
    End Property
    Public Property Variabilidad As String
        Get
            Return _Variabilidad
        End Get
        Set(value As String)
            _Variabilidad = value
        End Set
    End Property
    Public Property ConceptoRelacionado As String
        Get
            Return _ConceptoRelacionado
        End Get
        Set(value As String)
            _ConceptoRelacionado = value
        End Set
    End Property
#End Region

#Region "Nombrado de Capos para Operaciones"
    ''' <summary>
    ''' The prefix of each coded name follows the property type: num names go to Double properties,
    ''' and cve and txt names go to String ones, so a new field should keep that pairing.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        Public Const Clave As String = "cve319"
        Public Const Descripcion As String = "txt540"
        Public Const TipoConcepto As String = "cve320"
        Public Const Vigente As String = "cve321"
        Public Const Volumen As String = "cve322"
        Public Const Frecuencia As String = "cve323"
        Public Const Impresion As String = "cve324"
        Public Const CalculoISPT As String = "cve325"
        Public Const CuentaAbono As String = "cve326"
        Public Const CuentaCargo As String = "cve327"
        Public Const CantExentaPesos As String = "num311"
        Public Const CantExentaSalMin As String = "num312"
        Public Const Consepto1 As String = "txt541"
        Public Const Consepto2 As String = "txt542"
        Public Const Consepto3 As String = "txt543"
        Public Const OrdendeCalculo As String = "num313"
        Public Const Variabilidad As String = "txt544"
        Public Const ConceptoRelacionado As String = "cve328"
    End Class
#End Region

#Region "Constructores"

#End Region

End Class
End Namespace
