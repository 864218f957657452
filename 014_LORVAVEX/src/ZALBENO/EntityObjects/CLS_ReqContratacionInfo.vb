' Records, for one document number, which hiring requirements are held, with one String property
' per requirement plus an integer Id. Each property is a plain field wrapper with no checks. The
' nested FieldNames class gives the external key for each property, and a loader or saver is
' expected to walk those keys and move values to and from the properties of the same name. Because
' every requirement is typed String, the class has no notion of which values count as present or
' absent. An unassigned requirement reads back as Nothing rather than an empty string.
Namespace ZALBENO.EntityObjects
    Public Class CLS_ReqContratacionInfo

        ''' <summary>
        ''' Id defaults to 0 on a new instance, so this class alone cannot tell a record that was
        ''' never loaded from one whose document number really is 0.
        ''' </summary>
        Private _Id As Integer
        Public Property Id() As Integer
            Get
                Return _Id
            End Get
            Set(ByVal value As Integer)
                _Id = value
            End Set
        End Property

        ''' <summary>
        ''' ActadeNacimiento is the first of fifteen requirement properties that all share the same
        ''' private field plus Get/Set shape. Adding a requirement means adding both a property and
        ''' a matching FieldNames constant.
        ''' </summary>
        Private _ActadeNacimiento As String
        Public Property ActadeNacimiento() As String
            Get
                Return _ActadeNacimiento
            End Get
            Set(ByVal value As String)
                _ActadeNacimiento = value
            End Set
        End Property

        Private _CartillaMilitar As String
        Public Property CartillaMilitar() As String
            Get
                Return _CartillaMilitar
            End Get
            Set(ByVal value As String)
                _CartillaMilitar = value
            End Set
        End Property

        Private _Fotos As String
        Public Property Fotos() As String
            Get
                Return _Fotos
            End Get
            Set(ByVal value As String)
                _Fotos = value
            End Set
        End Property

        Private _Solicitud As String
        Public Property Solicitud() As String
            Get
                Return _Solicitud
            End Get
            Set(ByVal value As String)
                _Solicitud = value
            End Set
        End Property

        Private _CartaRecomenda As String
        Public Property CartaRecomenda() As String
            Get
                Return _CartaRecomenda
            End Get
            Set(ByVal value As String)
                _CartaRecomenda = value
            End Set
        End Property

        Private _CompDomicilio As String
        Public Property CompDomicilio() As String
            Get
                Return _CompDomicilio
            End Get
            Set(ByVal value As String)
                _CompDomicilio = value
            End Set
        End Property

        Private _CompEstudios As String
        Public Property CompEstudios() As String
            Get
                Return _CompEstudios
            End Get
            Set(ByVal value As String)
                _CompEstudios = value
            End Set
        End Property

        Private _AfiliacionIMSS As String
        Public Property AfiliacionIMSS() As String
            Get
                Return _AfiliacionIMSS
            End Get
            Set(ByVal value As String)
                _AfiliacionIMSS = value
            End Set
        End Property

        Private _Identificacion As String
        Public Property Identificacion() As String
            Get
                Return _Identificacion
            End Get
            Set(ByVal value As String)
                _Identificacion = value
            End Set
        End Property

        Private _CuentaAfore As String
        Public Property CuentaAfore() As String
            Get
                Return _CuentaAfore
            End Get
            Set(ByVal value As String)
                _CuentaAfore = value
            End Set
        End Property

        ''' <summary>
        ''' ClaveCURP and ClaveRFC are stored as free text like the other requirements, and no
        ''' length or format rule is applied here.
        ''' </summary>
        Private _ClaveCURP As String
        Public Property ClaveCURP() As String
            Get
                Return _ClaveCURP
            End Get
            Set(ByVal value As String)
                _ClaveCURP = value
            End Set
        End Property

        Private _ClaveRFC As String
        Public Property ClaveRFC() As String
            Get
                Return _ClaveRFC
            End Get
            Set(ByVal value As String)
                _ClaveRFC = value
            End Set
        End Property

        Private _CartaAntecedentes As String
        Public Property CartaAntecedentes() As String
            Get
                Return _CartaAntecedentes
            End Get
            Set(ByVal value As String)
                _CartaAntecedentes = value
            End Set
        End Property

        Private _LicenciaManejo As String
        Public Property LicenciaManejo() As String
            Get
                Return _LicenciaManejo
            End Get
            Set(ByVal value As String)
                _LicenciaManejo = value
            End Set
        End Property

        ''' <summary>
        ''' ConstanciaPerDed is the last requirement and pairs with cve255, the highest key in this
        ''' class.
        ''' </summary>
        Private _ConstanciaPerDed As String
        Public Property ConstanciaPerDed() As String
            Get
                Return _ConstanciaPerDed
            End Get
            Set(ByVal value As String)
                _ConstanciaPerDed = value
            End Set
        End Property

        ''' <summary>
        ''' The keys are not contiguous: ActadeNacimiento maps to cve128, while the rest run from
        ''' cve242 to cve255 in property order. The numbers therefore cannot be computed from a
        ''' position, and each constant must be kept in step with its property by hand.
        ''' </summary>
        Public Class FieldNames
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
