' Reads the measured values, alarm states and timestamps of a GX data file through the
' DLLGXFileAccess functions into arrays the caller supplies. GXGetMeasData either reuses an open
' handle or opens the file itself. It then reads connection and common header info into shared
' DLLGXFileAccess fields and decides from the file type whether each row holds one value or a
' min/max pair. It walks the requested channel columns, scaling raw values by their decimal-point
' count, and then builds date and time strings per row from the start time plus the scan interval.
' Exceptions are passed to clsLog.Eventlog instead of being raised.
Imports System.Text

Partial Module DLLGXFileAccessFkt

    ''' <summary>
    ''' The caller sizes every array. sChIndex from element 1 lists channel indices in the file, and
    ''' reading stops at the first Nothing or -1 entry. dDatamin, dDatamax and sDataAlarmStatus need
    ''' rows 0 to iValidNum and one column per channel, and the four time arrays need iValidNum
    ''' entries. bEventFile is ByRef so the caller learns the layout chosen from the file type; for
    ''' any other type the passed or default value stays.
    ''' </summary>
    Friend Sub GXGetMeasData(ByVal lhandle As Integer, ByVal sFileName As String, ByRef sChIndex() As String, _
    ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, _
    ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
    ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, _
    ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, Optional ByRef bEventFile As Boolean = True)
10:     Dim subName As New StringBuilder
        ' Handle for every DLL call below: the caller's lhandle when nonzero, otherwise the one
        ' DllGXFAOpenFile returns, which this method closes after the Try block.
        Dim iFHandle As Integer
        Dim byteValue() As Byte
        Dim datetimeValue As DateTime
        Dim MXDatenString As String
        ' Whole seconds of the first sample, taken from the low part of
        ' DLLGXFileAccess.startTimeSec; startTimeMsec gets its millisecond part from iStartMsec.
        Dim startTimeSec As Long
        Dim startTimeMsec As Long
        ' After the header read this holds the file's scan interval and is added directly to the
        ' combined millisecond timestamps in lTimeSecMsec, so each row lies one interval after the
        ' previous one.
        Dim scanInterval As Long
        Dim iCurriTimeMsec As Long
        ' Seconds and milliseconds of the row being formatted, split back out of lTimeSecMsec
        ' before each DisplayTimeMX call.
        Dim iCurriTimeSec As Long
        Dim sTimeEasy0Str As String
        ' Raw values returned per channel. In an event file index i is row i; in a display file
        ' indices 2i and 2i+1 are the minimum and maximum of row i. Short and long values are
        ' divided by 10 ^ iDecPoint, so raw 1234 with 2 decimals becomes 12.34, while Bool values
        ' are stored as 0 or 1 unscaled.
        Dim bdata As Array, ldata As Array, sdata As Array
        ' First the dDatamin/dDatamax column of the current channel, whose row 0 receives Val of
        ' the channel index after its data rows are filled, then reused as the row index of the
        ' time arrays.
        Dim blockIdx As Integer
        ' Highest column tried is UBound(sChIndex) - 1, so an array declared to 5 gives columns 1
        ' to 4 and its last element is never read as a channel.
        Dim lLastChannel As Short
        Dim lStatusData() As Integer
        Dim lAlarmData() As Integer
        ' totalNum equals iValidNum and is the count passed to every Get*DataEx call; iMinCount is
        ' the even offset 2 * iRowIdx of a min/max pair.
        Dim iRowIdx As Integer, iMinCount As Integer, totalNum As Integer
        Dim iEventData() As Short
        Dim iStartMsec As Integer
        ' Status value per row of the current channel, overwritten by each channel in turn.
        Dim events() As Integer
        ' Timestamp per row in milliseconds, written as the seconds followed by three millisecond
        ' digits. For example, 1000 s and 5 ms give 1000005, and adding an interval of 500 gives
        ' 1000505, which splits back into 1000 s and 505 ms. The time arrays are 0-based, so time
        ' entry k belongs to data row k + 1 of dDatamin.
        Dim lTimeSecMsec() As Long
        Dim lTimeInSec() As Long
        ' Alarm and status arrays are read with the same stride as the data: index i in an event
        ' file and 2 * i in a display file, so only the first entry of each pair is kept.
        Dim alarmdata As Array
        Dim statusdata As Array

20:     subName.Append("DLLGXFileAccessFkt.GXGetMeasData").AppendLine()
30:     subName.Append(sFileName).AppendLine()
40:     iFHandle = 0
        ' Anything thrown inside jumps to the Catch, which logs the method name, file name and
        ' exception. This includes a non-numeric sTimeMsec(0) or sTime(0) at the start or an
        ' output array that is too short. Arrays filled before the failure keep their values.
        Try
70:         sTimeEasy0Str = ""
90:         sTimeEasy0Str = sTimeEasy(0)
100:        scanInterval = CLng(sTimeMsec(0).Replace(mod_globalvariable.gl_sDecSeparator, ""))
110:        iCurriTimeMsec = CLng(sTime(0))
120:        blockIdx = 9
130:        iRowIdx = 9
140:        MXDatenString = ""
            'Open File
440:        iFHandle = lhandle
450:        If lhandle = 0 Then
                ' Opened here only when no handle was given; the matching close below runs under
                ' the same lhandle = 0 test.
                dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFHandle)
            End If
            ' Get Interval of measurement
190:        startTimeSec = 0
200:        startTimeMsec = 0

220:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetConnectInfo(iFHandle, _
                                        DLLGXFileAccess.fileSerial, _
                                        DLLGXFileAccess.fileType, _
                                        DLLGXFileAccess.guid(0), _
                                        DLLGXFileAccess.fileguid(0), _
                                        DLLGXFileAccess.hardwareID, _
                                        DLLGXFileAccess.timeChangeFlag, _
                                        DLLGXFileAccess.startSerial, _
                                        DLLGXFileAccess.endSerial, _
                                        DLLGXFileAccess.startTimeSec, _
                                        iStartMsec, _
                                        DLLGXFileAccess.endTimeSec, _
                                        DLLGXFileAccess.endTimeMsec, _
                                        DLLGXFileAccess.startFactor, _
                                        DLLGXFileAccess.endFactor)
            ' Fills the scan interval and data count read below.
225:        dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(iFHandle, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)

230:        Select Case DLLGXFileAccess.fileType
                ' Display files store a min/max pair per row, so the channel loop reads two raw
                ' entries per row.
                Case DLLGXFA_FTYPE_Display
                    bEventFile = False
                ' Event files store one value per row, which is copied into both dDatamin and
                ' dDatamax.
                Case DLLGXFA_FTYPE_Event
                    bEventFile = True
            End Select

260:        scanInterval = DLLGXFileAccess.scanInterval

            ' split Timevalues into MXSec and MXMsec
270:        startTimeSec = DLLGXFileAccess.startTimeSec.low
280:        startTimeMsec = iStartMsec

            ' Get maximal interval which could be considered
290:        lLastChannel = CShort(UBound(sChIndex) - 1)
300:        totalNum = iValidNum

320:        ReDim lAlarmData(totalNum)
340:        ReDim lStatusData(totalNum)
360:        ReDim iEventData(totalNum)
370:        ReDim lTimeSecMsec(iValidNum)
380:        ReDim lTimeInSec(iValidNum)
390:        ReDim lTimeSecMsec(totalNum)
400:        ReDim lTimeInSec(totalNum)

420:        ReDim byteValue(totalNum)
430:        ReDim events(totalNum)

            ' Get each measurement channel data and fill in to the table
500:        For blockIdx = 1 To lLastChannel

510:            If IsNothing(sChIndex(blockIdx)) OrElse CDbl(sChIndex(blockIdx)) = -1 Then
520:                Exit For
                End If

540:            DLLGXFileAccess.chIdxInFile = CInt(sChIndex(blockIdx))
550:            If bEventFile Then

560:                If lChannelDataType(blockIdx) = DLLGXFA_DATATYPE_Bool Then
570:                    bdata = DllGXFAGetBoolDataEx(iFHandle, DLLGXFileAccess.chIdxInFile, 0, totalNum, DLLGXFileAccess.realNum, bEventFile)
580:                    For iRowIdx = 0 To iValidNum - 1
590:                        dDatamin(iRowIdx + 1, blockIdx) = Convert.ToInt32(bdata.GetValue(iRowIdx))
600:                        dDatamax(iRowIdx + 1, blockIdx) = dDatamin(iRowIdx + 1, blockIdx)
                        Next
                    ElseIf lChannelDataType(blockIdx) = DLLGXFA_DATATYPE_Short Then
630:                    sdata = DllGXFAGetShortDataEx(iFHandle, DLLGXFileAccess.chIdxInFile, 0, totalNum, DLLGXFileAccess.realNum, bEventFile)
640:                    For iRowIdx = 0 To iValidNum - 1
650:                        dDatamin(iRowIdx + 1, blockIdx) = Convert.ToInt32(sdata.GetValue(iRowIdx)) / (10 ^ iDecPoint(blockIdx))
660:                        dDatamax(iRowIdx + 1, blockIdx) = dDatamin(iRowIdx + 1, blockIdx)
                        Next
                    Else
690:                    ldata = DllGXFAGetLongDataEx(iFHandle, DLLGXFileAccess.chIdxInFile, 0, totalNum, DLLGXFileAccess.realNum, bEventFile)
700:                    For iRowIdx = 0 To iValidNum - 1
710:                        dDatamin(iRowIdx + 1, blockIdx) = Convert.ToInt32(ldata.GetValue(iRowIdx)) / (10 ^ iDecPoint(blockIdx))
720:                        dDatamax(iRowIdx + 1, blockIdx) = dDatamin(iRowIdx + 1, blockIdx)
                        Next
                    End If
                Else

760:                iMinCount = 0
770:                If lChannelDataType(blockIdx) = DLLGXFA_DATATYPE_Bool Then
780:                    bdata = DllGXFAGetBoolDataEx(iFHandle, DLLGXFileAccess.chIdxInFile, 0, totalNum, DLLGXFileAccess.realNum, bEventFile)
790:                    For iRowIdx = 0 To iValidNum - 1
800:                        iMinCount = iRowIdx * 2
810:                        dDatamin(iRowIdx + 1, blockIdx) = Convert.ToInt32(bdata.GetValue(iMinCount))
820:                        dDatamax(iRowIdx + 1, blockIdx) = Convert.ToInt32(bdata.GetValue(iMinCount + 1))
                        Next
                    ElseIf lChannelDataType(blockIdx) = DLLGXFA_DATATYPE_Short Then
850:                    sdata = DllGXFAGetShortDataEx(iFHandle, DLLGXFileAccess.chIdxInFile, 0, totalNum, DLLGXFileAccess.realNum, bEventFile)
860:                    For iRowIdx = 0 To iValidNum - 1
870:                        iMinCount = iRowIdx * 2
880:                        dDatamin(iRowIdx + 1, blockIdx) = Convert.ToInt32(sdata.GetValue(iMinCount)) / (10 ^ iDecPoint(blockIdx))
890:                        dDatamax(iRowIdx + 1, blockIdx) = Convert.ToInt32(sdata.GetValue(iMinCount + 1)) / (10 ^ iDecPoint(blockIdx))
                        Next
                    Else
920:                    ldata = DllGXFAGetLongDataEx(iFHandle, DLLGXFileAccess.chIdxInFile, 0, totalNum, DLLGXFileAccess.realNum, bEventFile)
930:                    For iRowIdx = 0 To iValidNum - 1
940:                        iMinCount = iRowIdx * 2
950:                        dDatamin(iRowIdx + 1, blockIdx) = Convert.ToInt32(ldata.GetValue(iMinCount)) / (10 ^ iDecPoint(blockIdx))
960:                        dDatamax(iRowIdx + 1, blockIdx) = Convert.ToInt32(ldata.GetValue(iMinCount + 1)) / (10 ^ iDecPoint(blockIdx))
                        Next
                    End If

                End If

1010:           alarmdata = DllGXFAGetAlarmDataEx(iFHandle, DLLGXFileAccess.chIdxInFile, 0, totalNum, DLLGXFileAccess.realNum, bEventFile)
1020:           For iRowIdx = 0 To iValidNum - 1
1030:               sDataAlarmStatus(iRowIdx + 1, blockIdx) = Convert.ToString(alarmdata.GetValue(If(bEventFile, iRowIdx, iRowIdx * 2)))
                Next

1060:           statusdata = DllGXFAGetStatusEx(iFHandle, DLLGXFileAccess.chIdxInFile, 0, totalNum, DLLGXFileAccess.realNum, bEventFile)

1070:           For iRowIdx = 0 To iValidNum - 1
1080:               events(iRowIdx) = Convert.ToInt32(statusdata.GetValue(If(bEventFile, iRowIdx, iRowIdx * 2)))
                Next

1100:           dDatamin(0, blockIdx) = Val(sChIndex(blockIdx))
1110:           dDatamax(0, blockIdx) = Val(sChIndex(blockIdx))
            Next

1180:       lTimeSecMsec(0) = CLng(startTimeSec.ToString & startTimeMsec.ToString("000"))

1200:       iCurriTimeSec = startTimeSec
1210:       iCurriTimeMsec = startTimeMsec

1220:       datetimeValue = DllMXFileAccess.DisplayTimeMX(CInt(iCurriTimeSec), CInt(iCurriTimeMsec), "", "", "", "", "")

1230:       sDate(0) = datetimeValue.ToShortDateString
1240:       sTimeEasy(0) = datetimeValue.ToLongTimeString

1250:       sTimeMsec(0) = iCurriTimeMsec.ToString("000")

1260:       sTime(0) = sTimeEasy(0) & "." & sTimeMsec(0)

            ' count up from first calculated value and set the Milliseconds to successive values
1270:       For blockIdx = 1 To iValidNum - 1
1280:           lTimeSecMsec(blockIdx) = lTimeSecMsec(blockIdx - 1) + scanInterval
1290:           iCurriTimeSec = CLng(Left(lTimeSecMsec(blockIdx).ToString, lTimeSecMsec(blockIdx).ToString.Length - 3))
1300:           iCurriTimeMsec = CLng(Right(lTimeSecMsec(blockIdx).ToString, 3))
1310:           datetimeValue = DllMXFileAccess.DisplayTimeMX(CInt(iCurriTimeSec), CInt(iCurriTimeMsec), "", "", "", "", "")

1320:           sDate(blockIdx) = datetimeValue.ToShortDateString
1330:           sTimeEasy(blockIdx) = datetimeValue.ToLongTimeString
1340:           sTimeMsec(blockIdx) = iCurriTimeMsec.ToString("000")

1350:           sTime(blockIdx) = sTimeEasy(blockIdx).ToString & "." & iCurriTimeMsec.ToString("000")

            Next

        Catch ex As Exception
1390:       subName.Append("Error line: " & Err.Erl).AppendLine()
1400:       subName.Append(ex.ToString).AppendLine()
1410:       mod_globalvariable.clsLog.Eventlog(subName, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try

        ' Already exist file handle -> need not close it
1430:   If lhandle = 0 Then
            ' Runs even after a logged error, because the Catch does not leave the method; a
            ' handle owned by the caller stays open.
            DLLGXFileAccess.DllGXFACloseFile(iFHandle)
        End If

    End Sub


End Module
