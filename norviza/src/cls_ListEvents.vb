''' <summary>
''' One message (event), as the GetEventInfoEx readers return it.
''' </summary>
Public Class cls_ListEvents
    Public EventNo As Integer
    Public lEventScanNo As Integer
    Public lEventMessageNo As Integer
    Public lEventUserInfo As Integer
    Public lEventGroupID As Integer
    Public lActDataSerial As Integer
    ''' <summary>
    ''' lTimeInSec holds recorder seconds since 1970 and lTimeInMSec the millisecond part; the CX
    ''' test expects 250 milliseconds to show as ".250" at the end of sEventTimeWithMsec.
    ''' </summary>
    Public lTimeInSec As Long
    Public lTimeInMSec As Long
    Public sEventStr As String = ""
    Public sEventUser As String = ""
    Public sEventActDataType As String = ""
    Public sEventDate As String = ""
    Public sEventTime As String = ""
    Public sEventTimeWithMsec As String = ""
    Public sEventActDate As String = ""
    Public sEventActTime As String = ""
    Public sEventGroupName As String = ""
End Class
