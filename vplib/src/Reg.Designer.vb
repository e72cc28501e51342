<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Reg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.regB = New System.Windows.Forms.Button
        Me.notice = New System.Windows.Forms.Label
        Me.daysL = New System.Windows.Forms.Label
        Me.codeT = New System.Windows.Forms.TextBox
        Me.emailT = New System.Windows.Forms.TextBox
        Me.regL = New System.Windows.Forms.LinkLabel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(282, 240)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(138, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Continue with Trial"
        '
        'regB
        '
        Me.regB.Location = New System.Drawing.Point(187, 16)
        Me.regB.Name = "regB"
        Me.regB.Size = New System.Drawing.Size(95, 39)
        Me.regB.TabIndex = 1
        Me.regB.Text = "Register"
        Me.regB.UseVisualStyleBackColor = True
        '
        'notice
        '
        Me.notice.Location = New System.Drawing.Point(12, 9)
        Me.notice.Name = "notice"
        Me.notice.Size = New System.Drawing.Size(376, 74)
        Me.notice.TabIndex = 2
        '
        'daysL
        '
        Me.daysL.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.daysL.Location = New System.Drawing.Point(12, 75)
        Me.daysL.Name = "daysL"
        Me.daysL.Size = New System.Drawing.Size(376, 45)
        Me.daysL.TabIndex = 3
        Me.daysL.Text = "XX"
        '
        'codeT
        '
        Me.codeT.Location = New System.Drawing.Point(86, 36)
        Me.codeT.Name = "codeT"
        Me.codeT.Size = New System.Drawing.Size(95, 20)
        Me.codeT.TabIndex = 6
        '
        'emailT
        '
        Me.emailT.Location = New System.Drawing.Point(86, 13)
        Me.emailT.Name = "emailT"
        Me.emailT.Size = New System.Drawing.Size(95, 20)
        Me.emailT.TabIndex = 5
        '
        'regL
        '
        Me.regL.AutoSize = True
        Me.regL.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.regL.Location = New System.Drawing.Point(12, 137)
        Me.regL.Name = "regL"
        Me.regL.Size = New System.Drawing.Size(165, 20)
        Me.regL.TabIndex = 7
        Me.regL.TabStop = True
        Me.regL.Text = "Get More Info and Register"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 20)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Email:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 20)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Code:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.regB)
        Me.GroupBox1.Controls.Add(Me.codeT)
        Me.GroupBox1.Controls.Add(Me.emailT)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 160)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(285, 68)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Register"
        '
        'Reg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(432, 275)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.regL)
        Me.Controls.Add(Me.daysL)
        Me.Controls.Add(Me.notice)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Reg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Register"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents regB As System.Windows.Forms.Button
    Friend WithEvents notice As System.Windows.Forms.Label
    Friend WithEvents daysL As System.Windows.Forms.Label
    Friend WithEvents codeT As System.Windows.Forms.TextBox
    Friend WithEvents emailT As System.Windows.Forms.TextBox
    Friend WithEvents regL As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
