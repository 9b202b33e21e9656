Imports System.Text

''' <summary>
''' Reads the trace list of a DL850 waveform file through DL850APIPublic. Callers hold no WDF
''' handle, so with lhandle 0 each call opens the file by name and closes it again; any other
''' handle is used as given and left open. Errors are logged and not rethrown.
''' </summary>
Friend Module DL850FileAccess

    ''' <summary>
    ''' The characters kept in the library's texts; ':' keeps the times readable.
    ''' </summary>
    Private Const sTextChars As String = "0123456789abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÜöäüß° _%()/*-+.@:"

    ''' <summary>
    ''' One DL850Channel per trace and block, trace by trace, with iBlockNo as the block index. The
    ''' eight bit names are read for LOGIC16 traces only. A file that does not open gives an empty
    ''' array and a log entry; after another error the elements read so far come back.
    ''' </summary>
    Friend Function DL850GetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array

        Dim sbError As New StringBuilder
        Dim oReturn As New List(Of DL850Channel)
        Dim oChannel As DL850Channel
        Dim hFile As IntPtr
        Dim iResult As Integer
        Dim iTraceCount As UShort
        Dim lBlockCount As UInteger
        Dim iDataType As Integer
        Dim lBlockSize As Long
        Dim sBitName(7) As String
        Dim sbText As StringBuilder
        Dim iTrace As Integer
        Dim iBlock As Integer
        Dim i As Integer

10:     sbError.Append("DL850FileAccess.DL850GetFileElements").AppendLine()
20:     sbError.Append(sFileName).AppendLine()

30:     Try
40:         hFile = New IntPtr(lhandle)
50:         If lhandle = 0 Then
                ' Only a handle opened here is closed at the end of the Try.
60:             iResult = DL850APIPublic.WdfOpenFileEx(hFile, sFileName, WDFOpenModeKind.wdfOpenModeNormal)
70:             If iResult <> WDFResultKind.WDF_OK Then Throw New IO.IOException("WdfOpenFileEx returned " & CStr(iResult))
            End If

80:         DL850APIPublic.WdfGetTraceNumber(hFile, iTraceCount)
90:         For iTrace = 0 To iTraceCount - 1
100:            DL850APIPublic.WdfGetTraceBlockNumber(hFile, iTrace, lBlockCount)
110:            For iBlock = 0 To lBlockCount - 1
120:                oChannel = New DL850Channel
130:                oChannel.iBlockNo = iBlock
140:                sbText = New StringBuilder(WDFMaxLength.MAX_WDF_TRACE_NAME)
                    DL850APIPublic.WdfGetTraceName(hFile, iTrace, sbText)
                    oChannel.sTraceName = DllDXFileAccess.fkt_StrFilter(sbText.ToString, sTextChars, True).Trim
150:                DL850APIPublic.WdfGetVDataType(hFile, iTrace, iBlock, iDataType)
160:                oChannel.sTraceBlockDataType = CType(iDataType, WDFVDataType).ToString
170:                DL850APIPublic.WdfGetVResolution(hFile, iTrace, iBlock, oChannel.dTraceVResolution)
180:                DL850APIPublic.WdfGetHResolution(hFile, iTrace, iBlock, oChannel.dTraceHResolution)
190:                DL850APIPublic.WdfGetVOffset(hFile, iTrace, iBlock, oChannel.dTraceVOffset)
200:                DL850APIPublic.WdfGetHOffset(hFile, iTrace, iBlock, oChannel.dTraceHOffset)
210:                DL850APIPublic.WdfGetVIllegalData(hFile, iTrace, iBlock, oChannel.dTraceVIllegalData)
220:                sbText = New StringBuilder(WDFMaxLength.MAX_WDF_V_UNIT)
                    DL850APIPublic.WdfGetVUnit(hFile, iTrace, iBlock, sbText)
                    oChannel.sTraceVUnit = DllDXFileAccess.fkt_StrFilter(sbText.ToString, sTextChars, True).Trim
230:                sbText = New StringBuilder(WDFMaxLength.MAX_WDF_H_UNIT)
                    DL850APIPublic.WdfGetHUnit(hFile, iTrace, iBlock, sbText)
                    oChannel.sTraceHUnit = DllDXFileAccess.fkt_StrFilter(sbText.ToString, sTextChars, True).Trim
240:                sbText = New StringBuilder(WDFMaxLength.MAX_WDF_DATE)
                    DL850APIPublic.WdfGetDate(hFile, iTrace, iBlock, sbText)
                    oChannel.sTraceDate = DllDXFileAccess.fkt_StrFilter(sbText.ToString, sTextChars, True).Trim
250:                sbText = New StringBuilder(WDFMaxLength.MAX_WDF_TIME)
                    DL850APIPublic.WdfGetTime(hFile, iTrace, iBlock, sbText)
                    oChannel.sTraceTime = DllDXFileAccess.fkt_StrFilter(sbText.ToString, sTextChars, True).Trim
260:                DL850APIPublic.WdfGetBlockSize64(hFile, iTrace, iBlock, lBlockSize)
270:                oChannel.lBlockSize = lBlockSize

280:                If iDataType = WDFVDataType.wdfDataTypeLOGIC16 Then
290:                    For i = 0 To 7
300:                        sbText = New StringBuilder(WDFMaxLength.MAX_WDF_BIT_NAME)
                            DL850APIPublic.WdfGetLogicBitName(hFile, iTrace, i, sbText)
                            sBitName(i) = DllDXFileAccess.fkt_StrFilter(sbText.ToString, sTextChars, True).Trim
                        Next
310:                    oChannel.sLogicBitName0 = sBitName(0)
                        oChannel.sLogicBitName1 = sBitName(1)
                        oChannel.sLogicBitName2 = sBitName(2)
                        oChannel.sLogicBitName3 = sBitName(3)
                        oChannel.sLogicBitName4 = sBitName(4)
                        oChannel.sLogicBitName5 = sBitName(5)
                        oChannel.sLogicBitName6 = sBitName(6)
                        oChannel.sLogicBitName7 = sBitName(7)
                    End If
320:                oReturn.Add(oChannel)
                Next
            Next

330:        If lhandle = 0 Then
                DL850APIPublic.WdfCloseFile(hFile)
            End If
340:
        Catch ex As Exception
350:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
360:        sbError.Append(ex.ToString()).AppendLine()
370:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
380:
        End Try

        Return oReturn.ToArray

    End Function    ' DL850GetFileElements

    ''' <summary>
    ''' Reads the elements of the file and, when a ListBox is given, adds one line per element to
    ''' it. Returns the same array, empty when the file cannot be read.
    ''' </summary>
    Friend Function fkt_ReadDL850FileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array

        Dim sbError As New StringBuilder
        Dim aElements As DL850Channel() = New DL850Channel() {}
        Dim sLine As String

10:     sbError.Append("DL850FileAccess.fkt_ReadDL850FileInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()

30:     Try
40:         aElements = DL850GetFileElements(0, sFileName)
50:         If obj_lstview IsNot Nothing Then
60:             For Each oChannel As DL850Channel In aElements
70:                 sLine = String.Format("{0} block {1}: {2}, {3} points, {4} {5}, V[{6}] res {7} offset {8} illegal {9}, H[{10}] res {11} offset {12}",
                                          oChannel.sTraceName, oChannel.iBlockNo, oChannel.sTraceBlockDataType, oChannel.lBlockSize,
                                          oChannel.sTraceDate, oChannel.sTraceTime,
                                          oChannel.sTraceVUnit, oChannel.dTraceVResolution, oChannel.dTraceVOffset, oChannel.dTraceVIllegalData,
                                          oChannel.sTraceHUnit, oChannel.dTraceHResolution, oChannel.dTraceHOffset)
80:                 If oChannel.sLogicBitName0 IsNot Nothing Then
                        sLine &= ", bits " & String.Join(",", oChannel.sLogicBitName0, oChannel.sLogicBitName1, oChannel.sLogicBitName2, oChannel.sLogicBitName3,
                                                         oChannel.sLogicBitName4, oChannel.sLogicBitName5, oChannel.sLogicBitName6, oChannel.sLogicBitName7)
                    End If
90:                 obj_lstview.Items.Add(sLine)
                Next
            End If
100:
        Catch ex As Exception
110:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
120:        sbError.Append(ex.ToString()).AppendLine()
130:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
140:
        End Try

        Return aElements

    End Function    ' fkt_ReadDL850FileInfo

End Module
