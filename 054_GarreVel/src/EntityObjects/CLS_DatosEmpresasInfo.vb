' Holds one employer record as a plain set of private fields, each exposed by a Get/Set property
' that reads or writes only its own field, and pairs every property with a same-named string
' constant in the nested FieldNames class giving its database column. Nothing in the class reads
' or writes a database, runs logic when a value is set, or links one field to another, so
' properties can be assigned in any order and an instance keeps no state beyond these fields. A
' caller maps a value to its column by using the same member name on both sides, for example
' Nombre with FieldNames.Nombre, which yields txt204.
Namespace EntityObjects
''' <summary>
''' Holds one employer's settings: identity and address, registrations, bank and contract keys, tax
''' flags and the CC scheduling values. Properties store and return values with no checks, so any
''' text or number comes back exactly as it was set.
''' </summary>
Public Class CLS_DatosEmpresasInfo
    ''' <summary>
    ''' Id and the other Int32 and Double fields read 0 when never set, so a stored zero looks the
    ''' same as an unset value.
    ''' </summary>
    Private _Id As Int32
    ''' <summary>
    ''' String fields hold Nothing, not empty text, until they are assigned.
    ''' </summary>
    Private _Nombre As String
    ''' <summary>
    ''' RFC holds whatever text is assigned, with no length, case or character check, so a value set
    ''' as " abc " comes back with its spaces and lower case intact.
    ''' </summary>
    Private _RFC As String
    ''' <summary>
    ''' The address is split over Calle, Colonia, Poblacion, Municipio, Estado and CP, each set and
    ''' read on its own, so changing one never clears or reformats the others.
    ''' </summary>
    Private _Calle As String
    Private _Colonia As String
    Private _Poblacion As String
    Private _Municipio As String
    Private _Estado As String
    ''' <summary>
    ''' CP, RFC and the phone numbers are text, so leading zeros and separators are kept as given.
    ''' </summary>
    Private _CP As String
    ''' <summary>
    ''' Telefono, Telefono2 and Telefono3 are independent slots with no order enforced, so Telefono2
    ''' can be set while Telefono is still Nothing.
    ''' </summary>
    Private _Telefono As String
    Private _Telefono2 As String
    Private _Telefono3 As String
    ''' <summary>
    ''' The four registration values are kept as separate strings, and the class never checks that
    ''' they differ from each other or from RFC.
    ''' </summary>
    Private _RegistroFonacot As String
    Private _RegistroInfonavit As String
    Private _RegistroSIEM As String
    Private _RegistroEstatal As String
    Private _Descripcion As String
    ''' <summary>
    ''' Clave is free text, so "A1" and "a1" are stored as different values, and any matching of
    ''' keys is left to the code that reads them.
    ''' </summary>
    Private _Clave As String
    Private _REPRESENTANTE As String
    Private _OCUPACION As String
    ''' <summary>
    ''' Refunica is an Int32, so text such as "007" converted before assignment arrives as 7, and
    ''' its leading zeros cannot be recovered from this property.
    ''' </summary>
    Private _Refunica As Int32
    Private _ClavePerfil As String
    ''' <summary>
    ''' Banco and ClaveBanco are both text and are stored separately, so setting one does not update
    ''' or validate the other.
    ''' </summary>
    Private _Banco As String
    Private _ClaveGrupo As String
    Private _ClaveBanco As String
    Private _ClaveSucursal As String
    ''' <summary>
    ''' Contract, client and account numbers are text, which lets them hold digit strings longer
    ''' than Int32 allows: an 11-digit value such as 12345678901 exceeds 2,147,483,647 and would
    ''' overflow an Int32, but it is kept here unchanged.
    ''' </summary>
    Private _NumeroContrato As String
    Private _NumeroCliente As String
    Private _CuentaCargo As String
    ''' <summary>
    ''' ClaveGestora, ClaveProdVales and ClaveProdNomina are separate strings, and nothing here
    ''' requires the two product keys to differ or to be set together.
    ''' </summary>
    Private _ClaveGestora As String
    Private _ClaveProdVales As String
    Private _ClaveProdNomina As String
    Private _SucursalKit As String
    ''' <summary>
    ''' Preferencia is plain text with no list of allowed values in this class.
    ''' </summary>
    Private _Preferencia As String
    Private _CuentaConcentradora As String
    ''' <summary>
    ''' CuentaIva is a String while Iva below is a Double, so the two are held with different types
    ''' and neither is ever converted into the other.
    ''' </summary>
    Private _CuentaIva As String
    ''' <summary>
    ''' As a Double, a rate such as 0.16 is held as the nearest binary fraction and not exactly, so
    ''' an equality test against a literal can fail.
    ''' </summary>
    Private _Iva As Double
    ''' <summary>
    ''' BancoFA, ContratoFA and SubcontratoFA are three separate strings, and the class does not
    ''' require them to be set together.
    ''' </summary>
    Private _BancoFA As String
    Private _ContratoFA As String
    Private _SubcontratoFA As String
    ''' <summary>
    ''' NombreCorto is not derived from Nombre, so an instance can hold a short name while Nombre is
    ''' still Nothing, or the reverse.
    ''' </summary>
    Private _NombreCorto As String
    Private _Prefijo As String
    ''' <summary>
    ''' ReplicaCAT, AplicaCRP and AplicaUMA are text rather than Boolean, and the class does not
    ''' restrict what they hold.
    ''' </summary>
    Private _ReplicaCAT As String
    ''' <summary>
    ''' CCAplica, CCAplicaDiaSIG and CCAplicaFinSEM are Int32 rather than Boolean. Any integer is
    ''' accepted, so the code that reads them decides which values count as set.
    ''' </summary>
    Private _CCAplica As Int32
    Private _CCAplicaDiaSIG As Int32
    Private _CCAplicaFinSEM As Int32
    ''' <summary>
    ''' There is one Int32 for each column from CC_LUN to CC_DOM. When adding or removing one, keep
    ''' these seven fields, their properties and their FieldNames entries in step.
    ''' </summary>
    Private _CCLun As Int32
    Private _CCMar As Int32
    Private _CCMie As Int32
    Private _CCJue As Int32
    Private _CCVie As Int32
    Private _CCSab As Int32
    Private _CCDom As Int32
    ''' <summary>
    ''' Both times default to Date.MinValue (1/1/0001 00:00) until set. Nothing here checks that
    ''' CCHoraFIN comes after CCHoraINI.
    ''' </summary>
    Private _CCHoraINI As System.DateTime
    Private _CCHoraFIN As System.DateTime
    ''' <summary>
    ''' ClaveAutomatica is Int32 while Clave is text, so the two do not share values directly.
    ''' </summary>
    Private _ClaveAutomatica As Int32
    ''' <summary>
    ''' Actividad, OrigenRecurso, RegimenSAT and PSFiscal are plain text with no list of allowed
    ''' values in this class.
    ''' </summary>
    Private _Actividad As String
    Private _OrigenRecurso As String
    Private _RegimenSAT As String
    Private _AplicaCRP As String
    Private _PSFiscal As String
    Private _AplicaUMA As String

    ''' <summary>
    ''' The setter accepts any Int32, including zero and negative numbers, and stores it unchanged.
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
    ''' Assigning Nothing is accepted and stored, so a reader that calls a String method such as
    ''' Trim on the result without a check throws a NullReferenceException.
    ''' </summary>
    Public Property Nombre() As String
        Get
            Return _Nombre
        End Get
        Set(ByVal value As String)
            _Nombre = value
        End Set
    End Property

    Public Property RFC() As String
        Get
            Return _RFC
        End Get
        Set(ByVal value As String)
            _RFC = value
        End Set
    End Property

    Public Property Calle() As String
        Get
            Return _Calle
        End Get
        Set(ByVal value As String)
            _Calle = value
        End Set
    End Property

    Public Property Colonia() As String
        Get
            Return _Colonia
        End Get
        Set(ByVal value As String)
            _Colonia = value
        End Set
    End Property

    Public Property Poblacion() As String
        Get
            Return _Poblacion
        End Get
        Set(ByVal value As String)
            _Poblacion = value
        End Set
    End Property

    Public Property Municipio() As String
        Get
            Return _Municipio
        End Get
        Set(ByVal value As String)
            _Municipio = value
        End Set
    End Property

    Public Property Estado() As String
        Get
            Return _Estado
        End Get
        Set(ByVal value As String)
            _Estado = value
        End Set
    End Property

    Public Property CP() As String
        Get
            Return _CP
        End Get
        Set(ByVal value As String)
            _CP = value
        End Set
    End Property

    Public Property Telefono() As String
        Get
            Return _Telefono
        End Get
        Set(ByVal value As String)
            _Telefono = value
        End Set
    End Property

    Public Property Telefono2() As String
        Get
            Return _Telefono2
        End Get
        Set(ByVal value As String)
            _Telefono2 = value
        End Set
    End Property

    Public Property Telefono3() As String
        Get
            Return _Telefono3
        End Get
        Set(ByVal value As String)
            _Telefono3 = value
        End Set
    End Property

    Public Property RegistroFonacot() As String
        Get
            Return _RegistroFonacot
        End Get
        Set(ByVal value As String)
            _RegistroFonacot = value
        End Set
    End Property

    Public Property RegistroInfonavit() As String
        Get
            Return _RegistroInfonavit
        End Get
        Set(ByVal value As String)
            _RegistroInfonavit = value
        End Set
    End Property

    Public Property RegistroSIEM() As String
        Get
            Return _RegistroSIEM
        End Get
        Set(ByVal value As String)
            _RegistroSIEM = value
        End Set
    End Property

    Public Property RegistroEstatal() As String
        Get
            Return _RegistroEstatal
        End Get
        Set(ByVal value As String)
            _RegistroEstatal = value
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Return _Descripcion
        End Get
        Set(ByVal value As String)
            _Descripcion = value
        End Set
    End Property

    Public Property Clave() As String
        Get
            Return _Clave
        End Get
        Set(ByVal value As String)
            _Clave = value
        End Set
    End Property

    Public Property REPRESENTANTE() As String
        Get
            Return _REPRESENTANTE
        End Get
        Set(ByVal value As String)
            _REPRESENTANTE = value
        End Set
    End Property

    Public Property OCUPACION() As String
        Get
            Return _OCUPACION
        End Get
        Set(ByVal value As String)
            _OCUPACION = value
        End Set
    End Property

    Public Property Refunica() As Int32
        Get
            Return _Refunica
        End Get
        Set(ByVal value As Int32)
            _Refunica = value
        End Set
    End Property

    Public Property ClavePerfil() As String
        Get
            Return _ClavePerfil
        End Get
        Set(ByVal value As String)
            _ClavePerfil = value
        End Set
    End Property

    Public Property Banco() As String
        Get
            Return _Banco
        End Get
        Set(ByVal value As String)
            _Banco = value
        End Set
    End Property

    Public Property ClaveGrupo() As String
        Get
            Return _ClaveGrupo
        End Get
        Set(ByVal value As String)
            _ClaveGrupo = value
        End Set
    End Property

    Public Property ClaveBanco() As String
        Get
            Return _ClaveBanco
        End Get
        Set(ByVal value As String)
            _ClaveBanco = value
        End Set
    End Property

    Public Property ClaveSucursal() As String
        Get
            Return _ClaveSucursal
        End Get
        Set(ByVal value As String)
            _ClaveSucursal = value
        End Set
    End Property

    Public Property NumeroContrato() As String
        Get
            Return _NumeroContrato
        End Get
        Set(ByVal value As String)
            _NumeroContrato = value
        End Set
    End Property

    Public Property NumeroCliente() As String
        Get
            Return _NumeroCliente
        End Get
        Set(ByVal value As String)
            _NumeroCliente = value
        End Set
    End Property

    Public Property CuentaCargo() As String
        Get
            Return _CuentaCargo
        End Get
        Set(ByVal value As String)
            _CuentaCargo = value
        End Set
    End Property

    Public Property ClaveGestora() As String
        Get
            Return _ClaveGestora
        End Get
        Set(ByVal value As String)
            _ClaveGestora = value
        End Set
    End Property

    Public Property ClaveProdVales() As String
        Get
            Return _ClaveProdVales
        End Get
        Set(ByVal value As String)
            _ClaveProdVales = value
        End Set
    End Property

    Public Property ClaveProdNomina() As String
        Get
            Return _ClaveProdNomina
        End Get
        Set(ByVal value As String)
            _ClaveProdNomina = value
        End Set
    End Property

    Public Property SucursalKit() As String
        Get
            Return _SucursalKit
        End Get
        Set(ByVal value As String)
            _SucursalKit = value
        End Set
    End Property

    Public Property Preferencia() As String
        Get
            Return _Preferencia
        End Get
        Set(ByVal value As String)
            _Preferencia = value
        End Set
    End Property

    Public Property CuentaConcentradora() As String
        Get
            Return _CuentaConcentradora
        End Get
        Set(ByVal value As String)
            _CuentaConcentradora = value
        End Set
    End Property

    Public Property CuentaIva() As String
        Get
            Return _CuentaIva
        End Get
        Set(ByVal value As String)
            _CuentaIva = value
        End Set
    End Property

    ''' <summary>
    ''' The setter takes any Double, including negative values, NaN and infinities, and stores it as
    ''' given; both 16 and 0.16 are accepted, since nothing here fixes the scale.
    ''' </summary>
    Public Property Iva() As Double
        Get
            Return _Iva
        End Get
        Set(ByVal value As Double)
            _Iva = value
        End Set
    End Property

    Public Property BancoFA() As String
        Get
            Return _BancoFA
        End Get
        Set(ByVal value As String)
            _BancoFA = value
        End Set
    End Property

    Public Property ContratoFA() As String
        Get
            Return _ContratoFA
        End Get
        Set(ByVal value As String)
            _ContratoFA = value
        End Set
    End Property

    Public Property SubcontratoFA() As String
        Get
            Return _SubcontratoFA
        End Get
        Set(ByVal value As String)
            _SubcontratoFA = value
        End Set
    End Property

    Public Property NombreCorto() As String
        Get
            Return _NombreCorto
        End Get
        Set(ByVal value As String)
            _NombreCorto = value
        End Set
    End Property

    Public Property Prefijo() As String
        Get
            Return _Prefijo
        End Get
        Set(ByVal value As String)
            _Prefijo = value
        End Set
    End Property

    Public Property ReplicaCAT() As String
        Get
            Return _ReplicaCAT
        End Get
        Set(ByVal value As String)
            _ReplicaCAT = value
        End Set
    End Property

    ''' <summary>
    ''' Because any Int32 is stored, a value of -1 counts as set for a test written as &lt;&gt; 0
    ''' but as unset for a test written as = 1, so the readers of CCAplica, CCAplicaDiaSIG and
    ''' CCAplicaFinSEM must share one convention.
    ''' </summary>
    Public Property CCAplica() As Int32
        Get
            Return _CCAplica
        End Get
        Set(ByVal value As Int32)
            _CCAplica = value
        End Set
    End Property

    Public Property CCAplicaDiaSIG() As Int32
        Get
            Return _CCAplicaDiaSIG
        End Get
        Set(ByVal value As Int32)
            _CCAplicaDiaSIG = value
        End Set
    End Property

    Public Property CCAplicaFinSEM() As Int32
        Get
            Return _CCAplicaFinSEM
        End Get
        Set(ByVal value As Int32)
            _CCAplicaFinSEM = value
        End Set
    End Property

    ''' <summary>
    ''' Each day property reads and writes only its own field, so setting CCLun to 1 leaves CCMar
    ''' through CCDom at whatever they held, which is 0 if they were never set.
    ''' </summary>
    Public Property CCLun() As Int32
        Get
            Return _CCLun
        End Get
        Set(ByVal value As Int32)
            _CCLun = value
        End Set
    End Property

    Public Property CCMar() As Int32
        Get
            Return _CCMar
        End Get
        Set(ByVal value As Int32)
            _CCMar = value
        End Set
    End Property

    Public Property CCMie() As Int32
        Get
            Return _CCMie
        End Get
        Set(ByVal value As Int32)
            _CCMie = value
        End Set
    End Property

    Public Property CCJue() As Int32
        Get
            Return _CCJue
        End Get
        Set(ByVal value As Int32)
            _CCJue = value
        End Set
    End Property

    Public Property CCVie() As Int32
        Get
            Return _CCVie
        End Get
        Set(ByVal value As Int32)
            _CCVie = value
        End Set
    End Property

    Public Property CCSab() As Int32
        Get
            Return _CCSab
        End Get
        Set(ByVal value As Int32)
            _CCSab = value
        End Set
    End Property

    ''' <summary>
    ''' CCDom closes the run that starts at CCLun, and the seven properties share no array or index,
    ''' so code that loops over the days has to name each one.
    ''' </summary>
    Public Property CCDom() As Int32
        Get
            Return _CCDom
        End Get
        Set(ByVal value As Int32)
            _CCDom = value
        End Set
    End Property

    ''' <summary>
    ''' Declared As Date, which is the same type as the System.DateTime field behind it.
    ''' </summary>
    Public Property CCHoraINI() As Date
        Get
            ' The getter returns the full DateTime, date part included, so comparing CCHoraINI
            ' with CCHoraFIN directly mixes the dates into the result: 1/2/0001 07:00 is later
            ' than 1/1/0001 08:00 even though its time is earlier, while comparing TimeOfDay puts
            ' 07:00 before 08:00.
            Return _CCHoraINI
        End Get
        Set(ByVal value As Date)
            _CCHoraINI = value
        End Set
    End Property

    Public Property CCHoraFIN() As Date
        Get
            Return _CCHoraFIN
        End Get
        Set(ByVal value As Date)
            _CCHoraFIN = value
        End Set
    End Property

    Public Property ClaveAutomatica() As Int32
        Get
            Return _ClaveAutomatica
        End Get
        Set(ByVal value As Int32)
            _ClaveAutomatica = value
        End Set
    End Property

    Public Property Actividad() As String
        Get
            Return _Actividad
        End Get
        Set(ByVal value As String)
            _Actividad = value
        End Set
    End Property

    Public Property OrigenRecurso() As String
        Get
            Return _OrigenRecurso
        End Get
        Set(ByVal value As String)
            _OrigenRecurso = value
        End Set
    End Property

    Public Property RegimenSAT() As String
        Get
            Return _RegimenSAT
        End Get
        Set(ByVal value As String)
            _RegimenSAT = value
        End Set
    End Property

    ''' <summary>
    ''' AplicaCRP returns exactly the text that was set, so "1", "true" and "True" are kept as three
    ''' distinct values, and their meaning is decided by the reader.
    ''' </summary>
    Public Property AplicaCRP() As String
        Get
            Return _AplicaCRP
        End Get
        Set(ByVal value As String)
            _AplicaCRP = value
        End Set
    End Property

    Public Property PSFiscal() As String
        Get
            Return _PSFiscal
        End Get
        Set(ByVal value As String)
            _PSFiscal = value
        End Set
    End Property

    ''' <summary>
    ''' AplicaUMA closes the property list; a new value needs its own field, its property and a
    ''' FieldNames constant with the matching name, since none of these is generated from another.
    ''' </summary>
    Public Property AplicaUMA() As String
        Get
            Return _AplicaUMA
        End Get
        Set(ByVal value As String)
            _AplicaUMA = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the database column for each property. The first block uses numbered columns (txt204
    ''' to txt219, cve153), and the rest use descriptive names in mixed case. Renaming a property
    ''' leaves its column unchanged, so change a constant only together with the column.
    ''' </summary>
    Public Class FieldNames
        ''' <summary>
        ''' Id is stored under Num_Doc, not under a column named Id.
        ''' </summary>
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' Nombre through Descripcion take txt204 to txt219 in declaration order, one number per
        ''' property; Calle, for example, is the third entry and maps to txt206, and because each
        ''' constant is a literal, inserting a property into this run does not renumber the others.
        ''' </summary>
        Public Const Nombre As String = "txt204"
        Public Const RFC As String = "txt205"
        Public Const Calle As String = "txt206"
        Public Const Colonia As String = "txt207"
        Public Const Poblacion As String = "txt208"
        Public Const Municipio As String = "txt209"
        Public Const Estado As String = "txt210"
        Public Const CP As String = "txt211"
        Public Const Telefono As String = "txt212"
        Public Const Telefono2 As String = "txt213"
        Public Const Telefono3 As String = "txt214"
        Public Const RegistroFonacot As String = "txt215"
        Public Const RegistroInfonavit As String = "txt216"
        Public Const RegistroSIEM As String = "txt217"
        Public Const RegistroEstatal As String = "txt218"
        Public Const Descripcion As String = "txt219"
        ''' <summary>
        ''' Clave breaks the txt run with cve153, so its column cannot be inferred from the
        ''' numbering of its neighbours.
        ''' </summary>
        Public Const Clave As String = "cve153"
        ''' <summary>
        ''' REPRESENTANTE and OCUPACION use the property name itself as the column text, in the same
        ''' upper case.
        ''' </summary>
        Public Const REPRESENTANTE As String = "REPRESENTANTE"
        Public Const OCUPACION As String = "OCUPACION"
        ''' <summary>
        ''' From Refunica to Preferencia the columns are lower case with underscores, such as
        ''' clave_perfil for ClavePerfil, so each constant is copied text and cannot be built from
        ''' the property name.
        ''' </summary>
        Public Const Refunica As String = "refunica"
        Public Const ClavePerfil As String = "clave_perfil"
        Public Const Banco As String = "banco"
        Public Const ClaveGrupo As String = "clave_grupo"
        Public Const ClaveBanco As String = "clave_banco"
        Public Const ClaveSucursal As String = "clave_sucursal"
        Public Const NumeroContrato As String = "numero_contrato"
        Public Const NumeroCliente As String = "numero_cliente"
        Public Const CuentaCargo As String = "cuenta_cargo"
        Public Const ClaveGestora As String = "clave_gestora"
        Public Const ClaveProdVales As String = "clave_prod_vales"
        Public Const ClaveProdNomina As String = "clave_prod_nomina"
        Public Const SucursalKit As String = "sucursal_kit"
        Public Const Preferencia As String = "preferencia"
        ''' <summary>
        ''' From CuentaConcentradora onward the names switch to upper case with underscores, for
        ''' example CUENTA_IVA for CuentaIva.
        ''' </summary>
        Public Const CuentaConcentradora As String = "CUENTA_CONCENTRADORA"
        Public Const CuentaIva As String = "CUENTA_IVA"
        ''' <summary>
        ''' IVA and CUENTA_IVA differ only by the CUENTA_ prefix, so an edit meant for one must not
        ''' be applied to both by a search and replace.
        ''' </summary>
        Public Const Iva As String = "IVA"
        Public Const BancoFA As String = "BANCO_FA"
        Public Const ContratoFA As String = "CONTRATO_FA"
        Public Const SubcontratoFA As String = "SUBCONTRATO_FA"
        Public Const NombreCorto As String = "NOMBRE_CORTO"
        Public Const Prefijo As String = "PREFIJO"
        Public Const ReplicaCAT As String = "REPLICA_CAT"
        ''' <summary>
        ''' The CC flag columns join APLICA to the suffix without an underscore, giving
        ''' CC_APLICADIASIG and CC_APLICAFINSEM, while the time columns are CC_HORAINI and
        ''' CC_HORAFIN.
        ''' </summary>
        Public Const CCAplica As String = "CC_APLICA"
        Public Const CCAplicaDiaSIG As String = "CC_APLICADIASIG"
        Public Const CCAplicaFinSEM As String = "CC_APLICAFINSEM"
        ''' <summary>
        ''' Each day column is CC_ followed by a three-letter day code, from CC_LUN through CC_DOM,
        ''' in the same order as the CCLun to CCDom properties.
        ''' </summary>
        Public Const CCLun As String = "CC_LUN"
        Public Const CCMar As String = "CC_MAR"
        Public Const CCMie As String = "CC_MIE"
        Public Const CCJue As String = "CC_JUE"
        Public Const CCVie As String = "CC_VIE"
        Public Const CCSab As String = "CC_SAB"
        Public Const CCDom As String = "CC_DOM"
        Public Const CCHoraINI As String = "CC_HORAINI"
        Public Const CCHoraFIN As String = "CC_HORAFIN"
        ''' <summary>
        ''' CLAVE_AUTOMATICA belongs to ClaveAutomatica and not to Clave, whose column is cve153.
        ''' </summary>
        Public Const ClaveAutomatica As String = "CLAVE_AUTOMATICA"
        Public Const Actividad As String = "ACTIVIDAD"
        Public Const OrigenRecurso As String = "ORIGEN_RECURSO"
        Public Const RegimenSAT As String = "REGIMEN_SAT"
        Public Const AplicaCRP As String = "APLICA_CRP"
        Public Const PSFiscal As String = "PS_FISCAL"
        ''' <summary>
        ''' As Const members, these values are copied into any calling assembly at compile time, so
        ''' after one is changed here, assemblies that use it keep the old text until they are
        ''' rebuilt.
        ''' </summary>
        Public Const AplicaUMA As String = "APLICA_UMA"
    End Class
End Class
End Namespace
