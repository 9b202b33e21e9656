' Builds a flat list of measurement records for an xy chart from a recorder data file, plus a
' helper that turns recorder seconds and milliseconds into date and time strings and a Unix
' timestamp. DXADVGetMeasDataEx works through the file in a fixed order: it gets a handle, reads
' file and sampling info, picks channels with the include or exclude filter, builds one timestamp
' per sample, then reads, scales and emits the values channel by channel. The channel selection
' fills parallel arrays that all share the MeasChIdx counter, and that counter later sets how many
' channels are read. Both functions gather context in a StringBuilder that is only written to the
' event log when an exception is caught.
Option Explicit On
Option Strict Off
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Partial Module DllDXADVFileAccess

    ''' <summary>
    ''' reads in measurement values for CSV graphic xy-axis chart
    ''' </summary>
    ''' <param name="sFileName">MX-file name</param>
    ''' <param name="sDate">array of measurement dates</param>
    ''' <param name="sTime">array of time</param>
    ''' <param name="sIncludeChannel">must be passed as nothing if not used (e.g. if excludechannel is to be used)</param>
    ''' <param name="sExcludeChannel">must be passed as nothing if not used (e.g. if include channel is to be used)</param>
    Friend Function DXADVGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String,
                                         ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
                                         Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing,
                                         Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)

10:
        ' sb collects the function name and the file name up front, so that an error logged in the
        ' Catch block shows which file failed.
        Dim sb As New Text.StringBuilder
20:
        sb.Append("DllDXADVFileAccess.DXADVGetMeasDataEx").AppendLine()
30:
        sb.Append(sFileName).AppendLine()


40:


50:
        Dim clslist As New List(Of cls_ListMeasurementValues)
        ' A nonzero lhandle belongs to the caller and is not closed here.
        Dim lHandleLocal As Integer

60:
        Try
70:

80:
            lHandleLocal = lhandle
90:
            ' A zero lhandle means the file is opened here; lHandleLocal is handed to the open
            ' call, and every later read and the final close use lHandleLocal.
            If lhandle = 0 Then
                DllDXADVOpenReadFile(sFileName, lHandleLocal)
            End If

100:
            Dim x As Integer = 9

110:
            Dim startTime As Int32
            Dim startTime_msec As Int32

120:

130:

140:

150:
            Dim bEventFile As Boolean = False

160:
            ' Besides file-level data such as fileType, this call is given startTime, which later
            ' seeds the per-sample time variables.
            DllDXADVGetCnctInfo(lHandleLocal, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec, fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)

170:
            dy_sFileType = Hex(fileType) '16 = 10(1) linear, '17 = 10(2) log, '32 = 20(1) linear, '33 = 20(2) log
180:
            ' Only the last hex digit of fileType matters: Hex(33) is "21", so it is an event
            ' file, and Hex(34) is "22", so it is not; any other ending leaves bEventFile False.
            Dim dy_sFileType_ending As String = Right(dy_sFileType, 1)
            If dy_sFileType_ending = "1" Then
                bEventFile = True
190:
            ElseIf dy_sFileType_ending = "2" Then
                bEventFile = False
200:
            End If

210:
            ' dataNum is the number of samples per channel, and through datNu it sizes every
            ' sample array below.
            DllDXADVGetSampleDataInfo(lHandleLocal, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)

220:
            Dim datNu As Integer = dataNum
230:
            Dim GCH_No As Int16 = channelNum


240:
            ' dy_sALLDA (file channel index as text), dy_sDEC (decimal places), dy_sTyp (data
            ' type), dy_sCH_NO (number from the channel name) and intLINDATA (scale kind) are
            ' parallel arrays, and entry i of each describes the same chosen channel.
            Dim dy_sALLDA(0) As String

250:
            Dim dy_sDEC(0) As Integer
260:
            Dim dy_sTyp(0) As Integer
            Dim dy_sCH_NO() As Integer
            Dim intLINDATA() As Integer

270:

280:
            Dim kanalname As String
            Dim kanalname_number As Integer

290:

300:

310:

320:
            ' Starting at -1 gives the first chosen channel slot 0; after selection MeasChIdx is
            ' the chosen count minus one.
            Dim MeasChIdx As Integer = -1

330:
            Call DllDXADVGetChannelNumInfo(lHandleLocal, totalNum, measChNum, mathChNum, extChNum)
340:
            Dim MXChnumI As Int32 = measChNum
350:
            Dim MathChnumI As Int32 = mathChNum
360:
            ' A negative extension count is treated as zero so that it cannot shorten the channel
            ' loops.
            Dim ExtChnumI As Int32 = IIf(extChNum >= 0, extChNum, 0)

