Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Readers for CX recorder files over the native library "DllCXFileAccess". Handle rule: with
''' lhandle = 0 a reader opens the file by name and closes it again; any other handle is used and
''' left open. Errors are logged through clsLog and never rethrown, so outputs may come back partly
''' filled. The work fields below are one process-wide copy, shared by every reader.
''' </summary>
Module DllCXFileAccess

#Region "DLL declare"
    ''' <summary>
    ''' Opens Filename and writes the new handle into Handle. Every reader calls it only when its
    ''' own lhandle argument is 0, so a handle passed in by the caller is never opened a second
    ''' time. The returned Integer is not read by any caller in this module.
    ''' </summary>
    Friend Declare Function DllCXopenReadFile Lib "DllCXFileAccess" (ByVal Filename As String, _
        ByRef Handle As Integer) As Integer
    ''' <summary>
    ''' Handle is passed ByRef. Each reader calls this only at the end of its Try block and only
    ''' when its lhandle argument was 0, so handles that callers own stay open for further reads.
    ''' </summary>
    Friend Declare Sub DllCXcloseReadFile Lib "DllCXFileAccess" (ByRef Handle As Integer)
    ' Header
    Friend Declare Function DllCXGetCnctInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal serialNo As String, _
        ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, _
        ByRef fileType As Integer, ByRef timeChangeCnt As Integer) As Integer
    ''' <summary>
    ''' Fills the hardware name and file text buffers and crcStatus in one call. CXGetInfo hands
    ''' crcStatus on unchanged as lCRCStatus and passes both texts through fkt_RecorderText.
    ''' </summary>
    Friend Declare Function DllCXGetCommonInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByVal hardName As String, ByVal fileText As String, ByRef crcStatus As Integer) As Integer
    ''' <summary>
    ''' One call yields several counts. dataNum is the sample count that CXGetMeasDataEx sizes all
    ''' its per-sample arrays with, and alarmEventNum is the loop bound of CXGetAlarmInfoEx.
    ''' trigIdx, trigTime and trig_msec describe the trigger point.
    ''' </summary>
    Friend Declare Function DllCXGetSampleDataInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByRef trigIdx As Integer, ByRef trigTime As Integer, ByRef trig_msec As Integer, ByRef interval As Integer, _
        ByRef dataNum As Integer, ByRef channelNum As Integer, ByRef alarmEventNum As Integer, _
        ByRef alarmLevelNum As Integer) As Integer
    ''' <summary>
    ''' ctrlModeNum and tpvEventNum are the index ranges, starting at 0, that callers may pass to
    ''' CXGetCtrlModeInfo and CXGetTPVEventInfo.
    ''' </summary>
    Friend Declare Function DllCXGetCtrlEventNum Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByRef ctrlModeNum As Integer, ByRef tpvEventNum As Integer) As Integer
    ' Channels
    Friend Declare Function DllCXGetChannelNumInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByRef totalNum As Integer, ByRef measChNum As Integer, ByRef mathChNum As Integer, ByRef extChNum As Integer, _
        ByRef ctrlChNum As Integer) As Integer
    ''' <summary>
    ''' chIdx counts from 0 over all channel kinds together. Every reader here goes through
    ''' fkt_CXReadChannel, which empties the three text buffers first and leaves the numeric outputs
    ''' in the shared work fields.
    ''' </summary>
    Friend Declare Function DllCXGetChannelInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal chIdx As Integer, _
        ByRef chType As Integer, ByRef dataType As Integer, ByVal name As String, ByVal tag As String, _
        ByVal unit As String, ByRef decPnt As Integer, ByRef min As Double, ByRef max As Double, _
        ByRef color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer, ByRef logMin As Integer, _
        ByRef logMax As Integer) As Integer
    ' Groups
    Friend Declare Function DllCXGetGroupNumInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByRef groupNum As Integer, ByRef chNumPerGroup As Integer) As Integer
    ''' <summary>
    ''' Index runs from 0 to groupNum - 1. Only a nonzero groupValidFlag makes CXGetInfo and
    ''' CXGetGroupInfo use the name and channel count.
    ''' </summary>
    Friend Declare Function DllCXGetGroupInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, _
        ByVal name As String, ByRef channelNum As Integer, ByRef groupNo As Integer, _
        ByRef groupValidFlag As Integer) As Integer
    ''' <summary>
    ''' Maps slot chIdxInGr of group groupIdx to a file channel index. CXGetGroupInfo drops any slot
    ''' whose chIdx comes back negative.
    ''' </summary>
    Friend Declare Function DllCXGetGroupChInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByVal groupIdx As Integer, ByVal chIdxInGr As Integer, ByRef chIdx As Integer) As Integer
    ' Batch
    Friend Declare Function DllCXGetBatchInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As String, ByVal stopUser As String, _
        ByRef batchValidFlag As Integer) As Integer
    ''' <summary>
    ''' lotNo is the batch number. CXGetBatchInfo copies it into lBatchNo and into every comment
    ''' row.
    ''' </summary>
    Friend Declare Function DllCXGetBatchNames Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByVal batchName As String, ByRef lotNo As Integer, ByVal application As String) As Integer
    ''' <summary>
    ''' Index is 0 to 2 in CXGetBatchInfo, giving the three level texts in order.
    ''' </summary>
    Friend Declare Function DllCXGetBatchLevel Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, _
        ByVal level As String) As Integer
    ''' <summary>
    ''' num is the upper bound, plus one, of the comment loop in CXGetBatchInfo. That loop only runs
    ''' when the batch flag is set.
    ''' </summary>
    Friend Declare Function DllCXGetBatchCommentNum Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByRef num As Integer) As Integer
    ''' <summary>
    ''' CmtTime and Cmtmsec are a recorder time in seconds plus milliseconds. They go through
    ''' ConvertRecorderTimeInSecToDateTime and are also stored raw in the comment row.
    ''' </summary>
    Friend Declare Function DllCXGetBatchComment Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByVal Index As Integer, ByRef CmtTime As Integer, ByRef Cmtmsec As Integer, ByVal userName As String, _
        ByVal comment As String) As Integer
    ' Messages
    Friend Declare Function DllCXGetMessageNum Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByRef messageNum As Integer) As Integer
    ''' <summary>
    ''' msgNo comes back counted from 0, and both message readers add 1. action is the entry source
    ''' that fkt_CXUserAction turns into text.
    ''' </summary>
    Friend Declare Function DllCXGetMessage Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal Index As Integer, _
        ByRef dataIdx As Integer, ByVal userName As String, ByRef msgNo As Integer, ByVal msgStr As String, _
        ByRef action As Integer, ByRef groupNo As Integer, ByRef msgTime As Integer, _
        ByRef msgmsec As Integer) As Integer
    ' Data
    Friend Declare Function DllCXGetShortData Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal chIdx As Integer, _
        ByVal readDataIdx As Integer, ByVal minmax As Integer, ByVal dataNum As Integer, ByRef data As Short, _
        ByRef firstDataTime As Integer, ByRef firstDatamsec As Integer) As Integer
    ''' <summary>
    ''' Used for channels whose data type is not 0. It writes dataNum values from readDataIdx on
    ''' into the array whose first element is passed ByRef, and minmax 0 or 1 picks the min or max
    ''' series.
    ''' </summary>
    Friend Declare Function DllCXGetLongData Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal chIdx As Integer, _
        ByVal readDataIdx As Integer, ByVal minmax As Integer, ByVal dataNum As Integer, ByRef data As Integer, _
        ByRef firstDataTime As Integer, ByRef firstDatamsec As Integer) As Integer
    ''' <summary>
    ''' Alarm status comes back as one byte per sample, written from the element passed ByRef on.
    ''' </summary>
    Friend Declare Function DllCXGetAlarmData Lib "DllCXFileAccess" (ByVal Handle As Integer, ByVal chIdx As Integer, _
        ByVal readDataIdx As Integer, ByVal dataNum As Integer, ByRef alarmData As Byte) As Integer
    ' Alarms, control-mode records and time/PV events
    Friend Declare Function DllCXGetAlarmEventData Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByVal Index As Integer, ByRef chIdx As Integer, ByRef level As Integer, ByRef alarmType As Integer, _
        ByRef action As Integer, ByRef startDataNo As Integer, ByRef startTime As Integer, ByRef startmsec As Integer, _
        ByRef endDataNo As Integer, ByRef endTime As Integer, ByRef endmsec As Integer, ByRef ackDataNo As Integer, _
        ByRef ackTime As Integer, ByRef ackmsec As Integer, ByRef ackAction As Integer, _
        ByRef ackUserFlag As Integer) As Integer
    ''' <summary>
    ''' CXGetCtrlModeInfo passes the time, the milliseconds and all seven flags as elements of one
    ''' local array.
    ''' </summary>
    Friend Declare Function DllCXGetCtrlModeInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByVal Index As Integer, ByRef dataNo As Integer, ByRef modeTime As Integer, ByRef modemsec As Integer, _
        ByRef progRun As Integer, ByRef hold As Integer, ByRef wait As Integer, ByRef adv As Integer, _
        ByRef progExist As Integer, ByRef loopNo As Integer, ByRef run As Integer, ByVal changeMode As String, _
        ByVal status As String, ByVal tag As String, ByVal comment As String, ByRef remote As Integer) As Integer
    ''' <summary>
    ''' The four time values go into one local array in CXGetTPVEventInfo. eventType is decoded with
    ''' the alarm type table and kind with TIME/PV.
    ''' </summary>
    Friend Declare Function DllCXGetTPVEventInfo Lib "DllCXFileAccess" (ByVal Handle As Integer, _
        ByVal Index As Integer, ByRef onDataNo As Integer, ByRef onTime As Integer, ByRef onmsec As Integer, _
        ByRef offDataNo As Integer, ByRef offTime As Integer, ByRef offmsec As Integer, ByRef eventType As Integer, _
        ByRef level As Integer, ByRef loopNo As Integer, ByRef kind As Integer) As Integer
