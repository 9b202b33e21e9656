''' <summary>
''' One signature, as the GetSignEx readers return it.
''' </summary>
Public Class cls_ListSign
    Public SignNo As Integer
    Public lSignStatus As Integer
    Public lTimeInSec As Long
    Public lTimeInMSec As Long
    Public sSignStatus As String = ""
    Public sSignComment As String = ""
    Public sSignUser As String = ""
    Public sSignDate As String = ""
    Public sSignTime As String = ""
    Public sSignTimeWithMsec As String = ""
End Class
