' Reads header, group and channel metadata from a recorder data file through the DllDXADV reader
' calls and hands it back to the caller as plain strings and counts through ByRef parameters. Both
' public readers accept an already open handle; when given 0 they open the file themselves and
' close it again in their Finally block. Results pass through module-level variables that the
' reader calls fill by reference, and the fixed-length string fields serve as the text buffers for
' those calls. sub_DXAClearValues resets that shared state to zero or empty. Errors are written to
' the event log rather than raised, so outputs may be partly filled on failure.
Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Module DllDXADVFileAccess
    ''' <summary>
    ''' Fixed-length string buffers whose Value is handed by reference to the reader calls; each has
    ''' a set width, and the text read into it is passed through fkt_StrFilter with
    ''' sRecorderTextChars before being returned.
    ''' </summary>
    Private outFileName As New VB6.FixedLengthString(256)
    Private serialNo As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' Declared with upper bound 16, so it holds 17 bytes; only its first element is passed to
    ''' DllDXADVGetCnctInfo.
    ''' </summary>
    Private GUID(16) As Byte
    Private hardName As New VB6.FixedLengthString(16)
    Private fileText As New VB6.FixedLengthString(50)
    Private startUser As New VB6.FixedLengthString(20)
    Private stopUser As New VB6.FixedLengthString(20)
    Private batchName As New VB6.FixedLengthString(32)
    Private title As New VB6.FixedLengthString(20)
    Private text As New VB6.FixedLengthString(30)
    Private userName As New VB6.FixedLengthString(20)
    Private comment As New VB6.FixedLengthString(50)
    Private msgStr As New VB6.FixedLengthString(32)
    ''' <summary>
    ''' Group-name buffer shared by both readers; it is set to an empty Value before each group
    ''' query so text from the previous group is cleared first.
    ''' </summary>
    Private name As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' Receives the raw channel name, from which the numeric channel number is derived in
    ''' DXADVGetGroupInfo.
    ''' </summary>
    Private chname As New VB6.FixedLengthString(32)
    Private tag As New VB6.FixedLengthString(32)
    Private Unit As New VB6.FixedLengthString(6)
    Private subLogString As New VB6.FixedLengthString(64)
    Private logUserName As New VB6.FixedLengthString(24)
    Private actionInfoString As New VB6.FixedLengthString(24)
    Private signUserName As New VB6.FixedLengthString(24)
    Private signComment As New VB6.FixedLengthString(40)

    ''' <summary>
    ''' Returns, per group index, the filtered group name, its channel count and a comma-separated
    ''' list of channel numbers. The arrays are grown with ReDim Preserve up to index i only when a
    ''' group reports a nonzero valid flag, so an entry's position always equals the recorder's
    ''' group index. Channel numbers come from probing channel slots inside the group, then reading
    ''' each hit's channel info and keeping only the digits of its name.
    ''' </summary>
    Friend Sub DXADVGetGroupInfo(ByVal lhandle As Long,
                                  ByVal sFileName As String,
                                  ByRef arGroupName() As String,
                                  ByRef arGroupChannelCount() As Integer,
                                  ByRef arGroupChannel() As String)

10:     Dim sbError As New StringBuilder
        Dim lHandleLocal As Integer
        ' Holds Val of the channel name after the digit-only filter, so a name reduced to 012
        ' gives 12; Val returns 0 when no digits are left.
        Dim lChno As Short
        Dim sChannelName As String
        Dim i As Integer
        Dim j As Integer

20:     sbError.Append("DllDXADVFileAccess.DXADVGetGroupInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()

40:     Try
50:
60:
70:
80:         lHandleLocal = lhandle

90:         If lhandle = 0 Then
                ' A handle is only opened here when none was passed. The matching close sits in
                ' the Finally.
                DllDXADVOpenReadFile(sFileName, lHandleLocal)
            End If

100:        DllDXADVGetGroupNumInfo(lHandleLocal, groupNum, chNumPerGroup)
110:        For i = 0 To groupNum - 1
120:            name.Value = ""
130:            DllDXADVGetGroupInfo(lHandleLocal, i, name.Value, channelNumInGroup, groupNo, groupValidFlag)
140:            If groupValidFlag <> 0 Then
150:                ReDim Preserve arGroupName(i)
160:                ReDim Preserve arGroupChannelCount(i)
170:                ReDim Preserve arGroupChannel(i)
180:                arGroupName(i) = DllDXFileAccess.fkt_StrFilter(name.Value, sRecorderTextChars, True)
190:                arGroupChannelCount(i) = channelNumInGroup
200:
                End If
                ' The slot loop below runs for every group index, valid or not. It probes slots 0
                ' to 9, skips any slot whose chIdx comes back negative, and appends each channel
                ' number plus a comma, so a group holding channels 1, 2 and 5 ends as 1,2,5, with
                ' a trailing comma.
                groupIdx = i
210:            For j = 0 To 9
220:                chIdxInGr = j

230:                DllDXADVGetGroupChInfo(lHandleLocal, groupIdx, chIdxInGr, chIdx,
                                            show,
                                            min, max, minPos, maxPos,
                                            tripASw, tripBSw, tripA, tripB, Color,
                                            yaxisShow, yAxis)
240:                If chIdx >= 0 Then

250:                    chIndex = chIdx

260:                    DllDXADVGetChannelInfo(lHandleLocal, chIndex,
                                                chType, dataType,
                                                chname.Value,
                                                tag.Value,
                                                Unit.Value,
                                                decPnt,
                                                min, max, Color, yAxis,
                                                linScl, logMin, logMax)
270:                    sChannelName = DllDXFileAccess.fkt_StrFilter(chname.Value, sRecorderTextChars, True)
280:                    lChno = Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))

