Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("GarreVel.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ABC_Trabajadores() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ABC_Trabajadores", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Acum_Mensual_Migracion_Zalbeno() As String
            Get
                Return ResourceManager.GetString("Acum_Mensual_Migracion_Zalbeno", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Acum_Mensual_Migracion_Zalbeno_ConceptosSAT() As String
            Get
                Return ResourceManager.GetString("Acum_Mensual_Migracion_Zalbeno_ConceptosSAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acumulado_Concepto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acumulado_Concepto", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acumulado_Fiscal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acumulado_Fiscal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acumulado_General() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acumulado_General", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acumulado_Trabajador() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acumulado_Trabajador", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property ACUMULADOS_NOMINA() As String
            Get
                Return ResourceManager.GetString("ACUMULADOS_NOMINA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property ACUMULADOS_NOMINA_() As String
            Get
                Return ResourceManager.GetString("ACUMULADOS_NOMINA_", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property ACUMULADOS_NOMINA_2() As String
            Get
                Return ResourceManager.GetString("ACUMULADOS_NOMINA_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property ACUMULADOS_NOMINA_2_SIN_RFC() As String
            Get
                Return ResourceManager.GetString("ACUMULADOS_NOMINA_2_SIN_RFC", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property acumuladosTrab() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("acumuladosTrab", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property AGRUP_SAT() As String
            Get
                Return ResourceManager.GetString("AGRUP_SAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Amarre_Nomina() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Amarre_Nomina", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property anual() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("anual", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Bancos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bancos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Bitacora_Operacion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bitacora_Operacion", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CALCULA_VISORNOMINA() As String
            Get
                Return ResourceManager.GetString("CALCULA_VISORNOMINA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Calculo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calculo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Calculo_Finiquito() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calculo_Finiquito", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cambio_Puesto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cambio_Puesto", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property CANCEL_TRABACUM() As String
            Get
                Return ResourceManager.GetString("CANCEL_TRABACUM", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property CargaInicial() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("CargaInicial", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Catalogo_Conceptos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Catalogo_Conceptos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Catalogo_Generales() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Catalogo_Generales", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Catalogo_SAT_NORBERIA() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Catalogo_SAT_NORBERIA", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property CatConceptosVisorSat() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("CatConceptosVisorSat", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Causas_Finiquitos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Causas_Finiquitos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Centro_Costo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Centro_Costo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Centro_Costo1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Centro_Costo1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cierre_Finiquito() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cierre_Finiquito", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Clasificacion_Baja() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Clasificacion_Baja", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Conceptos_Exentos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Conceptos_Exentos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property Condicionales_Mensuales_Zalbeno() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Condicionales_Mensuales_Zalbeno", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Conf_Declaracion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Conf_Declaracion", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Confiracion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Confiracion", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property confronta() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("confronta", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property ConfrontaNOMINA() As String
            Get
                Return ResourceManager.GetString("ConfrontaNOMINA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property ConfrontaNOMINAXCLAVESAT() As String
            Get
                Return ResourceManager.GetString("ConfrontaNOMINAXCLAVESAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Consulta_Finiquito() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Consulta_Finiquito", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Datos_Extras() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Datos_Extras", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Datos_Extras1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Datos_Extras1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Datos_Infonavit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Datos_Infonavit", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbCAMPOS_MELRETIX() As String
            Get
                Return ResourceManager.GetString("dbCAMPOS_MELRETIX", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbCAMPOS_MELRETIX_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbCAMPOS_MELRETIX_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbCAT_BANCOS() As String
            Get
                Return ResourceManager.GetString("dbCAT_BANCOS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbCAT_BANCOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbCAT_BANCOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbCAT_BANCOS_SAT() As String
            Get
                Return ResourceManager.GetString("dbCAT_BANCOS_SAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbCAT_BANCOS_SAT_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbCAT_BANCOS_SAT_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbCATEGORIASNOMINA() As String
            Get
                Return ResourceManager.GetString("dbCATEGORIASNOMINA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbCATEGORIASNOMINA_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbCATEGORIASNOMINA_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbCATRESPALDOS() As String
            Get
                Return ResourceManager.GetString("dbCATRESPALDOS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbCATRESPALDOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbCATRESPALDOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbCODIGOSPOSTALES() As String
            Get
                Return ResourceManager.GetString("dbCODIGOSPOSTALES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbCODIGOSPOSTALES_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbCODIGOSPOSTALES_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbCON_CONFIG() As String
            Get
                Return ResourceManager.GetString("dbCON_CONFIG", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbCON_CONFIG_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbCON_CONFIG_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbDEMCONFIG() As String
            Get
                Return ResourceManager.GetString("dbDEMCONFIG", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbDEMCONFIG_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbDEMCONFIG_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbDEMRENGLON() As String
            Get
                Return ResourceManager.GetString("dbDEMRENGLON", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbDEMRENGLON_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbDEMRENGLON_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbDET194_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbDET194_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbDET63_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbDET63_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbDET64_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbDET64_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC11_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC11_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC14_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC14_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC167_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC167_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC194_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC194_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC199_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC199_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC20_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC20_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC200_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC200_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC47_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC47_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC49_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC49_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC63_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC63_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC64_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC64_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC65_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC65_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC67_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC67_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC69_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC69_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC71_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC71_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC83_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC83_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbENC96_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC96_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbFESTIVOS() As String
            Get
                Return ResourceManager.GetString("dbFESTIVOS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbFESTIVOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbFESTIVOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbINSTITUCIONES() As String
            Get
                Return ResourceManager.GetString("dbINSTITUCIONES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbINSTITUCIONES_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbINSTITUCIONES_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbMetodoPago() As String
            Get
                Return ResourceManager.GetString("dbMetodoPago", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbMETODOPAGO_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbMETODOPAGO_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbMODOOPERACION() As String
            Get
                Return ResourceManager.GetString("dbMODOOPERACION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbMODOOPERACION_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbMODOOPERACION_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbORIGENRECURSOS() As String
            Get
                Return ResourceManager.GetString("dbORIGENRECURSOS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbORIGENRECURSOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbORIGENRECURSOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbPERCDEDUSAT() As String
            Get
                Return ResourceManager.GetString("dbPERCDEDUSAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbPERCDEDUSAT_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbPERCDEDUSAT_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbPERFILES_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbPERFILES_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbPERFILES_USUARIO_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbPERFILES_USUARIO_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbPOLIZA_Path() As String
            Get
                Return ResourceManager.GetString("dbPOLIZA_Path", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbPOLIZA_PATH_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbPOLIZA_PATH_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbRECIBOS() As String
            Get
                Return ResourceManager.GetString("dbRECIBOS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbRECIBOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbRECIBOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbREFUNICA() As String
            Get
                Return ResourceManager.GetString("dbREFUNICA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbREFUNICA_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbREFUNICA_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbREGIMENCONTRATA() As String
            Get
                Return ResourceManager.GetString("dbREGIMENCONTRATA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbREGIMENCONTRATA_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbREGIMENCONTRATA_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbREGIMENFISCALSAT() As String
            Get
                Return ResourceManager.GetString("dbREGIMENFISCALSAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbREGIMENFISCALSAT_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbREGIMENFISCALSAT_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbRESPALDOS() As String
            Get
                Return ResourceManager.GetString("dbRESPALDOS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbRESPALDOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbRESPALDOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbSTPSOcupaciones() As String
            Get
                Return ResourceManager.GetString("dbSTPSOcupaciones", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbSTPSOcupaciones_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbSTPSOcupaciones_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbSTPSProbatorios() As String
            Get
                Return ResourceManager.GetString("dbSTPSProbatorios", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbSTPSPROBATORIOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbSTPSPROBATORIOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbSTPSTematicas() As String
            Get
                Return ResourceManager.GetString("dbSTPSTematicas", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbSTPSTEMATICAS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbSTPSTEMATICAS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbTABLASISR() As String
            Get
                Return ResourceManager.GetString("dbTABLASISR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbTABLASISR_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbTABLASISR_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbTIPOSCONTRATOSSAT() As String
            Get
                Return ResourceManager.GetString("dbTIPOSCONTRATOSSAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbTIPOSCONTRATOSSAT_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbTIPOSCONTRATOSSAT_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbTIPOSJORNADAS() As String
            Get
                Return ResourceManager.GetString("dbTIPOSJORNADAS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbTIPOSJORNADAS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbTIPOSJORNADAS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbTIPOSPAGO() As String
            Get
                Return ResourceManager.GetString("dbTIPOSPAGO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbTIPOSPAGO_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbTIPOSPAGO_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbTITULOSRE() As String
            Get
                Return ResourceManager.GetString("dbTITULOSRE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbTITULOSRE_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbTITULOSRE_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dbUMA() As String
            Get
                Return ResourceManager.GetString("dbUMA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dbUMA_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbUMA_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Departamentos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Departamentos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Departamentos1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Departamentos1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Desbloquear_Usuario() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Desbloquear_Usuario", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property DETALLE_VISOR() As String
            Get
                Return ResourceManager.GetString("DETALLE_VISOR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property DETALLENOMINA_VISOR() As String
            Get
                Return ResourceManager.GetString("DETALLENOMINA_VISOR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Divisiones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Divisiones", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Divisiones1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Divisiones1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Documentos_Varios() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Documentos_Varios", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dtCRITERIOSISR() As String
            Get
                Return ResourceManager.GetString("dtCRITERIOSISR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dtCRITERIOSISR_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtCRITERIOSISR_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dtDET_ESCOLARIDAD_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtDET_ESCOLARIDAD_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dtENC_ESCOLARIDAD() As String
            Get
                Return ResourceManager.GetString("dtENC_ESCOLARIDAD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dtENC_ESCOLARIDAD_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtENC_ESCOLARIDAD_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dtENTIDADES() As String
            Get
                Return ResourceManager.GetString("dtENTIDADES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dtENTIDADES_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtENTIDADES_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dtRAMAIMSS() As String
            Get
                Return ResourceManager.GetString("dtRAMAIMSS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dtRAMAIMSS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtRAMAIMSS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dtSECUELAS() As String
            Get
                Return ResourceManager.GetString("dtSECUELAS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dtSECUELAS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtSECUELAS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property dtTPoRIESGO() As String
            Get
                Return ResourceManager.GetString("dtTPoRIESGO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property dtTPORIESGO_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtTPORIESGO_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property duplicate() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("duplicate", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Empresa1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Empresa1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Empresa2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Empresa2", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Entidad_Federativa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Entidad_Federativa", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ExcelIcon64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ExcelIcon64", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property FileSAT() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("FileSAT", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property FolderCatalogueSAT() As String
            Get
                Return ResourceManager.GetString("FolderCatalogueSAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Foto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Foto", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Foto1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Foto1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Frecuencia_Pago() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Frecuencia_Pago", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Frecuencia_Pago1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Frecuencia_Pago1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Grado_Academico() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grado_Academico", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Grupos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grupos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Grupos1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grupos1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Historial_Promociones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Historial_Promociones", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Importacion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Importacion", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Importar_Catalogos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Importar_Catalogos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property INPC_Recargos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("INPC_Recargos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Instituciones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Instituciones", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property NORBERIA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("NORBERIA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property LimpiarProyecto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("LimpiarProyecto", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Material_Resguardo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Material_Resguardo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property mensual() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("mensual", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Menu_Opciones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Menu_Opciones", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Monitor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Monitor", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Movimientos_Grales() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Movimientos_Grales", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Nivel_Academico() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Nivel_Academico", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property NOMIEXCEL_RECIBO() As String
            Get
                Return ResourceManager.GetString("NOMIEXCEL_RECIBO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property NOMIEXCEL_RECIBOV2() As String
            Get
                Return ResourceManager.GetString("NOMIEXCEL_RECIBOV2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property NOMIEXCEL_RECIBOV2_SAT() As String
            Get
                Return ResourceManager.GetString("NOMIEXCEL_RECIBOV2_SAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Nomina_Conceptos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Nomina_Conceptos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Nomina_Finiquitos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Nomina_Finiquitos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property NOMINASIMPORTADASPORFECHAPAGO() As String
            Get
                Return ResourceManager.GetString("NOMINASIMPORTADASPORFECHAPAGO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Parametros() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Parametros", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Parametros1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Parametros1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Perfil_Asigna() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Perfil_Asigna", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Perfil_Configura() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Perfil_Configura", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Porcentaje_Pagos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Porcentaje_Pagos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Puestos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Puestos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Puestos1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Puestos1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property QUERY_PARA_REVERTACUM() As String
            Get
                Return ResourceManager.GetString("QUERY_PARA_REVERTACUM", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property QUERY_PRINICIPAL_MIGRACION3() As String
            Get
                Return ResourceManager.GetString("QUERY_PRINICIPAL_MIGRACION3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Recibos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Recibos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property RegimenDeduPerc() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("RegimenDeduPerc", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Registro_Patronal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Registro_Patronal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Registro_Patronal1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Registro_Patronal1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property ReglasConceptos() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ReglasConceptos", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property ReglasConceptosZalbeno() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ReglasConceptosZalbeno", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Relacion_Empleados() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Relacion_Empleados", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property report() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("report", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Reporte() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Reporte", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Respaldos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Respaldos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Salarios_Minimos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Salarios_Minimos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Secciones_MELRETIX() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Secciones_MELRETIX", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property sp_Create_Scrips_Tablas_Fijas_() As String
            Get
                Return ResourceManager.GetString("sp_Create_Scrips_Tablas_Fijas_", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures1() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures2() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures3() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures4() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures4", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures5() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures5", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property sp_Drop_Store_Procedures1() As String
            Get
                Return ResourceManager.GetString("sp_Drop_Store_Procedures1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property sp_Drop_Store_Procedures2() As String
            Get
                Return ResourceManager.GetString("sp_Drop_Store_Procedures2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property sps_MigraXML_AuditaNET_Zalbeno() As String
            Get
                Return ResourceManager.GetString("sps_MigraXML_AuditaNET_Zalbeno", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Staffing() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Staffing", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Staffing1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Staffing1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sucursal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sucursal", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sucursal1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sucursal1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tablas_Impuestos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tablas_Impuestos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipo_Calculo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipo_Calculo", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property TipoRegimenLista() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("TipoRegimenLista", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Ausentismos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Ausentismos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Baja() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Baja", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Documentos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Documentos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Finiquitos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Finiquitos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Incapacidad() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Incapacidad", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Integracion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Integracion", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Integracion1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Integracion1", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Movimientos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Movimientos", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tools_3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tools_3", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UMA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UMA", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property VALIDAXMLREGIMEN() As String
            Get
                Return ResourceManager.GetString("VALIDAXMLREGIMEN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property warning() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("warning", resourceCulture)
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
