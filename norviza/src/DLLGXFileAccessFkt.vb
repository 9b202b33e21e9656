Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Runtime.InteropServices
Partial Module DLLGXFileAccessFkt

    Private dy_iErrStatus As Integer
    Private j As Integer
    Private i As Integer
    Private gl_lDayLightSettingFlag As Integer


    ''' <summary>
    ''' Start actions as GXGetBatchInfo and GXGetInfo decode them; the numbering is the DXADV one (USER 0 to
    ''' SYSTEM 5), not that of the DLLGXFA_ACTION_* constants.
    ''' </summary>
    Friend Enum DxSTARTACTION
        DXSTARTACTION_USER = 0
        DXSTARTACTION_KEY = 1
        DXSTARTACTION_REMOTE = 2
        DXSTARTACTION_COMMUNICATION = 3
        DXSTARTACTION_EVENT = 4
        DXSTARTACTION_SYSTEM = 5
    End Enum

    ''' <summary>
    ''' Stop actions: as the start actions, but code 0 is AUTO.
    ''' </summary>
    Friend Enum DxSTOPACTION
        DXSTOPACTION_AUTO = 0
        DXSTOPACTION_KEY = 1
        DXSTOPACTION_REMOTE = 2
        DXSTOPACTION_COMMUNICATION = 3
        DXSTOPACTION_EVENT = 4
        DXSTOPACTION_SYSTEM = 5
    End Enum

    ''' <summary>
    ''' Resets the numeric module fields of DLLGXFileAccess that the native info calls fill, so a
    ''' value the next read does not set cannot carry over from the previous file. Text fields and
    ''' the GUID buffers are not reset.
    ''' </summary>
    Friend Sub sub_GXClearValues()
        DLLGXFileAccess.handle_Renamed = 0
        DLLGXFileAccess.crcStatus = 0
        DLLGXFileAccess.gxTimeZone = 0
        DLLGXFileAccess.scanInterval = 0
        DLLGXFileAccess.dataNum = 0
        DLLGXFileAccess.dstFlag = 0
        DLLGXFileAccess.logDigit = 0
        DLLGXFileAccess.trigIdx = 0
        DLLGXFileAccess.trigTimeSec = New DLLGXFileAccess.GXFATime64
        DLLGXFileAccess.trigTimeMsec = 0
        DLLGXFileAccess.fileSerial = 0
        DLLGXFileAccess.fileType = 0
        DLLGXFileAccess.timeChangeFlag = 0
        DLLGXFileAccess.startSerial = New DLLGXFileAccess.GXFAInt64
        DLLGXFileAccess.startTimeSec = New DLLGXFileAccess.GXFATime64
        DLLGXFileAccess.startTimeMsec = 0
        DLLGXFileAccess.startFactor = 0
        DLLGXFileAccess.endSerial = New DLLGXFileAccess.GXFAInt64
        DLLGXFileAccess.endTimeSec = New DLLGXFileAccess.GXFATime64
        DLLGXFileAccess.endTimeMsec = 0
        DLLGXFileAccess.endFactor = 0
        DLLGXFileAccess.mathNum = 0
        DLLGXFileAccess.measNum = 0
        DLLGXFileAccess.commNum = 0
        DLLGXFileAccess.startAction = 0
        DLLGXFileAccess.stopAction = 0
        DLLGXFileAccess.lotNo = 0
        DLLGXFileAccess.batchUsedFlag = 0
        DLLGXFileAccess.lotNoDigit = 0
        DLLGXFileAccess.batchCommentNum = 0
        DLLGXFileAccess.batchTimeSec = New DLLGXFileAccess.GXFATime64
        DLLGXFileAccess.batchTimeMsec = 0
        DLLGXFileAccess.batchTextNum = 0
        DLLGXFileAccess.dataIndex = 0
        DLLGXFileAccess.msgNo = 0
        DLLGXFileAccess.messageNum = 0
        DLLGXFileAccess.msgSerial = 0
        DLLGXFileAccess.action = 0
        DLLGXFileAccess.sizeH = 0
        DLLGXFileAccess.format_Renamed = 0
        DLLGXFileAccess.height_Renamed = 0
        DLLGXFileAccess.sizeW = 0
        DLLGXFileAccess.dispRate = 0
        DLLGXFileAccess.leftDataIdx = New DLLGXFileAccess.GXFAInt64
        DLLGXFileAccess.rightDataIdx = New DLLGXFileAccess.GXFAInt64
        DLLGXFileAccess.msgGroupID = New DLLGXFileAccess.GXFAInt64
        DLLGXFileAccess.actTimeSec = New DLLGXFileAccess.GXFATime64
        DLLGXFileAccess.dataTimeSec = New DLLGXFileAccess.GXFATime64
        DLLGXFileAccess.actTimeMsec = 0
        DLLGXFileAccess.dataTimeMsec = 0
        DLLGXFileAccess.grpNo = 0
        DLLGXFileAccess.groupNum = 0
        DLLGXFileAccess.grpValidFlag = 0
        DLLGXFileAccess.chNumInGrp = 0
        DLLGXFileAccess.zoneMin = 0
        DLLGXFileAccess.chIdxInFile = 0
        DLLGXFileAccess.chShow = 0
        DLLGXFileAccess.zoneMax = 0
        DLLGXFileAccess.chMin = 0.0
        DLLGXFileAccess.chMax = 0.0
        DLLGXFileAccess.tripShow02 = 0
        DLLGXFileAccess.tripShow01 = 0
        DLLGXFileAccess.tripColor01 = 0
        DLLGXFileAccess.tripColor02 = 0
        DLLGXFileAccess.tripValue01 = 0.0
        DLLGXFileAccess.tripValue02 = 0.0
        DLLGXFileAccess.tripShow04 = 0
        DLLGXFileAccess.tripShow03 = 0
        DLLGXFileAccess.tripColor03 = 0
        DLLGXFileAccess.tripColor04 = 0
        DLLGXFileAccess.tripValue03 = 0.0
        DLLGXFileAccess.tripValue04 = 0.0
        DLLGXFileAccess.yAxisShow = 0
        DLLGXFileAccess.chColor = 0
        DLLGXFileAccess.yAxisType = 0
        DLLGXFileAccess.deciPos = 0
        DLLGXFileAccess.chType = 0
        DLLGXFileAccess.dataType = 0
        DLLGXFileAccess.scaleFmt = 0
        DLLGXFileAccess.linearMin = 0.0
        DLLGXFileAccess.linearMax = 0.0
        DLLGXFileAccess.logMin = 0
        DLLGXFileAccess.logMax = 0
        DLLGXFileAccess.num = 0
        DLLGXFileAccess.realNum = 0
        DLLGXFileAccess.alarmNum = 0
        DLLGXFileAccess.imageNum = 0
        DLLGXFileAccess.level = 0
        DLLGXFileAccess.alarmChIdx = 0
        DLLGXFileAccess.alarmSerial = 0
        DLLGXFileAccess.alarmStatus = 0
        DLLGXFileAccess.alarmType = 0
        DLLGXFileAccess.alarmTimeSec = New DLLGXFileAccess.GXFATime64
        DLLGXFileAccess.alarmTimeMsec = 0
        DLLGXFileAccess.signSize = 0
        DLLGXFileAccess.size_Renamed = 0
        DLLGXFileAccess.Handle = 0
        DLLGXFileAccess.gxcolor = 0
        DLLGXFileAccess.name = 0
    End Sub

    ''' <summary>
    ''' Lists the groups of a recorder file and fills the caller's arrays by group index. A nonzero
    ''' lhandle is used as an already open file handle and is left open. Zero makes this function
    ''' open and close the file itself.
    ''' </summary>
    Friend Function GXGetGroupInfo(ByVal lhandle As Integer, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String) As List(Of cls_ListGroups)

        Dim oGroupInfo As cls_ListGroups
        Dim oReturn As List(Of cls_ListGroups)
        Dim mystring As StringBuilder
        Dim iGroupIndex As Integer
        Dim iGroupIdx As Integer
        Dim IChanIndex As Integer
        Dim iChanIdx As Integer
        Dim iFileHandle As Integer
        Dim iChanIdxInFile As Integer
        Dim sChannelName As String
        Dim iChanKundenNr As Integer

10:     mystring = New StringBuilder
20:     mystring.Append("DLLGXFileAccessFkt.GXGetGroupInfo").AppendLine
30:     mystring.Append(sFileName).AppendLine
40:
50:     oReturn = New List(Of cls_ListGroups)
60:     Try
70:
80:
90:
100:        iFileHandle = lhandle
110:        If lhandle = 0 Then
                ' Opens the file only when no handle was passed. The same test at the end decides
                ' the close, so a caller's handle is never closed here.
                dy_iErrStatus = DllGXFAOpenFile(sFileName, iFileHandle)
            End If
120:
130:        iGroupIndex = 0
140:        dy_iErrStatus = DllGXFAGetGroupNum(iFileHandle, groupNum)
150:        For iGroupIndex = 0 To groupNum - 1
160:            oGroupInfo = New cls_ListGroups
170:            dy_iErrStatus = DllGXFAGetGroupInfo(iFileHandle, iGroupIndex, grpValidFlag, grpNo, chNumInGrp, groupName)
190:            ReDim Preserve arGroupName(iGroupIndex)
200:            ReDim Preserve arGroupChannelCount(iGroupIndex)
210:            ReDim Preserve arGroupChannel(iGroupIndex)
180:            If grpValidFlag <> 0 Then
220:                arGroupName(iGroupIndex) = DllDXFileAccess.fkt_StrFilter(groupName, sRecorderTextChars, True)
                    'Gruppennamen aktualisieren
230:                arGroupChannelCount(iGroupIndex) = chNumInGrp
                    'und die Anzahl der Kanäle
240:                oGroupInfo.lGroupNo = iGroupIndex + 1
250:                oGroupInfo.sGroupName = arGroupName(iGroupIndex)
260:                oGroupInfo.lGroupChannelCount = chNumInGrp
270:
                End If
                ' The group is read again by its zero-based index, while lGroupNo above is
                ' one-based.
                iGroupIdx = iGroupIndex
280:            For IChanIndex = 0 To chNumInGrp - 1
290:                iChanIdx = IChanIndex
                    '   *** Group Channel Info Auslesen
300:                dy_iErrStatus = DllGXFAGetGroupChInfo(iFileHandle, iGroupIdx, iChanIdx, chIdxInFile, chShow, chMin, chMax, zoneMin, zoneMax, tripShow01, tripColor01, tripValue01, tripShow02, tripColor02, tripValue02, tripShow03, tripColor03, tripValue03, tripShow04, tripColor04, tripValue04, chColor, yAxisShow, yAxisType)
310:                If chIdxInFile >= 0 Then
320:                    iChanIdxInFile = chIdxInFile
330:                    dy_iErrStatus = DllGXFAGetChannelInfo(iFileHandle, chIdxInFile, chType, dataType, deciPos, scaleFmt, linearMin, linearMax, logMin, logMax, chColor, channelName, tagNo, tagComment, unit, low, high)
340:                    sChannelName = DllDXFileAccess.fkt_StrFilter(channelName, sRecorderTextChars, True)
350:                    iChanKundenNr = Val(DllDXFileAccess.fkt_StrFilter(channelName, "0123456789", True))
360:                    arGroupChannel(iGroupIndex) = arGroupChannel(iGroupIndex) & iChanKundenNr & ","
370:
                    End If
380:
                Next
390:            oGroupInfo.sGroupChannelList = arGroupChannel(iGroupIndex)
400:            oReturn.Add(oGroupInfo)
410:
            Next
430:
        Catch ex As Exception
440:        mystring.Append("Error line: " & CStr(Err.Erl)).AppendLine
450:        mystring.Append(ex.ToString).AppendLine
460:        clsLog.Eventlog(mystring, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
470:
        Finally
420:        If lhandle = 0 Then
                ' Closes only a handle opened by this call.
                DllGXFACloseFile(iFileHandle)
            End If
        End Try
        ' After a logged error the groups collected so far are returned, so the list can be
        ' shorter than the file's group count.
        Return oReturn
    End Function

    ''' <summary>
    ''' Same reading as GXGetGroupInfo, but returns the channel names as well and fills no caller
    ''' arrays. bDemoVersion defaults to True, so a caller must pass False to get real names and
    ''' numbers.
    ''' </summary>
    Friend Function GXGetGroupInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListGroups)

        Dim oGroupInfo As cls_ListGroups
        Dim oReturn As List(Of cls_ListGroups)
        Dim mystring As StringBuilder
        Dim iGroupIndex As Integer
        Dim iGroupIdx As Integer
        Dim IChanIndex As Integer
        Dim iChanIdx As Integer
        Dim iFileHandle As Integer
        Dim iChanIdxInFile As Integer
        Dim sChannelNamelist As String
        Dim sChannelNameNamelist As String

        Dim sChannelName As String
        Dim iChanKundenNr As Integer

