Imports norviza

Public Class ClsDataTests
    ''' <summary>
    ''' Builds a series from (second, value) pairs, filling only lTimeInSec and ValueMin; the
    ''' arguments must come in pairs, since an odd count makes pairs(i + 1) run past the end.
    ''' </summary>
    Private Shared Function Series(ParamArray pairs As Double()) As List(Of cls_ListMeasurementValues)
        Dim lst As New List(Of cls_ListMeasurementValues)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            lst.Add(New cls_ListMeasurementValues With {.lTimeInSec = CLng(pairs(i)), .ValueMin = pairs(i + 1)})
        Next
        Return lst
    End Function

    <Fact>
    Public Sub MaxAndOverShootInTheirWindows()
        ' The window from second 60 for 30 seconds covers 60, 75 and 90, with values 3, 9 and 9;
        ' the 8 at second 50 and the 12 at second 95 fall outside it, so the maximum is 9 and the
        ' item is the first 9, lst(2).
        Dim lst = Series(50, 8, 60, 3, 75, 9, 90, 9, 95, 12)
        Dim item As cls_ListMeasurementValues = Nothing
        Assert.Equal(9.0, cls_data.MaxWertAbZeitpunktInSec(lst, 60, 30, item))
        Assert.Same(lst(2), item)
        Assert.Equal(9.0, cls_data.OverShootWertBisEndeStabilisierungsPeriodeInSec(lst, 60, 30, item))
        Assert.Same(lst(2), item)
        ' A window with no samples gives 0.0, and item keeps a value from the earlier call instead
        ' of turning to Nothing.
        Assert.Equal(0.0, cls_data.MaxWertAbZeitpunktInSec(lst, 200, 10, item))
        Assert.NotNull(item)
    End Sub

    <Fact>
    Public Sub MinKeepsTheEarliestOfEqualMinimaAndAllPositiveSeries()
        ' The minimum -2 appears at seconds 20 and 30; the item is the earlier one, lst(1).
        Dim lst = Series(10, 4, 20, -2, 30, -2)
        Dim item As cls_ListMeasurementValues = Nothing
        Assert.Equal(-2.0, cls_data.MinWertAbZeitpunktInSec(lst, 0, 100, item))
        Assert.Same(lst(1), item)
        ' A series whose values are all positive still gives its true minimum, 5.
        Assert.Equal(5.0, cls_data.MinWertAbZeitpunktInSec(Series(1, 7, 2, 5, 3, 6), 0, 10, item))
    End Sub

    <Fact>
    Public Sub FirstValueOutsideTheBand()
        ' For the band 20 to 30 from second 60, the 25 at second 60 lies inside and the 31 at
        ' second 70 is the first value outside it; the 35 at second 50 comes before the start and
        ' is skipped.
        Dim lst = Series(50, 35, 60, 25, 70, 31, 80, 10)
        Assert.Same(lst(2), cls_data.ErsterWertAusserhalbBereichAbZeitpunktInSec(lst, 60, 20, 30))
        Dim inside = Series(60, 25, 70, 26)
        ' When no value leaves the band, the last value of the series is returned instead of
        ' Nothing.
        Assert.Same(inside(1), cls_data.ErsterWertAusserhalbBereichAbZeitpunktInSec(inside, 60, 20, 30))
    End Sub

    <Fact>
    Public Sub FirstValueOfACalmRunInsideTheBand()
        ' From second 2 the values 12, 12.5, 13 and 13.4 stay within 10 to 20 and change by at
        ' most 0.5 per step, so lst(1) is returned; with the same last two arguments 1 and 2, the
        ' series 12, 12.5, 14 returns Nothing.
        Dim lst = Series(1, 5, 2, 12, 3, 12.5, 4, 13, 5, 13.4)
        Assert.Same(lst(1), cls_data.ErsterWertImStabilisierungsBereichInSec(lst, 0, 10, 20, 1, 2))
        Assert.Null(cls_data.ErsterWertImStabilisierungsBereichInSec(Series(1, 12, 2, 12.5, 3, 14), 0, 10, 20, 1, 2))
    End Sub

    <Fact>
    Public Sub ClonesAndCopiesAreNewObjects()
        Dim values = Series(1, 2.5)
        ' ToList materialises the cloned sequence, so each item can be compared with its source.
        Dim clone = cls_data.CloneMeasurementValues(values).ToList
        Assert.NotSame(values(0), clone(0))
        Assert.Equal(2.5, clone(0).ValueMin)
        Dim alarms As New List(Of cls_ListAlarmValues) From {New cls_ListAlarmValues With {.sAlarmType = "H"}}
        Assert.Equal("H", cls_data.CloneAlarmValues(alarms).First.sAlarmType)
        Assert.NotSame(alarms(0), cls_data.CloneAlarmValues(alarms).First)
        Dim batch As New List(Of cls_ListBatchData) From {New cls_ListBatchData With {.sbatchCoomentUser = "U"}}
        Assert.Equal("U", cls_data.CloneBatchData(batch).First.sbatchCoomentUser)
        Dim groups As New List(Of cls_ListGroups) From {New cls_ListGroups With {.sGroupName = "G"}}
        Assert.Equal("G", cls_data.CloneGroups(groups).First.sGroupName)
        Dim data As New cls_data
        ' ValueMinObj is set only after the series is built, so the copy check also covers the
        ' Object field.
        values(0).ValueMinObj = "7"
        Dim copy = data.CopyList(values)
        Assert.NotSame(values(0), copy(0))
        Assert.Equal(2.5, copy(0).ValueMin)
        Assert.Equal("7", copy(0).ValueMinObj)
    End Sub

    <Fact>
    Public Sub WaitDialogShowsStatusAndClosesTwice()
        Dim data As New cls_data
        ' The splash runs on a thread of its own: any change of its controls from here throws.
        Control.CheckForIllegalCrossThreadCalls = True
        ' Finally resets the flag even when an assertion fails, so later tests do not run with
        ' cross-thread checks turned on.
        Try
            ' The second round shows that the dialog can be opened again after it was closed.
            For i As Integer = 1 To 2
                data.cPleaseWait()
                data.cPleaseWaitStatus("reading " & i)
                ' Single fails if no frm_waiting is open or if more than one is.
                Dim form = Application.OpenForms.OfType(Of frm_waiting).Single
                Assert.Equal("reading " & i, form.lbl_status.Text)
                data.cPleaseWaitClose()
                Assert.Empty(Application.OpenForms.OfType(Of frm_waiting))
            Next
        Finally
            Control.CheckForIllegalCrossThreadCalls = False
        End Try
    End Sub

    <Fact>
    Public Sub LogSettingsAreSharedByAllInstances()
        ' The second instance is created with no settings yet reads the first one's values, so
        ' these properties are shared by all instances, and setting them in one test changes them
        ' for every test.
        Dim first As New cls_data With {.ApplicationName = "app", .PathAllUserApplication = "/tmp/app/"}
        Dim second As New cls_data
        Assert.Equal("app", second.ApplicationName)
        Assert.Equal("/tmp/app/", second.PathAllUserApplication)
    End Sub
End Class
