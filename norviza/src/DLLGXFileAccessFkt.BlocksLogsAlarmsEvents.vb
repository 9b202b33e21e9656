' Reads channel data, alarms, operation logs, signatures and messages from recorder files through
' DLLGXFileAccess calls, and turns the results into arrays, strings and list objects. The alarm,
' short, long and status readers fetch up to 10 items per call through the shared
' DLLGXFileAccess.num, and copy each block to its offset in one result array. The log, signature,
' alarm and message readers open the file from sFileName when the handle is 0, read a count or one
' record, and fetch records by zero-based index. They convert times with
' ConvertRecorderTimeInSecToDateTime and close only a file they opened themselves. Failures in
' each reader go to clsLog.Eventlog with the method name and the Err.Erl label.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Partial Friend Module DLLGXFileAccessFkt

    ''' <summary>
    ''' Reads alarmNum alarm entries from beginAlarmIdx onward into one byte array, with num slots
    ''' per entry: 1 when bEventfile is True, 2 otherwise. Take bEventfile False and alarmNum 25,
    ''' with each call returning the full count in realNum. Calls then ask for 10, 10 and 5 entries
    ''' at beginAlarmIdx, +10 and +20, and these land at indexes 0..19, 20..39 and 40..49. k
    ''' advances by the requested block size, not by realNum, so a call that returns fewer entries
    ''' leaves their slots at 0. realNum ends as UBound(alarm), 49 in that example.
    ''' </summary>
    Friend Function DllGXFAGetAlarmDataEx(ByVal handle As Long, ByVal chIdx As Long, ByVal beginAlarmIdx As Long, ByVal alarmNum As Long, ByRef realNum As Long, Optional ByVal bEventfile As Boolean = True) As Byte()
        ' Starts with the method name, so the error log shows where the failure happened; the
        ' Catch appends the label and the exception text.
        Dim sbLogText As New StringBuilder
        ' Target index in the result array, i = j + k * num, so each block follows the blocks
        ' before it in order.
        Dim i As Integer
        sbLogText.Append("DLLGXFileAccessFkt.DllGXFAGetAlarmDataEx").AppendLine
        Try
            ' Array slots per entry, 1 for an event file and 2 otherwise; it scales both the
            ' result size and the copy offsets.
            Dim num As Integer
            ' Entries requested so far; it is both the offset added to beginAlarmIdx and, times
            ' num, the first result index of the next block.
            Dim k As Integer
            ' Holds one block of at most 10 entries; ReDim alarmData(10 * num) gives 10 * num + 1
            ' bytes, indexes 0 to 10 * num.
            Dim alarmData() As Byte
            Dim l As Long
20:         If bEventfile Then
30:             num = 1
40:
            Else
50:             num = 2
60:
            End If
70:         ReDim alarm(alarmNum * num - 1)
80:         ReDim alarmData(10 * num)

90:         k = 0
100:        i = 0
110:        While (k < alarmNum)
120:            DLLGXFileAccess.num = 10
                ' read the last block
130:            If (alarmNum - k < DLLGXFileAccess.num) Then
140:                DLLGXFileAccess.num = alarmNum - k
150:
                End If
160:            l = DllGXFAGetAlarmData(CInt(handle), CInt(chIdx), CInt(beginAlarmIdx) + k, DLLGXFileAccess.num, alarmData(0), realNum)

170:            For j = 0 To realNum * num - 1
180:                i = j + k * num
190:                alarm(i) = alarmData(j)
200:
                Next
210:            k = k + DLLGXFileAccess.num
220:
            End While

230:        realNum = UBound(alarm)
240:        Return alarm
        Catch ex As Exception
            ' Err.Erl gives the last numbered label reached before the exception, for example 160
            ' when the read call threw; the 20, 30, ... labels in the body are what it reports.
            sbLogText.Append("Error line: " & Err.Erl).AppendLine()
            sbLogText.Append(ex.ToString).AppendLine()
            ' After logging, execution reaches End Function without a Return, so the caller gets
            ' Nothing rather than a partial array.
            Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try

    End Function
    ''' <summary>
    ''' Reads boolean data with one call per item, passing num as the count argument and data index
    ''' k as the start. Each result goes to boolData(j) for an event file, or to j * 2 and j * 2 + 1
    ''' otherwise. k runs from beginDataIdx while it is below dataNum, so dataNum works as an end
    ''' index. With beginDataIdx 2 and dataNum 5 there are three calls, filling entries 0 to 2 (0 to
    ''' 5 with num 2), and the rest of the array keeps False.
    ''' </summary>
    Friend Function DllGXFAGetBoolDataEx(ByVal handle As Long, ByVal chIdx As Long, ByVal beginDataIdx As Long, ByVal dataNum As Long, ByRef realNum As Int32, Optional ByVal bEventfile As Boolean = True) As Boolean()
        Dim sbLogText As New StringBuilder
        sbLogText.Append("DLLGXFileAccessFkt.DllGXFAGetBoolDataEx").AppendLine
        Try
            ' 1 for an event file, 2 otherwise; sent as the per-call count and used to place the
            ' two values of a non-event item side by side.
            Dim num As Integer
            ' Integer buffer of dataNum * num + 1 slots, of which only slots 0 and 1 are read
            ' after each call; assigning an Integer to a Boolean makes any nonzero value True.
            Dim boolBuffer As Integer()
            Dim l As Long

20:         If bEventfile Then
30:             num = 1
40:
            Else
50:             num = 2
60:
            End If

70:         ReDim boolBuffer(dataNum * num)
80:         ReDim boolData(dataNum * num - 1)

90:         Dim k As Integer = beginDataIdx
100:        j = 0

110:        While (k < dataNum)

120:            l = DllGXFAGetBoolData(CInt(handle), CInt(chIdx), k, num, boolBuffer(0), realNum)

130:            If bEventfile Then
140:                boolData(j) = boolBuffer(0)
150:
                Else
160:                boolData(j * num) = boolBuffer(0)
170:                boolData(j * num + 1) = boolBuffer(1)
180:
                End If
190:            j = j + 1
192:            k = k + 1
200:
            End While

210:        realNum = UBound(boolData) + 1
        Catch ex As Exception
            sbLogText.Append("Error line: " & Err.Erl).AppendLine()
            sbLogText.Append(ex.ToString).AppendLine()
            Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try

        ' On success realNum was set to UBound + 1, the full element count dataNum * num, taken
        ' from the array size rather than from what the calls returned. This Return follows End
        ' Try, so after a logged error the caller still gets boolData as filled so far.
        Return boolData

    End Function
    ''' <summary>
    ''' Reads Short data with the same block scheme as DllGXFAGetAlarmDataEx: at most 10 items per
    ''' call through the shared DLLGXFileAccess.num, each block copied to index j + k * num. ReDim
    ''' shortData(dataNum * num) gives dataNum * num + 1 elements, and realNum ends as their UBound,
    ''' dataNum * num. With dataNum 4 and bEventfile True there is one call for 4 items, and index 4
    ''' of the 5-element array keeps 0.
    ''' </summary>
    Friend Function DllGXFAGetShortDataEx(ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginDataIdx As Integer, ByVal dataNum As Integer, ByRef realNum As Integer, Optional ByVal bEventfile As Boolean = True) As Short()
        Dim sbLogText As New StringBuilder
        sbLogText.Append("DLLGXFileAccessFkt.DllGXFAGetShortDataEx").AppendLine
        Try
            Dim num As Integer
            Dim k As Integer
            Dim l As Integer
            ' Integer buffer for one block of up to 10 * num values (10 * num + 1 slots); each
            ' value narrows to Short when it is copied into shortData.
            Dim shortBuffer() As Integer