290:                    arGroupChannel(i) = arGroupChannel(i) & CStr(lChno) & ","

300:
                    End If

310:
                Next j

320:
            Next i

340:
        Catch ex As Exception
350:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
360:        sbError.Append(ex.ToString()).AppendLine()
370:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
380:
        Finally
330:        If lhandle = 0 Then
                ' Only a handle this method opened itself is closed, so a handle supplied by the
                ' caller stays open for further calls; being in Finally, it also runs after an
                ' exception.
                DllDXADVCloseFile(lHandleLocal)
            End If
        End Try

    End Sub    ' DXADVGetGroupInfo


    ''' <summary>
    ''' Collects the file's header information in a fixed order: connection info, batch info, common
    ''' info, sample data info, group list, then message, channel, log and signature counts. Numeric
    ''' codes are mapped to display text and recorder times are converted to date and time strings.
    ''' The sample rate is built by splitting interval at the thousands: 1500 gives 1 and 500,
    ''' returned as 1,500 with a comma as gl_sDecSeparator, while 250 gives 0,250 because the else
    ''' branch pads the value to three digits. lExtChannelCount is clamped to 0 when the reader
    ''' reports a negative count.
    ''' </summary>
    Friend Sub DXADVGetInfo(ByVal lhandle As Long,
                             ByVal sFileName As String,
                             ByRef lCRCStatus As Integer,
                             ByRef sFileType As String,
                             ByRef sDeviceType As String,
                             ByRef sSerialNo As String,
                             ByRef sFileMessage As String,
                             ByRef lMeasChannelCount As Integer,
                             ByRef lMathChannelCount As Integer,
                             ByRef lExtChannelCount As Integer,
                             ByRef lValidDataCount As Integer,
                             ByRef sStartTime As String,
                             ByRef sEndTime As String,
                             ByRef sSampleRate As String,
                             ByRef sTimeCorrect As String,
                             ByRef sTriggerDateTime As String,
                             ByRef sTriggerDate As String,
                             ByRef sTriggerTime As String,
                             ByRef lTriggerNo As Integer,
                             ByRef lUserInfo As Integer,
                             ByRef sStartUser As String,
                             ByRef sStopUser As String,
                             ByRef sStartedBy As String,
                             ByRef sStoppedBy As String,
                             ByRef sStartingCond As String,
                             ByRef sDividingCond As String,
                             ByRef lGroupNum As Integer,
                             ByRef lChInGrpNum As Integer,
                             ByRef sGroupName As String,
                             ByRef lAlarmNum As Integer,
                             ByRef lEventNum As Integer,
                             ByRef lBlockNum As Integer,
                             ByRef lAlarmON As Integer,
                             ByRef lAlarmLevels As Integer,
                             ByRef sStartDate As String,
                             ByRef sStartTimeMsec As String,
                             Optional ByRef sStartTimeEasy As String = "",
                             Optional ByRef sEndTimeEasy As String = "",
                             Optional ByRef lLogNum As Integer = 0,
                             Optional ByRef lSignatureNum As Integer = 0)
10:     Dim sbError As New StringBuilder

        ' Reused as the output of all three time conversions (start, end, trigger); each result is
        ' read into strings right after its own conversion, so moving a conversion call would mix
        ' up the values.
        Dim sStartTimeDate As Date
        ' Either the caller's handle or one opened here when lhandle is 0; the Finally block tells
        ' the two cases apart by lhandle.
        Dim lHandleLocal As Integer

        Dim i As Integer
        Dim sEndDate As String
        Dim sEndTimeMsec As String

20:     sbError.Append("DllDXADVFileAccess.DXADVGetInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:
60:
70:
80:
90:
100:
110:        lHandleLocal = lhandle

120:        If lhandle = 0 Then
                ' A handle is opened only when none was passed, and it is closed in the Finally.
                DllDXADVOpenReadFile(sFileName, lHandleLocal)
            End If

130:        DllDXADVGetCnctInfo(lHandleLocal,
                                 serialNo.Value,
                                 startDataNo,
                                 endDataNo,
                                 startTime,
                                 startmsec,
                                 endTime,
                                 endmsec,
                                 fileType,
                                 timeChangeCnt,
                                 startFactor,
                                 endFactor,
                                 GUID(0),
                                 FileNo)

140:        dy_sFileType = Hex(fileType)

150:        Select Case Left(dy_sFileType, 1)
                ' The first hex digit of fileType picks the device family; for example, a hex
                ' value of B2 gives DX2000 here. For a one-digit hex value, Left and Right both
                ' see the same character.
                Case "A"
                    sFileType = "DX1000"
160:
                Case "B"
                    sFileType = "DX2000"
170:
                Case "C"
                    sFileType = "MV1000"
180:
                Case "D"
                    sFileType = "MV2000"
190:
                ' Unknown digits are kept visible, for example ?:E.
                Case Else
                    sFileType = "?:" & Left(dy_sFileType, 1)
200:
            End Select

210:        Select Case Right(dy_sFileType, 1)
                ' The last hex digit picks the file kind. This assignment replaces the device text
                ' written by the previous Select, so sFileType ends holding only the file kind.
                Case "1"
                    sFileType = "Event File"
220:
                Case "2"
                    sFileType = "Display File"
230:
                Case Else
                    sFileType = "?:" & Right(dy_sFileType, 1)
240:
            End Select

250:        Select Case startFactor
                ' startFactor is matched against the named DLLDXADV_StartFactor constants; any
                ' other value gives UNKNOWN rather than an error.
                Case DLLDXADV_StartFactor_User
                    sStartingCond = "Manual"
260:
                Case DLLDXADV_StartFactor_Autosave
                    sStartingCond = "Auto"
270:
                ' Distinguishes a recording that resumed after a power loss from one started by a
                ' user or automatically.
                Case DLLDXADV_StartFactor_Poweroff
                    sStartingCond = "Restart after Black Out"
280:
                Case DLLDXADV_StartFactor_Trigger
                    sStartingCond = "TRIGGER"
290:
                Case DLLDXADV_StartFactor_InSample
                    sStartingCond = "INSAMPLE"
300:
                Case DLLDXADV_StartFactor_Reserved
                    sStartingCond = "RESERVED"
310:
                Case Else
                    sStartingCond = "UNKNOWN"
320:
            End Select

330:        Select Case endFactor
                ' Same mapping for the stop side, using the StopFactor constants; the power-off
                ' case reads Black Out here because it describes why the data ended.
                Case DLLDXADV_StopFactor_User
                    sDividingCond = "Manual"
340:
                Case DLLDXADV_StopFactor_Autosave
                    sDividingCond = "Auto"
350:
                Case DLLDXADV_StopFactor_Poweroff
                    sDividingCond = "Black Out"
360:
                Case DLLDXADV_StopFactor_Trigger
                    sDividingCond = "TRIGGER"
370:
                Case DLLDXADV_StopFactor_InSample
                    sDividingCond = "INSAMPLE"
380:
                Case DLLDXADV_StopFactor_Reserved
                    sDividingCond = "RESERVED"
390:
                Case Else
                    sDividingCond = "UNKNOWN"
400:
            End Select

410:        DllDXADVGetBatchInfo(lHandleLocal,
                                  startAction,
                                  stopAction,
                                  startUser.Value,
                                  stopUser.Value,
                                  batchValidFlag)

420:        sStartUser = DllDXFileAccess.fkt_StrFilter(startUser.Value, sRecorderTextChars, True)

430:        Select Case startAction
                ' startAction is a plain numeric code from DllDXADVGetBatchInfo; code 0 means a
                ' user start, whereas for stopAction code 0 means an automatic stop.
                Case 0
                    sStartedBy = "[USER]"
440:
                Case 1
                    sStartedBy = "[KEY IN]"
450:
                Case 2
                    sStartedBy = "[REMOTE]"
460:
                Case 3
                    sStartedBy = "[COMMUNICATION]"
470:
                Case 4
                    sStartedBy = "[EVENT]"
480:
                Case 5
                    sStartedBy = "[SYSTEM IN]"
490:
                ' The raw code is kept in the text, so an unmapped value of 7 appears as
                ' [UNKNOWN-7].
                Case Else
                    sStartedBy = "[UNKNOWN-" & startAction & "]"
500:
            End Select

510:        sStopUser = DllDXFileAccess.fkt_StrFilter(stopUser.Value, sRecorderTextChars, True)

520:        Select Case stopAction
                ' Codes 1 to 5 mean the same on the stop side as on the start side; only code 0
                ' differs.
                Case 0
                    sStoppedBy = "[AUTO]"
530:
                Case 1
                    sStoppedBy = "[KEY IN]"
540:
                Case 2
                    sStoppedBy = "[REMOTE]"
550:
                Case 3
                    sStoppedBy = "[COMMUNICATION]"
560:
                Case 4
                    sStoppedBy = "[EVENT]"
570:
                Case 5
                    sStoppedBy = "[SYSTEM IN]"
580:
                ' Same fallback as for starts, so an unmapped stop code stays readable.
                Case Else
                    sStoppedBy = "[UNKNOWN-" & stopAction & "]"
590:
            End Select

600:
610:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(startTime,
                                                                   startmsec,
                                                                   sStartTimeDate,
                                                                   sTimeDate,
                                                                   sTimeTime,
                                                                   sStartTimeEasy)

620:        sStartDate = sStartTimeDate.ToShortDateString
630:        sStartTimeEasy = sStartTimeDate.ToLongTimeString
640:        sStartTime = sStartDate & " " & sStartTimeEasy

650:        sStartTimeMsec = sStartTimeEasy & "." & startmsec.ToString("000")

660:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(endTime,
                                                                   endmsec,
                                                                   sStartTimeDate,
                                                                   sTimeDate,
                                                                   sTimeTime,
                                                                   "")

670:        sEndDate = sStartTimeDate.ToShortDateString
680:        sEndTimeEasy = sStartTimeDate.ToLongTimeString
690:        sEndTime = sEndDate & " " & sEndTimeEasy
700:        sEndTimeMsec = sEndTimeEasy & "." & endmsec.ToString("000")

710:        sSerialNo = DllDXFileAccess.fkt_StrFilter(serialNo.Value, sRecorderTextChars, True)

720:        sTimeCorrect = CStr(timeChangeCnt)

730:        DllDXADVGetCommonInfo(lHandleLocal, hardName.Value, dstFlag,
                                   timeZone,
                                   tagChannel,
                                   logDigit, fileText.Value, langCode, crcStatus)

740:        sDeviceType = DllDXFileAccess.fkt_StrFilter(hardName.Value, sRecorderTextChars, True)

750:        sFileMessage = DllDXFileAccess.fkt_StrFilter(fileText.Value, sRecorderTextChars, True)

760:        lCRCStatus = crcStatus

770:        DllDXADVGetSampleDataInfo(lHandleLocal,
                                      trigIdx,
                                      trigTime,
                                      trig_msec,
                                      interval,
                                      dataNum,
                                      channelNum, alarmEventNum, alarmLevelNum)

780:        lValidDataCount = dataNum

790:        lAlarmNum = alarmEventNum
            ' Both alarm counts come from the sample data call, not from a separate alarm query.
            lAlarmLevels = alarmLevelNum

800:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(trigTime,
                                                              trig_msec,
                                                              sStartTimeDate,
                                                              sTimeDate,
                                                              sTimeTime,
                                                              "")

810:        sTriggerDate = sStartTimeDate.ToShortDateString
820:        sTriggerTime = sStartTimeDate.ToLongTimeString
830:        sTriggerDateTime = sTriggerDate & " " & sTriggerTime

840:        If interval > 999 Then
850:            sSampleRate = Left(Trim(Str(interval)), Len(Trim(Str(interval))) - 3) & gl_sDecSeparator & Right(Trim(Str(interval)), 3)
860:
            Else
870:            sSampleRate = "0" & gl_sDecSeparator & interval.ToString("000")
880:
            End If

890:        lTriggerNo = trigIdx

900:        sGroupName = ""
910:        DllDXADVGetGroupNumInfo(lHandleLocal, groupNum, chNumPerGroup)
            ' Group and per-group channel counts are returned as the reader reports them,
            ' including groups whose valid flag is 0.
            lGroupNum = groupNum
            ' sGroupName, built below, lists only valid groups, each as its filtered name, the
            ' channel count in brackets and two spaces, for example Boiler [4] followed by two
            ' spaces.
            lChInGrpNum = chNumPerGroup
920:        For i = 0 To groupNum - 1
930:            name.Value = ""
940:            DllDXADVGetGroupInfo(lHandleLocal, i, name.Value, channelNumInGroup, groupNo, groupValidFlag)
950:            If groupValidFlag <> 0 Then
960:                sGroupName = sGroupName & DllDXFileAccess.fkt_StrFilter(name.Value, sRecorderTextChars, True) & " [" & Trim(Str(channelNumInGroup)) & "]  "
970:
                End If
980:
            Next i

990:        DllDXADVGetMessageNum(lHandleLocal, messageNum)

1000:       lEventNum = messageNum

1010:       DllDXADVGetChannelNumInfo(lHandleLocal, totalNum, measChNum, mathChNum, extChNum)

1020:       lMeasChannelCount = measChNum
1030:       lMathChannelCount = mathChNum
1040:       lExtChannelCount = IIf(extChNum >= 0, extChNum, 0)

1050:       DllDXADVGetLogNum(lHandleLocal, messageNum)
1060:       lLogNum = messageNum

1070:       DllDXADVGetSignatureNum(lHandleLocal, messageNum)
1080:       lSignatureNum = messageNum

1100:
        Catch ex As Exception
1110:       sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
1120:       sbError.Append(ex.ToString()).AppendLine()
1130:       clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1140:
        Finally
1090:       If lhandle = 0 Then
                ' As in DXADVGetGroupInfo, only a handle opened inside this method is released.
                DllDXADVCloseFile(lHandleLocal)
            End If
        End Try
    End Sub ' DXADVGetInfo


    ''' <summary>
    ''' Resets the module-level variables that the reader calls fill by reference to zero or empty
    ''' strings, so values from an earlier file cannot carry over into the next read. It also clears
    ''' the shared time strings and two global variables.
    ''' </summary>
    Friend Sub sub_DXAClearValues()

        startTime = 0
        startmsec = 0
        endTime = 0
        endmsec = 0
        fileType = 0
        timeChangeCnt = 0
        startFactor = 0
        endFactor = 0
        FileNo = 0
        ' HH through SS are reset together as one set of time-part fields.
        HH = 0
        MM = 0
        YY = 0
        DD = 0
        MI = 0
        SS = 0
        langCode = 0
        tagChannel = 0
        dstFlag = 0
        timeZone = 0
        logDigit = 0
        crcStatus = 0   'Attention, set to 1 try to continue after CRC-Error.
        dataNum = 0
        trig_msec = 0
        trigIdx = 0
        trigTime = 0
        interval = 0
        channelNum = 0
        alarmEventNum = 0
        alarmLevelNum = 0
        startAction = 0
        stopAction = 0
        batchValidFlag = 0
        ' Comment-time fields are cleared along with the message, action and alarm fields that
        ' follow.
        CmtTime = 0
        Cmtmsec = 0
        messageNum = 0
        actTime = 0
        msgTime = 0
        msgNo = 0
        dataIdx = 0
        action = 0
        msgmsec = 0
        actmsec = 0
        ' Group counters and flags used by both readers; since groupValidFlag decides whether a
        ' group is recorded, a stale nonzero value would count as valid if a later query left it
        ' unchanged.
        groupNum = 0
        chNumPerGroup = 0
        channelNumInGroup = 0
        groupNo = 0
        groupValidFlag = 0
        ' chIdx is reset to 0, not to a negative value, so a slot query that leaves it untouched
        ' would pass the chIdx >= 0 check in DXADVGetGroupInfo.
        chIdx = 0
        tripBSw = 0
        show = 0
        tripASw = 0
        yaxisShow = 0
        tripA = 0.0
        min = 0.0
        max = 0.0
        tripB = 0.0
        minPos = 0
        maxPos = 0
        Color = 0
        yAxis = 0
        mathChNum = 0
        totalNum = 0
        measChNum = 0
        extChNum = 0
        chType = 0
        dataType = 0
        decPnt = 0
        logMin = 0
        linScl = 0
        logMax = 0
        chIndex = 0
        maxnum = 0
        alarmType = 0
        alarmmsec = 0
        scanDataNo = 0
        channelNo = 0
        alarmTime = 0
        Level = 0
        alarmaction = 0
        ' sTimeDate and sTimeTime receive the string outputs of
        ' ConvertRecorderTimeInSecToDateTime.
        sTimeDate = ""
        sTimeTime = ""
        sBatchCMMTusername = ""

        'globale variablen
        dy_sFileType = ""         'als globale variable benötigt da sonst einige Files nicht lesbar wären
        ' Global text value reset together with dy_sFileType.
        lChannelDecPoint = ""

    End Sub

End Module
