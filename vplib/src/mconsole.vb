''' <summary>
''' Console window that shows the output of the C compiler runs (PropIO) in tb.
''' </summary>
Public Class mconsole
    Inherits Form

    Public tb As New TextBox

    Public Sub New()
        Text = "Console"
        ClientSize = New Size(600, 300)
        tb.Multiline = True
        tb.ReadOnly = True
        tb.ScrollBars = ScrollBars.Both
        tb.WordWrap = False
        tb.Dock = DockStyle.Fill
        Controls.Add(tb)
    End Sub
End Class
