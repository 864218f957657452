' Holds the fields of one record as plain read-write properties: an integer id, three integer
' counts, two dates, a file name, a description and two flags. Each property only reads or writes
' its backing field, with no checks, so any value is stored exactly as given, including negative
' counts or Nothing strings. The nested DataBaseFieldName class has one string constant for each
' property, so callers can refer to a field by a fixed name instead of typing a literal.
Namespace EntityLayer
    Public Class CLS_BitacoraInfo
#Region "Declaraciones"
        ''' <summary>
        ''' Until they are set, the backing fields keep the language defaults: 0 for the integers,
        ''' False for the flags, Date.MinValue for the dates and Nothing for the strings. Because of
        ''' this, a new instance cannot tell an unset value from a real zero or False.
        ''' </summary>
        Private m_Id As Integer
        Private m_Completo As Boolean
        Private m_NumRecinosGenerados As Integer
        Private m_NumRecibos As Integer
        Private m_NumRegistros As Integer
        Private m_FechaGeneracion As Date
        Private m_FechaImportacion As Date
        Private m_NombreArchivo As String
        Private m_Descripcion As String
        Private m_HasError As Boolean
#End Region

#Region "propiedades"
        Public Property Id() As Integer
            Get
                Return m_Id
            End Get
            Set(ByVal Value As Integer)
                m_Id = Value
            End Set
        End Property
        Public Property Completo() As Boolean
            Get
                Return m_Completo
            End Get
            Set(ByVal Value As Boolean)
                m_Completo = Value
            End Set
        End Property
        ''' <summary>
        ''' The field, the property and its constant all use the same spelling, NumRecinosGenerados,
        ''' so keep all three in step if that name changes.
        ''' </summary>
        Public Property NumRecinosGenerados() As Integer
            Get
                Return m_NumRecinosGenerados
            End Get
            Set(ByVal Value As Integer)
                m_NumRecinosGenerados = Value
            End Set
        End Property
        Public Property NumRecibos() As Integer
            Get
                Return m_NumRecibos
            End Get
            Set(ByVal Value As Integer)
                m_NumRecibos = Value
            End Set
        End Property
        Public Property NumRegistros() As Integer
            Get
                Return m_NumRegistros
            End Get
            Set(ByVal Value As Integer)
                m_NumRegistros = Value
            End Set
        End Property
        Public Property FechaGeneracion() As Date
            Get
                Return m_FechaGeneracion
            End Get
            Set(ByVal Value As Date)
                m_FechaGeneracion = Value
            End Set
        End Property
        Public Property FechaImportacion() As Date
            Get
                Return m_FechaImportacion
            End Get
            Set(ByVal Value As Date)
                m_FechaImportacion = Value
            End Set
        End Property
        Public Property NombreArchivo() As String
            Get
                Return m_NombreArchivo
            End Get
            Set(ByVal Value As String)
                m_NombreArchivo = Value
            End Set
        End Property
        Public Property Descripcion() As String
            Get
                Return m_Descripcion
            End Get
            Set(ByVal Value As String)
                m_Descripcion = Value
            End Set
        End Property
        Public Property HasError() As Boolean
            Get
                Return m_HasError
            End Get
            Set(ByVal Value As Boolean)
                m_HasError = Value
            End Set
        End Property
#End Region

#Region "Clase DataBaseFieldName"
        ''' <summary>
        ''' These are Const members, so their values are compiled into any assembly that uses them,
        ''' and changing one here requires those callers to be rebuilt.
        ''' </summary>
        Public Class DataBaseFieldName
            ''' <summary>
            ''' Id is the only property whose constant does not match its own name; its constant
            ''' holds NUM_DOC.
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const NombreArchivo As String = "NombreArchivo"
            Public Const FechaImportacion As String = "FechaImportacion"
            Public Const FechaGeneracion As String = "FechaGeneracion"
            Public Const NumRegistros As String = "NumRegistros"
            Public Const NumRecibos As String = "NumRecibos"
            Public Const NumRecinosGenerados As String = "NumRecinosGenerados"
            Public Const Completo As String = "Completo"
            Public Const Descripcion As String = "Descripcion"
            Public Const HasError As String = "HasError"
        End Class
#End Region
    End Class
End Namespace
