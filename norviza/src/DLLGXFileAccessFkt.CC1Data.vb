' Reads per-channel calibration points from a file through DLLGXFileAccess and returns them as a
' list of cls_ListCC1Data entries. GXGetCC1Data opens the file when no handle is passed, then
' reads file, header and channel-count information into shared DLLGXFileAccess fields, which each
' call overwrites and the following lines read at once. It then picks channels into parallel
' arrays: all measurement channels when no filter is given, otherwise the channels whose derived
' number is, or is not, listed. A second pass asks each picked channel for its calibration points
' and adds one entry per point. Any exception is logged together with the last line label reached,
' and whatever list was built so far is returned.
Imports System.Text

Partial Module DLLGXFileAccessFkt

    ''' <summary>
    ''' The result holds one entry for each calibration point of each picked channel, in pick order.
    ''' SETCount is the zero-based point index, and the raw measured and true values are scaled with
    ''' that channel's decimal position. Include and exclude entries are compared as text with the
    ''' derived channel number, so they must look like "1003", not like a channel name. Because the
    ''' Try ends before the return, a failure yields the entries added up to that point, or an empty
    ''' list.
    ''' </summary>
    Public Function GXGetCC1Data(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)
        ' This is the zero-based index given to the DLL. The filtered loops count i from 1 and
        ' subtract 1, so both kinds of loop send the same indices.
        Dim iChIndexInFile As Integer
        ' The list is created before the Try so that it exists even when an error is caught. It is
        ' cleared again just before the calibration pass.
        Dim lListCC1Data As List(Of cls_ListCC1Data)
        ' A new object is created for every calibration point, so entries never share an instance.
        Dim objListCC1Data As cls_ListCC1Data
        ' The function name and file name go in first; the error text and Err.Erl are added only
        ' in the Catch, and that gives the numeric label of the last labelled line that ran.
        Dim strb As StringBuilder
        ' With no filter lists only the first iMeasNum indices are scanned; with a list all
        ' iMeasNum + iMathNum + iCommNum indices are. iCommNum is clamped so a negative count
        ' adds nothing.
        Dim i, j, k, iMeasNum, iMathNum, m, iCommNum, Channel, iChCalibCount, iSetCalibCount As Integer
        Dim bEventFile As Boolean
        ' The derived channel numbers, built only by ReDim Preserve in the selection loops. Entry
        ' i belongs to sSelectChannelNo(i) and iDecimalPlace(i), and the calibration pass copies
        ' it into ChannelNo.
        Dim iChannelNo() As Integer
        Dim iStartTime_T, iStartMsec_T, dif_T As Long
        ' First holds the include list. When an exclude list is also given, it is reused for that
        ' list. The exclude pass runs last and restarts k at -1, so it rewrites the arrays from
        ' index 0.
        Dim list_Inc As List(Of String)
        ' Both are filled once per picked channel by DllGXFAGetChannelCalibInfo. iCalibCount
        ' bounds the inner loop, so a count of 0 adds no entries for that channel.
        Dim iCalibCount, iCalibMode As Integer
        ' These are the raw integers for point j, as returned by DllGXFAGetChannelCalibValue. They
        ' are passed to AddDecimal together with the channel's decimal position.
        Dim lCalibValue, lMeasuredValue As Integer
        ' Holds the file index of each picked channel as text; for example, index 5 is stored as
        ' "5" and Val turns it back into 5 in the calibration pass. Its Length sets m, the number
        ' of channels that pass handles.
        Dim sSelectChannelNo() As String
        ' The handle used for every DLL call. CInt on a Long outside the Integer range raises
        ' OverflowException inside the Try, so it is logged and the list comes back empty.
        Dim iHandle As Integer
        ' This stores deciPos for each picked channel and is used for both values of every point
        ' of that channel.
        Dim iDecimalPlace() As Integer
        ' iDataType stores dataType and iChannelType chType, both indexed by the same k as
        ' iChannelNo.
        Dim iDataType(), iChannelType() As Integer
        Dim dbChCalibValue(), dbChCalibMeasured() As Object
        ' The raw name is first filtered with sRecorderTextChars. The prefix then sets the channel
        ' number as an offset plus the number that the digit filter yields: a filtered value of 3
        ' gives 1003 after "CHA", 2003 after "CHC", and 3 otherwise.
        Dim sChannelName As String
        Dim lStartTimeMsec As Integer

10:
20:     lListCC1Data = New List(Of cls_ListCC1Data)

30:
40:
50:
60:     strb = New StringBuilder()
70:     strb.Append("DLLGXFileAccessFkt.DXADVGetCC1Data").AppendLine()
80:     strb.Append(sFileName).AppendLine()

90:     i = 0
100:    j = 0
110:    k = 0

