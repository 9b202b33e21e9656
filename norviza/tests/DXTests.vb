Imports System.IO

''' <summary>
''' The DX readers, through cls_data, over the stand-in libDllDXFileAccess and stubs/samples/dx.txt (six samples at
''' 1 s from 2023-05-10 08:00:00 UTC; channels CH01, CH02, CH101).
''' </summary>
Public Class DXTests
    ''' <summary>
    ''' Tests that drive cls_data's DX readers against dx.txt and check what they return. Expected
    ''' texts come from D and T, which format the sample second in the current culture, and Unix
    ''' times from T0 plus that second. Most readers take only a path. cDXGetGroupInfo and the Ex
    ''' lists also take a handle, which GroupsThroughOpenHandle gets from cDllDXOpenReadFile.
    ''' WriteRecording builds small temp recordings for cases the sample lacks, and each test
    ''' deletes its own file.
    ''' </summary>
    Private Shared ReadOnly Sample As String = SamplePath("dx.txt")
    ''' <summary>
    ''' Unix seconds of the first sample, so sample n has lTimeInSec T0 + n.
    ''' </summary>
    Private Const T0 As Integer = 1683705600
    Private ReadOnly C As New cls_data


    ' Date and time texts of sample second s, as the readers format them.
    Private Shared Function D(ByVal s As Integer) As String
        ' The DateTime constructor throws ArgumentOutOfRangeException outside 0 to 59, so s covers
        ' only the first minute.
        Return New DateTime(2023, 5, 10, 8, 0, s).ToShortDateString
    End Function
    Private Shared Function T(ByVal s As Integer) As String
        Return New DateTime(2023, 5, 10, 8, 0, s).ToLongTimeString
    End Function

    Private Shared Function WriteRecording(ByVal text As String) As String
        ' A GUID-based name keeps files apart. The caller must delete the file.
        Dim f As String = Path.Combine(Path.GetTempPath, "dx_" & System.Guid.NewGuid.ToString("N") & ".txt")
        File.WriteAllText(f, text)
        Return f
    End Function

    <Fact>
    Public Sub HeaderInfoWithBatchHeader()
        Dim lCRC, lMeas, lMath, lExt, lValid, lTrigNo, lUser, lGrp, lChInGrp, lAlarm, lEvent, lBlock, lAlarmOn, lLevels, lBatchFlag, lBatchNo As Integer
        Dim sType, sDev, sSerial, sMsg, sStart, sEnd, sRate, sCorr, sTrigDT, sTrigD, sTrigT, sStartUser, sStopUser, sBy, sStopBy, sStartCond, sDivCond, sGroups As String
        Dim sApp, sSup, sMan, sName, sCmtUser, sCmtTime, sC1, sC2, sC3 As String
        C.cDXGetInfo(Sample, lCRC, sType, sDev, sSerial, sMsg, lMeas, lMath, lExt, lValid, sStart, sEnd, sRate, sCorr, sTrigDT, sTrigD, sTrigT,
                    lTrigNo, lUser, sStartUser, sStopUser, sBy, sStopBy, sStartCond, sDivCond, lGrp, lChInGrp, sGroups, lAlarm, lEvent,
                    lBlock, lAlarmOn, lLevels, lBatchFlag, sApp, sSup, sMan, sName, lBatchNo, sCmtUser, sCmtTime, sC1, sC2, sC3)

        Assert.Equal({"Display File", "DX106", "S5T412345", "Line 3 dryer"}, {sType, sDev, sSerial, sMsg})
        Assert.Equal({2, 1, 0, 6, 2, 2, 2, 2}, {lMeas, lMath, lExt, lValid, lAlarm, lEvent, lLevels, lTrigNo})
        Assert.Equal(D(0) & " " & T(0), sStart)
        Assert.Equal(D(5) & " " & T(5), sEnd)
        Assert.Equal(D(2) & " " & T(2), sTrigDT)
        ' The 1 s interval is shown with three decimals, using the current culture's separator.
        Assert.Equal("1" & Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator & "000", sRate)
        Assert.Equal({"1", "admin", "operator", "[KEY IN]", "[AUTO]", "Manual", "Auto"}, {sCorr, sStartUser, sStopUser, sBy, sStopBy, sStartCond, sDivCond})
        Assert.Equal({2, 6}, {lGrp, lChInGrp})
        ' One group with three channels, with two spaces after the bracket.
        Assert.Equal("GROUP1 [3]  ", sGroups)
        Assert.Equal({1, 42}, {lBatchFlag, lBatchNo})
        Assert.Equal({"Drying", "Miller", "Smith", "BATCH-0815", "admin", "Material A", "Oven 2", "Checked"}, {sApp, sSup, sMan, sName, sCmtUser, sC1, sC2, sC3})
        Assert.Equal(D(1) & " " & T(1), sCmtTime)
    End Sub

    <Fact>
    Public Sub FileInfoIntoListBox()
        Dim lst As New ListBox
        Dim arInfo As String(,) = CType(C.cfkt_ReadDXFileInfo(Sample, lst), String(,))
        ' 43 info rows, and the list box gets one line for each.
        Assert.Equal(43, arInfo.GetLength(0))
        Assert.Equal({"FileType", "Display File"}, {arInfo(1, 0), arInfo(1, 1)})
        Assert.Equal(43, lst.Items.Count)
        Assert.Contains("BatchName: BATCH-0815", lst.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub ChannelInfoAndMeasDataArrays()
        Dim iNo As Short, sName, sTag, sUnit As String, lType, lDec, lColor, lAxis, lLin, lLogMin, lLogMax As Integer, dMin, dMax As Double
        ' Index 2 is channel 101, with colour 16711680 and axis 3.
        C.cDXGetChDataInfo(Sample, 2, iNo, sName, sTag, sUnit, lType, lDec, lColor, dMin, dMax, lAxis, lLin, lLogMin, lLogMax)
        Assert.Equal({"CH101", "FLOW", "l/h"}, {sName, sTag, sUnit})
        Assert.Equal({101, 1, 0, 16711680, 3}, {CInt(iNo), lType, lDec, lColor, lAxis})
        Assert.Equal(100.0, dMax)

        Dim arElements As String(,) = CType(C.cDXGetFileElements(Sample), String(,))
        Assert.Equal(3, arElements.GetLength(0))
        Assert.Equal({"2", "CH02", "bar", "2", "0"}, Enumerable.Range(0, 5).Select(Function(i) arElements(1, i)))

        ' Columns 1 to 3 are channel indexes 0 to 2, as in the DXADV form (UBound - 1 columns).
        Dim sChIndex() As String = {"", "1", "2", "101", ""}
        Dim iDec() As Integer = {0, 1, 2, 0, 0}
        Dim sDate(6), sTime(6), sEasy(6), sMsec(6) As String
        Dim dMinArr(7, 4), dMaxArr(7, 4) As Double
        C.cDXGetMeasData(Sample, sChIndex, 6, iDec, sDate, sTime, sEasy, sMsec, dMinArr, dMaxArr)
        ' Row 0 receives the channel numbers 1, 2 and 101.
        Assert.Equal({1.0, 2.0, 101.0}, {dMinArr(0, 1), dMinArr(0, 2), dMinArr(0, 3)})
        Assert.Equal({21.5, 22.1, 10.2, 5.0}, {dMinArr(1, 1), dMinArr(6, 1), dMinArr(4, 2), dMinArr(1, 3)})
        Assert.Equal({21.7, 10.22, 11.0}, {dMaxArr(1, 1), dMaxArr(4, 2), dMaxArr(6, 3)})
        Assert.Equal(0.0, dMinArr(7, 1))
        Assert.Equal({D(3), D(3) & " " & T(3), T(3), T(3) & ".000"}, {sDate(3), sTime(3), sEasy(3), sMsec(3)})
        ' Six samples fill indexes 0 to 5, so index 6 is never set.
        Assert.Null(sDate(6))
    End Sub

    <Fact>
    Public Sub MeasDataList()
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        ' Including only channel 2 gives one entry per sample, six in all.
        Dim lst = C.cDXGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, {"2"}, Nothing, False)
        Assert.Equal(6, lst.Count)
        Assert.All(lst, Sub(v) Assert.Equal(2, v.Channel))
        Assert.Equal({10.2, 10.22}, {lst(3).ValueMin, lst(3).ValueMax})
        Assert.Equal({D(3), D(3) & " " & T(3), T(3) & ".000", T(3), "000"}, {lst(3).sDate, lst(3).sDateTime, lst(3).sTime, lst(3).sTimeEasy, lst(3).sTimeMsec})
        Assert.Equal(CLng(T0 + 3), lst(3).lTimeInSec)
        ' The text arrays come back with seven elements, UBound 6, for six samples.
        Assert.Equal(6, UBound(sDate))

        ' Excluding channels 1 and 101 leaves only channel 2.
        lst = C.cDXGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, Nothing, {"1", "101"}, False)
        Assert.Equal({2}, lst.Select(Function(v) v.Channel).Distinct)
    End Sub

    <Fact>
    Public Sub MeasDataListMaskedByDefault()
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        Dim lst = C.cDXGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec)
        ' Three channels times six samples gives 18 entries. Masking puts 0 and DEMO into entry 5.
        Assert.Equal(18, lst.Count)
        Assert.Equal({0.0, 0.0, "DEMO"}, {lst(5).ValueMin, lst(5).ValueMax, lst(5).sTime})
        Assert.Equal({21.8, 22.0}, {lst(1).ValueMin, lst(1).ValueMax})
    End Sub

    <Fact>
    Public Sub AlarmsOneAndList()
        Dim lCh, lStartNo, lEndNo, lLevel As Integer, sStartDate, sStartTime, sEndDate, sEndTime, sType As String
        C.cDXGetAlarmInfo(Sample, 1, lCh, lStartNo, sStartDate, sStartTime, lEndNo, sEndDate, sEndTime, sType, lLevel)
        Assert.Equal({101, 1, 2, 2}, {lCh, lStartNo, lEndNo, lLevel})
        Assert.Equal({D(1), T(1) & ".000", D(2), T(2) & ".000", "Absolute value Low"}, {sStartDate, sStartTime, sEndDate, sEndTime, sType})

        Dim lst = C.cDXGetAlarmInfoEx(0, Sample, False)
        Assert.Equal(2, lst.Count)
        Assert.Equal({"CH01", T(3), T(5), "H"}, {lst(0).sAlarmChannelName, lst(0).sAlarmStartTime, lst(0).sAlarmEndTime, lst(0).sAlarmTypeShort})
        Assert.Equal({CLng(T0 + 3), CLng(T0 + 5)}, {lst(0).lAlarmStartTimeInSec, lst(0).lAlarmEndTimeInSec})

        lst = C.cDXGetAlarmInfoEx(0, Sample)
        Assert.Equal({"DEMO", "DEMO", "CH101"}, {lst(0).sAlarmChannelName, lst(0).sAlarmEndTime, lst(1).sAlarmChannelName})
    End Sub

    <Fact>
    Public Sub EventsOneAndList()
        Dim lScan, lMsgNo, lUserInfo As Integer, sDate, sTime, sType, sStr, sUser As String
        C.cDXGetEventInfo(Sample, 1, lScan, sDate, sTime, sType, lMsgNo, lUserInfo, sStr, sUser)
        Assert.Equal({4, 5, 2}, {lScan, lMsgNo, lUserInfo})
        Assert.Equal({D(4), D(4) & " " & T(4), "Remote entry", "Valve open", "operator"}, {sDate, sTime, sType, sStr, sUser})

        Dim lst = C.cDXGetEventInfoEx(0, Sample, False)
        Assert.Equal(2, lst.Count)
        Assert.Equal({"Start of batch", "Key entry", T(4) & ".500", "ALL"}, {lst(0).sEventStr, lst(0).sEventActDataType, lst(1).sEventTimeWithMsec, lst(1).sEventGroupName})
        ' Unlike the DXP list, lTimeInMSec here holds only the fraction, 500 ms.
        Assert.Equal({CLng(T0 + 4), 500L}, {lst(1).lTimeInSec, lst(1).lTimeInMSec})

        lst = C.cDXGetEventInfoEx(0, Sample)
        Assert.Equal({"DEMO", "Valve open"}, {lst(0).sEventStr, lst(1).sEventStr})
    End Sub

    <Fact>
    Public Sub GroupsThroughOpenHandle()
        Dim h As Integer
        Assert.Equal(0, C.cDllDXOpenReadFile(Sample, h))
        Dim arName() As String = Nothing, arCount() As Integer = Nothing, arCh() As String = Nothing
        C.cDXGetGroupInfo(h, Sample, arName, arCount, arCh)
        ' Only the valid group; the handle stays open for the next reader.
        Assert.Equal({"GROUP1"}, arName)
        Assert.Equal({3}, arCount)
        Assert.Equal({"1,2,101,"}, arCh)
        Assert.Equal(2, C.cDXGetEventInfoEx(h, "", False).Count)
        C.cDllDXcloseReadFile(h)
        ' Closing a second time does not throw.
        C.cDllDXcloseReadFile(h)
    End Sub

    <Fact>
    Public Sub EventFileHasNoMaxSeries()
        ' fileType given in hex as 0x1 marks an event file. The recording has a 50 ms interval,
        ' starts at T0, and has one channel with a min series only.
        Dim f As String = WriteRecording("fileType=0x1" & vbLf & "interval=50" & vbLf & "startTime=1683705600" & vbLf &
                                         "channel.0.name=CH03" & vbLf & "channel.0.decPnt=1" & vbLf & "data.0.min=10,20,30" & vbLf)
        Try
            Dim lCRC, lMeas, lMath, lExt, lValid, lNo As Integer, sType, sRate, s As String
            ' s and lNo absorb the outputs the test ignores, and each later output overwrites
            ' them.
            C.cDXGetInfo(f, lCRC, sType, s, s, s, lMeas, lMath, lExt, lValid, s, s, sRate, s, s, s, s, lNo, lNo, s, s, s, s, s, s,
                        lNo, lNo, s, lNo, lNo, lNo, lNo, lNo, lNo, s, s, s, s, lNo, s, s, s, s, s)
            Assert.Equal({"Event File", "0" & Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator & "050"}, {sType, sRate})
            Assert.Equal({1, 3}, {lMeas, lValid})

            Dim sDate(3), sTime(3), sEasy(3), sMsec(3) As String
            Dim dMin(4, 2), dMax(4, 2) As Double
            C.cDXGetMeasData(f, {"", "3", ""}, 3, {0, 1, 0}, sDate, sTime, sEasy, sMsec, dMin, dMax, True)
            ' Row 0 holds channel number 3. The min values 10 and 30 with one decimal place come
            ' back as 1.0 and 3.0.
            Assert.Equal({3.0, 1.0, 3.0}, {dMin(0, 1), dMin(1, 1), dMin(3, 1)})
            ' With no max series, the max rows stay 0 here, unlike the DXP array reader.
            Assert.Equal({3.0, 0.0}, {dMax(0, 1), dMax(1, 1)})
            ' The first sample is the start time plus the 50 ms interval.
            Assert.Equal(T(0) & ".050", sMsec(1))

            Dim lst = C.cDXGetMeasDataEx(0, f, sDate, sTime, sEasy, sMsec, Nothing, Nothing, False)
            ' The list form gives entry 1 the same value, 2.0, for both min and max.
            Assert.Equal({2.0, 2.0}, {lst(1).ValueMin, lst(1).ValueMax})
        Finally
            File.Delete(f)
        End Try
    End Sub

    <Fact>
    Public Sub MeasDataIntoTooSmallArraysIsLoggedNotThrown()
        Dim sDate(6), sTime(6), sEasy(6), sMsec(6) As String
        Dim dMinArr(2, 4), dMaxArr(2, 4) As Double
        C.cDXGetMeasData(Sample, {"", "1", ""}, 6, {0, 1, 0}, sDate, sTime, sEasy, sMsec, dMinArr, dMaxArr)
        ' Only rows 0 to 2 exist, so the second sample, 21.8, reaches row 2. The call still
        ' returns without throwing.
        Assert.Equal(21.8, dMinArr(2, 1))
        ' The text arrays are left unfilled after rows run out.
        Assert.Null(sDate(0))
    End Sub

    <Fact>
    Public Sub MissingFileGivesEmptyResults()
        Dim f As String = Path.Combine(Path.GetTempPath, "dx_missing.txt")
        Dim h As Integer
        ' A missing file gives 7, the same code as the DXP open.
        Assert.Equal(7, C.cDllDXOpenReadFile(f, h))
        C.cDXClearValues()
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        Assert.Equal(0, C.cDXGetFileElements(f).Length)
        Assert.Empty(C.cDXGetMeasDataEx(0, f, sDate, sTime, sEasy, sMsec, Nothing, Nothing, False))
        Assert.Empty(C.cDXGetAlarmInfoEx(0, f, False))
        Assert.Empty(C.cDXGetEventInfoEx(0, f, False))
        Dim arName() As String = Nothing, arCount() As Integer = Nothing, arCh() As String = Nothing
        C.cDXGetGroupInfo(0, f, arName, arCount, arCh)
        ' With no file, the group arrays stay Nothing.
        Assert.Null(arName)
        Dim lst As New ListBox
        Dim arInfo As String(,) = CType(C.cfkt_ReadDXFileInfo(f, lst), String(,))
        ' File info still returns rows for a missing file, with a channel count of 0 and an empty
        ' value in row 3.
        Assert.Equal({"MeasChannelCount", "0"}, {arInfo(5, 0), arInfo(5, 1)})
        Assert.Equal("", arInfo(3, 1))
    End Sub
End Class
