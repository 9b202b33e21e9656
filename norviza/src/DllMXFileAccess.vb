Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Wraps the native DllMXFileAccess reader for MX recorder files. Every reader follows one pattern.
''' With handle 0 it opens the file itself and closes it at the end; any other handle is used as
''' already open. It clears the shared fixed-length text buffers, calls the library and turns the
''' buffers into texts with fkt_RecorderText. Any exception is logged to the event log with the
''' Err.Erl label of the failing statement instead of being passed on.
''' </summary>
Module DllMXFileAccess
    ''' <summary>
    ''' A recorder time as local time; the texts get date and time, date, time with milliseconds,
    ''' time, and the milliseconds.
    ''' </summary>
    Friend Function DisplayTimeMX(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "",
                                  Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Date
        ' Receives the Date that the converter builds from the seconds and milliseconds and is the
        ' return value; callers that only need the texts can ignore it.
        Dim dtTime As Date
        ' The converter writes the date and time texts straight into the caller's ByRef outputs;
        ' sTimeEasy is handed over before sTime, so swapping the two arguments would exchange the
        ' two time texts.
        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(timeSec, timemsec, dtTime, sDate, sTimeEasy, sTime)
        ' Built only after the converter has run, since it joins the filled sDate and sTimeEasy
        ' with one space; callers passing "" for this argument simply discard it.
        sDateTime = sDate & " " & sTimeEasy
        ' Always three digits with leading zeros: 7 ms gives "007", 250 ms gives "250".
        sTimeMsec = timemsec.ToString("000")
        Return dtTime
    End Function

    ''' <summary>
    ''' The milliseconds since midnight of a time text "HH:mm:ss.fff" (fraction optional); sDate is
    ''' not part of the result.
    ''' </summary>
    Friend Function fkt_DateTimeToMsec(ByRef sTimeMsec As String, Optional ByRef sDate As String = "") As Integer
        ' Trims, then parses with the invariant culture, so the separators are ":" and "."
        ' whatever the machine's culture. Example: "12:30:05.250" is 12*3600000 + 30*60000 +
        ' 5*1000 + 250 = 45005250, and "08:00:00" gives 28800000. CInt rounds the Double total;
        ' text that TimeSpan.Parse rejects throws to the caller, and sDate is never read.
        Return CInt(TimeSpan.Parse(sTimeMsec.Trim, Globalization.CultureInfo.InvariantCulture).TotalMilliseconds)
    End Function

#Region "DLL declare"
    ' Return codes of the native functions (the DXADV numbers): 0 no error, 1 error, 3 no data,
    ' 4 no channel, 7 open error. Text outputs are ByVal String buffers filled in place.
    Friend Declare Function DllMXOpenReadFile Lib "DllMXFileAccess" (ByVal Filename As String, ByRef Handle As Integer) As Integer
    ''' <summary>
    ''' Handles come from DllMXOpenReadFile; the readers below close a handle here only when they
    ''' opened it themselves because the caller passed 0.
    ''' </summary>
    Friend Declare Sub DllMXCloseReadFile Lib "DllMXFileAccess" (ByVal Handle As Integer)

    ''' <summary>
    ''' Fills the file type code, six text buffers (hardware name, serial number, file text, status,
    ''' post, creator) and the CRC status, user flag, unit number and refFileNum; MXGetInfo names
    ''' fileType 1 and 2.
    ''' </summary>
    Friend Declare Function DllMXGetFileInfo Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                    ByRef fileType As Integer, _
                                                                    ByVal hardName As String, _
                                                                    ByVal serialNo As String, _
                                                                    ByVal fileText As String, _
                                                                    ByVal fileStatus As String, _
                                                                    ByVal post As String, _
                                                                    ByVal creator As String, _
                                                                    ByRef crcStatus As Integer, _
                                                                    ByRef userFlag As Integer, _
                                                                    ByRef unitNum As Integer, _
                                                                    ByRef refFileNum As Integer) As Integer
    ''' <summary>
    ''' Start and end time come as seconds plus milliseconds for DisplayTimeMX; interval is divided
    ''' by 1000 in MXGetInfo, dataNum is the sample count and the two factors are codes that
    ''' fkt_MXFactorText names.
    ''' </summary>
    Friend Declare Function DllMXGetSampleInfo Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                      ByRef startTime As Integer, _
                                                                      ByRef startmsec As Integer, _
                                                                      ByRef endTime As Integer, _
                                                                      ByRef endmsec As Integer, _
                                                                      ByRef interval As Integer, _
                                                                      ByRef dataNum As Integer, _
                                                                      ByRef startFactor As Integer, _
                                                                      ByRef stopFactor As Integer) As Integer
    ''' <summary>
    ''' measChNum is the channel count; the readers address channels by index 0 to measChNum - 1.
    ''' </summary>
    Friend Declare Function DllMXGetChannelNum Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                      ByRef measChNum As Integer) As Integer
    ''' <summary>
    ''' chIdx is the zero-based position in the file, chNo the channel number the library reports
    ''' for it; MXGetMeasDataEx keeps both, as ChannelIndex and Channel.
    ''' </summary>
    Friend Declare Function DllMXGetChannelInfo Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                       ByVal chIdx As Integer, _
                                                                       ByRef chNo As Integer, _
                                                                       ByRef chType As Integer, _
                                                                       ByRef dataType As Integer, _
                                                                       ByVal comment As String, _
                                                                       ByVal tag As String, _
                                                                       ByVal unit As String, _
                                                                       ByRef decPnt As Integer, _
                                                                       ByRef color As Integer, _
                                                                       ByRef min As Double, _
                                                                       ByRef max As Double, _
                                                                       ByRef originMin As Double, _
                                                                       ByRef originMax As Double, _
                                                                       ByRef rangeMin As Double, _
                                                                       ByRef rangeMax As Double) As Integer
    ''' <summary>
    ''' groupNum is the number of group slots; whether a slot is in use comes from the validity flag
    ''' of DllMXGetGroupInfo.
    ''' </summary>
    Friend Declare Function DllMXGetGroupNumInfo Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                        ByRef groupNum As Integer, _
                                                                        ByRef chNumPerGroup As Integer) As Integer
    ''' <summary>
    ''' Index runs from 0 to groupNum - 1; a groupValidFlag of 0 makes both group readers skip the
    ''' slot.
    ''' </summary>
    Friend Declare Function DllMXGetGroupInfo Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                     ByVal Index As Integer, _
                                                                     ByVal name As String, _
                                                                     ByRef channelNum As Integer, _
                                                                     ByRef groupValidFlag As Integer) As Integer
    ''' <summary>
    ''' Turns position chIdxInGr inside group groupIdx into a channel index, which fkt_MXChannelNo
    ''' then turns into the library's channel number.
    ''' </summary>
    Friend Declare Function DllMXGetGroupChInfo Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                       ByVal groupIdx As Integer, _
                                                                       ByVal chIdxInGr As Integer, _
                                                                       ByRef chIdx As Integer) As Integer
    ''' <summary>
    ''' Count of alarm settings, which MXGetAlarmInfo reads by index from 0.
    ''' </summary>
    Friend Declare Function DllMXGetAlarmNum Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                    ByRef num As Integer) As Integer
    ''' <summary>
    ''' chIdx is a channel index, not a number; alarmType is the code MXGetAlarmInfo turns into its
    ''' long and short texts.
    ''' </summary>
    Friend Declare Function DllMXGetAlarmInfo Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                     ByVal Index As Integer, _
                                                                     ByRef chIdx As Integer, _
                                                                     ByRef alarmType As Integer, _
                                                                     ByRef onValue As Double, _
                                                                     ByRef offValue As Double) As Integer
    ''' <summary>
    ''' Count of marks, which MXGetInfo reports as the event count.
    ''' </summary>
    Friend Declare Function DllMXGetMarkNum Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                   ByRef num As Integer) As Integer
    ''' <summary>
    ''' dataType is the entry kind MXGetMarkInfo names, and message receives the 32-character
    ''' mxMessage buffer.
    ''' </summary>
    Friend Declare Function DllMXGetMarkInfo Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                    ByVal Index As Integer, _
                                                                    ByRef color As Integer, _
                                                                    ByRef dataType As Integer, _
                                                                    ByRef group As Integer, _
                                                                    ByVal message As String) As Integer
    ''' <summary>
    ''' One series (no min/max selector): dataNum raw values from readDataIdx on, and the time of
    ''' the first of them.
    ''' </summary>
    Friend Declare Function DllMXGetData Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                ByVal chIdx As Integer, _
                                                                ByVal readDataIdx As Integer, _
                                                                ByVal dataNum As Integer, _
                                                                ByRef data As Integer, _
                                                                ByRef firstDataTime As Integer, _
                                                                ByRef firstDatamsec As Integer) As Integer
    ''' <summary>
    ''' One status byte per sample, written from the element passed as alarmData onward, so the
    ''' caller's array must hold at least dataNum bytes.
    ''' </summary>
    Friend Declare Function DllMXGetAlarmData Lib "DllMXFileAccess" (ByVal Handle As Integer, _
                                                                     ByVal chIdx As Integer, _
                                                                     ByVal readDataIdx As Integer, _
                                                                     ByVal dataNum As Integer, _
                                                                     ByRef alarmData As Byte) As Integer
