' Shared helpers for the program. OpenDocument hands a file to the shell or to a given program,
' sub_init runs start-up, and small converters turn text into hex pairs and back or place decimal
' separators in numbers. sub_init must run first: its call to fkt_ReadVersion fills the path and
' name globals that are then copied into clsLog. Each method that can fail collects its name and
' inputs in a StringBuilder and, on an exception, writes them to clsLog instead of rethrowing.
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Globalization

Module mod_function
    Friend gl_sPrgName As String
    Friend gl_sPasswordTmp As String
    Friend gl_sPassword As String
    Friend gl_sServiceName As String = "AdvRptSvc"
    Friend gl_bPasswordLock As String = CBool(False)
    ''' <summary>
    ''' Defaults to Events9All (9); sub_init copies it into clsLog only while the log's own rate is
    ''' still negative, so a rate already set there wins.
    ''' </summary>
    Friend gl_iEventlogRate As Integer = EventPriority.Events9All
    ''' <summary>
    ''' Late-bound instance of the COM class ydatagx.cls_main; it stays Nothing until sub_init
    ''' creates it, and also when that creation fails.
    ''' </summary>
    Public dllydatagx As Object

#Region "open program associat to file"
    '4.17.00.15 neu
    Friend Function OpenDocument(ByVal DocumentFile As String, _
                        Optional ByVal ProgramFile As String = "") As Boolean
        ' With an empty ProgramFile the document itself is started, so the shell opens it with the
        ' program associated to its extension. Otherwise ProgramFile is started with the document
        ' path in double quotes as its argument, so a path with spaces stays one argument. True
        ' means Process.Start returned; any exception is logged and gives False.
        Dim sError As New System.Text.StringBuilder
        sError.Append("mod_function.OpenDocument").AppendLine()
        sError.Append("DocumentFile:" & DocumentFile).AppendLine()
        sError.Append("ProgramFile:" & ProgramFile).AppendLine()

10:     Try
20:         If ProgramFile = vbNullString Then
30:             Process.Start(DocumentFile)
40:
            Else
50:             Dim Info As New ProcessStartInfo
60:             With Info
70:                 If ProgramFile <> vbNullString Then
80:                     .FileName = ProgramFile
90:
                    End If
100:                .Arguments = """" & DocumentFile & """"
110:                .Verb = "open"
120:
                End With
130:            Process.Start(Info)
140:
            End If
150:        Return True

        Catch ex As Exception
            ' Err.Erl gives the last numbered label reached, e.g. 130 when Process.Start failed,
            ' so the log shows which step broke.
            sError.Append("Error line: " & Err.Erl()).AppendLine()
            sError.Append(ex.ToString).AppendLine()
            sError.Append(ex.Message).AppendLine()
            clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
180:        Return False
        End Try
    End Function
#End Region


#Region "initialization"
    ''' <summary>
    ''' If the ProgID is not registered, GetTypeFromProgID returns Nothing and CreateInstance
    ''' throws; the error is logged and the clsLog defaults below are skipped.
    ''' </summary>
    Friend Sub sub_init()
        Dim sError As New System.Text.StringBuilder
        sError.Append("mod_function.sub_init").AppendLine()

        Try
10:         fkt_ReadVersion()

            'Instanzieren der ydatagx.dll (com component)
20:         Dim t As Type = Type.GetTypeFromProgID("ydatagx.cls_main")
30:         dllydatagx = Activator.CreateInstance(t)

            'assign value from ydatagx to norviza
40:         If clsLog.ApplicationName.Length = 0 Then clsLog.ApplicationName = "norviza"
50:         If clsLog.PathAllUserApplication.Length = 0 Then clsLog.PathAllUserApplication = gl_sPathAllUserApplication
60:         If clsLog.EventlogRate < 0 Then clsLog.EventlogRate = gl_iEventlogRate

        Catch ex As Exception
            sError.Append("Error line: " & Err.Erl()).AppendLine()
            sError.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Sub
#End Region

