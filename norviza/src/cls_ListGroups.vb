''' <summary>
''' One display group, as the GetGroupInfoEx readers return it.
''' </summary>
Public Class cls_ListGroups
    Implements ICloneable

    Public lGroupNo As Integer
    Public lGroupChannelCount As Integer
    Public sGroupName As String = ""
    Public sGroupChannelList As String = ""
    Public sGroupChannelListName As String = ""

    Public Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class
