''' <summary>
''' The editor window of the function generator, opened by WidgetBgnd.setformfile and kept in
''' mpscope.geneditD, which shows and focuses it again on each call. Closing it only hides it so
''' that the kept window can be shown again.
''' </summary>
Public Class genEdit
    Inherits System.Windows.Forms.Form

    Public gen As generator

    Public Sub New(ByVal g As generator)
        gen = g
        Name = "genEdit"
        Text = "genEdit"
    End Sub

    Private Sub genEdit_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub
End Class
