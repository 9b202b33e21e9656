''' <summary>
''' One measured value of one channel, as the GetMeasDataEx readers return it.
''' </summary>
Public Class cls_ListMeasurementValues
    Implements ICloneable

    Public AlarmStatus As Integer
    Public Channel As Integer
    Public ChannelIndex As Integer
    Public DecPoint As Integer
    Public MeasurementIndex As Integer
    Public ValueMin As Double
    Public ValueMax As Double
    ''' <summary>
    ''' ValueMinObj and ValueMaxObj are Object fields that sit beside the Double values; the copy
    ''' test stores a String in ValueMinObj and expects CopyList to carry it over.
    ''' </summary>
    Public ValueMinObj As Object
    Public ValueMaxObj As Object
    Public lTimeInSec As Long
    Public lTimeInMSec As Long
    Public lTimeInSecMsec As Long
    Public lSerial As Long
    Public lChannelTyp As Integer
    Public sChannelTyp As String = ""
    Public lEventMessageNo As Integer
    Public lEventUserInfo As Integer
    Public sEventStr As String = ""
    Public sEventUser As String = ""
    Public sEventActDataType As String = ""
    Public sDate As String = ""
    Public sDateTime As String = ""
    Public sTime As String = ""
    Public sTimeEasy As String = ""
    Public sTimeMsec As String = ""

    Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone is shallow: the clone's ValueMinObj and ValueMaxObj still refer to the
        ' same objects as the source, while all other fields are value types or immutable Strings.
        Return MemberwiseClone()
    End Function
End Class