#End Region

    ' Work fields named after the native outputs.
    Private startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, crcStatus, trigIdx As Integer
    ''' <summary>
    ''' These fields only hold the latest native outputs. Each reader fills the ones it needs and
    ''' reads them back right away, so two reads must not overlap on these fields.
    ''' </summary>
    Private trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum As Integer
    ''' <summary>
    ''' chType is written by every fkt_CXReadChannel call. A reader that needs a channel's settings
    ''' must copy them before it reads the next channel.
    ''' </summary>
    Private ctrlModeNum, tpvEventNum, totalNum, measChNum, mathChNum, extChNum, ctrlChNum, chType As Integer
    ''' <summary>
    ''' chColor is the channel colour field; it is named apart from the color parameter of the
    ''' declare. decPnt and linScl drive scaling in both measurement readers.
    ''' </summary>
    Private dataType, decPnt, chColor, yAxis, linScl, logMin, logMax, groupNum, chNumPerGroup As Integer
    ''' <summary>
    ''' chIdx is written both by DllCXGetAlarmEventData and by DllCXGetGroupChInfo. Each reader uses
    ''' it right after the call that set it.
    ''' </summary>
    Private channelNumInGroup, groupNo, groupValidFlag, chIdx, startAction, stopAction, batchValidFlag As Integer
    ''' <summary>
    ''' action is shared by messages and alarm events. In each reader it is decoded before the next
    ''' native call can overwrite it.
    ''' </summary>
    Private lotNo, commentNum, CmtTime, Cmtmsec, messageNum, dataIdx, msgNo, action, msgTime, msgmsec As Integer
    ''' <summary>
    ''' alarmLevel holds the raw level bits. fkt_CXAlarmLevel maps them to the numbers that are
    ''' returned.
    ''' </summary>
    Private alarmLevel, alarmType, startDataNo, endDataNo, ackDataNo, ackTime, ackmsec, ackAction As Integer
    Private ackUserFlag As Integer
    ''' <summary>
    ''' Doubles, because DllCXGetChannelInfo returns the channel span as ByRef Double.
    ''' CXGetChDataInfo copies them out unchanged.
    ''' </summary>
    Private chMin, chMax As Double

    ' Text buffers: each call gets .Value = "" (all spaces) and the library fills them.
    Private serialNo As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' hardName is 16 characters wide. Like every buffer here, it is reset with .Value = "" right
    ''' before the call that fills it, and the result is passed through fkt_RecorderText.
    ''' </summary>
    Private hardName As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' fileText is 50 characters wide. It becomes sFileMessage in CXGetInfo.
    ''' </summary>
    Private fileText As New VB6.FixedLengthString(50)
    Private startUser As New VB6.FixedLengthString(20)
    Private stopUser As New VB6.FixedLengthString(20)
    ''' <summary>
    ''' batchName is 32 characters wide. Its filtered text is also copied into each batch comment
    ''' row as sBatchName.
    ''' </summary>
    Private batchName As New VB6.FixedLengthString(32)
    Private batchApplication As New VB6.FixedLengthString(32)
    ''' <summary>
    ''' A single 30-character buffer serves all three batch levels, because CXGetBatchInfo empties
    ''' and refills it on each loop pass.
    ''' </summary>
    Private batchLevel As New VB6.FixedLengthString(30)
    ''' <summary>
    ''' userName is shared by batch comments and messages. Both readers empty it before each native
    ''' call.
    ''' </summary>
    Private userName As New VB6.FixedLengthString(20)
    ''' <summary>
    ''' comment holds batch comments, and CXGetCtrlModeInfo reuses it for the control-mode comment.
    ''' </summary>
    Private comment As New VB6.FixedLengthString(50)
    Private msgStr As New VB6.FixedLengthString(32)
    Private groupName As New VB6.FixedLengthString(16)
    Private chname As New VB6.FixedLengthString(32)
    ''' <summary>
    ''' chTag holds a channel tag after fkt_CXReadChannel but the control-mode tag after
    ''' CXGetCtrlModeInfo. Its content is only meaningful right after the call that filled it.
    ''' </summary>
    Private chTag As New VB6.FixedLengthString(32)
    ''' <summary>
    ''' chUnit is only 6 characters wide. CXGetChDataInfo and CXGetFileElements read it right after
    ''' fkt_CXReadChannel.
    ''' </summary>
    Private chUnit As New VB6.FixedLengthString(6)
    ''' <summary>
    ''' modeText and statusText are used only by CXGetCtrlModeInfo.
    ''' </summary>
    Private modeText As New VB6.FixedLengthString(16)
    Private statusText As New VB6.FixedLengthString(16)

    ''' <summary>
    ''' Resets the work fields, so that a value the next read does not set cannot come from the
    ''' previous file. The text buffers are emptied before each call anyway.
    ''' </summary>
    Friend Sub sub_CXClearValues()
        ' Integers are reset here. The text buffers, and the locals of the readers such as iFlags
        ' and iTimes, are not touched.
        startTime = 0 : startmsec = 0 : endTime = 0 : endmsec = 0 : fileType = 0
        timeChangeCnt = 0 : crcStatus = 0 : trigIdx = 0 : trigTime = 0 : trig_msec = 0
        interval = 0 : dataNum = 0 : channelNum = 0 : alarmEventNum = 0 : alarmLevelNum = 0
        ctrlModeNum = 0 : tpvEventNum = 0 : totalNum = 0 : measChNum = 0 : mathChNum = 0
        extChNum = 0 : ctrlChNum = 0 : chType = 0 : dataType = 0 : decPnt = 0
        ' chMin and chMax are the two Double work fields. They are reset together with the other
        ' channel settings.
        chMin = 0.0 : chMax = 0.0 : chColor = 0 : yAxis = 0 : linScl = 0 : logMin = 0 : logMax = 0
        groupNum = 0 : chNumPerGroup = 0 : channelNumInGroup = 0 : groupNo = 0
        groupValidFlag = 0 : chIdx = 0 : startAction = 0 : stopAction = 0 : batchValidFlag = 0
        lotNo = 0 : commentNum = 0 : CmtTime = 0 : Cmtmsec = 0 : messageNum = 0 : dataIdx = 0
        msgNo = 0 : action = 0 : msgTime = 0 : msgmsec = 0 : alarmLevel = 0 : alarmType = 0
        startDataNo = 0 : endDataNo = 0 : ackDataNo = 0 : ackTime = 0 : ackmsec = 0
        ' After this call every numeric work field reads 0 until a native read sets it again.
        ackAction = 0 : ackUserFlag = 0
    End Sub

    ''' <summary>
    ''' Reads channel chIndex (0-based over measured, math, extended and control channels) into the
    ''' work fields and returns its filtered name.
    ''' </summary>
    Private Function fkt_CXReadChannel(ByVal lHandleLocal As Integer, ByVal chIndex As Integer) As String
        ' All three buffers are emptied before the call. If the library writes a shorter text,
        ' this keeps any rest of the previous channel out of it.
        chname.Value = ""
        chTag.Value = ""
        chUnit.Value = ""
        ' Besides the texts, the call leaves chType, dataType, decPnt, chMin, chMax, chColor,
        ' yAxis, linScl, logMin and logMax in the work fields. CXGetChDataInfo, CXGetFileElements
        ' and CXGetMeasDataEx read them from there.
        DllCXGetChannelInfo(lHandleLocal, chIndex, chType, dataType, chname.Value, chTag.Value, chUnit.Value, _
                            decPnt, chMin, chMax, chColor, yAxis, linScl, logMin, logMax)
        ' Only the name is returned. Tag and unit stay in chTag and chUnit for the caller to
        ' filter.
        Return fkt_RecorderText(chname.Value)
    End Function

    ' Level bits 1, 2, 4, 8 are levels 1 to 4; 16 is the marker 1234 (as in the GX readers).
    Private Function fkt_CXAlarmLevel(ByVal iLevel As Integer) As Integer
        ' Exactly one bit must be set. For example, 4 gives level 3.
        Select Case iLevel
            Case 1 : Return 1
            Case 2 : Return 2
            Case 4 : Return 3
            Case 8 : Return 4
            Case 16 : Return 1234
            ' Combined bits such as 3, and 0 itself, fall here and give 0.
            Case Else : Return 0
        End Select
    End Function

    ' The long alarm type text; the short one goes to sShort. Unknown types give "".
    Private Function fkt_CXAlarmType(ByVal iType As Integer, Optional ByRef sShort As String = "") As String
        ' Index i of this array and of the short table belong to the same type code. For example,
        ' type 3 gives "Difference High" with the short text "dH".
        Dim sLong() As String = {"OFF", "Absolute value High", "Absolute value Low", "Difference High", "Difference Low", _
                                 "Rate of change High", "Rate of change Low", "Delay High", "Delay Low"}
        Dim sShortTexts() As String = {"OFF", "H", "L", "dH", "dL", "rH", "rL", "tH", "tL"}
        ' Any code outside 0 to 8 would index past the tables, so it returns empty texts instead.
        If iType < 0 Or iType > 8 Then
            sShort = ""
            Return ""
        End If
        ' sShort is ByRef, so the caller receives the short text even when it discards the return
        ' value.
        sShort = sShortTexts(iType)
        Return sLong(iType)
    End Function

    ''' <summary>
    ''' Only codes 1 to 3 are named. Any other code reads "UNKNOWN".
    ''' </summary>
    Private Function fkt_CXAlarmAction(ByVal iAction As Integer) As String
        Select Case iAction
            Case 1 : Return "ON"
            Case 2 : Return "OFF"
            Case 3 : Return "ACK"
            Case Else : Return "UNKNOWN"
        End Select
    End Function

    ' Source of a user action (messages and alarm acknowledge).
    Private Function fkt_CXUserAction(ByVal iAction As Integer) As String
        Select Case iAction
            ' Codes 0 and 1 both read as key entry.
            Case 0, 1 : Return "Key entry"
            Case 2 : Return "Remote entry"
            Case 3 : Return "Communication entry"
            Case 4 : Return "Event entry"
            Case Else : Return "unknown"
        End Select
    End Function

    ' Start (bStop False) or stop action label, as in the DXADV and GX header readers.
    Private Function fkt_CXStartStop(ByVal iAction As Integer, ByVal bStop As Boolean) As String
        Select Case iAction
            ' Code 0 is the only label that depends on bStop. It reads [USER] for a start and
            ' [AUTO] for a stop.
            Case 0 : Return IIf(bStop, "[AUTO]", "[USER]")
            Case 1 : Return "[KEY IN]"
            Case 2 : Return "[REMOTE]"
            Case 3 : Return "[COMMUNICATION]"
            Case 4 : Return "[EVENT]"
            Case 5 : Return "[SYSTEM IN]"
            ' An unknown code keeps its number in the label. For example, 7 gives "[UNKNOWN-7]".
            Case Else : Return "[UNKNOWN-" & iAction & "]"
        End Select
    End Function

    ''' <summary>
    ''' Fills the file summary. Control channels, control-mode records and time/PV events are
    ''' counted on their own; CX files have no starting or dividing condition. lBlockNum, lAlarmON
    ''' and lUserInfo have no source in the file and are left as passed.
    ''' </summary>
    Friend Sub CXGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, _
        ByRef sFileType As String, ByRef sDeviceType As String, ByRef sSerialNo As String, _
        ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, _
        ByRef lMathChannelCount As Integer, ByRef lExtChannelCount As Integer, _
        ByRef lCtrlChannelCount As Integer, ByRef lValidDataCount As Integer, _
        ByRef sStartTime As String, ByRef sEndTime As String, ByRef sSampleRate As String, _
        ByRef sTimeCorrect As String, ByRef sTriggerDateTime As String, _
        ByRef sTriggerDate As String, ByRef sTriggerTime As String, ByRef lTriggerNo As Integer, _
        ByRef lUserInfo As Integer, ByRef sStartUser As String, ByRef sStopUser As String, _
        ByRef sStartedBy As String, ByRef sStoppedBy As String, ByRef lGroupNum As Integer, _
        ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, _
        ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer, _
        ByRef lAlarmLevels As Integer, ByRef lCtrlEventNum As Integer, ByRef lPVEventNum As Integer)
10:     Dim sbError As New StringBuilder
        ' lhandle is a Long but the native calls take Integer. CInt throws OverflowException for a
        ' handle outside the Integer range, and the Catch logs that.
        Dim lHandleLocal As Integer
        ' dtTime is reused for start, end and trigger time. Each text is taken from it right after
        ' its conversion.
        Dim dtTime As Date
        ' i walks the group indices 0 to groupNum - 1. Groups whose flag is 0 are skipped.
        Dim i As Integer

20:     sbError.Append("DllCXFileAccess.CXGetInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lHandleLocal is overwritten with the new handle, while lhandle keeps 0. That is
                ' why the close test at the end checks lhandle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If

70:         serialNo.Value = ""
80:         DllCXGetCnctInfo(lHandleLocal, serialNo.Value, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt)
90:         sSerialNo = fkt_RecorderText(serialNo.Value)
100:        sTimeCorrect = CStr(timeChangeCnt)
            ' The last hex digit of the file type is the file kind.
110:        Select Case Right(Hex(fileType), 1)
                ' Only the lowest hex digit counts. For example, fileType 18 is hex "12", which
                ' gives "2", a display file.
                Case "1"
                    sFileType = "Event File"
                Case "2"
                    sFileType = "Display File"
                Case Else
                    ' Any other digit is shown after "?:". For example, fileType 0 gives "?:0".
                    sFileType = "?:" & Right(Hex(fileType), 1)
            End Select

120:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(startTime, startmsec, dtTime, "", "", "")
130:        sStartTime = dtTime.ToShortDateString & " " & dtTime.ToLongTimeString
140:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(endTime, endmsec, dtTime, "", "", "")
150:        sEndTime = dtTime.ToShortDateString & " " & dtTime.ToLongTimeString

160:        hardName.Value = ""
170:        fileText.Value = ""
180:        DllCXGetCommonInfo(lHandleLocal, hardName.Value, fileText.Value, crcStatus)
190:        sDeviceType = fkt_RecorderText(hardName.Value)
200:        sFileMessage = fkt_RecorderText(fileText.Value)
210:        lCRCStatus = crcStatus

220:        DllCXGetSampleDataInfo(lHandleLocal, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
230:        lValidDataCount = dataNum
240:        lAlarmNum = alarmEventNum
250:        lAlarmLevels = alarmLevelNum
260:        lTriggerNo = trigIdx
270:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(trigTime, trig_msec, dtTime, "", "", "")
280:        sTriggerDate = dtTime.ToShortDateString
290:        sTriggerTime = dtTime.ToLongTimeString
300:        sTriggerDateTime = sTriggerDate & " " & sTriggerTime
            ' Seconds and three-digit milliseconds, e.g. 1000 ms gives "1.000" and 50 ms "0.050".
310:        sSampleRate = CStr(interval \ 1000) & gl_sDecSeparator & (interval Mod 1000).ToString("000")

320:        startUser.Value = ""
330:        stopUser.Value = ""
340:        DllCXGetBatchInfo(lHandleLocal, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)
350:        sStartUser = fkt_RecorderText(startUser.Value)
360:        sStopUser = fkt_RecorderText(stopUser.Value)
370:        sStartedBy = fkt_CXStartStop(startAction, False)
380:        sStoppedBy = fkt_CXStartStop(stopAction, True)

390:        sGroupName = ""
400:        DllCXGetGroupNumInfo(lHandleLocal, groupNum, chNumPerGroup)
410:        lGroupNum = groupNum
420:        lChInGrpNum = chNumPerGroup
430:        For i = 0 To groupNum - 1
440:            groupName.Value = ""
450:            DllCXGetGroupInfo(lHandleLocal, i, groupName.Value, channelNumInGroup, groupNo, groupValidFlag)
460:            If groupValidFlag <> 0 Then
470:                sGroupName = sGroupName & fkt_RecorderText(groupName.Value) & " [" & CStr(channelNumInGroup) & "]  "
                End If
            Next i

480:        DllCXGetMessageNum(lHandleLocal, messageNum)
490:        lEventNum = messageNum

500:        DllCXGetChannelNumInfo(lHandleLocal, totalNum, measChNum, mathChNum, extChNum, ctrlChNum)
510:        lMeasChannelCount = measChNum
520:        lMathChannelCount = mathChNum
530:        lExtChannelCount = IIf(extChNum >= 0, extChNum, 0)
540:        lCtrlChannelCount = ctrlChNum

550:        DllCXGetCtrlEventNum(lHandleLocal, ctrlModeNum, tpvEventNum)
560:        lCtrlEventNum = ctrlModeNum
570:        lPVEventNum = tpvEventNum

580:        If lhandle = 0 Then
                ' The condition tests the caller's lhandle, not lHandleLocal. So only a file
                ' opened above by name is closed, and a caller's handle stays open.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
590:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
600:        sbError.Append(ex.ToString()).AppendLine()
610:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' Batch header: flag, name, lot number, application, start and stop action and user, the
    ''' three level texts and the comment count. The list holds one row per comment (only when the
    ''' batch flag is set).
    ''' </summary>
    Friend Function CXGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer, _
        ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String, _
        ByRef sBatchstartAction As String, ByRef sBatchStartUser As String, _
        ByRef sBatchstopAction As String, ByRef sBatchStopUser As String, _
        ByRef sBatchLevel1 As String, ByRef sBatchLevel2 As String, ByRef sBatchLevel3 As String, _
        ByRef lBatchCommentCount As Integer) As List(Of cls_ListBatchData)
