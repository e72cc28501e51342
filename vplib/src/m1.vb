' Declares the controls of a Windows Forms window as fields of the partial class m1, which derives
' from Form and implements mform. Each field is Friend, so code anywhere in the same assembly can
' reach it. Each is also WithEvents, so methods of the class can bind to its events through
' Handles clauses. Nothing here creates, sizes or arranges a control, and every field holds
' Nothing until an instance is assigned to it.
Imports fentanor.ExtData
Imports System.Web.HttpUtility
Imports System.Math
Imports fentanor.Tools


Partial Public Class m1
    Inherits System.Windows.Forms.Form
    Implements mform


    ''' <summary>
    ''' Because the field is WithEvents, assigning a new dialog to it detaches Handles-bound methods
    ''' from the old instance and attaches them to the new one; the same holds for every field
    ''' below.
    ''' </summary>
    Friend WithEvents lu As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lv As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents lw As System.Windows.Forms.Label
    Friend WithEvents lx As System.Windows.Forms.Label
    Friend WithEvents ly As System.Windows.Forms.Label
    Friend WithEvents lz As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents ma As System.Windows.Forms.Label
    Friend WithEvents mb As System.Windows.Forms.Label
    Friend WithEvents mc As System.Windows.Forms.Label
    ''' <summary>
    ''' The brackets escape Me, a Visual Basic keyword. Inside the class, [me] names this field,
    ''' while plain Me still names the form instance itself.
    ''' </summary>
    Friend WithEvents [me] As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents mg As System.Windows.Forms.Label
    Friend WithEvents mh As System.Windows.Forms.Label
    Friend WithEvents mi As System.Windows.Forms.Label
    Friend WithEvents mj As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents ml As System.Windows.Forms.Label
    Friend WithEvents mm As System.Windows.Forms.Label
    Friend WithEvents mn As System.Windows.Forms.Label
    Friend WithEvents mo As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents mq As System.Windows.Forms.Label
    Friend WithEvents mr As System.Windows.Forms.Label
    Friend WithEvents ms As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents mt As System.Windows.Forms.Label
    Friend WithEvents mu As System.Windows.Forms.Label
    Friend WithEvents mv As System.Windows.Forms.Label
    Friend WithEvents mw As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents mx As System.Windows.Forms.Label
    ''' <summary>
    ''' Not named My: a field of that name would hide the My namespace (My.Settings,
    ''' My.Resources) everywhere in this class.
    ''' </summary>
    Friend WithEvents my_ As System.Windows.Forms.Label
    Friend WithEvents mz As System.Windows.Forms.Label
    ''' <summary>
    ''' A SplitContainer has two panels, and child controls go into its Panel1 or Panel2 rather than
    ''' into the container itself; og further down follows the same rule.
    ''' </summary>
    Friend WithEvents na As System.Windows.Forms.SplitContainer


    Friend WithEvents nb As System.Windows.Forms.TextBox

    Friend WithEvents nc As System.Windows.Forms.Panel


    Friend WithEvents nd As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents ne As System.Windows.Forms.Label
    Friend WithEvents nf As System.Windows.Forms.Label
    Friend WithEvents ng As System.Windows.Forms.Label
    Friend WithEvents nh As System.Windows.Forms.Button

    Friend WithEvents ni As System.Windows.Forms.Label
    Friend WithEvents nj As System.Windows.Forms.ListBox
    Friend WithEvents nk As System.Windows.Forms.Button
    Friend WithEvents nl As System.Windows.Forms.Button

    Friend WithEvents no As System.Windows.Forms.Label
    Friend WithEvents np As System.Windows.Forms.Label
    Friend WithEvents nq As System.Windows.Forms.Label
    Friend WithEvents nr As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents nt As System.Windows.Forms.Label
    Friend WithEvents nu As System.Windows.Forms.Label
    Friend WithEvents nw As System.Windows.Forms.Label
    Friend WithEvents nx As System.Windows.Forms.TableLayoutPanel

    Friend WithEvents ny As System.Windows.Forms.Label
    Friend WithEvents nz As System.Windows.Forms.Label
    Friend WithEvents oa As System.Windows.Forms.Label
    ''' <summary>
    ''' The ToolStripStatusLabel fields oj, ok and ol are shown only after being added to a strip's
    ''' Items collection, not merely by being declared next to it.
    ''' </summary>
    Friend WithEvents ob As System.Windows.Forms.StatusStrip
    Friend WithEvents oc As System.Windows.Forms.MenuStrip

    Friend WithEvents od As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents oe As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Of is a keyword of the generic syntax, so the brackets are needed wherever this field is
    ''' written, while the name the field carries is simply "of".
    ''' </summary>
    Friend WithEvents [of] As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents og As System.Windows.Forms.SplitContainer

    Friend WithEvents oh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents oi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents oj As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ok As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ol As System.Windows.Forms.ToolStripStatusLabel

End Class
