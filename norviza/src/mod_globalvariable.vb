' Program-wide state shared by all modules: Win32 mutex declarations, licence counters, paths and
' names filled by fkt_ReadVersion, arrays for the read measurement data, switches, translation
' texts, culture separators, channel-count defaults and the shared helper instances, including
' clsLog. Every initializer runs once, when the module is first touched. Values taken from the
' culture or from other globals therefore reflect that moment and are not refreshed later. Fields
' without an initializer start as Nothing, zero or False.
Imports System
Imports System.Globalization

Module mod_globalvariable

#Region "file api"
    ''' <summary>
    ''' Mirrors the Win32 SECURITY_ATTRIBUTES record field by field, so the order of the fields must
    ''' stay as it is for CreateMutex, which receives it by reference.
    ''' </summary>
    Public Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure

    ''' <summary>
    ''' Alias CreateMutexA makes the name cross as an ANSI string. The result is the mutex handle,
    ''' or zero when the call fails. If a mutex with that name already exists, a handle to that
    ''' mutex is returned instead of a new one.
    ''' </summary>
    Public Declare Function CreateMutex Lib "kernel32" Alias "CreateMutexA" (ByRef lpMutexAttributes As SECURITY_ATTRIBUTES, ByVal bInitialOwner As Integer, ByVal lpName As String) As Integer
    ''' <summary>
    ''' Releases a handle such as one returned by CreateMutex; the result is nonzero on success.
    ''' </summary>
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Integer

    Friend gl_lMutexHandle As Long

#End Region

#Region "licence setting"
    Friend gl_bDemoVersion As Boolean = CBool(True) 'führt zu Demoversion

    'modification on 26.04.2012 due to renaming V8 in V7
    Friend gl_sLicenceProgID() As String = New String() {"R"} '6.30.00.06

    'licence infos
    'bei Bit gesetzt (1, 2, 4, 8, 16, 32, 64, ...)
    Friend gl_iMeasurementcountStart As Integer
    Friend gl_iMeasurementcount As Integer

    Friend gl_iMathcountStart As Integer
    Friend gl_iMathcount As Integer

    Friend gl_iExtcountStart As Integer
    Friend gl_iExtcount As Integer

    Friend gl_sLicenceName As String
    Friend gl_sLicenceSerialno As String
    Friend gl_sLicenceSerialnoCry As String
    Friend gl_sLicenceDate As String

    '1 für einfügen Menü
    Friend gl_iLicenceOptionen As Integer

    ''' <summary>
    ''' Declared as Integer, so assigning True stores -1 and False stores 0; test it against zero
    ''' rather than against 1.
    ''' </summary>
    Friend gl_bOptionOnlyPrintNotSave As Integer 'With True, there is no dialog: Save as

#End Region

#Region "gl global variable only for dll-Function"
    ''' <summary>
    ''' Empty until fkt_ReadVersion fills these from the running executable; sub_init calls it
    ''' before anything else.
    ''' </summary>
    Friend gl_sAppExeName As String = ""
    Friend gl_sExeName As String = ""
    Friend gl_sExeVersion As String = ""
    Friend gl_sLocalPCName As String = ""

    Friend gl_sPathApplication As String = ""
    ''' <summary>
    ''' After fkt_ReadVersion this holds the common application data folder plus the program name,
    ''' ending in a backslash. sub_init passes it to clsLog when the log has no path of its own.
    ''' </summary>
    Friend gl_sPathAllUserApplication As String = ""
#End Region

#Region "ev access database but no impossible"
    Friend gl_bAdmin As Boolean
    Friend gl_bChangeSettings As Boolean
#End Region

#Region "global variable for data points"
    'is for all BIN files about equal
    Friend dy_sErrorMessage As String = ""
    Friend dy_sErrorProzedure As String = ""

    'Ende loop above all Messdaten
    Friend dy_messdatetimearray As String()
    Friend dy_messdatearray As String()
    Friend dy_messtimearray As String()
    Friend dy_messtimearrayeasy As String()
    Friend dy_messtimearraymsec As String()

    Friend dy_messdataarrayChannelmin As Double(,)
    Friend dy_messdataarrayChannelmax As Double(,)
    ''' <summary>
    ''' Same String(n, 1) shape as fkt_FileInfoPairs returns: column 0 holds the label and column 1
    ''' the value.
    ''' </summary>
    Friend gl_sFileInfo As String(,)

    Friend dy_ArrayChNo As String() 'with all channel
    Friend dy_dateAlarmStatusarray As String(,)

    Friend dy_ArrayLinearScaleFlag As Integer()
    Friend dy_ArrayChannellogMin As Integer()
    Friend dy_ArrayChannellogMax As Integer()

    Friend dy_ArrayDisplayMin As Double()
    Friend dy_ArrayDisplayMax As Double()
    Friend dy_ArrayDisplayLogMin As Integer()
    Friend dy_ArrayDisplayLogMax As Integer()

    Friend gl_bCommandNoSplash As Boolean
    Friend gl_bCommandConfig As Boolean
    Friend gl_sCommandSourceFile As String
    Friend gl_sCommandSubfolder As String
    Friend gl_sCommandTargetFile As String
    Friend gl_bCommandDebug As Boolean
    Friend gl_bCommandStartsFromService As Boolean
    Friend gl_sCommandProject As String

    Friend gl_sSourcepath As String
    Friend gl_sTargetpath As String
    Friend gl_sTargetpathsourcefile As String
    Friend gl_iBinfilemodus As Integer
    Friend gl_arFormatfile() As String
    'vormals Projekt

    Friend gl_sTargetname As String
    Friend gl_sTargetnamebinfile As String
    Friend gl_sSourceFileExt As String
    Friend gl_iTargetformat As Integer '4.17.00.18
    Friend gl_sTargetFileExtension As String
    Friend gl_sExcelsourcefile As String
    Friend gl_sChannelcsv As String
    Friend gl_sArrayChannelcsv As String() 'for formatfile
    Friend gl_sTimestart As String
    Friend gl_sTimestop As String