20:         If bEventfile Then
30:             num = 1
40:
            Else
50:             num = 2
60:
            End If

70:         ReDim shortData(dataNum * num)

80:         ReDim shortBuffer(10 * num)
90:         k = 0
100:        Dim i As Integer = 0
110:        While (k < dataNum)
120:            DLLGXFileAccess.num = 10
                ' read the last block
130:            If (dataNum - k < DLLGXFileAccess.num) Then
140:                DLLGXFileAccess.num = dataNum - k
150:
                End If
160:            l = DLLGXFileAccess.DllGXFAGetShortData(handle, chIdx, beginDataIdx + k, DLLGXFileAccess.num, shortBuffer(0), realNum)

170:            For j = 0 To realNum * num - 1
180:                i = j + k * num
190:                shortData(i) = shortBuffer(j)
200:
                Next
210:            k = k + DLLGXFileAccess.num
220:
            End While

230:        realNum = UBound(shortData)
240:        Return shortData
        Catch ex As Exception
            sbLogText.Append("Error line: " & Err.Erl).AppendLine()
            sbLogText.Append(ex.ToString).AppendLine()
            ' The Return sits inside the Try, so after this log the function ends and returns
            ' Nothing.
            Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try

    End Function
    ''' <summary>
    ''' Long counterpart of the Short reader, with the same blocks, offsets, array bounds and
    ''' realNum rule. Its Return follows End Try, so after a logged error the caller gets longData
    ''' as filled so far rather than Nothing.
    ''' </summary>
    Friend Function DllGXFAGetLongDataEx(ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginDataIdx As Integer, ByVal dataNum As Integer, ByRef realNum As Integer, Optional ByVal bEventfile As Boolean = True) As Integer()
        Dim sbLogText As New StringBuilder
        sbLogText.Append("DLLGXFileAccessFkt.DllGXFAGetLongDataEx").AppendLine
        Try
            Dim num As Integer
            ' Block buffer of 10 * num + 1 Integer slots, enough for the largest block of 10 items
            ' at num values each.
            Dim longbuffer() As Integer
            ' Items requested so far; the next block starts at beginDataIdx + k and lands at index
            ' k * num, so with num 2 the third block (k = 20) writes from index 40.
            Dim k As Integer
            Dim l As Integer
            Dim i As Integer
20:         If bEventfile Then
30:             num = 1
40:
            Else
50:             num = 2
60:
            End If

70:         ReDim longData(dataNum * num)

80:         ReDim longbuffer(10 * num)

90:         k = 0
100:        i = 0
110:        While (k < dataNum)
120:            DLLGXFileAccess.num = 10
                ' read the last block
130:            If (dataNum - k < DLLGXFileAccess.num) Then
140:                DLLGXFileAccess.num = dataNum - k
150:
                End If
160:            l = DLLGXFileAccess.DllGXFAGetLongData(handle, chIdx, beginDataIdx + k, DLLGXFileAccess.num, longbuffer(0), realNum)

170:            For j = 0 To realNum * num - 1
180:                i = j + k * num
190:                longData(i) = longbuffer(j)
200:
                Next
210:            k = k + DLLGXFileAccess.num
220:
            End While

230:        realNum = UBound(longData)
        Catch ex As Exception
            sbLogText.Append("Error line: " & Err.Erl).AppendLine()
            sbLogText.Append(ex.ToString).AppendLine()
            Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try

        ' On success realNum holds UBound(longData), which is dataNum * num given the ReDim to
        ' that bound.
        Return longData

    End Function

    ''' <summary>
    ''' Reads statusNum status values in blocks of up to 10, in the same way as the Short and Long
    ''' readers, into an Integer array. realNum ends as UBound(status), and a logged error yields
    ''' Nothing because the Return sits inside the Try.
    ''' </summary>
    Friend Function DllGXFAGetStatusEx(ByVal handle As Integer, ByVal chIdx As Integer, ByVal beginStatusIdx As Integer, ByVal statusNum As Integer, ByRef realNum As Integer, Optional ByVal bEventfile As Boolean = True) As Integer()
        Dim sbLogText As New StringBuilder
        sbLogText.Append("DLLGXFileAccessFkt.DllGXFAGetStatusEx").AppendLine
        Try
            Dim num As Integer
            ' Per-block buffer; each call starts at beginStatusIdx + k and fills up to realNum *
            ' num values from slot 0.
            Dim statusBuffer() As Integer
            ' Items requested so far; the loop ends once it reaches statusNum, after the last,
            ' possibly shorter block.
            Dim k As Integer
            Dim l As Integer
            Dim i As Integer

20:         If bEventfile Then
30:             num = 1
40:
            Else
50:             num = 2
60:
            End If

70:         ReDim status(statusNum * num)

