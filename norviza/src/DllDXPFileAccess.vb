Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Readers of DXP display and event files over the native library "DllDXPFileAccess". Every reader
''' follows the handle rule: with lhandle 0 the file is opened by name and closed again, any other
''' handle is used and left open. Errors are logged through clsLog and never rethrown, so outputs
''' come back as far as they got; a file that cannot be opened leaves them as they were.
''' </summary>
Module DllDXPFileAccess
#Region "DLL declare"
    ''' <summary>
    ''' File kinds in the type the open call and DllDXPGetCnctInfo return.
    ''' </summary>
    Private Const DllDXP_FType_evtMask As Integer = 1
    ''' <summary>
    ''' Only DXPGetInfo tests this bit. The data readers test just the event bit to decide whether a
    ''' max series exists.
    ''' </summary>
    Private Const DllDXP_FType_dspMask As Integer = 2

    ''' <summary>
    ''' Signature status: -1 unsigned, 0 pass, 1 fail.
    ''' </summary>
    Private Const DllDXP_SignStatus_Unsigned As Integer = -1
    ''' <summary>
    ''' DXPGetSignData maps these three codes to text. Only Unsigned also stops the sign date and
    ''' time from being filled.
    ''' </summary>
    Private Const DllDXP_SignStatus_Pass As Integer = 0
    ''' <summary>
    ''' Compared by value in a Select Case, so any status other than -1, 0 or 1 falls through to
    ''' "unknown".
    ''' </summary>
    Private Const DllDXP_SignStatus_Fail As Integer = 1

    ''' <summary>
    ''' Unlike DXADV, the file type comes back before the handle.
    ''' </summary>
    Friend Declare Function DllDXPopenReadFile Lib "DllDXPFileAccess" (ByVal Filename As String, ByRef fileType As Integer, ByRef Handle As Integer) As Integer
    ''' <summary>
    ''' Each reader calls this only when it opened the file itself, that is when lhandle is 0.
    ''' DXPGetUserInfo always opens by name and so always closes.
    ''' </summary>
    Friend Declare Sub DllDXPcloseReadFile Lib "DllDXPFileAccess" (ByVal Handle As Integer)

    ' Internal File Info; fileType again, for readers handed an open handle
    Friend Declare Function DllDXPGetCnctInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal serialNo As String, ByRef fileType As Integer,
            ByRef startTime As Integer, ByRef startmsec As Integer,
            ByRef endTime As Integer, ByRef endmsec As Integer, ByRef timeChangeCnt As Integer,
            ByRef startFactor As Integer, ByRef endFactor As Integer) As Integer
    ' Common Info
    Friend Declare Function DllDXPGetCommonInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal hardName As String, ByVal fileText As String,
            ByRef crcStatus As Integer, ByRef userFlag As Integer) As Integer
    ' Sample Info
    Friend Declare Function DllDXPGetSampleDataInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef trigIdx As Integer, ByRef trigTime As Integer,
            ByRef trig_msec As Integer, ByRef interval As Integer, ByRef dataNum As Integer,
            ByRef alarmNum As Integer, ByRef alarmLevelNum As Integer) As Integer
    ' Start and stop
    Friend Declare Function DllDXPGetUserActionInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef startAction As Integer, ByRef stopAction As Integer,
            ByVal startUser As String, ByVal stopUser As String) As Integer
    ' Channel Info
    Friend Declare Function DllDXPGetChannelNumInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef totalNum As Integer, ByRef measChNum As Integer,
            ByRef mathChNum As Integer) As Integer
    ''' <summary>
    ''' Readers walk chIdx from 0 to totalNum - 1 of DllDXPGetChannelNumInfo. The channel number
    ''' they report comes from the digits of the name, not from chIdx.
    ''' </summary>
    Friend Declare Function DllDXPGetChannelInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal chIdx As Integer, ByRef chType As Integer,
            ByVal name As String, ByVal tag As String, ByVal unit As String,
            ByRef decPnt As Integer, ByRef min As Double, ByRef max As Double,
            ByRef color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer,
            ByRef logMin As Integer, ByRef logMax As Integer) As Integer
    ' Display Setup
    Friend Declare Function DllDXPGetGroupNumInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef groupNum As Integer, ByRef chNumPerGroup As Integer) As Integer
    ''' <summary>
    ''' Index runs from 0 to groupNum - 1. Both group readers skip a group whose groupValidFlag
    ''' comes back 0.
    ''' </summary>
    Friend Declare Function DllDXPGetGroupInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal name As String,
            ByRef channelNum As Integer, ByRef groupValidFlag As Integer) As Integer
    ''' <summary>
    ''' Maps the position chIdxInGr (0 to the group's channelNum - 1) to a file-wide channel index,
    ''' which DXPGetGroupInfo then hands to DllDXPGetChannelInfo.
    ''' </summary>
    Friend Declare Function DllDXPGetGroupChInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal groupIdx As Integer, ByVal chIdxInGr As Integer,
            ByRef chIdx As Integer) As Integer
    ''' <summary>
    ''' One integer reader: DXP has no data type. minmax 0 reads the min series, 1 the max series,
    ''' which event files do not have.
    ''' </summary>
    Friend Declare Function DllDXPGetData Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal chIdx As Integer, ByVal readDataIdx As Integer,
            ByVal minmax As Integer, ByVal dataNum As Integer, ByRef data As Integer,
            ByRef firstDataTime As Integer, ByRef firstDatamsec As Integer) As Integer
    ''' <summary>
    ''' One alarm record holds on (start), off (end) and acknowledge; a part not recorded has data
    ''' number -1.
    ''' </summary>
    Friend Declare Function DllDXPGetAlarmInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef chIdx As Integer,
            ByRef level As Integer, ByRef alarmType As Integer,
            ByRef startDataNo As Integer, ByRef startTime As Integer, ByRef startmsec As Integer,
            ByRef endDataNo As Integer, ByRef endTime As Integer, ByRef endmsec As Integer,
            ByRef ackDataNo As Integer, ByRef ackTime As Integer, ByRef ackmsec As Integer,
            ByRef ackUserFlag As Integer, ByVal ackUser As String) As Integer
    ' Message
    Friend Declare Function DllDXPGetMessageNum Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef messageNum As Integer) As Integer
    ''' <summary>
    ''' Index runs from 0 to messageNum - 1. msgNo comes back 0-based, and both event readers add 1
    ''' before handing it on.
    ''' </summary>
    Friend Declare Function DllDXPGetMessage Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef dataIdx As Integer,
            ByRef msgNo As Integer, ByRef action As Integer, ByVal msgStr As String,
            ByVal userName As String, ByRef msgTime As Integer, ByRef msgmsec As Integer) As Integer
    ' Batch Info
    Friend Declare Function DllDXPGetBatchInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef batchFlag As Integer, ByVal batchName As String,
            ByRef lotNo As Integer, ByVal application As String, ByVal supervisor As String,
            ByVal manager As String, ByRef commentNum As Integer) As Integer
    ''' <summary>
    ''' Index runs from 0 to commentNum - 1 of DllDXPGetBatchInfo. DXPGetBatchInfo numbers the
    ''' comments it lists from 1.
    ''' </summary>
    Friend Declare Function DllDXPGetBatchComment Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef CmtTime As Integer,
            ByRef Cmtmsec As Integer, ByVal userName As String, ByVal comment As String) As Integer
    ' Operating log
    Friend Declare Function DllDXPGetOpeLogNum Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    ''' <summary>
    ''' Index runs from 0 to the count of DllDXPGetOpeLogNum. inputType and action are turned into
    ''' text by fkt_DXPEntryText and fkt_DXPOpeActionText.
    ''' </summary>
    Friend Declare Function DllDXPGetOpeLogInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByRef logNo As Integer,
            ByRef logSerial As Integer, ByRef configSerial As Integer, ByRef dataNo As Integer,
            ByRef logTime As Integer, ByRef logmsec As Integer, ByRef inputType As Integer,
            ByRef action As Integer, ByVal userName As String) As Integer
    ''' <summary>
    ''' The signature of one level (1 to 3); hardFlag 1 = signed on the recorder.
    ''' </summary>
    Friend Declare Function DllDXPGetSignatureInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal level As Integer, ByRef status As Integer,
            ByRef hardFlag As Integer, ByVal userName As String, ByVal comment As String,
            ByRef signTime As Integer, ByRef signmsec As Integer) As Integer
    ' Login User
    Friend Declare Function DllDXPGetLoginUserNum Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByRef num As Integer) As Integer
    ''' <summary>
    ''' Index runs from 0 to the count of DllDXPGetLoginUserNum. The three texts are passed in the
    ''' module's shared buffers.
    ''' </summary>
    Friend Declare Function DllDXPGetLoginUserInfo Lib "DllDXPFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, ByVal userName As String,
            ByVal userID As String, ByVal password As String) As Integer
