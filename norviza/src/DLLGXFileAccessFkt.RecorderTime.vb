Partial Module DLLGXFileAccessFkt
    ''' <summary>
    ''' A recorder time, seconds since 1970-01-01 UTC plus milliseconds, as local time in dtTime and
    ''' as date, time and time-with-milliseconds text. Returns the seconds.
    ''' </summary>
    Friend Function ConvertRecorderTimeInSecToDateTime(ByVal timeSec As Integer, ByVal timemsec As Integer, ByRef dtTime As DateTime,
                                                       ByRef sDate As String, ByRef sTime As String, ByRef sTimeMsec As String) As Integer
        dtTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(timeSec).AddMilliseconds(timemsec).ToLocalTime
        sDate = dtTime.ToShortDateString
        sTime = dtTime.ToLongTimeString
        sTimeMsec = sTime & "." & timemsec.ToString("000")
        Return timeSec
    End Function
End Module