10:     Dim sbError As New StringBuilder
        ' CXGetBatchInfo follows the same open-by-name rule as CXGetInfo. It returns the comment
        ' list even after a logged error.
        Dim lHandleLocal As Integer
        ' dtTime is reused for every comment's converted time.
        Dim dtTime As Date
        Dim oRow As cls_ListBatchData
        ' The list stays empty when the batch flag is 0, when the comment count is 0, or when an
        ' error comes before the loop.
        Dim LLstLot As New List(Of cls_ListBatchData)
        ' i first walks the three batch levels and is then reused for the comment indices.
        Dim i As Integer

20:     sbError.Append("DllCXFileAccess.CXGetBatchInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lhandle keeps 0 after this, so the close at the end applies to this handle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If

70:         startUser.Value = ""
80:         stopUser.Value = ""
90:         DllCXGetBatchInfo(lHandleLocal, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)
100:        sBatchStartUser = fkt_RecorderText(startUser.Value)
110:        sBatchStopUser = fkt_RecorderText(stopUser.Value)
120:        sBatchstartAction = fkt_CXStartStop(startAction, False)
130:        sBatchstopAction = fkt_CXStartStop(stopAction, True)
140:        lBatchFlag = batchValidFlag

150:        batchName.Value = ""
160:        batchApplication.Value = ""
170:        DllCXGetBatchNames(lHandleLocal, batchName.Value, lotNo, batchApplication.Value)
180:        sBatchName = fkt_RecorderText(batchName.Value)
190:        lBatchNo = lotNo
200:        sBatchApplication = fkt_RecorderText(batchApplication.Value)

210:        For i = 0 To 2
220:            batchLevel.Value = ""
230:            DllCXGetBatchLevel(lHandleLocal, i, batchLevel.Value)
240:            Select Case i
                    ' Level index 0 goes to sBatchLevel1. The buffer is emptied and refilled
                    ' before each of the three reads.
                    Case 0 : sBatchLevel1 = fkt_RecorderText(batchLevel.Value)
                    Case 1 : sBatchLevel2 = fkt_RecorderText(batchLevel.Value)
                    Case 2 : sBatchLevel3 = fkt_RecorderText(batchLevel.Value)
                End Select
            Next i

250:        DllCXGetBatchCommentNum(lHandleLocal, commentNum)
260:        lBatchCommentCount = commentNum
270:        If batchValidFlag <> 0 Then
280:            For i = 0 To commentNum - 1
290:                userName.Value = ""
300:                comment.Value = ""
310:                DllCXGetBatchComment(lHandleLocal, i, CmtTime, Cmtmsec, userName.Value, comment.Value)
320:                DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(CmtTime, Cmtmsec, dtTime, "", "", "")
330:                oRow = New cls_ListBatchData
340:                oRow.lBatchCommentNo = i + 1
350:                oRow.sBatchComment = fkt_RecorderText(comment.Value)
360:                oRow.sbatchCoomentUser = fkt_RecorderText(userName.Value)
370:                oRow.sBatchCommentDate = dtTime.ToShortDateString
380:                oRow.sBatchCommentTime = dtTime.ToLongTimeString
390:                oRow.lBatchCommentTimeInSec = CmtTime
400:                oRow.lBatchCommentTimeInMSec = Cmtmsec
410:                oRow.lBatchLotNo = lotNo
420:                oRow.sBatchName = sBatchName
430:                LLstLot.Add(oRow)
                Next i
            End If

440:        If lhandle = 0 Then
                ' The close runs only for a file this call opened by name.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
450:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
460:        sbError.Append(ex.ToString()).AppendLine()
470:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
480:    Return LLstLot
    End Function

    ''' <summary>
    ''' Settings of channel chIndex (0-based over measured, math, extended and control channels).
    ''' The channel number is the number in the channel name.
    ''' </summary>
    Friend Sub CXGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer, _
        ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, _
        ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, _
        ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double, _
        ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, _
        ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer)