#End Region

    ''' <summary>
    ''' Text buffers for the native calls, shared by every reader of this module. Each reader empties
    ''' a buffer before the call that fills it.
    ''' </summary>
    Private dxpSerialNo As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' Device name. It is read together with the file text by DllDXPGetCommonInfo, and only
    ''' DXPGetInfo uses either of them.
    ''' </summary>
    Private dxpHardName As New VB6.FixedLengthString(16)
    Private dxpFileText As New VB6.FixedLengthString(50)
    Private dxpStartUser As New VB6.FixedLengthString(20)
    Private dxpStopUser As New VB6.FixedLengthString(20)
    ''' <summary>
    ''' Serves both group names and channel names. DXPGetGroupInfo therefore copies a group's name
    ''' out before its channel loop reuses this buffer.
    ''' </summary>
    Private dxpName As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' DXPGetAlarmInfo, DXPGetMeasDataEx and DXPGetGroupInfo pass this and dxpUnit to the channel
    ''' call without using what comes back.
    ''' </summary>
    Private dxpTag As New VB6.FixedLengthString(32)
    Private dxpUnit As New VB6.FixedLengthString(6)
    Private dxpMsgStr As New VB6.FixedLengthString(32)
    ''' <summary>
    ''' Shared by message users, batch comment users and the alarm acknowledge user, one call at a
    ''' time.
    ''' </summary>
    Private dxpUserName As New VB6.FixedLengthString(20)
    Private dxpBatchName As New VB6.FixedLengthString(32)
    Private dxpApplication As New VB6.FixedLengthString(30)
    Private dxpSupervisor As New VB6.FixedLengthString(30)
    Private dxpManager As New VB6.FixedLengthString(30)
    ''' <summary>
    ''' Batch comment text only. Signature comments use dxpSignComment.
    ''' </summary>
    Private dxpComment As New VB6.FixedLengthString(50)
    ''' <summary>
    ''' Serves the operating-log user, the signature user and the login user name.
    ''' </summary>
    Private dxpLogUserName As New VB6.FixedLengthString(24)
    ''' <summary>
    ''' Signature comment of one level, filled by DllDXPGetSignatureInfo in DXPGetSignData.
    ''' </summary>
    Private dxpSignComment As New VB6.FixedLengthString(40)
    ''' <summary>
    ''' Login user ID. It and dxpPassword are read only by DXPGetUserInfo.
    ''' </summary>
    Private dxpUserID As New VB6.FixedLengthString(16)
    Private dxpPassword As New VB6.FixedLengthString(24)

    ''' <summary>
    ''' The readers keep their work values in locals; this empties the shared text buffers.
    ''' </summary>
    Friend Sub sub_DXPClearValues()
        ' The array literal has to name every buffer declared above. A buffer added later and left
        ' out here is not emptied by sub_DXPClearValues.
        For Each buf As VB6.FixedLengthString In {dxpSerialNo, dxpHardName, dxpFileText, dxpStartUser, dxpStopUser, dxpName, dxpTag, dxpUnit,
            dxpMsgStr, dxpUserName, dxpBatchName, dxpApplication, dxpSupervisor, dxpManager,
            dxpComment, dxpLogUserName, dxpSignComment, dxpUserID, dxpPassword}
            ' Assigning through Value resets only the content. Each object keeps its fixed length.
            buf.Value = ""
        Next
    End Sub

    ''' <summary>
    ''' The handle to read with: the caller's, or with lhandle 0 the file opened by name (0 when it
    ''' cannot be opened).
    ''' </summary>
    Private Function fkt_DXPOpenHandle(ByVal lhandle As Long, ByVal sFileName As String) As Integer
        ' Written by the open call but never read here. Readers that need the file type ask
        ' DllDXPGetCnctInfo instead.
        Dim iFileType As Integer
        ' A Long handle outside the Integer range throws OverflowException here. The caller's Try
        ' logs it before any output is set.
        Dim iHandle As Integer = CInt(lhandle)
        ' The open call's return code is not looked at. Callers judge the open only by whether
        ' iHandle is still 0, the value it had before the call.
        If lhandle = 0 Then DllDXPopenReadFile(sFileName, iFileType, iHandle)
        ' A nonzero caller handle comes back as it was given, without any check against the
        ' library.
        Return iHandle
    End Function

    ''' <summary>
    ''' Logs an error of a reader with the last numeric label passed.
    ''' </summary>
    Private Sub sub_DXPLogError(ByVal sb As StringBuilder, ByVal ex As Exception, ByVal lErl As Integer)
        ' Err.Erl gives the last numeric line label reached before the exception, so the logged
        ' number points at the labelled step in the failing reader.
        sb.Append("Error line: " & CStr(lErl)).AppendLine()
        ' Adds the exception type, message and stack trace below the context lines the reader put
        ' first, its method name and file name.
        sb.Append(ex.ToString()).AppendLine()
        ' Nothing is rethrown, so the caller sees only outputs filled up to the failing step.
        clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
    End Sub

    ''' <summary>
    ''' A recorder time as texts, as DisplayTimeDXA: sTime is the long time with three millisecond
    ''' digits. Returns the seconds since 1970.
    ''' </summary>
    Friend Function DisplayTimeDXP(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "",
                                   Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Integer
        ' Context logged on failure: the method name, then the raw seconds and milliseconds that
        ' were being converted.
        Dim sb As New StringBuilder
        ' Only the Date returned by DllMXFileAccess.DisplayTimeMX is used. Its text outputs are
        ' passed empty strings, and the texts here are built from this Date.
        Dim MeasDateTime As Date

10:     sb.Append("DllDXPFileAccess.DisplayTimeDXP").AppendLine()
20:     sb.Append("timeSec: " & timeSec & " timemsec: " & timemsec).AppendLine()
        ' On failure the function logs and returns 0 instead of timeSec. Texts assigned before the
        ' error keep their values. For example, timemsec 7 gives sTimeMsec "007" and sTime the
        ' long time followed by ".007", while sDateTime has no milliseconds.
        Try
30:         MeasDateTime = DllMXFileAccess.DisplayTimeMX(timeSec, timemsec, "", "", "", "", "")
40:         sDate = MeasDateTime.ToShortDateString
50:         sTimeEasy = MeasDateTime.ToLongTimeString
60:         sTimeMsec = timemsec.ToString("000")
70:         sTime = sTimeEasy & "." & sTimeMsec
80:         sDateTime = sDate & " " & sTimeEasy
90:         Return timeSec
        Catch ex As Exception
            ' No caller in this module uses the return value, so a failed conversion shows only in
            ' the log and in text outputs left unfilled.
            sub_DXPLogError(sb, ex, Err.Erl)
        End Try
    End Function

    ''' <summary>
    ''' Start and stop action texts; code 0 reads sUserOrAutoText ("[USER]" for start, "[AUTO]" for stop).
    ''' </summary>
    Private Function fkt_DXPActionText(ByVal action As Integer, ByVal sUserOrAutoText As String) As String
        ' Only DXPGetInfo calls this, once for the start action and once for the stop action.
        Select Case action
            Case 0 : Return sUserOrAutoText
            Case 1 : Return "[KEY IN]"
            Case 2 : Return "[REMOTE]"
            Case 3 : Return "[COMMUNICATION]"
            Case 4 : Return "[EVENT]"
            Case 5 : Return "[SYSTEM IN]"
            ' An unknown code keeps its number visible, so code 9 gives "[UNKNOWN-9]".
            Case Else : Return "[UNKNOWN-" & action & "]"
        End Select
    End Function

    ''' <summary>
    ''' Start and end factor texts; code 3 reads sPowerFailText ("Restart after Black Out" or "Black Out").
    ''' </summary>
    Private Function fkt_DXPFactorText(ByVal factor As Integer, ByVal sPowerFailText As String) As String
        ' Codes 1 to 5 and 20 are the only named ones. Code 0, and every other number, gives
        ' "UNKNOWN".
        Select Case factor
            Case 1 : Return "Manual"
            Case 2 : Return "Auto"
            Case 3 : Return sPowerFailText
            Case 4 : Return "TRIGGER"
            Case 5 : Return "INSAMPLE"
            Case 20 : Return "RESERVED"
            Case Else : Return "UNKNOWN"
        End Select
    End Function

    ''' <summary>
    ''' Text of a message action or a log input type (0 and 1 are both key entries).
    ''' </summary>
    Private Function fkt_DXPEntryText(ByVal action As Integer) As String
        ' Message actions in both event readers come here. So do log input types other than 0,
        ' because DXPGetOperatingLogInf names 0 "None" itself.
        Select Case action
            Case 0, 1 : Return "Key entry"
            Case 2 : Return "Remote entry"
            Case 3 : Return "Communication entry"
            Case 4 : Return "Event entry"
            Case 5 : Return "System entry"
            ' Code 100 is the only code above 5 with a name; codes 6 to 99 read "unknown".
            Case 100 : Return "PC Software entry"
            Case Else : Return "unknown"
        End Select
    End Function

    ''' <summary>
    ''' Fills the file summary. sStartTime and sEndTime are date and long time, sSampleRate the
    ''' interval in seconds with three decimals, sGroupName the valid groups as "name [channels]".
    ''' </summary>
    Friend Sub DXPGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, ByRef sDeviceType As String,
                          ByRef sSerialNo As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer,
                          ByRef lValidDataCount As Integer, ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String,
                          ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String,
                          ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String,
                          ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef sStartingCond As String, ByRef sDividingCond As String,
                          ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer,
                          ByRef lEventNum As Integer, ByRef lUserFlag As Integer, ByRef lAlarmON As Integer, ByRef lAlarmLevels As Integer,
                          ByRef lOperatinLogNum As Integer, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "")
        ' Collects the method name and the file name up front, so a logged error shows which
        ' reader and which file failed.
        Dim sbError As New StringBuilder
        ' The handle actually read with. Closing is decided by the caller's lhandle, not by this
        ' value, so a handle passed in is never closed here.
        Dim lhandleInt As Integer
        ' Receivers for the ByRef outputs of the native calls. As locals they start at 0 on every
        ' call, whatever a previous call read.
        Dim fileType, startTime, startmsec, endTime, endmsec, timeChangeCnt, startFactor, endFactor As Integer
        Dim crcStatus, userFlag, trigIdx, trigTime, trig_msec, interval, dataNum, alarmNum, alarmLevelNum As Integer
        Dim startAction, stopAction, totalNum, measChNum, mathChNum As Integer
        ' channelNum and groupValidFlag are overwritten for each group in the group loop.
        ' messageNum and logNum are only copied to the outputs.
        Dim groupNum, chNumPerGroup, channelNum, groupValidFlag, messageNum, logNum As Integer
        Dim i As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try

60:         dxpSerialNo.Value = ""
70:         DllDXPGetCnctInfo(lhandleInt, dxpSerialNo.Value, fileType, startTime, startmsec, endTime, endmsec, timeChangeCnt, startFactor, endFactor)
80:         If (fileType And DllDXP_FType_evtMask) <> 0 Then
                ' The event bit is tested first, so a type with both bits set, 3, is reported as
                ' an event file.
                sFileType = "Event File"
            ElseIf (fileType And DllDXP_FType_dspMask) <> 0 Then
                ' Reached only when the event bit is clear and the display bit is set, as for type
                ' 2.
                sFileType = "Display File"
            Else
                ' Any other type shows its raw number, so type 0 gives "?:0".
                sFileType = "?:" & fileType
            End If
90:         sSerialNo = fkt_RecorderText(dxpSerialNo.Value)
100:        sTimeCorrect = CStr(timeChangeCnt)
110:        sStartingCond = fkt_DXPFactorText(startFactor, "Restart after Black Out")
120:        sDividingCond = fkt_DXPFactorText(endFactor, "Black Out")
130:        DisplayTimeDXP(startTime, startmsec, sStartTime, "", "", sStartTimeEasy, "")
140:        DisplayTimeDXP(endTime, endmsec, sEndTime, "", "", sEndTimeEasy, "")

150:        dxpHardName.Value = ""
160:        dxpFileText.Value = ""
170:        DllDXPGetCommonInfo(lhandleInt, dxpHardName.Value, dxpFileText.Value, crcStatus, userFlag)
180:        sDeviceType = fkt_RecorderText(dxpHardName.Value)
190:        sFileMessage = fkt_RecorderText(dxpFileText.Value)
200:        lCRCStatus = crcStatus
210:        lUserFlag = userFlag

220:        DllDXPGetSampleDataInfo(lhandleInt, trigIdx, trigTime, trig_msec, interval, dataNum, alarmNum, alarmLevelNum)
230:        lValidDataCount = dataNum
240:        lAlarmNum = alarmNum
250:        lAlarmLevels = alarmLevelNum
            ' No native count says how many alarms are on.
260:        lAlarmON = 0
270:        lTriggerNo = trigIdx
280:        DisplayTimeDXP(trigTime, trig_msec, sTriggerDateTime, sTriggerDate, "", sTriggerTime, "")
            ' The interval is in ms: 50 gives "0.050", 1500 gives "1.500".
290:        sSampleRate = CStr(interval \ 1000) & gl_sDecSeparator & (interval Mod 1000).ToString("000")

300:        dxpStartUser.Value = ""
310:        dxpStopUser.Value = ""
320:        DllDXPGetUserActionInfo(lhandleInt, startAction, stopAction, dxpStartUser.Value, dxpStopUser.Value)
330:        lUserInfo = startAction
340:        sStartedBy = fkt_DXPActionText(startAction, "[USER]")
350:        sStoppedBy = fkt_DXPActionText(stopAction, "[AUTO]")
360:        sStartUser = fkt_RecorderText(dxpStartUser.Value)
370:        sStopUser = fkt_RecorderText(dxpStopUser.Value)

380:        DllDXPGetChannelNumInfo(lhandleInt, totalNum, measChNum, mathChNum)
390:        lMeasChannelCount = measChNum
400:        lMathChannelCount = mathChNum

410:        sGroupName = ""
420:        DllDXPGetGroupNumInfo(lhandleInt, groupNum, chNumPerGroup)
430:        lGroupNum = groupNum
440:        lChInGrpNum = chNumPerGroup
450:        For i = 0 To groupNum - 1
460:            dxpName.Value = ""
470:            DllDXPGetGroupInfo(lhandleInt, i, dxpName.Value, channelNum, groupValidFlag)
480:            If groupValidFlag <> 0 Then
                    ' Each valid group is appended with two trailing spaces. Groups A with 4
                    ' channels and B with 6 give "A [4]  B [6]  ", and with no valid group
                    ' sGroupName stays empty.
                    sGroupName = sGroupName & fkt_RecorderText(dxpName.Value) & " [" & CStr(channelNum) & "]  "
                End If
            Next i

490:        DllDXPGetMessageNum(lhandleInt, messageNum)
500:        lEventNum = messageNum
510:        DllDXPGetOpeLogNum(lhandleInt, logNum)
520:        lOperatinLogNum = logNum

530:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' Outputs already assigned before the failing call keep their new values. Later
            ' outputs are left as the caller passed them.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
    End Sub ' DXPGetInfo

    ''' <summary>
    ''' The settings of channel chIndex (from 0); iChannelNo is the number in the channel's name.
    ''' </summary>
    Friend Sub DXPGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short,
                                ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, ByRef lChannelType As Integer,
                                ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double,
                                ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer)
        ' The log context here is the same as in the other readers: method name, file name, then
        ' the error line and exception.
        Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' Copied one to one into the ByRef outputs. Only the name, tag and unit texts pass through
        ' fkt_RecorderText.
        Dim chType, decPnt, color, yAxis, linScl, logMin, logMax As Integer
        ' Passed on unchanged as Doubles, unlike the integer samples, which the data readers scale
        ' by the decimal point.
        Dim min, max As Double

