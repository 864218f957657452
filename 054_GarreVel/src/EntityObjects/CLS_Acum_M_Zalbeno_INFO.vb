' Carries one yearly accumulation row: a worker key, a concept key, a year, twelve Double month
' amounts from Enero to Diciembre, and company and worker identifiers, a description, a type and a
' reference text. Every member is a get/set property over a private field, with no checks,
' conversion or derived total. Any yearly figure must be worked out by the caller from the twelve
' month values. FieldNames maps each property to its column text.
Namespace EntityObjects
Public Class CLS_Acum_M_Zalbeno_INFO
    ''' <summary>
    ''' Id defaults to 0 until set. FieldNames maps it to "Num_Doc", the same column text used for
    ''' Id by several other classes in this namespace.
    ''' </summary>
    Private _Id As Integer
    Private _ClaveTrabajador As String
    Private _ClaveConcepto As String
    ''' <summary>
    ''' The year is kept as a Double, and the setter does not check that it is whole or positive.
    ''' </summary>
    Private _ANIO As Double
    ''' <summary>
    ''' Each month amount defaults to 0, so a month never set reads as zero rather than as missing.
    ''' A caller summing the months with 100 in Enero, 50 in Febrero and the rest unset gets 150.
    ''' </summary>
    Private _Enero As Double
    Private _Febrero As Double
    Private _Marzo As Double
    Private _Abril As Double
    Private _Mayo As Double
    Private _Junio As Double
    Private _Julio As Double
    Private _Agosto As Double
    Private _Septiembre As Double
    Private _Octubre As Double
    Private _Noviembre As Double
    Private _Diciembre As Double
    ''' <summary>
    ''' The string fields start as Nothing until assigned, so code that reads them before they are
    ''' set must allow for Nothing.
    ''' </summary>
    Private _clave_empresa As String
    Private _DESCRIPCION As String
    Private _TIPO As String
    Private _RFC_EMPRESA As String
    Private _RFC_TRABAJADOR As String
    Private _REFERENCIA_SAT As String
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property
    Public Property ClaveTrabajador() As String
        Get
            Return _ClaveTrabajador
        End Get
        Set(value As String)
            _ClaveTrabajador = value
        End Set
    End Property
    Public Property ClaveConcepto() As String
        Get
            Return _ClaveConcepto
        End Get
        Set(value As String)
            _ClaveConcepto = value
        End Set
    End Property
    Public Property ANIO() As Double
        Get
            Return _ANIO
        End Get
        Set(value As Double)
            _ANIO = value
        End Set
    End Property
    Public Property Enero() As Double
        Get
            Return _Enero
        End Get
        Set(value As Double)
            _Enero = value
        End Set
    End Property
    Public Property Febrero() As Double
        Get
            Return _Febrero
        End Get
        Set(value As Double)
            _Febrero = value
        End Set
    End Property
    Public Property Marzo() As Double
        Get
            Return _Marzo
        End Get
        Set(value As Double)
            _Marzo = value
        End Set
    End Property
    Public Property Abril() As Double
        Get
            Return _Abril
        End Get
        Set(value As Double)
            _Abril = value
        End Set
    End Property
    Public Property Mayo() As Double
        Get
            Return _Mayo
        End Get
        Set(value As Double)
            _Mayo = value
        End Set
    End Property
    Public Property Junio() As Double
        Get
            Return _Junio
        End Get
        Set(value As Double)
            _Junio = value
        End Set
    End Property
    Public Property Julio() As Double
        Get
            Return _Julio
        End Get
        Set(value As Double)
            _Julio = value
        End Set
    End Property
    Public Property Agosto() As Double
        Get
            Return _Agosto
        End Get
        Set(value As Double)
            _Agosto = value
        End Set
    End Property
    Public Property Septiembre() As Double
        Get
            Return _Septiembre
        End Get
        Set(value As Double)
            _Septiembre = value
        End Set
    End Property
    Public Property Octubre() As Double
        Get
            Return _Octubre
        End Get
        Set(value As Double)
            _Octubre = value
        End Set
    End Property
    Public Property Noviembre() As Double
        Get
            Return _Noviembre
        End Get
        Set(value As Double)
            _Noviembre = value
        End Set
    End Property
    Public Property Diciembre() As Double
        Get
            Return _Diciembre
        End Get
        Set(value As Double)
            _Diciembre = value
        End Set
    End Property
    Public Property clave_empresa() As String
        Get
            Return _clave_empresa
        End Get
        Set(value As String)
            _clave_empresa = value
        End Set
    End Property
    Public Property DESCRIPCION() As String
        Get
            Return _DESCRIPCION
        End Get
        Set(value As String)
            _DESCRIPCION = value
        End Set
    End Property
    Public Property TIPO() As String
        Get
            Return _TIPO
        End Get
        Set(value As String)
            _TIPO = value
        End Set
    End Property
    Public Property RFC_EMPRESA() As String
        Get
            Return _RFC_EMPRESA
        End Get
        Set(value As String)
            _RFC_EMPRESA = value
        End Set
    End Property
    Public Property RFC_TRABAJADOR() As String
        Get
            Return _RFC_TRABAJADOR
        End Get
        Set(value As String)
            _RFC_TRABAJADOR = value
        End Set
    End Property
    Public Property REFERENCIA_SAT() As String
        Get
            Return _REFERENCIA_SAT
        End Get
        Set(value As String)
            _REFERENCIA_SAT = value
        End Set
    End Property
    ''' <summary>
    ''' These are Const values, so their strings are compiled into every caller that uses them.
    ''' Changing a column text means editing it here and rebuilding those callers.
    ''' </summary>
    Public Class FieldNames
        Public Const Id As String = "Num_Doc"
        ''' <summary>
        ''' These two key columns use upper-case underscore texts that differ from the property
        ''' names ClaveTrabajador and ClaveConcepto. They cannot be paired with their properties by
        ''' name alone.
        ''' </summary>
        Public Const ClaveTrabajador As String = "CLAVE_TRABAJADOR"
        Public Const ClaveConcepto As String = "CLAVE_CONCEPTO"
        Public Const ANIO As String = "ANIO"
        ''' <summary>
        ''' The month column texts repeat the property names exactly, in calendar order. They equal
        ''' the month constants in CLS_VISORSATNOMINA_INFO.Header.
        ''' </summary>
        Public Const Enero As String = "Enero"
        Public Const Febrero As String = "Febrero"
        Public Const Marzo As String = "Marzo"
        Public Const Abril As String = "Abril"
        Public Const Mayo As String = "Mayo"
        Public Const Junio As String = "Junio"
        Public Const Julio As String = "Julio"
        Public Const Agosto As String = "Agosto"
        Public Const Septiembre As String = "Septiembre"
        Public Const Octubre As String = "Octubre"
        Public Const Noviembre As String = "Noviembre"
        Public Const Diciembre As String = "Diciembre"
        ''' <summary>
        ''' The remaining constants also equal their property names, including the lower-case
        ''' clave_empresa.
        ''' </summary>
        Public Const clave_empresa As String = "clave_empresa"
        Public Const DESCRIPCION As String = "DESCRIPCION"
        Public Const TIPO As String = "TIPO"
        Public Const RFC_EMPRESA As String = "RFC_EMPRESA"
        Public Const RFC_TRABAJADOR As String = "RFC_TRABAJADOR"
        Public Const REFERENCIA_SAT As String = "REFERENCIA_SAT"
    End Class
End Class
End Namespace
