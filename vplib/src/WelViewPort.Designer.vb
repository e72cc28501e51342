Partial Class WelViewPort
	Inherits fentanor.basetab

	Private Sub InitializeComponent()
		Me.resourceP = New System.Windows.Forms.FlowLayoutPanel
		Me.Label7 = New System.Windows.Forms.Label
		Me.LinkLabel4 = New System.Windows.Forms.LinkLabel
		Me.LinkLabel2 = New System.Windows.Forms.LinkLabel
		Me.LinkLabel3 = New System.Windows.Forms.LinkLabel
		Me.LinkLabel6 = New System.Windows.Forms.LinkLabel
		Me.LinkLabel5 = New System.Windows.Forms.LinkLabel
		Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
		Me.LinkLabel7 = New System.Windows.Forms.LinkLabel
		Me.LinkLabel8 = New System.Windows.Forms.LinkLabel
		Me.LinkLabel9 = New System.Windows.Forms.LinkLabel
		Me.LinkLabel10 = New System.Windows.Forms.LinkLabel
		Me.Label6 = New System.Windows.Forms.Label
		Me.Button1 = New System.Windows.Forms.Button
		Me.Label4 = New System.Windows.Forms.Label
		Me.folderL = New System.Windows.Forms.ComboBox
		Me.Label1 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.dirP = New System.Windows.Forms.Panel
		Me.loadb = New System.Windows.Forms.Button
		Me.viewB = New System.Windows.Forms.Button
		Me.firmwareChoose = New System.Windows.Forms.ListView
		Me.welcomeL = New System.Windows.Forms.Label
		Me.Label8 = New System.Windows.Forms.Label
		Me.dbgB = New System.Windows.Forms.Button
		Me.Label9 = New System.Windows.Forms.Label
		Me.Label3 = New System.Windows.Forms.Label
		Me.resourceP.SuspendLayout()
		Me.dirP.SuspendLayout()
		Me.SuspendLayout()
		' 
		' resourceP
		' 
		Me.resourceP.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
		Me.resourceP.Controls.Add(Me.Label7)
		Me.resourceP.Controls.Add(Me.LinkLabel4)
		Me.resourceP.Controls.Add(Me.LinkLabel2)
		Me.resourceP.Controls.Add(Me.LinkLabel3)
		Me.resourceP.Controls.Add(Me.LinkLabel6)
		Me.resourceP.Controls.Add(Me.LinkLabel5)
		Me.resourceP.Controls.Add(Me.LinkLabel1)
		Me.resourceP.Controls.Add(Me.LinkLabel7)
		Me.resourceP.Controls.Add(Me.LinkLabel8)
		Me.resourceP.Controls.Add(Me.LinkLabel9)
		Me.resourceP.Controls.Add(Me.LinkLabel10)
		Me.resourceP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.resourceP.Location = New System.Drawing.Point(8, 491)
		Me.resourceP.Name = "FlowLayoutPanel1"
		Me.resourceP.Size = New System.Drawing.Size(677, 42)
		Me.resourceP.TabIndex = 62
		' 
		' Label7
		' 
		Me.Label7.AutoSize = True
		Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label7.Location = New System.Drawing.Point(3, 0)
		Me.Label7.Name = "Label3"
		Me.Label7.Size = New System.Drawing.Size(66, 16)
		Me.Label7.TabIndex = 50
		Me.Label7.Text = "Resources:"
		' 
		' LinkLabel4
		' 
		Me.LinkLabel4.AutoSize = True
		Me.LinkLabel4.Location = New System.Drawing.Point(75, 0)
		Me.LinkLabel4.Name = "LinkLabel1"
		Me.LinkLabel4.Size = New System.Drawing.Size(37, 16)
		Me.LinkLabel4.TabIndex = 40
		Me.LinkLabel4.TabStop = True
		Me.LinkLabel4.Text = "Basics"
		' 
		' LinkLabel2
		' 
		Me.LinkLabel2.AutoSize = True
		Me.LinkLabel2.Location = New System.Drawing.Point(118, 0)
		Me.LinkLabel2.Name = "LinkLabel2"
		Me.LinkLabel2.Size = New System.Drawing.Size(99, 16)
		Me.LinkLabel2.TabIndex = 35
		Me.LinkLabel2.TabStop = True
		Me.LinkLabel2.Text = "Spin Tutorials"
		' 
		' LinkLabel3
		' 
		Me.LinkLabel3.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
		Me.LinkLabel3.AutoSize = True
		Me.LinkLabel3.BackColor = System.Drawing.Color.Transparent
		Me.LinkLabel3.Location = New System.Drawing.Point(223, 0)
		Me.LinkLabel3.Name = "LinkLabel3"
		Me.LinkLabel3.Size = New System.Drawing.Size(61, 16)
		Me.LinkLabel3.TabIndex = 36
		Me.LinkLabel3.TabStop = True
		Me.LinkLabel3.Text = "Preferences"
		' 
		' LinkLabel6
		' 
		Me.LinkLabel6.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
		Me.LinkLabel6.AutoSize = True
		Me.LinkLabel6.BackColor = System.Drawing.Color.Transparent
		Me.LinkLabel6.Location = New System.Drawing.Point(290, 0)
		Me.LinkLabel6.Name = "LinkLabel6"
		Me.LinkLabel6.Size = New System.Drawing.Size(81, 16)
		Me.LinkLabel6.TabIndex = 42
		Me.LinkLabel6.TabStop = True
		Me.LinkLabel6.Text = "Spin Reference"
		' 
		' LinkLabel5
		' 
		Me.LinkLabel5.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
		Me.LinkLabel5.AutoSize = True
		Me.LinkLabel5.BackColor = System.Drawing.Color.Transparent
		Me.LinkLabel5.Location = New System.Drawing.Point(377, 0)
		Me.LinkLabel5.Name = "LinkLabel5"
		Me.LinkLabel5.Size = New System.Drawing.Size(52, 16)
		Me.LinkLabel5.TabIndex = 41
		Me.LinkLabel5.TabStop = True
		Me.LinkLabel5.Text = "Parallax"
		' 
		' LinkLabel1
		' 
		Me.LinkLabel1.AutoSize = True
		Me.LinkLabel1.Location = New System.Drawing.Point(435, 0)
		Me.LinkLabel1.Name = "Label9"
		Me.LinkLabel1.Size = New System.Drawing.Size(82, 16)
		Me.LinkLabel1.TabIndex = 34
		Me.LinkLabel1.TabStop = True
		Me.LinkLabel1.Text = "Revision history"
		' 
		' LinkLabel7
		' 
		Me.LinkLabel7.AutoSize = True
		Me.LinkLabel7.Location = New System.Drawing.Point(523, 0)
		Me.LinkLabel7.Name = "LinkLabel4"
		Me.LinkLabel7.Size = New System.Drawing.Size(36, 16)
		Me.LinkLabel7.TabIndex = 51
		Me.LinkLabel7.TabStop = True
		Me.LinkLabel7.Text = "Blog"
		' 
		' LinkLabel8
		' 
		Me.LinkLabel8.AutoSize = True
		Me.LinkLabel8.Location = New System.Drawing.Point(565, 0)
		Me.LinkLabel8.Name = "LinkLabel7"
		Me.LinkLabel8.Size = New System.Drawing.Size(53, 16)
		Me.LinkLabel8.TabIndex = 52
		Me.LinkLabel8.TabStop = True
		Me.LinkLabel8.Text = "Boards"
		' 
		' LinkLabel9
		' 
		Me.LinkLabel9.AutoSize = True
		Me.LinkLabel9.Location = New System.Drawing.Point(3, 16)
		Me.LinkLabel9.Name = "LinkLabel8"
		Me.LinkLabel9.Size = New System.Drawing.Size(52, 16)
		Me.LinkLabel9.TabIndex = 53
		Me.LinkLabel9.TabStop = True
		Me.LinkLabel9.Text = "Chips"
		' 
		' LinkLabel10
		' 
		Me.LinkLabel10.AutoSize = True
		Me.LinkLabel10.Location = New System.Drawing.Point(58, 16)
		Me.LinkLabel10.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
		Me.LinkLabel10.Name = "LinkLabel10"
		Me.LinkLabel10.Size = New System.Drawing.Size(109, 16)
		Me.LinkLabel10.TabIndex = 54
		Me.LinkLabel10.TabStop = True
		Me.LinkLabel10.Text = "Power Properties"
		' 
		' Label6
		' 
		Me.Label6.AutoSize = True
		Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label6.Location = New System.Drawing.Point(3, 210)
		Me.Label6.Name = "Label7"
		Me.Label6.Size = New System.Drawing.Size(78, 20)
		Me.Label6.TabIndex = 61
		Me.Label6.Text = "Workspace"
		' 
		' Button1
		' 
		Me.Button1.Anchor = (CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
		Me.Button1.Location = New System.Drawing.Point(485, 1)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(51, 26)
		Me.Button1.TabIndex = 60
		Me.Button1.Text = "Find"
		Me.Button1.UseVisualStyleBackColor = True
		' 
		' Label4
		' 
		Me.Label4.AutoSize = True
		Me.Label4.Location = New System.Drawing.Point(3, 8)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(39, 13)
		Me.Label4.TabIndex = 58
		Me.Label4.Text = "Folder:"
		' 
		' folderL
		' 
		Me.folderL.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
		Me.folderL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.folderL.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.folderL.FormattingEnabled = True
		Me.folderL.Location = New System.Drawing.Point(46, 3)
		Me.folderL.Name = "folderL"
		Me.folderL.Size = New System.Drawing.Size(431, 24)
		Me.folderL.TabIndex = 55
		' 
		' Label1
		' 
		Me.Label1.AutoSize = True
		Me.Label1.BackColor = System.Drawing.Color.Transparent
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Location = New System.Drawing.Point(16, 123)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(342, 20)
		Me.Label1.TabIndex = 56
		Me.Label1.Text = "If there is a propeller board attached,"
		' 
		' Label2
		' 
		Me.Label2.AutoSize = True
		Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.Location = New System.Drawing.Point(16, 103)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(343, 20)
		Me.Label2.TabIndex = 53
		Me.Label2.Text = "Existing project files are located in the folder:"
		' 
		' dirP
		' 
		Me.dirP.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
		Me.dirP.Controls.Add(Me.Label4)
		Me.dirP.Controls.Add(Me.folderL)
		Me.dirP.Controls.Add(Me.Button1)
		Me.dirP.Location = New System.Drawing.Point(107, 210)
		Me.dirP.Name = "dirP"
		Me.dirP.Size = New System.Drawing.Size(536, 30)
		Me.dirP.TabIndex = 63
		' 
		' loadb
		' 
		Me.loadb.Location = New System.Drawing.Point(24, 324)
		Me.loadb.Name = "loadb"
		Me.loadb.Size = New System.Drawing.Size(77, 34)
		Me.loadb.TabIndex = 64
		Me.loadb.Text = "Load+Run"
		Me.loadb.UseVisualStyleBackColor = True
		' 
		' viewB
		' 
		Me.viewB.Location = New System.Drawing.Point(24, 243)
		Me.viewB.Name = "viewB"
		Me.viewB.Size = New System.Drawing.Size(77, 35)
		Me.viewB.TabIndex = 65
		Me.viewB.Text = "View"
		Me.viewB.UseVisualStyleBackColor = True
		' 
		' firmwareChoose
		' 
		Me.firmwareChoose.Anchor = (CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
		Me.firmwareChoose.FullRowSelect = True
		Me.firmwareChoose.HideSelection = False
		Me.firmwareChoose.Location = New System.Drawing.Point(107, 243)
		Me.firmwareChoose.MultiSelect = False
		Me.firmwareChoose.Name = "firmwareChoose"
		Me.firmwareChoose.ShowItemToolTips = True
		Me.firmwareChoose.Size = New System.Drawing.Size(539, 242)
		Me.firmwareChoose.TabIndex = 66
		Me.firmwareChoose.UseCompatibleStateImageBehavior = False
		Me.firmwareChoose.View = System.Windows.Forms.View.Details
		' 
		' welcomeL
		' 
		Me.welcomeL.Anchor = (CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
		Me.welcomeL.AutoSize = True
		Me.welcomeL.BackColor = System.Drawing.Color.Transparent
		Me.welcomeL.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.welcomeL.ForeColor = System.Drawing.Color.Black
		Me.welcomeL.Location = New System.Drawing.Point(3, 47)
		Me.welcomeL.Name = "welcomeL"
		Me.welcomeL.Size = New System.Drawing.Size(235, 25)
		Me.welcomeL.TabIndex = 67
		Me.welcomeL.Text = "Welcome to VPE!"
		Me.welcomeL.TextAlign = System.Drawing.ContentAlignment.TopCenter
		' 
		' Label8
		' 
		Me.Label8.AutoSize = True
		Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label8.Location = New System.Drawing.Point(16, 143)
		Me.Label8.Name = "Label6"
		Me.Label8.Size = New System.Drawing.Size(431, 20)
		Me.Label8.TabIndex = 74
		Me.Label8.Text = "Position the workspace to point to your new project:"
		' 
		' dbgB
		' 
		Me.dbgB.Location = New System.Drawing.Point(24, 284)
		Me.dbgB.Name = "dbgB"
		Me.dbgB.Size = New System.Drawing.Size(77, 34)
		Me.dbgB.TabIndex = 76
		Me.dbgB.Text = "Debug"
		Me.dbgB.UseVisualStyleBackColor = True
		' 
		' Label9
		' 
		Me.Label9.AutoSize = True
		Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label9.Location = New System.Drawing.Point(4, 73)
		Me.Label9.Name = "resourceP"
		Me.Label9.Size = New System.Drawing.Size(371, 20)
		Me.Label9.TabIndex = 77
		Me.Label9.Text = "For help check out the following online resources:"
		' 
		' Label3
		' 
		Me.Label3.AutoSize = True
		Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.Location = New System.Drawing.Point(16, 163)
		Me.Label3.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
		Me.Label3.Name = "Label8"
		Me.Label3.Size = New System.Drawing.Size(428, 20)
		Me.Label3.TabIndex = 57
		Me.Label3.Text = "Open a .spin or .side file from current workspace to edit and run:"
		' 
		' WelViewPort
		' 
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.White
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Label9)
		Me.Controls.Add(Me.viewB)
		Me.Controls.Add(Me.dbgB)
		Me.Controls.Add(Me.Label8)
		Me.Controls.Add(Me.welcomeL)
		Me.Controls.Add(Me.firmwareChoose)
		Me.Controls.Add(Me.loadb)
		Me.Controls.Add(Me.dirP)
		Me.Controls.Add(Me.resourceP)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.Label2)
		Me.MinimumSize = New System.Drawing.Size(600, 450)
		Me.Name = "WelViewPort"
		Me.Size = New System.Drawing.Size(688, 536)
		Me.resourceP.ResumeLayout(False)
		Me.resourceP.PerformLayout()
		Me.dirP.ResumeLayout(False)
		Me.dirP.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents resourceP As System.Windows.Forms.FlowLayoutPanel
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents LinkLabel4 As System.Windows.Forms.LinkLabel
	Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
	Protected WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
	Protected WithEvents LinkLabel3 As System.Windows.Forms.LinkLabel
	Protected WithEvents LinkLabel6 As System.Windows.Forms.LinkLabel
	Protected WithEvents LinkLabel5 As System.Windows.Forms.LinkLabel
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents folderL As System.Windows.Forms.ComboBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents dirP As System.Windows.Forms.Panel
	Friend WithEvents loadb As System.Windows.Forms.Button
	Friend WithEvents viewB As System.Windows.Forms.Button
	Friend WithEvents firmwareChoose As System.Windows.Forms.ListView
	Friend WithEvents welcomeL As System.Windows.Forms.Label
	Friend WithEvents LinkLabel7 As System.Windows.Forms.LinkLabel
	Friend WithEvents LinkLabel8 As System.Windows.Forms.LinkLabel
	Friend WithEvents LinkLabel9 As System.Windows.Forms.LinkLabel
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Protected WithEvents LinkLabel10 As System.Windows.Forms.LinkLabel
	Friend WithEvents dbgB As System.Windows.Forms.Button
End Class
