' Holds one configuration record with explicit backing fields: project ids, data origin, input and
' output paths, import and summary types, a processing year and month, and several on/off flags.
' FieldNames.Header gives the stored field name for each property, most equal to the property
' name. Every property is a plain get and set over its field, so the field initializers are what a
' new instance reports until changed.
Namespace EntityObjects
Public Class CLS_NorberiaConfig_INFO

    Private _Id As Integer
    ''' <summary>
    ''' IdProject starts at 0 explicitly; _Id, _ProcessYear and _processMonth reach 0 by the
    ''' language default.
    ''' </summary>
    Private _IdProject As Integer = 0
    ''' <summary>
    ''' String fields without an initializer start as Nothing, not an empty string.
    ''' </summary>
    Private _Origin As String
    Private _InputPath As String
    Private _MoveFile As Boolean
    Private _OutputPath As String
    ''' <summary>
    ''' TypeImport starts as "Detallado", while ComprobantePath and TypeSummary start with text
    ''' equal to their own field names.
    ''' </summary>
    Private _TypeImport As String = "Detallado"
    Private _ComprobantePath As String = "ComprobantePath"
    Private _ProcessAutomatic As Boolean
    Private _TypeSummary As String = "TypeSummary"
    Private _ProcessYear As Integer
    Private _processMonth As Integer
    ''' <summary>
    ''' Backs IdProyectoEspirit, whose Header constant is spelled IdProjectEspirit.
    ''' </summary>
    Private m_IdProyectoEspirit As String
    Private _RestarMontosPerc As Boolean = False
    ''' <summary>
    ''' Dim at class level is Private; this field backs ClavesAT.
    ''' </summary>
    Dim _ClaveSAT As Boolean = False

    Class FieldNames
        Class Header
            ''' <summary>
            ''' Uses upper-case "NUM_DOC", while the entity classes use "Num_Doc".
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const IdProject As String = "IdProject"
            Public Const IdProjectEspirit As String = "IdProjectEspirit"
            Public Const Origin As String = "OriginData"
            Public Const InputPath As String = "InputPath"
            Public Const MoveFile As String = "MoveFile"
            ''' <summary>
            ''' The constant is named OuputPath but holds "OutputPath".
            ''' </summary>
            Public Const OuputPath As String = "OutputPath"
            Public Const TypeImport As String = "TypeImport"
            Public Const ComprobantePath As String = "ComprobantePath"
            Public Const ProcessAutomatic As String = "ProcessAutomatic"
            Public Const TypeSummary As String = "TypeSummary"
            Public Const ProcessYear As String = "ProcessYear"
            Public Const processMonth As String = "processMonth"
            Public Const RestarMontosPerc As String = "RestarMontosPerc"
            Public Const ClaveSAT As String = "ClaveSAT"
        End Class
    End Class
    Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property
    Property IdProject As Integer
        Get
            Return _IdProject
        End Get
        Set(value As Integer)
            _IdProject = value
        End Set
    End Property
    Property Origin As String
        Get
            Return _Origin
        End Get
        Set(value As String)
            _Origin = value
        End Set
    End Property
    Property InputPath As String
        Get
            Return _InputPath
        End Get
        Set(value As String)
            _InputPath = value
        End Set
    End Property
    Property MoveFile As Boolean
        Get
            Return _MoveFile
        End Get
        Set(value As Boolean)
            _MoveFile = value
        End Set
    End Property
    Property OutputPath As String
        Get
            Return _OutputPath
        End Get
        Set(value As String)
            _OutputPath = value
        End Set
    End Property
    Property TypeImport As String
        Get
            Return _TypeImport
        End Get
        Set(value As String)
            _TypeImport = value
        End Set
    End Property
    Property ComprobantePath As String
        Get
            Return _ComprobantePath
        End Get
        Set(value As String)
            _ComprobantePath = value
        End Set
    End Property
    Property ProcessAutomatic As Boolean
        Get
            Return _ProcessAutomatic
        End Get
        Set(value As Boolean)
            _ProcessAutomatic = value
        End Set
    End Property
    Property TypeSummary As String
        Get
            Return _TypeSummary
        End Get
        Set(value As String)
            _TypeSummary = value
        End Set
    End Property

    ''' <summary>
    ''' No range check is made, so any Integer, such as a month of 13, is kept as given.
    ''' </summary>
    Property ProcessYear As Integer
        Get
            Return _ProcessYear
        End Get
        Set(value As Integer)
            _ProcessYear = value
        End Set
    End Property
    Property processMonth As Integer
        Get
            Return _processMonth
        End Get
        Set(value As Integer)
            _processMonth = value
        End Set
    End Property

    Property IdProyectoEspirit As String
        Get
            Return m_IdProyectoEspirit
        End Get
        Set(value As String)
            m_IdProyectoEspirit = value
        End Set
    End Property
    Public Property RestarMontosPerc As Boolean
        Get
            Return _RestarMontosPerc
        End Get
        Set(value As Boolean)
            _RestarMontosPerc = value
        End Set
    End Property

    ''' <summary>
    ''' The property is named ClavesAT while its field and Header constant use ClaveSAT.
    ''' </summary>
    Public Property ClavesAT As Boolean
        Get
            Return _ClaveSAT
        End Get
        Set(value As Boolean)
            _ClaveSAT = value
        End Set
    End Property

End Class
End Namespace
