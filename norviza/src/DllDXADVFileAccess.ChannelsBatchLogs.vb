Option Strict Off
Option Explicit On

Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

Partial Module DllDXADVFileAccess

    ''' <summary>
    ''' A 64-bit number from the library, low half first (as GXFAInt64 in the GX module).
    ''' </summary>
    Friend Structure DXADVInt64
        ''' <summary>
        ''' Declared before high, so in the structure's sequential layout the low word comes first;
        ''' swapping the two fields would swap the halves that the library fills.
        ''' </summary>
        Dim low As Integer
        ''' <summary>
        ''' The upper 32 bits of the number; neither half alone is the value, and both must be read
        ''' together.
        ''' </summary>
        Dim high As Integer
    End Structure

    ''' <summary>
    ''' One calibration point (true and measured raw value) of a channel's calibration set; the point
    ''' count comes from DllDXADVGetchannelCalibinfo.
    ''' </summary>
    Friend Declare Function DllDXADVGetChannelCalibValue Lib "DllDXADVFileAccess" (ByVal Handle As Integer, _
                                                                                   ByVal chIdx As Integer, _
                                                                                   ByVal ccSet As Integer, _
                                                                                   ByRef calibValue As Integer, _
                                                                                   ByRef measValue As Integer) As Integer

    ' Login user buffers (DLLDXADV_MSize_*); the 20-long userName serves messages and comments.
    Private loginUserName As New VB6.FixedLengthString(24)
    ''' <summary>
    ''' Fixed 16-character buffer for the user ID; DXAdvGetUserInfo resets it before each user so a
    ''' shorter ID does not keep the tail of the one before.
    ''' </summary>
    Private loginUserID As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' Fixed 24-character buffer for the password text; it is cleared and refilled per user like
    ''' the other two login buffers, and fkt_RecorderText turns it into the returned string.
    ''' </summary>
    Private loginPassword As New VB6.FixedLengthString(24)
    ''' <summary>
    ''' Written by DllDXADVGetLoginUserInfo for each user read; as module-level state it is shared
    ''' by every call and afterwards holds the value of the last user read.
    ''' </summary>
    Private loginMode As Integer
    ''' <summary>
    ''' Receives the sign-in authority of the user being read; like loginMode it is overwritten for
    ''' each user.
    ''' </summary>
    Private signinAuth As Integer
    ''' <summary>
    ''' Password status of the current user, overwritten on each DllDXADVGetLoginUserInfo call.
    ''' </summary>
    Private pwdStatus As Integer
    Private accountStatus As Integer
    Private accountLevel As Integer
    ''' <summary>
    ''' Filled by DllDXADVGetBatchNames in DXADVGetBatchInfo; it becomes lBatchNo and is stored in
    ''' every comment and text row built in that call.
    ''' </summary>
    Private lotNo As Integer
    ''' <summary>
    ''' Also filled by DllDXADVGetBatchNames; it is copied into each row's lBatchLotNoDigit and
    ''' never into a ByRef output.
    ''' </summary>
    Private lotNoDigit As Integer

    ''' <summary>
    ''' Reads the settings of channel chIndex (0-based). With lhandle 0 the file is opened and closed
    ''' here. Errors are logged and not rethrown.
    ''' </summary>
    Friend Sub DXADVGetChDataInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal chIndex As Integer,
                                  ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String,
                                  ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer,
                                  ByRef lChannelColor As Integer, ByRef dChannelMin As Double, ByRef dChannelMax As Double,
                                  ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer,
                                  ByRef lChannellogMax As Integer, ByRef lChannelDataType As Integer)
10:     Dim sbError As New StringBuilder
        ' Holds the handle every library call here uses: the caller's handle, or the one opened
        ' below when lhandle is 0. The narrowing from the Long parameter happens inside the Try,
        ' so a handle beyond the Integer range raises an overflow that is logged.
        Dim lHandleLocal As Integer

