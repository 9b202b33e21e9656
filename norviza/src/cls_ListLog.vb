''' <summary>
''' One audit-trail (log) entry, as the GetLogInfoEx readers return it.
''' </summary>
Public Class cls_ListLog
    Public LogNo As Integer
    Public logSerial As Integer
    Public lLogFactor As Integer
    Public lLogAction As Integer
    Public lTimeInSec As Long
    Public lTimeInMSec As Long
    Public sLogAction As String = ""
    Public sLogFactor As String = ""
    Public sLogStr As String = ""
    Public sLogSubStr As String = ""
    Public sLogUser As String = ""
    Public sLogDate As String = ""
    Public sLogTime As String = ""
    Public sLogTimeWithMsec As String = ""
End Class
