' Dialog that shows trigStr in L1 when loaded and closes through one of three buttons: Button1
' calls pio.doStopIO first, Button2 sets pio.ignoreA to 1, and Button3 sets it to 2.
Imports fentanor.globals
Public Class TriggerWait
    ' The text shown in L1, set by whoever shows the dialog.
    Public trigStr As String = String.Empty
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        pio.doStopIO()
        Me.Close()
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Close()
        pio.ignoreA = 2
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
        pio.ignoreA = 1
    End Sub
    Private Sub TriggerWait_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        L1.Text = trigStr
    End Sub
End Class
