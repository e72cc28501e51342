''' <summary>
''' Dialog that turns a level typed from -10 to 10 and a rise/fall choice into one signed value
''' stored under "auto_mode". It recomputes that value on load, on each radio change and when the
''' level box loses focus. OK and Cancel only set the dialog result and close.
''' </summary>
Public Class cfgextd
    'user pressed OK
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    'user pressed Cancel
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    'user changed setting
    Private Sub set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load, fallR.CheckedChanged, riseR.CheckedChanged, levelT.Leave
        applyLevel()
    End Sub

    Private Sub applyLevel()
        ' Val reads the text, which is clamped to -10..10 and scaled to 0..65535; e.g. 5 gives
        ' 15/20*65535 = 49151.25, rounded to 49151 on assignment to Int32.
        Dim v As Int32 = (10 + Math.Min(10, Math.Max(-10, Val(Me.levelT.Text)))) / 20 * 65535
        ' The sign carries the direction: rising is stored as a negative value.
        If Me.riseR.Checked Then
            v *= -1
        End If
        fentanor.globals.extd.data("auto_mode") = v
        ' The radios and text are rebuilt from the stored value, so -10 (v = 0) always ends with
        ' Falling checked, and the box shows the rounded level (about 4.99992 for 5).
        riseR.Checked = (v < 0)
        fallR.Checked = (v >= 0)
        levelT.Text = String.Format("{0}", Math.Abs(v) / 65535 * 20 - 10)
    End Sub
End Class
