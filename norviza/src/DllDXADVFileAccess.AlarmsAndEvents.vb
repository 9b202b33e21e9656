' Reads alarm and message records from a DXADV recorder file through the DllDXADV library calls
' and turns them into display values. The single-record methods return them through ByRef
' parameters, and the Ex methods build lists of cls_ListAlarmValues and cls_ListEvents. Each
' method takes a handle: with 0 it opens sFileName itself and closes that handle before returning,
' otherwise it uses the caller's handle and leaves it open. The library calls write into variables
' declared outside these methods (chIndex, alarmTime, msgStr and others), and the method then
' reads them back, so all four methods share that state. Failures are caught and logged with the
' label number from Err.Erl, not thrown.
Option Strict On
Option Explicit On

Imports System.Text
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Module DllDXADVFileAccess

#Region "Variables"


  'für Abfrage DllDXADVGetSampleDataInfo



#End Region

#Region "Declarations"

  ''' <summary>
  ''' Returns one alarm through the ByRef parameters, chosen by alarmNo, which is the same
  ''' zero-based index that DXADVGetAlarmInfoEx walks from 0. The channel number is chIndex + 1, so
  ''' channel index 0 reports as 1, and the start number is the scan data number as read. On an
  ''' exception, outputs not yet assigned keep whatever the caller passed in.
  ''' </summary>
  Friend Sub DXADVGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, _
                               ByVal alarmNo As Integer,
                               ByRef lAlarmChannelNo As Integer, _
                               ByRef lAlarmStartNo As Integer, _
                               ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
                               ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, _
                               ByRef lAlarmLevel As Integer, _
                               ByRef sAlarmAction As String)
    ' The handle used for every library call: either the caller's handle or the one opened below
    ' when lhandle is 0.
    Dim intern_Handle As Integer
    Dim err_str As StringBuilder

10:
    err_str = New StringBuilder()

20:
    ' The log text is started before the Try, so the method and file name appear in the entry
    ' whichever step fails.
    err_str.Append("DllDXADVFileAccess.DXADVGetAlarmInfo").AppendLine()

30:
    err_str.Append(sFileName).AppendLine()

40:
    Try

50:

60:
      ' CInt narrows the Long handle. A value outside the Integer range throws OverflowException
      ' here, and the Catch logs it.
      intern_Handle = CInt(lhandle)
70:
      ' A zero handle means this method owns the file for the call: it is opened here and closed
      ' again in the Finally.
      If lhandle = 0 Then
        DllDXADVOpenReadFile(sFileName, intern_Handle)
      End If
80:
      ' Fills chIndex, scanDataNo, alarmTime, alarmmsec, Level, alarmType and alarmaction, which
      ' every later step reads. These are not locals, so each call overwrites the values left by
      ' the one before.
      DllDXADVGetAlarmEventData(intern_Handle, alarmNo, chIndex, scanDataNo, alarmTime, alarmmsec, Level, alarmType, alarmaction)
90:

100:
      lAlarmChannelNo = chIndex + 1
110:

      ' Recognised level constants become 1 to 4 and the value 16 becomes 1234. A result of 0
      ' therefore marks any other level.
      Select Case Level
        Case DLLDXADV_ALARM_Level_1
          lAlarmLevel = 1
120:
        Case DLLDXADV_ALARM_Level_2
          lAlarmLevel = 2
130:
        Case DLLDXADV_ALARM_Level_3
          lAlarmLevel = 3
140:
        Case DLLDXADV_ALARM_Level_4
          lAlarmLevel = 4
150:

        Case 16
          '      Muss vorher in datadisplay erstellt werden, da 1234 sonst nicht erkannt, da Kompatibilität zu gx
          lAlarmLevel = 1234
160:
        Case Else
          lAlarmLevel = 0
170:
      End Select
180:
      lAlarmStartNo = scanDataNo
190:
      ' Fills sTimeDate and sTimeTime from the raw alarm seconds and milliseconds, and these are
      ' then copied into the two outputs.
      DisplayTimeDXA(alarmTime, alarmmsec, "", sTimeDate, sTimeTime, "", "")
