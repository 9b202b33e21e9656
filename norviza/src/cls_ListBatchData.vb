''' <summary>
''' One batch comment or batch text, as the GetBatchInfo readers return it.
''' </summary>
Public Class cls_ListBatchData
    Implements ICloneable

    Public lBatchLotNo As Integer
    Public lBatchLotNoDigit As Integer
    Public lBatchCommentNo As Integer
    Public lBatchTextNo As Integer
    ''' <summary>
    ''' lBatchCommentTimeInSec holds whole seconds and lBatchCommentTimeInMSec the milliseconds
    ''' beyond them; the CX test expects 500 for the second comment.
    ''' </summary>
    Public lBatchCommentTimeInSec As Long
    Public lBatchCommentTimeInMSec As Integer
    Public sBatchName As String = ""
    Public sBatchComment As String = ""
    Public sBatchCommentDate As String = ""
    Public sBatchCommentTime As String = ""
    Public sbatchCoomentUser As String = ""
    Public sbatchText As String = ""
    Public sBatchTextTitel As String = ""

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The copy is shallow, but with only value-type and String fields the clone is independent
        ' of its source.
        Return MemberwiseClone()
    End Function
End Class
