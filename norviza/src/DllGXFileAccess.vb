''' <summary>
''' Wraps the native DllGXFileAccess library so VB code can read recorded data files through a
''' handle: DllGXFAOpenFile fills the handle, every getter takes it by value, and DllGXFACloseFile
''' takes it back by reference. Getters that return text have a private Declare taking IntPtr
''' buffers and a wrapper named after the native entry point. The wrapper allocates zero-filled
''' UTF-16 buffers sized by the DLLGXFA_CNUM_ constants, calls the native function and copies each
''' buffer into a String. Most getters without text are declared Friend and are called directly.
''' Every wrapper returns the native status unchanged, with codes from the DLLGXFA_ERR_ group, and
''' fills its ByRef outputs whether or not the call succeeded. The module-level fields share names
''' with those outputs and are visible across the assembly, but the wrappers write only their own
''' arguments, apart from dy_Filename.
''' </summary>
Module DLLGXFileAccess

	'エラーステータス
	Friend Const DLLGXFA_ERR_Success As Short = 0
	''' <summary>
	''' Status codes returned by the native functions and passed back unchanged by every wrapper;
	''' Success is 0, so any nonzero return is a failure of one of these kinds.
	''' </summary>
	Friend Const DLLGXFA_ERR_Open As Short = 1
	Friend Const DLLGXFA_ERR_Read As Short = 2
	Friend Const DLLGXFA_ERR_Seek As Short = 3
	Friend Const DLLGXFA_ERR_Version As Short = 4
	Friend Const DLLGXFA_ERR_NotReady As Short = 5
	Friend Const DLLGXFA_ERR_Index As Short = 6
	''' <summary>
	''' Unknown is the only negative code, so a test of ret &lt;&gt; DLLGXFA_ERR_Success catches it
	''' along with 1 to 6, while a test of ret &gt; 0 would miss it.
	''' </summary>
	Friend Const DLLGXFA_ERR_Unknown As Short = -1

	'データ文字列長
	Friend Const DLLGXFA_CNUM_ModeCode As Short = 24
	''' <summary>
	''' Each length counts UTF-16 characters, not bytes; AllocTextBuffer adds one more zero
	''' character, so FileHeader's 256 becomes a 257-character buffer of 514 bytes and ModeCode's 24
	''' becomes 25 characters, 50 bytes.
	''' </summary>
	Friend Const DLLGXFA_CNUM_FileHeader As Short = 256
	Friend Const DLLGXFA_CNUM_HardwareID As Short = 40
	Friend Const DLLGXFA_CNUM_UserName As Short = 32
	Friend Const DLLGXFA_CNUM_BatchName As Short = 48
	Friend Const DLLGXFA_CNUM_BatchComment As Short = 56
	Friend Const DLLGXFA_CNUM_BatchTitle As Short = 24
	Friend Const DLLGXFA_CNUM_BatchText As Short = 72
	Friend Const DLLGXFA_CNUM_Message As Short = 40
	Friend Const DLLGXFA_CNUM_GroupName As Short = 32
	Friend Const DLLGXFA_CNUM_ChannelName As Short = 24
	Friend Const DLLGXFA_CNUM_TagNo As Short = 24
	Friend Const DLLGXFA_CNUM_TagComment As Short = 40
	Friend Const DLLGXFA_CNUM_Unit As Short = 16
	Friend Const DLLGXFA_CNUM_DigitChLabel As Short = 16
	''' <summary>
	''' UserId and Password size the userID and userPW buffers of DllGXFAGetLoginUserInfoEx;
	''' UserName sizes every user-name buffer in the module, 32 characters each.
	''' </summary>
	Friend Const DLLGXFA_CNUM_UserId As Short = 32
	Friend Const DLLGXFA_CNUM_Password As Short = 32
	Friend Const DLLGXFA_CNUM_SigninTitle As Short = 24
	Friend Const DLLGXFA_CNUM_SigninComment As Short = 40
	''' <summary>
	''' SubLogDetail is as large as FileHeader, 256 characters plus the terminator, and
	''' DllGXFAGetSubLogInfo fills it one sub-entry per call.
	''' </summary>
	Friend Const DLLGXFA_CNUM_SubLogDetail As Short = 256

	'CRCステータス
	Friend Const DLLGXFA_CRCSTS_NoCheck As Short = -1
	''' <summary>
	''' crcStatus from DllGXFAGetCommonInfo takes these values; because NoCheck is -1, a nonzero
	''' value does not by itself mean Error.
	''' </summary>
	Friend Const DLLGXFA_CRCSTS_Normal As Short = 0
	Friend Const DLLGXFA_CRCSTS_Error As Short = 1

	'記録ファイルタイプ
	Friend Const DLLGXFA_FTYPE_Unknown As Short = 0
	Friend Const DLLGXFA_FTYPE_Display As Short = 1
	Friend Const DLLGXFA_FTYPE_Event As Short = 2

	'開始要因
	Friend Const DLLGXFA_SFACTOR_Unknown As Short = 0
	Friend Const DLLGXFA_SFACTOR_User As Short = 1
	Friend Const DLLGXFA_SFACTOR_Auto As Short = 2
	Friend Const DLLGXFA_SFACTOR_Power As Short = 3
	Friend Const DLLGXFA_SFACTOR_Trigger As Short = 4
	Friend Const DLLGXFA_SFACTOR_Running As Short = 5

	'停止要因
	Friend Const DLLGXFA_EFACTOR_Unknown As Short = 0
	''' <summary>
	''' Stop factors use the same numbers as start factors, 0 to 5 in the same order, so one lookup
	''' table can name both startFactor and endFactor from DllGXFAGetConnectInfo.
	''' </summary>
	Friend Const DLLGXFA_EFACTOR_User As Short = 1
	Friend Const DLLGXFA_EFACTOR_Auto As Short = 2
	Friend Const DLLGXFA_EFACTOR_Power As Short = 3
	Friend Const DLLGXFA_EFACTOR_Trigger As Short = 4
	Friend Const DLLGXFA_EFACTOR_Running As Short = 5

	'ユーザーアクション
	Friend Const DLLGXFA_ACTION_Unknown As Short = 0
	''' <summary>
	''' User-action codes run from 0 to 10 and are numbered differently from the DLLGXFA_LOGFACTOR_
	''' group: Key is 2 here but 1 there, and Web is 10 here but 9 there.
	''' </summary>
	Friend Const DLLGXFA_ACTION_Invalid As Short = 1
	Friend Const DLLGXFA_ACTION_Key As Short = 2
	Friend Const DLLGXFA_ACTION_Remote As Short = 3
	Friend Const DLLGXFA_ACTION_Comm As Short = 4
	Friend Const DLLGXFA_ACTION_Event As Short = 5
	Friend Const DLLGXFA_ACTION_System As Short = 6
	Friend Const DLLGXFA_ACTION_Serial As Short = 7
	Friend Const DLLGXFA_ACTION_User As Short = 8
	Friend Const DLLGXFA_ACTION_External As Short = 9
	Friend Const DLLGXFA_ACTION_Web As Short = 10

	'データステータス
	Friend Const DLLGXFA_DATASTS_Normal As Short = 0
	''' <summary>
	''' Normal is 0, so any nonzero data status marks a sample outside the normal state; the codes
	''' run from 0 to 10 without gaps.
	''' </summary>
	Friend Const DLLGXFA_DATASTS_PlusOver As Short = 1
	Friend Const DLLGXFA_DATASTS_MinusOver As Short = 2
	Friend Const DLLGXFA_DATASTS_Skip As Short = 3
	Friend Const DLLGXFA_DATASTS_Illegal As Short = 4
	Friend Const DLLGXFA_DATASTS_Error As Short = 5
	Friend Const DLLGXFA_DATASTS_Invalid As Short = 6
	Friend Const DLLGXFA_DATASTS_PlusBurnout As Short = 7
	Friend Const DLLGXFA_DATASTS_MinusBurnout As Short = 8
	Friend Const DLLGXFA_DATASTS_NaN As Short = 9
	Friend Const DLLGXFA_DATASTS_Nodata As Short = 10

	'Y軸タイプ
	Friend Const DLLGXFA_YTYPE_Unknown As Short = 0
	Friend Const DLLGXFA_YTYPE_Linear As Short = 1
	Friend Const DLLGXFA_YTYPE_Log As Short = 2

	'チャネルタイプ
	Friend Const DLLGXFA_CHTYPE_Unknown As Short = 0
	''' <summary>
	''' Channel kinds 1 to 3; DllGXFAGetChannelNumInfo reports a separate count for each under the
	''' matching names measNum, mathNum and commNum.
	''' </summary>
	Friend Const DLLGXFA_CHTYPE_Meas As Short = 1
	Friend Const DLLGXFA_CHTYPE_Math As Short = 2
	Friend Const DLLGXFA_CHTYPE_Comm As Short = 3

	'データタイプ
	Friend Const DLLGXFA_DATATYPE_Unknown As Short = 0
	''' <summary>
	''' Bool, Short and Long match by name the three sample readers DllGXFAGetBoolData,
	''' DllGXFAGetShortData and DllGXFAGetLongData.
	''' </summary>
	Friend Const DLLGXFA_DATATYPE_Bool As Short = 1
	Friend Const DLLGXFA_DATATYPE_Short As Short = 2
	Friend Const DLLGXFA_DATATYPE_Long As Short = 3

	'尺度タイプ
	Friend Const DLLGXFA_SCALEFMT_Linear As Short = 0
	''' <summary>
	''' DllGXFAGetChannelInfo returns both ranges whatever scaleFmt is: linearMin and linearMax as
	''' Doubles, and logMin and logMax as Integers.
	''' </summary>
	Friend Const DLLGXFA_SCALEFMT_LogDirect As Short = 1

	'アラームステータス
	Friend Const DLLGXFA_ALMSTS_On As Short = 0
	''' <summary>
	''' On is 0 and Off is 1, the reverse of a Boolean reading, so an alarm status cannot be treated
	''' as a True/False flag.
	''' </summary>
	Friend Const DLLGXFA_ALMSTS_Off As Short = 1
	Friend Const DLLGXFA_ALMSTS_Ack As Short = 2

	'アラームレベル
	Friend Const DLLGXFA_ALMLEVEL_01 As Short = 1
	Friend Const DLLGXFA_ALMLEVEL_02 As Short = 2
	Friend Const DLLGXFA_ALMLEVEL_03 As Short = 4
	Friend Const DLLGXFA_ALMLEVEL_04 As Short = 8
	''' <summary>
	''' All is 1 Or 2 Or 4 Or 8 = 15: each level is a single bit, so levels combine with Or and are
	''' tested with And.
	''' </summary>
	Friend Const DLLGXFA_ALMLEVEL_All As Short = 15

	'アラームタイプ
	Friend Const DLLGXFA_ALMTYPE_Off As Short = 0
	''' <summary>
	''' Off is 0 and the eight kinds come in High/Low pairs, with an odd value for each High kind
	''' and the next even value for its Low kind.
	''' </summary>
	Friend Const DLLGXFA_ALMTYPE_High As Short = 1
	Friend Const DLLGXFA_ALMTYPE_Low As Short = 2
	Friend Const DLLGXFA_ALMTYPE_RateHigh As Short = 3
	Friend Const DLLGXFA_ALMTYPE_RateLow As Short = 4
	Friend Const DLLGXFA_ALMTYPE_DelayHigh As Short = 5
	Friend Const DLLGXFA_ALMTYPE_DelayLow As Short = 6
	Friend Const DLLGXFA_ALMTYPE_DiffHigh As Short = 7
	Friend Const DLLGXFA_ALMTYPE_DiffLow As Short = 8

	'画像ファイルフォーマット
	Friend Const DLLGXFA_IMGFMT_Png As Short = 0
	Friend Const DLLGXFA_IMGFMT_Jpg As Short = 1
	Friend Const DLLGXFA_IMGFMT_Bmp As Short = 2

	'ログインモード
	Friend Const DLLGXFA_LOGINMODE_None As Short = 0
	Friend Const DLLGXFA_LOGINMODE_Key As Short = 1
	Friend Const DLLGXFA_LOGINMODE_Com As Short = 2
	Friend Const DLLGXFA_LOGINMODE_Web As Short = 3
	Friend Const DLLGXFA_LOGINMODE_KeyCom As Short = 4

	'署名時認証
	Friend Const DLLGXFA_SIGNINAUTH_Invalid As Short = -1
	''' <summary>
	''' Invalid is -1 and Off is 0, so only a positive value names an authentication level.
	''' </summary>
	Friend Const DLLGXFA_SIGNINAUTH_Off As Short = 0
	Friend Const DLLGXFA_SIGNINAUTH_Level1 As Short = 1
	Friend Const DLLGXFA_SIGNINAUTH_Level2 As Short = 2
	Friend Const DLLGXFA_SIGNINAUTH_Level3 As Short = 3
	Friend Const DLLGXFA_SIGNINAUTH_All As Short = 7

	'アカウントステータス
	Friend Const DLLGXFA_ACCOUNTSTS_Disabled As Short = 0
	Friend Const DLLGXFA_ACCOUNTSTS_Active As Short = 1

	'署名ユーザーレベル
	Friend Const DLLGXFA_ACCOUNTLEVEL_Invalid As Short = -1
	Friend Const DLLGXFA_ACCOUNTLEVEL_Normal As Short = 0
	Friend Const DLLGXFA_ACCOUNTLEVEL_Admin As Short = 1

	'署名ステータス
	Friend Const DLLGXFA_SIGNINSTS_None As Short = -1
	''' <summary>
	''' None is -1, Pass 0 and Fail 1, so a signinSts of 0 is the success value, not an empty one.
	''' </summary>
	Friend Const DLLGXFA_SIGNINSTS_Pass As Short = 0
	Friend Const DLLGXFA_SIGNINSTS_Fail As Short = 1

	'ログ更新要因
	Friend Const DLLGXFA_LOGFACTOR_None As Short = 0
	''' <summary>
	''' PCSoft, 8, has no counterpart in the DLLGXFA_ACTION_ group, and None here takes the value
	''' that the action group gives to Unknown.
	''' </summary>
	Friend Const DLLGXFA_LOGFACTOR_Key As Short = 1
	Friend Const DLLGXFA_LOGFACTOR_Remote As Short = 2
	Friend Const DLLGXFA_LOGFACTOR_Com As Short = 3
	Friend Const DLLGXFA_LOGFACTOR_Event As Short = 4
	Friend Const DLLGXFA_LOGFACTOR_System As Short = 5
	Friend Const DLLGXFA_LOGFACTOR_Serial As Short = 6
	Friend Const DLLGXFA_LOGFACTOR_External As Short = 7
	Friend Const DLLGXFA_LOGFACTOR_PCSoft As Short = 8
	Friend Const DLLGXFA_LOGFACTOR_Web As Short = 9

	'イベント種別
	Friend Const DLLGXFA_LOGEXEC_PowerOn As Short = 0
	''' <summary>
	''' Event kinds run without gaps from PowerOn at 0 to RefSLMP at 80, so a 0-based array of 81
	''' names can be indexed directly by the value.
	''' </summary>
	Friend Const DLLGXFA_LOGEXEC_PowerOff As Short = 1
	Friend Const DLLGXFA_LOGEXEC_Login As Short = 2
	Friend Const DLLGXFA_LOGEXEC_Logout As Short = 3
	Friend Const DLLGXFA_LOGEXEC_NewTime As Short = 4
	Friend Const DLLGXFA_LOGEXEC_TimeChange As Short = 5
	Friend Const DLLGXFA_LOGEXEC_SNTPTimeChange As Short = 6
	Friend Const DLLGXFA_LOGEXEC_DSTStart As Short = 7
	Friend Const DLLGXFA_LOGEXEC_DSTEnd As Short = 8
	Friend Const DLLGXFA_LOGEXEC_TimeChangeStart As Short = 9
	Friend Const DLLGXFA_LOGEXEC_TimeChangeEnd As Short = 10
	Friend Const DLLGXFA_LOGEXEC_Error As Short = 11
	Friend Const DLLGXFA_LOGEXEC_ADCorrect As Short = 12
	Friend Const DLLGXFA_LOGEXEC_DisableUser As Short = 13
	Friend Const DLLGXFA_LOGEXEC_MoveMode As Short = 14
	Friend Const DLLGXFA_LOGEXEC_ChangePassword As Short = 15
	Friend Const DLLGXFA_LOGEXEC_IllegalAccessAck As Short = 16
	Friend Const DLLGXFA_LOGEXEC_AlarmAck As Short = 17
	Friend Const DLLGXFA_LOGEXEC_WriteMessage As Short = 18
	Friend Const DLLGXFA_LOGEXEC_RecordStart As Short = 19
	Friend Const DLLGXFA_LOGEXEC_RecordStop As Short = 20
	Friend Const DLLGXFA_LOGEXEC_ManualSample As Short = 21
	Friend Const DLLGXFA_LOGEXEC_MathStart As Short = 22
	Friend Const DLLGXFA_LOGEXEC_MathStop As Short = 23
	Friend Const DLLGXFA_LOGEXEC_MathReset As Short = 24
	Friend Const DLLGXFA_LOGEXEC_MathMissAck As Short = 25
	Friend Const DLLGXFA_LOGEXEC_MailStart As Short = 26
	Friend Const DLLGXFA_LOGEXEC_MailStop As Short = 27
	Friend Const DLLGXFA_LOGEXEC_ModbusManReset As Short = 28
	Friend Const DLLGXFA_LOGEXEC_SaveDispData As Short = 29
	Friend Const DLLGXFA_LOGEXEC_SaveEventData As Short = 30
	Friend Const DLLGXFA_LOGEXEC_SaveManualData As Short = 31
	Friend Const DLLGXFA_LOGEXEC_SnapShot As Short = 32
	Friend Const DLLGXFA_LOGEXEC_SetBatchNo As Short = 33
	Friend Const DLLGXFA_LOGEXEC_SetLotNo As Short = 34
	Friend Const DLLGXFA_LOGEXEC_SetBatchTextField As Short = 35
	Friend Const DLLGXFA_LOGEXEC_ExchangeDispRate As Short = 36
	Friend Const DLLGXFA_LOGEXEC_TimerReset As Short = 37
	Friend Const DLLGXFA_LOGEXEC_MatchTimerReset As Short = 38
	Friend Const DLLGXFA_LOGEXEC_WriteCommCh As Short = 39
	Friend Const DLLGXFA_LOGEXEC_WriteDOCh As Short = 40
	Friend Const DLLGXFA_LOGEXEC_WriteSWCh As Short = 41
	Friend Const DLLGXFA_LOGEXEC_SaveConf As Short = 42
	Friend Const DLLGXFA_LOGEXEC_LoadConf As Short = 43
	Friend Const DLLGXFA_LOGEXEC_GenerateKey As Short = 44
	Friend Const DLLGXFA_LOGEXEC_InstallCertification As Short = 45
	Friend Const DLLGXFA_LOGEXEC_CreateCertification As Short = 46
	Friend Const DLLGXFA_LOGEXEC_AdjustTouchPanel As Short = 47
	Friend Const DLLGXFA_LOGEXEC_Initialize As Short = 48
	Friend Const DLLGXFA_LOGEXEC_ChangeSetting As Short = 49
	Friend Const DLLGXFA_LOGEXEC_ChangeAlarmSetting As Short = 50
	Friend Const DLLGXFA_LOGEXEC_ChangeAlarmDelay As Short = 51
	Friend Const DLLGXFA_LOGEXEC_CCMODEPNTSET As Short = 52
	Friend Const DLLGXFA_LOGEXEC_CCVALUESET As Short = 53
	Friend Const DLLGXFA_LOGEXEC_ChangeDirectory As Short = 54
	Friend Const DLLGXFA_LOGEXEC_ChangeMailToAddr As Short = 55
	Friend Const DLLGXFA_LOGEXEC_ChangeUserLogin As Short = 56
	Friend Const DLLGXFA_LOGEXEC_ModuleUpdate As Short = 57
	Friend Const DLLGXFA_LOGEXEC_ModuleCutting As Short = 58
	Friend Const DLLGXFA_LOGEXEC_ModuleInstall As Short = 59
	Friend Const DLLGXFA_LOGEXEC_ModuleInfo As Short = 60
	Friend Const DLLGXFA_LOGEXEC_ModuleActivate As Short = 61
	Friend Const DLLGXFA_LOGEXEC_Reconstruction As Short = 62
	Friend Const DLLGXFA_LOGEXEC_Signin As Short = 63
	Friend Const DLLGXFA_LOGEXEC_Update As Short = 64
	Friend Const DLLGXFA_LOGEXEC_ChangeMailFromAddr As Short = 65
	Friend Const DLLGXFA_LOGEXEC_ChangeTitle As Short = 66
	Friend Const DLLGXFA_LOGEXEC_LockHardwareKey As Short = 67
	Friend Const DLLGXFA_LOGEXEC_UnlockHardwareKey As Short = 68
	Friend Const DLLGXFA_LOGEXEC_BluetoothOn As Short = 69
	Friend Const DLLGXFA_LOGEXEC_BluetoothOff As Short = 70
	Friend Const DLLGXFA_LOGEXEC_ClearBTCnctList As Short = 71
	Friend Const DLLGXFA_LOGEXEC_FixedIPAddrMode As Short = 72
	Friend Const DLLGXFA_LOGEXEC_SaveManual As Short = 73
	Friend Const DLLGXFA_LOGEXEC_TimerResetR3 As Short = 74
	Friend Const DLLGXFA_LOGEXEC_MTimerResetR3 As Short = 75
	Friend Const DLLGXFA_LOGEXEC_MultiBatch As Short = 76
	Friend Const DLLGXFA_LOGEXEC_Expiration As Short = 77
	Friend Const DLLGXFA_LOGEXEC_SetSchedule As Short = 78
	Friend Const DLLGXFA_LOGEXEC_SetFactor As Short = 79
	Friend Const DLLGXFA_LOGEXEC_RefSLMP As Short = 80
	'プロセスタイプ
	Friend Const DLLGXFA_PROCTYPE_None As Short = 0
	''' <summary>
	''' Values for the procType output of DllGXFAGetProcessType, matched by name.
	''' </summary>
	Friend Const DLLGXFA_PROCTYPE_Batch As Short = 1
	Friend Const DLLGXFA_PROCTYPE_Continuous As Short = 2

	''' <summary>
	''' Calibration modes, with 0 for Off and 1 to 3 for the active modes; they match by name the
	''' calibMode output of DllGXFAGetChannelCalibInfo and its Ex form.
	''' </summary>
	Friend Const DLLGXFA_CALIBMODE_Off As Short = 0
	Friend Const DLLGXFA_CALIBMODE_Approximation As Short = 1
	Friend Const DLLGXFA_CALIBMODE_Bias As Short = 2
	Friend Const DLLGXFA_CALIBMODE_CorrectFactor As Short = 3

	Friend Const DLLGXFA_MSIZE_GUID As Integer = 16

	''' <summary>
	''' VB array bounds are upper bounds, so guid and fileguid each have 17 elements, 0 to 16;
	''' GetConnectInfo takes recordGuid and fileGuid as ByRef Byte, so passing an element such as
	''' guid(0) hands the native call that element's address.
	''' </summary>
	Friend guid(DLLGXFA_MSIZE_GUID) As Byte
	Friend fileguid(DLLGXFA_MSIZE_GUID) As Byte

	''' <summary>
	''' Pre-filled with spaces to the matching DLLGXFA_CNUM_ length, e.g. 24 spaces for modeCode.
	''' The wrappers assign a fresh String to their ByRef argument, so when one of these fields is
	''' passed in, its padding is replaced by the text up to the first zero character.
	''' </summary>
	Friend modeCode As String = Space(DLLGXFA_CNUM_ModeCode)
	Friend fileHeader As String = Space(DLLGXFA_CNUM_FileHeader)
	Friend hardwareID As String = Space(DLLGXFA_CNUM_HardwareID)
	Friend startUser As String = Space(DLLGXFA_CNUM_UserName)
	Friend stopUser As String = Space(DLLGXFA_CNUM_UserName)
	Friend batchName As String = Space(DLLGXFA_CNUM_BatchName)
	Friend batchUser As String = Space(DLLGXFA_CNUM_UserName)
	Friend batchComment As String = Space(DLLGXFA_CNUM_BatchComment)
	Friend batchTitle As String = Space(DLLGXFA_CNUM_BatchTitle)
	Friend batchText As String = Space(DLLGXFA_CNUM_BatchText)
	Friend messageUser As String = Space(DLLGXFA_CNUM_UserName)
	Friend message As String = Space(DLLGXFA_CNUM_Message)
	Friend groupName As String = Space(DLLGXFA_CNUM_GroupName)
	Friend channelName As String = Space(DLLGXFA_CNUM_ChannelName)
	Friend tagNo As String = Space(DLLGXFA_CNUM_TagNo)
	Friend tagComment As String = Space(DLLGXFA_CNUM_TagComment)
	Friend unit As String = Space(DLLGXFA_CNUM_Unit)
	''' <summary>
	''' VB names ignore case, so inside DllGXFAGetChannelInfo the parameters low and high hide these
	''' fields; the same holds wherever a field shares a parameter's name.
	''' </summary>
	Friend low As String = Space(DLLGXFA_CNUM_DigitChLabel)
	Friend high As String = Space(DLLGXFA_CNUM_DigitChLabel)

	''' <summary>
	''' The numeric fields are named after the ByRef outputs of the functions below. Nothing in this
	''' module assigns them, so they keep their default zero until a caller passes them as
	''' arguments.
	''' </summary>
	Friend handle_Renamed As Integer
	Friend crcStatus As Integer
	Friend gxTimeZone As Integer
	Friend scanInterval As Integer
	Friend dataNum As Integer
	Friend dstFlag As Integer
	Friend logDigit As Integer
	Friend trigIdx As Integer
	Friend trigTimeSec As GXFATime64
	Friend trigTimeMsec As Integer
	Friend fileSerial As Integer
	Friend fileType As Integer
	Friend timeChangeFlag As Integer
	Friend startSerial As GXFAInt64
	Friend startTimeSec As GXFATime64
	Friend startTimeMsec As Integer
	Friend startFactor As Integer
	Friend endSerial As GXFAInt64
	Friend endTimeSec As GXFATime64
	Friend endTimeMsec As Integer
	Friend endFactor As Integer
	Friend mathNum As Integer
	Friend measNum As Integer
	Friend commNum As Integer
	Friend startAction As Integer
	Friend stopAction As Integer
	Friend lotNo As Integer
	Friend batchUsedFlag As Integer
	Friend lotNoDigit As Integer
	Friend batchCommentNum As Integer
	Friend batchTimeSec As GXFATime64
	Friend batchTimeMsec As Integer
	Friend batchTextNum As Integer
	Friend dataIndex As Integer
	Friend msgNo As Integer
	Friend messageNum As Integer
	Friend msgSerial As Integer
	Friend action As Integer
	Friend sizeH As Short
	Friend format_Renamed As Short
	Friend height_Renamed As Short
	Friend sizeW As Short
	Friend dispRate As Integer
	Friend leftDataIdx As GXFAInt64
	Friend rightDataIdx As GXFAInt64
	Friend msgGroupID As GXFAInt64
	Friend actTimeSec As GXFATime64
	Friend dataTimeSec As GXFATime64
	Friend actTimeMsec As Integer
	Friend dataTimeMsec As Integer
	Friend grpNo As Integer
	Friend groupNum As Integer
	Friend grpValidFlag As Integer
	Friend chNumInGrp As Integer
	Friend zoneMin As Integer
	Friend chIdxInFile As Integer
	Friend chShow As Integer
	Friend zoneMax As Integer
	Friend chMin As Double
	Friend chMax As Double
	Friend tripShow02 As Integer
	Friend tripShow01 As Integer
	Friend tripColor01 As Integer
	Friend tripColor02 As Integer
	Friend tripValue01 As Double
	Friend tripValue02 As Double
	Friend tripShow04 As Integer
	Friend tripShow03 As Integer
	Friend tripColor03 As Integer
	Friend tripColor04 As Integer
	Friend tripValue03 As Double
	Friend tripValue04 As Double
	Friend yAxisShow As Integer
	Friend chColor As Integer
	Friend yAxisType As Integer
	Friend deciPos As Integer
	Friend chType As Integer
	Friend dataType As Integer
	Friend scaleFmt As Integer
	Friend linearMin As Double
	Friend linearMax As Double
	Friend logMin As Integer
	Friend logMax As Integer
	Friend num As Integer
	Friend realNum As Integer
	Friend alarmNum As Integer
	Friend imageNum As Integer
	Friend level As Integer
	Friend alarmChIdx As Integer
	Friend alarmSerial As Integer
	Friend alarmStatus As Integer
	Friend alarmType As Integer
	Friend alarmTimeSec As GXFATime64
	Friend alarmTimeMsec As Integer
	Friend signSize As Integer

	Friend size_Renamed As Integer
	''' <summary>
	''' Because VB names ignore case, the handle parameter of every function in this module hides
	''' this field, and inside those functions handle always means the argument.
	''' </summary>
	Friend Handle As Integer
	Friend gxcolor As Integer
	''' <summary>
	''' name is an Integer, while the name parameters of DllGXFAGetGroupInfo and
	''' DllGXFAGetChannelInfo are Strings; those parameters hide this field inside the two wrappers.
	''' </summary>
	Friend name As Integer

	''' <summary>
	''' An upper bound of 10 gives each array 11 elements, indexes 0 to 10.
	''' </summary>
	Friend boolData(10) As Boolean
	Friend shortData(10) As Short
	Friend longData(10) As Integer
	Friend status(10) As Integer
	Friend alarm(10) As Byte
	Friend image(10) As Byte
	Friend Long_trigTimeSec As Integer

	''' <summary>
	''' Two 32-bit Integers, 8 bytes in declaration order, low then high, since a VB Structure is
	''' laid out sequentially; passed ByRef, the native call receives one 8-byte block and fills
	''' both halves.
	''' </summary>
	Structure GXFAInt64
		Dim low As Integer
		Dim high As Integer
	End Structure

	'GXFA時刻構造体
	Structure GXFATime64
		''' <summary>
		''' Same 8-byte low/high layout as GXFAInt64, but a distinct type, so a time cannot be
		''' passed where a declaration expects a serial or index, or the other way round.
		''' </summary>
		Dim low As Integer
		Dim high As Integer
	End Structure

	'GUID構造体
	Structure _GUID
		Dim Data1 As UInteger
		Dim Data2 As UShort
		Dim Data3 As UShort
		Dim Data4 As Char
	End Structure

	'ファイルオープン
	Private Declare Function OpenFile Lib "DllGXFileAccess" Alias "DllGXFAOpenFile" (ByVal path As IntPtr, ByRef handle As Integer) As Integer

	''' <summary>
	''' The two text outputs are IntPtr buffers allocated by the wrapper DllGXFAGetCommonInfo, and
	''' the numeric outputs go straight through ByRef. These Declare statements set no CharSet, but
	''' default Ansi marshaling applies only to String parameters and there are none, so
	''' AllocTextBuffer and PtrToStringUni alone fix the text encoding.
	''' </summary>
	Private Declare Function GetCommonInfo Lib "DllGXFileAccess" Alias "DllGXFAGetCommonInfo" (ByVal handle As Integer, ByVal modeCode As IntPtr, ByVal fileHeader As IntPtr, ByRef dataNum As Integer, ByRef scanInterval As Integer, ByRef dstFlag As Integer, ByRef gxTimeZone As Integer, ByRef logDigit As Integer, ByRef crcStatus As Integer, ByRef trigIdx As Integer, ByRef trigTimeSec As GXFATime64, ByRef trigTimeMsec As Integer) As Integer

	''' <summary>
	''' Declared Friend, unlike the other text-returning declarations, so code elsewhere in the
	''' assembly can call it with its own hardwareID buffer; the wrapper supplies
	''' DLLGXFA_CNUM_HardwareID characters plus a terminator, and a caller-made buffer of that size
	''' matches it.
	''' </summary>
	Friend Declare Function GetConnectInfo Lib "DllGXFileAccess" Alias "DllGXFAGetConnectInfo" (ByVal handle As Integer, ByRef fileSerial As Integer, ByRef fileType As Integer, ByRef recordGuid As Byte, ByRef fileGuid As Byte, ByVal hardwareID As IntPtr, ByRef timeChangeFlag As Integer, ByRef startSerial As GXFAInt64, ByRef endSerial As GXFAInt64, ByRef startTimeSec As GXFATime64, ByRef startTimeMsec As Integer, ByRef endTimeSec As GXFATime64, ByRef endTimeMsec As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer) As Integer

	Private Declare Function GetUserActionInfo Lib "DllGXFileAccess" Alias "DllGXFAGetUserActionInfo" (ByVal handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As IntPtr, ByVal stopUser As IntPtr) As Integer

	Private Declare Function GetBatchInfo Lib "DllGXFileAccess" Alias "DllGXFAGetBatchInfo" (ByVal handle As Integer, ByRef usedFlag As Integer, ByVal batchName As IntPtr, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer

	''' <summary>
	''' index selects one comment; the number of comments comes from DllGXFAGetBatchCommentNum,
	''' which shares the name.
	''' </summary>
	Private Declare Function GetBatchComment Lib "DllGXFileAccess" Alias "DllGXFAGetBatchComment" (ByVal handle As Integer, ByVal index As Integer, ByRef batchTimeSec As GXFATime64, ByRef batchTimeMsec As Integer, ByVal user As IntPtr, ByVal comment As IntPtr) As Integer

	Private Declare Function GetBatchText Lib "DllGXFileAccess" Alias "DllGXFAGetBatchText" (ByVal handle As Integer, ByVal index As Integer, ByVal title As IntPtr, ByVal text As IntPtr) As Integer

	''' <summary>
	''' Two timestamps come back, an action time and a data time, each split into a GXFATime64
	''' seconds part and a separate Integer for milliseconds.
	''' </summary>
	Private Declare Function GetMessageInfo Lib "DllGXFileAccess" Alias "DllGXFAGetMessageInfo" (ByVal handle As Integer, ByVal index As Integer, ByRef no As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef action As Integer, ByRef groupID As GXFAInt64, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer, ByRef dataTimeSec As GXFATime64, ByRef dataTimeMsec As Integer, ByVal userName As IntPtr, ByVal text As IntPtr) As Integer

	Private Declare Function GetGroupInfo Lib "DllGXFileAccess" Alias "DllGXFAGetGroupInfo" (ByVal handle As Integer, ByVal index As Integer, ByRef validFlag As Integer, ByRef no As Integer, ByRef channelNum As Integer, ByVal name As IntPtr) As Integer

	Private Declare Function GetChannelInfo Lib "DllGXFileAccess" Alias "DllGXFAGetChannelInfo" (ByVal handle As Integer, ByVal index As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByRef deciPos As Integer, ByRef scaleFmt As Integer, ByRef linearMin As Double, ByRef linearMax As Double, ByRef logMin As Integer, ByRef logMax As Integer, ByRef gxcolor As Integer, ByVal name As IntPtr, ByVal tagNo As IntPtr, ByVal tagComment As IntPtr, ByVal unit As IntPtr, ByVal low As IntPtr, ByVal high As IntPtr) As Integer

	''' <summary>
	''' signSize and size share their names with the size argument of DllGXFAGetSignImage and
	''' DllGXFAGetImage; format, height, sizeH and sizeW are ByRef Integer here.
	''' </summary>
	Private Declare Function GetImageInfo Lib "DllGXFileAccess" Alias "DllGXFAGetImageInfo" (ByVal handle As Integer, ByVal index As Integer, ByRef no As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef action As Integer, ByRef format As Integer, ByRef height As Integer, ByRef dispRate As Integer, ByRef sizeH As Integer, ByRef sizeW As Integer, ByRef leftDataIdx As GXFAInt64, ByRef rightDataIdx As GXFAInt64, ByRef signSize As Integer, ByRef size As Integer, ByRef groupID As GXFAInt64, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer, ByRef dataTimeSec As GXFATime64, ByRef dataTimeMsec As Integer, ByVal userName As IntPtr) As Integer

	Private Declare Function GetLoginUserInfo Lib "DllGXFileAccess" Alias "DllGXFAGetLoginUserInfo" (ByVal handle As Integer, ByVal index As Integer, ByRef loginMode As Integer, ByRef signinAuth As Integer, ByVal userName As IntPtr, ByRef accountSts As Integer, ByRef accountLevel As Integer) As Integer

	''' <summary>
	''' The extended entry point: GetLoginUserInfo's arguments and three more after accountLevel.
	''' </summary>
	Private Declare Function GetLoginUserInfoEx Lib "DllGXFileAccess" Alias "DllGXFAGetLoginUserInfoEx" (ByVal handle As Integer, ByVal index As Integer, ByRef loginMode As Integer, ByRef signinAuth As Integer, ByVal userName As IntPtr, ByRef accountSts As Integer, ByRef accountLevel As Integer, ByVal userID As IntPtr, ByVal userPW As IntPtr, ByRef pwdStatus As Integer) As Integer

	''' <summary>
	''' GetSubLogInfo and GetLogInfo use the same index, and the signature getter follows the same
	''' pattern: one index selects the entry, and its text outputs are two IntPtr buffers.
	''' </summary>
	Private Declare Function GetSignatureInfo Lib "DllGXFileAccess" Alias "DllGXFAGetSignatureInfo" (ByVal handle As Integer, ByVal index As Integer, ByRef signinSts As Integer, ByVal userName As IntPtr, ByVal comment As IntPtr, ByRef signinTimeSec As GXFATime64, ByRef signinTimeMsec As Integer) As Integer

	''' <summary>
	''' subLogNum is a count for one log entry, and GetSubLogInfo takes the same index plus a
	''' subIndex to reach each sub-entry.
	''' </summary>
	Private Declare Function GetLogInfo Lib "DllGXFileAccess" Alias "DllGXFAGetLogInfo" (ByVal handle As Integer, ByVal index As Integer, ByRef logSerial As Integer, ByRef logTimeSec As GXFATime64, ByRef logTimeMsec As Integer, ByRef factor As Integer, ByRef action As Integer, ByVal userName As IntPtr, ByRef subLogNum As Integer) As Integer

	Private Declare Function GetSubLogInfo Lib "DllGXFileAccess" Alias "DllGXFAGetSubLogInfo" (ByVal handle As Integer, ByVal index As Integer, ByVal subIndex As Integer, ByVal subDetail As IntPtr) As Integer

	''' <summary>
	''' handle is ByRef, so the native side can write back to the caller's variable. Apart from the
	''' open call, this is the only function that takes the handle by reference.
	''' </summary>
	Friend Declare Sub DllGXFACloseFile Lib "DllGXFileAccess" (ByRef handle As Integer)

	''' <summary>
	''' All three channel counts come back in one call, in the order meas, math, comm, unlike the
	''' separate Num functions for other collections.
	''' </summary>
	Friend Declare Function DllGXFAGetChannelNumInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef measNum As Integer, ByRef mathNum As Integer, ByRef commNum As Integer) As Integer

	Friend Declare Function DllGXFAGetBatchCommentNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer

	Friend Declare Function DllGXFAGetBatchTextNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer

	''' <summary>
	''' The sample readers take chIdx, a starting data index and a requested count by value. Each
	''' output buffer is described only by one ByRef Integer, its first element, and realNum comes
	''' back as a separate count.
	''' </summary>
	Friend Declare Function DllGXFAGetBoolData Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginDataIdx As Integer, ByVal dataNum As Integer, ByRef data As Integer, ByRef realNum As Integer) As Integer

	Friend Declare Function DllGXFAGetShortData Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginDataIdx As Integer, ByVal dataNum As Integer, ByRef data As Integer, ByRef realNum As Integer) As Integer

	Friend Declare Function DllGXFAGetLongData Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginDataIdx As Integer, ByVal dataNum As Integer, ByRef data As Integer, ByRef realNum As Integer) As Integer

	''' <summary>
	''' Same shape as the data readers, with statusNum as the requested count.
	''' </summary>
	Friend Declare Function DllGXFAGetStatus Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginStatusIdx As Integer, ByVal statusNum As Integer, ByRef status As Integer, ByRef realNum As Integer) As Integer

	Friend Declare Function DllGXFAGetMessageNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer

	Friend Declare Function DllGXFAGetGroupNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer

	''' <summary>
	''' Addressed by a group index and a channel index within that group; chIdxInFile comes back as
	''' the channel's index across the whole file. Every display setting is a separate ByRef output,
	''' including the four numbered trip sets.
	''' </summary>
	Friend Declare Function DllGXFAGetGroupChInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal groupIdx As Integer, ByVal chIdxInGrp As Integer, ByRef chIdxInFile As Integer, ByRef show As Integer, ByRef min As Double, ByRef max As Double, ByRef zoneMin As Integer, ByRef zoneMax As Integer, ByRef tripShow01 As Integer, ByRef tripColor01 As Integer, ByRef tripValue01 As Double, ByRef tripShow02 As Integer, ByRef tripColor02 As Integer, ByRef tripValue02 As Double, ByRef tripShow03 As Integer, ByRef tripColor03 As Integer, ByRef tripValue03 As Double, ByRef tripShow04 As Integer, ByRef tripColor04 As Integer, ByRef tripValue04 As Double, ByRef chColor As Integer, ByRef yAxisShow As Integer, ByRef yAxisType As Integer) As Integer

	Friend Declare Function DllGXFAGetAlarmNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer

	Friend Declare Function DllGXFAGetAlarmInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByRef serial As Integer, ByRef chIdx As Integer, ByRef status As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef dataIndex As Integer, ByRef alarmTimeSec As GXFATime64, ByRef alarmTimeMsec As Integer) As Integer

	''' <summary>
	''' Same shape as the sample readers, but the output is one ByRef Byte.
	''' </summary>
	Friend Declare Function DllGXFAGetAlarmData Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginAlarmIdx As Integer, ByVal alarmNum As Integer, ByRef alarm As Byte, ByRef realNum As Integer) As Integer

	Friend Declare Function DllGXFAGetImageNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer

	''' <summary>
	''' size is passed by value and data is one ByRef Byte, so the byte buffer reaches the native
	''' side only as its first element plus that size.
	''' </summary>
	Friend Declare Function DllGXFAGetSignImage Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByVal size As Integer, ByRef data As Byte) As Integer

	Friend Declare Function DllGXFAGetImage Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByVal size As Integer, ByRef data As Byte) As Integer

	Friend Declare Function DllGXFAGetLoginUserNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer

	Friend Declare Function DllGXFAGetSignatureNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer

	Friend Declare Function DllGXFAGetLogNum Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef num As Integer) As Integer

	Friend Declare Function DllGXFAGetProcessType Lib "DllGXFileAccess" (ByVal handle As Integer, ByRef procType As Integer) As Integer

	Friend Declare Function DllGXFAGetChannelCalibInfo Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByRef calibMode As Integer, ByRef calibPointNum As Integer) As Integer

	Friend Declare Function DllGXFAGetChannelCalibValue Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal calibPtIdx As Integer, ByRef inputCalibValue As Integer, ByRef outputCalibValue As Integer) As Integer
	''' <summary>
	''' Times come back as two parallel outputs, one ByRef GXFATime64 for seconds and one ByRef
	''' Integer for milliseconds, plus validDataNum.
	''' </summary>
	Friend Declare Function DllGXFAGetTime Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal startDataIdx As Integer, ByVal dataNum As Integer, ByRef dataTimeSecArray As GXFATime64, ByRef dataTimeMsecArray As Integer, ByRef validDataNum As Integer) As Integer


	''' <summary>
	''' The Ex form adds decimalPos between calibMode and calibPointNum, so calibPointNum sits one
	''' position later than in DllGXFAGetChannelCalibInfo.
	''' </summary>
	Friend Declare Function DllGXFAGetChannelCalibInfoEx Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByRef calibMode As Integer, ByRef decimalPos As Integer, ByRef calibPointNum As Integer) As Integer
	''' <summary>
	''' The Ex form adds tcCalibValue and instrumentCalibValue after the input and output values of
	''' DllGXFAGetChannelCalibValue.
	''' </summary>
	Friend Declare Function DllGXFAGetChannelCalibValueEx Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal chIdx As Integer, ByVal calibPtIdx As Integer, ByRef inputCalibValue As Integer, ByRef outputCalibValue As Integer, ByRef tcCalibValue As Integer, ByRef instrumentCalibValue As Integer) As Integer

	''' <summary>
	''' The Ex form appends mltBit as a final output after the arguments of DllGXFAGetAlarmInfo.
	''' </summary>
	Friend Declare Function DllGXFAGetAlarmInfoEx Lib "DllGXFileAccess" (ByVal handle As Integer, ByVal index As Integer, ByRef serial As Integer, ByRef chIdx As Integer, ByRef status As Integer, ByRef level As Integer, ByRef alarmType As Integer, ByRef dataIndex As Integer, ByRef alarmTimeSec As GXFATime64, ByRef alarmTimeMsec As Integer, ByRef mltBit As Integer) As Integer

	''' <summary>
	''' Holds the path from the most recent DllGXFAOpenFile call; each open overwrites it, so it
	''' does not record which handle belongs to which file.
	''' </summary>
	Private dy_Filename As String

	''' <summary>
	''' Builds a string of length + 1 zero characters and copies it to unmanaged memory as UTF-16,
	''' so a length of 32 gives 33 characters, 66 bytes, all zero. Because the buffer starts zeroed,
	''' PtrToStringUni on it returns an empty string when the native call writes nothing, and text
	''' of up to length characters still ends with a zero character.
	''' </summary>
	Private Function AllocTextBuffer(ByVal length As Integer) As IntPtr
		Return System.Runtime.InteropServices.Marshal.StringToHGlobalUni(New String(ChrW(0), length + 1))
	End Function

	''' <summary>
	''' Copies the path to unmanaged memory, calls the native open, frees the copy and returns the
	''' native status. The native call writes handle, and every later function in the module expects
	''' that value.
	''' </summary>
	Friend Function DllGXFAOpenFile(ByVal path As String, ByRef handle As Integer) As Integer
		Dim ret As Integer
		Dim tPath As IntPtr
		' Stored before the native call, so it is set even when the open fails.
		dy_Filename = path
		' StringToHGlobalAuto uses the platform default, which on Windows is UTF-16 with a
		' terminating zero character.
		tPath = System.Runtime.InteropServices.Marshal.StringToHGlobalAuto(dy_Filename)
		' The native declarations take each text pointer as an IntPtr, so the whole address reaches
		' the library in a 32-bit and in a 64-bit process.
		ret = OpenFile(tPath, handle)
		' Freed without checking ret, so the path memory exists only for the duration of the
		' native call, on success and failure alike.
		System.Runtime.InteropServices.Marshal.FreeHGlobal(tPath)
		DllGXFAOpenFile = ret
	End Function


	''' <summary>
	''' Allocates the two text buffers and calls GetCommonInfo with them and the caller's numeric
	''' ByRef arguments. It then copies each buffer into the caller's String and returns the native
	''' status.
	''' </summary>
	Friend Function DllGXFAGetCommonInfo(ByVal handle As Integer, ByRef modeCode As String, ByRef fileHeader As String, ByRef dataNum As Integer, ByRef scanInterval As Integer, ByRef dstFlag As Integer, ByRef gxTimeZone As Integer, ByRef logDigit As Integer, ByRef crcStatus As Integer, ByRef trigIdx As Integer, ByRef trigTimeSec As GXFATime64, ByRef trigTimeMsec As Integer) As Integer
		Dim ret As Integer
		Dim tModeCode As IntPtr
		Dim tFileHeader As IntPtr
		tModeCode = AllocTextBuffer(DLLGXFA_CNUM_ModeCode)
		tFileHeader = AllocTextBuffer(DLLGXFA_CNUM_FileHeader)
		ret = GetCommonInfo(handle, tModeCode, tFileHeader, dataNum, scanInterval, dstFlag, gxTimeZone, logDigit, crcStatus, trigIdx, trigTimeSec, trigTimeMsec)
		' Read back without checking ret: on failure the strings hold whatever the native side
		' left, or empty strings if it left the zeroed buffers untouched. PtrToStringUni stops at
		' the first zero character, so unused buffer space never reaches the caller.
		modeCode = System.Runtime.InteropServices.Marshal.PtrToStringUni(tModeCode)
		fileHeader = System.Runtime.InteropServices.Marshal.PtrToStringUni(tFileHeader)
		DllGXFAGetCommonInfo = ret
	End Function


	''' <summary>
	''' recordGuid and datafileGuid pass through as the same ByRef Byte as in the declaration, so
	''' the caller's element address reaches GetConnectInfo, where the second one is named fileGuid.
	''' </summary>
	Friend Function DllGXFAGetConnectInfo(ByVal handle As Integer, ByRef fileSerial As Integer, ByRef fileType As Integer, ByRef recordGuid As Byte, ByRef datafileGuid As Byte, ByRef hardwareID As String, ByRef timeChangeFlag As Integer, ByRef startSerial As GXFAInt64, ByRef endSerial As GXFAInt64, ByRef startTimeSec As GXFATime64, ByRef startTimeMsec As Integer, ByRef endTimeSec As GXFATime64, ByRef endTimeMsec As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer) As Integer
		Dim ret As Integer
		Dim tHardwareID As IntPtr
		tHardwareID = AllocTextBuffer(DLLGXFA_CNUM_HardwareID)
		ret = GetConnectInfo(handle, fileSerial, fileType, recordGuid, datafileGuid, tHardwareID, timeChangeFlag, startSerial, endSerial, startTimeSec, startTimeMsec, endTimeSec, endTimeMsec, startFactor, endFactor)
		hardwareID = System.Runtime.InteropServices.Marshal.PtrToStringUni(tHardwareID)
		DllGXFAGetConnectInfo = ret
	End Function

	''' <summary>
	''' startUser and stopUser get separate buffers of equal size; sharing one buffer would give
	''' both outputs whichever text the native side wrote last.
	''' </summary>
	Friend Function DllGXFAGetUserActionInfo(ByVal handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer, ByRef startUser As String, ByRef stopUser As String) As Integer
		Dim ret As Integer
		Dim tStartUser As IntPtr
		Dim tStopUser As IntPtr
		tStartUser = AllocTextBuffer(DLLGXFA_CNUM_UserName)
		tStopUser = AllocTextBuffer(DLLGXFA_CNUM_UserName)
		ret = GetUserActionInfo(handle, startAction, stopAction, tStartUser, tStopUser)
		startUser = System.Runtime.InteropServices.Marshal.PtrToStringUni(tStartUser)
		stopUser = System.Runtime.InteropServices.Marshal.PtrToStringUni(tStopUser)
		DllGXFAGetUserActionInfo = ret
	End Function

	''' <summary>
	''' usedFlag, lotNo and lotNoDigit go straight through ByRef, and only batchName needs a buffer.
	''' </summary>
	Friend Function DllGXFAGetBatchInfo(ByVal handle As Integer, ByRef usedFlag As Integer, ByRef batchName As String, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
		Dim ret As Integer
		Dim tBatchName As IntPtr
		tBatchName = AllocTextBuffer(DLLGXFA_CNUM_BatchName)
		ret = GetBatchInfo(handle, usedFlag, tBatchName, lotNo, lotNoDigit)
		batchName = System.Runtime.InteropServices.Marshal.PtrToStringUni(tBatchName)
		DllGXFAGetBatchInfo = ret
	End Function

	''' <summary>
	''' index selects one batch comment; the user name and the comment text get buffers of different
	''' sizes, 32 and 56 characters.
	''' </summary>
	Friend Function DllGXFAGetBatchComment(ByVal handle As Integer, ByVal index As Integer, ByRef batchTimeSec As GXFATime64, ByRef batchTimeMsec As Integer, ByRef user As String, ByRef comment As String) As Integer
		Dim ret As Integer
		Dim tUser As IntPtr
		tUser = AllocTextBuffer(DLLGXFA_CNUM_UserName)
		Dim tComment As IntPtr
		tComment = AllocTextBuffer(DLLGXFA_CNUM_BatchComment)
		ret = GetBatchComment(handle, index, batchTimeSec, batchTimeMsec, tUser, tComment)
		user = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUser)
		comment = System.Runtime.InteropServices.Marshal.PtrToStringUni(tComment)
		DllGXFAGetBatchComment = ret
	End Function

	''' <summary>
	''' The title and text buffers hold 24 and 72 characters, and index picks the entry.
	''' </summary>
	Friend Function DllGXFAGetBatchText(ByVal handle As Integer, ByVal index As Integer, ByRef title As String, ByRef text As String) As Integer
		Dim ret As Integer
		Dim tTitle As IntPtr
		tTitle = AllocTextBuffer(DLLGXFA_CNUM_BatchTitle)
		Dim tText As IntPtr
		tText = AllocTextBuffer(DLLGXFA_CNUM_BatchText)
		ret = GetBatchText(handle, index, tTitle, tText)
		title = System.Runtime.InteropServices.Marshal.PtrToStringUni(tTitle)
		text = System.Runtime.InteropServices.Marshal.PtrToStringUni(tText)
		DllGXFAGetBatchText = ret
	End Function

	''' <summary>
	''' Only the user name (32 characters) and the message text (40) need buffers; groupID, both
	''' timestamps and the numeric fields are filled in place through the caller's ByRef variables.
	''' </summary>
	Friend Function DllGXFAGetMessageInfo(ByVal handle As Integer, ByVal index As Integer, ByRef no As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef action As Integer, ByRef groupID As GXFAInt64, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer, ByRef dataTimeSec As GXFATime64, ByRef dataTimeMsec As Integer, ByRef userName As String, ByRef text As String) As Integer
		Dim ret As Integer
		Dim tUserName As IntPtr
		tUserName = AllocTextBuffer(DLLGXFA_CNUM_UserName)
		Dim tText As IntPtr
		tText = AllocTextBuffer(DLLGXFA_CNUM_Message)
		ret = GetMessageInfo(handle, index, no, serial, dataIndex, action, groupID, actTimeSec, actTimeMsec, dataTimeSec, dataTimeMsec, tUserName, tText)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUserName)
		text = System.Runtime.InteropServices.Marshal.PtrToStringUni(tText)
		DllGXFAGetMessageInfo = ret
	End Function


	''' <summary>
	''' The name buffer is allocated before ret is declared; the order of those two steps has no
	''' effect on the result.
	''' </summary>
	Friend Function DllGXFAGetGroupInfo(ByVal handle As Integer, ByVal index As Integer, ByRef validFlag As Integer, ByRef no As Integer, ByRef channelNum As Integer, ByRef name As String) As Integer
		Dim tName As IntPtr
		tName = AllocTextBuffer(DLLGXFA_CNUM_GroupName)
		Dim ret As Integer
		ret = GetGroupInfo(handle, index, validFlag, no, channelNum, tName)
		name = System.Runtime.InteropServices.Marshal.PtrToStringUni(tName)
		DllGXFAGetGroupInfo = ret
	End Function

	''' <summary>
	''' Six text outputs each get their own buffer: name 24 characters, tag number 24, tag comment
	''' 40, unit 16, and the low and high labels 16 each.
	''' </summary>
	Friend Function DllGXFAGetChannelInfo(ByVal handle As Integer, ByVal index As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByRef deciPos As Integer, ByRef scaleFmt As Integer, ByRef linearMin As Double, ByRef linearMax As Double, ByRef logMin As Integer, ByRef logMax As Integer, ByRef gxcolor As Integer, ByRef name As String, ByRef tagNo As String, ByRef tagComment As String, ByRef unit As String, ByRef low As String, ByRef high As String) As Integer
		Dim ret As Integer
		Dim tName As IntPtr
		tName = AllocTextBuffer(DLLGXFA_CNUM_ChannelName)

		Dim tTagNo As IntPtr
		tTagNo = AllocTextBuffer(DLLGXFA_CNUM_TagNo)

		Dim tTagComment As IntPtr
		tTagComment = AllocTextBuffer(DLLGXFA_CNUM_TagComment)

		Dim tUnit As IntPtr
		tUnit = AllocTextBuffer(DLLGXFA_CNUM_Unit)

		Dim tLow As IntPtr
		tLow = AllocTextBuffer(DLLGXFA_CNUM_DigitChLabel)

		Dim tHigh As IntPtr
		tHigh = AllocTextBuffer(DLLGXFA_CNUM_DigitChLabel)

		' The buffers are passed in the declaration's order: name, tagNo, tagComment, unit, low,
		' high. Swapping two of equal size would still run but would return the texts under the
		' wrong names.
		ret = GetChannelInfo(handle, index, chType, dataType, deciPos, scaleFmt, linearMin, linearMax, logMin, logMax, gxcolor, tName, tTagNo, tTagComment, tUnit, tLow, tHigh)

		name = System.Runtime.InteropServices.Marshal.PtrToStringUni(tName)
		tagNo = System.Runtime.InteropServices.Marshal.PtrToStringUni(tTagNo)
		tagComment = System.Runtime.InteropServices.Marshal.PtrToStringUni(tTagComment)
		unit = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUnit)
		low = System.Runtime.InteropServices.Marshal.PtrToStringUni(tLow)
		high = System.Runtime.InteropServices.Marshal.PtrToStringUni(tHigh)
		DllGXFAGetChannelInfo = ret
	End Function

	''' <summary>
	''' userName is the only text output; every size, index and timestamp goes straight through
	''' ByRef.
	''' </summary>
	Friend Function DllGXFAGetImageInfo(ByVal handle As Integer, ByVal index As Integer, ByRef no As Integer, ByRef serial As Integer, ByRef dataIndex As Integer, ByRef action As Integer, ByRef format As Integer, ByRef height As Integer, ByRef dispRate As Integer, ByRef sizeH As Integer, ByRef sizeW As Integer, ByRef leftDataIdx As GXFAInt64, ByRef rightDataIdx As GXFAInt64, ByRef signSize As Integer, ByRef size As Integer, ByRef groupID As GXFAInt64, ByRef actTimeSec As GXFATime64, ByRef actTimeMsec As Integer, ByRef dataTimeSec As GXFATime64, ByRef dataTimeMsec As Integer, ByRef userName As String) As Integer
		Dim ret As Integer
		Dim tUser As IntPtr
		tUser = AllocTextBuffer(DLLGXFA_CNUM_UserName)
		ret = GetImageInfo(handle, index, no, serial, dataIndex, action, format, height, dispRate, sizeH, sizeW, leftDataIdx, rightDataIdx, signSize, size, groupID, actTimeSec, actTimeMsec, dataTimeSec, dataTimeMsec, tUser)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUser)
		DllGXFAGetImageInfo = ret

	End Function

	''' <summary>
	''' One 32-character user-name buffer; the mode, authentication, status and level outputs pass
	''' through ByRef.
	''' </summary>
	Friend Function DllGXFAGetLoginUserInfo(ByVal handle As Integer, ByVal index As Integer, ByRef loginMode As Integer, ByRef signinAuth As Integer, ByRef userName As String, ByRef accountSts As Integer, ByRef accountLevel As Integer) As Integer
		Dim ret As Integer
		Dim tUserName As IntPtr
		tUserName = AllocTextBuffer(DLLGXFA_CNUM_UserName)
		ret = GetLoginUserInfo(handle, index, loginMode, signinAuth, tUserName, accountSts, accountLevel)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUserName)
		DllGXFAGetLoginUserInfo = ret
	End Function

	''' <summary>
	''' This wrapper lists userID, userPW and pwdStatus before accountSts and accountLevel, while
	''' the native entry takes them after, so callers follow the wrapper's order, not the native
	''' one.
	''' </summary>
	Public Function DllGXFAGetLoginUserInfoEx(ByVal handle As Integer, ByVal index As Integer, ByRef loginMode As Integer, ByRef signinAuth As Integer, ByRef userName As String, ByRef userID As String, ByRef userPW As String, ByRef pwdStatus As Integer, ByRef accountSts As Integer, ByRef accountLevel As Integer) As Integer
		Dim ret As Integer
		Dim tUserName As IntPtr
		tUserName = AllocTextBuffer(DLLGXFA_CNUM_UserName)
		Dim tUserID As IntPtr
		tUserID = AllocTextBuffer(DLLGXFA_CNUM_UserId)
		Dim tUserPW As IntPtr
		tUserPW = AllocTextBuffer(DLLGXFA_CNUM_Password)
		' Arguments are reordered to the native order: accountSts and accountLevel right after the
		' user-name buffer, then the ID and password buffers and pwdStatus.
		ret = GetLoginUserInfoEx(handle, index, loginMode, signinAuth, tUserName, accountSts, accountLevel, tUserID, tUserPW, pwdStatus)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUserName)
		userID = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUserID)
		userPW = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUserPW)
		DllGXFAGetLoginUserInfoEx = ret
	End Function
	''' <summary>
	''' signinSts is a Short here although GetSignatureInfo declares an Integer; the
	''' DLLGXFA_SIGNINSTS_ values it is compared with, -1 to 1, fit in a Short.
	''' </summary>
	Friend Function DllGXFAGetSignatureInfo(ByVal handle As Integer, ByVal index As Integer, ByRef signinSts As Short, ByRef userName As String, ByRef comment As String, ByRef signinTimeSec As GXFATime64, ByRef signinTimeMsec As Integer) As Integer
		Dim ret As Integer
		Dim tUserName As IntPtr
		tUserName = AllocTextBuffer(DLLGXFA_CNUM_UserName)
		Dim tComment As IntPtr
		tComment = AllocTextBuffer(DLLGXFA_CNUM_SigninComment)
		' VB passes signinSts through a temporary Integer and copies the result back into the
		' Short after the call returns.
		ret = GetSignatureInfo(handle, index, signinSts, tUserName, tComment, signinTimeSec, signinTimeMsec)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUserName)
		comment = System.Runtime.InteropServices.Marshal.PtrToStringUni(tComment)
		DllGXFAGetSignatureInfo = ret
	End Function
	''' <summary>
	''' subLogNum from this call gives the number of sub-entries that DllGXFAGetSubLogInfo can read
	''' for the same index.
	''' </summary>
	Friend Function DllGXFAGetLogInfo(ByVal handle As Integer, ByVal index As Integer, ByRef logSerial As Integer, ByRef logTimeSec As GXFATime64, ByRef logTimeMsec As Integer, ByRef factor As Integer, ByRef action As Integer, ByRef userName As String, ByRef subLogNum As Integer) As Integer
		Dim ret As Integer
		Dim tUserName As IntPtr
		tUserName = AllocTextBuffer(DLLGXFA_CNUM_UserName)
		ret = GetLogInfo(handle, index, logSerial, logTimeSec, logTimeMsec, factor, action, tUserName, subLogNum)
		userName = System.Runtime.InteropServices.Marshal.PtrToStringUni(tUserName)
		DllGXFAGetLogInfo = ret
	End Function
	Friend Function DllGXFAGetSubLogInfo(ByVal handle As Integer, ByVal index As Integer, ByVal subIndex As Integer, ByRef subDetail As String) As Integer
		Dim ret As Integer
		Dim tSubDetail As IntPtr
		' Each call returns one sub-entry of up to 256 characters, chosen by index and subIndex.
		tSubDetail = AllocTextBuffer(DLLGXFA_CNUM_SubLogDetail)
		ret = GetSubLogInfo(handle, index, subIndex, tSubDetail)
		subDetail = System.Runtime.InteropServices.Marshal.PtrToStringUni(tSubDetail)
		DllGXFAGetSubLogInfo = ret
	End Function

End Module