#End Region

    ''' <summary>
    ''' Text buffers of the native calls, shared by the readers below; each is set to "" (its
    ''' length in spaces) before a call.
    ''' </summary>
    Private mxHardName As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' These buffers are module-wide, so a reader must copy a buffer's text out before the next
    ''' native call that writes the same buffer; callers of fkt_MXChannelNo rely on this when they
    ''' read mxComment and mxUnit after it returns.
    ''' </summary>
    Private mxSerialNo As New VB6.FixedLengthString(16)
    Private mxFileText As New VB6.FixedLengthString(50)
    Private mxFileStatus As New VB6.FixedLengthString(16)
    Private mxPost As New VB6.FixedLengthString(16)
    Private mxCreator As New VB6.FixedLengthString(32)
    Private mxComment As New VB6.FixedLengthString(32)
    Private mxTag As New VB6.FixedLengthString(32)
    Private mxUnit As New VB6.FixedLengthString(6)
    Private mxGroupName As New VB6.FixedLengthString(16)
    Private mxMessage As New VB6.FixedLengthString(32)

    ''' <summary>
    ''' The channel number the library gives channel chIdx; its comment, tag and unit stay in the
    ''' buffers, data type and decimal places come back through the optional arguments.
    ''' </summary>
    Private Function fkt_MXChannelNo(ByVal lhandleInt As Integer, ByVal chIdx As Integer, Optional ByRef dataType As Integer = 0, Optional ByRef decPnt As Integer = 0) As Integer
        ' Starts at 0, which is what comes back when the library leaves chNo unset.
        Dim chNo As Integer = 0
        ' Channel type, colour and the ranges are needed only to complete the native call; this
        ' helper drops them.
        Dim chType As Integer
        Dim color As Integer
        Dim min, max, originMin, originMax, rangeMin, rangeMax As Double
        ' Cleared so each channel starts from a blank buffer; MXGetFileElements reads mxComment
        ' and mxUnit right after this helper returns, so no other call may write these buffers in
        ' between.
        mxComment.Value = ""
        mxTag.Value = ""
        mxUnit.Value = ""
        ' dataType and decPnt pass straight through to the caller's optional ByRef arguments; this
        ' is how MXGetMeasData gets lChannelDataType(z) filled.
        DllMXGetChannelInfo(lhandleInt, chIdx, chNo, chType, dataType, mxComment.Value, mxTag.Value, mxUnit.Value, decPnt, color, min, max, originMin, originMax, rangeMin, rangeMax)
        ' The channel number, not the index; MXGetAlarmInfo, MXGetGroupInfo and MXGetMeasDataEx
        ' report this value.
        Return chNo
    End Function

    ''' <summary>
    ''' The text of a start or stop factor (the DXADV codes); code 3 differs between the two.
    ''' </summary>
    Private Function fkt_MXFactorText(ByVal factor As Integer, ByVal sBlackOut As String) As String
        ' Examples: 1 gives "Manual", 3 gives the caller's sBlackOut ("Restart after Black Out"
        ' for a start and "Black Out" for a stop in MXGetInfo), 20 gives "RESERVED", and any other
        ' code such as 0 or 6 gives "UNKNOWN".
        Select Case factor
            Case 1
                Return "Manual"
            Case 2
                Return "Auto"
            Case 3
                Return sBlackOut
            Case 4
                Return "TRIGGER"
            Case 5
                Return "INSAMPLE"
            Case 20
                Return "RESERVED"
            Case Else
                Return "UNKNOWN"
        End Select
    End Function

    ''' <summary>
    ''' The readers keep their numbers in locals; this empties the shared text buffers.
    ''' </summary>
    Friend Sub sub_MXClearValues()
        ' Covers all eleven shared buffers, including the channel and group ones that the readers
        ' also clear before their own calls.
        mxHardName.Value = ""
        mxSerialNo.Value = ""
        mxFileText.Value = ""
        mxFileStatus.Value = ""
        mxPost.Value = ""
        mxCreator.Value = ""
        mxComment.Value = ""
        mxTag.Value = ""
        mxUnit.Value = ""
        mxGroupName.Value = ""
        mxMessage.Value = ""
    End Sub

    ''' <summary>
    ''' The header of an MX file. With lhandle 0 the file is opened and closed here; any other
    ''' handle is used and left open. Errors are logged, not rethrown.
    ''' </summary>
    Friend Sub MXGetInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String,
                         ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileStatus As String, ByRef sPost As String, ByRef sFileMessage As String,
                         ByRef lMeasChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sValidDataCount As String,
                         ByRef sStartDate As String, ByRef sEndDate As String, ByRef sSampleRate As String, ByRef sStartReason As String, ByRef sStopReason As String,
                         ByRef sCreator As String, ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String,
                         ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lUserFlag As Integer, ByRef lUnitNum As Integer,
                         ByRef sStartTimeMsec As String, ByRef sEndTimeMsec As String,
                         Optional ByRef lRefFileNum As Long = 0, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "",
                         Optional ByRef sStartTimeInSec As String = "", Optional ByRef sStartTimeInMSec As String = "")
10:     Dim sbError As New StringBuilder
        ' The numeric labels on the statements are what Err.Erl writes into the logged error text;
        ' lhandleInt is the Integer form of the Long handle that the native functions take.
        Dim lhandleInt As Integer
        ' Outputs of DllMXGetFileInfo, copied to the ByRef results as they come, with refFileNum
        ' widened to Long.
        Dim fileType, crcStatus, userFlag, unitNum, refFileNum As Integer
        ' From DllMXGetSampleInfo. Example: interval 500 gives sSampleRate "0.500"; start 1000 s
        ' and 250 ms give sStartTimeInMSec "1000250", computed with the Long factor 1000L so large
        ' second counts do not overflow Integer. The DisplayTimeMX calls discard the joined text
        ' and the millisecond text, passed as "", and put their sTime text into sStartTimeMsec and
        ' sEndTimeMsec.
        Dim startTime, startmsec, endTime, endmsec, interval, dataNum, startFactor, stopFactor As Integer
        ' num is reused: it gets the alarm count, is reset to 0 and then receives the mark count,
        ' so a mark call that sets nothing reports 0 rather than the alarm count.
        Dim measChNum, groupNum, chNumPerGroup, channelNum, groupValidFlag, num As Integer
        ' Walks the group slots; only slots with a non-zero validity flag add to sGroupName.
        Dim i As Integer

20:     sbError.Append("DllMXFileAccess.MXGetInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lhandleInt = lhandle
60:         If lhandle = 0 Then
                ' Opens only for handle 0; any other value is taken as an already open handle.
                DllMXOpenReadFile(sFileName, lhandleInt)
            End If

70:         mxHardName.Value = ""
            ' Cleared right before DllMXGetFileInfo so the six buffers it fills start blank.
            mxSerialNo.Value = ""
            mxFileText.Value = ""
            mxFileStatus.Value = ""
            mxPost.Value = ""
            mxCreator.Value = ""
80:         DllMXGetFileInfo(lhandleInt, fileType, mxHardName.Value, mxSerialNo.Value, mxFileText.Value, mxFileStatus.Value, mxPost.Value, mxCreator.Value,
                             crcStatus, userFlag, unitNum, refFileNum)
90:         Select Case fileType
                ' Example: code 1 gives "Event File", 2 gives "Display File", and any other code
                ' such as 5 gives "?:5".
                Case 1
                    sFileType = "Event File"
                Case 2
                    sFileType = "Display File"
                Case Else
                    sFileType = "?:" & fileType
            End Select
100:        sDeviceType = fkt_RecorderText(mxHardName.Value)
110:        sSerialNo = fkt_RecorderText(mxSerialNo.Value)
120:        sFileMessage = fkt_RecorderText(mxFileText.Value)
130:        sFileStatus = fkt_RecorderText(mxFileStatus.Value)
140:        sPost = fkt_RecorderText(mxPost.Value)
150:        sCreator = fkt_RecorderText(mxCreator.Value)
160:        lCRCStatus = crcStatus
170:        lUserFlag = userFlag
180:        lUnitNum = unitNum
190:        lRefFileNum = refFileNum

200:        DllMXGetSampleInfo(lhandleInt, startTime, startmsec, endTime, endmsec, interval, dataNum, startFactor, stopFactor)
210:        lValidDataCount = dataNum
220:        sValidDataCount = CStr(dataNum)
230:        sSampleRate = (interval / 1000).ToString("0.000")
240:        sStartReason = fkt_MXFactorText(startFactor, "Restart after Black Out")
250:        sStopReason = fkt_MXFactorText(stopFactor, "Black Out")
260:        DisplayTimeMX(startTime, startmsec, "", sStartDate, sStartTimeMsec, sStartTimeEasy, "")
270:        DisplayTimeMX(endTime, endmsec, "", sEndDate, sEndTimeMsec, sEndTimeEasy, "")
280:        sStartTimeInSec = CStr(startTime)
290:        sStartTimeInMSec = CStr(startTime * 1000L + startmsec)

300:        DllMXGetChannelNum(lhandleInt, measChNum)
310:        lMeasChannelCount = measChNum

320:        sGroupName = ""
330:        DllMXGetGroupNumInfo(lhandleInt, groupNum, chNumPerGroup)
340:        lGroupNum = groupNum
350:        lChInGrpNum = chNumPerGroup
360:        For i = 0 To groupNum - 1
370:            mxGroupName.Value = ""
                ' Reset per slot so a call that leaves the flag unset counts the slot as invalid.
                ' Each valid slot appends "name [channels]  ": groups "A" with 4 and "B" with 2
                ' channels give "A [4]  B [2]  ", trailing spaces included.
                groupValidFlag = 0
380:            DllMXGetGroupInfo(lhandleInt, i, mxGroupName.Value, channelNum, groupValidFlag)
390:            If groupValidFlag <> 0 Then
400:                sGroupName = sGroupName & fkt_RecorderText(mxGroupName.Value) & " [" & CStr(channelNum) & "]  "
                End If
            Next i

410:        DllMXGetAlarmNum(lhandleInt, num)
420:        lAlarmNum = num
430:        num = 0
440:        DllMXGetMarkNum(lhandleInt, num)
450:        lEventNum = num

460:        If lhandle = 0 Then
                ' Closed only when this call opened it; a handle from the caller stays with the
                ' caller.
                DllMXCloseReadFile(lhandleInt)
            End If
        Catch ex As Exception
470:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
480:        sbError.Append(ex.ToString()).AppendLine()
490:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' The settings of channel lChIndex; the channel number is the library's, since an MX channel
    ''' has a comment instead of a name.
    ''' </summary>
    Friend Sub MXGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal lChIndex As Integer, ByRef iChannelNo As Short,
                               ByRef sChannelComment As String, ByRef sChannelTag As String, ByRef sChannelUnit As String,
                               ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer,
                               ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, ByRef dChannelOriginMin As Double, ByRef dChannelOriginMax As Double,
                               ByRef dChannelRangeMin As Double, ByRef dChannelRangeMax As Double)
10:     Dim sbError As New StringBuilder
        ' The opened handle when lhandle is 0, otherwise the caller's handle as Integer.
        Dim lhandleInt As Integer
        ' chNo is narrowed with CShort for iChannelNo, and a number outside the Short range
        ' throws, which is logged; dataType only completes the native call here.
        Dim chNo, dataType As Integer

20:     sbError.Append("DllMXFileAccess.MXGetChDataInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lhandleInt = lhandle
60:         If lhandle = 0 Then
                ' The file is opened here only for handle 0.
                DllMXOpenReadFile(sFileName, lhandleInt)
            End If
70:         mxComment.Value = ""
            mxTag.Value = ""
            mxUnit.Value = ""
80:         DllMXGetChannelInfo(lhandleInt, lChIndex, chNo, lChannelType, dataType, mxComment.Value, mxTag.Value, mxUnit.Value,
                                lChannelDecPoint, lChannelColor, dChannelMinVal, dChannelMaxVal, dChannelOriginMin, dChannelOriginMax,
                                dChannelRangeMin, dChannelRangeMax)
90:         iChannelNo = CShort(chNo)
100:        sChannelComment = fkt_RecorderText(mxComment.Value)
110:        sChannelTag = fkt_RecorderText(mxTag.Value)
120:        sChannelUnit = fkt_RecorderText(mxUnit.Value)
130:        If lhandle = 0 Then
                ' Closing mirrors the opening above, so a caller-supplied handle remains open.
                DllMXCloseReadFile(lhandleInt)
            End If
        Catch ex As Exception
140:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
150:        sbError.Append(ex.ToString()).AppendLine()
160:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' One row per channel with what MXGetMeasData needs: channel index (as in sChIndex),
    ''' comment, unit, decimal places and data type.
    ''' </summary>
    Friend Function MXGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
10:     Dim sbError As New StringBuilder
        ' Zero rows by five columns, so an error before the ReDim returns an empty array rather
        ' than Nothing. The columns are 0 index, 1 comment, 2 unit, 3 decimal places and 4 data
        ' type.
        Dim sElements(-1, 4) As String
        Dim lhandleInt As Integer
        ' A measChNum of 0 makes the ReDim produce zero rows and the loop run no times.
        Dim measChNum, dataType, decPnt, i As Integer

20:     sbError.Append("DllMXFileAccess.MXGetFileElements").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lhandleInt = lhandle
60:         If lhandle = 0 Then
                ' Opens only when no handle was given.
                DllMXOpenReadFile(sFileName, lhandleInt)
            End If
70:         DllMXGetChannelNum(lhandleInt, measChNum)
80:         ReDim sElements(measChNum - 1, 4)
90:         For i = 0 To measChNum - 1
100:            fkt_MXChannelNo(lhandleInt, i, dataType, decPnt)
110:            sElements(i, 0) = CStr(i)
120:            sElements(i, 1) = fkt_RecorderText(mxComment.Value)
130:            sElements(i, 2) = fkt_RecorderText(mxUnit.Value)
140:            sElements(i, 3) = CStr(decPnt)
150:            sElements(i, 4) = CStr(dataType)
            Next i
160:        If lhandle = 0 Then
                ' Closed only if it was opened above.
                DllMXCloseReadFile(lhandleInt)
            End If
        Catch ex As Exception
170:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
180:        sbError.Append(ex.ToString()).AppendLine()
190:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
200:    Return sElements
    End Function

    ''' <summary>
    ''' The header of an MX file as label/value rows (label = output name without its type prefix),
    ''' added as "label: value" lines to obj_lstview when one is given.
    ''' </summary>
    Friend Function fkt_ReadMXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
10:     Dim sbError As New StringBuilder
        ' Zero rows by two columns, returned as is when an exception occurs before
        ' fkt_FileInfoPairs runs.
        Dim sInfo(-1, 1) As String
        ' MXGetInfo logs its own errors and does not rethrow, so a failed read still produces
        ' rows, with 0 for numbers it did not reach and Nothing for strings it did not set.
        Dim lCRCStatus, lMeasChannelCount, lValidDataCount, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lUserFlag, lUnitNum As Integer
        Dim lRefFileNum As Long
        Dim sFileType, sDeviceType, sSerialNo, sFileStatus, sPost, sFileMessage, sValidDataCount, sStartDate, sEndDate, sSampleRate As String
        Dim sStartReason, sStopReason, sCreator, sGroupName, sStartTimeMsec, sEndTimeMsec, sStartTimeEasy, sEndTimeEasy, sStartTimeInSec, sStartTimeInMSec As String
        ' sLabels and sValues are parallel: entry k of one belongs to entry k of the other, 29
        ' entries each, so a field must be added or removed in both at the same position.
        Dim sLabels() As String
        ' Numbers go in through CStr; the valid data count appears only in its text form
        ' sValidDataCount.
        Dim sValues() As String

20:     sbError.Append("DllMXFileAccess.fkt_ReadMXFileInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         MXGetInfo(0, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileStatus, sPost, sFileMessage, lMeasChannelCount, lValidDataCount,
                      sValidDataCount, sStartDate, sEndDate, sSampleRate, sStartReason, sStopReason, sCreator, lGroupNum, lChInGrpNum, sGroupName,
                      lAlarmNum, lEventNum, lUserFlag, lUnitNum, sStartTimeMsec, sEndTimeMsec, lRefFileNum, sStartTimeEasy, sEndTimeEasy,
                      sStartTimeInSec, sStartTimeInMSec)
60:         sLabels = {"CRCStatus", "FileType", "DeviceType", "SerialNo", "FileStatus", "Post", "FileMessage", "MeasChannelCount", "ValidDataCount",
                       "StartDate", "EndDate", "SampleRate", "StartReason", "StopReason", "Creator", "GroupNum", "ChInGrpNum", "GroupName",
                       "AlarmNum", "EventNum", "UserFlag", "UnitNum", "StartTimeMsec", "EndTimeMsec", "RefFileNum", "StartTimeEasy", "EndTimeEasy",
                       "StartTimeInSec", "StartTimeInMSec"}
70:         sValues = {CStr(lCRCStatus), sFileType, sDeviceType, sSerialNo, sFileStatus, sPost, sFileMessage, CStr(lMeasChannelCount), sValidDataCount,
                       sStartDate, sEndDate, sSampleRate, sStartReason, sStopReason, sCreator, CStr(lGroupNum), CStr(lChInGrpNum), sGroupName,
                       CStr(lAlarmNum), CStr(lEventNum), CStr(lUserFlag), CStr(lUnitNum), sStartTimeMsec, sEndTimeMsec, CStr(lRefFileNum), sStartTimeEasy, sEndTimeEasy,
                       sStartTimeInSec, sStartTimeInMSec}
80:         sInfo = fkt_FileInfoPairs(sLabels, sValues, obj_lstview)
        Catch ex As Exception
130:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
140:        sbError.Append(ex.ToString()).AppendLine()
150:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
160:    Return sInfo
    End Function

    ''' <summary>
    ''' Alarm setting alarmNo (from 0): channel number, type as text (long and short) and the on and
    ''' off values. MX records settings, not alarm events, so there is no time or level.
    ''' </summary>
    Friend Sub MXGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer,
                              ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef dAlarmOnValue As Double, ByRef dAlarmOffValue As Double)
10:     Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' chIdx starts at -1 before the call; alarmType is the code mapped to texts below.
        Dim chIdx, alarmType As Integer

20:     sbError.Append("DllMXFileAccess.MXGetAlarmInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lhandleInt = lhandle
60:         If lhandle = 0 Then
                ' Opened here only when lhandle is 0.
                DllMXOpenReadFile(sFileName, lhandleInt)
            End If
70:         chIdx = -1
80:         If DllMXGetAlarmInfo(lhandleInt, alarmNo, chIdx, alarmType, dAlarmOnValue, dAlarmOffValue) = 0 Then
90:             lAlarmChannelNo = fkt_MXChannelNo(lhandleInt, chIdx)
100:            Select Case alarmType
                    ' Reached only when DllMXGetAlarmInfo returns 0; otherwise the channel number
                    ' and both texts keep the caller's values. Example: code 3 gives "Difference
                    ' High" and "dH", code 7 gives "Delay High" and "tH".
                    Case 0
                        sAlarmType = "OFF"
                        sAlarmTypeShort = "OFF"
                    Case 1
                        sAlarmType = "Absolute value High"
                        sAlarmTypeShort = "H"
                    Case 2
                        sAlarmType = "Absolute value Low"
                        sAlarmTypeShort = "L"
                    Case 3
                        sAlarmType = "Difference High"
                        sAlarmTypeShort = "dH"
                    Case 4
                        sAlarmType = "Difference Low"
                        sAlarmTypeShort = "dL"
                    Case 5
                        sAlarmType = "Rate of change High"
                        sAlarmTypeShort = "rH"
                    Case 6
                        sAlarmType = "Rate of change Low"
                        sAlarmTypeShort = "rL"
                    Case 7
                        sAlarmType = "Delay High"
                        sAlarmTypeShort = "tH"
                    Case 8
                        sAlarmType = "Delay Low"
                        sAlarmTypeShort = "tL"
                    ' Codes outside 0 to 8 give empty texts in both outputs.
                    Case Else
                        sAlarmType = ""
                        sAlarmTypeShort = ""
                End Select
            End If
110:        If lhandle = 0 Then
                ' Closed only if this call opened it.
                DllMXCloseReadFile(lhandleInt)
            End If
        Catch ex As Exception
120:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
130:        sbError.Append(ex.ToString()).AppendLine()
140:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' Mark MarkNo (from 0): colour, the text of its type code (the DXADV message action texts),
    ''' group and message. Marks take the place of the messages of other families.
    ''' </summary>
    Friend Sub MXGetMarkInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal MarkNo As Integer, ByRef lMarkColor As Integer,
                             ByRef sMarkDataType As String, ByRef iMarkGroup As Short, ByRef sMarkMessage As String)
10:     Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' group is narrowed to Short for iMarkGroup; dataType is the entry kind named below.
        Dim dataType, group As Integer

20:     sbError.Append("DllMXFileAccess.MXGetMarkInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lhandleInt = lhandle
60:         If lhandle = 0 Then
                ' Opened here only when lhandle is 0.
                DllMXOpenReadFile(sFileName, lhandleInt)
            End If
70:         mxMessage.Value = ""
80:         If DllMXGetMarkInfo(lhandleInt, MarkNo, lMarkColor, dataType, group, mxMessage.Value) = 0 Then
90:             Select Case dataType
                    ' Reached only when DllMXGetMarkInfo returns 0, and lMarkColor is written by
                    ' the call itself. Codes 0 and 1 both give "Key entry".
                    Case 0, 1
                        sMarkDataType = "Key entry"
                    Case 2
                        sMarkDataType = "Remote entry"
                    Case 3
                        sMarkDataType = "Communication entry"
                    Case 4
                        sMarkDataType = "Event entry"
                    ' Any code outside 0 to 4 gives "unknown".
                    Case Else
                        sMarkDataType = "unknown"
                End Select
100:            iMarkGroup = CShort(group)
110:            sMarkMessage = fkt_RecorderText(mxMessage.Value)
            End If
120:        If lhandle = 0 Then
                ' Closed only if this call opened it.
                DllMXCloseReadFile(lhandleInt)
            End If
        Catch ex As Exception
130:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
140:        sbError.Append(ex.ToString()).AppendLine()
150:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' Measured data into the caller's pre-sized arrays: column z = 1 to UBound(sChIndex) - 1
    ''' reads channel index sChIndex(z); row 0 holds Val(sChIndex(z)), rows 1 to iValidNum the values
    ''' scaled by iDecPoint(z). MX has one series, so there is no max array, and bEventFile changes
    ''' nothing. lChannelDataType(z) is written here (no other MX member gives it). The times
    ''' (elements 0 to iValidNum - 1) are those of the samples of the first column's channel.
    ''' </summary>
    Friend Sub MXGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer,
                             ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String,
                             ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef lChannelDataType() As Integer,
                             ByRef sDataAlarmStatus(,) As String, Optional ByRef bEventFile As Boolean = False)
10:     Dim sbError As New StringBuilder
        ' Integer form of the handle that every native call here receives.
        Dim lhandleInt As Integer
        ' Sized iValidNum + 1 before the loop. The first element is passed by reference as the
        ' start of the buffer DllMXGetData fills, so iValidNum sets how many samples each channel
        ' delivers.
        Dim data() As Integer
        ' Sized the same way: one status byte per sample, stored in sDataAlarmStatus as its number
        ' in text.
        Dim alarmData() As Byte
        ' z is the column, ch the channel index read from sChIndex(z), and i the sample. Columns
        ' run from 1 to UBound(sChIndex) - 1, so with sChIndex(0 To 3) columns 1 and 2 are read.
        ' dDatamin and sDataAlarmStatus need rows 0 to iValidNum, because sample i goes to row i +
        ' 1 and row 0 of dDatamin holds the index as a number.
        Dim z, ch, i As Integer
        ' The bulk reads overwrite these without their values being used. The time loop afterwards
        ' reads one sample at index i from the channel in sChIndex(1), so each call's
        ' firstDataTime is the time of sample i. That loop fills sDate, sTime, sTimeEasy and
        ' sTimeMsec at elements 0 to iValidNum - 1.
        Dim firstDataTime, firstDatamsec As Integer

20:     sbError.Append("DllMXFileAccess.MXGetMeasData").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lhandleInt = lhandle
60:         If lhandle = 0 Then
                ' Opens only for handle 0.
                DllMXOpenReadFile(sFileName, lhandleInt)
            End If
70:         ReDim data(iValidNum)
80:         ReDim alarmData(iValidNum)
90:         For z = 1 To UBound(sChIndex) - 1
100:            ch = CInt(sChIndex(z))
110:            fkt_MXChannelNo(lhandleInt, ch, lChannelDataType(z))
120:            DllMXGetData(lhandleInt, ch, 0, iValidNum, data(0), firstDataTime, firstDatamsec)
130:            DllMXGetAlarmData(lhandleInt, ch, 0, iValidNum, alarmData(0))
140:            For i = 0 To iValidNum - 1
150:                dDatamin(i + 1, z) = AddDecimal(data(i), iDecPoint(z))
160:                sDataAlarmStatus(i + 1, z) = CStr(alarmData(i))
                Next i
170:            dDatamin(0, z) = Val(sChIndex(z))
            Next z

180:        For i = 0 To iValidNum - 1
190:            DllMXGetData(lhandleInt, CInt(sChIndex(1)), i, 1, data(0), firstDataTime, firstDatamsec)
200:            DisplayTimeMX(firstDataTime, firstDatamsec, "", sDate(i), sTime(i), sTimeEasy(i), sTimeMsec(i))
            Next i
210:        If lhandle = 0 Then
                ' Closed only when it was opened above.
                DllMXCloseReadFile(lhandleInt)
            End If
        Catch ex As Exception
220:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
230:        sbError.Append(ex.ToString()).AppendLine()
240:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' The valid groups of a file: name, channel count and the library's channel numbers as
    ''' "n,n,".
    ''' </summary>
    Friend Sub MXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String,
                              ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)