10:     Dim sbError As New StringBuilder
        ' The channel number is Val of the text that DllDXFileAccess.fkt_StrFilter returns for the
        ' name and the digit set. Val of an empty text is 0, and CShort throws above 32767, which
        ' the Catch logs.
        Dim lHandleLocal As Integer

20:     sbError.Append("DllCXFileAccess.CXGetChDataInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' For an open-by-name read, chIndex must still be below the file's total channel
                ' count.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         sChannelName = fkt_CXReadChannel(lHandleLocal, chIndex)
80:         iChannelNo = CShort(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
90:         sChannelTag = fkt_RecorderText(chTag.Value)
100:        sChannelUnit = fkt_RecorderText(chUnit.Value)
110:        lChannelType = chType
120:        lChannelDataType = dataType
130:        lChannelDecPoint = decPnt
140:        lChannelColor = chColor
150:        dChannelMin = chMin
160:        dChannelMax = chMax
170:        lChannelyAxis = yAxis
180:        lChannellinScl = linScl
190:        lChannellogMin = logMin
200:        lChannellogMax = logMax
210:        If lhandle = 0 Then
                ' The settings were copied out of the work fields before this close, so closing
                ' cannot affect them.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
220:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
230:        sbError.Append(ex.ToString()).AppendLine()
240:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' One row per channel with what CXGetMeasData needs: channel number, name, unit, decimal
    ''' places, data type and linear-scale flag (columns 0 to 5).
    ''' </summary>
    Friend Function CXGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
10:     Dim sbError As New StringBuilder
        ' Each row's number is derived the same way as in CXGetChDataInfo. The unit, decimal
        ' places, data type and scale flag come from the work fields that fkt_CXReadChannel has
        ' just set.
        Dim lHandleLocal As Integer
        ' Declared with upper bound -1, the array has zero rows and six columns. That is what
        ' comes back when an error happens before the ReDim.
        Dim sElements(-1, 5) As String
        ' sName is the filtered channel name. It is written to column 1, and its digits give
        ' column 0.
        Dim sName As String
        ' x is both the row number and the file channel index passed to fkt_CXReadChannel.
        Dim x As Integer

20:     sbError.Append("DllCXFileAccess.CXGetFileElements").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' The row count is the sum of the four channel kinds, with a negative extended
                ' count taken as 0. For example, 10 measured, 2 math, -1 extended and 0 control
                ' channels give upper bound 11, so 12 rows.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         DllCXGetChannelNumInfo(lHandleLocal, totalNum, measChNum, mathChNum, extChNum, ctrlChNum)
80:         ReDim sElements(measChNum + mathChNum + IIf(extChNum >= 0, extChNum, 0) + ctrlChNum - 1, 5)
90:         For x = 0 To sElements.GetUpperBound(0)
100:            sName = fkt_CXReadChannel(lHandleLocal, x)
110:            sElements(x, 0) = CStr(Val(DllDXFileAccess.fkt_StrFilter(sName, "0123456789", True)))
120:            sElements(x, 1) = sName
130:            sElements(x, 2) = fkt_RecorderText(chUnit.Value)
140:            sElements(x, 3) = CStr(decPnt)
150:            sElements(x, 4) = CStr(dataType)
160:            sElements(x, 5) = CStr(linScl)
            Next x
170:        If lhandle = 0 Then
                ' Closes only what this call opened.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
180:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
190:        sbError.Append(ex.ToString()).AppendLine()
200:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
210:    Return sElements
    End Function

    ''' <summary>
    ''' Reads alarm record alarmNo (0-based) with its start, end and acknowledge data. Times are
    ''' "time.msec" as DisplayTimeCX gives them; the channel number is the number in the channel's
    ''' name.
    ''' </summary>
    Friend Sub CXGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, _
        ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, _
        ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
        ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, _
        ByRef sAlarmAction As String, ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, _
        ByRef sAlarmEndTime As String, ByRef lAlarmAckNo As Integer, ByRef sAlarmAckDate As String, _
        ByRef sAlarmAckTime As String, ByRef sAlarmAckAction As String, ByRef sAlarmAckUserFlag As String)
10:     Dim sbError As New StringBuilder
        ' CXGetAlarmInfo reads one alarm record. Its channel number comes from a second native
        ' call, through fkt_CXReadChannel, for the record's chIdx.
        Dim lHandleLocal As Integer

20:     sbError.Append("DllCXFileAccess.CXGetAlarmInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' After opening, alarmNo must be below the alarm count that DllCXGetSampleDataInfo
                ' reports.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         DllCXGetAlarmEventData(lHandleLocal, alarmNo, chIdx, alarmLevel, alarmType, action, startDataNo, startTime, startmsec, _
                                   endDataNo, endTime, endmsec, ackDataNo, ackTime, ackmsec, ackAction, ackUserFlag)
80:         lAlarmChannelNo = CInt(Val(DllDXFileAccess.fkt_StrFilter(fkt_CXReadChannel(lHandleLocal, chIdx), "0123456789", True)))
90:         If lhandle = 0 Then
                ' The file is closed before decoding. Everything after this uses only work fields
                ' and conversions, not the handle.
                DllCXcloseReadFile(lHandleLocal)
            End If

100:        lAlarmLevel = fkt_CXAlarmLevel(alarmLevel)
110:        sAlarmType = fkt_CXAlarmType(alarmType, sAlarmTypeShort)
120:        sAlarmAction = fkt_CXAlarmAction(action)
130:        lAlarmStartNo = startDataNo
140:        DisplayTimeCX(startTime, startmsec, "", sAlarmStartDate, sAlarmStartTime)
150:        lAlarmEndNo = endDataNo
160:        DisplayTimeCX(endTime, endmsec, "", sAlarmEndDate, sAlarmEndTime)
170:        lAlarmAckNo = ackDataNo
180:        DisplayTimeCX(ackTime, ackmsec, "", sAlarmAckDate, sAlarmAckTime)
190:        sAlarmAckAction = fkt_CXUserAction(ackAction)
200:        sAlarmAckUserFlag = CStr(ackUserFlag)
        Catch ex As Exception
210:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
220:        sbError.Append(ex.ToString()).AppendLine()
230:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' All alarm records, with the end from each record's end data. With bDemoVersion (the
    ''' default) the records whose index ends in 0 or 5 are masked with "DEMO".
    ''' </summary>
    Friend Function CXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, _
        Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
10:     Dim sbError As New StringBuilder
        ' The handle rule is the same as in the other readers. On error, the alarms read so far
        ' are returned.
        Dim lHandleLocal As Integer
        Dim retList As New List(Of cls_ListAlarmValues)
        Dim oAlarm As cls_ListAlarmValues
        ' dtTime is reused for start and end. Each record's date and time texts are taken right
        ' after their conversion.
        Dim dtTime As Date
        ' sShort is one variable for all records, and fkt_CXAlarmType overwrites it on each pass,
        ' including with "" for an unknown type.
        Dim sShort As String = ""
        ' ia is the record index passed to the native call. It is also the number that the demo
        ' rule tests with Mod 5.
        Dim ia As Integer

20:     sbError.Append("DllCXFileAccess.CXGetAlarmInfoEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lhandle stays 0 here, so the close at the end applies to this handle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         DllCXGetSampleDataInfo(lHandleLocal, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
80:         For ia = 0 To alarmEventNum - 1
90:             oAlarm = New cls_ListAlarmValues
100:            DllCXGetAlarmEventData(lHandleLocal, ia, chIdx, alarmLevel, alarmType, action, startDataNo, startTime, startmsec, _
                                       endDataNo, endTime, endmsec, ackDataNo, ackTime, ackmsec, ackAction, ackUserFlag)
110:            oAlarm.sAlarmChannelName = fkt_CXReadChannel(lHandleLocal, chIdx)
120:            oAlarm.lAlarmChannelNo = CInt(Val(DllDXFileAccess.fkt_StrFilter(oAlarm.sAlarmChannelName, "0123456789", True)))
130:            oAlarm.lAlarmLevel = fkt_CXAlarmLevel(alarmLevel)
140:            oAlarm.sAlarmType = fkt_CXAlarmType(alarmType, sShort)
150:            oAlarm.sAlarmTypeShort = sShort
160:            oAlarm.sAlarmAction = fkt_CXAlarmAction(action)
170:            oAlarm.lAlarmStartNo = startDataNo
180:            oAlarm.lAlarmStartTimeInSec = DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(startTime, startmsec, dtTime, "", "", "")
190:            oAlarm.sAlarmStartDate = dtTime.ToShortDateString
200:            oAlarm.sAlarmStartTime = dtTime.ToLongTimeString
210:            oAlarm.sAlarmStartTimeWithMsec = oAlarm.sAlarmStartTime & "." & startmsec.ToString("000")
220:            oAlarm.lAlarmEndTimeInSec = DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(endTime, endmsec, dtTime, "", "", "")
230:            oAlarm.sAlarmEndDate = dtTime.ToShortDateString
240:            oAlarm.sAlarmEndTime = dtTime.ToLongTimeString
250:            oAlarm.sAlarmEndTimeWithMsec = oAlarm.sAlarmEndTime & "." & endmsec.ToString("000")
260:            If bDemoVersion And ia Mod 5 = 0 Then
270:                oAlarm.sAlarmAction = "DEMO"
                    ' The demo rule masks only these texts and the action. Channel number, level,
                    ' data numbers, the seconds values and the WithMsec texts, which were built
                    ' before this block, keep their real values.
                    oAlarm.sAlarmChannelName = "DEMO"
                    oAlarm.sAlarmEndDate = "DEMO"
                    oAlarm.sAlarmEndTime = "DEMO"
                    oAlarm.sAlarmStartDate = "DEMO"
                    oAlarm.sAlarmStartTime = "DEMO"
                    oAlarm.sAlarmType = "DEMO"
                    ' For example, with bDemoVersion set, records 0, 5 and 10 are masked and
                    ' records 1 to 4 are not.
                    oAlarm.sAlarmTypeShort = "DEMO"
                End If
280:            retList.Add(oAlarm)
            Next ia
290:        If lhandle = 0 Then
                ' Closes only what this call opened.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
300:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
310:        sbError.Append(ex.ToString()).AppendLine()
320:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
330:    Return retList
    End Function

    ''' <summary>
    ''' Reads message EventNo (0-based): scan number, date, "time.msec", entry type, message number
    ''' (1-based), text, user and the message's group.
    ''' </summary>
    Friend Sub CXGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, _
        ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, _
        ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, _
        ByRef sEventStr As String, ByRef sEventUser As String, ByRef lEventGroupNo As Integer)
10:     Dim sbError As New StringBuilder
        ' CXGetEventInfo reads one message. It needs EventNo below the count from
        ' DllCXGetMessageNum.
        Dim lHandleLocal As Integer

20:     sbError.Append("DllCXFileAccess.CXGetEventInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lhandle stays 0 here, so the close below applies to this handle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         userName.Value = ""
80:         msgStr.Value = ""
90:         DllCXGetMessage(lHandleLocal, EventNo, dataIdx, userName.Value, msgNo, msgStr.Value, action, groupNo, msgTime, msgmsec)
100:        lEventScanNo = dataIdx
110:        lEventMessageNo = msgNo + 1
120:        sEventStr = fkt_RecorderText(msgStr.Value)
130:        sEventUser = fkt_RecorderText(userName.Value)
140:        sEventDataType = fkt_CXUserAction(action)
150:        lEventGroupNo = groupNo
160:        DisplayTimeCX(msgTime, msgmsec, "", sEventDate, sEventTime)
170:        If lhandle = 0 Then
                ' The outputs were set before this close.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
180:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
190:        sbError.Append(ex.ToString()).AppendLine()
200:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' All messages, each with its group. With bDemoVersion (the default) the messages whose index
    ''' ends in 0 or 5 have text, user and entry type masked with "DEMO".
    ''' </summary>
    Friend Function CXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, _
        Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
10:     Dim sbError As New StringBuilder
        ' The handle rule is the same as in the other readers. On error, the messages read so far
        ' are returned.
        Dim lHandleLocal As Integer
        ' retList is filled in message index order, one entry per message, masked or not.
        Dim retList As New List(Of cls_ListEvents)
        Dim oEvent As cls_ListEvents
        ' dtTime holds each message's converted time only until its texts are built.
        Dim dtTime As Date
        ' ia is both EventNo of the entry and the index the demo rule tests.
        Dim ia As Integer

20:     sbError.Append("DllCXFileAccess.CXGetEventInfoEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lhandle stays 0 here, so the close at the end applies to this handle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         DllCXGetMessageNum(lHandleLocal, messageNum)
80:         For ia = 0 To messageNum - 1
90:             userName.Value = ""
100:            msgStr.Value = ""
110:            DllCXGetMessage(lHandleLocal, ia, dataIdx, userName.Value, msgNo, msgStr.Value, action, groupNo, msgTime, msgmsec)
120:            oEvent = New cls_ListEvents
130:            oEvent.EventNo = ia
140:            oEvent.lEventScanNo = dataIdx
150:            oEvent.lEventMessageNo = msgNo + 1
160:            oEvent.sEventStr = fkt_RecorderText(msgStr.Value)
170:            oEvent.sEventUser = fkt_RecorderText(userName.Value)
180:            oEvent.lEventUserInfo = action
190:            oEvent.sEventActDataType = fkt_CXUserAction(action)
200:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, dtTime, "", "", "")
210:            oEvent.sEventDate = dtTime.ToShortDateString
220:            oEvent.sEventTime = dtTime.ToLongTimeString
230:            oEvent.sEventTimeWithMsec = oEvent.sEventTime & "." & msgmsec.ToString("000")
240:            oEvent.lTimeInSec = msgTime
250:            oEvent.lTimeInMSec = msgmsec
260:            oEvent.lEventGroupID = groupNo
270:            If bDemoVersion And ia Mod 5 = 0 Then
280:                oEvent.sEventStr = "DEMO"
                    ' The scan number, the message number, the raw action, the times and the group
                    ' ID are not masked.
                    oEvent.sEventUser = "DEMO"
                    ' For example, with bDemoVersion set, messages 0, 5 and 10 read "DEMO" here.
                    oEvent.sEventActDataType = "DEMO"
                End If
290:            retList.Add(oEvent)
            Next ia
300:        If lhandle = 0 Then
                ' Closes only what this call opened.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
310:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
320:        sbError.Append(ex.ToString()).AppendLine()
330:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
340:    Return retList
    End Function

    ''' <summary>
    ''' Reads the samples of the channels in columns 1 to UBound(sChIndex) - 1; column z is the
    ''' file's channel z - 1. The caller sizes the arrays: dDatamin, dDatamax and sDataAlarmStatus
    ''' (iValidNum, columns), the time arrays (iValidNum - 1). Row 0 of dDatamin and dDatamax gets
    ''' the channel number sChIndex(z), rows 1 to iValidNum the values scaled by iDecPoint(z);
    ''' linear-scale flags 4 and 5 mark log data (raw = log10 in thousandths). Event files
    ''' (bEventFile) have no max series. The times are those of the first column's channel.
    ''' </summary>
    Friend Sub CXGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, _
        ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, _
        ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
        ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, _
        ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, _
        Optional ByRef bEventFile As Boolean = False)
10:     Dim sbError As New StringBuilder
        ' CXGetMeasData fills caller-sized arrays. Columns 1 to UBound(sChIndex) - 1 map to file
        ' channels 0 to UBound(sChIndex) - 2, and the per-column arrays lChannelDataType,
        ' lArrayLinearScaleFlag and iDecPoint are indexed by the column.
        Dim lHandleLocal As Integer
        ' Sized to iValidNum + 1 further down. Passing shortData(0) ByRef lets the library write
        ' the values into consecutive elements from 0 on.
        Dim shortData() As Short
        Dim intData() As Integer
        ' alarmData holds one byte per sample. Each byte is copied into the string array
        ' sDataAlarmStatus as text.
        Dim alarmData() As Byte
        ' Arrays are reference types, so after the IIf assignment dValues is dDatamin or dDatamax
        ' itself, and the writes through it land in the caller's array.
        Dim dValues(,) As Double
        Dim dtTime As Date
        ' firstDataTime and firstDatamsec receive the time of the first value each data call
        ' returns. Only the per-sample loop at the end uses them.
        Dim firstDataTime As Integer
        Dim firstDatamsec As Integer
        ' For example, sChIndex with bounds 0 to 4 gives tmpGrp 3, so columns 1 to 3 are read from
        ' file channels 0 to 2.
        Dim tmpGrp As Integer
        ' 0 reads the min series and 1 the max series. For event files the loop stops after 0, so
        ' dDatamax keeps only row 0.
        Dim minmax As Integer
        Dim z As Integer
        Dim w As Integer

20:     sbError.Append("DllCXFileAccess.CXGetMeasData").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lhandle stays 0 here, so the close at the end applies to this handle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         tmpGrp = UBound(sChIndex) - 1
80:         ReDim shortData(iValidNum)
90:         ReDim intData(iValidNum)
100:        ReDim alarmData(iValidNum)

110:        For z = 1 To tmpGrp
120:            For minmax = 0 To IIf(bEventFile, 0, 1)
130:                dValues = IIf(minmax = 0, dDatamin, dDatamax)
140:                If lChannelDataType(z) = 0 Then
150:                    DllCXGetShortData(lHandleLocal, z - 1, 0, minmax, iValidNum, shortData(0), firstDataTime, firstDatamsec)
160:                    For w = 0 To iValidNum - 1
170:                        If lArrayLinearScaleFlag(z) = 4 Or lArrayLinearScaleFlag(z) = 5 Then
180:                            dValues(w + 1, z) = 10 ^ (shortData(w) / 1000)
                            Else
190:                            dValues(w + 1, z) = shortData(w)
                            End If
                        Next w
                    Else
200:                    DllCXGetLongData(lHandleLocal, z - 1, 0, minmax, iValidNum, intData(0), firstDataTime, firstDatamsec)
210:                    For w = 0 To iValidNum - 1
220:                        dValues(w + 1, z) = intData(w)
                        Next w
                    End If
230:                For w = 1 To iValidNum
240:                    dValues(w, z) = AddDecimal(dValues(w, z), iDecPoint(z))
                    Next w
                Next minmax
250:            dDatamin(0, z) = Val(sChIndex(z))
            ' Row 0 of both arrays holds Val of the column's channel text. The values start at row
            ' 1.
            dDatamax(0, z) = Val(sChIndex(z))

260:            DllCXGetAlarmData(lHandleLocal, z - 1, 0, iValidNum, alarmData(0))
270:            For w = 0 To iValidNum - 1
280:                sDataAlarmStatus(w + 1, z) = alarmData(w)
                Next w
            Next z

            ' One sample per call, to get each sample's time.
290:        For w = 0 To iValidNum - 1
300:            DllCXGetShortData(lHandleLocal, 0, w, 0, 1, shortData(0), firstDataTime, firstDatamsec)
310:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(firstDataTime, firstDatamsec, dtTime, "", "", "")
320:            sDate(w) = dtTime.ToShortDateString
330:            sTimeEasy(w) = dtTime.ToLongTimeString
340:            sTime(w) = sDate(w) & " " & sTimeEasy(w)
350:            sTimeMsec(w) = sTimeEasy(w) & "." & firstDatamsec.ToString("000")
            Next w

360:        If lhandle = 0 Then
                ' Closes only what this call opened.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
370:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
380:        sbError.Append(ex.ToString()).AppendLine()
390:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' A recorder time as text: short date, long time, "date time", "time.msec" and the three-digit
    ''' milliseconds. Returns the seconds since 1970.
    ''' </summary>
    Friend Function DisplayTimeCX(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", _
        Optional ByRef sDate As String = "", Optional ByRef sTime As String = "", _
        Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Integer
        ' DisplayTimeCX keeps its own log buffer. The readers call it inside their Try blocks, so
        ' an error in it is logged here and does not reach the caller.
        Dim sb As New StringBuilder
        ' dtTime is the converted time from which every text output is built.
        Dim dtTime As Date

        sb.Append("DllCXFileAccess.DisplayTimeCX").AppendLine()
        ' The raw seconds go into the log text before any conversion, so a logged error shows
        ' which value failed.
        sb.Append("timeSec: " & timeSec).AppendLine()
        ' The readers pass "" for sDateTime, so its result is dropped. Their date output receives
        ' sDate and their time output receives sTime, which is "time.msec".
        Try
10:         DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(timeSec, timemsec, dtTime, "", "", "")
20:         sDate = dtTime.ToShortDateString
30:         sTimeEasy = dtTime.ToLongTimeString
40:         sTimeMsec = timemsec.ToString("000")
50:         sTime = sTimeEasy & "." & sTimeMsec
60:         sDateTime = sDate & " " & sTimeEasy
70:         Return timeSec
        Catch ex As Exception
            ' After a logged error the function reaches its end without a Return and gives 0, the
            ' Integer default.
            sb.Append("Error line: " & CStr(Err.Erl)).AppendLine()
            sb.Append(ex.ToString()).AppendLine()
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Function

    ''' <summary>
    ''' The header of sFileName (through CXGetInfo with handle 0) as label/value pairs, the label
    ''' being the output's name without its type prefix. With a ListBox each pair is also added as
    ''' a line "label: value".
    ''' </summary>
    Friend Function fkt_ReadCXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
10:     Dim sbError As New StringBuilder
        ' sInfo has two columns, label and value. It stays empty when CXGetInfo or
        ' fkt_FileInfoPairs throws before the assignment.
        Dim sInfo(-1, 1) As String
        ' Thirty-three Object slots, one for each output of CXGetInfo after sFileName and one for
        ' each label below. The three outputs that CXGetInfo leaves as passed come back with
        ' whatever the empty slot converts to.
        Dim v(32) As Object
        ' The order of the labels must match the order of CXGetInfo's outputs exactly. Adding or
        ' moving an output means changing both lists.
        Dim sLabels() As String = {"CRCStatus", "FileType", "DeviceType", "SerialNo", "FileMessage", "MeasChannelCount", _
                                   "MathChannelCount", "ExtChannelCount", "CtrlChannelCount", "ValidDataCount", "StartTime", _
                                   "EndTime", "SampleRate", "TimeCorrect", "TriggerDateTime", "TriggerDate", "TriggerTime", _
                                   "TriggerNo", "UserInfo", "StartUser", "StopUser", "StartedBy", "StoppedBy", "GroupNum", _
                                   "ChInGrpNum", "GroupName", "AlarmNum", "EventNum", "BlockNum", "AlarmON", "AlarmLevels", _
                                   "CtrlEventNum", "PVEventNum"}

20:     sbError.Append("DllCXFileAccess.fkt_ReadCXFileInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
            ' v(i) receives the output named sLabels(i).
50:         CXGetInfo(0, sFileName, v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10), v(11), v(12), v(13), _
                      v(14), v(15), v(16), v(17), v(18), v(19), v(20), v(21), v(22), v(23), v(24), v(25), v(26), v(27), _
                      v(28), v(29), v(30), v(31), v(32))
60:         sInfo = fkt_FileInfoPairs(sLabels, v, obj_lstview)
        Catch ex As Exception
110:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
120:        sbError.Append(ex.ToString()).AppendLine()
130:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
140:    Return sInfo
    End Function

    ''' <summary>
    ''' Reads control-mode record CtrlModeNo (0-based): data number, date, "time.msec", the program
    ''' flags as ON/OFF, loop number, RUN/STOP, mode change, status, tag, comment and
    ''' REMOTE/LOCAL.
    ''' </summary>
    Friend Sub CXGetCtrlModeInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal CtrlModeNo As Integer, _
        ByRef lCtrlModeDataNo As Integer, ByRef sCtrlModeDate As String, ByRef sCtrlModeTime As String, _
        ByRef sCtrlModeProgRun As String, ByRef sCtrlModeHold As String, ByRef sCtrlModeWait As String, _
        ByRef sCtrlModeAdv As String, ByRef sCtrlModeProgExist As String, ByRef lCtrlModeLoopNo As Integer, _
        ByRef sCtrlModeRun As String, ByRef sCtrlModeChangeMode As String, ByRef sCtrlModeStatus As String, _
        ByRef sCtrlModeTag As String, ByRef sCtrlModeComment As String, ByRef sCtrlModeRemote As String)
10:     Dim sbError As New StringBuilder
        ' CXGetCtrlModeInfo reads one control-mode record. lCtrlModeDataNo and lCtrlModeLoopNo are
        ' passed straight through to the native call.
        Dim lHandleLocal As Integer
        ' Slots: 0 time in seconds, 1 milliseconds, 2 program run, 3 hold, 4 wait, 5 advance, 6
        ' program exists, 7 run, 8 remote. Any nonzero flag is read as set.
        Dim iFlags(8) As Integer

20:     sbError.Append("DllCXFileAccess.CXGetCtrlModeInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lhandle stays 0 here, so the close below applies to this handle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         modeText.Value = ""
80:         statusText.Value = ""
90:         chTag.Value = ""
100:        comment.Value = ""
110:        DllCXGetCtrlModeInfo(lHandleLocal, CtrlModeNo, lCtrlModeDataNo, iFlags(0), iFlags(1), iFlags(2), iFlags(3), iFlags(4), _
                                 iFlags(5), iFlags(6), lCtrlModeLoopNo, iFlags(7), modeText.Value, statusText.Value, chTag.Value, _
                                 comment.Value, iFlags(8))
120:        DisplayTimeCX(iFlags(0), iFlags(1), "", sCtrlModeDate, sCtrlModeTime)
130:        sCtrlModeProgRun = IIf(iFlags(2) <> 0, "ON", "OFF")
140:        sCtrlModeHold = IIf(iFlags(3) <> 0, "ON", "OFF")
150:        sCtrlModeWait = IIf(iFlags(4) <> 0, "ON", "OFF")
160:        sCtrlModeAdv = IIf(iFlags(5) <> 0, "ON", "OFF")
170:        sCtrlModeProgExist = IIf(iFlags(6) <> 0, "ON", "OFF")
180:        sCtrlModeRun = IIf(iFlags(7) <> 0, "RUN", "STOP")
190:        sCtrlModeRemote = IIf(iFlags(8) <> 0, "REMOTE", "LOCAL")
200:        sCtrlModeChangeMode = fkt_RecorderText(modeText.Value)
210:        sCtrlModeStatus = fkt_RecorderText(statusText.Value)
220:        sCtrlModeTag = fkt_RecorderText(chTag.Value)
230:        sCtrlModeComment = fkt_RecorderText(comment.Value)
240:        If lhandle = 0 Then
                ' All texts were filtered before this close.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
250:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
260:        sbError.Append(ex.ToString()).AppendLine()
270:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reads time/PV event EventNo (0-based): on and off data number, date and "time.msec", the
    ''' alarm type text, level, loop number and the kind "TIME" or "PV".
    ''' </summary>
    Friend Sub CXGetTPVEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, _
        ByRef lEventOnDataNo As Integer, ByRef sEventOnDate As String, ByRef sEventOnTime As String, _
        ByRef lEventOffDataNo As Integer, ByRef sEventOffDate As String, ByRef sEventOffTime As String, _
        ByRef sEventType As String, ByRef lEventLevel As Integer, ByRef lEventLoopNo As Integer, _
        ByRef sEventKind As String)
10:     Dim sbError As New StringBuilder
        ' CXGetTPVEventInfo reads one time/PV event. The on and off data numbers, level and loop
        ' number are passed through from the native call unchanged.
        Dim lHandleLocal As Integer
        ' Slots: 0 on seconds, 1 on milliseconds, 2 off seconds, 3 off milliseconds.
        Dim iTimes(3) As Integer
        ' iType goes through the alarm type table without the short text. A code outside 0 to 8
        ' gives "".
        Dim iType As Integer
        ' 0 gives "TIME" and every other value gives "PV".
        Dim iKind As Integer

20:     sbError.Append("DllCXFileAccess.CXGetTPVEventInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lhandle stays 0 here, so the close below applies to this handle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         DllCXGetTPVEventInfo(lHandleLocal, EventNo, lEventOnDataNo, iTimes(0), iTimes(1), lEventOffDataNo, iTimes(2), iTimes(3), _
                                 iType, lEventLevel, lEventLoopNo, iKind)
80:         DisplayTimeCX(iTimes(0), iTimes(1), "", sEventOnDate, sEventOnTime)
90:         DisplayTimeCX(iTimes(2), iTimes(3), "", sEventOffDate, sEventOffTime)
100:        sEventType = fkt_CXAlarmType(iType)
110:        sEventKind = IIf(iKind = 0, "TIME", "PV")
120:        If lhandle = 0 Then
                ' Closes only what this call opened.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
130:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
140:        sbError.Append(ex.ToString()).AppendLine()
150:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' The valid groups: filtered name, channel count and the channel numbers as "n,n,". Arrays are
    ''' indexed by group index; an invalid group leaves its slot empty.
    ''' </summary>
    Friend Sub CXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, _
        ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
10:     Dim sbError As New StringBuilder
        ' The arrays are grown with ReDim Preserve only up to each valid group's index. So they
        ' end at the last valid group, and an invalid group before it leaves Nothing or 0 in its
        ' slot.
        Dim lHandleLocal As Integer
        ' i is both the native group index and the array index. If no group is valid, the arrays
        ' stay as the caller passed them.
        Dim i As Integer
        ' j walks the channel slots of one group. Each channel number is followed by a comma, so
        ' groups with channels 1 and 3 give "1,3,".
        Dim j As Integer

20:     sbError.Append("DllCXFileAccess.CXGetGroupInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lhandle stays 0 here, so the close at the end applies to this handle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         DllCXGetGroupNumInfo(lHandleLocal, groupNum, chNumPerGroup)
80:         For i = 0 To groupNum - 1
90:             groupName.Value = ""
100:            DllCXGetGroupInfo(lHandleLocal, i, groupName.Value, channelNumInGroup, groupNo, groupValidFlag)
110:            If groupValidFlag <> 0 Then
120:                ReDim Preserve arGroupName(i)
130:                ReDim Preserve arGroupChannelCount(i)
140:                ReDim Preserve arGroupChannel(i)
150:                arGroupName(i) = fkt_RecorderText(groupName.Value)
160:                arGroupChannelCount(i) = channelNumInGroup
170:                arGroupChannel(i) = ""
180:                For j = 0 To channelNumInGroup - 1
190:                    DllCXGetGroupChInfo(lHandleLocal, i, j, chIdx)
200:                    If chIdx >= 0 Then
210:                        arGroupChannel(i) = arGroupChannel(i) & CStr(Val(DllDXFileAccess.fkt_StrFilter(fkt_CXReadChannel(lHandleLocal, chIdx), "0123456789", True))) & ","
                        End If
                    Next j
                End If
            Next i
220:        If lhandle = 0 Then
                ' Closes only what this call opened.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
230:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
240:        sbError.Append(ex.ToString()).AppendLine()
250:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' Measured values as a list, one entry per selected channel and sample, ordered by channel.
    ''' Channels are chosen by the number in their name: all, those in sIncludeChannel, and none in
    ''' sExcludeChannel. ValueMin holds the min series, ValueMax the max series (a copy of the min
    ''' series in event files). With bDemoVersion (the default) every fifth sample (0, 5, 10, ...)
    ''' is zeroed and its date and time texts read "DEMO".
    ''' </summary>
    Friend Function CXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, _
        ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
        Optional ByRef sIncludeChannel() As String = Nothing, _
        Optional ByRef sExcludeChannel() As String = Nothing, _
        Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
