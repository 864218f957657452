Namespace My.Resources
    
    '''<summary>
    '''  Clase de recurso fuertemente tipado, para buscar cadenas traducidas, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Devuelve la instancia de ResourceManager almacenada en caché utilizada por esta clase.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LORVAVEX.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Reemplaza la propiedad CurrentUICulture del subproceso actual para todas las
        '''  búsquedas de recursos mediante esta clase de recurso fuertemente tipado.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property ABC_Trabajadores() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ABC_Trabajadores", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acceso_Reloj() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acceso_Reloj", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acumula() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acumula", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acumulado_Concepto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acumulado_Concepto", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acumulado_Fiscal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acumulado_Fiscal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acumulado_General() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acumulado_General", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Acumulado_Trabajador() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Acumulado_Trabajador", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Admin_Reloj() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Admin_Reloj", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Administrador_Lectores() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Administrador_Lectores", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Alta_Trabajadores() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Alta_Trabajadores", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Amarre_Nomina() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Amarre_Nomina", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Asignar_Supervisor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Asignar_Supervisor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Asistencia_Induccion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Asistencia_Induccion", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Aumento_Masivo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Aumento_Masivo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Ausentismos_Fecha() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Ausentismos_Fecha", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Ausentismos_Trabajadores() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Ausentismos_Trabajadores", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Bancos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bancos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Bancos_Integral() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bancos_Integral", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Bitacora_Operacion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bitacora_Operacion", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Bloqueo_Supervisor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Bloqueo_Supervisor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Borrado_Aumento() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Borrado_Aumento", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Calculo_Aguinaldo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calculo_Aguinaldo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Calculo_Finiquito() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calculo_Finiquito", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Calculo_General() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calculo_General", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Calculo_Individual() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calculo_Individual", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Calculo_PTU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calculo_PTU", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Calculo_Variables() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Calculo_Variables", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cambio_Puesto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cambio_Puesto", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cambio_Supervisor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cambio_Supervisor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cancela_Nomina() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cancela_Nomina", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Captura_Ausentismos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Captura_Ausentismos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Captura_Conceptos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Captura_Conceptos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Captura_Empleado() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Captura_Empleado", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Captura_Festivos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Captura_Festivos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Captura_HrsExtra() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Captura_HrsExtra", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Captura_Incapacidades() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Captura_Incapacidades", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Captura_Vacaciones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Captura_Vacaciones", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Capturas_Saldos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Capturas_Saldos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Carga_PercDeduc() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Carga_PercDeduc", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Carga_Tiempo_Extra() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Carga_Tiempo_Extra", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Catalogo_Conceptos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Catalogo_Conceptos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Catalogo_Generales() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Catalogo_Generales", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Causas_Finiquitos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Causas_Finiquitos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Centro_Costo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Centro_Costo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Checadas_Diarias() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Checadas_Diarias", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cierre_Finiquito() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cierre_Finiquito", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Cierre_Nomina() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Cierre_Nomina", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Clasificacion_Baja() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Clasificacion_Baja", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Concentrado_Nomina() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Concentrado_Nomina", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Conceptos_Exentos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Conceptos_Exentos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Conceptos_NoCalculados() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Conceptos_NoCalculados", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Conceptos_Supervisor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Conceptos_Supervisor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Concilia_Acumulados() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Concilia_Acumulados", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Conciliacion_IDSE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Conciliacion_IDSE", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Conf_Declaracion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Conf_Declaracion", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Configura_Reloj() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Configura_Reloj", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Consulta_Finiquito() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Consulta_Finiquito", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Consulta_Nomina() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Consulta_Nomina", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Consulta_Variables() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Consulta_Variables", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Contrato_Consulta() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Contrato_Consulta", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Contratos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Contratos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Contratos_Masivos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Contratos_Masivos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Control_Acceso() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Control_Acceso", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Datos_Extras() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Datos_Extras", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Datos_Infonavit() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Datos_Infonavit", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbCAMPOS_MELRETIX() As String
            Get
                Return ResourceManager.GetString("dbCAMPOS_MELRETIX", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dbCAMPOS_MELRETIX_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbCAMPOS_MELRETIX_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbCAT_BANCOS() As String
            Get
                Return ResourceManager.GetString("dbCAT_BANCOS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dbCAT_BANCOS_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbCAT_BANCOS_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property

        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbCAT_BANCOS_SAT() As String
            Get
                Return ResourceManager.GetString("dbCAT_BANCOS_SAT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbCAT_BANCOS_SAT_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbCAT_BANCOS_SAT_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property

        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbCATEGORIASNOMINA() As String
            Get
                Return ResourceManager.GetString("dbCATEGORIASNOMINA", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbCATEGORIASNOMINA_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbCATEGORIASNOMINA_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property

        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbCATRESPALDOS() As String
            Get
                Return ResourceManager.GetString("dbCATRESPALDOS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dbCATRESPALDOS_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbCATRESPALDOS_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbCODIGOSPOSTALES() As String
            Get
                Return ResourceManager.GetString("dbCODIGOSPOSTALES", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbCODIGOSPOSTALES_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbCODIGOSPOSTALES_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property

        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbCON_CONFIG() As String
            Get
                Return ResourceManager.GetString("dbCON_CONFIG", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbCON_CONFIG_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbCON_CONFIG_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property

        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbDEMCONFIG() As String
            Get
                Return ResourceManager.GetString("dbDEMCONFIG", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbDEMCONFIG_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbDEMCONFIG_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbDEMRENGLON() As String
            Get
                Return ResourceManager.GetString("dbDEMRENGLON", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbDEMRENGLON_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbDEMRENGLON_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        Friend ReadOnly Property dbDET194_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbDET194_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbDET63_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbDET63_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbDET64_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbDET64_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC11_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC11_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC14_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC14_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC167_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC167_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC194_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC194_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC199_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC199_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC20_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC20_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC200_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC200_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC47_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC47_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC49_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC49_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC63_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC63_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC64_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC64_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC65_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC65_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC67_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC67_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC69_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC69_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC71_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC71_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC83_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC83_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbENC96_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbENC96_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbFESTIVOS() As String
            Get
                Return ResourceManager.GetString("dbFESTIVOS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbFESTIVOS_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbFESTIVOS_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbINSTITUCIONES() As String
            Get
                Return ResourceManager.GetString("dbINSTITUCIONES", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbINSTITUCIONES_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbINSTITUCIONES_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbMetodoPago() As String
            Get
                Return ResourceManager.GetString("dbMetodoPago", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbMETODOPAGO_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbMETODOPAGO_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        Friend ReadOnly Property dbMODOOPERACION_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbMODOOPERACION_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property

        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbMODOOPERACION() As String
            Get
                Return ResourceManager.GetString("dbMODOOPERACION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbORIGENRECURSOS() As String
            Get
                Return ResourceManager.GetString("dbORIGENRECURSOS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbORIGENRECURSOS_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbORIGENRECURSOS_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbPERCDEDUSAT() As String
            Get
                Return ResourceManager.GetString("dbPERCDEDUSAT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbPERCDEDUSAT_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbPERCDEDUSAT_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        Friend ReadOnly Property dbPERFILES_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbPERFILES_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dbPERFILES_USUARIO_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbPERFILES_USUARIO_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbPOLIZA_Path() As String
            Get
                Return ResourceManager.GetString("dbPOLIZA_Path", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbPOLIZA_PATH_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbPOLIZA_PATH_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbRECIBOS() As String
            Get
                Return ResourceManager.GetString("dbRECIBOS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property dbRECIBOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbRECIBOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbREFUNICA() As String
            Get
                Return ResourceManager.GetString("dbREFUNICA", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbREFUNICA_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbREFUNICA_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbREGIMENCONTRATA() As String
            Get
                Return ResourceManager.GetString("dbREGIMENCONTRATA", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbREGIMENCONTRATA_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbREGIMENCONTRATA_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbREGIMENFISCALSAT() As String
            Get
                Return ResourceManager.GetString("dbREGIMENFISCALSAT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbREGIMENFISCALSAT_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbREGIMENFISCALSAT_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbRESPALDOS() As String
            Get
                Return ResourceManager.GetString("dbRESPALDOS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbRESPALDOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbRESPALDOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbSTPSOcupaciones() As String
            Get
                Return ResourceManager.GetString("dbSTPSOcupaciones", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbSTPSOcupaciones_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbSTPSOcupaciones_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbSTPSProbatorios() As String
            Get
                Return ResourceManager.GetString("dbSTPSProbatorios", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbSTPSPROBATORIOS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbSTPSPROBATORIOS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbSTPSTematicas() As String
            Get
                Return ResourceManager.GetString("dbSTPSTematicas", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbSTPSTEMATICAS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbSTPSTEMATICAS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        

        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbTABLASISR() As String
            Get
                Return ResourceManager.GetString("dbTABLASISR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbTABLASISR_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbTABLASISR_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbTIPOSCONTRATOSSAT() As String
            Get
                Return ResourceManager.GetString("dbTIPOSCONTRATOSSAT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbTIPOSCONTRATOSSAT_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbTIPOSCONTRATOSSAT_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbTIPOSJORNADAS() As String
            Get
                Return ResourceManager.GetString("dbTIPOSJORNADAS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbTIPOSJORNADAS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbTIPOSJORNADAS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbTIPOSPAGO() As String
            Get
                Return ResourceManager.GetString("dbTIPOSPAGO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbTIPOSPAGO_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dbTIPOSPAGO_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbTITULOSRE() As String
            Get
                Return ResourceManager.GetString("dbTITULOSRE", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbTITULOSRE_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbTITULOSRE_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dbUMA() As String
            Get
                Return ResourceManager.GetString("dbUMA", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dbUMA_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dbUMA_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Departamentos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Departamentos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Desafectar_Variables() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Desafectar_Variables", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Desbloquear_Usuario() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Desbloquear_Usuario", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Divisiones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Divisiones", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Documentos_Varios() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Documentos_Varios", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property Drop_Varios() As String
            Get
                Return ResourceManager.GetString("Drop_Varios", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dtCRITERIOSISR() As String
            Get
                Return ResourceManager.GetString("dtCRITERIOSISR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dtCRITERIOSISR_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtCRITERIOSISR_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        Friend ReadOnly Property dtDET_ESCOLARIDAD_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtDET_ESCOLARIDAD_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dtENC_ESCOLARIDAD() As String
            Get
                Return ResourceManager.GetString("dtENC_ESCOLARIDAD", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dtENC_ESCOLARIDAD_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtENC_ESCOLARIDAD_REG", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dtENTIDADES() As String
            Get
                Return ResourceManager.GetString("dtENTIDADES", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dtENTIDADES_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dtENTIDADES_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dtRAMAIMSS() As String
            Get
                Return ResourceManager.GetString("dtRAMAIMSS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dtRAMAIMSS_REG() As Byte()
          Get
            Dim obj As Object = ResourceManager.GetObject("dtRAMAIMSS_REG", resourceCulture)
            Return CType(obj, Byte())
          End Get
        End Property

        Friend ReadOnly Property dtSECUELAS() As String
            Get
                Return ResourceManager.GetString("dtSECUELAS", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dtSECUELAS_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtSECUELAS_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property dtTPoRIESGO() As String
            Get
                Return ResourceManager.GetString("dtTPoRIESGO", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property dtTPORIESGO_REG() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("dtTPORIESGO_REG", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Empleado_NoCalculado() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Empleado_NoCalculado", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Empleados_st_Salud() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Empleados_st_Salud", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Empresa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Empresa", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Entidad_Federativa() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Entidad_Federativa", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property espirit_02() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("espirit_02", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Esquema_Rotacion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Esquema_Rotacion", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Fondo_EspiritJPG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Fondo_EspiritJPG", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Foto() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Foto", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Frecuencia_Pago() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Frecuencia_Pago", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Grado_Academico() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grado_Academico", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Grupos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grupos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Habilita_Sesiones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Habilita_Sesiones", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Historial_Laboral() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Historial_Laboral", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Historial_Laboral1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Historial_Laboral1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Historial_Promociones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Historial_Promociones", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Historial_Turnos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Historial_Turnos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Importar_Catalogos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Importar_Catalogos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Incapacidades_Trabajadores() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Incapacidades_Trabajadores", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property INPC_Recargos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("INPC_Recargos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Instituciones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Instituciones", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Interface_Cursos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Interface_Cursos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Interface_IDSE() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Interface_IDSE", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Interface_Reloj() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Interface_Reloj", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Kardex_Variables() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Kardex_Variables", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Limpia_Tbcheca() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Limpia_Tbcheca", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Liq_Bimestral() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Liq_Bimestral", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Liq_Mensual() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Liq_Mensual", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Lista_Asistencia() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Lista_Asistencia", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Material_Resguardo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Material_Resguardo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Mensajes_Personales() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Mensajes_Personales", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Menu_Opciones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Menu_Opciones", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Mod_Capacitacion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Mod_Capacitacion", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Modulo_Costeo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Modulo_Costeo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Movimientos_Grales() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Movimientos_Grales", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Movimientos_Masivos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Movimientos_Masivos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Movimientos_Trabajadores() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Movimientos_Trabajadores", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Movs_Ausen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Movs_Ausen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Nivel_Academico() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Nivel_Academico", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Nomiexel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Nomiexel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Nomina_Conceptos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Nomina_Conceptos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Nomina_Conceptos1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Nomina_Conceptos1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Nomina_Finiquitos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Nomina_Finiquitos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Parametros() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Parametros", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Perfil_Asigna() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Perfil_Asigna", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Perfil_Configura() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Perfil_Configura", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Poliza_Contable() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Poliza_Contable", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Porcentaje_Pagos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Porcentaje_Pagos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Prenomina() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prenomina", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Productivo_Staffin() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Productivo_Staffin", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Puestos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Puestos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Recibos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Recibos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Registro_Patronal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Registro_Patronal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Registros_Historicos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Registros_Historicos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Relacion_Empleados() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Relacion_Empleados", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Reporte_Acreditados() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Reporte_Acreditados", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Reporte_Aguinaldo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Reporte_Aguinaldo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Reporte_Auditoria() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Reporte_Auditoria", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Reporte_Escolaridad() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Reporte_Escolaridad", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Reporte_PTU() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Reporte_PTU", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Reporte_Supervisores() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Reporte_Supervisores", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Req_Contratacion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Req_Contratacion", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Respaldos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Respaldos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Salarios_Minimos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Salarios_Minimos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Saldos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Saldos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Saldos_Vacaciones() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Saldos_Vacaciones", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Satelites() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Satelites", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Secciones_MELRETIX() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Secciones_MELRETIX", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sincronizar_Lectores() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sincronizar_Lectores", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property sp_Create_Scrips_Tablas_Fijas_() As String
            Get
                Return ResourceManager.GetString("sp_Create_Scrips_Tablas_Fijas_", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures1() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures2() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures3() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures4() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures4", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property sp_Create_Store_Procedures5() As String
            Get
                Return ResourceManager.GetString("sp_Create_Store_Procedures5", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property sp_Drop_Store_Procedures1() As String
            Get
                Return ResourceManager.GetString("sp_Drop_Store_Procedures1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property sp_Drop_Store_Procedures2() As String
            Get
                Return ResourceManager.GetString("sp_Drop_Store_Procedures2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca una cadena adaptada de tipo System.String.
        '''</summary>
        Friend ReadOnly Property sps_MigraXML_AuditaNET_Espirit() As String
            Get
                Return ResourceManager.GetString("sps_MigraXML_AuditaNET_Espirit", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Staffing() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Staffing", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sucursal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sucursal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Sueldos_Netos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Sueldos_Netos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tablas_Impuestos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tablas_Impuestos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tablero_Control() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tablero_Control", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipo_Calculo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipo_Calculo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Ausentismos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Ausentismos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Baja() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Baja", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Documentos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Documentos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Finiquitos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Finiquitos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Incapacidad() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Incapacidad", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Integracion() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Integracion", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Tipos_Movimientos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tipos_Movimientos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Turnos_Horarios() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Turnos_Horarios", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property UMA() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("UMA", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Usuarios() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Usuarios", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Busca un recurso adaptado de tipo System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Vencimientos() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Vencimientos", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
