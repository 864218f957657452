' Holds one concept record as a mutable data object. Each value has a private backing field and a
' public read-write property, and the nested FieldNames class pairs each property name with a
' string key. The class reads and writes nothing outside itself, so the caller fills the
' properties and can use the FieldNames constants to match them to external keys. No setter
' validates, trims or converts, so any value assigned, including Nothing or an empty string, comes
' back unchanged. No call order is needed beyond construction.
Namespace EntityObjects
''' <summary>
''' There is no Equals or GetHashCode override, so two instances holding identical values are still
''' distinct objects to reference comparisons and to collections keyed on the instance; copying a
''' record means assigning each property in turn.
''' </summary>
Public Class CLS_ConceptosInfo

#Region "Constructores y cerradores"

    ''' <summary>
    ''' Leaves every field at its .NET default: Id and each Double member at 0, and each String
    ''' member at Nothing. A reader that takes a String value before it is set therefore gets
    ''' Nothing rather than an empty string, and an unset number cannot be told apart from an
    ''' explicit 0.
    ''' </summary>
    Public Sub New()

    End Sub


#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Each property below passes straight through to its own private field: the getter returns the
    ''' field and the setter stores the value with no range check or change notification, so rules
    ''' on allowed values must be enforced by whoever assigns them.
    ''' </summary>
    Private _Id As Int32
    ''' <summary>
    ''' Typed Int32, so a source value above 2,147,483,647 or below -2,147,483,648, or one with a
    ''' fraction, needs a conversion by the caller before it can be stored; its FieldNames key is
    ''' num_doc rather than the property name.
    ''' </summary>
    Public Property Id() As Int32
        Get
            Return _Id
        End Get
        Set(ByVal value As Int32)
            _Id = value
        End Set
    End Property
    ''' <summary>
    ''' Descripcion and the three Concepto properties are separate strings; none is built from
    ''' another, so changing one leaves the rest untouched.
    ''' </summary>
    Private _Descripcion As String
    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal value As String)
            _Descripcion = value
        End Set
    End Property
    Private _Concepto1 As String
    Public Property Concepto1() As String
        Get
            Return _Concepto1
        End Get
        Set(ByVal value As String)
            _Concepto1 = value
        End Set
    End Property
    Private _Concepto2 As String
    Public Property Concepto2() As String
        Get
            Return _Concepto2
        End Get
        Set(ByVal value As String)
            _Concepto2 = value
        End Set
    End Property
    Private _Concepto3 As String
    Public Property Concepto3() As String
        Get
            Return _Concepto3
        End Get
        Set(ByVal value As String)
            _Concepto3 = value
        End Set
    End Property
    Private _Clave As String
    Public Property Clave() As String
        Get
            Return _Clave
        End Get
        Set(ByVal value As String)
            _Clave = value
        End Set
    End Property
    Private _TipoConcepto As String
    Public Property TipoConcepto() As String
        Get
            Return _TipoConcepto
        End Get
        Set(ByVal value As String)
            _TipoConcepto = value
        End Set
    End Property
    ''' <summary>
    ''' Vigente, like most members here, is a String rather than a Boolean, so the class never
    ''' limits it to a fixed set of values. Code comparing it must match the stored text exactly,
    ''' case included, unless it compares case-insensitively.
    ''' </summary>
    Private _Vigente As String
    Public Property Vigente() As String
        Get
            Return _Vigente
        End Get
        Set(ByVal value As String)
            _Vigente = value
        End Set
    End Property
    Private _Volumen As String
    Public Property Volumen() As String
        Get
            Return _Volumen
        End Get
        Set(ByVal value As String)
            _Volumen = value
        End Set
    End Property
    Private _Frecuencia As String
    Public Property Frecuencia() As String
        Get
            Return _Frecuencia
        End Get
        Set(ByVal value As String)
            _Frecuencia = value
        End Set
    End Property
    Private _Impresion As String
    Public Property Impresion() As String
        Get
            Return _Impresion
        End Get
        Set(ByVal value As String)
            _Impresion = value
        End Set
    End Property
    Private _CalculoISPT As String
    Public Property CalculoISPT() As String
        Get
            Return _CalculoISPT
        End Get
        Set(ByVal value As String)
            _CalculoISPT = value
        End Set
    End Property
    ''' <summary>
    ''' CuentaAbono and CuentaCargo are independent strings; assigning one neither sets nor checks
    ''' the other.
    ''' </summary>
    Private _CuentaAbono As String
    Public Property CuentaAbono() As String
        Get
            Return _CuentaAbono
        End Get
        Set(ByVal value As String)
            _CuentaAbono = value
        End Set
    End Property
    Private _CuentaCargo As String
    Public Property CuentaCargo() As String
        Get
            Return _CuentaCargo
        End Get
        Set(ByVal value As String)
            _CuentaCargo = value
        End Set
    End Property
    ''' <summary>
    ''' CantExentaPesos and CantExentaSalMin are separate Doubles, and neither is computed from the
    ''' other here. As binary floating point, a value such as 0.1 is stored inexactly, so adding 0.1
    ''' ten times gives 0.9999999999999999 rather than 1; round before comparing or displaying.
    ''' </summary>
    Private _CantExentaPesos As Double
    Public Property CantExentaPesos() As Double
        Get
            Return _CantExentaPesos
        End Get
        Set(ByVal value As Double)
            _CantExentaPesos = value
        End Set
    End Property
    Private _CantExentaSalMin As Double
    Public Property CantExentaSalMin() As Double
        Get
            Return _CantExentaSalMin
        End Get
        Set(ByVal value As Double)
            _CantExentaSalMin = value
        End Set
    End Property
    ''' <summary>
    ''' OrdenCalculo is a Double. Whole numbers are held exactly up to 9,007,199,254,740,992, so any
    ''' ordering on it treats integer values as expected. A fractional value such as 2.5 would fall
    ''' between 2 and 3.
    ''' </summary>
    Private _OrdenCalculo As Double
    Public Property OrdenCalculo() As Double
        Get
            Return _OrdenCalculo
        End Get
        Set(ByVal value As Double)
            _OrdenCalculo = value
        End Set
    End Property
    Private _Variabilidad As String
    Public Property Variabilidad() As String
        Get
            Return _Variabilidad
        End Get
        Set(ByVal value As String)
            _Variabilidad = value
        End Set
    End Property
    ''' <summary>
    ''' AplicaParaFiniquito is a String keyed cve338, while APLICA_FINIQUITO further down is a
    ''' Double with its own key. The two are not linked, so setting one leaves the other at its
    ''' previous value.
    ''' </summary>
    Private _AplicaParaFiniquito As String
    Public Property AplicaParaFiniquito() As String
        Get
            Return _AplicaParaFiniquito
        End Get
        Set(ByVal value As String)
            _AplicaParaFiniquito = value
        End Set
    End Property
    Private _AplicaParaSaldos As String
    Public Property AplicaParaSaldos() As String
        Get
            Return _AplicaParaSaldos
        End Get
        Set(ByVal value As String)
            _AplicaParaSaldos = value
        End Set
    End Property
    Private _Resta As String
    Public Property Resta() As String
        Get
            Return _Resta
        End Get
        Set(ByVal value As String)
            _Resta = value
        End Set
    End Property
    Private _TipoCaptura As String
    Public Property TipoCaptura() As String
        Get
            Return _TipoCaptura
        End Get
        Set(ByVal value As String)
            _TipoCaptura = value
        End Set
    End Property
    ''' <summary>
    ''' OrdenImpresion is stored apart from OrdenCalculo, so the two can hold different numbers for
    ''' the same record.
    ''' </summary>
    Private _OrdenImpresion As Double
    Public Property OrdenImpresion() As Double
        Get
            Return _OrdenImpresion
        End Get
        Set(ByVal value As Double)
            _OrdenImpresion = value
        End Set
    End Property
    Private _Totaliza As String

    Public Property Totaliza() As String
        Get
            Return _Totaliza
        End Get
        Set(ByVal value As String)
            _Totaliza = value
        End Set
    End Property
    Private _APLICA_FINIQUITO As Double
    Public Property APLICA_FINIQUITO() As Double
        Get
            Return _APLICA_FINIQUITO
        End Get
        Set(ByVal value As Double)
            _APLICA_FINIQUITO = value
        End Set
    End Property
    ''' <summary>
    ''' RENGLONDEM is a Double while RUBRODEM beside it is a String, so a caller loading both must
    ''' convert each to its own type.
    ''' </summary>
    Private _RENGLONDEM As Double
    Public Property RENGLONDEM() As Double
        Get
            Return _RENGLONDEM
        End Get
        Set(ByVal value As Double)
            _RENGLONDEM = value
        End Set
    End Property
    Private _RUBRODEM As String
    Public Property RUBRODEM() As String
        Get
            Return _RUBRODEM
        End Get
        Set(ByVal value As String)
            _RUBRODEM = value
        End Set
    End Property
    ''' <summary>
    ''' EGPGrupo is also a Double, so source text with leading zeros, such as 007, becomes 7 once
    ''' converted into it.
    ''' </summary>
    Private _EGPGrupo As Double
    Public Property EGPGrupo() As Double
        Get
            Return _EGPGrupo
        End Get
        Set(ByVal value As Double)
            _EGPGrupo = value
        End Set
    End Property
    Private _GTOAUSE As String
    Public Property GTOAUSE() As String
        Get
            Return _GTOAUSE
        End Get
        Set(ByVal value As String)
            _GTOAUSE = value
        End Set
    End Property
    Private _APLICA_PSN As String
    Public Property APLICA_PSN() As String
        Get
            Return _APLICA_PSN
        End Get
        Set(ByVal value As String)
            _APLICA_PSN = value
        End Set
    End Property
    Private _REF_CRUZADA As String
    Public Property REF_CRUZADA() As String
        Get
            Return _REF_CRUZADA
        End Get
        Set(ByVal value As String)
            _REF_CRUZADA = value
        End Set
    End Property
    Private _CAPTURAS_CEROS As String
    Public Property CAPTURAS_CEROS() As String
        Get
            Return _CAPTURAS_CEROS
        End Get
        Set(ByVal value As String)
            _CAPTURAS_CEROS = value
        End Set
    End Property
    Private _APLICA_IETU As String
    Public Property APLICA_IETU() As String
        Get
            Return _APLICA_IETU
        End Get
        Set(ByVal value As String)
            _APLICA_IETU = value
        End Set
    End Property
    Private _REFERENCIA_SAT As String
    Public Property REFERENCIA_SAT() As String
        Get
            Return _REFERENCIA_SAT
        End Get
        Set(ByVal value As String)
            _REFERENCIA_SAT = value
        End Set
    End Property
    Private _APLICA_POLIZA As String

    Public Property APLICA_POLIZA() As String
        Get
            Return _APLICA_POLIZA
        End Get
        Set(ByVal value As String)
            _APLICA_POLIZA = value
        End Set
    End Property

    ''' <summary>
    ''' From here the lowercase members keep the same casing as their FieldNames keys. Visual Basic
    ''' identifiers are case-insensitive, so a new member that differs from an existing one only in
    ''' case will not compile.
    ''' </summary>
    Private _aplicar_nomina As String
    Public Property aplicar_nomina() As String
        Get
            Return _aplicar_nomina
        End Get
        Set(ByVal value As String)
            _aplicar_nomina = value
        End Set
    End Property

    Private _aplicar_ptu As String
    Public Property aplicar_ptu() As String
        Get
            Return _aplicar_ptu
        End Get
        Set(ByVal value As String)
            _aplicar_ptu = value
        End Set
    End Property

    Private _aplicar_aguinaldo As String
    Public Property aplicar_aguinaldo() As String
        Get
            Return _aplicar_aguinaldo
        End Get
        Set(ByVal value As String)
            _aplicar_aguinaldo = value
        End Set
    End Property

    Private _aplicar_fondoahorro As String
    Public Property aplicar_fondoahorro() As String
        Get
            Return _aplicar_fondoahorro
        End Get
        Set(ByVal value As String)
            _aplicar_fondoahorro = value
        End Set
    End Property

    Private _aplicar_especial As String
    Public Property aplicar_especial() As String
        Get
            Return _aplicar_especial
        End Get
        Set(ByVal value As String)
            _aplicar_especial = value
        End Set
    End Property

    Private _criterio_calculo As String
    Public Property criterio_calculo() As String
        Get
            Return _criterio_calculo
        End Get
        Set(ByVal value As String)
            _criterio_calculo = value
        End Set
    End Property

    Private _REC_NOM As String
    Public Property REC_NOM() As String
        Get
            Return _REC_NOM
        End Get
        Set(ByVal value As String)
            _REC_NOM = value
        End Set
    End Property
    ''' <summary>
    ''' REC_NOM, REC_PA and REC_SIN are three separate Strings with keys of the same text; none is
    ''' derived from another.
    ''' </summary>
    Private _REC_PA As String
    Public Property REC_PA() As String
        Get
            Return _REC_PA
        End Get
        Set(ByVal value As String)
            _REC_PA = value
        End Set
    End Property
    Private _REC_SIN As String
    Public Property REC_SIN() As String
        Get
            Return _REC_SIN
        End Get
        Set(ByVal value As String)
            _REC_SIN = value
        End Set
    End Property
    Private _CATEGORIA As String
    Public Property CATEGORIA() As String
        Get
            Return _CATEGORIA
        End Get
        Set(ByVal value As String)
            _CATEGORIA = value
        End Set
    End Property
    Private _APLICA_DEPTO As String
    Public Property APLICA_DEPTO() As String
        Get
            Return _APLICA_DEPTO
        End Get
        Set(ByVal value As String)
            _APLICA_DEPTO = value
        End Set
    End Property
    Private _AUXILIAR1 As String
    Public Property AUXILIAR1() As String
        Get
            Return _AUXILIAR1
        End Get
        Set(ByVal value As String)
            _AUXILIAR1 = value
        End Set
    End Property
    Private _AUXILIAR2 As String
    Public Property AUXILIAR2() As String
        Get
            Return _AUXILIAR2
        End Get
        Set(ByVal value As String)
            _AUXILIAR2 = value
        End Set
    End Property
    ''' <summary>
    ''' DESGLOZAR is spelled the same way in the property and in its key, so renaming one without
    ''' the other breaks any pairing done by name.
    ''' </summary>
    Private _DESGLOZAR As String
    Public Property DESGLOZAR() As String
        Get
            Return _DESGLOZAR
        End Get
        Set(ByVal value As String)
            _DESGLOZAR = value
        End Set
    End Property
    Private _EXENTO_UMA As String
    Public Property EXENTO_UMA() As String
        Get
            Return _EXENTO_UMA
        End Get
        Set(ByVal value As String)
            _EXENTO_UMA = value
        End Set
    End Property

