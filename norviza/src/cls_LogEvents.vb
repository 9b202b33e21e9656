''' <summary>
''' Writes the readers' error reports to the event log under ApplicationName. sub_init fills the
''' properties that are still empty or negative; until then EventlogRate is -1 and nothing is
''' written. Eventlog never throws, since it is called from inside Catch blocks.
''' </summary>
Public Class cls_LogEvents

    Public Enum EventPriority As Integer
        Events0Main = 0
    End Enum

    Public Property ApplicationName As String = ""
    Public Property PathAllUserApplication As String = ""
    Public Property EventlogRate As Integer = -1

    ''' <summary>
    ''' Writes sText when iPriority is within EventlogRate and bEventlog is True.
    ''' </summary>
    Public Sub Eventlog(ByVal sText As System.Text.StringBuilder, ByVal iPriority As EventPriority, ByVal iEntryType As EventLogEntryType, ByVal bEventlog As Boolean)
        Try
            If bEventlog And iPriority <= EventlogRate Then
                Diagnostics.EventLog.WriteEntry(ApplicationName, String.Format("{0} - {1}", Date.Now.ToString, sText.ToString), iEntryType)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
