Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' The DX readers other than DXGetMeasData write into the same module-level work fields and
''' fixed-length text buffers below, so a value one call leaves is still there when the next call
''' starts. sub_DXClearValues resets the numbers, and each reader empties the text buffers it hands
''' to a native call right before that call.
''' </summary>
Module DllDXFileAccess
    ''' <summary>
    ''' With PassThru the text keeps only the characters in Chars; without it those characters are
    ''' removed. Nothing gives "".
    ''' </summary>
    Friend Function fkt_StrFilter(ByVal text As String, ByVal Chars As String, Optional ByVal PassThru As Boolean = False) As String
        ' The builder collects the kept characters in text order, so the result never reorders or
        ' repeats anything; each character of text is tested once against Chars.
        Dim sb As New System.Text.StringBuilder
        ' A Nothing text returns at once, before the loop runs or Chars is used at all.
        If text Is Nothing Then Return ""
        For Each c As Char In text
            ' VB evaluates comparisons left to right, so this is (Chars.IndexOf(c) >= 0) =
            ' PassThru: a character is kept when its membership in Chars equals PassThru. With
            ' Chars "0123456789", "CH05" gives "05" when PassThru is True and "CH" when it is
            ' False.
            If Chars.IndexOf(c) >= 0 = PassThru Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The characters the readers keep of a text from a recorder's library.
    ''' </summary>
    Friend Const sRecorderTextChars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ "

    ''' <summary>
    ''' A text from a recorder's library as the readers hand it out: only sRecorderTextChars,
    ''' without the padding.
    ''' </summary>
    Friend Function fkt_RecorderText(ByVal sText As String) As String
        ' Filtering first drops every character outside sRecorderTextChars, such as the NUL
        ' padding a native buffer leaves. Trim then cuts the leading and trailing spaces, which
        ' the set keeps. A name "CH01" followed by NULs and spaces comes back as "CH01", while
        ' inner spaces stay, so "GROUP 1" keeps its gap.
        Return Trim(fkt_StrFilter(sText, sRecorderTextChars, True))
    End Function

    ''' <summary>
    ''' The text up to its first NUL character.
    ''' </summary>
    Friend Function fkt_TrimNull(ByRef sValue As String) As String
        ' The work is done by clsFU.StripTerminator; sValue is taken ByRef, but this wrapper only
        ' passes it on and returns that call's result.
        Return clsFU.StripTerminator(sValue)
    End Function

    ''' <summary>
    ''' The inverse of DllMXFileAccess.fkt_DateTimeToMsec: lMsec milliseconds since midnight as the
    ''' texts the measured-data reader hands out (sDate short date, sTimeEasy long time, sTime date and
    ''' time, sTimeMsec time with milliseconds). The day is taken from sDate, else from sStartTime,
    ''' else today; of a count past one day only the time of day is used.
    ''' </summary>
    Friend Sub fkt_MsecToTime(ByVal lMsec As Long, ByVal sStartTime As String, ByRef sDate As String, ByRef sTime As String,
                              ByRef sTimeEasy As String, ByRef sTimeMsec As String, Optional ByVal sFormat As String = "")
        ' TryParse leaves Date.MinValue in dtDay when a parse fails, so the last branch of the
        ' next line sets today explicitly instead of relying on what a failed parse left.
        Dim dtDay As Date
        ' AndAlso stops at the first text that parses, so a valid sDate wins and sStartTime is
        ' tried only when sDate fails. Both use the current culture's date rules, and any time
        ' part of the parsed text is dropped on the next line by dtDay.Date.
        If Not Date.TryParse(sDate, dtDay) AndAlso Not Date.TryParse(sStartTime, dtDay) Then dtDay = Date.Today
        ' Mod keeps the count within one day before it is added: 90061001 ms gives 3661001, that
        ' is 01:01:01.001 on dtDay. A negative count stays negative after Mod, so -1000 lands at
        ' 23:59:59 of the day before, and sDate then names that earlier day.
        Dim dtTime As Date = dtDay.Date.AddMilliseconds(lMsec Mod 86400000)
        ' The outputs use the current culture's short date and long time patterns, so their text
        ' differs between machines with other regional settings. sDate is overwritten with the day
        ' actually used.
        sDate = dtTime.ToShortDateString
        sTimeEasy = dtTime.ToLongTimeString
        ' sTime joins the date and the long time with a single space, in that order.
        sTime = sDate & " " & sTimeEasy
        ' The milliseconds always take three digits: with sTimeEasy "01:01:01" and 5 ms the result
        ' is "01:01:01.005", with 250 ms "01:01:01.250".
        sTimeMsec = sTimeEasy & "." & dtTime.Millisecond.ToString("000")
    End Sub

