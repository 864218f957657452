' Holds one worker requisition: employment placement and contract data, personal and family data,
' education, social-security and credit numbers, address, contact details and three salary
' figures. All members are plain properties over private fields, with no validation and no derived
' values. edad is not computed from Fecha_Nacimiento, and the salary figures do not depend on each
' other. The nested DataBaseFieldName class gives a column-name string for most properties. Some
' strings differ from the property or constant name, which matters wherever they are matched
' against real columns.
Namespace Entity
Public Class CLS_RequisicionTrabajadorInfo
    ''' <summary>
    ''' Constant values are case-sensitive text even though Visual Basic identifiers are not.
    ''' nombres holds "Nombres" and fecha_Nacimiento holds "Fecha_Nacimiento", while most other
    ''' values keep the exact case of their constant's name.
    ''' </summary>
    Public Class DataBaseFieldName
        Public Const Id As String = "ID"
        Public Const activo As String = "activo"
        Public Const cve_Empresa As String = "cve_Empresa"
        Public Const cve_Sucursal As String = "cve_Sucursal"
        Public Const cve_Departamento As String = "cve_Departamento"
        Public Const cve_Puesto As String = "cve_Puesto"
        ''' <summary>
        ''' The value is "fecha_Ingerso", spelled the same as the property fecha_Ingerso below, so
        ''' the two stay aligned by name.
        ''' </summary>
        Public Const fecha_Ingerso As String = "fecha_Ingerso"
        Public Const tipo_Empleado As String = "tipo_Empleado"
        Public Const contrato_Por As String = "contrato_Por"
        Public Const fecha_Vencimiento As String = "fecha_Vencimiento"
        Public Const sustituye_A As String = "sustituye_A"
        Public Const apellido_Paterno As String = "apellido_Paterno"
        Public Const apellido_Materno As String = "apellido_Materno"
        Public Const nombres As String = "Nombres"
        Public Const fecha_Nacimiento As String = "Fecha_Nacimiento"
        Public Const lugar_Nacimiento As String = "lugar_Nacimiento"
        Public Const edad As String = "edad"
        Public Const estado_Civil As String = "estado_Civil"
        Public Const sexo As String = "sexo"
        Public Const nivel_Maximo_Estudios As String = "nivel_Maximo_Estudios"
        Public Const documento_Probatorio As String = "documento_Probatorio"
        ''' <summary>
        ''' These identifiers and strings contain accented letters. Visual Basic accepts them as
        ''' names, and any column lookup using these constants compares the accented characters as
        ''' written.
        ''' </summary>
        Public Const año_Emisión As String = "año_Emisión"
        Public Const institución_Educativa As String = "institución_Educativa"
        Public Const nombre_Carrera As String = "nombre_Carrera"
        Public Const IMSS As String = "IMSS"
        ''' <summary>
        ''' The value is "UMFF", with a doubled F, while the constant and the property are both
        ''' named UMF.
        ''' </summary>
        Public Const UMF As String = "UMFF"
        Public Const RFC_y_Homoclave As String = "RFC_y_Homoclave"
        Public Const credito_Infonavit As String = "credito_Infonavit"
        Public Const numero_Credito_Infonavit As String = "numero_Credito_Infonavit"
        Public Const credito_FONACOT As String = "credito_FONACOT"
        Public Const numero_Credito_FONACOT As String = "numero_Credito_FONACOT"
        Public Const calle As String = "calle"
        Public Const numero_Exterior As String = "numero_Exterior"
        Public Const numero_interior As String = "numero_interior"
        Public Const colonia As String = "colonia"
        Public Const municipio As String = "municipio"
        Public Const estado As String = "estado"
        Public Const codigo_Postal As String = "codigo_Postal"
        Public Const telefono As String = "telefono"
        Public Const cuenta_Banco As String = "cuenta_Banco"
        Public Const eMail As String = "eMail"
        Public Const CURP As String = "CURP"
        Public Const nombre_Madre As String = "nombre_Madre"
        Public Const nombre_Padre As String = "nombre_Padre"
        Public Const avisar_A As String = "avisar_A"
        Public Const nombre_Conyugue As String = "nombre_Conyugue"
        ''' <summary>
        ''' No property is named nombre_Hijos_1. The matching property is nombre_Hijos1, without the
        ''' underscore, while slots 2 to 4 keep it.
        ''' </summary>
        Public Const nombre_Hijos_1 As String = "nombre_Hijos_1"
        Public Const nombre_Hijos_2 As String = "nombre_Hijos_2"
        Public Const nombre_Hijos_3 As String = "nombre_Hijos_3"
        Public Const nombre_Hijos_4 As String = "nombre_Hijos_4"
        ''' <summary>
        ''' Child slot n pairs nombre_Hijos_n with fecha_Nacimiento_n. There are exactly four fixed
        ''' slots and no list, so a fifth child has nowhere to go.
        ''' </summary>
        Public Const fecha_Nacimiento_1 As String = "fecha_Nacimiento_1"
        Public Const fecha_Nacimiento_2 As String = "fecha_Nacimiento_2"
        Public Const fecha_Nacimiento_3 As String = "fecha_Nacimiento_3"
        Public Const fecha_Nacimiento_4 As String = "fecha_Nacimiento_4"
        ''' <summary>
        ''' sueldo_Mensual, salario_Diario and salario_Diario_Integrado are stored independently.
        ''' Setting salario_Diario to 300 leaves the other two at whatever they held.
        ''' </summary>
        Public Const sueldo_Mensual As String = "sueldo_Mensual"
        Public Const salario_Diario As String = "salario_Diario"
        Public Const salario_Diario_Integrado As String = "salario_Diario_Integrado"
        Public Const cve_Trabajador As String = "cve_Trabajador"
        Public Const tipo_Contrato As String = "tipo_Contrato"
    End Class

    ''' <summary>
    ''' Unset fields keep .NET defaults: 0 for Integer, Long and Double, False for Boolean, Nothing
    ''' for String, and Date.MinValue for Date. The declaration order has no effect, since all
    ''' access goes through named properties.
    ''' </summary>
    Private m_ID As Integer
    Private m_activo As Boolean
    Private m_cve_Trabajador As String
    Private m_tipo_Contrato As String
    Private m_salario_Diario_Integrado As Double
    Private m_salario_Diario As Double
    Private m_sueldo_Mensual As Double
    ''' <summary>
    ''' An empty child slot reads its birthdate as Date.MinValue (1 January 0001), not Nothing. Code
    ''' that lists children must test for that value.
    ''' </summary>
    Private m_fecha_Nacimiento_4 As Date
    Private m_fecha_Nacimiento_3 As Date
    Private m_fecha_Nacimiento_2 As Date
    Private m_fecha_Nacimiento_1 As Date
    Private m_nombre_Hijos_4 As String
    Private m_nombre_Hijos_3 As String
    Private m_nombre_Hijos_2 As String
    ''' <summary>
    ''' The field follows the property name nombre_Hijos1, not the constant nombre_Hijos_1.
    ''' </summary>
    Private m_nombre_Hijos1 As String
    Private m_nombre_Conyugue As String
    Private m_avisar_A As String
    Private m_nombre_Padre As String
    Private m_nombre_Madre As String
    Private m_CURP As String
    Private m_eMail As String
    Private m_cuenta_Banco As String
    Private m_telefono As String
    Private m_codigo_Postal As String
    Private m_estado As String
    Private m_municipio As String
    Private m_colonia As String
    Private m_numero_interior As String
    Private m_numero_Exterior As String
    Private m_calle As String
    ''' <summary>
    ''' The credit numbers are Long. A number written with leading zeros, such as "00123", is held
    ''' as 123 and must be padded again if shown as text. Values above 9,223,372,036,854,775,807
    ''' cannot be stored.
    ''' </summary>
    Private m_numero_Credito_FONACOT As Long
    ''' <summary>
    ''' The credit flags are separate from the credit numbers. A flag can be False while a number is
    ''' still set, and the reverse.
    ''' </summary>
    Private m_Credito_FONACOT As Boolean
    Private m_numero_Credito_Infonavit As Long
    Private m_credito_Infonavit As Boolean
    Private m_RFC_y_Homoclave As String
    Private m_UMF As String
    Private m_IMSS As String
    Private m_nombre_Carrera As String
    Private m_institución_Educativa As String
    ''' <summary>
    ''' The issue year is a plain Integer with no range check, 0 until assigned.
    ''' </summary>
    Private m_año_Emisión As Integer
    Private m_documento_Probatorio As String
    Private m_nivel_Maximo_Estudios As String
    Private m_sexo As String
    Private m_estado_Civil As String
    ''' <summary>
    ''' edad is stored, not computed. Changing Fecha_Nacimiento never updates it, so a caller must
    ''' keep the two consistent.
    ''' </summary>
    Private m_edad As Integer
    Private m_lugar_Nacimiento As String
    ''' <summary>
    ''' The worker's own birthdate, separate from the four numbered child dates.
    ''' </summary>
    Private m_Fecha_Nacimiento As Date
    Private m_Nombres As String
    Private m_apellido_Materno As String
    Private m_apellido_Paterno As String
    Private m_sustituye_A As String
    Private m_fecha_Vencimiento As Date
    Private m_contrato_Por As String
    Private m_tipo_Empleado As String
    Private m_fecha_Ingerso As Date
    Private m_cve_Departamento As String
    Private m_cve_Puesto As String
    Private m_cve_Empresa As String
    Private m_cve_Sucursal As String

    ''' <summary>
    ''' Stays 0 until assigned; the class neither generates nor checks it.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    ''' <summary>
    ''' activo is a real Boolean, so it holds only True or False and defaults to False.
    ''' </summary>
    Public Property activo() As Boolean
        Get
            Return m_activo
        End Get
        Set(ByVal value As Boolean)
            m_activo = value
        End Set
    End Property

    Public Property cve_Trabajador() As String
        Get
            Return m_cve_Trabajador
        End Get
        Set(ByVal value As String)
            m_cve_Trabajador = value
        End Set
    End Property

    Public Property tipo_Contrato() As String
        Get
            Return m_tipo_Contrato
        End Get
        Set(ByVal value As String)
            m_tipo_Contrato = value
        End Set
    End Property

    ''' <summary>
    ''' Not derived from salario_Diario; a caller must compute and assign it.
    ''' </summary>
    Public Property salario_Diario_Integrado() As Double
        Get
            Return m_salario_Diario_Integrado
        End Get
        Set(ByVal value As Double)
            m_salario_Diario_Integrado = value
        End Set
    End Property

    Public Property salario_Diario() As Double
        Get
            Return m_salario_Diario
        End Get
        Set(ByVal value As Double)
            m_salario_Diario = value
        End Set
    End Property

    Public Property sueldo_Mensual() As Double
        Get
            Return m_sueldo_Mensual
        End Get
        Set(ByVal value As Double)
            m_sueldo_Mensual = value
        End Set
    End Property

    ''' <summary>
    ''' These four date properties return Date.MinValue for any slot never filled.
    ''' </summary>
    Public Property fecha_Nacimiento_4() As Date
        Get
            Return m_fecha_Nacimiento_4
        End Get
        Set(ByVal value As Date)
            m_fecha_Nacimiento_4 = value
        End Set
    End Property

    Public Property fecha_Nacimiento_3() As Date
        Get
            Return m_fecha_Nacimiento_3
        End Get
        Set(ByVal value As Date)
            m_fecha_Nacimiento_3 = value
        End Set
    End Property

    Public Property fecha_Nacimiento_2() As Date
        Get
            Return m_fecha_Nacimiento_2
        End Get
        Set(ByVal value As Date)
            m_fecha_Nacimiento_2 = value
        End Set
    End Property

    Public Property fecha_Nacimiento_1() As Date
        Get
            Return m_fecha_Nacimiento_1
        End Get
        Set(ByVal value As Date)
            m_fecha_Nacimiento_1 = value
        End Set
    End Property

    Public Property nombre_Hijos_4() As String
        Get
            Return m_nombre_Hijos_4
        End Get
        Set(ByVal value As String)
            m_nombre_Hijos_4 = value
        End Set
    End Property

    Public Property nombre_Hijos_3() As String
        Get
            Return m_nombre_Hijos_3
        End Get
        Set(ByVal value As String)
            m_nombre_Hijos_3 = value
        End Set
    End Property

    Public Property nombre_Hijos_2() As String
        Get
            Return m_nombre_Hijos_2
        End Get
        Set(ByVal value As String)
            m_nombre_Hijos_2 = value
        End Set
    End Property

    ''' <summary>
    ''' The property is named nombre_Hijos1, so code using DataBaseFieldName.nombre_Hijos_1 to find
    ''' it by name will not match.
    ''' </summary>
    Public Property nombre_Hijos1() As String
        Get
            Return m_nombre_Hijos1
        End Get
        Set(ByVal value As String)
            m_nombre_Hijos1 = value
        End Set
    End Property

    Public Property nombre_Conyugue() As String
        Get
            Return m_nombre_Conyugue
        End Get
        Set(ByVal value As String)
            m_nombre_Conyugue = value
        End Set
    End Property

    Public Property avisar_A() As String
        Get
            Return m_avisar_A
        End Get
        Set(ByVal value As String)
            m_avisar_A = value
        End Set
    End Property

    Public Property nombre_Padre() As String
        Get
            Return m_nombre_Padre
        End Get
        Set(ByVal value As String)
            m_nombre_Padre = value
        End Set
    End Property

    Public Property nombre_Madre() As String
        Get
            Return m_nombre_Madre
        End Get
        Set(ByVal value As String)
            m_nombre_Madre = value
        End Set
    End Property

    ''' <summary>
    ''' CURP, eMail, cuenta_Banco and telefono are stored as given. No format or length is checked.
    ''' </summary>
    Public Property CURP() As String
        Get
            Return m_CURP
        End Get
        Set(ByVal value As String)
            m_CURP = value
        End Set
    End Property

    Public Property eMail() As String
        Get
            Return m_eMail
        End Get
        Set(ByVal value As String)
            m_eMail = value
        End Set
    End Property

    Public Property cuenta_Banco() As String
        Get
            Return m_cuenta_Banco
        End Get
        Set(ByVal value As String)
            m_cuenta_Banco = value
        End Set
    End Property

    Public Property telefono() As String
        Get
            Return m_telefono
        End Get
        Set(ByVal value As String)
            m_telefono = value
        End Set
    End Property

    ''' <summary>
    ''' codigo_Postal is a String, so leading zeros are kept, unlike the Long credit numbers.
    ''' </summary>
    Public Property codigo_Postal() As String
        Get
            Return m_codigo_Postal
        End Get
        Set(ByVal value As String)
            m_codigo_Postal = value
        End Set
    End Property

    Public Property estado() As String
        Get
            Return m_estado
        End Get
        Set(ByVal value As String)
            m_estado = value
        End Set
    End Property

    Public Property municipio() As String
        Get
            Return m_municipio
        End Get
        Set(ByVal value As String)
            m_municipio = value
        End Set
    End Property

    Public Property colonia() As String
        Get
            Return m_colonia
        End Get
        Set(ByVal value As String)
            m_colonia = value
        End Set
    End Property

    Public Property numero_interior() As String
        Get
            Return m_numero_interior
        End Get
        Set(ByVal value As String)
            m_numero_interior = value
        End Set
    End Property

    Public Property numero_Exterior() As String
        Get
            Return m_numero_Exterior
        End Get
        Set(ByVal value As String)
            m_numero_Exterior = value
        End Set
    End Property

    Public Property calle() As String
        Get
            Return m_calle
        End Get
        Set(ByVal value As String)
            m_calle = value
        End Set
    End Property

    ''' <summary>
    ''' A Long, so setting it from text drops leading zeros.
    ''' </summary>
    Public Property numero_Credito_FONACOT() As Long
        Get
            Return m_numero_Credito_FONACOT
        End Get
        Set(ByVal value As Long)
            m_numero_Credito_FONACOT = value
        End Set
    End Property

    ''' <summary>
    ''' The name differs only in case from the constant credito_FONACOT. They live in different
    ''' classes, so there is no clash.
    ''' </summary>
    Public Property Credito_FONACOT() As Boolean
        Get
            Return m_Credito_FONACOT
        End Get
        Set(ByVal value As Boolean)
            m_Credito_FONACOT = value
        End Set
    End Property

    Public Property numero_Credito_Infonavit() As Long
        Get
            Return m_numero_Credito_Infonavit
        End Get
        Set(ByVal value As Long)
            m_numero_Credito_Infonavit = value
        End Set
    End Property

    Public Property credito_Infonavit() As Boolean
        Get
            Return m_credito_Infonavit
        End Get
        Set(ByVal value As Boolean)
            m_credito_Infonavit = value
        End Set
    End Property

    Public Property RFC_y_Homoclave() As String
        Get
            Return m_RFC_y_Homoclave
        End Get
        Set(ByVal value As String)
            m_RFC_y_Homoclave = value
        End Set
    End Property

    ''' <summary>
    ''' The column constant paired with this property holds "UMFF", not "UMF".
    ''' </summary>
    Public Property UMF() As String
        Get
            Return m_UMF
        End Get
        Set(ByVal value As String)
            m_UMF = value
        End Set
    End Property

    Public Property IMSS() As String
        Get
            Return m_IMSS
        End Get
        Set(ByVal value As String)
            m_IMSS = value
        End Set
    End Property

    Public Property nombre_Carrera() As String
        Get
            Return m_nombre_Carrera
        End Get
        Set(ByVal value As String)
            m_nombre_Carrera = value
        End Set
    End Property

    Public Property institución_Educativa() As String
        Get
            Return m_institución_Educativa
        End Get
        Set(ByVal value As String)
            m_institución_Educativa = value
        End Set
    End Property

    ''' <summary>
    ''' The identifier contains accented letters and must be written with them, since Visual Basic
    ''' does not fold accents.
    ''' </summary>
    Public Property año_Emisión() As Integer
        Get
            Return m_año_Emisión
        End Get
        Set(ByVal value As Integer)
            m_año_Emisión = value
        End Set
    End Property

    Public Property documento_Probatorio() As String
        Get
            Return m_documento_Probatorio
        End Get
        Set(ByVal value As String)
            m_documento_Probatorio = value
        End Set
    End Property

    Public Property nivel_Maximo_Estudios() As String
        Get
            Return m_nivel_Maximo_Estudios
        End Get
        Set(ByVal value As String)
            m_nivel_Maximo_Estudios = value
        End Set
    End Property

    Public Property sexo() As String
        Get
            Return m_sexo
        End Get
        Set(ByVal value As String)
            m_sexo = value
        End Set
    End Property

    Public Property estado_Civil() As String
        Get
            Return m_estado_Civil
        End Get
        Set(ByVal value As String)
            m_estado_Civil = value
        End Set
    End Property

    ''' <summary>
    ''' An independent Integer; nothing keeps it in step with Fecha_Nacimiento.
    ''' </summary>
    Public Property edad() As Integer
        Get
            Return m_edad
        End Get
        Set(ByVal value As Integer)
            m_edad = value
        End Set
    End Property

    Public Property lugar_Nacimiento() As String
        Get
            Return m_lugar_Nacimiento
        End Get
        Set(ByVal value As String)
            m_lugar_Nacimiento = value
        End Set
    End Property

    ''' <summary>
    ''' Differs from fecha_Nacimiento_1 to fecha_Nacimiento_4 only by the missing suffix. Its column
    ''' constant is spelled "Fecha_Nacimiento".
    ''' </summary>
    Public Property Fecha_Nacimiento() As Date
        Get
            Return m_Fecha_Nacimiento
        End Get
        Set(ByVal value As Date)
            m_Fecha_Nacimiento = value
        End Set
    End Property

    Public Property Nombres() As String
        Get
            Return m_Nombres
        End Get
        Set(ByVal value As String)
            m_Nombres = value
        End Set
    End Property

    Public Property apellido_Materno() As String
        Get
            Return m_apellido_Materno
        End Get
        Set(ByVal value As String)
            m_apellido_Materno = value
        End Set
    End Property

    Public Property apellido_Paterno() As String
        Get
            Return m_apellido_Paterno
        End Get
        Set(ByVal value As String)
            m_apellido_Paterno = value
        End Set
    End Property

    Public Property sustituye_A() As String
        Get
            Return m_sustituye_A
        End Get
        Set(ByVal value As String)
            m_sustituye_A = value
        End Set
    End Property

    ''' <summary>
    ''' A contract with no end date set reads Date.MinValue here. Nothing ties this date to
    ''' contrato_Por or tipo_Contrato.
    ''' </summary>
    Public Property fecha_Vencimiento() As Date
        Get
            Return m_fecha_Vencimiento
        End Get
        Set(ByVal value As Date)
            m_fecha_Vencimiento = value
        End Set
    End Property

    Public Property contrato_Por() As String
        Get
            Return m_contrato_Por
        End Get
        Set(ByVal value As String)
            m_contrato_Por = value
        End Set
    End Property

    Public Property tipo_Empleado() As String
        Get
            Return m_tipo_Empleado
        End Get
        Set(ByVal value As String)
            m_tipo_Empleado = value
        End Set
    End Property

    ''' <summary>
    ''' The property keeps the spelling fecha_Ingerso, matching its constant. Renaming it would
    ''' break any code that finds it through that string.
    ''' </summary>
    Public Property fecha_Ingerso() As Date
        Get
            Return m_fecha_Ingerso
        End Get
        Set(ByVal value As Date)
            m_fecha_Ingerso = value
        End Set
    End Property

    Public Property cve_Departamento() As String
        Get
            Return m_cve_Departamento
        End Get
        Set(ByVal value As String)
            m_cve_Departamento = value
        End Set
    End Property

    Public Property cve_Puesto() As String
        Get
            Return m_cve_Puesto
        End Get
        Set(ByVal value As String)
            m_cve_Puesto = value
        End Set
    End Property

    Public Property cve_Empresa() As String
        Get
            Return m_cve_Empresa
        End Get
        Set(ByVal value As String)
            m_cve_Empresa = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other cve_ keys, the branch key is free text. It is not checked against
    ''' cve_Empresa.
    ''' </summary>
    Public Property cve_Sucursal() As String
        Get
            Return m_cve_Sucursal
        End Get
        Set(ByVal value As String)
            m_cve_Sucursal = value
        End Set
    End Property
End Class
End Namespace
