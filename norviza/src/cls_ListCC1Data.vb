''' <summary>
''' One calibration point of a channel, as the GetCC1Data readers return it.
''' </summary>
Public Class cls_ListCC1Data
    Public ChannelNo As Integer
    Public SETCount As Integer
    Public MeasuredValue As Double
    Public TrueValue As Double
End Class
