Imports System.IO
Imports norviza

''' <summary>
''' cls_data's cDL850GetFileElements and cfkt_ReadDL850FileInfo over the libDL850 stand-in and
''' stubs/samples/dl850.txt (trace CH1 in two blocks, logic trace LOGIC1 in one).
''' </summary>
Public Class DL850Tests
    ''' <summary>
    ''' The file elements come back as an untyped Array, so the tests read each item's fields
    ''' through late binding.
    ''' </summary>
    Private ReadOnly Reader As New cls_data
    Private Shared ReadOnly Sample As String = SamplePath("dl850.txt")

    <Fact>
    Public Sub FileElementsOfTheSample()
        Dim a As Array = Reader.cDL850GetFileElements(0, Sample)

        Assert.Equal(3, a.Length)
        Assert.Equal({"CH1", "CH1", "LOGIC1"}, From c In a Select CStr(c.sTraceName))
        Assert.Equal({0US, 1US, 0US}, From c In a Select CUShort(c.iBlockNo))
        ' Block sizes are kept per block, so CH1 has 10000 points in block 0 and 5000 in block 1.
        Assert.Equal({10000L, 5000L, 10000L}, From c In a Select CLng(c.lBlockSize))
        Assert.Equal("wdfDataTypeSINT16", a(0).sTraceBlockDataType)
        Assert.Equal("wdfDataTypeLOGIC16", a(2).sTraceBlockDataType)
        Assert.Equal(0.000625, a(1).dTraceVResolution)
        Assert.Equal(0.5, a(1).dTraceVOffset)
        Assert.Equal(0.0001, a(1).dTraceHResolution)
        Assert.Equal(0.5, a(1).dTraceHOffset)
        Assert.Equal(-32768.0, a(1).dTraceVIllegalData)
        Assert.Equal("V", a(1).sTraceVUnit)
        Assert.Equal("s", a(1).sTraceHUnit)
        Assert.Equal("2024/03/18", a(1).sTraceDate)
        Assert.Equal("09:15:03.250", a(1).sTraceTime)
        ' The logic trace has an empty vertical unit, and a non-logic element leaves its bit names
        ' Nothing rather than empty.
        Assert.Equal("", a(2).sTraceVUnit)
        Assert.Null(a(0).sLogicBitName0)
        Assert.Equal({"Pump", "Valve", "Door", "Alarm", "Bit4", "Bit5", "Heater", "Ready"},
                     {a(2).sLogicBitName0, a(2).sLogicBitName1, a(2).sLogicBitName2, a(2).sLogicBitName3,
                      a(2).sLogicBitName4, a(2).sLogicBitName5, a(2).sLogicBitName6, a(2).sLogicBitName7})
    End Sub

    <Fact>
    Public Sub FileInfoAddsOneLinePerElement()
        ' A real ListBox is passed so that the test can count the one line the reader adds for
        ' each element.
        Dim lst As New ListBox
        Dim a As Array = Reader.cfkt_ReadDL850FileInfo(Sample, lst)

        Assert.Equal(3, a.Length)
        Assert.Equal(3, lst.Items.Count)
        ' Each line gives the trace and block, the data type, the point count, the date and time,
        ' then the vertical unit, resolution, offset and illegal value, and last the horizontal
        ' unit, resolution and offset.
        Assert.Equal("CH1 block 1: wdfDataTypeSINT16, 5000 points, 2024/03/18 09:15:03.250, V[V] res 0.000625 offset 0.5 illegal -32768, H[s] res 0.0001 offset 0.5",
                     lst.Items(1))
        ' A logic element's line ends with its eight bit names joined by commas.
        Assert.EndsWith(", bits Pump,Valve,Door,Alarm,Bit4,Bit5,Heater,Ready", CStr(lst.Items(2)))
    End Sub

    <Fact>
    Public Sub FileInfoWithoutListBox()
        ' Passing Nothing as the ListBox is accepted, and the array is still returned.
        Assert.Equal(3, Reader.cfkt_ReadDL850FileInfo(Sample, Nothing).Length)
    End Sub

    <Fact>
    Public Sub MissingFileGivesEmptyArrayAndLogEntry()
        ' Each run gets a new folder, so log files left by other runs cannot match the checks.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dl850log" & System.Guid.NewGuid().ToString("N"))
        ' The application name and the log rate are saved here and restored in Finally, because
        ' other tests share both.
        Dim sName As String = Reader.ApplicationName
        Dim iRate As Integer = clsLog.EventlogRate
        ' Under Mono, a MONO_EVENTLOG_TYPE value with the local: prefix makes EventLog write its
        ' entries as files under dir, which the test then reads back.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & dir)
        Reader.ApplicationName = "norvizaDL850Tests"
        clsLog.EventlogRate = 0 ' cls_data has no EventlogRate, and New cls_data leaves it at -1 under Mono
        Try
            ' A missing file gives an empty array instead of an exception, and the failure goes to
            ' the event log.
            Dim a As Array = Reader.cDL850GetFileElements(0, Path.Combine(dir, "missing.wdf"))
            Assert.Equal(0, a.Length)
            ' All files under dir are read and joined into one text, so the checks do not depend
            ' on how the log lays out its files.
            Dim sLog As String = String.Concat(Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
            Assert.Contains("DL850FileAccess.DL850GetFileElements", sLog)
            Assert.Contains("WdfOpenFileEx returned 100", sLog)
        Finally
            Reader.ApplicationName = sName
            clsLog.EventlogRate = iRate
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
            ' The recursive delete removes every log file written during the test.
            If Directory.Exists(dir) Then Directory.Delete(dir, True)
        End Try
    End Sub
End Class