#Region "print"
    Friend gl_sPrinter1 As String
    Friend gl_sPrinter2 As String
    Friend gl_sPrintpage As String '2.10.08
#End Region

    'special compiled formel 2.10.08
    Friend gl_sTargetnameAlEv As String
    Friend gl_sExcelsourcefileAlEv As String

    'special for modification compiled formel 2.10.08
    Friend gl_sUserdef1 As String
    Friend gl_sUserdef2 As String
    Friend gl_sUserdef3 As String
    Friend gl_sUserdef4 As String

    Friend gl_sSourcefiledb As String  'access db für Ev/Al 4.13.00.28

#Region "working file format (viewdata)"
    Friend gl_iFileFormatNum As Integer
    Friend gl_sFileExtStr As String
#End Region

    Friend gl_iExcelVersion As Integer 'ExcelVersion4.17.00.09

    Friend gl_sDyTargetFile As String 're-Read in delete file
    Friend gl_sLanguageFile As String 'Variable 4.45.06
#End Region

#Region "ti_ translation"
    ''' <summary>
    ''' All translation texts start empty, so text built from them before they are assigned comes
    ''' out blank.
    ''' </summary>
    Friend ti_R As String = ""
    Friend ti_O As String = ""
    Friend ti_B As String = "" 'Bediener"
    Friend ti_C As String = ""
    Friend ti_C1 As String = ""
    Friend ti_C2 As String = ""
    Friend ti_C3 As String = ""
    Friend ti_L As String = ""
    Friend ti_LL As String = ""
    Friend ti_LLL As String = ""
    Friend ti_LLLL As String = ""
    Friend ti_F As String = ""
    Friend ti_DD As String = ""
    Friend ti_MM As String = ""
    Friend ti_YY As String = ""
    Friend ti_YYYY As String = ""
    Friend ti_HH As String = ""
    Friend ti__mm As String = ""
    Friend ti_SS As String = ""
    Friend ti_S As String = ""
    Friend ti_1 As String = ""
    Friend ti_2 As String = ""
    Friend ti_3 As String = ""
    Friend ti_4 As String = ""
    Friend ti_5 As String = ""
    Friend ti_6 As String = ""
    Friend ti_7 As String = ""
    Friend ti_8 As String = ""
    Friend ti_9 As String = ""
    Friend ti_10 As String = ""
    Friend ti_11 As String = ""
    Friend ti_12 As String = ""
    Friend ti_13 As String = ""
    Friend ti_14 As String = ""
    Friend ti_15 As String = ""
    Friend ti_16 As String = ""
    Friend ti_17 As String = ""
    Friend ti_18 As String = ""
    Friend ti_19 As String = ""
    Friend ti_20 As String = ""
    Friend ti_21 As String = ""
    Friend ti_22 As String = ""
    Friend ti_23 As String = ""
    Friend ti_24 As String = ""
    Friend ti_25 As String = ""
    Friend ti_26 As String = ""
    Friend ti_27 As String = ""
    Friend ti_28 As String = ""
    Friend ti_29 As String = ""
    Friend ti_30 As String = ""
    Friend ti_31 As String = ""
    Friend ti_32 As String = ""
    Friend ti_33 As String = ""
    Friend ti_34 As String = ""
    Friend ti_35 As String = ""
    Friend ti_36 As String = ""

#End Region

