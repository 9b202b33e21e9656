Module DllDXFileAccess
    ''' <summary>
    ''' With PassThru the text keeps only the characters in Chars; without it those characters are
    ''' removed. Nothing gives "".
    ''' </summary>
    Friend Function fkt_StrFilter(ByVal text As String, ByVal Chars As String, Optional ByVal PassThru As Boolean = False) As String
        Dim sb As New System.Text.StringBuilder
        If text Is Nothing Then Return ""
        For Each c As Char In text
            If Chars.IndexOf(c) >= 0 = PassThru Then sb.Append(c)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' The text up to its first NUL character.
    ''' </summary>
    Friend Function fkt_TrimNull(ByRef sValue As String) As String
        Return clsFU.StripTerminator(sValue)
    End Function

    ''' <summary>
    ''' The inverse of DllMXFileAccess.fkt_DateTimeToMsec: lMsec milliseconds since midnight as the
    ''' texts the measured-data reader hands out (sDate short date, sTimeEasy long time, sTime date and
    ''' time, sTimeMsec time with milliseconds). The day is taken from sDate, else from sStartTime,
    ''' else today; a count past one day runs into the next days.
    ''' </summary>
    Friend Sub fkt_MsecToTime(ByVal lMsec As Long, ByVal sStartTime As String, ByRef sDate As String, ByRef sTime As String,
                              ByRef sTimeEasy As String, ByRef sTimeMsec As String, Optional ByVal sFormat As String = "")
        Dim dtDay As Date
        If Not Date.TryParse(sDate, dtDay) AndAlso Not Date.TryParse(sStartTime, dtDay) Then dtDay = Date.Today
        Dim dtTime As Date = dtDay.Date.AddMilliseconds(lMsec)
        sDate = dtTime.ToShortDateString
        sTimeEasy = dtTime.ToLongTimeString
        sTime = sDate & " " & sTimeEasy
        sTimeMsec = sTimeEasy & "." & dtTime.Millisecond.ToString("000")
    End Sub
End Module
