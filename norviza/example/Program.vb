' Example: prints the header info, the channels and the first measured values of a DXAdvanced
' recording through cls_data, as a caller reads them.
Imports norviza

Module Program
    Function Main(ByVal args As String()) As Integer
        ' Without a recording argument the program prints its usage line and returns exit code 2.
        ' Return 0 means the run reached the end.
        If args.Length < 1 Then
            Console.WriteLine("usage: norviza.Example.exe RECORDING")
            Return 2
        End If
        Dim data As New cls_data
        Dim sFile As String = args(0)
        Dim crc, meas, math, ext, valid, trigNo, userInfo, groups, chPerGroup, alarms, events, blocks, alarmOn, levels As Integer
        Dim fileType, device, serial, message, startTime, endTime, rate, timeCorrect, trigDateTime, trigDate, trigTime As String
        Dim startUser, stopUser, startedBy, stoppedBy, startCond, divCond, groupName, startDate, startMsec As String
        ' The arguments are positional, so this order must match the parameter list of
        ' cDXADVGetInfo. The leading 0 is passed the same way to the two cls_data calls below.
        data.cDXADVGetInfo(0, sFile, crc, fileType, device, serial, message, meas, math, ext, valid, startTime, endTime, rate,
                           timeCorrect, trigDateTime, trigDate, trigTime, trigNo, userInfo, startUser, stopUser, startedBy,
                           stoppedBy, startCond, divCond, groups, chPerGroup, groupName, alarms, events, blocks, alarmOn,
                           levels, startDate, startMsec)
        Console.WriteLine("Device:      " & device.Trim & " (serial " & serial.Trim & ")")
        Console.WriteLine("File type:   " & fileType)
        Console.WriteLine("Start, end:  " & startTime & " - " & endTime)
        Console.WriteLine("Sample rate: " & rate & " s, " & valid & " samples")
        Console.WriteLine("Channels:    " & meas & " measured, " & math & " math")

        ' CType throws unless the returned Array is a two-dimensional String array. Columns 0, 1
        ' and 2 of each row are printed.
        Dim elements(,) As String = CType(data.cDXADVGetFileElements(0, sFile), String(,))
        For i As Integer = 0 To elements.GetLength(0) - 1
            Console.WriteLine("Channel " & elements(i, 0) & ": " & elements(i, 1) & " [" & elements(i, 2) & "]")
        Next

        ' These arrays are only declared here and are handed to cDXADVGetMeasDataEx.
        Dim sDate(), sTime(), sTimeEasy(), sTimeMsec() As String
        For Each value As cls_ListMeasurementValues In data.cDXADVGetMeasDataEx(0, sFile, sDate, sTime, sTimeEasy, sTimeMsec)
            ' Every value is still iterated, but only those with MeasurementIndex below 3 are
            ' printed. An index of 3 or more is skipped.
            If value.MeasurementIndex < 3 Then
                Console.WriteLine("CH" & value.Channel & " #" & value.MeasurementIndex & " " & value.sDateTime & ": " & value.ValueMin)
            End If
        Next
        Return 0
    End Function
End Module
