''' <summary>
''' Wraps file-reading routines for several recorder file families (named DXADV, FX1K, CX, DX, DXP,
''' MX, DL850 and GX) behind one object with a parameterless constructor, and adds analyses over
''' measurement lists plus a wait dialog. Almost every public method forwards its arguments to a
''' routine of the same family and hands back that routine's ByRef outputs or return value
''' unchanged. Within a family, the open function returns a handle through a ByRef argument, and the
''' info, data and close calls of that family take this handle together with the file name. The
''' DXADV wrappers call FX1KDeviceTypIfFX1k on the file name each time and route to the FX1K routine
''' when it returns True, so one set of DXADV calls serves both families. Each instance keeps its
''' own wait form and PleaseWait, while the log path and application name live in clsLog, outside
''' any single instance. The analysis functions are Shared and work on time-ordered lists of
''' cls_ListMeasurementValues.
''' </summary>
Public Class cls_data

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <remarks>Paramterlos da COM</remarks>
    Public Sub New()
        ' Runs the module setup on every construction, so creating several cls_data objects runs
        ' sub_init several times. Field initialisers such as frmWait have already run when this
        ' line executes.
        Call mod_function.sub_init()
    End Sub


    ''' <summary>
    ''' Field initialiser: every cls_data instance creates its own frm_waiting when constructed,
    ''' before sub_init runs, even if the wait dialog is never shown. The same form is passed to
    ''' every PleaseWait that cPleaseWait creates until it is closed.
    ''' </summary>
    Dim frmWait As New frm_waiting
    ''' <summary>
    ''' Assigned only by cPleaseWait and Nothing until then, so calling cPleaseWaitStatus or
    ''' cPleaseWaitClose first raises a NullReferenceException. cPleaseWaitClose disposes the object
    ''' but does not clear this reference.
    ''' </summary>
    Dim plsWait As PleaseWait

    ''' <summary>
    ''' Runs the same mod_function.sub_init as the constructor, so a caller can repeat the module
    ''' setup on an existing instance without creating a new object.
    ''' </summary>
    Public Sub Init()
        Call mod_function.sub_init()
    End Sub

    ''' <summary>
    ''' generische Funktionen abgelegt in cls_data
    ''' </summary>

#Region "andere"
    ''' <summary>
    ''' The type parameter is only named after the measurement class; it is an independent generic
    ''' parameter, so any ICloneable element type is accepted. The method returns a new List in the
    ''' same order, holding one Clone result per element. How deep each copy goes depends entirely
    ''' on that type's Clone. A Nothing list or a Nothing element raises a NullReferenceException.
    ''' </summary>
    Public Shared Function CloneMeasurementValues(Of cls_ListMeasurementValues As ICloneable)(ByVal lst As IEnumerable(Of cls_ListMeasurementValues)) As IEnumerable(Of cls_ListMeasurementValues)
        Dim neueListe As New List(Of cls_ListMeasurementValues)
        For Each o As cls_ListMeasurementValues In lst
            ' Clone returns Object, so CType casts it back. If an element's Clone returns an
            ' object of another type, this line raises an InvalidCastException and no partial list
            ' is returned.
            neueListe.Add(CType(o.Clone, cls_ListMeasurementValues))
        Next
        Return neueListe
    End Function

    ''' <summary>
    ''' Same element-wise Clone copy as CloneMeasurementValues, here with a type parameter named
    ''' after the alarm class. The result is a fresh List in input order, returned as IEnumerable.
    ''' </summary>
    Public Shared Function CloneAlarmValues(Of cls_ListAlarmValues As ICloneable)(ByVal lst As IEnumerable(Of cls_ListAlarmValues)) As IEnumerable(Of cls_ListAlarmValues)
        Dim neueListe As New List(Of cls_ListAlarmValues)
        For Each o As cls_ListAlarmValues In lst
            neueListe.Add(CType(o.Clone, cls_ListAlarmValues))
        Next
        Return neueListe
    End Function

    ''' <summary>
    ''' Same element-wise Clone copy, with the type parameter named after the batch class. Each
    ''' element is copied only as deeply as its own Clone copies it.
    ''' </summary>
    Public Shared Function CloneBatchData(Of cls_ListBatchData As ICloneable)(ByVal lst As IEnumerable(Of cls_ListBatchData)) As IEnumerable(Of cls_ListBatchData)
        Dim neueListe As New List(Of cls_ListBatchData)
        For Each o As cls_ListBatchData In lst
            neueListe.Add(CType(o.Clone, cls_ListBatchData))
        Next
        Return neueListe
    End Function

    ''' <summary>
    ''' Same element-wise Clone copy, with the type parameter named after the group class. Callers
    ''' that need a List must cast or convert the IEnumerable result.
    ''' </summary>
    Public Shared Function CloneGroups(Of cls_ListGroups As ICloneable)(ByVal lst As IEnumerable(Of cls_ListGroups)) As IEnumerable(Of cls_ListGroups)
        Dim neueListe As New List(Of cls_ListGroups)
        For Each o As cls_ListGroups In lst
            neueListe.Add(CType(o.Clone, cls_ListGroups))
        Next
        Return neueListe
    End Function

    ''' <summary>
    ''' Makes a deep copy by serialising the whole list to an XML string and deserialising it again,
    ''' so no element of the result shares a reference with the input. Only what XmlSerializer
    ''' round-trips survives the copy: public read/write properties and public fields of a type with
    ''' a public parameterless constructor. Two entries that referenced one object before come back
    ''' as two separate objects. Unlike the Clone helpers, this is an instance method.
    ''' </summary>
    Public Function CopyList(Of T)(ByVal oldList As List(Of T)) As List(Of T)
        ' Alle Objekte in eine xml kopieren
        Dim writer As New System.IO.StringWriter()
        ' The serializer is built for List(Of T) rather than for T, so the same instance can both
        ' write and read back the whole collection. Constructing it throws if T cannot be handled
        ' by XmlSerializer.
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(List(Of T)))
        ' Serialising into a StringWriter keeps the intermediate XML in memory; no file is
        ' touched.
        serializer.Serialize(writer, oldList)
        ' Die xml wieder in Objekte kopieren, die einer Kopie
        ' der originalen Liste hinzugefügt werden.
        Dim reader As New System.IO.StringReader(writer.ToString())
        ' The deserialised object is a new List(Of T); the CType only restores the static type,
        ' because Deserialize returns Object.
        Dim newList As List(Of T) = CType(serializer.Deserialize(reader), List(Of T))
        reader.Close()
        ' The returned list has the same count and order as oldList, since XmlSerializer writes
        ' and reads list items in sequence.
        Return newList
    End Function

    ''' <summary>
    ''' Returns the largest ValueMin among the entries whose lTimeInSec is at most StartZeitInSec +
    ''' ZeitSpanneInSec, and passes that entry back through dy_MeasurementValuesReturnItem. It has
    ''' no lower time bound, so entries before the start time count too. Example: start 10, span 5,
    ''' entries (t, value) (8,3), (10,7), (12,9), (15,4), (16,20) give 9 from the entry at t=12. The
    ''' entry at 16 ends the loop. StartZeitInSec and ZeitSpanneInSec are ByRef but only read.
    ''' </summary>
    Public Shared Function OverShootWertBisEndeStabilisierungsPeriodeInSec(ByVal lst As IEnumerable(Of cls_ListMeasurementValues), ByRef StartZeitInSec As Integer, ByRef ZeitSpanneInSec As Integer, ByRef dy_MeasurementValuesReturnItem As cls_ListMeasurementValues) As Double
        Dim dblReturn As Double = 0
        Dim bErsterLauf As Boolean = True
        Dim clsReturnItem As New cls_ListMeasurementValues
        For Each y As cls_ListMeasurementValues In lst
            ' The window end is recomputed on each pass; start plus span must fit in an Integer,
            ' otherwise the addition overflows.
            If y.lTimeInSec <= StartZeitInSec + ZeitSpanneInSec Then
                ' bErsterLauf makes the first entry in the window set the result even when its
                ' value is below the starting 0, so negative series are handled. The strict >
                ' keeps the earliest of equal maxima.
                If y.ValueMin > dblReturn OrElse bErsterLauf Then
                    dblReturn = y.ValueMin
                    clsReturnItem = y
                    bErsterLauf = False
                End If
            End If
            ' The loop stops at the first entry past the window end. This assumes the list is
            ' sorted by lTimeInSec: later entries that fall back inside the window are never
            ' visited.
            If y.lTimeInSec > StartZeitInSec + ZeitSpanneInSec Then Exit For
        Next
        ' If no entry lies inside the window, the caller receives the new, empty
        ' cls_ListMeasurementValues created above, and the function returns 0.
        dy_MeasurementValuesReturnItem = clsReturnItem
        Return dblReturn
    End Function

    ''' <summary>
    ''' Returns the largest ValueMin of the entries with StartZeitInSec &lt;= lTimeInSec &lt;=
    ''' StartZeitInSec + ZeitSpanneInSec, both bounds inclusive, and returns the matching entry
    ''' ByRef. Example: start 10, span 5 over (8,3), (10,7), (12,9), (15,4), (16,20) skips t=8,
    ''' takes 9 at t=12 and stops at t=16. An empty window yields 0 and a new, empty item.
    ''' </summary>
    Public Shared Function MaxWertAbZeitpunktInSec(ByVal lst As IEnumerable(Of cls_ListMeasurementValues), ByRef StartZeitInSec As Integer, ByRef ZeitSpanneInSec As Integer, ByRef dy_MeasurementValuesReturnItem As cls_ListMeasurementValues) As Double
        Dim dblReturn As Double = 0
        Dim bErsterLauf As Boolean = True
        Dim clsReturnItem As New cls_ListMeasurementValues
        For Each y As cls_ListMeasurementValues In lst
            ' VB's And evaluates both comparisons on every pass; both are plain comparisons, so
            ' the result matches AndAlso.
            If y.lTimeInSec >= StartZeitInSec And y.lTimeInSec <= StartZeitInSec + ZeitSpanneInSec Then
                If y.ValueMin > dblReturn OrElse bErsterLauf Then
                    dblReturn = y.ValueMin
                    clsReturnItem = y
                    bErsterLauf = False
                End If
            End If
            ' Early exit on the first entry past the window end; it relies on the list being in
            ' ascending time order, like the other window functions.
            If y.lTimeInSec > StartZeitInSec + ZeitSpanneInSec Then Exit For
        Next
        dy_MeasurementValuesReturnItem = clsReturnItem
        Return dblReturn
    End Function

    ''' <summary>
    ''' Mirror of MaxWertAbZeitpunktInSec that keeps the smallest ValueMin in the inclusive window
    ''' [StartZeitInSec, StartZeitInSec + ZeitSpanneInSec]. With start 10 and span 5 over (8,3),
    ''' (10,7), (12,9), (15,4), (16,20), the result is 4 from t=15; the 3 at t=8 lies before the
    ''' window.
    ''' </summary>
    Public Shared Function MinWertAbZeitpunktInSec(ByVal lst As IEnumerable(Of cls_ListMeasurementValues), ByRef StartZeitInSec As Integer, ByRef ZeitSpanneInSec As Integer, ByRef dy_MeasurementValuesReturnItem As cls_ListMeasurementValues) As Double
        Dim dblReturn As Double = 0
        Dim bErsterLauf As Boolean = True
        Dim clsReturnItem As New cls_ListMeasurementValues
        For Each y As cls_ListMeasurementValues In lst
            If y.lTimeInSec >= StartZeitInSec And y.lTimeInSec <= StartZeitInSec + ZeitSpanneInSec Then
                ' Without bErsterLauf the starting 0 would win against every positive value. The
                ' flag lets the first in-window value become the minimum, and the strict < keeps
                ' the earliest of equal minima.
                If y.ValueMin < dblReturn OrElse bErsterLauf Then
                    dblReturn = y.ValueMin
                    clsReturnItem = y
                    bErsterLauf = False
                End If
            End If
            If y.lTimeInSec > StartZeitInSec + ZeitSpanneInSec Then Exit For
        Next
        dy_MeasurementValuesReturnItem = clsReturnItem
        Return dblReturn
    End Function

    ''' <summary>
    ''' Finds the earliest entry at or after ZeitInSec whose ValueMin lies strictly outside
    ''' MinWert..MaxWert, and falls back to the last list element when there is none. That fallback
    ''' is returned even if its own value is in range. The list must hold at least one element,
    ''' because indexing Count - 1 on an empty list throws ArgumentOutOfRangeException. Unlike the
    ''' window functions, it scans the whole list without an early exit.
    ''' </summary>
    Public Shared Function ErsterWertAusserhalbBereichAbZeitpunktInSec(ByVal lst As List(Of cls_ListMeasurementValues), ByRef ZeitInSec As Integer, ByRef MinWert As Integer, ByRef MaxWert As Integer) As cls_ListMeasurementValues
        Dim clsReturnItem As New cls_ListMeasurementValues
        clsReturnItem = lst(lst.Count - 1) 'das letzte Element wird als ReturnValue initialisiert, z.B. falls keine Werte ausserhalb der Toleranz existieren
        For Each y As cls_ListMeasurementValues In lst
            ' Entries before ZeitInSec are ignored whatever their values.
            If y.lTimeInSec >= ZeitInSec Then
                ' The time test against the current candidate only lets earlier or equally timed
                ' entries replace it, which makes the result the earliest match. Example: MinWert
                ' 10, MaxWert 20, ZeitInSec 5 over (0,25), (5,15), (10,22), (15,8), (20,12): the
                ' start candidate is (20,12), and (10,22) replaces it. The entry (15,8) is later
                ' than 10 and is rejected. With <=, a later list entry carrying the same time wins
                ' a tie.
                If (y.ValueMin < MinWert OrElse y.ValueMin > MaxWert) And _
                    y.lTimeInSec <= clsReturnItem.lTimeInSec Then ' 1. element im bereich oder der reihe nach zweite wert im bereich
                    clsReturnItem = y
                End If
            End If
        Next
        ' Callers cannot tell "no out-of-range value" from "the last entry is out of range" by the
        ' item alone; they must check its value against the limits themselves.
        Return clsReturnItem
    End Function

    ''' <summary>
    ''' Looks for a run of consecutive entries strictly inside MinWert..MaxWert, each within
    ''' Toleranz of the entry before it, and returns the element just before the first step of the
    ''' run. It needs iAnzahlMinimumWerteImToleranzbereich such steps and returns Nothing if no run
    ''' gets that long. Example: Min 10, Max 20, Toleranz 1, 2 steps over values 5, 15, 15.5, 16,
    ''' 16.2. The step to 15.5 starts the run, 16 makes it two steps, and 16.2 exits, returning the
    ''' entry holding 15.
    ''' </summary>
    Public Shared Function ErsterWertImStabilisierungsBereichInSec(ByVal lst As List(Of cls_ListMeasurementValues), ByRef ZeitInSec As Integer, ByRef MinWert As Integer, ByRef MaxWert As Integer, ByVal Toleranz As Double, ByVal iAnzahlMinimumWerteImToleranzbereich As Integer) As cls_ListMeasurementValues
        Dim dblMinimumWert As Double = 0
        Dim dblVorgaengerWert As Double = 0
        Dim iAnzahlWerteImToleranzbereich As Integer = 0
        Dim clsReturnItem As New cls_ListMeasurementValues
        ' The list must not be empty, since lst(0) throws on an empty list; this first value is
        ' replaced or cleared as the loop runs.
        clsReturnItem = lst(0)
        Dim clsVorgaengerElement As New cls_ListMeasurementValues
        ' The predecessor starts as the first element, but the predecessor value starts at 0. The
        ' first entry therefore counts as a step only when its value is in range and at most
        ' Toleranz away from 0.
        clsVorgaengerElement = lst(0)
        For Each y As cls_ListMeasurementValues In lst
            dblMinimumWert = y.ValueMin
            ' Both range bounds are exclusive: a value equal to MinWert or MaxWert breaks the run.
            If dblMinimumWert > MinWert AndAlso dblMinimumWert < MaxWert AndAlso Math.Abs(dblMinimumWert - dblVorgaengerWert) <= Toleranz Then
                ' The returned item is the predecessor, not the current entry, so the result
                ' points at the value the first in-tolerance step started from.
                If iAnzahlWerteImToleranzbereich = 0 Then clsReturnItem = clsVorgaengerElement
                ' The exit is checked before the counter is increased. With a requirement of 2,
                ' the loop leaves on the third matching step, or on the first step when the
                ' requirement is 0.
                If iAnzahlWerteImToleranzbereich >= iAnzahlMinimumWerteImToleranzbereich Then Exit For
                iAnzahlWerteImToleranzbereich += 1
            Else
                ' Any out-of-range value or jump larger than Toleranz resets the run, so only an
                ' unbroken sequence can succeed.
                iAnzahlWerteImToleranzbereich = 0
                clsReturnItem = Nothing
            End If
            dblVorgaengerWert = y.ValueMin
            clsVorgaengerElement = y
        Next
        ' The run may also end with the list: if the last entries complete exactly the required
        ' count without a further step, the count equals the requirement and the item found is
        ' kept.
        If iAnzahlWerteImToleranzbereich < iAnzahlMinimumWerteImToleranzbereich Then clsReturnItem = Nothing
        Return clsReturnItem
    End Function

#End Region


#Region "Einstellung Statusmeldungen"

    ''' <summary>
    ''' Builds a new PleaseWait over frmWait at position 0, 0, with a new frm_waiting once the last
    ''' one was closed. A second call replaces plsWait, so cPleaseWaitStatus and cPleaseWaitClose
    ''' only reach the latest one. Pair each call with cPleaseWaitClose.
    ''' </summary>
    Public Sub cPleaseWait()
        ' A closed frm_waiting is disposed and cannot be shown again, so a new form replaces it.
        ' An open form is reused by the next PleaseWait.
        If frmWait.IsDisposed Then frmWait = New frm_waiting
        ' Overwrites any earlier PleaseWait without disposing it; only the newest one can still be
        ' reached through plsWait. The zeros are the position arguments.
        plsWait = New PleaseWait(frmWait, 0, 0)
    End Sub

    Public Sub cPleaseWaitClose()
        ' Disposes the current PleaseWait but keeps the reference. A later cPleaseWaitStatus call
        ' would act on the disposed object until cPleaseWait assigns a new one.
        plsWait.Dispose()
    End Sub

    Public Sub cPleaseWaitStatus(ByVal sText As String)
        ' Passes the text straight to the current PleaseWait; it needs a preceding cPleaseWait in
        ' this instance.
        plsWait.WriteStatus(sText)
    End Sub
#End Region

#Region "clsLog"

    ''' <summary>
    ''' Reads and writes clsLog rather than a field of this object, so the value set through one
    ''' cls_data instance is seen by every other instance.
    ''' </summary>
    Public Property PathAllUserApplication() As String
        Get
            Return clsLog.PathAllUserApplication
        End Get
        Set(ByVal value As String)
            clsLog.PathAllUserApplication = value
        End Set
    End Property

    ''' <summary>
    ''' Same pass-through to clsLog as PathAllUserApplication; these two properties are the instance
    ''' members that let a client set clsLog values.
    ''' </summary>
    Public Property ApplicationName() As String
        Get
            Return clsLog.ApplicationName
        End Get
        Set(ByVal value As String)
            clsLog.ApplicationName = value
        End Set
    End Property

#End Region


#Region "DLLDXADVFileAcces"

    ''' <summary>
    ''' Returns the open routine's result unchanged and fills handle through ByRef. The handle is an
    ''' Integer, while most DXADV calls below take a Long; VB widens it implicitly.
    ''' </summary>
    Public Function cDllDXADVOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        Return DllDXADVOpenReadFile(FileName, handle)
    End Function


    ''' <summary>
    ''' Closes the handle obtained from cDllDXADVOpenReadFile. The close has no FX1K branch; an FX1K
    ''' file is opened and closed through the FX1K pair.
    ''' </summary>
    Public Sub cDllDXADVCloseFile(ByVal lHandle As Integer)
        DllDXADVCloseFile(lHandle)
    End Sub

    ''' <summary>
    ''' Forwards to sub_DXAClearValues with no handle or file name, so whatever it clears is not
    ''' tied to one open file.
    ''' </summary>
    Public Sub cDXAClearValues()
        sub_DXAClearValues()
    End Sub


    ''' <summary>
    ''' Fills the ByRef file header values for a DXADV or FX1K file, choosing the routine from the
    ''' file name. The trailing parameters are Optional ByRef: when a caller omits one, VB passes a
    ''' temporary holding the default, and whatever the routine writes there is lost.
    ''' </summary>
    Public Sub cDXADVGetInfo( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef lCRCStatus As Integer, _
        ByRef sFileType As String, _
        ByRef sDeviceType As String, _
        ByRef sSerialNo As String, _
        ByRef sFileMessage As String, _
        ByRef lMeasChannelCount As Integer, _
        ByRef lMathChannelCount As Integer, _
        ByRef lExtChannelCount As Integer, _
        ByRef lValidDataCount As Integer, _
        ByRef sStartTime As String, _
        ByRef sEndTime As String, _
        ByRef sSampleRate As String, _
        ByRef sTimeCorrect As String, _
        ByRef sTriggerDateTime As String, _
        ByRef sTriggerDate As String, _
        ByRef sTriggerTime As String, _
        ByRef lTriggerNo As Integer, _
        ByRef lUserInfo As Integer, _
        ByRef sStartUser As String, _
        ByRef sStopUser As String, _
        ByRef sStartedBy As String, _
        ByRef sStoppedBy As String, _
        ByRef sStartingCond As String, _
        ByRef sDividingCond As String, _
        ByRef lGroupNum As Integer, _
        ByRef lChInGrpNum As Integer, _
        ByRef sGroupName As String, _
        ByRef lAlarmNum As Integer, _
        ByRef lEventNum As Integer, _
        ByRef lBlockNum As Integer, _
        ByRef lAlarmON As Integer, _
        ByRef lAlarmLevels As Integer, _
        ByRef sStartDate As String, _
        ByRef sStartTimeMsec As String, _
        Optional ByRef sStartTimeEasy As String = "", _
        Optional ByRef sEndTimeEasy As String = "", _
        Optional ByRef lLogNum As Integer = 0, _
        Optional ByRef lSignatureNum As Integer = 0)


        ' The log text is started before the call so that the method name and file name are
        ' already in it if the Catch block writes it.
        Dim sbLog As New System.Text.StringBuilder

        sbLog.Append("cls_data.cDXADVGetInfo").AppendLine()
        sbLog.Append(sFileName).AppendLine()

        Try

            ' The check gets handle 0 and only the file name, so the routing decision does not
            ' depend on the handle the caller passes in.
            If FX1KDeviceTypIfFX1k(0, sFileName) Then
                ' The FX1K routine gets every argument up to sEndTimeEasy; lLogNum and
                ' lSignatureNum are not passed, so on this path they keep the values the caller
                ' supplied.
                FX1KGetInfo( _
                       lhandle, _
                       sFileName, _
                       lCRCStatus, _
                       sFileType, _
                       sDeviceType, _
                       sSerialNo, _
                       sFileMessage, _
                       lMeasChannelCount, _
                       lMathChannelCount, _
                       lExtChannelCount, _
                       lValidDataCount, _
                       sStartTime, _
                       sEndTime, _
                       sSampleRate, _
                       sTimeCorrect, _
                       sTriggerDateTime, _
                       sTriggerDate, _
                       sTriggerTime, _
                       lTriggerNo, _
                       lUserInfo, _
                       sStartUser, _
                       sStopUser, _
                       sStartedBy, _
                       sStoppedBy, _
                       sStartingCond, _
                       sDividingCond, _
                       lGroupNum, _
                       lChInGrpNum, _
                       sGroupName, _
                       lAlarmNum, _
                       lEventNum, _
                       lBlockNum, _
                       lAlarmON, _
                       lAlarmLevels, _
                       sStartDate, _
                       sStartTimeMsec, _
                       sStartTimeEasy, _
                       sEndTimeEasy)
            Else
                ' The DXADV routine also gets lLogNum and lSignatureNum, the two trailing values
                ' the FX1K branch leaves out.
                DXADVGetInfo( _
                       lhandle, _
                       sFileName, _
                       lCRCStatus, _
                       sFileType, _
                       sDeviceType, _
                       sSerialNo, _
                       sFileMessage, _
                       lMeasChannelCount, _
                       lMathChannelCount, _
                       lExtChannelCount, _
                       lValidDataCount, _
                       sStartTime, _
                       sEndTime, _
                       sSampleRate, _
                       sTimeCorrect, _
                       sTriggerDateTime, _
                       sTriggerDate, _
                       sTriggerTime, _
                       lTriggerNo, _
                       lUserInfo, _
                       sStartUser, _
                       sStopUser, _
                       sStartedBy, _
                       sStoppedBy, _
                       sStartingCond, _
                       sDividingCond, _
                       lGroupNum, _
                       lChInGrpNum, _
                       sGroupName, _
                       lAlarmNum, _
                       lEventNum, _
                       lBlockNum, _
                       lAlarmON, _
                       lAlarmLevels, _
                       sStartDate, _
                       sStartTimeMsec, _
                       sStartTimeEasy, _
                       sEndTimeEasy, _
                       lLogNum, _
                       lSignatureNum)
            End If

        Catch ex As Exception

            ' Err.Erl and the full exception text go into the same StringBuilder, below the method
            ' and file name written before the Try.
            sbLog.Append("Error line: " & Err.Erl).AppendLine()
            sbLog.Append(ex.ToString()).AppendLine()

            ' The error is logged through clsLog.Eventlog as an Error entry and not rethrown.
            ' Callers see no exception, and the ByRef outputs stay as far as the failed routine
            ' had set them.
            clsLog.Eventlog( _
                sbLog, _
                cls_LogEvents.EventPriority.Events0Main, _
                EventLogEntryType.Error, _
                True)

        End Try


    End Sub


    ''' <summary>
    ''' Returns the batch list and fills the batch header fields ByRef, from the FX1K or the DXADV
    ''' routine depending on the file name. Unlike cDXADVGetInfo it has no Try/Catch, so exceptions
    ''' from either routine reach the caller.
    ''' </summary>
    Public Function cDXADVGetBatchInfo( _
        ByVal lhandle As Long, _
       ByVal sFileName As String, _
       ByRef lBatchFlag As Integer, _
       ByRef sBatchName As String, _
       ByRef lBatchNo As Integer, _
       ByRef sBatchApplication As String, _
       ByRef sBatchComment1 As String, _
       ByRef sBatchComment2 As String, _
       ByRef sBatchComment3 As String, _
       ByRef sBatchstartAction As String, _
       ByRef sBatchStartUser As String, _
       ByRef sBatchstopAction As String, _
       ByRef sBatchStopUser As String, _
       ByRef sBatchText1 As String, _
       ByRef sBatchText2 As String, _
       ByRef sBatchText3 As String, _
       ByRef sBatchText4 As String, _
       ByRef sBatchText5 As String, _
       ByRef sBatchText6 As String, _
       ByRef sBatchText7 As String, _
       ByRef sBatchText8 As String, _
       ByRef sBatchCMMTusername1 As String, _
       ByRef sBatchCMMTTime1 As String, _
       ByRef sBatchCMMTusername2 As String, _
       ByRef sBatchCMMTTime2 As String, _
       ByRef sBatchCMMTusername3 As String, _
       ByRef sBatchCMMTTime3 As String _
   ) As List(Of cls_ListBatchData)

        ' Same routing test as the other DXADV wrappers: handle 0 and the file name only.
        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            Return FX1KGetBatchInfo( _
                    lhandle, _
                    sFileName, _
                    lBatchFlag, _
                    sBatchName, _
                    lBatchNo, _
                    sBatchApplication, _
                    sBatchComment1, _
                    sBatchComment2, _
                    sBatchComment3, _
                    sBatchstartAction, _
                    sBatchStartUser, _
                    sBatchstopAction, _
                    sBatchStopUser, _
                    sBatchText1, _
                    sBatchText2, _
                    sBatchText3, _
                    sBatchText4, _
                    sBatchText5, _
                    sBatchText6, _
                    sBatchText7, _
                    sBatchText8, _
                    sBatchCMMTusername1, _
                    sBatchCMMTTime1, _
                    sBatchCMMTusername2, _
                    sBatchCMMTTime2, _
                    sBatchCMMTusername3, _
                    sBatchCMMTTime3 _
                    )
        Else
            Return DXADVGetBatchInfo( _
                    lhandle, _
                    sFileName, _
                    lBatchFlag, _
                    sBatchName, _
                    lBatchNo, _
                    sBatchApplication, _
                    sBatchComment1, _
                    sBatchComment2, _
                    sBatchComment3, _
                    sBatchstartAction, _
                    sBatchStartUser, _
                    sBatchstopAction, _
                    sBatchStopUser, _
                    sBatchText1, _
                    sBatchText2, _
                    sBatchText3, _
                    sBatchText4, _
                    sBatchText5, _
                    sBatchText6, _
                    sBatchText7, _
                    sBatchText8, _
                    sBatchCMMTusername1, _
                    sBatchCMMTTime1, _
                    sBatchCMMTusername2, _
                    sBatchCMMTTime2, _
                    sBatchCMMTusername3, _
                    sBatchCMMTTime3 _
                    )
        End If
    End Function


    ''' <summary>
    ''' Fills the ByRef channel settings for one channel, chosen by chIndex, of a DXADV or FX1K
    ''' file. The index is passed on unchanged, so its range and base follow the routine that
    ''' receives it. iChannelNo is a Short.
    ''' </summary>
    Public Sub cDXADVGetChDataInfo( _
                   ByVal lhandle As Long, _
                   ByVal sFileName As String, _
                   ByVal chIndex As Integer, _
                   ByRef iChannelNo As Short, _
                   ByRef sChannelName As String, _
                   ByRef sChannelTag As String, _
                   ByRef sChannelUnit As String, _
                   ByRef lChannelType As Integer, _
                   ByRef lChannelDecPoint As Integer, _
                   ByRef lChannelColor As Integer, _
                   ByRef dChannelMin As Double, _
                   ByRef dChannelMax As Double, _
                   ByRef lChannelyAxis As Integer, _
                   ByRef lChannellinScl As Integer, _
                   ByRef lChannellogMin As Integer, _
                   ByRef lChannellogMax As Integer, _
                   ByRef lChannelDataType As Integer _
                   )

        ' Routing by file name; both branches receive the identical argument list.
        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            FX1KGetChDataInfo( _
                lhandle, _
                sFileName, _
                chIndex, _
                iChannelNo, _
                sChannelName, _
                sChannelTag, _
                sChannelUnit, _
                lChannelType, _
                lChannelDecPoint, _
                lChannelColor, _
                dChannelMin, _
                dChannelMax, _
                lChannelyAxis, _
                lChannellinScl, _
                lChannellogMin, _
                lChannellogMax, _
                lChannelDataType)
        Else
            DXADVGetChDataInfo( _
                lhandle, _
                sFileName, _
                chIndex, _
                iChannelNo, _
                sChannelName, _
                sChannelTag, _
                sChannelUnit, _
                lChannelType, _
                lChannelDecPoint, _
                lChannelColor, _
                dChannelMin, _
                dChannelMax, _
                lChannelyAxis, _
                lChannellinScl, _
                lChannellogMin, _
                lChannellogMax, _
                lChannelDataType)
        End If
    End Sub


#Region "DLLDXADVFileAccessFkt"
    ''' <summary>
    ''' Returns the element array from the FX1K or DXADV routine. The result is an untyped Array, so
    ''' callers must know the element type that routine produces.
    ''' </summary>
    Public Function cDXADVGetFileElements( _
        ByVal lhandle As Long, _
        ByVal sFileName As String) As Array

        ' With FX1K files the handle is passed on as given, even though routing itself used 0.
        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            Return FX1KGetFileElements(lhandle, sFileName)
        Else
            Return DXADVGetFileElements(lhandle, sFileName)
        End If

    End Function


    ''' <summary>
    ''' Fills one alarm record, selected by alarmNo, through ByRef outputs. The DXADV and FX1K
    ''' signatures carry the same nine outputs, unlike the longer CX and DXP alarm calls.
    ''' </summary>
    Public Sub cDXADVGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, _
       ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
       ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String _
       )

        ' Routing by file name, as in the other DXADV wrappers.
        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            FX1KGetAlarmInfo( _
                lhandle, _
                sFileName, _
                alarmNo, _
                lAlarmChannelNo, _
                lAlarmStartNo, _
                sAlarmStartDate, _
                sAlarmStartTime, _
                sAlarmType, _
                sAlarmTypeShort, _
                lAlarmLevel, _
                sAlarmAction)
        Else
            DXADVGetAlarmInfo( _
                lhandle, _
                sFileName, _
                alarmNo, _
                lAlarmChannelNo, _
                lAlarmStartNo, _
                sAlarmStartDate, _
                sAlarmStartTime, _
                sAlarmType, _
                sAlarmTypeShort, _
                lAlarmLevel, _
                sAlarmAction)
        End If

    End Sub

    ''' <summary>
    ''' Fills one event record, selected by EventNo, including the date, time and data type of the
    ''' action, for either file family.
    ''' </summary>
    Public Sub cDXADVGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, _
        ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, _
        ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, _
        ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, _
        ByRef sEventActTime As String, ByRef sEventActDataType As String _
        )

        ' Both branches take all eleven event outputs, so callers get the same set whichever
        ' routine is chosen.
        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            FX1KGetEventInfo( _
                lhandle, _
                sFileName, _
                EventNo, _
                lEventScanNo, _
                sEventDate, _
                sEventTime, _
                sEventDataType, _
                lEventMessageNo, _
                lEventUserInfo, _
                sEventStr, _
                sEventUser, _
                sEventActDate, _
                sEventActTime, _
                sEventActDataType)
        Else
            DXADVGetEventInfo( _
                lhandle, _
                sFileName, _
                EventNo, _
                lEventScanNo, _
                sEventDate, _
                sEventTime, _
                sEventDataType, _
                lEventMessageNo, _
                lEventUserInfo, _
                sEventStr, _
                sEventUser, _
                sEventActDate, _
                sEventActTime, _
                sEventActDataType)
        End If

    End Sub

    ''' <summary>
    ''' Returns all events as a List of cls_ListEvents. bDemoVersion defaults to True when omitted
    ''' and is passed by reference to the chosen routine.
    ''' </summary>
    Public Function cDXADVGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)

        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            Return FX1KGetEventInfoEx(lhandle, sFileName, bDemoVersion)
        Else
            Return DXADVGetEventInfoEx(lhandle, sFileName, bDemoVersion)
        End If

    End Function

    ''' <summary>
    ''' Fills parallel arrays for the measurement data: per-sample date and time strings,
    ''' two-dimensional min and max value arrays, and per-channel decimal points, data types and
    ''' scale flags. iValidNum comes back ByRef. All arrays are ByRef, so the routine may replace
    ''' them entirely.
    ''' </summary>
    Public Sub cDXADVGetMeasData( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef sChIndex() As String, _
        ByRef iValidNum As Integer, _
        ByRef iDecPoint() As Integer, _
        ByRef sDate() As String, _
        ByRef sTime() As String, _
        ByRef sTimeEasy() As String, _
        ByRef sTimeMsec() As String, _
        ByRef dDatamin(,) As Double, _
        ByRef dDatamax(,) As Double, _
        ByRef lChannelDataType() As Integer, _
        ByRef sDataAlarmStatus(,) As String, _
        ByRef lArrayLinearScaleFlag() As Integer, _
        Optional ByRef bEventFile As Boolean = False _
        )

        ' Routing by file name; the optional bEventFile flag reaches both routines with its
        ' default False when omitted.
        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            FX1KGetMeasData( _
                lhandle, _
                sFileName, _
                sChIndex, _
                iValidNum, _
                iDecPoint, _
                sDate, _
                sTime, _
                sTimeEasy, _
                sTimeMsec, _
                dDatamin, _
                dDatamax, _
                lChannelDataType, _
                sDataAlarmStatus, _
                lArrayLinearScaleFlag, _
                bEventFile)
        Else
            DXADVGetMeasData( _
                lhandle, _
                sFileName, _
                sChIndex, _
                iValidNum, _
                iDecPoint, _
                sDate, _
                sTime, _
                sTimeEasy, _
                sTimeMsec, _
                dDatamin, _
                dDatamax, _
                lChannelDataType, _
                sDataAlarmStatus, _
                lArrayLinearScaleFlag, _
                bEventFile)
        End If
    End Sub


    ''' <summary>
    ''' Turns seconds and milliseconds into display strings through the ByRef optionals. Omitted
    ''' arguments are lost temporaries, so callers pass only the forms they want back.
    ''' </summary>
    Public Sub cDisplayTimeDXA( _
       ByVal timeSec As Integer, _
       ByVal timemsec As Integer, _
       Optional ByRef sDateTime As String = "", _
       Optional ByRef sDate As String = "", _
       Optional ByRef sTime As String = "", _
       Optional ByRef sTimeEasy As String = "", _
       Optional ByRef sTimeMsec As String = "" _
       )
        DisplayTimeDXA( _
            timeSec, _
            timemsec, _
            sDateTime, _
            sDate, _
            sTime, _
            sTimeEasy, _
            sTimeMsec)
    End Sub

    ''' <summary>
    ''' Chooses the FX1K or DXADV file-info reader from the file name and passes the caller's
    ''' ListBox to it ByRef. The reader may write into that ListBox and returns an untyped Array.
    ''' </summary>
    Public Function cfkt_ReadDXADVFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            Return fkt_ReadFX1KFileInfo(sFileName, obj_lstview)
        Else
            Return fkt_ReadDXADVFileInfo(sFileName, obj_lstview)
        End If
    End Function

    ''' <summary>
    ''' Pass-through to fkt_logvalue. dFileValue is an Object passed ByRef, and the Integer and
    ''' Double limits all go by reference in the same order.
    ''' </summary>
    Public Function cfkt_logvalue(ByRef dFileValue As Object, ByRef dLogMax As Integer, ByRef dLogMin As Integer, ByRef lMin As Double, ByRef lMax As Double) As Double
        Return fkt_logvalue(dFileValue, dLogMax, dLogMin, lMin, lMax)
    End Function


#End Region

    ''' <summary>
    ''' Fills three ByRef arrays with group names, channel counts per group and channel lists, from
    ''' the FX1K or DXADV routine depending on the file name.
    ''' </summary>
    Public Sub cDXADVGetGroupInfo( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef arGroupName() As String, _
        ByRef arGroupChannelCount() As Integer, _
        ByRef arGroupChannel() As String _
    )

        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            FX1KGetGroupInfo( _
                lhandle, _
                sFileName, _
                arGroupName, _
                arGroupChannelCount, _
                arGroupChannel)
        Else
            DXADVGetGroupInfo( _
                lhandle, _
                sFileName, _
                arGroupName, _
                arGroupChannelCount, _
                arGroupChannel)
        End If

    End Sub

    ''' <summary>
    ''' Returns False for FX1K files without touching the three user arrays; only DXADV files reach
    ''' DXAdvGetUserInfo. sFileName is ByRef here, unlike most wrappers.
    ''' </summary>
    Public Function cDXADVGetUserInfo( _
        ByRef sFileName As String, _
        ByRef sUserName() As String, _
        ByRef sUserID() As String, _
        ByRef sUserPW() As String _
    ) As Boolean

        ' This branch returns False for an FX1K file, the same value a DXADV call that finds no
        ' user data could return, so callers cannot tell the two cases apart from the result.
        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            Return False
        Else
            Return DXAdvGetUserInfo(sFileName, sUserName, sUserID, sUserPW)
        End If
    End Function


    ''' <summary>
    ''' Returns the measurements as a List of cls_ListMeasurementValues and fills the four
    ''' time-string arrays ByRef. Omitted channel include and exclude arrays are passed on as
    ''' Nothing, and bDemoVersion defaults to True. This list is the kind of input the Shared
    ''' analysis functions above take.
    ''' </summary>
    Public Function cDXADVGetMeasDataEx( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef sDate() As String, _
        ByRef sTime() As String, _
        ByRef sTimeEasy() As String, _
        ByRef sTimeMsec() As String, _
        Optional ByRef sIncludeChannel() As String = Nothing, _
        Optional ByRef sExcludeChannel() As String = Nothing, _
        Optional ByRef bDemoVersion As Boolean = True _
        ) As List(Of cls_ListMeasurementValues)

        ' Routing by file name; both branches get the same nine arguments.
        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            Return FX1KGetMeasDataEx( _
                lhandle, _
                sFileName, _
                sDate, _
                sTime, _
                sTimeEasy, _
                sTimeMsec, _
                sIncludeChannel, _
                sExcludeChannel, _
                bDemoVersion)
        Else
            Return DXADVGetMeasDataEx( _
                lhandle, _
                sFileName, _
                sDate, _
                sTime, _
                sTimeEasy, _
                sTimeMsec, _
                sIncludeChannel, _
                sExcludeChannel, _
                bDemoVersion)
        End If

    End Function

    ''' <summary>
    ''' Returns all alarms as a List of cls_ListAlarmValues from the FX1K or DXADV routine;
    ''' CloneAlarmValues can copy such a list.
    ''' </summary>
    Public Function cDXADVGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)

        If FX1KDeviceTypIfFX1k(0, sFileName) Then
            Return FX1KGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
        Else
            Return DXADVGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
        End If

    End Function

    ''' <summary>
    ''' Has no FX1K branch: the DXADV routine is called whatever the file is. sExportFilename
    ''' defaults to an empty string and may be written back ByRef.
    ''' </summary>
    Public Function cDXADVExportSettingCommand(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sExportFilename As String = "") As String
        Return DXADVExportSettingCommand(lhandle, sFileName, sExportFilename)
    End Function

    ''' <summary>
    ''' Calls the DXADV CC1 routine directly, without the FX1K test used by most wrappers in this
    ''' region.
    ''' </summary>
    Public Function cDXADVGetCC1Data(ByVal lhandle As Long, ByVal sFileName As String, _
        Optional ByRef sIncludeChannel() As String = Nothing, _
        Optional ByRef sExcludeChannel() As String = Nothing, _
        Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)
        Return DXADVGetCC1Data(lhandle, sFileName, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function

    ''' <summary>
    ''' Takes the handle as Integer, unlike the Long handles of the neighbouring DXADV wrappers, and
    ''' calls the DXADV log routine without routing.
    ''' </summary>
    Public Function cDXADVGetLogInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)
        Return DXADVGetLogInfoEx(lhandle, sFileName, bDemoVersion)
    End Function

    ''' <summary>
    ''' Forwards to DXADVGetSignEx even though the wrapper name differs; no FX1K routing and an
    ''' Integer handle, like cDXADVGetLogInfoEx.
    ''' </summary>
    Public Function cDXADVFAGetSignEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)
        Return DXADVGetSignEx(lhandle, sFileName, bDemoVersion)
    End Function

#End Region


#Region "DLLFX1KFileAccess"

    ''' <summary>
    ''' Opens an FX1K file and returns the routine's result, with the handle written back ByRef.
    ''' </summary>
    Public Function cDllFX1KOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        Return DllFX1KOpenReadFile(FileName, handle)
    End Function


    ''' <summary>
    ''' Counterpart to cDllFX1KOpenReadFile, to be called with the handle that open returned.
    ''' </summary>
    Public Sub cDllFX1KCloseFile(ByVal lHandle As Integer)
        DllFX1KCloseFile(lHandle)
    End Sub

    ''' <summary>
    ''' Forwards to sub_FX1KClearValues without a handle, like the other ClearValues wrappers.
    ''' </summary>
    Public Sub cFX1KClearValues()
        sub_FX1KClearValues()
    End Sub

    ''' <summary>
    ''' Friend, so it is visible only inside this assembly and not part of the public class surface.
    ''' Unlike the internal routing calls, it forwards the caller's handle, and it can return device
    ''' type, file message and CRC status through the ByRef optionals. The CRC default Nothing is 0
    ''' for an Integer.
    ''' </summary>
    Friend Function cFX1KDeviceTypIfFX1k(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sDeviceType As String = "", Optional ByRef sFileMessage As String = "", Optional ByRef lCRCStatus As Integer = Nothing) As Boolean
        Return FX1KDeviceTypIfFX1k(lhandle, sFileName, sDeviceType, sFileMessage, lCRCStatus)
    End Function


    ''' <summary>
    ''' Direct FX1K header read with no routing and no error handling; compared with cDXADVGetInfo
    ''' it does not expose the start and end time-easy values or the log and signature counts.
    ''' </summary>
    Public Sub cFX1KGetInfo( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef lCRCStatus As Integer, _
        ByRef sFileType As String, _
        ByRef sDeviceType As String, _
        ByRef sSerialNo As String, _
        ByRef sFileMessage As String, _
        ByRef lMeasChannelCount As Integer, _
        ByRef lMathChannelCount As Integer, _
        ByRef lExtChannelCount As Integer, _
        ByRef lValidDataCount As Integer, _
        ByRef sStartTime As String, _
        ByRef sEndTime As String, _
        ByRef sSampleRate As String, _
        ByRef sTimeCorrect As String, _
        ByRef sTriggerDateTime As String, _
        ByRef sTriggerDate As String, _
        ByRef sTriggerTime As String, _
        ByRef lTriggerNo As Integer, _
        ByRef lUserInfo As Integer, _
        ByRef sStartUser As String, _
        ByRef sStopUser As String, _
        ByRef sStartedBy As String, _
        ByRef sStoppedBy As String, _
        ByRef sStartingCond As String, _
        ByRef sDividingCond As String, _
        ByRef lGroupNum As Integer, _
        ByRef lChInGrpNum As Integer, _
        ByRef sGroupName As String, _
        ByRef lAlarmNum As Integer, _
        ByRef lEventNum As Integer, _
        ByRef lBlockNum As Integer, _
        ByRef lAlarmON As Integer, _
        ByRef lAlarmLevels As Integer, _
        ByRef sStartDate As String, _
        ByRef sStartTimeMsec As String _
        )

        ' The two empty trailing arguments leave the routine's own optional defaults in place for
        ' the start and end time-easy values, which this wrapper does not return.
        FX1KGetInfo( _
            lhandle, _
            sFileName, _
            lCRCStatus, _
            sFileType, _
            sDeviceType, _
            sSerialNo, _
            sFileMessage, _
            lMeasChannelCount, _
            lMathChannelCount, _
            lExtChannelCount, _
            lValidDataCount, _
            sStartTime, _
            sEndTime, _
            sSampleRate, _
            sTimeCorrect, _
            sTriggerDateTime, _
            sTriggerDate, _
            sTriggerTime, _
            lTriggerNo, _
            lUserInfo, _
            sStartUser, _
            sStopUser, _
            sStartedBy, _
            sStoppedBy, _
            sStartingCond, _
            sDividingCond, _
            lGroupNum, _
            lChInGrpNum, _
            sGroupName, _
            lAlarmNum, _
            lEventNum, _
            lBlockNum, _
            lAlarmON, _
            lAlarmLevels, _
            sStartDate, _
            sStartTimeMsec, _
            , _
            )

    End Sub


    ''' <summary>
    ''' Direct FX1K batch read with the same 27 ByRef fields as cDXADVGetBatchInfo, without the
    ''' file-name test.
    ''' </summary>
    Public Function cFX1KGetBatchInfo( _
           ByVal lhandle As Long, _
       ByVal sFileName As String, _
       ByRef lBatchFlag As Integer, _
       ByRef sBatchName As String, _
       ByRef lBatchNo As Integer, _
       ByRef sBatchApplication As String, _
       ByRef sBatchComment1 As String, _
       ByRef sBatchComment2 As String, _
       ByRef sBatchComment3 As String, _
       ByRef sBatchstartAction As String, _
       ByRef sBatchStartUser As String, _
       ByRef sBatchstopAction As String, _
       ByRef sBatchStopUser As String, _
       ByRef sBatchText1 As String, _
       ByRef sBatchText2 As String, _
       ByRef sBatchText3 As String, _
       ByRef sBatchText4 As String, _
       ByRef sBatchText5 As String, _
       ByRef sBatchText6 As String, _
       ByRef sBatchText7 As String, _
       ByRef sBatchText8 As String, _
       ByRef sBatchCMMTusername1 As String, _
       ByRef sBatchCMMTTime1 As String, _
       ByRef sBatchCMMTusername2 As String, _
       ByRef sBatchCMMTTime2 As String, _
       ByRef sBatchCMMTusername3 As String, _
       ByRef sBatchCMMTTime3 As String _
   ) As List(Of cls_ListBatchData)

        Return FX1KGetBatchInfo( _
            lhandle, _
            sFileName, _
            lBatchFlag, _
            sBatchName, _
            lBatchNo, _
            sBatchApplication, _
            sBatchComment1, _
            sBatchComment2, _
            sBatchComment3, _
            sBatchstartAction, _
            sBatchStartUser, _
            sBatchstopAction, _
            sBatchStopUser, _
            sBatchText1, _
            sBatchText2, _
            sBatchText3, _
            sBatchText4, _
            sBatchText5, _
            sBatchText6, _
            sBatchText7, _
            sBatchText8, _
            sBatchCMMTusername1, _
            sBatchCMMTTime1, _
            sBatchCMMTusername2, _
            sBatchCMMTTime2, _
            sBatchCMMTusername3, _
            sBatchCMMTTime3 _
            )
    End Function

    ''' <summary>
    ''' Direct FX1K channel read with the same outputs as cDXADVGetChDataInfo.
    ''' </summary>
    Public Sub cFX1KGetChDataInfo( _
                   ByVal lhandle As Long, _
                   ByVal sFileName As String, _
                   ByVal chIndex As Integer, _
                   ByRef iChannelNo As Short, _
                   ByRef sChannelName As String, _
                   ByRef sChannelTag As String, _
                   ByRef sChannelUnit As String, _
                   ByRef lChannelType As Integer, _
                   ByRef lChannelDecPoint As Integer, _
                   ByRef lChannelColor As Integer, _
                   ByRef dChannelMin As Double, _
                   ByRef dChannelMax As Double, _
                   ByRef lChannelyAxis As Integer, _
                   ByRef lChannellinScl As Integer, _
                   ByRef lChannellogMin As Integer, _
                   ByRef lChannellogMax As Integer, _
                   ByRef lChannelDataType As Integer _
                   )

        ' The empty argument after lChannelDataType leaves one further optional parameter of
        ' FX1KGetChDataInfo at its default.
        FX1KGetChDataInfo( _
            lhandle, _
            sFileName, _
            chIndex, _
            iChannelNo, _
            sChannelName, _
            sChannelTag, _
            sChannelUnit, _
            lChannelType, _
            lChannelDecPoint, _
            lChannelColor, _
            dChannelMin, _
            dChannelMax, _
            lChannelyAxis, _
            lChannellinScl, _
            lChannellogMin, _
            lChannellogMax, _
            lChannelDataType, )
    End Sub

#Region "DLLFX1KFileAccessFkt"

    ''' <summary>
    ''' Direct FX1K element read returning an untyped Array.
    ''' </summary>
    Public Function cFX1KGetFileElements( _
        ByVal lhandle As Long, _
        ByVal sFileName As String) As Array

        Return FX1KGetFileElements(lhandle, sFileName)

    End Function


    ''' <summary>
    ''' Direct FX1K alarm read; the outputs match cDXADVGetAlarmInfo.
    ''' </summary>
    Public Sub cFX1KGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, _
       ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
       ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String _
       )

        FX1KGetAlarmInfo( _
                lhandle, _
                sFileName, _
                alarmNo, _
                lAlarmChannelNo, _
                lAlarmStartNo, _
                sAlarmStartDate, _
                sAlarmStartTime, _
                sAlarmType, _
                sAlarmTypeShort, _
                lAlarmLevel, _
                sAlarmAction)

    End Sub

    ''' <summary>
    ''' Direct FX1K event read with the same fourteen parameters as cDXADVGetEventInfo.
    ''' </summary>
    Public Sub cFX1KGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, _
        ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, _
        ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, _
        ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, _
        ByRef sEventActTime As String, ByRef sEventActDataType As String _
        )

        FX1KGetEventInfo( _
                lhandle, _
                sFileName, _
                EventNo, _
                lEventScanNo, _
                sEventDate, _
                sEventTime, _
                sEventDataType, _
                lEventMessageNo, _
                lEventUserInfo, _
                sEventStr, _
                sEventUser, _
                sEventActDate, _
                sEventActTime, _
                sEventActDataType)

    End Sub

    ''' <summary>
    ''' Direct FX1K event list; bDemoVersion defaults to True and goes by reference.
    ''' </summary>
    Public Function cFX1KGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)

        Return FX1KGetEventInfoEx(lhandle, sFileName, bDemoVersion)

    End Function

    ''' <summary>
    ''' Direct FX1K measurement read filling the same parallel arrays as cDXADVGetMeasData.
    ''' </summary>
    Public Sub cFX1KGetMeasData( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef sChIndex() As String, _
        ByRef iValidNum As Integer, _
        ByRef iDecPoint() As Integer, _
        ByRef sDate() As String, _
        ByRef sTime() As String, _
        ByRef sTimeEasy() As String, _
        ByRef sTimeMsec() As String, _
        ByRef dDatamin(,) As Double, _
        ByRef dDatamax(,) As Double, _
        ByRef lChannelDataType() As Integer, _
        ByRef sDataAlarmStatus(,) As String, _
        ByRef lArrayLinearScaleFlag() As Integer, _
        Optional ByRef bEventFile As Boolean = False _
        )

        FX1KGetMeasData( _
                lhandle, _
                sFileName, _
                sChIndex, _
                iValidNum, _
                iDecPoint, _
                sDate, _
                sTime, _
                sTimeEasy, _
                sTimeMsec, _
                dDatamin, _
                dDatamax, _
                lChannelDataType, _
                sDataAlarmStatus, _
                lArrayLinearScaleFlag, _
                bEventFile)

    End Sub


    ''' <summary>
    ''' FX1K file-info reader without routing; the ListBox is passed ByRef.
    ''' </summary>
    Public Function cfkt_ReadFX1KFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadFX1KFileInfo(sFileName, obj_lstview)
    End Function

    ''' <summary>
    ''' Direct FX1K group read into three ByRef arrays.
    ''' </summary>
    Public Sub cFX1KGetGroupInfo( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef arGroupName() As String, _
        ByRef arGroupChannelCount() As Integer, _
        ByRef arGroupChannel() As String _
    )

        FX1KGetGroupInfo( _
                lhandle, _
                sFileName, _
                arGroupName, _
                arGroupChannelCount, _
                arGroupChannel)

    End Sub

    ''' <summary>
    ''' Direct FX1K measurement list with optional channel filters that default to Nothing.
    ''' </summary>
    Public Function cFX1KGetMeasDataEx( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef sDate() As String, _
        ByRef sTime() As String, _
        ByRef sTimeEasy() As String, _
        ByRef sTimeMsec() As String, _
        Optional ByRef sIncludeChannel() As String = Nothing, _
        Optional ByRef sExcludeChannel() As String = Nothing, _
        Optional ByRef bDemoVersion As Boolean = True _
        ) As List(Of cls_ListMeasurementValues)


        Return FX1KGetMeasDataEx( _
                lhandle, _
                sFileName, _
                sDate, _
                sTime, _
                sTimeEasy, _
                sTimeMsec, _
                sIncludeChannel, _
                sExcludeChannel, _
                bDemoVersion)

    End Function

    ''' <summary>
    ''' Direct FX1K alarm list; bDemoVersion defaults to True.
    ''' </summary>
    Public Function cFX1KGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)

        Return FX1KGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)

    End Function

