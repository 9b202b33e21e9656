Imports System.IO

''' <summary>
''' The DXP members of cls_data over the stand-in library and stubs/samples/dxp.txt (run with TZ=UTC).
''' </summary>
Public Class DXPTests
    ''' <summary>
    ''' Tests that drive cls_data's DXP readers against dxp.txt and check their results. Expected
    ''' dates and times come from D and T, which format 2024-03-05 08:00:00 plus an offset in the
    ''' current culture. Each reader takes either a handle from cDllDXPopenReadFile with an empty
    ''' path, or handle 0 with a path. The tests cover header and file info, channels, measurement
    ''' arrays and lists, alarms, events, the operating log, signatures, batch, groups, users, an
    ''' event-type file and a missing file.
    ''' </summary>
    Private ReadOnly Api As New cls_data

    Private Shared ReadOnly Sample As String = SamplePath("dxp.txt")


    ' Local date and time text of 2024-03-05 08:mm:ss, as the readers show it under TZ=UTC.
    Private Shared Function D() As String
        ' Only the date part is used, so the hour does not matter.
        Return New DateTime(2024, 3, 5).ToShortDateString
    End Function

    Private Shared Function T(ByVal sec As Integer) As String
        ' T(sec) adds sec to 08:00:00, so T(100) is 08:01:40. Callers append .250 or .750 for the
        ' milliseconds.
        Return New DateTime(2024, 3, 5, 8, 0, 0).AddSeconds(sec).ToLongTimeString
    End Function

    <Fact>
    Public Sub OpenGivesFileTypeAndReadersUseTheHandle()
        Dim fileType, handle As Integer
        ' 0 means the open succeeded, and a missing file gives 7 with handle 0. fileType is 2 for
        ' this sample, and 1 marks the event file written further down.
        Assert.Equal(0, Api.cDllDXPopenReadFile(Sample, fileType, handle))
        Assert.Equal(2, fileType)
        Assert.NotEqual(0, handle)
        ' Unlike the list form, these entries are channel indexes, so column 1 reads index 0.
        Dim sChIndex() As String = {"", "0", ""}
        ' Row 0 plus twelve sample rows.
        Dim dMin(12, 2), dMax(12, 2) As Double
        Dim sDate(12), sTime(12), sEasy(12), sMsec(12) As String
        ' Starting at True means the False assertion proves the reader wrote bEvent.
        Dim bEvent As Boolean = True
        ' The path is empty, so the data can only come from the open handle.
        Api.cDXPGetMeasData(handle, "", sChIndex, 12, {0, 1, 0}, sDate, sTime, sEasy, sMsec, dMin, dMax, bEvent)
        Assert.False(bEvent)
        Assert.Equal(216.4, dMax(12, 1), 6)
        ' The handle stays open for the next reader; closing twice is harmless.
        Dim lCh As Short, sName As String = "", sTag As String = "", sUnit As String = ""
        Dim lType, lDec, lColor, lY, lLin, lLogMin, lLogMax As Integer, dLo, dHi As Double
        ' Index 2 on the same handle is channel 101, with type 1.
        Api.cDXPGetChDataInfo(handle, "", 2, lCh, sName, sTag, sUnit, lType, lDec, lColor, dLo, dHi, lY, lLin, lLogMin, lLogMax)
        Assert.Equal(CShort(101), lCh)
        Assert.Equal(1, lType)
        Api.cDllDXPcloseReadFile(handle)
        Api.cDllDXPcloseReadFile(handle)
    End Sub

    <Fact>
    Public Sub HeaderInfoAndFileInfo()
        Dim lCrc, lMeas, lMath, lValid, lTrigNo, lUserInfo, lGroups, lChInGrp, lAlarms, lEvents, lUserFlag, lAlarmOn, lLevels, lLogs As Integer
        Dim sType, sDev, sSerial, sMsg, sStart, sEnd, sRate, sCorr, sTrigDT, sTrigD, sTrigT, sStartUser, sStopUser As String
        Dim sStartedBy, sStoppedBy, sStartCond, sDivCond, sGroup, sStartEasy As String
        Api.cDXPGetInfo(0, Sample, lCrc, sType, sDev, sSerial, sMsg, lMeas, lMath, lValid, sStart, sEnd, sRate, sCorr, sTrigDT, sTrigD, sTrigT,
                   lTrigNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartCond, sDivCond, lGroups, lChInGrp, sGroup,
                   lAlarms, lEvents, lUserFlag, lAlarmOn, lLevels, lLogs)
        Assert.Equal({"Display File", "DXP-100", "S5T612345", "Boiler line 2"}, {sType, sDev, sSerial, sMsg})
        Assert.Equal({2, 1, 12}, {lMeas, lMath, lValid})
        Assert.Equal(D() & " " & T(0), sStart)
        Assert.Equal(D() & " " & T(5), sEnd)
        ' An interval of 0.5 s is shown with three decimals in the current culture, for example
        ' 0.500.
        Assert.Equal((0.5).ToString("0.000"), sRate)
        Assert.Equal("1", sCorr)
        Assert.Equal(D() & " " & T(1), sTrigDT)
        Assert.Equal(T(1), sTrigT)
        Assert.Equal(2, lTrigNo)
        Assert.Equal(1, lUserInfo)
        Assert.Equal({"Operator A", "Supervisor B", "[KEY IN]", "[COMMUNICATION]", "Manual", "Auto"}, {sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartCond, sDivCond})
        Assert.Equal({2, 6}, {lGroups, lChInGrp})
        ' The text names only BOILER and its three channels, although lGroups is 2.
        ' cDXPGetGroupInfo below also returns BOILER alone.
        Assert.Equal("BOILER [3]  ", sGroup)
        Assert.Equal({2, 2, 1, 4, 3}, {lAlarms, lEvents, lUserFlag, lLevels, lLogs})
        ' cDXPGetInfo does not pass sStartTimeEasy on (a cls_data fault): this one call stays on the module.
        DllDXPFileAccess.DXPGetInfo(0, Sample, lCrc, sType, sDev, sSerial, sMsg, lMeas, lMath, lValid, sStart, sEnd, sRate, sCorr, sTrigDT, sTrigD, sTrigT,
                   lTrigNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartCond, sDivCond, lGroups, lChInGrp, sGroup,
                   lAlarms, lEvents, lUserFlag, lAlarmOn, lLevels, lLogs, sStartEasy)
        Assert.Equal(T(0), sStartEasy)

        Dim lst As New ListBox
        Dim info As String(,) = CType(Api.cfkt_ReadDXPFileInfo(Sample, lst), String(,))
        ' Row 3 holds the serial number, and the list box line at the same index is "SerialNo:
        ' value".
        Assert.Equal(32, info.GetLength(0))
        Assert.Equal("SerialNo", info(3, 0))
        Assert.Equal("S5T612345", info(3, 1))
        Assert.Equal("SerialNo: S5T612345", CStr(lst.Items(3)))
    End Sub

    <Fact>
    Public Sub ChannelInfoFileElementsAndMeasDataArrays()
        Dim lCh As Short, sName As String = "", sTag As String = "", sUnit As String = ""
        Dim lType, lDec, lColor, lY, lLin, lLogMin, lLogMax As Integer, dLo, dHi As Double
        ' Index 1 is channel 2, with colour 65280, a log range from -2 to 3, and a scale from 0 to
        ' 50.
        Api.cDXPGetChDataInfo(0, Sample, 1, lCh, sName, sTag, sUnit, lType, lDec, lColor, dLo, dHi, lY, lLin, lLogMin, lLogMax)
        Assert.Equal({"CH002", "PRESS", "kPa"}, {sName, sTag, sUnit})
        Assert.Equal(CShort(2), lCh)
        Assert.Equal({0, 2, 65280, 2, 1, -2, 3}, {lType, lDec, lColor, lY, lLin, lLogMin, lLogMax})
        Assert.Equal({0.0, 50.0}, {dLo, dHi})

        Dim el As String(,) = CType(Api.cDXPGetFileElements(0, Sample), String(,))
        Assert.Equal(3, el.GetLength(0))
        Assert.Equal({"2", "CH101", "C", "1", "0"}, {el(2, 0), el(2, 1), el(2, 2), el(2, 3), el(2, 4)})

        ' Columns 1 to 3 read indexes 0 to 2, and the decimals array is indexed by the same column
        ' number.
        Dim sChIndex() As String = {"", "0", "1", "2", ""}
        Dim dMin(12, 4), dMax(12, 4) As Double
        Dim sDate(12), sTime(12), sEasy(12), sMsec(12) As String
        Api.cDXPGetMeasData(0, Sample, sChIndex, 12, {0, 1, 2, 1, 0}, sDate, sTime, sEasy, sMsec, dMin, dMax)
        ' Row 0 echoes the index strings as numbers: 0, 1 and 2.
        Assert.Equal({0.0, 1.0, 2.0}, {dMin(0, 1), dMin(0, 2), dMax(0, 3)})
        Assert.Equal(215.0, dMin(1, 1), 6)
        Assert.Equal(215.3, dMax(1, 1), 6)
        Assert.Equal(25.31, dMin(4, 2), 6)
        Assert.Equal(-0.1, dMin(12, 3), 6)
        Assert.Equal(0.1, dMax(12, 3), 6)
        Assert.Equal(D(), sDate(0))
        Assert.Equal("250", sMsec(0))
        ' Sample 1 is at 0.750 s, and samples are 0.5 s apart, so sample 11 is at 5.750 s. sEasy
        ' drops the fraction and shows T(5).
        Assert.Equal(T(0) & ".750", sTime(1))
        Assert.Equal(T(5), sEasy(11))
    End Sub

    <Fact>
    Public Sub MeasDataList()
        Dim sDate(), sTime(), sEasy(), sMsec() As String
        ' In the list form the include entries are channel numbers, so channel 2 reports
        ' ChannelIndex 1. Two channels times twelve samples gives 24 entries.
        Dim lst = Api.cDXPGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, {"2", "101"}, Nothing, False)
        Assert.Equal(24, lst.Count)
        ' The text arrays come back with twelve entries, one per sample, with no extra row 0.
        Assert.Equal(12, sDate.Length)
        Assert.Equal({2, 1}, {lst(0).Channel, lst(0).ChannelIndex})
        Assert.Equal(10.12, lst(0).ValueMin, 6)
        Assert.Equal(10.16, lst(0).ValueMax, 6)
        Assert.Equal(101, lst(23).Channel)
        Assert.Equal(0.1, lst(23).ValueMax, 6)
        Assert.Equal(T(5) & ".750", lst(23).sTime)
        ' 08:00:05 UTC on 2024-03-05, as Unix seconds.
        Assert.Equal(1709625605L, lst(23).lTimeInSec)

        ' Masked by default: every fifth sample; the exclude list drops a channel.
        Dim masked = Api.cDXPGetMeasDataEx(0, Sample, sDate, sTime, sEasy, sMsec, Nothing, {"1"})
        Assert.Equal(24, masked.Count)
        Assert.Equal(0.0, masked(5).ValueMin)
        Assert.Equal("DEMO", masked(5).sDate)
        ' Entry 2 keeps its real value, while entry 5 is masked.
        Assert.Equal(10.2, masked(2).ValueMin, 6)
    End Sub

    <Fact>
    Public Sub AlarmsAndEvents()
        Dim lCh, lStart, lEnd, lLevel, lAck, lAckFlag As Integer
        Dim sStartD, sStartT, sEndD, sEndT, sType, sShort, sAckD, sAckT, sAckUser As String
        Api.cDXPGetAlarmInfo(0, Sample, 0, lCh, lStart, sStartD, sStartT, lEnd, sEndD, sEndT, sType, sShort, lLevel, lAck, sAckD, sAckT, lAckFlag, sAckUser)
        ' The scan numbers run start 3, acknowledge 6, end 8, and alarm level 2.
        Assert.Equal({2, 3, 8, 6, 2, 1}, {lCh, lStart, lEnd, lAck, lLevel, lAckFlag})
        Assert.Equal({D(), T(1) & ".750", T(4) & ".250", T(3) & ".250"}, {sStartD, sStartT, sEndT, sAckT})
        Assert.Equal({"Absolute value High", "H", "Operator A"}, {sType, sShort, sAckUser})
        ' Alarm 1 is still on: no off and no acknowledge part.
        Api.cDXPGetAlarmInfo(0, Sample, 1, lCh, lStart, sStartD, sStartT, lEnd, sEndD, sEndT, sType, sShort, lLevel, lAck, sAckD, sAckT, lAckFlag, sAckUser)
        ' An absent end or acknowledge gives -1 for its number and empty date and time texts.
        Assert.Equal({101, 10, -1, -1, 4}, {lCh, lStart, lEnd, lAck, lLevel})
        Assert.Equal({"", "", "", ""}, {sEndD, sEndT, sAckD, sAckT})
        Assert.Equal("rH", sShort)

        Dim lScan, lMsgNo, lUser As Integer, sDate, sTime, sDataType, sStr, sUser As String
        Api.cDXPGetEventInfo(0, Sample, 1, lScan, sDate, sTime, sDataType, lMsgNo, lUser, sStr, sUser)
        Assert.Equal({9, 5, 3}, {lScan, lMsgNo, lUser})
        ' sTime carries both the date and the time.
        Assert.Equal({D() & " " & T(4), "Communication entry", "Valve 7 closed", "Supervisor B"}, {sTime, sDataType, sStr, sUser})

        Dim ev = Api.cDXPGetEventInfoEx(0, Sample)
        Assert.Equal(2, ev.Count)
        Assert.Equal("DEMO", ev(0).sEventStr)
        Assert.Equal("Valve 7 closed", ev(1).sEventStr)
        Assert.Equal(T(4) & ".750", ev(1).sEventActTime)
        ' Here lTimeInMSec is whole Unix milliseconds: 1709625604 times 1000 plus 750.
        Assert.Equal(1709625604750L, ev(1).lTimeInMSec)
        ' With masking off, event 0 shows its real text.
        Assert.Equal("Burner on", Api.cDXPGetEventInfoEx(0, Sample, False)(0).sEventStr)
    End Sub

    <Fact>
    Public Sub OperatingLog()
        Dim n As Integer
        Dim sDate(), sTime(), sInput(), sAction(), sShort(), sUser() As String
        Dim lNo(), lSerial(), lConfig(), lData() As Integer
        Api.cDXPGetOperatingLogInf(0, Sample, n, sDate, sTime, lNo, lSerial, lConfig, lData, sInput, sAction, sShort, sUser)
        ' n is the entry count, and each array holds exactly n elements.
        Assert.Equal(3, n)
        Assert.Equal(3, sUser.Length)
        Assert.Equal({2, 502, 12, 0}, {lNo(1), lSerial(1), lConfig(1), lData(1)})
        Assert.Equal({D(), T(0) & ".250", "Key entry", "Recording start", "START"}, {sDate(1), sTime(1), sInput(1), sAction(1), sShort(1)})
        Assert.Equal({"Communication entry", "ACK", "Operator A"}, {sInput(2), sShort(2), sUser(2)})
    End Sub

    <Fact>
    Public Sub SignaturesByLevel()
        Dim sUser, sSts, sComment, sDate, sTime, sHard As String
        Api.cDXPGetSignData(0, Sample, 1, sUser, sSts, sComment, sDate, sTime, sHard)
        Assert.Equal({"Operator A", "Pass", "Values checked", "Recorder", T(100) & ".000"}, {sUser, sSts, sComment, sHard, sTime})
        Api.cDXPGetSignData(0, Sample, 2, sUser, sSts, sComment, sDate, sTime, sHard)
        Assert.Equal({"Supervisor B", "Fail", "PC Software", T(200) & ".500"}, {sUser, sSts, sHard, sTime})
        Api.cDXPGetSignData(0, Sample, 3, sUser, sSts, sComment, sDate, sTime, sHard)
        ' An unsigned level gives the status Unsigned and empty date and time.
        Assert.Equal({"Unsigned", "", ""}, {sSts, sDate, sTime})
    End Sub

    <Fact>
    Public Sub BatchAndGroups()
        Dim lFlag, lNo, lComments As Integer
        Dim sName, sApp, sSup, sMgr, sC1, sC2, sC3, sU1, sT1, sU2, sT2, sU3, sT3 As String
        Dim rows = Api.cDXPGetBatchInfo(0, Sample, lFlag, sName, lNo, sApp, sSup, sMgr, sC1, sC2, sC3, sU1, sT1, sU2, sT2, sU3, sT3, lComments)
        Assert.Equal({1, 17, 2}, {lFlag, lNo, lComments})
        Assert.Equal({"STEAM-0305", "Sterilisation", "Supervisor B", "Manager C"}, {sName, sApp, sSup, sMgr})
        Assert.Equal({"Pressure peak checked", "Operator A", "Batch released", "Supervisor B"}, {sC1, sU1, sC2, sU2})
        ' sT2 is a full DateTime text, so the 500 ms do not appear in it.
        Assert.Equal(New DateTime(2024, 3, 5, 8, 0, 5, 500).ToString, sT2)
        ' There are only two comments, so the third comment is left as Nothing.
        Assert.Null(sC3)
        Assert.Equal(2, rows.Count)
        ' The row time is time only, T(5), without the date or milliseconds.
        Assert.Equal({"2", "Batch released", T(5)}, {CStr(rows(1).lBatchCommentNo), rows(1).sBatchComment, rows(1).sBatchCommentTime})

        Dim sGroups(), sChannels() As String, lCounts() As Integer
        Api.cDXPGetGroupInfo(0, Sample, sGroups, lCounts, sChannels)
        Assert.Equal({"BOILER"}, sGroups)
        Assert.Equal({3}, lCounts)
        Assert.Equal({"1,2,101,"}, sChannels)
    End Sub

    <Fact>
    Public Sub LoginUsers()
        Dim sName(), sID(), sPW() As String
        Assert.True(Api.cDXPGetUserInfo(Sample, sName, sID, sPW))
        Assert.Equal({"Operator A"}, sName)
        Assert.Equal({"opa"}, sID)
        Assert.Equal({"demo-a"}, sPW)
    End Sub

    <Fact>
    Public Sub EventFileHasNoMaxSeriesAndBatchFlagOffReadsNoComments()
        Dim f As String = Path.Combine(Path.GetTempPath(), "dxp_event_" & System.Guid.NewGuid.ToString("N") & ".txt")
        ' fileType=1 makes this an event file. It has only a min series and a batch name, with no
        ' batch flag.
        File.WriteAllLines(f, {"fileType=1", "interval=1000", "channel.0.name=CH003", "channel.0.decPnt=1", "data.0.min=10,20",
                               "batchName=B1", "comment.0.comment=not read"})
        Try
            Dim sChIndex() As String = {"", "0", ""}
            Dim dMin(2, 2), dMax(2, 2) As Double
            Dim sDate(2), sTime(2), sEasy(2), sMsec(2) As String
            Dim bEvent As Boolean
            Api.cDXPGetMeasData(0, f, sChIndex, 2, {0, 1, 0}, sDate, sTime, sEasy, sMsec, dMin, dMax, bEvent)
            Assert.True(bEvent)
            ' The min values 10 and 20 with one decimal place come back as 1.0 and 2.0. With no
            ' max series, the max array holds them too.
            Assert.Equal({1.0, 2.0}, {dMax(1, 1), dMax(2, 1)})
            Dim sD(), sT(), sE(), sM() As String
            Dim lst = Api.cDXPGetMeasDataEx(0, f, sD, sT, sE, sM, Nothing, Nothing, False)
            Assert.Equal(2.0, lst(1).ValueMax)

            ' -5 is a marker: it still holds afterwards, so the reader left the count alone when
            ' batch comments are not read.
            Dim lFlag, lNo As Integer, lComments As Integer = -5
            Dim sName, sApp, sSup, sMgr, sC1, sC2, sC3, sU1, sT1, sU2, sT2, sU3, sT3 As String
            Dim rows = Api.cDXPGetBatchInfo(0, f, lFlag, sName, lNo, sApp, sSup, sMgr, sC1, sC2, sC3, sU1, sT1, sU2, sT2, sU3, sT3, lComments)
            Assert.Equal("B1", sName)
            Assert.Empty(rows)
            Assert.Equal(-5, lComments)
        Finally
            ' The temp file is deleted even when an assertion fails.
            File.Delete(f)
        End Try
    End Sub

    <Fact>
    Public Sub MissingFileGivesEmptyResults()
        Dim f As String = Path.Combine(Path.GetTempPath(), "dxp_missing_" & System.Guid.NewGuid.ToString("N") & ".txt")
        Dim fileType, handle As Integer
        Assert.Equal(7, Api.cDllDXPopenReadFile(f, fileType, handle))
        Assert.Equal(0, handle)
        ' Closing handle 0 does not throw.
        Api.cDllDXPcloseReadFile(0)

        Dim lCrc, lMeas, lMath, lValid, lTrigNo, lUserInfo, lGroups, lChInGrp, lAlarms, lEvents, lUserFlag, lAlarmOn, lLevels, lLogs As Integer
        ' The "unchanged" markers show that a missing file leaves these outputs as they were.
        Dim sType As String = "unchanged", sStart As String = "unchanged"
        Dim sDev, sSerial, sMsg, sEnd, sRate, sCorr, sTrigDT, sTrigD, sTrigT, sStartUser, sStopUser As String
        Dim sStartedBy, sStoppedBy, sStartCond, sDivCond, sGroup As String
        Api.cDXPGetInfo(0, f, lCrc, sType, sDev, sSerial, sMsg, lMeas, lMath, lValid, sStart, sEnd, sRate, sCorr, sTrigDT, sTrigD, sTrigT,
                   lTrigNo, lUserInfo, sStartUser, sStopUser, sStartedBy, sStoppedBy, sStartCond, sDivCond, lGroups, lChInGrp, sGroup,
                   lAlarms, lEvents, lUserFlag, lAlarmOn, lLevels, lLogs)
        Assert.Equal({"unchanged", "unchanged"}, {sType, sStart})
        Assert.Empty(Api.cDXPGetEventInfoEx(0, f))
        Dim sD(), sT(), sE(), sM() As String
        Assert.Empty(Api.cDXPGetMeasDataEx(0, f, sD, sT, sE, sM))
        Assert.Equal(0, Api.cDXPGetFileElements(0, f).Length)
        Dim sName(), sID(), sPW() As String
        Assert.False(Api.cDXPGetUserInfo(f, sName, sID, sPW))
    End Sub
End Class
