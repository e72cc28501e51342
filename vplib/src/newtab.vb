''' <summary>
''' Asks for the name of a new view tab (widgetDir).
''' </summary>
Public Class newtab
    Inherits Form

    ''' <summary>
    ''' widgetDir is public so the caller can read the typed name after ShowDialog returns OK.
    ''' </summary>
    Public widgetDir As New TextBox
    Private okB As New Button
    Private cancelB As New Button

    Public Sub New()
        Text = "New tab"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Size(260, 80)
        widgetDir.SetBounds(10, 10, 240, 20)
        okB.Text = "OK"
        okB.SetBounds(94, 45, 75, 23)
        okB.DialogResult = DialogResult.OK
        cancelB.Text = "Cancel"
        cancelB.SetBounds(175, 45, 75, 23)
        cancelB.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {widgetDir, okB, cancelB})
        ' Enter and Escape close the dialog with OK or Cancel through these buttons' DialogResult
        ' values, with no click handlers.
        AcceptButton = okB
        CancelButton = cancelB
    End Sub
End Class
