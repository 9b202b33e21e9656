#Region "WDFOpen.bas DL850Reader,  ydatagx"
Enum WDFOpenModeKind
    wdfOpenModeNormal = 0           '\\ Normal Open mode ///
    wdfOpenModeDualCapture = 1      '\\ DualCaptureOpen mode ///
End Enum

Structure DL850Channel
    Dim iBlockNo As UShort
    Dim sTraceName As String
    Dim sTraceBlockDataType As String
    Dim dTraceVResolution As Double
    Dim dTraceHResolution As Double
    Dim lBlockSize As Long
    Dim sTraceDate As String
    Dim sTraceTime As String
    Dim sTraceVUnit As String
    Dim sTraceHUnit As String
    Dim dTraceVIllegalData As Double   'double
    Dim dTraceHOffset As Double
    Dim dTraceVOffset As Double
    Dim sLogicBitName0 As String 'Name of status report 7-0
    Dim sLogicBitName1 As String
    Dim sLogicBitName2 As String
    Dim sLogicBitName3 As String
    Dim sLogicBitName4 As String
    Dim sLogicBitName5 As String
    Dim sLogicBitName6 As String
    Dim sLogicBitName7 As String 'Name of status report 0
End Structure

''' <summary>
''' In decimal these are 16, 17 and 20.
''' </summary>
Enum WDFVDataType
    wdfDataTypeUINT16 = &H10        'UINT16 type //
    wdfDataTypeSINT16 = &H11        'SINT16 type //
    wdfDataTypeLOGIC16 = &H14       'LOGIC16 type //
End Enum

''' <summary>
''' Four members share 17 and two share 33. VB allows this, but converting a value back to a name
''' returns only one of them.
''' </summary>
Enum WDFMaxLength
    MAX_WDF_TRACE_NAME = 17
    MAX_WDF_BIT_NAME = 17
    MAX_WDF_V_UNIT = 17
    MAX_WDF_H_UNIT = 17
    MAX_WDF_DATE = 33
    MAX_WDF_TIME = 33
End Enum

''' <summary>
''' Failures are both negative and positive, and WDF_ERR is 1000, so compare results with WDF_OK
''' rather than by sign.
''' </summary>
Enum WDFResultKind
    WDF_OK = 0 '                               \\ Normal End //
    WDF_ERR = 1000 '                           \\ Initial Error Value//

    WDF_ERR_Error = -1 '                       \\ Error //
    WDF_ERR_InvalidHandle = 1 '                \\ Handle Invalid //
    WDF_ERR_InvalidParameter = 2 '             \\ Parameter Invalid //
    WDF_ERR_Open = 100 '                       \\ File Open Error //
    WDF_ERR_Alloc = 101 '                      \\ Memory Allocation Error //
    WDF_ERR_FileAccess = 102 '                 \\ File Access Error //
    WDF_ERR_NotDualCap = 105 '                 \\ Not a DualCapture file //
    WDF_ERR_UnknownVersion = 200 '             \\ Version Invalid //
    WDF_ERR_UnknownFormat = 201 '              \\ Unknown Format //
    WDF_ERR_ParamBoundary = 300 '              \\ Boundary Parameter Error //
    WDF_ERR_DataValue = 901 '                  \\ Incorrect data value //
    WDF_ERR_CantReadDataType = 902

End Enum

Enum WDFAccessParam64Default
    ''' <summary>
    ''' The &amp; suffix makes Long literals; &amp;H20000 is 131072 and still fits the Integer enum.
    ''' </summary>
    WDF_DEFAULT_ACSPRM64_VERSION = &H1& '       \\ Default version ///
    WDF_DEFAULT_ACSPRM64_PPRATE = &H20000& '    \\ Default pp rate ///
    WDF_DEFAULT_ACSPRM64_WAVETYPE = 0&  '       \\ Default Wave Type ///
    WDF_DEFAULT_ACSPRM64_DATATYPE = 0&   '      \\ Default Data Type ///
    WDF_DEFAULT_ACSPRM64_COMPMODE = 0&    '     \\ Default Compression Mode(0:OFF) ///
End Enum

''' <summary>
''' Without a StructLayout attribute, the default sequential layout follows declaration order, so
''' reordering or retyping fields changes it.
''' </summary>
Structure WDFAccessParam64
    Friend version As UInteger
    Friend trace As UInteger
    Friend block As UInteger
    Friend start As Int64
    Friend count As Int64
    Friend ppRate As Int64
    Friend waveType As Integer
    Friend dataType As Integer
    Friend cntOut As Int64
    Friend dst As Object
    Friend box As Integer
    Friend compMode As Integer
    Friend rsv1 As Integer
    Friend rsv2 As Integer
    Friend rsv3 As Integer
    Friend rsv4 As Integer
End Structure

#End Region