#Region "Version"
    ''' <summary>
    ''' The result is set True before any step and is not changed afterwards, so a step that throws
    ''' shows only in the event log. The all-users path ends in a backslash: folder C:\ProgramData
    ''' and program name Demo give C:\ProgramData\Demo\.
    ''' </summary>
    Function fkt_ReadVersion() As Boolean
        Dim sError As New System.Text.StringBuilder
        sError.Append("mod_function.fkt_ReadVersion").AppendLine()

        Try
10:         fkt_ReadVersion = True
20:         Dim clsThisApp As New cls_ThisApp
30:         Dim clsFileUtil As New cls_FileUtilities

40:         gl_sPathApplication = clsFU.AddBackSlash(clsThisApp.AppPath)
50:         gl_sAppExeName = clsFileUtil.FileOnly(clsThisApp.ExeName, True)
60:         gl_sExeName = clsThisApp.ExeName
70:         gl_sPrgName = clsThisApp.PrgName
80:         gl_sExeVersion = clsThisApp.ExeVersion
90:         gl_sLocalPCName = clsThisApp.LocalPCName
100:        gl_bAdmin = clsFileUtil.isAdministrator

            'ALLUsERPROFILE
            'C:\Documents and Settings\All Users   '' Application Data\...
110:        gl_sPathAllUserApplication = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData)
120:        gl_sPathAllUserApplication = gl_sPathAllUserApplication & "\" & gl_sPrgName & "\"

        Catch ex As Exception
            sError.Append("Error line: " & Err.Erl()).AppendLine()
            sError.Append(ex.ToString).AppendLine()
            clsLog.Eventlog(sError, cls_LogEvents.EventPriority.Events0Main, EventLogEntryType.Error, True)
        End Try
    End Function
#End Region

#Region "File info"
    ''' <summary>
    ''' Label/value pairs as a String(n, 1), each value as trimmed text; with a ListBox each pair is
    ''' also added as a line "label: value". The fkt_Read...FileInfo readers of the families share it.
    ''' </summary>
    Friend Function fkt_FileInfoPairs(ByVal sLabels() As String, ByVal oValues() As Object, ByVal obj_lstview As ListBox) As String(,)
        ' An empty sLabels gives an array with no rows; oValues needs at least as many items.
        ' Appending "" turns a Nothing value into empty text: label "Rate" with value 10 gives the
        ' row ("Rate", "10").
        Dim sInfo(sLabels.Length - 1, 1) As String
        For i As Integer = 0 To sLabels.Length - 1
            sInfo(i, 0) = sLabels(i)
            sInfo(i, 1) = Trim(oValues(i) & "")
            If obj_lstview IsNot Nothing Then obj_lstview.Items.Add(sInfo(i, 0) & ": " & sInfo(i, 1))
        Next
        Return sInfo
    End Function
#End Region

#Region "String-Function"
    '30.08.05
    '4.18.00
    Friend Function fkt_ASCIItoHEX(ByRef strText As String) As String
        ' Two hex digits per character, zero-padded: "A" gives "41" and Chr(9) gives "09", so that
        ' fkt_HEXtoASCII reads them back in pairs.
        Dim sHexWert, uebergabewert As String
        Dim i As Integer
        uebergabewert = ""

        For i = 1 To Len(strText)
            sHexWert = Hex(Asc(Mid(strText, i, 1))).PadLeft(2, "0"c)
            uebergabewert = uebergabewert + sHexWert
        Next i

        Return uebergabewert
    End Function

    '30.08.05
    '4.18.00
    Friend Function fkt_HEXtoASCII(ByVal strText As String) As String
        Dim i As Integer
        Dim uebergabewert As String

        uebergabewert = ""
        For i = 1 To Len(strText) Step 2
            ' The "&H" prefix makes each two-digit pair read as hex, so "4142" gives "AB"; with an
            ' odd length the last digit is read alone.
            uebergabewert = uebergabewert + Chr("&H" & Mid(strText, i, 2))
        Next i

        fkt_HEXtoASCII = uebergabewert
    End Function

    ''' <summary>
    ''' sValue is ByRef, so the caller's string changes too. Both "." and "," become the separator,
    ''' so "1.234,5" turns into "1,234,5" when the separator is ",".
    ''' </summary>
    Friend Function ReplaceDec(ByRef sValue As String, Optional ByVal sDecSeparator As String = "") As String
        If sDecSeparator.Length = 0 Then sDecSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        sValue = sValue.Replace(".", sDecSeparator)
        sValue = sValue.Replace(",", sDecSeparator)
        Return sValue
    End Function

    Friend Function SetCommaAndFormat(ByRef iValue As Integer, ByVal iNachKommastellen As Integer, _
                                        Optional ByVal iVorkommazahlen As Integer = 0) As String

        Dim decTmp As Decimal = CType(iValue / Math.Pow(10, iNachKommastellen), Decimal)

        Dim sTmp As String
        sTmp = String.Format("{0:F" & iNachKommastellen.ToString & "}", decTmp)

        ' Example: iValue 12345 with 2 places gives "123.45". With iVorkommazahlen 4 it splits
        ' into "123" and "45", pads to "0123" and joins with "," whatever the culture; -12345
        ' gives "-0123,45". This branch needs at least one decimal place, since strArray(1) must
        ' exist.
        If iVorkommazahlen > 0 Then
            Dim strArray As String()
            Dim sep As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            strArray = sTmp.Split(sep)
            Dim sTmp2 As String = If(strArray(0).StartsWith("-"), "-", "") & String.Format("{0:D" & iVorkommazahlen.ToString & "}", Math.Abs(System.Convert.ToInt32(strArray(0))))
            sTmp = sTmp2 & "," & strArray(1)
        End If

        Return sTmp
    End Function

    Friend Function AddDecimal(ByVal iValue As Double, ByVal iNachKommastellen As Integer) As Double
        Return iValue / Math.Pow(10, iNachKommastellen)
    End Function
#End Region

    Friend Enum EventPriority As Integer
        Events0Main = 0
        Events1Middle = 1
        Events2OPC = 2
        Events3Redundance = 3
        Events9All = 9
    End Enum

End Module
