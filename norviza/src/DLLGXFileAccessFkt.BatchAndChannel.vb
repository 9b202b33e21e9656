' Reads batch details and per-channel settings from a recorder data file through the DllGXFA calls
' and returns them to the caller through ByRef values and, for batches, a list of rows. Both
' methods take either an open handle or, when the handle is 0, a file name that they open
' themselves and close in their Finally block. Every returned string goes through
' DllDXFileAccess.fkt_StrFilter with sRecorderTextChars. Errors are not rethrown: they are logged
' with the failing line label and the exception text, and the caller keeps whatever was filled
' before the failure. Many of the values passed to the DllGXFA calls are not declared in either
' method, so they are state held outside these calls.
Option Strict Off
Option Explicit On

Imports System.Text

Partial Module DLLGXFileAccessFkt

    ''' <summary>
    ''' Fills the start and stop action and user, and the batch name, lot number and flag. Only when
    ''' the batch flag is nonzero does it then read every batch comment and every batch text. Each
    ''' comment and each text becomes one cls_ListBatchData row, with comment rows before text rows.
    ''' Comment rows leave the text fields blank, and text rows leave the comment fields blank or 0.
    ''' With a zero flag the returned list is empty. Example: 4 comments and 2 texts give 6 rows,
    ''' with lBatchCommentNo 1 to 4 and then lBatchTextNo 1 and 2.
    ''' </summary>
    Friend Function GXGetBatchInfo(ByVal lhandle As Integer, _
                                   ByVal sFileName As String, _
                                   ByRef lBatchFlag As Integer, _
                                   ByRef sBatchName As String, _
                                   ByRef lBatchNo As Integer, _
                                   ByRef sBatchApplication As String, _
                                   ByRef sBatchComment1 As String, _
                                   ByRef sBatchComment2 As String, _
                                   ByRef sBatchComment3 As String, _
                                   ByRef sBatchstartAction As String, _
                                   ByRef sBatchStartUser As String, _
                                   ByRef sBatchstopAction As String, _
                                   ByRef sBatchStopUser As String, _
                                   ByRef sBatchText1 As String, _
                                   ByRef sBatchText2 As String, _
                                   ByRef sBatchText3 As String, _
                                   ByRef sBatchText4 As String, _
                                   ByRef sBatchText5 As String, _
                                   ByRef sBatchText6 As String, _
                                   ByRef sBatchText7 As String, _
                                   ByRef sBatchText8 As String, _
                                   ByRef sBatchCMMTusername1 As String, _
                                   ByRef sBatchCMMTTime1 As String, _
                                   ByRef sBatchCMMTusername2 As String, _
                                   ByRef sBatchCMMTTime2 As String, _
                                   ByRef sBatchCMMTusername3 As String, _
                                   ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
        ' Set by the time conversion for each comment and used for that row's date and time
        ' strings, and for the first three comments also for the numbered time outputs, in the
        ' current culture's format.
        Dim dtCommentTime As DateTime
        ' Filled by DllGXFAGetBatchInfo and copied unchanged into every comment and text row.
        Dim lBatchLotNo As Integer
        Dim lBatchDigit As Integer
        Dim Temp As Object, Temp1 As String
        Dim ex As Exception
        ' A new instance is created for every row because the list stores the reference; reusing
        ' one object would make all rows show the last values written.
        Dim LLstLotData As cls_ListBatchData
        ' Created before the Try, so it can be returned after a logged error holding the rows
        ' added up to that point.
        Dim LLstLot As List(Of cls_ListBatchData)
        ' Holds the method name and file name from the start, so any logged error identifies the
        ' call and the file it was reading.
        Dim Helptext As StringBuilder
        ' The handle every call uses: the caller's when nonzero, otherwise one opened here from
        ' sFileName and closed in Finally.
        Dim lHandleLcal As Integer

10:     Helptext = New StringBuilder
20:     Helptext.Append("DLLGXFileAccessFkt.GXGetBatchInfo").AppendLine()
30:     Helptext.Append(sFileName).AppendLine()
40:
50:     LLstLot = New List(Of cls_ListBatchData)
60:     Try

70:
80:
90:
100:        lHandleLcal = lhandle
110:        If lhandle = 0 Then
                ' Each DllGXFA call stores its status in dy_iErrStatus, and each call overwrites
                ' the one before.
                dy_iErrStatus = DllGXFAOpenFile(sFileName, lHandleLcal)
            End If
120:        dy_iErrStatus = DllGXFAGetUserActionInfo(lHandleLcal, startAction, stopAction, startUser, stopUser)
130:        sBatchStartUser = DllDXFileAccess.fkt_StrFilter(startUser, sRecorderTextChars, True)

140:        Select Case startAction
                ' Each known start action code maps to a fixed bracketed label, and callers
                ' receive that label, not the numeric code.
                Case DxSTARTACTION.DXSTARTACTION_USER
                    sBatchstartAction = "[USER]"
150:
                Case DxSTARTACTION.DXSTARTACTION_KEY
                    sBatchstartAction = "[KEY IN]"
160:
                Case DxSTARTACTION.DXSTARTACTION_REMOTE
                    sBatchstartAction = "[REMOTE]"
170:
                Case DxSTARTACTION.DXSTARTACTION_COMMUNICATION
                    sBatchstartAction = "[COMMUNICATION]"
180:
                Case DxSTARTACTION.DXSTARTACTION_EVENT
                    sBatchstartAction = "[EVENT]"
190:
                Case DxSTARTACTION.DXSTARTACTION_SYSTEM
                    sBatchstartAction = "[SYSTEM IN]"
200:
                ' An unrecognised code keeps its number in the label, so a code of 9 gives
                ' "[UNKNOWN-9]".
                Case Else
                    sBatchstartAction = "[UNKNOWN-" & startAction & "]"
210:
            End Select
220:        sBatchStopUser = DllDXFileAccess.fkt_StrFilter(stopUser, sRecorderTextChars, True)

230:        Select Case stopAction
                ' Stop actions use the same labels as start actions, except that AUTO takes the
                ' place of USER.
                Case DxSTOPACTION.DXSTOPACTION_AUTO
                    sBatchstopAction = "[AUTO]"
240:
                Case DxSTOPACTION.DXSTOPACTION_KEY
                    sBatchstopAction = "[KEY IN]"
250:
                Case DxSTOPACTION.DXSTOPACTION_REMOTE
                    sBatchstopAction = "[REMOTE]"
260:
                Case DxSTOPACTION.DXSTOPACTION_COMMUNICATION
                    sBatchstopAction = "[COMMUNICATION]"
270:
                Case DxSTOPACTION.DXSTOPACTION_EVENT
                    sBatchstopAction = "[EVENT]"
280:
                Case DxSTOPACTION.DXSTOPACTION_SYSTEM
                    sBatchstopAction = "[SYSTEM IN]"
290:
                ' Same fallback as for start actions: an unrecognised stop code n is returned as
                ' "[UNKNOWN-n]".
                Case Else
                    sBatchstopAction = "[UNKNOWN-" & stopAction & "]"
300:
            End Select

310:        dy_iErrStatus = DllGXFAGetBatchInfo(lHandleLcal, batchUsedFlag, batchName, _
                                                lBatchLotNo, lBatchDigit)

320:        lBatchFlag = batchUsedFlag
330:        sBatchName = DllDXFileAccess.fkt_StrFilter(batchName, sRecorderTextChars, True)
340:        lBatchNo = lBatchLotNo
350:        Temp = ""
            ' Temp and Temp1 only receive extra outputs of ConvertRecorderTimeInSecToDateTime.
            ' They are cleared here, and their values are never read in this method.
            Temp1 = ""

360:
370:        If batchUsedFlag Then

380:            dy_iErrStatus = DllGXFAGetBatchCommentNum(lHandleLcal, _
                                                          batchCommentNum)

390:            For i = 0 To batchCommentNum - 1
400:                LLstLotData = New cls_ListBatchData
410:                dy_iErrStatus = DllGXFAGetBatchComment(lHandleLcal, i, _
                                                           batchTimeSec, batchTimeMsec, batchUser, batchComment)
420:                ConvertRecorderTimeInSecToDateTime(batchTimeSec.low, batchTimeMsec, dtCommentTime, Temp, Temp1, "")
430:                LLstLotData.sBatchCommentDate = dtCommentTime.ToShortDateString
440:                LLstLotData.sBatchCommentTime = dtCommentTime.ToLongTimeString
450:                LLstLotData.lBatchLotNo = lBatchNo
460:                LLstLotData.lBatchLotNoDigit = lBatchDigit
470:                LLstLotData.sBatchName = sBatchName
480:                LLstLotData.lBatchCommentNo = i + 1
490:                LLstLotData.sbatchCoomentUser = DllDXFileAccess.fkt_StrFilter(batchUser, sRecorderTextChars, True)
500:                LLstLotData.lBatchCommentTimeInSec = batchTimeSec.low
510:                LLstLotData.lBatchCommentTimeInMSec = batchTimeMsec
520:                LLstLotData.sBatchComment = DllDXFileAccess.fkt_StrFilter(batchComment, sRecorderTextChars, True)
530:                LLstLotData.lBatchTextNo = 0
540:                LLstLotData.sbatchText = ""
550:                LLstLotData.sBatchTextTitel = ""
560:                LLstLot.Add(LLstLotData)
570:                Select Case i
                        ' Only comment indexes 0 to 2 have numbered outputs. When there are fewer
                        ' comments, or the batch flag is 0, the remaining outputs keep whatever
                        ' the caller passed in.
                        Case 0
580:                        sBatchComment1 = DllDXFileAccess.fkt_StrFilter(batchComment, sRecorderTextChars, True)
590:                        sBatchCMMTusername1 = DllDXFileAccess.fkt_StrFilter(batchUser, sRecorderTextChars, True)
600:                        sBatchCMMTTime1 = dtCommentTime.ToString
610:
                        Case 1
620:                        sBatchComment2 = DllDXFileAccess.fkt_StrFilter(batchComment, sRecorderTextChars, True)
630:                        sBatchCMMTusername2 = DllDXFileAccess.fkt_StrFilter(batchUser, sRecorderTextChars, True)
640:                        sBatchCMMTTime2 = dtCommentTime.ToString
650:
                        ' Index 2 is the last comment with numbered outputs, so a fourth comment
                        ' or any later one appears only in the list.
                        Case 2
660:                        sBatchComment3 = DllDXFileAccess.fkt_StrFilter(batchComment, sRecorderTextChars, True)
670:                        sBatchCMMTusername3 = DllDXFileAccess.fkt_StrFilter(batchUser, sRecorderTextChars, True)
680:                        sBatchCMMTTime3 = dtCommentTime.ToString
690:
                    End Select
700:
                Next
710:            dy_iErrStatus = DllGXFAGetBatchTextNum(lHandleLcal, batchTextNum)
720:            For i = 0 To batchTextNum - 1
730:                LLstLotData = New cls_ListBatchData
740:                dy_iErrStatus = DllGXFAGetBatchText(lHandleLcal, i, batchTitle, batchText)
750:                LLstLotData.lBatchLotNo = lBatchNo
760:                LLstLotData.lBatchLotNoDigit = lBatchDigit
770:                LLstLotData.sBatchName = sBatchName
780:                LLstLotData.lBatchCommentNo = 0
790:                LLstLotData.sbatchCoomentUser = ""
800:                LLstLotData.sBatchCommentDate = ""
810:                LLstLotData.sBatchCommentTime = ""
820:                LLstLotData.lBatchCommentTimeInSec = 0
830:                LLstLotData.lBatchCommentTimeInMSec = 0
840:                LLstLotData.sBatchComment = ""
850:                LLstLotData.lBatchTextNo = i + 1
860:                LLstLotData.sbatchText = DllDXFileAccess.fkt_StrFilter(batchText, sRecorderTextChars, True)
870:                LLstLotData.sBatchTextTitel = DllDXFileAccess.fkt_StrFilter(batchTitle, sRecorderTextChars, True)
880:                LLstLot.Add(LLstLotData)
890:                Select Case i
                        ' Texts at indexes 0 to 7 go to sBatchText1 to sBatchText8. Text titles
                        ' are stored only in the list rows, not in these outputs.
                        Case 0
                            sBatchText1 = DllDXFileAccess.fkt_StrFilter(batchText, sRecorderTextChars, True)
900:
                        Case 1
                            sBatchText2 = DllDXFileAccess.fkt_StrFilter(batchText, sRecorderTextChars, True)
910:
                        Case 2
                            sBatchText3 = DllDXFileAccess.fkt_StrFilter(batchText, sRecorderTextChars, True)
920:
                        Case 3
                            sBatchText4 = DllDXFileAccess.fkt_StrFilter(batchText, sRecorderTextChars, True)
930:
                        Case 4
                            sBatchText5 = DllDXFileAccess.fkt_StrFilter(batchText, sRecorderTextChars, True)
940:
                        Case 5
                            sBatchText6 = DllDXFileAccess.fkt_StrFilter(batchText, sRecorderTextChars, True)
950:
                        Case 6
                            sBatchText7 = DllDXFileAccess.fkt_StrFilter(batchText, sRecorderTextChars, True)
960:
                        Case 7
                            ' Index 7 is the last text with a numbered output, so a ninth text or
                            ' any later one is in the list only.
                            sBatchText8 = DllDXFileAccess.fkt_StrFilter(batchText, sRecorderTextChars, True)
970:
                    End Select
980:
                Next
990:
            End If
1010:
        Catch ex
1020:       Helptext.Append("Error line: " & Err.Erl).AppendLine()
1030:       Helptext.Append(ex.ToString).AppendLine()
1040:       clsLog.Eventlog(Helptext, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1050:
        Finally
1000:       If lhandle = 0 Then
                ' Only a handle opened by this method is closed, and a handle passed in stays open
                ' for the caller. Because this is in Finally, it also runs after a logged error.
                DllGXFACloseFile(lHandleLcal)
            End If
        End Try
1060:   Return LLstLot

    End Function

    ''' <summary>
    ''' Reads the settings of the channel at chIndex into ByRef outputs. iChannelNo is derived from
    ''' the channel name: the name filtered to the digits 0-9 is read with Val, and 1000 is added
    ''' for names starting CHA and 2000 for names starting CHC. Example: if filtering CHA012 leaves
    ''' 012, Val gives 12 and iChannelNo is 1012. A name with no digits gives Val of an empty
    ''' string, which is 0. lChannellinScl and lChannelyAxis both receive scaleFmt. If a sum exceeds
    ''' the Short range, CShort throws; the error is logged, and the outputs not yet assigned keep
    ''' the caller's values.
    ''' </summary>
    Friend Sub GXGetChDataInfo(ByVal lhandle As Integer, _
                               ByVal sFileName As String, _
                               ByVal chIndex As Integer, _
                               ByRef iChannelNo As Short, _
                               ByRef sChannelName As String, _
                               ByRef sChannelTag As String, _
                               ByRef sChannelUnit As String, _
                               ByRef lChannelType As Integer, _
                               ByRef lChannelDecPoint As Integer, _
                               ByRef lChannelColor As Integer, _
                               ByRef dChannelMin As Double, _
                               ByRef dChannelMax As Double, _
                               ByRef lChannelyAxis As Integer, _
                               ByRef lChannellinScl As Integer, _
                               ByRef lChannellogMin As Integer, _
                               ByRef lChannellogMax As Integer, _
                               ByRef lChannelDataType As Integer, _
                               Optional ByRef iCC1Set As Integer = 0, _
                               Optional ByRef sChannelTagComment As String = "")

        ' Starts the error log text with the method and file name, so a logged failure points back
        ' to its input.
        Dim Helptext As StringBuilder
        Dim lHandleLcal As Integer
        Dim ex As Exception
        ' Receive the channel's calibration mode and point count. Only the mode is used, to set
        ' iCC1Set.
        Dim lCalibMode, lCalibPointNum As Integer

10:     Helptext = New StringBuilder
20:     Helptext.Append("DLLGXFileAccessFkt.GXGetChDataInfo").AppendLine()
30:     Helptext.Append(sFileName).AppendLine()

40:     Try

50:
60:         lHandleLcal = lhandle
70:         If lhandle = 0 Then
                ' As in GXGetBatchInfo, a zero handle makes this method open sFileName itself.
                ' Right after this, tagNo, tagComment and unit, which are not declared here, are
                ' cleared, so a value left over from an earlier call is not filtered and returned
                ' if the channel read does not set them.
                dy_iErrStatus = DllGXFAOpenFile(sFileName, lHandleLcal)
            End If
80:         tagNo = ""
90:         tagComment = ""
100:        unit = ""
110:        dy_iErrStatus = DllGXFAGetChannelInfo(lHandleLcal, chIndex, chType, dataType, deciPos, _
                                                  scaleFmt, linearMin, linearMax, _
                                                  logMin, logMax, chColor, channelName, tagNo, tagComment, unit, low, high)
120:        lChannelType = chType
130:        lChannelDataType = dataType
140:        lChannelDecPoint = deciPos
150:        dChannelMin = linearMin
160:        dChannelMax = linearMax
170:        lChannelColor = chColor
180:        sChannelName = DllDXFileAccess.fkt_StrFilter(channelName, sRecorderTextChars, True)
190:        If sChannelName.StartsWith("CHA") Then
200:            iChannelNo = CShort(1000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
210:
            ElseIf sChannelName.StartsWith("CHC") Then
220:            iChannelNo = CShort(2000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
230:
            Else
240:            iChannelNo = CShort(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
250:
            End If
260:        sChannelTag = DllDXFileAccess.fkt_StrFilter(tagNo, sRecorderTextChars, True)
270:        sChannelTagComment = DllDXFileAccess.fkt_StrFilter(tagComment, sRecorderTextChars, True)
280:        sChannelUnit = DllDXFileAccess.fkt_StrFilter(unit, sRecorderTextChars, True)
290:        lChannellogMin = logMin
300:        lChannellogMax = logMax
310:        lChannellinScl = scaleFmt
320:        lChannelyAxis = scaleFmt
            ' 1 when the channel has a calibration correction (a mode other than Off).
325:        dy_iErrStatus = DllGXFAGetChannelCalibInfo(lHandleLcal, chIndex, lCalibMode, lCalibPointNum)
326:        iCC1Set = IIf(lCalibMode <> DLLGXFA_CALIBMODE_Off, 1, 0)
340:
        Catch ex
350:        Helptext.Append("Error line: " & Err.Erl).AppendLine()
360:        Helptext.Append(ex.ToString).AppendLine()
370:        clsLog.Eventlog(Helptext, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
380:
        Finally
330:        If lhandle = 0 Then
                ' Closes only the handle this method opened, and also runs after a logged error; a
                ' handle supplied by the caller is left open.
                DllGXFACloseFile(lHandleLcal)
            End If
        End Try

    End Sub

End Module
