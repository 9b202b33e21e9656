Imports System.IO

''' <summary>
''' The MX members of cls_data over the stand-in libDllMXFileAccess and stubs/samples/mx.txt.
''' </summary>
Public Class MXTests
    Private ReadOnly Api As New cls_data
    ''' <summary>
    ''' SamplePath climbs from the test assembly's folder to the first one holding "stubs". Being
    ''' Shared, the path is worked out once for the class, while xUnit gives each test a new
    ''' instance and so a new Api.
    ''' </summary>
    Private Shared ReadOnly Sample As String = SamplePath("mx.txt")


    ''' <summary>Local time of a recorder time, as the readers show it.</summary>
    Private Shared Function Local(ByVal sec As Integer, ByVal ms As Integer) As Date
        ' Turns recorder seconds and milliseconds since 1970 UTC into local time. For example,
        ' Local(1700000000, 750) is the local time 750 ms after that second.
        Return New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(sec).AddMilliseconds(ms).ToLocalTime
    End Function

    ''' <summary>
    ''' Reads the whole header both as separate out values and as a table, and checks that the two
    ''' views agree.
    ''' </summary>
    <Fact>
    Public Sub HeaderInfo()
        Dim crc, chCount, dataCount, grpNum, chInGrp, alarmNum, markNum, userFlag, unitNum As Integer
        Dim refFiles As Long
        Dim fType, dev, serial, status, post, msg, sCount, sDate, eDate, rate, startR, stopR, creator, grp, sMsec, eMsec, sEasy, eEasy, sSec, sMs As String
        Api.cMXGetInfo(0, Sample, crc, fType, dev, serial, status, post, msg, chCount, dataCount, sCount, sDate, eDate, rate, startR, stopR, creator,
                  grpNum, chInGrp, grp, alarmNum, markNum, userFlag, unitNum, sMsec, eMsec, refFiles, sEasy, eEasy, sSec, sMs)

        Assert.Equal({"Display File", "MX100", "S5MX00123", "Complete", "Lab 2", "Boiler test run", "MX Logger"}, {fType, dev, serial, status, post, msg, creator})
        Assert.Equal({0, 3, 12, 2, 10, 2, 2, 1, 2}, {crc, chCount, dataCount, grpNum, chInGrp, alarmNum, markNum, userFlag, unitNum})
        Assert.Equal(3L, refFiles)
        Assert.Equal("12", sCount)
        ' The expected text is built with the current culture, so the test also passes where the
        ' decimal sign is a comma.
        Assert.Equal((0.5).ToString("0.000"), rate)
        ' The two trailing spaces are part of the expected group text, so trimming it in the
        ' reader would fail this check.
        Assert.Equal({"Manual", "Black Out", "Boiler [2]  "}, {startR, stopR, grp})
        Dim st As Date = Local(1700000000, 750), en As Date = Local(1700000006, 250)
        Assert.Equal({st.ToShortDateString, st.ToLongTimeString, st.ToLongTimeString & ".750"}, {sDate, sEasy, sMsec})
        Assert.Equal({en.ToShortDateString, en.ToLongTimeString, en.ToLongTimeString & ".250"}, {eDate, eEasy, eMsec})
        ' sMs is seconds times 1000 plus the milliseconds: 1700000000 × 1000 + 750 =
        ' 1700000000750.
        Assert.Equal({"1700000000", "1700000000750"}, {sSec, sMs})

        ' The same header as label/value rows and ListBox lines.
        Dim lb As New ListBox
        Dim info(,) As String = CType(Api.cfkt_ReadMXFileInfo(Sample, lb), String(,))
        ' There is one ListBox line for each row of the table.
        Assert.Equal(info.GetLength(0), lb.Items.Count)
        Assert.Equal({"DeviceType", "MX100"}, {info(2, 0), info(2, 1)})
        Assert.Contains("SampleRate: " & rate, lb.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub ChannelInfoAndMeasuredData()
        Dim h As Integer
        ' A return of 0 means the file opened, and h is the handle for the calls up to the close.
        Assert.Equal(0, Api.cDllMXOpenReadFile(Sample, h))
        Dim no As Short
        Dim comment, tag, unit As String
        Dim chType, dec, color As Integer
        Dim min, max, oMin, oMax, rMin, rMax As Double
        ' Index 2 asks for the third channel, whose recorder number is 5.
        Api.cMXGetChDataInfo(h, Sample, 2, no, comment, tag, unit, chType, dec, color, min, max, oMin, oMax, rMin, rMax)
        Assert.Equal(5S, no)
        Assert.Equal({"Flow", "FI-105", "m3/h"}, {comment, tag, unit})
        Assert.Equal({1, 0, 16711680}, {chType, dec, color})
        Assert.Equal({0.0, 500.0, 4.0, 20.0, 0.0, 500.0}, {min, max, oMin, oMax, rMin, rMax})

        ' Columns 1 and 2 read channel indexes 0 and 2, as the file elements give them.
        Dim el(,) As String = CType(Api.cMXGetFileElements(h, Sample), String(,))
        Assert.Equal({"0", "Inlet temp", "°C", "1", "1"}, {el(0, 0), el(0, 1), el(0, 2), el(0, 3), el(0, 4)})
        ' Slots 0 and 3 stay empty, so data columns 1 and 2 follow chIdx positions 1 and 2 and
        ' column 0 is unused. Element rows 0 and 2 give their channel index here and their
        ' decimals on the next line.
        Dim chIdx() As String = {"", el(0, 0), el(2, 0), ""}
        Dim decs() As Integer = {0, CInt(el(0, 3)), CInt(el(2, 3))}
        Dim n As Integer = 12
        ' VB array bounds are upper bounds, so each array has 13 slots, 0 to 12, and row 12 is
        ' read below.
        Dim sDate(n), sTime(n), sEasy(n), sMsec(n) As String
        Dim data(n, 2) As Double
        Dim types(2) As Integer
        Dim alarms(n, 2) As String
        Api.cMXGetMeasData(h, Sample, chIdx, n, decs, sDate, sTime, sEasy, sMsec, data, types, alarms)
        Api.cDllMXCloseReadFile(h)

        Assert.Equal({0.0, 21.5, 24.9, 2.0, 310.0, 313.0}, {data(0, 1), data(1, 1), data(12, 1), data(0, 2), data(1, 2), data(12, 2)})
        Assert.Equal({1, 0}, {types(1), types(2)})
        Assert.Equal({"0", "1"}, {alarms(5, 1), alarms(6, 1)})
        ' Samples are 0.5 s apart from 1700000000.750, so sample 1 falls at 1700000001.250.
        Dim t As Date = Local(1700000001, 250)
        ' sTime has the milliseconds added, while sEasy leaves them off and sMsec holds them
        ' alone.
        Assert.Equal({t.ToShortDateString, t.ToLongTimeString & ".250", t.ToLongTimeString, "250"}, {sDate(1), sTime(1), sEasy(1), sMsec(1)})
    End Sub

    <Fact>
    Public Sub MeasuredDataAsList()
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        ' Masked by default: every 5th sample is zero and "DEMO".
        Dim l = Api.cMXGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, {"5"})
        ' This is one entry per sample, because only channel 5 was asked for.
        Assert.Equal(12, l.Count)
        Assert.All(l, Sub(v) Assert.Equal(5, v.Channel))
        Assert.Equal({0.0, 312.0, 0.0}, {l(0).ValueMin, l(1).ValueMax, l(5).ValueMin})
        ' The masking also reaches the out arrays, and sDate is sized to the sample count.
        Assert.Equal({"DEMO", "DEMO"}, {l(0).sDate, sDate(5)})
        Assert.Equal(12, sDate.Length)

        ' Real values with the caller's False; the exclude list drops channel 1.
        l = Api.cMXGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, Nothing, {"1"}, False)
        ' This is 12 samples × 2 channels once channel 1 is dropped.
        Assert.Equal(24, l.Count)
        Dim v6 = l(6)
        ' The list is grouped by channel: entries 0–11 belong to channel 2 and entries 12–23 to
        ' channel 5, so l(6) is channel 2, sample 6.
        Assert.Equal({2, 1, 6, 2}, {v6.Channel, v6.ChannelIndex, v6.MeasurementIndex, v6.AlarmStatus})
        Assert.Equal({1.3, 1.3}, {v6.ValueMin, v6.ValueMax})
        ' Sample 6 lies 6 × 0.5 s = 3 s after 1700000000.750, which is 1700000003.750.
        Assert.Equal({1700000003L, 750L}, {v6.lTimeInSec, v6.lTimeInMSec})
        Dim t As Date = Local(1700000003, 750)
        Assert.Equal({t.ToShortDateString & " " & t.ToLongTimeString, t.ToLongTimeString & ".750"}, {v6.sDateTime, v6.sTime})
        Assert.Equal(5, l(12).Channel)
    End Sub

    <Fact>
    Public Sub AlarmSettings()
        Dim ch As Integer
        Dim sType, sShort As String
        Dim onV, offV As Double
        ' Index 1 is the second of the header's two alarms.
        Api.cMXGetAlarmInfo(0, Sample, 1, ch, sType, sShort, onV, offV)
        Assert.Equal(2, ch)
        Assert.Equal({"Absolute value Low", "L"}, {sType, sShort})
        Assert.Equal({1.25, 1.3}, {onV, offV})
    End Sub

    <Fact>
    Public Sub Marks()
        Dim color As Integer
        Dim sType, msg As String
        Dim grp As Short
        Api.cMXGetMarkInfo(0, Sample, 1, color, sType, grp, msg)
        Assert.Equal(65280, color)
        Assert.Equal({"Communication entry", "Valve check"}, {sType, msg})
        Assert.Equal(2S, grp)
    End Sub

    <Fact>
    Public Sub Groups()
        ' The second group of the sample is not valid and is left out.
        Dim names() As String, counts() As Integer, channels() As String
        ' The header reports two groups, but only one comes back. Each channel number in the list
        ' is followed by a comma, the last one included.
        Api.cMXGetGroupInfo(0, Sample, names, counts, channels)
        Assert.Equal({"Boiler"}, names)
        Assert.Equal({2}, counts)
        Assert.Equal({"1,5,"}, channels)
    End Sub

    <Fact>
    Public Sub DisplayTime()
        ' cDisplayTimeDX formats through DisplayTimeMX with all five texts; it is a Sub, so the Date stays on the module.
        Dim dt, d, t, easy, ms As String
        Api.cDisplayTimeDX(1700000000, 7, dt, d, t, easy, ms)
        Dim x As Date = Local(1700000000, 7)
        Assert.Equal(x, DllMXFileAccess.DisplayTimeMX(1700000000, 7))
        ' The milliseconds are padded to three digits, so 7 becomes "007".
        Assert.Equal({x.ToShortDateString & " " & x.ToLongTimeString, x.ToShortDateString, x.ToLongTimeString & ".007", x.ToLongTimeString, "007"}, {dt, d, t, easy, ms})
    End Sub

    <Fact>
    Public Sub MissingFile()
        ' A random file name in the temp folder means no such file exists.
        Dim missing As String = Path.Combine(Path.GetTempPath(), "mx_missing_" & System.Guid.NewGuid.ToString("N") & ".txt")
        Dim h As Integer = 5
        ' The open returns 7 and clears the handle from 5 to 0, and closing that zero handle must
        ' not throw.
        Assert.Equal(7, Api.cDllMXOpenReadFile(missing, h))
        Assert.Equal(0, h)
        Api.cDllMXCloseReadFile(h)

        Dim crc, chCount, dataCount, grpNum, chInGrp, alarmNum, markNum, userFlag, unitNum As Integer
        Dim fType, dev, serial, status, post, msg, sCount, sDate, eDate, rate, startR, stopR, creator, grp, sMsec, eMsec As String
        ' The last five optional out arguments are left off.
        Api.cMXGetInfo(0, missing, crc, fType, dev, serial, status, post, msg, chCount, dataCount, sCount, sDate, eDate, rate, startR, stopR, creator,
                  grpNum, chInGrp, grp, alarmNum, markNum, userFlag, unitNum, sMsec, eMsec)
        ' A missing file gives empty texts and zero counts rather than an exception.
        Assert.Equal({"", "", ""}, {dev, serial, grp})
        Assert.Equal({0, 0, 0}, {chCount, dataCount, alarmNum})
        Assert.Equal(0, Api.cMXGetFileElements(0, missing).Length)
        Dim a(), b(), c(), e() As String
        Assert.Empty(Api.cMXGetMeasDataEx(0, missing, a, b, c, e))
    End Sub
End Class
