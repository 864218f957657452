' Holds one import log record as a plain in-memory object. It has fourteen private fields, and
' each has a read/write property that stores and returns the value unchanged, with no validation,
' events or defaults beyond the language ones. The nested FieldNames.Header class pairs each
' property with a string constant, so callers can refer to a record's keys without typing
' literals. Nothing here loads or saves data, so the code that fills an instance decides the
' meaning and format of every value.
Imports Minetra.Common

Namespace EntityObjects
Public Class CLS_BitacoraImportacion_INFO
    Private _Id As Integer
    Private _Idproyecto As Integer
    ''' <summary>
    ''' If Fecha is never set, it keeps Date's default value (midnight, January 1 of year 1) rather
    ''' than Nothing, so a null check cannot detect an unset date.
    ''' </summary>
    Private _Fecha As Date
    Private _TipoImportacion As String
    Private _Origen As String
    Private _Estatus As String
    ''' <summary>
    ''' Meses is free text while Anio is an Integer, and no format is enforced on Meses, so
    ''' splitting or parsing it is left to the caller.
    ''' </summary>
    Private _Meses As String
    Private _Anio As Integer
    Private _UsuarioLogin As String
    Private _Proceso As String
    ''' <summary>
    ''' Progreso is a plain Integer with no range check, so negative values or values above any
    ''' expected maximum are stored as given.
    ''' </summary>
    Private _Progreso As Integer
    Private _TotalComprobantes As Integer
    Private _TotalTrabajadores As Integer
    Private _DiaImportMesActual As Integer
    Public Class FieldNames


#Region "Header"
        ''' <summary>
        ''' The constant names match the property names, but several values do not: Id maps to
        ''' "NUM_DOC", Origen to "OrigenDato", Anio to "anio" and DiaImportMesActual to
        ''' "DiasImportacion". Renaming a property therefore never changes its key, and a key has to
        ''' be edited here separately.
        ''' </summary>
        Public Class Header
            Public Const Id As String = "NUM_DOC"
            Public Const Idproyecto As String = "IdProyecto"
            Public Const Fecha As String = "Fecha"
            Public Const TipoImportacion As String = "TipoImportacion"
            Public Const Origen As String = "OrigenDato"
            Public Const Estatus As String = "Estatus"
            Public Const Meses As String = "Meses"
            Public Const Anio As String = "anio"
            Public Const UsuarioLogin As String = "UsuarioLogin"
            Public Const Proceso As String = "Proceso"
            Public Const Progreso As String = "Progreso"
            Public Const TotalComprobantes As String = "TotalComprobantes"
            Public Const TotalTrabajadores As String = "TotalTrabajadores"
            Public Const DiaImportMesActual As String = "DiasImportacion"

        End Class
#End Region

    End Class
    ''' <summary>
    ''' Like every property in this class, Id reads back 0 until it is assigned, and nothing marks
    ''' whether a zero was set on purpose.
    ''' </summary>
    Public Property Id() As Integer
        Get
            Return Me._Id
        End Get
        Set(ByVal Value As Integer)
            Me._Id = Value
        End Set
    End Property

    Public Property Idproyecto() As Integer
        Get
            Return Me._Idproyecto
        End Get
        Set(ByVal Value As Integer)
            Me._Idproyecto = Value
        End Set
    End Property

    Public Property Fecha() As Date
        Get
            Return Me._Fecha
        End Get
        Set(ByVal Value As Date)
            Me._Fecha = Value
        End Set
    End Property

    Public Property TipoImportacion() As String
        Get
            Return Me._TipoImportacion
        End Get
        Set(ByVal Value As String)
            Me._TipoImportacion = Value
        End Set
    End Property

    Public Property Origen() As String
        Get
            Return Me._Origen
        End Get
        Set(ByVal Value As String)
            Me._Origen = Value
        End Set
    End Property

    Public Property Estatus() As String
        Get
            Return Me._Estatus
        End Get
        Set(ByVal Value As String)
            Me._Estatus = Value
        End Set
    End Property

    Public Property Meses() As String
        Get
            Return Me._Meses
        End Get
        Set(ByVal Value As String)
            Me._Meses = Value
        End Set
    End Property

    Public Property Anio() As Integer
        Get
            Return Me._Anio
        End Get
        Set(ByVal Value As Integer)
            Me._Anio = Value
        End Set
    End Property

    Public Property UsuarioLogin() As String
        Get
            Return Me._UsuarioLogin
        End Get
        Set(ByVal Value As String)
            Me._UsuarioLogin = Value
        End Set
    End Property

    Public Property Proceso() As String
        Get
            Return Me._Proceso
        End Get
        Set(ByVal Value As String)
            Me._Proceso = Value
        End Set
    End Property

    Public Property Progreso() As Integer
        Get
            Return Me._Progreso
        End Get
        Set(ByVal Value As Integer)
            Me._Progreso = Value
        End Set
    End Property

    Public Property TotalComprobantes() As Integer
        Get
            Return Me._TotalComprobantes
        End Get
        Set(ByVal Value As Integer)
            Me._TotalComprobantes = Value
        End Set
    End Property

    Public Property TotalTrabajadores() As Integer
        Get
            Return Me._TotalTrabajadores
        End Get
        Set(ByVal Value As Integer)
            Me._TotalTrabajadores = Value
        End Set
    End Property

    ''' <summary>
    ''' The key for this property is "DiasImportacion", which is not derived from the property name,
    ''' so search for that string when tracing where the value is read or written.
    ''' </summary>
    Public Property DiaImportMesActual() As Integer
        Get
            Return Me._DiaImportMesActual
        End Get
        Set(ByVal Value As Integer)
            Me._DiaImportMesActual = Value
        End Set
    End Property


End Class
End Namespace
