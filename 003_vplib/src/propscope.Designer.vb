Partial Class propscope
    Inherits System.Windows.Forms.Form
    Implements fentanor.ExtData.mform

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