10:     Dim sbError As New StringBuilder
        ' Entries are added channel by channel and, within a channel, sample by sample. On error,
        ' the list holds what was added before it.
        Dim clslist As New List(Of cls_ListMeasurementValues)
        Dim lHandleLocal As Integer
        ' Nothing means no filter. The include and exclude lists compare the channel number as
        ' text, for example "12".
        Dim lInclude As List(Of String) = Nothing
        Dim lExclude As List(Of String) = Nothing
        ' These five lists run in parallel. Entry x of each belongs to the same selected channel,
        ' in file order.
        Dim lChIdx As New List(Of Integer)
        Dim lChNo As New List(Of Integer)
        Dim lChType As New List(Of Integer)
        Dim lChDec As New List(Of Integer)
        Dim lChLin As New List(Of Integer)
        ' bEventFile makes both passes of the min/max loop read series 0, so ValueMax repeats
        ' ValueMin.
        Dim bEventFile As Boolean
        ' iNo is the channel number taken from the name. Both filters test it before the channel
        ' is kept.
        Dim iNo As Integer
        Dim x As Integer
        Dim w As Integer
        ' minmax is also the row of dValues it writes to: 0 for min, 1 for max.
        Dim minmax As Integer
        Dim firstDataTime As Integer
        Dim firstDatamsec As Integer
        Dim dtTime As Date