#Region "culture setting"
    ''' <summary>
    ''' Both are read once at module start. gl_CultureOriginal keeps that CultureInfo object, so a
    ''' later change of CurrentCulture does not alter it.
    ''' </summary>
    Friend gl_sCultureOriginal As String = CultureInfo.CurrentCulture.ToString
    Friend gl_CultureOriginal As CultureInfo = CultureInfo.CurrentCulture

    'excel *.csv needs Windows-Separator but for ydata csv needs readcultur seperator

    ''' <summary>
    ''' windowssystem separator (first for csv i/o in excel))
    ''' </summary>
    ''' <remarks>read with Globalization Namespace</remarks>
    Friend gl_sSystemListSeparator As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator
    ''' <summary>
    ''' Decimal and group separators are taken here from the currency format, while gl_sDecSeparator
    ''' and gl_sThousSeparator below use the number format; a culture can set these two differently.
    ''' </summary>
    Friend gl_sSystemDecSeparator As String = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
    Friend gl_sSystemThousSeparator As String = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator
    Friend gl_sSystemDateSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
    Friend gl_sSystemTimeSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator

    ''' <summary>
    ''' Numberseparator from language for ydata software
    ''' </summary>
    ''' <remarks>it's read with Globalization Namespace, culture according sLangKennung
    ''' or can be set free in settings form</remarks>
    Friend gl_sListSeparator As String = CultureInfo.CurrentCulture.TextInfo.ListSeparator
    ''' <summary>
    ''' These are read from the same current culture as the system set above, so both sets agree at
    ''' start, apart from the currency/number difference, until one is reassigned. ReplaceDec and
    ''' SetCommaAndFormat read the culture directly, not these fields.
    ''' </summary>
    Friend gl_sDecSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    Friend gl_sThousSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
    Friend gl_sDateSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
    Friend gl_sTimeSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
#End Region

#Region " DataPointEditor"
    Friend gl_sHelpfile As String = ""
    Friend gl_sWebsite As String = "http://www.vendor.example"
    Friend gl_iPopupdelaytime As Integer = 5000
#End Region

#Region "Projekt into datagdb"
    Friend gl_sItemDescription As String = ""
    Friend gl_sDeviceType As String = ""
    ''' <summary>
    ''' Defaults until changed: 48 measurement channels, 160 math channels numbered from 101, 320
    ''' external channels numbered from 201, and no counter channels (start 0, count 0).
    ''' </summary>
    Friend gl_lMeasChannelCount As Integer = 48
    Friend gl_lMathChannelCount As Integer = 160
    Friend gl_lExtChannelCount As Integer = 320
    Friend gl_lMathChannelStart As Integer = 101
    Friend gl_lExtChannelStart As Integer = 201
    Friend gl_lCtrChannelStart As Integer = 0
    Friend gl_lCtrChannelCount As Integer = 0
    Friend gl_sSampleRate As String = ""
    Friend gl_sStartDate As String = ""
    Friend gl_sStartTimeMsec As String = ""
#End Region

    Friend gl_dontcopySourcefile As Boolean = False ' '4.18.00 for test only

#Region "Klassen"
    ''' <summary>
    ''' Created at module start. fkt_ReadVersion uses clsFU to add the trailing backslash to the
    ''' application path.
    ''' </summary>
    Friend clsFU As New cls_FileUtilities
    Friend clsConvert As New cls_convert
#End Region

    Friend gl_sProjectName As String = ""
    Friend gl_bProjectActive As Boolean = True

    Friend gl_bBinfilemodusMOVEnoconversion As Boolean = False '2.02.04
    Friend gl_sFormatfile As String = "*.*" '21.08.2006
    Friend gl_bRunExcelmakro As Boolean = False '"

    Friend gl_bMesurementdata As Boolean = True '"
    Friend gl_btimeselection As Boolean = False '"
    Friend gl_bScaleInfoInclusive As Boolean = False '"inkludiert Format, ChNo, LeftRight, LinearScale ...

    Friend gl_bAlarm As Boolean = False '"
    Friend gl_bEvents As Boolean = False '"
    Friend gl_bAudittrail As Boolean = False '"
    Friend gl_bSignature As Boolean = False '"
    Friend gl_bControlevents As Boolean = False '"
    Friend gl_bControlPV As Boolean = False '"
    Friend gl_bPrinter1 As Boolean = False '"
    Friend gl_bPrinter2 As Boolean = False '"
    Friend gl_bDelreportfile As Boolean = False '"

    'Form
    Friend gl_bPrinterorientationLand As Boolean = False '"
    Friend gl_bExcelsourcefileAlEvSeparate As Boolean = False

    Friend gl_bTimeSettingsChange As Boolean = False 'vorher 1 20.03.06
    Friend gl_bSettingsChange As Boolean = False 'vorher 1  20.03.06

    Friend gl_iStartRow As Integer = 1 'ev. erster Daten kann weiter unten...
    Friend gl_iStartCol As Integer = 1  '"

#Region "ydatagx.dll für newdata verwendet"
    ''' <summary>
    ''' Built once when this module's fields are initialized, from the path and program name held at
    ''' that moment; assignments made later by fkt_ReadVersion do not change it. clsLog below is
    ''' likewise created at that point, so it already exists before sub_init fills in its defaults.
    ''' </summary>
    Friend gl_sIniFile As String = gl_sPathAllUserApplication & gl_sPrgName & ".ini"
    'IMPORTANT clsLog = ydatagx.dll only one variable for each dll-Project
    Public clsLog As New cls_LogEvents
#End Region

End Module