370:

380:

390:
            ' With no filter given, every channel is taken, including math and extension channels.
            If IsNothing(sIncludeChannel) = True And IsNothing(sExcludeChannel) = True Then
400:
                For x = 0 To MathChnumI + MXChnumI + ExtChnumI - 1

410:
                    chIndex = x
420:
                    Call DllDXADVGetChannelInfo(lHandleLocal, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)

430:
                    kanalname = DllDXFileAccess.fkt_StrFilter(chname.Value, sRecorderTextChars, True)
440:
                    ' The digits kept from the filtered name become the channel number through
                    ' Val, so "012" gives 12.
                    kanalname_number = Val(DllDXFileAccess.fkt_StrFilter(kanalname, "0123456789", True))

450:
                    MeasChIdx = MeasChIdx + 1
460:
                    ' Each ReDim Preserve grows the array by one slot and keeps the earlier
                    ' entries, so the arrays always end with MeasChIdx + 1 elements.
                    ReDim Preserve dy_sALLDA(MeasChIdx)
470:
                    ReDim Preserve dy_sDEC(MeasChIdx)
480:
                    ReDim Preserve dy_sTyp(MeasChIdx)
490:
                    ReDim Preserve dy_sCH_NO(MeasChIdx)
500:
                    dy_sCH_NO(MeasChIdx) = kanalname_number
510:
                    dy_sALLDA(MeasChIdx) = CStr(chIndex)
520:
                    dy_sTyp(MeasChIdx) = dataType
530:
                    dy_sDEC(MeasChIdx) = decPnt
                    ReDim Preserve intLINDATA(MeasChIdx)
                    intLINDATA(MeasChIdx) = linScl
540:


                Next x

550:
            End If


560:
            If Not IsNothing(sIncludeChannel) Then
570:
                MeasChIdx = -1
580:
                ' Matching is against kanalname_number.ToString, so a filter entry "5" selects
                ' channel 5, but "05" matches nothing.
                Dim lvalues As List(Of String) = clsConvert.ConvArray2ListObject(sIncludeChannel)


590:
                ' The loop is 1-based, but chIndex = x - 1 gives the same 0-based file indices as
                ' the unfiltered loop.
                For x = 1 To MathChnumI + MXChnumI + ExtChnumI

600:
                    chIndex = x - 1
610:
                    Call DllDXADVGetChannelInfo(lHandleLocal, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)

620:
                    kanalname = DllDXFileAccess.fkt_StrFilter(chname.Value, sRecorderTextChars, True)
630:
                    kanalname_number = Val(DllDXFileAccess.fkt_StrFilter(kanalname, "0123456789", True))

640:
                    If lvalues.Contains(kanalname_number.ToString) Then

650:
                        MeasChIdx = MeasChIdx + 1
660:
                        ReDim Preserve dy_sALLDA(MeasChIdx)
670:
                        ReDim Preserve dy_sDEC(MeasChIdx)
680:
                        ReDim Preserve dy_sTyp(MeasChIdx)
690:
                        ReDim Preserve dy_sCH_NO(MeasChIdx)
700:
                        dy_sCH_NO(MeasChIdx) = kanalname_number
710:
                        dy_sALLDA(MeasChIdx) = CStr(chIndex)
720:
                        dy_sTyp(MeasChIdx) = dataType
730:
                        dy_sDEC(MeasChIdx) = decPnt
                        ReDim Preserve intLINDATA(MeasChIdx)
                        intLINDATA(MeasChIdx) = linScl
740:
                    End If

750:
                Next x
760:
            End If

770:
            If Not IsNothing(sExcludeChannel) Then
780:
                ' Resetting the counter means that, when both filters are given, the exclude
                ' result replaces the include result.
                MeasChIdx = -1
790:
                Dim lvalues As List(Of String) = clsConvert.ConvArray2ListObject(sExcludeChannel)

800:
                For x = 1 To MathChnumI + MXChnumI + ExtChnumI

810:
                    chIndex = x - 1
820:
                    Call DllDXADVGetChannelInfo(lHandleLocal, chIndex, chType, dataType, chname.Value, tag.Value, Unit.Value, decPnt, min, max, Color, yAxis, linScl, logMin, logMax)

830:
                    kanalname = DllDXFileAccess.fkt_StrFilter(chname.Value, sRecorderTextChars, True)
840:
                    kanalname_number = Val(DllDXFileAccess.fkt_StrFilter(kanalname, "0123456789", True))

850:
                    ' Every channel whose number is not listed is kept, so an empty exclude list
                    ' keeps all channels.
                    If lvalues.Contains(kanalname_number.ToString) = False Then