200:
      sAlarmStartTime = sTimeTime
210:
      sAlarmStartDate = sTimeDate
220:
      ' An unknown type clears both texts.
      Select Case alarmType
        Case DLLDXADV_ALARM_None
          sAlarmType = "OFF"
          sAlarmTypeShort = "OFF"
230:
        Case DLLDXADV_ALARM_High
          sAlarmType = "Absolute value High"
          sAlarmTypeShort = "H"
240:
        Case DLLDXADV_ALARM_Low
          sAlarmType = "Absolute value Low"
          sAlarmTypeShort = "L"
250:
        Case DLLDXADV_ALARM_DiffHigh
          sAlarmType = "Difference High"
          sAlarmTypeShort = "dH"
260:
        Case DLLDXADV_ALARM_DiffLow
          sAlarmType = "Difference Low"
          sAlarmTypeShort = "dL"
270:
        Case DLLDXADV_ALARM_RateHigh
          sAlarmType = "Rate of change High"
          sAlarmTypeShort = "rH"
280:
        Case DLLDXADV_ALARM_RateLow
          sAlarmType = "Rate of change Low"
          sAlarmTypeShort = "rL"
290:
        Case DLLDXADV_ALARM_DelayHigh
          sAlarmType = "Delay High"
          sAlarmTypeShort = "tH"
300:
        Case DLLDXADV_ALARM_DelayLow
          sAlarmType = "Delay Low"
          sAlarmTypeShort = "tL"
310:
        Case Else
          sAlarmType = ""
          sAlarmTypeShort = ""
320:
      End Select
330:
      ' Any action value other than on, off or acknowledge gives UNKNOWN, so on success
      ' sAlarmAction is never left empty.
      Select Case alarmaction
        Case DLLDXADV_ALARM_On
          sAlarmAction = "ON"
340:
        Case DLLDXADV_ALARM_Off
          sAlarmAction = "OFF"
350:
        Case DLLDXADV_ALARM_Ack
          sAlarmAction = "ACK"
360:
        Case Else
          sAlarmAction = "UNKNOWN"
370:
      End Select
390:


    Catch ex As Exception
400:
      ' Err.Erl reports the last numeric label passed before the exception, so the labels identify
      ' the failing step in the log. They need not be in order, as the Finally's 380 shows.
      err_str.Append("Error line: " & CStr(Err.Erl)).AppendLine()

410:
      err_str.Append(ex.ToString).AppendLine()