#End Region


#Region "Clase FieldNames"
    ''' <summary>
    ''' Public Const strings are copied into calling code at compile time, so changing a value here
    ''' requires rebuilding every assembly that reads it. Keys from Id through Totaliza differ from
    ''' their member names, while the later ones equal them.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' num_doc is all lowercase here, while the Id key in the two configuration classes below
        ''' is Num_Doc; a case-sensitive lookup that uses the wrong class's constant would miss.
        ''' </summary>
        Public Const Id As String = "num_doc"
        Public Const Descripcion As String = "txt79"
        Public Const Concepto1 As String = "txt80"
        Public Const Concepto2 As String = "txt81"
        Public Const Concepto3 As String = "txt82"
        Public Const Clave As String = "cve93"
        Public Const TipoConcepto As String = "cve94"
        Public Const Vigente As String = "cve95"
        Public Const Volumen As String = "cve96"
        Public Const Frecuencia As String = "cve97"
        Public Const Impresion As String = "cve98"
        Public Const CalculoISPT As String = "cve99"
        Public Const CuentaAbono As String = "cve100"
        Public Const CuentaCargo As String = "cve101"
        Public Const CantExentaPesos As String = "num62"
        Public Const CantExentaSalMin As String = "num63"
        Public Const OrdenCalculo As String = "num64"
        Public Const Variabilidad As String = "txt509"
        Public Const AplicaParaFiniquito As String = "cve338"
        Public Const AplicaParaSaldos As String = "cve344"
        Public Const Resta As String = "cve345"
        Public Const TipoCaptura As String = "txt571"
        Public Const OrdenImpresion As String = "num340"
        Public Const Totaliza As String = "cve350"
        ''' <summary>
        ''' From this constant down, each key is spelled exactly like its constant name, so adding a
        ''' member in that style means adding a constant with the same text.
        ''' </summary>
        Public Const APLICA_FINIQUITO As String = "APLICA_FINIQUITO"
        Public Const RENGLONDEM As String = "RENGLONDEM"
        Public Const RUBRODEM As String = "RUBRODEM"
        Public Const EGPGrupo As String = "EGPGrupo"
        Public Const GTOAUSE As String = "GTOAUSE"
        Public Const APLICA_PSN As String = "APLICA_PSN"
        Public Const REF_CRUZADA As String = "REF_CRUZADA"
        Public Const CAPTURAS_CEROS As String = "CAPTURAS_CEROS"
        Public Const APLICA_IETU As String = "APLICA_IETU"
        Public Const REFERENCIA_SAT As String = "REFERENCIA_SAT"
        Public Const APLICA_POLIZA As String = "APLICA_POLIZA"
        Public Const aplicar_nomina As String = "aplicar_nomina"
        Public Const aplicar_ptu As String = "aplicar_ptu"
        Public Const aplicar_aguinaldo As String = "aplicar_aguinaldo"
        Public Const aplicar_fondoahorro As String = "aplicar_fondoahorro"
        Public Const aplicar_especial As String = "aplicar_especial"
        Public Const criterio_calculo As String = "criterio_calculo"
        Public Const REC_NOM As String = "REC_NOM"
        Public Const REC_PA As String = "REC_PA"
        Public Const REC_SIN As String = "REC_SIN"
        Public Const CATEGORIA As String = "CATEGORIA"
        Public Const APLICA_DEPTO As String = "APLICA_DEPTO"
        Public Const AUXILIAR1 As String = "AUXILIAR1"
        Public Const AUXILIAR2 As String = "AUXILIAR2"
        Public Const DESGLOZAR As String = "DESGLOZAR"
        Public Const CLASE As String = "CLASE"
        Public Const PS_FISCAL As String = "PS_FISCAL"
        Public Const APLICA_UMA As String = "APLICA_UMA"
        Public Const EXENTO_UMA As String = "EXENTO_UMA"
    End Class
#End Region

End Class
End Namespace