10:     mystring = New StringBuilder
20:     mystring.Append("DLLGXFileAccessFkt.GXGetGroupInfoEx").AppendLine
30:     mystring.Append(sFileName).AppendLine
40:
50:     oReturn = New List(Of cls_ListGroups)
60:     Try
70:
80:
90:
100:        iFileHandle = lhandle
110:        If lhandle = 0 Then
                dy_iErrStatus = DllGXFAOpenFile(sFileName, iFileHandle)
            End If
120:        sChannelNamelist = ""
            sChannelNameNamelist = ""

130:        iGroupIndex = 0
140:        dy_iErrStatus = DllGXFAGetGroupNum(iFileHandle, groupNum)
150:        For iGroupIndex = 0 To groupNum - 1
                ' Cleared for every group so one group's channels never carry into the next.
                sChannelNamelist = ""
                sChannelNameNamelist = ""
160:            oGroupInfo = New cls_ListGroups
170:            dy_iErrStatus = DllGXFAGetGroupInfo(iFileHandle, iGroupIndex, grpValidFlag, grpNo, chNumInGrp, groupName)
180:            If grpValidFlag <> 0 Then
240:                oGroupInfo.lGroupNo = iGroupIndex + 1
250:                oGroupInfo.sGroupName = DllDXFileAccess.fkt_StrFilter(groupName, sRecorderTextChars, True)