80:         ReDim statusBuffer(10 * num)
90:         k = 0
100:        i = 0
110:        While (k < statusNum)
120:            DLLGXFileAccess.num = 10
                ' read the last block
130:            If (statusNum - k < DLLGXFileAccess.num) Then
140:                DLLGXFileAccess.num = statusNum - k
150:
                End If
160:            l = DllGXFAGetStatus(handle, chIdx, beginStatusIdx + k, DLLGXFileAccess.num, statusBuffer(0), realNum)

170:            For j = 0 To realNum * num - 1
180:                i = j + k * num
190:                status(i) = statusBuffer(j)
200:
                Next
210:            k = k + DLLGXFileAccess.num
220:
            End While

230:        realNum = UBound(status)
240:        Return status
        Catch ex As Exception
            sbLogText.Append("Error line: " & Err.Erl).AppendLine()
            sbLogText.Append(ex.ToString).AppendLine()
            Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try

    End Function


    ''' <summary>
    ''' Builds one cls_ListLog per operation log entry, in file order. Each entry gets its
    ''' zero-based index, its serial, the factor and action codes with their texts, the user name,
    ''' the sub-log texts joined with " | ", and date, time and millisecond strings. When lhandle is
    ''' 0 the file is opened from sFileName and closed after the Try, even after a logged error.
    ''' Otherwise lhandle is used as given and left open.
    ''' </summary>
    Friend Function GXGetLogInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)
10:     Dim i As Integer
        ' A fresh object per entry, so the entries added to lList never share fields.
        Dim oListLog As cls_ListLog

20:     Dim lList As New List(Of cls_ListLog)
        ' Receives each sub-log text in turn, and is filtered before it is joined.
        Dim sLogsubstr As String
        ' User name of the entry, copied unfiltered into sLogUser.
        Dim uName As String
        Dim sLogStrEn As String
        ' lhandle, or the handle DllGXFAOpenFile returns when lhandle is 0.
        Dim iFileHandle As Integer
        ' Serial of the entry, stored in logSerial as read.
        Dim logSerial As Integer
        ' Millisecond part of the time, kept apart from the seconds in logTime and zero-padded to
        ' three digits in sLogTimeWithMsec, so 7 gives ".007".
        Dim logTimeMSec As Integer
        ' Only its low field is used, both for the DateTime conversion and for lTimeInSec.
        Dim logTime As DLLGXFileAccess.GXFATime64
        ' Raw DLLGXFA_LOGFACTOR_* code, stored in lLogFactor and mapped to the text in sLogFactor.
        Dim logFactor As Integer
        ' Number of sub-log texts of the entry; 0 leaves sLogSubStr empty.
        Dim subLogNum As Integer
        ' Filled by ConvertRecorderTimeInSecToDateTime; ToShortDateString and ToLongTimeString
        ' format it in the current culture.
        Dim pReadTime As DateTime
        ' Copied from the shared DLLGXFileAccess.messageNum after the count call; the loop runs
        ' from 0 to iLogNum - 1, so a count of 0 yields an empty list.
        Dim iLogNum As Integer

        sLogsubstr = ""
        uName = ""
        sLogStrEn = ""
30:     Dim sbLogText As New StringBuilder
40:     sbLogText.Append("DLLGXFileAccessFkt.GXGetLogInfoEx").AppendLine
50:     sbLogText.Append(sFileName).AppendLine
60:
70:     Try
80:         iLogNum = 0
110:        iFileHandle = lhandle
120:        If lhandle = 0 Then DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            'Message Number
130:        DLLGXFileAccess.DllGXFAGetLogNum(iFileHandle, DLLGXFileAccess.messageNum)
140:        iLogNum = DLLGXFileAccess.messageNum

150:        lList.Clear()

160:        For i = 0 To iLogNum - 1
170:            oListLog = New cls_ListLog
180:            DllGXFAGetLogInfo(iFileHandle, i, logSerial, logTime, logTimeMSec, logFactor, DLLGXFileAccess.action, uName, subLogNum)

                ' Cleared for each entry, so an entry without sub-logs gets an empty text. The
                ' first sub-log is assigned and later ones are appended after " | ", so parts a, b
                ' and c give "a | b | c". Each part goes through fkt_StrFilter with space, CR/LF
                ' and tab as its character argument.
                oListLog.sLogSubStr = ""
190:            If subLogNum > 0 Then
200:                For j = 0 To subLogNum - 1
210:                    DllGXFAGetSubLogInfo(iFileHandle, i, j, sLogsubstr)
220:                    If j = 0 Then
230:                        oListLog.sLogSubStr = DllDXFileAccess.fkt_StrFilter(sLogsubstr, " " & vbCrLf & vbTab, False)
240:
                        Else
250:                        oListLog.sLogSubStr = oListLog.sLogSubStr & " | " & DllDXFileAccess.fkt_StrFilter(sLogsubstr, " " & vbCrLf & vbTab, False)
260:
                        End If
270:
                    Next
290:
                End If
300:            oListLog.LogNo = i
310:            oListLog.logSerial = logSerial
320:            oListLog.lLogFactor = logFactor
330:            Select Case logFactor
                    ' lLogFactor keeps the raw code, and sLogFactor gets the English text; a code
                    ' outside these nine cases reads "unknown".
                    Case DLLGXFA_LOGFACTOR_None
                        oListLog.sLogFactor = "None"
340:
                    Case DLLGXFA_LOGFACTOR_Key
                        oListLog.sLogFactor = "Key entry"
350:
                    Case DLLGXFA_LOGFACTOR_Remote
                        oListLog.sLogFactor = "Remote entry"
360:
                    Case DLLGXFA_LOGFACTOR_Com
                        oListLog.sLogFactor = "Communication entry"
370:
                    Case DLLGXFA_LOGFACTOR_Event
                        oListLog.sLogFactor = "Event entry"
380:
                    Case DLLGXFA_LOGFACTOR_System
                        oListLog.sLogFactor = "System entry"
381:
                    Case DLLGXFA_LOGFACTOR_Serial
                        oListLog.sLogFactor = "Serial entry"
382:
                    Case DLLGXFA_LOGFACTOR_External
                        oListLog.sLogFactor = "External entry"
390:
                    Case DLLGXFA_LOGFACTOR_PCSoft
                        oListLog.sLogFactor = "PC Software entry"
400:
                    Case Else
                        oListLog.sLogFactor = "unknown"
410:
                End Select

420:            oListLog.sLogStr = sLogStrEn
430:            oListLog.sLogUser = uName
440:            oListLog.lLogAction = DLLGXFileAccess.action
450:            Select Case DLLGXFileAccess.action
                    ' The code comes from the shared DLLGXFileAccess.action, which
                    ' DllGXFAGetLogInfo filled for this entry. There is no Case Else, so an action
                    ' outside these cases leaves sLogAction at what a new cls_ListLog holds, while
                    ' lLogAction keeps the raw code.
                    Case DLLGXFA_LOGEXEC_PowerOn
                        oListLog.sLogAction = "Power on"
                    Case DLLGXFA_LOGEXEC_PowerOff
                        oListLog.sLogAction = "Power off"
                    Case DLLGXFA_LOGEXEC_Login
                        oListLog.sLogAction = "Login"
                    Case DLLGXFA_LOGEXEC_Logout
                        oListLog.sLogAction = "Logout"
                    Case DLLGXFA_LOGEXEC_NewTime
                        oListLog.sLogAction = "New time"
                    Case DLLGXFA_LOGEXEC_TimeChange
                        oListLog.sLogAction = "Change time"
                    Case DLLGXFA_LOGEXEC_SNTPTimeChange
                        oListLog.sLogAction = "Change SNTP time"
                    Case DLLGXFA_LOGEXEC_DSTStart
                        oListLog.sLogAction = "DST start"
                    Case DLLGXFA_LOGEXEC_DSTEnd
                        oListLog.sLogAction = "DST end"
                    Case DLLGXFA_LOGEXEC_TimeChangeStart
                        oListLog.sLogAction = "Start to change time"
                    Case DLLGXFA_LOGEXEC_TimeChangeEnd
                        oListLog.sLogAction = "Terminate to change time"
                    Case DLLGXFA_LOGEXEC_Error
                        oListLog.sLogAction = "Error"
                    Case DLLGXFA_LOGEXEC_ADCorrect
                        oListLog.sLogAction = "Correct A/D"
                    Case DLLGXFA_LOGEXEC_DisableUser
                        oListLog.sLogAction = "Disable user"
                    Case DLLGXFA_LOGEXEC_MoveMode
                        oListLog.sLogAction = "Move mode"
                    Case DLLGXFA_LOGEXEC_ChangePassword
                        oListLog.sLogAction = "Change password"
                    Case DLLGXFA_LOGEXEC_IllegalAccessAck
                        oListLog.sLogAction = "Illegal access ack"
                    Case DLLGXFA_LOGEXEC_AlarmAck
                        oListLog.sLogAction = "Alarm ack"
                    Case DLLGXFA_LOGEXEC_WriteMessage
                        oListLog.sLogAction = "Write message"
                    Case DLLGXFA_LOGEXEC_RecordStart
                        oListLog.sLogAction = "Start to record"
                    Case DLLGXFA_LOGEXEC_RecordStop
                        oListLog.sLogAction = "Stop to record"
                    Case DLLGXFA_LOGEXEC_ManualSample
                        oListLog.sLogAction = "Manual sample"
                    Case DLLGXFA_LOGEXEC_MathStart
                        oListLog.sLogAction = "Start to math"
                    Case DLLGXFA_LOGEXEC_MathStop
                        oListLog.sLogAction = "Stop to math"
                    Case DLLGXFA_LOGEXEC_MathReset
                        oListLog.sLogAction = "Reset math"
                    Case DLLGXFA_LOGEXEC_MathMissAck
                        oListLog.sLogAction = "Math miss ack"
                    Case DLLGXFA_LOGEXEC_MailStart
                        oListLog.sLogAction = "Start to mail"
                    Case DLLGXFA_LOGEXEC_MailStop
                        oListLog.sLogAction = "Stop to mail"
                    Case DLLGXFA_LOGEXEC_ModbusManReset
                        oListLog.sLogAction = "Manual reset Modbus"
                    Case DLLGXFA_LOGEXEC_SaveDispData
                        oListLog.sLogAction = "Save display data"
                    Case DLLGXFA_LOGEXEC_SaveEventData
                        oListLog.sLogAction = "Save event data"
                    Case DLLGXFA_LOGEXEC_SaveManualData
                        oListLog.sLogAction = "Save manual data"
                    Case DLLGXFA_LOGEXEC_SnapShot
                        oListLog.sLogAction = "Snap shot"
                    Case DLLGXFA_LOGEXEC_SetBatchNo
                        oListLog.sLogAction = "Set batchNo"
                    Case DLLGXFA_LOGEXEC_SetLotNo
                        oListLog.sLogAction = "Set lotNo"
                    Case DLLGXFA_LOGEXEC_SetBatchTextField
                        oListLog.sLogAction = "Set batch text field"
                    Case DLLGXFA_LOGEXEC_ExchangeDispRate
                        oListLog.sLogAction = "Change display rate"
                    Case DLLGXFA_LOGEXEC_TimerReset
                        oListLog.sLogAction = "Reset timer"
                    Case DLLGXFA_LOGEXEC_MatchTimerReset
                        oListLog.sLogAction = "Reset match timer"
                    Case DLLGXFA_LOGEXEC_WriteCommCh
                        oListLog.sLogAction = "Write communicate channel"
                    Case DLLGXFA_LOGEXEC_WriteDOCh
                        oListLog.sLogAction = "Write DO channel"
                    Case DLLGXFA_LOGEXEC_WriteSWCh
                        oListLog.sLogAction = "Write int-switch channel"
                    Case DLLGXFA_LOGEXEC_SaveConf
                        oListLog.sLogAction = "Save configuration"
                    Case DLLGXFA_LOGEXEC_LoadConf
                        oListLog.sLogAction = "Load configuration"
                    Case DLLGXFA_LOGEXEC_GenerateKey
                        oListLog.sLogAction = "Generate key"
                    Case DLLGXFA_LOGEXEC_InstallCertification
                        oListLog.sLogAction = "Install certification"
                    Case DLLGXFA_LOGEXEC_CreateCertification
                        oListLog.sLogAction = "Create certification"
                    Case DLLGXFA_LOGEXEC_AdjustTouchPanel
                        oListLog.sLogAction = "Adjust touch panel"
                    Case DLLGXFA_LOGEXEC_Initialize
                        oListLog.sLogAction = "Initialize"
                    Case DLLGXFA_LOGEXEC_ChangeSetting
                        oListLog.sLogAction = "Change setting"
                    Case DLLGXFA_LOGEXEC_ChangeAlarmSetting
                        oListLog.sLogAction = "Change alarm setting"
                    Case DLLGXFA_LOGEXEC_ChangeAlarmDelay
                        oListLog.sLogAction = "Change alarm delay setting"
                    Case DLLGXFA_LOGEXEC_CCMODEPNTSET
                        oListLog.sLogAction = "Calibration Correction Mode Point setting"
                    Case DLLGXFA_LOGEXEC_CCVALUESET
                        oListLog.sLogAction = "Calibration Correction Value setting"
                    Case DLLGXFA_LOGEXEC_ChangeDirectory
                        oListLog.sLogAction = "Change the save directory"
                    Case DLLGXFA_LOGEXEC_ChangeMailToAddr
                        oListLog.sLogAction = "Change the recipient email address"
                    Case DLLGXFA_LOGEXEC_ChangeUserLogin
                        oListLog.sLogAction = "Change the setting of user login"
                    Case DLLGXFA_LOGEXEC_ModuleUpdate
                        oListLog.sLogAction = "Update module"
                    Case DLLGXFA_LOGEXEC_ModuleCutting
                        oListLog.sLogAction = "Cutting moduble"
                    Case DLLGXFA_LOGEXEC_ModuleInstall
                        oListLog.sLogAction = "Install moduble"
                    Case DLLGXFA_LOGEXEC_ModuleInfo
                        oListLog.sLogAction = "Moduble information"
                    Case DLLGXFA_LOGEXEC_ModuleActivate
                        oListLog.sLogAction = "Activate moduble"
                    Case DLLGXFA_LOGEXEC_Reconstruction
                        oListLog.sLogAction = "Reconstruction"
                    Case DLLGXFA_LOGEXEC_Signin
                        oListLog.sLogAction = "Signin"
                    Case DLLGXFA_LOGEXEC_Update
                        oListLog.sLogAction = "Update"
                    Case DLLGXFA_LOGEXEC_ChangeMailFromAddr
                        oListLog.sLogAction = "Change the sender email address"
                    Case DLLGXFA_LOGEXEC_ChangeTitle
                        oListLog.sLogAction = "Change title"
1590:
                End Select
1600:
1610:           Call ConvertRecorderTimeInSecToDateTime(logTime.low, logTimeMSec, pReadTime, "", "", "")
1620:           oListLog.sLogDate = pReadTime.ToShortDateString
1630:           oListLog.sLogTime = pReadTime.ToLongTimeString
1640:           oListLog.sLogTimeWithMsec = pReadTime.ToLongTimeString & "." & logTimeMSec.ToString("000")
1650:           oListLog.lTimeInSec = logTime.low
1660:           oListLog.lTimeInMSec = logTimeMSec

1670:           lList.Add(oListLog)
1680:
            Next
1690:
        Catch ex As Exception
1700:       sbLogText.Append("Error line: " & Err.Erl).AppendLine()
1710:       sbLogText.Append(ex.ToString).AppendLine()
1720:       Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1730:
        End Try
1740:   If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
1750:   Return lList
    End Function

    ''' <summary>
    ''' Builds one cls_ListSign per signature record, read by zero-based index after
    ''' DllGXFAGetSignatureNum gives the count. Status codes map to text, and the time fields are
    ''' formed as in GXGetLogInfoEx. The file is opened when lhandle is 0 and closed after the Try,
    ''' so it is also closed after a logged error.
    ''' </summary>
    Friend Function GXGetSignEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)
10:     Dim oListSign As cls_ListSign

20:     Dim lList As New List(Of cls_ListSign)
        ' Handle in use: lhandle, or the one opened from sFileName when lhandle is 0.
        Dim iFileHandle As Integer
        ' Signature count; the loop runs j from 0 to signNum - 1, so 0 gives an empty list.
        Dim signNum As Integer
        ' User name and, in signComment, the comment of the signature; both are stored unfiltered.
        Dim uName As String
        Dim signComment As String
        ' Method and file name go in before the Try, so a logged failure names the file.
        Dim sbLogText As StringBuilder
        ' Time of the signature; only its low field is converted and stored in lTimeInSec.
        Dim logTime As DLLGXFileAccess.GXFATime64
        ' Milliseconds of the signature time, zero-padded to three digits in sSignTimeWithMsec.
        Dim logTimeMSec As Integer
        Dim signTime As DateTime
        ' Raw status code, kept in lSignStatus beside its text.
        Dim signStatus As Short
        Dim j As Integer

30:
40:     uName = ""
50:     signComment = ""
60:
70:
80:
90:     sbLogText = New StringBuilder
100:    sbLogText.Append("DLLGXFileAccessFkt.GXGetSignEx").AppendLine
110:    sbLogText.Append(sFileName).AppendLine
120:
130:    Try
140:        iFileHandle = lhandle
150:        If lhandle = 0 Then DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
160:        DLLGXFileAccess.DllGXFAGetSignatureNum(iFileHandle, signNum)
170:        lList.Clear()


180:        For j = 0 To signNum - 1
190:            oListSign = New cls_ListSign
200:            DLLGXFileAccess.DllGXFAGetSignatureInfo(iFileHandle, j, signStatus, uName, signComment, logTime, logTimeMSec)
                ' SignNo is one-based while j, the index passed to DllGXFAGetSignatureInfo, is
                ' zero-based, so the first record has j 0 and SignNo 1. LogNo in GXGetLogInfoEx,
                ' by contrast, keeps the zero-based index.
                oListSign.SignNo = j + 1
210:            oListSign.lSignStatus = signStatus
220:            Select Case signStatus
                    ' Only the DLLGXFA_SIGNINSTS_* codes -1, 0 and 1 have a text. Any other status reads
                    ' "unknown", and the raw value stays in lSignStatus.
                    Case DLLGXFA_SIGNINSTS_None
                        oListSign.sSignStatus = "Unsigned"
230:
                    Case DLLGXFA_SIGNINSTS_Pass
                        oListSign.sSignStatus = "Pass"
240:
                    Case DLLGXFA_SIGNINSTS_Fail
                        oListSign.sSignStatus = "Fail"
250:
                    Case Else
                        oListSign.sSignStatus = "unknown"
260:
                End Select
270:            oListSign.sSignComment = signComment
280:            oListSign.sSignUser = uName
290:
300:            Call ConvertRecorderTimeInSecToDateTime(logTime.low, logTimeMSec, signTime, "", "", "")
310:            oListSign.sSignDate = signTime.ToShortDateString
320:            oListSign.sSignTime = signTime.ToLongTimeString
330:            oListSign.sSignTimeWithMsec = signTime.ToLongTimeString & "." & logTimeMSec.ToString("000")
340:            oListSign.lTimeInSec = logTime.low
350:            oListSign.lTimeInMSec = logTimeMSec

360:            lList.Add(oListSign)
370:
            Next
380:
        Catch ex As Exception
390:        sbLogText.Append("Error line: " & Err.Erl).AppendLine()
400:        sbLogText.Append(ex.ToString).AppendLine()
410:        Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
420:
        End Try
430:    If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
440:    Return lList
    End Function

    ''' <summary>
    ''' Decodes a GX alarm record: level bits 1, 2, 4, 8 give levels 1 to 4 (other values 0), the
    ''' DLLGXFA_ALMTYPE_* type gives a long and a short text, the DLLGXFA_ALMSTS_* status the action.
    ''' </summary>
    Private Sub sub_GXAlarmText(ByVal iLevel As Integer, ByVal iAlarmType As Integer, ByVal iAlarmStatus As Integer, ByRef lAlarmLevel As Integer, _
                                ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef sAlarmAction As String)
        ' Each of the three Selects ends in Case Else, so all four ByRef outputs are set on every
        ' call and callers need not preset them.
        Select Case iLevel
            Case DLLGXFA_ALMLEVEL_01
                lAlarmLevel = 1
            Case DLLGXFA_ALMLEVEL_02
                lAlarmLevel = 2
            Case DLLGXFA_ALMLEVEL_03
                lAlarmLevel = 3
            Case DLLGXFA_ALMLEVEL_04
                lAlarmLevel = 4
            Case Else
                lAlarmLevel = 0
        End Select
        ' Short texts are one or two letters; the prefixes r, t and d mark the rate, delay and
        ' difference variants of H and L.
        Select Case iAlarmType
            Case DLLGXFA_ALMTYPE_Off
                sAlarmType = "OFF"
                sAlarmTypeShort = "O"
            Case DLLGXFA_ALMTYPE_High
                sAlarmType = "Absolute value High"
                sAlarmTypeShort = "H"
            Case DLLGXFA_ALMTYPE_Low
                sAlarmType = "Absolute value Low"
                sAlarmTypeShort = "L"
            Case DLLGXFA_ALMTYPE_RateHigh
                sAlarmType = "Rate of change High"
                sAlarmTypeShort = "rH"
            Case DLLGXFA_ALMTYPE_RateLow
                sAlarmType = "Rate of change Low"
                sAlarmTypeShort = "rL"
            Case DLLGXFA_ALMTYPE_DelayHigh
                sAlarmType = "Delay High"
                sAlarmTypeShort = "tH"
            Case DLLGXFA_ALMTYPE_DelayLow
                sAlarmType = "Delay Low"
                sAlarmTypeShort = "tL"
            Case DLLGXFA_ALMTYPE_DiffHigh
                sAlarmType = "Difference High"
                sAlarmTypeShort = "dH"
            Case DLLGXFA_ALMTYPE_DiffLow
                sAlarmType = "Difference Low"
                sAlarmTypeShort = "dL"
            ' An unknown type gives empty texts, unlike an unknown status, which gives "UNKNOWN".
            Case Else
                sAlarmType = ""
                sAlarmTypeShort = ""
        End Select
        Select Case iAlarmStatus
            Case DLLGXFA_ALMSTS_On
                sAlarmAction = "ON"
            Case DLLGXFA_ALMSTS_Off
                sAlarmAction = "OFF"
            Case DLLGXFA_ALMSTS_Ack
                sAlarmAction = "ACK"
            Case Else
                sAlarmAction = "UNKNOWN"
        End Select
    End Sub

    ''' <summary>
    ''' Reads one alarm record by its zero-based alarmNo. The channel number follows the GX name
    ''' rule (CHA 1000 + n, CHC 2000 + n). With lhandle 0 the file is opened and closed here.
    ''' </summary>
    Friend Sub GXGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, _
                              ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, _
                              ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
                              ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, _
                              ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String)
        ' The alarm info call must come first: its alarmChIdx selects the channel whose filtered
        ' name gives lAlarmChannelNo, and its level, type and status feed sub_GXAlarmText.
        Dim sbLogText As New StringBuilder
        ' Starts as lhandle narrowed by CInt and is replaced by the opened handle when lhandle is
        ' 0. The Finally closes it only in that case, also after a logged error, so a caller's
        ' handle stays open.
        Dim intern_Handle As Integer
        ' Receives the converted DateTime; only the date and time strings go back to the caller.
        Dim dtTime As DateTime

10:     sbLogText.Append("DLLGXFileAccessFkt.GXGetAlarmInfo").AppendLine()
20:     sbLogText.Append(sFileName).AppendLine()
30:     Try
40:         intern_Handle = CInt(lhandle)
50:         If lhandle = 0 Then DLLGXFileAccess.DllGXFAOpenFile(sFileName, intern_Handle)
60:         DLLGXFileAccess.DllGXFAGetAlarmInfo(intern_Handle, alarmNo, alarmSerial, alarmChIdx, alarmStatus, level, alarmType, dataIndex, alarmTimeSec, alarmTimeMsec)
70:         DLLGXFileAccess.DllGXFAGetChannelInfo(intern_Handle, alarmChIdx, chType, dataType, deciPos, scaleFmt, linearMin, linearMax, logMin, logMax, chColor, channelName, tagNo, tagComment, unit, low, high)
80:         lAlarmChannelNo = fkt_getlChannelNo(DllDXFileAccess.fkt_StrFilter(channelName, sRecorderTextChars, True))
90:         lAlarmStartNo = dataIndex
100:        ConvertRecorderTimeInSecToDateTime(alarmTimeSec.low, alarmTimeMsec, dtTime, sAlarmStartDate, sAlarmStartTime, "")
110:        sub_GXAlarmText(level, alarmType, alarmStatus, lAlarmLevel, sAlarmType, sAlarmTypeShort, sAlarmAction)
130:
        Catch ex As Exception
140:        sbLogText.Append("Error line: " & Err.Erl).AppendLine()
150:        sbLogText.Append(ex.ToString).AppendLine()
160:        Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
120:        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(intern_Handle)
        End Try
    End Sub

    ''' <summary>
    ''' Lists every alarm record of the file. The end fields get the same values as the start
    ''' fields, as in DXADV. With bDemoVersion (the default) the texts, dates and times of every
    ''' alarm whose index ends in 0 or 5 read "DEMO". The list is returned as far as it got.
    ''' </summary>
    Friend Function GXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Dim sbLogText As New StringBuilder
        ' Created before the Try and returned after the Finally, so after a logged error the
        ' caller gets the alarms read so far, not Nothing.
        Dim retList As New List(Of cls_ListAlarmValues)
        ' A new object per alarm, fully filled before it is added.
        Dim aActualAlarm As cls_ListAlarmValues
        ' lhandle narrowed by CInt, or the handle opened here when lhandle is 0; the Finally
        ' closes only a handle opened here.
        Dim intern_Handle As Integer
        ' Zero-based alarm index passed to DllGXFAGetAlarmInfo, which also drives the demo mask:
        ' with 12 alarms, indexes 0, 5 and 10 are masked. The mask leaves lAlarmLevel,
        ' lAlarmChannelNo, lAlarmStartNo, both time-in-second fields and both WithMsec strings
        ' unchanged.
        Dim ia As Integer
        ' A local count, so a failed count call gives an empty list and not a stale count.
        Dim iAlarmNum As Integer = 0
        ' Receives the DateTime from each conversion; the list keeps only the strings and the
        ' returned seconds.
        Dim dtTime As DateTime