10:     sbError.Append("DllDXPFileAccess.DXPGetChDataInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         dxpName.Value = ""
70:         dxpTag.Value = ""
80:         dxpUnit.Value = ""
90:         DllDXPGetChannelInfo(lhandleInt, chIndex, chType, dxpName.Value, dxpTag.Value, dxpUnit.Value, decPnt, min, max, color, yAxis, linScl, logMin, logMax)
100:        sChannelName = fkt_RecorderText(dxpName.Value)
110:        iChannelNo = CShort(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
120:        sChannelTag = fkt_RecorderText(dxpTag.Value)
130:        sChannelUnit = fkt_RecorderText(dxpUnit.Value)
140:        lChannelType = chType
150:        lChannelDecPoint = decPnt
160:        lChannelColor = color
170:        dChannelMinVal = min
180:        dChannelMaxVal = max
190:        lChannelyAxis = yAxis
200:        lChannellinScl = linScl
210:        lChannellogMin = logMin
220:        lChannellogMax = logMax
230:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' When a step fails, the outputs set before it stay set, and the rest keep the
            ' caller's values.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
    End Sub ' DXPGetChDataInfo

    ''' <summary>
    ''' One row per channel: channel index (what DXPGetMeasData takes in sChIndex), name, unit,
    ''' decimal places and linear-scale flag.
    ''' </summary>
    Friend Function DXPGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        ' Context for the log, as in the other readers of this module.
        Dim sbError As New StringBuilder
        ' Starts with no rows and five columns. A file that cannot be opened, or a failure before
        ' the resize, returns an empty table rather than Nothing, and totalNum 0 gives no rows
        ' either.
        Dim sElements(-1, 4) As String
        Dim lhandleInt As Integer
        ' Of these native outputs only totalNum, decPnt and linScl reach the table. The rest are
        ' read and dropped.
        Dim totalNum, measChNum, mathChNum, chType, decPnt, color, yAxis, linScl, logMin, logMax As Integer
        Dim min, max As Double
        ' i is both the native channel index passed to the call and the text written to column 0.
        Dim i As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetFileElements").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         DllDXPGetChannelNumInfo(lhandleInt, totalNum, measChNum, mathChNum)
70:         ReDim sElements(totalNum - 1, 4)
80:         For i = 0 To totalNum - 1
90:             dxpName.Value = ""
100:            dxpTag.Value = ""
110:            dxpUnit.Value = ""
120:            DllDXPGetChannelInfo(lhandleInt, i, chType, dxpName.Value, dxpTag.Value, dxpUnit.Value, decPnt, min, max, color, yAxis, linScl, logMin, logMax)
130:            sElements(i, 0) = CStr(i)
140:            sElements(i, 1) = fkt_RecorderText(dxpName.Value)
150:            sElements(i, 2) = fkt_RecorderText(dxpUnit.Value)
160:            sElements(i, 3) = CStr(decPnt)
170:            sElements(i, 4) = CStr(linScl)
            Next i
180:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' The table is already sized when the loop runs, so a failure inside it returns the
            ' rows filled so far, with later rows left Nothing.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
        ' Returned in channel index order, so row i describes channel index i.
        Return sElements
    End Function ' DXPGetFileElements

    ''' <summary>
    ''' The outputs of DXPGetInfo as label/value pairs; each pair also goes to the ListBox as
    ''' "label: value" when one is given.
    ''' </summary>
    Friend Function fkt_ReadDXPFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        ' Context for the log. DXPGetInfo logs its own failures separately under its own name.
        Dim sbError As New StringBuilder
        ' A two-column table of label and value. It stays empty if building the pairs fails.
        Dim sInfo(-1, 1) As String
        ' Receivers for DXPGetInfo. Handle 0 is passed, so the file is always opened by name and
        ' closed again.
        Dim lCRCStatus, lMeasChannelCount, lMathChannelCount, lValidDataCount, lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum As Integer
        Dim lAlarmNum, lEventNum, lUserFlag, lAlarmON, lAlarmLevels, lOperatinLogNum As Integer
        ' String locals start as Nothing. If the file cannot be opened, DXPGetInfo leaves them so,
        ' and they still go into the value array.
        Dim sFileType, sDeviceType, sSerialNo, sFileMessage, sStartTime, sEndTime, sSampleRate, sTimeCorrect As String
        Dim sTriggerDateTime, sTriggerDate, sTriggerTime, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, sGroupName As String
        ' sLabels and oValues are paired by position. A new field needs an entry at the same place
        ' in both arrays, or the labels shift against the values.
        Dim sLabels() As String
        ' An Object array, so integers and strings share one list. The integers are boxed on the
        ' way into fkt_FileInfoPairs.
        Dim oValues() As Object

10:     sbError.Append("DllDXPFileAccess.fkt_ReadDXPFileInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         DXPGetInfo(0, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lValidDataCount,
                       sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo,
                       sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName,
                       lAlarmNum, lEventNum, lUserFlag, lAlarmON, lAlarmLevels, lOperatinLogNum)
50:         sLabels = {"CRCStatus", "FileType", "DeviceType", "SerialNo", "FileMessage", "MeasChannelCount", "MathChannelCount", "ValidDataCount",
                       "StartTime", "EndTime", "SampleRate", "TimeCorrect", "TriggerDateTime", "TriggerDate", "TriggerTime", "TriggerNo", "UserInfo",
                       "StartUser", "StopUser", "StartedBy", "StoppedBy", "StartingCond", "DividingCond", "GroupNum", "ChInGrpNum", "GroupName",
                       "AlarmNum", "EventNum", "UserFlag", "AlarmON", "AlarmLevels", "OperatinLogNum"}
60:         oValues = {lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, lValidDataCount,
                       sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo,
                       sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum, lChInGrpNum, sGroupName,
                       lAlarmNum, lEventNum, lUserFlag, lAlarmON, lAlarmLevels, lOperatinLogNum}
70:         sInfo = fkt_FileInfoPairs(sLabels, oValues, obj_lstview)
        Catch ex As Exception
            ' DXPGetInfo does not throw, so an exception logged here comes from building the
            ' arrays or from fkt_FileInfoPairs.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
        ' The pairs follow the order of sLabels: CRC status first, operating-log count last.
        Return sInfo
    End Function ' fkt_ReadDXPFileInfo

    ''' <summary>
    ''' Batch name, lot number, header fields and, when the batch flag is set, one row per comment
    ''' (comments 1 to 3 also fill the ByRef outputs).
    ''' </summary>
    Friend Function DXPGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String,
                                    ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchSupervisor As String, ByRef sBatchManager As String,
                                    ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String,
                                    ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String,
                                    ByRef sBatchCMMTTime2 As String, ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String,
                                    ByRef lCommentNumbers As Integer) As List(Of cls_ListBatchData)
        ' Context for the log, as in the other readers.
        Dim sbError As New StringBuilder
        ' One entry per comment. The list is empty when the batch flag is 0 or the file cannot be
        ' opened. With flag 0, lCommentNumbers and the comment outputs are not touched and keep
        ' the caller's values.
        Dim LLstLot As New List(Of cls_ListBatchData)
        Dim LLstLotData As cls_ListBatchData
        Dim lhandleInt As Integer
        ' lotNo goes to lBatchNo and is also copied into every comment row.
        Dim batchFlag, lotNo, commentNum, CmtTime, Cmtmsec As Integer
        ' Filled by DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime rather than by
        ' DisplayTimeDXP, so the comment date and time texts carry no millisecond digits.
        Dim dtComment As DateTime
        ' The texts of one comment after fkt_RecorderText. They fill the list row and, for the
        ' first three comments, the ByRef outputs.
        Dim sUser, sComment As String
        Dim i As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetBatchInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         dxpBatchName.Value = ""
70:         dxpApplication.Value = ""
80:         dxpSupervisor.Value = ""
90:         dxpManager.Value = ""
100:        DllDXPGetBatchInfo(lhandleInt, batchFlag, dxpBatchName.Value, lotNo, dxpApplication.Value, dxpSupervisor.Value, dxpManager.Value, commentNum)
110:        lBatchFlag = batchFlag
120:        sBatchName = fkt_RecorderText(dxpBatchName.Value)
130:        lBatchNo = lotNo
140:        sBatchApplication = fkt_RecorderText(dxpApplication.Value)
150:        sBatchSupervisor = fkt_RecorderText(dxpSupervisor.Value)
160:        sBatchManager = fkt_RecorderText(dxpManager.Value)
170:        If batchFlag <> 0 Then
180:            lCommentNumbers = commentNum
190:            For i = 0 To commentNum - 1
200:                dxpUserName.Value = ""
210:                dxpComment.Value = ""
220:                DllDXPGetBatchComment(lhandleInt, i, CmtTime, Cmtmsec, dxpUserName.Value, dxpComment.Value)
230:                DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(CmtTime, Cmtmsec, dtComment, "", "", "")
240:                sUser = fkt_RecorderText(dxpUserName.Value)
250:                sComment = fkt_RecorderText(dxpComment.Value)
260:                LLstLotData = New cls_ListBatchData
270:                LLstLotData.lBatchLotNo = lotNo
280:                LLstLotData.sBatchName = sBatchName
290:                LLstLotData.lBatchCommentNo = i + 1
300:                LLstLotData.sbatchCoomentUser = sUser
310:                LLstLotData.sBatchCommentDate = dtComment.ToShortDateString
320:                LLstLotData.sBatchCommentTime = dtComment.ToLongTimeString
330:                LLstLotData.lBatchCommentTimeInSec = CmtTime
340:                LLstLotData.lBatchCommentTimeInMSec = Cmtmsec
350:                LLstLotData.sBatchComment = sComment
360:                LLstLot.Add(LLstLotData)
370:                Select Case i
                        ' Loop index 0 is comment 1. Indices 1 and 2 fill comments 2 and 3, and
                        ' later comments appear only in the list.
                        Case 0
                            sBatchComment1 = sComment
                            sBatchCMMTusername1 = sUser
                            ' dtComment.ToString gives date and time together in the current
                            ' culture's general format, unlike the separate date and time fields
                            ' of the list rows.
                            sBatchCMMTTime1 = dtComment.ToString
                        Case 1
                            sBatchComment2 = sComment
                            sBatchCMMTusername2 = sUser
                            sBatchCMMTTime2 = dtComment.ToString
                        Case 2
                            sBatchComment3 = sComment
                            sBatchCMMTusername3 = sUser
                            sBatchCMMTTime3 = dtComment.ToString
                    End Select
                Next i
            End If
380:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' A failure in the comment loop still returns the rows added so far. The ByRef outputs
            ' hold what was set before it.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
        ' The caller gets the same list whether or not an error was logged. An empty list can mean
        ' either no batch or a failure.
        Return LLstLot
    End Function ' DXPGetBatchInfo

    ''' <summary>
    ''' One alarm record (alarmNo from 0) with its on (start), off (end) and acknowledge parts; a
    ''' part the record lacks gives -1 and empty date and time. Times carry three ms digits.
    ''' </summary>
    Friend Sub DXPGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer,
                               ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String,
                               ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String,
                               ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer,
                               ByRef lAlarmAckNo As Integer, ByRef sAlarmAckDate As String, ByRef sAlarmAckTime As String,
                               ByRef lAlarmAckUserFlag As Integer, ByRef sAlarmAckUser As String)
        ' Context for the log, as in the other readers.
        Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' level arrives as a single bit (1, 2, 4 or 8) and is turned into 1 to 4 below.
        Dim chIdx, level, alarmType, startDataNo, startTime, startmsec, endDataNo, endTime, endmsec, ackDataNo, ackTime, ackmsec, ackUserFlag As Integer
        ' The channel settings are read only to get the alarm channel's name. All the other values
        ' are discarded.
        Dim chType, decPnt, color, yAxis, linScl, logMin, logMax As Integer
        Dim min, max As Double