860:
                        MeasChIdx = MeasChIdx + 1
870:
                        ReDim Preserve dy_sALLDA(MeasChIdx)
880:
                        ReDim Preserve dy_sDEC(MeasChIdx)
890:
                        ReDim Preserve dy_sTyp(MeasChIdx)
900:
                        ReDim Preserve dy_sCH_NO(MeasChIdx)
910:
                        dy_sCH_NO(MeasChIdx) = kanalname_number
920:
                        dy_sALLDA(MeasChIdx) = CStr(chIndex)
930:
                        dy_sTyp(MeasChIdx) = dataType
940:
                        dy_sDEC(MeasChIdx) = decPnt
                        ReDim Preserve intLINDATA(MeasChIdx)
                        intLINDATA(MeasChIdx) = linScl
950:
                    End If

960:
                Next x
970:
            End If

980:

990:

            Dim dy_sLINEAR As String = ""

1000:

1010:
            Dim anz_DataNum As Integer
            anz_DataNum = datNu

1020:
            Dim dy_sLOGARITHM As String = ""
            Dim w As Integer

1030:
            ' GCH_No now holds the chosen channel count and bounds the read loop, so with no
            ' chosen channel it is 0 and no records are produced.
            GCH_No = MeasChIdx + 1

1040:
            ' Sizing with datNu gives datNu + 1 elements, while every loop only uses indices 0 to
            ' datNu - 1.
            Dim dy_sMIN_G_Daten(datNu) As Double


1050:
            Dim dy_sMAX_G_Daten(datNu) As Double
1060:
            Dim Dy_intLOG_G_Daten(datNu) As Integer
1070:
            Dim Dy_intLIN_G_Daten(datNu) As Integer
1080:
            Dim dy_Shortdata(datNu) As Short
1090:
            Dim intileseconds(datNu) As Integer
1100:
            Dim intilemseconds(datNu) As Integer
1110:
            ' intData is reallocated here so that it holds one long reading per sample for the
            ' bulk long-data reads.
            ReDim intData(datNu)

1120:
            ' The caller's ByRef arrays are replaced by new arrays of the same datNu + 1 size, so
            ' whatever they held before is discarded.
            ReDim sDate(datNu)
1130:
            ReDim sTime(datNu)
1140:
            ReDim sTimeEasy(datNu)
1150:
            ReDim sTimeMsec(datNu)

1160:

1170:
            Dim sMeasDateTime(datNu) As String

1180:

1190:

            Dim AlarmData(datNu) As Byte

1200:

            ' sampleTime and samplemsec are the time variables handed to each single-sample read
            ' in the timestamp loop, and they start from the file start time.
            Dim sampleTime As Integer = startTime
1210:
            Dim samplemsec As Integer = startTime_msec

1220:
            Dim dy_Zaehler As Integer
            ' Timestamps are taken from the first chosen channel only and are reused for every
            ' channel.
            dy_Zaehler = Val(dy_sALLDA(0))
1230:
            Dim Messung As Integer = DLLDXADV_FData_Min

1240:
            Dim MeasDateTime As Date

1250:
            ' Each pass reads one minimum sample at position w to get its time, then stores the
            ' date, the time and the Unix seconds for that sample.
            For w = 0 To datNu - 1


1260:
                DllDXADVGetShortData(lHandleLocal, dy_Zaehler, w, Messung, 1, dy_Shortdata(0), sampleTime, samplemsec)
                'Sekunden
1270:
                DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(sampleTime, samplemsec, MeasDateTime, "", "", "")

1280:
                sDate(w) = MeasDateTime.ToShortDateString
1290:
                sTimeEasy(w) = MeasDateTime.ToLongTimeString
1300:
                sMeasDateTime(w) = sDate(w) & " " & sTimeEasy(w)
1310:
                ' For example, a long time of 14:03:07 with 45 ms gives "14:03:07.045"; the exact
                ' time text follows the current culture.
                sTime(w) = sTimeEasy(w) & "." & samplemsec.ToString("000")
1320:
                sTimeMsec(w) = samplemsec.ToString("000")

1330:
                intileseconds(w) = cls_convert.DateTimeToUnixTimestamp(MeasDateTime)
1340:
                intilemseconds(w) = samplemsec
1350:
            Next w

1360:
            ' Each chosen channel is read in full before the next one, so the list is ordered by
            ' channel first and sample second.
            For x = 0 To GCH_No - 1
1370:
                dy_Zaehler = Val(dy_sALLDA(x))

1380:
                Messung = DLLDXADV_FData_Min
