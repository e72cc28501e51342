<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserErrMsg
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.panelDevider = New System.Windows.Forms.Panel
		Me.t = New System.Windows.Forms.RichTextBox
		Me.OK_Button = New System.Windows.Forms.Button
		Me.RestartB = New System.Windows.Forms.Button
		Me.ExitB = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'panelDevider
		'
		Me.panelDevider.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.panelDevider.Dock = System.Windows.Forms.DockStyle.Top
		Me.panelDevider.Location = New System.Drawing.Point(0, 0)
		Me.panelDevider.Name = "panelDevider"
		Me.panelDevider.Size = New System.Drawing.Size(457, 2)
		Me.panelDevider.TabIndex = 10
		'
		't
		'
		Me.t.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.t.HideSelection = False
		Me.t.Location = New System.Drawing.Point(5, 6)
		Me.t.Name = "t"
		Me.t.ReadOnly = True
		Me.t.Size = New System.Drawing.Size(447, 197)
		Me.t.TabIndex = 20
		Me.t.Text = ""
		'
		'OK_Button
		'
		Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.OK_Button.Location = New System.Drawing.Point(237, 209)
		Me.OK_Button.Name = "OK_Button"
		Me.OK_Button.Size = New System.Drawing.Size(215, 44)
		Me.OK_Button.TabIndex = 2
		Me.OK_Button.Text = "&Continue"
		'
		'RestartB
		'
		Me.RestartB.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.RestartB.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.RestartB.Location = New System.Drawing.Point(121, 209)
		Me.RestartB.Name = "RestartB"
		Me.RestartB.Size = New System.Drawing.Size(110, 23)
		Me.RestartB.TabIndex = 0
		Me.RestartB.Text = "Restart EVAS"
		'
		'ExitB
		'
		Me.ExitB.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.ExitB.Location = New System.Drawing.Point(5, 209)
		Me.ExitB.Name = "ExitB"
		Me.ExitB.Size = New System.Drawing.Size(110, 23)
		Me.ExitB.TabIndex = 1
		Me.ExitB.Text = "Exit EVAS"
		'
		'UserErrMsg
		'
		Me.AcceptButton = Me.OK_Button
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.RestartB
		Me.ClientSize = New System.Drawing.Size(457, 255)
		Me.Controls.Add(Me.RestartB)
		Me.Controls.Add(Me.OK_Button)
		Me.Controls.Add(Me.t)
		Me.Controls.Add(Me.ExitB)
		Me.Controls.Add(Me.panelDevider)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "UserErrMsg"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "EVAS Script Error"
		Me.ResumeLayout(False)

	End Sub
#End Region
	Private WithEvents panelDevider As System.Windows.Forms.Panel
	Friend WithEvents t As System.Windows.Forms.RichTextBox
	Friend WithEvents OK_Button As System.Windows.Forms.Button
	Friend WithEvents RestartB As System.Windows.Forms.Button
	Friend WithEvents ExitB As System.Windows.Forms.Button

End Class
