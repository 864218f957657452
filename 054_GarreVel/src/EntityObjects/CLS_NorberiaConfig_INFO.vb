' Holds one set of processing settings as a plain data object. It covers project ids, an origin,
' input, output and comprobante paths, a move-file flag, import and summary types, a process year
' and month, and two further Boolean switches. The nested FieldNames.Header class gives each
' setting a string key, and nothing in this class reads those keys. No constructor is declared, so
' the implicit parameterless one runs the field initializers. A fresh instance therefore already
' carries the TypeImport, ComprobantePath and TypeSummary texts and False switches.
Imports System.Reflection.Emit
Namespace EntityObjects
Public Class CLS_NorberiaConfig_INFO

    Public Class FieldNames

        Public Class Header
            ''' <summary>
            ''' The Id key is spelled NUM_DOC here in capitals, while the other entity classes in
            ''' this folder use Num_Doc.
            ''' </summary>
            Public Const Id As String = "NUM_DOC"
            Public Const IdProject As String = "IdProject"
            ''' <summary>
            ''' The IdProjectEspirit key pairs with the property IdProyectoEspirit, whose name is
            ''' spelled differently, so match this pair here rather than by name.
            ''' </summary>
            Public Const IdProjectEspirit As String = "IdProjectEspirit"
            Public Const Origin As String = "OriginData"
            Public Const InputPath As String = "InputPath"
            Public Const MoveFile As String = "MoveFile"
            ''' <summary>
            ''' The constant named OuputPath holds the text OutputPath, which matches the OutputPath
            ''' property.
            ''' </summary>
            Public Const OuputPath As String = "OutputPath"
            Public Const TypeImport As String = "TypeImport"
            Public Const ComprobantePath As String = "ComprobantePath"
            Public Const ProcessAutomatic As String = "ProcessAutomatic"
            Public Const TypeSummary As String = "TypeSummary"
            Public Const ProcessYear As String = "ProcessYear"
            Public Const processMonth As String = "processMonth"
            Public Const RestarMontosPerc As String = "RestarMontosPerc"
            ''' <summary>
            ''' The ClaveSAT key pairs with the Boolean property ClavesAT.
            ''' </summary>
            Public Const ClaveSAT As String = "ClaveSAT"
        End Class
    End Class
    Private _Id As Integer
    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property
    ''' <summary>
    ''' IdProject starts at 0 explicitly, which is also the Integer default, so a 0 reads the same
    ''' whether unset or assigned.
    ''' </summary>
    Private _IdProject As Integer = 0
    Public Property IdProject() As Integer
        Get
            Return _IdProject
        End Get
        Set(ByVal Value As Integer)
            _IdProject = Value
        End Set
    End Property

    Private _Origin As String
    Public Property Origin() As String
        Get
            Return _Origin
        End Get
        Set(ByVal Value As String)
            _Origin = Value
        End Set
    End Property
    Private _InputPath As String
    Public Property InputPath() As String
        Get
            Return _InputPath
        End Get
        Set(ByVal Value As String)
            _InputPath = Value
        End Set
    End Property

    Private _MoveFile As Boolean
    Public Property MoveFile() As Boolean
        Get
            Return _MoveFile
        End Get
        Set(ByVal Value As Boolean)
            _MoveFile = Value
        End Set
    End Property

    Private _OutputPath As String
    Public Property OutputPath() As String
        Get
            Return _OutputPath
        End Get
        Set(ByVal Value As String)
            _OutputPath = Value
        End Set
    End Property

    ''' <summary>
    ''' TypeImport starts as Detallado, so an instance that never had it assigned reports that type.
    ''' </summary>
    Private _TypeImport As String = "Detallado"
    Public Property TypeImport() As String
        Get
            Return _TypeImport
        End Get
        Set(ByVal Value As String)
            _TypeImport = Value
        End Set
    End Property

    ''' <summary>
    ''' ComprobantePath starts with the same text as its key, so an unassigned value reads back as
    ''' ComprobantePath rather than Nothing.
    ''' </summary>
    Private _ComprobantePath As String = "ComprobantePath"
    Public Property ComprobantePath() As String
        Get
            Return _ComprobantePath
        End Get
        Set(ByVal Value As String)
            _ComprobantePath = Value
        End Set
    End Property

    Private _ProcessAutomatic As Boolean
    Public Property ProcessAutomatic() As Boolean
        Get
            Return _ProcessAutomatic
        End Get
        Set(ByVal Value As Boolean)
            _ProcessAutomatic = Value
        End Set
    End Property
    ''' <summary>
    ''' TypeSummary also starts with its own key text, so an unset value reads back as TypeSummary.
    ''' </summary>
    Private _TypeSummary As String = "TypeSummary"
    Public Property TypeSummary() As String
        Get
            Return _TypeSummary
        End Get
        Set(ByVal Value As String)
            _TypeSummary = Value
        End Set
    End Property
    ''' <summary>
    ''' ProcessYear defaults to 0, and its setter accepts any Integer without a range check.
    ''' </summary>
    Private _ProcessYear As Integer
    Public Property ProcessYear() As Integer
        Get
            Return _ProcessYear
        End Get
        Set(ByVal Value As Integer)
            _ProcessYear = Value
        End Set
    End Property

    ''' <summary>
    ''' processMonth defaults to 0 and accepts any Integer, so a value outside 1 to 12 is stored as
    ''' given.
    ''' </summary>
    Private _processMonth As Integer
    Public Property processMonth() As Integer
        Get
            Return _processMonth
        End Get
        Set(ByVal value As Integer)
            _processMonth = value
        End Set
    End Property

    ''' <summary>
    ''' This field uses the m_ prefix and has no initializer, so IdProyectoEspirit stays Nothing
    ''' until assigned.
    ''' </summary>
    Private m_IdProyectoEspirit As String
    Public Property IdProyectoEspirit() As String
        Get
            Return m_IdProyectoEspirit
        End Get
        Set(value As String)
            m_IdProyectoEspirit = value
        End Set
    End Property

    ''' <summary>
    ''' RestarMontosPerc is explicitly False, the same as the Boolean default, until a caller sets
    ''' it.
    ''' </summary>
    Private _RestarMontosPerc As Boolean = False
    Public Property RestarMontosPerc() As Boolean
        Get
            Return _RestarMontosPerc
        End Get
        Set(ByVal value As Boolean)
            _RestarMontosPerc = value
        End Set
    End Property

    ''' <summary>
    ''' The ClavesAT property reads and writes this field, which starts False.
    ''' </summary>
    Private _ClaveSAT As Boolean = False
    Public Property ClavesAT() As Boolean
        Get
            Return _ClaveSAT
        End Get
        Set(ByVal value As Boolean)
            _ClaveSAT = value
        End Set
    End Property
End Class
End Namespace
