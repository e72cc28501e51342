<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class physxCV
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Tabs = New System.Windows.Forms.TabControl
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.srcFB = New System.Windows.Forms.Button
        Me.srcFT = New System.Windows.Forms.TextBox
        Me.srcFileR = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.Label2 = New System.Windows.Forms.Label
        Me.statusL = New System.Windows.Forms.TextBox
        Me.Tabs.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tabs
        '
        Me.Tabs.Controls.Add(Me.TabPage4)
        Me.Tabs.ItemSize = New System.Drawing.Size(72, 19)
        Me.Tabs.Location = New System.Drawing.Point(3, 0)
        Me.Tabs.Name = "Tabs"
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.Size = New System.Drawing.Size(302, 244)
        Me.Tabs.TabIndex = 0
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.srcFB)
        Me.TabPage4.Controls.Add(Me.srcFT)
        Me.TabPage4.Controls.Add(Me.srcFileR)
        Me.TabPage4.Controls.Add(Me.Label1)
        Me.TabPage4.Location = New System.Drawing.Point(4, 23)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(294, 217)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Options"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'srcFB
        '
        Me.srcFB.Location = New System.Drawing.Point(156, 97)
        Me.srcFB.Name = "srcFB"
        Me.srcFB.Size = New System.Drawing.Size(60, 23)
        Me.srcFB.TabIndex = 6
        Me.srcFB.Text = "..."
        Me.srcFB.UseVisualStyleBackColor = True
        '
        'srcFT
        '
        Me.srcFT.Location = New System.Drawing.Point(58, 99)
        Me.srcFT.Name = "srcFT"
        Me.srcFT.Size = New System.Drawing.Size(92, 20)
        Me.srcFT.TabIndex = 5
        Me.srcFT.Tag = "sav"
        '
        'srcFileR
        '
        Me.srcFileR.AutoSize = True
        Me.srcFileR.Location = New System.Drawing.Point(22, 76)
        Me.srcFileR.Name = "srcFileR"
        Me.srcFileR.Size = New System.Drawing.Size(72, 17)
        Me.srcFileR.TabIndex = 4
        Me.srcFileR.Tag = "1"
        Me.srcFileR.Text = "Get from file"
        Me.srcFileR.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 260)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Status:"
        '
        'statusL
        '
        Me.statusL.BackColor = System.Drawing.Color.White
        Me.statusL.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.statusL.Location = New System.Drawing.Point(44, 260)
        Me.statusL.Multiline = True
        Me.statusL.Name = "statusL"
        Me.statusL.ReadOnly = True
        Me.statusL.Size = New System.Drawing.Size(257, 33)
        Me.statusL.TabIndex = 8
        Me.statusL.Text = "Click start to begin"
        '
        'physxCV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.statusL)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Tabs)
        Me.Name = "physxCV"
        Me.Size = New System.Drawing.Size(349, 317)
        Me.Tabs.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Tabs As System.Windows.Forms.TabControl
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents srcFB As System.Windows.Forms.Button
    Friend WithEvents srcFT As System.Windows.Forms.TextBox
    Friend WithEvents srcFileR As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents statusL As System.Windows.Forms.TextBox

End Class