10:     sbError.Append("DllDXPFileAccess.DXPGetAlarmInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         dxpUserName.Value = ""
70:         DllDXPGetAlarmInfo(lhandleInt, alarmNo, chIdx, level, alarmType, startDataNo, startTime, startmsec, endDataNo, endTime, endmsec,
                               ackDataNo, ackTime, ackmsec, ackUserFlag, dxpUserName.Value)
80:         dxpName.Value = ""
90:         DllDXPGetChannelInfo(lhandleInt, chIdx, chType, dxpName.Value, dxpTag.Value, dxpUnit.Value, decPnt, min, max, color, yAxis, linScl, logMin, logMax)
            ' The channel number from the name, so math channels keep theirs.
100:        lAlarmChannelNo = CInt(Val(DllDXFileAccess.fkt_StrFilter(dxpName.Value, "0123456789", True)))
110:        Select Case level
                ' Each level is one bit: 1, 2, 4 and 8 give levels 1 to 4, so 4 maps to 3 and 8 to
                ' 4.
                Case 1 : lAlarmLevel = 1
                Case 2 : lAlarmLevel = 2
                Case 4 : lAlarmLevel = 3
                Case 8 : lAlarmLevel = 4
                ' Any other value, including 0 or a combination such as 3, gives level 0.
                Case Else : lAlarmLevel = 0
            End Select
120:        Select Case alarmType
                ' Code 0 is named OFF in both texts. Codes 1 to 8 get a long name and a short
                ' form.
                Case 0 : sAlarmType = "OFF" : sAlarmTypeShort = "OFF"
                Case 1 : sAlarmType = "Absolute value High" : sAlarmTypeShort = "H"
                Case 2 : sAlarmType = "Absolute value Low" : sAlarmTypeShort = "L"
                Case 3 : sAlarmType = "Difference High" : sAlarmTypeShort = "dH"
                Case 4 : sAlarmType = "Difference Low" : sAlarmTypeShort = "dL"
                Case 5 : sAlarmType = "Rate of change High" : sAlarmTypeShort = "rH"
                Case 6 : sAlarmType = "Rate of change Low" : sAlarmTypeShort = "rL"
                Case 7 : sAlarmType = "Delay High" : sAlarmTypeShort = "tH"
                Case 8 : sAlarmType = "Delay Low" : sAlarmTypeShort = "tL"
                ' An unknown code leaves both texts empty rather than showing its number.
                Case Else : sAlarmType = "" : sAlarmTypeShort = ""
            End Select
130:        lAlarmStartNo = startDataNo
140:        sAlarmStartDate = ""
150:        sAlarmStartTime = ""
160:        If startDataNo >= 0 Then DisplayTimeDXP(startTime, startmsec, "", sAlarmStartDate, sAlarmStartTime, "", "")
170:        lAlarmEndNo = endDataNo
180:        sAlarmEndDate = ""
190:        sAlarmEndTime = ""
200:        If endDataNo >= 0 Then DisplayTimeDXP(endTime, endmsec, "", sAlarmEndDate, sAlarmEndTime, "", "")
210:        lAlarmAckNo = ackDataNo
220:        sAlarmAckDate = ""
230:        sAlarmAckTime = ""
240:        If ackDataNo >= 0 Then DisplayTimeDXP(ackTime, ackmsec, "", sAlarmAckDate, sAlarmAckTime, "", "")
250:        lAlarmAckUserFlag = ackUserFlag
260:        sAlarmAckUser = fkt_RecorderText(dxpUserName.Value)
270:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' The date and time outputs were emptied before each conversion. So if a conversion
            ' fails, its date or time stays empty rather than keeping the caller's value.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
    End Sub ' DXPGetAlarmInfo

    ''' <summary>
    ''' One message (EventNo from 0). sEventTime holds date and time, as in DXADVGetEventInfo.
    ''' </summary>
    Friend Sub DXPGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, ByRef lEventScanNo As Integer,
                               ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String, ByRef lEventMessageNo As Integer,
                               ByRef lEventUserInfo As Integer, ByRef sEventStr As String, ByRef sEventUser As String)
        ' Context for the log, as in the other readers.
        Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' msgNo is 0-based from the library and reported 1-based. action becomes both the numeric
        ' user info and, through fkt_DXPEntryText, its text. sEventTime gets date and long time
        ' without milliseconds.
        Dim dataIdx, msgNo, action, msgTime, msgmsec As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetEventInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         dxpMsgStr.Value = ""
70:         dxpUserName.Value = ""
80:         DllDXPGetMessage(lhandleInt, EventNo, dataIdx, msgNo, action, dxpMsgStr.Value, dxpUserName.Value, msgTime, msgmsec)
90:         lEventScanNo = dataIdx
100:        lEventMessageNo = msgNo + 1
110:        lEventUserInfo = action
120:        sEventDataType = fkt_DXPEntryText(action)
130:        sEventStr = fkt_RecorderText(dxpMsgStr.Value)
140:        sEventUser = fkt_RecorderText(dxpUserName.Value)
150:        DisplayTimeDXP(msgTime, msgmsec, sEventTime, sEventDate, "", "", "")
160:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' Outputs set before the failing step keep their values. The rest are left as the
            ' caller passed them.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
    End Sub ' DXPGetEventInfo

    ''' <summary>
    ''' All messages, in the single group 0 "ALL". DXP messages have no separate action time, so the
    ''' action date and time are the message's. With bDemoVersion (its default) the text and user of
    ''' every fifth message (0, 5, 10, ...) read "DEMO".
    ''' </summary>
    Friend Function DXPGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        ' Context for the log, as in the other readers.
        Dim sbError As New StringBuilder
        ' Events are added in message index order. The list is empty when the file cannot be
        ' opened or has no messages.
        Dim retList As New List(Of cls_ListEvents)
        Dim aActualEvent As cls_ListEvents
        Dim lhandleInt As Integer
        ' msgTime is widened to Long before being multiplied for lTimeInMSec. Integer seconds
        ' times 1000 could overflow: 1,000,000,000 s with 250 ms gives 1,000,000,000,250.
        Dim messageNum, dataIdx, msgNo, action, msgTime, msgmsec As Integer
        ' ia is both the native message index and EventNo, so events are numbered from 0 while
        ' lEventMessageNo starts at 1.
        Dim ia As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetEventInfoEx").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         DllDXPGetMessageNum(lhandleInt, messageNum)
70:         For ia = 0 To messageNum - 1
80:             dxpMsgStr.Value = ""
90:             dxpUserName.Value = ""
100:            DllDXPGetMessage(lhandleInt, ia, dataIdx, msgNo, action, dxpMsgStr.Value, dxpUserName.Value, msgTime, msgmsec)
110:            aActualEvent = New cls_ListEvents
120:            aActualEvent.EventNo = ia
130:            aActualEvent.lEventScanNo = dataIdx
140:            aActualEvent.lEventMessageNo = msgNo + 1
150:            aActualEvent.lEventUserInfo = action
160:            aActualEvent.sEventActDataType = fkt_DXPEntryText(action)
170:            aActualEvent.sEventStr = fkt_RecorderText(dxpMsgStr.Value)
180:            aActualEvent.sEventUser = fkt_RecorderText(dxpUserName.Value)
190:            DisplayTimeDXP(msgTime, msgmsec, "", aActualEvent.sEventDate, aActualEvent.sEventTimeWithMsec, aActualEvent.sEventTime, "")
200:            aActualEvent.sEventActDate = aActualEvent.sEventDate
210:            aActualEvent.sEventActTime = aActualEvent.sEventTimeWithMsec
220:            aActualEvent.lTimeInSec = msgTime
230:            aActualEvent.lTimeInMSec = CLng(msgTime) * 1000 + msgmsec
240:            aActualEvent.lEventGroupID = 0
250:            aActualEvent.sEventGroupName = "ALL"
260:            If bDemoVersion And ia Mod 5 = 0 Then
                    ' The masking comes after every field is set. Scan number, times and message
                    ' number stay real, and only text and user are replaced. With 12 messages,
                    ' indices 0, 5 and 10 are masked.
                    aActualEvent.sEventStr = "DEMO"
                    ' The user is masked together with the text, so a masked event shows "DEMO" in
                    ' both.
                    aActualEvent.sEventUser = "DEMO"
                End If
270:            retList.Add(aActualEvent)
            Next ia
280:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' Events read before a failure are already in the list and are returned.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
        ' The caller cannot tell a failed read from a short file except through the log.
        Return retList
    End Function ' DXPGetEventInfoEx

    ''' <summary>
    ''' Measured data into the caller's pre-sized arrays: columns z = 1 to UBound(sChIndex) - 1 read
    ''' channel index sChIndex(z); row 0 holds that index, rows 1 to iValidNum the values scaled by
    ''' iDecPoint(z). dDatamax gets the max series, or a copy of the min series in an event file;
    ''' bEventFile is set from the file type. Times (rows 0 to iValidNum - 1) come from the library.
    ''' </summary>
    Friend Sub DXPGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer,
                              ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String,
                              ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, Optional ByRef bEventFile As Boolean = False)
        ' The caller's arrays must be large enough. sChIndex(1) must hold a channel for the time
        ' loop, dDatamin and dDatamax need rows 0 to iValidNum and the used columns, and each time
        ' array needs iValidNum entries. A short array raises IndexOutOfRangeException, which is
        ' logged.
        Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' Only fileType is used, to tell an event file (which has no max series) from a display
        ' file.
        Dim fileType, startTime, startmsec, endTime, endmsec, timeChangeCnt, startFactor, endFactor As Integer
        ' Sized to iValidNum + 1 entries. iData(0) is passed ByRef as the first element of the
        ' block read, and only indices 0 to iValidNum - 1 are copied out.
        Dim iData() As Integer
        Dim firstDataTime, firstDatamsec As Integer
        ' z walks the columns and w the samples. In the time loop afterwards each call reads one
        ' sample at index w only for its time, and the value it puts in iData(0) is not used.
        Dim ch, z, w As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetMeasData").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         DllDXPGetCnctInfo(lhandleInt, dxpSerialNo.Value, fileType, startTime, startmsec, endTime, endmsec, timeChangeCnt, startFactor, endFactor)
