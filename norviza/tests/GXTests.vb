Imports System.IO
Imports System.Linq
Imports norviza

''' <summary>
''' cls_data's GX members on stubs/samples/gx.txt (display file: CHA0001 Long, CHA0002 Short, CHA0003 Bool,
''' math A001; 12 samples 500 ms apart) via the stand-in libDllGXFileAccess; shared module fields keep one class.
''' </summary>
Public Class GXTests
    ''' <summary>
    ''' xUnit builds this class anew for each Fact, so each test gets a fresh cls_data.
    ''' </summary>
    Private ReadOnly Reader As New cls_data
    ''' <summary>
    ''' Shared path to the GX sample recording.
    ''' </summary>
    Private Shared ReadOnly Sample As String = SamplePath("gx.txt")


    ''' <summary>Local time of a recorder time, as the readers show it.</summary>
    Private Shared Function T(ByVal sec As Integer) As DateTime
        ' Recorder times are Unix seconds. They are turned into local time because the readers
        ' show local times, and the expected strings use the current culture's formats.
        Return New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(sec).ToLocalTime
    End Function

    <Fact>
    Public Sub HeaderInfo()
        ' The many ByRef outputs are gathered by position into s and n so the assertions can pick
        ' them by index. The argument order must match cGXGetInfo's signature.
        Dim s(24) As String, n(24) As Integer
        ' Starts as "OFF" so that the final "ON" proves the reader wrote it.
        Dim sCalib As String = "OFF"
        Reader.cGXGetInfo(0, Sample, n(0), s(0), s(1), s(2), s(3), n(1), n(2), n(3), n(4), s(4), s(5), s(6), s(7), s(8), s(9), s(10),
                                     n(5), n(6), s(11), s(12), s(13), s(14), s(15), s(16), n(7), n(8), s(17), n(9), n(10), n(11), n(12), n(13),
                                     s(18), s(19), s(20), s(21), s(22), s(23), n(14), n(15), n(16), n(17), n(18), n(19), n(20), n(21), s(24), sCalib)
        Assert.Equal({"Display File", "GX20", "S5T812345", "Boiler line 3"}, {s(0), s(1), s(2), s(3)})
        Assert.Equal({3, 1, 0, 12}, {n(1), n(2), n(3), n(4)})
        Assert.Equal(T(1700000000).ToShortDateString & " " & T(1700000000).ToLongTimeString, s(4))
        ' Samples start at .250 and are 500 ms apart. The twelfth sample, index 11, falls at 0.25
        ' + 11 × 0.5 = 5.75 s, which gives 1700000005 and ".750". The start time in s(4) is shown
        ' without milliseconds.
        Assert.Equal(T(1700000005).ToLongTimeString & ".750", s(23))
        ' Unlike the FX1K reader, this reader formats the rate with the culture's decimal
        ' separator, so the expectation is built the same way.
        Assert.Equal((0.5).ToString("0.000"), s(6))
        Assert.Equal({"admin", "[KEY IN]", "[AUTO]", "Manual", "Auto"}, {s(11), s(13), s(14), s(15), s(16)})
        ' Only valid groups appear, each as its name, its channel count in brackets and two
        ' spaces.
        Assert.Equal("Boiler [2]  Status [2]  ", s(17))
        Assert.Equal({3, 2, 2, 5000, 5011, 60, 4, 0, 2, 2}, {n(7), n(9), n(10), n(14), n(15), n(16), n(17), n(18), n(20), n(21)})
        Assert.Equal({"Batch", "ON"}, {s(24), sCalib})
    End Sub

    <Fact>
    Public Sub ChannelInfoAndMeasDataArrays()
        Dim iNo As Short, sName As String = "", sTag As String = "", sUnit As String = "", sComment As String = ""
        Dim iType, iDec, iColor, iAxis, iLin, iLogMin, iLogMax, iDataType, iCC1 As Integer
        Dim dMin, dMax As Double
        Reader.cGXGetChDataInfo(0, Sample, 0, iNo, sName, sTag, sUnit, iType, iDec, iColor, dMin, dMax, iAxis, iLin, iLogMin, iLogMax, iDataType, iCC1, sComment)
        Assert.Equal({"CHA0001", "TI-101", "°C", "Boiler temperature"}, {sName, sTag, sUnit, sComment})
        ' iNo comes back as a Short, and the first channel is numbered 1001.
        Assert.Equal({1001, 1, 3, 1, 1}, {CInt(iNo), iType, iDataType, iDec, iCC1})
        Assert.Equal(100.0, dMax)

        ' The first 5 samples of all four channels; the module fields start cleared.
        Reader.cGXClearValues()
        ' Column c of the result arrays holds the channel at sCh(c), so columns 1 to 4 hold the
        ' channels at indexes 0 to 3. The empty slots at both ends fill no column, and iDecs,
        ' iTypes and iLinear follow the same columns.
        Dim sCh() As String = {"", "0", "1", "2", "3", ""}
        Dim iDecs() As Integer = {0, 1, 2, 0, 1}, iTypes() As Integer = {0, 3, 2, 1, 3}, iLinear(5) As Integer
        Dim sDate(5), sTime(5), sEasy(5), sMsec(5) As String
        ' Preset to "0". The call overwrites sTime(0) with the first sample's time, as the last
        ' assertion shows.
        sTime(0) = "0" : sMsec(0) = "0"
        Dim dDataMin(5, 5), dDataMax(5, 5) As Double, sAlarm(5, 5) As String
        Reader.cGXGetMeasData(0, Sample, sCh, 5, iDecs, sDate, sTime, sEasy, sMsec, dDataMin, dDataMax, iTypes, sAlarm, iLinear, True)
        Assert.Equal({20.3, 21.1, 10.15, 10.23}, {dDataMin(2, 1), dDataMax(2, 1), dDataMin(2, 2), dDataMax(2, 2)})
        Assert.Equal({0.0, 1.0, 154.0, 3.0}, {dDataMin(1, 3), dDataMax(1, 3), dDataMin(5, 4), dDataMax(0, 4)})
        Assert.Equal({"1", "0"}, {sAlarm(4, 1), sAlarm(5, 1)})
        ' Unlike the FX1K arrays, sTime here carries milliseconds. Sample 4 lies at 0.25 + 4 × 0.5
        ' = 2.25 s, which gives 1700000002 and ".250".
        Assert.Equal({T(1700000000).ToLongTimeString & ".250", T(1700000000).ToLongTimeString & ".750", T(1700000002).ToLongTimeString & ".250"}, {sTime(0), sTime(1), sTime(4)})
    End Sub

    <Fact>
    Public Sub BlockReadersFromBeginIndex()
        ' Display file: min and max of each entry, from the begin index on.
        Dim h, n As Integer, nAlarm As Long
        ' Opens the file and returns its handle in h, which the block readers below take. The
        ' handle is released with cDllGXCloseFile at the end.
        Reader.cDllGXOpenReadFile(Sample, h)
        Assert.Equal({1018S, 1026S, 1021S}, DLLGXFileAccessFkt.DllGXFAGetShortDataEx(h, 1, 2, 2, n, False).Take(3))
        Assert.Equal({207, 215}, DLLGXFileAccessFkt.DllGXFAGetLongDataEx(h, 0, 3, 1, n, False).Take(2))
        Assert.Equal({0, 1}, DLLGXFileAccessFkt.DllGXFAGetStatusEx(h, 0, 3, 1, n, False).Take(2))
        ' Alarm states come back as bytes, with their count in a Long rather than the Integer the
        ' other block readers use.
        Assert.Equal({CByte(0), CByte(1)}, DLLGXFileAccessFkt.DllGXFAGetAlarmDataEx(h, 0, 4, 1, nAlarm, False))
        Reader.cDllGXCloseFile(h)
    End Sub

    <Fact>
    Public Sub MeasDataExListIncludeExclude()
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        ' Include CHA0002 (Short) and CHA0003 (Bool), real values.
        Dim lst = Reader.cGXGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, {"1002", "1003"}, Nothing, False)
        ' Channels are chosen here by number, not by index as in the array reader. 2 channels × 12
        ' samples give 24 entries: all of CHA0002 first, then CHA0003 from entry 12.
        Assert.Equal(24, lst.Count)
        ' Entry 1 is CHA0002's second sample, at 0.25 + 0.5 = 0.75 s. Its ChannelIndex of 1 is its
        ' position among the file's channels.
        Assert.Equal({1002, 1}, {lst(1).Channel, lst(1).ChannelIndex})
        Assert.Equal({10.15, 10.23}, {lst(1).ValueMin, lst(1).ValueMax})
        ' Entry 6 is scan 6, where the alarm of CHA0002 read in AlarmsAndEvents starts.
        Assert.Equal({0, 2}, {CInt(lst(5).AlarmStatus), CInt(lst(6).AlarmStatus)})
        Assert.Equal({0.0, 1.0}, {lst(12).ValueMin, lst(12).ValueMax})
        ' Entry 2, at 1.25 s, is scan 2, where the first event lies. It therefore carries that
        ' event's text, user and action type, and its serial 5002 is the event's action-data
        ' serial.
        Assert.Equal({"Valve opened", "admin", "Key entry"}, {lst(2).sEventStr, lst(2).sEventUser, lst(2).sEventActDataType})
        Assert.Equal({5002, 1}, {CInt(lst(2).lSerial), lst(2).lEventMessageNo})
        Assert.Equal("Measurement", lst(0).sChannelTyp)
        Assert.Equal(T(1700000000).ToLongTimeString & ".750", lst(1).sTime)

        ' Exclude the measuring channels, leaving the math channel; masked by default.
        lst = Reader.cGXGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, Nothing, {"1001", "1002", "1003"})
        ' Excluding all three measuring channels leaves only the math channel's 12 samples.
        ' Masking hides the first entry's value and time, while entry 1 keeps its value 151, and
        ' the event fields are masked as well.
        Assert.Equal(12, lst.Count)
        Assert.Equal({"Math", "DEMO", "DEMO", "151"}, {lst(0).sChannelTyp, CStr(lst(0).ValueMinObj), lst(0).sTime, CStr(lst(1).ValueMinObj)})
        Assert.Equal({"DEMO", "DEMO"}, {lst(2).sEventStr, lst(7).sEventUser})
    End Sub

    <Fact>
    Public Sub AlarmsAndEvents()
        Dim iCh, iStart, iLevel As Integer, sDate As String = "", sTime As String = "", sType As String = "", sShort As String = "", sAction As String = ""
        ' Index 1 asks for the second alarm: CHA0002 from scan 6, which lies at 0.25 + 6 × 0.5 =
        ' 3.25 s, hence 1700000003.
        Reader.cGXGetAlarmInfo(0, Sample, 1, iCh, iStart, sDate, sTime, sType, sShort, iLevel, sAction)
        Assert.Equal({1002, 6, 3}, {iCh, iStart, iLevel})
        Assert.Equal({T(1700000003).ToShortDateString, T(1700000003).ToLongTimeString, "Rate of change Low", "rL", "OFF"}, {sDate, sTime, sType, sShort, sAction})

        ' With masking on, only the first alarm's channel name is replaced, while the second keeps
        ' CHA0002.
        Dim alarms = Reader.cGXGetAlarmInfoEx(0, Sample)
        Assert.Equal({"DEMO", "CHA0002"}, {alarms(0).sAlarmChannelName, alarms(1).sAlarmChannelName})
        alarms = Reader.cGXGetAlarmInfoEx(0, Sample, False)
        ' The first alarm starts in second 1700000001, and its end time with milliseconds falls in
        ' the same second, at .750.
        Assert.Equal({"CHA0001", "H", "ON", T(1700000001).ToLongTimeString & ".750"}, {alarms(0).sAlarmChannelName, alarms(0).sAlarmTypeShort, alarms(0).sAlarmAction, alarms(0).sAlarmEndTimeWithMsec})
        Assert.Equal({1001L, 1L, 1700000001L}, {CLng(alarms(0).lAlarmChannelNo), CLng(alarms(0).lAlarmLevel), alarms(0).lAlarmStartTimeInSec})

        Dim iScan, iMsgNo, iUser As Integer, sEvDate As String = "", sEvTime As String = "", sEvType As String = "", sText As String = "", sEvUser As String = ""
        Dim sActDate As String = "", sActTime As String = "", sActType As String = ""
        ' Index 1 is the second event, at scan 7: 0.25 + 7 × 0.5 = 3.75 s, so its whole-second
        ' time is 1700000003. sEvTime carries the date as well.
        Reader.cGXGetEventInfo(0, Sample, 1, iScan, sEvDate, sEvTime, sEvType, iMsgNo, iUser, sText, sEvUser, sActDate, sActTime, sActType)
        Assert.Equal({7, 5, 8}, {iScan, iMsgNo, iUser})
        Assert.Equal({"User entry", "Sample taken", "operator1"}, {sEvType, sText, sEvUser})
        Assert.Equal(T(1700000003).ToShortDateString & " " & T(1700000003).ToLongTimeString, sEvTime)

        Dim events = Reader.cGXGetEventInfoEx(0, Sample)
        Assert.Equal(2, events.Count)
        ' The first event lies at scan 2, 1.25 s after the start, hence 1700000001 and ".250".
        ' Group ID 0 is shown with the name "ALL".
        Assert.Equal({5002, 2, 1, 0}, {events(0).lActDataSerial, events(0).lEventScanNo, events(0).lEventMessageNo, events(0).lEventGroupID})
        Assert.Equal({"Valve opened", "Key entry", T(1700000001).ToLongTimeString & ".250", "ALL"},
                     {events(0).sEventStr, events(0).sEventActDataType, events(0).sEventTimeWithMsec, events(0).sEventGroupName})
    End Sub

    <Fact>
    Public Sub BatchInfoAndGroups()
        Dim s(22) As String, iFlag, iLot As Integer
        ' Besides the 23 ByRef strings, the reader returns the batch texts as a list of title and
        ' text pairs, here four of them.
        Dim lst = Reader.cGXGetBatchInfo(0, Sample, iFlag, s(0), iLot, s(1), s(2), s(3), s(4), s(5), s(6), s(7), s(8), s(9), s(10),
                                                    s(11), s(12), s(13), s(14), s(15), s(16), s(17), s(18), s(19), s(20), s(21), s(22))
        Assert.Equal({1, 42}, {iFlag, iLot})
        Assert.Equal({"LINE3", "Start of lot", "Pressure checked", "[KEY IN]", "admin", "[AUTO]"}, {s(0), s(2), s(3), s(5), s(6), s(7)})
        Assert.Equal({"Resin A", "Night", "operator1"}, {s(9), s(10), s(19)})
        Assert.Equal(4, lst.Count)
        Assert.Equal({"Product", "Resin A"}, {lst(2).sBatchTextTitel, lst(2).sbatchText})

        Dim arName(), arChannel() As String, arCount() As Integer
        Dim groups = Reader.cGXGetGroupInfo(0, Sample, arName, arCount, arChannel)
        ' The group that is not valid keeps its slot, empty.
        Assert.Equal({"Boiler", Nothing, "Status"}, arName)
        Assert.Equal({2, 0, 2}, arCount)
        ' Each channel list ends every number with a comma. The third group's "3,1," names CHA0003
        ' and A001, as the Ex list's names show.
        Assert.Equal({"1,2,", Nothing, "3,1,"}, arChannel)
        Assert.Equal(3, groups.Count)
        Assert.Equal("DEMO", Reader.cGXGetGroupInfoEx(0, Sample)(0).sGroupName)
        ' With masking off, the Ex list also keeps the invalid group's slot, so the third group
        ' sits at index 2.
        Assert.Equal("CHA0003,A001,", Reader.cGXGetGroupInfoEx(0, Sample, False)(2).sGroupChannelListName)
    End Sub

    <Fact>
    Public Sub LoginUsers()
        Dim sName(), sID(), sPW() As String
        ' Returns True when users were read. The three arrays are parallel, one slot per user, and
        ' this file holds a single user.
        Assert.True(Reader.cGXGetUserInfo(Sample, sName, sID, sPW))
        Assert.Equal({"admin", "adm01", "Secret#1"}, {sName(0), sID(0), sPW(0)})
        Assert.Single(sName)
    End Sub

    <Fact>
    Public Sub LogAndSignatures()
        Dim logs = Reader.cGXGetLogInfoEx(0, Sample)
        ' The first log lies 10 s before the first sample, at 1699999990 with 120 ms. An entry
        ' without sub text gives "".
        Assert.Equal(2, logs.Count)
        Assert.Equal({"Login", "Key entry", "admin", "Useradmin | Modekey", ""}, {logs(0).sLogAction, logs(0).sLogFactor, logs(0).sLogUser, logs(0).sLogSubStr, logs(1).sLogSubStr})
        Assert.Equal({1699999990L, 120L}, {logs(0).lTimeInSec, logs(0).lTimeInMSec})
        Assert.Equal(T(1699999990).ToLongTimeString & ".120", logs(0).sLogTimeWithMsec)

        ' Signature entries carry status, user, comment and a time split into seconds and
        ' milliseconds, like the logs.
        Dim signs = Reader.cGXGetSignEx(0, Sample)
        Assert.Equal({"Pass", "Fail"}, {signs(0).sSignStatus, signs(1).sSignStatus})
        Assert.Equal({"admin", "Checked"}, {signs(0).sSignUser, signs(0).sSignComment})
        Assert.Equal({1700000010L, 40L}, {signs(0).lTimeInSec, signs(0).lTimeInMSec})
    End Sub

    <Fact>
    Public Sub CC1Data()
        Dim lst = Reader.cGXGetCC1Data(0, Sample)
        ' One entry per CC1 record. Channel numbers use the same 1001-based numbering as the
        ' channel info.
        Assert.Equal(3, lst.Count)
        Assert.Equal({1001, 2}, {lst(2).ChannelNo, lst(2).SETCount})
        Assert.Equal({100.3, 100.0}, {lst(1).MeasuredValue, lst(1).TrueValue})
    End Sub

    <Fact>
    Public Sub FileElementsAndFileInfo()
        ' The elements come back as an Object holding a two-dimensional string array with one row
        ' per channel, math channel included, so four rows here. Row 1 describes CHA0002.
        Dim el = CType(Reader.cGXGetFileElements(0, Sample), String(,))
        Assert.Equal(4, el.GetLength(0))
        Assert.Equal({"1", "CHA0002", "bar", "2", "2", "0"}, {el(1, 0), el(1, 1), el(1, 2), el(1, 3), el(1, 4), el(1, 5)})

        Dim lb As New ListBox
        ' Each info row is also added to the ListBox as one "Key: value" item, so both have the
        ' same count.
        Dim info = CType(Reader.cfkt_ReadGXFileInfo(Sample, lb), String(,))
        Assert.Equal(info.GetLength(0), lb.Items.Count)
        Assert.Equal({"FileType", "Display File"}, {info(0, 0), info(0, 1)})
        Assert.Contains("ValidDataCount: 12", lb.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub MissingFile()
        Dim sMissing As String = Path.Combine(Path.GetTempPath, "gx_missing.txt")
        ' Read right after a good file: nothing of it may come back.
        Reader.cfkt_ReadGXFileInfo(Sample, Nothing) : Reader.cGXGetLogInfoEx(0, Sample) : Reader.cGXGetGroupInfoEx(0, Sample)
        ' The good file read just before must leave nothing behind in the module fields, so only
        ' the missing file's own values may come back.
        Dim info = CType(Reader.cfkt_ReadGXFileInfo(sMissing, Nothing), String(,))
        Assert.Equal({"?:0", "0"}, {info(0, 1), info(8, 1)})
        Assert.Equal(0, Reader.cGXGetLogInfoEx(0, sMissing).Count)
        Assert.Equal(0, Reader.cGXGetGroupInfoEx(0, sMissing).Count)
        Dim sName(), sID(), sPW() As String, arCount() As Integer
        Assert.Equal(0, Reader.cGXGetGroupInfo(0, sMissing, sName, arCount, sID).Count)
        ' For a missing file, cGXGetUserInfo returns False, and each list reader returns an empty
        ' result rather than throwing.
        Assert.False(Reader.cGXGetUserInfo(sMissing, sName, sID, sPW))
        Assert.Equal(0, Reader.cGXGetAlarmInfoEx(0, sMissing).Count)
        Assert.Equal(0, Reader.cGXGetEventInfoEx(0, sMissing).Count)
        Assert.Equal(0, Reader.cGXGetFileElements(0, sMissing).Length)
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        Assert.Equal(0, Reader.cGXGetMeasDataEx(0, sMissing, sDate, sTime, sEasy, sMsec).Count)
    End Sub

    <Fact>
    Public Sub EventFileMeasData()
        ' An event file gives one value a sample, so ValueMin and ValueMax are equal.
        Dim f As String = Path.Combine(Path.GetTempPath, "gx_event.txt")
        ' fileType 2 marks an event file. The raw values 5, -7 and 9 with one decimal give 0.5,
        ' -0.7 and 0.9. Serials count from startSerial 10, so entry 1 is 11. A scanInterval of
        ' 1000 ms puts entry 2 at 1700000002 with ".000".
        File.WriteAllLines(f, {"fileType=2", "startSerial=10", "startTimeSec=1700000000", "scanInterval=1000", "channel.0.type=1",
                               "channel.0.dataType=2", "channel.0.deciPos=1", "channel.0.name=CHA0101", "data.0=5,-7,9"})
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        Dim lst = Reader.cGXGetMeasDataEx(0, f, sDate, sTime, sEasy, sMsec, Nothing, Nothing, False)
        Assert.Equal(3, lst.Count)
        Assert.Equal({-0.7, -0.7, 0.9}, {lst(1).ValueMin, lst(1).ValueMax, lst(2).ValueMin})
        Assert.Equal({1101, 11}, {lst(1).Channel, CInt(lst(1).lSerial)})
        Assert.Equal(T(1700000002).ToLongTimeString & ".000", lst(2).sTime)
    End Sub
End Class