20:     sbError.Append("DllCXFileAccess.CXGetMeasDataEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' lhandle stays 0 here, so the close at the end applies to this handle.
                DllCXopenReadFile(sFileName, lHandleLocal)
            End If
70:         serialNo.Value = ""
80:         DllCXGetCnctInfo(lHandleLocal, serialNo.Value, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt)
            ' An event file (last hex digit 1) has only the min series.
90:         bEventFile = (Right(Hex(fileType), 1) = "1")
100:        DllCXGetSampleDataInfo(lHandleLocal, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
110:        DllCXGetChannelNumInfo(lHandleLocal, totalNum, measChNum, mathChNum, extChNum, ctrlChNum)
120:        If Not IsNothing(sIncludeChannel) Then lInclude = clsConvert.ConvArray2ListObject(sIncludeChannel)
130:        If Not IsNothing(sExcludeChannel) Then lExclude = clsConvert.ConvArray2ListObject(sExcludeChannel)

140:        For x = 0 To measChNum + mathChNum + IIf(extChNum >= 0, extChNum, 0) + ctrlChNum - 1
150:            iNo = CInt(Val(DllDXFileAccess.fkt_StrFilter(fkt_CXReadChannel(lHandleLocal, x), "0123456789", True)))
160:            If (lInclude Is Nothing OrElse lInclude.Contains(iNo.ToString)) And _
                   (lExclude Is Nothing OrElse Not lExclude.Contains(iNo.ToString)) Then
170:                lChIdx.Add(x)
                    ' dataType, decPnt and linScl are read from the work fields set by the
                    ' fkt_CXReadChannel call in this same pass. The next channel read overwrites
                    ' them.
                    lChNo.Add(iNo)
                    lChType.Add(dataType)
                    lChDec.Add(decPnt)
                    lChLin.Add(linScl)
                End If
            Next x

180:        Dim shortData(dataNum) As Short
            ' All per-sample arrays get dataNum + 1 slots. The loops fill indices 0 to dataNum -
            ' 1, and the last slot stays unused.
            Dim intData(dataNum) As Integer
            Dim alarmData(dataNum) As Byte
            ' Row 0 holds the current channel's min series and row 1 its max series. Both rows are
            ' overwritten for each channel.
            Dim dValues(1, dataNum) As Double
            ' sDateTime, lSeconds and lMsec are local, and only the list entries carry them out.
            Dim sDateTime(dataNum) As String
            Dim lSeconds(dataNum) As Integer
            Dim lMsec(dataNum) As Integer
190:        ReDim sDate(dataNum)
            ' These ReDims replace the caller's arrays. They come back with dataNum + 1 slots
            ' whatever size was passed in.
            ReDim sTime(dataNum)
            ReDim sTimeEasy(dataNum)
            ReDim sTimeMsec(dataNum)

            ' The times of the first selected channel serve all channels (no times without one).
200:        For w = 0 To IIf(lChIdx.Count > 0, dataNum, 0) - 1
210:            DllCXGetShortData(lHandleLocal, lChIdx(0), w, 0, 1, shortData(0), firstDataTime, firstDatamsec)
220:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(firstDataTime, firstDatamsec, dtTime, "", "", "")
230:            sDate(w) = dtTime.ToShortDateString
240:            sTimeEasy(w) = dtTime.ToLongTimeString
250:            sDateTime(w) = sDate(w) & " " & sTimeEasy(w)
260:            sTime(w) = sTimeEasy(w) & "." & firstDatamsec.ToString("000")
270:            sTimeMsec(w) = firstDatamsec.ToString("000")
280:            lSeconds(w) = firstDataTime
290:            lMsec(w) = firstDatamsec
            Next w

300:        For x = 0 To lChIdx.Count - 1
310:            For minmax = 0 To 1
320:                If lChType(x) = 0 Then
330:                    DllCXGetShortData(lHandleLocal, lChIdx(x), 0, IIf(bEventFile, 0, minmax), dataNum, shortData(0), firstDataTime, firstDatamsec)
340:                    For w = 0 To dataNum - 1
350:                        If lChLin(x) = 4 Or lChLin(x) = 5 Then
360:                            dValues(minmax, w) = 10 ^ (shortData(w) / 1000) / 10 ^ lChDec(x)
                            Else
370:                            dValues(minmax, w) = shortData(w) / 10 ^ lChDec(x)
                            End If
                        Next w
                    Else
380:                    DllCXGetLongData(lHandleLocal, lChIdx(x), 0, IIf(bEventFile, 0, minmax), dataNum, intData(0), firstDataTime, firstDatamsec)
390:                    For w = 0 To dataNum - 1
400:                        dValues(minmax, w) = intData(w) / 10 ^ lChDec(x)
                        Next w
                    End If
                Next minmax
410:            DllCXGetAlarmData(lHandleLocal, lChIdx(x), 0, dataNum, alarmData(0))

420:            For w = 0 To dataNum - 1
430:                If bDemoVersion And w Mod 5 = 0 Then
440:                    dValues(0, w) = 0
                        ' The time arrays are shared by all channels. Once a sample is masked
                        ' while the first channel is handled, its texts stay "DEMO" for later
                        ' channels and in the arrays returned to the caller.
                        dValues(1, w) = 0
                        alarmData(w) = 0
                        sDate(w) = "DEMO"
                        sDateTime(w) = "DEMO"
                        sTime(w) = "DEMO"
                        ' sTimeMsec, lSeconds and lMsec are not masked.
                        sTimeEasy(w) = "DEMO"
                    End If
450:                Dim oValue As New cls_ListMeasurementValues
460:                oValue.AlarmStatus = alarmData(w)
                    oValue.Channel = lChNo(x)
                    oValue.ChannelIndex = lChIdx(x)
                    ' Values are divided by 10 to the power of the decimal places. For example,
                    ' raw 1234 with 2 places gives 12.34. With scale flag 4 or 5 the raw value is
                    ' a log, so raw 2000 with 0 places gives 10 ^ 2 = 100.
                    oValue.ValueMin = dValues(0, w)
                    oValue.ValueMax = dValues(1, w)
                    oValue.DecPoint = lChDec(x)
                    ' The seconds and milliseconds are those of the first selected channel, the
                    ' same for every channel.
                    oValue.lTimeInSec = lSeconds(w)
                    oValue.lTimeInMSec = lMsec(w)
                    oValue.sDate = sDate(w)
                    oValue.sDateTime = sDateTime(w)
                    oValue.sTime = sTime(w)
                    oValue.sTimeEasy = sTimeEasy(w)
                    oValue.sTimeMsec = sTimeMsec(w)
                    ' w is the sample index. The demo rule tests it with Mod 5, so samples 0, 5
                    ' and 10 are zeroed.
                    oValue.MeasurementIndex = w
470:                clslist.Add(oValue)
                Next w
            Next x

480:        If lhandle = 0 Then
                ' Closes only what this call opened.
                DllCXcloseReadFile(lHandleLocal)
            End If
        Catch ex As Exception
490:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
500:        sbError.Append(ex.ToString()).AppendLine()
510:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
520:    Return clslist
    End Function

End Module
