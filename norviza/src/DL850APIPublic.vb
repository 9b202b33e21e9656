' Declares entry points in the native DL850 library for reading waveform data files, and lists
' those entry points' names as string constants. A caller first gets a handle from WdfOpenFileEx
' and then passes it to every query: trace count and names, block count per trace, vertical and
' horizontal scaling, units, date and time, block size and scaled samples. WdfCloseFile takes the
' same handle last. Each function hands back the native Integer result unchanged. The VB Declare
' forms marshal String arguments as ANSI. The DllImport forms set CharSet.Ansi explicitly so that
' StringBuilder buffers are filled as ANSI text.
Imports System.Runtime.InteropServices

Friend Class DL850APIPublic

    'SW[0.5]
    'Module NAME : Declare statement for data files API (Ver.4.0.0)
    'Date : JUL,26,2004
    'SW[0.5]EN

    '(a) File manipulation
    Friend Declare Function WdfOpenFileEx Lib "DL850" ( _
        ByRef handle As IntPtr, _
        ByVal filename As String, _
        ByVal openmode As UInteger) _
    As Integer
    ''' <summary>
    ''' The handle is passed ByRef, unlike in the query functions, so the native side can write back
    ''' to the caller's variable. A caller should not assume the handle is still usable after this
    ''' call.
    ''' </summary>
    Friend Declare Function WdfCloseFile Lib "DL850" ( _
        ByRef handle As IntPtr) _
    As Integer

    '(b) Data acquisition conditions
    Friend Declare Function WdfGetTraceNumber Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByRef traceCount As UShort) _
    As Integer
    ''' <summary>
    ''' The native code writes the name into the StringBuilder's buffer. The caller must give it
    ''' enough Capacity before the call, because only that buffer space is marshaled.
    ''' </summary>
    <DllImport("DL850.dll", EntryPoint:="WdfGetTraceName", CharSet:=CharSet.Ansi)> _
    Friend Shared Function WdfGetTraceName( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal traceName As System.Text.StringBuilder) _
    As Integer
    End Function
    ''' <summary>
    ''' Unlike the other trace queries, trace and index are declared as Integer here rather than
    ''' UShort. Values passed in must fit the native parameter width.
    ''' </summary>
    <DllImport("DL850.dll", EntryPoint:="WdfGetLogicBitName", CharSet:=CharSet.Ansi)> _
    Friend Shared Function WdfGetLogicBitName( _
        ByVal handle As IntPtr, _
        ByVal trace As Integer, _
        ByVal index As Integer, _
        ByVal bitName As System.Text.StringBuilder) _
    As Integer
    End Function
    ''' <summary>
    ''' The block count returned here gives the range of block indexes that the per-block calls
    ''' below accept.
    ''' </summary>
    Friend Declare Function WdfGetTraceBlockNumber Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByRef blockNumber As UInteger) _
    As Integer

    '(c) Vertical axis information
    Friend Declare Function WdfGetVDataType Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UShort, _
        ByRef vDataType As Integer) _
    As Integer
    ''' <summary>
    ''' Block is UShort in some of these declarations and UInteger in others, such as
    ''' WdfGetVResolution below. A caller looping over blocks must convert the index to each
    ''' function's declared type.
    ''' </summary>
    Friend Declare Function WdfGetVOffset Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UShort, _
        ByRef vOffset As Double) _
    As Integer

    Friend Declare Function WdfGetVResolution Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UInteger, _
        ByRef vResolution As Double) _
    As Integer

    ''' <summary>
    ''' The value returned here is written into the Double passed ByRef. The native code alone gives
    ''' it its meaning.
    ''' </summary>
    Friend Declare Function WdfGetVIllegalData Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UInteger, _
        ByRef vIllegalData As Double) _
    As Integer
    <DllImport("DL850.dll", EntryPoint:="WdfGetVUnit", CharSet:=CharSet.Ansi)> _
    Friend Shared Function WdfGetVUnit( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UShort, _
        ByVal vUnit As System.Text.StringBuilder) _
    As Integer
    End Function

    '(d) Horizontal axis information
    Friend Declare Function WdfGetHOffset Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UInteger, _
        ByRef hOffset As Double) _
    As Integer

    Friend Declare Function WdfGetHResolution Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UInteger, _
        ByRef hResolution As Double) _
    As Integer

    <DllImport("DL850.dll", EntryPoint:="WdfGetHUnit", CharSet:=CharSet.Ansi)> _
    Friend Shared Function WdfGetHUnit( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UInteger, _
        ByVal hUnit As System.Text.StringBuilder) _
    As Integer
    End Function

    '(e) Absolute time information
    <DllImport("DL850.dll", EntryPoint:="WdfGetDate", CharSet:=CharSet.Ansi)> _
    Friend Shared Function WdfGetDate( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UShort, _
        ByVal sdate As System.Text.StringBuilder) _
    As Integer
    End Function
    <DllImport("DL850.dll", EntryPoint:="WdfGetTime", CharSet:=CharSet.Ansi)> _
    Friend Shared Function WdfGetTime( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UInteger, _
        ByVal stime As System.Text.StringBuilder) _
    As Integer
    End Function

    '(f) Waveform Scale information        'SW[0.6]
    Friend Declare Function WdfGetBlockSize64 Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByVal trace As UShort, _
        ByVal block As UInteger, _
        ByRef blockSize As Int64) _
    As Integer

    ''' <summary>
    ''' The structure is passed ByRef, so the native code can both read its fields and write results
    ''' back into the caller's copy.
    ''' </summary>
    Friend Declare Function WdfGetScaleWave64 Lib "DL850" ( _
        ByVal handle As IntPtr, _
        ByRef param As WDFAccessParam64) _
    As Integer