260:                oGroupInfo.lGroupChannelCount = chNumInGrp
270:
                End If
                ' The group is read again by its zero-based index, while lGroupNo above is
                ' one-based.
                iGroupIdx = iGroupIndex
280:            For IChanIndex = 0 To chNumInGrp - 1
290:                iChanIdx = IChanIndex
                    '   *** Group Channel Info Auslesen
300:                dy_iErrStatus = DllGXFAGetGroupChInfo(iFileHandle, iGroupIdx, iChanIdx, chIdxInFile, chShow, chMin, chMax, zoneMin, zoneMax, tripShow01, tripColor01, tripValue01, tripShow02, tripColor02, tripValue02, tripShow03, tripColor03, tripValue03, tripShow04, tripColor04, tripValue04, chColor, yAxisShow, yAxisType)
310:                If chIdxInFile >= 0 Then
320:                    iChanIdxInFile = chIdxInFile
330:                    dy_iErrStatus = DllGXFAGetChannelInfo(iFileHandle, chIdxInFile, chType, dataType, deciPos, scaleFmt, linearMin, linearMax, logMin, logMax, chColor, channelName, tagNo, tagComment, unit, low, high)
340:                    sChannelName = DllDXFileAccess.fkt_StrFilter(channelName, sRecorderTextChars, True)
350:                    iChanKundenNr = Val(DllDXFileAccess.fkt_StrFilter(channelName, "0123456789", True))
360:                    sChannelNameNamelist = sChannelNameNamelist & sChannelName & ","
361:                    sChannelNamelist = sChannelNamelist & iChanKundenNr & ","
370:
                    End If