10:     sbLogText.Append("DLLGXFileAccessFkt.GXGetAlarmInfoEx").AppendLine()
20:     sbLogText.Append(sFileName).AppendLine()
30:     Try
40:         intern_Handle = CInt(lhandle)
50:         If lhandle = 0 Then DLLGXFileAccess.DllGXFAOpenFile(sFileName, intern_Handle)
60:         DLLGXFileAccess.DllGXFAGetAlarmNum(intern_Handle, iAlarmNum)
70:         For ia = 0 To iAlarmNum - 1
80:             aActualAlarm = New cls_ListAlarmValues
90:             DLLGXFileAccess.DllGXFAGetAlarmInfo(intern_Handle, ia, alarmSerial, alarmChIdx, alarmStatus, level, alarmType, dataIndex, alarmTimeSec, alarmTimeMsec)
100:            DLLGXFileAccess.DllGXFAGetChannelInfo(intern_Handle, alarmChIdx, chType, dataType, deciPos, scaleFmt, linearMin, linearMax, logMin, logMax, chColor, channelName, tagNo, tagComment, unit, low, high)
110:            aActualAlarm.sAlarmChannelName = DllDXFileAccess.fkt_StrFilter(channelName, sRecorderTextChars, True)
120:            aActualAlarm.lAlarmChannelNo = fkt_getlChannelNo(aActualAlarm.sAlarmChannelName)
130:            aActualAlarm.lAlarmStartNo = dataIndex
140:            aActualAlarm.lAlarmStartTimeInSec = ConvertRecorderTimeInSecToDateTime(alarmTimeSec.low, alarmTimeMsec, dtTime, aActualAlarm.sAlarmStartDate, aActualAlarm.sAlarmStartTime, aActualAlarm.sAlarmStartTimeWithMsec)
150:            aActualAlarm.lAlarmEndTimeInSec = aActualAlarm.lAlarmStartTimeInSec
160:            aActualAlarm.sAlarmEndDate = aActualAlarm.sAlarmStartDate
170:            aActualAlarm.sAlarmEndTime = aActualAlarm.sAlarmStartTime
180:            aActualAlarm.sAlarmEndTimeWithMsec = aActualAlarm.sAlarmStartTimeWithMsec
190:            sub_GXAlarmText(level, alarmType, alarmStatus, aActualAlarm.lAlarmLevel, aActualAlarm.sAlarmType, aActualAlarm.sAlarmTypeShort, aActualAlarm.sAlarmAction)
200:            If bDemoVersion And ia Mod 5 = 0 Then
210:                aActualAlarm.sAlarmAction = "DEMO"
220:                aActualAlarm.sAlarmChannelName = "DEMO"
230:                aActualAlarm.sAlarmEndDate = "DEMO"
240:                aActualAlarm.sAlarmEndTime = "DEMO"
250:                aActualAlarm.sAlarmStartDate = "DEMO"
260:                aActualAlarm.sAlarmStartTime = "DEMO"
270:                aActualAlarm.sAlarmType = "DEMO"
280:                aActualAlarm.sAlarmTypeShort = "DEMO"
                End If
