' Carries one row of general accounting configuration as a plain data object: account keys, option
' settings kept as text, project identifiers and a few numbers, each reached through a read/write
' property. The properties only store and return what they are given. Nothing here validates,
' converts or loads data, so whatever fills the object decides what it holds. The nested
' FieldNames class pairs every property with a column name, and several of those names differ from
' the property names. The constructor seeds many text values with empty strings and the wait time
' with 1, so a new object starts in a known state before it is filled.
Namespace EntityObjects.Sinf
''' <summary>
''' Holds state only. Apart from the constructor, its members are property accessors and constants,
''' and every field belongs to the instance, so two objects never share values.
''' </summary>
Public Class CLS_GeneralConfigInfo

#Region "Campos de la tabla"
    ''' <summary>
    ''' Backing value for Id. It starts at 0 and corresponds to the num_doc column, not to a column
    ''' named Id.
    ''' </summary>
    Private m_id As Int32

    ''' <summary>
    ''' Text fields with an initializer start as empty strings. Fields declared without one, such as
    ''' m_CveCtaDescuento just below, stay Nothing until something assigns them, unless the
    ''' constructor does.
    ''' </summary>
    Private m_CveCtaIva16 As String = ""
    Private m_CveCtaIva11 As String = ""
    Private m_CveCtaIva0 As String = ""
    Private m_CveCtaIvaExento As String = ""
    Private m_CveCtaMayorClientes As String = ""
    Private m_CveCtaMayorProdcts As String = ""
    ''' <summary>
    ''' This field has no initializer and the constructor does not touch it, so CveCtaDescuento
    ''' returns Nothing on a new object. Callers that concatenate or compare the value must allow
    ''' for that.
    ''' </summary>
    Private m_CveCtaDescuento As String
    ''' <summary>
    ''' An Integer folio that is 0 until assigned. The constructor leaves it alone.
    ''' </summary>
    Private m_FolioPolizaApertura As Int32
    Private m_CveCtaIngresoPolizaApertura As String
    Private m_CveCtaPagoPolizaApertura As String
    ''' <summary>
    ''' Kept as text rather than Boolean. The class stores whatever string it receives and never
    ''' reads its meaning. The constructor sets it to an empty string, while its neighbours
    ''' m_CveCtaIvaTrasladado16 through m_CveFiltroFacturasAPolizas stay Nothing.
    ''' </summary>
    Private m_AfectaIVAenPagosCxC As String
    Private m_CveCtaIvaTrasladado16 As String
    Private m_AfectaIVAenChequesCxP As String
    Private m_CveCtaIvaXacreeditar As String
    Private m_CveCtaIvaAcreeditable As String
    Private m_FiltraFacturasAPolizas As String
    Private m_CveFiltroFacturasAPolizas As String

    ''' <summary>
    ''' Not initialised anywhere in this class, so CveCtaISH reads Nothing until set.
    ''' </summary>
    Private m_CveCtaISH As String
    ''' <summary>
    ''' Gets an empty string both here and in the constructor, so a new object reports empty for
    ''' CveCtaISR.
    ''' </summary>
    Private m_CveCtaISR As String = ""
    Private m_CveCtaIvaRetenido As String = ""
    Private m_CveCtaPropinaFront As String
    Private m_CveCtaMayorProveedores As String
    Private m_CveCtaGastoGeneral As String
    Private m_ctaEquivContpaqCLIENTES As String
    Private m_ctaEquivContpaqPROVEED As String
    Private m_NombreEmpresaSINFrpt As String
    Private m_idProyectoGuardata As String
    ''' <summary>
    ''' Unlike idProyectoGuardata and idProyectoFacturak, this one is not reset by the constructor,
    ''' so it stays Nothing on a new object.
    ''' </summary>
    Private m_idProyectoCompras As String
    Private m_idProyectoFacturak As String
    ''' <summary>
    ''' The only Boolean setting, and it defaults to False. Other settings with names starting in l
    ''' or Afecta are stored as strings.
    ''' </summary>
    Private _IsCuentaEquivalencia As Boolean
    Private m_lFuncionamientoPantallaDOS As String
    Private m_lValidarUsuariosConectados As String
    Private m_ResponsableCXC As String
    ''' <summary>
    ''' The matching column constant in FieldNames is the shorter FacturasAPolizasDolares, not this
    ''' field's full name.
    ''' </summary>
    Private m_FacturasAPolizasDolaresAsientoComplementaria As String
    Private m_CveCtaDolaresComplementariaClientes As String
    Private m_CveCtaUtilidadPerdidaDolares As String
    ''' <summary>
    ''' Held as a single string. The class does not split or parse it, so any internal format is up
    ''' to the code that reads it.
    ''' </summary>
    Private m_CuentasOmitir As String
    ''' <summary>
    ''' Its column constant reads lValidaConsolidaCierreApertura, which differs from this name. The
    ''' field starts as Nothing.
    ''' </summary>
    Private m_lValidaConsolidado_CierreApertura As String

    'EBook
    Private m_CveCtaAjuste As String = ""
    ''' <summary>
    ''' These EBook fields are empty through their initializers and are set to empty again in the
    ''' constructor, so none of them is Nothing on a new object.
    ''' </summary>
    Private m_CveCtaImpDerecho As String = ""
    Private m_CveCtaUtilidadUSD As String = ""
    Private m_CveCtaPerdidaUSD As String = ""
    Private m_CveFlujoPagosClientes As String = ""
    Private m_CveFlujoPagosProv As String = ""

    ''' <summary>
    ''' The in-memory key. FieldNames.Id gives its column as num_doc.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return Me.m_id
        End Get
        Set(ByVal value As Integer)
            Me.m_id = value
        End Set
    End Property

    Public Property CveCtaIva16() As String
        Get
            Return Me.m_CveCtaIva16
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaIva16 = value
        End Set
    End Property

    Public Property CveCtaIva11() As String
        Get
            Return Me.m_CveCtaIva11
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaIva11 = value
        End Set
    End Property

    Public Property CveCtaIva0() As String
        Get
            Return Me.m_CveCtaIva0
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaIva0 = value
        End Set
    End Property

    Public Property CveCtaIvaExento() As String
        Get
            Return Me.m_CveCtaIvaExento
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaIvaExento = value
        End Set
    End Property

    Public Property CveCtaMayorClientes() As String
        Get
            Return Me.m_CveCtaMayorClientes
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaMayorClientes = value
        End Set
    End Property

    Public Property CveCtaMayorProdcts() As String
        Get
            Return Me.m_CveCtaMayorProdcts
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaMayorProdcts = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing on a new object, because its backing field has no initial value.
    ''' </summary>
    Public Property CveCtaDescuento() As String
        Get
            Return Me.m_CveCtaDescuento
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaDescuento = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 until assigned. A 0 here cannot be told apart from a folio that was never loaded.
    ''' </summary>
    Public Property FolioPolizaApertura() As Integer
        Get
            Return Me.m_FolioPolizaApertura
        End Get
        Set(ByVal value As Integer)
            Me.m_FolioPolizaApertura = value
        End Set
    End Property

    Public Property CveCtaIngresoPolizaApertura() As String
        Get
            Return Me.m_CveCtaIngresoPolizaApertura
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaIngresoPolizaApertura = value
        End Set
    End Property

    Public Property CveCtaPagoPolizaApertura() As String
        Get
            Return Me.m_CveCtaPagoPolizaApertura
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaPagoPolizaApertura = value
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter pass the text through as given. No check limits it to particular
    ''' values, so an empty string and Nothing are both possible.
    ''' </summary>
    Public Property AfectaIVAenPagosCxC() As String
        Get
            Return Me.m_AfectaIVAenPagosCxC
        End Get
        Set(ByVal value As String)
            Me.m_AfectaIVAenPagosCxC = value
        End Set
    End Property

    Public Property CveCtaIvaTrasladado16() As String
        Get
            Return Me.m_CveCtaIvaTrasladado16
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaIvaTrasladado16 = value
        End Set
    End Property

    Public Property AfectaIVAenChequesCxP() As String
        Get
            Return Me.m_AfectaIVAenChequesCxP
        End Get
        Set(ByVal value As String)
            Me.m_AfectaIVAenChequesCxP = value
        End Set
    End Property

    Public Property CveCtaIvaXacreeditar() As String
        Get
            Return Me.m_CveCtaIvaXacreeditar
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaIvaXacreeditar = value
        End Set
    End Property

    ''' <summary>
    ''' Its FieldNames constant holds CveCtaIvaXacreeditable, which differs from the property name.
    ''' Column lookups therefore have to go through the constant rather than the property name.
    ''' </summary>
    Public Property CveCtaIvaAcreeditable() As String
        Get
            Return Me.m_CveCtaIvaAcreeditable
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaIvaAcreeditable = value
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of CveFiltroFacturasAPolizas below, so setting one never changes the
    ''' other. Both start as Nothing.
    ''' </summary>
    Public Property FiltraFacturasAPolizas() As String
        Get
            Return Me.m_FiltraFacturasAPolizas
        End Get
        Set(ByVal value As String)
            Me.m_FiltraFacturasAPolizas = value
        End Set
    End Property

    Public Property CveFiltroFacturasAPolizas() As String
        Get
            Return Me.m_CveFiltroFacturasAPolizas
        End Get
        Set(ByVal value As String)
            Me.m_CveFiltroFacturasAPolizas = value
        End Set
    End Property

    Public Property CveCtaISH() As String
        Get
            Return Me.m_CveCtaISH
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaISH = value
        End Set
    End Property

    Public Property CveCtaISR() As String
        Get
            Return Me.m_CveCtaISR
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaISR = value
        End Set
    End Property

    Public Property CveCtaIvaRetenido() As String
        Get
            Return Me.m_CveCtaIvaRetenido
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaIvaRetenido = value
        End Set
    End Property

    Public Property CveCtaPropinaFront() As String
        Get
            Return Me.m_CveCtaPropinaFront
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaPropinaFront = value
        End Set
    End Property

    Public Property CveCtaMayorProveedores() As String
        Get
            Return Me.m_CveCtaMayorProveedores
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaMayorProveedores = value
        End Set
    End Property

    Public Property CveCtaGastoGeneral() As String
        Get
            Return Me.m_CveCtaGastoGeneral
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaGastoGeneral = value
        End Set
    End Property

    ''' <summary>
    ''' The column constant keeps the same mixed casing. Any case-sensitive lookup must use
    ''' FieldNames.ctaEquivContpaqCLIENTES exactly.
    ''' </summary>
    Public Property ctaEquivContpaqCLIENTES() As String
        Get
            Return Me.m_ctaEquivContpaqCLIENTES
        End Get
        Set(ByVal value As String)
            Me.m_ctaEquivContpaqCLIENTES = value
        End Set
    End Property

    Public Property ctaEquivContpaqPROVEED() As String
        Get
            Return Me.m_ctaEquivContpaqPROVEED
        End Get
        Set(ByVal value As String)
            Me.m_ctaEquivContpaqPROVEED = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing. The constructor gives it no default.
    ''' </summary>
    Public Property NombreEmpresaSINFrpt() As String
        Get
            Return Me.m_NombreEmpresaSINFrpt
        End Get
        Set(ByVal value As String)
            Me.m_NombreEmpresaSINFrpt = value
        End Set
    End Property

    Public Property idProyectoGuardata() As String
        Get
            Return Me.m_idProyectoGuardata
        End Get
        Set(ByVal value As String)
            Me.m_idProyectoGuardata = value
        End Set
    End Property

    ''' <summary>
    ''' The only project id left as Nothing by the constructor.
    ''' </summary>
    Public Property idProyectoCompras() As String
        Get
            Return Me.m_idProyectoCompras
        End Get
        Set(ByVal value As String)
            Me.m_idProyectoCompras = value
        End Set
    End Property

    Public Property idProyectoFacturak() As String
        Get
            Return Me.m_idProyectoFacturak
        End Get
        Set(ByVal value As String)
            Me.m_idProyectoFacturak = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _IsCuentaEquivalencia, the one field named without the m_ prefix. Returns False
    ''' until set.
    ''' </summary>
    Public Property IsCuentaEquivalencia() As Boolean
        Get
            Return _IsCuentaEquivalencia
        End Get
        Set(ByVal value As Boolean)
            _IsCuentaEquivalencia = value
        End Set
    End Property

    ''' <summary>
    ''' A text setting that the constructor seeds with an empty string. Any meaning given to
    ''' particular values lives outside this class.
    ''' </summary>
    Public Property lFuncionamientoPantallaDOS() As String
        Get
            Return Me.m_lFuncionamientoPantallaDOS
        End Get
        Set(ByVal value As String)
            Me.m_lFuncionamientoPantallaDOS = value
        End Set
    End Property

    Public Property lValidarUsuariosConectados() As String
        Get
            Return Me.m_lValidarUsuariosConectados
        End Get
        Set(ByVal value As String)
            Me.m_lValidarUsuariosConectados = value
        End Set
    End Property

    Public Property ResponsableCXC() As String
        Get
            Return Me.m_ResponsableCXC
        End Get
        Set(ByVal value As String)
            Me.m_ResponsableCXC = value
        End Set
    End Property


    ''' <summary>
    ''' Maps to the column FacturasAPolizasDolares. The value starts as Nothing.
    ''' </summary>
    Public Property FacturasAPolizasDolaresAsientoComplementaria() As String
        Get
            Return Me.m_FacturasAPolizasDolaresAsientoComplementaria
        End Get
        Set(ByVal value As String)
            Me.m_FacturasAPolizasDolaresAsientoComplementaria = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the shortened column CveCtaDolaresComplem.
    ''' </summary>
    Public Property CveCtaDolaresComplementariaClientes() As String
        Get
            Return Me.m_CveCtaDolaresComplementariaClientes
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaDolaresComplementariaClientes = value
        End Set
    End Property

    Public Property CveCtaUtilidadPerdidaDolares() As String
        Get
            Return Me.m_CveCtaUtilidadPerdidaDolares
        End Get
        Set(ByVal value As String)
            Me.m_CveCtaUtilidadPerdidaDolares = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the stored string unchanged, with no trimming or splitting.
    ''' </summary>
    Public Property CuentasOmitir() As String
        Get
            Return Me.m_CuentasOmitir
        End Get
        Set(ByVal value As String)
            Me.m_CuentasOmitir = value
        End Set
    End Property


    ''' <summary>
    ''' Maps to lValidaConsolidaCierreApertura, a column name that differs from this property name.
    ''' </summary>
    Public Property lValidaConsolidado_CierreApertura() As String
        Get
            Return Me.m_lValidaConsolidado_CierreApertura
        End Get
        Set(ByVal value As String)
            Me.m_lValidaConsolidado_CierreApertura = value
        End Set
    End Property

    ''' <summary>
    ''' These EBook setters leave out ByVal. Visual Basic passes parameters by value by default, so
    ''' they behave like the older setters above.
    ''' </summary>
    Public Property CveCtaAjuste() As String
        Get
            Return Me.m_CveCtaAjuste
        End Get
        Set(value As String)
            Me.m_CveCtaAjuste = value
        End Set
    End Property
    Public Property CveCtaImpDerecho() As String
        Get
            Return Me.m_CveCtaImpDerecho
        End Get
        Set(value As String)
            Me.m_CveCtaImpDerecho = value
        End Set
    End Property
    Public Property CveCtaUtilidadUSD() As String
        Get
            Return Me.m_CveCtaUtilidadUSD
        End Get
        Set(value As String)
            Me.m_CveCtaUtilidadUSD = value
        End Set
    End Property
    Public Property CveCtaPerdidaUSD() As String
        Get
            Return Me.m_CveCtaPerdidaUSD
        End Get
        Set(value As String)
            Me.m_CveCtaPerdidaUSD = value
        End Set
    End Property
    ''' <summary>
    ''' Starts empty rather than Nothing through both the initializer and the constructor.
    ''' </summary>
    Public Property CveFlujoPagosClientes() As String
        Get
            Return Me.m_CveFlujoPagosClientes
        End Get
        Set(value As String)
            Me.m_CveFlujoPagosClientes = value
        End Set
    End Property
    Public Property CveFlujoPagosProv() As String
        Get
            Return Me.m_CveFlujoPagosProv
        End Get
        Set(value As String)
            Me.m_CveFlujoPagosProv = value
        End Set
    End Property

    ''' <summary>
    ''' Auto-implemented properties have no explicit field. Without the constructor's assignments,
    ''' the text ones would be Nothing and the wait time would be 0.
    ''' </summary>
    Public Property CMBanco As String
    Public Property CMRefBancaria As String
    Public Property CMDirectorio As String
    ''' <summary>
    ''' The only Integer among the auto-properties. The constructor sets it to 1, the one nonzero
    ''' default in the class.
    ''' </summary>
    Public Property CMResponseWaitTime As Integer


    ''' <summary>
    ''' These four order-account settings start as empty strings, set in the constructor.
    ''' </summary>
    Public Property CxCContabilizaCtasOrden As String
    Public Property CtaClienteOrden As String

    Public Property CtaDevengarOrden As String
    Public Property CtaBancoOrden As String


#Region " Lista de nombres de columnas "
    ''' <summary>
    ''' Column-name constants, one for each property. Most repeat the property name. Id,
    ''' CveCtaIvaAcreeditable, FacturasAPolizasDolaresAsientoComplementaria,
    ''' CveCtaDolaresComplementariaClientes and lValidaConsolidado_CierreApertura use different
    ''' text, so mapping code must read these constants rather than build names from properties.
    ''' </summary>
    Public class FieldNames
        ''' <summary>
        ''' Const values are built into each place that uses them at compile time. Changing one
        ''' means rebuilding every assembly that refers to it.
        ''' </summary>
        Public Const Id As String = "num_doc"

        Public Const CveCtaIva16 As String = "CveCtaIva16"
        Public Const CveCtaIva11 As String = "CveCtaIva11"
        Public Const CveCtaIva0 As String = "CveCtaIva0"
        Public Const CveCtaIvaExento As String = "CveCtaIvaExento"
        Public Const CveCtaMayorClientes As String = "CveCtaMayorClientes"
        Public Const CveCtaMayorProveedores As String = "CveCtaMayorProveedores"
        Public Const CveCtaMayorProdcts As String = "CveCtaMayorProdcts"
        Public Const CveCtaDescuento As String = "CveCtaDescuento"
        Public Const CveCtaGastoGeneral As String = "CveCtaGastoGeneral"
        Public Const CveCtaISR As String = "CveCtaISR"
        Public Const CveCtaIvaRetenido As String = "CveCtaIvaRetenido"
        Public Const FolioPolizaApertura As String = "FolioPolizaApertura"
        Public Const CveCtaIngresoPolizaApertura As String = "CveCtaIngresoPolizaApertura"
        Public Const CveCtaPagoPolizaApertura As String = "CveCtaPagoPolizaApertura"
        Public Const AfectaIVAenPagosCxC As String = "AfectaIVAenPagosCxC"
        Public Const CveCtaIvaTrasladado16 As String = "CveCtaIvaTrasladado16"
        Public Const AfectaIVAenChequesCxP As String = "AfectaIVAenChequesCxP"
        Public Const CveCtaIvaXacreeditar As String = "CveCtaIvaXacreeditar"
        ''' <summary>
        ''' The text is CveCtaIvaXacreeditable, not the constant's own name CveCtaIvaAcreeditable.
        ''' </summary>
        Public Const CveCtaIvaAcreeditable As String = "CveCtaIvaXacreeditable"
        Public Const FiltraFacturasAPolizas As String = "FiltraFacturasAPolizas"
        Public Const CveFiltroFacturasAPolizas As String = "CveFiltroFacturasAPolizas"
        Public Const CveCtaISH As String = "CveCtaISH"
        Public Const ctaEquivContpaqCLIENTES As String = "ctaEquivContpaqCLIENTES"
        Public Const ctaEquivContpaqPROVEED As String = "ctaEquivContpaqPROVEED"
        Public Const CveCtaPropinaFront As String = "CveCtaPropinaFront"
        Public Const NombreEmpresaSINFrpt As String = "NombreEmpresaSINFrpt"
        Public Const idProyectoGuardata As String = "idProyectoGuardata"
        Public Const idProyectoFacturak As String = "idProyectoFacturak"
        Public Const idProyectoCompras As String = "idProyectoCompras"
        Public Const IsCuentaEquivalencia As String = "IsCuentaEquivalencia"
        Public Const lFuncionamientoPantallaDOS As String = "lFuncionamientoPantallaDOS"
        Public Const lValidarUsuariosConectados As String = "lValidarUsuariosConectados"
        Public Const ResponsableCXC As String = "ResponsableCXC"
        ''' <summary>
        ''' The column text is shorter than the constant's name. Renaming either side breaks the
        ''' pairing.
        ''' </summary>
        Public Const FacturasAPolizasDolaresAsientoComplementaria As String = "FacturasAPolizasDolares"
        Public Const CveCtaDolaresComplementariaClientes As String = "CveCtaDolaresComplem"
        Public Const CveCtaUtilidadPerdidaDolares As String = "CveCtaUtilidadPerdidaDolares"
        Public Const CuentasOmitir As String = "CuentasOmitir"
        ''' <summary>
        ''' Here the column text drops the "do_" that appears in the property name.
        ''' </summary>
        Public Const lValidaConsolidado_CierreApertura As String = "lValidaConsolidaCierreApertura"

        'EBook
        Public Const CveCtaAjuste As String = "CveCtaAjuste"
        Public Const CveCtaImpDerecho As String = "CveCtaImpDerecho"
        Public Const CveCtaUtilidadUSD As String = "CveCtaUtilidadUSD"
        Public Const CveCtaPerdidaUSD As String = "CveCtaPerdidaUSD"

        Public Const CveFlujoPagosClientes As String = "CveFlujoPagosClientes"
        Public Const CveFlujoPagosProv As String = "CveFlujoPagosProv"


        ''' <summary>
        ''' Names for the auto-implemented CM properties. They follow the same one-for-one pairing
        ''' as the rest.
        ''' </summary>
        Public Const CMBanco As String = "CMBanco"
        Public Const CMRefBancaria As String = "CMRefBancaria"
        Public Const CMDirectorio As String = "CMDirectorio"
        Public Const CMResponseWaitTime As String = "CMResponseWaitTime"

        ''' <summary>
        ''' Constants for the order-account properties. Each holds exactly its property's name.
        ''' </summary>
        Public Const CxCContabilizaCtasOrden As String = "CxCContabilizaCtasOrden"
        Public Const CtaClienteOrden As String = "CtaClienteOrden"
        Public Const CtaDevengarOrden As String = "CtaDevengarOrden"
        Public Const CtaBancoOrden As String = "CtaBancoOrden"


    End Class

