''' <summary>
''' A dialog whose buttons each close it with a distinct result: OK_Button gives Ignore, RestartB
''' gives OK and ExitB gives Abort, for the caller to branch on.
''' </summary>
Public Class UserErrMsg

	Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
		Me.DialogResult = DialogResult.Ignore
		Me.Close()
	End Sub

	Private Sub RestartB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestartB.Click
		Me.DialogResult = DialogResult.OK
		Me.Close()
	End Sub

	Private Sub ExitB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitB.Click
		Me.DialogResult = DialogResult.Abort
		Me.Close()
	End Sub

End Class
