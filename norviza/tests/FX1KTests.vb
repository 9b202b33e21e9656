Imports System.IO

''' <summary>
''' The FX1K readers through cls_data's cDXADV* members handed an FX1000 recording, and its cFX1K*
''' members, on stubs/samples/fx1k.txt (FX1012 display file: CH001, CH002, CH003 long, six samples at
''' 500 ms from 2024-05-06 08:00:00 UTC, one alarm, one message) via the DllFX1KFileAccess stand-in.
''' </summary>
Public Class FX1KTests
    ''' <summary>
    ''' xUnit builds a new instance of the test class for each Fact, so every test gets its own
    ''' cls_data reader.
    ''' </summary>
    Private ReadOnly cd As New cls_data

    ''' <summary>
    ''' Resolved once and shared by every test below that reads the FX1K recording.
    ''' </summary>
    Private Shared ReadOnly Sample As String = SamplePath("fx1k.txt")

    ''' <summary>
    ''' Turns a second offset from the first sample at 08:00:00 UTC into local time, because the
    ''' readers report local times. The expected strings are then built with the current culture's
    ''' date and time formats, so the tests hold in any time zone. The DateTime constructor accepts
    ''' only 0 to 59 here, so a larger sec throws.
    ''' </summary>
    Private Shared Function At(ByVal sec As Integer) As DateTime
        Return New DateTime(2024, 5, 6, 8, 0, sec, DateTimeKind.Utc).ToLocalTime
    End Function

    <Fact>
    Public Sub DetectsFX1000Recording()
        ' lCRC starts at -1 so that the later check for 0 proves the reader wrote it.
        Dim sDevice As String = "", sMessage As String = "", lCRC As Integer = -1
        Assert.True(cd.cFX1KDeviceTypIfFX1k(0, Sample, sDevice, sMessage, lCRC))
        Assert.Equal("FX1012", sDevice)
        Assert.Equal("Boiler house", sMessage)
        Assert.Equal(0, lCRC)
    End Sub

    <Fact>
    Public Sub DXADVRecordingAndMissingFileAreNotFX1K()
        ' A GUID in "N" format gives a name that no other run shares, so parallel or repeated runs
        ' never meet an old file.
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "fx1k_dxadv_" & System.Guid.NewGuid.ToString("N") & ".txt")
        ' A minimal key=value file that names a DX2040. The check must return False and still hand
        ' back the device name it read.
        File.WriteAllText(sFile, "hardName=DX2040" & vbLf & "fileText=Oven" & vbLf)
        Try
            Dim sDevice As String = ""
            Assert.False(cd.cFX1KDeviceTypIfFX1k(0, sFile, sDevice))
            Assert.Equal("DX2040", sDevice)
        Finally
            ' Runs even when an assertion above fails, so the temp file is always removed.
            File.Delete(sFile)
        End Try
        ' The file is gone by now, and the suffix makes sure the path does not exist. The "x"
        ' proves that a missing file leaves the ByRef argument unwritten.
        Dim sUntouched As String = "x"
        Assert.False(cd.cFX1KDeviceTypIfFX1k(0, sFile & ".missing", sUntouched))
        Assert.Equal("x", sUntouched)
    End Sub

    <Fact>
    Public Sub HeaderInfo()
        Dim lCRC, lMeas, lMath, lExt, lValid, lTrigNo, lUserInfo, lGroups, lChInGrp, lAlarms, lEvents, lBlocks, lAlarmOn, lLevels As Integer
        Dim sFileType, sDevice, sSerial, sMessage, sStart, sEnd, sRate, sCorrect, sTrigDT, sTrigDate, sTrigTime As String
        Dim sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartCond, sDivCond, sGroupName, sStartDate, sStartMsec As String
        Dim sStartEasy As String = "", sEndEasy As String = ""
        ' Every output is passed ByRef and filled by position, so the order of these arguments
        ' must match the reader's signature exactly.
        cd.cDXADVGetInfo(0, Sample, lCRC, sFileType, sDevice, sSerial, sMessage, lMeas, lMath, lExt, lValid, sStart, sEnd, sRate,
                         sCorrect, sTrigDT, sTrigDate, sTrigTime, lTrigNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy,
                         sStartCond, sDivCond, lGroups, lChInGrp, sGroupName, lAlarms, lEvents, lBlocks, lAlarmOn, lLevels,
                         sStartDate, sStartMsec, sStartEasy, sEndEasy)
        Assert.Equal("Display File", sFileType)
        Assert.Equal("FX1012", sDevice)
        Assert.Equal("S5F100042", sSerial)
        Assert.Equal(3, lMeas)
        Assert.Equal(6, lValid)
        Assert.Equal(At(0).ToShortDateString & " " & At(0).ToLongTimeString, sStart)
        ' Six samples 500 ms apart run from 0 to 2.5 s. The end time is shown without date or
        ' milliseconds, so 2.5 s truncates to At(2).
        Assert.Equal(At(2).ToLongTimeString, sEndEasy)
        ' The 500 ms interval comes back in seconds with three decimals, joined by the program's
        ' own decimal separator rather than the culture's.
        Assert.Equal("0" & mod_globalvariable.gl_sDecSeparator & "500", sRate)
        Assert.Equal("Operator", sStartUser)
        Assert.Equal("[KEY IN]", sStartedBy)
        Assert.Equal("Manual", sStartCond)
        Assert.Equal(1, lGroups)
        Assert.Equal(12, lChInGrp)
        ' Each group name is followed by its channel count in brackets and two spaces.
        Assert.Equal("Boiler [3]  ", sGroupName)
        Assert.Equal(1, lAlarms)
        Assert.Equal(1, lEvents)
        Assert.Equal(4, lLevels)
    End Sub

    <Fact>
    Public Sub MeasuredDataAsArrays()
        Dim n As Integer = 6
        ' Column c of the result arrays holds the channel named at sChIndex(c). The empty first
        ' and last slots fill no column, and iDec, lType and lLin are indexed by the same column.
        Dim sChIndex() As String = {"", "1", "2", "3", ""}
        Dim iDec() As Integer = {0, 1, 2, 0}
        Dim lType() As Integer = {0, 0, 0, 1}
        Dim lLin() As Integer = {0, 1, 1, 1}
        Dim sDate(n), sTime(n), sEasy(n), sMsec(n) As String
        Dim dMin(n, 3), dMax(n, 3) As Double
        Dim sAlarm(n, 3) As String
        cd.cDXADVGetMeasData(0, Sample, sChIndex, n, iDec, sDate, sTime, sEasy, sMsec, dMin, dMax, lType, sAlarm, lLin)
        Assert.Equal(2.0, dMin(0, 2))
        Assert.Equal(80.1, dMin(1, 1), 6)
        Assert.Equal(81.6, dMax(6, 1), 6)
        Assert.Equal(4.8, dMin(4, 2), 6)
        Assert.Equal(123455.0, dMax(6, 3))
        Assert.Equal("1", sAlarm(4, 2))
        ' Row 3 is the fourth sample, 3 × 500 ms = 1.5 s after the start, so it reads At(1) with
        ' ".500". sTime(5), at 2.5 s, carries the date and the whole-second time At(2).
        Assert.Equal(At(1).ToLongTimeString & ".500", sMsec(3))
        Assert.Equal(At(2).ToShortDateString & " " & At(2).ToLongTimeString, sTime(5))
    End Sub

    <Fact>
    Public Sub MeasuredDataAsList()
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        ' Include list "2", no exclude list and masking off give one entry per sample of CH002
        ' only.
        Dim lst = cd.cDXADVGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, New String() {"2"}, Nothing, False)
        Assert.Equal(6, lst.Count)
        Assert.All(lst, Sub(v) Assert.Equal(2, v.Channel))
        Assert.Equal(2.5, lst(0).ValueMin, 6)
        Assert.Equal(2.55, lst(0).ValueMax, 6)
        Assert.Equal(1, lst(3).AlarmStatus)
        ' Sample 3 lies 1.5 s after 1714982400, so its time splits into 1714982401 seconds and 500
        ' milliseconds.
        Assert.Equal(1714982401L, lst(3).lTimeInSec)
        Assert.Equal(500L, lst(3).lTimeInMSec)
        Assert.Equal(At(1).ToLongTimeString & ".500", lst(3).sTime)
    End Sub

    <Fact>
    Public Sub MeasuredDataListIsMaskedByDefault()
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        ' Without the optional arguments every channel is read and masking is on. That gives 3
        ' channels × 6 samples = 18 entries, one channel after another.
        Dim lst = cd.cDXADVGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec)
        Assert.Equal(18, lst.Count)
        ' Masking replaces only some entries. The first entry and the one at 6 + 5, the last
        ' sample of the second channel, read as placeholders, while the second entry keeps its
        ' real value.
        Assert.Equal("DEMO", lst(0).sDate)
        Assert.Equal(0.0, lst(0).ValueMin)
        Assert.Equal(80.2, lst(1).ValueMin, 6)
        Assert.Equal(0.0, lst(6 + 5).ValueMax)
    End Sub

    <Fact>
    Public Sub EventFileHasOneSeries()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "fx1k_event_" & System.Guid.NewGuid.ToString("N") & ".txt")
        ' fileType 0x1 marks an event file, which has one value per sample. A decPnt of 1 turns
        ' the raw 34 into 3.4, and ValueMax takes that same value instead of the data.0.max line.
        File.WriteAllText(sFile, "hardName=FX1004" & vbLf & "fileType=0x1" & vbLf & "channel.0.name=CH004" & vbLf &
                          "channel.0.decPnt=1" & vbLf & "data.time=1714982400,1714982401" & vbLf & "data.0.min=12,34" & vbLf &
                          "data.0.max=99,99" & vbLf)
        Try
            Dim sDate(), sTime(), sEasy(), sMsec() As String
            Dim lst = cd.cDXADVGetMeasDataEx(0, sFile, sDate, sTime, sEasy, sMsec, Nothing, Nothing, False)
            Assert.Equal(2, lst.Count)
            Assert.Equal(3.4, lst(1).ValueMin, 6)
            Assert.Equal(3.4, lst(1).ValueMax, 6)
        Finally
            File.Delete(sFile)
        End Try
    End Sub

    <Fact>
    Public Sub AlarmOfTheRecording()
        Dim lCh, lStart, lLevel As Integer
        Dim sDate As String = "", sTime As String = "", sType As String = "", sShort As String = "", sAction As String = ""
        ' Index 0 asks for the first alarm. Its start of 3 is sample 3, which at 1.5 s gives At(1)
        ' and ".500".
        cd.cDXADVGetAlarmInfo(0, Sample, 0, lCh, lStart, sDate, sTime, sType, sShort, lLevel, sAction)
        Assert.Equal(2, lCh)
        Assert.Equal(3, lStart)
        Assert.Equal(At(1).ToShortDateString, sDate)
        Assert.Equal(At(1).ToLongTimeString & ".500", sTime)
        Assert.Equal("Absolute value High", sType)
        Assert.Equal("H", sShort)
        Assert.Equal(1, lLevel)
        Assert.Equal("ON", sAction)

        ' False turns masking off. With the default, the alarm type comes back as "DEMO", as the
        ' last check shows.
        Dim lst = cd.cDXADVGetAlarmInfoEx(0, Sample, False)
        Assert.Equal(1, lst.Count)
        Assert.Equal("CH002", lst(0).sAlarmChannelName)
        Assert.Equal(2, lst(0).lAlarmChannelNo)
        Assert.Equal(1714982401L, lst(0).lAlarmStartTimeInSec)
        Assert.Equal(At(1).ToLongTimeString & ".500", lst(0).sAlarmStartTimeWithMsec)
        Assert.Equal("DEMO", cd.cDXADVGetAlarmInfoEx(0, Sample)(0).sAlarmType)
    End Sub

    <Fact>
    Public Sub MessageOfTheRecording()
        Dim lScan, lMsgNo, lUser As Integer
        Dim sDate As String = "", sTime As String = "", sType As String = "", sStr As String = "", sUser As String = ""
        Dim sActDate As String = "", sActTime As String = "", sActType As String = ""
        ' Here sTime holds the date with the whole-second time, whereas the alarm reader's sTime
        ' gave the time with milliseconds.
        cd.cDXADVGetEventInfo(0, Sample, 0, lScan, sDate, sTime, sType, lMsgNo, lUser, sStr, sUser, sActDate, sActTime, sActType)
        Assert.Equal(2, lScan)
        Assert.Equal(2, lMsgNo)
        Assert.Equal("Burner on", sStr)
        Assert.Equal("Operator", sUser)
        Assert.Equal("Key entry", sActType)
        Assert.Equal(At(1).ToShortDateString & " " & At(1).ToLongTimeString, sTime)

        Dim lst = cd.cDXADVGetEventInfoEx(0, Sample)
        Assert.Equal(1, lst.Count)
        Assert.Equal("Burner on", lst(0).sEventStr)
        Assert.Equal(1714982401L, lst(0).lTimeInSec)
        ' The action time carries 250 ms, although the event's whole second is 1714982401.
        Assert.Equal(At(1).ToLongTimeString & ".250", lst(0).sEventActTime)
    End Sub

    <Fact>
    Public Sub MissingFileGivesEmptyResults()
        Dim sFile As String = Sample & ".missing"
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        ' The cFX1K* readers report a missing file with an empty result rather than an exception,
        ' and the file elements come back as a zero-length array.
        Assert.Empty(cd.cFX1KGetMeasDataEx(0, sFile, sDate, sTime, sEasy, sMsec))
        Assert.Empty(cd.cFX1KGetAlarmInfoEx(0, sFile))
        Assert.Empty(cd.cFX1KGetEventInfoEx(0, sFile))
        Assert.Equal(0, cd.cFX1KGetFileElements(0, sFile).Length)
    End Sub

End Class
