Imports System.Text
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Readers for FX1000 files over the native library DllFX1KFileAccess, whose functions mirror the
''' DllDXADV ones. cls_data's DXADV members hand a file here when FX1KDeviceTypIfFX1k recognises
''' it. All members of a Module are shared, so each work field below is a single process-wide
''' copy. A handle of 0 opens the file by name and closes it again; any other handle must come
''' from DllFX1KOpenReadFile and is left open. Errors are logged and never rethrown.
''' </summary>
Module DllFX1KFileAccess
#Region "DLL declare"
    ''' <summary>
    ''' A 64-bit data number as the library hands it out: low word first.
    ''' </summary>
    Friend Structure FX1KInt64
        ''' <summary>
        ''' Declaration order fixes the field order of a VB structure, which defaults to sequential
        ''' layout, so low must stay before high to match what the library writes.
        ''' </summary>
        Dim low As Integer
        ''' <summary>
        ''' Upper 32 bits of the data number; the whole value is high times 2^32 plus low read as
        ''' unsigned. The methods below only pass these structures to the library and never combine
        ''' the halves.
        ''' </summary>
        Dim high As Integer
    End Structure

    ''' <summary>
    ''' FX1KDeviceTypIfFX1k treats a result of 0 as an opened file. On success Handle receives the
    ''' value every other call takes. With no Ansi or Unicode modifier, a Declare passes its String
    ''' arguments as ANSI text.
    ''' </summary>
    Friend Declare Function DllFX1KOpenReadFile Lib "DllFX1KFileAccess" (ByVal Filename As String, _
            ByRef Handle As Integer) As Integer
    ''' <summary>
    ''' Handle is ByRef, so the library may write back to the variable passed. Every method in this
    ''' module closes only a handle it opened itself, which it does when the caller passed lhandle
    ''' 0.
    ''' </summary>
    Friend Declare Sub DllFX1KCloseFile Lib "DllFX1KFileAccess" (ByRef Handle As Integer)

    ' Internal File Info
    Friend Declare Function DllFX1KGetCnctInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal serialNo As String, ByRef startDataNo As FX1KInt64, ByRef endDataNo As FX1KInt64, _
            ByRef startTime As Integer, ByRef startmsec As Integer, ByRef endTime As Integer, _
            ByRef endmsec As Integer, ByRef fileType As Integer, ByRef timeChangeCnt As Integer, _
            ByRef startFactor As Integer, ByRef endFactor As Integer, ByRef guid As Byte, _
            ByRef fileNo As Integer) As Integer
    ' Common Info
    Friend Declare Function DllFX1KGetCommonInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal hardName As String, ByRef dstFlag As Integer, ByRef timeZone As Integer, _
            ByRef tagChannel As Integer, ByRef logDigit As Integer, ByVal fileText As String, _
            ByRef langCode As Integer, ByRef crcStatus As Integer) As Integer
    ' Sample Info
    Friend Declare Function DllFX1KGetSampleDataInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByRef trigIdx As Integer, ByRef trigTime As Integer, ByRef trig_msec As Integer, _
            ByRef interval As Integer, ByRef dataNum As Integer, ByRef channelNum As Integer, _
            ByRef alarmEventNum As Integer, ByRef alarmLevelNum As Integer) As Integer
    ' Batch Info
    Friend Declare Function DllFX1KGetBatchInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByRef startAction As Integer, ByRef stopAction As Integer, ByVal startUser As String, _
            ByVal stopUser As String, ByRef batchValidFlag As Integer) As Integer
    ''' <summary>
    ''' FX1KGetBatchInfo copies both lotNo and lotNoDigit into each batch list row, but only lotNo
    ''' goes to the lBatchNo output.
    ''' </summary>
    Friend Declare Function DllFX1KGetBatchNames Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal batchName As String, ByRef lotNo As Integer, ByRef lotNoDigit As Integer) As Integer
    ''' <summary>
    ''' Index is 0-based and runs to one less than DllFX1KGetBatchDescriptionNum. Title and text are
    ''' read through the 20-character title buffer and the 30-character batchText buffer.
    ''' </summary>
    Friend Declare Function DllFX1KGetBatchDescription Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal Index As Integer, ByVal title As String, ByVal text As String) As Integer
    ''' <summary>
    ''' FX1KGetBatchInfo calls this only with Index 0, 1 and 2. CmtTime and Cmtmsec are a recorder
    ''' seconds and milliseconds pair, which is the input ConvertRecorderTimeInSecToDateTime
    ''' expects.
    ''' </summary>
    Friend Declare Function DllFX1KGetBatchComment Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal Index As Integer, ByRef CmtTime As Integer, ByRef Cmtmsec As Integer, ByVal userName As String, _
            ByVal comment As String) As Integer
    ''' <summary>
    ''' Unlike the other count functions, this one returns its result as the function value.
    ''' </summary>
    Friend Declare Function DllFX1KGetBatchDescriptionNum Lib "DllFX1KFileAccess" (ByVal Handle As Integer) As Integer
    ' Message
    Friend Declare Function DllFX1KGetMessageNum Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByRef messageNum As Integer) As Integer
    ''' <summary>
    ''' Index runs from 0 to messageNum - 1, where messageNum comes from DllFX1KGetMessageNum. msgNo
    ''' comes back 0-based, and both message readers add one before handing it out. msgTime/msgmsec
    ''' and actTime/actmsec are two separate seconds and milliseconds pairs.
    ''' </summary>
    Friend Declare Function DllFX1KGetMessage Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal Index As Integer, ByRef dataIdx As Integer, ByVal userName As String, ByRef msgNo As Integer, _
            ByVal msgStr As String, ByRef action As Integer, ByRef writeGroup As FX1KInt64, ByRef msgTime As Integer, _
            ByRef msgmsec As Integer, ByRef actTime As Integer, ByRef actmsec As Integer) As Integer
    ' Display Setup
    Friend Declare Function DllFX1KGetGroupNumInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByRef groupNum As Integer, ByRef chNumPerGroup As Integer) As Integer
    ''' <summary>
    ''' A groupValidFlag of 0 makes FX1KGetInfo and FX1KGetGroupInfo skip the group. Here channelNum
    ''' is the number of channels inside this one group, which callers store in channelNumInGroup.
    ''' </summary>
    Friend Declare Function DllFX1KGetGroupInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal Index As Integer, ByVal name As String, ByRef channelNum As Integer, ByRef groupNo As Integer, _
            ByRef groupValidFlag As Integer) As Integer
    ''' <summary>
    ''' chIdxInGr runs from 0 to the group's channel count minus 1. chIdx returns the library
    ''' channel index of that member, and FX1KGetGroupInfo follows it only when it is 0 or above.
    ''' This call overwrites the module's min, max, chColor and yAxis fields.
    ''' </summary>
    Friend Declare Function DllFX1KGetGroupChInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal groupIdx As Integer, ByVal chIdxInGr As Integer, ByRef chIdx As Integer, ByRef show As Integer, _
            ByRef min As Double, ByRef max As Double, ByRef minPos As Integer, ByRef maxPos As Integer, _
            ByRef tripASw As Integer, ByRef tripBSw As Integer, ByRef tripA As Double, ByRef tripB As Double, _
            ByRef color As Integer, ByRef yAxisShow As Integer, ByRef yAxis As Integer) As Integer
    ' Channel Info
    Friend Declare Function DllFX1KGetChannelNumInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByRef totalNum As Integer, ByRef measChNum As Integer, ByRef mathChNum As Integer, _
            ByRef extChNum As Integer) As Integer
    ''' <summary>
    ''' chIdx is 0-based. A dataType of 0 makes the data readers use DllFX1KGetShortData; any other
    ''' value makes them use DllFX1KGetLongData. A linScl of 4 or 5 switches short data to the log
    ''' conversion.
    ''' </summary>
    Friend Declare Function DllFX1KGetChannelInfo Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal chIdx As Integer, ByRef chType As Integer, ByRef dataType As Integer, ByVal name As String, _
            ByVal tag As String, ByVal unit As String, ByRef decPnt As Integer, ByRef min As Double, _
            ByRef max As Double, ByRef color As Integer, ByRef yAxis As Integer, ByRef linScl As Integer, _
            ByRef logMin As Integer, ByRef logMax As Integer) As Integer
    'Data
    Friend Declare Function DllFX1KGetShortData Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal chIdx As Integer, ByVal readDataIdx As Integer, ByVal minmax As Integer, ByVal dataNum As Integer, _
            ByRef data As Short, ByRef firstDataTime As Integer, ByRef firstDatamsec As Integer) As Integer
    ''' <summary>
    ''' Takes the same arguments as DllFX1KGetShortData but fills 32-bit values. The caller passes
    ''' the first element of an array ByRef, so the library receives its address and writes dataNum
    ''' values from there on.
    ''' </summary>
    Friend Declare Function DllFX1KGetLongData Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal chIdx As Integer, ByVal readDataIdx As Integer, ByVal minmax As Integer, ByVal dataNum As Integer, _
            ByRef data As Integer, ByRef firstDataTime As Integer, ByRef firstDatamsec As Integer) As Integer
    ''' <summary>
    ''' Writes one alarm byte per sample, starting at readDataIdx, into the array whose first
    ''' element is passed. FX1KGetMeasData stores each byte in sDataAlarmStatus; FX1KGetMeasDataEx
    ''' stores it as an entry's AlarmStatus.
    ''' </summary>
    Friend Declare Function DllFX1KGetAlarmData Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal chIdx As Integer, ByVal readDataIdx As Integer, ByVal dataNum As Integer, _
            ByRef alarmData As Byte) As Integer
    ' Alarm/Event
    Friend Declare Function DllFX1KGetAlarmEventData Lib "DllFX1KFileAccess" (ByVal Handle As Integer, _
            ByVal Index As Integer, ByRef channelNo As Integer, ByRef scanDataNo As Integer, _
            ByRef alarmTime As Integer, ByRef alarmmsec As Integer, ByRef Level As Integer, _
            ByRef alarmtype As Integer, ByRef action As Integer) As Integer
