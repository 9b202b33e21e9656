Imports System.IO

''' <summary>
''' The DXADV readers through cls_data's cDXADV* members on the stand-in library, reading
''' stubs/samples/dxadv.txt or variants of it in a temp folder (a later key overrides an earlier one).
''' </summary>
Public Class DXADVTests
    ''' <summary>
    ''' Tests that drive cls_data's DXADV readers against a sample recording and check the values
    ''' they return. Some tests read the sample as it is. Others use WithLines to append key=value
    ''' lines to a copy in a fresh temp folder, so a single sample covers many cases because a later
    ''' key overrides an earlier one. T0 is the first sample's time, and the expected date and time
    ''' texts are built from it with the current culture, so the assertions follow the machine's
    ''' locale. xUnit builds a new class instance for each test, so no two tests share cd.
    ''' </summary>
    Private Shared ReadOnly T0 As New DateTime(2024, 3, 1, 10, 0, 0)
    Private ReadOnly cd As New cls_data

    ''' <summary>
    ''' WithLines only reads this file and never writes to it, so the tests can share the sample
    ''' without affecting each other.
    ''' </summary>
    Private Shared ReadOnly Sample As String = SamplePath("dxadv.txt")

    ''' <summary>A copy of the sample in a fresh temp folder, with extra lines appended.</summary>
    Private Shared Function WithLines(ParamArray lines() As String) As String
        ' A GUID-named folder per call keeps copies from colliding even when tests run in
        ' parallel. The file name stays fixed as rec.txt, which is what lets SettingCommandExport
        ' predict rec_setting.txt beside it. The folders are left behind after the run.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dxadv_" & System.Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim f As String = Path.Combine(dir, "rec.txt")
        ' The appended text is LF, the lines joined by LF, then a final LF. With no lines, as
        ' WithLines() is called, this adds two line feeds and leaves the sample keys unchanged.
        File.WriteAllText(f, File.ReadAllText(Sample) & vbLf & String.Join(vbLf, lines) & vbLf)
        Return f
    End Function

    <Fact>
    Public Sub HeaderInfo()
        Dim crc, meas, math, ext, valid, trigNo, userInfo, grpNum, chInGrp, alarms, events, blocks, alarmOn, levels, logs, signs As Integer
        Dim fType, dev, serial, msg, tStart, tEnd, rate, corr, trigDT, trigD, trigT, sUser, eUser, sBy, eBy, sCond, eCond, grpName, sDate, sMsec, sEasy As String
        ' trigTime 1709287206 is T0 plus 6 s, as the trigT assertion shows. interval=50 comes back
        ' in rate as 0.050 with three decimals, where the sample itself gives 1.000.
        cd.cDXADVGetInfo(0, WithLines("interval=50", "trigTime=1709287206"), crc, fType, dev, serial, msg, meas, math, ext, valid, tStart, tEnd, rate, corr,
                        trigDT, trigD, trigT, trigNo, userInfo, sUser, eUser, sBy, eBy, sCond, eCond, grpNum, chInGrp,
                        grpName, alarms, events, blocks, alarmOn, levels, sDate, sMsec, sEasy, "", logs, signs)
        Assert.Equal("Display File", fType)
        Assert.Equal("DX2040", dev.Trim())
        Assert.Equal("S5A812345", serial.Trim())
        Assert.Equal(T0.ToShortDateString & " " & T0.ToLongTimeString, tStart)
        ' Twelve valid samples one second apart run from T0 to T0 + 11 s, which gives the end
        ' text.
        Assert.Equal(T0.AddSeconds(11).ToShortDateString & " " & T0.AddSeconds(11).ToLongTimeString, tEnd)
        Assert.Equal({T0.ToLongTimeString, T0.AddSeconds(6).ToLongTimeString}, {sEasy, trigT})
        Assert.Equal("0" & gl_sDecSeparator & "050", rate)
        Assert.Equal({2, 1, 0, 12}, {meas, math, ext, valid})
        Assert.Equal("Admin", sUser.Trim())
        Assert.Equal("Operator", eUser.Trim())
        Assert.Equal("[KEY IN]", sBy)
        Assert.Equal({2, 10, 2, 2, 4, 1, 1}, {grpNum, chInGrp, alarms, events, levels, logs, signs})
        ' Each group name is padded and followed by its channel count in brackets and two spaces.
        ' The pattern allows for any padding width.
        Assert.Matches("^Oven +\[2\]  Energy +\[1\]  $", grpName)
    End Sub

    <Fact>
    Public Sub ChannelInfoAndMeasDataArrays()
        ' Samples from 23:59:55 (T0 + 50395 s), so the last seven fall after midnight.
        Dim t1 As Date = T0.AddSeconds(50395)
        ' Enumerable.Range gives twelve consecutive seconds from 1709337595. The name override
        ' makes channel index 0 the one that column 1 selects as "5" below.
        Dim f As String = WithLines("channel.0.name=CH005", "data.time=" & String.Join(",", Enumerable.Range(1709337595, 12)))
        Dim no As Short, name, tag, unit As String, chTyp, dec, col, yAx, lin, lMin, lMax, dType As Integer, dMin, dMax As Double
        ' The out values are overwritten on each pass, so after the loop they hold channel index
        ' 2. Index 1 can only be checked inside the loop.
        For c As Integer = 0 To 2
            cd.cDXADVGetChDataInfo(0, f, c, no, name, tag, unit, chTyp, dec, col, dMin, dMax, yAx, lin, lMin, lMax, dType)
            ' Channel index 1 is channel 2, with lin 4 and a log range from -2 to 3.
            If c = 1 Then Assert.Equal({2, 4, -2, 3}, {CInt(no), lin, lMin, lMax})
        Next
        Assert.Equal({"CH101", "SUM", "kWh"}, {name, tag, unit})
        Assert.Equal({1, 2, 1}, {chTyp, dec, dType})
        Assert.Equal(100000.0, dMax)

        Dim n As Integer = 12
        ' Entries 0 and 4 are empty, and columns 1 to 3 pick the channels. decs, types and lins
        ' are indexed by the same column number.
        Dim sCh() As String = {"", "5", "2", "101", ""}
        Dim decs() As Integer = {0, 1, 0, 2, 0}
        Dim types() As Integer = {0, 0, 0, 1, 0}
        Dim lins() As Integer = {0, 1, 4, 0, 0}
        Dim sDate(n - 1), sTime(n - 1), sEasy(n - 1), sMsec(n - 1) As String
        ' 86395000 is 23:59:55 in milliseconds since midnight: 86395 s times 1000.
        sTime(0) = "86395000" : sEasy(0) = "23:59:55" : sMsec(0) = "1" & gl_sDecSeparator & "000"
        ' Row 0 receives the channel numbers and rows 1 to n the samples, so n + 1 rows are
        ' needed. Columns 1 to 3 match sCh.
        Dim vMin(n, 3), vMax(n, 3) As Double
        Dim sAlarm(n, 3) As String
        Dim h1, h2, h As Integer
        cd.cDllDXADVOpenReadFile(f, h) : h1 = h : cd.cDllDXADVCloseFile(h)
        cd.cDXADVGetMeasData(0, f, sCh, n, decs, sDate, sTime, sEasy, sMsec, vMin, vMax, types, sAlarm, lins)
        cd.cDllDXADVOpenReadFile(f, h) : h2 = h : cd.cDllDXADVCloseFile(h)
        Assert.Equal(h1, h2)   ' the reader closed the file it opened

        ' vMin(0,1) is the channel number 5 from row 0. Rows 1 and 12 are the first and last
        ' samples of column 1.
        Assert.Equal({5.0, 20.1, 25.1, 21.2}, {vMin(0, 1), vMin(1, 1), vMax(1, 1), vMin(12, 1)})
        Assert.Equal(0.0031622777, vMin(1, 2), 10)   ' 10 ^ -2.5
        ' lins(2) is 4, so column 2 comes back as powers of ten, from 1 up to 1000.
        Assert.Equal({1.0, 10.0, 100.0, 1000.0}, {vMin(2, 2), vMax(2, 2), vMax(3, 2), vMax(4, 2)})
        ' Column 3 is channel 101, read with two decimals and type 1.
        Assert.Equal({1000.0, 1011.5}, {vMin(1, 3), vMax(12, 3)})
        Assert.Equal("1", sAlarm(4, 1))
        ' sDate(0) keeps T0's date. Sample 11 is at t1 + 11 s, which is 00:00:06 on the next day,
        ' so its sTime carries the new date.
        Assert.Equal(T0.ToShortDateString, sDate(0))
        Assert.Equal(t1.AddSeconds(11).ToShortDateString & " " & t1.AddSeconds(11).ToLongTimeString, sTime(11))
        Assert.Equal(t1.AddSeconds(11).ToLongTimeString & ".000", sMsec(11))

        ' The clock set 60 s forward after sample 5: the times read from the file are kept.
        f = WithLines("timeChangeCnt=1", "data.time=" & String.Join(",", {0, 1, 2, 3, 4, 5, 66, 67, 68, 69, 70, 71}.Select(Function(s) 1709287200 + s)))
        ' Index 0 is reset to 10:00:00, which is 36000 s times 1000 in milliseconds.
        sTime(0) = "36000000" : sEasy(0) = "10:00:00" : sMsec(0) = "1" & gl_sDecSeparator & "000"
        cd.cDXADVGetMeasData(0, f, sCh, n, decs, sDate, sTime, sEasy, sMsec, vMin, vMax, types, sAlarm, lins)
        Assert.Equal({T0.AddSeconds(5).ToLongTimeString & ".000", T0.AddSeconds(66).ToLongTimeString & ".000"}, {sMsec(5), sMsec(6)})
    End Sub

    <Fact>
    Public Sub MeasDataListWithIncludeMaskedAndReal()
        Dim f As String = Sample
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        ' Two included channels times twelve samples gives 24 entries. The default call masks some
        ' entries, so entry 5 carries 0 and the date text DEMO.
        Dim masked = cd.cDXADVGetMeasDataEx(0, f, sDate, sTime, sEasy, sMsec, {"1", "101"})
        Assert.Equal(24, masked.Count)
        Assert.Equal(0.0, masked(5).ValueMin)
        Assert.Equal("DEMO", masked(5).sDate)
        ' Nothing for the exclude list and False for masking returns the real values. Entries are
        ' ordered channel by channel, so entry 12 is channel 101's first sample.
        Dim real = cd.cDXADVGetMeasDataEx(0, f, sDate, sTime, sEasy, sMsec, {"1", "101"}, Nothing, False)
        Assert.Equal({1, 101}, {real(0).Channel, real(12).Channel})
        Assert.Equal({20.1, 25.1, 1000.0, 1000.5}, {real(0).ValueMin, real(0).ValueMax, real(12).ValueMin, real(12).ValueMax})
        Assert.Equal(T0.AddSeconds(5).ToLongTimeString & ".000", real(5).sTime)
        ' lTimeInSec is T0 + 5 s as Unix seconds: 1709287200 + 5.
        Assert.Equal(CLng(1709287205), real(5).lTimeInSec)
    End Sub

    <Fact>
    Public Sub AlarmsAndEvents()
        ' alarmmsec=50 adds .050 to alarm 1's time, and type 9 gives alarm 0 a type with no text.
        Dim f As String = WithLines("alarm.1.alarmmsec=50", "alarm.0.type=9")
        Dim chNo, startNo, level As Integer, aDate, aTime, aType, aShort, aAct As String
        cd.cDXADVGetAlarmInfo(0, f, 1, chNo, startNo, aDate, aTime, aType, aShort, level, aAct)
        ' For the same alarm, chNo here holds 3, while the list form below gives lAlarmChannelNo
        ' 101.
        Assert.Equal({3, 9, 2}, {chNo, startNo, level})
        Assert.Equal({"Absolute value Low", "L", "OFF", T0.AddSeconds(9).ToLongTimeString & ".050"}, {aType, aShort, aAct, aTime})
        cd.cDXADVGetAlarmInfo(0, f, 0, chNo, startNo, aDate, aTime, aType, aShort, level, aAct)   ' type 9: unknown
        ' The unknown type leaves both texts empty, and the call does not fail.
        Assert.Equal({"", ""}, {aType, aShort})

        Dim alarms = cd.cDXADVGetAlarmInfoEx(0, f)
        Assert.Equal(2, alarms.Count)
        ' The default call masks entry 0's type as DEMO, and entry 1 keeps its real type.
        Assert.Equal({"DEMO", "Absolute value Low"}, {alarms(0).sAlarmType, alarms(1).sAlarmType})
        Assert.Equal(101, alarms(1).lAlarmChannelNo)

        Dim scan, msgNo, uInfo As Integer, eDate, eTime, eType, eStr, eUser, actDate, actTime, actType As String
        cd.cDXADVGetEventInfo(0, f, 1, scan, eDate, eTime, eType, msgNo, uInfo, eStr, eUser, actDate, actTime, actType)
        Assert.Equal({8, 5, 2}, {scan, msgNo, uInfo})
        Assert.Equal({"Door open", "Operator", "Remote entry"}, {eStr, eUser, eType})

        Dim events = cd.cDXADVGetEventInfoEx(0, f)
        Assert.Equal(2, events.Count)
        ' lTimeInSec is T0 + 2 s. lTimeInMSec is 0 here, even though the action time text carries
        ' .045.
        Assert.Equal({CLng(1709287202), 0L}, {events(0).lTimeInSec, events(0).lTimeInMSec})
        Assert.Equal(T0.AddSeconds(2).ToLongTimeString & ".045", events(0).sEventActTime)
        Assert.Equal("Key entry", events(0).sEventActDataType)
    End Sub

    <Fact>
    Public Sub BatchInfoAndGroups()
        Dim flag, lot As Integer
        Dim bName, app, c1, c2, c3, sAct, sUser, eAct, eUser, t1, t2, t3, t4, t5, t6, t7, t8, u1, tm1, u2, tm2, u3, tm3 As String
        Dim rows = cd.cDXADVGetBatchInfo(0, Sample, flag, bName, lot, app, c1, c2, c3, sAct, sUser, eAct, eUser,
                                         t1, t2, t3, t4, t5, t6, t7, t8, u1, tm1, u2, tm2, u3, tm3)
        Assert.Equal({1, 42}, {flag, lot})
        Assert.Equal({"BATCH-0815", "Start ok", "Check done", "Operator", "Widget A", "Early", "[AUTO]"}, {bName, c1, c2, u2, t1, t2, eAct})
        Assert.Equal(T0.AddSeconds(1).ToString, tm1)
        ' Rows 0 to 2 are the comments and rows 3 and 4 the text entries, so row 4 is the second
        ' text.
        Assert.Equal(5, rows.Count)   ' three comment rows, two text rows
        Assert.Equal({"Shift", "Early"}, {rows(4).sBatchTextTitel, rows(4).sbatchText})
        Assert.Equal("Admin", rows(0).sbatchCoomentUser)

        Dim gNames(), gChannels() As String, gCounts() As Integer
        cd.cDXADVGetGroupInfo(0, Sample, gNames, gCounts, gChannels)
        Assert.Equal({"Oven", "Energy"}, {gNames(0).Trim(), gNames(1).Trim()})
        Assert.Equal({2, 1}, gCounts)
        ' Each channel number is followed by a comma, including the last one.
        Assert.Equal({"1,2,", "101,"}, gChannels)
    End Sub

    <Fact>
    Public Sub LoginUsers()
        Dim names(), ids(), pws() As String
        Assert.True(cd.cDXADVGetUserInfo(Sample, names, ids, pws))
        Assert.Equal({"Admin", "ID01", "secret"}, {names(0), ids(0), pws(0)})
        Assert.Single(names)
    End Sub

    <Fact>
    Public Sub LogAndSignatures()
        Dim logs = cd.cDXADVGetLogInfoEx(0, Sample)
        Assert.Single(logs)
        Assert.Equal({"Login", "Key entry", "Key login", "Terminal 1", "Admin"},
                     {logs(0).sLogAction, logs(0).sLogFactor, logs(0).sLogStr, logs(0).sLogSubStr, logs(0).sLogUser})
        ' The log time is T0 plus 250 ms, which appears as the .250 suffix below.
        Assert.Equal({17L, 1709287200L, 250L}, {CLng(logs(0).logSerial), logs(0).lTimeInSec, logs(0).lTimeInMSec})
        Assert.Equal(T0.ToLongTimeString & ".250", logs(0).sLogTimeWithMsec)

        Dim signs = cd.cDXADVFAGetSignEx(0, Sample)
        Assert.Single(signs)
        Assert.Equal({"Pass", "Admin", "Approved"}, {signs(0).sSignStatus, signs(0).sSignUser, signs(0).sSignComment})
        Assert.Equal(T0.AddSeconds(100).ToShortDateString, signs(0).sSignDate)
    End Sub

    <Fact>
    Public Sub CC1Data()
        Dim points = cd.cDXADVGetCC1Data(0, Sample)
        Assert.Equal(3, points.Count)
        Assert.Equal({1, 1}, {points(1).ChannelNo, points(1).SETCount})
        Assert.Equal({100.0, 100.3}, {points(1).TrueValue, points(1).MeasuredValue})
        ' Excluding channel 1 empties the list, so each of the three points belongs to channel 1.
        Assert.Empty(cd.cDXADVGetCC1Data(0, Sample, Nothing, {"1"}))
    End Sub

    <Fact>
    Public Sub SettingCommandExport()
        Dim f As String = WithLines()
        Dim target As String = ""
        ' target is passed in empty and comes back set to the export path.
        Dim text As String = cd.cDXADVExportSettingCommand(0, f, target)
        Assert.Equal(Path.Combine(Path.GetDirectoryName(f), "rec_setting.txt"), target)
        ' Each command line ends in CRLF, including the last one.
        Assert.Equal("SR001,VOLT,20V" & vbCrLf & "SA001,1,H,1500" & vbCrLf, text)
    End Sub

    <Fact>
    Public Sub FileElementsAndFileInfo()
        Dim el As String(,) = cd.cDXADVGetFileElements(0, Sample)
        ' One row per channel, three in all. Row 1 is channel 2, named CH002 with unit Pa, and row
        ' 2 is channel 101.
        Assert.Equal(3, el.GetLength(0))
        Assert.Equal({"2", "CH002", "Pa", "0", "0", "4"}, {el(1, 0), el(1, 1), el(1, 2), el(1, 3), el(1, 4), el(1, 5)})
        Assert.Equal({"101", "2", "1"}, {el(2, 0), el(2, 3), el(2, 4)})

        Dim lb As New ListBox
        Dim info As String(,) = cd.cfkt_ReadDXADVFileInfo(Sample, lb)
        ' The list box gets one line per info row, in the form "Key: value".
        Assert.Equal(info.GetLength(0), lb.Items.Count)
        Assert.Contains("SerialNo: S5A812345", lb.Items.Cast(Of String)())
        Assert.Contains("SampleRate: 1" & gl_sDecSeparator & "000", lb.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub MissingFileGivesEmptyResults()
        Dim f As String = Path.Combine(Path.GetTempPath(), "no_such_dxadv_file.txt")
        Dim crc, meas, math, ext, valid, trigNo, userInfo, grpNum, chInGrp, alarms, events, blocks, alarmOn, levels As Integer
        Dim fType, dev, serial, msg, tStart, tEnd, rate, corr, trigDT, trigD, trigT, sUser, eUser, sBy, eBy, sCond, eCond, grpName, sDate, sMsec As String
        cd.cDXADVGetInfo(0, f, crc, fType, dev, serial, msg, meas, math, ext, valid, tStart, tEnd, rate, corr,
                        trigDT, trigD, trigT, trigNo, userInfo, sUser, eUser, sBy, eBy, sCond, eCond, grpNum, chInGrp,
                        grpName, alarms, events, blocks, alarmOn, levels, sDate, sMsec)
        ' Trim would throw on Nothing, so these calls also check that the reader sets these
        ' outputs to strings when the file is missing.
        Assert.Equal({"", "", ""}, {serial.Trim(), dev.Trim(), grpName})
        Assert.Equal({0, 0}, {valid, meas})
        Dim a(), b(), c(), d() As String
        ' A missing file gives empty lists, False, an empty string and a zero-length array, not
        ' exceptions.
        Assert.Empty(cd.cDXADVGetMeasDataEx(0, f, a, b, c, d))
        Assert.Empty(cd.cDXADVGetAlarmInfoEx(0, f))
        Assert.Empty(cd.cDXADVGetEventInfoEx(0, f))
        Assert.Empty(cd.cDXADVGetLogInfoEx(0, f))
        Assert.False(cd.cDXADVGetUserInfo(f, a, b, c))
        Assert.Equal("", cd.cDXADVExportSettingCommand(0, f, ""))
        Assert.Equal(0, cd.cDXADVGetFileElements(0, f).Length)
    End Sub
End Class
