''' <summary>
''' Binds the native library DllDXADVFileAccess for reading data files and defines the codes its
''' calls use: return codes, file-type bit fields, enumerations, text sizes and packed log action
''' codes. DllDXADVOpenReadFile fills the Handle passed ByRef. The Get calls take that handle by
''' value, and DllDXADVCloseFile ends its use, so opening must come first. Most Get functions return
''' an Integer status that matches the DllDXADV_FRet_ codes and deliver data through ByRef
''' arguments, often as a *Num count call followed by calls taking an Index. The Private fields at
''' the end share names and types with those arguments and form one module-wide set.
''' </summary>
Module DllDXADVFileAccess
#Region "ĹĘ‚EDLL declareĽéľł"
    '--------------------------------------------------------------------------
    '                       ĹĘ‚EDLL declareĽéľł
    '--------------------------------------------------------------------------
    '---------------------------------------------'
    'Error Define                                 '
    '---------------------------------------------'
    Friend Const DllDXADV_FRet_noError As Short = 0        'øň˚Ż§
    ''' <summary>
    ''' Status codes run from 0 to 13 and are typed Short, while the Declare functions return
    ''' Integer. A comparison such as ret = DllDXADV_FRet_noError widens the Short to Integer and
    ''' works unchanged. No code here covers a result outside 0 to 13, so code that acts on a status
    ''' should treat unmatched values as failures rather than assume the list is complete.
    ''' </summary>
    Friend Const DllDXADV_FRet_error As Short = 1          'Ľ¨„ő§Ý°
    Friend Const DllDXADV_FRet_notSupport As Short = 2     'Ą∑°°ň“√
    ''' <summary>
    ''' These codes are distinct values, not bit flags, so test them with equality. For example, 3
    ''' is noData and 7 is openError, and 3 Or 4 = 7, so Or-ing two codes gives a third, unrelated
    ''' meaning.
    ''' </summary>
    Friend Const DllDXADV_FRet_noData As Short = 3         'ńį÷ą§ý°◊ō§Ý°
    Friend Const DllDXADV_FRet_noChannel As Short = 4      '±°¶Ý∑Űļ¯◊§Ý°
    Friend Const DllDXADV_FRet_timeErr As Short = 5        'ńį÷ą Ý¸ ÝŲ“°˙√◊§Ý°
    Friend Const DllDXADV_FRet_alredyOpen As Short = 6     'ņ◊ŇĖ∂©
    ''' <summary>
    ''' openError (7) and alredyOpen (6) are separate codes, so a caller checking only for openError
    ''' after DllDXADVOpenReadFile will not catch the alredyOpen result.
    ''' </summary>
    Friend Const DllDXADV_FRet_openError As Short = 7      '∂©Ľ¨„ő§Ý°
    Friend Const DllDXADV_FRet_readError As Short = 8      '…Źį¶Ľ¨„ő§Ý°
    Friend Const DllDXADV_FRet_writeError As Short = 9     '√Óį¶Ľ¨„ő§Ý°
    Friend Const DllDXADV_FRet_seekError As Short = 10     'ŇęŅ‹°ĺ§Ý°
    Friend Const DllDXADV_FRet_dataNotReady As Short = 11  'ńį÷ą§ż≥∆Ń§
    ''' <summary>
    ''' This return code (12) differs from DLLDXADV_FSts_CRCIllegal (1). The latter is a status
    ''' value that sits in the crcStatus output of DllDXADVGetCommonInfo, and the two number spaces
    ''' must not be compared with each other.
    ''' </summary>
    Friend Const DllDXADV_FRet_crcIllegal As Short = 12    'CRC√ŘĹ
    Friend Const DllDXADV_FRet_alredyExist As Short = 13   'Ńģ◊…Ěńį◊ 

    '--------------------------------------------------------------------------
    '             ĹĘ‚E«‘ŗēŁÍAhDXADV◊¨Řź¶ļ¯◊§Ý£©
    '--------------------------------------------------------------------------
    Friend Const DllDXADV_FType_unknown As Short = 0

    ''' <summary>
    ''' &amp;HFF000000 is above the largest positive Integer, so VB stores this bit pattern as the
    ''' negative Integer -16777216. An And with it still keeps exactly the top byte, for example
    ''' &amp;HA010000 And &amp;HFF000000 = &amp;HA000000.
    ''' </summary>
    Friend Const DllDXADV_FType_hardMask As Integer = &HFF000000            ' ≥ľĖŤ–
    ''' <summary>
    ''' The hardware values below are whole top-byte patterns, not single bits: &amp;HA000000 and
    ''' &amp;HB000000 share bits. Compare (fileType And DllDXADV_FType_hardMask) for equality, e.g.
    ''' &amp;HA010000 And &amp;HFF000000 = &amp;HA000000; a nonzero And test would match more than
    ''' one hardware type.
    ''' </summary>
    Friend Const DLLDXADV_FType_DX1000Mask As Integer = &HA000000
    ''' <summary>
    ''' The five hardware patterns are consecutive top bytes &amp;H0A to &amp;H0E. Each differs from
    ''' the others in more than one bit, so only an equality test after masking tells them apart.
    ''' </summary>
    Friend Const DLLDXADV_FType_DX2000Mask As Integer = &HB000000
    Friend Const DLLDXADV_FType_MV1000Mask As Integer = &HC000000
    Friend Const DLLDXADV_FType_MV2000Mask As Integer = &HD000000
    ''' <summary>
    ''' Values whose top byte is outside &amp;H0A to &amp;H0E match none of these five names. Such a
    ''' value, and DllDXADV_FType_unknown (0), need their own branch in any code that decodes
    ''' fileType.
    ''' </summary>
    Friend Const DLLDXADV_FType_DX364Mask As Integer = &HE000000
    ''' <summary>
    ''' This mask covers the second byte, bits 16 to 23, which do not overlap the hardware byte, so
    ''' both parts can be read from the same fileType. For example, &amp;HA010000 And &amp;HFF0000 =
    ''' &amp;H10000, which equals DllDXADV_FType_YDMask.
    ''' </summary>
    Friend Const DllDXADV_FType_formMask As Integer = &HFF0000           ' ≥Ń„ Ř

    ''' <summary>
    ''' YD, YP and YB are the single bits &amp;H01, &amp;H02 and &amp;H04 of the byte that formMask
    ''' selects. Because each is one bit, a nonzero And tests that bit alone. For example,
    ''' &amp;HA020000 And DllDXADV_FType_YPMask = &amp;H20000 is nonzero, while the same value And
    ''' YDMask is 0.
    ''' </summary>
    Friend Const DllDXADV_FType_YDMask As Integer = &H10000
    Friend Const DllDXADV_FType_YPMask As Integer = &H20000
    Friend Const DLLDXADV_FType_YBMask As Integer = &H40000

    ''' <summary>
    ''' As a Short, -1 is the pattern &amp;HFFFF, so all 16 low bits are set. evtMask (bit 0) and
    ''' dspMask (bit 1) are single bits inside that range and can be tested with a nonzero And.
    ''' </summary>
    Friend Const DllDXADV_FType_fileMask As Short = -1
    Friend Const DllDXADV_FType_evtMask As Short = 1
    Friend Const DllDXADV_FType_dspMask As Short = 2

    '--------------------------------------------------------------------------
    '             ĹĘ‚EŖÍAÝ£Y°û∑ßĹE«‘ŗēŁĚ°Ý°«с(Event…nóżēńīÝ)
    '--------------------------------------------------------------------------
    Friend Const DLLDXADV_StartFactor_User As Short = &H1               'ź—’÷Ó–
    Friend Const DLLDXADV_StartFactor_Autosave As Short = &H2           '◊‘Ęģ±£īś∆ű¨ŲŠ–
    Friend Const DLLDXADV_StartFactor_Poweroff As Short = &H3           'ĶÁ‘īňÝ∂ŽŠ–
    Friend Const DLLDXADV_StartFactor_Trigger As Short = 4             '¬ŲįŚŠ–ĶńĹ±
    Friend Const DLLDXADV_StartFactor_InSample As Short = &H5           'Ļ£ņāŚI*
    Friend Const DLLDXADV_StartFactor_Reserved As Short = 20

    '--------------------------------------------------------------------------
    '             ĹĘ‚EŖÍAÝ£Y°«сģŠ°∑ßĹE«‘ŗēŁĚ°Ý°«с(Event…nóżēńīÝ)
    '--------------------------------------------------------------------------
    Friend Const DLLDXADV_StopFactor_User As Short = &H1               'ź—’÷Ó–
    Friend Const DLLDXADV_StopFactor_Autosave As Short = &H2           '◊‘Ęģ±£īś∆ű¨ŲŠ–
    Friend Const DLLDXADV_StopFactor_Poweroff As Short = &H3           'ĶÁ‘īňÝ∂ŽŠ–
    Friend Const DLLDXADV_StopFactor_Trigger As Short = 4             '¬ŲįŚŠ–ĶńĹ±
    Friend Const DLLDXADV_StopFactor_InSample As Short = &H5           'Ļ£ņāŚI*
    Friend Const DLLDXADV_StopFactor_Reserved As Short = 20            '–řĽŘĶļŃĻ

    ''=================================================================
    ''    ..LLDXADV DSTłw
    ''=================================================================
    Friend Const DLLDXADV_DST_False As Short = 0
    Friend Const DLLDXADV_DST_True As Short = 1

    '--------------------------------------------------------------------------
    '             ĹĘ‚EŇ◊—‘√ŻįŚŠ–Ķń Ý¬
    '--------------------------------------------------------------------------
    Friend Const DLLDXADV_Name_Channel As Short = 0
    Friend Const DLLDXADV_Name_TagNo As Short = 1
    Friend Const DLLDXADV_Name_TagComment As Short = 2
    ''--------------------------------------------------------------------------
    ''   Language code
    ''--------------------------------------------------------------------------
    Friend Const DLLDXADV_LangCode_iso8859_1 As Short = &H1
    Friend Const DLLDXADV_LangCode_SJIS As Short = &H2
    Friend Const DLLDXADV_LangCode_Korean As Short = &H3
    Friend Const DLLDXADV_LangCode_GB2312 As Short = &H4
    Friend Const DLLDXADV_LangCode_CP1251 As Short = &H5

    ''--------------------------------------------------------------------------
    ''   ≤ŽŠŠ ‚°
    ''--------------------------------------------------------------------------
    Friend Const DLLDXADV_FSts_CRCNormal As Short = &H0
    Friend Const DLLDXADV_FSts_CRCIllegal As Short = &H1

    '–›ĹE’äÍĆű
    Friend Const DLLDXADV_ALARM_None As Short = 0
    Friend Const DLLDXADV_ALARM_High As Short = 1
    Friend Const DLLDXADV_ALARM_Low As Short = 2
    Friend Const DLLDXADV_ALARM_DiffHigh As Short = 3
    Friend Const DLLDXADV_ALARM_DiffLow As Short = 4
    Friend Const DLLDXADV_ALARM_RateHigh As Short = 5
    Friend Const DLLDXADV_ALARM_RateLow As Short = 6
    Friend Const DLLDXADV_ALARM_DelayHigh As Short = 7
    Friend Const DLLDXADV_ALARM_DelayLow As Short = 8

    ''' <summary>
    ''' Alarm actions are codes 1 to 3. Zero has no name in this set.
    ''' </summary>
    Friend Const DLLDXADV_ALARM_On As Short = 1
    Friend Const DLLDXADV_ALARM_Off As Short = 2
    Friend Const DLLDXADV_ALARM_Ack As Short = 3

    ''' <summary>
    ''' Level_NUM (4) counts the level bits defined below, and Level_ALL = &amp;HF is the Or of all
    ''' four. Levels combine as a mask: levels 1 and 3 together are &amp;H1 Or &amp;H4 = &amp;H5,
    ''' and (mask And DLLDXADV_ALARM_Level_3) &lt;&gt; 0 tests one level.
    ''' </summary>
    Friend Const DLLDXADV_ALARM_Level_NUM As Short = 4
    Friend Const DLLDXADV_ALARM_Level_1 As Short = &H1
    Friend Const DLLDXADV_ALARM_Level_2 As Short = &H2
    Friend Const DLLDXADV_ALARM_Level_3 As Short = &H4
    Friend Const DLLDXADV_ALARM_Level_4 As Short = &H8
    Friend Const DLLDXADV_ALARM_Level_ALL As Short = &HF

    ''' <summary>
    ''' The S suffix makes &amp;HFFFF a Short literal whose bit pattern fits, giving -1 rather than
    ''' an overflow error. The same idiom gives -1 for Invalid_Index, SignStatus_Unsigned,
    ''' LogSerial_Invalid and LogExec_IDMask.
    ''' </summary>
    Friend Const DLLDXADV_ALARM_Channel_ALL As Short = &HFFFFS

    ''' <summary>
    ''' The alarm acknowledgement state takes only the two values 0 and 1.
    ''' </summary>
    Friend Const DLLDXADV_ALARMACK_None As Short = &H0
    Friend Const DLLDXADV_ALARMACK_Done As Short = &H1

    '¶–‘™–Ķ√ņ∂ŋ ‚”–
    Friend Const DLLDXADV_UserAct_Key As Short = &H1
    Friend Const DLLDXADV_UserAct_Remote As Short = &H2
    Friend Const DLLDXADV_UserAct_CommIn As Short = &H3
    Friend Const DLLDXADV_UserAct_EventIn As Short = &H4

    ''=================================================================
    ''    String length
    ''=================================================================
    '''' General
    Friend Const DLLDXADV_HeaderMessage_Length As Short = 50
    Friend Const DLLDXADV_HardwareSerial_Length As Short = 16
    Friend Const DLLDXADV_RomNo_Length As Short = 8
    Friend Const DLLDXADV_Tag_Length As Short = 32
    Friend Const DLLDXADV_TagNo_Length As Short = 16

    '''' Channel info
    Friend Const DLLDXADV_Unit_Length As Short = 6
    '''' Message
    Friend Const DLLDXADV_GroupName_Length As Short = 16
    ''' <summary>
    ''' The message text length (32) equals DLLDXADV_Tag_Length but is a separate constant, so
    ''' changing one does not change the other.
    ''' </summary>
    Friend Const DLLDXADV_Message_Length As Short = 32
    '''' User
    Friend Const DLLDXADV_UserName_Length As Short = 20
    Friend Const DLLDXADV_StartUserName_Length As Short = 20
    Friend Const DLLDXADV_StopUserName_Length As Short = 20
    Friend Const DLLDXADV_BCUserName_Length As Short = 20
    ' Batch Info
    Friend Const DLLDXADV_BatchNo_Length As Short = 32
    Friend Const DLLDXADV_BatchHDTitle_Length As Short = 20
    Friend Const DLLDXADV_BatchHDText_Length As Short = 30
    Friend Const DLLDXADV_BatchComment_Length As Short = 50

    Friend Const DLLDXADV_ChannnelName_Length As Short = 16
    Friend Const DLLDXADV_HardwareTypeName_Length As Short = 16
    ''' <summary>
    ''' There are 16 GUID bytes. DllDXADVGetCnctInfo declares guid as a single ByRef Byte, which
    ''' carries only an address, so a caller passes the first element of a Byte array of at least
    ''' this length.
    ''' </summary>
    Friend Const DLLDXADV_GUID_Length As Short = 16

    ''' <summary>
    ''' These are element counts, unlike the lengths above: 8 batch texts and 3 batch comments.
    ''' </summary>
    Friend Const DLLDXADV_BatchText_Num As Short = 8
    Friend Const DLLDXADV_BatchCMMT_Num As Short = 3


    ''' <summary>
    ''' This is the Y-axis scale selector: 0 for linear and 1 for log.
    ''' </summary>
    Friend Const DLLDXADV_FData_YLinear As Short = 0
    Friend Const DLLDXADV_FData_YLog As Short = 1

    ''---------------------------------------------------------------------------
    ''   Data type Declaration
    ''---------------------------------------------------------------------------
    Friend Const DLLDXADV_FData_shortData As Short = &H0
    Friend Const DLLDXADV_FData_longData As Short = &H1
    Friend Const DLLDXADV_FData_charData As Short = &H2
    Friend Const DLLDXADV_FData_floatData As Short = &H3
    Friend Const DLLDXADV_FData_doubleData As Short = &H4

    ' Channel Type
    Friend Const DLLDXADV_FData_measCh As Short = &H0
    Friend Const DLLDXADV_FData_mathCh As Short = &H1
    Friend Const DLLDXADV_FData_extCh As Short = &H2

    ' Linear/Log
    Friend Const DLLDXADV_FData_linearOff As Short = 0
    Friend Const DLLDXADV_FData_linearOn As Short = 1
    Friend Const DLLDXADV_FData_linearLog As Short = 3
    Friend Const DLLDXADV_FData_linearLogCommon As Short = 4
    Friend Const DLLDXADV_FData_linearLogLinear As Short = 5

    ''' <summary>
    ''' DLLDXADV_FData_Min (0) and DLLDXADV_FData_Max (1) are the constants in this module named for
    ''' the minmax argument of the data read calls.
    ''' </summary>
    Friend Const DLLDXADV_FData_Min As Short = 0
    Friend Const DLLDXADV_FData_Max As Short = 1

    ''' <summary>
    ''' In decimal the ranges are 1 to 48 (sample), 101 to 160 (math) and 201 to 440 (extended).
    ''' They do not overlap and leave gaps, so a number's range alone identifies its kind. For
    ''' example, 150 is a math channel, and 170 falls in no range.
    ''' </summary>
    Friend Const DLLDXADV_SampleChNo_Min As Short = &H1
    Friend Const DLLDXADV_SampleChNo_Max As Short = &H30
    Friend Const DLLDXADV_MathChNo_Min As Short = &H65
    Friend Const DLLDXADV_MathChNo_Max As Short = &HA0
    Friend Const DLLDXADV_ExtendChNo_Min As Short = &HC9
    Friend Const DLLDXADV_ExtendChNo_Max As Short = &H1B8

    ''' <summary>
    ''' Invalid_Index is -1 as a Short. Every valid index compared against it is non-negative, so
    ''' the two never collide.
    ''' </summary>
    Friend Const DLLDXADV_Invalid_Index As Short = &HFFFFS

    ' Log file Info
    Friend Const DLLDXADV_ProcType_Batch As Short = 0
    Friend Const DLLDXADV_ProcType_Continuous As Short = 1

    ''' <summary>
    ''' Login actions are plain codes, not flags. Key (1) Or Comm (2) = 3, which is Web, and that is
    ''' why KeyComm needs its own value, 4.
    ''' </summary>
    Friend Const DLLDXADV_LoginAct_Off As Short = &H0
    Friend Const DLLDXADV_LoginAct_Key As Short = &H1
    Friend Const DLLDXADV_LoginAct_Comm As Short = &H2
    Friend Const DLLDXADV_LoginAct_Web As Short = &H3
    Friend Const DLLDXADV_LoginAct_KeyComm As Short = &H4

    ''' <summary>
    ''' Sign-in levels are single bits, so they can be combined. For example, Sign1 Or Sign3 =
    ''' &amp;H5, and (auth And DLLDXADV_Signin_Sign2) &lt;&gt; 0 tests the second level. None (0)
    ''' has no bits set.
    ''' </summary>
    Friend Const DLLDXADV_Signin_None As Short = &H0
    Friend Const DLLDXADV_Signin_Sign1 As Short = &H1
    Friend Const DLLDXADV_Signin_Sign2 As Short = &H2
    Friend Const DLLDXADV_Signin_Sign3 As Short = &H4

    ''' <summary>
    ''' The password state is default (0) or user-set (1).
    ''' </summary>
    Friend Const DLLDXADV_Password_Default As Short = &H0
    Friend Const DLLDXADV_Password_User As Short = &H1

    ''' <summary>
    ''' The account status is a two-valued code.
    ''' </summary>
    Friend Const DLLDXADV_AccountSts_Disable As Short = &H0
    Friend Const DLLDXADV_AccountSts_Active As Short = &H1

    ''' <summary>
    ''' Account levels are codes: None 0, Admin 1 and User 2.
    ''' </summary>
    Friend Const DLLDXADV_AccountLevel_None As Short = &H0
    Friend Const DLLDXADV_AccountLevel_Admin As Short = &H1
    Friend Const DLLDXADV_AccountLevel_User As Short = &H2

    ''' <summary>
    ''' Pass is 0 and Unsigned is -1, so a test such as status &lt;= 0 would lump unsigned together
    ''' with pass. Compare each value by equality instead.
    ''' </summary>
    Friend Const DLLDXADV_SignStatus_Unsigned As Short = &HFFFFS
    Friend Const DLLDXADV_SignStatus_Pass As Short = &H0
    Friend Const DLLDXADV_SignStatus_Fail As Short = &H1

    ''' <summary>
    ''' The invalid log serial is -1, the same all-ones Short pattern as the other "none" markers in
    ''' this module.
    ''' </summary>
    Friend Const DLLDXADV_LogSerial_Invalid As Short = &HFFFFS

    ''' <summary>
    ''' Log factors are codes 0 to 5, with PCSoft set apart at &amp;H64, which is 100.
    ''' </summary>
    Friend Const DLLDXADV_LogFactor_None As Short = &H0
    Friend Const DLLDXADV_LogFactor_Key As Short = &H1
    Friend Const DLLDXADV_LogFactor_Remote As Short = &H2
    Friend Const DLLDXADV_LogFactor_Comm As Short = &H3
    Friend Const DLLDXADV_LogFactor_Event As Short = &H4
    Friend Const DLLDXADV_LogFactor_System As Short = &H5
    Friend Const DLLDXADV_LogFactor_PCSoft As Short = &H64

    ' Log Exec type
    Friend Const DLLDXADV_LogExec_CatMask = &HFF000000
    Friend Const DLLDXADV_LogExec_TypeMask = &HFF0000
    ''' <summary>
    ''' As a Short, the ID mask is -1, the pattern &amp;HFFFF that covers the low 16 bits of an
    ''' action code.
    ''' </summary>
    Friend Const DLLDXADV_LogExec_IDMask As Short = &HFFFFS

    ''' <summary>
    ''' Under the packed layout, 0 and 1 read as category 0, type 0, with IDs 0 and 1.
    ''' </summary>
    Friend Const DLLDXADV_LogExec_ErrorLog As Short = &H0
    Friend Const DLLDXADV_LogExec_WarningLog As Short = &H1

    ' Event type
    ' Calibration
    Friend Const DLLDXADV_LogExec_ADCalMode = &H10000
    Friend Const DLLDXADV_LogExec_ADCalOprt = &H10001
    ' System
    Friend Const DLLDXADV_LogExec_PowerOff = &H20000
    Friend Const DLLDXADV_LogExec_PowerOn = &H20001
    ' Login/logout
    Friend Const DLLDXADV_LogExec_Login = &H20002
    Friend Const DLLDXADV_LogExec_Logout = &H20003
    Friend Const DLLDXADV_LogExec_DisableUser = &H20004
    ' Security
    Friend Const DLLDXADV_LogExec_ChangePwd = &H30000
    Friend Const DLLDXADV_LogExec_IllegalAccess = &H30001
    ' Device Action
    Friend Const DLLDXADV_LogExec_MemStart = &H30002
    Friend Const DLLDXADV_LogExec_MemStop = &H30003
    Friend Const DLLDXADV_LogExec_AlarmAck = &H30004
    Friend Const DLLDXADV_LogExec_AlarmReset = &H30005
    Friend Const DLLDXADV_LogExec_Message = &H30006
    Friend Const DLLDXADV_LogExec_ManualSample = &H30007
    Friend Const DLLDXADV_LogExec_MathStart = &H30008
    Friend Const DLLDXADV_LogExec_MathStop = &H30009
    Friend Const DLLDXADV_LogExec_MathReset = &H3000A
    Friend Const DLLDXADV_LogExec_MathMissAck = &H3000B
    ' File Action
    Friend Const DLLDXADV_LogExec_Snapshot = &H3000C
    Friend Const DLLDXADV_LogExec_MailStart = &H3000D
    Friend Const DLLDXADV_LogExec_MailStop = &H3000E
    Friend Const DLLDXADV_LogExec_DispDataSave = &H3000F
    Friend Const DLLDXADV_LogExec_EventDataSave = &H30010
    Friend Const DLLDXADV_LogExec_DispDataLoad = &H30011
    Friend Const DLLDXADV_LogExec_EventDataLoad = &H30012
    Friend Const DLLDXADV_LogExec_MemDataSave = &H30013
    ' Time Change
    Friend Const DLLDXADV_LogExec_ChangedTime = &H30014
    Friend Const DLLDXADV_LogExec_TimeChange = &H30015
    Friend Const DLLDXADV_LogExec_TimeChangeStart = &H30016
    Friend Const DLLDXADV_LogExec_TimeChangeEnd = &H30017
    ' SNTP Time Change
    Friend Const DLLDXADV_LogExec_SNTPTimeChange = &H30018
    ' DST Change
    Friend Const DLLDXADV_LogExec_DSTChange = &H30019
    '   Batch Info
    Friend Const DLLDXADV_LogExec_SetBatchNo = &H3001A
    'Ż®◊ŢāŇ
    Friend Const DLLDXADV_LogExec_SetLotNo = &H3001B

    ' Batch Info - Batch text
    Friend Const DLLDXADV_LogExec_WriteBatchText = &H3001C
    ' Ń¨ās¬ ĺ¬ ĺ
    Friend Const DLLDXADV_LogExec_2ndDispRate = &H3001D
    Friend Const DLLDXADV_LogExec_StdDispRate = &H3001E

    ' Communication
    Friend Const DLLDXADV_LogExec_ModbusClientReset = &H3001F
    Friend Const DLLDXADV_LogExec_ModbusMasterReset = &H30020
    ' Periodic
    Friend Const DLLDXADV_LogExec_TimerReset = &H30021
    Friend Const DLLDXADV_LogExec_MatchTimerReset = &H30022

    ' Event level switch
    Friend Const DLLDXADV_LogExec_EventLevelSwitchOn = &H30023
    Friend Const DLLDXADV_LogExec_EventLevelSwitchOff = &H30024
    ' Event edge switch
    Friend Const DLLDXADV_LogExec_EventEdgeSwitch = &H30025
    ' Engineering mode at start
    Friend Const DLLDXADV_LogExec_EngModeAtStart = &H30026
    Friend Const DLLDXADV_LogExec_MoveToEngMode = &H30027
    ' System mode at start
    Friend Const DLLDXADV_LogExec_SysModeAtStart = &H30028
    Friend Const DLLDXADV_LogExec_MoveToSysMode = &H30029

    ' Operation Mode
    Friend Const DLLDXADV_LogExec_MoveToOprtMode = &H3002A

    ''' <summary>
    ''' IDs &amp;H2B to &amp;H2D follow here, and the engineering- and system-mode save/load entries
    ''' take &amp;H2E to &amp;H30.
    ''' </summary>
    Friend Const DLLDXADV_LogExec_LigthCommChannel = &H3002B
    Friend Const DLLDXADV_LogExec_ModbusClientExchange = &H3002C
    Friend Const DLLDXADV_LogExec_ModbusMasterExchange = &H3002D


    Friend Const DLLDXADV_LogExec_SaveAtEngMode = &H3002E
    Friend Const DLLDXADV_LogExec_LoadAtEngMode = &H3002F
    ' System mode at load
    Friend Const DLLDXADV_LogExec_LoadAtSysMode = &H30030

    ''' <summary>
    ''' Clear1 to Clear4 take the consecutive IDs &amp;H31 to &amp;H34.
    ''' </summary>
    Friend Const DLLDXADV_LogExec_Clear1 = &H30031
    Friend Const DLLDXADV_LogExec_Clear2 = &H30032
    Friend Const DLLDXADV_LogExec_Clear3 = &H30033
    Friend Const DLLDXADV_LogExec_Clear4 = &H30034

    ''' <summary>
    ''' The calibration end and expiry entries close type 3 at IDs &amp;H35 and &amp;H36.
    ''' </summary>
    Friend Const DLLDXADV_LogExec_InputCalibEnd = &H30035
    Friend Const DLLDXADV_LogExec_InputCalibExpired = &H30036

    ''' <summary>
    ''' This is category 1, type 0. The IDs 1 to 7 equal the Or of their parts: SetSysMode 1,
    ''' SetEngMode 2 and SetLoginMode 4. For example, SetEngLoginMode is 2 Or 4 = 6, and
    ''' SetEngSysLoginMode is 1 Or 2 Or 4 = 7.
    ''' </summary>
    Friend Const DLLDXADV_LogExec_SetSysMode = &H1000001
    Friend Const DLLDXADV_LogExec_SetEngMode = &H1000002
    Friend Const DLLDXADV_LogExec_SetEngSysMode = &H1000003
    Friend Const DLLDXADV_LogExec_SetLoginMode = &H1000004
    Friend Const DLLDXADV_LogExec_SetSysLoginMode = &H1000005
    Friend Const DLLDXADV_LogExec_SetEngLoginMode = &H1000006
    Friend Const DLLDXADV_LogExec_SetEngSysLoginMode = &H1000007

    ''' <summary>
    ''' This is category 1, type 1, with plain sequential IDs 0 to 5, unlike the combined IDs of
    ''' type 0.
    ''' </summary>
    Friend Const DLLDXADV_LogExec_SetAlarm = &H1010000
    Friend Const DLLDXADV_LogExec_SetInputCalibPoint = &H1010001
    Friend Const DLLDXADV_LogExec_SetInputCalibValue = &H1010002
    Friend Const DLLDXADV_LogExec_SetAlarmDelay = &H1010003
    Friend Const DLLDXADV_LogExec_SetMessage = &H1010004
    Friend Const DLLDXADV_LogExec_SetDataSavingFolder = &H1010005

    ''' <summary>
    ''' These sizes are separate from the _Length constants above. User name is 24 here against 20
    ''' there, and the password size equals the user name size.
    ''' </summary>
    Friend Const DLLDXADV_MSize_UserName As Short = 24
    Friend Const DLLDXADV_MSize_UserID As Short = 16
    Friend Const DLLDXADV_MSize_Password As Short = 24

    ''' <summary>
    ''' The log detail (24), sub-log detail (64) and signature comment (40) sizes correspond to the
    ''' string outputs of the log, sub-log and signature calls.
    ''' </summary>
    Friend Const DLLDXADV_MSize_LogDetail As Short = 24
    Friend Const DLLDXADV_MSize_SubDetail As Short = 64
    Friend Const DLLDXADV_MSize_SignComment As Short = 40


    ''---------------------------------------------------------------------------
    ''   DLL declaration
    ''---------------------------------------------------------------------------
    Friend Declare Function DllDXADVOpenReadFile Lib "DllDXADVFileAccess" (ByVal Filename As String, ByRef Handle As Integer) As Integer
    ''' <summary>
    ''' The close call is a Sub, so it reports no status. It takes the handle ByRef, unlike every
    ''' Get call, which takes it ByVal.
    ''' </summary>
    Friend Declare Sub DllDXADVCloseFile Lib "DllDXADVFileAccess" (ByRef Handle As Integer)


    ' Internal File Info
    Friend Declare Function DllDXADVGetCnctInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer _
                                                                         , ByVal serialNo As String _
                                                                         , ByRef startDataNo As DXADVInt64 _
                                                                         , ByRef endDataNo As DXADVInt64 _
                                                                         , ByRef startTime As Integer _
                                                                         , ByRef startmsec As Integer _
                                                                         , ByRef endTime As Integer _
                                                                         , ByRef endmsec As Integer _
                                                                         , ByRef fileType As Integer _
                                                                         , ByRef timeChangeCnt As Integer _
                                                                         , ByRef startFactor As Integer _
                                                                         , ByRef endFactor As Integer _
                                                                         , ByRef guid As Byte _
                                                                         , ByRef fileNo As Integer) As Integer
    ' Common Info
    Friend Declare Function DllDXADVGetCommonInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                           ByVal hardName As String, _
                                                                           ByRef dstFlag As Integer, _
                                                                           ByRef timeZone As Integer, _
                                                                           ByRef tagChannel As Integer, _
                                                                           ByRef logDigit As Integer, _
                                                                           ByVal fileText As String, _
                                                                           ByRef langCode As Integer, _
                                                                           ByRef crcStatus As Integer) As Integer
    ' Sample Info
    Friend Declare Function DllDXADVGetSampleDataInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                                ByRef trigIdx As Integer, _
                                                                                ByRef trigTime As Integer, _
                                                                                ByRef trig_msec As Integer, _
                                                                                ByRef interval As Integer, _
                                                                                ByRef dataNum As Integer, _
                                                                                ByRef channelNum As Integer, _
                                                                               ByRef alarmEventNum As Integer, _
                                                                               ByRef alarmLevelNum As Integer) As Integer

    ' Batch Info
    Friend Declare Function DllDXADVGetBatchInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                         ByRef startAction As Integer, _
                                                                         ByRef stopAction As Integer, _
                                                                         ByVal startUser As String, _
                                                                         ByVal stopUser As String, _
                                                                         ByRef batchValidFlag As Integer) As Integer
    ' Batch Info
    Friend Declare Function DllDXADVGetBatchNames Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                           ByVal batchName As String, _
                                                                           ByRef lotNo As Integer, _
                                                                           ByRef lotNoDigit As Integer) As Integer
    ' Batch Info
    Friend Declare Function DllDXADVGetBatchDescription Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                                  ByVal Index As Integer, _
                                                                                  ByVal title As String, _
                                                                                  ByVal text As String) As Integer
    ' Batch Info
    Friend Declare Function DllDXADVGetBatchComment Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                              ByVal Index As Integer, _
                                                                              ByRef CmtTime As Integer, _
                                                                              ByRef Cmtmsec As Integer, _
                                                                              ByVal userName As String, _
                                                                              ByVal comment As String) As Integer

    ' Message
    Friend Declare Function DllDXADVGetMessageNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                            ByRef messageNum As Integer) As Integer
    ' Message
    Friend Declare Function DllDXADVGetMessage Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                         ByVal Index As Integer, _
                                                                         ByRef dataIdx As Integer, _
                                                                         ByVal userName As String, _
                                                                         ByRef msgNo As Integer, _
                                                                         ByVal msgStr As String, _
                                                                         ByRef action As Integer, _
                                                                         ByRef writeGroup As DXADVInt64, _
                                                                         ByRef msgTime As Integer, _
                                                                         ByRef msgmsec As Integer, _
                                                                         ByRef actTime As Integer, _
                                                                         ByRef actmsec As Integer) As Integer

    ' Display Setup
    Friend Declare Function DllDXADVGetGroupNumInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                              ByRef groupNum As Integer, _
                                                                              ByRef chNumPerGroup As Integer) As Integer
    ' Display Setup
    Friend Declare Function DllDXADVGetGroupInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                           ByVal Index As Integer, _
                                                                           ByVal name As String, _
                                                                           ByRef channelNum As Integer, _
                                                                           ByRef groupNo As Integer, _
                                                                           ByRef groupValidFlag As Integer) As Integer
    ' Display Setup
    Friend Declare Function DllDXADVGetGroupChInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                             ByVal groupIdx As Integer, _
                                                                             ByVal chIdxInGr As Integer, _
                                                                             ByRef chIdx As Integer, _
                                                                             ByRef show As Integer, _
                                                                             ByRef min As Double, _
                                                                             ByRef max As Double, _
                                                                             ByRef minPos As Integer, _
                                                                             ByRef maxPos As Integer, _
                                                                             ByRef tripASw As Integer, _
                                                                             ByRef tripBSw As Integer, _
                                                                             ByRef tripA As Double, _
                                                                             ByRef tripB As Double, _
                                                                             ByRef color As Integer, _
                                                                             ByRef yAxisShow As Integer, _
                                                                             ByRef yAxis As Integer) As Integer

    ' Channel Info
    Friend Declare Function DllDXADVGetChannelNumInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                                ByRef totalNum As Integer, _
                                                                                ByRef measChNum As Integer, _
                                                                                ByRef mathChNum As Integer, _
                                                                                ByRef extChNum As Integer) As Integer
    ' Channel Info
    Friend Declare Function DllDXADVGetChannelInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                             ByVal chIdx As Integer, _
                                                                             ByRef chType As Integer, _
                                                                             ByRef dataType As Integer, _
                                                                             ByVal name As String, _
                                                                             ByVal tag As String, _
                                                                             ByVal unit As String, _
                                                                             ByRef decPnt As Integer, _
                                                                             ByRef min As Double, _
                                                                             ByRef max As Double, _
                                                                             ByRef color As Integer, _
                                                                             ByRef yAxis As Integer, _
                                                                             ByRef linScl As Integer, _
                                                                             ByRef logMin As Integer, _
                                                                             ByRef logMax As Integer) As Integer
    'Data
    Friend Declare Function DllDXADVGetShortData Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                           ByVal chIdx As Integer, _
                                                                           ByVal readDataIdx As Integer, _
                                                                           ByVal minmax As Integer, _
                                                                           ByVal dataNum As Integer, _
                                                                           ByRef data As Short, _
                                                                           ByRef firstDataTime As Integer, _
                                                                           ByRef firstDatamsec As Integer) As Integer
    'Data
    Friend Declare Function DllDXADVGetLongData Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                          ByVal chIdx As Integer, _
                                                                          ByVal readDataIdx As Integer, _
                                                                          ByVal minmax As Integer, _
                                                                          ByVal dataNum As Integer, _
                                                                          ByRef data As Integer, _
                                                                          ByRef firstDataTime As Integer, _
                                                                          ByRef firstDatamsec As Integer) As Integer
    'Data
    Friend Declare Function DllDXADVGetAlarmData Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                           ByVal chIdx As Integer, _
                                                                           ByVal readDataIdx As Integer, _
                                                                           ByVal dataNum As Integer, _
                                                                           ByRef alarmData As Byte) As Integer
    ' Alarm/Event
    Friend Declare Function DllDXADVGetAlarmEventData Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                                ByVal Index As Integer, _
                                                                                ByRef channelNo As Integer, _
                                                                                ByRef scanDataNo As Integer, _
                                                                                ByRef alarmTime As Integer, _
                                                                                ByRef alarmmsec As Integer, _
                                                                                ByRef Level As Integer, _
                                                                                ByRef alarmtype As Integer, _
                                                                                ByRef action As Integer) As Integer
    ' Time Change
    Friend Declare Sub DllDXADVtoDateTime Lib "DllDXADVFileAccess" (ByVal time As Integer, _
                                                                   ByRef pYear As Integer, _
                                                                   ByRef pMonth As Integer, _
                                                                    ByRef pDay As Integer, _
                                                                    ByRef pHour As Integer, _
                                                                    ByRef pMinute As Integer, _
                                                                    ByRef pSecond As Integer)
    'Tag info
    Friend Declare Function DllDXADVGetTagNo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                       ByVal Index As Integer, _
                                                                       ByVal tagNo As String) As Integer
    ''' <summary>
    ''' This has the same Handle, Index and string shape as DllDXADVGetTagNo above. The lengths in
    ''' this module for the two texts are DLLDXADV_Tag_Length (32) and DLLDXADV_TagNo_Length (16).
    ''' </summary>
    Friend Declare Function DllDXADVGetTag Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                     ByVal Index As Integer, _
                                                                     ByVal tag As String) As Integer

    ''' <summary>
    ''' Unlike GetMessageNum, GetLogNum and the other *Num calls, this has no ByRef count argument,
    ''' so whatever it reports comes back only as its Integer result. GetTagNoExFlag and
    ''' GetTagExFlag below share that shape.
    ''' </summary>
    Friend Declare Function DllDXADVGetBatchDescriptionNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer) As Integer

    ' Tag NO expand
    Friend Declare Function DllDXADVGetTagNoExFlag Lib "DllDXADVFileAccess" (ByVal Handle As Integer) As Integer
    ' Tag expand
    Friend Declare Function DllDXADVGetTagExFlag Lib "DllDXADVFileAccess" (ByVal Handle As Integer) As Integer

    '   Login User
    Friend Declare Function DllDXADVGetLoginUserNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                              ByRef num As Integer) As Integer
    '   Login User
    Friend Declare Function DllDXADVGetLoginUserInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                               ByVal Index As Integer, _
                                                                               ByRef loginMode As Integer, _
                                                                               ByRef signinAuth As Integer, _
                                                                               ByVal userName As String, _
                                                                               ByVal userID As String, _
                                                                               ByVal password As String, _
                                                                               ByRef pwdStatus As Integer, _
                                                                               ByRef accountStatus As Integer, _
                                                                               ByRef accountLevel As Integer) As Integer
    ' Signature
    Friend Declare Function DllDXADVGetSignatureNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                              ByRef num As Integer) As Integer
    '     Signature
    Friend Declare Function DllDXADVGetSignatureInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                               ByVal Index As Integer, _
                                                                               ByRef status As Integer, _
                                                                               ByVal userName As String, _
                                                                               ByVal comment As String, _
                                                                               ByRef signTime As Integer, _
                                                                               ByRef signmsec As Integer) As Integer

    ' Log
    Friend Declare Function DllDXADVGetLogNum Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                         ByRef num As Integer) As Integer
    ' Log
    Friend Declare Function DllDXADVGetLogInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                          ByVal Index As Integer, _
                                                                          ByRef logSerial As Integer, _
                                                                          ByRef logTime As Integer, _
                                                                          ByRef logmsec As Integer, _
                                                                          ByRef factor As Integer, _
                                                                          ByRef action As Integer, _
                                                                          ByVal userName As String, _
                                                                          ByRef actionInfo1 As Integer, _
                                                                          ByRef actionInfo2 As Integer, _
                                                                          ByVal actionInfoString As String, _
                                                                          ByRef subLogNum As Integer) As Integer
    ' Sub Log
    Friend Declare Function DllDXADVGetSubLogInfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                            ByVal Index As Integer, _
                                                                            ByVal subIndex As Integer, _
                                                                            ByRef logSerial As Integer, _
                                                                            ByVal subLogString As String) As Integer

    ' Log
    Friend Declare Function DllDXADVGetProcessType Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                             ByRef procType As Integer) As Integer
    'Āy∑Ĺ.. ĶļŃĻųįno
    Friend Declare Function DllDXADVGetchannelCalibinfo Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                                  ByVal chIdx As Short, _
                                                                                   ByVal ccSet As Short) As Integer

    ''' <summary>
    ''' This member is Public while the rest are Friend. The module itself has no access modifier
    ''' and so is Friend, which still limits this member to the same assembly.
    ''' </summary>
    Public Declare Function DllDXADVExportSettingCommand Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                            ByVal filename As String) As Integer