#End Region


#End Region

#Region "DLLCXFileAccess"

    ''' <summary>
    ''' Opens a CX file and returns the routine's result with the handle ByRef; the CX names use
    ''' "open"/"close" in lower case and a separate close routine name.
    ''' </summary>
    Public Function cDllCXopenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        Return DllCXopenReadFile(FileName, handle)

    End Function


    ''' <summary>
    ''' Closes a handle obtained from cDllCXopenReadFile.
    ''' </summary>
    Public Sub cDllCXcloseReadFile(ByVal lHandle As Integer)
        DllCXcloseReadFile(lHandle)
    End Sub

    ''' <summary>
    ''' Forwards to sub_CXClearValues with no handle.
    ''' </summary>
    Public Sub cCXClearValues()
        sub_CXClearValues()
    End Sub


    ''' <summary>
    ''' CX header read with a handle typed as Integer. Unlike the DXADV header it has
    ''' control-channel and control and PV event counts, and it has no starting or dividing
    ''' condition. No optional parameters and no error handling.
    ''' </summary>
    Public Sub cCXGetInfo(
        ByVal lHandle As Integer, _
        ByVal sFileName As String, _
        ByRef lCRCStatus As Integer, _
        ByRef sFileType As String, _
        ByRef sDeviceType As String, _
        ByRef sSerialNo As String, _
        ByRef sFileMessage As String, _
        ByRef lMeasChannelCount As Integer, _
        ByRef lMathChannelCount As Integer, _
        ByRef lExtChannelCount As Integer, _
        ByRef lCtrlChannelCount As Integer, _
        ByRef lValidDataCount As Integer, _
        ByRef sStartTime As String, _
        ByRef sEndTime As String, _
        ByRef sSampleRate As String, _
        ByRef sTimeCorrect As String, _
        ByRef sTriggerDateTime As String, _
        ByRef sTriggerDate As String, _
        ByRef sTriggerTime As String, _
        ByRef lTriggerNo As Integer, _
        ByRef lUserInfo As Integer, _
        ByRef sStartUser As String, _
        ByRef sStopUser As String, _
        ByRef sStartedBy As String, _
        ByRef sStoppedBy As String, _
        ByRef lGroupNum As Integer, _
        ByRef lChInGrpNum As Integer, _
        ByRef sGroupName As String, _
        ByRef lAlarmNum As Integer, _
        ByRef lEventNum As Integer, _
        ByRef lBlockNum As Integer, _
        ByRef lAlarmON As Integer, _
        ByRef lAlarmLevels As Integer, _
        ByRef lCtrlEventNum As Integer, _
        ByRef lPVEventNum As Integer _
        )
        ' Every parameter is forwarded in declaration order; none is left out.
        CXGetInfo( _
                lHandle, _
                sFileName, _
                lCRCStatus, _
                sFileType, _
                sDeviceType, _
                sSerialNo, _
                sFileMessage, _
                lMeasChannelCount, _
                lMathChannelCount, _
                lExtChannelCount, _
                lCtrlChannelCount, _
                lValidDataCount, _
                sStartTime, _
                sEndTime, _
                sSampleRate, _
                sTimeCorrect, _
                sTriggerDateTime, _
                sTriggerDate, _
                sTriggerTime, _
                lTriggerNo, _
                lUserInfo, _
                sStartUser, _
                sStopUser, _
                sStartedBy, _
                sStoppedBy, _
                lGroupNum, _
                lChInGrpNum, _
                sGroupName, _
                lAlarmNum, _
                lEventNum, _
                lBlockNum, _
                lAlarmON, _
                lAlarmLevels, _
                lCtrlEventNum, _
                lPVEventNum)

    End Sub

    ''' <summary>
    ''' CX batch read with three level strings and a comment count instead of the comment and text
    ''' fields of the DXADV batch call.
    ''' </summary>
    Public Function cCXGetBatchInfo(
            ByVal lHandle As Integer, _
            ByVal sFileName As String, _
            ByRef lBatchFlag As Integer, _
            ByRef sBatchName As String, _
            ByRef lBatchNo As Integer, _
            ByRef sBatchApplication As String, _
            ByRef sBatchstartAction As String, _
            ByRef sBatchStartUser As String, _
            ByRef sBatchstopAction As String, _
            ByRef sBatchStopUser As String, _
            ByRef sBatchLevel1 As String, _
            ByRef sBatchLevel2 As String, _
            ByRef sBatchLevel3 As String, _
            ByRef lBatchCommentCount As Integer _
    ) As List(Of cls_ListBatchData)
        ' The batch list comes back as a List of cls_ListBatchData, the same element type the
        ' other batch calls return, so CloneBatchData works on all of them.
        Return CXGetBatchInfo( _
                    lHandle, _
                    sFileName, _
                    lBatchFlag, _
                    sBatchName, _
                    lBatchNo, _
                    sBatchApplication, _
                    sBatchstartAction, _
                    sBatchStartUser, _
                    sBatchstopAction, _
                    sBatchStopUser, _
                    sBatchLevel1, _
                    sBatchLevel2, _
                    sBatchLevel3, _
                    lBatchCommentCount _
                    )
    End Function


    ''' <summary>
    ''' CX channel read; the handle here is Long while the CX open gives an Integer handle, which
    ''' widens implicitly.
    ''' </summary>
    Public Sub cCXGetChDataInfo( _
                   ByVal lhandle As Long, _
                   ByVal sFileName As String, _
                   ByVal chIndex As Integer, _
                   ByRef iChannelNo As Short, _
                   ByRef sChannelName As String, _
                   ByRef sChannelTag As String, _
                   ByRef sChannelUnit As String, _
                   ByRef lChannelType As Integer, _
                   ByRef lChannelDecPoint As Integer, _
                   ByRef lChannelColor As Integer, _
                   ByRef dChannelMin As Double, _
                   ByRef dChannelMax As Double, _
                   ByRef lChannelyAxis As Integer, _
                   ByRef lChannellinScl As Integer, _
                   ByRef lChannellogMin As Integer, _
                   ByRef lChannellogMax As Integer, _
                   ByRef lChannelDataType As Integer _
                   )

        ' All channel outputs are passed by reference to CXGetChDataInfo.
        CXGetChDataInfo( _
                    lhandle, _
                    sFileName, _
                    chIndex, _
                    iChannelNo, _
                    sChannelName, _
                    sChannelTag, _
                    sChannelUnit, _
                    lChannelType, _
                    lChannelDecPoint, _
                    lChannelColor, _
                    dChannelMin, _
                    dChannelMax, _
                    lChannelyAxis, _
                    lChannellinScl, _
                    lChannellogMin, _
                    lChannellogMax, _
                    lChannelDataType)

    End Sub

#Region "DLLCXFileAccessFkt"
    ''' <summary>
    ''' CX element read returning an untyped Array.
    ''' </summary>
    Public Function cCXGetFileElements( _
        ByVal lhandle As Long, _
        ByVal sFileName As String) As Array

        Return CXGetFileElements(lhandle, sFileName)

    End Function


    ''' <summary>
    ''' CX alarm read with end and acknowledge details (number, date, time, action and user flag) on
    ''' top of the start fields of the DXADV alarm call.
    ''' </summary>
    Public Sub cCXGetAlarmInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer, _
       ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
       ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String, _
       ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, ByRef lAlarmAckNo As Integer, _
       ByRef sAlarmAckDate As String, ByRef sAlarmAckTime As String, ByRef sAlarmAckAction As String, ByRef sAlarmAckUserFlag As String _
       )

        ' All nineteen arguments go through in declaration order.
        CXGetAlarmInfo( _
                lHandle, _
                sFileName, _
                alarmNo, _
                lAlarmChannelNo, _
                lAlarmStartNo, _
                sAlarmStartDate, _
                sAlarmStartTime, _
                sAlarmType, _
                sAlarmTypeShort, _
                lAlarmLevel, _
                sAlarmAction, _
                lAlarmEndNo, _
                sAlarmEndDate, _
                sAlarmEndTime, _
                lAlarmAckNo, _
                sAlarmAckDate, _
                sAlarmAckTime, _
                sAlarmAckAction, _
                sAlarmAckUserFlag)

    End Sub

    ''' <summary>
    ''' CX alarm list; bDemoVersion defaults to True.
    ''' </summary>
    Public Function cCXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)

        Return CXGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
    End Function

    ''' <summary>
    ''' CX event read that returns a group number instead of the action date, time and data type
    ''' that DXADV events provide.
    ''' </summary>
    Public Sub cCXGetEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, _
        ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, _
        ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, _
        ByRef sEventStr As String, ByRef sEventUser As String, ByRef lEventGroupNo As Integer _
        )
        ' Forwards all eleven arguments unchanged.
        CXGetEventInfo( _
                lHandle, _
                sFileName, _
                EventNo, _
                lEventScanNo, _
                sEventDate, _
                sEventTime, _
                sEventDataType, _
                lEventMessageNo, _
                sEventStr, _
                sEventUser, _
                lEventGroupNo)

    End Sub

    ''' <summary>
    ''' CX event list; bDemoVersion defaults to True and goes by reference.
    ''' </summary>
    Public Function cCXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)

        Return CXGetEventInfoEx(lhandle, sFileName, bDemoVersion)

    End Function


    ''' <summary>
    ''' CX measurement read filling the same parallel arrays as the DXADV and FX1K versions;
    ''' bEventFile defaults to False.
    ''' </summary>
    Public Sub cCXGetMeasData(ByVal lhandle As Long, ByVal sFileName As String, _
        ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, _
        ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
        ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, ByRef lChannelDataType() As Integer, _
        ByRef sDataAlarmStatus(,) As String, ByRef lArrayLinearScaleFlag() As Integer _
        , Optional ByRef bEventFile As Boolean = False _
        )

        CXGetMeasData( _
                        lhandle, _
                        sFileName, _
                        sChIndex, _
                        iValidNum, _
                        iDecPoint, _
                        sDate, _
                        sTime, _
                        sTimeEasy, _
                        sTimeMsec, _
                        dDatamin, _
                        dDatamax, _
                        lChannelDataType, _
                        sDataAlarmStatus, _
                        lArrayLinearScaleFlag, _
                        bEventFile _
                        )


    End Sub



    ''' <summary>
    ''' CX time formatting into the ByRef optional strings; omitted ones are discarded temporaries.
    ''' </summary>
    Public Sub cDisplayTimeCX( _
       ByVal timeSec As Integer, _
       ByVal timemsec As Integer, _
       Optional ByRef sDateTime As String = "", _
       Optional ByRef sDate As String = "", _
       Optional ByRef sTime As String = "", _
       Optional ByRef sTimeEasy As String = "", _
       Optional ByRef sTimeMsec As String = "" _
       )

        DisplayTimeCX( _
                        timeSec, _
                        timemsec, _
                        sDateTime, _
                        sDate, _
                        sTime, _
                        sTimeEasy, _
                        sTimeMsec)
    End Sub

    ''' <summary>
    ''' CX file-info reader; may write into the ByRef ListBox.
    ''' </summary>
    Public Function cfkt_ReadCXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadCXFileInfo(sFileName, obj_lstview)
    End Function


    ''' <summary>
    ''' Reads one control-mode record, selected by CtrlModeNo, into sixteen ByRef values; no other
    ''' file family in this class has this call.
    ''' </summary>
    Public Sub cCXGetCtrlModeInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal CtrlModeNo As Integer, _
       ByRef lCtrlModeDataNo As Integer, ByRef sCtrlModeDate As String, ByRef sCtrlModeTime As String, _
       ByRef sCtrlModeProgRun As String, ByRef sCtrlModeHold As String, ByRef sCtrlModeWait As String, _
       ByRef sCtrlModeAdv As String, ByRef sCtrlModeProgExsit As String, ByRef lCtrlModeLoopNo As Integer, _
       ByRef sCtrlModeRun As String, ByRef sCtrlModeChangeMode As String, ByRef sCtrlModeStatus As String, _
       ByRef sCtrlModeTag As String, ByRef sCtrModeComment As String, ByRef sCtrlModeRemote As String _
       )
        CXGetCtrlModeInfo( _
                        lHandle, _
                        sFileName, _
                        CtrlModeNo, _
                        lCtrlModeDataNo, _
                        sCtrlModeDate, _
                        sCtrlModeTime, _
                        sCtrlModeProgRun, _
                        sCtrlModeHold, _
                        sCtrlModeWait, _
                        sCtrlModeAdv, _
                        sCtrlModeProgExsit, _
                        lCtrlModeLoopNo, _
                        sCtrlModeRun, _
                        sCtrlModeChangeMode, _
                        sCtrlModeStatus, _
                        sCtrlModeTag, _
                        sCtrModeComment, _
                        sCtrlModeRemote)

    End Sub

    ''' <summary>
    ''' Reads one PV event, selected by EventNo, with on and off data numbers, dates and times plus
    ''' type, level, loop and kind.
    ''' </summary>
    Public Sub cCXGetTPVEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, _
       ByRef lEventOnDataNo As Integer, ByRef sEventOnDate As String, ByRef sEventOnTime As String, _
       ByRef lEventOffDataNo As Integer, ByRef sEventOffDate As String, ByRef sEventOffTime As String, _
       ByRef sEventType As String, ByRef lEventLevel As Integer, ByRef lEventLoopNo As Integer, _
       ByRef sEventKind As String _
       )
        CXGetTPVEventInfo( _
                        lHandle, _
                        sFileName, _
                        EventNo, _
                        lEventOnDataNo, _
                        sEventOnDate, _
                        sEventOnTime, _
                        lEventOffDataNo, _
                        sEventOffDate, _
                        sEventOffTime, _
                        sEventType, _
                        lEventLevel, _
                        lEventLoopNo, _
                        sEventKind)

    End Sub