#End Region


    ''' <summary>
    ''' Seeds empty strings for some fields that lack an initializer and for every text
    ''' auto-property. Fields it skips that also have no initializer, such as m_CveCtaDescuento or
    ''' m_idProyectoCompras, stay Nothing.
    ''' </summary>
    Public Sub New()
        Me.m_idProyectoGuardata = String.Empty
        Me.m_idProyectoFacturak = String.Empty
        Me.m_ResponsableCXC = String.Empty
        ' Both Afecta settings become empty strings here, so reading them on a fresh object never
        ' yields Nothing.
        Me.m_AfectaIVAenChequesCxP = String.Empty
        Me.m_AfectaIVAenPagosCxC = String.Empty
        Me.m_lFuncionamientoPantallaDOS = String.Empty
        Me.m_lValidarUsuariosConectados = String.Empty
        ' Repeats the empty value that the field initializers already give the EBook, ISR and
        ' retained-IVA fields. The result is the same either way.
        Me.m_CveCtaAjuste = String.Empty
        Me.m_CveCtaISR = String.Empty
        Me.m_CveCtaIvaRetenido = String.Empty
        Me.m_CveCtaImpDerecho = String.Empty
        Me.m_CveCtaUtilidadUSD = String.Empty
        Me.m_CveCtaPerdidaUSD = String.Empty
        Me.m_CveFlujoPagosClientes = String.Empty
        Me.m_CveFlujoPagosProv = String.Empty


        ' Auto-properties have no initializers, so these assignments are what keep them from being
        ' Nothing.
        CMBanco = String.Empty
        CMRefBancaria = String.Empty
        CMDirectorio = String.Empty
        ' Set to 1, not 0, so a freshly built object reports a wait time of 1 until it is
        ' overwritten.
        CMResponseWaitTime = 1

        ' Gives each order-account property an empty starting value, matching the other text
        ' auto-properties.
        CxCContabilizaCtasOrden = String.Empty
        CtaClienteOrden = String.Empty
        CtaDevengarOrden = String.Empty
        CtaBancoOrden = String.Empty
    End Sub


#End Region

End Class
End Namespace