#Region "DX readers"
    ' The DX readers over the native library "DllDXFileAccess". Most take only the file name and
    ' open and close the file themselves; DXGetEventInfoEx, DXGetAlarmInfoEx, DXGetGroupInfo and
    ' DXGetMeasDataEx take a handle: 0 opens the file by name and closes it again, any other handle
    ' is used and left open. Errors are logged, never rethrown.


    Friend Declare Function DllDXopenReadFile Lib "DllDXFileAccess" (ByVal Filename As String, ByRef Handle As Integer) As Integer
    ''' <summary>
    ''' Handle is passed ByRef, so the native side can write to the caller's variable. Each reader
    ''' calls this only for a handle it opened itself.
    ''' </summary>
    Friend Declare Sub DllDXcloseReadFile Lib "DllDXFileAccess" (ByRef Handle As Integer)
    ''' <summary>
    ''' The ByRef Integer parameters are outputs the native call writes. startTime/startmsec and
    ''' endTime/endmsec are pairs of a time value and its milliseconds, which DXGetInfo hands to
    ''' ConvertRecorderTimeInSecToDateTime together.
    ''' </summary>
    Friend Declare Function DllDXGetCnctInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal serialNo As String, ByRef startTime As Integer, ByRef startmsec As Integer, _
        ByRef endTime As Integer, ByRef endmsec As Integer, ByRef fileType As Integer, _
        ByRef timeChangeCnt As Integer, ByRef startFactor As Integer, ByRef endFactor As Integer) As Integer
    ''' <summary>
    ''' hardName and fileText are text buffers passed as String. DXGetInfo empties the matching
    ''' fixed-length fields before the call and filters the results with fkt_RecorderText.
    ''' </summary>
    Friend Declare Function DllDXGetCommonInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal hardName As String, ByVal fileText As String, ByRef crcStatus As Integer) As Integer
    ''' <summary>
    ''' alarmEventNum is the count DXGetAlarmInfoEx loops over, and dataNum is the sample count
    ''' DXGetMeasDataEx sizes its arrays by. Those readers set the field to 0 before the call, so a
    ''' call that writes nothing leaves 0 and the loops do not run.
    ''' </summary>
    Friend Declare Function DllDXGetSampleDataInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByRef trigIdx As Integer, ByRef trigTime As Integer, ByRef trig_msec As Integer, _
        ByRef interval As Integer, ByRef dataNum As Integer, ByRef channelNum As Integer, _
        ByRef alarmEventNum As Integer, ByRef alarmLevelNum As Integer) As Integer
    ''' <summary>
    ''' totalNum counts all channels and is the bound of the zero-based chIdx that the readers pass
    ''' to DllDXGetChannelInfo and DllDXGetShortData. DXGetInfo reports the three parts separately
    ''' and turns a negative extChNum into 0.
    ''' </summary>
    Friend Declare Function DllDXGetChannelNumInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByRef totalNum As Integer, ByRef measChNum As Integer, ByRef mathChNum As Integer, _
        ByRef extChNum As Integer) As Integer
    ''' <summary>
    ''' chIdx is zero-based in file order; min and max are the only Double outputs and land in chMin
    ''' and chMax. Readers that want only the name still pass every other field, and the call may
    ''' overwrite them.
    ''' </summary>
    Friend Declare Function DllDXGetChannelInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal chIdx As Integer, ByRef chType As Integer, ByVal name As String, ByVal tag As String, _
        ByVal unit As String, ByRef decPnt As Integer, ByRef min As Double, ByRef max As Double, _
        ByRef color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer, ByRef logMin As Integer, _
        ByRef logMax As Integer) As Integer
    ''' <summary>
    ''' data is passed ByRef as a single Short. The readers pass the first element of an array as
    ''' the start of a buffer for dataNum values read from readDataIdx on. minmax 0 reads the series
    ''' the readers treat as min, and 1 the series they treat as max.
    ''' </summary>
    Friend Declare Function DllDXGetShortData Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal chIdx As Integer, ByVal readDataIdx As Integer, ByVal minmax As Integer, ByVal dataNum As Integer, _
        ByRef data As Short, ByRef firstDataTime As Integer, ByRef firstDatamsec As Integer) As Integer
    ''' <summary>
    ''' groupNum bounds the zero-based Index of DllDXGetGroupInfo. chNumPerGroup is only reported by
    ''' DXGetInfo; the per-group counts come from DllDXGetGroupInfo.
    ''' </summary>
    Friend Declare Function DllDXGetGroupNumInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByRef groupNum As Integer, ByRef chNumPerGroup As Integer) As Integer
    ''' <summary>
    ''' groupValidFlag decides whether a group is shown at all. DXGetInfo and DXGetGroupInfo skip
    ''' every group where it is 0, but DXGetInfo still reports the full groupNum.
    ''' </summary>
    Friend Declare Function DllDXGetGroupInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal Index As Integer, ByVal name As String, ByRef channelNum As Integer, ByRef groupNo As Integer, _
        ByRef groupValidFlag As Integer) As Integer
    ''' <summary>
    ''' Maps position chIdxInGr within group groupIdx to the file-wide channel index, which
    ''' DXGetGroupInfo then passes to DllDXGetChannelInfo to get the channel's name.
    ''' </summary>
    Friend Declare Function DllDXGetGroupChInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal groupIdx As Integer, ByVal chIdxInGr As Integer, ByRef chIdx As Integer) As Integer
    ''' <summary>
    ''' startAction and stopAction are codes that fkt_DXAction turns into text; code 0 reads
    ''' differently for start and stop.
    ''' </summary>
    Friend Declare Function DllDXGetBatchInfo Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As String, _
        ByVal stopUser As String, ByRef batchValidFlag As Integer) As Integer
    ''' <summary>
    ''' Fills four text buffers and lotNo in one call; DXGetInfo empties all four fixed-length
    ''' fields first.
    ''' </summary>
    Friend Declare Function DllDXGetBatchNames Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal batchName As String, ByRef lotNo As Integer, ByVal application As String, _
        ByVal supervisor As String, ByVal manager As String) As Integer
    Friend Declare Function DllDXGetBatchComment Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal Index As Integer, ByRef CmtTime As Integer, ByRef Cmtmsec As Integer, ByVal userName As String, _
        ByVal comment As String) As Integer
    ''' <summary>
    ''' messageNum bounds the zero-based Index of DllDXGetMessage in both event readers.
    ''' </summary>
    Friend Declare Function DllDXGetMessageNum Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByRef messageNum As Integer) As Integer
    ''' <summary>
    ''' msgNo comes back zero-based and is shown plus one. action is the code fkt_DXEventType turns
    ''' into text, and msgTime with msgmsec forms the time pair.
    ''' </summary>
    Friend Declare Function DllDXGetMessage Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal Index As Integer, ByRef dataIdx As Integer, ByVal userName As String, ByRef msgNo As Integer, _
        ByVal msgStr As String, ByRef action As Integer, ByRef msgTime As Integer, _
        ByRef msgmsec As Integer) As Integer
    ''' <summary>
    ''' level is a bit value for fkt_DXAlarmLevel, alarmType is a code for sub_DXAlarmType, and
    ''' chIdx is the channel index the readers look up by name. Index runs from 0 to alarmEventNum -
    ''' 1.
    ''' </summary>
    Friend Declare Function DllDXGetAlarmEventData Lib "DllDXFileAccess" (ByVal Handle As Integer, _
        ByVal Index As Integer, ByRef chIdx As Integer, ByRef level As Integer, ByRef alarmType As Integer, _
        ByRef startDataNo As Integer, ByRef startTime As Integer, ByRef startmsec As Integer, _
        ByRef endDataNo As Integer, ByRef endTime As Integer, ByRef endmsec As Integer) As Integer

    ' Work fields the native calls fill; the text buffers are emptied before each call.
    Private serialNo As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' Each length fixes how many characters the buffer's Value holds, padded with spaces when
    ''' shorter; that is the buffer size the matching native call is given.
    ''' </summary>
    Private hardName As New VB6.FixedLengthString(16)
    Private fileText As New VB6.FixedLengthString(50)
    Private startUser As New VB6.FixedLengthString(20)
    Private stopUser As New VB6.FixedLengthString(20)
    Private batchName As New VB6.FixedLengthString(32)
    Private batchApplication As New VB6.FixedLengthString(32)
    Private batchSupervisor As New VB6.FixedLengthString(20)
    Private batchManager As New VB6.FixedLengthString(20)
    Private userName As New VB6.FixedLengthString(20)
    Private comment As New VB6.FixedLengthString(50)
    Private msgStr As New VB6.FixedLengthString(32)
    Private groupName As New VB6.FixedLengthString(16)
    Private chName As New VB6.FixedLengthString(16)
    Private chTag As New VB6.FixedLengthString(32)
    ''' <summary>
    ''' chUnit holds 6 characters, the shortest buffer here. DXGetChDataInfo and DXGetFileElements
    ''' empty it before reading a unit; the other readers pass it along without emptying it.
    ''' </summary>
    Private chUnit As New VB6.FixedLengthString(6)

    ''' <summary>
    ''' Number fields filled through ByRef native parameters. Being module-wide, they are
    ''' overwritten by whichever reader runs next: for example, trigIdx and dataNum are rewritten by
    ''' DXGetInfo, DXGetAlarmInfoEx and DXGetMeasDataEx.
    ''' </summary>
    Private startTime As Integer
    Private startmsec As Integer
    Private endTime As Integer
    Private endmsec As Integer
    Private fileType As Integer
    Private timeChangeCnt As Integer
    Private startFactor As Integer
    Private endFactor As Integer
    Private crcStatus As Integer
    Private trigIdx As Integer
    Private trigTime As Integer
    Private trig_msec As Integer
    Private interval As Integer
    Private dataNum As Integer
    Private channelNum As Integer
    Private alarmEventNum As Integer
    Private alarmLevelNum As Integer
    Private totalNum As Integer
    Private measChNum As Integer
    Private mathChNum As Integer
    Private extChNum As Integer
    Private chType As Integer
    Private decPnt As Integer
    ''' <summary>
    ''' chMin and chMax are the only Double work fields; DXGetChDataInfo hands them to the caller
    ''' unchanged.
    ''' </summary>
    Private chMin As Double
    Private chMax As Double
    Private chColor As Integer
    Private yAxis As Integer
    Private linScl As Integer
    Private logMin As Integer
    Private logMax As Integer
    Private groupNum As Integer
    Private chNumPerGroup As Integer
    ''' <summary>
    ''' Channel count of one group, written by DllDXGetGroupInfo; this is separate from
    ''' chNumPerGroup, which comes from DllDXGetGroupNumInfo.
    ''' </summary>
    Private channelNumInGroup As Integer
    Private groupNo As Integer
    Private groupValidFlag As Integer
    ''' <summary>
    ''' Channel index written by DllDXGetAlarmEventData or DllDXGetGroupChInfo and then passed back
    ''' in as the input of DllDXGetChannelInfo.
    ''' </summary>
    Private chIdx As Integer
    Private startAction As Integer
    Private stopAction As Integer
    Private batchValidFlag As Integer
    Private lotNo As Integer
    Private CmtTime As Integer
    Private Cmtmsec As Integer
    Private messageNum As Integer
    Private dataIdx As Integer
    Private msgNo As Integer
    ''' <summary>
    ''' A message's action code, kept both as the number (lEventUserInfo) and as text through
    ''' fkt_DXEventType.
    ''' </summary>
    Private msgAction As Integer
    Private msgTime As Integer
    Private msgmsec As Integer
    ''' <summary>
    ''' The raw level bit value; callers receive the mapped level from fkt_DXAlarmLevel.
    ''' </summary>
    Private alarmLevel As Integer
    Private alarmType As Integer
    Private alarmStartNo As Integer
    Private alarmStartTime As Integer
    Private alarmStartmsec As Integer
    Private alarmEndNo As Integer
    Private alarmEndTime As Integer
    Private alarmEndmsec As Integer

    ''' <summary>
    ''' Resets the work fields, so a value the next read does not set cannot carry over from the
    ''' previous file.
    ''' </summary>
    Friend Sub sub_DXClearValues()
        ' Only the number fields are reset; each reader empties the fixed-length text buffers
        ' right before the native call that fills them. No reader in this module calls this Sub,
        ' so a caller that wants cleared values calls it before the read.
        startTime = 0 : startmsec = 0 : endTime = 0 : endmsec = 0
        fileType = 0 : timeChangeCnt = 0 : startFactor = 0 : endFactor = 0 : crcStatus = 0
        trigIdx = 0 : trigTime = 0 : trig_msec = 0 : interval = 0
        dataNum = 0 : channelNum = 0 : alarmEventNum = 0 : alarmLevelNum = 0
        totalNum = 0 : measChNum = 0 : mathChNum = 0 : extChNum = 0
        chType = 0 : decPnt = 0 : chMin = 0.0 : chMax = 0.0 : chColor = 0 : yAxis = 0
        linScl = 0 : logMin = 0 : logMax = 0
        groupNum = 0 : chNumPerGroup = 0 : channelNumInGroup = 0 : groupNo = 0 : groupValidFlag = 0
        chIdx = 0 : startAction = 0 : stopAction = 0 : batchValidFlag = 0 : lotNo = 0
        CmtTime = 0 : Cmtmsec = 0 : messageNum = 0
        dataIdx = 0 : msgNo = 0 : msgAction = 0 : msgTime = 0 : msgmsec = 0
        alarmLevel = 0 : alarmType = 0 : alarmStartNo = 0 : alarmStartTime = 0 : alarmStartmsec = 0
        alarmEndNo = 0 : alarmEndTime = 0 : alarmEndmsec = 0
    End Sub

    ''' <summary>
    ''' Level bit 1, 2, 4, 8 gives alarm level 1 to 4, 16 the marker 1234, anything else 0.
    ''' </summary>
    Private Function fkt_DXAlarmLevel(ByVal lLevel As Integer) As Integer
        ' Only a single bit maps. A value with two bits set, such as 3 (bits 1 and 2), falls to
        ' Case Else and gives 0, as does 32.
        Select Case lLevel
            Case 1 : Return 1
            Case 2 : Return 2
            Case 4 : Return 3
            Case 8 : Return 4
            Case 16 : Return 1234
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Long and short text of an alarm type; an unknown type gives "".
    ''' </summary>
    Private Sub sub_DXAlarmType(ByVal lType As Integer, ByRef sType As String, ByRef sTypeShort As String)
        ' Codes 0 to 8 map; any other code, negative ones included, sets both outputs to the empty
        ' text.
        Select Case lType
            Case 0 : sType = "OFF" : sTypeShort = "OFF"
            Case 1 : sType = "Absolute value High" : sTypeShort = "H"
            Case 2 : sType = "Absolute value Low" : sTypeShort = "L"
            Case 3 : sType = "Difference High" : sTypeShort = "dH"
            Case 4 : sType = "Difference Low" : sTypeShort = "dL"
            Case 5 : sType = "Rate of change High" : sTypeShort = "rH"
            Case 6 : sType = "Rate of change Low" : sTypeShort = "rL"
            Case 7 : sType = "Delay High" : sTypeShort = "tH"
            Case 8 : sType = "Delay Low" : sTypeShort = "tL"
            Case Else : sType = "" : sTypeShort = ""
        End Select
    End Sub

    ''' <summary>
    ''' Text of a message's action code.
    ''' </summary>
    Private Function fkt_DXEventType(ByVal lAction As Integer) As String
        ' Codes 0 and 1 both read as a key entry; 5 or a negative code gives "unknown".
        Select Case lAction
            Case 0, 1 : Return "Key entry"
            Case 2 : Return "Remote entry"
            Case 3 : Return "Communication entry"
            Case 4 : Return "Event entry"
            Case Else : Return "unknown"
        End Select
    End Function

    ''' <summary>
    ''' Text of a start (bStart) or stop action code: 0 is [USER] at the start, [AUTO] at the stop.
    ''' </summary>
    Private Function fkt_DXAction(ByVal lAction As Integer, ByVal bStart As Boolean) As String
        ' IIf returns Object, which is converted to the String result; only code 0 depends on
        ' bStart.
        Select Case lAction
            Case 0 : Return IIf(bStart, "[USER]", "[AUTO]")
            Case 1 : Return "[KEY IN]"
            Case 2 : Return "[REMOTE]"
            Case 3 : Return "[COMMUNICATION]"
            Case 4 : Return "[EVENT]"
            Case 5 : Return "[SYSTEM IN]"
            ' An unknown code keeps its number in the text, so 7 gives "[UNKNOWN-7]" and -1 gives
            ' "[UNKNOWN--1]".
            Case Else : Return "[UNKNOWN-" & lAction & "]"
        End Select
    End Function

    ''' <summary>
    ''' Text of a start (bStart) or dividing condition code: 3 is a restart after a black out at the
    ''' start, the black out itself at the end.
    ''' </summary>
    Private Function fkt_DXCondition(ByVal lFactor As Integer, ByVal bStart As Boolean) As String
        ' Codes 6 to 19, anything above 20, and 0 or negative codes all give "UNKNOWN"; only code
        ' 3 depends on bStart.
        Select Case lFactor
            Case 1 : Return "Manual"
            Case 2 : Return "Auto"
            Case 3 : Return IIf(bStart, "Restart after Black Out", "Black Out")
            Case 4 : Return "TRIGGER"
            Case 5 : Return "INSAMPLE"
            Case 20 : Return "RESERVED"
            Case Else : Return "UNKNOWN"
        End Select
    End Function

    ''' <summary>
    ''' The file summary and its batch header. The file is opened by name and closed again.
    ''' lUserInfo, lBlockNum and lAlarmON have no source in a DX file and keep the caller's values.
    ''' sStartTimeEasy and sEndTimeEasy get the start and end time without the date.
    ''' </summary>
    Friend Sub DXGetInfo(ByVal sFileName As String, _
                         ByRef lCRCStatus As Integer, _
                         ByRef sFileType As String, _
                         ByRef sDeviceType As String, _
                         ByRef sSerialNo As String, _
                         ByRef sFileMessage As String, _
                         ByRef lMeasChannelCount As Integer, _
                         ByRef lMathChannelCount As Integer, _
                         ByRef lExtChannelCount As Integer, _
                         ByRef lValidDataCount As Integer, _
                         ByRef sStartTime As String, _
                         ByRef sEndTime As String, _
                         ByRef sSampleRate As String, _
                         ByRef sTimeCorrect As String, _
                         ByRef sTriggerDateTime As String, _
                         ByRef sTriggerDate As String, _
                         ByRef sTriggerTime As String, _
                         ByRef lTriggerNo As Integer, _
                         ByRef lUserInfo As Integer, _
                         ByRef sStartUser As String, _
                         ByRef sStopUser As String, _
                         ByRef sStartedBy As String, _
                         ByRef sStoppedBy As String, _
                         ByRef sStartingCond As String, _
                         ByRef sDividingCond As String, _
                         ByRef lGroupNum As Integer, _
                         ByRef lChInGrpNum As Integer, _
                         ByRef sGroupName As String, _
                         ByRef lAlarmNum As Integer, _
                         ByRef lEventNum As Integer, _
                         ByRef lBlockNum As Integer, _
                         ByRef lAlarmON As Integer, _
                         ByRef lAlarmLevels As Integer, _
                         ByRef lBatchFlag As Integer, _
                         ByRef sBatchApplication As String, _
                         ByRef sBatchSupervisor As String, _
                         ByRef sBatchManager As String, _
                         ByRef sBatchName As String, _
                         ByRef lBatchNo As Integer, _
                         ByRef sBatchCommentUser As String, _
                         ByRef sBatchCommentTime As String, _
                         ByRef sBatchComment1 As String, _
                         ByRef sBatchComment2 As String, _
                         ByRef sBatchComment3 As String, _
                         Optional ByRef sStartTimeEasy As String = "", _
                         Optional ByRef sEndTimeEasy As String = "")