#End Region

#Region "Groups"

    ''' <summary>
    ''' CX group read into three ByRef arrays.
    ''' </summary>
    Public Sub cCXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, _
        ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String _
    )

        CXGetGroupInfo( _
                        lhandle, _
                        sFileName, _
                        arGroupName, _
                        arGroupChannelCount, _
                        arGroupChannel)

    End Sub

#End Region


    ''' <summary>
    ''' CX measurement list with optional include and exclude channel arrays that default to
    ''' Nothing.
    ''' </summary>
    Public Function cCXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, _
        ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
        Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, _
        Optional ByRef bDemoVersion As Boolean = True _
        ) As List(Of cls_ListMeasurementValues)


        Return CXGetMeasDataEx( _
                        lhandle, _
                        sFileName, _
                        sDate, _
                        sTime, _
                        sTimeEasy, _
                        sTimeMsec, _
                        sIncludeChannel, _
                        sExcludeChannel, _
                        bDemoVersion)

    End Function


#End Region

#Region "DLLDXFileAcces"
    ''' <summary>
    ''' Opens a DX file; the handle is written back ByRef, although most DX calls below take only
    ''' the file name.
    ''' </summary>
    Public Function cDllDXOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        Return DllDXopenReadFile(FileName, handle)

    End Function

    ''' <summary>
    ''' Closes the handle from cDllDXOpenReadFile.
    ''' </summary>
    Public Sub cDllDXcloseReadFile(ByVal lHandle As Integer)
        DllDXcloseReadFile(lHandle)
    End Sub

    ''' <summary>
    ''' Forwards to sub_DXClearValues with no handle.
    ''' </summary>
    Public Sub cDXClearValues()
        sub_DXClearValues()
    End Sub

    ''' <summary>
    ''' The DX header read takes only the file name and no handle, and returns batch fields
    ''' (supervisor, manager, comment user and time, three comments) as part of the header.
    ''' </summary>
    Public Sub cDXGetInfo(ByVal sFileName As String, _
           ByRef lCRCStatus As Integer, _
           ByRef sFileType As String, _
           ByRef sDeviceType As String, _
           ByRef sSerialNo As String, _
           ByRef sFileMessage As String, _
           ByRef lMeasChannelCount As Integer, _
           ByRef lMathChannelCount As Integer, _
           ByRef lExtChannelCount As Integer, _
           ByRef lValidDataCount As Integer, _
           ByRef sStartTime As String, _
           ByRef sEndTime As String, _
           ByRef sSampleRate As String, _
           ByRef sTimeCorrect As String, _
           ByRef sTriggerDateTime As String, _
           ByRef sTriggerDate As String, _
           ByRef sTriggerTime As String, _
           ByRef lTriggerNo As Integer, _
           ByRef lUserInfo As Integer, _
           ByRef sStartUser As String, _
           ByRef sStopUser As String, _
           ByRef sStartedBy As String, _
           ByRef sStoppedBy As String, _
           ByRef sStartingCond As String, _
           ByRef sDividingCond As String, _
           ByRef lGroupNum As Integer, _
           ByRef lChInGrpNum As Integer, _
           ByRef sGroupName As String, _
           ByRef lAlarmNum As Integer, _
           ByRef lEventNum As Integer, _
           ByRef lBlockNum As Integer, _
           ByRef lAlarmON As Integer, _
           ByRef lAlarmLevels As Integer, _
           ByRef lBatchFlag As Integer, _
           ByRef sBatchApplication As String, _
           ByRef sBatchSupervisor As String, _
           ByRef sBatchManager As String, _
           ByRef sBatchName As String, _
           ByRef lBatchNo As Integer, _
           ByRef sBatchCommentUser As String, _
           ByRef sBatchCommentTime As String, _
           ByRef sBatchComment1 As String, _
           ByRef sBatchComment2 As String, _
           ByRef sBatchComment3 As String _
       )

        ' The two empty arguments at the end leave the routine's trailing optional parameters at
        ' their own defaults.
        DXGetInfo(sFileName, _
                lCRCStatus, _
                sFileType, _
                sDeviceType, _
                sSerialNo, _
                sFileMessage, _
                lMeasChannelCount, _
                lMathChannelCount, _
                lExtChannelCount, _
                lValidDataCount, _
                sStartTime, _
                sEndTime, _
                sSampleRate, _
                sTimeCorrect, _
                sTriggerDateTime, _
                sTriggerDate, _
                sTriggerTime, _
                lTriggerNo, _
                lUserInfo, _
                sStartUser, _
                sStopUser, _
                sStartedBy, _
                sStoppedBy, _
                sStartingCond, _
                sDividingCond, _
                lGroupNum, _
                lChInGrpNum, _
                sGroupName, _
                lAlarmNum, _
                lEventNum, _
                lBlockNum, _
                lAlarmON, _
                lAlarmLevels, _
                lBatchFlag, _
                sBatchApplication, _
                sBatchSupervisor, _
                sBatchManager, _
                sBatchName, _
                lBatchNo, _
                sBatchCommentUser, _
                sBatchCommentTime, _
                sBatchComment1, _
                sBatchComment2, _
                sBatchComment3, _
                , _
                )

    End Sub


    ''' <summary>
    ''' DX channel read by file name and chIndex with no handle; it has no channel data type output,
    ''' unlike the DXADV, FX1K, CX and GX channel reads.
    ''' </summary>
    Public Sub cDXGetChDataInfo(ByVal sFileName As String, ByVal chIndex As Integer, _
           ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, _
           ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, _
           ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, _
           ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, _
           ByRef lChannellogMax As Integer _
           )
        DXGetChDataInfo(sFileName, _
                chIndex, _
                iChannelNo, _
                sChannelName, _
                sChannelTag, _
                sChannelUnit, _
                lChannelType, _
                lChannelDecPoint, _
                lChannelColor, _
                dChannelMinVal, _
                dChannelMaxVal, _
                lChannelyAxis, _
                lChannellinScl, _
                lChannellogMin, _
                lChannellogMax)
    End Sub

#Region "DLLDXFileAccessFkt"

    ''' <summary>
    ''' DX element read by file name alone.
    ''' </summary>
    Public Function cDXGetFileElements(ByVal sFileName As String) As Array
        Return DXGetFileElements(sFileName)
    End Function


    ''' <summary>
    ''' DX measurement read by file name only. It fills the date, time, min and max arrays but no
    ''' data type, alarm status or scale flag arrays.
    ''' </summary>
    Public Sub cDXGetMeasData(ByVal sFileName As String, _
        ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, _
        ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
        ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, _
        Optional ByRef bEventFile As Boolean = False _
        )

        DXGetMeasData( _
                sFileName, _
                sChIndex, _
                iValidNum, _
                iDecPoint, _
                sDate, _
                sTime, _
                sTimeEasy, _
                sTimeMsec, _
                dDatamin, _
                dDatamax, _
                bEventFile)

    End Sub


    ''' <summary>
    ''' DX file-info reader; may write into the ByRef ListBox.
    ''' </summary>
    Public Function cfkt_ReadDXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadDXFileInfo(sFileName, obj_lstview)
    End Function

    ''' <summary>
    ''' DX event read by file name and EventNo, without the action date, time and type outputs of
    ''' the DXADV version.
    ''' </summary>
    Public Sub cDXGetEventInfo(ByVal sFileName As String, ByVal EventNo As Integer, _
        ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, _
        ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, _
        ByRef sEventStr As String, ByRef sEventUser As String _
        )
        DXGetEventInfo( _
                sFileName, _
                EventNo, _
                lEventScanNo, _
                sEventDate, _
                sEventTime, _
                sEventDataType, _
                lEventMessageNo, _
                lEventUserInfo, _
                sEventStr, _
                sEventUser)

    End Sub

    ''' <summary>
    ''' Unlike the other DX calls, the event list takes a handle as well as the file name;
    ''' bDemoVersion defaults to True.
    ''' </summary>
    Public Function cDXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Return DXGetEventInfoEx(lhandle, sFileName, bDemoVersion)
    End Function


    ''' <summary>
    ''' DX alarm read by file name, with end number, date and time but no short type or action text.
    ''' </summary>
    Public Sub cDXGetAlarmInfo(ByVal sFileName As String, ByVal alarmNo As Integer, _
       ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
       ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, _
       ByRef sAlarmType As String, ByRef lAlarmLevel As Integer _
       )
        DXGetAlarmInfo(sFileName, _
                alarmNo, _
                lAlarmChannelNo, _
                lAlarmStartNo, _
                sAlarmStartDate, _
                sAlarmStartTime, _
                lAlarmEndNo, _
                sAlarmEndDate, _
                sAlarmEndTime, _
                sAlarmType, _
                lAlarmLevel)

    End Sub

    ''' <summary>
    ''' DX alarm list with a handle; bDemoVersion defaults to True.
    ''' </summary>
    Public Function cDXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)
        Return DXGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)
    End Function

    ''' <summary>
    ''' Forwards to fkt_StrFilter; PassThru defaults to False when omitted.
    ''' </summary>
    Public Function cfkt_StrFilter(text As String, Chars As String, Optional PassThru As Boolean = False) As String
        Return fkt_StrFilter(text, Chars, PassThru)
    End Function

    ''' <summary>
    ''' Forwards to fkt_TrimNull; sValue is passed ByRef, so the routine may also change the
    ''' caller's string.
    ''' </summary>
    Public Function cfkt_TrimNull(ByRef sValue As String) As String
        Return fkt_TrimNull(sValue)
    End Function


    ''' <summary>
    ''' DX group read; this one takes a handle, unlike the DX header and channel reads.
    ''' </summary>
    Public Sub cDXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, _
        ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String _
    )

        DXGetGroupInfo(lhandle, _
            sFileName, _
            arGroupName, _
            arGroupChannelCount, _
            arGroupChannel)

    End Sub


    ''' <summary>
    ''' DX measurement list with a handle and optional channel filters that default to Nothing.
    ''' </summary>
    Public Function cDXGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, _
        ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
        Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, _
        Optional ByRef bDemoVersion As Boolean = True _
        ) As List(Of cls_ListMeasurementValues)


        Return DXGetMeasDataEx( _
                lhandle, _
                sFileName, _
                sDate, _
                sTime, _
                sTimeEasy, _
                sTimeMsec, _
                sIncludeChannel, _
                sExcludeChannel, _
                bDemoVersion)

    End Function

