<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PreferencesC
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
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.baudB = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.connectInactiveC = New System.Windows.Forms.CheckBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.bufferL = New System.Windows.Forms.ComboBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.AutoL = New System.Windows.Forms.ComboBox
        Me.defaultB = New System.Windows.Forms.Button
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.showHintsC = New System.Windows.Forms.CheckBox
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GammaT = New System.Windows.Forms.TextBox
        Me.ContrastT = New System.Windows.Forms.TextBox
        Me.brightT = New System.Windows.Forms.TextBox
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.sampleT = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.showconsole = New System.Windows.Forms.CheckBox
        Me.cPrjCompile = New System.Windows.Forms.TextBox
        Me.cCompiler = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.cPrjLink = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.cSingleCompile = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.folderL = New System.Windows.Forms.ListBox
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.delB = New System.Windows.Forms.Button
        Me.debuggerT = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(515, 439)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 26)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(587, 439)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 27)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.baudB)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.connectInactiveC)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(210, 66)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Serial Link"
        '
        'baudB
        '
        Me.baudB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.baudB.FormattingEnabled = True
        Me.baudB.Items.AddRange(New Object() {"", "", ""})
        Me.baudB.Location = New System.Drawing.Point(103, 36)
        Me.baudB.Name = "baudB"
        Me.baudB.Size = New System.Drawing.Size(101, 21)
        Me.baudB.TabIndex = 5
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 39)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(58, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Baud rate"
        '
        'connectInactiveC
        '
        Me.connectInactiveC.AutoSize = True
        Me.connectInactiveC.Location = New System.Drawing.Point(6, 19)
        Me.connectInactiveC.Name = "connectInactiveC"
        Me.connectInactiveC.Size = New System.Drawing.Size(200, 17)
        Me.connectInactiveC.TabIndex = 0
        Me.connectInactiveC.Text = "Connect when Window Not Active"
        Me.connectInactiveC.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.bufferL)
        Me.GroupBox4.Location = New System.Drawing.Point(228, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(210, 66)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Smart Pin OScope Buffer"
        '
        'bufferL
        '
        Me.bufferL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.bufferL.FormattingEnabled = True
        Me.bufferL.Items.AddRange(New Object() {"Off"})
        Me.bufferL.Location = New System.Drawing.Point(8, 19)
        Me.bufferL.Name = "bufferL"
        Me.bufferL.Size = New System.Drawing.Size(101, 21)
        Me.bufferL.TabIndex = 2
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label5)
        Me.GroupBox5.Controls.Add(Me.AutoL)
        Me.GroupBox5.Location = New System.Drawing.Point(226, 82)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(213, 48)
        Me.GroupBox5.TabIndex = 4
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Auto Upload Delay (sec)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(115, 22)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(47, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "cdebugger"
        '
        'AutoL
        '
        Me.AutoL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.AutoL.FormattingEnabled = True
        Me.AutoL.Location = New System.Drawing.Point(8, 19)
        Me.AutoL.Name = "AutoL"
        Me.AutoL.Size = New System.Drawing.Size(101, 21)
        Me.AutoL.TabIndex = 2
        '
        'defaultB
        '
        Me.defaultB.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.defaultB.Location = New System.Drawing.Point(442, 439)
        Me.defaultB.Name = "defaultB"
        Me.defaultB.Size = New System.Drawing.Size(67, 26)
        Me.defaultB.TabIndex = 2
        Me.defaultB.Text = "Default"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.showHintsC)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 82)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(210, 48)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Program Hint Messages"
        '
        'showHintsC
        '
        Me.showHintsC.AutoSize = True
        Me.showHintsC.Location = New System.Drawing.Point(8, 17)
        Me.showHintsC.Name = "showHintsC"
        Me.showHintsC.Size = New System.Drawing.Size(119, 17)
        Me.showHintsC.TabIndex = 0
        Me.showHintsC.Text = "Show Hint Messages"
        Me.showHintsC.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.Label3)
        Me.GroupBox7.Controls.Add(Me.Label2)
        Me.GroupBox7.Controls.Add(Me.Label1)
        Me.GroupBox7.Controls.Add(Me.GammaT)
        Me.GroupBox7.Controls.Add(Me.ContrastT)
        Me.GroupBox7.Controls.Add(Me.brightT)
        Me.GroupBox7.Location = New System.Drawing.Point(445, 12)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(210, 96)
        Me.GroupBox7.TabIndex = 4
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "FFT Display"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Gamma"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Contrast"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Brightness"
        '
        'GammaT
        '
        Me.GammaT.Location = New System.Drawing.Point(104, 72)
        Me.GammaT.Name = "GammaT"
        Me.GammaT.Size = New System.Drawing.Size(100, 20)
        Me.GammaT.TabIndex = 2
        '
        'ContrastT
        '
        Me.ContrastT.Location = New System.Drawing.Point(104, 46)
        Me.ContrastT.Name = "ContrastT"
        Me.ContrastT.Size = New System.Drawing.Size(100, 20)
        Me.ContrastT.TabIndex = 1
        '
        'brightT
        '
        Me.brightT.Location = New System.Drawing.Point(104, 20)
        Me.brightT.Name = "brightT"
        Me.brightT.Size = New System.Drawing.Size(100, 20)
        Me.brightT.TabIndex = 0
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.Label7)
        Me.GroupBox9.Controls.Add(Me.sampleT)
        Me.GroupBox9.Location = New System.Drawing.Point(445, 110)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(210, 69)
        Me.GroupBox9.TabIndex = 3
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "FFT Resolution"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(9, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Sample Interval"
        '
        'sampleT
        '
        Me.sampleT.Location = New System.Drawing.Point(104, 18)
        Me.sampleT.Name = "sampleT"
        Me.sampleT.Size = New System.Drawing.Size(100, 20)
        Me.sampleT.TabIndex = 3
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.debuggerT)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.showconsole)
        Me.GroupBox3.Controls.Add(Me.cPrjCompile)
        Me.GroupBox3.Controls.Add(Me.cCompiler)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.cPrjLink)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.cSingleCompile)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Location = New System.Drawing.Point(10, 136)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(429, 175)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "C Programming Commands"
        '
        'showconsole
        '
        Me.showconsole.AutoSize = True
        Me.showconsole.Location = New System.Drawing.Point(112, 145)
        Me.showconsole.Name = "showconsole"
        Me.showconsole.Size = New System.Drawing.Size(169, 17)
        Me.showconsole.TabIndex = 20
        Me.showconsole.Text = "Show Console When Compiling"
        Me.showconsole.UseVisualStyleBackColor = True
        '
        'cPrjCompile
        '
        Me.cPrjCompile.Location = New System.Drawing.Point(112, 68)
        Me.cPrjCompile.Name = "cPrjCompile"
        Me.cPrjCompile.Size = New System.Drawing.Size(311, 20)
        Me.cPrjCompile.TabIndex = 19
        '
        'cCompiler
        '
        Me.cCompiler.Location = New System.Drawing.Point(112, 13)
        Me.cCompiler.Name = "cCompiler"
        Me.cCompiler.Size = New System.Drawing.Size(311, 20)
        Me.cCompiler.TabIndex = 18
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 97)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(59, 13)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "cprjlink"
        '
        'cPrjLink
        '
        Me.cPrjLink.Location = New System.Drawing.Point(112, 94)
        Me.cPrjLink.Name = "cPrjLink"
        Me.cPrjLink.Size = New System.Drawing.Size(311, 20)
        Me.cPrjLink.TabIndex = 17
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 71)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(79, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "cprjcompile"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Compile"
        '
        'cSingleCompile
        '
        Me.cSingleCompile.Location = New System.Drawing.Point(112, 39)
        Me.cSingleCompile.Name = "cSingleCompile"
        Me.cSingleCompile.Size = New System.Drawing.Size(311, 20)
        Me.cSingleCompile.TabIndex = 14
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 42)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(89, 13)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "cSingle"
        '
        'folderL
        '
        Me.folderL.FormattingEnabled = True
        Me.folderL.Location = New System.Drawing.Point(118, 19)
        Me.folderL.Name = "folderL"
        Me.folderL.Size = New System.Drawing.Size(521, 69)
        Me.folderL.TabIndex = 6
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.delB)
        Me.GroupBox6.Controls.Add(Me.folderL)
        Me.GroupBox6.Location = New System.Drawing.Point(10, 317)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(644, 99)
        Me.GroupBox6.TabIndex = 7
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Added Firmware Folders"
        '
        'delB
        '
        Me.delB.Location = New System.Drawing.Point(9, 19)
        Me.delB.Name = "delB"
        Me.delB.Size = New System.Drawing.Size(86, 37)
        Me.delB.TabIndex = 7
        Me.delB.Text = "Delete Folder"
        Me.delB.UseVisualStyleBackColor = True
        '
        'debuggerT
        '
        Me.debuggerT.Location = New System.Drawing.Point(112, 119)
        Me.debuggerT.Name = "debuggerT"
        Me.debuggerT.Size = New System.Drawing.Size(311, 20)
        Me.debuggerT.TabIndex = 22
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 122)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(54, 13)
        Me.Label11.TabIndex = 21
        Me.Label11.Text = "Debugger"
        '
        'PreferencesC
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(661, 477)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox9)
        Me.Controls.Add(Me.GroupBox7)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.defaultB)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PreferencesC"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Preferences"
        Me.TopMost = True
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents connectInactiveC As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents bufferL As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents AutoL As System.Windows.Forms.ComboBox
    Friend WithEvents defaultB As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents showHintsC As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GammaT As System.Windows.Forms.TextBox
    Friend WithEvents ContrastT As System.Windows.Forms.TextBox
    Friend WithEvents brightT As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents sampleT As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents baudB As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cSingleCompile As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cPrjCompile As System.Windows.Forms.TextBox
    Friend WithEvents cCompiler As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cPrjLink As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents folderL As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents delB As System.Windows.Forms.Button
    Friend WithEvents showconsole As System.Windows.Forms.CheckBox
    Friend WithEvents debuggerT As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label

End Class