#End Region

    ' Work fields named like the outputs of the native calls they are passed to.
    Private startDataNo As FX1KInt64
    Private endDataNo As FX1KInt64
    Private writeGroup As FX1KInt64
    ''' <summary>
    ''' startTime with startmsec, and endTime with endmsec, are recorder seconds plus milliseconds,
    ''' the pair that ConvertRecorderTimeInSecToDateTime turns into a Date and texts.
    ''' </summary>
    Private startTime As Integer
    Private startmsec As Integer
    Private endTime As Integer
    Private endmsec As Integer
    ''' <summary>
    ''' The last hexadecimal digit of fileType selects the file kind. For example, 18 is Hex "12",
    ''' whose last digit "2" means a display file, and 33 is Hex "21", whose "1" means an event
    ''' file.
    ''' </summary>
    Private fileType As Integer
    Private timeChangeCnt As Integer
    ''' <summary>
    ''' fkt_FX1KFactorText turns startFactor into sStartingCond and endFactor into sDividingCond.
    ''' </summary>
    Private startFactor As Integer
    Private endFactor As Integer
    Private FileNo As Integer
    Private langCode As Integer
    Private tagChannel As Integer
    Private dstFlag As Integer
    Private timeZone As Integer
    Private logDigit As Integer
    ''' <summary>
    ''' crcStatus reaches callers unchanged as lCRCStatus, both from FX1KDeviceTypIfFX1k and from
    ''' FX1KGetInfo.
    ''' </summary>
    Private crcStatus As Integer
    ''' <summary>
    ''' dataNum is the sample count from DllFX1KGetSampleDataInfo. FX1KGetMeasDataEx sizes its
    ''' value, time and alarm arrays from it and reads that many samples per channel.
    ''' </summary>
    Private dataNum As Integer
    Private trig_msec As Integer
    Private trigIdx As Integer
    Private trigTime As Integer
    Private interval As Integer
    Private channelNum As Integer
    ''' <summary>
    ''' alarmEventNum bounds the record loop of FX1KGetAlarmInfoEx and is reported by FX1KGetInfo as
    ''' lAlarmNum.
    ''' </summary>
    Private alarmEventNum As Integer
    Private alarmLevelNum As Integer
    Private startAction As Integer
    Private stopAction As Integer
    ''' <summary>
    ''' batchValidFlag decides whether FX1KGetBatchInfo reads comments and texts at all; with 0 its
    ''' list stays empty.
    ''' </summary>
    Private batchValidFlag As Integer
    Private lotNo As Integer
    Private lotNoDigit As Integer
    Private CmtTime As Integer
    Private Cmtmsec As Integer
    ''' <summary>
    ''' messageNum bounds the message loop of FX1KGetEventInfoEx and is reported by FX1KGetInfo as
    ''' lEventNum.
    ''' </summary>
    Private messageNum As Integer
    Private actTime As Integer
    Private msgTime As Integer
    Private msgNo As Integer
    Private dataIdx As Integer
    Private action As Integer
    Private msgmsec As Integer
    Private actmsec As Integer
    Private groupNum As Integer
    Private chNumPerGroup As Integer
    ''' <summary>
    ''' channelNumInGroup is the member count of the group just read, while channelNum is the
    ''' channel count that DllFX1KGetSampleDataInfo reports for the file.
    ''' </summary>
    Private channelNumInGroup As Integer
    Private groupNo As Integer
    Private groupValidFlag As Integer
    ''' <summary>
    ''' Group member reads, alarm record reads and channel reads all write chIdx. Its value
    ''' therefore only belongs to the call that set it last, and each loop uses it right after
    ''' filling it.
    ''' </summary>
    Private chIdx As Integer
    Private show As Integer
    Private tripASw As Integer
    Private tripBSw As Integer
    Private yaxisShow As Integer
    ''' <summary>
    ''' Both DllFX1KGetGroupChInfo and DllFX1KGetChannelInfo write min and max. In FX1KGetGroupInfo,
    ''' the channel read after a group member leaves the channel's range here, not the group display
    ''' range.
    ''' </summary>
    Private tripA As Double
    Private tripB As Double
    Private min As Double
    Private max As Double
    Private minPos As Integer
    Private maxPos As Integer
    Private chColor As Integer
    Private yAxis As Integer
    Private totalNum As Integer
    Private measChNum As Integer
    Private mathChNum As Integer
    Private extChNum As Integer
    Private chType As Integer
    Private dataType As Integer
    Private decPnt As Integer
    ''' <summary>
    ''' A linScl of 4 or 5 turns short raw values into 10 raised to raw/1000 before the decimal
    ''' division, in both FX1KGetMeasData and FX1KGetMeasDataEx.
    ''' </summary>
    Private linScl As Integer
    Private logMin As Integer
    Private logMax As Integer
    Private alarmType As Integer
    Private alarmmsec As Integer
    Private scanDataNo As Integer
    Private alarmTime As Integer
    Private Level As Integer
    Private alarmaction As Integer
    ''' <summary>
    ''' sTimeDate and sTimeTime receive the texts of conversions whose pieces a method does not hand
    ''' out directly. FX1KGetEventInfo joins sTimeTime after the date to build sEventTime and
    ''' sEventActTime.
    ''' </summary>
    Private sTimeDate As String
    Private sTimeTime As String
    ''' <summary>
    ''' Each data reader re-dimensions intData to its sample count before a long-data call fills it,
    ''' so its contents only belong to the last read.
    ''' </summary>
    Private intData() As Integer

    ' Text buffers: FixedLengthString keeps exactly its length, and the library writes at most that.
    Private GUID(16) As Byte
    ''' <summary>
    ''' Assigning "" to Value still leaves a string of the full declared length. Each method does
    ''' this right before the call that reads into the buffer, so the library always gets a buffer
    ''' of that size.
    ''' </summary>
    Private serialNo As New VB6.FixedLengthString(16)
    Private hardName As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' fileText holds the file message, at most 50 characters, which callers receive as
    ''' sFileMessage after fkt_RecorderText.
    ''' </summary>
    Private fileText As New VB6.FixedLengthString(50)
    Private startUser As New VB6.FixedLengthString(20)
    Private stopUser As New VB6.FixedLengthString(20)
    Private batchName As New VB6.FixedLengthString(32)
    ''' <summary>
    ''' title and batchText together form one batch text row: the heading goes to sBatchTextTitel
    ''' and the body goes to sbatchText.
    ''' </summary>
    Private title As New VB6.FixedLengthString(20)
    Private batchText As New VB6.FixedLengthString(30)
    ''' <summary>
    ''' Batch comments and messages share userName, so each is reset before the call that fills it.
    ''' </summary>
    Private userName As New VB6.FixedLengthString(20)
    Private comment As New VB6.FixedLengthString(50)
    Private msgStr As New VB6.FixedLengthString(32)
    Private grpName As New VB6.FixedLengthString(16)
    ''' <summary>
    ''' chname receives the channel name. Several methods take the channel number from the digits in
    ''' this name rather than from the channel index.
    ''' </summary>
    Private chname As New VB6.FixedLengthString(32)
    ''' <summary>
    ''' Every channel read passes tag, but only FX1KGetChDataInfo empties it first and reads it
    ''' back.
    ''' </summary>
    Private tag As New VB6.FixedLengthString(32)
    ''' <summary>
    ''' chUnit holds up to 6 characters of unit text, returned as sChannelUnit or as column 2 of
    ''' FX1KGetFileElements.
    ''' </summary>
    Private chUnit As New VB6.FixedLengthString(6)

    ''' <summary>
    ''' Resets the work fields the native info calls fill, so a value the next read does not set
    ''' cannot carry over from the previous file.
    ''' </summary>
    Friend Sub sub_FX1KClearValues()
        ' Resets only the numeric and date-time text fields. The FX1KInt64 fields and the
        ' fixed-length buffers keep their contents, and each method resets the buffers it uses
        ' right before the native call that fills them.
        startTime = 0 : startmsec = 0 : endTime = 0 : endmsec = 0 : fileType = 0
        timeChangeCnt = 0 : startFactor = 0 : endFactor = 0 : FileNo = 0
        langCode = 0 : tagChannel = 0 : dstFlag = 0 : timeZone = 0 : logDigit = 0 : crcStatus = 0
        dataNum = 0 : trig_msec = 0 : trigIdx = 0 : trigTime = 0 : interval = 0
        channelNum = 0 : alarmEventNum = 0 : alarmLevelNum = 0
        startAction = 0 : stopAction = 0 : batchValidFlag = 0 : lotNo = 0 : lotNoDigit = 0
        CmtTime = 0 : Cmtmsec = 0 : messageNum = 0 : actTime = 0 : msgTime = 0 : msgNo = 0
        dataIdx = 0 : action = 0 : msgmsec = 0 : actmsec = 0
        groupNum = 0 : chNumPerGroup = 0 : channelNumInGroup = 0 : groupNo = 0 : groupValidFlag = 0
        chIdx = 0 : show = 0 : tripASw = 0 : tripBSw = 0 : yaxisShow = 0
        tripA = 0.0 : tripB = 0.0 : min = 0.0 : max = 0.0 : minPos = 0 : maxPos = 0 : chColor = 0 : yAxis = 0
        totalNum = 0 : measChNum = 0 : mathChNum = 0 : extChNum = 0
        chType = 0 : dataType = 0 : decPnt = 0 : linScl = 0 : logMin = 0 : logMax = 0
        alarmType = 0 : alarmmsec = 0 : scanDataNo = 0 : alarmTime = 0 : Level = 0 : alarmaction = 0
        sTimeDate = ""
        sTimeTime = ""
    End Sub

    ''' <summary>
    ''' True when the file's device type (the hardware name of its common info) starts with "FX1".
    ''' A file that cannot be opened, or any error, gives False; the outputs are set only from a
    ''' file that was read.
    ''' </summary>
    Friend Function FX1KDeviceTypIfFX1k(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sDeviceType As String = "", Optional ByRef sFileMessage As String = "", Optional ByRef lCRCStatus As Integer = 0) As Boolean
