' Holds one settlement request for a worker: identity, organisational keys, salary and tax
' amounts, three dates, status values and a list of CLS_RequisicionResFiniquitoInfo detail lines.
' Every value sits behind a plain get/set property with no validation and no derived logic.
' Nothing here computes SALARIO_INTEGRADO from SALARIO_DIARIO and FACTOR_INTEGRACION, or keeps any
' two fields consistent. The nested DataBaseFieldName class gives a string constant for each
' scalar property, spelled like the property itself.
Namespace Entity
Public Class CLS_RequisicionFiniquitoInfo
    ''' <summary>
    ''' Each constant's value equals its own name and matches one property of the outer class. The
    ''' detail list zReqResFiniquito has no constant here.
    ''' </summary>
    Public Class DataBaseFieldName
        Public Const ID As String = "ID"
        Public Const CLAVE_TRABAJADOR As String = "CLAVE_TRABAJADOR"
        Public Const NOMBRE As String = "NOMBRE"
        Public Const RFC As String = "RFC"
        Public Const CLAVE_COMPANIA As String = "CLAVE_COMPANIA"
        Public Const CLAVE_SUCURSAL As String = "CLAVE_SUCURSAL"
        Public Const CLAVE_CENTRO As String = "CLAVE_CENTRO"
        Public Const CLAVE_DEPTO As String = "CLAVE_DEPTO"
        Public Const CLAVE_PUESTO As String = "CLAVE_PUESTO"
        Public Const TIPO_FACTOR As String = "TIPO_FACTOR"
        Public Const FACTOR_INTEGRACION As String = "FACTOR_INTEGRACION"
        Public Const SALARIO_DIARIO As String = "SALARIO_DIARIO"
        Public Const SALARIO_INTEGRADO As String = "SALARIO_INTEGRADO"
        Public Const PERCEPCION_MES As String = "PERCEPCION_MES"
        Public Const ISPT_MES As String = "ISPT_MES"
        Public Const FECHA_INGRESO As String = "FECHA_INGRESO"
        Public Const FECHA_BAJA As String = "FECHA_BAJA"
        Public Const FECHA_APLICACION As String = "FECHA_APLICACION"
        Public Const CLAVE_FINIQUITO As String = "CLAVE_FINIQUITO"
        Public Const CLAVE_CAUSA As String = "CLAVE_CAUSA"
        Public Const CHEQUE As String = "CHEQUE"
        Public Const CONSIDERA_NOMINA As String = "CONSIDERA_NOMINA"
        Public Const ACTIVO As String = "ACTIVO"
        Public Const LIQUIDA_SALDOS As String = "LIQUIDA_SALDOS"
        Public Const CALCULADO As String = "CALCULADO"
        Public Const HISTORIAL_VIG As String = "HISTORIAL_VIG"
        Public Const OPERACION As String = "OPERACION"
        Public Const MODO As String = "MODO"
        Public Const SUELDO_VAR As String = "SUELDO_VAR"
    End Class

    ''' <summary>
    ''' Starts as Nothing. A caller must assign a list before adding detail lines, or calling Add on
    ''' this property throws NullReferenceException.
    ''' </summary>
    Private m_zReqResFiniquito As List(Of CLS_RequisicionResFiniquitoInfo)

    ''' <summary>
    ''' Fields never set keep .NET defaults: 0 for Integer and Double, False for Boolean, Nothing
    ''' for String, and Date.MinValue (1 January 0001) for Date.
    ''' </summary>
    Private m_ID As Integer
    Private m_CLAVE_TRABAJADOR As String
    Private m_NOMBRE As String
    Private m_RFC As String
    Private m_CLAVE_COMPANIA As String
    Private m_CLAVE_SUCURSAL As String
    Private m_CLAVE_CENTRO As String
    Private m_CLAVE_DEPTO As String
    Private m_CLAVE_PUESTO As String
    Private m_TIPO_FACTOR As String
    ''' <summary>
    ''' The factor and money amounts are Double, so sums carry binary rounding. For example, 0.1 +
    ''' 0.2 is held as 0.30000000000000004, not exactly 0.3.
    ''' </summary>
    Private m_FACTOR_INTEGRACION As Double
    Private m_SALARIO_DIARIO As Double
    Private m_SALARIO_INTEGRADO As Double
    Private m_PERCEPCION_MES As Double
    Private m_ISPT_MES As Double
    ''' <summary>
    ''' The three dates are independent. Nothing orders them, so FECHA_BAJA can be earlier than
    ''' FECHA_INGRESO if a caller sets it that way.
    ''' </summary>
    Private m_FECHA_INGRESO As Date
    Private m_FECHA_BAJA As Date
    Private m_FECHA_APLICACION As Date
    Private m_CLAVE_FINIQUITO As String
    Private m_CLAVE_CAUSA As String
    ''' <summary>
    ''' CHEQUE is kept as a number, not text, so any leading zeros in a value given to it as text
    ''' are lost.
    ''' </summary>
    Private m_CHEQUE As Double
    ''' <summary>
    ''' CONSIDERA_NOMINA and ACTIVO are Booleans. LIQUIDA_SALDOS, CALCULADO and HISTORIAL_VIG are
    ''' Strings, so code reading them must compare text rather than test for True.
    ''' </summary>
    Private m_CONSIDERA_NOMINA As Boolean
    Private m_ACTIVO As Boolean
    Private m_LIQUIDA_SALDOS As String
    Private m_CALCULADO As String
    Private m_HISTORIAL_VIG As String
    Private m_OPERACION As String
    Private m_MODO As String
    Private m_SUELDO_VAR As Double

    ''' <summary>
    ''' The setter stores the same list object it is given, not a copy. Later changes through either
    ''' reference are seen through the other.
    ''' </summary>
    Public Property zReqResFiniquito() As List(Of CLS_RequisicionResFiniquitoInfo)
        Get
            Return m_zReqResFiniquito
        End Get
        Set(ByVal value As List(Of CLS_RequisicionResFiniquitoInfo))
            m_zReqResFiniquito = value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until assigned; the class never generates or checks it.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property CLAVE_TRABAJADOR() As String
        Get
            Return m_CLAVE_TRABAJADOR
        End Get
        Set(ByVal value As String)
            m_CLAVE_TRABAJADOR = value
        End Set
    End Property

    Public Property NOMBRE() As String
        Get
            Return m_NOMBRE
        End Get
        Set(ByVal value As String)
            m_NOMBRE = value
        End Set
    End Property

    Public Property RFC() As String
        Get
            Return m_RFC
        End Get
        Set(ByVal value As String)
            m_RFC = value
        End Set
    End Property

    Public Property CLAVE_COMPANIA() As String
        Get
            Return m_CLAVE_COMPANIA
        End Get
        Set(ByVal value As String)
            m_CLAVE_COMPANIA = value
        End Set
    End Property

    Public Property CLAVE_SUCURSAL() As String
        Get
            Return m_CLAVE_SUCURSAL
        End Get
        Set(ByVal value As String)
            m_CLAVE_SUCURSAL = value
        End Set
    End Property

    Public Property CLAVE_CENTRO() As String
        Get
            Return m_CLAVE_CENTRO
        End Get
        Set(ByVal value As String)
            m_CLAVE_CENTRO = value
        End Set
    End Property

    Public Property CLAVE_DEPTO() As String
        Get
            Return m_CLAVE_DEPTO
        End Get
        Set(ByVal value As String)
            m_CLAVE_DEPTO = value
        End Set
    End Property

    Public Property CLAVE_PUESTO() As String
        Get
            Return m_CLAVE_PUESTO
        End Get
        Set(ByVal value As String)
            m_CLAVE_PUESTO = value
        End Set
    End Property

    Public Property TIPO_FACTOR() As String
        Get
            Return m_TIPO_FACTOR
        End Get
        Set(ByVal value As String)
            m_TIPO_FACTOR = value
        End Set
    End Property

    ''' <summary>
    ''' FACTOR_INTEGRACION and SALARIO_INTEGRADO are stored separately. Setting one never updates
    ''' the other, and neither is recomputed when SALARIO_DIARIO changes.
    ''' </summary>
    Public Property FACTOR_INTEGRACION() As Double
        Get
            Return m_FACTOR_INTEGRACION
        End Get
        Set(ByVal value As Double)
            m_FACTOR_INTEGRACION = value
        End Set
    End Property

    Public Property SALARIO_DIARIO() As Double
        Get
            Return m_SALARIO_DIARIO
        End Get
        Set(ByVal value As Double)
            m_SALARIO_DIARIO = value
        End Set
    End Property

    Public Property SALARIO_INTEGRADO() As Double
        Get
            Return m_SALARIO_INTEGRADO
        End Get
        Set(ByVal value As Double)
            m_SALARIO_INTEGRADO = value
        End Set
    End Property

    Public Property PERCEPCION_MES() As Double
        Get
            Return m_PERCEPCION_MES
        End Get
        Set(ByVal value As Double)
            m_PERCEPCION_MES = value
        End Set
    End Property

    ''' <summary>
    ''' ISPT_MES is a stored amount, not computed from PERCEPCION_MES. A caller must set both.
    ''' </summary>
    Public Property ISPT_MES() As Double
        Get
            Return m_ISPT_MES
        End Get
        Set(ByVal value As Double)
            m_ISPT_MES = value
        End Set
    End Property

    ''' <summary>
    ''' A date that was never set reads back as Date.MinValue, never Nothing. A test for "no date"
    ''' must compare against that value.
    ''' </summary>
    Public Property FECHA_INGRESO() As Date
        Get
            Return m_FECHA_INGRESO
        End Get
        Set(ByVal value As Date)
            m_FECHA_INGRESO = value
        End Set
    End Property

    Public Property FECHA_BAJA() As Date
        Get
            Return m_FECHA_BAJA
        End Get
        Set(ByVal value As Date)
            m_FECHA_BAJA = value
        End Set
    End Property

    Public Property FECHA_APLICACION() As Date
        Get
            Return m_FECHA_APLICACION
        End Get
        Set(ByVal value As Date)
            m_FECHA_APLICACION = value
        End Set
    End Property

    Public Property CLAVE_FINIQUITO() As String
        Get
            Return m_CLAVE_FINIQUITO
        End Get
        Set(ByVal value As String)
            m_CLAVE_FINIQUITO = value
        End Set
    End Property

    Public Property CLAVE_CAUSA() As String
        Get
            Return m_CLAVE_CAUSA
        End Get
        Set(ByVal value As String)
            m_CLAVE_CAUSA = value
        End Set
    End Property

    Public Property CHEQUE() As Double
        Get
            Return m_CHEQUE
        End Get
        Set(ByVal value As Double)
            m_CHEQUE = value
        End Set
    End Property

    Public Property CONSIDERA_NOMINA() As Boolean
        Get
            Return m_CONSIDERA_NOMINA
        End Get
        Set(ByVal value As Boolean)
            m_CONSIDERA_NOMINA = value
        End Set
    End Property

    Public Property ACTIVO() As Boolean
        Get
            Return m_ACTIVO
        End Get
        Set(ByVal value As Boolean)
            m_ACTIVO = value
        End Set
    End Property

    ''' <summary>
    ''' The string is returned exactly as set, with no trimming or case folding. "S" and "s " are
    ''' different values to any code comparing them.
    ''' </summary>
    Public Property LIQUIDA_SALDOS() As String
        Get
            Return m_LIQUIDA_SALDOS
        End Get
        Set(ByVal value As String)
            m_LIQUIDA_SALDOS = value
        End Set
    End Property

    Public Property CALCULADO() As String
        Get
            Return m_CALCULADO
        End Get
        Set(ByVal value As String)
            m_CALCULADO = value
        End Set
    End Property

    Public Property HISTORIAL_VIG() As String
        Get
            Return m_HISTORIAL_VIG
        End Get
        Set(ByVal value As String)
            m_HISTORIAL_VIG = value
        End Set
    End Property

    Public Property OPERACION() As String
        Get
            Return m_OPERACION
        End Get
        Set(ByVal value As String)
            m_OPERACION = value
        End Set
    End Property

    ''' <summary>
    ''' OPERACION and MODO are free text. The class accepts any string, including Nothing.
    ''' </summary>
    Public Property MODO() As String
        Get
            Return m_MODO
        End Get
        Set(ByVal value As String)
            m_MODO = value
        End Set
    End Property

    ''' <summary>
    ''' SUELDO_VAR is a separate Double from SALARIO_DIARIO and SALARIO_INTEGRADO; none of the three
    ''' is summed from the others.
    ''' </summary>
    Public Property SUELDO_VAR() As Double
        Get
            Return m_SUELDO_VAR
        End Get
        Set(ByVal value As Double)
            m_SUELDO_VAR = value
        End Set
    End Property
End Class
End Namespace