#End Region

#End Region

#Region "DLLDXPFileAcces"

    ''' <summary>
    ''' The DXP open takes fileType as a ByRef argument in addition to the handle, so the routine
    ''' can read or write it.
    ''' </summary>
    Public Function cDllDXPopenReadFile(ByVal filename As String, ByRef fileType As Integer, ByRef Handle As Integer) As Integer
        Return DllDXPopenReadFile(filename, fileType, Handle)

    End Function

    ''' <summary>
    ''' Closes the handle from cDllDXPopenReadFile.
    ''' </summary>
    Public Sub cDllDXPcloseReadFile(ByVal lHandle As Integer)
        DllDXPcloseReadFile(lHandle)
    End Sub

    ''' <summary>
    ''' Forwards to sub_DXPClearValues with no handle.
    ''' </summary>
    Public Sub cDXPClearValues()
        sub_DXPClearValues()
    End Sub

    ''' <summary>
    ''' DXP header read; it has a user flag and an operation log count but no external channel count
    ''' and no block count.
    ''' </summary>
    Public Sub cDXPGetInfo(ByVal lHandle As Integer, ByVal sFileName As String, _
           ByRef lCRCStatus As Integer, _
           ByRef sFileType As String, _
           ByRef sDeviceType As String, _
           ByRef sSerialNo As String, _
           ByRef sFileMessage As String, _
           ByRef lMeasChannelCount As Integer, _
           ByRef lMathChannelCount As Integer, _
           ByRef lValidDataCount As Integer, _
           ByRef sStartTime As String, _
           ByRef sEndTime As String, _
           ByRef sSampleRate As String, _
           ByRef sTimeCorrect As String, _
           ByRef sTriggerDateTime As String, _
           ByRef sTriggerDate As String, _
           ByRef sTriggerTime As String, _
           ByRef lTriggerNo As Integer, _
           ByRef lUserInfo As Integer, _
           ByRef sStartUser As String, _
           ByRef sStopUser As String, _
           ByRef sStartedBy As String, _
           ByRef sStoppedBy As String, _
           ByRef sStartingCond As String, _
           ByRef sDividingCond As String, _
           ByRef lGroupNum As Integer, _
           ByRef lChInGrpNum As Integer, _
           ByRef sGroupName As String, _
           ByRef lAlarmNum As Integer, _
           ByRef lEventNum As Integer, _
           ByRef lUserFlag As Integer, _
           ByRef lAlarmON As Integer, _
           ByRef lAlarmLevels As Integer, _
           ByRef lOperatinLogNum As Integer _
       )
        ' The two empty trailing arguments keep DXPGetInfo's last optional parameters at their own
        ' defaults.
        DXPGetInfo( _
                lHandle, _
                sFileName, _
                lCRCStatus, _
                sFileType, _
                sDeviceType, _
                sSerialNo, _
                sFileMessage, _
                lMeasChannelCount, _
                lMathChannelCount, _
                lValidDataCount, _
                sStartTime, _
                sEndTime, _
                sSampleRate, _
                sTimeCorrect, _
                sTriggerDateTime, _
                sTriggerDate, _
                sTriggerTime, _
                lTriggerNo, _
                lUserInfo, _
                sStartUser, _
                sStopUser, _
                sStartedBy, _
                sStoppedBy, _
                sStartingCond, _
                sDividingCond, _
                lGroupNum, _
                lChInGrpNum, _
                sGroupName, _
                lAlarmNum, _
                lEventNum, _
                lUserFlag, _
                lAlarmON, _
                lAlarmLevels, _
                lOperatinLogNum, _
                , _
                )
    End Sub

    ''' <summary>
    ''' DXP batch read with supervisor and manager fields, three comment user and time pairs and a
    ''' comment count, but none of the text fields of the DXADV call.
    ''' </summary>
    Public Function cDXPGetBatchInfo(ByVal lHandle As Integer, ByVal sFileName As String, _
        ByRef lBatchFlag As Integer, ByRef sBatchName As String, ByRef lBatchNo As Integer, _
        ByRef sBatchApplication As String, ByRef sBatchSupervisor As String, ByRef sBatchManager As String, _
        ByRef sBatchComment1 As String, ByRef sBatchComment2 As String, ByRef sBatchComment3 As String, _
        ByRef sBatchCMMTusername1 As String, ByRef sBatchCMMTTime1 As String, _
        ByRef sBatchCMMTusername2 As String, ByRef sBatchCMMTTime2 As String, _
        ByRef sBatchCMMTusername3 As String, ByRef sBatchCMMTTime3 As String, _
        ByRef lCommentNumbers As Integer _
    ) As List(Of cls_ListBatchData)
        Return DXPGetBatchInfo( _
                    lHandle, _
                    sFileName, _
                    lBatchFlag, _
                    sBatchName, _
                    lBatchNo, _
                    sBatchApplication, _
                    sBatchSupervisor, _
                    sBatchManager, _
                    sBatchComment1, _
                    sBatchComment2, _
                    sBatchComment3, _
                    sBatchCMMTusername1, _
                    sBatchCMMTTime1, _
                    sBatchCMMTusername2, _
                    sBatchCMMTTime2, _
                    sBatchCMMTusername3, _
                    sBatchCMMTTime3, _
                    lCommentNumbers _
                    )
    End Function


    ''' <summary>
    ''' DXP channel read with an Integer handle; like the DX version it has no channel data type
    ''' output.
    ''' </summary>
    Public Sub cDXPGetChDataInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal chIndex As Integer, _
           ByRef iChannelNo As Short, ByRef sChannelName As String, ByRef sChannelTag As String, _
           ByRef sChannelUnit As String, ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, _
           ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, _
           ByRef lChannelyAxis As Integer, ByRef lChannellinScl As Integer, ByRef lChannellogMin As Integer, _
           ByRef lChannellogMax As Integer _
           )
        DXPGetChDataInfo( _
                        lHandle, _
                        sFileName, _
                        chIndex, _
                        iChannelNo, _
                        sChannelName, _
                        sChannelTag, _
                        sChannelUnit, _
                        lChannelType, _
                        lChannelDecPoint, _
                        lChannelColor, _
                        dChannelMinVal, _
                        dChannelMaxVal, _
                        lChannelyAxis, _
                        lChannellinScl, _
                        lChannellogMin, _
                        lChannellogMax _
                        )
    End Sub