290:            retList.Add(aActualAlarm)
            Next
310:
        Catch ex As Exception
320:        sbLogText.Append("Error line: " & Err.Erl).AppendLine()
330:        sbLogText.Append(ex.ToString).AppendLine()
340:        Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
300:        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(intern_Handle)
        End Try
350:    Return retList
    End Function

    ''' <summary>
    ''' Reads one message by its zero-based EventNo. sEventTime and sEventActTime hold date and time
    ''' together, as in DXADV; the action is decoded with the DLLGXFA_ACTION_* codes. With lhandle 0
    ''' the file is opened and closed here.
    ''' </summary>
    Friend Sub GXGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, _
                              ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, _
                              ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, _
                              ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, _
                              ByRef sEventActTime As String, ByRef sEventActDataType As String)
        ' The message info call fills all values used below. lEventMessageNo is msgNo + 1, so
        ' message number 0 shows as 1, and sEventActDataType repeats sEventDataType, both from
        ' fkt_getsActionType(action).
        Dim sbLogText As New StringBuilder
        Dim intern_Handle As Integer
        Dim dtTime As DateTime
        ' Scratch for the time string, used twice: first for the data time, then for the action
        ' time. Each result joins date and time with a space, so date D and time T give "D T",
        ' while sEventDate and sEventActDate keep the date alone.
        Dim sTime As String = ""

10:     sbLogText.Append("DLLGXFileAccessFkt.GXGetEventInfo").AppendLine()
20:     sbLogText.Append(sFileName).AppendLine()
30:     Try
40:         intern_Handle = CInt(lhandle)
50:         If lhandle = 0 Then DLLGXFileAccess.DllGXFAOpenFile(sFileName, intern_Handle)
60:         DLLGXFileAccess.DllGXFAGetMessageInfo(intern_Handle, EventNo, msgNo, msgSerial, dataIndex, action, msgGroupID, actTimeSec, actTimeMsec, dataTimeSec, dataTimeMsec, messageUser, message)
70:         lEventScanNo = dataIndex
80:         lEventMessageNo = msgNo + 1
90:         sEventStr = Trim(DllDXFileAccess.fkt_StrFilter(message, sRecorderTextChars, True))
100:        sEventUser = Trim(DllDXFileAccess.fkt_StrFilter(messageUser, sRecorderTextChars, True))
110:        lEventUserInfo = action
120:        sEventDataType = fkt_getsActionType(action)
130:        sEventActDataType = sEventDataType
140:        ConvertRecorderTimeInSecToDateTime(dataTimeSec.low, dataTimeMsec, dtTime, sEventDate, sTime, "")
150:        sEventTime = sEventDate & " " & sTime
160:        ConvertRecorderTimeInSecToDateTime(actTimeSec.low, actTimeMsec, dtTime, sEventActDate, sTime, "")
170:        sEventActTime = sEventActDate & " " & sTime
190:
        Catch ex As Exception
200:        sbLogText.Append("Error line: " & Err.Erl).AppendLine()
210:        sbLogText.Append(ex.ToString).AppendLine()
220:        Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
180:        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(intern_Handle)
        End Try
    End Sub

    ''' <summary>
    ''' Lists every message of the file. lActDataSerial is the message's data serial, which
    ''' GXGetMeasDataEx matches against startSerial + sample index. Every event is put in group 0,
    ''' "ALL", as in DXADV; bDemoVersion is not used here (GXGetMeasDataEx masks events itself).
    ''' The list is never Nothing and is returned as far as it got.
    ''' </summary>
    Friend Function GXGetEventInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Dim sbLogText As New StringBuilder
        ' Created before the Try and returned after the Finally, so after a logged error the
        ' caller gets the events read so far, not Nothing.
        Dim retList As New List(Of cls_ListEvents)
        ' New per message; EventNo keeps the zero-based index while lEventMessageNo is msgNo + 1.
        Dim aActualEvent As cls_ListEvents
        ' lhandle as given, or the handle opened from sFileName when lhandle is 0, which the
        ' Finally then closes.
        Dim intern_Handle As Integer
        ' Zero-based message index, from 0 to iMessageNum - 1.
        Dim ia As Integer
        ' A local count, so a failed count call gives an empty list and not a stale count.
        Dim iMessageNum As Integer = 0
        ' Receives both converted times but is not stored. The first conversion fills the date,
        ' the time and the time with milliseconds of the data time. The second passes "" for the
        ' time and writes the millisecond string into sEventActTime. So the action time here
        ' carries milliseconds, unlike the date-and-time text that GXGetEventInfo builds.
        Dim dtTime As DateTime

10:     sbLogText.Append("DLLGXFileAccessFkt.GXGetEventInfoEx").AppendLine()
20:     sbLogText.Append(sFileName).AppendLine()
30:     Try
40:         intern_Handle = lhandle
50:         If lhandle = 0 Then DLLGXFileAccess.DllGXFAOpenFile(sFileName, intern_Handle)
60:         DLLGXFileAccess.DllGXFAGetMessageNum(intern_Handle, iMessageNum)
70:         For ia = 0 To iMessageNum - 1
80:             aActualEvent = New cls_ListEvents
90:             DLLGXFileAccess.DllGXFAGetMessageInfo(intern_Handle, ia, msgNo, msgSerial, dataIndex, action, msgGroupID, actTimeSec, actTimeMsec, dataTimeSec, dataTimeMsec, messageUser, message)
100:            aActualEvent.EventNo = ia
110:            aActualEvent.lEventScanNo = dataIndex
120:            aActualEvent.lActDataSerial = msgSerial
130:            aActualEvent.lEventMessageNo = msgNo + 1
140:            aActualEvent.sEventStr = Trim(DllDXFileAccess.fkt_StrFilter(message, sRecorderTextChars, True))
150:            aActualEvent.sEventUser = Trim(DllDXFileAccess.fkt_StrFilter(messageUser, sRecorderTextChars, True))
160:            aActualEvent.lEventUserInfo = action
170:            aActualEvent.sEventActDataType = fkt_getsActionType(action)
180:            ConvertRecorderTimeInSecToDateTime(dataTimeSec.low, dataTimeMsec, dtTime, aActualEvent.sEventDate, aActualEvent.sEventTime, aActualEvent.sEventTimeWithMsec)
190:            aActualEvent.lTimeInSec = dataTimeSec.low
200:            aActualEvent.lTimeInMSec = dataTimeMsec
210:            ConvertRecorderTimeInSecToDateTime(actTimeSec.low, actTimeMsec, dtTime, aActualEvent.sEventActDate, "", aActualEvent.sEventActTime)
220:            aActualEvent.lEventGroupID = 0
230:            aActualEvent.sEventGroupName = "ALL"
240:            retList.Add(aActualEvent)
            Next
260:
        Catch ex As Exception
270:        sbLogText.Append("Error line: " & Err.Erl).AppendLine()
280:        sbLogText.Append(ex.ToString).AppendLine()
290:        Call clsLog.Eventlog(sbLogText, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
250:        If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(intern_Handle)
        End Try
300:    Return retList
    End Function

End Module
