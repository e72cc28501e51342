''' <summary>
''' Form that takes its icon from mf and closes itself when the user presses Escape.
''' </summary>
Public Class FullScreen

    Public Sub New()
        InitializeComponent()
        Me.Icon = mf.Icon
    End Sub

    Private Sub FullScreen_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

End Class
