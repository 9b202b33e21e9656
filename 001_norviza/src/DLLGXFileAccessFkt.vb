Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Runtime.InteropServices
Partial Module DLLGXFileAccessFkt

    Private dy_iErrStatus As Integer
    Private j As Integer
    Private i As Integer
    Private gl_lDayLightSettingFlag As Integer


    Friend Sub sub_GXClearValues()


    End Sub

    ''' <summary>
    ''' Lists the groups of a recorder file and fills the caller's arrays by group index. A nonzero
    ''' lhandle is used as an already open file handle and is left open. Zero makes this function
    ''' open and close the file itself.
    ''' </summary>
    Friend Function GXGetGroupInfo(ByVal lhandle As Integer, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String) As List(Of cls_ListGroups)

        Dim oGroupInfo As cls_ListGroups
        Dim oReturn As List(Of cls_ListGroups)
        Dim mystring As StringBuilder
        Dim iGroupIndex As Integer
        Dim iGroupIdx As Integer
        Dim IChanIndex As Integer
        Dim iChanIdx As Integer
        Dim iFileHandle As Integer
        Dim iChanIdxInFile As Integer
        Dim sChannelName As String
        ' Short holds -32768 to 32767. A larger channel number raises an overflow in the
        ' conversion, which the Catch logs.
        Dim iChanKundenNr As Short

10:     mystring = New StringBuilder
20:     mystring.Append("DLLGXFileAccessFkt.GXGetGroupInfo").AppendLine
30:     mystring.Append(sFileName).AppendLine
40:
50:     oReturn = New List(Of cls_ListGroups)
60:     Try
70:
80:
90:
100:        iFileHandle = lhandle
110:        If lhandle = 0 Then
                ' Opens the file only when no handle was passed. The same test at the end decides
                ' the close, so a caller's handle is never closed here.
                dy_iErrStatus = DllGXFAOpenFile(sFileName, iFileHandle)
            End If
120:
130:        iGroupIndex = 0
140:        dy_iErrStatus = DllGXFAGetGroupNum(iFileHandle, groupNum)
150:        For iGroupIndex = 0 To groupNum - 1
160:            oGroupInfo = New cls_ListGroups
170:            dy_iErrStatus = DllGXFAGetGroupInfo(iFileHandle, iGroupIndex, grpValidFlag, grpNo, chNumInGrp, groupName)
180:            If grpValidFlag <> 0 Then
190:                ReDim Preserve arGroupName(iGroupIndex)
200:                ReDim Preserve arGroupChannelCount(iGroupIndex)
210:                ReDim Preserve arGroupChannel(iGroupIndex)
220:                arGroupName(iGroupIndex) = DllDXFileAccess.fkt_StrFilter(groupName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
                    'Gruppennamen aktualisieren
230:                arGroupChannelCount(iGroupIndex) = chNumInGrp
                    'und die Anzahl der Kanäle
240:                oGroupInfo.lGroupNo = iGroupIndex + 1
250:                oGroupInfo.sGroupName = arGroupName(iGroupIndex)
260:                oGroupInfo.lGroupChannelCount = chNumInGrp
270:
                End If
                ' The group is read again by its zero-based index, while lGroupNo above is
                ' one-based.
                iGroupIdx = iGroupIndex
280:            For IChanIndex = 0 To chNumInGrp - 1
290:                iChanIdx = IChanIndex
                    '   *** Group Channel Info Auslesen
300:                dy_iErrStatus = DllGXFAGetGroupChInfo(iFileHandle, iGroupIdx, iChanIdx, chIdxInFile, chShow, chMin, chMax, zoneMin, zoneMax, tripShow01, tripColor01, tripValue01, tripShow02, tripColor02, tripValue02, tripShow03, tripColor03, tripValue03, tripShow04, tripColor04, tripValue04, chColor, yAxisShow, yAxisType)
310:                If chIdxInFile >= 0 Then
320:                    iChanIdxInFile = chIdxInFile
330:                    dy_iErrStatus = DllGXFAGetChannelInfo(iFileHandle, chIdxInFile, chType, dataType, deciPos, scaleFmt, linearMin, linearMax, logMin, logMax, chColor, channelName, tagNo, tagComment, unit, low, high)
340:                    sChannelName = DllDXFileAccess.fkt_StrFilter(channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
350:                    iChanKundenNr = Val(DllDXFileAccess.fkt_StrFilter(channelName, "0123456789", True))
360:                    arGroupChannel(iGroupIndex) = arGroupChannel(iGroupIndex) & iChanKundenNr & ","
370:
                    End If
380:
                Next
390:            oGroupInfo.sGroupChannelList = arGroupChannel(iGroupIndex)
400:            oReturn.Add(oGroupInfo)
410:
            Next
420:        If lhandle = 0 Then
                ' Closes only a handle opened by this call.
                DllGXFACloseFile(iFileHandle)
            End If
430:
        Catch ex As Exception
440:        mystring.Append("Error line: " & CStr(Err.Erl)).AppendLine
450:        mystring.Append(ex.ToString).AppendLine
460:        clsLog.Eventlog(mystring, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
470:
        End Try
        ' After a logged error the groups collected so far are returned, so the list can be
        ' shorter than the file's group count.
        Return oReturn
    End Function

    ''' <summary>
    ''' Same reading as GXGetGroupInfo, but returns the channel names as well and fills no caller
    ''' arrays. bDemoVersion defaults to True, so a caller must pass False to get real names and
    ''' numbers.
    ''' </summary>
    Friend Function GXGetGroupInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListGroups)

        Dim oGroupInfo As cls_ListGroups
        Dim oReturn As List(Of cls_ListGroups)
        Dim mystring As StringBuilder
        Dim iGroupIndex As Integer
        Dim iGroupIdx As Integer
        Dim IChanIndex As Integer
        Dim iChanIdx As Integer
        Dim iFileHandle As Integer
        Dim iChanIdxInFile As Integer
        Dim sChannelNamelist As String
        Dim sChannelNameNamelist As String

        Dim sChannelName As String
        Dim iChanKundenNr As Short