10:     Dim sbError As New StringBuilder
        ' lHandleLocal is the handle actually given to the library: either the caller's value
        ' narrowed to Integer, or the one DllFX1KOpenReadFile writes when lhandle is 0.
        Dim lHandleLocal As Integer
        ' Starts False, so the early return after a failed open and any exception both report a
        ' non-FX1000 file.
        Dim bFX1K As Boolean = False

20:     sbError.Append("DllFX1KFileAccess.FX1KDeviceTypIfFX1k").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' A non-zero open result returns at once. Nothing is then closed, and sDeviceType,
                ' sFileMessage and lCRCStatus keep the values the caller passed.
                If DllFX1KOpenReadFile(sFileName, lHandleLocal) <> 0 Then Return False
            End If
70:         hardName.Value = ""
80:         fileText.Value = ""
90:         DllFX1KGetCommonInfo(lHandleLocal, hardName.Value, dstFlag, timeZone, tagChannel, logDigit, fileText.Value, langCode, crcStatus)
100:        If lhandle = 0 Then
                ' The file is closed as soon as the common info has been read. The conversions
                ' below work only on the module buffers and the crcStatus field.
                DllFX1KCloseFile(lHandleLocal)
            End If
110:        sDeviceType = fkt_RecorderText(hardName.Value)
120:        sFileMessage = fkt_RecorderText(fileText.Value)
130:        lCRCStatus = crcStatus
140:        bFX1K = sDeviceType.StartsWith("FX1", StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
150:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
160:        sbError.Append(ex.ToString()).AppendLine()
170:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        ' For example, a device type of "fx1002" gives True because the comparison ignores case,
        ' while "GX20" or an empty text gives False.
        Return bFX1K
    End Function

    ''' <summary>
    ''' Fills the file summary from the native info calls. Dates and times are formatted with the
    ''' current culture's short date and long time patterns; the sample rate is in seconds with
    ''' three decimals. FX1000 files have no log or signature counts.
    ''' </summary>
    Friend Sub FX1KGetInfo(ByVal lhandle As Long,
            ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String,
            ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileMessage As String,
            ByRef lMeasChannelCount As Integer, ByRef lMathChannelCount As Integer,
            ByRef lExtChannelCount As Integer, ByRef lValidDataCount As Integer, ByRef sStartTime As String,
            ByRef sEndTime As String, ByRef sSampleRate As String, ByRef sTimeCorrect As String,
            ByRef sTriggerDateTime As String, ByRef sTriggerDate As String, ByRef sTriggerTime As String,
            ByRef lTriggerNo As Integer, ByRef lUserInfo As Integer, ByRef sStartUser As String,
            ByRef sStopUser As String, ByRef sStartedBy As String, ByRef sStoppedBy As String,
            ByRef sStartingCond As String, ByRef sDividingCond As String, ByRef lGroupNum As Integer,
            ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer,
            ByRef lEventNum As Integer, ByRef lBlockNum As Integer, ByRef lAlarmON As Integer,
            ByRef lAlarmLevels As Integer, ByRef sStartDate As String, ByRef sStartTimeMsec As String,
            Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "")
10:     Dim sbError As New StringBuilder
        ' dtTime receives each conversion in turn: start, end and trigger time. Only text formed
        ' from it leaves the method.
        Dim dtTime As Date
        Dim lHandleLocal As Integer
        ' i walks the groups from 0 to groupNum - 1, and only valid ones add to sGroupName.
        Dim i As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' A handle from the caller is used as is and never closed here. Only a handle
                ' opened in this step is closed at the end of the Try block.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If

70:         serialNo.Value = ""
80:         DllFX1KGetCnctInfo(lHandleLocal, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec,
                fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)

            ' The last hex digit of the file type gives the file kind; the model is in sDeviceType.
90:         Select Case Right(Hex(fileType), 1)
                ' The digit is compared as text, so "1" and "2" are the only recognised kinds
                ' whatever the higher digits of fileType hold.
                Case "1"
                    sFileType = "Event File"
                Case "2"
                    sFileType = "Display File"
                Case Else
                    ' Any other last digit is kept visible behind a "?:" prefix; for example, a
                    ' fileType of 3 gives "?:3" and 31, which is Hex "1F", gives "?:F".
                    sFileType = "?:" & Right(Hex(fileType), 1)
            End Select

100:        sStartingCond = fkt_FX1KFactorText(startFactor, "Restart after Black Out")
110:        sDividingCond = fkt_FX1KFactorText(endFactor, "Black Out")

120:        startUser.Value = ""
130:        stopUser.Value = ""
140:        DllFX1KGetBatchInfo(lHandleLocal, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)
150:        sStartUser = fkt_RecorderText(startUser.Value)
160:        sStopUser = fkt_RecorderText(stopUser.Value)
170:        sStartedBy = fkt_FX1KActionText(startAction, "[USER]")
180:        sStoppedBy = fkt_FX1KActionText(stopAction, "[AUTO]")

190:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(startTime, startmsec, dtTime, sTimeDate, sTimeTime, "")
200:        sStartDate = dtTime.ToShortDateString
210:        sStartTimeEasy = dtTime.ToLongTimeString
220:        sStartTime = sStartDate & " " & sStartTimeEasy
230:        sStartTimeMsec = sStartTimeEasy & "." & startmsec.ToString("000")

240:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(endTime, endmsec, dtTime, sTimeDate, sTimeTime, "")
250:        sEndTimeEasy = dtTime.ToLongTimeString
260:        sEndTime = dtTime.ToShortDateString & " " & sEndTimeEasy

270:        sSerialNo = fkt_RecorderText(serialNo.Value)
280:        sTimeCorrect = CStr(timeChangeCnt)

290:        hardName.Value = ""
300:        fileText.Value = ""
310:        DllFX1KGetCommonInfo(lHandleLocal, hardName.Value, dstFlag, timeZone, tagChannel, logDigit, fileText.Value, langCode, crcStatus)
320:        sDeviceType = fkt_RecorderText(hardName.Value)
330:        sFileMessage = fkt_RecorderText(fileText.Value)
340:        lCRCStatus = crcStatus

350:        DllFX1KGetSampleDataInfo(lHandleLocal, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
360:        lValidDataCount = dataNum
370:        lAlarmNum = alarmEventNum
380:        lAlarmLevels = alarmLevelNum

390:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(trigTime, trig_msec, dtTime, sTimeDate, sTimeTime, "")
400:        sTriggerDate = dtTime.ToShortDateString
410:        sTriggerTime = dtTime.ToLongTimeString
420:        sTriggerDateTime = sTriggerDate & " " & sTriggerTime

            ' The interval is in milliseconds: 50 gives "0.050", 2500 gives "2.500".
430:        sSampleRate = CStr(interval \ 1000) & gl_sDecSeparator & (interval Mod 1000).ToString("000")
440:        lTriggerNo = trigIdx

450:        sGroupName = ""
460:        DllFX1KGetGroupNumInfo(lHandleLocal, groupNum, chNumPerGroup)
470:        lGroupNum = groupNum
480:        lChInGrpNum = chNumPerGroup
490:        For i = 0 To groupNum - 1
500:            grpName.Value = ""
510:            DllFX1KGetGroupInfo(lHandleLocal, i, grpName.Value, channelNumInGroup, groupNo, groupValidFlag)
520:            If groupValidFlag <> 0 Then
                    ' Each valid group appends its name, its channel count in brackets and two
                    ' spaces. Two valid groups thus give text such as "A [4]  B [6]  ", with the
                    ' trailing spaces kept.
                    sGroupName = sGroupName & fkt_RecorderText(grpName.Value) & " [" & CStr(channelNumInGroup) & "]  "
                End If
            Next i

530:        DllFX1KGetMessageNum(lHandleLocal, messageNum)
540:        lEventNum = messageNum

550:        DllFX1KGetChannelNumInfo(lHandleLocal, totalNum, measChNum, mathChNum, extChNum)
560:        lMeasChannelCount = measChNum
570:        lMathChannelCount = mathChNum
580:        lExtChannelCount = IIf(extChNum >= 0, extChNum, 0)

590:        If lhandle = 0 Then
                ' The close happens inside the Try block, so it runs only when every read before
                ' it succeeded.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
600:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
610:        sbError.Append(ex.ToString()).AppendLine()
620:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' The text of a start or division factor; code 3 (power failure) reads sPowerFailText.
    ''' </summary>
    Private Function fkt_FX1KFactorText(ByVal iFactor As Integer, ByVal sPowerFailText As String) As String
        ' Codes 1 to 5 and 20 have fixed texts, and any other code, such as 0 or 6, reads
        ' "UNKNOWN". Only code 3 depends on the caller: FX1KGetInfo passes "Restart after Black
        ' Out" for the start factor and "Black Out" for the division factor.
        Select Case iFactor
            Case 1
                Return "Manual"
            Case 2
                Return "Auto"
            Case 3
                Return sPowerFailText
            Case 4
                Return "TRIGGER"
            Case 5
                Return "INSAMPLE"
            Case 20
                Return "RESERVED"
            Case Else
                Return "UNKNOWN"
        End Select
    End Function

    ''' <summary>
    ''' The text of a batch start or stop action; code 0 reads sUserOrAutoText ("[USER]" for the start,
    ''' "[AUTO]" for the stop), an unlisted code keeps its number, e.g. "[UNKNOWN-7]".
    ''' </summary>
    Private Function fkt_FX1KActionText(ByVal iAction As Integer, ByVal sUserOrAutoText As String) As String
        ' Codes 1 to 5 read the same for start and stop. Only code 0 takes the caller's text, so
        ' FX1KGetInfo and FX1KGetBatchInfo show "[USER]" for a start and "[AUTO]" for a stop.
        Select Case iAction
            Case 0
                Return sUserOrAutoText
            Case 1
                Return "[KEY IN]"
            Case 2
                Return "[REMOTE]"
            Case 3
                Return "[COMMUNICATION]"
            Case 4
                Return "[EVENT]"
            Case 5
                Return "[SYSTEM IN]"
            Case Else
                Return "[UNKNOWN-" & iAction & "]"
        End Select
    End Function

    ''' <summary>
    ''' Reads the batch details: action texts, users, name and lot number into the outputs, and a
    ''' list with one row per batch comment, then one row per batch text. The first three comments
    ''' and eight texts also go to the outputs. With the batch flag off the list stays empty.
    ''' </summary>
    Friend Function FX1KGetBatchInfo(ByVal lhandle As Long,
            ByVal sFileName As String, ByRef lBatchFlag As Integer, ByRef sBatchName As String,
            ByRef lBatchNo As Integer, ByRef sBatchApplication As String, ByRef sBatchComment1 As String,
            ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, ByRef sBatchstartAction As String,
            ByRef sBatchStartUser As String, ByRef sBatchstopAction As String, ByRef sBatchStopUser As String,
            ByRef sBatchText1 As String, ByRef sBatchText2 As String, ByRef sBatchText3 As String,
            ByRef sBatchText4 As String, ByRef sBatchText5 As String, ByRef sBatchText6 As String,
            ByRef sBatchText7 As String, ByRef sBatchText8 As String, ByRef sBatchCMMTusername1 As String,
            ByRef sBatchCMMTTime1 As String, ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String,
            ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String) As List(Of cls_ListBatchData)
10:     Dim sbError As New StringBuilder
        ' Comment rows come first, then text rows. The list is empty when the batch flag is 0 or
        ' when an error occurs before the first row, and it holds the rows added so far when an
        ' error occurs later.
        Dim LLstLot As New List(Of cls_ListBatchData)
        ' A new object is created for every row, so each list entry keeps its own values.
        Dim LLstLotData As cls_ListBatchData
        ' dtTime holds the converted time of the current comment. The list row gets its short date
        ' and long time, and the numbered outputs get its full ToString text.
        Dim dtTime As Date
        Dim lHandleLocal As Integer
        ' sUser and sText hold the converted texts of the current row, so the list entry and the
        ' numbered outputs receive identical values.
        Dim sUser As String
        Dim sText As String
        Dim i As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetBatchInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' An opened handle is closed only if the whole Try block completes, the same as in
                ' the other readers.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If

70:         startUser.Value = ""
80:         stopUser.Value = ""
90:         DllFX1KGetBatchInfo(lHandleLocal, startAction, stopAction, startUser.Value, stopUser.Value, batchValidFlag)
100:        sBatchStartUser = fkt_RecorderText(startUser.Value)
110:        sBatchStopUser = fkt_RecorderText(stopUser.Value)
120:        sBatchstartAction = fkt_FX1KActionText(startAction, "[USER]")
130:        sBatchstopAction = fkt_FX1KActionText(stopAction, "[AUTO]")

140:        batchName.Value = ""
150:        DllFX1KGetBatchNames(lHandleLocal, batchName.Value, lotNo, lotNoDigit)
160:        lBatchFlag = batchValidFlag
170:        sBatchName = fkt_RecorderText(batchName.Value)
180:        lBatchNo = lotNo

190:        If batchValidFlag <> 0 Then
200:            For i = 0 To 2
210:                userName.Value = ""
220:                comment.Value = ""
230:                DllFX1KGetBatchComment(lHandleLocal, i, CmtTime, Cmtmsec, userName.Value, comment.Value)
240:                DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(CmtTime, Cmtmsec, dtTime, sTimeDate, sTimeTime, "")
250:                sUser = fkt_RecorderText(userName.Value)
260:                sText = fkt_RecorderText(comment.Value)
270:                LLstLotData = New cls_ListBatchData
280:                LLstLotData.sBatchCommentDate = dtTime.ToShortDateString
290:                LLstLotData.sBatchCommentTime = dtTime.ToLongTimeString
300:                LLstLotData.lBatchLotNo = lotNo
310:                LLstLotData.lBatchLotNoDigit = lotNoDigit
320:                LLstLotData.sBatchName = sBatchName
330:                LLstLotData.lBatchCommentNo = i + 1
340:                LLstLotData.sbatchCoomentUser = sUser
350:                LLstLotData.lBatchCommentTimeInSec = CmtTime
360:                LLstLotData.lBatchCommentTimeInMSec = Cmtmsec
370:                LLstLotData.sBatchComment = sText
380:                LLstLot.Add(LLstLotData)
390:                Select Case i
                        ' The three cases match the three comment slots. Date.ToString gives the
                        ' current culture's general date and long time, whereas the list row keeps
                        ' date and time apart.
                        Case 0
                            sBatchComment1 = sText
                            sBatchCMMTusername1 = sUser
                            sBatchCMMTTime1 = dtTime.ToString
                        Case 1
                            sBatchComment2 = sText
                            sBatchCMMTusername2 = sUser
                            sBatchCMMTTime2 = dtTime.ToString
                        Case 2
                            sBatchComment3 = sText
                            sBatchCMMTusername3 = sUser
                            sBatchCMMTTime3 = dtTime.ToString
                    End Select
                Next i

400:            For i = 0 To DllFX1KGetBatchDescriptionNum(lHandleLocal) - 1
410:                title.Value = ""
420:                batchText.Value = ""
430:                DllFX1KGetBatchDescription(lHandleLocal, i, title.Value, batchText.Value)
440:                sText = fkt_RecorderText(batchText.Value)
450:                LLstLotData = New cls_ListBatchData
460:                LLstLotData.lBatchLotNo = lotNo
470:                LLstLotData.lBatchLotNoDigit = lotNoDigit
480:                LLstLotData.sBatchName = sBatchName
490:                LLstLotData.lBatchTextNo = i + 1
500:                LLstLotData.sbatchText = sText
510:                LLstLotData.sBatchTextTitel = fkt_RecorderText(title.Value)
520:                LLstLot.Add(LLstLotData)
530:                Select Case i
                        ' Only the first eight texts reach sBatchText1 to sBatchText8, and later
                        ' texts appear only in the list. Outputs for texts the file lacks keep
                        ' what the caller passed.
                        Case 0
                            sBatchText1 = sText
                        Case 1
                            sBatchText2 = sText
                        Case 2
                            sBatchText3 = sText
                        Case 3
                            sBatchText4 = sText
                        Case 4
                            sBatchText5 = sText
                        Case 5
                            sBatchText6 = sText
                        Case 6
                            sBatchText7 = sText
                        Case 7
                            sBatchText8 = sText
                    End Select
                Next i
            End If

540:        If lhandle = 0 Then
                ' When the batch flag is 0, this close directly follows the batch name read.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
550:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
560:        sbError.Append(ex.ToString()).AppendLine()
570:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        ' The list is returned in every case, including after a logged error.
        Return LLstLot
    End Function

    ''' <summary>
    ''' Reads the settings of channel chIndex (0-based). iChannelNo is the number in the channel's
    ''' name. iCC1Set is there for the callers' trailing argument; FX1000 files have no calibration
    ''' set, so it stays as passed.
    ''' </summary>
    Friend Sub FX1KGetChDataInfo(ByVal lhandle As Long,
            ByVal sFileName As String, ByVal chIndex As Integer, ByRef iChannelNo As Short,
            ByRef sChannelName As String, ByRef sChannelTag As String, ByRef sChannelUnit As String,
            ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer,
            ByRef dChannelMin As Double, ByRef dChannelMax As Double, ByRef lChannelyAxis As Integer,
            ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, ByRef lChannellogMax As Integer,
            ByRef lChannelDataType As Integer, Optional ByRef iCC1Set As Integer = 0)
10:     Dim sbError As New StringBuilder
        ' lHandleLocal is the caller's handle narrowed to Integer, or the handle opened below when
        ' lhandle is 0.
        Dim lHandleLocal As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetChDataInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' chIndex goes to the library unchanged, so it must be a valid 0-based channel
                ' index for this file.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If
70:         chname.Value = ""
80:         tag.Value = ""
90:         chUnit.Value = ""
100:        DllFX1KGetChannelInfo(lHandleLocal, chIndex, chType, dataType, chname.Value, tag.Value, chUnit.Value,
                decPnt, min, max, chColor, yAxis, linScl, logMin, logMax)
110:        sChannelName = fkt_RecorderText(chname.Value)
120:        iChannelNo = CShort(Val(DllDXFileAccess.fkt_StrFilter(sChannelName, "0123456789", True)))
130:        sChannelTag = fkt_RecorderText(tag.Value)
140:        sChannelUnit = fkt_RecorderText(chUnit.Value)
150:        lChannelType = chType
160:        lChannelDataType = dataType
170:        lChannelDecPoint = decPnt
180:        dChannelMin = min
190:        dChannelMax = max
200:        lChannelColor = chColor
210:        lChannelyAxis = yAxis
220:        lChannellinScl = linScl
230:        lChannellogMin = logMin
240:        lChannellogMax = logMax
250:        If lhandle = 0 Then
                ' An opened file is closed only after every output has been assigned.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
260:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
270:        sbError.Append(ex.ToString()).AppendLine()
280:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' One row per channel with what FX1KGetMeasData needs: channel number (as in sChIndex), name,
    ''' unit, decimal places, data type and linear-scale flag. An unreadable file gives no rows.
    ''' </summary>
    Friend Function FX1KGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
10:     Dim sbError As New StringBuilder
        ' With an upper bound of -1, the first dimension has zero rows, which is what an
        ' unreadable file returns. The second dimension always has columns 0 to 5.
        Dim sElements(-1, 5) As String
        Dim lHandleLocal As Integer
        ' i runs over the rows, and row i is read from library channel i. The rows count measured
        ' plus math plus external channels, with a negative external count taken as 0, so 10, 4
        ' and -1 give rows 0 to 13.
        Dim i As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetFileElements").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' tag is passed to the channel read below without being reset, and its contents
                ' are not used here.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If
70:         DllFX1KGetChannelNumInfo(lHandleLocal, totalNum, measChNum, mathChNum, extChNum)
80:         ReDim sElements(measChNum + mathChNum + IIf(extChNum >= 0, extChNum, 0) - 1, 5)
90:         For i = 0 To sElements.GetUpperBound(0)
100:            chname.Value = ""
110:            chUnit.Value = ""
120:            DllFX1KGetChannelInfo(lHandleLocal, i, chType, dataType, chname.Value, tag.Value, chUnit.Value,
                decPnt, min, max, chColor, yAxis, linScl, logMin, logMax)
130:            sElements(i, 1) = fkt_RecorderText(chname.Value)
140:            sElements(i, 0) = CStr(Val(DllDXFileAccess.fkt_StrFilter(sElements(i, 1), "0123456789", True)))
150:            sElements(i, 2) = fkt_RecorderText(chUnit.Value)
160:            sElements(i, 3) = CStr(decPnt)
170:            sElements(i, 4) = CStr(dataType)
180:            sElements(i, 5) = CStr(linScl)
            Next i
190:        If lhandle = 0 Then
                ' The close sits after the row loop, so an error within a row skips it and returns
                ' the rows sized so far, partly filled.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
200:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
210:        sbError.Append(ex.ToString()).AppendLine()
220:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        ' The result is returned as Array, and callers index it as a two-dimensional String array
        ' with channels as rows and the six columns.
        Return sElements
    End Function

    ''' <summary>
    ''' The header info of FX1KGetInfo as label/value pairs (String(n, 1), the label is the output's
    ''' name without its type prefix). A ListBox, when given, gets a "label: value" line per pair.
    ''' </summary>
    Friend Function fkt_ReadFX1KFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Dim sbError As New StringBuilder
        ' The labels follow the order of FX1KGetInfo's outputs after sFileName, from lCRCStatus to
        ' sEndTimeEasy, 36 in all. v(k) sits in the k-th output position, so a label and its
        ' argument must be added or removed together.
        Dim sLabels() As String = {"CRCStatus", "FileType", "DeviceType", "SerialNo", "FileMessage", "MeasChannelCount",
                "MathChannelCount", "ExtChannelCount", "ValidDataCount", "StartTime", "EndTime", "SampleRate",
                "TimeCorrect", "TriggerDateTime", "TriggerDate", "TriggerTime", "TriggerNo", "UserInfo",
                "StartUser", "StopUser", "StartedBy", "StoppedBy", "StartingCond", "DividingCond",
                "GroupNum", "ChInGrpNum", "GroupName", "AlarmNum", "EventNum", "BlockNum", "AlarmON",
                "AlarmLevels", "StartDate", "StartTimeMsec", "StartTimeEasy", "EndTimeEasy"}
        ' sInfo starts with one row per label, all Nothing, which is what the caller gets back
        ' when FX1KGetInfo or the pairing fails.
        Dim sInfo(sLabels.Length - 1, 1) As String
        ' Each output lands in the element of its position; the ByRef conversions copy it back.
        Dim v(sLabels.Length - 1) As Object

10:     sbError.Append("DllFX1KFileAccess.fkt_ReadFX1KFileInfo").AppendLine()
20:     sbError.Append(sFileName).AppendLine()
30:     Try
40:         FX1KGetInfo(0, sFileName, v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10), v(11), v(12),
                v(13), v(14), v(15), v(16), v(17), v(18), v(19), v(20), v(21), v(22), v(23), v(24), v(25), v(26),
                v(27), v(28), v(29), v(30), v(31), v(32), v(33), v(34), v(35))
50:         sInfo = fkt_FileInfoPairs(sLabels, v, obj_lstview)
        Catch ex As Exception
100:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
110:        sbError.Append(ex.ToString()).AppendLine()
120:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        ' The ListBox, if given, receives its lines inside fkt_FileInfoPairs, so after an error it
        ' may hold none.
        Return sInfo
    End Function

    ''' <summary>
    ''' Lists the valid groups with each group's channel count and its channel numbers
    ''' ("1,2,3,"). An invalid group leaves its slot of the arrays empty.
    ''' </summary>
    Friend Sub FX1KGetGroupInfo(ByVal lhandle As Long,
            ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer,
            ByRef arGroupChannel() As String)
10:     Dim sbError As New StringBuilder
        Dim lHandleLocal As Integer
        Dim i As Integer
        ' j walks the members of one group. The three arrays grow to index i only when group i is
        ' valid, so their length follows the last valid group, and slots of skipped groups before
        ' it stay Nothing or 0. Each member with chIdx 0 or above appends its number and a comma
        ' to an initially empty text, giving e.g. "1,2,3,".
        Dim j As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetGroupInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' Passing lhandle 0 opens the file here; the close at the end runs only if all
                ' groups were read without error.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If
70:         DllFX1KGetGroupNumInfo(lHandleLocal, groupNum, chNumPerGroup)
80:         For i = 0 To groupNum - 1
90:             grpName.Value = ""
100:            DllFX1KGetGroupInfo(lHandleLocal, i, grpName.Value, channelNumInGroup, groupNo, groupValidFlag)
110:            If groupValidFlag <> 0 Then
120:                ReDim Preserve arGroupName(i)
130:                ReDim Preserve arGroupChannelCount(i)
140:                ReDim Preserve arGroupChannel(i)
150:                arGroupName(i) = fkt_RecorderText(grpName.Value)
160:                arGroupChannelCount(i) = channelNumInGroup
170:                For j = 0 To channelNumInGroup - 1
180:                    DllFX1KGetGroupChInfo(lHandleLocal, i, j, chIdx, show, min, max, minPos, maxPos,
                tripASw, tripBSw, tripA, tripB, chColor, yaxisShow, yAxis)
190:                    If chIdx >= 0 Then
200:                        chname.Value = ""
210:                        DllFX1KGetChannelInfo(lHandleLocal, chIdx, chType, dataType, chname.Value, tag.Value, chUnit.Value,
                decPnt, min, max, chColor, yAxis, linScl, logMin, logMax)
220:                        arGroupChannel(i) = arGroupChannel(i) & CStr(Val(DllDXFileAccess.fkt_StrFilter(chname.Value, "0123456789", True))) & ","
                        End If
                    Next j
                End If
            Next i
230:        If lhandle = 0 Then
                ' With no valid group, the arrays are never re-dimensioned and keep whatever the
                ' caller passed in.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
240:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
250:        sbError.Append(ex.ToString()).AppendLine()
260:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' The text of an alarm type, long (e.g. "Absolute value High") and short ("H"); an unknown
    ''' type gives two empty texts.
    ''' </summary>
    Private Sub sub_FX1KAlarmTypeText(ByVal iType As Integer, ByRef sType As String, ByRef sTypeShort As String)
        ' Codes 0 to 8 are known. FX1KGetAlarmInfoEx later replaces the short text of code 0 with
        ' "O", while FX1KGetAlarmInfo keeps "OFF".
        Select Case iType
            Case 0
                sType = "OFF" : sTypeShort = "OFF"
            Case 1
                sType = "Absolute value High" : sTypeShort = "H"
            Case 2
                sType = "Absolute value Low" : sTypeShort = "L"
            Case 3
                sType = "Difference High" : sTypeShort = "dH"
            Case 4
                sType = "Difference Low" : sTypeShort = "dL"
            Case 5
                sType = "Rate of change High" : sTypeShort = "rH"
            Case 6
                sType = "Rate of change Low" : sTypeShort = "rL"
            Case 7
                sType = "Delay High" : sTypeShort = "tH"
            Case 8
                sType = "Delay Low" : sTypeShort = "tL"
            Case Else
                sType = "" : sTypeShort = ""
        End Select
    End Sub

    ''' <summary>
    ''' The alarm level of the library's level bit: 1, 2, 4 and 8 give levels 1 to 4, and 16 gives
    ''' the marker 1234 (as GX); any other value gives 0.
    ''' </summary>
    Private Function fkt_FX1KAlarmLevel(ByVal iLevel As Integer) As Integer
        ' The input is compared as a single bit, so combinations are not decoded: 3, which is bits
        ' 1 and 2, and 12, which is bits 4 and 8, both give 0.
        Select Case iLevel
            Case 1
                Return 1
            Case 2
                Return 2
            Case 4
                Return 3
            Case 8
                Return 4
            Case 16
                Return 1234
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' The text of an alarm action: 1 "ON", 2 "OFF", 3 "ACK", else "UNKNOWN".
    ''' </summary>
    Private Function fkt_FX1KAlarmActionText(ByVal iAction As Integer) As String
        ' The same mapping serves FX1KGetAlarmInfo and FX1KGetAlarmInfoEx, and a code such as 0 or
        ' 4 reads "UNKNOWN".
        Select Case iAction
            Case 1
                Return "ON"
            Case 2
                Return "OFF"
            Case 3
                Return "ACK"
            Case Else
                Return "UNKNOWN"
        End Select
    End Function

    ''' <summary>
    ''' The text of a message's entry action: 0 and 1 "Key entry", 2 "Remote entry", 3
    ''' "Communication entry", 4 "Event entry", else "unknown".
    ''' </summary>
    Private Function fkt_FX1KEntryText(ByVal iAction As Integer) As String
        ' Codes 0 and 1 share one text, so only the numeric lEventUserInfo output tells them
        ' apart.
        Select Case iAction
            Case 0, 1
                Return "Key entry"
            Case 2
                Return "Remote entry"
            Case 3
                Return "Communication entry"
            Case 4
                Return "Event entry"
            Case Else
                Return "unknown"
        End Select
    End Function

    ''' <summary>
    ''' Reads alarm record alarmNo (0-based). The channel number is the 0-based channel index plus
    ''' one; the start time carries its milliseconds.
    ''' </summary>
    Friend Sub FX1KGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String,
            ByVal alarmNo As Integer, ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer,
            ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String,
            ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer,
            ByRef sAlarmAction As String)
10:     Dim sbError As New StringBuilder
        ' dtTime receives the converted alarm time; only the date and the time text with
        ' milliseconds leave the method.
        Dim dtTime As Date
        Dim lHandleLocal As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetAlarmInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' alarmNo is passed to the library unchanged and must lie between 0 and the alarm
                ' count minus 1 from DllFX1KGetSampleDataInfo.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If
70:         DllFX1KGetAlarmEventData(lHandleLocal, alarmNo, chIdx, scanDataNo, alarmTime, alarmmsec, Level, alarmType, alarmaction)
80:         If lhandle = 0 Then
                ' The file is closed right after the one record is read. Everything below works
                ' only on the module fields just filled, so an error there leaves no handle open.
                DllFX1KCloseFile(lHandleLocal)
            End If
90:         lAlarmChannelNo = chIdx + 1
100:        lAlarmLevel = fkt_FX1KAlarmLevel(Level)
110:        lAlarmStartNo = scanDataNo
120:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(alarmTime, alarmmsec, dtTime, sAlarmStartDate, sTimeTime, sAlarmStartTime)
130:        sub_FX1KAlarmTypeText(alarmType, sAlarmType, sAlarmTypeShort)
140:        sAlarmAction = fkt_FX1KAlarmActionText(alarmaction)
        Catch ex As Exception
150:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
160:        sbError.Append(ex.ToString()).AppendLine()
170:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' All alarm records of the file. The channel number is the number in the channel's name. With
    ''' bDemoVersion (the default) the records whose index ends in 0 or 5 are masked with "DEMO".
    ''' Start and end of a record are the same moment.
    ''' </summary>
    Friend Function FX1KGetAlarmInfoEx(ByVal lhandle As Long,
            ByVal sFileName As String,
            Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
10:     Dim sbError As New StringBuilder
        ' retList receives one entry per record in library order, from index 0 up.
        Dim retList As New List(Of cls_ListAlarmValues)
        ' A new object is created for each record, so masking one record does not touch the
        ' others.
        Dim aActualAlarm As cls_ListAlarmValues
        Dim dtTime As Date
        ' An opened handle is closed after the loop, and only when every record was read without
        ' error.
        Dim lHandleLocal As Integer
        Dim ia As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetAlarmInfoEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' The sample info is read here only for alarmEventNum, which bounds the loop; the
                ' other outputs of that call are not used in this method.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If
70:         DllFX1KGetSampleDataInfo(lHandleLocal, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
80:         For ia = 0 To alarmEventNum - 1
90:             aActualAlarm = New cls_ListAlarmValues
100:            DllFX1KGetAlarmEventData(lHandleLocal, ia, chIdx, scanDataNo, alarmTime, alarmmsec, Level, alarmType, alarmaction)
110:            chname.Value = ""
120:            DllFX1KGetChannelInfo(lHandleLocal, chIdx, chType, dataType, chname.Value, tag.Value, chUnit.Value,
                decPnt, min, max, chColor, yAxis, linScl, logMin, logMax)
130:            aActualAlarm.sAlarmChannelName = fkt_RecorderText(chname.Value)
140:            aActualAlarm.lAlarmChannelNo = CInt(Val(DllDXFileAccess.fkt_StrFilter(aActualAlarm.sAlarmChannelName, "0123456789", True)))
150:            aActualAlarm.lAlarmLevel = fkt_FX1KAlarmLevel(Level)
160:            aActualAlarm.lAlarmStartNo = scanDataNo
170:            aActualAlarm.lAlarmStartTimeInSec = DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(alarmTime, alarmmsec, dtTime,
                aActualAlarm.sAlarmStartDate, aActualAlarm.sAlarmStartTime, aActualAlarm.sAlarmStartTimeWithMsec)
180:            aActualAlarm.lAlarmEndTimeInSec = DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(alarmTime, alarmmsec, dtTime,
                aActualAlarm.sAlarmEndDate, aActualAlarm.sAlarmEndTime, aActualAlarm.sAlarmEndTimeWithMsec)
190:            sub_FX1KAlarmTypeText(alarmType, aActualAlarm.sAlarmType, aActualAlarm.sAlarmTypeShort)
200:            If alarmType = 0 Then aActualAlarm.sAlarmTypeShort = "O"
210:            aActualAlarm.sAlarmAction = fkt_FX1KAlarmActionText(alarmaction)
220:            If bDemoVersion And (ia Mod 5 = 0) Then
                    ' With ia Mod 5 = 0, records 0, 5, 10 and so on are masked, so 12 records give
                    ' 3 masked rows. Only texts are replaced: lAlarmChannelNo, lAlarmLevel,
                    ' lAlarmStartNo, both time-in-seconds fields and the two texts with
                    ' milliseconds keep their real values.
                    aActualAlarm.sAlarmAction = "DEMO"
                    aActualAlarm.sAlarmChannelName = "DEMO"
                    aActualAlarm.sAlarmEndDate = "DEMO"
                    aActualAlarm.sAlarmEndTime = "DEMO"
                    aActualAlarm.sAlarmStartDate = "DEMO"
                    aActualAlarm.sAlarmStartTime = "DEMO"
                    aActualAlarm.sAlarmType = "DEMO"
                    aActualAlarm.sAlarmTypeShort = "DEMO"
                End If
230:            retList.Add(aActualAlarm)
            Next ia
240:        If lhandle = 0 Then
                ' With lhandle 0 the file is opened and closed within this call; a caller's handle
                ' stays open.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
250:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
260:        sbError.Append(ex.ToString()).AppendLine()
270:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        ' Records read before an error are still returned, and the list is empty when the file has
        ' no alarms.
        Return retList
    End Function

    ''' <summary>
    ''' Reads message EventNo (0-based). sEventTime and sEventActTime hold date and time together;
    ''' the entry action goes to sEventDataType and sEventActDataType.
    ''' </summary>
    Friend Sub FX1KGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String,
            ByVal EventNo As Integer, ByRef lEventScanNo As Integer,
            ByRef sEventDate As String, ByRef sEventTime As String, ByRef sEventDataType As String,
            ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer,
            ByRef sEventStr As String, ByRef sEventUser As String,
            ByRef sEventActDate As String, ByRef sEventActTime As String, ByRef sEventActDataType As String)
10:     Dim sbError As New StringBuilder
        ' dtTime receives the message time and then the action time. For each, sTimeTime carries
        ' the time text that is joined after the date, giving sEventTime and sEventActTime as
        ' "date time".
        Dim dtTime As Date
        Dim lHandleLocal As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetEventInfo").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         msgStr.Value = ""
60:         userName.Value = ""
70:         lHandleLocal = CInt(lhandle)
80:         If lhandle = 0 Then
                ' The message number is returned 1-based: a msgNo of 0 from the library becomes
                ' lEventMessageNo 1. Both data-type outputs get the same entry text.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If
90:         DllFX1KGetMessage(lHandleLocal, EventNo, dataIdx, userName.Value, msgNo, msgStr.Value, action, writeGroup, msgTime, msgmsec, actTime, actmsec)
100:        lEventScanNo = dataIdx
110:        lEventMessageNo = msgNo + 1
120:        sEventStr = fkt_RecorderText(msgStr.Value)
130:        sEventUser = fkt_RecorderText(userName.Value)
140:        lEventUserInfo = action
150:        sEventDataType = fkt_FX1KEntryText(action)
160:        sEventActDataType = sEventDataType
170:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, dtTime, sEventDate, sTimeTime, "")
180:        sEventTime = sEventDate & " " & sTimeTime
190:        DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(actTime, actmsec, dtTime, sEventActDate, sTimeTime, "")
200:        sEventActTime = sEventActDate & " " & sTimeTime
210:        If lhandle = 0 Then
                ' The close follows both time conversions, so an error in either leaves an opened
                ' handle open.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
220:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
230:        sbError.Append(ex.ToString()).AppendLine()
240:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' All messages of the file, each in the single group 0 "ALL"; lTimeInSec and lTimeInMSec are
    ''' the seconds and milliseconds of the message time. bDemoVersion is not used: messages are
    ''' never masked.
    ''' </summary>
    Friend Function FX1KGetEventInfoEx(ByVal lhandle As Long,
            ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
10:     Dim sbError As New StringBuilder
        Dim retList As New List(Of cls_ListEvents)
        Dim aActualEvent As cls_ListEvents
        ' The action time is converted into the action date and the third text, which the alarm
        ' readers name the time with milliseconds. sEventActTime here therefore has a different
        ' form from FX1KGetEventInfo's date-plus-time text, and sEventDataType is not set.
        Dim dtTime As Date
        Dim lHandleLocal As Integer
        ' ia is both the 0-based read index and the entry's EventNo.
        Dim ia As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetEventInfoEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' Both text buffers are reset inside the loop before each message, so a short text
                ' does not keep the tail of the previous one.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If
70:         DllFX1KGetMessageNum(lHandleLocal, messageNum)
80:         For ia = 0 To messageNum - 1
90:             msgStr.Value = ""
100:            userName.Value = ""
110:            aActualEvent = New cls_ListEvents
120:            DllFX1KGetMessage(lHandleLocal, ia, dataIdx, userName.Value, msgNo, msgStr.Value, action, writeGroup, msgTime, msgmsec, actTime, actmsec)
130:            aActualEvent.EventNo = ia
140:            aActualEvent.lEventScanNo = dataIdx
150:            aActualEvent.lEventMessageNo = msgNo + 1
160:            aActualEvent.sEventStr = fkt_RecorderText(msgStr.Value)
170:            aActualEvent.sEventUser = fkt_RecorderText(userName.Value)
180:            aActualEvent.lEventUserInfo = action
190:            aActualEvent.sEventActDataType = fkt_FX1KEntryText(action)
200:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(msgTime, msgmsec, dtTime, aActualEvent.sEventDate,
                aActualEvent.sEventTime, aActualEvent.sEventTimeWithMsec)
210:            aActualEvent.lTimeInSec = msgTime
220:            aActualEvent.lTimeInMSec = msgmsec
230:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(actTime, actmsec, dtTime, aActualEvent.sEventActDate,
                sTimeTime, aActualEvent.sEventActTime)
240:            aActualEvent.lEventGroupID = 0
250:            aActualEvent.sEventGroupName = "ALL"
260:            retList.Add(aActualEvent)
            Next ia
270:        If lhandle = 0 Then
                ' Messages read before an error are still returned, and with no messages the list
                ' is empty.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
280:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
290:        sbError.Append(ex.ToString()).AppendLine()
300:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        Return retList
    End Function

    ''' <summary>
    ''' Reads measured data into the caller's arrays. Columns z = 1 to UBound(sChIndex) - 1 hold
    ''' library channels z - 1; row 0 gets the channel number sChIndex(z) and rows 1 to iValidNum
    ''' the samples, scaled by iDecPoint(z) (raw 1234 with 2 places gives 12.34). A linear-scale flag
    ''' of 4 or 5 marks log data stored as log10 in thousandths (2000 is 100). Event files have no
    ''' max series. The times (index 0 to iValidNum - 1) are those of the first channel's samples.
    ''' </summary>
    Friend Sub FX1KGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer, Optional ByRef bEventFile As Boolean = False)
10:     Dim sbError As New StringBuilder
        Dim dtTime As Date
        ' data, intData and ChAlarmData are sized 0 to iValidNum before the reads, one more than
        ' the samples requested, and the library fills them from index 0.
        Dim data() As Short
        Dim ChAlarmData() As Byte
        ' dTarget refers to the caller's dDatamin or dDatamax array itself, because arrays are
        ' reference types, so writing into dTarget writes into that array.
        Dim dTarget(,) As Double
        Dim dValue As Double
        Dim lHandleLocal As Integer
        ' z counts columns from 1, and column z reads library channel z - 1; for example, column 3
        ' holds channel index 2. The last index of sChIndex is not read as a column.
        Dim z As Integer
        ' w is the sample index, and sample w lands in row w + 1 because row 0 holds the channel
        ' number.
        Dim w As Integer
        ' minmax 0 reads the min series and 1 the max series. An event file stops at 0, so its
        ' dDatamax is not written.
        Dim minmax As Integer
        ' Each data call returns in these the time of its first sample. The timing loop therefore
        ' reads one sample at a time from channel 0 to get each sample's own time.
        Dim firstDataTime As Integer
        Dim firstDatamsec As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetMeasData").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         ReDim data(iValidNum)
60:         ReDim intData(iValidNum)
70:         ReDim ChAlarmData(iValidNum)
80:         lHandleLocal = CInt(lhandle)
90:         If lhandle = 0 Then
                ' The time loop always reads library channel 0, whichever columns were filled.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If

100:        For z = 1 To UBound(sChIndex) - 1
110:            For minmax = 0 To IIf(bEventFile, 0, 1)
                    ' The min series goes to dDatamin, the max series to dDatamax.
120:                dTarget = IIf(minmax = 0, dDatamin, dDatamax)
130:                If lChannelDataType(z) = 0 Then
140:                    DllFX1KGetShortData(lHandleLocal, z - 1, 0, minmax, iValidNum, data(0), firstDataTime, firstDatamsec)
                    Else
150:                    DllFX1KGetLongData(lHandleLocal, z - 1, 0, minmax, iValidNum, intData(0), firstDataTime, firstDatamsec)
                    End If
160:                For w = 0 To iValidNum - 1
170:                    dValue = IIf(lChannelDataType(z) = 0, data(w), intData(w))
180:                    If lChannelDataType(z) = 0 And (lArrayLinearScaleFlag(z) = 4 Or lArrayLinearScaleFlag(z) = 5) Then
                            ' For example, a raw 1500 gives 10^1.5, about 31.62, and with 1
                            ' decimal place the division below makes it about 3.162. Long data
                            ' skips this step.
                            dValue = 10 ^ (dValue / 1000)
                        End If
190:                    dTarget(w + 1, z) = dValue / 10 ^ iDecPoint(z)
                    Next w
200:                dTarget(0, z) = Val(sChIndex(z))
                Next minmax
210:            DllFX1KGetAlarmData(lHandleLocal, z - 1, 0, iValidNum, ChAlarmData(0))
220:            For w = 0 To iValidNum - 1
230:                sDataAlarmStatus(w + 1, z) = ChAlarmData(w)
                Next w
            Next z

240:        For w = 0 To iValidNum - 1
250:            DllFX1KGetShortData(lHandleLocal, 0, w, 0, 1, data(0), firstDataTime, firstDatamsec)
260:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(firstDataTime, firstDatamsec, dtTime, sDate(w), sTimeEasy(w), sTimeMsec(w))
270:            sTime(w) = sDate(w) & " " & sTimeEasy(w)
            Next w

280:        If lhandle = 0 Then
                ' The close runs only when all columns and times were read without error.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
290:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
300:        sbError.Append(ex.ToString()).AppendLine()
310:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub

    ''' <summary>
    ''' Measured values as a list, channel by channel, each channel adding one entry per sample.
    ''' Without lists every channel is taken; sExcludeChannel (when given) or else sIncludeChannel
    ''' selects channels by the number in their name ("5", not "05"). The sample times come from the
    ''' first selected channel and are handed back in sDate, sTime (time with milliseconds),
    ''' sTimeEasy and sTimeMsec. In a display file ValueMin and ValueMax are the min and max series,
    ''' in an event file both hold the one series. With bDemoVersion (the default) every fifth sample
    ''' from the first is zeroed and its texts read "DEMO".
    ''' </summary>
    Friend Function FX1KGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, ByRef sDate() As String, ByRef sTime() As String,
            ByRef sTimeEasy() As String, ByRef sTimeMsec() As String,
            Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing,
            Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
10:     Dim sbError As New StringBuilder
        Dim clslist As New List(Of cls_ListMeasurementValues)
        Dim actvalueObj As cls_ListMeasurementValues
        ' lvalues stays Nothing when neither list is given, and then every channel is taken.
        Dim lvalues As List(Of String) = Nothing
        Dim MeasDateTime As Date
        Dim lHandleLocal As Integer
        ' bEventFile limits the reads to the min series and copies it into the max row of dValues.
        Dim bEventFile As Boolean
        Dim bTake As Boolean
        ' iChNo is the number in the channel name, compared as text such as "5" with the list
        ' entries.
        Dim iChNo As Integer
        ' iCount is the number of selected channels and also the next free slot in the iCh arrays.
        Dim iCount As Integer = 0
        ' x first runs over library channels 0 to total - 1, because the arrays are one longer
        ' than the channel total: 10 + 4 + 0 channels give iChIdx(14), of length 15, so x goes
        ' from 0 to 13. Later x runs over the selected slots.
        Dim x As Integer
        Dim w As Integer
        Dim minmax As Integer
        Dim firstDataTime As Integer
        Dim firstDatamsec As Integer

20:     sbError.Append("DllFX1KFileAccess.FX1KGetMeasDataEx").AppendLine()
30:     sbError.Append(sFileName).AppendLine()
40:     Try
50:         lHandleLocal = CInt(lhandle)
60:         If lhandle = 0 Then
                ' A caller's handle stays open, and a handle opened here is closed only after all
                ' channels were read.
                DllFX1KOpenReadFile(sFileName, lHandleLocal)
            End If
70:         serialNo.Value = ""
80:         DllFX1KGetCnctInfo(lHandleLocal, serialNo.Value, startDataNo, endDataNo, startTime, startmsec, endTime, endmsec,
                fileType, timeChangeCnt, startFactor, endFactor, GUID(0), FileNo)
            ' The last hex digit of the file type is 1 for an event file, which has no max series.
90:         bEventFile = (Right(Hex(fileType), 1) = "1")
100:        DllFX1KGetSampleDataInfo(lHandleLocal, trigIdx, trigTime, trig_msec, interval, dataNum, channelNum, alarmEventNum, alarmLevelNum)
110:        DllFX1KGetChannelNumInfo(lHandleLocal, totalNum, measChNum, mathChNum, extChNum)

            ' Selected channels: index, number, data type, decimal places and linear-scale flag.
120:        Dim iChIdx(measChNum + mathChNum + IIf(extChNum >= 0, extChNum, 0)) As Integer
130:        Dim iChNumber(iChIdx.Length) As Integer
140:        Dim iChTyp(iChIdx.Length) As Integer
150:        Dim iChDec(iChIdx.Length) As Integer
160:        Dim iChLin(iChIdx.Length) As Integer
170:        If Not IsNothing(sExcludeChannel) Then
                ' The exclude list wins when both lists are given, and the include list is then
                ' ignored.
                lvalues = clsConvert.ConvArray2ListObject(sExcludeChannel)
            ElseIf Not IsNothing(sIncludeChannel) Then
                lvalues = clsConvert.ConvArray2ListObject(sIncludeChannel)
            End If
180:        For x = 0 To iChIdx.Length - 2
190:            chname.Value = ""
200:            DllFX1KGetChannelInfo(lHandleLocal, x, chType, dataType, chname.Value, tag.Value, chUnit.Value,
                decPnt, min, max, chColor, yAxis, linScl, logMin, logMax)
210:            iChNo = Val(DllDXFileAccess.fkt_StrFilter(chname.Value, "0123456789", True))
220:            bTake = IsNothing(lvalues) OrElse (lvalues.Contains(iChNo.ToString) = IsNothing(sExcludeChannel))
230:            If bTake Then
                    ' For example, with sExcludeChannel {"3"}, channel 3 gives Contains True while
                    ' IsNothing is False, so the test is False and the channel is dropped. With
                    ' sIncludeChannel {"3"}, the same channel gives True = True and is kept.
                    iChIdx(iCount) = x
                    iChNumber(iCount) = iChNo
                    iChTyp(iCount) = dataType
                    iChDec(iCount) = decPnt
                    iChLin(iCount) = linScl
                    ' The time loop reads from iChIdx(0), the first selected channel, or library
                    ' channel 0 when nothing was selected. It gives sTime the time with
                    ' milliseconds and sTimeMsec only the milliseconds padded to three digits, so
                    ' 7 becomes "007".
                    iCount = iCount + 1
                End If
            Next x

240:        Dim dValues(1, dataNum) As Double
250:        Dim shortData(dataNum) As Short
260:        Dim AlarmData(dataNum) As Byte
270:        Dim lSeconds(dataNum) As Integer
280:        Dim lMSeconds(dataNum) As Integer
290:        Dim sMeasDateTime(dataNum) As String
300:        ReDim intData(dataNum)
310:        ReDim sDate(dataNum)
320:        ReDim sTime(dataNum)
330:        ReDim sTimeEasy(dataNum)
340:        ReDim sTimeMsec(dataNum)

350:        For w = 0 To dataNum - 1
360:            DllFX1KGetShortData(lHandleLocal, iChIdx(0), w, 0, 1, shortData(0), firstDataTime, firstDatamsec)
370:            DLLGXFileAccessFkt.ConvertRecorderTimeInSecToDateTime(firstDataTime, firstDatamsec, MeasDateTime, sDate(w), sTimeEasy(w), sTime(w))
380:            sMeasDateTime(w) = sDate(w) & " " & sTimeEasy(w)
390:            sTimeMsec(w) = firstDatamsec.ToString("000")
400:            lSeconds(w) = firstDataTime
410:            lMSeconds(w) = firstDatamsec
            Next w

420:        For x = 0 To iCount - 1
430:            For minmax = 0 To IIf(bEventFile, 0, 1)
440:                If iChTyp(x) = 0 Then
450:                    DllFX1KGetShortData(lHandleLocal, iChIdx(x), 0, minmax, dataNum, shortData(0), firstDataTime, firstDatamsec)
                    Else
460:                    DllFX1KGetLongData(lHandleLocal, iChIdx(x), 0, minmax, dataNum, intData(0), firstDataTime, firstDatamsec)
                    End If
470:                For w = 0 To dataNum - 1
480:                    dValues(minmax, w) = IIf(iChTyp(x) = 0, shortData(w), intData(w))
490:                    If iChTyp(x) = 0 And (iChLin(x) = 4 Or iChLin(x) = 5) Then
                            ' The log conversion runs before the decimal division, as in
                            ' FX1KGetMeasData, and applies only to short data.
                            dValues(minmax, w) = 10 ^ (dValues(minmax, w) / 1000)
                        End If
500:                    dValues(minmax, w) = dValues(minmax, w) / 10 ^ iChDec(x)
510:                    If bEventFile Then dValues(1, w) = dValues(0, w)
                    Next w
                Next minmax
520:            DllFX1KGetAlarmData(lHandleLocal, iChIdx(x), 0, dataNum, AlarmData(0))

530:            For w = 0 To dataNum - 1
540:                actvalueObj = New cls_ListMeasurementValues
550:                If bDemoVersion And w Mod 5 = 0 Then
                        ' Masking runs inside each channel's loop over the shared sDate, sTime and
                        ' sTimeEasy arrays, rows 0, 5, 10 and so on. lTimeInSec, lTimeInMSec and
                        ' sTimeMsec keep their real values.
                        dValues(0, w) = 0
                        dValues(1, w) = 0
                        sDate(w) = "DEMO"
                        sMeasDateTime(w) = "DEMO"
                        sTime(w) = "DEMO"
                        sTimeEasy(w) = "DEMO"
                        ' The alarm byte is cleared as well, so a masked entry reports status 0
                        ' whatever the file holds.
                        AlarmData(w) = 0
                    End If
560:                actvalueObj.AlarmStatus = AlarmData(w)
570:                actvalueObj.Channel = iChNumber(x)
580:                actvalueObj.ChannelIndex = iChIdx(x)
590:                actvalueObj.ValueMin = dValues(0, w)
600:                actvalueObj.ValueMax = dValues(1, w)
610:                actvalueObj.DecPoint = iChDec(x)
620:                actvalueObj.lTimeInSec = lSeconds(w)
630:                actvalueObj.lTimeInMSec = lMSeconds(w)
640:                actvalueObj.sDate = sDate(w)
650:                actvalueObj.sDateTime = sMeasDateTime(w)
660:                actvalueObj.sTime = sTime(w)
670:                actvalueObj.sTimeEasy = sTimeEasy(w)
680:                actvalueObj.sTimeMsec = sTimeMsec(w)
690:                actvalueObj.MeasurementIndex = w
700:                clslist.Add(actvalueObj)
                Next w
            Next x

710:        If lhandle = 0 Then
                ' Closing happens inside the Try block, after all entries have been added.
                DllFX1KCloseFile(lHandleLocal)
            End If
        Catch ex As Exception
720:        sbError.Append("Error line: " & CStr(Err.Erl)).AppendLine()
730:        sbError.Append(ex.ToString()).AppendLine()
740:        clsLog.Eventlog(sbError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
        ' After an error, the list holds the entries of the channels completed so far, plus any
        ' entries of the channel being read.
        Return clslist
    End Function

End Module
