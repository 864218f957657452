' Carries a large set of plain values for one record as get/set properties, alongside shared
' functions that each run one stored procedure on the connection string in
' gCONFIG.CONN_STRING_SIST. The properties and the shared functions share no state: the functions
' take everything through their parameters, and none of them reads or creates an instance. Every
' function follows the same path: it opens a new connection, builds a stored-procedure command
' with a 30000-second timeout, and adds trimmed parameters. It then executes the command through a
' SqlDataAdapter into a DataTable and closes and disposes everything in a Finally block. Functions
' that return a table or an existence flag show a message box on error and yield Nothing or False.
' The remaining functions return False on success and True on any exception, with no message, and
' the class enforces no order among them.
Imports System.Data.SqlClient
Namespace ESPIRIT.CONSOLIDA
''' <summary>
''' The instance side is only a property bag; the shared side is only stored-procedure calls, so a
''' form can fill an instance and call the shared functions independently of it.
''' </summary>
Public Class CLS_GENERAL

#Region "Atributos"
    ''' <summary>
    ''' Read and written only through the Fotografia property, whose name differs from this field's,
    ''' so searches for callers must use the property name.
    ''' </summary>
    Private _foto As String
    Private _Usuario As String
    ''' <summary>
    ''' Key fields such as this one are kept as String exactly as assigned; unlike the shared
    ''' functions, nothing here trims, pads or checks them, so " 01" and "01" are stored as
    ''' different values.
    ''' </summary>
    Private _CveEmpresa As String
    Private _CveRegPatronal As String
    Private _CveSucursal As String
    Private _CveCentroCosto As String
    Private _CveDepartamento As String
    Private _CvePuesto As String
    Private _CvePerfil As String
    Private _CveAusentismo As String
    Private _CveMotivo As String
    Private _CveTipoBaja As String
    Private _CveClasificacionBaja As String
    Private _CveLogin As String
    Private _CveMaterial As String
    Private _CveEntidad As String
    Private _CveNivelEsco As String
    Private _CveGradoEsco As String
    Private _CveInstituto As String
    Private _CveGrupo As String
    ''' <summary>
    ''' The field keeps the spelling SubCveEmresa, and its property uses that same spelling.
    ''' </summary>
    Private _SubCveEmresa As String
    Private _Descripcion As String
    Private _Actividad As String
    Private _Rfc As String
    ''' <summary>
    ''' Address fields are independent strings with no format rule; an empty string and Nothing are
    ''' both accepted and stay distinct.
    ''' </summary>
    Private _Calle As String
    Private _Colonia As String
    Private _Poblacion As String
    Private _Municipio As String
    Private _Estado As String
    Private _Cp As String
    Private _Telefono1 As String
    Private _Telefono2 As String
    Private _Telefono3 As String
    Private _Representante As String
    Private _Ocupacion As String
    Private _Representante2 As String
    Private _Ocupacion2 As String
    Private _RegFonacot As String
    Private _RegInfonavit As String
    Private _RegSiem As String
    Private _RegEstatal As String
    Private _Guia As String
    Private _Zona As String
    Private _Clase As String
    Private _Riesgo As String
    Private _Numero As String
    Private _NomComercial As String
    Private _Gerente As String
    Private _Cuenta As String
    Private _TipoFactor As String
    ''' <summary>
    ''' Held as String although the name suggests an amount, so text like "1500.50" is stored
    ''' unparsed and any numeric conversion is left to the caller.
    ''' </summary>
    Private _SueldoBase As String
    ''' <summary>
    ''' Also a String, so a count written as "10" stays text and is not checked for being a whole
    ''' number.
    ''' </summary>
    Private _Plazas As String
    Private _Actividad1 As String
    Private _Actividad2 As String
    Private _CveTrabajador As String
    Private _ClaveTurno As String
    Private _ClaveJefe As String
    Private _Descanso1 As String
    Private _Descanso2 As String
    ''' <summary>
    ''' On a new instance, this and the other five Boolean flags below start as False until a caller
    ''' sets them.
    ''' </summary>
    Private _PermitirChecar As Boolean
    Private _RequiereChecar As Boolean
    Private _HorasExtras As Boolean
    Private _HorarioFlexible As Boolean
    Private _PrimaDominical As Boolean
    Private _FestivosTrabajados As Boolean
    ''' <summary>
    ''' GoceSueldo, ModSupervisor and AplicaRel are stored as String rather than Boolean, so
    ''' whatever text the caller writes, such as "S" or "1", is kept as is.
    ''' </summary>
    Private _GoceSueldo As String
    Private _ModSupervisor As String
    Private _AplicaRel As String
    Private _ClaveAnterior As String
    Private _CveBanco As String
    Private _CveBancoBanco As String
    Private _NombreBanco As String
    Private _CveSucursalBanco As String
    Private _CveOficinaGestora As String
    Private _NumContratoBanco As String
    Private _NumClienteBanco As String
    Private _NumCuentaBanco As String
    Private _CveProdVales As String
    Private _CveProdNomina As String
    Private _SucursalKit As String
    ''' <summary>
    ''' The numeric fields start at 0 on a new instance, and no range is enforced, so a negative
    ''' Costo or a Porcentaje of 150 is stored unchanged.
    ''' </summary>
    Private _Costo As Double
    Private _Abreviacion As String
    Private _Porcentaje As Double
    Private _Rubro As Integer

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Every property in this region is a plain get/set over its backing field, with no validation,
    ''' no change notification and no side effect.
    ''' </summary>
    Public Property CveGrupo() As String
        Get
            Return _CveGrupo
        End Get
        Set(ByVal value As String)
            _CveGrupo = value
        End Set
    End Property
    ''' <summary>
    ''' Like the other string properties, it returns Nothing until set, because the backing field
    ''' has no initializer.
    ''' </summary>
    Public Property SucursalKit() As String
        Get
            Return _SucursalKit
        End Get
        Set(ByVal value As String)
            _SucursalKit = value
        End Set
    End Property
    Public Property CveProdNomina() As String
        Get
            Return _CveProdNomina
        End Get
        Set(ByVal value As String)
            _CveProdNomina = value
        End Set
    End Property
    Public Property CveProdVales() As String
        Get
            Return _CveProdVales
        End Get
        Set(ByVal value As String)
            _CveProdVales = value
        End Set
    End Property
    Public Property CveOficinaGestora() As String
        Get
            Return _CveOficinaGestora
        End Get
        Set(ByVal value As String)
            _CveOficinaGestora = value
        End Set
    End Property
    Public Property CveInstituto() As String
        Get
            Return _CveInstituto
        End Get
        Set(ByVal value As String)
            _CveInstituto = value
        End Set
    End Property

    Public Property CveGradoEsco() As String
        Get
            Return _CveGradoEsco
        End Get
        Set(ByVal value As String)
            _CveGradoEsco = value
        End Set
    End Property

    Public Property CveNivelEsco() As String
        Get
            Return _CveNivelEsco
        End Get
        Set(ByVal value As String)
            _CveNivelEsco = value
        End Set
    End Property

    ''' <summary>
    ''' Takes any Double, including negative values; nothing converts between 15 and 0.15, so the
    ''' caller's convention decides what a value means.
    ''' </summary>
    Public Property Porcentaje() As Double
        Get
            Return _Porcentaje
        End Get
        Set(ByVal value As Double)
            _Porcentaje = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given with no length limit, so an abbreviation is not truncated here.
    ''' </summary>
    Public Property Abreviacion() As String
        Get
            Return _Abreviacion
        End Get
        Set(ByVal value As String)
            _Abreviacion = value
        End Set
    End Property
    Public Property CveEntidad() As String
        Get
            Return _CveEntidad
        End Get
        Set(ByVal value As String)
            _CveEntidad = value
        End Set
    End Property
    ''' <summary>
    ''' The property keeps the field's spelling SubCveEmresa, which is the name callers must use.
    ''' </summary>
    Public Property SubCveEmresa() As String
        Get
            Return _SubCveEmresa
        End Get
        Set(ByVal value As String)
            _SubCveEmresa = value
        End Set
    End Property

    ''' <summary>
    ''' Integer, so assigning a value with a fraction requires a conversion on the caller's side.
    ''' </summary>
    Public Property Rubro() As Integer
        Get
            Return _Rubro
        End Get
        Set(ByVal value As Integer)
            _Rubro = value
        End Set
    End Property

    ''' <summary>
    ''' Double, so amounts carry binary floating-point rounding; for example, 0.1 + 0.2 is not
    ''' stored as exactly 0.3.
    ''' </summary>
    Public Property Costo() As Double
        Get
            Return _Costo
        End Get
        Set(ByVal value As Double)
            _Costo = value
        End Set
    End Property

    Public Property CveClasificacionBaja() As String
        Get
            Return _CveClasificacionBaja
        End Get
        Set(ByVal value As String)
            _CveClasificacionBaja = value
        End Set
    End Property


    ''' <summary>
    ''' The bank-related properties from here on are independent strings; setting one does not clear
    ''' or check the others.
    ''' </summary>
    Public Property NumCuentaBanco() As String
        Get
            Return _NumCuentaBanco
        End Get
        Set(ByVal value As String)
            _NumCuentaBanco = value
        End Set
    End Property
    Public Property NumClienteBanco() As String
        Get
            Return _NumClienteBanco
        End Get
        Set(ByVal value As String)
            _NumClienteBanco = value
        End Set
    End Property
    Public Property NumContratoBanco() As String
        Get
            Return _NumContratoBanco
        End Get
        Set(ByVal value As String)
            _NumContratoBanco = value
        End Set
    End Property
    Public Property CveSucursalBanco() As String
        Get
            Return _CveSucursalBanco
        End Get
        Set(ByVal value As String)
            _CveSucursalBanco = value
        End Set
    End Property
    Public Property CveBancoBanco() As String
        Get
            Return _CveBancoBanco
        End Get
        Set(ByVal value As String)
            _CveBancoBanco = value
        End Set
    End Property
    Public Property CveMaterial() As String
        Get
            Return _CveMaterial
        End Get
        Set(ByVal value As String)
            _CveMaterial = value
        End Set
    End Property
    Public Property CveBanco() As String
        Get
            Return _CveBanco
        End Get
        Set(ByVal value As String)
            _CveBanco = value
        End Set
    End Property
    Public Property NombreBanco() As String
        Get
            Return _NombreBanco
        End Get
        Set(ByVal value As String)
            _NombreBanco = value
        End Set
    End Property
    Public Property CveTipoBaja() As String
        Get
            Return _CveTipoBaja
        End Get
        Set(ByVal value As String)
            _CveTipoBaja = value
        End Set
    End Property
    Public Property CveMotivo() As String
        Get
            Return _CveMotivo
        End Get
        Set(ByVal value As String)
            _CveMotivo = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as plain text, with no link to the key properties, so changing a key does not fill
    ''' this one.
    ''' </summary>
    Public Property ClaveAnterior() As String
        Get
            Return _ClaveAnterior
        End Get
        Set(ByVal value As String)
            _ClaveAnterior = value
        End Set
    End Property
    Public Property AplicaRel() As String
        Get
            Return _AplicaRel
        End Get
        Set(ByVal value As String)
            _AplicaRel = value
        End Set
    End Property
    Public Property ModSupervisor() As String
        Get
            Return _ModSupervisor
        End Get
        Set(ByVal value As String)
            _ModSupervisor = value
        End Set
    End Property
    Public Property GoceSueldo() As String
        Get
            Return _GoceSueldo
        End Get
        Set(ByVal value As String)
            _GoceSueldo = value
        End Set
    End Property
    Public Property CveAusentismo() As String
        Get
            Return _CveAusentismo
        End Get
        Set(ByVal value As String)
            _CveAusentismo = value
        End Set
    End Property
    Public Property CveTrabajador() As String
        Get
            Return _CveTrabajador
        End Get
        Set(ByVal value As String)
            _CveTrabajador = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the field _foto and accepts any string, for example a file path or encoded text,
    ''' without checking it.
    ''' </summary>
    Public Property Fotografia() As String
        Get
            Return _foto
        End Get
        Set(ByVal value As String)
            _foto = value
        End Set
    End Property
    Public Property CveLogin() As String
        Get
            Return _CveLogin
        End Get
        Set(ByVal value As String)
            _CveLogin = value
        End Set
    End Property
    Public Property CvePerfil() As String
        Get
            Return _CvePerfil
        End Get
        Set(ByVal value As String)
            _CvePerfil = value
        End Set
    End Property
    Public Property Actividad1() As String
        Get
            Return _Actividad1
        End Get
        Set(ByVal value As String)
            _Actividad1 = value
        End Set
    End Property
    Public Property Actividad2() As String
        Get
            Return _Actividad2
        End Get
        Set(ByVal value As String)
            _Actividad2 = value
        End Set
    End Property
    Public Property Plazas() As String
        Get
            Return _Plazas
        End Get
        Set(ByVal value As String)
            _Plazas = value
        End Set
    End Property
    Public Property Cuenta() As String
        Get
            Return _Cuenta
        End Get
        Set(ByVal value As String)
            _Cuenta = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the text exactly as it was set, so "1,500" and "1500" stay different strings.
    ''' </summary>
    Public Property SueldoBase() As String
        Get
            Return _SueldoBase
        End Get
        Set(ByVal value As String)
            _SueldoBase = value
        End Set
    End Property
    Public Property Gerente() As String
        Get
            Return _Gerente
        End Get
        Set(ByVal value As String)
            _Gerente = value
        End Set
    End Property
    Public Property NomComercial() As String
        Get
            Return _NomComercial
        End Get
        Set(ByVal value As String)
            _NomComercial = value
        End Set
    End Property
    Public Property Numero() As String
        Get
            Return _Numero
        End Get
        Set(ByVal value As String)
            _Numero = value
        End Set
    End Property
    ''' <summary>
    ''' Holds whatever user text was assigned; no shared function in the class uses this value.
    ''' </summary>
    Public Property Usuario() As String
        Get
            Return _Usuario
        End Get
        Set(ByVal value As String)
            _Usuario = value
        End Set
    End Property
    Public Property Riesgo() As String
        Get
            Return _Riesgo
        End Get
        Set(ByVal value As String)
            _Riesgo = value
        End Set
    End Property
    Public Property Guia() As String
        Get
            Return _Guia
        End Get
        Set(ByVal value As String)
            _Guia = value
        End Set
    End Property
    Public Property Clase() As String
        Get
            Return _Clase
        End Get
        Set(ByVal value As String)
            _Clase = value
        End Set
    End Property
    Public Property Zona() As String
        Get
            Return _Zona
        End Get
        Set(ByVal value As String)
            _Zona = value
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
    Public Property TipoFactor() As String
        Get
            Return _TipoFactor
        End Get
        Set(ByVal value As String)
            _TipoFactor = value
        End Set
    End Property
    Public Property CveCentroCosto() As String
        Get
            Return _CveCentroCosto
        End Get
        Set(ByVal value As String)
            _CveCentroCosto = value
        End Set
    End Property
    Public Property CveEmpresa() As String
        Get
            Return _CveEmpresa
        End Get
        Set(ByVal value As String)
            _CveEmpresa = value
        End Set
    End Property
    Public Property CveSucursal() As String
        Get
            Return _CveSucursal
        End Get
        Set(ByVal value As String)
            _CveSucursal = value
        End Set
    End Property
    Public Property CvePuesto() As String
        Get
            Return _CvePuesto
        End Get
        Set(ByVal value As String)
            _CvePuesto = value
        End Set
    End Property
    Public Property CveDepartamento() As String
        Get
            Return _CveDepartamento
        End Get
        Set(ByVal value As String)
            _CveDepartamento = value
        End Set
    End Property
    Public Property CveRegPatronal() As String
        Get
            Return _CveRegPatronal
        End Get
        Set(ByVal value As String)
            _CveRegPatronal = value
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
    Public Property Rfc() As String
        Get
            Return _Rfc
        End Get
        Set(ByVal value As String)
            _Rfc = value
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
    Public Property Cp() As String
        Get
            Return _Cp
        End Get
        Set(ByVal value As String)
            _Cp = value
        End Set
    End Property
    Public Property Telefono1() As String
        Get
            Return _Telefono1
        End Get
        Set(ByVal value As String)
            _Telefono1 = value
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
    Public Property Representante() As String
        Get
            Return _Representante
        End Get
        Set(ByVal value As String)
            _Representante = value
        End Set
    End Property
    Public Property Ocupacion() As String
        Get
            Return _Ocupacion
        End Get
        Set(ByVal value As String)
            _Ocupacion = value
        End Set
    End Property
    Public Property Representante2() As String
        Get
            Return _Representante2
        End Get
        Set(ByVal value As String)
            _Representante2 = value
        End Set
    End Property
    Public Property Ocupacion2() As String
        Get
            Return _Ocupacion2
        End Get
        Set(ByVal value As String)
            _Ocupacion2 = value
        End Set
    End Property
    ''' <summary>
    ''' The registration values from here down are stored verbatim, with no format or length check.
    ''' </summary>
    Public Property RegFonacot() As String
        Get
            Return _RegFonacot
        End Get
        Set(ByVal value As String)
            _RegFonacot = value
        End Set
    End Property
    Public Property RegInfonavit() As String
        Get
            Return _RegInfonavit
        End Get
        Set(ByVal value As String)
            _RegInfonavit = value
        End Set
    End Property
    Public Property RegSiem() As String
        Get
            Return _RegSiem
        End Get
        Set(ByVal value As String)
            _RegSiem = value
        End Set
    End Property
    Public Property RegEstatal() As String
        Get
            Return _RegEstatal
        End Get
        Set(ByVal value As String)
            _RegEstatal = value
        End Set
    End Property
    Public Property ClaveTurno() As String
        Get
            Return _ClaveTurno
        End Get
        Set(ByVal value As String)
            _ClaveTurno = value
        End Set
    End Property
    Public Property ClaveJefe() As String
        Get
            Return _ClaveJefe
        End Get
        Set(ByVal value As String)
            _ClaveJefe = value
        End Set
    End Property
    Public Property Descanso1() As String
        Get
            Return _Descanso1
        End Get
        Set(ByVal value As String)
            _Descanso1 = value
        End Set
    End Property
    Public Property Descanso2() As String
        Get
            Return _Descanso2
        End Get
        Set(ByVal value As String)
            _Descanso2 = value
        End Set
    End Property
    ''' <summary>
    ''' This and the following Boolean properties read back False unless explicitly set to True.
    ''' </summary>
    Public Property PermitirChecar() As Boolean
        Get
            Return _PermitirChecar
        End Get
        Set(ByVal value As Boolean)
            _PermitirChecar = value
        End Set
    End Property
    Public Property RequiereChecar() As Boolean
        Get
            Return _RequiereChecar
        End Get
        Set(ByVal value As Boolean)
            _RequiereChecar = value
        End Set
    End Property
    Public Property HorasExtras() As Boolean
        Get
            Return _HorasExtras
        End Get
        Set(ByVal value As Boolean)
            _HorasExtras = value
        End Set
    End Property
    Public Property HorarioFlexible() As Boolean
        Get
            Return _HorarioFlexible
        End Get
        Set(ByVal value As Boolean)
            _HorarioFlexible = value
        End Set
    End Property
    Public Property PrimaDominical() As Boolean
        Get
            Return _PrimaDominical
        End Get
        Set(ByVal value As Boolean)
            _PrimaDominical = value
        End Set
    End Property
    Public Property FestivosTrabajados() As Boolean
        Get
            Return _FestivosTrabajados
        End Get
        Set(ByVal value As Boolean)
            _FestivosTrabajados = value
        End Set
    End Property
#End Region

#Region "Metodos"

    ''' <summary>
    ''' Asks sp_CONS_ValidaTipoInstanciaSql_ whether the given type is known and returns the first
    ''' row's EXISTE value through CBool. No rows gives False, and so does any error after its
    ''' message box, so a False result cannot tell "not found" from "check failed".
    ''' </summary>
    Public Shared Function ValidaTipoInstanciasSql(ByVal TipoInstancia As String) As Boolean

        ' Created before the Try so that the Finally can always dispose it, even when the
        ' connection never opens.
        Dim dt = New DataTable
        Dim Existe As Boolean = False
        ' These three start as Nothing; the Finally tests each one because an exception can occur
        ' before any of them is assigned.
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter

        Try

            ' A fresh connection is opened on each call and closed in the Finally; no connection
            ' is kept between calls.
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            ' CommandTimeout is measured in seconds, so 30000 lets the procedure run for about 8
            ' hours 20 minutes (30000 / 3600 ≈ 8.33 h) before ADO.NET cancels it.
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_ValidaTipoInstanciaSql_"
            ' Trim sends " ABC " as "ABC"; a Nothing argument throws a NullReferenceException
            ' here, which lands in the Catch and yields False.
            sqlcmd.Parameters.Add("@TIPO_BASE", TipoInstancia.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            ' Fill runs the procedure on the already-open connection and loads its first result
            ' set into dt.
            adp.Fill(dt)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Only row 0 is read. EXISTE = 1 gives True and 0 gives False, while a DBNull
                    ' value fails the conversion and goes through the Catch, ending in False.
                    Existe = CBool(dt.Rows(0)("EXISTE"))
                End If
            End If
            Return Existe

        Catch ex As Exception
            ' After the message, control leaves the Try without a Return, so the function yields
            ' Boolean's default, False.
            MessageBox.Show("ValidaTipoInstanciasSql : " & ex.Message)
        Finally
            ' The Finally closes the connection first, then disposes the command, table and
            ' adapter, and finally the connection itself.
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Checks, through sp_CONS_ValidaInstanciasSql_, whether the pair formed by the instance name
    ''' and the base name is registered. It has the same result rules as ValidaTipoInstanciasSql:
    ''' first-row EXISTE, False on no rows, and False after a message on error.
    ''' </summary>
    Public Shared Function ValidaExisteInstanciasSql(ByVal InstanciaSql As String, ByVal BaseEspirit As String) As Boolean

        Dim dt = New DataTable
        Dim Existe As Boolean = False
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter

        Try

            ' It uses the same system connection string as every other function here, not a
            ' connection to the instance being checked.
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_ValidaInstanciasSql_"
            ' Both names are trimmed, so "SRV\INST " and "SRV\INST" are looked up as the same
            ' value.
            sqlcmd.Parameters.Add("@INSTANCIA_SQL", InstanciaSql.Trim())
            ' The parameter names must match those declared by the procedure; a mismatch raises a
            ' SqlException, which the Catch turns into a message and False.
            sqlcmd.Parameters.Add("@BASE_ESPIRIT", BaseEspirit.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Only the first row decides the result; any later rows the procedure returns
                    ' are ignored.
                    Existe = CBool(dt.Rows(0)("EXISTE"))
                End If
            End If
            Return Existe

        Catch ex As Exception
            ' The message is prefixed with the function name so that the dialog identifies which
            ' check failed.
            MessageBox.Show("ValidaExisteInstanciasSql : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs sp_CONS_BorraInstanciasSql_ for one record id and returns whatever result set the
    ''' procedure produces. On error it shows a message and, with no Return reached, yields Nothing,
    ''' so callers must test for Nothing before reading rows.
    ''' </summary>
    Public Shared Function BorraInstanciasSql(ByVal RegId As Integer) As DataTable
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter

        Try

            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_BorraInstanciasSql_"
            ' The integer is sent unchanged, so 0 or a negative id goes straight to the procedure
            ' with no check here.
            sqlcmd.Parameters.Add("@REGID", RegId)
            adp = New SqlDataAdapter(sqlcmd)
            ' If the procedure returns no result set, dt stays without columns or rows rather than
            ' being Nothing.
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            ' The exception is not rethrown; the caller only sees the Nothing result.
            MessageBox.Show("BorraInstanciasSql : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends the nine values of one instance record to sp_CONS_ActualizaInstanciasSql_ and returns
    ''' its result set, or Nothing after a message box on error. Every string argument is trimmed
    ''' before sending, and any one of them being Nothing throws before the procedure runs.
    ''' </summary>
    Public Shared Function ActualizaInstanciasSql(ByVal RegId As Integer, ByVal NombreServidor As String, ByVal InstanciaSQL As String, ByVal UsuarioSQL As String, ByVal PasswordSQL As String, ByVal BaseESPIRIT As String, ByVal TipoBase As String,
                                                  ByVal CreaLog As String, ByVal RutaLog As String) As DataTable
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter

        Try

            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_ActualizaInstanciasSql_"
            ' RegId picks the record to update, and the procedure decides how an unknown id is
            ' handled.
            sqlcmd.Parameters.Add("@REGID", RegId)
            sqlcmd.Parameters.Add("@NOMBRE_SERVIDOR", NombreServidor.Trim())
            sqlcmd.Parameters.Add("@INSTANCIA_SQL", InstanciaSQL.Trim())
            sqlcmd.Parameters.Add("@USUARIO_SQL", UsuarioSQL.Trim())
            ' Trimming also applies to the password, so one that starts or ends with a space is
            ' sent without those spaces.
            sqlcmd.Parameters.Add("@PASSWORD_SQL", PasswordSQL.Trim())
            sqlcmd.Parameters.Add("@BASE_ESPIRIT", BaseESPIRIT.Trim())
            sqlcmd.Parameters.Add("@TIPO_BASE", TipoBase.Trim())
            ' CreaLog and RutaLog are plain strings; no flag format or path check happens on this
            ' side.
            sqlcmd.Parameters.Add("@CREA_LOG", CreaLog.Trim())
            sqlcmd.Parameters.Add("@RUTA_LOG", RutaLog.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            ' Fill executes the update and loads any rows the procedure selects afterwards into
            ' dt.
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            ' Reached for connection, parameter or procedure errors alike; the caller cannot tell
            ' them apart from the Nothing result.
            MessageBox.Show("ActualizaInstanciasSql : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the instance record or records for RegId through sp_CONS_GetInstanciasSql_. It returns
    ''' the procedure's columns as they are, and Nothing after a message on error.
    ''' </summary>
    Public Shared Function GetInstanciasSql(ByVal RegId As Integer) As DataTable
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_GetInstanciasSql_"
            ' The id is passed as an Integer, and this function adds no filtering beyond what the
            ' procedure does with it.
            sqlcmd.Parameters.Add("@REGID", RegId)
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            ' An id with no match gives a table with columns but zero rows, not Nothing, so
            ' callers should check Rows.Count.
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetInstanciasSql : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_reducelog_ for a database name and prefix. The return value is inverted: False means
    ''' the call completed, and True means any exception occurred, which is discarded without a
    ''' message.
    ''' </summary>
    Public Shared Function DepuracionLog(ByVal Base As String, ByVal Prefijo As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            ' The command runs on the system connection; the database to act on reaches the
            ' procedure only as the @BASEDATOS value.
            sqlcmd.CommandText = "sp_reducelog_"
            ' Trim without parentheses is the same call as Trim(); a Nothing Base throws here and
            ' the function returns True.
            sqlcmd.Parameters.Add("@BASEDATOS", Base.Trim)
            sqlcmd.Parameters.Add("@PREFIJO", Prefijo.Trim)
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            ' Success is reported without looking at dt, so rows the procedure may return are
            ' ignored.
            Return False
        Catch ex As Exception
            ' The exception object is dropped, so logging or inspecting the cause needs a change
            ' here.
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Lists bases filtered by the type string through sp_CONS_GetBases_, returning the filled
    ''' table or, after a message, Nothing.
    ''' </summary>
    Public Shared Function GetBases(tipo As String) As DataTable
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_GetBases_"
            ' The tipo parameter has no ByVal keyword, but Visual Basic passes it by value anyway;
            ' it is trimmed before sending.
            sqlcmd.Parameters.Add("@TIPO", tipo.Trim)
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            ' The columns returned depend entirely on the procedure, and this code does not read
            ' any of them by name.
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetBases : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the configuration rows from sp_CONS_GetConfig_, which takes no parameters, or
    ''' Nothing after a message on error.
    ''' </summary>
    Public Shared Function GetConfig() As DataTable
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            ' No parameters are added, so the procedure must not require any, or execution fails
            ' into the Catch.
            sqlcmd.CommandText = "sp_CONS_GetConfig_"
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetConfig : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the table list produced by sp_CONS_GetTablas_, with the same error rule: a message
    ''' and then Nothing.
    ''' </summary>
    Public Shared Function GetTablas() As DataTable
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_GetTablas_"
            adp = New SqlDataAdapter(sqlcmd)
            ' An empty list comes back as a table with zero rows, which callers must handle apart
            ' from the Nothing case.
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetTablas : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the periods that sp_CONS_GetPeriodos_ reports for one source base, or Nothing after
    ''' a message on error.
    ''' </summary>
    Public Shared Function GetPeriodos(ByVal BaseO As String) As DataTable
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_GetPeriodos_"
            ' The source base name is trimmed and sent as @baseOrigen, the same parameter name
            ' that several migration functions below use.
            sqlcmd.Parameters.Add("@baseOrigen", BaseO.Trim)
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetPeriodos : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls sp_CONS_DepuraTabla_ with a table name and three option strings. It returns False when
    ''' the call completes and True on any exception, without a message.
    ''' </summary>
    Public Shared Function Depura_Tabla(ByVal Tabla As String, Inicializa As String, Tipo As String, Book As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_DepuraTabla_"
            ' All four values are trimmed, and none is checked against allowed values on this
            ' side, so an unknown option reaches the procedure unchanged.
            sqlcmd.Parameters.Add("@tabla", Tabla.Trim())
            sqlcmd.Parameters.Add("@inicializa", Inicializa.Trim())
            sqlcmd.Parameters.Add("@tipo", Tipo.Trim())
            ' A Nothing in any of the four arguments throws at its Trim, before the procedure
            ' runs, and the function returns True.
            sqlcmd.Parameters.Add("@book", Book.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Despite the function's name, it calls the procedure sp_CONS_MigraDTNomiTrab_, which matters
    ''' when searching the database. It returns False on completion and True on any exception.
    ''' </summary>
    Public Shared Function MigraDTTRABNOMI(ByVal BaseO As String, ByVal Tabla As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_MigraDTNomiTrab_"
            ' Source base and table name are both trimmed before sending; no other checks are
            ' made.
            sqlcmd.Parameters.Add("@baseOrigen", BaseO.Trim())
            sqlcmd.Parameters.Add("@tabla", Tabla.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            ' The command runs under the 30000-second timeout, so a long migration blocks the
            ' calling thread until it finishes or that limit passes.
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs the parameterless sp_CONS_InicializaRefUnica_ and reports only completion (False) or an
    ''' exception (True).
    ''' </summary>
    Public Shared Function MigraInicializaRefUnica() As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            ' The class does not link this call to MigraAsignaRefUnica; the caller decides whether
            ' and when each one runs.
            sqlcmd.CommandText = "sp_CONS_InicializaRefUnica_"
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_CONS_AsignaRefUnica_ with a trimmed book value, returning False on completion and
    ''' True on an exception.
    ''' </summary>
    Public Shared Function MigraAsignaRefUnica(ByVal Book As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_AsignaRefUnica_"
            ' A Nothing Book throws at Trim, so the procedure is not called and True is returned.
            sqlcmd.Parameters.Add("@book", Book.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CONS_PerfilEmpresa_, which takes no parameters; like the other profile functions
    ''' below, it returns False on completion and True on any exception.
    ''' </summary>
    Public Shared Function MigraPerfilEmpresas() As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            ' The procedure name is singular while the function name is plural, and each profile
            ' function has its own fixed procedure name.
            sqlcmd.CommandText = "sp_CONS_PerfilEmpresa_"
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_CONS_PerfilSucursal_ without parameters; the result set, if any, is loaded and
    ''' discarded.
    ''' </summary>
    Public Shared Function MigraPerfilSucursales() As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            ' Nothing in this class makes this depend on MigraPerfilEmpresas having run first.
            sqlcmd.CommandText = "sp_CONS_PerfilSucursal_"
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_CONS_PerfilFactores_ without parameters and signals an exception only through a True
    ''' result.
    ''' </summary>
    Public Shared Function MigraPerfilFactores() As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_PerfilFactores_"
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_CONS_PerfilNomina_, whose name differs from the function's, with no parameters.
    ''' </summary>
    Public Shared Function MigraPerfilTiposNomina() As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            ' A missing procedure raises a SqlException at Fill, which is caught and returned as
            ' True.
            sqlcmd.CommandText = "sp_CONS_PerfilNomina_"
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_CONS_PerfilDeptos_ without parameters, under the same False-on-success rule.
    ''' </summary>
    Public Shared Function MigraPerfilDeptos() As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_PerfilDeptos_"
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_CONS_PerfilPuestos_ without parameters; its result set is never read.
    ''' </summary>
    Public Shared Function MigraPerfilPuestos() As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_PerfilPuestos_"
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Asks sp_CONS_GetTablasAMigrar_ for the tables that match a type and migration value. It
    ''' returns the table, or Nothing after a message box on error.
    ''' </summary>
    Public Shared Function GetTablasMigrar(ByVal Tipo As String, ByVal Migracion As String) As DataTable
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_GetTablasAMigrar_"
            ' Both filters are trimmed strings, and no allowed values are enforced here.
            sqlcmd.Parameters.Add("@tipo", Tipo.Trim())
            sqlcmd.Parameters.Add("@migracion", Migracion.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetTablasMigrar : " & ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
    Public Shared Function MigrarTabla(ByVal BaseOrigen As String, ByVal Tabla As String, ByVal Unavez As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_MigraTabla_"
            sqlcmd.Parameters.Add("@baseOrigen", BaseOrigen.Trim())
            sqlcmd.Parameters.Add("@tabla", Tabla.Trim())
            ' Unavez is only trimmed, so the procedure alone decides which text values it accepts.
            sqlcmd.Parameters.Add("@unavez", Unavez.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the same three inputs as MigrarTabla but calls sp_CONS_MigraTablaDetalle_. Its result
    ''' follows the same inverted Boolean rule.
    ''' </summary>
    Public Shared Function MigrarTablaDetalle(ByVal BaseOrigen As String, ByVal Tabla As String, ByVal UnaVez As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_MigraTablaDetalle_"
            sqlcmd.Parameters.Add("@baseOrigen", BaseOrigen.Trim())
            sqlcmd.Parameters.Add("@tabla", Tabla.Trim())
            ' The parameter name is @unavez, the same as in MigrarTabla, although the argument
            ' here is spelled UnaVez.
            sqlcmd.Parameters.Add("@unavez", UnaVez.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Passes a master table with its key and a detail table with its key to
    ''' sp_CONS_MigraTablaMAEDET_ in one call. It returns False on completion and True on any
    ''' exception.
    ''' </summary>
    Public Shared Function MigrarTablasMAEDET(ByVal BaseOrigen As String, ByVal TablaM As String, ByVal LlaveM As String, ByVal TablaD As String, ByVal LlaveD As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_MigraTablaMAEDET_"
            sqlcmd.Parameters.Add("@baseOrigen", BaseOrigen.Trim())
            ' The M and D parameters are sent in pairs, so swapping the table name and key
            ' arguments changes what the procedure receives, and nothing here detects it.
            sqlcmd.Parameters.Add("@tablaM", TablaM.Trim())
            sqlcmd.Parameters.Add("@llaveM", LlaveM.Trim())
            sqlcmd.Parameters.Add("@tablaD", TablaD.Trim())
            sqlcmd.Parameters.Add("@llaveD", LlaveD.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CONS_MigraTiposNomina_ for one trimmed source base name, reporting an exception as
    ''' True.
    ''' </summary>
    Public Shared Function MigraTiposNomina(ByVal BaseOrigen As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_MigraTiposNomina_"
            sqlcmd.Parameters.Add("@baseOrigen", BaseOrigen.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CONS_MigraABCTrabajadores_ for one trimmed source base name; like the other
    ''' migrations, it may hold the connection for up to the 30000-second timeout.
    ''' </summary>
    Public Shared Function MigraABCTrabajadores(ByVal BaseOrigen As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_MigraABCTrabajadores_"
            sqlcmd.Parameters.Add("@baseOrigen", BaseOrigen.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls sp_CONS_AfectaCONFBLOQ_ with a trimmed table name, returning False on completion and
    ''' True on any exception.
    ''' </summary>
    Public Shared Function AfectaCONFBLOQ(ByVal Tabla As String) As Boolean
        Dim dt = New DataTable
        Dim sqlcmd As SqlCommand
        Dim conn As SqlConnection
        Dim adp As SqlDataAdapter
        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()
            sqlcmd = New SqlCommand()
            sqlcmd.Connection = conn
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CONS_AfectaCONFBLOQ_"
            ' An empty string after trimming, for example "   ", is still sent as "" rather than
            ' being rejected here.
            sqlcmd.Parameters.Add("@tabla", Tabla.Trim())
            adp = New SqlDataAdapter(sqlcmd)
            adp.Fill(dt)
            Return False
        Catch ex As Exception
            ' The exception is swallowed, so callers that need the reason must change this Catch.
            Return True
        Finally
            If conn IsNot Nothing Then conn.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Dispose()
            dt.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
    End Function
#End Region
End Class
End Namespace
