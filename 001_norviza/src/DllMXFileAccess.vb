Module DllMXFileAccess
    ''' <summary>
    ''' A recorder time as local time; the texts get date and time, date, time with milliseconds,
    ''' time, and the milliseconds.
    ''' </summary>
    Friend Function DisplayTimeMX(ByVal timeSec As Integer, ByVal timemsec As Integer, Optional ByRef sDateTime As String = "", Optional ByRef sDate As String = "",
                                  Optional ByRef sTime As String = "", Optional ByRef sTimeEasy As String = "", Optional ByRef sTimeMsec As String = "") As Date
        Dim dtTime As Date
        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(timeSec, timemsec, dtTime, sDate, sTimeEasy, sTime)
        sDateTime = sDate & " " & sTimeEasy
        sTimeMsec = timemsec.ToString("000")
        Return dtTime
    End Function

    ''' <summary>
    ''' The milliseconds since midnight of a time text "HH:mm:ss.fff" (fraction optional); sDate is
    ''' not part of the result.
    ''' </summary>
    Friend Function fkt_DateTimeToMsec(ByRef sTimeMsec As String, Optional ByRef sDate As String = "") As Integer
        Return CInt(TimeSpan.Parse(sTimeMsec.Trim, Globalization.CultureInfo.InvariantCulture).TotalMilliseconds)
    End Function
End Module
