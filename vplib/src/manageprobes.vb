''' <summary>
''' Probe settings: the gain of the probe on each channel (My.Settings.pgain1, pgain2).
''' </summary>
Public Class manageprobes
    Inherits Form

    ''' <summary>
    ''' g1 and g2 show the stored gains when the dialog opens, and their text is read back only when
    ''' OK is clicked.
    ''' </summary>
    Private g1 As New TextBox
    Private g2 As New TextBox
    ''' <summary>
    ''' Only okB needs WithEvents, for the save handler, because cancelB closes the dialog through
    ''' its DialogResult alone.
    ''' </summary>
    Private WithEvents okB As New Button
    Private cancelB As New Button

    Public Sub New()
        Text = "Probes"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Size(260, 110)
        Dim l1 As New Label, l2 As New Label
        l1.Text = "Channel 1 probe gain"
        l1.SetBounds(10, 13, 140, 20)
        l2.Text = "Channel 2 probe gain"
        l2.SetBounds(10, 43, 140, 20)
        g1.SetBounds(160, 10, 90, 20)
        g2.SetBounds(160, 40, 90, 20)
        g1.Text = My.Settings.pgain1.ToString
        g2.Text = My.Settings.pgain2.ToString
        okB.Text = "OK"
        okB.SetBounds(94, 75, 75, 23)
        okB.DialogResult = DialogResult.OK
        cancelB.Text = "Cancel"
        cancelB.SetBounds(175, 75, 75, 23)
        cancelB.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {l1, l2, g1, g2, okB, cancelB})
        ' Enter and Escape press OK and Cancel, so Enter also saves the gains.
        AcceptButton = okB
        CancelButton = cancelB
    End Sub

    Private Sub okB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okB.Click
        ' Val reads only a leading number, so "2.5x" saves 2.5 and text with no leading number
        ' saves 0. setvert reads these saved gains the next time a channel is scaled.
        My.Settings.pgain1 = Val(g1.Text)
        My.Settings.pgain2 = Val(g2.Text)
        My.Settings.Save()
    End Sub
End Class
