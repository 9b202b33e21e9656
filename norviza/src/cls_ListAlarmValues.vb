''' <summary>
''' One alarm record, as the GetAlarmInfoEx readers return it.
''' </summary>
Public Class cls_ListAlarmValues
    Implements ICloneable

    Public lAlarmChannelNo As Integer
    Public lAlarmLevel As Integer
    Public lAlarmStartNo As Integer
    ''' <summary>
    ''' lAlarmStartTimeInSec and lAlarmEndTimeInSec hold recorder seconds since 1970 UTC; the CX
    ''' test expects 1700000006 as the end time.
    ''' </summary>
    Public lAlarmStartTimeInSec As Long
    Public lAlarmEndTimeInSec As Long
    Public sAlarmChannelName As String = ""
    Public sAlarmStartTime As String = ""
    Public sAlarmStartDate As String = ""
    Public sAlarmStartTimeWithMsec As String = ""
    Public sAlarmEndTime As String = ""
    Public sAlarmEndDate As String = ""
    Public sAlarmEndTimeWithMsec As String = ""
    Public sAlarmType As String = ""
    Public sAlarmTypeShort As String = ""
    Public sAlarmAction As String = ""

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The copy is shallow, but every field is a value type or an immutable String, so the
        ' clone shares no changeable state with its source.
        Return MemberwiseClone()
    End Function
End Class
