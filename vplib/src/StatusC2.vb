''' <summary>
''' Status dialog opened from the menus: shows the messages collected in statusD.
''' </summary>
Public Class StatusC2
    Inherits Form

    Private tb As New TextBox

    Public Sub New()
        Text = "Status"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(500, 350)
        tb.Multiline = True
        tb.ReadOnly = True
        tb.ScrollBars = ScrollBars.Both
        tb.Dock = DockStyle.Fill
        Controls.Add(tb)
    End Sub

    Private Sub StatusC2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        tb.Text = Join(statusD.ToArray, vbCrLf)
    End Sub
End Class
