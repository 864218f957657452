' Holds application settings as properties: file and directory paths, a file name, a user name, a
' last-checked time, an interval and two flags. The only setter with a rule is Intervalo, which
' enforces a floor of 30000. Every other setter stores its value unchanged. All other defaults
' come from the field initializers when the object is created.
Namespace Entities

    Public Class ConfiguracionEntityObject

#Region "Declarations"
        Private _ClockStationApp As String = String.Empty
        Private _ClockStationPath As String = String.Empty
        ''' <summary>
        ''' The output file name is the only file or path field with a non-empty default; the other
        ''' path and file properties start empty.
        ''' </summary>
        Private _ClockStationOutputFile As String = "PUNCH.DAT"
        Private _ClockStationOutputPath As String = String.Empty
        Private _ConfigurationFile As String = String.Empty
        Private _ConfigurationPath As String = String.Empty
        Private _ApplicationDirectory As String = String.Empty
        ''' <summary>
        ''' This default is taken at construction time. A fresh object therefore reports the moment
        ''' it was created until LastCheckedProcess is set.
        ''' </summary>
        Private _LastCheckedProcess As DateTime = DateTime.Now
        Private _interval As Integer = 30000
        Private _usuario As String = String.Empty
        ''' <summary>
        ''' Test mode starts on and must be turned off explicitly.
        ''' </summary>
        Private _TestMode As Boolean = True
        Private _hasPrefix As Boolean = False
#End Region

#Region "Properties"

        Public Property ClockStationApp() As String
            Get
                Return _ClockStationApp
            End Get
            Set(ByVal value As String)
                _ClockStationApp = value
            End Set
        End Property

        Public Property ClockStationPath() As String
            Get
                Return _ClockStationPath
            End Get
            Set(ByVal value As String)
                _ClockStationPath = value
            End Set
        End Property

        Public Property ClockStationOutputFile() As String
            Get
                Return _ClockStationOutputFile
            End Get
            Set(ByVal value As String)
                _ClockStationOutputFile = value
            End Set
        End Property

        Public Property ClockStationOutputPath() As String
            Get
                Return _ClockStationOutputPath
            End Get
            Set(ByVal value As String)
                _ClockStationOutputPath = value
            End Set
        End Property

        Public Property ConfigurationFile() As String
            Get
                Return _ConfigurationFile
            End Get
            Set(ByVal value As String)
                _ConfigurationFile = value
            End Set
        End Property

        ''' <summary>
        ''' The property name is spelled ConfigurarionPath but reads and writes _ConfigurationPath;
        ''' callers must use that exact spelling.
        ''' </summary>
        Public Property ConfigurarionPath() As String
            Get
                Return _ConfigurationPath
            End Get
            Set(ByVal value As String)
                _ConfigurationPath = value
            End Set
        End Property

        Public Property ApplicationDirectory() As String
            Get
                Return _ApplicationDirectory
            End Get
            Set(ByVal value As String)
                _ApplicationDirectory = value
            End Set
        End Property

        Public Property LastCheckedProcess() As DateTime
            Get
                Return _LastCheckedProcess
            End Get
            Set(ByVal value As DateTime)
                _LastCheckedProcess = value
            End Set
        End Property

        Public Property Intervalo() As Integer
            Get
                Return _interval
            End Get
            Set(ByVal value As Integer)
                ' IIf evaluates both branches and returns Object, which CInt converts back. Any
                ' value at or below 30000 is raised to 30000 (for example, 10000 becomes 30000,
                ' and 0 or a negative becomes 30000), while 45000 is kept as 45000.
                _interval = CInt(IIf(value > 30000, value, 30000))
            End Set
        End Property

        Public Property Usuario() As String
            Get
                Return _usuario
            End Get
            Set(ByVal value As String)
                _usuario = value
            End Set
        End Property

        Public Property IsTestMode() As Boolean
            Get
                Return _TestMode
            End Get
            Set(ByVal value As Boolean)
                _TestMode = value
            End Set
        End Property

        Public Property HasPrefix() As Boolean
            Get
                Return _hasPrefix
            End Get
            Set(ByVal value As Boolean)
                _hasPrefix = value
            End Set
        End Property

#End Region
    End Class

End Namespace
