' Stand-in for zkemkeeper.IZKEM, the COM interface of ZKTeco's clock-reader SDK (zkemkeeper.dll) as tlbimp
' imports it: every member that 012's AxCZKEM wrapper forwards to (same names, parameter kinds and types).
' CZKEM implements it; only the members that RELOJ (060 RC410010) calls do real work there.
Public Interface IZKEM
    ''' <summary>
    ''' In this stub the interface has no ComImport, Guid, TypeLibType or DispId attributes, unlike
    ''' the zkemkeeper.IZKEM that tlbimp generates, which carries them. Here it is an ordinary .NET
    ''' interface that managed classes such as CZKEM implement, and a COM object created from the
    ''' real SDK cannot be cast to it.
    ''' </summary>
    Property [ReadMark]() As Boolean
    Property [CommPort]() As Integer
    Property [ConvertBIG5]() As Integer
    Property [BASE64]() As Integer
    Property [PIN2]() As UInteger
    Property [AccGroup]() As Integer
    ReadOnly Property [PINWidth]() As Integer
    Property [MachineNumber]() As Integer
    ReadOnly Property [SSRPin]() As Integer
    Function [GetTicketing_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As UInteger, ByRef [mode] As UInteger, ByRef [times] As UInteger, ByRef [startDate] As String, ByRef [finishDate] As String, ByRef [minutes] As Integer) As Boolean
    Function [DelTicketing_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As UInteger) As Boolean
    Function [ReadAllEticket_Spa](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [ReadOneEticket_Spa](ByVal [dwMachineNumber] As Integer, ByRef [userNo] As UInteger, ByRef [mode] As UInteger, ByRef [times] As UInteger, ByRef [startDate] As String, ByRef [finishDate] As String, ByRef [minutes] As Integer) As Boolean
    Function [GetNightFlag_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [nightFlag] As Integer) As Boolean
    Function [SetNightFlag_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [nightFlag] As Integer) As Boolean
    Function [DeletePublicHoliday_Spa](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [SSR_ReadPhoto_Spa](ByVal [dwMachineNumber] As Integer, ByVal [savePath] As String, ByVal [photoName] As String) As Boolean
    Function [SSR_SendPhoto_Spa](ByVal [dwMachineNumber] As Integer, ByVal [photoName] As String) As Boolean
    Function [UpdateLngItem_Spa](ByVal [dwMachineNumber] As Integer, ByVal [itemNumber] As String, ByVal [itemValue] As String, ByVal [lngAscii] As String) As Boolean
    Function [SSR_SetShortkey_Spa](ByVal [shortKeyID] As Integer, ByVal [shortKeyFun] As Integer, ByVal [stateCode] As Integer, ByVal [stateName] As String) As Boolean
    Function [SSR_EnableUser](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [bFlag] As Boolean) As Boolean
    Function [SendCMDMsg](ByVal [dwMachineNumber] As Integer, ByVal [param1] As Integer, ByVal [param2] As Integer) As Boolean
    Function [SendFile](ByVal [dwMachineNumber] As Integer, ByVal [fileName] As String) As Boolean
    Function [SetLanguageByID](ByVal [dwMachineNumber] As Integer, ByVal [languageID] As Integer, ByVal [language] As String) As Boolean
    Function [ReadFile](ByVal [dwMachineNumber] As Integer, ByVal [fileName] As String, ByVal [filePath] As String) As Boolean
    Function [SetLastCount](ByVal [count] As Integer) As Boolean
    Function [SetCustomizeAttState](ByVal [dwMachineNumber] As Integer, ByVal [stateID] As Integer, ByVal [newState] As Integer) As Boolean
    Function [DelCustomizeAttState](ByVal [dwMachineNumber] As Integer, ByVal [stateID] As Integer) As Boolean
    Function [EnableCustomizeAttState](ByVal [dwMachineNumber] As Integer, ByVal [stateID] As Integer, ByVal [enable] As Integer) As Boolean
    Function [SetCustomizeVoice](ByVal [dwMachineNumber] As Integer, ByVal [voiceID] As Integer, ByVal [fileName] As String) As Boolean
    Function [DelCustomizeVoice](ByVal [dwMachineNumber] As Integer, ByVal [voiceID] As Integer) As Boolean
    Function [EnableCustomizeVoice](ByVal [dwMachineNumber] As Integer, ByVal [voiceID] As Integer, ByVal [enable] As Integer) As Boolean
    Function [SetUserHoliday_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer, ByVal [startDate] As String, ByVal [finishDate] As String) As Boolean
    Function [GetUserHoliday_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer, ByRef [startDate] As String, ByRef [finishDate] As String) As Boolean
    Function [DeleteUserHoliday_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer) As Boolean
    Function [SSR_GetWorkCode_Spa](ByVal [aWorkCode] As Integer, <Out()> ByRef [name] As String) As Boolean
    Function [SSR_SetWorkCode_Spa](ByVal [aWorkCode] As Integer, ByVal [name] As String) As Boolean
    Function [SSR_DeleteWorkCode_Spa](ByVal [aWorkCode] As Integer) As Boolean
    Function [SSR_ClearWorkCode_Spa]() As Boolean
    Function [SetUserHolidayEx_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer, ByVal [startDate] As String, ByVal [finishDate] As String, ByVal [holidayIndex] As Integer) As Boolean
    Function [DeleteUserHolidayEx_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer, ByVal [holidayIndex] As Integer) As Boolean
    Function [ReadUserHoliday_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As Integer) As Boolean
    Function [ClearUserHoliday_Spa](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [SetWorkCodeEx_Spa](ByVal [workCodeID] As Integer, ByVal [aWorkCode] As Integer, ByVal [flagValue] As Integer, ByVal [workDetail] As String) As Boolean
    Function [GetWorkCodeEx_Spa](ByVal [workCodeID] As Integer, ByRef [aWorkCode] As Integer, ByRef [flagValue] As Integer, <Out()> ByRef [workDetail] As String) As Boolean
    Function [GetRelayPrivilege_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [enableRelay1] As Integer, ByRef [enableRelay2] As Integer) As Boolean
    Function [SetRelayPrivilege_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [enableRelay1] As Integer, ByVal [enableRelay2] As Integer) As Boolean
    Function [DelRelayPrivilege_Spa](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer) As Boolean
    Function [SSR_StartEnrollEx_Spa](ByVal [userID] As String, ByVal [fingerID] As Integer) As Boolean
    Function [ClearAccessConfig_Spa](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [SetTicketing_Spa](ByVal [dwMachineNumber] As Integer, ByVal [userNo] As UInteger, ByVal [mode] As UInteger, ByVal [times] As UInteger, ByVal [startDate] As String, ByVal [finishDate] As String, ByVal [minutes] As Integer) As Boolean
    Function [DeleteWorkCode](ByVal [workCodeID] As Integer) As Boolean
    Function [ClearWorkCode]() As Boolean
    Function [ReadAttRule](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [ReadDPTInfo](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [SaveTheDataToFile](ByVal [dwMachineNumber] As Integer, ByVal [theFilePath] As String, ByVal [fileFlag] As Integer) As Boolean
    Function [ReadTurnInfo](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [SSR_OutPutHTMLRep](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [attFile] As String, ByVal [userFile] As String, ByVal [deptFile] As String, ByVal [timeClassFile] As String, ByVal [attruleFile] As String, ByVal [bYear] As Integer, ByVal [bMonth] As Integer, ByVal [bDay] As Integer, ByVal [bHour] As Integer, ByVal [bMinute] As Integer, ByVal [bSecond] As Integer, ByVal [eYear] As Integer, ByVal [eMonth] As Integer, ByVal [eDay] As Integer, ByVal [eHour] As Integer, ByVal [eMinute] As Integer, ByVal [eSecond] As Integer, ByVal [tempPath] As String, ByVal [outFileName] As String, ByVal [hTMLFlag] As Integer, ByVal [resv1] As Integer, ByVal [resv2] As String) As Boolean
    Function [ReadAOptions](ByVal [aOption] As String, <Out()> ByRef [aValue] As String) As Boolean
    Function [ReadRTLog](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [GetRTLog](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [GetHIDEventCardNumAsStr](<Out()> ByRef [strHIDEventCardNum] As String) As Boolean
    Function [GetStrCardNumber](<Out()> ByRef [aCardNumber] As String) As Boolean
    Function [SetStrCardNumber](ByVal [aCardNumber] As String) As Boolean
    Function [RegEvent](ByVal [dwMachineNumber] As Integer, ByVal [eventMask] As Integer) As Boolean
    Function [CancelBatchUpdate](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [SetSysOption](ByVal [dwMachineNumber] As Integer, ByVal [option] As String, ByVal [value] As String) As Boolean
    Function [Connect_Modem](ByVal [comPort] As Integer, ByVal [machineNumber] As Integer, ByVal [baudRate] As Integer, ByVal [telephone] As String) As Boolean
    Function [UseGroupTimeZone]() As Boolean
    Function [SetHoliday](ByVal [dwMachineNumber] As Integer, ByVal [holiday] As String) As Boolean
    Function [GetHoliday](ByVal [dwMachineNumber] As Integer, ByRef [holiday] As String) As Boolean
    Function [SetDaylight](ByVal [dwMachineNumber] As Integer, ByVal [support] As Integer, ByVal [beginTime] As String, ByVal [endTime] As String) As Boolean
    Function [GetDaylight](ByVal [dwMachineNumber] As Integer, ByRef [support] As Integer, ByRef [beginTime] As String, ByRef [endTime] As String) As Boolean
    Function [SSR_SetUnLockGroup](ByVal [dwMachineNumber] As Integer, ByVal [combNo] As Integer, ByVal [group1] As Integer, ByVal [group2] As Integer, ByVal [group3] As Integer, ByVal [group4] As Integer, ByVal [group5] As Integer) As Boolean
    Function [SSR_GetUnLockGroup](ByVal [dwMachineNumber] As Integer, ByVal [combNo] As Integer, ByRef [group1] As Integer, ByRef [group2] As Integer, ByRef [group3] As Integer, ByRef [group4] As Integer, ByRef [group5] As Integer) As Boolean
    Function [SSR_SetGroupTZ](ByVal [dwMachineNumber] As Integer, ByVal [groupNo] As Integer, ByVal [tz1] As Integer, ByVal [tz2] As Integer, ByVal [tz3] As Integer, ByVal [vaildHoliday] As Integer, ByVal [verifyStyle] As Integer) As Boolean
    Function [SSR_GetGroupTZ](ByVal [dwMachineNumber] As Integer, ByVal [groupNo] As Integer, ByRef [tz1] As Integer, ByRef [tz2] As Integer, ByRef [tz3] As Integer, ByRef [vaildHoliday] As Integer, ByRef [verifyStyle] As Integer) As Boolean
    Function [SSR_GetHoliday](ByVal [dwMachineNumber] As Integer, ByVal [holidayID] As Integer, ByRef [beginMonth] As Integer, ByRef [beginDay] As Integer, ByRef [endMonth] As Integer, ByRef [endDay] As Integer, ByRef [timeZoneID] As Integer) As Boolean
    Function [SSR_SetHoliday](ByVal [dwMachineNumber] As Integer, ByVal [holidayID] As Integer, ByVal [beginMonth] As Integer, ByVal [beginDay] As Integer, ByVal [endMonth] As Integer, ByVal [endDay] As Integer, ByVal [timeZoneID] As Integer) As Boolean
    Function [GetPlatform](ByVal [dwMachineNumber] As Integer, ByRef [platform] As String) As Boolean
    Function [SSR_SetUserSMS](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [sMSID] As Integer) As Boolean
    Function [SSR_DeleteUserSMS](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [sMSID] As Integer) As Boolean
    Function [IsTFTMachine](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [SetDeviceCommPwd](ByVal [dwMachineNumber] As Integer, ByVal [commKey] As Integer) As Boolean
    Function [GetDoorState](ByVal [machineNumber] As Integer, ByRef [state] As Integer) As Boolean
    Function [GetVendor](ByRef [strVendor] As String) As Boolean
    Function [GetSensorSN](ByVal [dwMachineNumber] As Integer, ByRef [sensorSN] As String) As Boolean
    Function [ReadCustData](ByVal [dwMachineNumber] As Integer, ByRef [custData] As String) As Boolean
    Function [WriteCustData](ByVal [dwMachineNumber] As Integer, ByVal [custData] As String) As Boolean
    Function [BeginBatchUpdate](ByVal [dwMachineNumber] As Integer, ByVal [updateFlag] As Integer) As Boolean
    Function [BatchUpdate](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [ClearData](ByVal [dwMachineNumber] As Integer, ByVal [dataFlag] As Integer) As Boolean
    Function [GetDataFile](ByVal [dwMachineNumber] As Integer, ByVal [dataFlag] As Integer, ByVal [fileName] As String) As Boolean
    Function [WriteCard](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex1] As Integer, ByRef [tmpData1] As Byte, ByVal [dwFingerIndex2] As Integer, ByRef [tmpData2] As Byte, ByVal [dwFingerIndex3] As Integer, ByRef [tmpData3] As Byte, ByVal [dwFingerIndex4] As Integer, ByRef [tmpData4] As Byte) As Boolean
    Function [GetGeneralExtLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwVerifyMode] As Integer, ByRef [dwInOutMode] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer, ByRef [dwSecond] As Integer, ByRef [dwWorkCode] As Integer, ByRef [dwReserved] As Integer) As Boolean
    Function [EmptyCard](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [GetDeviceStrInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwInfo] As Integer, <Out()> ByRef [value] As String) As Boolean
    Function [GetSysOption](ByVal [dwMachineNumber] As Integer, ByVal [option] As String, <Out()> ByRef [value] As String) As Boolean
    Function [SetUserInfoEx](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [verifyStyle] As Integer, ByRef [reserved] As Byte) As Boolean
    Function [GetUserInfoEx](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, <Out()> ByRef [verifyStyle] As Integer, <Out()> ByRef [reserved] As Byte) As Boolean
    Function [DeleteUserInfoEx](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer) As Boolean
    Function [SSR_GetGeneralLogData](ByVal [dwMachineNumber] As Integer, <Out()> ByRef [dwEnrollNumber] As String, <Out()> ByRef [dwVerifyMode] As Integer, <Out()> ByRef [dwInOutMode] As Integer, <Out()> ByRef [dwYear] As Integer, <Out()> ByRef [dwMonth] As Integer, <Out()> ByRef [dwDay] As Integer, <Out()> ByRef [dwHour] As Integer, <Out()> ByRef [dwMinute] As Integer, <Out()> ByRef [dwSecond] As Integer, ByRef [dwWorkCode] As Integer) As Boolean
    Function [SSR_GetAllUserInfo](ByVal [dwMachineNumber] As Integer, <Out()> ByRef [dwEnrollNumber] As String, <Out()> ByRef [name] As String, <Out()> ByRef [password] As String, <Out()> ByRef [privilege] As Integer, <Out()> ByRef [enabled] As Boolean) As Boolean
    Function [SSR_GetUserInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, <Out()> ByRef [name] As String, <Out()> ByRef [password] As String, <Out()> ByRef [privilege] As Integer, <Out()> ByRef [enabled] As Boolean) As Boolean
    Function [SSR_GetUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer, <Out()> ByRef [tmpData] As Byte, <Out()> ByRef [tmpLength] As Integer) As Boolean
    Function [SSR_GetUserTmpStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer, <Out()> ByRef [tmpData] As String, <Out()> ByRef [tmpLength] As Integer) As Boolean
    Function [SSR_DeleteEnrollData](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwBackupNumber] As Integer) As Boolean
    Function [SSR_SetUserInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [name] As String, ByVal [password] As String, ByVal [privilege] As Integer, ByVal [enabled] As Boolean) As Boolean
    Function [SSR_SetUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer, ByRef [tmpData] As Byte) As Boolean
    Function [SSR_SetUserTmpStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer, ByVal [tmpData] As String) As Boolean
    Function [SSR_DelUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As String, ByVal [dwFingerIndex] As Integer) As Boolean
    Function [get_STR_CardNumber](ByVal [index] As Integer) As String
    Sub [set_STR_CardNumber](ByVal [index] As Integer, ByVal [pVal] As String)
    Function [SetWorkCode](ByVal [workCodeID] As Integer, ByVal [aWorkCode] As Integer) As Boolean
    Function [GetWorkCode](ByVal [workCodeID] As Integer, <Out()> ByRef [aWorkCode] As Integer) As Boolean
    Function [BackupData](ByVal [dataFile] As String) As Boolean
    Function [RestoreData](ByVal [dataFile] As String) As Boolean
    Function [WriteLCD](ByVal [row] As Integer, ByVal [col] As Integer, ByVal [text] As String) As Boolean
    Function [ClearLCD]() As Boolean
    Function [Beep](ByVal [delayMS] As Integer) As Boolean
    Function [PlayVoice](ByVal [position] As Integer, ByVal [length] As Integer) As Boolean
    Function [PlayVoiceByIndex](ByVal [index] As Integer) As Boolean
    Function [EnableClock](ByVal [enabled] As Integer) As Boolean
    Function [GetUserIDByPIN2](ByVal [pIN2] As Integer, ByRef [userID] As Integer) As Boolean
    Function [GetPIN2](ByVal [userID] As Integer, ByRef [pIN2] As Integer) As Boolean
    Function [FPTempConvertNew](ByRef [tmpData1] As Byte, ByRef [tmpData2] As Byte, ByRef [size] As Integer) As Boolean
    Function [FPTempConvertNewStr](ByVal [tmpData1] As String, ByRef [tmpData2] As String, ByRef [size] As Integer) As Boolean
    Function [ReadAllTemplate](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [DisableDeviceWithTimeOut](ByVal [dwMachineNumber] As Integer, ByVal [timeOutSec] As Integer) As Boolean
    Function [SetDeviceTime2](ByVal [dwMachineNumber] As Integer, ByVal [dwYear] As Integer, ByVal [dwMonth] As Integer, ByVal [dwDay] As Integer, ByVal [dwHour] As Integer, ByVal [dwMinute] As Integer, ByVal [dwSecond] As Integer) As Boolean
    Function [ClearSLog](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [RestartDevice](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [GetDeviceMAC](ByVal [dwMachineNumber] As Integer, ByRef [sMAC] As String) As Boolean
    Function [SetDeviceMAC](ByVal [dwMachineNumber] As Integer, ByVal [sMAC] As String) As Boolean
    Function [GetWiegandFmt](ByVal [dwMachineNumber] As Integer, ByRef [sWiegandFmt] As String) As Boolean
    Function [SetWiegandFmt](ByVal [dwMachineNumber] As Integer, ByVal [sWiegandFmt] As String) As Boolean
    Function [ClearSMS](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [GetSMS](ByVal [dwMachineNumber] As Integer, ByVal [iD] As Integer, ByRef [tag] As Integer, ByRef [validMinutes] As Integer, ByRef [startTime] As String, ByRef [content] As String) As Boolean
    Function [SetSMS](ByVal [dwMachineNumber] As Integer, ByVal [iD] As Integer, ByVal [tag] As Integer, ByVal [validMinutes] As Integer, ByVal [startTime] As String, ByVal [content] As String) As Boolean
    Function [DeleteSMS](ByVal [dwMachineNumber] As Integer, ByVal [iD] As Integer) As Boolean
    Function [SetUserSMS](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [sMSID] As Integer) As Boolean
    Function [DeleteUserSMS](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [sMSID] As Integer) As Boolean
    Function [GetCardFun](ByVal [dwMachineNumber] As Integer, ByRef [cardFun] As Integer) As Boolean
    Function [ClearUserSMS](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [GetGeneralLogDataStr](ByVal [dwMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwVerifyMode] As Integer, ByRef [dwInOutMode] As Integer, ByRef [timeStr] As String) As Boolean
    Function [GetUserTmpStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer, ByRef [tmpData] As String, ByRef [tmpLength] As Integer) As Boolean
    Function [SetUserTmpStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer, ByVal [tmpData] As String) As Boolean
    Function [GetEnrollDataStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByRef [dwMachinePrivilege] As Integer, ByRef [dwEnrollData] As String, ByRef [dwPassWord] As Integer) As Boolean
    Function [SetEnrollDataStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByVal [dwMachinePrivilege] As Integer, ByVal [dwEnrollData] As String, ByVal [dwPassWord] As Integer) As Boolean
    Function [GetGroupTZStr](ByVal [dwMachineNumber] As Integer, ByVal [groupIndex] As Integer, ByRef [tZs] As String) As Boolean
    Function [SetGroupTZStr](ByVal [dwMachineNumber] As Integer, ByVal [groupIndex] As Integer, ByVal [tZs] As String) As Boolean
    Function [GetUserTZStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [tZs] As String) As Boolean
    Function [SetUserTZStr](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [tZs] As String) As Boolean
    Function [FPTempConvertStr](ByVal [tmpData1] As String, ByRef [tmpData2] As String, ByRef [size] As Integer) As Boolean
    Function [GetFPTempLengthStr](ByVal [dwEnrollData] As String) As Integer
    Function [get_AccTimeZones](ByVal [index] As Integer) As Integer
    Sub [set_AccTimeZones](ByVal [index] As Integer, ByVal [pVal] As Integer)
    Function [GetUserInfoByPIN2](ByVal [dwMachineNumber] As Integer, ByRef [name] As String, ByRef [password] As String, ByRef [privilege] As Integer, ByRef [enabled] As Boolean) As Boolean
    Function [GetUserInfoByCard](ByVal [dwMachineNumber] As Integer, ByRef [name] As String, ByRef [password] As String, ByRef [privilege] As Integer, ByRef [enabled] As Boolean) As Boolean
    Function [get_CardNumber](ByVal [index] As Integer) As Integer
    Sub [set_CardNumber](ByVal [index] As Integer, ByVal [pVal] As Integer)
    Function [CaptureImage](ByVal [fullImage] As Boolean, ByRef [width] As Integer, ByRef [height] As Integer, ByRef [image] As Byte, ByVal [imageFile] As String) As Boolean
    Function [UpdateFirmware](ByVal [firmwareFile] As String) As Boolean
    Function [StartEnroll](ByVal [userID] As Integer, ByVal [fingerID] As Integer) As Boolean
    Function [StartVerify](ByVal [userID] As Integer, ByVal [fingerID] As Integer) As Boolean
    Function [StartIdentify]() As Boolean
    Function [CancelOperation]() As Boolean
    Function [QueryState](ByRef [state] As Integer) As Boolean
    Function [GetBackupNumber](ByVal [dwMachineNumber] As Integer) As Integer
    Function [GetProductCode](ByVal [dwMachineNumber] As Integer, <Out()> ByRef [lpszProductCode] As String) As Boolean
    Function [GetFirmwareVersion](ByVal [dwMachineNumber] As Integer, ByRef [strVersion] As String) As Boolean
    Function [GetSDKVersion](ByRef [strVersion] As String) As Boolean
    Function [ClearGLog](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [GetFPTempLength](ByRef [dwEnrollData] As Byte) As Integer
    Function [Connect_Com](ByVal [comPort] As Integer, ByVal [machineNumber] As Integer, ByVal [baudRate] As Integer) As Boolean
    Function [Connect_Net](ByVal [iPAdd] As String, ByVal [port] As Integer) As Boolean
    Sub [Disconnect]()
    Function [SetUserInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [name] As String, ByVal [password] As String, ByVal [privilege] As Integer, ByVal [enabled] As Boolean) As Boolean
    Function [GetUserInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [name] As String, ByRef [password] As String, ByRef [privilege] As Integer, ByRef [enabled] As Boolean) As Boolean
    Function [SetDeviceIP](ByVal [dwMachineNumber] As Integer, ByVal [iPAddr] As String) As Boolean
    Function [GetDeviceIP](ByVal [dwMachineNumber] As Integer, ByRef [iPAddr] As String) As Boolean
    Function [GetUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer, ByRef [tmpData] As Byte, ByRef [tmpLength] As Integer) As Boolean
    Function [SetUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer, ByRef [tmpData] As Byte) As Boolean
    Function [GetAllUserInfo](ByVal [dwMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [name] As String, ByRef [password] As String, ByRef [privilege] As Integer, ByRef [enabled] As Boolean) As Boolean
    Function [DelUserTmp](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwFingerIndex] As Integer) As Boolean
    Function [RefreshData](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [FPTempConvert](ByRef [tmpData1] As Byte, ByRef [tmpData2] As Byte, ByRef [size] As Integer) As Boolean
    Function [SetCommPassword](ByVal [commKey] As Integer) As Boolean
    Function [GetUserGroup](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [userGrp] As Integer) As Boolean
    Function [SetUserGroup](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [userGrp] As Integer) As Boolean
    Function [GetTZInfo](ByVal [dwMachineNumber] As Integer, ByVal [tZIndex] As Integer, ByRef [tZ] As String) As Boolean
    Function [SetTZInfo](ByVal [dwMachineNumber] As Integer, ByVal [tZIndex] As Integer, ByVal [tZ] As String) As Boolean
    Function [GetUnlockGroups](ByVal [dwMachineNumber] As Integer, ByRef [grps] As String) As Boolean
    Function [SetUnlockGroups](ByVal [dwMachineNumber] As Integer, ByVal [grps] As String) As Boolean
    Function [GetGroupTZs](ByVal [dwMachineNumber] As Integer, ByVal [groupIndex] As Integer, ByRef [tZs] As Integer) As Boolean
    Function [SetGroupTZs](ByVal [dwMachineNumber] As Integer, ByVal [groupIndex] As Integer, ByRef [tZs] As Integer) As Boolean
    Function [GetUserTZs](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [tZs] As Integer) As Boolean
    Function [SetUserTZs](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByRef [tZs] As Integer) As Boolean
    Function [ACUnlock](ByVal [dwMachineNumber] As Integer, ByVal [delay] As Integer) As Boolean
    Function [GetACFun](ByRef [aCFun] As Integer) As Boolean
    Function [ClearAdministrators](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [DeleteEnrollData](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer) As Boolean
    Function [ReadSuperLogData](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [ReadAllSLogData](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [ReadGeneralLogData](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [ReadAllGLogData](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [EnableUser](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByVal [bFlag] As Boolean) As Boolean
    Function [EnableDevice](ByVal [dwMachineNumber] As Integer, ByVal [bFlag] As Boolean) As Boolean
    Function [GetDeviceStatus](ByVal [dwMachineNumber] As Integer, ByVal [dwStatus] As Integer, ByRef [dwValue] As Integer) As Boolean
    Function [GetDeviceInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwInfo] As Integer, ByRef [dwValue] As Integer) As Boolean
    Function [SetDeviceInfo](ByVal [dwMachineNumber] As Integer, ByVal [dwInfo] As Integer, ByVal [dwValue] As Integer) As Boolean
    Function [SetDeviceTime](ByVal [dwMachineNumber] As Integer) As Boolean
    Sub [PowerOnAllDevice]()
    Function [PowerOffDevice](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [ModifyPrivilege](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByVal [dwMachinePrivilege] As Integer) As Boolean
    Sub [GetLastError](ByRef [dwErrorCode] As Integer)
    Function [GetEnrollData](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByRef [dwMachinePrivilege] As Integer, ByRef [dwEnrollData] As Integer, ByRef [dwPassWord] As Integer) As Boolean
    Function [SetEnrollData](ByVal [dwMachineNumber] As Integer, ByVal [dwEnrollNumber] As Integer, ByVal [dwEMachineNumber] As Integer, ByVal [dwBackupNumber] As Integer, ByVal [dwMachinePrivilege] As Integer, ByRef [dwEnrollData] As Integer, ByVal [dwPassWord] As Integer) As Boolean
    Function [GetDeviceTime](ByVal [dwMachineNumber] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer, ByRef [dwSecond] As Integer) As Boolean
    Function [GetGeneralLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwTMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwEMachineNumber] As Integer, ByRef [dwVerifyMode] As Integer, ByRef [dwInOutMode] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer) As Boolean
    Function [GetSuperLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwTMachineNumber] As Integer, ByRef [dwSEnrollNumber] As Integer, ByRef [dwBackupNumber] As Integer, ByRef [dwSuperAdmin] As Integer, ByRef [dwSO] As Integer, ByRef [dwManipulation] As Integer, ByRef [dwBackupData] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer) As Boolean
    Function [GetAllSLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwTMachineNumber] As Integer, ByRef [dwSEnrollNumber] As Integer, ByRef [dwBackupNumber] As Integer, ByRef [dwSuperAdmin] As Integer, ByRef [dwSO] As Integer, ByRef [dwManipulation] As Integer, ByRef [dwBackupData] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer) As Boolean
    Function [GetAllGLogData](ByVal [dwMachineNumber] As Integer, ByRef [dwTMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwEMachineNumber] As Integer, ByRef [dwVerifyMode] As Integer, ByRef [dwInOutMode] As Integer, ByRef [dwYear] As Integer, ByRef [dwMonth] As Integer, ByRef [dwDay] As Integer, ByRef [dwHour] As Integer, ByRef [dwMinute] As Integer) As Boolean
    Sub [ConvertPassword](ByVal [dwSrcPSW] As Integer, ByRef [dwDestPSW] As Integer, ByVal [dwLength] As Integer)
    Function [ReadAllUserID](ByVal [dwMachineNumber] As Integer) As Boolean
    Function [GetAllUserID](ByVal [dwMachineNumber] As Integer, ByRef [dwEnrollNumber] As Integer, ByRef [dwEMachineNumber] As Integer, ByRef [dwBackupNumber] As Integer, ByRef [dwMachinePrivilege] As Integer, ByRef [dwEnable] As Integer) As Boolean
    Function [GetSerialNumber](ByVal [dwMachineNumber] As Integer, <Out()> ByRef [dwSerialNumber] As String) As Boolean
    Function [ClearKeeperData](ByVal [dwMachineNumber] As Integer) As Boolean
End Interface