120:
130:    Try
140:        iHandle = CInt(lhandle)

            'Only Open file one time. Call by DxConvert, gmSet, [...] avoid Reset frmMDIMain.ProgressBar  to 0%!
150:        If lhandle = 0 Then
                ' With a handle of 0 the function opens the file itself and closes it at the end.
                ' A nonzero handle is used as given, and the file stays open for the caller.
                dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iHandle)
            End If

160:
170:
180:
190:        dif_T = 0
200:        iStartTime_T = 0
210:        iStartMsec_T = 0
220:        bEventFile = False
230:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetConnectInfo(iHandle, DLLGXFileAccess.fileSerial, DLLGXFileAccess.fileType, DLLGXFileAccess.guid(0), DLLGXFileAccess.fileguid(0),
                                                               DLLGXFileAccess.hardwareID, DLLGXFileAccess.timeChangeFlag, DLLGXFileAccess.startSerial, DLLGXFileAccess.endSerial, DLLGXFileAccess.startTimeSec, lStartTimeMsec, DLLGXFileAccess.endTimeSec,
                                                               DLLGXFileAccess.endTimeMsec, DLLGXFileAccess.startFactor, DLLGXFileAccess.endFactor)

            '******"gxdfl" unp -i [Dateiname]      Anzeige der Datei-Informationen
            'Z.B.:
            'FileName: Test .gxd
            'File Infomation
            'File Serial :                0/     0x00000000
            'Start Serial:                0/     0x00000000
            'End Serial  :           447079/     0x0006D327
            'File Type   : Log Data File(.gxd)
            '               (collect data of log recording)
            'File GUID   : {5dd4ba31-1163-4f8f-9efe-8a9a84899c21}
            'Start Time  : 2007/1/14(sun) 13:48:22.234   [1168803927]
            'End Time    : 2007/2/6(tue) 10:37:28.468    [1170728864]
            'Start Factor: 349.14596 %
            'End Factor  : 83.19288 %
240:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(iHandle, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval,
                                                                 DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx,
                                                                 DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)

250:        Select Case DLLGXFileAccess.fileType
                ' Any other fileType leaves bEventFile at False.
                Case DLLGXFA_FTYPE_Display
                    bEventFile = False
260:
                Case DLLGXFA_FTYPE_Event
                    bEventFile = True
270:
            End Select

280:        dif_T = DLLGXFileAccess.scanInterval
290:        iStartTime_T = DLLGXFileAccess.startTimeSec.low
300:        iStartMsec_T = lStartTimeMsec

310:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelNumInfo(iHandle, DLLGXFileAccess.measNum, DLLGXFileAccess.mathNum, DLLGXFileAccess.commNum)

320:        iMeasNum = DLLGXFileAccess.measNum
330:        iMathNum = DLLGXFileAccess.mathNum
340:        iCommNum = CInt(IIf(DLLGXFileAccess.commNum >= 0, DLLGXFileAccess.commNum, 0))

350:        iSetCalibCount = DLLGXFileAccess.dataNum
360:        iChCalibCount = DLLGXFileAccess.measNum + DLLGXFileAccess.mathNum + DLLGXFileAccess.commNum

370:        sSelectChannelNo = New String(0) {}
380:        iDecimalPlace = New Integer(0) {}
390:        iDataType = New Integer(0) {}
400:        iChannelType = New Integer(0) {}
410:        dbChCalibMeasured = New Object(0) {}
420:        dbChCalibValue = New Object(0) {}

430:
440:
450:        k = -1
460:
470:
480:        If IsNothing(sIncludeChannel) And IsNothing(sExcludeChannel) Then
490:            For i = 0 To iMeasNum - 1
500:                iChIndexInFile = i
510:                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iHandle, iChIndexInFile, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos,
                                                                          DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor,
                                                                          DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)
520:                sChannelName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sRecorderTextChars, True)