380:
                Next
390:            oGroupInfo.sGroupChannelList = sChannelNamelist
391:            oGroupInfo.sGroupChannelListName = sChannelNameNamelist
                ' Demo mode hides the name and both channel lists but keeps the group number and
                ' channel count.
                If bDemoVersion = True Then
                    oGroupInfo.sGroupName = "DEMO"
392:                oGroupInfo.sGroupChannelList = "DEMO"
393:                oGroupInfo.sGroupChannelListName = "DEMO"
                End If

400:            oReturn.Add(oGroupInfo)
410:
            Next
430:
        Catch ex As Exception
440:        mystring.Append("Error line: " & CStr(Err.Erl)).AppendLine
450:        mystring.Append(ex.ToString).AppendLine
460:        clsLog.Eventlog(mystring, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
470:
        Finally
420:        If lhandle = 0 Then
                ' Closes only a handle opened by this call.
                DllGXFACloseFile(iFileHandle)
            End If
        End Try
        Return oReturn
    End Function

    ''' <summary>
    ''' Fills the file summary of a GX recording, as DXADVGetInfo does for DXADV. With lhandle = 0
    ''' the file is opened and closed here; any other handle is used and left open. Errors are
    ''' logged and not rethrown, so outputs set before the failure keep their values.
    ''' lUserInfo, lChInGrpNum, lBlockNum, lAlarmON and lAlarmLevels have no GX source and are left
    ''' as passed.
    ''' </summary>
    Friend Sub GXGetInfo(ByVal lhandle As Long, _
                         ByVal sFileName As String, _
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
                         ByRef sStartDate As String, _
                         ByRef sStartTimeMsec As String, _
                         Optional ByRef sStartTimeEasy As String = "", _
                         Optional ByRef sEndTimeEasy As String = "", _
                         Optional ByRef sEndDate As String = "", _
                         Optional ByRef sEndTimeMsec As String = "", _
                         Optional ByRef lStartSerial As Integer = 0, _
                         Optional ByRef lEndSerial As Integer = 0, _
                         Optional ByRef lTimeZone As Integer = 0, _
                         Optional ByRef lLogDigit As Integer = 0, _
                         Optional ByRef lImageNum As Integer = 0, _
                         Optional ByRef lDayLightSettingFlag As Integer = 0, _
                         Optional ByRef lLogNum As Integer = 0, _
                         Optional ByRef lSignatureNum As Integer = 0, _
                         Optional ByRef sProcessType As String = "", _
                         Optional ByRef sCalibrationMode As String = "OFF")

        Dim Helptext As StringBuilder
        ' Caller's handle, or the handle opened here when lhandle is 0.
        Dim lHandleLcal As Integer
        ' One Date serves the start, end and trigger conversions in turn.
        Dim dtTime As DateTime
        Dim iGroupIndex As Integer
        Dim iChanIdx As Integer
        Dim iProcType As Integer
        Dim iCalibMode As Integer
        Dim iCalibPointNum As Integer

10:     Helptext = New StringBuilder
20:     Helptext.Append("DLLGXFileAccessFkt.GXGetInfo").AppendLine()
30:     Helptext.Append(sFileName).AppendLine()

40:     Try
50:         lHandleLcal = lhandle
60:         If lhandle = 0 Then
                dy_iErrStatus = DllGXFAOpenFile(sFileName, lHandleLcal)
            End If

70:         dy_iErrStatus = DllGXFAGetConnectInfo(lHandleLcal, fileSerial, fileType, guid(0), fileguid(0), hardwareID, timeChangeFlag, _
                                                  startSerial, endSerial, startTimeSec, startTimeMsec, endTimeSec, endTimeMsec, startFactor, endFactor)
80:         Select Case fileType
                Case DLLGXFA_FTYPE_Display
                    sFileType = "Display File"
90:
                Case DLLGXFA_FTYPE_Event
                    sFileType = "Event File"
100:
                Case Else
                    ' An unknown type keeps its code in the text, e.g. "?:7".
                    sFileType = "?:" & fileType
110:
            End Select
120:        sSerialNo = DllDXFileAccess.fkt_StrFilter(hardwareID, sRecorderTextChars, True)
130:        sTimeCorrect = CStr(timeChangeFlag)
140:        lStartSerial = startSerial.low
150:        lEndSerial = endSerial.low

160:        ConvertRecorderTimeInSecToDateTime(startTimeSec.low, startTimeMsec, dtTime, sStartDate, sStartTimeEasy, "")
170:        sStartTime = sStartDate & " " & sStartTimeEasy
180:        sStartTimeMsec = sStartTimeEasy & "." & startTimeMsec.ToString("000")
190:        ConvertRecorderTimeInSecToDateTime(endTimeSec.low, endTimeMsec, dtTime, sEndDate, sEndTimeEasy, "")
200:        sEndTime = sEndDate & " " & sEndTimeEasy
210:        sEndTimeMsec = sEndTimeEasy & "." & endTimeMsec.ToString("000")

220:        Select Case startFactor
                ' GX start factors with the DXADV wording; any other code reads "UNKNOWN".
                Case DLLGXFA_SFACTOR_User
                    sStartingCond = "Manual"
230:
                Case DLLGXFA_SFACTOR_Auto
                    sStartingCond = "Auto"
240:
                Case DLLGXFA_SFACTOR_Power
                    sStartingCond = "Restart after Black Out"
250:
                Case DLLGXFA_SFACTOR_Trigger
                    sStartingCond = "TRIGGER"
260:
                Case DLLGXFA_SFACTOR_Running
                    sStartingCond = "Running"
270:
                Case Else
                    sStartingCond = "UNKNOWN"
280:
            End Select
290:        Select Case endFactor
                Case DLLGXFA_EFACTOR_User
                    sDividingCond = "Manual"
300:
                Case DLLGXFA_EFACTOR_Auto
                    sDividingCond = "Auto"
310:
                Case DLLGXFA_EFACTOR_Power
                    sDividingCond = "Black Out"
320:
                Case DLLGXFA_EFACTOR_Trigger
                    sDividingCond = "TRIGGER"
330:
                Case DLLGXFA_EFACTOR_Running
                    sDividingCond = "Running"
340:
                Case Else
                    sDividingCond = "UNKNOWN"
350:
            End Select

360:        dy_iErrStatus = DllGXFAGetCommonInfo(lHandleLcal, modeCode, fileHeader, dataNum, scanInterval, dstFlag, gxTimeZone, logDigit, _
                                                 crcStatus, trigIdx, trigTimeSec, trigTimeMsec)
370:        sDeviceType = DllDXFileAccess.fkt_StrFilter(modeCode, sRecorderTextChars, True)
380:        sFileMessage = DllDXFileAccess.fkt_StrFilter(fileHeader, sRecorderTextChars, True)
390:        lValidDataCount = dataNum
400:        lCRCStatus = crcStatus
410:        lTimeZone = gxTimeZone
420:        lDayLightSettingFlag = dstFlag
430:        lLogDigit = logDigit
440:        lTriggerNo = trigIdx
450:        ConvertRecorderTimeInSecToDateTime(trigTimeSec.low, trigTimeMsec, dtTime, sTriggerDate, sTriggerTime, "")
460:        sTriggerDateTime = sTriggerDate & " " & sTriggerTime
            ' The scan interval is in milliseconds and is shown in seconds with three decimals, so
            ' 500 gives "0.500" (with the culture's decimal separator).
470:        sSampleRate = (scanInterval / 1000).ToString("0.000")

480:        dy_iErrStatus = DllGXFAGetUserActionInfo(lHandleLcal, startAction, stopAction, startUser, stopUser)
490:        sStartUser = DllDXFileAccess.fkt_StrFilter(startUser, sRecorderTextChars, True)
500:        sStopUser = DllDXFileAccess.fkt_StrFilter(stopUser, sRecorderTextChars, True)
510:        Select Case startAction
                ' The same labels as GXGetBatchInfo; an unlisted code keeps its number.
                Case DxSTARTACTION.DXSTARTACTION_USER
                    sStartedBy = "[USER]"
                Case DxSTARTACTION.DXSTARTACTION_KEY
                    sStartedBy = "[KEY IN]"
                Case DxSTARTACTION.DXSTARTACTION_REMOTE
                    sStartedBy = "[REMOTE]"
                Case DxSTARTACTION.DXSTARTACTION_COMMUNICATION
                    sStartedBy = "[COMMUNICATION]"
                Case DxSTARTACTION.DXSTARTACTION_EVENT
                    sStartedBy = "[EVENT]"
                Case DxSTARTACTION.DXSTARTACTION_SYSTEM
                    sStartedBy = "[SYSTEM IN]"
                Case Else
                    sStartedBy = "[UNKNOWN-" & startAction & "]"
            End Select
520:        Select Case stopAction
                Case DxSTOPACTION.DXSTOPACTION_AUTO
                    sStoppedBy = "[AUTO]"
                Case DxSTOPACTION.DXSTOPACTION_KEY
                    sStoppedBy = "[KEY IN]"
                Case DxSTOPACTION.DXSTOPACTION_REMOTE
                    sStoppedBy = "[REMOTE]"
                Case DxSTOPACTION.DXSTOPACTION_COMMUNICATION
                    sStoppedBy = "[COMMUNICATION]"
                Case DxSTOPACTION.DXSTOPACTION_EVENT
                    sStoppedBy = "[EVENT]"
                Case DxSTOPACTION.DXSTOPACTION_SYSTEM
                    sStoppedBy = "[SYSTEM IN]"
                Case Else
                    sStoppedBy = "[UNKNOWN-" & stopAction & "]"
            End Select

530:        sGroupName = ""
            ' Counts go straight into the outputs, so a failed call leaves the caller's values.
540:        dy_iErrStatus = DllGXFAGetGroupNum(lHandleLcal, lGroupNum)
560:        For iGroupIndex = 0 To lGroupNum - 1
570:            dy_iErrStatus = DllGXFAGetGroupInfo(lHandleLcal, iGroupIndex, grpValidFlag, grpNo, chNumInGrp, groupName)
580:            If grpValidFlag <> 0 Then
                    ' Each valid group adds "name [channel count]" and two spaces.
590:                sGroupName = sGroupName & DllDXFileAccess.fkt_StrFilter(groupName, sRecorderTextChars, True) & " [" & chNumInGrp & "]  "
                End If
            Next

600:        dy_iErrStatus = DllGXFAGetChannelNumInfo(lHandleLcal, lMeasChannelCount, lMathChannelCount, lExtChannelCount)
630:        lExtChannelCount = IIf(lExtChannelCount >= 0, lExtChannelCount, 0)

640:        dy_iErrStatus = DllGXFAGetAlarmNum(lHandleLcal, lAlarmNum)
650:        dy_iErrStatus = DllGXFAGetMessageNum(lHandleLcal, lEventNum)
660:        dy_iErrStatus = DllGXFAGetImageNum(lHandleLcal, lImageNum)
670:        dy_iErrStatus = DllGXFAGetLogNum(lHandleLcal, lLogNum)
680:        dy_iErrStatus = DllGXFAGetSignatureNum(lHandleLcal, lSignatureNum)

690:        dy_iErrStatus = DllGXFAGetProcessType(lHandleLcal, iProcType)
700:        Select Case iProcType
                Case DLLGXFA_PROCTYPE_None
                    sProcessType = "None"
                Case DLLGXFA_PROCTYPE_Batch
                    sProcessType = "Batch"
                Case DLLGXFA_PROCTYPE_Continuous
                    sProcessType = "Continuous"
                Case Else
                    sProcessType = "UNKNOWN"
            End Select

            ' "ON" as soon as one channel has a calibration mode other than Off.
710:        sCalibrationMode = "OFF"
720:        For iChanIdx = 0 To lMeasChannelCount + lMathChannelCount + lExtChannelCount - 1
730:            dy_iErrStatus = DllGXFAGetChannelCalibInfo(lHandleLcal, iChanIdx, iCalibMode, iCalibPointNum)
740:            If iCalibMode <> DLLGXFA_CALIBMODE_Off Then
750:                sCalibrationMode = "ON"
                End If
            Next

770:
        Catch ex As Exception
780:        Helptext.Append("Error line: " & Err.Erl).AppendLine()
790:        Helptext.Append(ex.ToString).AppendLine()
800:        clsLog.Eventlog(Helptext, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
760:        If lhandle = 0 Then
                ' Closes only the handle opened above, never one supplied by the caller.
                DllGXFACloseFile(lHandleLcal)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Reads GXGetInfo with handle 0 and returns a String(n, 1) of label/value rows; the label is
    ''' the output's name without its type prefix. When a ListBox is given, a "label: value" line
    ''' is added to it for each row.
    ''' </summary>
    Friend Function fkt_ReadGXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Dim Helptext As StringBuilder
        Dim sInfo(,) As String
        Dim sLabels() As String
        Dim sValues() As String
        Dim lCRCStatus, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, lTriggerNo, lUserInfo As Integer
        Dim lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels As Integer
        Dim lStartSerial, lEndSerial, lTimeZone, lLogDigit, lImageNum, lDayLightSettingFlag, lLogNum, lSignatureNum As Integer
        Dim sFileType As String = "", sDeviceType As String = "", sSerialNo As String = "", sFileMessage As String = "", sStartTime As String = "", sEndTime As String = "", sSampleRate As String = "", sTimeCorrect As String = ""
        Dim sTriggerDateTime As String = "", sTriggerDate As String = "", sTriggerTime As String = "", sStartUser As String = "", sStopUser As String = "", sStartedBy As String = "", sStoppedBy As String = ""
        Dim sStartingCond As String = "", sDividingCond As String = "", sGroupName As String = "", sStartDate As String = "", sStartTimeMsec As String = "", sStartTimeEasy As String = "", sEndTimeEasy As String = ""
        Dim sEndDate As String = "", sEndTimeMsec As String = "", sProcessType As String = "", sCalibrationMode As String = ""

10:     Helptext = New StringBuilder
20:     Helptext.Append("DLLGXFileAccessFkt.fkt_ReadGXFileInfo").AppendLine()
30:     Helptext.Append(sFileName).AppendLine()
        ' Created before the Try, so an error still returns an array.
40:     sInfo = New String(-1, 1) {}
50:     Try
60:         sCalibrationMode = "OFF"
70:         GXGetInfo(0, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage, lMeasChannelCount, lMathChannelCount, _
                      lExtChannelCount, lValidDataCount, sStartTime, sEndTime, sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, _
                      sTriggerTime, lTriggerNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, _
                      lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate, _
                      sStartTimeMsec, sStartTimeEasy, sEndTimeEasy, sEndDate, sEndTimeMsec, lStartSerial, lEndSerial, lTimeZone, _
                      lLogDigit, lImageNum, lDayLightSettingFlag, lLogNum, lSignatureNum, sProcessType, sCalibrationMode)
80:         sLabels = New String() {"FileType", "DeviceType", "SerialNo", "FileMessage", "CRCStatus", "MeasChannelCount", _
                                    "MathChannelCount", "ExtChannelCount", "ValidDataCount", "StartTime", "StartTimeMsec", "EndTime", _
                                    "EndTimeMsec", "SampleRate", "TimeCorrect", "TriggerDateTime", "TriggerNo", "StartUser", "StopUser", _
                                    "StartedBy", "StoppedBy", "StartingCond", "DividingCond", "GroupNum", "GroupName", "AlarmNum", _
                                    "EventNum", "StartSerial", "EndSerial", "TimeZone", "LogDigit", "ImageNum", "DayLightSettingFlag", _
                                    "LogNum", "SignatureNum", "ProcessType", "CalibrationMode"}
90:         sValues = New String() {sFileType, sDeviceType, sSerialNo, sFileMessage, CStr(lCRCStatus), CStr(lMeasChannelCount), _
                                    CStr(lMathChannelCount), CStr(lExtChannelCount), CStr(lValidDataCount), sStartTime, sStartTimeMsec, sEndTime, _
                                    sEndTimeMsec, sSampleRate, sTimeCorrect, sTriggerDateTime, CStr(lTriggerNo), sStartUser, sStopUser, _
                                    sStartedBy, sStoppedBy, sStartingCond, sDividingCond, CStr(lGroupNum), sGroupName, CStr(lAlarmNum), _
                                    CStr(lEventNum), CStr(lStartSerial), CStr(lEndSerial), CStr(lTimeZone), CStr(lLogDigit), CStr(lImageNum), _
                                    CStr(lDayLightSettingFlag), CStr(lLogNum), CStr(lSignatureNum), sProcessType, sCalibrationMode}
100:        sInfo = fkt_FileInfoPairs(sLabels, sValues, obj_lstview)
        Catch ex As Exception
170:        Helptext.Append("Error line: " & Err.Erl).AppendLine()
180:        Helptext.Append(ex.ToString).AppendLine()
190:        clsLog.Eventlog(Helptext, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
200:    Return sInfo
    End Function

    ''' <summary>
    ''' One row per channel of the file with what GXGetMeasData needs: column 0 the channel index
    ''' in the file (as in sChIndex), 1 the name, 2 the unit, 3 the decimal places, 4 the data type
    ''' (1 Bool, 2 Short, 3 Long) and 5 the scale format (0 linear). With lhandle = 0 the file is
    ''' opened and closed here. After a logged error the rows read so far are returned.
    ''' </summary>
    Friend Function GXGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Dim Helptext As StringBuilder
        Dim lHandleLcal As Integer
        Dim sElements(,) As String
        Dim iChanIdx As Integer
        ' Local counts, so a failed count call gives no rows and not a stale count.
        Dim iMeasNum, iMathNum, iCommNum As Integer
        Dim iChanCount As Integer

10:     Helptext = New StringBuilder
20:     Helptext.Append("DLLGXFileAccessFkt.GXGetFileElements").AppendLine()
30:     Helptext.Append(sFileName).AppendLine()
40:     sElements = New String(-1, 5) {}
50:     Try
60:         lHandleLcal = lhandle
70:         If lhandle = 0 Then
                dy_iErrStatus = DllGXFAOpenFile(sFileName, lHandleLcal)
            End If
80:         dy_iErrStatus = DllGXFAGetChannelNumInfo(lHandleLcal, iMeasNum, iMathNum, iCommNum)
90:         iChanCount = iMeasNum + iMathNum + IIf(iCommNum >= 0, iCommNum, 0)
100:        sElements = New String(iChanCount - 1, 5) {}
110:        For iChanIdx = 0 To iChanCount - 1
120:            dy_iErrStatus = DllGXFAGetChannelInfo(lHandleLcal, iChanIdx, chType, dataType, deciPos, scaleFmt, linearMin, linearMax, _
                                                      logMin, logMax, chColor, channelName, tagNo, tagComment, unit, low, high)
130:            sElements(iChanIdx, 0) = CStr(iChanIdx)
140:            sElements(iChanIdx, 1) = DllDXFileAccess.fkt_StrFilter(channelName, sRecorderTextChars, True)
150:            sElements(iChanIdx, 2) = DllDXFileAccess.fkt_StrFilter(unit, sRecorderTextChars, True)
160:            sElements(iChanIdx, 3) = CStr(deciPos)
170:            sElements(iChanIdx, 4) = CStr(dataType)
180:            sElements(iChanIdx, 5) = CStr(scaleFmt)
            Next
200:
        Catch ex As Exception
210:        Helptext.Append("Error line: " & Err.Erl).AppendLine()
220:        Helptext.Append(ex.ToString).AppendLine()
230:        clsLog.Eventlog(Helptext, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
190:        If lhandle = 0 Then
                DllGXFACloseFile(lHandleLcal)
            End If
        End Try
240:    Return sElements
    End Function

    ''' <summary>
    ''' Reads the login users of a file into the three arrays, one element per user. The file is
    ''' opened and closed here. Returns True when every call succeeded; a file that cannot be
    ''' opened returns False and leaves the arrays as passed.
    ''' </summary>
    Friend Function GXGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
        Dim Helptext As StringBuilder
        Dim lHandleLcal As Integer
        Dim bReturn As Boolean
        Dim iUserNum As Integer
        Dim iUserIdx As Integer
        Dim iLoginMode, iSigninAuth, iPwdStatus, iAccountSts, iAccountLevel As Integer
        Dim sName As String = ""
        Dim sID As String = ""
        Dim sPW As String = ""

10:     Helptext = New StringBuilder
20:     Helptext.Append("DLLGXFileAccessFkt.GXGetUserInfo").AppendLine()
30:     Helptext.Append(sFileName).AppendLine()
40:     bReturn = False
50:     Try
60:         dy_iErrStatus = DllGXFAOpenFile(sFileName, lHandleLcal)
70:         If dy_iErrStatus = DLLGXFA_ERR_Success Then
80:             dy_iErrStatus = DllGXFAGetLoginUserNum(lHandleLcal, iUserNum)
90:             bReturn = (dy_iErrStatus = DLLGXFA_ERR_Success)
100:            ReDim sUserName(iUserNum - 1)
110:            ReDim sUserID(iUserNum - 1)
120:            ReDim sUserPW(iUserNum - 1)
130:            For iUserIdx = 0 To iUserNum - 1
                    ' The Ex form of the call also returns the user's ID and password.
140:                dy_iErrStatus = DllGXFAGetLoginUserInfoEx(lHandleLcal, iUserIdx, iLoginMode, iSigninAuth, sName, sID, sPW, iPwdStatus, iAccountSts, iAccountLevel)
150:                bReturn = bReturn And (dy_iErrStatus = DLLGXFA_ERR_Success)
160:                sUserName(iUserIdx) = DllDXFileAccess.fkt_StrFilter(sName, sRecorderTextChars, True)
                    ' ID and password are taken as written; the name filter would change them.
170:                sUserID(iUserIdx) = sID
180:                sUserPW(iUserIdx) = sPW
                Next
190:            DllGXFACloseFile(lHandleLcal)
            End If
200:
        Catch ex As Exception
210:        bReturn = False
220:        Helptext.Append("Error line: " & Err.Erl).AppendLine()
230:        Helptext.Append(ex.ToString).AppendLine()
240:        clsLog.Eventlog(Helptext, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
250:    Return bReturn
    End Function

    ''' <summary>
    ''' The label of a DLLGXFA_CHTYPE_* channel type.
    ''' </summary>
    Friend Function fkt_getsChannelType(ByVal iChType As Integer) As String
        Select Case iChType
            Case DLLGXFA_CHTYPE_Meas
                Return "Measurement"
            Case DLLGXFA_CHTYPE_Math
                Return "Math"
            Case DLLGXFA_CHTYPE_Comm
                Return "Communication"
            Case Else
                Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' The channel number of a filtered channel name, by the rule the GX readers use: "CHA"
    ''' gives 1000 plus its digits, "CHC" 2000 plus its digits, any other name its digits alone.
    ''' </summary>
    Private Function fkt_getlChannelNo(ByVal sChannelName As String) As Integer
        If sChannelName.StartsWith("CHA") Then
            Return CInt(1000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
        ElseIf sChannelName.StartsWith("CHC") Then
            Return CInt(2000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
        Else
            Return CInt(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
        End If
    End Function

    ''' <summary>
    ''' The label of a DLLGXFA_ACTION_* user action of a message.
    ''' </summary>
    Private Function fkt_getsActionType(ByVal iAction As Integer) As String
        Select Case iAction
            Case DLLGXFA_ACTION_Key
                Return "Key entry"
            Case DLLGXFA_ACTION_Remote
                Return "Remote entry"
            Case DLLGXFA_ACTION_Comm
                Return "Communication entry"
            Case DLLGXFA_ACTION_Event
                Return "Event entry"
            Case DLLGXFA_ACTION_System
                Return "System entry"
            Case DLLGXFA_ACTION_Serial
                Return "Serial entry"
            Case DLLGXFA_ACTION_User
                Return "User entry"
            Case DLLGXFA_ACTION_External
                Return "External entry"
            Case DLLGXFA_ACTION_Web
                Return "Web entry"
            Case Else
                Return "unknown"
        End Select
    End Function

End Module
