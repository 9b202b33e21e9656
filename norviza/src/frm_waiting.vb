''' <summary>
''' Shows a status window with a drop shadow whose label can be updated from any thread, either
''' through SetStatus or by assigning the form's Text. Clicking the picture box or the close label
''' closes it with a Cancel result.
''' </summary>
Public Class frm_waiting

    Const CS_DROPSHADOW As Integer = &H20000
    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' Or adds the shadow bit while keeping the class styles already set by the base form.
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property

    Public Delegate Sub SetLabelDelegate(ByVal value As String)
    Private SetStatusHandler As New SetLabelDelegate(AddressOf SetStatus)
    Public Sub SetStatus(ByVal value As String)
        If Me.lbl_status.InvokeRequired Then
            ' From a worker thread, Invoke blocks until SetStatus reruns on the UI thread, where
            ' it takes the Else branch.
            Me.Invoke(Me.SetStatusHandler, value)
        Else
            Me.lbl_status.Text = value
        End If
    End Sub
    Public Sub SetVisible(Optional bVisible As Boolean = True)
        Me.Visible = bVisible
    End Sub
    Public Sub frm_waiting_TextChanged() Handles Me.TextChanged
        If Me.lbl_status.InvokeRequired Then
            ' Sends the current Text through SetStatus so the label is updated on the UI thread.
            Me.Invoke(Me.SetStatusHandler, Me.Text)
        Else
            Me.lbl_status.Text = Me.Text
        End If
    End Sub
    Private Sub frm_waiting_Load(sender As System.Object, _
    e As System.EventArgs) Handles MyBase.Load
        Dim _watch As New Stopwatch
        _watch.Start()
        ' Pumps messages and repaints for at least one millisecond, so the form draws before Load
        ' returns.
        While _watch.ElapsedMilliseconds < 1
            Application.DoEvents()
            Me.Refresh()
        End While
    End Sub

    Private Sub PictureBox1_Click(sender As System.Object, e As System.EventArgs) Handles PictureBox1.Click

        ' A caller using ShowDialog receives Cancel as the result.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub lbl_close_Click(sender As System.Object, e As System.EventArgs) Handles lbl_close.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub
End Class
