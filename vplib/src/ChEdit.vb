Imports fentanor.globals

''' <summary>
''' Channel editor: shows the properties of channel chn (extd.ch(chn)) for editing.
''' </summary>
Public Class ChEdit
    Inherits Form

    Public chn As Integer
    Private pg As New PropertyGrid

    Public Sub New()
        Text = "Channel"
        ClientSize = New Size(300, 400)
        pg.Dock = DockStyle.Fill
        Controls.Add(pg)
    End Sub

    Private Sub ChEdit_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If chn >= 0 And chn < extd.ch.Count Then
            pg.SelectedObject = extd.ch(chn)
            Text = "Channel " & extd.ch(chn).name
        End If
    End Sub

    Private Sub ChEdit_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' The window is reused (Globals.chm), so closing only hides it.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub
End Class
