' Reads the minimum and maximum sample series, alarm states and timestamps of every channel from a
' DXADV measurement file through the DLL wrappers, filling caller-supplied arrays. Result column z
' maps to DLL channel z-1; row 0 of the min/max matrices carries the channel number and rows 1..n
' hold the samples. Timestamps are read sample by sample from the first channel, then respaced
' when the first and last share one second. Each channel's decimal point is applied last. A zero
' handle makes the routine open and close the file itself, and failures are logged rather than
' rethrown.
Imports norviza.mod_function

Partial Module DllDXADVFileAccess

#Region "DLL Data Access"

    ''' <summary>
    ''' reads measured data from DXADV file
    ''' </summary>
    Friend Sub DXADVGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, Optional ByRef bEventFile As Boolean = False)

        Dim buildStr As System.Text.StringBuilder
        Dim ChAlarmData() As Byte
        Dim tmp As DateTime
        Dim sStartTime As String
        Dim auxTime As Long
        Dim auxMSec As Long

        Dim tmpGrp As Short
        Dim data() As Short
        Dim z As Integer
        Dim ch As Integer
        Dim tmpIterate As Integer
        Dim dataNumber As Integer
        Dim firstDatamsec As Integer
        Dim firstDataTime As Integer
        Dim minmax As Integer
        Dim Handle As Integer
        Dim lLen_Array As Integer
        Dim lArrayTimeSec() As Integer
        Dim lArrayMSec() As Integer
        Dim lArrayMSekTime() As Integer
        Dim lArrayMSekMSek() As Integer

        Dim sTimeEasyStart As String

10:
        buildStr = New System.Text.StringBuilder()

20:
        buildStr.Append("DllDXADVFileAccess.DXADVGetMeasData").AppendLine()
30:
        buildStr.Append(sFileName).AppendLine()
40:
        Try
50:
60:
70:
            sTimeEasyStart = ""
80:
90:
            ' The caller's first-row time values are captured here because the timestamp loop
            ' below overwrites these arrays; they seed the respacing step.
            sTimeEasyStart = sTimeEasy(0)
100:
            ' Respacing step: the first millisecond text with the decimal separator removed, e.g.
            ' "0,5" with separator "," becomes "05", which CLng turns into 5.
            auxMSec = CLng(sTimeMsec(0).Replace(gl_sDecSeparator, ""))
110:
            auxTime = CLng(sTime(0))
120:
130:
            z = 9
140:
            tmpIterate = 9
150:
160:
            sStartTime = ""
170:
180:
190:
200:
210:
            ' Channel columns run from 1 to tmpGrp, so a sChIndex with UBound 5 gives columns 1 to
            ' 4; index 0 and the last slot are not read as channels.
            tmpGrp = CShort(UBound(sChIndex) - 1)
220:
            lLen_Array = iValidNum
230:
240:
            ' ReDim takes an upper bound, so each buffer gets iValidNum+1 slots; the DLL fills
            ' from index 0 and only the first iValidNum entries are used.
            ReDim lArrayTimeSec(lLen_Array)
250:
260:
            ReDim lArrayMSec(lLen_Array)
270:
280:
            ReDim data(lLen_Array)
290:
            ReDim intData(lLen_Array)
300:
310:
            ReDim lArrayMSekTime(lLen_Array)
320:
330:
            ReDim lArrayMSekMSek(lLen_Array)
340:
350:
360:
            ReDim ChAlarmData(lLen_Array)
370:
            Handle = CInt(lhandle)
380:
            ' With no handle passed in, the file is opened here and the Finally block closes it; a
            ' handle supplied by the caller is left open.
            If lhandle = 0 Then Call DllDXADVOpenReadFile(sFileName, Handle)

390:
            dataNumber = iValidNum
400:
            For z = 1 To tmpGrp

410:
                ' The DLL numbers channels from 0, while result columns start at 1.
                ch = z - 1
420:
                minmax = DLLDXADV_FData_Min
430:
                If lChannelDataType(z) = DLLDXADV_FData_shortData Then 'Hex
440:
                    Call DllDXADVGetShortData(Handle, ch, 0, minmax, iValidNum, data(0), firstDataTime, firstDatamsec)
450:
                    ' Log-scaled short data is stored in thousandths of a decade: raw 2000 becomes
                    ' 10^(2000/1000) = 100, and raw -1000 becomes 0.1.
                    If lArrayLinearScaleFlag(z) = DLLDXADV_FData_linearLogCommon Or lArrayLinearScaleFlag(z) = DLLDXADV_FData_linearLogLinear Then 'pow10
460:
                        For tmpIterate = 0 To lLen_Array - 1
470:
                            dDatamin(tmpIterate + 1, z) = 10 ^ (data(tmpIterate) / 1000)
480:
                        Next tmpIterate
490:
                    Else
500:
                        For tmpIterate = 0 To iValidNum - 1
510:
                            dDatamin(tmpIterate + 1, z) = data(tmpIterate)
520:
                        Next tmpIterate
530:
                    End If
540:
                Else 'Int
550:
                    Call DllDXADVGetLongData(Handle, ch, 0, minmax, iValidNum, intData(0), firstDataTime, firstDatamsec)
560:
                    For tmpIterate = 0 To iValidNum - 1
570:
                        dDatamin(tmpIterate + 1, z) = intData(tmpIterate)
580:
                    Next tmpIterate
590:
                End If
600:
                ' For event files only the minimum series is read; dDatamax keeps whatever the
                ' caller passed in.
                If Not bEventFile Then
421:
610:
                    minmax = DLLDXADV_FData_Max
620:
                    If lChannelDataType(z) = DLLDXADV_FData_shortData Then 'Hex
630:
                        Call DllDXADVGetShortData(Handle, ch, 0, minmax, iValidNum, data(0), firstDataTime, firstDatamsec)
640:
                        If lArrayLinearScaleFlag(z) = DLLDXADV_FData_linearLogCommon Or lArrayLinearScaleFlag(z) = DLLDXADV_FData_linearLogLinear Then 'pow10
650:
                            For tmpIterate = 0 To lLen_Array - 1
660:
                                dDatamax(tmpIterate + 1, z) = 10 ^ (data(tmpIterate) / 1000)
670:
                            Next tmpIterate
680:
                        Else
690:
                            For tmpIterate = 0 To iValidNum - 1
700:
                                dDatamax(tmpIterate + 1, z) = data(tmpIterate)
710:
                            Next tmpIterate
720:
                        End If
730:
                    Else 'Int
740:
                        Call DllDXADVGetLongData(Handle, ch, 0, minmax, iValidNum, intData(0), firstDataTime, firstDatamsec)
750:
                        For tmpIterate = 0 To iValidNum - 1
760:
                            dDatamax(tmpIterate + 1, z) = intData(tmpIterate)
770:
                        Next tmpIterate
780:
                    End If
790:
                End If
800:
                ' Alarm bytes are assigned into the string matrix by implicit conversion, so each
                ' entry holds the byte's decimal text.
                DllDXADVGetAlarmData(Handle, ch, 0, iValidNum, ChAlarmData(0))
810:
                For tmpIterate = 0 To iValidNum - 1
820:
                    sDataAlarmStatus(tmpIterate + 1, z) = ChAlarmData(tmpIterate)
830:
                Next tmpIterate
840:
                ' Row 0 of both matrices holds the channel number parsed by Val, which gives 0 for
                ' text that does not start with a number.
                dDatamin(0, z) = Val(sChIndex(z))
850:
                dDatamax(0, z) = Val(sChIndex(z))
860:
            Next z

            'valid values
870:
            ch = 0
880:
            minmax = DLLDXADV_FData_Min
890:
900:
            For tmpIterate = 0 To iValidNum - 1

910:
                ' Timestamps come only from the channel of column 1 (index 0, as in the data loop),
                ' one sample per call at offset tmpIterate.
                DllDXADVGetShortData(Handle, ch, tmpIterate, minmax, 1, data(0), firstDataTime, firstDatamsec)
915:
                lArrayMSekTime(tmpIterate) = firstDataTime
920:
                ' The converted sample time comes back in tmp; the date and time strings below use
                ' the current culture's short date and long time formats.
                DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(firstDataTime, firstDatamsec, tmp, "", "", "")
930:
                sDate(tmpIterate) = tmp.ToShortDateString()
940:
                sTimeEasy(tmpIterate) = tmp.ToLongTimeString()
950:
                sTime(tmpIterate) = sDate(tmpIterate) & " " & sTimeEasy(tmpIterate)
960:
                ' Milliseconds are zero-padded to three digits, e.g. 7 becomes "007".
                sTimeMsec(tmpIterate) = sTimeEasy(tmpIterate) & "." & firstDatamsec.ToString("000")
970:
            Next tmpIterate

            'make equal distance to times by adding MSec
980:
            ' When the first and last samples report the same second, every row's time strings are
            ' regenerated: row 0 from auxTime, and each further row auxMSec after the previous
            ' one. With iValidNum 0 the index -1 throws and ends in the logged error path.
            If lArrayMSekTime(0) = lArrayMSekTime(iValidNum - 1) Then
990:
                DllDXFileAccess.fkt_MsecToTime(auxTime, sTimeEasyStart, sDate(0), sTime(0), sTimeEasy(0), sTimeMsec(0), "")
                'Korrektur if time without MSec
1000:
                For z = 1 To iValidNum - 1
1010:
                    auxTime += auxMSec
1020:
                    DllDXFileAccess.fkt_MsecToTime(auxTime, sTimeEasyStart, sDate(z), sTime(z), sTimeEasy(z), sTimeMsec(z), "")
1030:
                Next z
1040:
            End If
1050:
            dataNumber = iValidNum
1060:
            ' Decimal adjustment runs only after all raw values, including the pow10 results, are
            ' in place; row 0 with the channel number is not touched.
            For z = 0 To dataNumber - 1
1070:
                For tmpIterate = 1 To tmpGrp
1080:
                    dDatamin(z + 1, tmpIterate) = AddDecimal(dDatamin(z + 1, tmpIterate), iDecPoint(tmpIterate))
1090:
                    If Not bEventFile Then
1100:
                        dDatamax(z + 1, tmpIterate) = AddDecimal(dDatamax(z + 1, tmpIterate), iDecPoint(tmpIterate))
1110:
                    End If
1120:
                Next tmpIterate
1130:
            Next z
1150:
1160:
        Catch ex As Exception
1170:
            ' The log entry collects the method name, the file name, the label reported by Err.Erl
            ' and the exception text. Nothing is rethrown, so the caller gets whatever was filled
            ' before the failure.
            buildStr.Append("Error line: " & Err.Erl()).AppendLine()
1180:
            buildStr.Append(ex.ToString()).AppendLine()
1190:
            Call clsLog.Eventlog(buildStr, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
1200:
        Finally
1140:
            ' Closes only a handle this routine opened itself, and does so after an exception too.
            If lhandle = 0 Then Call DllDXADVCloseFile(Handle)
        End Try
    End Sub

#End Region 'DLL Data Access

End Module
