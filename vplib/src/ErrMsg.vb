''' <summary>
''' Error dialog that closes with a different DialogResult for each button so the caller can act on
''' it, and that fills its labels from the application's product name when it loads.
''' </summary>
Public Class ErrMsg

    Public other As String = String.Empty

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' The OK button returns Ignore rather than OK; RestartB is the one that returns OK, and
        ' ExitB returns Abort.
        Me.DialogResult = Windows.Forms.DialogResult.Ignore
        Me.Close()
    End Sub

    Private Sub RestartB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestartB.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ExitB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitB.Click
        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub

    Private Sub sendE_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        ' Appends the public other field, which callers can set, to t's text.
        MsgBox(t.Text & other)
    End Sub

    Private Sub ErrMsg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim apn As String = My.Application.Info.ProductName
        labelDescription.Text = "An unknown error occured."
        labelTitle.Text = apn & " has failed."
        labelCaption.Text = "To accommodate this failure, " & apn
    End Sub
End Class