10:     mystring = New StringBuilder
20:     mystring.Append("DLLGXFileAccessFkt.GXGetGroupInfoEx").AppendLine
30:     mystring.Append(sFileName).AppendLine
40:
50:     oReturn = New List(Of cls_ListGroups)
60:     Try
70:
80:
90:
100:        iFileHandle = lhandle
110:        If lhandle = 0 Then
                dy_iErrStatus = DllGXFAOpenFile(sFileName, iFileHandle)
            End If
120:        sChannelNamelist = ""
            sChannelNameNamelist = ""

130:        iGroupIndex = 0
140:        dy_iErrStatus = DllGXFAGetGroupNum(iFileHandle, groupNum)
150:        For iGroupIndex = 0 To groupNum - 1
                ' Cleared for every group so one group's channels never carry into the next.
                sChannelNamelist = ""
                sChannelNameNamelist = ""
160:            oGroupInfo = New cls_ListGroups
170:            dy_iErrStatus = DllGXFAGetGroupInfo(iFileHandle, iGroupIndex, grpValidFlag, grpNo, chNumInGrp, groupName)
180:            If grpValidFlag <> 0 Then
240:                oGroupInfo.lGroupNo = iGroupIndex + 1
250:                oGroupInfo.sGroupName = DllDXFileAccess.fkt_StrFilter(groupName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)

260:                oGroupInfo.lGroupChannelCount = chNumInGrp
270:
                End If
                ' The group is read again by its zero-based index, while lGroupNo above is
                ' one-based.
                iGroupIdx = iGroupIndex
280:            For IChanIndex = 0 To chNumInGrp - 1
290:                iChanIdx = IChanIndex
                    '   *** Group Channel Info Auslesen
300:                dy_iErrStatus = DllGXFAGetGroupChInfo(iFileHandle, iGroupIdx, iChanIdx, chIdxInFile, chShow, chMin, chMax, zoneMin, zoneMax, tripShow01, tripColor01, tripValue01, tripShow02, tripColor02, tripValue02, tripShow03, tripColor03, tripValue03, tripShow04, tripColor04, tripValue04, chColor, yAxisShow, yAxisType)
310:                If chIdxInFile >= 0 Then
320:                    iChanIdxInFile = chIdxInFile
330:                    dy_iErrStatus = DllGXFAGetChannelInfo(iFileHandle, chIdxInFile, chType, dataType, deciPos, scaleFmt, linearMin, linearMax, logMin, logMax, chColor, channelName, tagNo, tagComment, unit, low, high)
340:                    sChannelName = DllDXFileAccess.fkt_StrFilter(channelName, "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@ ", True)
350:                    iChanKundenNr = Val(DllDXFileAccess.fkt_StrFilter(channelName, "0123456789", True))
360:                    sChannelNameNamelist = sChannelNameNamelist & sChannelName & ","
361:                    sChannelNamelist = sChannelNamelist & iChanKundenNr & ","
370:
                    End If
380:
                Next
390:            oGroupInfo.sGroupChannelList = sChannelNamelist
391:            oGroupInfo.sGroupChannelListName = sChannelNameNamelist
                ' Demo mode hides the name and both channel lists but keeps the group number and
                ' channel count.
                If bDemoVersion = True Then
                    oGroupInfo.sGroupName = "DEMO"
392:                oGroupInfo.sGroupChannelList = "DEMO"
393:                oGroupInfo.sGroupChannelListName = "DEMO"
                End If

400:            oReturn.Add(oGroupInfo)
410:
            Next
420:        If lhandle = 0 Then
                ' Closes only a handle opened by this call.
                DllGXFACloseFile(iFileHandle)
            End If
430:
        Catch ex As Exception
440:        mystring.Append("Error line: " & CStr(Err.Erl)).AppendLine
450:        mystring.Append(ex.ToString).AppendLine
460:        clsLog.Eventlog(mystring, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
470:
        End Try
        Return oReturn
    End Function
End Module