1390:
                If dy_sTyp(x) = DLLDXADV_FData_shortData Then 'kurze Messwerte
1400:
                    DllDXADVGetShortData(lHandleLocal, dy_Zaehler, 0, Messung, datNu, dy_Shortdata(0), startTime, startTime_msec)

                    ' On the log scales a short value holds thousandths of a decade: 2000 with 1
                    ' decimal place gives 10^2 / 10^1 = 10.
                    If (intLINDATA(x) = DLLDXADV_FData_linearLogCommon Or intLINDATA(x) = DLLDXADV_FData_linearLogLinear) Then
                        For w = 0 To datNu - 1
                            dy_sMIN_G_Daten(w) = 10 ^ (dy_Shortdata(w) / 1000) / 10 ^ (dy_sDEC(x))

                        Next w
                    Else
1410:
                        For w = 0 To datNu - 1
1420:
                            ' On a linear scale the raw value is only shifted by the decimal
                            ' places: 1234 with 2 decimal places gives 12.34.
                            dy_sMIN_G_Daten(w) = dy_Shortdata(w) / 10 ^ (dy_sDEC(x))
1430:
                        Next w
                    End If
1440:
                Else 'lange Messwerte
1450:
                    ' Long values always use linear decimal scaling, with no log branch.
                    DllDXADVGetLongData(lHandleLocal, dy_Zaehler, 0, Messung, datNu, intData(0), startTime, startTime_msec)
                    'werte von 1 bis dataNum werden ausgelesen

1460:
                    For w = 0 To datNu - 1
1470:
                        dy_sMIN_G_Daten(w) = intData(w) / 10 ^ (dy_sDEC(x))
1480:
                    Next w

1490:
                End If

1500:
                ' Only non-event files have a separate maximum series; for event files the minimum
                ' is copied, so ValueMin always equals ValueMax.
                If bEventFile = False Then

421:


1510:
                    Messung = DLLDXADV_FData_Max

1520:
                    If dy_sTyp(x) = DLLDXADV_FData_shortData Then 'kurze Messwerte
1530:
                        DllDXADVGetShortData(lHandleLocal, dy_Zaehler, 0, Messung, datNu, dy_Shortdata(0), startTime, startTime_msec)

                        If (intLINDATA(x) = DLLDXADV_FData_linearLogCommon Or intLINDATA(x) = DLLDXADV_FData_linearLogLinear) Then
                            For w = 0 To datNu - 1
                                dy_sMAX_G_Daten(w) = 10 ^ (dy_Shortdata(w) / 1000) / 10 ^ (dy_sDEC(x))
                            Next w
                        Else
1540:
                            For w = 0 To datNu - 1
1550:
                                dy_sMAX_G_Daten(w) = dy_Shortdata(w) / 10 ^ (dy_sDEC(x))
1560:
                            Next w
                        End If

1570:
                    Else 'lange Messwerte
1580:
                        DllDXADVGetLongData(lHandleLocal, dy_Zaehler, 0, Messung, datNu, intData(0), startTime, startTime_msec)

                        'werte von 1 bis dataNum werden ausgelesen
1590:
                        For w = 0 To datNu - 1
1600:
                            dy_sMAX_G_Daten(w) = intData(w) / 10 ^ (dy_sDEC(x))
1610:
                        Next w

1620:
                    End If

1630:
                Else
1640:
                    For w = 0 To datNu - 1
1650:
                        dy_sMAX_G_Daten(w) = dy_sMIN_G_Daten(w)
1660:
                    Next w
1670:
                End If
1680:

                ' One alarm byte per sample is read for this channel and stored as AlarmStatus.
                DllDXADVGetAlarmData(lHandleLocal, dy_Zaehler, 0, datNu, AlarmData(0))

1690:

                For w = 0 To datNu - 1

1790:
                    ' A new object is made per sample, so the list ends with GCH_No × datNu
                    ' records.
                    Dim actvalueObj As New cls_ListMeasurementValues

1700:
                    ' bDemoVersion defaults to True, so callers must pass False to get every
                    ' value; in demo mode samples 0, 5, 10 and so on are zeroed and their text set
                    ' to "DEMO", while sTimeMsec and the numeric times are kept.
                    If bDemoVersion And w Mod 5 = 0 Then ' only every 5th value

1710:
                        dy_sMIN_G_Daten(w) = 0 ' must be zero
1720:
                        dy_sMAX_G_Daten(w) = 0 ' must be zero

1730:
                        ' These writes change the shared time arrays, so later channels and the
                        ' caller's output arrays also see "DEMO" at those positions.
                        sDate(w) = "DEMO"