#Region "DLLDXPFileAccessFkt"

    ''' <summary>
    ''' DXP element read returning an untyped Array.
    ''' </summary>
    Public Function cDXPGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Return DXPGetFileElements(lhandle, sFileName)
    End Function

    ''' <summary>
    ''' DXP alarm read with end and acknowledge data, including an acknowledge user flag as Integer
    ''' and an acknowledge user name.
    ''' </summary>
    Public Sub cDXPGetAlarmInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer, _
       ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
       ByRef lAlarmEndNo As Integer, ByRef sAlarmEndDate As String, ByRef sAlarmEndTime As String, _
       ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, _
       ByRef lAlarmAckNo As Integer, ByRef sAlarmAckDate As String, ByRef sAlarmAckTime As String, _
       ByRef lAlarmAckUserFlag As Integer, ByRef sAlarmAckUser As String _
       )
        DXPGetAlarmInfo( _
                lHandle, _
                sFileName, _
                alarmNo, _
                lAlarmChannelNo, _
                lAlarmStartNo, _
                sAlarmStartDate, _
                sAlarmStartTime, _
                lAlarmEndNo, _
                sAlarmEndDate, _
                sAlarmEndTime, _
                sAlarmType, _
                sAlarmTypeShort, _
                lAlarmLevel, _
                lAlarmAckNo, _
                sAlarmAckDate, _
                sAlarmAckTime, _
                lAlarmAckUserFlag, _
                sAlarmAckUser _
                )
    End Sub

    ''' <summary>
    ''' DXP event read with a handle; the same outputs as the DX event read.
    ''' </summary>
    Public Sub cDXPGetEventInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal EventNo As Integer, _
        ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, _
        ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, _
        ByRef sEventStr As String, ByRef sEventUser As String _
        )
        DXPGetEventInfo( _
                        lHandle, _
                        sFileName, _
                        EventNo, _
                        lEventScanNo, _
                        sEventDate, _
                        sEventTime, _
                        sEventDataType, _
                        lEventMessageNo, _
                        lEventUserInfo, _
                        sEventStr, _
                        sEventUser _
                        )
    End Sub

    ''' <summary>
    ''' DXP event list; bDemoVersion defaults to True.
    ''' </summary>
    Public Function cDXPGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)
        Return DXPGetEventInfoEx(lhandle, sFileName, bDemoVersion)
    End Function


    ''' <summary>
    ''' DXP measurement read filling date, time, min and max arrays only.
    ''' </summary>
    Public Sub cDXPGetMeasData(ByVal lHandle As Integer, ByVal sFileName As String, _
        ByRef sChIndex() As String, ByRef iValidNum As Integer, ByRef iDecPoint() As Integer, ByRef sDate() As String, _
        ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
        ByRef dDatamin(,) As Double, ByRef dDatamax(,) As Double, _
        Optional ByRef bEventFile As Boolean = False _
        )
        DXPGetMeasData(lHandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, sTime, sTimeEasy, sTimeMsec, dDatamin, dDatamax, bEventFile)
    End Sub

    ''' <summary>
    ''' DXP time formatting into the ByRef optional strings.
    ''' </summary>
    Public Sub cDisplayTimeDXP( _
       ByVal timeSec As Integer, _
       ByVal timemsec As Integer, _
       Optional ByRef sDateTime As String = "", _
       Optional ByRef sDate As String = "", _
       Optional ByRef sTime As String = "", _
       Optional ByRef sTimeEasy As String = "", _
       Optional ByRef sTimeMsec As String = "" _
       )
        DisplayTimeDXP( _
        timeSec, _
        timemsec, _
        sDateTime, _
        sDate, _
        sTime, _
        sTimeEasy, _
        sTimeMsec)
    End Sub

    ''' <summary>
    ''' DXP file-info reader; may write into the ByRef ListBox.
    ''' </summary>
    Public Function cfkt_ReadDXPFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadDXPFileInfo(sFileName, obj_lstview)
    End Function

    ''' <summary>
    ''' Fills parallel ByRef arrays for the operating log, one entry per index across date, time,
    ''' numbers, input type, action texts and user name; lOpeLogNum comes back ByRef with them.
    ''' </summary>
    Public Sub cDXPGetOperatingLogInf(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lOpeLogNum As Integer, ByRef sOpeDate() As String, ByRef sOpeTime() As String, _
                                     ByRef lLogNo() As Integer, ByRef lLogNoSerial() As Integer, ByRef lConfigSerial() As Integer, ByRef lDataNo() As Integer, _
                                     ByRef sInputType() As String, ByRef sOpeAction() As String, ByRef sOpeActionShort() As String, ByRef sUserName() As String)
        DXPGetOperatingLogInf(lHandle, sFileName, lOpeLogNum, sOpeDate, sOpeTime, lLogNo, lLogNoSerial, lConfigSerial, lDataNo, sInputType, sOpeAction, sOpeActionShort, sUserName)

    End Sub

    ''' <summary>
    ''' Reads signature data into single ByRef values: level number, user, status, comment, date,
    ''' time and a further signature string.
    ''' </summary>
    Public Sub cDXPGetSignData(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lSignLevelNo As Integer, ByRef sSignUserName As String, ByRef sSignSts As String, _
                               ByRef sSignComment As String, ByRef sDate As String, ByRef sTime As String, ByRef sSignHard As String)
        DXPGetSignData(lHandle, sFileName, lSignLevelNo, sSignUserName, sSignSts, sSignComment, sDate, sTime, sSignHard)

    End Sub

    ''' <summary>
    ''' DXP group read into three ByRef arrays.
    ''' </summary>
    Public Sub cDXPGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)

        DXPGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)
    End Sub

    ''' <summary>
    ''' DXP user read; returns the routine's Boolean and fills name, ID and password arrays ByRef.
    ''' </summary>
    Public Function cDXPGetUserInfo(ByRef sFileName As String, ByRef sUserName() As String, ByRef sUserID() As String, ByRef sUserPW() As String) As Boolean
        Return DXPGetUserInfo(sFileName, sUserName, sUserID, sUserPW)
    End Function


    ''' <summary>
    ''' DXP measurement list with optional channel filters and bDemoVersion defaulting to True.
    ''' </summary>
    Public Function cDXPGetMeasDataEx(ByVal lhandle As Long, ByVal sFileName As String, _
                                      ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
                                      Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, _
                                      Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListMeasurementValues)
        Return DXPGetMeasDataEx(lhandle, sFileName, sDate, sTime, sTimeEasy, sTimeMsec, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function


#End Region

#End Region

#Region "DLLMXFileAccess"
    ''' <summary>
    ''' Opens an MX file, returning the routine's result with the handle ByRef.
    ''' </summary>
    Public Function cDllMXOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        Return DllMXOpenReadFile(FileName, handle)
    End Function

    ''' <summary>
    ''' Closes the handle from cDllMXOpenReadFile.
    ''' </summary>
    Public Sub cDllMXCloseReadFile(ByVal lHandle As Integer)
        DllMXCloseReadFile(lHandle)
    End Sub

    ''' <summary>
    ''' Forwards to sub_MXClearValues with no handle.
    ''' </summary>
    Public Sub cMXClearValues()
        sub_MXClearValues()
    End Sub

    ''' <summary>
    ''' MX header read with its own field set (status, post, start and stop reason, creator, unit
    ''' count). The optional reference file count is a Long, and the start time in seconds and
    ''' milliseconds comes back as strings.
    ''' </summary>
    Public Sub cMXGetInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByRef lCRCStatus As Integer, ByRef sFileType As String, _
     ByRef sDeviceType As String, ByRef sSerialNo As String, ByRef sFileStatus As String, ByRef sPost As String, ByRef sFileMessage As String, ByRef lMeasChannelCount As Integer, ByRef lValidDataCount As Integer, _
     ByRef sValidDataCount As String, ByRef sStartDate As String, ByRef sEndDate As String, ByRef sSampleRate As String, ByRef sStartReason As String, ByRef sStopReason As String, ByRef sCreator As String, _
     ByRef lGroupNum As Integer, ByRef lChInGrpNum As Integer, ByRef sGroupName As String, ByRef lAlarmNum As Integer, ByRef lEventNum As Integer, ByRef lUserFlag As Integer, ByRef lUnitNum As Integer, _
     ByRef sStartTimeMsec As String, ByRef sEndTimeMsec As String, _
     Optional ByRef lRefFileNum As Long = 0, Optional ByRef sStartTimeEasy As String = "", Optional ByRef sEndTimeEasy As String = "", _
     Optional ByRef sStartTimeInSec As String = "", Optional ByRef sStartTimeInMSec As String = "" _
     )
        ' All optionals are forwarded, so whatever the caller supplies or the defaults flow
        ' straight into MXGetInfo.
        MXGetInfo(lHandle, sFileName, lCRCStatus, sFileType, sDeviceType, sSerialNo, sFileStatus, sPost, sFileMessage, lMeasChannelCount, lValidDataCount, sValidDataCount, _
     sStartDate, sEndDate, sSampleRate, sStartReason, sStopReason, sCreator, lGroupNum, lChInGrpNum, sGroupName, lAlarmNum, lEventNum, lUserFlag, lUnitNum, _
     sStartTimeMsec, sEndTimeMsec, lRefFileNum, sStartTimeEasy, sEndTimeEasy, sStartTimeInSec, sStartTimeInMSec)

    End Sub

    ''' <summary>
    ''' MX channel read that returns a channel comment instead of a name, plus origin and range min
    ''' and max pairs.
    ''' </summary>
    Public Sub cMXGetChDataInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal lChIndex As Integer, ByRef iChannelNo As Short, ByRef sChannelComment As String, ByRef sChannelTag As String, ByRef sChannelUnit As String, _
       ByRef lChannelType As Integer, ByRef lChannelDecPoint As Integer, ByRef lChannelColor As Integer, ByRef dChannelMinVal As Double, ByRef dChannelMaxVal As Double, ByRef dChannelOriginMin As Double, ByRef dChannelOriginMax As Double, _
       ByRef dChannelRangeMin As Double, ByRef dChannelRangeMax As Double)
        MXGetChDataInfo(lHandle, sFileName, lChIndex, iChannelNo, sChannelComment, sChannelTag, sChannelUnit, lChannelType, lChannelDecPoint, lChannelColor, dChannelMinVal, dChannelMaxVal, _
                                dChannelOriginMin, dChannelOriginMax, dChannelRangeMin, dChannelRangeMax)

    End Sub

#Region "DLLMXFileFkt"

    ''' <summary>
    ''' MX element read returning an untyped Array.
    ''' </summary>
    Public Function cMXGetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Return MXGetFileElements(lhandle, sFileName)
    End Function


    ''' <summary>
    ''' MX alarm read with channel, type, short type and the on and off values as Double; there are
    ''' no dates or times.
    ''' </summary>
    Public Sub cMXGetAlarmInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal alarmNo As Integer, _
       ByRef lAlarmChannelNo As Integer, ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef dAlarmOnValue As Double, ByRef dAlarmOffValue As Double _
       )
        MXGetAlarmInfo(lHandle, sFileName, alarmNo, lAlarmChannelNo, sAlarmType, sAlarmTypeShort, dAlarmOnValue, dAlarmOffValue)
    End Sub

    ''' <summary>
    ''' Reads one mark record, selected by MarkNo: colour, data type, group as Short and message.
    ''' </summary>
    Public Sub cMXGetMarkInfo(ByVal lHandle As Integer, ByVal sFileName As String, ByVal MarkNo As Integer, ByRef lMarkColor As Integer, ByRef sMarkDataType As String, ByRef iMarkGroup As Short, ByRef sMarkMessage As String)
        MXGetMarkInfo(lHandle, sFileName, MarkNo, lMarkColor, sMarkDataType, iMarkGroup, sMarkMessage)
    End Sub


    ''' <summary>
    ''' MX measurement read with a single two-dimensional value array dDatamin and no max array or
    ''' scale flags.
    ''' </summary>
    Public Sub cMXGetMeasData(ByVal lHandle As Integer, ByVal sFileName As String, ByRef sChIndex() As String, ByRef iValidNum As Integer, _
    ByRef iDecPoint() As Integer, ByRef sDate() As String, ByRef sTime() As String, ByRef sTimeEasy() As String, ByRef sTimeMsec() As String, _
    ByRef dDatamin(,) As Double, ByRef lChannelDataType() As Integer, ByRef sDataAlarmStatus(,) As String, _
    Optional ByRef bEventFile As Boolean = False _
    )
        MXGetMeasData(lHandle, sFileName, sChIndex, iValidNum, iDecPoint, sDate, _
                sTime, sTimeEasy, sTimeMsec, dDatamin, lChannelDataType, sDataAlarmStatus, bEventFile)

    End Sub

    ''' <summary>
    ''' Despite the DX in its name, this wrapper formats through DisplayTimeMX.
    ''' </summary>
    Public Sub cDisplayTimeDX( _
       ByVal timeSec As Integer, _
       ByVal timemsec As Integer, _
       Optional ByRef sDateTime As String = "", _
       Optional ByRef sDate As String = "", _
       Optional ByRef sTime As String = "", _
       Optional ByRef sTimeEasy As String = "", _
       Optional ByRef sTimeMsec As String = "" _
       )
        ' The ByRef optional strings are forwarded, so the MX routine's results reach the caller
        ' for every argument supplied.
        DisplayTimeMX(timeSec, timemsec, sDateTime, sDate, sTime, sTimeEasy, sTimeMsec)

    End Sub

    ''' <summary>
    ''' MX file-info reader; may write into the ByRef ListBox.
    ''' </summary>
    Public Function cfkt_ReadMXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadMXFileInfo(sFileName, obj_lstview)
    End Function


    ''' <summary>
    ''' Forwards to fkt_DateTimeToMsec and returns its Integer; sDate defaults to an empty string
    ''' when omitted.
    ''' </summary>
    Public Function cfkt_DateTimeToMsec(ByRef sTimeMsec As String, Optional ByRef sDate As String = "") As Integer
        Return fkt_DateTimeToMsec(sTimeMsec, sDate)
    End Function

#End Region


#Region "Groups"

    ''' <summary>
    ''' MX group read into three ByRef arrays.
    ''' </summary>
    Public Sub cMXGetGroupInfo(ByVal lhandle As Long, ByVal sFileName As String, ByRef arGroupName() As String, ByRef arGroupChannelCount() As Integer, ByRef arGroupChannel() As String)

        MXGetGroupInfo(lhandle, sFileName, arGroupName, arGroupChannelCount, arGroupChannel)
    End Sub

    ''' <summary>
    ''' MX measurement list with optional channel filters and bDemoVersion defaulting to True.
    ''' </summary>
    Public Function cMXGetMeasDataEx( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef sDate() As String, _
        ByRef sTime() As String, _
        ByRef sTimeEasy() As String, _
        ByRef sTimeMsec() As String, _
        Optional ByRef sIncludeChannel() As String = Nothing, _
        Optional ByRef sExcludeChannel() As String = Nothing, _
        Optional ByRef bDemoVersion As Boolean = True _
        ) As List(Of cls_ListMeasurementValues)

        Return MXGetMeasDataEx( _
                    lhandle, _
                    sFileName, _
                    sDate, _
                    sTime, _
                    sTimeEasy, _
                    sTimeMsec, _
                    sIncludeChannel, _
                    sExcludeChannel, _
                    bDemoVersion)

    End Function

#End Region

#End Region


    ''' <summary>
    ''' DL850 element read; this family has no open, close or info wrappers in this class.
    ''' </summary>
    Public Function cDL850GetFileElements(ByVal lhandle As Long, ByVal sFileName As String) As Array
        Return DL850GetFileElements(lhandle, sFileName)
    End Function

    ''' <summary>
    ''' DL850 file-info reader; may write into the ByRef ListBox.
    ''' </summary>
    Public Function cfkt_ReadDL850FileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadDL850FileInfo(sFileName, obj_lstview)
    End Function

#Region "DLLGXFileAcces"
    ''' <summary>
    ''' Opens a GX file through DllGXFAOpenFile, returning its result with the handle ByRef.
    ''' </summary>
    Public Function cDllGXOpenReadFile(ByVal FileName As String, ByRef handle As Integer) As Integer
        Return DllGXFAOpenFile(FileName, handle)
    End Function


    ''' <summary>
    ''' Closes the handle from cDllGXOpenReadFile through DllGXFACloseFile.
    ''' </summary>
    Public Sub cDllGXCloseFile(ByVal lHandle As Integer)
        DllGXFACloseFile(lHandle)
    End Sub

    ''' <summary>
    ''' Forwards to sub_GXClearValues with no handle.
    ''' </summary>
    Public Sub cGXClearValues()
        sub_GXClearValues()
    End Sub


    ''' <summary>
    ''' GX header read with the widest set of optional ByRef outputs in the class. Omitted Integer
    ''' optionals default to Nothing, which is 0, and sCalibrationMode defaults to "OFF". Writes to
    ''' omitted optionals are lost.
    ''' </summary>
    Public Sub cGXGetInfo( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef lCRCStatus As Integer, _
        ByRef sFileType As String, _
        ByRef sDeviceType As String, _
        ByRef sSerialNo As String, _
        ByRef sFileMessage As String, _
        ByRef lMeasChannelCount As Integer, _
        ByRef lMathChannelCount As Integer, _
        ByRef lExtChannelCount As Integer, _
        ByRef lValidDataCount As Integer, _
        ByRef sStartTime As String, _
        ByRef sEndTime As String, _
        ByRef sSampleRate As String, _
        ByRef sTimeCorrect As String, _
        ByRef sTriggerDateTime As String, _
        ByRef sTriggerDate As String, _
        ByRef sTriggerTime As String, _
        ByRef lTriggerNo As Integer, _
        ByRef lUserInfo As Integer, _
        ByRef sStartUser As String, _
        ByRef sStopUser As String, _
        ByRef sStartedBy As String, _
        ByRef sStoppedBy As String, _
        ByRef sStartingCond As String, _
        ByRef sDividingCond As String, _
        ByRef lGroupNum As Integer, _
        ByRef lChInGrpNum As Integer, _
        ByRef sGroupName As String, _
        ByRef lAlarmNum As Integer, _
        ByRef lEventNum As Integer, _
        ByRef lBlockNum As Integer, _
        ByRef lAlarmON As Integer, _
        ByRef lAlarmLevels As Integer, _
        ByRef sStartDate As String, _
        ByRef sStartTimeMsec As String, _
        Optional ByRef sStartTimeEasy As String = "", _
        Optional ByRef sEndTimeEasy As String = "", _
        Optional ByRef sEndDate As String = "", _
        Optional ByRef sEndTimeMsec As String = "", _
        Optional ByRef lStartSerial As Integer = Nothing, _
        Optional ByRef lEndSerial As Integer = Nothing, _
        Optional ByRef lTimeZone As Integer = Nothing, _
        Optional ByRef lLogDigit As Integer = Nothing, _
        Optional ByRef lImageNum As Integer = Nothing, _
        Optional ByRef lDayLightSettingFlag As Integer = Nothing, _
        Optional ByRef lLogNum As Integer = Nothing, _
        Optional ByRef lSignatureNum As Integer = Nothing, _
        Optional ByRef sProcessType As String = "", _
        Optional ByRef sCalibrationMode As String = "OFF" _
        )

        ' Every optional is forwarded explicitly, so the defaults declared here, not GXGetInfo's
        ' own, are what the routine receives when a caller omits them.
        GXGetInfo( _
                lhandle, _
                sFileName, _
                lCRCStatus, _
                sFileType, _
                sDeviceType, _
                sSerialNo, _
                sFileMessage, _
                lMeasChannelCount, _
                lMathChannelCount, _
                lExtChannelCount, _
                lValidDataCount, _
                sStartTime, _
                sEndTime, _
                sSampleRate, _
                sTimeCorrect, _
                sTriggerDateTime, _
                sTriggerDate, _
                sTriggerTime, _
                lTriggerNo, _
                lUserInfo, _
                sStartUser, _
                sStopUser, _
                sStartedBy, _
                sStoppedBy, _
                sStartingCond, _
                sDividingCond, _
                lGroupNum, _
                lChInGrpNum, _
                sGroupName, _
                lAlarmNum, _
                lEventNum, _
                lBlockNum, _
                lAlarmON, _
                lAlarmLevels, _
                sStartDate, _
                sStartTimeMsec, _
                sStartTimeEasy, _
                sEndTimeEasy, _
                sEndDate, _
                sEndTimeMsec, _
                lStartSerial, _
                lEndSerial, _
                lTimeZone, _
                lLogDigit, _
                lImageNum, _
                lDayLightSettingFlag, _
                lLogNum, _
                lSignatureNum, _
                sProcessType, _
                sCalibrationMode)

    End Sub


    ''' <summary>
    ''' GX batch read with the same 27 ByRef fields as the DXADV and FX1K batch calls.
    ''' </summary>
    Public Function cGXGetBatchInfo( _
        ByVal lhandle As Long, _
       ByVal sFileName As String, _
       ByRef lBatchFlag As Integer, _
       ByRef sBatchName As String, _
       ByRef lBatchNo As Integer, _
       ByRef sBatchApplication As String, _
       ByRef sBatchComment1 As String, _
       ByRef sBatchComment2 As String, _
       ByRef sBatchComment3 As String, _
       ByRef sBatchstartAction As String, _
       ByRef sBatchStartUser As String, _
       ByRef sBatchstopAction As String, _
       ByRef sBatchStopUser As String, _
       ByRef sBatchText1 As String, _
       ByRef sBatchText2 As String, _
       ByRef sBatchText3 As String, _
       ByRef sBatchText4 As String, _
       ByRef sBatchText5 As String, _
       ByRef sBatchText6 As String, _
       ByRef sBatchText7 As String, _
       ByRef sBatchText8 As String, _
       ByRef sBatchCMMTusername1 As String, _
       ByRef sBatchCMMTTime1 As String, _
       ByRef sBatchCMMTusername2 As String, _
       ByRef sBatchCMMTTime2 As String, _
       ByRef sBatchCMMTusername3 As String, _
       ByRef sBatchCMMTTime3 As String _
   ) As List(Of cls_ListBatchData)

        Return GXGetBatchInfo( _
                lhandle, _
                sFileName, _
                lBatchFlag, _
                sBatchName, _
                lBatchNo, _
                sBatchApplication, _
                sBatchComment1, _
                sBatchComment2, _
                sBatchComment3, _
                sBatchstartAction, _
                sBatchStartUser, _
                sBatchstopAction, _
                sBatchStopUser, _
                sBatchText1, _
                sBatchText2, _
                sBatchText3, _
                sBatchText4, _
                sBatchText5, _
                sBatchText6, _
                sBatchText7, _
                sBatchText8, _
                sBatchCMMTusername1, _
                sBatchCMMTTime1, _
                sBatchCMMTusername2, _
                sBatchCMMTTime2, _
                sBatchCMMTusername3, _
                sBatchCMMTTime3 _
                )
    End Function


    ''' <summary>
    ''' GX channel read with two extra optionals, iCC1Set (0 when omitted) and sChannelTagComment
    ''' (empty when omitted), beyond the DXADV channel outputs.
    ''' </summary>
    Public Sub cGXGetChDataInfo( _
                   ByVal lhandle As Long, _
                   ByVal sFileName As String, _
                   ByVal chIndex As Integer, _
                   ByRef iChannelNo As Short, _
                   ByRef sChannelName As String, _
                   ByRef sChannelTag As String, _
                   ByRef sChannelUnit As String, _
                   ByRef lChannelType As Integer, _
                   ByRef lChannelDecPoint As Integer, _
                   ByRef lChannelColor As Integer, _
                   ByRef dChannelMin As Double, _
                   ByRef dChannelMax As Double, _
                   ByRef lChannelyAxis As Integer, _
                   ByRef lChannellinScl As Integer, _
                   ByRef lChannellogMin As Integer, _
                   ByRef lChannellogMax As Integer, _
                   ByRef lChannelDataType As Integer, _
                   Optional ByRef iCC1Set As Integer = Nothing, _
                   Optional ByRef sChannelTagComment As String = "" _
                   )

        ' Both extra optionals are forwarded, so values written by GXGetChDataInfo reach the
        ' caller when supplied.
        GXGetChDataInfo( _
                lhandle, _
                sFileName, _
                chIndex, _
                iChannelNo, _
                sChannelName, _
                sChannelTag, _
                sChannelUnit, _
                lChannelType, _
                lChannelDecPoint, _
                lChannelColor, _
                dChannelMin, _
                dChannelMax, _
                lChannelyAxis, _
                lChannellinScl, _
                lChannellogMin, _
                lChannellogMax, _
                lChannelDataType, _
                iCC1Set, _
                sChannelTagComment)
    End Sub

