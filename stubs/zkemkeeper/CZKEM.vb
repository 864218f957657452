' Stand-in for zkemkeeper.CZKEM, the COM class of ZKTeco's clock-reader SDK (zkemkeeper.dll). No device is
' contacted: Connect_Net keeps the address it is given and opens the punch file named in the program's settings
' instead (appSettings key "zkemkeeper.ArchivoChecadas" in PROGRAM.exe.config; without it, zkemkeeper.txt in
' the program's folder). One punch per line, fields separated by a TAB:
'     enrollNumber<TAB>yyyy-MM-dd HH:mm:ss<TAB>verifyMode<TAB>inOutMode
' (verifyMode and inOutMode may be left out: 1 and 0). Empty lines and lines starting with # are skipped.
' Only the members RELOJ (060 RC410010) calls work; the rest throw NotSupportedException.
Imports System.Configuration
Imports System.Globalization
Imports System.IO

Public Class CZKEM
    Implements IZKEM

    Private Const SIN_SOPORTE As String = "zkemkeeper (stand-in): not available without the device: "
    Private Const CLAVE_ARCHIVO As String = "zkemkeeper.ArchivoChecadas"

    ''' <summary>One punch of the log, as the device hands it out.</summary>
    Private Class Checada
        Public EnrollNumber As String
        Public Fecha As DateTime
        Public VerifyMode As Integer
        Public InOutMode As Integer
    End Class

    Private mConectado As Boolean
    Private mIp As String = ""
    Private mPuerto As Integer
    Private mUltimoError As Integer
    Private mBuffer As New List(Of Checada)
    Private mPosicion As Integer

    ''' <summary>Punch file named in the settings; relative names are taken from the program's folder.</summary>
    Private Shared Function ArchivoChecadas() As String
        Dim archivo As String = Nothing
        Try
            archivo = ConfigurationManager.AppSettings(CLAVE_ARCHIVO)
        Catch ex As Exception
            archivo = Nothing
        End Try
        If archivo Is Nothing OrElse archivo.Trim = "" Then archivo = "zkemkeeper.txt"
        If Not Path.IsPathRooted(archivo) Then archivo = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, archivo)
        Return archivo
    End Function

    Private Shared Function LeeChecadas(ByVal archivo As String) As List(Of Checada)
        Dim lista As New List(Of Checada)
        For Each linea As String In File.ReadAllLines(archivo)
            If linea.Trim = "" OrElse linea.TrimStart.StartsWith("#") Then Continue For
            Dim campos As String() = linea.Split(ControlChars.Tab)
            Dim fecha As DateTime
            If campos.Length < 2 OrElse Not DateTime.TryParseExact(campos(1).Trim, "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, fecha) Then Continue For
            Dim c As New Checada With {.EnrollNumber = campos(0).Trim, .Fecha = fecha, .VerifyMode = 1, .InOutMode = 0}
            If campos.Length > 2 AndAlso campos(2).Trim <> "" Then c.VerifyMode = CInt(campos(2).Trim)
            If campos.Length > 3 AndAlso campos(3).Trim <> "" Then c.InOutMode = CInt(campos(3).Trim)
            lista.Add(c)
        Next
        Return lista
    End Function

    ''' <summary>Connects when the punch file exists; the address and port are kept, never dialled.</summary>
    Public Function [Connect_Net](ByVal [iPAdd] As String, ByVal [port] As Integer) As Boolean Implements IZKEM.Connect_Net
        mIp = If(iPAdd, "")
        mPuerto = port
        mConectado = File.Exists(ArchivoChecadas())
        mUltimoError = If(mConectado, 0, -1)
        Return mConectado
    End Function

    Public Sub [Disconnect]() Implements IZKEM.Disconnect
        mConectado = False
        mBuffer.Clear()
        mPosicion = 0
    End Sub

    Public Function [EnableDevice](ByVal [dwMachineNumber] As Integer, ByVal [bFlag] As Boolean) As Boolean Implements IZKEM.EnableDevice
        ' bFlag is ignored and nothing is locked or unlocked here, unlike the SDK, where passing
        ' False disables the device's own keypad and sensor until EnableDevice is called again
        ' with True.
        Return mConectado
    End Function

    Public Function [RegEvent](ByVal [dwMachineNumber] As Integer, ByVal [eventMask] As Integer) As Boolean Implements IZKEM.RegEvent
        ' No events are registered and this class never raises any, unlike the SDK, whose RegEvent
        ' subscribes to the device's real-time events such as attendance punches; the mask only
        ' gets back True while connected.
        Return mConectado
    End Function

    ''' <summary>Status 6 is the number of punches in the log; other status codes read 0.</summary>
    Public Function [GetDeviceStatus](ByVal [dwMachineNumber] As Integer, ByVal [dwStatus] As Integer, ByRef [dwValue] As Integer) As Boolean Implements IZKEM.GetDeviceStatus
        If Not mConectado Then
            mUltimoError = -1
            Return False
        End If
        dwValue = If(dwStatus = 6, LeeChecadas(ArchivoChecadas()).Count, 0)
        Return True
    End Function

    ''' <summary>Loads the log into the read buffer; False (error 0) when the log holds no punch.</summary>
    Public Function [ReadGeneralLogData](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadGeneralLogData
        mBuffer.Clear()
        mPosicion = 0
        If Not mConectado Then
            mUltimoError = -1
            Return False
        End If
        mBuffer = LeeChecadas(ArchivoChecadas())
        mUltimoError = 0
        Return mBuffer.Count > 0
    End Function

    Private Function Siguiente() As Checada
        If mPosicion >= mBuffer.Count Then Return Nothing
        mPosicion += 1
        Return mBuffer(mPosicion - 1)
    End Function

    Public Function [SSR_GetGeneralLogData](ByVal [dwMachineNumber] As Integer, <Out()> ByRef [dwEnrollNumber] As String, <Out()> ByRef [dwVerifyMode] As Integer, <Out()> ByRef [dwInOutMode] As Integer, <Out()> ByRef [dwYear] As Integer, <Out()> ByRef [dwMonth] As Integer, <Out()> ByRef [dwDay] As Integer, <Out()> ByRef [dwHour] As Integer, <Out()> ByRef [dwMinute] As Integer, <Out()> ByRef [dwSecond] As Integer, ByRef [dwWorkCode] As Integer) As Boolean Implements IZKEM.SSR_GetGeneralLogData
        Dim c As Checada = Siguiente()
        If c Is Nothing Then
            ' End of the log: the device hands back a null string (RELOJ reads it into an Integer, Nothing gives 0).
            dwEnrollNumber = Nothing : dwVerifyMode = 0 : dwInOutMode = 0 : dwYear = 0 : dwMonth = 0 : dwDay = 0 : dwHour = 0 : dwMinute = 0 : dwSecond = 0
            Return False
        End If
        dwEnrollNumber = c.EnrollNumber
        dwVerifyMode = c.VerifyMode
        dwInOutMode = c.InOutMode
        dwYear = c.Fecha.Year : dwMonth = c.Fecha.Month : dwDay = c.Fecha.Day
        dwHour = c.Fecha.Hour : dwMinute = c.Fecha.Minute : dwSecond = c.Fecha.Second
        ' Work codes are not kept in the punch file, so every punch reads 0 here, where the SDK
        ' hands back the work code stored with each record.
        dwWorkCode = 0
        Return True
    End Function

    ''' <summary>The older log call: numeric enroll numbers only (a punch whose number is not one reads 0), no seconds.</summary>
    Public Function [GetGeneralLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwTMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwEMachineNumber] As Integer, ByRef [dwVerifyMode] As Integer, ByRef [dwInOutMode] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer) As Boolean Implements IZKEM.GetGeneralLogData
        Dim c As Checada = Siguiente()
        If c Is Nothing Then Return False
        Dim numero As Integer
        dwTMachineNumber = dwMachineNumber
        dwEMachineNumber = dwMachineNumber
        dwEnrollNumber = If(Integer.TryParse(c.EnrollNumber, numero), numero, 0)
        dwVerifyMode = c.VerifyMode
        dwInOutMode = c.InOutMode
        dwYear = c.Fecha.Year : dwMonth = c.Fecha.Month : dwDay = c.Fecha.Day
        dwHour = c.Fecha.Hour : dwMinute = c.Fecha.Minute
        Return True
    End Function

    Public Sub [GetLastError](ByRef [dwErrorCode] As Integer) Implements IZKEM.GetLastError
        ' Only 0 and -1 ever come out of this stub, and members such as EnableDevice, RegEvent and
        ' the log readers leave the code as it was, whereas the SDK has a wider set of error
        ' codes.
        dwErrorCode = mUltimoError
    End Sub

    ''' <summary>Clears the device's log: the punch file is emptied.</summary>
    Public Function [ClearGLog](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ClearGLog
        If Not mConectado Then
            mUltimoError = -1
            Return False
        End If
        File.WriteAllText(ArchivoChecadas(), "")
        mBuffer.Clear()
        mPosicion = 0
        mUltimoError = 0
        Return True
    End Function

    Public Function [RefreshData](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.RefreshData
        ' Nothing is refreshed; this only echoes the connection state, where the SDK makes the
        ' device reload its data after changes.
        Return mConectado
    End Function

    Public Property [ReadMark]() As Boolean Implements IZKEM.ReadMark
        Get
            Throw New NotSupportedException(SIN_SOPORTE & "ReadMark")
        End Get
        Set(value As Boolean)
            Throw New NotSupportedException(SIN_SOPORTE & "ReadMark")
        End Set
    End Property
    Public Property [CommPort]() As Integer Implements IZKEM.CommPort
        Get
            Throw New NotSupportedException(SIN_SOPORTE & "CommPort")
        End Get
        Set(value As Integer)
            Throw New NotSupportedException(SIN_SOPORTE & "CommPort")
        End Set
    End Property
    Public Property [ConvertBIG5]() As Integer Implements IZKEM.ConvertBIG5
        Get
            Throw New NotSupportedException(SIN_SOPORTE & "ConvertBIG5")
        End Get
        Set(value As Integer)
            Throw New NotSupportedException(SIN_SOPORTE & "ConvertBIG5")
        End Set
    End Property
    Public Property [BASE64]() As Integer Implements IZKEM.BASE64
        Get
            Throw New NotSupportedException(SIN_SOPORTE & "BASE64")
        End Get
        Set(value As Integer)
            Throw New NotSupportedException(SIN_SOPORTE & "BASE64")
        End Set
    End Property
    Public Property [PIN2]() As UInteger Implements IZKEM.PIN2
        Get
            Throw New NotSupportedException(SIN_SOPORTE & "PIN2")
        End Get
        Set(value As UInteger)
            Throw New NotSupportedException(SIN_SOPORTE & "PIN2")
        End Set
    End Property
    Public Property [AccGroup]() As Integer Implements IZKEM.AccGroup
        Get
            Throw New NotSupportedException(SIN_SOPORTE & "AccGroup")
        End Get
        Set(value As Integer)
            Throw New NotSupportedException(SIN_SOPORTE & "AccGroup")
        End Set
    End Property
    Public ReadOnly Property [PINWidth]() As Integer Implements IZKEM.PINWidth
        Get
            Throw New NotSupportedException(SIN_SOPORTE & "PINWidth")
        End Get
    End Property
    Public Property [MachineNumber]() As Integer Implements IZKEM.MachineNumber
        Get
            Throw New NotSupportedException(SIN_SOPORTE & "MachineNumber")
        End Get
        Set(value As Integer)
            Throw New NotSupportedException(SIN_SOPORTE & "MachineNumber")
        End Set
    End Property
    Public ReadOnly Property [SSRPin]() As Integer Implements IZKEM.SSRPin
        Get
            Throw New NotSupportedException(SIN_SOPORTE & "SSRPin")
        End Get
    End Property
    Public Function [GetTicketing_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As UInteger, ByRef [mode] As UInteger, ByRef [times] As UInteger, ByRef [startDate] As String, ByRef [finishDate] As String, ByRef [minutes] As Integer) As Boolean Implements IZKEM.GetTicketing_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "GetTicketing_Spa")
    End Function
    Public Function [DelTicketing_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As UInteger) As Boolean Implements IZKEM.DelTicketing_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "DelTicketing_Spa")
    End Function
    Public Function [ReadAllEticket_Spa](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadAllEticket_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "ReadAllEticket_Spa")
    End Function
    Public Function [ReadOneEticket_Spa](ByVal [dwMachineNumber] As Integer, ByRef [userNo] As UInteger, ByRef [mode] As UInteger, ByRef [times] As UInteger, ByRef [startDate] As String, ByRef [finishDate] As String, ByRef [minutes] As Integer) As Boolean Implements IZKEM.ReadOneEticket_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "ReadOneEticket_Spa")
    End Function
    Public Function [GetNightFlag_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [nightFlag] As Integer) As Boolean Implements IZKEM.GetNightFlag_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "GetNightFlag_Spa")
    End Function
    Public Function [SetNightFlag_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [nightFlag] As Integer) As Boolean Implements IZKEM.SetNightFlag_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SetNightFlag_Spa")
    End Function
    Public Function [DeletePublicHoliday_Spa](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.DeletePublicHoliday_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "DeletePublicHoliday_Spa")
    End Function
    Public Function [SSR_ReadPhoto_Spa](ByVal [dwMachineNumber] As Integer, ByVal [savePath] As String, ByVal [photoName] As String) As Boolean Implements IZKEM.SSR_ReadPhoto_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_ReadPhoto_Spa")
    End Function
    Public Function [SSR_SendPhoto_Spa](ByVal [dwMachineNumber] As Integer, ByVal [photoName] As String) As Boolean Implements IZKEM.SSR_SendPhoto_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SendPhoto_Spa")
    End Function
    Public Function [UpdateLngItem_Spa](ByVal [dwMachineNumber] As Integer, ByVal [itemNumber] As String, ByVal [itemValue] As String, ByVal [lngAscii] As String) As Boolean Implements IZKEM.UpdateLngItem_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "UpdateLngItem_Spa")
    End Function
    Public Function [SSR_SetShortkey_Spa](ByVal [shortKeyID] As Integer, ByVal [shortKeyFun] As Integer, ByVal [stateCode] As Integer, ByVal [stateName] As String) As Boolean Implements IZKEM.SSR_SetShortkey_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SetShortkey_Spa")
    End Function
    Public Function [SSR_EnableUser](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [bFlag] As Boolean) As Boolean Implements IZKEM.SSR_EnableUser
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_EnableUser")
    End Function
    Public Function [SendCMDMsg](ByVal [dwMachineNumber] As Integer, ByVal [param1] As Integer, ByVal [param2] As Integer) As Boolean Implements IZKEM.SendCMDMsg
        Throw New NotSupportedException(SIN_SOPORTE & "SendCMDMsg")
    End Function
    Public Function [SendFile](ByVal [dwMachineNumber] As Integer, ByVal [fileName] As String) As Boolean Implements IZKEM.SendFile
        Throw New NotSupportedException(SIN_SOPORTE & "SendFile")
    End Function
    Public Function [SetLanguageByID](ByVal [dwMachineNumber] As Integer, ByVal [languageID] As Integer, ByVal [language] As String) As Boolean Implements IZKEM.SetLanguageByID
        Throw New NotSupportedException(SIN_SOPORTE & "SetLanguageByID")
    End Function
    Public Function [ReadFile](ByVal [dwMachineNumber] As Integer, ByVal [fileName] As String, ByVal [filePath] As String) As Boolean Implements IZKEM.ReadFile
        Throw New NotSupportedException(SIN_SOPORTE & "ReadFile")
    End Function
    Public Function [SetLastCount](ByVal [count] As Integer) As Boolean Implements IZKEM.SetLastCount
        Throw New NotSupportedException(SIN_SOPORTE & "SetLastCount")
    End Function
    Public Function [SetCustomizeAttState](ByVal [dwMachineNumber] As Integer, ByVal [stateID] As Integer, ByVal [newState] As Integer) As Boolean Implements IZKEM.SetCustomizeAttState
        Throw New NotSupportedException(SIN_SOPORTE & "SetCustomizeAttState")
    End Function
    Public Function [DelCustomizeAttState](ByVal [dwMachineNumber] As Integer, ByVal [stateID] As Integer) As Boolean Implements IZKEM.DelCustomizeAttState
        Throw New NotSupportedException(SIN_SOPORTE & "DelCustomizeAttState")
    End Function
    Public Function [EnableCustomizeAttState](ByVal [dwMachineNumber] As Integer, ByVal [stateID] As Integer, ByVal [enable] As Integer) As Boolean Implements IZKEM.EnableCustomizeAttState
        Throw New NotSupportedException(SIN_SOPORTE & "EnableCustomizeAttState")
    End Function
    Public Function [SetCustomizeVoice](ByVal [dwMachineNumber] As Integer, ByVal [voiceID] As Integer, ByVal [fileName] As String) As Boolean Implements IZKEM.SetCustomizeVoice
        Throw New NotSupportedException(SIN_SOPORTE & "SetCustomizeVoice")
    End Function
    Public Function [DelCustomizeVoice](ByVal [dwMachineNumber] As Integer, ByVal [voiceID] As Integer) As Boolean Implements IZKEM.DelCustomizeVoice
        Throw New NotSupportedException(SIN_SOPORTE & "DelCustomizeVoice")
    End Function
    Public Function [EnableCustomizeVoice](ByVal [dwMachineNumber] As Integer, ByVal [voiceID] As Integer, ByVal [enable] As Integer) As Boolean Implements IZKEM.EnableCustomizeVoice
        Throw New NotSupportedException(SIN_SOPORTE & "EnableCustomizeVoice")
    End Function
    Public Function [SetUserHoliday_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer, ByVal [startDate] As String, ByVal [finishDate] As String) As Boolean Implements IZKEM.SetUserHoliday_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserHoliday_Spa")
    End Function
    Public Function [GetUserHoliday_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer, ByRef [startDate] As String, ByRef [finishDate] As String) As Boolean Implements IZKEM.GetUserHoliday_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserHoliday_Spa")
    End Function
    Public Function [DeleteUserHoliday_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer) As Boolean Implements IZKEM.DeleteUserHoliday_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "DeleteUserHoliday_Spa")
    End Function
    Public Function [SSR_GetWorkCode_Spa](ByVal [aWorkCode] As Integer, <Out()> ByRef [name] As String) As Boolean Implements IZKEM.SSR_GetWorkCode_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_GetWorkCode_Spa")
    End Function
    Public Function [SSR_SetWorkCode_Spa](ByVal [aWorkCode] As Integer, ByVal [name] As String) As Boolean Implements IZKEM.SSR_SetWorkCode_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SetWorkCode_Spa")
    End Function
    Public Function [SSR_DeleteWorkCode_Spa](ByVal [aWorkCode] As Integer) As Boolean Implements IZKEM.SSR_DeleteWorkCode_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_DeleteWorkCode_Spa")
    End Function
    Public Function [SSR_ClearWorkCode_Spa]() As Boolean Implements IZKEM.SSR_ClearWorkCode_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_ClearWorkCode_Spa")
    End Function
    Public Function [SetUserHolidayEx_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer, ByVal [startDate] As String, ByVal [finishDate] As String, ByVal [holidayIndex] As Integer) As Boolean Implements IZKEM.SetUserHolidayEx_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserHolidayEx_Spa")
    End Function
    Public Function [DeleteUserHolidayEx_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer, ByVal [holidayIndex] As Integer) As Boolean Implements IZKEM.DeleteUserHolidayEx_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "DeleteUserHolidayEx_Spa")
    End Function
    Public Function [ReadUserHoliday_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer) As Boolean Implements IZKEM.ReadUserHoliday_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "ReadUserHoliday_Spa")
    End Function
    Public Function [ClearUserHoliday_Spa](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ClearUserHoliday_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "ClearUserHoliday_Spa")
    End Function
    Public Function [SetWorkCodeEx_Spa](ByVal [workCodeID] As Integer, ByVal [aWorkCode] As Integer, ByVal [flagValue] As Integer, ByVal [workDetail] As String) As Boolean Implements IZKEM.SetWorkCodeEx_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SetWorkCodeEx_Spa")
    End Function
    Public Function [GetWorkCodeEx_Spa](ByVal [workCodeID] As Integer, ByRef [aWorkCode] As Integer, ByRef [flagValue] As Integer, <Out()> ByRef [workDetail] As String) As Boolean Implements IZKEM.GetWorkCodeEx_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "GetWorkCodeEx_Spa")
    End Function
    Public Function [GetRelayPrivilege_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [enableRelay1] As Integer, ByRef [enableRelay2] As Integer) As Boolean Implements IZKEM.GetRelayPrivilege_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "GetRelayPrivilege_Spa")
    End Function
    Public Function [SetRelayPrivilege_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [enableRelay1] As Integer, ByVal [enableRelay2] As Integer) As Boolean Implements IZKEM.SetRelayPrivilege_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SetRelayPrivilege_Spa")
    End Function
    Public Function [DelRelayPrivilege_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer) As Boolean Implements IZKEM.DelRelayPrivilege_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "DelRelayPrivilege_Spa")
    End Function
    Public Function [SSR_StartEnrollEx_Spa](ByVal [userID] As String, ByVal [fingerID] As Integer) As Boolean Implements IZKEM.SSR_StartEnrollEx_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_StartEnrollEx_Spa")
    End Function
    Public Function [ClearAccessConfig_Spa](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ClearAccessConfig_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "ClearAccessConfig_Spa")
    End Function
    Public Function [SetTicketing_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As UInteger, ByVal [mode] As UInteger, ByVal [times] As UInteger, ByVal [startDate] As String, ByVal [finishDate] As String, ByVal [minutes] As Integer) As Boolean Implements IZKEM.SetTicketing_Spa
        Throw New NotSupportedException(SIN_SOPORTE & "SetTicketing_Spa")
    End Function
    Public Function [DeleteWorkCode](ByVal [workCodeID] As Integer) As Boolean Implements IZKEM.DeleteWorkCode
        Throw New NotSupportedException(SIN_SOPORTE & "DeleteWorkCode")
    End Function
    Public Function [ClearWorkCode]() As Boolean Implements IZKEM.ClearWorkCode
        Throw New NotSupportedException(SIN_SOPORTE & "ClearWorkCode")
    End Function
    Public Function [ReadAttRule](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadAttRule
        Throw New NotSupportedException(SIN_SOPORTE & "ReadAttRule")
    End Function
    Public Function [ReadDPTInfo](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadDPTInfo
        Throw New NotSupportedException(SIN_SOPORTE & "ReadDPTInfo")
    End Function
    Public Function [SaveTheDataToFile](ByVal [dwMachineNumber] As Integer, ByVal [theFilePath] As String, ByVal [fileFlag] As Integer) As Boolean Implements IZKEM.SaveTheDataToFile
        Throw New NotSupportedException(SIN_SOPORTE & "SaveTheDataToFile")
    End Function
    Public Function [ReadTurnInfo](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadTurnInfo
        Throw New NotSupportedException(SIN_SOPORTE & "ReadTurnInfo")
    End Function
    Public Function [SSR_OutPutHTMLRep](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [attFile] As String, ByVal [userFile] As String, ByVal [deptFile] As String, ByVal [timeClassFile] As String, ByVal [attruleFile] As String, ByVal [bYear] As Integer, ByVal [bMonth] As Integer, ByVal [bDay] As Integer, ByVal [bHour] As Integer, ByVal [bMinute] As Integer, ByVal [bSecond] As Integer, ByVal [eYear] As Integer, ByVal [eMonth] As Integer, ByVal [eDay] As Integer, ByVal [eHour] As Integer, ByVal [eMinute] As Integer, ByVal [eSecond] As Integer, ByVal [tempPath] As String, ByVal [outFileName] As String, ByVal [hTMLFlag] As Integer, ByVal [resv1] As Integer, ByVal [resv2] As String) As Boolean Implements IZKEM.SSR_OutPutHTMLRep
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_OutPutHTMLRep")
    End Function
    Public Function [ReadAOptions](ByVal [aOption] As String, <Out()> ByRef [aValue] As String) As Boolean Implements IZKEM.ReadAOptions
        Throw New NotSupportedException(SIN_SOPORTE & "ReadAOptions")
    End Function
    Public Function [ReadRTLog](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadRTLog
        Throw New NotSupportedException(SIN_SOPORTE & "ReadRTLog")
    End Function
    Public Function [GetRTLog](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.GetRTLog
        Throw New NotSupportedException(SIN_SOPORTE & "GetRTLog")
    End Function
    Public Function [GetHIDEventCardNumAsStr](<Out()> ByRef [strHIDEventCardNum] As String) As Boolean Implements IZKEM.GetHIDEventCardNumAsStr
        Throw New NotSupportedException(SIN_SOPORTE & "GetHIDEventCardNumAsStr")
    End Function
    Public Function [GetStrCardNumber](<Out()> ByRef [aCardNumber] As String) As Boolean Implements IZKEM.GetStrCardNumber
        Throw New NotSupportedException(SIN_SOPORTE & "GetStrCardNumber")
    End Function
    Public Function [SetStrCardNumber](ByVal [aCardNumber] As String) As Boolean Implements IZKEM.SetStrCardNumber
        Throw New NotSupportedException(SIN_SOPORTE & "SetStrCardNumber")
    End Function
    Public Function [CancelBatchUpdate](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.CancelBatchUpdate
        Throw New NotSupportedException(SIN_SOPORTE & "CancelBatchUpdate")
    End Function
    Public Function [SetSysOption](ByVal [dwMachineNumber] As Integer, ByVal [option] As String, ByVal [value] As String) As Boolean Implements IZKEM.SetSysOption
        Throw New NotSupportedException(SIN_SOPORTE & "SetSysOption")
    End Function
    Public Function [Connect_Modem](ByVal [comPort] As Integer, ByVal [machineNumber] As Integer, ByVal [baudRate] As Integer, ByVal [telephone] As String) As Boolean Implements IZKEM.Connect_Modem
        Throw New NotSupportedException(SIN_SOPORTE & "Connect_Modem")
    End Function
    Public Function [UseGroupTimeZone]() As Boolean Implements IZKEM.UseGroupTimeZone
        Throw New NotSupportedException(SIN_SOPORTE & "UseGroupTimeZone")
    End Function
    Public Function [SetHoliday](ByVal [dwMachineNumber] As Integer, ByVal [holiday] As String) As Boolean Implements IZKEM.SetHoliday
        Throw New NotSupportedException(SIN_SOPORTE & "SetHoliday")
    End Function
    Public Function [GetHoliday](ByVal [dwMachineNumber] As Integer, ByRef [holiday] As String) As Boolean Implements IZKEM.GetHoliday
        Throw New NotSupportedException(SIN_SOPORTE & "GetHoliday")
    End Function
    Public Function [SetDaylight](ByVal [dwMachineNumber] As Integer, ByVal [support] As Integer, ByVal [beginTime] As String, ByVal [endTime] As String) As Boolean Implements IZKEM.SetDaylight
        Throw New NotSupportedException(SIN_SOPORTE & "SetDaylight")
    End Function
    Public Function [GetDaylight](ByVal [dwMachineNumber] As Integer, ByRef [support] As Integer, ByRef [beginTime] As String, ByRef [endTime] As String) As Boolean Implements IZKEM.GetDaylight
        Throw New NotSupportedException(SIN_SOPORTE & "GetDaylight")
    End Function
    Public Function [SSR_SetUnLockGroup](ByVal [dwMachineNumber] As Integer, ByVal [combNo] As Integer, ByVal [group1] As Integer, ByVal [group2] As Integer, ByVal [group3] As Integer, ByVal [group4] As Integer, ByVal [group5] As Integer) As Boolean Implements IZKEM.SSR_SetUnLockGroup
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SetUnLockGroup")
    End Function
    Public Function [SSR_GetUnLockGroup](ByVal [dwMachineNumber] As Integer, ByVal [combNo] As Integer, ByRef [group1] As Integer, ByRef [group2] As Integer, ByRef [group3] As Integer, ByRef [group4] As Integer, ByRef [group5] As Integer) As Boolean Implements IZKEM.SSR_GetUnLockGroup
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_GetUnLockGroup")
    End Function
    Public Function [SSR_SetGroupTZ](ByVal [dwMachineNumber] As Integer, ByVal [groupNo] As Integer, ByVal [tz1] As Integer, ByVal [tz2] As Integer, ByVal [tz3] As Integer, ByVal [vaildHoliday] As Integer, ByVal [verifyStyle] As Integer) As Boolean Implements IZKEM.SSR_SetGroupTZ
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SetGroupTZ")
    End Function
    Public Function [SSR_GetGroupTZ](ByVal [dwMachineNumber] As Integer, ByVal [groupNo] As Integer, ByRef [tz1] As Integer, ByRef [tz2] As Integer, ByRef [tz3] As Integer, ByRef [vaildHoliday] As Integer, ByRef [verifyStyle] As Integer) As Boolean Implements IZKEM.SSR_GetGroupTZ
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_GetGroupTZ")
    End Function
    Public Function [SSR_GetHoliday](ByVal [dwMachineNumber] As Integer, ByVal [holidayID] As Integer, ByRef [beginMonth] As Integer, ByRef [beginDay] As Integer, ByRef [endMonth] As Integer, ByRef [endDay] As Integer, ByRef [timeZoneID] As Integer) As Boolean Implements IZKEM.SSR_GetHoliday
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_GetHoliday")
    End Function
    Public Function [SSR_SetHoliday](ByVal [dwMachineNumber] As Integer, ByVal [holidayID] As Integer, ByVal [beginMonth] As Integer, ByVal [beginDay] As Integer, ByVal [endMonth] As Integer, ByVal [endDay] As Integer, ByVal [timeZoneID] As Integer) As Boolean Implements IZKEM.SSR_SetHoliday
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SetHoliday")
    End Function
    Public Function [GetPlatform](ByVal [dwMachineNumber] As Integer, ByRef [platform] As String) As Boolean Implements IZKEM.GetPlatform
        Throw New NotSupportedException(SIN_SOPORTE & "GetPlatform")
    End Function
    Public Function [SSR_SetUserSMS](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [sMSID] As Integer) As Boolean Implements IZKEM.SSR_SetUserSMS
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SetUserSMS")
    End Function
    Public Function [SSR_DeleteUserSMS](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [sMSID] As Integer) As Boolean Implements IZKEM.SSR_DeleteUserSMS
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_DeleteUserSMS")
    End Function
    Public Function [IsTFTMachine](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.IsTFTMachine
        Throw New NotSupportedException(SIN_SOPORTE & "IsTFTMachine")
    End Function
    Public Function [SetDeviceCommPwd](ByVal [dwMachineNumber] As Integer, ByVal [commKey] As Integer) As Boolean Implements IZKEM.SetDeviceCommPwd
        Throw New NotSupportedException(SIN_SOPORTE & "SetDeviceCommPwd")
    End Function
    Public Function [GetDoorState](ByVal [machineNumber] As Integer, ByRef [state] As Integer) As Boolean Implements IZKEM.GetDoorState
        Throw New NotSupportedException(SIN_SOPORTE & "GetDoorState")
    End Function
    Public Function [GetVendor](ByRef [strVendor] As String) As Boolean Implements IZKEM.GetVendor
        Throw New NotSupportedException(SIN_SOPORTE & "GetVendor")
    End Function
    Public Function [GetSensorSN](ByVal [dwMachineNumber] As Integer, ByRef [sensorSN] As String) As Boolean Implements IZKEM.GetSensorSN
        Throw New NotSupportedException(SIN_SOPORTE & "GetSensorSN")
    End Function
    Public Function [ReadCustData](ByVal [dwMachineNumber] As Integer, ByRef [custData] As String) As Boolean Implements IZKEM.ReadCustData
        Throw New NotSupportedException(SIN_SOPORTE & "ReadCustData")
    End Function
    Public Function [WriteCustData](ByVal [dwMachineNumber] As Integer, ByVal [custData] As String) As Boolean Implements IZKEM.WriteCustData
        Throw New NotSupportedException(SIN_SOPORTE & "WriteCustData")
    End Function
    Public Function [BeginBatchUpdate](ByVal [dwMachineNumber] As Integer, ByVal [updateFlag] As Integer) As Boolean Implements IZKEM.BeginBatchUpdate
        Throw New NotSupportedException(SIN_SOPORTE & "BeginBatchUpdate")
    End Function
    Public Function [BatchUpdate](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.BatchUpdate
        Throw New NotSupportedException(SIN_SOPORTE & "BatchUpdate")
    End Function
    Public Function [ClearData](ByVal [dwMachineNumber] As Integer, ByVal [dataFlag] As Integer) As Boolean Implements IZKEM.ClearData
        Throw New NotSupportedException(SIN_SOPORTE & "ClearData")
    End Function
    Public Function [GetDataFile](ByVal [dwMachineNumber] As Integer, ByVal [dataFlag] As Integer, ByVal [fileName] As String) As Boolean Implements IZKEM.GetDataFile
        Throw New NotSupportedException(SIN_SOPORTE & "GetDataFile")
    End Function
    Public Function [WriteCard](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex1] As Integer, ByRef [tmpData1] As Byte, ByVal [dwFingerIndex2] As Integer, ByRef [tmpData2] As Byte, ByVal [dwFingerIndex3] As Integer, ByRef [tmpData3] As Byte, ByVal [dwFingerIndex4] As Integer, ByRef [tmpData4] As Byte) As Boolean Implements IZKEM.WriteCard
        Throw New NotSupportedException(SIN_SOPORTE & "WriteCard")
    End Function
    Public Function [GetGeneralExtLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwVerifyMode] As Integer, ByRef [dwInOutMode] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer, ByRef [dwSecond] As Integer, ByRef [dwWorkCode] As Integer, ByRef [dwReserved] As Integer) As Boolean Implements IZKEM.GetGeneralExtLogData
        Throw New NotSupportedException(SIN_SOPORTE & "GetGeneralExtLogData")
    End Function
    Public Function [EmptyCard](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.EmptyCard
        Throw New NotSupportedException(SIN_SOPORTE & "EmptyCard")
    End Function
    Public Function [GetDeviceStrInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwInfo] As Integer, <Out()> ByRef [value] As String) As Boolean Implements IZKEM.GetDeviceStrInfo
        Throw New NotSupportedException(SIN_SOPORTE & "GetDeviceStrInfo")
    End Function
    Public Function [GetSysOption](ByVal [dwMachineNumber] As Integer, ByVal [option] As String, <Out()> ByRef [value] As String) As Boolean Implements IZKEM.GetSysOption
        Throw New NotSupportedException(SIN_SOPORTE & "GetSysOption")
    End Function
    Public Function [SetUserInfoEx](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [verifyStyle] As Integer, ByRef [reserved] As Byte) As Boolean Implements IZKEM.SetUserInfoEx
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserInfoEx")
    End Function
    Public Function [GetUserInfoEx](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, <Out()> ByRef [verifyStyle] As Integer, <Out()> ByRef [reserved] As Byte) As Boolean Implements IZKEM.GetUserInfoEx
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserInfoEx")
    End Function
    Public Function [DeleteUserInfoEx](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer) As Boolean Implements IZKEM.DeleteUserInfoEx
        Throw New NotSupportedException(SIN_SOPORTE & "DeleteUserInfoEx")
    End Function
    Public Function [SSR_GetAllUserInfo](ByVal [dwMachineNumber] As Integer, <Out()> ByRef [dwEnrollNumber] As String, <Out()> ByRef [name] As String, <Out()> ByRef [password] As String, <Out()> ByRef [privilege] As Integer, <Out()> ByRef [enabled] As Boolean) As Boolean Implements IZKEM.SSR_GetAllUserInfo
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_GetAllUserInfo")
    End Function
    Public Function [SSR_GetUserInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, <Out()> ByRef [name] As String, <Out()> ByRef [password] As String, <Out()> ByRef [privilege] As Integer, <Out()> ByRef [enabled] As Boolean) As Boolean Implements IZKEM.SSR_GetUserInfo
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_GetUserInfo")
    End Function
    Public Function [SSR_GetUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer, <Out()> ByRef [tmpData] As Byte, <Out()> ByRef [tmpLength] As Integer) As Boolean Implements IZKEM.SSR_GetUserTmp
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_GetUserTmp")
    End Function
    Public Function [SSR_GetUserTmpStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer, <Out()> ByRef [tmpData] As String, <Out()> ByRef [tmpLength] As Integer) As Boolean Implements IZKEM.SSR_GetUserTmpStr
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_GetUserTmpStr")
    End Function
    Public Function [SSR_DeleteEnrollData](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwBackupNumber] As Integer) As Boolean Implements IZKEM.SSR_DeleteEnrollData
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_DeleteEnrollData")
    End Function
    Public Function [SSR_SetUserInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [name] As String, ByVal [password] As String, ByVal [privilege] As Integer, ByVal [enabled] As Boolean) As Boolean Implements IZKEM.SSR_SetUserInfo
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SetUserInfo")
    End Function
    Public Function [SSR_SetUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer, ByRef [tmpData] As Byte) As Boolean Implements IZKEM.SSR_SetUserTmp
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SetUserTmp")
    End Function
    Public Function [SSR_SetUserTmpStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer, ByVal [tmpData] As String) As Boolean Implements IZKEM.SSR_SetUserTmpStr
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_SetUserTmpStr")
    End Function
    Public Function [SSR_DelUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer) As Boolean Implements IZKEM.SSR_DelUserTmp
        Throw New NotSupportedException(SIN_SOPORTE & "SSR_DelUserTmp")
    End Function
    Public Function [get_STR_CardNumber](ByVal [index] As Integer) As String Implements IZKEM.get_STR_CardNumber
        Throw New NotSupportedException(SIN_SOPORTE & "get_STR_CardNumber")
    End Function
    Public Sub [set_STR_CardNumber](ByVal [index] As Integer, ByVal [pVal] As String) Implements IZKEM.set_STR_CardNumber
        Throw New NotSupportedException(SIN_SOPORTE & "set_STR_CardNumber")
    End Sub
    Public Function [SetWorkCode](ByVal [workCodeID] As Integer, ByVal [aWorkCode] As Integer) As Boolean Implements IZKEM.SetWorkCode
        Throw New NotSupportedException(SIN_SOPORTE & "SetWorkCode")
    End Function
    Public Function [GetWorkCode](ByVal [workCodeID] As Integer, <Out()> ByRef [aWorkCode] As Integer) As Boolean Implements IZKEM.GetWorkCode
        Throw New NotSupportedException(SIN_SOPORTE & "GetWorkCode")
    End Function
    Public Function [BackupData](ByVal [dataFile] As String) As Boolean Implements IZKEM.BackupData
        Throw New NotSupportedException(SIN_SOPORTE & "BackupData")
    End Function
    Public Function [RestoreData](ByVal [dataFile] As String) As Boolean Implements IZKEM.RestoreData
        Throw New NotSupportedException(SIN_SOPORTE & "RestoreData")
    End Function
    Public Function [WriteLCD](ByVal [row] As Integer, ByVal [col] As Integer, ByVal [text] As String) As Boolean Implements IZKEM.WriteLCD
        Throw New NotSupportedException(SIN_SOPORTE & "WriteLCD")
    End Function
    Public Function [ClearLCD]() As Boolean Implements IZKEM.ClearLCD
        Throw New NotSupportedException(SIN_SOPORTE & "ClearLCD")
    End Function
    Public Function [Beep](ByVal [delayMS] As Integer) As Boolean Implements IZKEM.Beep
        Throw New NotSupportedException(SIN_SOPORTE & "Beep")
    End Function
    Public Function [PlayVoice](ByVal [position] As Integer, ByVal [length] As Integer) As Boolean Implements IZKEM.PlayVoice
        Throw New NotSupportedException(SIN_SOPORTE & "PlayVoice")
    End Function
    Public Function [PlayVoiceByIndex](ByVal [index] As Integer) As Boolean Implements IZKEM.PlayVoiceByIndex
        Throw New NotSupportedException(SIN_SOPORTE & "PlayVoiceByIndex")
    End Function
    Public Function [EnableClock](ByVal [enabled] As Integer) As Boolean Implements IZKEM.EnableClock
        Throw New NotSupportedException(SIN_SOPORTE & "EnableClock")
    End Function
    Public Function [GetUserIDByPIN2](ByVal [pIN2] As Integer, ByRef [userID] As Integer) As Boolean Implements IZKEM.GetUserIDByPIN2
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserIDByPIN2")
    End Function
    Public Function [GetPIN2](ByVal [userID] As Integer, ByRef [pIN2] As Integer) As Boolean Implements IZKEM.GetPIN2
        Throw New NotSupportedException(SIN_SOPORTE & "GetPIN2")
    End Function
    Public Function [FPTempConvertNew](ByRef [tmpData1] As Byte, ByRef [tmpData2] As Byte, ByRef [size] As Integer) As Boolean Implements IZKEM.FPTempConvertNew
        Throw New NotSupportedException(SIN_SOPORTE & "FPTempConvertNew")
    End Function
    Public Function [FPTempConvertNewStr](ByVal [tmpData1] As String, ByRef [tmpData2] As String, ByRef [size] As Integer) As Boolean Implements IZKEM.FPTempConvertNewStr
        Throw New NotSupportedException(SIN_SOPORTE & "FPTempConvertNewStr")
    End Function
    Public Function [ReadAllTemplate](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadAllTemplate
        Throw New NotSupportedException(SIN_SOPORTE & "ReadAllTemplate")
    End Function
    Public Function [DisableDeviceWithTimeOut](ByVal [dwMachineNumber] As Integer, ByVal [timeOutSec] As Integer) As Boolean Implements IZKEM.DisableDeviceWithTimeOut
        Throw New NotSupportedException(SIN_SOPORTE & "DisableDeviceWithTimeOut")
    End Function
    Public Function [SetDeviceTime2](ByVal [dwMachineNumber] As Integer, ByVal [dwYear] As Integer, ByVal [dwMonth] As Integer, ByVal [dwDay] As Integer, ByVal [dwHour] As Integer, ByVal [dwMinute] As Integer, ByVal [dwSecond] As Integer) As Boolean Implements IZKEM.SetDeviceTime2
        Throw New NotSupportedException(SIN_SOPORTE & "SetDeviceTime2")
    End Function
    Public Function [ClearSLog](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ClearSLog
        Throw New NotSupportedException(SIN_SOPORTE & "ClearSLog")
    End Function
    Public Function [RestartDevice](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.RestartDevice
        Throw New NotSupportedException(SIN_SOPORTE & "RestartDevice")
    End Function
    Public Function [GetDeviceMAC](ByVal [dwMachineNumber] As Integer, ByRef [sMAC] As String) As Boolean Implements IZKEM.GetDeviceMAC
        Throw New NotSupportedException(SIN_SOPORTE & "GetDeviceMAC")
    End Function
    Public Function [SetDeviceMAC](ByVal [dwMachineNumber] As Integer, ByVal [sMAC] As String) As Boolean Implements IZKEM.SetDeviceMAC
        Throw New NotSupportedException(SIN_SOPORTE & "SetDeviceMAC")
    End Function
    Public Function [GetWiegandFmt](ByVal [dwMachineNumber] As Integer, ByRef [sWiegandFmt] As String) As Boolean Implements IZKEM.GetWiegandFmt
        Throw New NotSupportedException(SIN_SOPORTE & "GetWiegandFmt")
    End Function
    Public Function [SetWiegandFmt](ByVal [dwMachineNumber] As Integer, ByVal [sWiegandFmt] As String) As Boolean Implements IZKEM.SetWiegandFmt
        Throw New NotSupportedException(SIN_SOPORTE & "SetWiegandFmt")
    End Function
    Public Function [ClearSMS](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ClearSMS
        Throw New NotSupportedException(SIN_SOPORTE & "ClearSMS")
    End Function
    Public Function [GetSMS](ByVal [dwMachineNumber] As Integer, ByVal [iD] As Integer, ByRef [tag] As Integer, ByRef [validMinutes] As Integer, ByRef [startTime] As String, ByRef [content] As String) As Boolean Implements IZKEM.GetSMS
        Throw New NotSupportedException(SIN_SOPORTE & "GetSMS")
    End Function
    Public Function [SetSMS](ByVal [dwMachineNumber] As Integer, ByVal [iD] As Integer, ByVal [tag] As Integer, ByVal [validMinutes] As Integer, ByVal [startTime] As String, ByVal [content] As String) As Boolean Implements IZKEM.SetSMS
        Throw New NotSupportedException(SIN_SOPORTE & "SetSMS")
    End Function
    Public Function [DeleteSMS](ByVal [dwMachineNumber] As Integer, ByVal [iD] As Integer) As Boolean Implements IZKEM.DeleteSMS
        Throw New NotSupportedException(SIN_SOPORTE & "DeleteSMS")
    End Function
    Public Function [SetUserSMS](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [sMSID] As Integer) As Boolean Implements IZKEM.SetUserSMS
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserSMS")
    End Function
    Public Function [DeleteUserSMS](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [sMSID] As Integer) As Boolean Implements IZKEM.DeleteUserSMS
        Throw New NotSupportedException(SIN_SOPORTE & "DeleteUserSMS")
    End Function
    Public Function [GetCardFun](ByVal [dwMachineNumber] As Integer, ByRef [cardFun] As Integer) As Boolean Implements IZKEM.GetCardFun
        Throw New NotSupportedException(SIN_SOPORTE & "GetCardFun")
    End Function
    Public Function [ClearUserSMS](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ClearUserSMS
        Throw New NotSupportedException(SIN_SOPORTE & "ClearUserSMS")
    End Function
    Public Function [GetGeneralLogDataStr](ByVal [dwMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwVerifyMode] As Integer, ByRef [dwInOutMode] As Integer, ByRef [timeStr] As String) As Boolean Implements IZKEM.GetGeneralLogDataStr
        Throw New NotSupportedException(SIN_SOPORTE & "GetGeneralLogDataStr")
    End Function
    Public Function [GetUserTmpStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer, ByRef [tmpData] As String, ByRef [tmpLength] As Integer) As Boolean Implements IZKEM.GetUserTmpStr
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserTmpStr")
    End Function
    Public Function [SetUserTmpStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer, ByVal [tmpData] As String) As Boolean Implements IZKEM.SetUserTmpStr
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserTmpStr")
    End Function
    Public Function [GetEnrollDataStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByRef [dwMachinePrivilege] As Integer, ByRef [dwEnrollData] As String, ByRef [dwPassWord] As Integer) As Boolean Implements IZKEM.GetEnrollDataStr
        Throw New NotSupportedException(SIN_SOPORTE & "GetEnrollDataStr")
    End Function
    Public Function [SetEnrollDataStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByVal [dwMachinePrivilege] As Integer, ByVal [dwEnrollData] As String, ByVal [dwPassWord] As Integer) As Boolean Implements IZKEM.SetEnrollDataStr
        Throw New NotSupportedException(SIN_SOPORTE & "SetEnrollDataStr")
    End Function
    Public Function [GetGroupTZStr](ByVal [dwMachineNumber] As Integer, ByVal [groupIndex] As Integer, ByRef [tZs] As String) As Boolean Implements IZKEM.GetGroupTZStr
        Throw New NotSupportedException(SIN_SOPORTE & "GetGroupTZStr")
    End Function
    Public Function [SetGroupTZStr](ByVal [dwMachineNumber] As Integer, ByVal [groupIndex] As Integer, ByVal [tZs] As String) As Boolean Implements IZKEM.SetGroupTZStr
        Throw New NotSupportedException(SIN_SOPORTE & "SetGroupTZStr")
    End Function
    Public Function [GetUserTZStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [tZs] As String) As Boolean Implements IZKEM.GetUserTZStr
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserTZStr")
    End Function
    Public Function [SetUserTZStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [tZs] As String) As Boolean Implements IZKEM.SetUserTZStr
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserTZStr")
    End Function
    Public Function [FPTempConvertStr](ByVal [tmpData1] As String, ByRef [tmpData2] As String, ByRef [size] As Integer) As Boolean Implements IZKEM.FPTempConvertStr
        Throw New NotSupportedException(SIN_SOPORTE & "FPTempConvertStr")
    End Function
    Public Function [GetFPTempLengthStr](ByVal [dwEnrollData] As String) As Integer Implements IZKEM.GetFPTempLengthStr
        Throw New NotSupportedException(SIN_SOPORTE & "GetFPTempLengthStr")
    End Function
    Public Function [get_AccTimeZones](ByVal [index] As Integer) As Integer Implements IZKEM.get_AccTimeZones
        Throw New NotSupportedException(SIN_SOPORTE & "get_AccTimeZones")
    End Function
    Public Sub [set_AccTimeZones](ByVal [index] As Integer, ByVal [pVal] As Integer) Implements IZKEM.set_AccTimeZones
        Throw New NotSupportedException(SIN_SOPORTE & "set_AccTimeZones")
    End Sub
    Public Function [GetUserInfoByPIN2](ByVal [dwMachineNumber] As Integer, ByRef [name] As String, ByRef [password] As String, ByRef [privilege] As Integer, ByRef [enabled] As Boolean) As Boolean Implements IZKEM.GetUserInfoByPIN2
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserInfoByPIN2")
    End Function
    Public Function [GetUserInfoByCard](ByVal [dwMachineNumber] As Integer, ByRef [name] As String, ByRef [password] As String, ByRef [privilege] As Integer, ByRef [enabled] As Boolean) As Boolean Implements IZKEM.GetUserInfoByCard
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserInfoByCard")
    End Function
    Public Function [get_CardNumber](ByVal [index] As Integer) As Integer Implements IZKEM.get_CardNumber
        Throw New NotSupportedException(SIN_SOPORTE & "get_CardNumber")
    End Function
    Public Sub [set_CardNumber](ByVal [index] As Integer, ByVal [pVal] As Integer) Implements IZKEM.set_CardNumber
        Throw New NotSupportedException(SIN_SOPORTE & "set_CardNumber")
    End Sub
    Public Function [CaptureImage](ByVal [fullImage] As Boolean, ByRef [width] As Integer, ByRef [height] As Integer, ByRef [image] As Byte, ByVal [imageFile] As String) As Boolean Implements IZKEM.CaptureImage
        Throw New NotSupportedException(SIN_SOPORTE & "CaptureImage")
    End Function
    Public Function [UpdateFirmware](ByVal [firmwareFile] As String) As Boolean Implements IZKEM.UpdateFirmware
        Throw New NotSupportedException(SIN_SOPORTE & "UpdateFirmware")
    End Function
    Public Function [StartEnroll](ByVal [userID] As Integer, ByVal [fingerID] As Integer) As Boolean Implements IZKEM.StartEnroll
        Throw New NotSupportedException(SIN_SOPORTE & "StartEnroll")
    End Function
    Public Function [StartVerify](ByVal [userID] As Integer, ByVal [fingerID] As Integer) As Boolean Implements IZKEM.StartVerify
        Throw New NotSupportedException(SIN_SOPORTE & "StartVerify")
    End Function
    Public Function [StartIdentify]() As Boolean Implements IZKEM.StartIdentify
        Throw New NotSupportedException(SIN_SOPORTE & "StartIdentify")
    End Function
    Public Function [CancelOperation]() As Boolean Implements IZKEM.CancelOperation
        Throw New NotSupportedException(SIN_SOPORTE & "CancelOperation")
    End Function
    Public Function [QueryState](ByRef [state] As Integer) As Boolean Implements IZKEM.QueryState
        Throw New NotSupportedException(SIN_SOPORTE & "QueryState")
    End Function
    Public Function [GetBackupNumber](ByVal [dwMachineNumber] As Integer) As Integer Implements IZKEM.GetBackupNumber
        Throw New NotSupportedException(SIN_SOPORTE & "GetBackupNumber")
    End Function
    Public Function [GetProductCode](ByVal [dwMachineNumber] As Integer, <Out()> ByRef [lpszProductCode] As String) As Boolean Implements IZKEM.GetProductCode
        Throw New NotSupportedException(SIN_SOPORTE & "GetProductCode")
    End Function
    Public Function [GetFirmwareVersion](ByVal [dwMachineNumber] As Integer, ByRef [strVersion] As String) As Boolean Implements IZKEM.GetFirmwareVersion
        Throw New NotSupportedException(SIN_SOPORTE & "GetFirmwareVersion")
    End Function
    Public Function [GetSDKVersion](ByRef [strVersion] As String) As Boolean Implements IZKEM.GetSDKVersion
        Throw New NotSupportedException(SIN_SOPORTE & "GetSDKVersion")
    End Function
    Public Function [GetFPTempLength](ByRef [dwEnrollData] As Byte) As Integer Implements IZKEM.GetFPTempLength
        Throw New NotSupportedException(SIN_SOPORTE & "GetFPTempLength")
    End Function
    Public Function [Connect_Com](ByVal [comPort] As Integer, ByVal [machineNumber] As Integer, ByVal [baudRate] As Integer) As Boolean Implements IZKEM.Connect_Com
        Throw New NotSupportedException(SIN_SOPORTE & "Connect_Com")
    End Function
    Public Function [SetUserInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [name] As String, ByVal [password] As String, ByVal [privilege] As Integer, ByVal [enabled] As Boolean) As Boolean Implements IZKEM.SetUserInfo
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserInfo")
    End Function
    Public Function [GetUserInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [name] As String, ByRef [password] As String, ByRef [privilege] As Integer, ByRef [enabled] As Boolean) As Boolean Implements IZKEM.GetUserInfo
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserInfo")
    End Function
    Public Function [SetDeviceIP](ByVal [dwMachineNumber] As Integer, ByVal [iPAddr] As String) As Boolean Implements IZKEM.SetDeviceIP
        Throw New NotSupportedException(SIN_SOPORTE & "SetDeviceIP")
    End Function
    Public Function [GetDeviceIP](ByVal [dwMachineNumber] As Integer, ByRef [iPAddr] As String) As Boolean Implements IZKEM.GetDeviceIP
        Throw New NotSupportedException(SIN_SOPORTE & "GetDeviceIP")
    End Function
    Public Function [GetUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer, ByRef [tmpData] As Byte, ByRef [tmpLength] As Integer) As Boolean Implements IZKEM.GetUserTmp
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserTmp")
    End Function
    Public Function [SetUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer, ByRef [tmpData] As Byte) As Boolean Implements IZKEM.SetUserTmp
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserTmp")
    End Function
    Public Function [GetAllUserInfo](ByVal [dwMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [name] As String, ByRef [password] As String, ByRef [privilege] As Integer, ByRef [enabled] As Boolean) As Boolean Implements IZKEM.GetAllUserInfo
        Throw New NotSupportedException(SIN_SOPORTE & "GetAllUserInfo")
    End Function
    Public Function [DelUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer) As Boolean Implements IZKEM.DelUserTmp
        Throw New NotSupportedException(SIN_SOPORTE & "DelUserTmp")
    End Function
    Public Function [FPTempConvert](ByRef [tmpData1] As Byte, ByRef [tmpData2] As Byte, ByRef [size] As Integer) As Boolean Implements IZKEM.FPTempConvert
        Throw New NotSupportedException(SIN_SOPORTE & "FPTempConvert")
    End Function
    Public Function [SetCommPassword](ByVal [commKey] As Integer) As Boolean Implements IZKEM.SetCommPassword
        Throw New NotSupportedException(SIN_SOPORTE & "SetCommPassword")
    End Function
    Public Function [GetUserGroup](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [userGrp] As Integer) As Boolean Implements IZKEM.GetUserGroup
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserGroup")
    End Function
    Public Function [SetUserGroup](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [userGrp] As Integer) As Boolean Implements IZKEM.SetUserGroup
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserGroup")
    End Function
    Public Function [GetTZInfo](ByVal [dwMachineNumber] As Integer, ByVal [tZIndex] As Integer, ByRef [tZ] As String) As Boolean Implements IZKEM.GetTZInfo
        Throw New NotSupportedException(SIN_SOPORTE & "GetTZInfo")
    End Function
    Public Function [SetTZInfo](ByVal [dwMachineNumber] As Integer, ByVal [tZIndex] As Integer, ByVal [tZ] As String) As Boolean Implements IZKEM.SetTZInfo
        Throw New NotSupportedException(SIN_SOPORTE & "SetTZInfo")
    End Function
    Public Function [GetUnlockGroups](ByVal [dwMachineNumber] As Integer, ByRef [grps] As String) As Boolean Implements IZKEM.GetUnlockGroups
        Throw New NotSupportedException(SIN_SOPORTE & "GetUnlockGroups")
    End Function
    Public Function [SetUnlockGroups](ByVal [dwMachineNumber] As Integer, ByVal [grps] As String) As Boolean Implements IZKEM.SetUnlockGroups
        Throw New NotSupportedException(SIN_SOPORTE & "SetUnlockGroups")
    End Function
    Public Function [GetGroupTZs](ByVal [dwMachineNumber] As Integer, ByVal [groupIndex] As Integer, ByRef [tZs] As Integer) As Boolean Implements IZKEM.GetGroupTZs
        Throw New NotSupportedException(SIN_SOPORTE & "GetGroupTZs")
    End Function
    Public Function [SetGroupTZs](ByVal [dwMachineNumber] As Integer, ByVal [groupIndex] As Integer, ByRef [tZs] As Integer) As Boolean Implements IZKEM.SetGroupTZs
        Throw New NotSupportedException(SIN_SOPORTE & "SetGroupTZs")
    End Function
    Public Function [GetUserTZs](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [tZs] As Integer) As Boolean Implements IZKEM.GetUserTZs
        Throw New NotSupportedException(SIN_SOPORTE & "GetUserTZs")
    End Function
    Public Function [SetUserTZs](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [tZs] As Integer) As Boolean Implements IZKEM.SetUserTZs
        Throw New NotSupportedException(SIN_SOPORTE & "SetUserTZs")
    End Function
    Public Function [ACUnlock](ByVal [dwMachineNumber] As Integer, ByVal [delay] As Integer) As Boolean Implements IZKEM.ACUnlock
        Throw New NotSupportedException(SIN_SOPORTE & "ACUnlock")
    End Function
    Public Function [GetACFun](ByRef [aCFun] As Integer) As Boolean Implements IZKEM.GetACFun
        Throw New NotSupportedException(SIN_SOPORTE & "GetACFun")
    End Function
    Public Function [ClearAdministrators](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ClearAdministrators
        Throw New NotSupportedException(SIN_SOPORTE & "ClearAdministrators")
    End Function
    Public Function [DeleteEnrollData](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer) As Boolean Implements IZKEM.DeleteEnrollData
        Throw New NotSupportedException(SIN_SOPORTE & "DeleteEnrollData")
    End Function
    Public Function [ReadSuperLogData](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadSuperLogData
        Throw New NotSupportedException(SIN_SOPORTE & "ReadSuperLogData")
    End Function
    Public Function [ReadAllSLogData](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadAllSLogData
        Throw New NotSupportedException(SIN_SOPORTE & "ReadAllSLogData")
    End Function
    Public Function [ReadAllGLogData](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadAllGLogData
        Throw New NotSupportedException(SIN_SOPORTE & "ReadAllGLogData")
    End Function
    Public Function [EnableUser](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByVal [bFlag] As Boolean) As Boolean Implements IZKEM.EnableUser
        Throw New NotSupportedException(SIN_SOPORTE & "EnableUser")
    End Function
    Public Function [GetDeviceInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwInfo] As Integer, ByRef [dwValue] As Integer) As Boolean Implements IZKEM.GetDeviceInfo
        Throw New NotSupportedException(SIN_SOPORTE & "GetDeviceInfo")
    End Function
    Public Function [SetDeviceInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwInfo] As Integer, ByVal [dwValue] As Integer) As Boolean Implements IZKEM.SetDeviceInfo
        Throw New NotSupportedException(SIN_SOPORTE & "SetDeviceInfo")
    End Function
    Public Function [SetDeviceTime](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.SetDeviceTime
        Throw New NotSupportedException(SIN_SOPORTE & "SetDeviceTime")
    End Function
    Public Sub [PowerOnAllDevice]() Implements IZKEM.PowerOnAllDevice
        Throw New NotSupportedException(SIN_SOPORTE & "PowerOnAllDevice")
    End Sub
    Public Function [PowerOffDevice](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.PowerOffDevice
        Throw New NotSupportedException(SIN_SOPORTE & "PowerOffDevice")
    End Function
    Public Function [ModifyPrivilege](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByVal [dwMachinePrivilege] As Integer) As Boolean Implements IZKEM.ModifyPrivilege
        Throw New NotSupportedException(SIN_SOPORTE & "ModifyPrivilege")
    End Function
    Public Function [GetEnrollData](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByRef [dwMachinePrivilege] As Integer, ByRef [dwEnrollData] As Integer, ByRef [dwPassWord] As Integer) As Boolean Implements IZKEM.GetEnrollData
        Throw New NotSupportedException(SIN_SOPORTE & "GetEnrollData")
    End Function
    Public Function [SetEnrollData](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByVal [dwMachinePrivilege] As Integer, ByRef [dwEnrollData] As Integer, ByVal [dwPassWord] As Integer) As Boolean Implements IZKEM.SetEnrollData
        Throw New NotSupportedException(SIN_SOPORTE & "SetEnrollData")
    End Function
    Public Function [GetDeviceTime](ByVal [dwMachineNumber] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer, ByRef [dwSecond] As Integer) As Boolean Implements IZKEM.GetDeviceTime
        Throw New NotSupportedException(SIN_SOPORTE & "GetDeviceTime")
    End Function
    Public Function [GetSuperLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwTMachineNumber] As Integer, ByRef [dwSEnrollNumber] As Integer, ByRef [dwBackupNumber] As Integer, ByRef [dwSuperAdmin] As Integer, ByRef [dwSO] As Integer, ByRef [dwManipulation] As Integer, ByRef [dwBackupData] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer) As Boolean Implements IZKEM.GetSuperLogData
        Throw New NotSupportedException(SIN_SOPORTE & "GetSuperLogData")
    End Function
    Public Function [GetAllSLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwTMachineNumber] As Integer, ByRef [dwSEnrollNumber] As Integer, ByRef [dwBackupNumber] As Integer, ByRef [dwSuperAdmin] As Integer, ByRef [dwSO] As Integer, ByRef [dwManipulation] As Integer, ByRef [dwBackupData] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer) As Boolean Implements IZKEM.GetAllSLogData
        Throw New NotSupportedException(SIN_SOPORTE & "GetAllSLogData")
    End Function
    Public Function [GetAllGLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwTMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwEMachineNumber] As Integer, ByRef [dwVerifyMode] As Integer, ByRef [dwInOutMode] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer) As Boolean Implements IZKEM.GetAllGLogData
        Throw New NotSupportedException(SIN_SOPORTE & "GetAllGLogData")
    End Function
    Public Sub [ConvertPassword](ByVal [dwSrcPSW] As Integer, ByRef [dwDestPSW] As Integer, ByVal [dwLength] As Integer) Implements IZKEM.ConvertPassword
        Throw New NotSupportedException(SIN_SOPORTE & "ConvertPassword")
    End Sub
    Public Function [ReadAllUserID](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ReadAllUserID
        Throw New NotSupportedException(SIN_SOPORTE & "ReadAllUserID")
    End Function
    Public Function [GetAllUserID](ByVal [dwMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwEMachineNumber] As Integer, ByRef [dwBackupNumber] As Integer, ByRef [dwMachinePrivilege] As Integer, ByRef [dwEnable] As Integer) As Boolean Implements IZKEM.GetAllUserID
        Throw New NotSupportedException(SIN_SOPORTE & "GetAllUserID")
    End Function
    Public Function [GetSerialNumber](ByVal [dwMachineNumber] As Integer, <Out()> ByRef [dwSerialNumber] As String) As Boolean Implements IZKEM.GetSerialNumber
        Throw New NotSupportedException(SIN_SOPORTE & "GetSerialNumber")
    End Function
    Public Function [ClearKeeperData](ByVal [dwMachineNumber] As Integer) As Boolean Implements IZKEM.ClearKeeperData
        Throw New NotSupportedException(SIN_SOPORTE & "ClearKeeperData")
    End Function
End Class