1740:
                        sMeasDateTime(w) = "DEMO"
1750:
                        sTime(w) = "DEMO"
1760:
                        sTimeEasy(w) = "DEMO"

1770:
                        AlarmData(w) = Nothing

1780:
                    End If

1800:
                    actvalueObj.AlarmStatus = AlarmData(w)
1810:
                    ' Channel is the number taken from the channel name, while ChannelIndex is the
                    ' file index used for the reads.
                    actvalueObj.Channel = dy_sCH_NO(x)
1820:
                    actvalueObj.ChannelIndex = dy_Zaehler
1830:
                    actvalueObj.ValueMin = dy_sMIN_G_Daten(w)
1840:
                    actvalueObj.ValueMax = dy_sMAX_G_Daten(w)
1850:
                    actvalueObj.DecPoint = dy_sDEC(x)

1860:
                    actvalueObj.lTimeInSec = intileseconds(w)
1870:
                    actvalueObj.lTimeInMSec = intilemseconds(w)

1880:
                    actvalueObj.sDate = sDate(w)
1890:
                    actvalueObj.sDateTime = sMeasDateTime(w)
1900:
                    actvalueObj.sTime = sTime(w)
1910:
                    actvalueObj.sTimeEasy = sTimeEasy(w)
1920:
                    actvalueObj.sTimeMsec = sTimeMsec(w)

1930:
                    actvalueObj.MeasurementIndex = w

1940:
                    clslist.Add(actvalueObj)

1950:
                Next w


1960:
            Next x
1980:
1990:
        Catch myException As Exception
2000:
            ' Err.Erl returns the last numeric line label reached before the error, which is why
            ' the body carries numbered labels.
            sb.Append("Error line: " & Err.Erl).AppendLine()
2010:
            sb.Append(myException.ToString).AppendLine()
2020:
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
2030:
        Finally
1970:
            ' Only a file opened by this call is closed, on every path.
            If lhandle = 0 Then
                DllDXADVCloseFile(lHandleLocal)
            End If
        End Try
2040:
        ' After an error, the records added before the failure are still returned.
        Return clslist
    End Function


    ''' <summary>
    ''' The ByRef string arguments receive the formatted date and time parts, and the return value
    ''' is Unix seconds taken from DllMXFileAccess.DisplayTimeMX's result.
    ''' </summary>
    Friend Function DisplayTimeDXA(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "",
                                   Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Integer

        Dim sb As New Text.StringBuilder

        sb.Append("DllDXADVFileAccess.DisplayTimeDXA").AppendLine()
        sb.Append("timeSec: " & timeSec).AppendLine()
        sb.Append("timemsec: " & timemsec).AppendLine()

        Try
10:

            Dim dTime_day As Integer
            Dim dTime_month As Integer
            Dim dTime_year As Integer
            Dim dTime_hour As Integer
            Dim dTime_minute As Integer
            Dim dTime_second As Integer
            Dim MeasDateTime As Date

20:

30:
40:
            DllDXADVtoDateTime(timeSec, dTime_year, dTime_month, dTime_day, dTime_hour, dTime_minute, dTime_second)

50:
            ' The Date used for every string below comes from DisplayTimeMX.
            MeasDateTime = DllMXFileAccess.DisplayTimeMX(timeSec, timemsec, "", "", "", "", "")

60:
            sDate = MeasDateTime.ToShortDateString
70:
            sTimeEasy = MeasDateTime.ToLongTimeString()
80:
            ' Padded to three digits, e.g. 45 ms gives "045", so sTime ends in ".045".
            sTimeMsec = timemsec.ToString("000")

90:
            ' sTime is built only after sTimeMsec is set, because it is made from that padded
            ' value.
            sTime = sTimeEasy & "." & sTimeMsec

            sb.Append("sTime: " & sTime).AppendLine()

100:
            sDateTime = sDate & " " & sTimeEasy

            sb.Append("sDateTime: " & sDateTime).AppendLine()

110:
            ' The date is rebuilt by parsing sDateTime in the current culture, and that text has
            ' no milliseconds, so the returned timestamp is in whole seconds.
            Dim MeasDateTimeReConvert As DateTime = Convert.ToDateTime(sDateTime)

120:
            Return cls_convert.DateTimeToUnixTimestamp(MeasDateTimeReConvert)

130:

        Catch myException As Exception
            ' After a logged error the function ends without a Return, so it gives the Integer
            ' default of 0.
            sb.Append("Error line: " & Err.Erl).AppendLine()
            sb.Append(myException.ToString).AppendLine()
            clsLog.Eventlog(sb, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Function


End Module