20:     sbError.Append("DllDXADVFileAccess.DXADVGetChDataInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = lhandle
60:         If lhandle = 0 Then
                ' Puts a new handle into lHandleLocal; because lhandle is 0, this method owns the
                ' handle, and the Finally block closes it.
                DllDXADVOpenReadFile(sFileName, lHandleLocal)
            End If
70:         chname.Value = ""
80:         tag.Value = ""
90:         Unit.Value = ""
100:        DllDXADVGetChannelInfo(lHandleLocal, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value,
                                   decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
110:        sChannelName = fkt_RecorderText(chname.Value)
120:        iChannelNo = CShort(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
130:        sChannelTag = fkt_RecorderText(tag.Value)
140:        sChannelUnit = fkt_RecorderText(Unit.Value)
150:        lChannelType = chType
160:        lChannelDataType = dataType
170:        lChannelDecPoint = decPnt
180:        dChannelMin = min
190:        dChannelMax = max
200:        lChannelColor = Color
210:        lChannelyAxis = yAxis
220:        lChannellinScl = linScl
230:        lChannellogMin = logMin
240:        lChannellogMax = logMax
260:
        Catch ex As Exception
270:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
280:        sbError.Append(ex.ToString()).AppendLine()
290:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
250:        If lhandle = 0 Then
                ' Runs whether or not a read threw, so a file this method opened is closed on
                ' every path, while a handle passed in by the caller stays open for further reads.
                DllDXADVCloseFile(lHandleLocal)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the batch details: name, lot number, start and stop action and user, and, when the batch
    ''' flag is set, the three comments and the batch texts. The list holds one row per comment, then
    ''' one row per text. Errors are logged; the rows read so far are returned.
    ''' </summary>
    Friend Function DXADVGetBatchInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef lBatchFlag As Integer,
                                      ByRef sBatchName As String, ByRef lBatchNo As Integer, ByRef sBatchApplication As String,
                                      ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String,
                                      ByRef sBatchstartAction As String, ByRef sBatchStartUser As String,
                                      ByRef sBatchstopAction As String, ByRef sBatchStopUser As String,
                                      ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String,
                                      ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String,
                                      ByRef sBatchText7 As String, ByRef sBatchText8 As String,
                                      ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String,
                                      ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String,
                                      ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
10:     Dim sbError As New StringBuilder
        ' The caller's handle, or one this method opens; because lhandle itself stays unchanged,
        ' the Finally block can tell which case applies.
        Dim lHandleLocal As Integer
        ' Filled row by row and returned even after an error, so a caller may get comment rows
        ' without the text rows that would have followed.
        Dim LLstLot As New List(Of cls_ListBatchData)
        ' A fresh object is created for each row; reusing one instance would make every list entry
        ' point to the same data.
        Dim LLstLotData As cls_ListBatchData
        ' Set by ConvertRecorderTimeInSecToDateTime from the comment's seconds and milliseconds;
        ' it is reused for each of the comments.
        Dim dtComment As Date
        ' Cleaned comment text; the same string goes into the list row and into the matching ByRef
        ' output.
        Dim sComment As String
        Dim sText As String
        ' Return value of DllDXADVGetBatchDescriptionNum; with 0 the text loop does not run and no
        ' text rows are added.
        Dim iTextNum As Integer
        ' Shared by both loops; the comment and text numbers stored in the rows are i + 1, so they
        ' start at 1.
        Dim i As Integer

20:     sbError.Append("DllDXADVFileAccess.DXADVGetBatchInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = lhandle
60:         If lhandle = 0 Then
                ' Opens the file only when no handle was given; the Finally block closes it again
                ' under the same lhandle = 0 test.
                DllDXADVOpenReadFile(sFileName, lHandleLocal)
            End If
70:         startUser.Value = ""
80:         stopUser.Value = ""
90:         DllDXADVGetBatchInfo(lHandleLocal, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)
100:        sBatchStartUser = fkt_RecorderText(startUser.Value)
110:        sBatchStopUser = fkt_RecorderText(stopUser.Value)
            ' The same code tables as DXADVGetInfo: code 0 is "[USER]" at the start, "[AUTO]" at the stop.
120:        Select Case startAction
                ' Each branch assigns sBatchstartAction, the Else included, so this ByRef output
                ' is set whatever code the library returns.
                Case 0 : sBatchstartAction = "[USER]"
                Case 1 : sBatchstartAction = "[KEY IN]"
                Case 2 : sBatchstartAction = "[REMOTE]"
                Case 3 : sBatchstartAction = "[COMMUNICATION]"
                Case 4 : sBatchstartAction = "[EVENT]"
                Case 5 : sBatchstartAction = "[SYSTEM IN]"
                ' An unlisted code keeps its number in the label, e.g. a start action of 9 gives
                ' "[UNKNOWN-9]".
                Case Else : sBatchstartAction = "[UNKNOWN-" & startAction & "]"
            End Select
130:        Select Case stopAction
                ' Stop codes 1 to 5 carry the same labels as the start codes; only code 0 is named
                ' differently.
                Case 0 : sBatchstopAction = "[AUTO]"
                Case 1 : sBatchstopAction = "[KEY IN]"
                Case 2 : sBatchstopAction = "[REMOTE]"
                Case 3 : sBatchstopAction = "[COMMUNICATION]"
                Case 4 : sBatchstopAction = "[EVENT]"
                Case 5 : sBatchstopAction = "[SYSTEM IN]"
                ' The number is appended as it stands, so a code of -1 gives "[UNKNOWN--1]", with
                ' the minus sign right after the hyphen.
                Case Else : sBatchstopAction = "[UNKNOWN-" & stopAction & "]"
            End Select
140:        lBatchFlag = batchValidFlag
150:        batchName.Value = ""
160:        DllDXADVGetBatchNames(lHandleLocal, batchName.Value, lotNo, lotNoDigit)
170:        sBatchName = fkt_RecorderText(batchName.Value)
180:        lBatchNo = lotNo

190:        If batchValidFlag <> 0 Then
200:            For i = 0 To DLLDXADV_BatchCMMT_Num - 1
210:                userName.Value = ""
220:                comment.Value = ""
230:                DllDXADVGetBatchComment(lHandleLocal, i, CmtTime, Cmtmsec, userName.Value, comment.Value)
240:                DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(CmtTime, Cmtmsec, dtComment, "", "", "")
250:                sComment = fkt_RecorderText(comment.Value)
260:                sBatchCMMTusername = fkt_RecorderText(userName.Value)
270:                LLstLotData = New cls_ListBatchData
280:                LLstLotData.lBatchLotNo = lotNo
290:                LLstLotData.lBatchLotNoDigit = lotNoDigit
300:                LLstLotData.sBatchName = sBatchName
310:                LLstLotData.lBatchCommentNo = i + 1
320:                LLstLotData.sbatchCoomentUser = sBatchCMMTusername
330:                LLstLotData.sBatchCommentDate = dtComment.ToShortDateString
340:                LLstLotData.sBatchCommentTime = dtComment.ToLongTimeString
350:                LLstLotData.lBatchCommentTimeInSec = CmtTime
360:                LLstLotData.lBatchCommentTimeInMSec = Cmtmsec
370:                LLstLotData.sBatchComment = sComment
380:                LLstLot.Add(LLstLotData)
390:                Select Case i
                        ' When batchValidFlag is 0 this block is skipped, and all comment, user
                        ' and time outputs keep whatever the caller passed in. Only indices 0 to 2
                        ' have outputs; a higher index would still get a list row.
                        Case 0
                            sBatchComment1 = sComment
                            sBatchCMMTusername1 = sBatchCMMTusername
                            ' dtComment.ToString uses the current culture's general date and time
                            ' format, while the list row keeps the date and the long time as two
                            ' separate strings.
                            sBatchCMMTTime1 = dtComment.ToString
                        ' The second comment, with its user and time, goes to the set of outputs
                        ' ending in 2.
                        Case 1
                            sBatchComment2 = sComment
                            sBatchCMMTusername2 = sBatchCMMTusername
                            sBatchCMMTTime2 = dtComment.ToString
                        ' The third comment fills the last output set; the Select has no Else, so
                        ' nothing else is written.
                        Case 2
                            sBatchComment3 = sComment
                            sBatchCMMTusername3 = sBatchCMMTusername
                            ' The time here keeps the whole-second text of ToString; the
                            ' milliseconds exist only in the row's lBatchCommentTimeInMSec.
                            sBatchCMMTTime3 = dtComment.ToString
                    End Select
400:            Next i

                ' The description count is the function's return value.
410:            iTextNum = DllDXADVGetBatchDescriptionNum(lHandleLocal)
420:            For i = 0 To iTextNum - 1
430:                title.Value = ""
440:                text.Value = ""
450:                DllDXADVGetBatchDescription(lHandleLocal, i, title.Value, text.Value)
460:                sText = fkt_RecorderText(text.Value)
470:                LLstLotData = New cls_ListBatchData
480:                LLstLotData.lBatchLotNo = lotNo
490:                LLstLotData.lBatchLotNoDigit = lotNoDigit
500:                LLstLotData.sBatchName = sBatchName
510:                LLstLotData.lBatchTextNo = i + 1
520:                LLstLotData.sbatchText = sText
530:                LLstLotData.sBatchTextTitel = fkt_RecorderText(title.Value)
540:                LLstLot.Add(LLstLotData)
550:                Select Case i
                        ' Texts are assigned by their 0-based index; a ninth or later text still
                        ' gets a list row but no ByRef output.
                        Case 0 : sBatchText1 = sText
                        Case 1 : sBatchText2 = sText
                        Case 2 : sBatchText3 = sText
                        Case 3 : sBatchText4 = sText
                        Case 4 : sBatchText5 = sText
                        Case 5 : sBatchText6 = sText
                        Case 6 : sBatchText7 = sText
                        ' sBatchText8 is the last output; when fewer texts exist, the outputs
                        ' after them keep the caller's values.
                        Case 7 : sBatchText8 = sText
                    End Select
560:            Next i
            End If
580:
        Catch ex As Exception
590:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
600:        sbError.Append(ex.ToString()).AppendLine()
610:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
570:        If lhandle = 0 Then
                ' Closes only a file that was opened above; this runs even when a library call or
                ' a conversion threw.
                DllDXADVCloseFile(lHandleLocal)
            End If
        End Try
620:    Return LLstLot
    End Function

    ''' <summary>
    ''' One row per channel of the file, in file order, with what DXADVGetMeasData needs per column:
    ''' channel number (as in sChIndex), name, unit, decimal places, data type and linear-scale flag.
    ''' Nothing is returned when the read fails before the table exists.
    ''' </summary>
    Friend Function DXADVGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
10:     Dim sbError As New StringBuilder
        ' Either the caller's handle or one opened below; a Long lhandle beyond the Integer range
        ' overflows inside the Try and is logged.
        Dim lHandleLocal As Integer
        ' Starts as Nothing, so a failure before the ReDim returns Nothing. The array is indexed
        ' (channel, column) with columns 0 to 5, and a totalNum of 0 gives zero rows. A failure
        ' partway through leaves the later rows' strings as Nothing.
        Dim sElements(,) As String = Nothing
        ' The cleaned name; column 0 is the number made from its digits, e.g. a name whose only
        ' digits are "003" gives "3", and a name with no digits gives "0".
        Dim sChannelName As String
        ' The channel index in file order, passed to DllDXADVGetChannelInfo as chIndex; it also
        ' serves as the row index.
        Dim i As Integer

20:     sbError.Append("DllDXADVFileAccess.DXADVGetFileElements").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = lhandle
60:         If lhandle = 0 Then
                ' The handle opened here is owned by this call and closed again in the Finally
                ' block.
                DllDXADVOpenReadFile(sFileName, lHandleLocal)
            End If
70:         DllDXADVGetChannelNumInfo(lHandleLocal, totalNum, measChNum, mathChNum, extChNum)
80:         ReDim sElements(totalNum - 1, 5)
90:         For i = 0 To totalNum - 1
100:            DllDXADVGetChannelInfo(lHandleLocal, i, chType, dataType, chname.Value, tag.Value, Unit.Value,
                                       decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
110:            sChannelName = fkt_RecorderText(chname.Value)
120:            sElements(i, 0) = CStr(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
130:            sElements(i, 1) = sChannelName
140:            sElements(i, 2) = fkt_RecorderText(Unit.Value)
150:            sElements(i, 3) = CStr(decPnt)
160:            sElements(i, 4) = CStr(dataType)
170:            sElements(i, 5) = CStr(linScl)
180:        Next i
200:
        Catch ex As Exception
210:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
220:        sbError.Append(ex.ToString()).AppendLine()
230:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
190:        If lhandle = 0 Then
                ' Closes the file only when this method opened it; a handle from the caller stays
                ' open.
                DllDXADVCloseFile(lHandleLocal)
            End If
        End Try
240:    Return sElements
    End Function

    ''' <summary>
    ''' The header of a file (DXADVGetInfo with handle 0) as label/value pairs, String(n, 1); each
    ''' pair is also added as "label: value" to obj_lstview when one is given.
    ''' </summary>
    Friend Function fkt_ReadDXADVFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
10:     Dim sbError As New StringBuilder
        ' Stays Nothing when an exception reaches the Catch before the ReDim, and the caller then
        ' gets Nothing rather than an empty table.
        Dim sInfo(,) As String = Nothing
        ' Numeric outputs of DXADVGetInfo; those listed in sLabelValue become text through CStr.
        Dim lCRCStatus, lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount As Integer
        Dim lTriggerNo, lUserInfo, lGroupNum, lChInGrpNum, lAlarmNum, lEventNum, lBlockNum As Integer
        Dim lAlarmON, lAlarmLevels, lLogNum, lSignatureNum As Integer
        ' String outputs of DXADVGetInfo; each one in the table is trimmed before it is stored.
        Dim sFileType, sDeviceType, sSerialNo, sFileMessage, sStartTime, sEndTime, sSampleRate As String
        Dim sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, sStartUser, sStopUser As String
        Dim sStartedBy, sStoppedBy, sStartingCond, sDividingCond, sGroupName, sStartDate As String
        Dim sStartTimeMsec, sStartTimeEasy, sEndTimeEasy As String
        ' A flat array of alternating label and value; row i takes elements 2i and 2i + 1, e.g.
        ' row 1 takes "FileType" and sFileType.
        Dim sLabelValue() As String
        ' The row index; the loop runs over half the length of sLabelValue, so an odd element
        ' count would leave the last label out.
        Dim i As Integer

20:     sbError.Append("DllDXADVFileAccess.fkt_ReadDXADVFileInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         sFileType = "" : sDeviceType = "" : sSerialNo = "" : sFileMessage = "" : sStartTime = ""
            ' Every string is set to "" before the call, so any output that DXADVGetInfo leaves
            ' unset appears in the table as an empty value.
            sEndTime = "" : sSampleRate = "" : sTimeCorrect = "" : sTriggerDateTime = "" : sTriggerDate = ""
            sTriggerTime = "" : sStartUser = "" : sStopUser = "" : sStartedBy = "" : sStoppedBy = ""
            sStartingCond = "" : sDividingCond = "" : sGroupName = "" : sStartDate = "" : sStartTimeMsec = ""
            sStartTimeEasy = "" : sEndTimeEasy = ""
60:         DXADVGetInfo(0, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileMessage,
                         lMeasChannelCount, lMathChannelCount, lExtChannelCount, lValidDataCount, sStartTime, sEndTime,
                         sSampleRate, sTimeCorrect, sTriggerDateTime, sTriggerDate, sTriggerTime, lTriggerNo, lUserInfo,
                         sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartingCond, sDividingCond, lGroupNum,
                         lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lBlockNum, lAlarmON, lAlarmLevels, sStartDate,
                         sStartTimeMsec, sStartTimeEasy, sEndTimeEasy, lLogNum, lSignatureNum)
70:         sLabelValue = New String() {
                "CRCStatus", CStr(lCRCStatus), "FileType", sFileType, "DeviceType", sDeviceType,
                "SerialNo", sSerialNo, "FileMessage", sFileMessage, "MeasChannelCount", CStr(lMeasChannelCount),
                "MathChannelCount", CStr(lMathChannelCount), "ExtChannelCount", CStr(lExtChannelCount),
                "ValidDataCount", CStr(lValidDataCount), "StartTime", sStartTime, "EndTime", sEndTime,
                "SampleRate", sSampleRate, "TimeCorrect", sTimeCorrect, "TriggerDateTime", sTriggerDateTime,
                "TriggerNo", CStr(lTriggerNo), "StartUser", sStartUser, "StopUser", sStopUser,
                "StartedBy", sStartedBy, "StoppedBy", sStoppedBy, "StartingCond", sStartingCond,
                "DividingCond", sDividingCond, "GroupNum", CStr(lGroupNum), "ChInGrpNum", CStr(lChInGrpNum),
                "GroupName", sGroupName, "AlarmNum", CStr(lAlarmNum), "EventNum", CStr(lEventNum),
                "AlarmLevels", CStr(lAlarmLevels), "StartTimeMsec", sStartTimeMsec,
                "LogNum", CStr(lLogNum), "SignatureNum", CStr(lSignatureNum)}
80:         ReDim sInfo(sLabelValue.Length \ 2 - 1, 1)
90:         For i = 0 To sLabelValue.Length \ 2 - 1
100:            sInfo(i, 0) = sLabelValue(2 * i)
110:            sInfo(i, 1) = Trim(sLabelValue(2 * i + 1))
120:            If obj_lstview IsNot Nothing Then
                    ' Shows the same trimmed value that sInfo holds; items are appended, so lines
                    ' from an earlier call stay unless the caller clears the box.
                    obj_lstview.Items.Add(sInfo(i, 0) & ": " & sInfo(i, 1))
                End If
130:        Next i
140:
        Catch ex As Exception
150:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
160:        sbError.Append(ex.ToString()).AppendLine()
170:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
180:    Return sInfo
    End Function

    ''' <summary>
    ''' Maps a value of the linear span lMin..lMax onto the decades dLogMin..dLogMax of a log-scale
    ''' channel: lMin gives 10^dLogMin, lMax gives 10^dLogMax. An empty span gives 10^dLogMin.
    ''' </summary>
    Friend Function fkt_logvalue(ByRef dFileValue As Object, ByRef dLogMax As Integer, ByRef dLogMin As Integer,
                                 ByRef lMin As Double, ByRef lMax As Double) As Double
        ' Because the operands are Doubles, a zero span would not throw but would yield Infinity
        ' or NaN in the exponent; this test returns the lowest decade instead.
        If lMax = lMin Then Return 10 ^ dLogMin
        ' Linear interpolation of the exponent: with lMin 0, lMax 100, dLogMin 1 and dLogMax 3, a
        ' value of 50 gives 1 + 50 * 2 / 100 = 2, so the result is 100. Values outside lMin..lMax
        ' extrapolate past the decades. CDbl turns Nothing into 0 and throws on text that is not
        ' numeric.
        Return 10 ^ (dLogMin + (CDbl(dFileValue) - lMin) * (dLogMax - dLogMin) / (lMax - lMin))
    End Function

    ''' <summary>
    ''' Reads the login users of a file (opened and closed here) into the three arrays, one element per
    ''' user. Returns True when the file could be read.
    ''' </summary>
    Friend Function DXAdvGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String,
                                     ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
10:     Dim sbError As New StringBuilder
        ' Set only by DllDXADVOpenReadFile; the Finally block passes it to DllDXADVCloseFile
        ' whether or not the open succeeded.
        Dim lHandleLocal As Integer
        ' Remains False when the open fails or any read throws; it is set True only after every
        ' user has been read.
        Dim bRead As Boolean = False
        ' The user index; it is passed to DllDXADVGetLoginUserInfo and also indexes all three
        ' arrays, which the ReDims above size to num.
        Dim i As Integer

20:     sbError.Append("DllDXADVFileAccess.DXAdvGetUserInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         If DllDXADVOpenReadFile(sFileName, lHandleLocal) = DllDXADV_FRet_noError Then
60:             DllDXADVGetLoginUserNum(lHandleLocal, num)
70:             ReDim sUserName(num - 1)
80:             ReDim sUserID(num - 1)
90:             ReDim sUserPW(num - 1)
100:            For i = 0 To num - 1
110:                loginUserName.Value = ""
120:                loginUserID.Value = ""
130:                loginPassword.Value = ""
140:                DllDXADVGetLoginUserInfo(lHandleLocal, i, loginMode, signinAuth, loginUserName.Value, loginUserID.Value,
                                             loginPassword.Value, pwdStatus, accountStatus, accountLevel)
150:                sUserName(i) = fkt_RecorderText(loginUserName.Value)
160:                sUserID(i) = fkt_RecorderText(loginUserID.Value)
170:                sUserPW(i) = fkt_RecorderText(loginPassword.Value)
180:            Next i
200:            bRead = True
            End If
210:
        Catch ex As Exception
220:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
230:        sbError.Append(ex.ToString()).AppendLine()
240:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        Finally
190:        DllDXADVCloseFile(lHandleLocal)
        End Try
250:    Return bRead
    End Function

    ''' <summary>
    ''' The text of a log action code: the name of its DLLDXADV_LogExec_ constant without the prefix
    ''' (e.g. &amp;H20002 gives "Login"), or "unknown".
    ''' </summary>
    Private Function fkt_LogExecText(ByVal iAction As Integer) As String
        ' Reflection over the module's non-public shared fields; because Friend and Private
        ' constants count as NonPublic, the DLLDXADV_LogExec_ constants of every part of this
        ' partial module are seen. GetFields does not guarantee an order, so if two constants
        ' shared a value, the name returned could differ.
        For Each fi As Reflection.FieldInfo In GetType(DllDXADVFileAccess).GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            ' IsLiteral limits the match to Const fields. Names ending in Mask or Log are
            ' excluded, so such constants never supply the text even when their value equals the
            ' code. AndAlso evaluates CInt only after the name tests have passed.
            If fi.IsLiteral AndAlso fi.Name.StartsWith("DLLDXADV_LogExec_") AndAlso Not fi.Name.EndsWith("Mask") _
               AndAlso Not fi.Name.EndsWith("Log") AndAlso CInt(fi.GetValue(Nothing)) = iAction Then
                ' Drops exactly the 17-character prefix and returns the rest of the constant's
                ' name as written, case included.
                Return fi.Name.Substring("DLLDXADV_LogExec_".Length)
            End If
        Next
        ' Reached when no action constant has this value, or when only an excluded Mask or Log
        ' constant does.
        Return "unknown"
    End Function

    ''' <summary>
    ''' Builds one cls_ListLog per operation log entry, its sub-entries joined with " | ". With
    ''' lhandle 0 the file is opened and closed here. Errors are logged; the entries read so far are
    ''' returned.
    ''' </summary>
    Friend Function DXADVGetLogInfoEx(ByVal lhandle As Integer, ByVal sFileName As String,
                                      Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)
10:     Dim sbError As New StringBuilder
        ' Collects the entries as they are built; after an error it holds the complete entries
        ' read up to that point.
        Dim lList As New List(Of cls_ListLog)
        ' A new object for each log entry, so the sub-entry text starts empty for each entry and
        ' does not carry on from the one before.
        Dim oListLog As cls_ListLog
        ' The handle used for every read; when lhandle is 0, the close after End Try releases it.
        ' Because the Catch does not rethrow, that close is still reached after an error.
        Dim intern_Handle As Integer
        Dim subSerial As Integer
        ' Built from logTime and logmsec; sLogTimeWithMsec appends the milliseconds padded to
        ' three digits, e.g. a logmsec of 7 adds ".007".
        Dim dtLog As Date
        ' ia is the entry index and ja the sub-entry index; LogNo stores ia as is, so log numbers
        ' start at 0.
        Dim ia, ja As Integer

20:     sbError.Append("DllDXADVFileAccess.DXADVGetLogInfoEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         intern_Handle = lhandle
60:         If lhandle = 0 Then
                ' Opens the file only when no handle was given; the matching close sits after End
                ' Try under the same test.
                DllDXADVOpenReadFile(sFileName, intern_Handle)
            End If
70:         DllDXADVGetLogNum(intern_Handle, num)
80:         For ia = 0 To num - 1
90:             oListLog = New cls_ListLog
100:            logUserName.Value = ""
110:            actionInfoString.Value = ""
120:            DllDXADVGetLogInfo(intern_Handle, ia, logSerial, logTime, logmsec, factor, action, logUserName.Value,
                                   actionInfo1, actionInfo2, actionInfoString.Value, subLogNum)
130:            For ja = 0 To subLogNum - 1
140:                subLogString.Value = ""
                    ' A local serial: this call writes its serial ByRef as well.
150:                DllDXADVGetSubLogInfo(intern_Handle, ia, ja, subSerial, subLogString.Value)
160:                oListLog.sLogSubStr = oListLog.sLogSubStr & IIf(ja = 0, "", " | ") &
                                          fkt_RecorderText(subLogString.Value)
170:            Next ja
180:            oListLog.LogNo = ia
190:            oListLog.logSerial = logSerial
200:            oListLog.lLogFactor = factor
210:            Select Case factor
                    ' The factor text is chosen by matching the code against the
                    ' DLLDXADV_LogFactor_ constants; lLogFactor keeps the raw code, so an entry
                    ' labelled "unknown" can still be traced.
                    Case DLLDXADV_LogFactor_None : oListLog.sLogFactor = "None"
                    Case DLLDXADV_LogFactor_Key : oListLog.sLogFactor = "Key entry"
                    Case DLLDXADV_LogFactor_Remote : oListLog.sLogFactor = "Remote entry"
                    Case DLLDXADV_LogFactor_Comm : oListLog.sLogFactor = "Communication entry"
                    Case DLLDXADV_LogFactor_Event : oListLog.sLogFactor = "Event entry"
                    Case DLLDXADV_LogFactor_System : oListLog.sLogFactor = "System entry"
                    Case DLLDXADV_LogFactor_PCSoft : oListLog.sLogFactor = "PC Software entry"
                    ' Any factor code outside the seven named constants is labelled "unknown"; the
                    ' raw code is still stored in lLogFactor.
                    Case Else : oListLog.sLogFactor = "unknown"
                End Select
220:            oListLog.lLogAction = action
230:            oListLog.sLogAction = fkt_LogExecText(action)
240:            oListLog.sLogStr = fkt_RecorderText(actionInfoString.Value)
250:            oListLog.sLogUser = fkt_RecorderText(logUserName.Value)
260:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(logTime, logmsec, dtLog, "", "", "")
270:            oListLog.sLogDate = dtLog.ToShortDateString
280:            oListLog.sLogTime = dtLog.ToLongTimeString
290:            oListLog.sLogTimeWithMsec = dtLog.ToLongTimeString & "." & logmsec.ToString("000")
300:            oListLog.lTimeInSec = logTime
310:            oListLog.lTimeInMSec = logmsec
320:            lList.Add(oListLog)
330:        Next ia
340:
        Catch ex As Exception
350:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
360:        sbError.Append(ex.ToString()).AppendLine()
370:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
380:    If lhandle = 0 Then DllDXADVCloseFile(intern_Handle)
390:    Return lList
    End Function

    ''' <summary>
    ''' Builds one cls_ListSign per electronic signature (status -1 Unsigned, 0 Pass, 1 Fail). With
    ''' lhandle 0 the file is opened and closed here. Errors are logged; the signatures read so far are
    ''' returned.
    ''' </summary>
    Friend Function DXADVGetSignEx(ByVal lhandle As Integer, ByVal sFileName As String,
                                   Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)
10:     Dim sbError As New StringBuilder
        ' Collects the signatures as they are built; it is returned even when a later read throws.
        Dim lList As New List(Of cls_ListSign)
        Dim oListSign As cls_ListSign
        ' The caller's handle, or one opened below when lhandle is 0; the close after End Try is
        ' reached after an error too, because the Catch does not rethrow.
        Dim intern_Handle As Integer
        ' Set from signTime and signmsec; the millisecond text is padded to three digits, so a
        ' signmsec of 45 adds ".045".
        Dim dtSign As Date
        ' The signature index passed to the library; SignNo stores ia + 1, so signature numbers
        ' start at 1, unlike LogNo.
        Dim ia As Integer

20:     sbError.Append("DllDXADVFileAccess.DXADVGetSignEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         intern_Handle = lhandle
60:         If lhandle = 0 Then
                ' The handle is owned by this call and closed after End Try.
                DllDXADVOpenReadFile(sFileName, intern_Handle)
            End If
70:         DllDXADVGetSignatureNum(intern_Handle, num)
80:         For ia = 0 To num - 1
90:             oListSign = New cls_ListSign
100:            signUserName.Value = ""
110:            signComment.Value = ""
120:            DllDXADVGetSignatureInfo(intern_Handle, ia, status, signUserName.Value, signComment.Value, signTime, signmsec)
130:            oListSign.SignNo = ia + 1
140:            oListSign.lSignStatus = status
150:            Select Case status
                    ' Status codes are matched against the DLLDXADV_SignStatus_ constants;
                    ' lSignStatus keeps the raw value alongside the text.
                    Case DLLDXADV_SignStatus_Unsigned : oListSign.sSignStatus = "Unsigned"
                    Case DLLDXADV_SignStatus_Pass : oListSign.sSignStatus = "Pass"
                    Case DLLDXADV_SignStatus_Fail : oListSign.sSignStatus = "Fail"
                    ' Any other status gives "unknown", while the number itself remains in
                    ' lSignStatus.
                    Case Else : oListSign.sSignStatus = "unknown"
                End Select
160:            oListSign.sSignComment = fkt_RecorderText(signComment.Value)
170:            oListSign.sSignUser = fkt_RecorderText(signUserName.Value)
180:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(signTime, signmsec, dtSign, "", "", "")
190:            oListSign.sSignDate = dtSign.ToShortDateString
200:            oListSign.sSignTime = dtSign.ToLongTimeString
210:            oListSign.sSignTimeWithMsec = dtSign.ToLongTimeString & "." & signmsec.ToString("000")
220:            oListSign.lTimeInSec = signTime
230:            oListSign.lTimeInMSec = signmsec
240:            lList.Add(oListSign)
250:        Next ia
260:
        Catch ex As Exception
270:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
280:        sbError.Append(ex.ToString()).AppendLine()
290:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
300:    If lhandle = 0 Then DllDXADVCloseFile(intern_Handle)
310:    Return lList
    End Function

    ''' <summary>
    ''' One cls_ListCC1Data per calibration point of each selected channel (set 0), values scaled by
    ''' the channel's decimal point. Without lists the measured channels are taken; sIncludeChannel
    ''' keeps, sExcludeChannel drops the channel numbers it lists (digits of the name, e.g. "1").
    ''' Errors are logged; the points read so far are returned.
    ''' </summary>
    Friend Function DXADVGetCC1Data(ByVal lhandle As Long, ByVal sFileName As String,
                                    Optional ByRef sIncludeChannel() As String = Nothing,
                                    Optional ByRef sExcludeChannel() As String = Nothing,
                                    Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)
10:     Dim sbError As New StringBuilder
        ' Collects the calibration points in channel order and then point order; after an error
        ' the points gathered so far are returned.
        Dim lList As New List(Of cls_ListCC1Data)
        Dim oCC1 As cls_ListCC1Data
        ' CInt narrows the Long lhandle inside the Try, so an out-of-range handle raises an
        ' overflow that is logged, and an empty list is returned.
        Dim intern_Handle As Integer
        ' Stays Nothing when no include array is passed; the selection below treats Nothing as "no
        ' restriction".
        Dim lInclude As List(Of String) = Nothing
        Dim lExclude As List(Of String) = Nothing
        ' The name is filtered by sRecorderTextChars and then by digits, and passed through Val
        ' and CStr, which drops leading zeros: "CH001" gives "1". The list entries must use this
        ' same form, since Contains compares the strings exactly.
        Dim sChannelNo As String
        Dim bTake As Boolean
        ' Return value of DllDXADVGetchannelCalibinfo for calibration set 0; with 0 the point loop
        ' adds no rows for the channel.
        Dim iPoints As Integer
        ' Raw integer readings from DllDXADVGetChannelCalibValue; AddDecimal scales both by the
        ' channel's decPnt before they are stored.
        Dim lCalibValue, lMeasValue As Integer
        ' ia is the channel index and ja the calibration point index; SETCount stores ja, so the
        ' points are numbered from 0.
        Dim ia, ja As Integer

20:     sbError.Append("DllDXADVFileAccess.DXADVGetCC1Data").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         intern_Handle = CInt(lhandle)
60:         If lhandle = 0 Then
                ' Opens the file when no handle was given; it is closed after End Try under the
                ' same test.
                DllDXADVOpenReadFile(sFileName, intern_Handle)
            End If
70:         If Not IsNothing(sIncludeChannel) Then lInclude = clsConvert.ConvArray2ListObject(sIncludeChannel)
80:         If Not IsNothing(sExcludeChannel) Then lExclude = clsConvert.ConvArray2ListObject(sExcludeChannel)
90:         DllDXADVGetChannelNumInfo(intern_Handle, totalNum, measChNum, mathChNum, extChNum)
100:        For ia = 0 To totalNum - 1
110:            DllDXADVGetChannelInfo(intern_Handle, ia, chType, dataType, chname.Value, tag.Value, Unit.Value,
                                       decPnt, min, max, Color, yAxis, linScl, logMin, logMax)
120:            sChannelNo = CStr(Val(DllDXFileAccess.fkt_StrFilter(DllDXFileAccess.fkt_StrFilter(chname.Value, sRecorderTextChars, True), "0123456789", True)))
130:            If lInclude Is Nothing And lExclude Is Nothing Then
                    ' With neither list given, only channels of measured type are taken, and math
                    ' and external channels are skipped.
                    bTake = (chType = DLLDXADV_FData_measCh)
                Else
                    ' Once either list is given, chType no longer matters: include keeps only the
                    ' listed numbers, exclude drops the listed ones, and a number in both is
                    ' dropped. For example, include {"1","2"} with exclude {"2"} takes channel 1
                    ' only.
                    bTake = (lInclude Is Nothing OrElse lInclude.Contains(sChannelNo)) And
                            (lExclude Is Nothing OrElse Not lExclude.Contains(sChannelNo))
                End If
140:            If bTake Then
150:                iPoints = DllDXADVGetchannelCalibinfo(intern_Handle, CShort(ia), 0)
160:                For ja = 0 To iPoints - 1
170:                    DllDXADVGetChannelCalibValue(intern_Handle, ia, ja, lCalibValue, lMeasValue)
180:                    oCC1 = New cls_ListCC1Data
190:                    oCC1.ChannelNo = CInt(sChannelNo)
200:                    oCC1.SETCount = ja
210:                    oCC1.MeasuredValue = AddDecimal(lMeasValue, decPnt)
220:                    oCC1.TrueValue = AddDecimal(lCalibValue, decPnt)
230:                    lList.Add(oCC1)
240:                Next ja
                End If
250:        Next ia
260:
        Catch ex As Exception
270:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
280:        sbError.Append(ex.ToString()).AppendLine()
290:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
300:    If lhandle = 0 Then DllDXADVCloseFile(intern_Handle)
310:    Return lList
    End Function

    ''' <summary>
    ''' Has the library write the file's setting commands to sExportFilename (when that is empty, to
    ''' the file's name without extension plus "_setting.txt", handed back through the ByRef) and
    ''' returns that file's text; "" when nothing was written.
    ''' </summary>
    Friend Function DXADVExportSettingCommand(ByVal lhandle As Long, ByVal sFileName As String,
                                              Optional ByRef sExportFilename As String = "") As String
10:     Dim sbError As New StringBuilder
        ' Narrowed from the Long lhandle inside the Try; with lhandle 0 it receives the handle
        ' opened below.
        Dim intern_Handle As Integer
        ' Starts as "", so the method returns "" when the export call reports an error or anything
        ' throws.
        Dim sSettings As String = ""

20:     sbError.Append("DllDXADVFileAccess.DXADVExportSettingCommand").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         intern_Handle = CInt(lhandle)
60:         If lhandle = 0 Then
                ' Opens the source file when no handle was passed; the close after End Try is
                ' still reached after an error, because the Catch does not rethrow.
                DllDXADVOpenReadFile(sFileName, intern_Handle)
            End If
70:         If sExportFilename = "" Then
                ' ChangeExtension with Nothing removes the extension, so "run.dat" becomes
                ' "run_setting.txt" in the same folder. The path is written back through the
                ' ByRef, and the same path is later read by ReadAllText.
                sExportFilename = IO.Path.ChangeExtension(sFileName, Nothing) & "_setting.txt"
            End If
80:         outFileName.Value = sExportFilename
90:         If DllDXADVExportSettingCommand(intern_Handle, outFileName.Value) = DllDXADV_FRet_noError Then
100:            sSettings = IO.File.ReadAllText(sExportFilename)
            End If
110:
        Catch ex As Exception
120:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
130:        sbError.Append(ex.ToString()).AppendLine()
140:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
150:    If lhandle = 0 Then DllDXADVCloseFile(intern_Handle)
160:    Return sSettings
    End Function

End Module