#Region "DLLGXFileAccessFkt"

    ''' <summary>
    ''' GX element read returning an untyped Array.
    ''' </summary>
    Public Function cGXGetFileElements( _
        ByVal lhandle As Long, _
        ByVal sFileName As String) As Array

        Return GXGetFileElements(lhandle, sFileName)

    End Function


    ''' <summary>
    ''' GX alarm read with the same nine outputs as the DXADV version.
    ''' </summary>
    Public Sub cGXGetAlarmInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal alarmNo As Integer, _
       ByRef lAlarmChannelNo As Integer, ByRef lAlarmStartNo As Integer, ByRef sAlarmStartDate As String, ByRef sAlarmStartTime As String, _
       ByRef sAlarmType As String, ByRef sAlarmTypeShort As String, ByRef lAlarmLevel As Integer, ByRef sAlarmAction As String _
       )

        GXGetAlarmInfo( _
                    lhandle, _
                    sFileName, _
                    alarmNo, _
                    lAlarmChannelNo, _
                    lAlarmStartNo, _
                    sAlarmStartDate, _
                    sAlarmStartTime, _
                    sAlarmType, _
                    sAlarmTypeShort, _
                    lAlarmLevel, _
                    sAlarmAction)

    End Sub

    ''' <summary>
    ''' GX event read with the action date, time and data type, matching the DXADV event call.
    ''' </summary>
    Public Sub cGXGetEventInfo(ByVal lhandle As Long, ByVal sFileName As String, ByVal EventNo As Integer, _
        ByRef lEventScanNo As Integer, ByRef sEventDate As String, ByRef sEventTime As String, _
        ByRef sEventDataType As String, ByRef lEventMessageNo As Integer, ByRef lEventUserInfo As Integer, _
        ByRef sEventStr As String, ByRef sEventUser As String, ByRef sEventActDate As String, _
        ByRef sEventActTime As String, ByRef sEventActDataType As String _
        )

        GXGetEventInfo( _
                lhandle, _
                sFileName, _
                EventNo, _
                lEventScanNo, _
                sEventDate, _
                sEventTime, _
                sEventDataType, _
                lEventMessageNo, _
                lEventUserInfo, _
                sEventStr, _
                sEventUser, _
                sEventActDate, _
                sEventActTime, _
                sEventActDataType)

    End Sub

    ''' <summary>
    ''' GX event list; bDemoVersion defaults to True.
    ''' </summary>
    Public Function cGXGetEventInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListEvents)

        Return GXGetEventInfoEx(lhandle, sFileName, bDemoVersion)

    End Function

    ''' <summary>
    ''' GX measurement read filling the same parallel arrays as the DXADV version.
    ''' </summary>
    Public Sub cGXGetMeasData( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef sChIndex() As String, _
        ByRef iValidNum As Integer, _
        ByRef iDecPoint() As Integer, _
        ByRef sDate() As String, _
        ByRef sTime() As String, _
        ByRef sTimeEasy() As String, _
        ByRef sTimeMsec() As String, _
        ByRef dDatamin(,) As Double, _
        ByRef dDatamax(,) As Double, _
        ByRef lChannelDataType() As Integer, _
        ByRef sDataAlarmStatus(,) As String, _
        ByRef lArrayLinearScaleFlag() As Integer, _
        Optional ByRef bEventFile As Boolean = False _
        )

        GXGetMeasData( _
                    lhandle, _
                    sFileName, _
                    sChIndex, _
                    iValidNum, _
                    iDecPoint, _
                    sDate, _
                    sTime, _
                    sTimeEasy, _
                    sTimeMsec, _
                    dDatamin, _
                    dDatamax, _
                    lChannelDataType, _
                    sDataAlarmStatus, _
                    lArrayLinearScaleFlag, _
                    bEventFile)

    End Sub

    ''' <summary>
    ''' GX file-info reader; may write into the ByRef ListBox.
    ''' </summary>
    Public Function cfkt_ReadGXFileInfo(ByRef sFileName As String, ByRef obj_lstview As ListBox) As Array
        Return fkt_ReadGXFileInfo(sFileName, obj_lstview)
    End Function


    ''' <summary>
    ''' Unlike the group reads of the other families, this one is a Function: it fills the three
    ''' arrays ByRef and also returns a List of cls_ListGroups, which CloneGroups can copy.
    ''' </summary>
    Public Function cGXGetGroupInfo( _
       ByVal lhandle As Long, _
       ByVal sFileName As String, _
       ByRef arGroupName() As String, _
       ByRef arGroupChannelCount() As Integer, _
       ByRef arGroupChannel() As String _
       ) As List(Of cls_ListGroups)

        Return GXGetGroupInfo( _
                                lhandle, _
                                sFileName, _
                                arGroupName, _
                                arGroupChannelCount, _
                                arGroupChannel)

    End Function

    ''' <summary>
    ''' GX group list without the array outputs; bDemoVersion defaults to True.
    ''' </summary>
    Public Function cGXGetGroupInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListGroups)

        Return GXGetGroupInfoEx(lhandle, sFileName, bDemoVersion)

    End Function

    ''' <summary>
    ''' GX user read returning the routine's Boolean, with no FX1K-style short-circuit.
    ''' </summary>
    Public Function cGXGetUserInfo( _
       ByRef sFileName As String, _
       ByRef sUserName() As String, _
       ByRef sUserID() As String, _
       ByRef sUserPW() As String _
       ) As Boolean

        Return GXGetUserInfo(sFileName, sUserName, sUserID, sUserPW)
    End Function


    ''' <summary>
    ''' GX measurement list with optional channel filters and bDemoVersion defaulting to True.
    ''' </summary>
    Public Function cGXGetMeasDataEx( _
        ByVal lhandle As Long, _
        ByVal sFileName As String, _
        ByRef sDate() As String, _
        ByRef sTime() As String, _
        ByRef sTimeEasy() As String, _
        ByRef sTimeMsec() As String, _
        Optional ByRef sIncludeChannel() As String = Nothing, _
        Optional ByRef sExcludeChannel() As String = Nothing, _
        Optional ByRef bDemoVersion As Boolean = True _
        ) As List(Of cls_ListMeasurementValues)

        Return GXGetMeasDataEx( _
                    lhandle, _
                    sFileName, _
                    sDate, _
                    sTime, _
                    sTimeEasy, _
                    sTimeMsec, _
                    sIncludeChannel, _
                    sExcludeChannel, _
                    bDemoVersion)

    End Function

    ''' <summary>
    ''' GX alarm list; bDemoVersion defaults to True.
    ''' </summary>
    Public Function cGXGetAlarmInfoEx(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListAlarmValues)

        Return GXGetAlarmInfoEx(lhandle, sFileName, bDemoVersion)

    End Function

    ''' <summary>
    ''' GX CC1 list with optional channel filters, the counterpart of cDXADVGetCC1Data.
    ''' </summary>
    Public Function cGXGetCC1Data(ByVal lhandle As Long, ByVal sFileName As String, Optional ByRef sIncludeChannel() As String = Nothing, Optional ByRef sExcludeChannel() As String = Nothing, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListCC1Data)
        Return GXGetCC1Data(lhandle, sFileName, sIncludeChannel, sExcludeChannel, bDemoVersion)
    End Function

    ''' <summary>
    ''' GX log list with an Integer handle, like cDXADVGetLogInfoEx.
    ''' </summary>
    Public Function cGXGetLogInfoEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListLog)
        Return GXGetLogInfoEx(lhandle, sFileName, bDemoVersion)
    End Function

    ''' <summary>
    ''' GX signature list with an Integer handle; bDemoVersion defaults to True.
    ''' </summary>
    Public Function cGXGetSignEx(ByVal lhandle As Integer, ByVal sFileName As String, Optional ByRef bDemoVersion As Boolean = True) As List(Of cls_ListSign)
        Return GXGetSignEx(lhandle, sFileName, bDemoVersion)
    End Function
#End Region


#End Region


End Class