70:         bEventFile = (fileType And DllDXP_FType_evtMask) <> 0
80:         ReDim iData(iValidNum)
90:         For z = 1 To UBound(sChIndex) - 1
100:            ch = CInt(sChIndex(z))
110:            DllDXPGetData(lhandleInt, ch, 0, 0, iValidNum, iData(0), firstDataTime, firstDatamsec)
120:            For w = 0 To iValidNum - 1
                    ' Sample w goes to row w + 1 because row 0 is kept for the channel index,
                    ' written after both series.
                    dDatamin(w + 1, z) = AddDecimal(iData(w), iDecPoint(z))
                Next w
130:            If Not bEventFile Then DllDXPGetData(lhandleInt, ch, 0, 1, iValidNum, iData(0), firstDataTime, firstDatamsec)
140:            For w = 0 To iValidNum - 1
                    ' In an event file the max read is skipped, so iData still holds this
                    ' channel's min series and the same scaled values go to dDatamax.
                    dDatamax(w + 1, z) = AddDecimal(iData(w), iDecPoint(z))
                Next w
150:            dDatamin(0, z) = Val(sChIndex(z))
160:            dDatamax(0, z) = Val(sChIndex(z))
            Next z

            ' The time of each sample, read from the first column's channel.
170:        ch = CInt(sChIndex(1))
180:        For w = 0 To iValidNum - 1
190:            DllDXPGetData(lhandleInt, ch, w, 0, 1, iData(0), firstDataTime, firstDatamsec)
200:            DisplayTimeDXP(firstDataTime, firstDatamsec, "", sDate(w), sTime(w), sTimeEasy(w), sTimeMsec(w))
            Next w
210:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' Columns and times filled before a failure keep their values. Nothing is cleared on
            ' error.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
    End Sub ' DXPGetMeasData

    ''' <summary>
    ''' Measured data as a list ordered by channel, then sample: all channels, or those whose number
    ''' (from the name, as text) is in sIncludeChannel or not in sExcludeChannel. Values are scaled by
    ''' the decimal point; ValueMax is the max series (a copy of ValueMin in an event file). The time
    ''' arrays are sized here. With bDemoVersion (its default) every fifth sample (0, 5, 10, ...) has
    ''' value 0 and "DEMO" times.
    ''' </summary>
    Friend Function DXPGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String,
                                     ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
                                     Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing,
                                     Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        ' Context for the log, as in the other readers.
        Dim sbError As New StringBuilder
        ' Filled channel by channel: every sample of the first selected channel, then the next.
        ' The length is the number of selected channels times dataNum.
        Dim clslist As New List(Of cls_ListMeasurementValues)
        Dim actvalueObj As cls_ListMeasurementValues
        Dim lhandleInt As Integer
        Dim fileType, startTime, startmsec, endTime, endmsec, timeChangeCnt, startFactor, endFactor As Integer
        ' Only dataNum is used. It sizes every array and bounds both sample loops.
        Dim trigIdx, trigTime, trig_msec, interval, dataNum, alarmNum, alarmLevelNum As Integer
        Dim totalNum, measChNum, mathChNum, chType, decPnt, color, yAxis, linScl, logMin, logMax As Integer
        Dim min, max As Double
        Dim bEventFile As Boolean
        ' Nothing means no filter on that side. Both lists are compared against sChNo as text, so
        ' an entry such as "03" never matches, since sChNo has no leading zeros.
        Dim lInclude As List(Of String) = Nothing, lExclude As List(Of String) = Nothing
        ' The digits from the name go through Val and CInt and back to text, so digits 007 give
        ' "7".
        Dim sChNo As String
        ' Parallel lists with one entry per selected channel: native index, channel number and
        ' decimal places. The same position x addresses all three.
        Dim lChIdx As New List(Of Integer)
        Dim lChNo As New List(Of Integer)
        ' Decimal places per selected channel. A raw 1234 with 2 becomes 1234 / 10 ^ 2 = 12.34 in
        ' ValueMin and ValueMax.
        Dim lDec As New List(Of Integer)
        ' iMin and iMax have dataNum + 1 slots, and element 0 is passed ByRef as the start of each
        ' block read. The time loop also borrows iMin(0) before the channel loop overwrites it.
        Dim iMin(), iMax(), iTimeSec(), iTimeMsec() As Integer
        ' Local only. The date-and-time texts go into each row's sDateTime but are not handed back
        ' to the caller.
        Dim sDateTime() As String
        Dim firstDataTime, firstDatamsec As Integer
        ' With no selected channel the time loop's bound becomes -1, so it does not run. The
        ' arrays are still sized and an empty list is returned, and dataNum 0 gives zero-length
        ' arrays.
        Dim x, w As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetMeasDataEx").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         DllDXPGetCnctInfo(lhandleInt, dxpSerialNo.Value, fileType, startTime, startmsec, endTime, endmsec, timeChangeCnt, startFactor, endFactor)
70:         bEventFile = (fileType And DllDXP_FType_evtMask) <> 0
80:         DllDXPGetSampleDataInfo(lhandleInt, trigIdx, trigTime, trig_msec, interval, dataNum, alarmNum, alarmLevelNum)
90:         DllDXPGetChannelNumInfo(lhandleInt, totalNum, measChNum, mathChNum)
100:        If sIncludeChannel IsNot Nothing Then lInclude = clsConvert.ConvArray2ListObject(sIncludeChannel)
110:        If sExcludeChannel IsNot Nothing Then lExclude = clsConvert.ConvArray2ListObject(sExcludeChannel)
120:        For x = 0 To totalNum - 1
130:            dxpName.Value = ""
140:            DllDXPGetChannelInfo(lhandleInt, x, chType, dxpName.Value, dxpTag.Value, dxpUnit.Value, decPnt, min, max, color, yAxis, linScl, logMin, logMax)
150:            sChNo = CStr(CInt(Val(DllDXFileAccess.fkt_StrFilter(dxpName.Value, "0123456789", True))))
160:            If (lInclude Is Nothing OrElse lInclude.Contains(sChNo)) AndAlso (lExclude Is Nothing OrElse Not lExclude.Contains(sChNo)) Then
170:                lChIdx.Add(x)
180:                lChNo.Add(CInt(sChNo))
190:                lDec.Add(decPnt)
                End If
            Next x

200:        ReDim sDate(dataNum - 1)
210:        ReDim sTime(dataNum - 1)
220:        ReDim sTimeEasy(dataNum - 1)
230:        ReDim sTimeMsec(dataNum - 1)
240:        ReDim sDateTime(dataNum - 1)
250:        ReDim iTimeSec(dataNum - 1)
260:        ReDim iTimeMsec(dataNum - 1)
270:        ReDim iMin(dataNum)
280:        ReDim iMax(dataNum)
            ' The time of each sample, read from the first selected channel.
290:        For w = 0 To If(lChIdx.Count = 0, 0, dataNum) - 1
300:            DllDXPGetData(lhandleInt, lChIdx(0), w, 0, 1, iMin(0), firstDataTime, firstDatamsec)
310:            DisplayTimeDXP(firstDataTime, firstDatamsec, sDateTime(w), sDate(w), sTime(w), sTimeEasy(w), sTimeMsec(w))
320:            iTimeSec(w) = firstDataTime
330:            iTimeMsec(w) = firstDatamsec
            Next w

350:        For x = 0 To lChIdx.Count - 1
360:            DllDXPGetData(lhandleInt, lChIdx(x), 0, 0, dataNum, iMin(0), firstDataTime, firstDatamsec)
370:            If bEventFile Then
                    ' An event file has no max series, so each channel's max values are a fresh
                    ' copy of its min values.
                    iMax = CType(iMin.Clone, Integer())
                Else
                    ' minmax 1 reads the max series for the same dataNum samples from index 0 into
                    ' iMax.
                    DllDXPGetData(lhandleInt, lChIdx(x), 0, 1, dataNum, iMax(0), firstDataTime, firstDatamsec)
                End If
380:            For w = 0 To dataNum - 1
390:                actvalueObj = New cls_ListMeasurementValues
400:                actvalueObj.ValueMin = iMin(w) / 10 ^ lDec(x)
410:                actvalueObj.ValueMax = iMax(w) / 10 ^ lDec(x)
420:                If bDemoVersion And w Mod 5 = 0 Then
                        ' The time arrays are shared by all channels, so they stay "DEMO".
                        actvalueObj.ValueMin = 0
                        actvalueObj.ValueMax = 0
                        ' Every channel loop masks the same slots. The caller's sDate, sTime and
                        ' sTimeEasy arrays end with "DEMO" at 0, 5, 10 and so on, while sTimeMsec
                        ' and the second and millisecond fields stay real.
                        sDate(w) = "DEMO"
                        sDateTime(w) = "DEMO"
                        sTime(w) = "DEMO"
                        sTimeEasy(w) = "DEMO"
                    End If
430:                actvalueObj.Channel = lChNo(x)
440:                actvalueObj.ChannelIndex = lChIdx(x)
450:                actvalueObj.DecPoint = lDec(x)
460:                actvalueObj.lTimeInSec = iTimeSec(w)
470:                actvalueObj.lTimeInMSec = iTimeMsec(w)
480:                actvalueObj.sDate = sDate(w)
490:                actvalueObj.sDateTime = sDateTime(w)
500:                actvalueObj.sTime = sTime(w)
510:                actvalueObj.sTimeEasy = sTimeEasy(w)
520:                actvalueObj.sTimeMsec = sTimeMsec(w)
530:                actvalueObj.MeasurementIndex = w
540:                clslist.Add(actvalueObj)
                Next w
            Next x
550:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' Rows built before a failure are already in the list. The time arrays hold whatever
            ' was written up to that point.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
        ' Rows come grouped by channel in selection order, and MeasurementIndex restarts at 0 for
        ' each channel.
        Return clslist
    End Function ' DXPGetMeasDataEx

    ''' <summary>
    ''' Short text of an operating-log action code, and the long one through sLong.
    ''' </summary>
    Private Function fkt_DXPOpeActionText(ByVal action As Integer, ByRef sLong As String) As String
        ' Codes 1 to 11 are named. The long text is set through sLong in the same branch as the
        ' short return, so the two always match.
        Select Case action
            Case 1 : sLong = "Login" : Return "LOGIN"
            Case 2 : sLong = "Logout" : Return "LOGOUT"
            Case 3 : sLong = "Power on" : Return "PWR ON"
            Case 4 : sLong = "Power off" : Return "PWR OFF"
            Case 5 : sLong = "Recording start" : Return "START"
            Case 6 : sLong = "Recording stop" : Return "STOP"
            Case 7 : sLong = "Alarm acknowledge" : Return "ACK"
            Case 8 : sLong = "Message" : Return "MSG"
            Case 9 : sLong = "Setting change" : Return "SET"
            Case 10 : sLong = "Time change" : Return "TIME"
            Case 11 : sLong = "Signature" : Return "SIGN"
            ' Any other code, including 0, gives "?" and "unknown".
            Case Else : sLong = "unknown" : Return "?"
        End Select
    End Function

    ''' <summary>
    ''' The operating log (audit trail) as parallel arrays, sized here to lOpeLogNum entries.
    ''' sOpeTime carries three ms digits.
    ''' </summary>
    Friend Sub DXPGetOperatingLogInf(ByVal lhandle As Long, ByVal sFileName As String, ByRef lOpeLogNum As Integer, ByRef sOpeDate() As String,
                                     ByRef sOpeTime() As String, ByRef lLogNo() As Integer, ByRef lLogNoSerial() As Integer, ByRef lConfigSerial() As Integer,
                                     ByRef lDataNo() As Integer, ByRef sInputType() As String, ByRef sOpeAction() As String, ByRef sOpeActionShort() As String,
                                     ByRef sUserName() As String)
        ' Context for the log, as in the other readers.
        Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' The native record of one log entry, overwritten for each index.
        Dim num, logNo, logSerial, configSerial, dataNo, logTime, logmsec, inputType, action As Integer
        ' sOpeAction(i) gets the long action text through the ByRef parameter of
        ' fkt_DXPOpeActionText, while its return value fills sOpeActionShort(i).
        Dim i As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetOperatingLogInf").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         DllDXPGetOpeLogNum(lhandleInt, num)
