Imports System.IO

''' <summary>
''' CX readers, through cls_data, over the stand-in libDllCXFileAccess and stubs/samples/cx.txt.
''' </summary>
Public Class CXTests
    ''' <summary>
    ''' Every test in this class reads this one sample file, whose path SamplePath builds from its
    ''' name.
    ''' </summary>
    Private Shared ReadOnly Sample As String = SamplePath("cx.txt")
    ''' <summary>
    ''' Tests that open no handle themselves pass handle 0 to this reader; only
    ''' EventsThroughAnOpenHandle passes a handle it got from cDllCXopenReadFile.
    ''' </summary>
    Private ReadOnly C As New cls_data


    ' Local date and time texts of a recorder time, as the readers format them.
    Private Shared Function T(ByVal sec As Integer) As Date
        ' Turns recorder seconds since 1970 UTC into local time, so each expected date or time
        ' text follows the time zone and culture of the machine running the test.
        Return DateTimeOffset.FromUnixTimeSeconds(sec).LocalDateTime
    End Function

    <Fact>
    Public Sub HeaderInfoWithControlCounts()
        ' l collects the Integer outputs and s the String outputs of cCXGetInfo in call order;
        ' some slots, such as l(0), l(7) and s(5), are filled but not checked.
        Dim l(16) As Integer, s(15) As String
        C.cCXGetInfo(0, Sample, l(0), s(0), s(1), s(2), s(3), l(1), l(2), l(3), l(4), l(5), s(4), s(5), s(6), s(7),
                      s(8), s(9), s(10), l(6), l(7), s(11), s(12), s(13), s(14), l(8), l(9), s(15), l(10), l(11),
                      l(12), l(13), l(14), l(15), l(16))
        Assert.Equal({"Display File", "CX2000", "CX12345678", "Loop test"}, {s(0), s(1), s(2), s(3)})
        ' measured, math, extended, control channels and samples
        Assert.Equal({2, 1, 0, 1, 12}, {l(1), l(2), l(3), l(4), l(5)})
        ' The start text is the short date and the long time of the local start time, joined by
        ' one space; the test builds the expected text the same way so it passes in any culture.
        Assert.Equal(T(1700000000).ToShortDateString & " " & T(1700000000).ToLongTimeString, s(4))
        ' The value uses the current culture's decimal separator, so a culture that writes a comma
        ' expects 1,000.
        Assert.Equal("1" & Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator & "000", s(6))
        Assert.Equal("1", s(7))
        Assert.Equal(T(1700000003).ToLongTimeString, s(10))
        Assert.Equal(3, l(6))
        Assert.Equal({"Anna", "Bert", "[KEY IN]", "[REMOTE]"}, {s(11), s(12), s(13), s(14)})
        Assert.Equal({2, 6}, {l(8), l(9)})
        ' The comparison is exact, so the two trailing spaces must be there.
        Assert.Equal("Furnace [2]  ", s(15))
        ' alarms, messages, alarm levels, control-mode records, time/PV events
        Assert.Equal({1, 2, 4, 1, 1}, {l(10), l(11), l(14), l(15), l(16)})

        ' The file info is a two-column table with names in column 0 and value texts in column 1;
        ' row 8 holds the same control channel count that cCXGetInfo returned in l(4).
        Dim info(,) As String = C.cfkt_ReadCXFileInfo(Sample, Nothing)
        Assert.Equal(33, info.GetLength(0))
        Assert.Equal("CtrlChannelCount", info(8, 0))
        Assert.Equal("1", info(8, 1))
    End Sub

    <Fact>
    Public Sub ChannelInfoAndMeasuredData()
        ' These are the outputs of cCXGetChDataInfo for channel index 3, which is channel 301;
        ' only the first six are checked.
        Dim no As Short, name = "", tag = "", unit = "", typ = 0, dec = 0, color = 0, yAx = 0, lin = 0, lMin = 0, lMax = 0, dt = 0
        Dim dMin As Double, dMax As Double
        C.cCXGetChDataInfo(0, Sample, 3, no, name, tag, unit, typ, dec, color, dMin, dMax, yAx, lin, lMin, lMax, dt)
        Assert.Equal({"301", "CH301", "LOOP1-PV", "%", "3", "1"}, {CStr(no), name, tag, unit, CStr(typ), CStr(dec)})

        ' The file elements give the GetMeasData inputs; columns 1 to 4, one spare at the end.
        Dim el(,) As String = C.cCXGetFileElements(0, Sample)
        ' There is one row per channel: column 0 holds the channel number and column 2 the unit,
        ' and columns 3 to 5 feed the decimal, type and linearisation arrays below.
        Assert.Equal(4, el.GetLength(0))
        Assert.Equal({"101", "kg", "2", "1"}, {el(2, 0), el(2, 2), el(2, 3), el(2, 4)})
        Dim chNo(5) As String, decs(5) As Integer, types(5) As Integer, lins(5) As Integer
        For i = 0 To 3
            chNo(i + 1) = el(i, 0) : decs(i + 1) = CInt(el(i, 3)) : types(i + 1) = CInt(el(i, 4)) : lins(i + 1) = CInt(el(i, 5))
        Next
        ' n is the sample's count of 12 samples, which the header test reads as l(5); each time
        ' array gets one entry per sample, and each value array has rows 0 to 12 and columns 0 to
        ' 4, so vMin(12, 3) is a valid cell.
        Dim n = 12
        Dim sDate(n - 1) As String, sTime(n - 1) As String, sEasy(n - 1) As String, sMsec(n - 1) As String
        Dim vMin(n, 4) As Double, vMax(n, 4) As Double, alarms(n, 4) As String
        C.cCXGetMeasData(0, Sample, chNo, n, decs, sDate, sTime, sEasy, sMsec, vMin, vMax, types, alarms, lins)
        ' Column c holds the values of file element c - 1; a sample with a min/max pair fills vMin
        ' and vMax differently, as row 1 does with 20.0 and 20.5.
        Assert.Equal({1.0, 20.0, 20.5}, {vMin(0, 1), vMin(1, 1), vMax(1, 1)})
        Assert.Equal({100.0, 1000.0}, {vMin(2, 2), vMax(3, 2)})   ' log channel
        Assert.Equal(31.6227766, vMin(1, 2), 7)                    ' 10 ^ 1.5
        Assert.Equal({1011.0, 1011.5}, {vMin(12, 3), vMax(12, 3)})                ' long data
        Assert.Equal({"1", "0"}, {alarms(4, 1), alarms(7, 1)})
        ' The millisecond text is the long time followed by three millisecond digits, so a whole
        ' second ends in .000.
        Assert.Equal(T(1700000011).ToLongTimeString & ".000", sMsec(11))

        ' The list with an include list: masked by default, real with bDemoVersion False.
        Dim inc() As String = {"101", "301"}
        ' The Ex reader returns one flat list in which all samples of the first included channel
        ' come before those of the next: 2 channels times 12 samples gives 24 items, and item 12
        ' is the first item of channel 301.
        Dim lst = C.cCXGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, inc)
        Assert.Equal(24, lst.Count)
        Assert.Equal({101, 301}, {lst(0).Channel, lst(12).Channel})
        ' In the default mode some items are masked: item 0 reads 0.0 instead of the real 1000.0
        ' and item 5's date reads DEMO, while item 1 keeps its real value 1001.0.
        Assert.Equal({0.0, 1001.0}, {lst(0).ValueMin, lst(1).ValueMin})
        Assert.Equal("DEMO", lst(5).sDate)
        lst = C.cCXGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, inc, Nothing, False)
        Assert.Equal({1000.0, 1000.5, 50.0}, {lst(0).ValueMin, lst(0).ValueMax, lst(12).ValueMin})
        ' sDate is the local short date, while lTimeInSec keeps the raw recorder second
        ' 1700000005.
        Assert.Equal(T(1700000005).ToShortDateString, lst(5).sDate)
        Assert.Equal(1700000005L, lst(5).lTimeInSec)
    End Sub

    <Fact>
    Public Sub AlarmsWithEndAndAcknowledge()
        Dim ch = 0, startNo = 0, lvl = 0, endNo = 0, ackNo = 0
        Dim sd = "", st = "", typ = "", typShort = "", act = "", ed = "", et = "", ad = "", at = "", ackAct = "", ackUser = ""
        C.cCXGetAlarmInfo(0, Sample, 0, ch, startNo, sd, st, typ, typShort, lvl, act, endNo, ed, et, ackNo, ad, at, ackAct, ackUser)
        ' The start, end and acknowledge numbers 3, 6 and 4 match the times 1700000003, 1700000006
        ' and 1700000004 that are checked below.
        Assert.Equal({1, 3, 2, 6, 4}, {ch, startNo, lvl, endNo, ackNo})
        Assert.Equal({"Absolute value High", "H", "ON", "Key entry", "1"}, {typ, typShort, act, ackAct, ackUser})
        Assert.Equal(T(1700000006).ToLongTimeString & ".000", et)
        ' The acknowledge time has a half second, so its millisecond text ends in .500.
        Assert.Equal(T(1700000004).ToLongTimeString & ".500", at)

        ' With False no value is masked; the sample holds one alarm, and its single record carries
        ' both the start time and the end time.
        Dim lst = C.cCXGetAlarmInfoEx(0, Sample, False)
        Assert.Equal(1, lst.Count)
        Assert.Equal({"CH001", T(1700000003).ToLongTimeString, T(1700000006).ToLongTimeString},
                     {lst(0).sAlarmChannelName, lst(0).sAlarmStartTime, lst(0).sAlarmEndTime})
        Assert.Equal(1700000006L, lst(0).lAlarmEndTimeInSec)
        ' Called without the flag, the reader masks the end time as DEMO.
        Assert.Equal("DEMO", C.cCXGetAlarmInfoEx(0, Sample)(0).sAlarmEndTime)
    End Sub

    <Fact>
    Public Sub EventsThroughAnOpenHandle()
        Dim h As Integer
        ' A successful open returns 0 and puts the handle in h.
        Assert.Equal(0, C.cDllCXopenReadFile(Sample, h))
        Dim scan = 0, msgNo = 0, grp = 0, sd = "", st = "", typ = "", text = "", user = ""
        C.cCXGetEventInfo(h, Sample, 1, scan, sd, st, typ, msgNo, text, user, grp)
        Assert.Equal({7, 5, 2}, {scan, msgNo, grp})
        Assert.Equal({"Remote entry", "Door open", "Bert", T(1700000007).ToLongTimeString & ".000"}, {typ, text, user, st})

        ' The handle stays open for the next reader.
        Dim lst = C.cCXGetEventInfoEx(h, Sample, False)
        C.cDllCXcloseReadFile(h)
        Assert.Equal(2, lst.Count)
        Assert.Equal({"Start heating", "Key entry"}, {lst(0).sEventStr, lst(0).sEventActDataType})
        ' The event time 1700000001.250 is split into whole seconds and milliseconds, and
        ' sEventTimeWithMsec shows the same 250.
        Assert.Equal({1, 1700000001, 250}, {lst(0).lEventGroupID, CInt(lst(0).lTimeInSec), CInt(lst(0).lTimeInMSec)})
        Assert.Equal(T(1700000001).ToLongTimeString & ".250", lst(0).sEventTimeWithMsec)
        ' With handle 0 and the default mode, the event text is masked as DEMO.
        Assert.Equal("DEMO", C.cCXGetEventInfoEx(0, Sample)(0).sEventStr)
    End Sub

    <Fact>
    Public Sub ControlModeInfo()
        Dim dataNo = 0, loopNo = 0
        Dim s(12) As String
        ' The whole String array is compared in one Assert, so its order must follow the order of
        ' the ByRef arguments in this call.
        C.cCXGetCtrlModeInfo(0, Sample, 0, dataNo, s(0), s(1), s(2), s(3), s(4), s(5), s(6), loopNo, s(7), s(8), s(9), s(10), s(11), s(12))
        Assert.Equal({5, 1}, {dataNo, loopNo})
        Assert.Equal({T(1700000005).ToShortDateString, T(1700000005).ToLongTimeString & ".000", "ON", "OFF", "OFF", "OFF", "ON",
                      "RUN", "AUTO", "PROG", "LOOP1", "Ramp 1", "LOCAL"}, s)
    End Sub

    <Fact>
    Public Sub TimeAndPVEvent()
        Dim onNo = 0, offNo = 0, lvl = 0, loopNo = 0, od = "", ot = "", fd = "", ft = "", typ = "", kind = ""
        ' Time/PV event 0 turns on at 1700000004 and off at 1700000008; each time text ends in
        ' .000 because both are whole seconds.
        C.cCXGetTPVEventInfo(0, Sample, 0, onNo, od, ot, offNo, fd, ft, typ, lvl, loopNo, kind)
        Assert.Equal({4, 8, 1, 1}, {onNo, offNo, lvl, loopNo})
        Assert.Equal({T(1700000004).ToLongTimeString & ".000", T(1700000008).ToLongTimeString & ".000", "Absolute value High", "PV"},
                     {ot, ft, typ, kind})
    End Sub

    <Fact>
    Public Sub BatchAndGroups()
        Dim flag = 0, lot = 0, count = 0
        Dim name = "", app = "", startAct = "", startUser = "", stopAct = "", stopUser = "", l1 = "", l2 = "", l3 = ""
        ' The batch comments come back as the returned list, while the batch header is filled
        ' through the ByRef arguments; count equals the list's length, 2.
        Dim lst = C.cCXGetBatchInfo(0, Sample, flag, name, lot, app, startAct, startUser, stopAct, stopUser, l1, l2, l3, count)
        Assert.Equal({1, 42, 2}, {flag, lot, count})
        Assert.Equal({"Charge A", "Hardening", "[KEY IN]", "Anna", "[REMOTE]", "Bert", "Level one", "Level two", "Level three"},
                     {name, app, startAct, startUser, stopAct, stopUser, l1, l2, l3})
        Assert.Equal(2, lst.Count)
        Assert.Equal({"Oven unloaded", "Bert", T(1700000009).ToLongTimeString}, {lst(1).sBatchComment, lst(1).sbatchCoomentUser, lst(1).sBatchCommentTime})
        Assert.Equal({2, 500}, {lst(1).lBatchCommentNo, lst(1).lBatchCommentTimeInMSec})

        ' Group 1 is not valid: only group 0 is filled.
        Dim gName() As String = Nothing, gCount() As Integer = Nothing, gChannels() As String = Nothing
        ' The three arrays start as Nothing and the call allocates them, so their length shows how
        ' many groups were filled.
        C.cCXGetGroupInfo(0, Sample, gName, gCount, gChannels)
        Assert.Equal(1, gName.Length)
        ' The channel list is comma-separated text that ends with a comma, here with the entries 1
        ' and 301.
        Assert.Equal({"Furnace", "2", "1,301,"}, {gName(0), CStr(gCount(0)), gChannels(0)})
    End Sub

    <Fact>
    Public Sub MissingFileGivesEmptyResults()
        ' The test never creates this file in the temp folder.
        Dim missing = Path.Combine(Path.GetTempPath(), "no_such_cx_file.txt")
        ' h starts at 5 so the test can see a failed open reset it to 0; for the missing file the
        ' open returns 7.
        Dim h As Integer = 5
        Assert.Equal(7, C.cDllCXopenReadFile(missing, h))
        Assert.Equal(0, h)
        ' Closing handle 0 after a failed open must not throw.
        C.cDllCXcloseReadFile(h)

        ' The header is read after cCXClearValues; for the missing file the checked counts stay 0
        ' and the checked texts stay empty.
        C.cCXClearValues()
        Dim l(16) As Integer, s(15) As String
        C.cCXGetInfo(0, missing, l(0), s(0), s(1), s(2), s(3), l(1), l(2), l(3), l(4), l(5), s(4), s(5), s(6), s(7),
                      s(8), s(9), s(10), l(6), l(7), s(11), s(12), s(13), s(14), l(8), l(9), s(15), l(10), l(11),
                      l(12), l(13), l(14), l(15), l(16))
        Assert.Equal({0, 0, 0, 0, 0}, {l(1), l(4), l(5), l(15), l(16)})
        Assert.Equal({"", "", ""}, {s(1), s(2), s(15)})
        Assert.Empty(C.cCXGetAlarmInfoEx(0, missing))
        Assert.Empty(C.cCXGetEventInfoEx(0, missing))
        ' Passing Nothing for all four time arrays is accepted when the file cannot be read.
        Assert.Empty(C.cCXGetMeasDataEx(0, missing, Nothing, Nothing, Nothing, Nothing))
        ' For a missing file the file elements come back as an array with zero rows, not as
        ' Nothing.
        Assert.Equal(0, C.cCXGetFileElements(0, missing).GetLength(0))
    End Sub
End Class