530:                If sChannelName.StartsWith("CHA") Then
540:                    Channel = CInt(1000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
550:
                    ElseIf sChannelName.StartsWith("CHC") Then
560:                    Channel = CInt(2000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
570:
                    Else
580:                    Channel = CInt(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
590:
                    End If

600:                k = k + 1

610:                ReDim Preserve sSelectChannelNo(k)
620:                ReDim Preserve iDecimalPlace(k)
630:                ReDim Preserve iDataType(k)

640:                ReDim Preserve iChannelNo(k)
650:                iChannelNo(k) = Channel

660:                sSelectChannelNo(k) = CStr(iChIndexInFile)

670:                iDataType(k) = DLLGXFileAccess.dataType
680:                iDecimalPlace(k) = DLLGXFileAccess.deciPos

690:                ReDim Preserve iChannelType(k)
700:                iChannelType(k) = DLLGXFileAccess.chType

710:                ReDim Preserve dbChCalibMeasured(k)
720:                ReDim Preserve dbChCalibValue(k)

730:
                Next i
740:
            End If
            'include
750:        If Not IsNothing(sIncludeChannel) Then
760:            k = -1

770:            list_Inc = clsConvert.ConvArray2ListObject(sIncludeChannel)
780:            For i = 1 To iMeasNum + iMathNum + iCommNum
790:                iChIndexInFile = i - 1
800:                dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iHandle, iChIndexInFile, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos,
                                                                          DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor,
                                                                          DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)
810:                sChannelName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sRecorderTextChars, True)

820:                If sChannelName.StartsWith("CHA") Then
830:                    Channel = CInt(1000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
840:
                    ElseIf sChannelName.StartsWith("CHC") Then
850:                    Channel = CInt(2000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
860:
                    Else
870:                    Channel = CInt(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
880:
                    End If

890:                If list_Inc.Contains(Channel.ToString()) Then
900:                    k = k + 1
910:                    ReDim Preserve sSelectChannelNo(k)
920:                    ReDim Preserve iDecimalPlace(k)
930:                    ReDim Preserve iDataType(k)

940:                    ReDim Preserve iChannelNo(k)
950:                    iChannelNo(k) = Channel

960:                    sSelectChannelNo(k) = CStr(iChIndexInFile)
970:                    iDataType(k) = DLLGXFileAccess.dataType
980:                    iDecimalPlace(k) = DLLGXFileAccess.deciPos
990:                    ReDim Preserve iChannelType(k)
1000:                   iChannelType(k) = DLLGXFileAccess.chType
1010:
                    End If
1020:
                Next i
1030:
            End If
            'exclude
1040:       If Not IsNothing(sExcludeChannel) Then
1050:           k = -1

1060:           list_Inc = clsConvert.ConvArray2ListObject(sExcludeChannel)
1070:           For i = 1 To iMeasNum + iMathNum + iCommNum
1080:               iChIndexInFile = i - 1
1090:               dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iHandle, iChIndexInFile, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos,
                                                                          DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor,
                                                                          DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)
1100:               sChannelName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sRecorderTextChars, True)
1110:               If sChannelName.StartsWith("CHA") Then
1120:                   Channel = CInt(1000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
1130:
                    ElseIf sChannelName.StartsWith("CHC") Then
1140:                   Channel = CInt(2000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
1150:
                    Else
1160:                   Channel = CInt(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
1170:
                    End If

1180:               If Not list_Inc.Contains(Channel.ToString()) Then
1190:                   k = k + 1
1200:                   ReDim Preserve sSelectChannelNo(k)
1210:                   ReDim Preserve iDecimalPlace(k)
1220:                   ReDim Preserve iDataType(k)

1230:                   ReDim Preserve iChannelNo(k)
1240:                   iChannelNo(k) = Channel

1250:                   sSelectChannelNo(k) = CStr(iChIndexInFile)
1260:                   iDataType(k) = DLLGXFileAccess.dataType
1270:                   iDecimalPlace(k) = DLLGXFileAccess.deciPos
1280:                   ReDim Preserve iChannelType(k)
1290:                   iChannelType(k) = DLLGXFileAccess.chType
1300:
                    End If
1310:
                Next i
1320:
            End If

1330:       lListCC1Data.Clear()

1340:       m = sSelectChannelNo.Length

            ' Messwerte (Measured/MathCH) aus Datei lesen
1350:
1360:
1370:       For i = 0 To m - 1
1380:           DLLGXFileAccess.chIdxInFile = CInt(Val(sSelectChannelNo(i)))
1390:           DLLGXFileAccess.DllGXFAGetChannelCalibInfo(iHandle, DLLGXFileAccess.chIdxInFile, iCalibMode, iCalibCount)
1400:           For j = 0 To iCalibCount - 1
1410:               objListCC1Data = New cls_ListCC1Data

1420:               DLLGXFileAccess.DllGXFAGetChannelCalibValue(iHandle, DLLGXFileAccess.chIdxInFile, j, lCalibValue, lMeasuredValue)

1430:               objListCC1Data.ChannelNo = iChannelNo(i)
1440:               objListCC1Data.SETCount = j
1450:               objListCC1Data.MeasuredValue = AddDecimal(lMeasuredValue, iDecimalPlace(i))

1460:               objListCC1Data.TrueValue = AddDecimal(lCalibValue, iDecimalPlace(i))
1470:               lListCC1Data.Add(objListCC1Data)
1480:
                Next
1490:
            Next
1500:
        Catch ex As Exception
1510:       strb.Append("Error line: " & Err.Erl).AppendLine()
1520:       strb.Append(ex.ToString).AppendLine()
1530:       clsLog.Eventlog(strb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)

1540:
        End Try

1550:   If lhandle = 0 Then DLLGXFileAccess.DllGXFACloseFile(iHandle)

1560:   GXGetCC1Data = lListCC1Data
    End Function
End Module
