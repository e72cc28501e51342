Imports vpx = fentanor.ExtData

Partial Class m1
    Inherits System.Windows.Forms.Form

    Friend WithEvents onewmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents onewsbox As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents oopen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents oclose As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents osave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents olock As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents olctrl As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents otips As System.Windows.Forms.ToolTip
    Friend WithEvents otimer As System.Windows.Forms.Timer
    Friend WithEvents othelpx As System.Windows.Forms.HelpProvider
    Friend WithEvents otimerc As System.Windows.Forms.Timer
    Friend WithEvents oimglist As System.Windows.Forms.ImageList
    Friend WithEvents otabrender As System.Windows.Forms.TabControl
    Friend WithEvents ojval0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ojval1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ojval2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ojval3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ojval4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents otbmenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents olstat As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents otopc As System.Windows.Forms.ToolStripContainer
    Friend WithEvents otoolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents obnwind As System.Windows.Forms.ToolStripButton
    Friend WithEvents obcintf As System.Windows.Forms.ToolStripButton
    Friend WithEvents obfprint As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents olslid As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ojhelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ostbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents omid1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ojave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents omid2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ostquick As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents omid3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ojspal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ojview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ojstm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents omid4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ojwtm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ojfwtm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ojminz As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ojfst As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents omid5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents oprest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ostatus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents obchkl As System.Windows.Forms.ToolStripButton
    Friend WithEvents osep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents otpg As vpx.TPage
    Friend WithEvents ombrnc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents osep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ojbnld As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents oshelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents omid6 As System.Windows.Forms.ToolStripSeparator
End Class
