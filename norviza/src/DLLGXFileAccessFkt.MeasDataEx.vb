' Reads every sample of the selected channels from a GX recorder file through the DLLGXFileAccess
' calls and returns them as one flat list of cls_ListMeasurementValues, grouped channel by
' channel. When no handle is passed, the function opens the file itself and closes it at the end.
' It reads connection, common and channel-count info into shared DLLGXFileAccess fields, then
' builds parallel per-channel arrays (file index, channel number, data type, decimal places,
' channel type) filtered by the optional include or exclude lists. Sample timestamps are computed
' once from the start time and scan interval and also handed back through the ByRef date and time
' arrays. For each selected channel the typed value reader, the alarm reader and the status reader
' fill per-sample buffers, which are merged with the event list and, in demo mode, partly masked
' with "DEMO"; any exception is logged with the last progress marker.
Imports System.Text

Partial Module DLLGXFileAccessFkt
    
    ''' <summary>
    ''' Read GX Measurement values and returns a list 
    ''' of measurement values
    ''' </summary>
    ''' <param name="lhandle">File handle if file is already opened, otherwhise 0</param>
    ''' <param name="sFileName">File path and name to read</param>
    ''' <param name="sDate">String array of date</param>
    ''' <param name="sTime">String array of time</param>
    ''' <param name="sTimeEasy">String array of time in N6</param>
    ''' <param name="sTimeMsec">String array of time in N7</param>
    ''' <param name="sIncludeChannel">Optional string array with channel index (1=A2, 2=A6,....)to be included</param>
    ''' <param name="sExcludeChannel">Optional string array with channel index (1=A2, 2=A6,....)to be excluded</param>
    ''' <returns>list of measurement values</returns>
    ''' <remarks>Don't use this function to read a file with value min and max! 
    ''' Use GXGetMeasDataMinMaxEx for this reduction of datasets.</remarks>
    Friend Function GXGetMeasDataEx(ByVal lhandle As Integer, ByVal sFileName As String _
                                    , ByRef sDate() As String _
                                    , ByRef sTime() As String _
                                    , ByRef sTimeEasy() As String _
                                    , ByRef sTimeMsec() As String _
                                    , Optional ByRef sIncludeChannel As String() = Nothing _
                                    , Optional ByRef sExcludeChannel As String() = Nothing _
                                    , Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        ' ** Data type and device type passed as parameter are ignored.
        ' ** Instead they are obtained from the GX file.
        ' ** Connect to the file.

        Dim iChanIdx As Integer
        ' Receives one entry per selected channel per sample, added channel by channel, so a full
        ' read holds channel count times iDataNum entries.
        Dim lReturn As List(Of cls_ListMeasurementValues)
        Dim lItem As cls_ListMeasurementValues
        ' Collects the function name, file name and, on failure, the diagnostic values; it is only
        ' written to the event log from the Catch block.
        Dim sLogMessage As StringBuilder

        Dim iDataNum As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        ' Per-sample alarm codes for the channel being processed; the array is reused and
        ' overwritten for each channel.
        Dim iAlarmStatus() As Byte
        Dim dtst As DateTime
        Dim sDeviceStartTimeMSec As String
        ' dValueMin and dValueMax, with their string forms below, are per-sample buffers shared by
        ' all channels; each channel pass overwrites them before its entries are built.
        Dim dValueMin As Double()
        Dim dValueMax As Double()
        Dim sValueMax As String()
        Dim sValueMin As String()
        Dim EvList As List(Of cls_ListEvents)
        Dim EvItem As cls_ListEvents
        Dim icount As Integer
        ' iChannelNo, iDataType, iDecPoint, iGxType and sChanIdxInFile are parallel arrays indexed
        ' by selection position, not by file channel index.
        Dim iChannelNo As Integer() = Nothing
        ' Holds the file's scan interval, which the timestamp loop adds to a combined
        ' seconds-and-milliseconds value.
        Dim iSamplingClock As Long
        Dim lSec As Long
        Dim lMSecStep As Long
        Dim iMSec As Long
        Dim iSec As Long
        Dim ChanList As List(Of String)
        Dim sDeviceName As String
        Dim aBoolData, aShortData, aLongData As Array
        Dim lChannelNo As Integer
        Dim iDecPoint() As Integer
        Dim iChanCount As Integer
        Dim iDataType() As Integer
        Dim iGxType() As Integer
        Dim iCommNum As Integer
        Dim iMathNum As Integer
        Dim iAnzahl As Integer
        Dim iEndDataIdx As Integer
        Dim SaveDeciPosint() As Object
        Dim SaveSstr() As Object
        Dim sChannelName As String
        ' Zero-based file channel indexes kept as text and turned back into numbers with Val when
        ' each channel is read.
        Dim sChanIdxInFile() As String
        Dim sDateTime() As String
        Dim iStartMsec As Integer
        Dim iStatus() As Integer
        Dim lTimeInSec As Long()
        Dim lTimeInMSec As Long()
        ' Holds seconds and milliseconds packed as one number, seconds times 1000 plus
        ' milliseconds, so adding the interval carries into the seconds part.
        Dim lTimeInSecMsec As Long()
        Dim aAlarmData As Array
        Dim aStatusData As Array
        Dim ex As Exception

        ' i1 is a progress marker updated before each step; its only use is in the error log,
        ' where it shows the last step reached.
        Dim i1 As Integer = 10

        sLogMessage = New StringBuilder
        i1 = 20
        sLogMessage.Append("DLLGXFileAccessFkt.GXGetMeasDataEx").AppendLine()
        i1 = 30
        sLogMessage.Append(sFileName).AppendLine()
        i1 = 40
        Dim bEventFile As Boolean
        ' Set to the caller's handle, or to the handle from DllGXFAOpenFile when lhandle is 0;
        ' every later DLL call uses it.
        Dim iFileHandle As Integer = 0
        i1 = 50
        i1 = 60
        lReturn = New List(Of cls_ListMeasurementValues)
        i1 = 70
        lItem = New cls_ListMeasurementValues
        i1 = 80
        i = 0
        i1 = 90
        j = 0
        i1 = 100
        k = 0
        i1 = 110
        i1 = 120
        Try
            i1 = 130
            ' A non-zero lhandle means the caller owns the open file, and it is then neither
            ' reopened nor closed here.
            iFileHandle = lhandle
            i1 = 140
            ' Open file if not already open
            If lhandle = 0 Then
                dy_iErrStatus = DLLGXFileAccess.DllGXFAOpenFile(sFileName, iFileHandle)
            End If
            i1 = 150

            i1 = 170

            i1 = 180
            i1 = 190
            iSamplingClock = 0
            i1 = 200
            lSec = 0
            i1 = 210
            lMSecStep = 0
            i1 = 220
            ' bEventFile follows the file type, not demo mode. It is True only for an event file and
            ' is passed to every data reader; masking of values and events is controlled by
            ' bDemoVersion instead.
            bEventFile = False

            i1 = 240

            ' The call leaves its results in shared DLLGXFileAccess fields; startTimeSec and
            ' startSerial are read from there later, while the start milliseconds come back in the
            ' local iStartMsec.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetConnectInfo(iFileHandle, DLLGXFileAccess.fileSerial, DLLGXFileAccess.fileType, DLLGXFileAccess.guid(0), DLLGXFileAccess.fileguid(0), DLLGXFileAccess.hardwareID, DLLGXFileAccess.timeChangeFlag, DLLGXFileAccess.startSerial, DLLGXFileAccess.endSerial, DLLGXFileAccess.startTimeSec, iStartMsec, DLLGXFileAccess.endTimeSec, DLLGXFileAccess.endTimeMsec, DLLGXFileAccess.startFactor, DLLGXFileAccess.endFactor)
            i1 = 250
            ' Supplies dataNum (number of samples) and scanInterval through the shared fields,
            ' which size every per-sample array and drive the timestamps.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetCommonInfo(iFileHandle, DLLGXFileAccess.modeCode, DLLGXFileAccess.fileHeader, DLLGXFileAccess.dataNum, DLLGXFileAccess.scanInterval, DLLGXFileAccess.dstFlag, DLLGXFileAccess.gxTimeZone, DLLGXFileAccess.logDigit, DLLGXFileAccess.crcStatus, DLLGXFileAccess.trigIdx, DLLGXFileAccess.trigTimeSec, DLLGXFileAccess.trigTimeMsec)

            i1 = 260
            ' Any file type other than an event file keeps bEventFile False, so its readers are
            ' indexed as min/max pairs.
            Select Case DLLGXFileAccess.fileType
                Case DLLGXFA_FTYPE_Display
                    bEventFile = False
                    i1 = 270
                Case DLLGXFA_FTYPE_Event
                    bEventFile = True
                    i1 = 280
            End Select
            i1 = 290
            iSamplingClock = DLLGXFileAccess.scanInterval

            ' contains start date and time of measurement
            i1 = 300
            ' Only the low part of the start time is used as the starting seconds.
            lSec = DLLGXFileAccess.startTimeSec.low
            i1 = 310
            lMSecStep = iStartMsec
            i1 = 320
            ' The measurement, math and communication channel counts come back in shared fields
            ' and set the bounds of the channel scan.
            dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelNumInfo(iFileHandle, DLLGXFileAccess.measNum, DLLGXFileAccess.mathNum, DLLGXFileAccess.commNum)

            i1 = 330
            iAnzahl = DLLGXFileAccess.measNum

            i1 = 340
            iMathNum = DLLGXFileAccess.mathNum
            i1 = 350
            ' A negative communication count is clamped to 0 so it cannot shorten the channel
            ' loops.
            iCommNum = IIf(DLLGXFileAccess.commNum >= 0, DLLGXFileAccess.commNum, 0)
            i1 = 360
            iDataNum = DLLGXFileAccess.dataNum

            i1 = 370
            ' last reading device
            iChanCount = DLLGXFileAccess.measNum + DLLGXFileAccess.mathNum + DLLGXFileAccess.commNum

            i1 = 380
            ' Each per-channel array starts with one slot; the selection passes grow them with
            ' ReDim Preserve as channels are accepted.
            ReDim sChanIdxInFile(0)
            i1 = 390
            ReDim iDecPoint(0)
            i1 = 400
            ReDim iDataType(0)
            i1 = 410
            ReDim iGxType(0)
            ReDim SaveSstr(0)
            ReDim SaveDeciPosint(0)
            i1 = 420
            i1 = 430
            i1 = 440
            ' Starts at -1 so the first accepted channel lands at index 0.
            icount = -1
            i1 = 450
            i1 = 460
            i1 = 470
            ' Without include or exclude lists every channel in the file is taken.
            If IsNothing(sIncludeChannel) And IsNothing(sExcludeChannel) Then
                i1 = 480
                ' Get data for channels
                For i = 0 To iMathNum + iAnzahl + iCommNum - 1
                    i1 = 490
                    iChanIdx = i
                    i1 = 500
                    ' Fills the shared chType, dataType, deciPos and channelName fields for this
                    ' file index; the lines below copy them before the next call overwrites them.
                    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, iChanIdx, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)

                    i1 = 510
                    ' The name is first reduced to the characters in sRecorderTextChars, then its
                    ' digits are taken to form the channel number.
                    sChannelName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sRecorderTextChars, True)

                    i1 = 520
                    ' Prefix "CHA" maps to 1000 + digits and "CHC" to 2000 + digits; for example
                    ' "CHA005" gives Val("005") = 5, so 1005, and "CHC12" gives 2012.
                    If sChannelName.StartsWith("CHA") Then
                        i1 = 530
                        ' channel is in first group 1000-1999
                        lChannelNo = 1000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
                        i1 = 540
                    ElseIf sChannelName.StartsWith("CHC") Then
                        i1 = 550
                        lChannelNo = 2000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
                        i1 = 560
                    Else
                        i1 = 570
                        ' Names without those prefixes use the digits alone; a name with no digits
                        ' yields Val("") = 0.
                        lChannelNo = Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
                        i1 = 580
                    End If

                    i1 = 590
                    icount = icount + 1

                    i1 = 600
                    ' Preserve keeps the entries of channels already accepted while adding one
                    ' slot for this one.
                    ReDim Preserve sChanIdxInFile(icount)
                    i1 = 610
                    ReDim Preserve iDecPoint(icount)
                    i1 = 620
                    ReDim Preserve iDataType(icount)
                    i1 = 630
                    ReDim Preserve iChannelNo(icount)
                    i1 = 640
                    iChannelNo(icount) = lChannelNo

                    i1 = 650
                    ' Stores the file index, not the channel number, because the readers address
                    ' channels by their position in the file.
                    sChanIdxInFile(icount) = CStr(iChanIdx)
                    i1 = 660
                    ' The read loop below picks the reader by iDataType and scales by iDecPoint, so
                    ' all per-channel arrays must stay on the same index.
                    iDataType(icount) = DLLGXFileAccess.dataType
                    i1 = 670
                    iDecPoint(icount) = DLLGXFileAccess.deciPos
                    i1 = 680
                    ReDim Preserve iGxType(icount)

                    i1 = 690
                    ' The raw channel type is kept both as a number and, through
                    ' fkt_getsChannelType, as text on each returned item.
                    iGxType(icount) = DLLGXFileAccess.chType
                    ReDim Preserve SaveSstr(icount)
                    ReDim Preserve SaveDeciPosint(icount)
                    i1 = 700
                Next

                i1 = 710
            End If

            ' ** if include channel array is filled only this channels are saved
            i1 = 720
            ' Only channels whose computed number appears in sIncludeChannel are taken.
            If Not IsNothing(sIncludeChannel) Then
                i1 = 730
                ' Restarts the selection at index 0, writing over entries from earlier passes.
                icount = -1
                i1 = 740
                ' Converts the include array to a list so membership can be tested with Contains.
                ChanList = mod_globalvariable.clsConvert.ConvArray2ListObject(sIncludeChannel)
                i1 = 750
                ' Get data for channels
                For i = 1 To iMathNum + iAnzahl + iCommNum
                    i1 = 760

                    iChanIdx = i - 1
                    i1 = 770
                    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, iChanIdx, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)
                    i1 = 780
                    sChannelName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sRecorderTextChars, True)

                    i1 = 790
                    If sChannelName.StartsWith("CHA") Then
                        i1 = 800
                        ' channel is in first group 1000-1999
                        lChannelNo = 1000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
                        i1 = 810
                    ElseIf sChannelName.StartsWith("CHC") Then
                        i1 = 820
                        lChannelNo = 2000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
                        i1 = 830
                    Else
                        i1 = 840
                        lChannelNo = Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
                        i1 = 850
                    End If
                    i1 = 860
                    ' ** <<< test if in include list
                    If ChanList.Contains(lChannelNo.ToString) Then
                        i1 = 870
                        icount = icount + 1
                        i1 = 880
                        ReDim Preserve sChanIdxInFile(icount)
                        i1 = 890
                        ReDim Preserve iDecPoint(icount)
                        i1 = 900
                        ReDim Preserve iDataType(icount)
                        i1 = 910
                        ReDim Preserve iChannelNo(icount)
                        i1 = 920
                        iChannelNo(icount) = lChannelNo
                        i1 = 930
                        sChanIdxInFile(icount) = CStr(iChanIdx)
                        i1 = 940
                        iDataType(icount) = DLLGXFileAccess.dataType
                        i1 = 950
                        iDecPoint(icount) = DLLGXFileAccess.deciPos
                        i1 = 960
                        ReDim Preserve iGxType(icount)
                        i1 = 970
                        iGxType(icount) = DLLGXFileAccess.chType
                        i1 = 980
                    End If
                    i1 = 990
                Next

                i1 = 1000
            End If
            i1 = 1010
            ' ** if exclude channel array is filled these channels are not saved
            If Not IsNothing(sExcludeChannel) Then
                i1 = 1020
                icount = -1
                i1 = 1030
                ChanList = mod_globalvariable.clsConvert.ConvArray2ListObject(sExcludeChannel)
                ' Get data for channels
                i1 = 1040
                For i = 1 To iMathNum + iAnzahl + iCommNum
                    i1 = 1050
                    iChanIdx = i - 1
                    i1 = 1060
                    dy_iErrStatus = DLLGXFileAccess.DllGXFAGetChannelInfo(iFileHandle, iChanIdx, DLLGXFileAccess.chType, DLLGXFileAccess.dataType, DLLGXFileAccess.deciPos, DLLGXFileAccess.scaleFmt, DLLGXFileAccess.linearMin, DLLGXFileAccess.linearMax, DLLGXFileAccess.logMin, DLLGXFileAccess.logMax, DLLGXFileAccess.chColor, DLLGXFileAccess.channelName, DLLGXFileAccess.tagNo, DLLGXFileAccess.tagComment, DLLGXFileAccess.unit, DLLGXFileAccess.low, DLLGXFileAccess.high)
                    i1 = 1070
                    sChannelName = DllDXFileAccess.fkt_StrFilter(DLLGXFileAccess.channelName, sRecorderTextChars, True)

                    i1 = 1080
                    If sChannelName.StartsWith("CHA") Then
                        i1 = 1090
                        ' channel is in first group 1000-1999
                        lChannelNo = 1000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
                        i1 = 1100
                    ElseIf sChannelName.StartsWith("CHC") Then
                        i1 = 1110
                        lChannelNo = 2000 + Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
                        i1 = 1120
                    Else
                        i1 = 1130
                        lChannelNo = Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True))
                        i1 = 1140
                    End If
                    i1 = 1150
                    ' Every channel whose computed number is not in sExcludeChannel is kept, in
                    ' file order.
                    If ChanList.Contains(lChannelNo.ToString) = False Then
                        i1 = 1160
                        icount = icount + 1
                        i1 = 1170
                        ReDim Preserve sChanIdxInFile(icount)
                        i1 = 1180
                        ReDim Preserve iDecPoint(icount)
                        i1 = 1190
                        ReDim Preserve iDataType(icount)
                        i1 = 1200
                        ReDim Preserve iChannelNo(icount)
                        i1 = 1210
                        iChannelNo(icount) = lChannelNo
                        i1 = 1220
                        sChanIdxInFile(icount) = CStr(iChanIdx)
                        i1 = 1230
                        iDataType(icount) = DLLGXFileAccess.dataType
                        i1 = 1240
                        iDecPoint(icount) = DLLGXFileAccess.deciPos
                        i1 = 1250
                        ReDim Preserve iGxType(icount)
                        i1 = 1260
                        iGxType(icount) = DLLGXFileAccess.chType
                        i1 = 1270
                    End If
                    i1 = 1280
                Next
                i1 = 1290
            End If
            i1 = 1300
            i1 = 1310
            sDeviceName = ""
            i1 = 1320
            ' Used as the end index for every reader call, so each reader is asked for the whole
            ' file.
            iEndDataIdx = iDataNum
            i1 = 1330
            sDeviceStartTimeMSec = ""

            i1 = 1340
            ' From here the channel count is the number of selected channels, which bounds the
            ' read loop.
            iChanCount = sChanIdxInFile.Length

            i1 = 1350
            ' ReDim takes an upper bound, so each per-sample array has iDataNum + 1 slots, indexes
            ' 0 to iDataNum.
            ReDim dValueMin(iDataNum)
            i1 = 1360
            ReDim dValueMax(iDataNum)
            i1 = 1351
            ReDim sValueMin(iDataNum)
            i1 = 1361
            ReDim sValueMax(iDataNum)
            i1 = 1370
            ReDim lTimeInSec(iDataNum)
            i1 = 1380
            ReDim lTimeInMSec(iDataNum)
            i1 = 1381
            ReDim lTimeInSecMsec(iDataNum)

            i1 = 1390
            ' The caller's ByRef date and time arrays are replaced with new arrays sized to the
            ' file's sample count.
            ReDim sDate(iDataNum)
            i1 = 1400
            ReDim sTime(iDataNum)
            i1 = 1410
            ReDim sTimeEasy(iDataNum)
            i1 = 1420
            ReDim sTimeMsec(iDataNum)
            i1 = 1430
            i1 = 1440
            ReDim sDateTime(iDataNum)
            i1 = 1450
            ReDim iAlarmStatus(iDataNum)
            i1 = 1460
            ReDim iStatus(iDataNum)
            i1 = 1470
            i1 = 1480
            i1 = 1490

            i1 = 1500
            ' Concatenates seconds with the milliseconds padded to three digits; for example
            ' seconds 12345 and milliseconds 67 give "12345067", stored as 12345067.
            lTimeInSecMsec(0) = lSec.ToString & lMSecStep.ToString("000")
            i1 = 1510
            ' The first sample's millisecond part is the start milliseconds.
            lTimeInMSec(0) = lMSecStep
            i1 = 1520
            iSec = lSec
            i1 = 1530
            iMSec = lMSecStep

            i1 = 1540
            ' DisplayTimeMX turns the seconds and milliseconds into a DateTime whose short date
            ' and long time strings are stored for the sample.
            dtst = DllMXFileAccess.DisplayTimeMX(iSec, iMSec, "", "", "", "", "")

            i1 = 1550
            sDate(0) = dtst.ToShortDateString
            i1 = 1560
            sTimeEasy(0) = dtst.ToLongTimeString
            i1 = 1561
            sDateTime(0) = sDate(0) & " " & sTimeEasy(0)
            i1 = 1570
            ' Padded to three digits so "." plus it forms a fixed-width time suffix, for example
            ' 67 becomes "067".
            sTimeMsec(0) = iMSec.ToString("000")

            i1 = 1672
            ' lTimeInSec holds the seconds part, which is the combined value without its last three
            ' digits.
            lTimeInSec(0) = lTimeInSecMsec(0).ToString.Substring(0, lTimeInSecMsec(0).ToString.Length - 3)
            i1 = 1580
            ' The full time string is the long time text followed by the three-digit milliseconds.
            sTime(0) = sTimeEasy(0) & "." & sTimeMsec(0)

            ' ** get Seconds and Milliseconds
            i1 = 1590
            ' Sample 0 is already filled; the loop covers samples 1 to iDataNum - 1, so the extra
            ' slot at index iDataNum stays empty.
            For i = 1 To iDataNum - 1
                i1 = 1600
                ' Adding the scan interval to the combined value treats the interval as
                ' milliseconds; with 500, 12345067 becomes 12345567, then 12346067, carrying into
                ' the seconds part.
                lTimeInSecMsec(i) = lTimeInSecMsec(i - 1) + iSamplingClock
                i1 = 1610
                ' All digits but the last three give the seconds; the text is converted implicitly
                ' to Long, so 12346067 yields 12346.
                iSec = Left(lTimeInSecMsec(i).ToString, lTimeInSecMsec(i).ToString.Length - 3)
                i1 = 1620
                ' The last three digits give the milliseconds, so 12346067 yields 67.
                iMSec = Right(lTimeInSecMsec(i).ToString, 3)
                i1 = 1630
                dtst = DllMXFileAccess.DisplayTimeMX(iSec, iMSec, "", "", "", "", "")

                i1 = 1640
                sDate(i) = dtst.ToShortDateString
                i1 = 1650
                sTimeEasy(i) = dtst.ToLongTimeString
                i1 = 1660
                sDateTime(i) = sDate(i) & " " & sTimeEasy(i)
                i1 = 1670
                sTimeMsec(i) = iMSec.ToString("000")
                i1 = 1680
                sTime(i) = sTimeEasy(i).ToString & "." & iMSec.ToString("000")

                i1 = 1682
                lTimeInSec(i) = lTimeInSecMsec(i).ToString.Substring(0, lTimeInSecMsec(i).ToString.Length - 3)
                i1 = 1690
                lTimeInMSec(i) = iMSec
                i1 = 1700
            Next
            i1 = 1710
            ' ** first read events from device
            i1 = 1720
            EvList = New List(Of cls_ListEvents)
            ' ** read events form GX file and put it to EvList
            i1 = 1730
            ' The event list is read once for the whole file and is searched by data serial number
            ' for every sample of every channel.
            EvList = GXGetEventInfoEx(lhandle, sFileName, bDemoVersion)
            i1 = 1740
            i1 = 1750

            i1 = 1760
            i1 = 1770
            ' ReDim without Preserve discards earlier contents, giving zeroed numeric buffers and
            ' empty string buffers before the first channel is read.
            ReDim dValueMin(iDataNum)
            i1 = 1780
            ReDim dValueMax(iDataNum)
            i1 = 1771
            ReDim sValueMin(iDataNum)
            i1 = 1781
            ReDim sValueMax(iDataNum)
            i1 = 1790

            ' ** outer loop is for Channel
            For i = 0 To iChanCount - 1
                i1 = 1800
                ' chIdxInFile is a shared field set here, read by every reader call and logged on
                ' error. It holds the zero-based file index stored as text in sChanIdxInFile.
                DLLGXFileAccess.chIdxInFile = Val(sChanIdxInFile(i))
                i1 = 1810
                ' Event files hold one value per sample; other files hold a min and a max per
                ' sample, which changes how reader results are indexed.
                If bEventFile = True Then
                    i1 = 1820
                    ' Boolean channels are copied as 0 or 1 without decimal scaling.
                    If iDataType(i) = DLLGXFA_DATATYPE_Bool Then
                        i1 = 1830
                        ' For event files each reader returns one value per sample and only the
                        ' first realNum samples are written, so ValueMin and ValueMax end up
                        ' equal.
                        aBoolData = DllGXFAGetBoolDataEx(iFileHandle, DLLGXFileAccess.chIdxInFile, 0, iEndDataIdx, DLLGXFileAccess.realNum, bEventFile)
                        i1 = 1840
                        For j = 0 To DLLGXFileAccess.realNum - 1
                            i1 = 1850
                            dValueMin(j) = Convert.ToInt32(aBoolData.GetValue(j))
                            i1 = 1860
                            dValueMax(j) = dValueMin(j)
                            sValueMin(j) = dValueMin(j).ToString
                            sValueMax(j) = dValueMax(j).ToString
                            i1 = 1870
                        Next j
                        i1 = 1880

                    ElseIf iDataType(i) = DLLGXFA_DATATYPE_Short Then
                        i1 = 1890
                        aShortData = DllGXFAGetShortDataEx(iFileHandle, DLLGXFileAccess.chIdxInFile, 0, iEndDataIdx, DLLGXFileAccess.realNum, bEventFile)
                        i1 = 1900
                        For j = 0 To DLLGXFileAccess.realNum - 1
                            i1 = 1910
                            ' Raw values are divided by 10 to the power of the channel's decimal
                            ' places; for example raw 1234 with deciPos 2 gives 12.34.
                            dValueMin(j) = Convert.ToInt32(aShortData.GetValue(j)) / 10 ^ iDecPoint(i)
                            i1 = 1920
                            dValueMax(j) = dValueMin(j)
                            sValueMin(j) = dValueMin(j).ToString
                            sValueMax(j) = dValueMax(j).ToString
                            i1 = 1930
                        Next j
                        i1 = 1940
                    Else
                        i1 = 1950
                        aLongData = DllGXFAGetLongDataEx(iFileHandle, DLLGXFileAccess.chIdxInFile, 0, iEndDataIdx, DLLGXFileAccess.realNum, bEventFile)
                        i1 = 1960
                        For j = 0 To DLLGXFileAccess.realNum - 1
                            i1 = 1970
                            dValueMin(j) = Convert.ToInt32(aLongData.GetValue(j)) / 10 ^ iDecPoint(i)
                            i1 = 1980
                            dValueMax(j) = dValueMin(j)
                            sValueMin(j) = dValueMin(j).ToString
                            sValueMax(j) = dValueMax(j).ToString
                            i1 = 1990
                        Next j
                        i1 = 2000
                    End If
                    i1 = 2010
                Else
                    i1 = 2020
                    ' k is the reader index for the current sample and is also written to the
                    ' error log.
                    k = 0
                    i1 = 2030
                    If iDataType(i) = DLLGXFA_DATATYPE_Bool Then
                        i1 = 2040
                        aBoolData = DllGXFAGetBoolDataEx(iFileHandle, DLLGXFileAccess.chIdxInFile, 0, iEndDataIdx, DLLGXFileAccess.realNum, bEventFile)
                        i1 = 2050
                        ' Display data is read as pairs, so the loop runs over all iDataNum
                        ' samples rather than realNum.
                        For j = 0 To iDataNum - 1
                            i1 = 2060
                            ' Sample j takes its minimum from index 2j and its maximum from 2j +
                            ' 1; for example sample 3 uses indexes 6 and 7.
                            k = (j * 2)
                            i1 = 2070
                            dValueMin(j) = Convert.ToInt32(aBoolData.GetValue(k))
                            i1 = 2080
                            dValueMax(j) = Convert.ToInt32(aBoolData.GetValue(k + 1))
                            sValueMin(j) = dValueMin(j).ToString
                            sValueMax(j) = dValueMax(j).ToString
                            i1 = 2090
                        Next j
                        i1 = 2100

                    ElseIf iDataType(i) = DLLGXFA_DATATYPE_Short Then
                        i1 = 2110
                        aShortData = DllGXFAGetShortDataEx(iFileHandle, DLLGXFileAccess.chIdxInFile, 0, iEndDataIdx, DLLGXFileAccess.realNum, bEventFile)
                        i1 = 2120
                        For j = 0 To iDataNum - 1
                            i1 = 2130
                            k = (j * 2)
                            i1 = 2140
                            dValueMin(j) = Convert.ToInt32(aShortData.GetValue(k)) / 10 ^ iDecPoint(i)
                            i1 = 2150
                            dValueMax(j) = Convert.ToInt32(aShortData.GetValue(k + 1)) / 10 ^ iDecPoint(i)
                            sValueMin(j) = dValueMin(j).ToString
                            sValueMax(j) = dValueMax(j).ToString
                            i1 = 2160
                        Next j
                        i1 = 2170
                    Else
                        i1 = 2180
                        aLongData = DllGXFAGetLongDataEx(iFileHandle, DLLGXFileAccess.chIdxInFile, 0, iEndDataIdx, DLLGXFileAccess.realNum, bEventFile)
                        i1 = 2190
                        For j = 0 To iDataNum - 1
                            i1 = 2200
                            k = (j * 2)
                            i1 = 2210
                            dValueMin(j) = Convert.ToInt32(aLongData.GetValue(k)) / 10 ^ iDecPoint(i)
                            i1 = 2220
                            dValueMax(j) = Convert.ToInt32(aLongData.GetValue(k + 1)) / 10 ^ iDecPoint(i)
                            sValueMin(j) = dValueMin(j).ToString
                            sValueMax(j) = dValueMax(j).ToString
                            i1 = 2230
                        Next j
                        i1 = 2240
                    End If
                    i1 = 2250
                End If
                i1 = 2260
                i1 = 2270
                ' Alarm codes come from a separate reader for the same channel and range, with the
                ' same one-value or two-value layout as the data.
                aAlarmData = DllGXFAGetAlarmDataEx(iFileHandle, DLLGXFileAccess.chIdxInFile, 0, iEndDataIdx, DLLGXFileAccess.realNum, bEventFile)
                i1 = 2280
                For j = 0 To iDataNum - 1
                    i1 = 2290
                    ' For display data only the first entry of each pair, index 2j, is used as the
                    ' sample's alarm code.
                    iAlarmStatus(j) = Convert.ToString(aAlarmData.GetValue(If(bEventFile, j, j * 2)))
                    i1 = 2300
                Next j

                i1 = 2310
                ' ** read ALARM values from file
                i1 = 2320
                ' Status values are read the same way as alarms: index j for event files, index 2j
                ' otherwise.
                aStatusData = DllGXFAGetStatusEx(iFileHandle, DLLGXFileAccess.chIdxInFile, 0, iEndDataIdx, DLLGXFileAccess.realNum, bEventFile)
                i1 = 2330
                For j = 0 To iDataNum - 1
                    i1 = 2340
                    iStatus(j) = Convert.ToInt32(aStatusData.GetValue(If(bEventFile, j, j * 2)))
                    i1 = 2350
                Next j
                ' ** si[ealready filled in month and day files for months and days there is no event line.
                i1 = 2360
                ' Builds one result item per sample of the current channel from the shared buffers
                ' and the per-channel arrays.
                For j = 0 To iDataNum - 1
                    i1 = 2370
                    lItem = New cls_ListMeasurementValues
                    i1 = 2380
                    ' The item serial is the file's start serial plus the sample index, which is
                    ' also the key for the event lookup.
                    lItem.lSerial = DLLGXFileAccess.startSerial.low + j
                    i1 = 2390
                    ' Find returns the first event whose lActDataSerial equals the sample serial,
                    ' or Nothing when there is none; at most one event is attached per sample.
                    EvItem = EvList.Find(Function(el) el.lActDataSerial = DLLGXFileAccess.startSerial.low + j)
                    i1 = 2400
                    ' Samples without a matching event get zero numbers and empty strings.
                    If IsNothing(EvItem) Then
                        i1 = 2410
                        lItem.lEventMessageNo = 0
                        i1 = 2420
                        lItem.lEventUserInfo = 0
                        i1 = 2430
                        lItem.sEventStr = ""
                        i1 = 2440
                        lItem.sEventUser = ""
                        i1 = 2450
                        lItem.sEventActDataType = ""
                        i1 = 2460
                    Else
                        i1 = 2470
                        lItem.lEventMessageNo = EvItem.lEventMessageNo
                        i1 = 2480
                        lItem.lEventUserInfo = EvItem.lEventUserInfo
                        i1 = 2490
                        lItem.sEventStr = EvItem.sEventStr
                        i1 = 2500
                        lItem.sEventUser = EvItem.sEventUser
                        i1 = 2510
                        lItem.sEventActDataType = EvItem.sEventActDataType
                        i1 = 2520
                    End If
                    i1 = 2530
                    ' In demo mode samples 0, 5, 10 and so on are masked; the date and time arrays
                    ' are the caller's ByRef arrays, so the "DEMO" text stays there for later
                    ' channels and is returned to the caller.
                    If bDemoVersion And j Mod 5 = 0 Then
                        i1 = 2540
                        dValueMin(j) = 0
                        i1 = 2550
                        dValueMax(j) = 0
                        i1 = 2541
                        sValueMin(j) = "DEMO"
                        i1 = 2551
                        sValueMax(j) = "DEMO"
                        i1 = 2560
                        sDate(j) = "DEMO"
                        i1 = 2570
                        sDateTime(j) = "DEMO"
                        i1 = 2580
                        sTime(j) = "DEMO"
                        i1 = 2590
                        sTimeEasy(j) = "DEMO"
                        i1 = 2600
                        iAlarmStatus(j) = 0
                        i1 = 2610
                    End If
                    i1 = 2620
                    ' In demo mode the event fields of every item are replaced, whether or not an
                    ' event was found.
                    If bDemoVersion Then
                        i1 = 2630
                        lItem.lEventMessageNo = 0
                        i1 = 2640
                        lItem.lEventUserInfo = 0
                        i1 = 2650
                        lItem.sEventStr = "DEMO"
                        i1 = 2660
                        lItem.sEventUser = "DEMO"
                        i1 = 2670
                        lItem.sEventActDataType = "DEMO"
                        i1 = 2680
                    End If
                    i1 = 2690
                    ' Per-sample values come from the buffers at index j, while channel number,
                    ' decimal places and channel type come from the per-channel arrays at index i.
                    lItem.AlarmStatus = iAlarmStatus(j)
                    i1 = 2700
                    lItem.Channel = iChannelNo(i)
                    i1 = 2710
                    ' ChannelIndex is the zero-based position in the file, unlike Channel, which
                    ' is the number computed from the channel name.
                    lItem.ChannelIndex = DLLGXFileAccess.chIdxInFile
                    i1 = 2720
                    lItem.ValueMin = dValueMin(j)
                    i1 = 2730
                    lItem.ValueMax = dValueMax(j)
                    i1 = 2722
                    lItem.ValueMinObj = sValueMin(j)
                    i1 = 2732
                    lItem.ValueMaxObj = sValueMax(j)
                    i1 = 2740
                    lItem.DecPoint = iDecPoint(i)
                    i1 = 2750
                    lItem.lTimeInSec = lTimeInSec(j)
                    i1 = 2760
                    lItem.lTimeInMSec = lTimeInMSec(j)
                    i1 = 2762
                    lItem.lTimeInSecMsec = lTimeInSecMsec(j)
                    i1 = 2770
                    lItem.sDate = sDate(j)
                    i1 = 2780
                    lItem.sDateTime = sDateTime(j)
                    i1 = 2790
                    lItem.sTime = sTime(j)
                    i1 = 2800
                    lItem.sTimeEasy = sTimeEasy(j)
                    i1 = 2810
                    lItem.sTimeMsec = sTimeMsec(j)
                    i1 = 2820
                    ' MeasurementIndex is the sample position within the file, starting at 0 for
                    ' each channel.
                    lItem.MeasurementIndex = j
                    i1 = 2830
                    lItem.sChannelTyp = fkt_getsChannelType(iGxType(i))
                    i1 = 2840
                    lItem.lChannelTyp = iGxType(i)
                    i1 = 2850
                    ' Items are appended in channel order, then in sample order within a channel.
                    lReturn.Add(lItem)
                    i1 = 2860
                Next j
                i1 = 2870
            Next
            i1 = 2880
            i1 = 2890
        Catch ex
            ' The log records the last progress marker reached, the loop indexes and the
            ' exception, so the failing step and sample can be located.
            sLogMessage.Append("Error line: " & i1).AppendLine()
            i1 = 2900
            i1 = 2910
            sLogMessage.Append("chIdxInFile: " & DLLGXFileAccess.chIdxInFile.ToString).AppendLine()
            i1 = 2920
            sLogMessage.Append("realNum= " & DLLGXFileAccess.realNum.ToString).AppendLine()
            i1 = 2930
            sLogMessage.Append("i= " & i.ToString).AppendLine()
            i1 = 2940
            sLogMessage.Append("j= " & j.ToString).AppendLine()
            i1 = 2950
            sLogMessage.Append("k= " & k.ToString).AppendLine()
            i1 = 2960
            sLogMessage.Append(ex.ToString).AppendLine()
            i1 = 2970
            ' After logging, the function carries on and returns the items added before the
            ' failure, so a caller can receive a partial list.
            mod_globalvariable.clsLog.Eventlog(sLogMessage, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
            i1 = 2980
            ' lItem is the last item built, which may already be in the returned list.
            lItem.AlarmStatus = 0
            i1 = 2990
        End Try
        i1 = 3000
        ' Runs after both success and a caught exception, so a file opened here is always closed
        ' before returning.
        If lhandle = 0 Then
            ' ** close the file if it was not already open.
            DLLGXFileAccess.DllGXFACloseFile(iFileHandle)
        End If
        i1 = 3010
        ' Returns the list in channel-major order; the date and time arrays reach the caller
        ' through the ByRef parameters.
        Return lReturn

    End Function
End Module
