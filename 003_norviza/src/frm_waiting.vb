''' <summary>
''' Shows a drop-shadowed waiting window whose label lbl_status carries a status text. SetStatus and
''' any change of the form's Text both write that label, and from a thread other than the label's
''' they go through Invoke with SetStatusHandler so the write runs on the UI thread. Clicking the
''' picture box or the close label sets DialogResult to Cancel and closes the form, which a
''' ShowDialog caller sees as a cancel.
''' </summary>
Public Class frm_waiting
    ''' <summary>
    ''' SetLabelDelegate represents status
    ''' </summary>
    ''' <param name="value">msg to label</param>
    ''' <remarks>value</remarks>
    Delegate Sub SetLabelDelegate(ByVal value As String)
    ''' <summary>
    ''' Built once and reused by both writers: Invoke runs SetStatus on the UI thread, where
    ''' InvokeRequired is false and the label is written directly.
    ''' </summary>
    Private SetStatusHandler As SetLabelDelegate = New SetLabelDelegate(AddressOf SetStatus)

    Private Const CS_DROPSHADOW As Integer = &H20000
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' The Or keeps every class style the base form already set and only adds the shadow
            ' bit.
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' set message value
    ''' </summary>
    ''' <param name="value">msg value</param>
    ''' <remarks>value</remarks>
    Public Sub SetStatus(ByVal value As String)
        If lbl_status.InvokeRequired Then
            Me.Invoke(SetStatusHandler, value)
        Else
            lbl_status.Text = value
        End If
    End Sub

    ''' <summary>
    ''' visible status
    ''' </summary>
    ''' <param name="bVisible">(true), visible value</param>
    Public Sub SetVisible(Optional ByVal bVisible As Boolean = True)
        Me.Visible = bVisible
    End Sub


    ''' <summary>
    ''' Text changed event
    ''' </summary>
    ''' <remarks>to display new message</remarks>
    Sub frm_waiting_TextChanged() Handles Me.TextChanged
        If lbl_status.InvokeRequired Then
            Me.Invoke(SetStatusHandler, Me.Text)
        Else
            lbl_status.Text = Me.Text
        End If
    End Sub

    ''' <summary>
    ''' form load
    ''' </summary>
    Private Sub frm_waiting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sw As New Stopwatch()
        sw.Start()

        ' Runs for at least 1 ms, pumping messages and repainting so the form is drawn before Load
        ' returns.
        While sw.ElapsedMilliseconds < 1
            Application.DoEvents()
            Me.Refresh()
        End While

    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lbl_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_close.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