#End Region

    ''' <summary>
    ''' Module fields are Shared, so one copy exists for the whole program. Any call that writes to
    ''' one of them replaces the earlier value, and reading two files in turn, or from two threads,
    ''' mixes their results. startDataNo and endDataNo have the DXADVInt64 type of the matching
    ''' ByRef arguments of DllDXADVGetCnctInfo.
    ''' </summary>
    Private startDataNo As DXADVInt64
    Private endDataNo As DXADVInt64
    ''' <summary>
    ''' Each time is an Integer with its own *msec companion. DllDXADVtoDateTime takes such an
    ''' Integer and splits it into year, month, day, hour, minute and second outputs.
    ''' </summary>
    Private startTime As Integer
    Private startmsec As Integer
    Private endTime As Integer
    Private endmsec As Integer
    ''' <summary>
    ''' fileType is read with the masks above: (fileType And DllDXADV_FType_hardMask) for the
    ''' hardware byte and (fileType And DllDXADV_FType_formMask) for the form byte.
    ''' </summary>
    Private fileType As Integer
    Private timeChangeCnt As Integer
    Private startFactor As Integer
    Private endFactor As Integer
    Private FileNo As Integer

    Private HH As Integer
    Private MM As Integer
    Private YY As Integer
    Private DD As Integer
    Private MI As Integer
    Private SS As Integer


    ''' <summary>
    ''' langCode, tagChannel, dstFlag, timeZone, logDigit and crcStatus match the Integer outputs of
    ''' DllDXADVGetCommonInfo one for one. Only the two string outputs have no field here.
    ''' </summary>
    Private langCode As Integer
    Private tagChannel As Integer
    Private dstFlag As Integer
    Private timeZone As Integer
    Private logDigit As Integer
    ''' <summary>
    ''' crcStatus uses the DLLDXADV_FSts_ values, not the DllDXADV_FRet_ return codes.
    ''' </summary>
    Private crcStatus As Integer

    ''' <summary>
    ''' These fields mirror the outputs of DllDXADVGetSampleDataInfo. channelNum here is that call's
    ''' channel count.
    ''' </summary>
    Private dataNum As Integer
    Private trig_msec As Integer
    Private trigIdx As Integer
    Private trigTime As Integer
    Private interval As Integer
    Private channelNum As Integer
    Private alarmEventNum As Integer
    Private alarmLevelNum As Integer

    ''' <summary>
    ''' startAction and stopAction match DllDXADVGetBatchInfo. The start and stop user names are
    ''' strings and have no field.
    ''' </summary>
    Private startAction As Integer
    Private stopAction As Integer
    Private batchValidFlag As Integer

    ''' <summary>
    ''' CmtTime and Cmtmsec receive one batch comment's time per indexed call, so each call
    ''' overwrites the previous comment's values.
    ''' </summary>
    Private CmtTime As Integer
    Private Cmtmsec As Integer
    ''' <summary>
    ''' The message fields take one message per Index. action is also the name of the ByRef argument
    ''' in DllDXADVGetLogInfo, so a log read and a message read share this single field.
    ''' </summary>
    Private messageNum As Integer
    Private actTime As Integer
    Private msgTime As Integer
    Private msgNo As Integer
    Private dataIdx As Integer
    Private action As Integer
    Private msgmsec As Integer
    Private actmsec As Integer

    ''' <summary>
    ''' writeGroup has the DXADVInt64 type of DllDXADVGetMessage's writeGroup argument, so it can be
    ''' passed ByRef directly.
    ''' </summary>
    Private writeGroup As DXADVInt64
    Private groupNum As Integer
    Private chNumPerGroup As Integer
    ''' <summary>
    ''' Passing channelNumInGroup to DllDXADVGetGroupInfo's channelNum argument keeps the per-group
    ''' count from overwriting the channelNum field of the sample info.
    ''' </summary>
    Private channelNumInGroup As Integer
    Private groupNo As Integer
    Private groupValidFlag As Integer
    ''' <summary>
    ''' chIdx is shared by DllDXADVGetGroupChInfo, which writes it as an output, and
    ''' DllDXADVGetChannelInfo and the data calls, which take it by value. Passing the field
    ''' straight from one call to the next links a group slot to its channel.
    ''' </summary>
    Private chIdx As Integer
    Private tripBSw As Integer
    Private show As Integer
    Private tripASw As Integer
    Private yaxisShow As Integer
    ''' <summary>
    ''' tripA, min, max and tripB are Doubles to match the ByRef Double arguments. Passing a field
    ''' of another type ByRef would not match the declared signature.
    ''' </summary>
    Private tripA As Double
    Private min As Double
    Private max As Double
    Private tripB As Double
    Private minPos As Integer
    Private maxPos As Integer
    Private Color As Integer
    Private yAxis As Integer

    ''' <summary>
    ''' These are the four counts from DllDXADVGetChannelNumInfo.
    ''' </summary>
    Private mathChNum As Integer
    Private totalNum As Integer
    Private measChNum As Integer
    Private extChNum As Integer
    ''' <summary>
    ''' chType and dataType are compared with the DLLDXADV_FData_ channel type and data type codes.
    ''' The data type selects between DllDXADVGetShortData and DllDXADVGetLongData.
    ''' </summary>
    Private chType As Integer
    Private dataType As Integer
    ''' <summary>
    ''' decPnt, logMin, linScl and logMax match the remaining Integer outputs of
    ''' DllDXADVGetChannelInfo. linScl uses the DLLDXADV_FData_linear codes.
    ''' </summary>
    Private decPnt As Integer
    Private logMin As Integer
    Private linScl As Integer
    Private logMax As Integer


    ''' <summary>
    ''' These arrays start as Nothing, so indexing one before a ReDim throws. The data calls declare
    ''' a single ByRef element, which carries only its address, so passing shortData(0) hands over
    ''' the array's storage from that element onward.
    ''' </summary>
    Private shortData() As Short
    ''' <summary>
    ''' intData is Integer to match DllDXADVGetLongData's data argument, and alarmData is Byte to
    ''' match DllDXADVGetAlarmData.
    ''' </summary>
    Private intData() As Integer
    Private alarmData() As Byte
    ''' <summary>
    ''' chIndex is separate from chIdx, so changing one does not change the other.
    ''' </summary>
    Private chIndex As Integer
    Private maxnum As Integer
    ''' <summary>
    ''' The alarm event fields take one event per Index from DllDXADVGetAlarmEventData. alarmaction
    ''' keeps that call's action apart from the message and log action field.
    ''' </summary>
    Private alarmType As Integer
    Private alarmmsec As Integer
    Private scanDataNo As Integer
    Private channelNo As Integer
    Private alarmTime As Integer
    ''' <summary>
    ''' Level is compared with the DLLDXADV_ALARM_Level_ bits by And, and alarmType by equality with
    ''' the DLLDXADV_ALARM_ type codes.
    ''' </summary>
    Private Level As Integer
    Private alarmaction As Integer

    ''' <summary>
    ''' The string fields start as Nothing, not as empty strings.
    ''' </summary>
    Private sTimeDate As String
    Private sTimeTime As String
    Private sBatchCMMTusername As String
    Private dy_sFileType As String
    ''' <summary>
    ''' groupIdx and chIdxInGr match the ByVal group and slot inputs of DllDXADVGetGroupChInfo.
    ''' </summary>
    Private groupIdx As Integer
    Private chIdxInGr As Integer
    Private lChannelDecPoint As String
    Private i As Integer
    Private j As Integer
    ''' <summary>
    ''' index and subIndex match the two ByVal inputs of DllDXADVGetSubLogInfo. subIndex ranges over
    ''' the subLogNum reported for the same index.
    ''' </summary>
    Private index As Integer
    Private subIndex As Integer

    ''' <summary>
    ''' The log fields mirror DllDXADVGetLogInfo. logSerial can hold DLLDXADV_LogSerial_Invalid
    ''' (-1), and the action code is decoded with the DLLDXADV_LogExec_ masks.
    ''' </summary>
    Private logSerial As Integer
    Private logTime As Integer
    Private logmsec As Integer
    Private factor As Integer
    Private actionInfo1 As Integer
    Private actionInfo2 As Integer
    ''' <summary>
    ''' subLogNum is the per-entry count that bounds subIndex for the sub-log reads.
    ''' </summary>
    Private subLogNum As Integer
    ''' <summary>
    ''' num is the ByRef count argument of DllDXADVGetLoginUserNum, DllDXADVGetSignatureNum and
    ''' DllDXADVGetLogNum alike. This single field keeps only the count from the most recent call.
    ''' </summary>
    Private num As Integer
    ''' <summary>
    ''' status takes DLLDXADV_SignStatus_ values, where -1 means unsigned, 0 pass and 1 fail.
    ''' </summary>
    Private status As Integer
    ''' <summary>
    ''' signTime and signmsec hold one signature's time per indexed call.
    ''' </summary>
    Private signTime As Integer
    Private signmsec As Integer

End Module