420:
      clsLog.Eventlog(err_str, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

430:
    Finally
380:
      ' Runs on success and failure alike, so a file this method opened is closed, while a handle
      ' supplied by the caller stays open for its owner.
      If lhandle = 0 Then
        DllDXADVCloseFile(intern_Handle)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' obtain all alarm infos of dxadv file
  ''' </summary>
  ''' <param name="lhandle">filehandle</param>
  ''' <param name="sFileName">name of dxadv file</param>
  ''' <param name="bDemoVersion">if true, the alarms whose index ends in 0 or 5 are masked with DEMO</param>
  ''' <returns>list with alarm infos as defined in cls_ListAlarmValues</returns>
  ''' <remarks>function will create a list variable. therefore only give back list variable if this object is not created within an error</remarks>
  Friend Function DXADVGetAlarmInfoEx(ByVal lhandle As Long, _
                                    ByVal sFileName As String, _
                                    Optional ByRef bDemoVersion As Boolean = True) As Global.System.Collections.Generic.List(Of cls_ListAlarmValues)
    ' Created before the Try and returned after it, so the caller always receives a list, even
    ' when reading fails.
    Dim retList As List(Of cls_ListAlarmValues)
    Dim aActualAlarm As cls_ListAlarmValues

    Dim intern_Handle As Integer
    Dim err_str As StringBuilder

    Dim amount_alarm_events As Integer

    Dim ia As Integer
    Dim sTime As String
    Dim sDate As String

    Dim sAlarmType As String
    Dim sAlarmTypeShort As String


    Dim dtAlarmTime As System.DateTime

    Dim sDateString As String
    Dim sAlarmAction As String

10:
    err_str = New StringBuilder()

20:
    err_str.Append("DllDXADVFileAccess.DXADVGetAlarmInfoEx").AppendLine()

30:
    err_str.Append(sFileName).AppendLine()

40:
    ' Because the list exists before any library call, a failure returns the alarms added so far
    ' rather than nothing.
    retList = New List(Of cls_ListAlarmValues)
50:
    Try

60:

70:
80:
90:
100:
110:
120:
      intern_Handle = CInt(lhandle)
130:
      If lhandle = 0 Then
        DllDXADVOpenReadFile(sFileName, intern_Handle)
      End If

140:
      ' Only alarmEventNum is used from this call; it sets how many alarm records the loop reads.
      ' With 0 the loop body never runs and an empty list comes back.
      DllDXADVGetSampleDataInfo(intern_Handle, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)

150:
      amount_alarm_events = alarmEventNum

160:
      retList.Clear()
170:
      For ia = 0 To amount_alarm_events - 1
180:
        aActualAlarm = New cls_ListAlarmValues
190:
        ' Same read as in DXADVGetAlarmInfo, with ia as the zero-based alarm index.
        DllDXADVGetAlarmEventData(intern_Handle, ia, chIndex, scanDataNo, alarmTime, alarmmsec, Level, alarmType, alarmaction)

200:
        ' Reads the alarm's channel only to get its name; the other channel outputs are not used
        ' here.
        DllDXADVGetChannelInfo(intern_Handle, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)


210:
        aActualAlarm.sAlarmChannelName = DllDXFileAccess.fkt_StrFilter(chname.Value, sRecorderTextChars, True)
220:
        ' Unlike DXADVGetAlarmInfo, the channel number comes from the digits in the filtered name,
        ' not from chIndex + 1. With only digits kept, a name such as "CH012" gives "012" and Val
        ' makes 12. A name with no digits gives Val("") = 0.
        aActualAlarm.lAlarmChannelNo = CInt(Val(DllDXFileAccess.fkt_StrFilter(aActualAlarm.sAlarmChannelName, "0123456789", True)))


230:
        Select Case Level
          Case DLLDXADV_ALARM_Level_1
            aActualAlarm.lAlarmLevel = 1
240:
          Case DLLDXADV_ALARM_Level_2
            aActualAlarm.lAlarmLevel = 2
250:
          Case DLLDXADV_ALARM_Level_3
            aActualAlarm.lAlarmLevel = 3
260:
          Case DLLDXADV_ALARM_Level_4
            aActualAlarm.lAlarmLevel = 4
270:
          Case 16
            '      Muss vorher in datadisplay erstellt werden, da 1234 sonst nicht erkannt, da kompatibilität zu gx
            aActualAlarm.lAlarmLevel = 1234
280:
          Case Else
            aActualAlarm.lAlarmLevel = 0
290:
        End Select
300:
        ' The scan data number is stored as read, with no offset.
        aActualAlarm.lAlarmStartNo = scanDataNo

        '      Zeit 1. Start RT = Recordertime = TIME_REL
        '      zeit 2. Start PC - zeit 
        '      zeit 0. Start Start der Scans
        '      Time ist immer nur intervall pc rt

310:
        ' convert time of file to gx Scantime ---------------------------

320:
        ' convert HEX Time to DateTime ----------------------------
330:
        ' The return value becomes the start time in seconds, and dtAlarmTime receives the
        ' DateTime used for the text fields below.
        aActualAlarm.lAlarmStartTimeInSec = ConvertRecorderTimeInSecToDateTime(alarmTime, alarmmsec, _
                                                           dtAlarmTime, "", "", "")
340:
        sDateString = dtAlarmTime.ToShortDateString
350:
        sTime = dtAlarmTime.ToLongTimeString
360:
        sDate = sDateString & " " & sTime
370:
        ' Milliseconds are padded to three digits, so a time of 12:00:05 with alarmmsec 7 gives
        ' "12:00:05.007". The time part follows the current culture's long time format.
        aActualAlarm.sAlarmStartTimeWithMsec = sTime & "." & alarmmsec.ToString("000")
380:
        aActualAlarm.sAlarmStartTime = sTime
390:
        aActualAlarm.sAlarmStartDate = sDateString
400:
        ' convert ok ----------------------------------------------
        aActualAlarm.lAlarmEndTimeInSec = ConvertRecorderTimeInSecToDateTime(alarmTime, alarmmsec, _
                                                           dtAlarmTime, "", "", "")
410:
        ' The end fields are converted from the same alarmTime and alarmmsec as the start fields,
        ' so each end value equals its start value.
        sDateString = dtAlarmTime.ToShortDateString
420:
        sTime = dtAlarmTime.ToLongTimeString
430:
        sDate = sDateString & " " & sTime
440:
        aActualAlarm.sAlarmEndTimeWithMsec = sTime & "." & alarmmsec.ToString("000")
450:
        aActualAlarm.sAlarmEndTime = sTime
460:
        aActualAlarm.sAlarmEndDate = sDateString

470:
        ' Unlike DXADVGetAlarmInfo, OFF gets the short text "O" here; an unknown type clears
        ' both texts, as there.
        Select Case alarmType
          Case DLLDXADV_ALARM_None
            sAlarmType = "OFF"
            sAlarmTypeShort = "O"
480:
          Case DLLDXADV_ALARM_High
            sAlarmType = "Absolute value High"
            sAlarmTypeShort = "H"
490:
          Case DLLDXADV_ALARM_Low
            sAlarmType = "Absolute value Low"
            sAlarmTypeShort = "L"
500:
          Case DLLDXADV_ALARM_DiffHigh
            sAlarmType = "Difference High"
            sAlarmTypeShort = "dH"
510:
          Case DLLDXADV_ALARM_DiffLow
            sAlarmType = "Difference Low"
            sAlarmTypeShort = "dL"
520:
          Case DLLDXADV_ALARM_RateHigh
            sAlarmType = "Rate of change High"
            sAlarmTypeShort = "rH"
530:
          Case DLLDXADV_ALARM_RateLow
            sAlarmType = "Rate of change Low"
            sAlarmTypeShort = "rL"
540:
          Case DLLDXADV_ALARM_DelayHigh
            sAlarmType = "Delay High"
            sAlarmTypeShort = "tH"
550:
          Case DLLDXADV_ALARM_DelayLow
            sAlarmType = "Delay Low"
            sAlarmTypeShort = "tL"
560:
          Case Else
            sAlarmType = ""
            sAlarmTypeShort = ""
570:
        End Select
580:
        ' The texts go through locals, so an unknown type stores two empty strings rather than
        ' leaving the fields unset.
        aActualAlarm.sAlarmType = sAlarmType
590:
        aActualAlarm.sAlarmTypeShort = sAlarmTypeShort
600:
        Select Case alarmaction
          Case DLLDXADV_ALARM_On
            sAlarmAction = "ON"
610:
          Case DLLDXADV_ALARM_Off
            sAlarmAction = "OFF"
620:
          Case DLLDXADV_ALARM_Ack
            sAlarmAction = "ACK"
630:
          Case Else
            sAlarmAction = "UNKNOWN"
640:
        End Select
650:
        ' Stores UNKNOWN for action values outside on, off and acknowledge.
        aActualAlarm.sAlarmAction = sAlarmAction


660:
        ' Str gives a leading space for non-negative numbers, so Right$ takes the last digit of
        ' ia, and alarms 0, 5, 10, 15 and so on are masked. bDemoVersion defaults to True, so
        ' callers that omit it get masking. Only the text fields are replaced; the numbers and the
        ' WithMsec times keep their real values.
        If (bDemoVersion) And (Right$(Str(ia), 1) = "0" Or Right$(Str(ia), 1) = "5") Then
670:
          aActualAlarm.sAlarmAction = "DEMO"
680:
          aActualAlarm.sAlarmChannelName = "DEMO"
690:
          aActualAlarm.sAlarmEndDate = "DEMO"
700:
          aActualAlarm.sAlarmEndTime = "DEMO"
710:
          aActualAlarm.sAlarmStartDate = "DEMO"
720:
          aActualAlarm.sAlarmStartTime = "DEMO"
730:
          aActualAlarm.sAlarmType = "DEMO"
740:
          aActualAlarm.sAlarmTypeShort = "DEMO"
750:
        End If

760:
        ' Added only once every field is set, so a failure partway through an iteration drops that
        ' alarm and ends the loop.
        retList.Add(aActualAlarm)

770:
      Next ia


790:

    Catch ex As Exception
800:
      ' The error is logged and not rethrown; the list built so far is still returned below.
      err_str.Append("Error line: " & CStr(Err.Erl)).AppendLine()

810:
      err_str.Append(ex.ToString).AppendLine()

820:
      clsLog.Eventlog(err_str, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

830:
    Finally
780:
      ' Closes only a file this method opened, and does so before the list is returned.
      If lhandle = 0 Then
        DllDXADVCloseFile(intern_Handle)
      End If
    End Try
840:
    Return retList
  End Function

  ''' <summary>
  ''' Returns one message, chosen by the zero-based EventNo, through the ByRef parameters: scan
  ''' index, message number plus 1, filtered text and user, the action code with its text, and both
  ''' the message and action times.
  ''' </summary>
  Friend Sub DXADVGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, _
                         ByVal EventNo As Integer, _
                         ByRef lEventScanNo As Integer, _
                         ByRef sEventDate As String, ByRef sEventTime As String, _
                         ByRef sEventDataType As String, _
                         ByRef lEventMessageNo As Integer, _
                         ByRef lEventUserInfo As Integer, _
                         ByRef sEventStr As String, ByRef sEventUser As String,
                         ByRef sEventActDate As String, ByRef sEventActTime As String, ByRef sEventActDataType As String)

    Dim s_sub_time As String
    Dim s_sub_sec As String

    Dim dtEventTime As System.DateTime


    Dim intern_Handle As Integer
    Dim err_str As StringBuilder

10:
    err_str = New StringBuilder()

20:
    err_str.Append("DllDXADVFileAccess.DXADVGetEventInfo").AppendLine()

30:
    err_str.Append(sFileName).AppendLine()

40:
    Try

50:

60:
      ' The shared text buffers are reset before the read, so no text from an earlier call is
      ' still in them when the library writes.
      msgStr.Value = ""
70:
      userName.Value = ""
80:

      intern_Handle = CInt(lhandle)
90:
      If lhandle = 0 Then
        DllDXADVOpenReadFile(sFileName, intern_Handle)
      End If
100:


      DllDXADVGetMessage(intern_Handle, EventNo, dataIdx, userName.Value, msgNo, msgStr.Value, action, writeGroup, msgTime, msgmsec, actTime, actmsec)

110:
      lEventScanNo = dataIdx
120:
      ' Adds 1 to the library value, so msgNo 0 reports as message 1.
      lEventMessageNo = msgNo + 1
130:
      sEventStr = Trim$(DllDXFileAccess.fkt_StrFilter(msgStr.Value, sRecorderTextChars, True))
140:
      sEventUser = Trim$(DllDXFileAccess.fkt_StrFilter(userName.Value, sRecorderTextChars, True))
150:
      ' The raw action code is passed out unchanged; its text form follows in sEventDataType.
      lEventUserInfo = action
160:
      ' Action 0 is treated as a key entry, like DLLDXADV_UserAct_Key, and codes that match no
      ' case give "unknown".
      Select Case action
        Case 0
          sEventDataType = "Key entry"
170:
        Case DLLDXADV_UserAct_Key
          sEventDataType = "Key entry"
180:
        Case DLLDXADV_UserAct_Remote
          sEventDataType = "Remote entry"
190:
        Case DLLDXADV_UserAct_CommIn
          sEventDataType = "Communication entry"
200:
        Case DLLDXADV_UserAct_EventIn
          sEventDataType = "Event entry"
210:
        Case Else
          sEventDataType = "unknown"
220:
      End Select

230:

      ' convert HEX Time to DateTime ----------------------------
240:
250:
      ' The return value is ignored here; only dtEventTime is used.
      ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, _
                                                         dtEventTime, "", "", "")
260:
      sEventDate = dtEventTime.ToShortDateString
270:
      s_sub_time = dtEventTime.ToLongTimeString
280:
      ' sEventTime holds the date, a space and the long time together, while sEventDate holds only
      ' the date.
      sEventTime = sEventDate & " " & s_sub_time
290:
      s_sub_sec = s_sub_time & "." & msgmsec.ToString("000")
      ' convert ok ----------------------------------------------

      '      Time of action was initiated
300:

      ' convert HEX Time to DateTime ----------------------------
310:
      ' The same conversion is applied to the time the action was initiated, reusing dtEventTime.
      ConvertRecorderTimeInSecToDateTime(actTime, actmsec, _
                                                         dtEventTime, "", "", "")
320:
      sEventActDate = dtEventTime.ToShortDateString
330:
      s_sub_time = dtEventTime.ToLongTimeString
340:
      ' Like sEventTime, sEventActTime carries the date in front of the time.
      sEventActTime = sEventActDate & " " & s_sub_time
350:
      s_sub_sec = s_sub_time & "." & actmsec.ToString("000")
      ' convert ok ----------------------------------------------
370:

    Catch ex As Exception
380:
      err_str.Append("Error line: " & CStr(Err.Erl)).AppendLine()

390:
      err_str.Append(ex.ToString).AppendLine()

400:
      clsLog.Eventlog(err_str, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

410:
    Finally
360:
      If lhandle = 0 Then
        DllDXADVCloseFile(intern_Handle)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' retrieve all infos for each event
  ''' </summary>
  ''' <param name="lhandle">file handle, if 0 handle, normal value</param>
  ''' <param name="sFileName">dxadv file name</param>
  ''' <param name="bDemoVersion">NOT USED in DXADV!!!</param>
  ''' <returns>list with cls_ListEvents events</returns>
  ''' <remarks>function creates a list as return value. therefore if the object was not created due to error, the function will return a list that is not instanciated</remarks>
  Friend Function DXADVGetEventInfoEx(ByVal lhandle As Integer, _
                                    ByVal sFileName As String, _
                                    Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)

    Dim retList As List(Of cls_ListEvents)
    Dim aActualEvent As cls_ListEvents

    Dim dtMsgTime As System.DateTime

    Dim intern_Handle As Integer
    Dim err_str As StringBuilder
    Dim ia As Integer

    Dim amount_events As Integer

10:
20:
    ' Created before the Try, so the method returns a list even on failure, holding the events
    ' read up to that point.
    retList = New List(Of cls_ListEvents)
30:
    err_str = New StringBuilder()

40:
    err_str.Append("DllDXADVFileAccess.DXADVGetEventInfoEx").AppendLine()

50:
    err_str.Append(sFileName).AppendLine()

60:
    'Make the list clean.
70:
    Try

80:
      amount_events = 0

90:
      msgStr.Value = ""
100:
      userName.Value = ""
110:
      ' lhandle is already an Integer here, so no narrowing is needed.
      intern_Handle = lhandle
120:
      If lhandle = 0 Then

        DllDXADVOpenReadFile(sFileName, intern_Handle)
      End If

130:
      ' messageNum sets the loop count; with 0 the result is an empty list.
      DllDXADVGetMessageNum(intern_Handle, messageNum)

140:
      amount_events = messageNum

150:
      retList.Clear()
160:
      'Get the alarms
      For ia = 0 To amount_events - 1
170:
        aActualEvent = New cls_ListEvents
180:
        DllDXADVGetMessage(intern_Handle, ia, dataIdx, userName.Value, msgNo, msgStr.Value, action, writeGroup, msgTime, msgmsec, actTime, actmsec)
190:
        ' Keeps the zero-based index used for the read, the same index DXADVGetEventInfo takes as
        ' EventNo.
        aActualEvent.EventNo = ia
200:
        aActualEvent.lEventScanNo = dataIdx

210:
        aActualEvent.lEventMessageNo = msgNo + 1
220:
        ' Trim is applied after filtering, so the spaces left at either end of the filtered text
        ' are removed.
        aActualEvent.sEventStr = Trim(DllDXFileAccess.fkt_StrFilter(msgStr.Value, sRecorderTextChars, True))
230:
        aActualEvent.sEventUser = Trim(DllDXFileAccess.fkt_StrFilter(userName.Value, sRecorderTextChars, True))
240:
        aActualEvent.lEventUserInfo = action

250:
        Select Case action
          Case 0
            aActualEvent.sEventActDataType = "Key entry"
260:
          Case DLLDXADV_UserAct_Key
            aActualEvent.sEventActDataType = "Key entry"
270:
          Case DLLDXADV_UserAct_Remote
            aActualEvent.sEventActDataType = "Remote entry"
280:
          Case DLLDXADV_UserAct_CommIn
            aActualEvent.sEventActDataType = "Communication entry"
290:
          Case DLLDXADV_UserAct_EventIn
            aActualEvent.sEventActDataType = "Event entry"
300:
          Case Else
            aActualEvent.sEventActDataType = "unknown"
310:
        End Select

320:
        ' convert HEX Time to DateTime ----------------------------
330:
        ' Only dtMsgTime is used from this conversion; the return value is ignored.
        ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, _
                                                           dtMsgTime, "", "", "")
340:
        aActualEvent.sEventDate = dtMsgTime.ToShortDateString

350:
        aActualEvent.sEventTime = dtMsgTime.ToLongTimeString
360:
        ' Milliseconds padded to three digits, so 45 becomes ".045".
        aActualEvent.sEventTimeWithMsec = dtMsgTime.ToLongTimeString & "." & msgmsec.ToString("000")
        ' convert ok ----------------------------------------------
370:
        ' The raw recorder seconds and milliseconds are kept unconverted next to the text fields.
        aActualEvent.lTimeInSec = CLng(msgTime)
380:
        aActualEvent.lTimeInMSec = CLng(msgmsec)

        '      Time of action was initiated
        ' convert HEX Time to DateTime ----------------------------
390:
        ' Unlike the message time, the action time is split by DisplayTimeDXA, which hands back
        ' the time without milliseconds here. Milliseconds are appended afterwards, padded to
        ' three digits.
        DisplayTimeDXA(actTime, actmsec, "", aActualEvent.sEventActDate, "", aActualEvent.sEventActTime, "")

400:
        aActualEvent.sEventActTime = aActualEvent.sEventActTime & "." & actmsec.ToString("000")
        ' convert ok ----------------------------------------------
410:
        ' Every event gets group 0 with the name "ALL"; writeGroup from the read is not used.
        aActualEvent.lEventGroupID = 0
420:
        aActualEvent.sEventGroupName = "ALL"

430:
        ' Added only after every field is set, so a failure inside an iteration leaves that event
        ' out.
        retList.Add(aActualEvent)
440:
      Next
450:
    Catch ex As Exception
460:
      err_str.Append("Error line: " & CStr(Err.Erl)).AppendLine()

470:
      err_str.Append(ex.ToString).AppendLine()

480:
      clsLog.Eventlog(err_str, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

490:
    End Try

500:
    ' The close runs after the Try rather than in a Finally. Because the Catch handles every
    ' exception, it is still reached after a failure.
    If lhandle = 0 Then

      DllDXADVCloseFile(intern_Handle)
    End If


510:
    ' Holds every message, or those read before a failure.
    Return retList
  End Function

#End Region

End Module