10:     Dim sbError As New StringBuilder
        Dim lhandleInt As Integer
        ' channelNum is the member count of the current group and bounds the inner loop; chIdx
        ' receives each member's channel index.
        Dim groupNum, chNumPerGroup, channelNum, groupValidFlag, chIdx As Integer
        ' i walks the group slots, j the positions within one group.
        Dim i, j As Integer
        ' Index of the last filled output entry; starting at -1 puts the first valid group at 0.
        ' With no valid group the three arrays are never resized and keep what the caller passed
        ' in.
        Dim n As Integer = -1

20:     sbError.Append("DllMXFileAccess.MXGetGroupInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lhandleInt = lhandle
60:         If lhandle = 0 Then
                ' Opened here only when lhandle is 0.
                DllMXOpenReadFile(sFileName, lhandleInt)
            End If
70:         DllMXGetGroupNumInfo(lhandleInt, groupNum, chNumPerGroup)
80:         For i = 0 To groupNum - 1
90:             mxGroupName.Value = ""
                ' Reset per slot so a call that leaves the flag unset counts the group as invalid.
                groupValidFlag = 0
100:            DllMXGetGroupInfo(lhandleInt, i, mxGroupName.Value, channelNum, groupValidFlag)
110:            If groupValidFlag <> 0 Then
120:                n = n + 1
130:                ReDim Preserve arGroupName(n)
                    ' All three arrays grow by one together with ReDim Preserve, keeping earlier
                    ' groups and equal lengths. Example channel text: a group whose members have
                    ' numbers 1 and 3 gets "1,3,", trailing comma included.
                    ReDim Preserve arGroupChannelCount(n)
                    ReDim Preserve arGroupChannel(n)
140:                arGroupName(n) = fkt_RecorderText(mxGroupName.Value)
150:                arGroupChannelCount(n) = channelNum
160:                arGroupChannel(n) = ""
170:                For j = 0 To channelNum - 1
180:                    DllMXGetGroupChInfo(lhandleInt, i, j, chIdx)
190:                    arGroupChannel(n) = arGroupChannel(n) & CStr(fkt_MXChannelNo(lhandleInt, chIdx)) & ","
                    Next j
                End If
            Next i
200:        If lhandle = 0 Then
                ' Closed only if this call opened it.
                DllMXCloseReadFile(lhandleInt)
            End If
        Catch ex As Exception
210:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
220:        sbError.Append(ex.ToString()).AppendLine()
230:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' All samples of the chosen channels as a list, ordered by channel, then sample. Channels are
    ''' chosen by their number as text: all, those in sIncludeChannel, or all but those in
    ''' sExcludeChannel (which wins when both are given). The time arrays are sized here. MX has one
    ''' series, so ValueMax = ValueMin. With bDemoVersion (the default) every 5th sample is masked.
    ''' </summary>
    Friend Function MXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String,
                                    ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
                                    Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing,
                                    Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
10:     Dim sbError As New StringBuilder
        ' Returned after the Try even when an exception was logged, then holding only the entries
        ' added before it.
        Dim clslist As New List(Of cls_ListMeasurementValues)
        ' A new object for each channel and sample, so no two entries share fields.
        Dim actvalueObj As cls_ListMeasurementValues
        Dim lhandleInt As Integer
        ' Only dataNum is used: it sizes the time arrays and buffers and is the number of samples
        ' read per channel.
        Dim startTime, startmsec, endTime, endmsec, interval, dataNum, startFactor, stopFactor As Integer
        ' x walks channel indexes and later positions in the chosen lists, w walks sample indexes;
        ' decPnt is each channel's decimal places.
        Dim measChNum, chNo, dataType, decPnt, x, w As Integer
        ' Parallel lists: position k holds a chosen channel's index, its number and its decimal
        ' places, in file order.
        Dim lChIdx As New List(Of Integer)
        Dim lChNo As New List(Of Integer)
        Dim lDec As New List(Of Integer)
        ' data and alarmData hold one channel's samples at a time and are overwritten for the next
        ' channel.
        Dim data() As Integer
        Dim alarmData() As Byte
        ' Time texts and raw times are filled once and shared by the entries of every channel.
        Dim sDateTime() As String
        Dim lTimeSec() As Integer
        Dim lTimeMsec() As Integer
        ' Scaled value: 12345 with 2 decimal places gives 12345 / 10^2 = 123.45; with 0 decimal
        ' places it stays 12345.
        Dim dValue As Double
        Dim bTake As Boolean
        ' The bulk reads need these arguments, but the sample times come from the per-sample loop
        ' instead.
        Dim firstDataTime, firstDatamsec As Integer

20:     sbError.Append("DllMXFileAccess.MXGetMeasDataEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lhandleInt = lhandle
60:         If lhandle = 0 Then
                ' Opens only for handle 0.
                DllMXOpenReadFile(sFileName, lhandleInt)
            End If
70:         DllMXGetSampleInfo(lhandleInt, startTime, startmsec, endTime, endmsec, interval, dataNum, startFactor, stopFactor)
80:         DllMXGetChannelNum(lhandleInt, measChNum)
90:         For x = 0 To measChNum - 1
100:            chNo = fkt_MXChannelNo(lhandleInt, x, dataType, decPnt)
110:            If Not IsNothing(sExcludeChannel) Then
                    ' The exclude list is checked first, so it wins when both are given. Numbers
                    ' are compared as the text CStr(chNo): channel 3 matches "3" but not "03", and
                    ' an exclude list naming no channel takes every channel.
                    bTake = Array.IndexOf(sExcludeChannel, CStr(chNo)) < 0
                ElseIf Not IsNothing(sIncludeChannel) Then
                    ' Only channels whose number text is in the list are taken, so an empty list
                    ' takes none.
                    bTake = Array.IndexOf(sIncludeChannel, CStr(chNo)) >= 0
                Else
                    ' With neither list every channel is taken.
                    bTake = True
                End If
115:            If bTake Then
120:                lChIdx.Add(x)
                    ' Added in step with lChIdx so the three lists stay aligned.
                    lChNo.Add(chNo)
                    lDec.Add(decPnt)
                End If
            Next x

130:        ReDim sDate(dataNum - 1)
            ' Sized to dataNum here, replacing the caller's arrays; dataNum 0 gives empty arrays
            ' and no entries.
            ReDim sTime(dataNum - 1)
            ReDim sTimeEasy(dataNum - 1)
            ReDim sTimeMsec(dataNum - 1)
            ReDim sDateTime(dataNum - 1)
            ' One element more than the sample count; only 0 to dataNum - 1 are filled.
            ReDim lTimeSec(dataNum)
            ReDim lTimeMsec(dataNum)
140:        ReDim data(dataNum)
            ' The loop that follows reads the times one sample at a time from channel index 0,
            ' before any channel is processed. Every selected channel's entries therefore carry
            ' channel 0's sample times.
            ReDim alarmData(dataNum)
150:        For w = 0 To dataNum - 1
160:            DllMXGetData(lhandleInt, 0, w, 1, data(0), lTimeSec(w), lTimeMsec(w))
170:            DisplayTimeMX(lTimeSec(w), lTimeMsec(w), sDateTime(w), sDate(w), sTime(w), sTimeEasy(w), sTimeMsec(w))
            Next w

180:        For x = 0 To lChIdx.Count - 1
190:            DllMXGetData(lhandleInt, lChIdx(x), 0, dataNum, data(0), firstDataTime, firstDatamsec)
200:            DllMXGetAlarmData(lhandleInt, lChIdx(x), 0, dataNum, alarmData(0))
210:            For w = 0 To dataNum - 1
220:                actvalueObj = New cls_ListMeasurementValues
230:                dValue = data(w) / 10 ^ lDec(x)
240:                If bDemoVersion And w Mod 5 = 0 Then
250:                    dValue = 0
                        ' Demo masking hits w = 0, 5, 10 and so on: the value and alarm become 0
                        ' and the date and time texts become "DEMO". These are the caller's ByRef
                        ' arrays, so the masking stays in them after the call, while sTimeMsec,
                        ' lTimeSec and lTimeMsec keep what was read.
                        alarmData(w) = 0
                        sDate(w) = "DEMO"
                        sDateTime(w) = "DEMO"
                        sTime(w) = "DEMO"
                        sTimeEasy(w) = "DEMO"
                    End If
260:                actvalueObj.AlarmStatus = alarmData(w)
                    ' Channel is the library's number, ChannelIndex the position in the file.
                    actvalueObj.Channel = lChNo(x)
                    actvalueObj.ChannelIndex = lChIdx(x)
                    ' Only one series per sample, so minimum and maximum get the same value.
                    actvalueObj.ValueMin = dValue
                    actvalueObj.ValueMax = dValue
                    ' The decimal places used for the scaling above.
                    actvalueObj.DecPoint = lDec(x)
                    ' Raw time parts, which demo masking leaves untouched.
                    actvalueObj.lTimeInSec = lTimeSec(w)
                    actvalueObj.lTimeInMSec = lTimeMsec(w)
                    ' Texts as they stand after any demo masking of this sample.
                    actvalueObj.sDate = sDate(w)
                    actvalueObj.sDateTime = sDateTime(w)
                    actvalueObj.sTime = sTime(w)
                    actvalueObj.sTimeEasy = sTimeEasy(w)
                    actvalueObj.sTimeMsec = sTimeMsec(w)
                    ' The sample's position from 0, the same w for every channel.
                    actvalueObj.MeasurementIndex = w
270:                clslist.Add(actvalueObj)
                Next w
            Next x
280:        If lhandle = 0 Then
                ' Closed only if this call opened it.
                DllMXCloseReadFile(lhandleInt)
            End If
        Catch ex As Exception
290:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
300:        sbError.Append(ex.ToString()).AppendLine()
310:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
320:    Return clslist
    End Function
End Module
