''' <summary>
''' Conversions shared by the recorder readers.
''' </summary>
Public Class cls_convert

    ''' <summary>
    ''' The channel texts of an include or exclude list as a List, each kept as given.
    ''' </summary>
    Public Function ConvArray2ListObject(ByVal sArray As String()) As List(Of String)
        Return New List(Of String)(sArray)
    End Function

    ''' <summary>
    ''' Seconds since 1970-01-01 UTC of a local time: the inverse of
    ''' DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime.
    ''' </summary>
    Public Shared Function DateTimeToUnixTimestamp(ByVal dtTime As DateTime) As Integer
        Return CInt((dtTime.ToUniversalTime - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
    End Function
End Class
