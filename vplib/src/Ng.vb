''' <summary>
''' Reminder shown on closing while the program is not registered.
''' </summary>
Public Class Ng
    Inherits Form

    Public Sub New()
        Text = "Register"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Size(300, 90)
        Dim l As New Label, okB As New Button
        ' Since Register.amIregistered returns False, the label always reads Not registered.
        l.Text = Register.rgstrgetAbout()
        l.SetBounds(10, 10, 280, 40)
        okB.Text = "OK"
        okB.SetBounds(215, 58, 75, 23)
        ' With DialogResult set, a click closes the form when it is shown with ShowDialog, and
        ' AcceptButton makes Enter do the same.
        okB.DialogResult = DialogResult.OK
        Controls.AddRange(New Control() {l, okB})
        AcceptButton = okB
    End Sub
End Class