10:     Dim sbError As New StringBuilder
        ' Stays 0 until DllDXopenReadFile writes the opened file's handle into it; every later
        ' call in this Sub uses it. The numeric statement labels are what Err.Erl reports in the
        ' log, so a logged number names the last labelled step reached.
        Dim lhandle As Integer
        ' Scratch for the converter's Date output; only the converter's text outputs are used
        ' here.
        Dim dtTime As Date
        ' Reused for the start, end and first comment dates; each use reads it right after the
        ' conversion that set it.
        Dim sDate As String = ""
        ' Receives the millisecond text of every conversion and is then dropped, since none of
        ' DXGetInfo's outputs carry milliseconds.
        Dim sTimeMsec As String = ""
        ' Loop index for the groups and, later, for the three comment lines.
        Dim i As Integer

20:     sbError.Append("DllDXFileAccess.DXGetInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         DllDXopenReadFile(sFileName, lhandle)

60:         serialNo.Value = ""
70:         DllDXGetCnctInfo(lhandle, serialNo.Value, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor)
80:         sSerialNo = fkt_RecorderText(serialNo.Value)
90:         ' The last hex digit of the file type tells an event file (1) from a display file (2).
            ' Hex gives upper-case digits without a prefix, so fileType 258 (hex "102") ends in
            ' "2" and reads as a display file, while 17 (hex "11") reads as an event file.
            ' DXGetMeasDataEx applies the same last-digit test.
            Select Case Right(Hex(fileType), 1)
                Case "1"
                    sFileType = "Event File"
                Case "2"
                    sFileType = "Display File"
                Case Else
                    ' Any other last digit is shown after "?:", so fileType 3 gives "?:3" and 0
                    ' gives "?:0".
                    sFileType = "?:" & Right(Hex(fileType), 1)
            End Select
100:        sTimeCorrect = CStr(timeChangeCnt)
110:        sStartingCond = fkt_DXCondition(startFactor, True)
120:        sDividingCond = fkt_DXCondition(endFactor, False)

130:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(startTime, startmsec, dtTime, sDate, sStartTimeEasy, sTimeMsec)
140:        sStartTime = sDate & " " & sStartTimeEasy
150:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(endTime, endmsec, dtTime, sDate, sEndTimeEasy, sTimeMsec)
160:        sEndTime = sDate & " " & sEndTimeEasy

170:        hardName.Value = ""
180:        fileText.Value = ""
190:        DllDXGetCommonInfo(lhandle, hardName.Value, fileText.Value, crcStatus)
200:        sDeviceType = fkt_RecorderText(hardName.Value)
210:        sFileMessage = fkt_RecorderText(fileText.Value)
220:        lCRCStatus = crcStatus

230:        DllDXGetSampleDataInfo(lhandle, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
240:        lValidDataCount = dataNum
250:        lAlarmNum = alarmEventNum
260:        lAlarmLevels = alarmLevelNum
270:        lTriggerNo = trigIdx
280:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(trigTime, trig_msec, dtTime, sTriggerDate, sTriggerTime, sTimeMsec)
290:        sTriggerDateTime = sTriggerDate & " " & sTriggerTime
300:        ' Seconds, the decimal separator and three digits of milliseconds: 50 ms gives "0.050".
            ' Integer division and Mod split the interval: 61250 gives "61", the separator, then
            ' "250". The Mod part is padded to three digits, so 1005 gives "1" and "005".
            sSampleRate = CStr(interval \ 1000) & gl_sDecSeparator & (interval Mod 1000).ToString("000")

310:        DllDXGetChannelNumInfo(lhandle, totalNum, measChNum, mathChNum, extChNum)
320:        lMeasChannelCount = measChNum
330:        lMathChannelCount = mathChNum
340:        lExtChannelCount = IIf(extChNum >= 0, extChNum, 0)

350:        DllDXGetGroupNumInfo(lhandle, groupNum, chNumPerGroup)
360:        lGroupNum = groupNum
370:        lChInGrpNum = chNumPerGroup
380:        sGroupName = ""
390:        For i = 0 To groupNum - 1
400:            groupName.Value = ""
410:            DllDXGetGroupInfo(lhandle, i, groupName.Value, channelNumInGroup, groupNo, groupValidFlag)
420:            If groupValidFlag <> 0 Then
                    ' Each valid group adds its name, its channel count in brackets and two
                    ' spaces, so two groups give "GRP1 [6]  GRP2 [4]  " with the spacing left at
                    ' the end. An invalid group adds nothing, yet lGroupNum still counts it.
                    sGroupName = sGroupName & fkt_RecorderText(groupName.Value) & " [" & CStr(channelNumInGroup) & "]  "
                End If
430:        Next i

440:        DllDXGetMessageNum(lhandle, messageNum)
450:        lEventNum = messageNum

460:        startUser.Value = ""
470:        stopUser.Value = ""
480:        DllDXGetBatchInfo(lhandle, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)
490:        sStartUser = fkt_RecorderText(startUser.Value)
500:        sStopUser = fkt_RecorderText(stopUser.Value)
510:        sStartedBy = fkt_DXAction(startAction, True)
520:        sStoppedBy = fkt_DXAction(stopAction, False)
530:        lBatchFlag = batchValidFlag

540:        batchName.Value = ""
550:        batchApplication.Value = ""
560:        batchSupervisor.Value = ""
570:        batchManager.Value = ""
580:        DllDXGetBatchNames(lhandle, batchName.Value, lotNo, batchApplication.Value, batchSupervisor.Value, batchManager.Value)
590:        sBatchName = fkt_RecorderText(batchName.Value)
600:        lBatchNo = lotNo
610:        sBatchApplication = fkt_RecorderText(batchApplication.Value)
620:        sBatchSupervisor = fkt_RecorderText(batchSupervisor.Value)
630:        sBatchManager = fkt_RecorderText(batchManager.Value)

640:        ' Three comment lines; the user and time of the first stand for the header.
            ' Each pass resets CmtTime, Cmtmsec and both text buffers before the call. A line the
            ' native side leaves untouched therefore shows as empty with time 0, not with the
            ' previous line's values.
            For i = 0 To 2
650:            CmtTime = 0
660:            Cmtmsec = 0
670:            userName.Value = ""
680:            comment.Value = ""
690:            DllDXGetBatchComment(lhandle, i, CmtTime, Cmtmsec, userName.Value, comment.Value)
700:            Select Case i
                    Case 0
                        sBatchComment1 = fkt_RecorderText(comment.Value)
                        sBatchCommentUser = fkt_RecorderText(userName.Value)
                        ' sBatchCommentTime first receives the time-only text from the converter,
                        ' the same slot sStartTimeEasy fills above, and the next line puts the
                        ' date in front.
                        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(CmtTime, Cmtmsec, dtTime, sDate, sBatchCommentTime, sTimeMsec)
                        sBatchCommentTime = sDate & " " & sBatchCommentTime
                    Case 1
                        sBatchComment2 = fkt_RecorderText(comment.Value)
                    Case 2
                        sBatchComment3 = fkt_RecorderText(comment.Value)
                End Select
710:        Next i

720:        DllDXcloseReadFile(lhandle)
730:
        Catch ex As Exception
740:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
750:        sbError.Append(ex.ToString()).AppendLine()
760:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub ' DXGetInfo

    ''' <summary>
    ''' One channel's settings by its zero-based chIndex; the channel number is the number in its
    ''' name. The file is opened by name and closed again.
    ''' </summary>
    Friend Sub DXGetChDataInfo(ByVal sFileName As String, ByVal chIndex As Integer, _
                               ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, _
                               ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, _
                               ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, _
                               ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, _
                               ByRef lChannellogMax As Integer)
10:     Dim sbError As New StringBuilder
        ' Set by the open call. The file is closed before any text is filtered, so the formatting
        ' steps below work only on the module buffers.
        Dim lhandle As Integer

20:     sbError.Append("DllDXFileAccess.DXGetChDataInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         DllDXopenReadFile(sFileName, lhandle)
60:         chName.Value = ""
70:         chTag.Value = ""
80:         chUnit.Value = ""
90:         DllDXGetChannelInfo(lhandle, chIndex, chType, chName.Value, chTag.Value, chUnit.Value, decPnt, chMin, chMax, chColor, yAxis, linScl, logMin, logMax)
100:        DllDXcloseReadFile(lhandle)

110:        sChannelName = fkt_RecorderText(chName.Value)
120:        iChannelNo = CShort(Val(fkt_StrFilter(sChannelName, "0123456789", True)))
130:        sChannelTag = fkt_RecorderText(chTag.Value)
140:        sChannelUnit = fkt_RecorderText(chUnit.Value)
150:        lChannelType = chType
160:        lChannelDecPoint = decPnt
170:        lChannelColor = chColor
180:        dChannelMinVal = chMin
190:        dChannelMaxVal = chMax
200:        lChannelyAxis = yAxis
210:        lChannellinScl = linScl
220:        lChannellogMin = logMin
230:        lChannellogMax = logMax
240:
        Catch ex As Exception
250:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
260:        sbError.Append(ex.ToString()).AppendLine()
270:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub ' DXGetChDataInfo

    ''' <summary>
    ''' One row per channel in file order: channel number (as a caller puts it in sChIndex), name,
    ''' unit, decimal places and linear-scale flag. The file is opened by name and closed again.
    ''' </summary>
    Friend Function DXGetFileElements(ByVal sFileName As String) As Array
10:     Dim sbError As New StringBuilder
        Dim lhandle As Integer
        ' Starts with no rows and five columns; the caller gets this when the open or the count
        ' throws before the ReDim. A file reporting totalNum 0 also gives zero rows, since the
        ' ReDim to -1 keeps the row dimension empty.
        Dim arElements(-1, 4) As String
        ' Column 0 is Val of the name's digits: "CH05" gives "05" and then "5", "M1A2" gives "12",
        ' and a name without digits gives "0".
        Dim sName As String
        ' The row index is also the channel index passed to DllDXGetChannelInfo, so the rows
        ' follow the file's channel order.
        Dim i As Integer

20:     sbError.Append("DllDXFileAccess.DXGetFileElements").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         DllDXopenReadFile(sFileName, lhandle)
60:         totalNum = 0
70:         DllDXGetChannelNumInfo(lhandle, totalNum, measChNum, mathChNum, extChNum)
80:         ReDim arElements(totalNum - 1, 4)
90:         For i = 0 To totalNum - 1
100:            chName.Value = ""
110:            chUnit.Value = ""
120:            DllDXGetChannelInfo(lhandle, i, chType, chName.Value, chTag.Value, chUnit.Value, decPnt, chMin, chMax, chColor, yAxis, linScl, logMin, logMax)
130:            sName = fkt_RecorderText(chName.Value)
140:            arElements(i, 0) = CStr(Val(fkt_StrFilter(sName, "0123456789", True)))
150:            arElements(i, 1) = sName
160:            arElements(i, 2) = fkt_RecorderText(chUnit.Value)
170:            arElements(i, 3) = CStr(decPnt)
180:            arElements(i, 4) = CStr(linScl)
190:        Next i
200:        DllDXcloseReadFile(lhandle)
210:
        Catch ex As Exception
220:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
230:        sbError.Append(ex.ToString()).AppendLine()
240:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
250:    Return arElements
    End Function ' DXGetFileElements

    ''' <summary>
    ''' Reads iValidNum samples of the channels in columns 1 to UBound(sChIndex) - 1 (column z is
    ''' channel index z - 1) into rows 1 to iValidNum of dDatamin and, unless bEventFile, dDatamax,
    ''' scaled by iDecPoint(z); row 0 of both gets the channel number Val(sChIndex(z)). The sample
    ''' times come from the first column's channel, into index 0 to iValidNum - 1 of the time arrays.
    ''' The caller sizes all arrays. The file is opened by name and closed again.
    ''' </summary>
    Friend Sub DXGetMeasData(ByVal sFileName As String, _
                             ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, _
                             ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
                             ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, _
                             Optional ByRef bEventFile As Boolean = False)
10:     Dim sbError As New StringBuilder
        ' Opened by this Sub and closed after the time loop.
        Dim lhandle As Integer
        ' ReDim data(iValidNum) gives iValidNum + 1 elements, one more than each read asks for.
        ' data(0) is passed by reference as the start of that buffer, and the same buffer is
        ' refilled for every channel and series.
        Dim data() As Short
        ' Column index into sChIndex, iDecPoint and the result arrays, with z - 1 as the channel
        ' index. With UBound(sChIndex) = 4 the loop reads channels 0, 1 and 2 into columns 1 to 3.
        Dim z As Integer
        ' Sample index; samples land in rows w + 1, so row 0 stays free for the channel number.
        Dim w As Integer
        ' In the time loop each read asks channel 0 for one sample starting at w, so these two
        ' hold that sample's time pair; the value read into data(0) there is not used.
        Dim firstDataTime As Integer
        Dim firstDatamsec As Integer
        ' Scratch for the converter's Date output; only its texts reach the caller's arrays.
        Dim dtTime As Date

20:     sbError.Append("DllDXFileAccess.DXGetMeasData").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         ReDim data(iValidNum)
60:         DllDXopenReadFile(sFileName, lhandle)
70:         For z = 1 To UBound(sChIndex) - 1
80:             DllDXGetShortData(lhandle, z - 1, 0, 0, iValidNum, data(0), firstDataTime, firstDatamsec)
90:             For w = 0 To iValidNum - 1
100:                dDatamin(w + 1, z) = AddDecimal(data(w), iDecPoint(z))
110:            Next w
120:            dDatamin(0, z) = Val(sChIndex(z))
130:            dDatamax(0, z) = Val(sChIndex(z))
140:            ' Event files hold no max series.
                ' When bEventFile is True, only row 0 of dDatamax is written; rows 1 and up keep
                ' whatever the caller put there.
                If Not bEventFile Then
150:                DllDXGetShortData(lhandle, z - 1, 0, 1, iValidNum, data(0), firstDataTime, firstDatamsec)
160:                For w = 0 To iValidNum - 1
170:                    dDatamax(w + 1, z) = AddDecimal(data(w), iDecPoint(z))
180:                Next w
190:            End If
200:        Next z

210:        For w = 0 To iValidNum - 1
220:            DllDXGetShortData(lhandle, 0, w, 0, 1, data(0), firstDataTime, firstDatamsec)
230:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(firstDataTime, firstDatamsec, dtTime, sDate(w), sTimeEasy(w), sTimeMsec(w))
240:            sTime(w) = sDate(w) & " " & sTimeEasy(w)
250:        Next w
260:        DllDXcloseReadFile(lhandle)
270:
        Catch ex As Exception
280:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
290:        sbError.Append(ex.ToString()).AppendLine()
300:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub ' DXGetMeasData

    ''' <summary>
    ''' The DXGetInfo outputs as a String(n, 1) of label and value, the label being the output's name
    ''' without its type prefix; each pair is added to obj_lstview as "label: value" when one is given.
    ''' </summary>
    Friend Function fkt_ReadDXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
10:     Dim sbError As New StringBuilder
        ' Forty-three labels in the same order as DXGetInfo's ByRef outputs after sFileName, where
        ' label n belongs to v(n). Adding an output to DXGetInfo needs a label here at the same
        ' position and larger v and arInfo. The two optional time-only outputs are not passed and
        ' have no label.
        Dim arLabel() As String = {"CRCStatus", "FileType", "DeviceType", "SerialNo", "FileMessage", "MeasChannelCount", _
                                   "MathChannelCount", "ExtChannelCount", "ValidDataCount", "StartTime", "EndTime", "SampleRate", _
                                   "TimeCorrect", "TriggerDateTime", "TriggerDate", "TriggerTime", "TriggerNo", "UserInfo", _
                                   "StartUser", "StopUser", "StartedBy", "StoppedBy", "StartingCond", "DividingCond", "GroupNum", _
                                   "ChInGrpNum", "GroupName", "AlarmNum", "EventNum", "BlockNum", "AlarmON", "AlarmLevels", _
                                   "BatchFlag", "BatchApplication", "BatchSupervisor", "BatchManager", "BatchName", "BatchNo", _
                                   "BatchCommentUser", "BatchCommentTime", "BatchComment1", "BatchComment2", "BatchComment3"}
        ' Object slots passed to typed ByRef parameters: VB converts each slot in, makes the call
        ' and copies the typed result back. Nothing therefore goes in as 0 for the Integer
        ' outputs, and UserInfo, BlockNum and AlarmON come back as 0 because DXGetInfo never sets
        ' them.
        Dim v(42) As Object
        ' Sized 43 by 2 to match the labels. DXGetInfo logs its own failures and returns, so a
        ' failed read still gets paired with whatever the slots hold; only an exception in the
        ' pairing returns this blank array.
        Dim arInfo(42, 1) As String

20:     sbError.Append("DllDXFileAccess.fkt_ReadDXFileInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         DXGetInfo(sFileName, v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10), v(11), v(12), v(13), _
                      v(14), v(15), v(16), v(17), v(18), v(19), v(20), v(21), v(22), v(23), v(24), v(25), v(26), v(27), v(28), _
                      v(29), v(30), v(31), v(32), v(33), v(34), v(35), v(36), v(37), v(38), v(39), v(40), v(41), v(42))
60:         arInfo = fkt_FileInfoPairs(arLabel, v, obj_lstview)
        Catch ex As Exception
120:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
130:        sbError.Append(ex.ToString()).AppendLine()
140:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
150:    Return arInfo
    End Function ' fkt_ReadDXFileInfo

    ''' <summary>
    ''' One message by its zero-based EventNo; sEventTime holds date and time. The file is opened by
    ''' name and closed again.
    ''' </summary>
    Friend Sub DXGetEventInfo(ByVal sFileName As String, ByVal EventNo As Integer, _
                              ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, _
                              ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, _
                              ByRef sEventStr As String, ByRef sEventUser As String)
10:     Dim sbError As New StringBuilder
        ' Opened and closed around the single message read, so nothing stays open after the call
        ' returns.
        Dim lhandle As Integer
        ' Scratch for the converter's Date output. sEventTime first receives the converter's
        ' time-only text and then gets the date put in front, as in DXGetInfo.
        Dim dtTime As Date
        ' Receives the millisecond text and is dropped; this Sub has no millisecond output.
        Dim sTimeMsec As String = ""

20:     sbError.Append("DllDXFileAccess.DXGetEventInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         msgStr.Value = ""
60:         userName.Value = ""
70:         DllDXopenReadFile(sFileName, lhandle)
80:         DllDXGetMessage(lhandle, EventNo, dataIdx, userName.Value, msgNo, msgStr.Value, msgAction, msgTime, msgmsec)
90:         DllDXcloseReadFile(lhandle)

100:        lEventScanNo = dataIdx
110:        ' msgNo is zero-based in the file, the number shown one-based.
            lEventMessageNo = msgNo + 1
120:        sEventStr = fkt_RecorderText(msgStr.Value)
130:        sEventUser = fkt_RecorderText(userName.Value)
140:        lEventUserInfo = msgAction
150:        sEventDataType = fkt_DXEventType(msgAction)
160:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, dtTime, sEventDate, sEventTime, sTimeMsec)
170:        sEventTime = sEventDate & " " & sEventTime
180:
        Catch ex As Exception
190:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
200:        sbError.Append(ex.ToString()).AppendLine()
210:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub ' DXGetEventInfo

    ''' <summary>
    ''' All messages of the file, all in group 0 "ALL". With bDemoVersion the messages whose index
    ''' ends in 0 or 5 show "DEMO" for text, user and type. The list is returned as far as it got.
    ''' </summary>
    Friend Function DXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
10:     Dim sbError As New StringBuilder
        ' Grows by one entry per message in index order; when an exception stops the loop, the
        ' entries read so far are returned.
        Dim retList As New List(Of cls_ListEvents)
        Dim aEvent As cls_ListEvents
        ' The caller's Long handle narrowed with CInt. A value outside the Integer range throws
        ' there, which is logged, and an empty list is returned.
        Dim intern_Handle As Integer
        Dim dtTime As Date
        ' ia is both the index passed to DllDXGetMessage and the stored EventNo, and the demo test
        ' uses it. With bDemoVersion, messages 0, 5, 10, ... lose text, user and type, while their
        ' numbers, dates and times stay.
        Dim ia As Integer

20:     sbError.Append("DllDXFileAccess.DXGetEventInfoEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         intern_Handle = CInt(lhandle)
60:         If lhandle = 0 Then
                ' Only a zero handle opens the file here, and intern_Handle then takes the new
                ' handle. The close below tests lhandle the same way.
                DllDXopenReadFile(sFileName, intern_Handle)
            End If
70:         messageNum = 0
80:         DllDXGetMessageNum(intern_Handle, messageNum)
90:         For ia = 0 To messageNum - 1
100:            aEvent = New cls_ListEvents
110:            msgStr.Value = ""
120:            userName.Value = ""
130:            DllDXGetMessage(intern_Handle, ia, dataIdx, userName.Value, msgNo, msgStr.Value, msgAction, msgTime, msgmsec)
140:            aEvent.EventNo = ia
150:            aEvent.lEventScanNo = dataIdx
160:            aEvent.lEventMessageNo = msgNo + 1
170:            aEvent.sEventStr = fkt_RecorderText(msgStr.Value)
180:            aEvent.sEventUser = fkt_RecorderText(userName.Value)
190:            aEvent.lEventUserInfo = msgAction
200:            aEvent.sEventActDataType = fkt_DXEventType(msgAction)
210:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, dtTime, aEvent.sEventDate, aEvent.sEventTime, aEvent.sEventTimeWithMsec)
220:            aEvent.lTimeInSec = msgTime
230:            aEvent.lTimeInMSec = msgmsec
240:            aEvent.lEventGroupID = 0
250:            aEvent.sEventGroupName = "ALL"
260:            If bDemoVersion And ia Mod 5 = 0 Then
270:                aEvent.sEventStr = "DEMO"
280:                aEvent.sEventUser = "DEMO"
290:                aEvent.sEventActDataType = "DEMO"
300:            End If
310:            retList.Add(aEvent)
320:        Next ia
330:        If lhandle = 0 Then
                ' A handle the caller passed in is left open for further reads; only a file opened
                ' above is closed.
                DllDXcloseReadFile(intern_Handle)
            End If
340:
        Catch ex As Exception
350:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
360:        sbError.Append(ex.ToString()).AppendLine()
370:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
380:    Return retList
    End Function ' DXGetEventInfoEx

    ''' <summary>
    ''' One alarm by its zero-based alarmNo, with start and end; the channel number is the number in
    ''' the channel's name. The file is opened by name and closed again.
    ''' </summary>
    Friend Sub DXGetAlarmInfo(ByVal sFileName As String, ByVal alarmNo As Integer, _
                              ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
                              ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, _
                              ByRef sAlarmType As String, ByRef lAlarmLevel As Integer)
10:     Dim sbError As New StringBuilder
        ' Opened and closed around the two reads; the alarm's chIdx is looked up on the same
        ' handle before closing.
        Dim lhandle As Integer
        Dim dtTime As Date
        ' Receives the time-only text of both conversions and is dropped. sAlarmStartTime and
        ' sAlarmEndTime take the converter's last text output, the slot DXGetAlarmInfoEx stores in
        ' its WithMsec fields.
        Dim sTimeEasy As String = ""
        ' The short type text is computed and dropped here; DXGetAlarmInfoEx keeps it.
        Dim sTypeShort As String = ""

20:     sbError.Append("DllDXFileAccess.DXGetAlarmInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         DllDXopenReadFile(sFileName, lhandle)
60:         DllDXGetAlarmEventData(lhandle, alarmNo, chIdx, alarmLevel, alarmType, alarmStartNo, alarmStartTime, alarmStartmsec, alarmEndNo, alarmEndTime, alarmEndmsec)
70:         chName.Value = ""
80:         DllDXGetChannelInfo(lhandle, chIdx, chType, chName.Value, chTag.Value, chUnit.Value, decPnt, chMin, chMax, chColor, yAxis, linScl, logMin, logMax)
90:         DllDXcloseReadFile(lhandle)

100:        lAlarmChannelNo = CInt(Val(fkt_StrFilter(chName.Value, "0123456789", True)))
110:        lAlarmLevel = fkt_DXAlarmLevel(alarmLevel)
120:        lAlarmStartNo = alarmStartNo
130:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(alarmStartTime, alarmStartmsec, dtTime, sAlarmStartDate, sTimeEasy, sAlarmStartTime)
140:        lAlarmEndNo = alarmEndNo
150:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(alarmEndTime, alarmEndmsec, dtTime, sAlarmEndDate, sTimeEasy, sAlarmEndTime)
160:        sub_DXAlarmType(alarmType, sAlarmType, sTypeShort)
170:
        Catch ex As Exception
180:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
190:        sbError.Append(ex.ToString()).AppendLine()
200:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub ' DXGetAlarmInfo

    ''' <summary>
    ''' All alarms of the file with start and end; DX alarms carry no action. With bDemoVersion the
    ''' alarms whose index ends in 0 or 5 show "DEMO" for texts, dates and times. The list is
    ''' returned as far as it got.
    ''' </summary>
    Friend Function DXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
10:     Dim sbError As New StringBuilder
        ' One entry per alarm in index order; if an exception stops the loop, the list is returned
        ' partly filled.
        Dim retList As New List(Of cls_ListAlarmValues)
        Dim aAlarm As cls_ListAlarmValues
        ' The caller's Long handle narrowed with CInt; a value outside the Integer range throws
        ' there and an empty list is returned.
        Dim intern_Handle As Integer
        Dim dtTime As Date
        ' Alarm index for DllDXGetAlarmEventData and for the demo test. Alarms 0, 5, 10, ... get
        ' "DEMO" texts but keep their channel number, level, sample numbers and the time values
        ' the converter returns.
        Dim ia As Integer

20:     sbError.Append("DllDXFileAccess.DXGetAlarmInfoEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         intern_Handle = CInt(lhandle)
60:         If lhandle = 0 Then
                ' Opens only for a zero handle. The alarm count below comes from
                ' DllDXGetSampleDataInfo, which also rewrites the trigger, interval, dataNum and
                ' channel-count work fields.
                DllDXopenReadFile(sFileName, intern_Handle)
            End If
70:         alarmEventNum = 0
80:         DllDXGetSampleDataInfo(intern_Handle, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
90:         For ia = 0 To alarmEventNum - 1
100:            aAlarm = New cls_ListAlarmValues
110:            DllDXGetAlarmEventData(intern_Handle, ia, chIdx, alarmLevel, alarmType, alarmStartNo, alarmStartTime, alarmStartmsec, alarmEndNo, alarmEndTime, alarmEndmsec)
120:            chName.Value = ""
130:            DllDXGetChannelInfo(intern_Handle, chIdx, chType, chName.Value, chTag.Value, chUnit.Value, decPnt, chMin, chMax, chColor, yAxis, linScl, logMin, logMax)
140:            aAlarm.sAlarmChannelName = fkt_RecorderText(chName.Value)
150:            aAlarm.lAlarmChannelNo = CInt(Val(fkt_StrFilter(aAlarm.sAlarmChannelName, "0123456789", True)))
160:            aAlarm.lAlarmLevel = fkt_DXAlarmLevel(alarmLevel)
170:            aAlarm.lAlarmStartNo = alarmStartNo
180:            aAlarm.lAlarmStartTimeInSec = DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(alarmStartTime, alarmStartmsec, dtTime, aAlarm.sAlarmStartDate, aAlarm.sAlarmStartTime, aAlarm.sAlarmStartTimeWithMsec)
190:            aAlarm.lAlarmEndTimeInSec = DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(alarmEndTime, alarmEndmsec, dtTime, aAlarm.sAlarmEndDate, aAlarm.sAlarmEndTime, aAlarm.sAlarmEndTimeWithMsec)
200:            sub_DXAlarmType(alarmType, aAlarm.sAlarmType, aAlarm.sAlarmTypeShort)
210:            If bDemoVersion And ia Mod 5 = 0 Then
220:                aAlarm.sAlarmChannelName = "DEMO"
230:                aAlarm.sAlarmStartDate = "DEMO"
240:                aAlarm.sAlarmStartTime = "DEMO"
250:                aAlarm.sAlarmEndDate = "DEMO"
260:                aAlarm.sAlarmEndTime = "DEMO"
270:                aAlarm.sAlarmType = "DEMO"
280:                aAlarm.sAlarmTypeShort = "DEMO"
290:            End If
300:            retList.Add(aAlarm)
310:        Next ia
320:        If lhandle = 0 Then
                ' A caller's handle stays open; only the file opened above is closed.
                DllDXcloseReadFile(intern_Handle)
            End If
330:
        Catch ex As Exception
340:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
350:        sbError.Append(ex.ToString()).AppendLine()
360:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
370:    Return retList
    End Function ' DXGetAlarmInfoEx

    ''' <summary>
    ''' The valid groups of the file, one array element each: name, channel count and the channel
    ''' numbers as "n,n,". Arrays stay as passed when the file has no valid group.
    ''' </summary>
    Friend Sub DXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, _
                              ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
10:     Dim sbError As New StringBuilder
        ' The caller's Long handle narrowed with CInt; zero means this Sub opens and closes the
        ' file itself.
        Dim intern_Handle As Integer
        ' Group index in the file, passed to both DllDXGetGroupInfo and DllDXGetGroupChInfo. Once
        ' an invalid group is skipped, it no longer equals k.
        Dim i As Integer
        ' Position within the group. Each channel's name digits are appended with a comma, so
        ' channels CH01, CH02 and CH10 give "1,2,10,".
        Dim j As Integer
        ' Index of the last filled array element, where -1 means none yet. Each valid group raises
        ' it by one, and ReDim Preserve grows all three arrays to k. Valid groups 1 and 3 of a
        ' file therefore land in elements 0 and 1, and a longer array from the caller is cut to
        ' the valid count.
        Dim k As Integer = -1

20:     sbError.Append("DllDXFileAccess.DXGetGroupInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         intern_Handle = CInt(lhandle)
60:         If lhandle = 0 Then
                ' Opens only for a zero handle; intern_Handle then holds the new handle.
                DllDXopenReadFile(sFileName, intern_Handle)
            End If
70:         groupNum = 0
80:         DllDXGetGroupNumInfo(intern_Handle, groupNum, chNumPerGroup)
90:         For i = 0 To groupNum - 1
100:            groupName.Value = ""
110:            DllDXGetGroupInfo(intern_Handle, i, groupName.Value, channelNumInGroup, groupNo, groupValidFlag)
120:            If groupValidFlag <> 0 Then
130:                k = k + 1
140:                ReDim Preserve arGroupName(k)
150:                ReDim Preserve arGroupChannelCount(k)
160:                ReDim Preserve arGroupChannel(k)
170:                arGroupName(k) = fkt_RecorderText(groupName.Value)
180:                arGroupChannelCount(k) = channelNumInGroup
190:                arGroupChannel(k) = ""
200:                For j = 0 To channelNumInGroup - 1
210:                    DllDXGetGroupChInfo(intern_Handle, i, j, chIdx)
220:                    chName.Value = ""
230:                    DllDXGetChannelInfo(intern_Handle, chIdx, chType, chName.Value, chTag.Value, chUnit.Value, decPnt, chMin, chMax, chColor, yAxis, linScl, logMin, logMax)
240:                    arGroupChannel(k) = arGroupChannel(k) & CStr(Val(fkt_StrFilter(chName.Value, "0123456789", True))) & ","
250:                Next j
260:            End If
270:        Next i
280:        If lhandle = 0 Then
                ' A caller's handle stays open; only the file opened above is closed.
                DllDXcloseReadFile(intern_Handle)
            End If
290:
        Catch ex As Exception
300:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
310:        sbError.Append(ex.ToString()).AppendLine()
320:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub ' DXGetGroupInfo

    ''' <summary>
    ''' The measured values of the chosen channels as a list, channel by channel in file order: all
    ''' channels, those whose number is in sIncludeChannel, and without those in sExcludeChannel.
    ''' The first series goes to ValueMin, the second to ValueMax (a copy in event files). The time
    ''' arrays are sized to the sample count and filled from the first chosen channel. With
    ''' bDemoVersion every 5th sample is blanked: values 0, texts "DEMO".
    ''' </summary>
    Friend Function DXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, _
                                    ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
                                    Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, _
                                    Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
10:     Dim sbError As New StringBuilder
        ' One entry per chosen channel and sample, channel by channel: 3 channels with 100 samples
        ' give 300 entries, the first channel's in positions 0 to 99.
        Dim clslist As New List(Of cls_ListMeasurementValues)
        Dim actvalueObj As cls_ListMeasurementValues
        ' The caller's Long handle narrowed with CInt; zero means this function opens and closes
        ' the file itself.
        Dim intern_Handle As Integer
        ' Three parallel lists with one entry per chosen channel, holding its file index, the
        ' number from its name and its decimal places; position x in one list matches position x
        ' in the others.
        Dim lChIdx As New List(Of Integer)
        Dim lChNo As New List(Of Integer)
        Dim lChDec As New List(Of Integer)
        ' Nothing means no filter of that kind; a list is built only when the caller passes an
        ' array.
        Dim lInclude As List(Of String) = Nothing
        Dim lExclude As List(Of String) = Nothing
        ' True when the last hex digit of fileType is "1", the same test DXGetInfo uses for "Event
        ' File"; in that case the second series is not read.
        Dim bEventFile As Boolean
        ' Val of the channel name's digits: "CH05" gives 5, and a name without digits gives 0.
        Dim iChNo As Integer
        ' Sized dataNum + 1 and reused for every chosen channel; each bulk read fills it from
        ' index 0.
        Dim dataMin() As Short
        ' In event files this array is replaced by a clone of dataMin, so ValueMin and ValueMax
        ' are equal for every sample there.
        Dim dataMax() As Short
        ' The sample times come from the first chosen channel only and are shared by every
        ' channel's entries. When no channel is chosen, the arrays are still resized but left
        ' unfilled, and the list stays empty.
        Dim lSec() As Integer
        Dim lMsec() As Integer
        ' Date and time text per sample. These and the caller's time arrays are sized dataNum + 1,
        ' so their last element is never filled.
        Dim sDateTime() As String
        ' Scratch for the converter's Date output; only its texts are kept.
        Dim dtTime As Date
        Dim firstDataTime As Integer
        Dim firstDatamsec As Integer
        Dim x As Integer
        ' In the time loop, sTime(w) takes the converter's last text output and sTimeMsec(w) only
        ' the three millisecond digits, so 7 ms gives "007". sTimeMsec is not blanked in demo
        ' mode.
        Dim w As Integer

20:     sbError.Append("DllDXFileAccess.DXGetMeasDataEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         intern_Handle = CInt(lhandle)
60:         If lhandle = 0 Then
                ' Opens only for a zero handle; intern_Handle then holds the new handle.
                DllDXopenReadFile(sFileName, intern_Handle)
            End If
70:         serialNo.Value = ""
80:         fileType = 0
90:         DllDXGetCnctInfo(intern_Handle, serialNo.Value, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor)
100:        bEventFile = (Right(Hex(fileType), 1) = "1")
110:        dataNum = 0
120:        DllDXGetSampleDataInfo(intern_Handle, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
130:        totalNum = 0
140:        DllDXGetChannelNumInfo(intern_Handle, totalNum, measChNum, mathChNum, extChNum)

150:        ' Channels are matched on the number in their name, e.g. "CH05" on "5".
            ' Entries are compared as text with iChNo.ToString, so "5" selects "CH05" but "05" or
            ' " 5" selects nothing. A number in both lists is left out, since the exclude test
            ' must pass as well, and a name without digits has number 0 and matches "0".
            If sIncludeChannel IsNot Nothing Then lInclude = clsConvert.ConvArray2ListObject(sIncludeChannel)
160:        If sExcludeChannel IsNot Nothing Then lExclude = clsConvert.ConvArray2ListObject(sExcludeChannel)
170:        For x = 0 To totalNum - 1
180:            chName.Value = ""
190:            DllDXGetChannelInfo(intern_Handle, x, chType, chName.Value, chTag.Value, chUnit.Value, decPnt, chMin, chMax, chColor, yAxis, linScl, logMin, logMax)
200:            iChNo = CInt(Val(fkt_StrFilter(chName.Value, "0123456789", True)))
210:            If (lInclude Is Nothing OrElse lInclude.Contains(iChNo.ToString)) AndAlso _
                   (lExclude Is Nothing OrElse Not lExclude.Contains(iChNo.ToString)) Then
220:                lChIdx.Add(x)
230:                lChNo.Add(iChNo)
240:                lChDec.Add(decPnt)
250:            End If
260:        Next x

270:        ReDim dataMin(dataNum)
280:        ReDim dataMax(dataNum)
290:        ReDim lSec(dataNum)
300:        ReDim lMsec(dataNum)
310:        ReDim sDateTime(dataNum)
320:        ReDim sDate(dataNum)
330:        ReDim sTime(dataNum)
340:        ReDim sTimeEasy(dataNum)
350:        ReDim sTimeMsec(dataNum)
360:        If lChIdx.Count > 0 Then
370:            For w = 0 To dataNum - 1
380:                DllDXGetShortData(intern_Handle, lChIdx(0), w, 0, 1, dataMin(0), firstDataTime, firstDatamsec)
390:                DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(firstDataTime, firstDatamsec, dtTime, sDate(w), sTimeEasy(w), sTime(w))
400:                sDateTime(w) = sDate(w) & " " & sTimeEasy(w)
410:                sTimeMsec(w) = firstDatamsec.ToString("000")
420:                lSec(w) = firstDataTime
430:                lMsec(w) = firstDatamsec
440:            Next w
450:        End If

460:        For x = 0 To lChIdx.Count - 1
470:            DllDXGetShortData(intern_Handle, lChIdx(x), 0, 0, dataNum, dataMin(0), firstDataTime, firstDatamsec)
480:            If bEventFile Then
490:                dataMax = CType(dataMin.Clone, Short())
500:            Else
510:                DllDXGetShortData(intern_Handle, lChIdx(x), 0, 1, dataNum, dataMax(0), firstDataTime, firstDatamsec)
520:            End If
530:            For w = 0 To dataNum - 1
540:                actvalueObj = New cls_ListMeasurementValues
550:                actvalueObj.Channel = lChNo(x)
560:                actvalueObj.ChannelIndex = lChIdx(x)
570:                actvalueObj.DecPoint = lChDec(x)
580:                actvalueObj.MeasurementIndex = w
590:                actvalueObj.ValueMin = AddDecimal(dataMin(w), lChDec(x))
600:                actvalueObj.ValueMax = AddDecimal(dataMax(w), lChDec(x))
610:                actvalueObj.lTimeInSec = lSec(w)
620:                actvalueObj.lTimeInMSec = lMsec(w)
630:                ' Every 5th sample (0, 5, 10, ...) is blanked; the shared time texts stay "DEMO"
                    ' for the later channels too.
                    If bDemoVersion And w Mod 5 = 0 Then
640:                    actvalueObj.ValueMin = 0
650:                    actvalueObj.ValueMax = 0
660:                    sDate(w) = "DEMO"
670:                    sDateTime(w) = "DEMO"
680:                    sTime(w) = "DEMO"
690:                    sTimeEasy(w) = "DEMO"
700:                End If
710:                actvalueObj.sDate = sDate(w)
720:                actvalueObj.sDateTime = sDateTime(w)
730:                actvalueObj.sTime = sTime(w)
740:                actvalueObj.sTimeEasy = sTimeEasy(w)
750:                actvalueObj.sTimeMsec = sTimeMsec(w)
760:                clslist.Add(actvalueObj)
770:            Next w
780:        Next x
790:        If lhandle = 0 Then
                ' A caller's handle stays open; only the file opened above is closed.
                DllDXcloseReadFile(intern_Handle)
            End If
800:
        Catch ex As Exception
810:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
820:        sbError.Append(ex.ToString()).AppendLine()
830:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
840:    Return clslist
    End Function ' DXGetMeasDataEx
#End Region
End Module
