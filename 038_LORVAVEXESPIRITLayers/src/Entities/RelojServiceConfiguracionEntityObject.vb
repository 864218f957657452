' Holds settings for one device connection plus service settings as properties. The device
' settings are an id, a description, an address, a port and a type, all kept as strings. The
' service settings are a station name, a version, a timer interval, a web service URL, a
' log-clearing flag and two directories. The two directory defaults are built from the location of
' the process's entry assembly. Setters store values unchanged, so any parsing or validation of
' port, address or interval happens in the code that reads them.
Imports System.IO
Imports System.Reflection

Namespace Entities

    Public Class RelojServiceConfiguracionEntityObject

#Region "Declarations"
        ''' <summary>
        ''' The device id, port and address are strings, so no numeric or format check happens when
        ''' they are set.
        ''' </summary>
        Private _deviceId As String = "999"
        Private _deviceDescription As String = "[Nombre Sucursal/Estacion]"
        Private _deviceIP As String = "192.168.1.121"
        Private _devicePort As String = "4370"
        Private _deviceType As String = "TFT"
        ''' <summary>
        ''' _stationName, _version and _webServiceURL start as empty strings.
        ''' </summary>
        Private _stationName As String = ""
        Private _version As String = ""

        ''' <summary>
        ''' Unlike ConfiguracionEntityObject.Intervalo, no lower bound is enforced, so zero or
        ''' negative values are stored as given.
        ''' </summary>
        Private _timerInteval As Integer = 3600    'seg - 60 min
        Private _webServiceURL As String = ""
        ''' <summary>
        ''' Clearing of attendance logs is on by default and must be switched off explicitly.
        ''' </summary>
        Private _clearAttendanceLogs As Boolean = True
        ''' <summary>
        ''' The initializer runs on every construction and calls Assembly.GetEntryAssembly(), so it
        ''' needs an entry assembly. When GetEntryAssembly returns Nothing, reading .Location throws
        ''' NullReferenceException. For an executable in C:\App, the result is "C:\App\Backup\"; the
        ''' trailing backslash lets callers append a file name directly.
        ''' </summary>
        Private _backupFileDirectory As String = String.Format("{0}\Backup\", Path.GetDirectoryName(Assembly.GetEntryAssembly().Location))
        ''' <summary>
        ''' Built the same way as the backup directory, giving "C:\App\Recursos\" for an executable
        ''' in C:\App.
        ''' </summary>
        Private _attendanceFileDirectory As String = String.Format("{0}\Recursos\", Path.GetDirectoryName(Assembly.GetEntryAssembly().Location))
#End Region

#Region "Properties"

        Public Property DeviceId() As String
            Get
                Return _deviceId
            End Get
            Set(ByVal value As String)
                _deviceId = value
            End Set
        End Property

        Public Property DeviceDescription() As String
            Get
                Return _deviceDescription
            End Get
            Set(ByVal value As String)
                _deviceDescription = value
            End Set
        End Property

        Public Property DeviceIP() As String
            Get
                Return _deviceIP
            End Get
            Set(ByVal value As String)
                _deviceIP = value
            End Set
        End Property

        Public Property DevicePort() As String
            Get
                Return _devicePort
            End Get
            Set(ByVal value As String)
                _devicePort = value
            End Set
        End Property

        Public Property DeviceType() As String
            Get
                Return _deviceType
            End Get
            Set(ByVal value As String)
                _deviceType = value
            End Set
        End Property

        Public Property StationName() As String
            Get
                Return _stationName
            End Get
            Set(ByVal value As String)
                _stationName = value
            End Set
        End Property

        Public Property Version() As String
            Get
                Return _version
            End Get
            Set(ByVal value As String)
                _version = value
            End Set
        End Property

        Public Property TimerInteval() As Integer
            Get
                Return _timerInteval
            End Get
            Set(ByVal value As Integer)
                _timerInteval = value
            End Set
        End Property

        Public Property WebServiceURL() As String
            Get
                Return _webServiceURL
            End Get
            Set(ByVal value As String)
                _webServiceURL = value
            End Set
        End Property

        Public Property BackupFileDirectory() As String
            Get
                Return _backupFileDirectory
            End Get
            Set(ByVal value As String)
                _backupFileDirectory = value
            End Set
        End Property

        Public Property AttendanceFileDirectory() As String
            Get
                Return _attendanceFileDirectory
            End Get
            Set(ByVal value As String)
                _attendanceFileDirectory = value
            End Set
        End Property

        Public Property ClearAttendanceLogs() As Boolean
            Get
                Return _clearAttendanceLogs
            End Get
            Set(ByVal value As Boolean)
                _clearAttendanceLogs = value
            End Set
        End Property

#End Region

    End Class

End Namespace