End Class

''' <summary>
''' Each constant's text is exactly the EntryPoint or Declare name of one function in
''' DL850APIPublic. Renaming either side leaves them out of step, because nothing here links the
''' two.
''' </summary>
Friend NotInheritable Class WDFFunctionNames

    Friend Const WDF_FUNCNAME_WdfOpenFileEx As String = "WdfOpenFileEx"
    Friend Const WDF_FUNCNAME_WdfCloseFile As String = "WdfCloseFile"

    Friend Const WDF_FUNCNAME_WdfGetTraceNumber As String = "WdfGetTraceNumber"
    Friend Const WDF_FUNCNAME_WdfGetTraceName As String = "WdfGetTraceName"
    Friend Const WDF_FUNCNAME_WdfGetLogicBitName As String = "WdfGetLogicBitName"
    Friend Const WDF_FUNCNAME_WdfGetTraceBlockNumber As String = "WdfGetTraceBlockNumber"

    Friend Const WDF_FUNCNAME_WdfGetVDataType As String = "WdfGetVDataType"
    Friend Const WDF_FUNCNAME_WdfGetVOffset As String = "WdfGetVOffset"
    Friend Const WDF_FUNCNAME_WdfGetVResolution As String = "WdfGetVResolution"
    Friend Const WDF_FUNCNAME_WdfGetVIllegalData As String = "WdfGetVIllegalData"
    Friend Const WDF_FUNCNAME_WdfGetVUnit As String = "WdfGetVUnit"

    Friend Const WDF_FUNCNAME_WdfGetHOffset As String = "WdfGetHOffset"
    Friend Const WDF_FUNCNAME_WdfGetHResolution As String = "WdfGetHResolution"
    Friend Const WDF_FUNCNAME_WdfGetHUnit As String = "WdfGetHUnit"

    Friend Const WDF_FUNCNAME_WdfGetDate As String = "WdfGetDate"
    Friend Const WDF_FUNCNAME_WdfGetTime As String = "WdfGetTime"

    Friend Const WDF_FUNCNAME_WdfGetBlockSize64 As String = "WdfGetBlockSize64"        'SW[0.6]
    Friend Const WDF_FUNCNAME_WdfGetScaleWave64 As String = "WdfGetScaleWave64"        'SW[0.6]

End Class
