Public Class SmokeTests
    <Fact>
    Public Sub WaitForm()
        Dim f As New norviza.frm_waiting
        Dim p As New norviza.PleaseWait(f, 0, 0)
        p.WriteStatus("hello")
        Assert.Equal("hello", f.lbl_status.Text)
        p.Dispose()
    End Sub
End Class