70:         lOpeLogNum = num
80:         ReDim sOpeDate(num - 1)
            ' Each array is recreated empty with num entries. With num 0 they become zero-length
            ' (upper bound -1) and the loop does not run.
            ReDim sOpeTime(num - 1)
            ReDim lLogNo(num - 1)
            ReDim lLogNoSerial(num - 1)
            ReDim lConfigSerial(num - 1)
            ReDim lDataNo(num - 1)
            ReDim sInputType(num - 1)
            ReDim sOpeAction(num - 1)
            ReDim sOpeActionShort(num - 1)
            ' All ten arrays share index i, so entry i of each describes the same log record.
            ReDim sUserName(num - 1)
90:         For i = 0 To num - 1
100:            dxpLogUserName.Value = ""
110:            DllDXPGetOpeLogInfo(lhandleInt, i, logNo, logSerial, configSerial, dataNo, logTime, logmsec, inputType, action, dxpLogUserName.Value)
120:            DisplayTimeDXP(logTime, logmsec, "", sOpeDate(i), sOpeTime(i), "", "")
130:            lLogNo(i) = logNo
140:            lLogNoSerial(i) = logSerial
150:            lConfigSerial(i) = configSerial
160:            lDataNo(i) = dataNo
170:            sInputType(i) = IIf(inputType = 0, "None", fkt_DXPEntryText(inputType))
180:            sOpeActionShort(i) = fkt_DXPOpeActionText(action, sOpeAction(i))
190:            sUserName(i) = fkt_RecorderText(dxpLogUserName.Value)
            Next i
200:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' Arrays already resized keep the entries read before a failure. Later entries stay
            ' Nothing or 0.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
    End Sub ' DXPGetOperatingLogInf

    ''' <summary>
    ''' The signature of level lSignLevelNo (1 to 3): sSignSts "Unsigned", "Pass" or "Fail" (an
    ''' unsigned level has no date and time), sSignHard where it was signed.
    ''' </summary>
    Friend Sub DXPGetSignData(ByVal lhandle As Long, ByVal sFileName As String, ByRef lSignLevelNo As Integer, ByRef sSignUserName As String,
                              ByRef sSignSts As String, ByRef sSignComment As String, ByRef sDate As String, ByRef sTime As String, ByRef sSignHard As String)
        ' Context for the log, as in the other readers.
        Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' status holds one of the sign status codes. Any nonzero hardFlag reads "Recorder", and 0
        ' reads "PC Software".
        Dim status, hardFlag, signTime, signmsec As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetSignData").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         dxpLogUserName.Value = ""
70:         dxpSignComment.Value = ""
80:         DllDXPGetSignatureInfo(lhandleInt, lSignLevelNo, status, hardFlag, dxpLogUserName.Value, dxpSignComment.Value, signTime, signmsec)
90:         Select Case status
                Case DllDXP_SignStatus_Unsigned : sSignSts = "Unsigned"
                Case DllDXP_SignStatus_Pass : sSignSts = "Pass"
                Case DllDXP_SignStatus_Fail : sSignSts = "Fail"
                ' An unrecognised status reads "unknown". Because it is not Unsigned, it still
                ' gets a date and time.
                Case Else : sSignSts = "unknown"
            End Select
100:        sSignUserName = fkt_RecorderText(dxpLogUserName.Value)
110:        sSignComment = fkt_RecorderText(dxpSignComment.Value)
120:        sSignHard = IIf(hardFlag <> 0, "Recorder", "PC Software")
130:        sDate = ""
140:        sTime = ""
150:        If status <> DllDXP_SignStatus_Unsigned Then DisplayTimeDXP(signTime, signmsec, "", sDate, sTime, "", "")
160:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' sDate and sTime are emptied before the conversion, so a failure there leaves them
            ' empty.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
    End Sub ' DXPGetSignData

    ''' <summary>
    ''' The valid groups, with each group's channel count and channel numbers as "n,n,".
    ''' </summary>
    Friend Sub DXPGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer,
                               ByRef arGroupChannel() As String)
        ' Context for the log, as in the other readers.
        Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' chIdx from DllDXPGetGroupChInfo is a file-wide channel index. The number shown comes
        ' from that channel's name, so a group of channels 1 and 3 gives "1,3," with a trailing
        ' comma.
        Dim groupNum, chNumPerGroup, channelNum, groupValidFlag, chIdx As Integer
        ' Channel settings are read only for the name. The other values are discarded.
        Dim chType, decPnt, color, yAxis, linScl, logMin, logMax As Integer
        Dim min, max As Double
        ' i walks all groups and k only the valid ones. If group 0 is invalid and group 1 valid,
        ' group 1 lands at k 0.
        Dim i, j, k As Integer

10:     sbError.Append("DllDXPFileAccess.DXPGetGroupInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(lhandle, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         DllDXPGetGroupNumInfo(lhandleInt, groupNum, chNumPerGroup)
70:         k = 0
80:         For i = 0 To groupNum - 1
90:             dxpName.Value = ""
100:            DllDXPGetGroupInfo(lhandleInt, i, dxpName.Value, channelNum, groupValidFlag)
110:            If groupValidFlag <> 0 Then
120:                ReDim Preserve arGroupName(k)
                    ' ReDim Preserve grows each array by one per valid group and keeps earlier
                    ' entries. With no valid group the arrays are never resized and keep what the
                    ' caller passed.
                    ReDim Preserve arGroupChannelCount(k)
                    ' The channel text starts empty for each new entry before the channel loop
                    ' appends to it.
                    ReDim Preserve arGroupChannel(k)
130:                arGroupName(k) = fkt_RecorderText(dxpName.Value)
140:                arGroupChannelCount(k) = channelNum
150:                arGroupChannel(k) = ""
160:                For j = 0 To channelNum - 1
170:                    DllDXPGetGroupChInfo(lhandleInt, i, j, chIdx)
180:                    dxpName.Value = ""
190:                    DllDXPGetChannelInfo(lhandleInt, chIdx, chType, dxpName.Value, dxpTag.Value, dxpUnit.Value, decPnt, min, max, color, yAxis, linScl, logMin, logMax)
200:                    arGroupChannel(k) = arGroupChannel(k) & CStr(CInt(Val(DllDXFileAccess.fkt_StrFilter(dxpName.Value, "0123456789", True)))) & ","
                    Next j
210:                k = k + 1
                End If
            Next i
220:        If lhandle = 0 Then DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' The arrays keep the groups completed before a failure, and the last one may be
            ' partly filled.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
    End Sub ' DXPGetGroupInfo

    ''' <summary>
    ''' The login users of the file (opened by name here), the arrays sized to their number. True
    ''' when at least one user was read.
    ''' </summary>
    Friend Function DXPGetUserInfo(ByVal sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
        ' Context for the log, as in the other readers.
        Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        Dim num, i As Integer
        ' Set only inside the loop, so a file with zero users returns False even though it opened.
        Dim bRead As Boolean = False

10:     sbError.Append("DllDXPFileAccess.DXPGetUserInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         lhandleInt = fkt_DXPOpenHandle(0, sFileName)
50:         If lhandleInt = 0 Then Exit Try
60:         DllDXPGetLoginUserNum(lhandleInt, num)
70:         ReDim sUserName(num - 1)
            ' Resized together with sUserName, so all three arrays share index i.
            ReDim sUserID(num - 1)
            ReDim sUserPW(num - 1)
80:         For i = 0 To num - 1
90:             dxpLogUserName.Value = ""
100:            dxpUserID.Value = ""
110:            dxpPassword.Value = ""
120:            DllDXPGetLoginUserInfo(lhandleInt, i, dxpLogUserName.Value, dxpUserID.Value, dxpPassword.Value)
130:            sUserName(i) = fkt_RecorderText(dxpLogUserName.Value)
140:            sUserID(i) = fkt_RecorderText(dxpUserID.Value)
150:            sUserPW(i) = fkt_RecorderText(dxpPassword.Value)
160:            bRead = True
            Next i
170:        DllDXPcloseReadFile(lhandleInt)
        Catch ex As Exception
            ' A failure midway still returns True if any user was read, with later entries left
            ' Nothing.
            sub_DXPLogError(sbError, ex, Err.Erl)
        End Try
        ' False covers both an unopened file and a file without login users.
        Return bRead
    End Function ' DXPGetUserInfo

End Module
