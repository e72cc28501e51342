Partial Class propscope
    Inherits System.Windows.Forms.Form
    Implements fentanor.ExtData.mform

    'Builds the form's controls: menu bar on top, status bar below, and a split view with the
    'widget library (added at Load) on the left and the tab pages on the right.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim StatusStrip1 As New System.Windows.Forms.StatusStrip
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.LoadFirmwareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.SaveItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.RestartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.FullScreenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StreamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExternalCardInfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ConnectM = New System.Windows.Forms.ToolStripMenuItem
        Me.StopM = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TriggerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AquisitionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CursorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ManageToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.PortPreferencesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IdentifyT = New System.Windows.Forms.ToolStripMenuItem
        Me.SourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PositionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EdgeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Channel1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Channel2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExternalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem
        Me.RiseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FallToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AutomaticToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContinuousToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StoppedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SingleShotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BothToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PlugInMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.AddToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ManageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpManualPDFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.CheckForUpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.HelpStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.HelpL = New System.Windows.Forms.ToolStripStatusLabel
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.psTabs = New System.Windows.Forms.TabControl
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Hover = New System.Windows.Forms.Timer(Me.components)
        Me.UpdateFrame = New System.Windows.Forms.Timer(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.iList = New System.Windows.Forms.ImageList(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ToolStripContainer1.BottomToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        StatusStrip1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripContainer1
        '
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.SplitContainer1)
        Me.ToolStripContainer1.TopToolStripPanel.Controls.Add(Me.MenuStrip1)
        Me.ToolStripContainer1.BottomToolStripPanel.Controls.Add(StatusStrip1)
        Me.ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.EditMenu, Me.ViewMenu, Me.ConnectM, Me.StopM, Me.ToolsToolStripMenuItem, Me.PlugInMenu, Me.HelpMenu})
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadFirmwareToolStripMenuItem, Me.ToolStripSeparator5, Me.SaveItem, Me.ToolStripSeparator9, Me.PrintToolStripMenuItem, Me.ToolStripSeparator2, Me.RestartToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Text = "&File"
        Me.LoadFirmwareToolStripMenuItem.Name = "LoadFirmwareToolStripMenuItem"
        Me.LoadFirmwareToolStripMenuItem.Text = "Load Firmware"
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.SaveItem.Name = "SaveItem"
        Me.SaveItem.Text = "Save"
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Text = "Print"
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.RestartToolStripMenuItem.Name = "RestartToolStripMenuItem"
        Me.RestartToolStripMenuItem.Text = "Restart"
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "Exit"
        Me.EditMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.CopyDataToolStripMenuItem})
        Me.EditMenu.Name = "EditMenu"
        Me.EditMenu.Text = "&Edit"
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Text = "Copy"
        Me.CopyDataToolStripMenuItem.Name = "CopyDataToolStripMenuItem"
        Me.CopyDataToolStripMenuItem.Text = "Copy Data"
        Me.ViewMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FullScreenToolStripMenuItem, Me.StreamToolStripMenuItem, Me.ExternalCardInfoToolStripMenuItem})
        Me.ViewMenu.Name = "ViewMenu"
        Me.ViewMenu.Text = "&View"
        Me.FullScreenToolStripMenuItem.Name = "FullScreenToolStripMenuItem"
        Me.FullScreenToolStripMenuItem.Text = "Full Screen"
        Me.StreamToolStripMenuItem.Name = "StreamToolStripMenuItem"
        Me.StreamToolStripMenuItem.Text = "Stream"
        Me.ExternalCardInfoToolStripMenuItem.Name = "ExternalCardInfoToolStripMenuItem"
        Me.ExternalCardInfoToolStripMenuItem.Text = "External Card Info"
        Me.ConnectM.Name = "ConnectM"
        Me.ConnectM.Text = "Connect"
        Me.StopM.Name = "StopM"
        Me.StopM.Text = "Stop"
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TriggerToolStripMenuItem, Me.AquisitionToolStripMenuItem, Me.CursorsToolStripMenuItem, Me.ManageToolStripMenuItem1, Me.PortPreferencesToolStripMenuItem, Me.IdentifyT})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        Me.TriggerToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SourceToolStripMenuItem, Me.PositionToolStripMenuItem, Me.EdgeToolStripMenuItem, Me.ModeToolStripMenuItem})
        Me.TriggerToolStripMenuItem.Name = "TriggerToolStripMenuItem"
        Me.TriggerToolStripMenuItem.Text = "Trigger"
        Me.AquisitionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContinuousToolStripMenuItem, Me.StoppedToolStripMenuItem, Me.SingleShotToolStripMenuItem})
        Me.AquisitionToolStripMenuItem.Name = "AquisitionToolStripMenuItem"
        Me.AquisitionToolStripMenuItem.Text = "Aquisition"
        Me.CursorsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HorizontalToolStripMenuItem, Me.VerticalToolStripMenuItem, Me.BothToolStripMenuItem, Me.NoneToolStripMenuItem})
        Me.CursorsToolStripMenuItem.Name = "CursorsToolStripMenuItem"
        Me.CursorsToolStripMenuItem.Text = "Cursors"
        Me.ManageToolStripMenuItem1.Name = "ManageToolStripMenuItem1"
        Me.ManageToolStripMenuItem1.Text = "Manage probes"
        Me.PortPreferencesToolStripMenuItem.Name = "PortPreferencesToolStripMenuItem"
        Me.PortPreferencesToolStripMenuItem.Text = "Port Preferences"
        Me.IdentifyT.Name = "IdentifyT"
        Me.IdentifyT.Text = "Identify"
        Me.SourceToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Channel1ToolStripMenuItem, Me.Channel2ToolStripMenuItem, Me.ExternalToolStripMenuItem})
        Me.SourceToolStripMenuItem.Name = "SourceToolStripMenuItem"
        Me.SourceToolStripMenuItem.Text = "Source"
        Me.PositionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4})
        Me.PositionToolStripMenuItem.Name = "PositionToolStripMenuItem"
        Me.PositionToolStripMenuItem.Text = "Position"
        Me.EdgeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RiseToolStripMenuItem, Me.FallToolStripMenuItem})
        Me.EdgeToolStripMenuItem.Name = "EdgeToolStripMenuItem"
        Me.EdgeToolStripMenuItem.Text = "Edge"
        Me.ModeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AutomaticToolStripMenuItem, Me.ManualToolStripMenuItem})
        Me.ModeToolStripMenuItem.Name = "ModeToolStripMenuItem"
        Me.ModeToolStripMenuItem.Text = "Mode"
        Me.Channel1ToolStripMenuItem.Name = "Channel1ToolStripMenuItem"
        Me.Channel1ToolStripMenuItem.Text = "Channel 1"
        Me.Channel2ToolStripMenuItem.Name = "Channel2ToolStripMenuItem"
        Me.Channel2ToolStripMenuItem.Text = "Channel 2"
        Me.ExternalToolStripMenuItem.Name = "ExternalToolStripMenuItem"
        Me.ExternalToolStripMenuItem.Text = "External"
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Text = "ToolStripMenuItem2"
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Text = "ToolStripMenuItem3"
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Text = "ToolStripMenuItem4"
        Me.RiseToolStripMenuItem.Name = "RiseToolStripMenuItem"
        Me.RiseToolStripMenuItem.Text = "Rise"
        Me.FallToolStripMenuItem.Name = "FallToolStripMenuItem"
        Me.FallToolStripMenuItem.Text = "Fall"
        Me.AutomaticToolStripMenuItem.Name = "AutomaticToolStripMenuItem"
        Me.AutomaticToolStripMenuItem.Text = "Automatic"
        Me.ManualToolStripMenuItem.Name = "ManualToolStripMenuItem"
        Me.ManualToolStripMenuItem.Text = "Manual"
        Me.ContinuousToolStripMenuItem.Name = "ContinuousToolStripMenuItem"
        Me.ContinuousToolStripMenuItem.Text = "Continuous"
        Me.StoppedToolStripMenuItem.Name = "StoppedToolStripMenuItem"
        Me.StoppedToolStripMenuItem.Text = "Stopped"
        Me.SingleShotToolStripMenuItem.Name = "SingleShotToolStripMenuItem"
        Me.SingleShotToolStripMenuItem.Text = "Single Shot"
        Me.HorizontalToolStripMenuItem.Name = "HorizontalToolStripMenuItem"
        Me.HorizontalToolStripMenuItem.Text = "Horizontal"
        Me.VerticalToolStripMenuItem.Name = "VerticalToolStripMenuItem"
        Me.VerticalToolStripMenuItem.Text = "Vertical"
        Me.BothToolStripMenuItem.Name = "BothToolStripMenuItem"
        Me.BothToolStripMenuItem.Text = "Both"
        Me.NoneToolStripMenuItem.Name = "NoneToolStripMenuItem"
        Me.NoneToolStripMenuItem.Text = "None"
        Me.PlugInMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddToolStripMenuItem, Me.ToolStripSeparator4, Me.ManageToolStripMenuItem, Me.ToolStripSeparator6})
        Me.PlugInMenu.Name = "PlugInMenu"
        Me.PlugInMenu.Text = "Plug-ins"
        Me.AddToolStripMenuItem.Name = "AddToolStripMenuItem"
        Me.AddToolStripMenuItem.Text = "Add"
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ManageToolStripMenuItem.Name = "ManageToolStripMenuItem"
        Me.ManageToolStripMenuItem.Text = "Manage"
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem1, Me.HelpManualPDFToolStripMenuItem, Me.ToolStripSeparator1, Me.CheckForUpdatesToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.Text = "&Help"
        Me.HelpToolStripMenuItem1.Name = "HelpToolStripMenuItem1"
        Me.HelpToolStripMenuItem1.Text = "Help"
        Me.HelpManualPDFToolStripMenuItem.Name = "HelpManualPDFToolStripMenuItem"
        Me.HelpManualPDFToolStripMenuItem.Text = "Help Manual PDF"
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.CheckForUpdatesToolStripMenuItem.Name = "CheckForUpdatesToolStripMenuItem"
        Me.CheckForUpdatesToolStripMenuItem.Text = "Check For Updates"
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'StatusStrip1
        '
        StatusStrip1.Dock = System.Windows.Forms.DockStyle.None
        StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RLabel, Me.HelpStatus, Me.HelpL})
        StatusStrip1.Name = "StatusStrip1"
        StatusStrip1.ShowItemToolTips = True
        Me.RLabel.Name = "RLabel"
        Me.HelpStatus.Name = "HelpStatus"
        Me.HelpL.Name = "HelpL"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Panel2.Controls.Add(Me.psTabs)
        '
        'psTabs
        '
        Me.psTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.psTabs.Name = "psTabs"
        AddHandler Me.psTabs.Resize, AddressOf Globals.TabPage_Resize
        '
        'UpdateFrame
        '
        Me.UpdateFrame.Interval = 2000
        '
        'iList
        '
        Me.iList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.iList.ImageSize = New System.Drawing.Size(16, 16)
        '
        'propscope
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Size = New System.Drawing.Size(823, 742)
        Me.Controls.Add(Me.ToolStripContainer1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "propscope"
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.BottomToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.BottomToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        StatusStrip1.ResumeLayout(False)
        StatusStrip1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents el As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tm_view_basic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsb_o_loc1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents undostatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Tips As System.Windows.Forms.ToolTip
    Friend WithEvents ti As System.Windows.Forms.Timer
    Friend WithEvents HelpProv As System.Windows.Forms.HelpProvider
    Friend WithEvents mtwait As System.Windows.Forms.Timer
    Friend WithEvents il As System.Windows.Forms.ImageList
    Friend WithEvents tm_user_switch As System.Windows.Forms.TabControl
    Friend WithEvents tm_view_user As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_view_developer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_idprop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_loc_advanced As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ts As System.Windows.Forms.ToolStripContainer
    Friend WithEvents tm_goline As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_bm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tl_seperator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tm_ord As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tl_seperator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tm_vars_info As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_vars_highlight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_home As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsb_op_assemble As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tm_graph_scale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsb_op_zoom As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tm_frame_main As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_frame_cmdline As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_frame_tab As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_frame_prop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_frame_stat As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_file_import As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_file_export As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_vars_observe As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_file_save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_graph_style As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_vars_output As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_frame_obs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_frame_wave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_vars_watch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_view_obspres As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_view_wavepres As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_view_messages As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_good As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_log As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_locvar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_glolocvar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_pick_loc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_view_glolocvar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_view_pickp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_view_localvar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tm_view_log As System.Windows.Forms.ToolStripMenuItem
End Class
