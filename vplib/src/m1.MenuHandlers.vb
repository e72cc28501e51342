' Event handlers for the main form's menus, window activation, drag-and-drop and clipboard, plus
' the members the form provides for the mform interface. Most handlers forward to shared state in
' extd, to pio to start or stop I/O, or to gr for widget operations. The inmsg flag is set to True
' around modal dialogs, so the Activated and Deactivate handlers that fire when a dialog opens or
' closes skip their connection handling. Edit commands go through passToFocused first. It sends
' them to a focused text box or tab, and it lets the widget clipboard logic run only in edit mode.
Imports fentanor
Imports fentanor.basetab
Imports fentanor.ExtData
Imports fentanor.globals
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Forms.ComponentModel
Imports NDde
Imports System.Data.OleDb
Imports System.Web
Imports vplib.langstr

Partial Public Class m1
    Inherits System.Windows.Forms.Form
    Implements fentanor.ExtData.mform

    Public Sub newpacket(ByVal x As Integer) Implements fentanor.ExtData.mform.newpacket
        ' Only counts calls; the argument is not used.
        npacket += 1
    End Sub

    Private Sub activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ToolTip.Active = True
        extd.indrag = Nothing
        extd.inactive = False
        ' Invoke runs sendactivate synchronously on the form's own thread, so listeners hear of
        ' activation before any reconnect below.
        Me.Invoke(New doUIThread(AddressOf sendactivate), New Object() {ExtData.does.activate})
        ' On the first activation only the tooltip, drag state and notification are handled.
        If (extd.firsttime) Then Return
        If (Me.WindowState = FormWindowState.Minimized) Then Me.WindowState = FormWindowState.Normal
        ' A modal dialog that just closed reactivates the form; the flag is cleared here and the
        ' connection is left as it is.
        If (inmsg = True) Then
            inmsg = False
            Return
        End If
        If (My.Settings.disconnectInactiveC = False) Then Return
        ' Reconnects only when disconnect-on-inactive is enabled and the connection was live when
        ' deactivate captured wasConnected.
        If (wasConnected = True) Then
            extd.connectProp(False)
        End If
    End Sub

    Private Sub deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Me.Invoke(New doUIThread(AddressOf sendactivate), New Object() {ExtData.does.deactivated})
        ' While one of this form's dialogs holds focus, tooltips and the connection are left
        ' untouched.
        If inmsg Then
            Return
        End If
        ToolTip.Active = False
        extd.inactive = True
        If (My.Settings.disconnectInactiveC = False) Then Return
        ' Records the connection state before stopping I/O so that activate can restore it.
        wasConnected = extd.connected
        pio.doStopIO()

    End Sub

    Private Sub secondTick(sender As System.Object, e As System.EventArgs)

        Try
            ' Each tick resets the interval to three seconds, so any other starting interval
            ' applies only to the first tick. Exceptions from the refresh are swallowed so the
            ' timer keeps firing.
            UpdateFrame.Interval = 3000
            extd.updateFrame()
        Catch ex As System.Exception

        End Try

    End Sub

    Private Sub vpDragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
            ' Gives the visible tab a sunken border as drop feedback; DragLeave sets it back to
            ' None.
            vpTabs.TabPages(vpTabs.SelectedIndex).BorderStyle = BorderStyle.Fixed3D
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub DragLeave1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.DragLeave
        vpTabs.TabPages(vpTabs.SelectedIndex).BorderStyle = BorderStyle.None
    End Sub

    Private Sub DragDrop1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim files As String()

        files = e.Data.GetData(DataFormats.FileDrop)

        Dim fname As String
        For Each fname In files
            Try
                ' Only names ending in ab.xmlext are added. Each file has its own Try, so one bad
                ' file does not stop the rest.
                If Not fname.EndsWith(ab.xmlext) Then Continue For
                Plugins.addNewComp(fname)
            Catch ex As Exception
                extd.errmsg(ex, "Error adding dropped component ")
            End Try
        Next
    End Sub

    Private Sub copytoClipboard(sender As Object, e As System.EventArgs)
        Try
            ' Processes pending window messages before the screen image is made.
            Application.DoEvents()
            My.Computer.Clipboard.SetImage(Globals.makepic)
            extd.msg("Screenshot copied to clipboard")
        Catch ex As Exception
            extd.errmsg(ex, "Error saving image to clipboard.  Please try again.")
        End Try
    End Sub

    Private Sub revserial(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Disconnects first so the serial port is free for the search.
        extd.disconnectProp()
        Dim pd As New Propellent(mf.Handle, True, String.Empty)
        pd.SerialSearchMethod = 0
        Dim v As Propellent.PropellerVersion = pd.GetPropVersion()
        ' A ComPort of -1 means no port was found. Otherwise the number is saved as the port
        ' setting, e.g. 3 is stored as "com3".
        If v.ComPort = -1 Then
            MsgBox("Port is not a Propeller port")
        Else
            MsgBox("Found port at COM" + CStr(v.ComPort))
            My.Settings.port = "com" + CStr(v.ComPort)
        End If
        pd.Dispose()

    End Sub

    Private Sub abtapp(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim d As New About
        d.ShowDialog(Me)
    End Sub

    Private Sub gotoapp(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim st As String
        st = str0
        ' Fills the format string with an empty first argument and the major, minor and build
        ' numbers, then appends the result to the page query.
        Dim vs As String = String.Format(st, String.Empty, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
        getURL("http://www.vpsupport.example/osw3/index.html?vpline=vmon?mver=" + vs)
    End Sub

    Private Sub gotohelp(ByVal sender As Object, ByVal e As System.EventArgs)
        Help.ShowHelp(Me, "http://www.vpsupport.example/osw3/index.html?msg=help?vpline=vmon")
    End Sub

    Private Sub abtreg(sender As Object, ByVal e As System.EventArgs)
        Dim d As New Reg
        d.ShowDialog(Me)
    End Sub

    Private Sub exitapp(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub peek(ByVal sender As Object, ByVal e As System.EventArgs)
        pio.getMem()
    End Sub

    Private Sub addC2(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim c As New StatusC2
        ' inmsg stays True while the dialog is open, so activation events skip the connection
        ' logic.
        inmsg = True
        c.ShowDialog(Me)
        inmsg = False
    End Sub

    Private Sub editmode(ByVal sender As Object, ByVal e As System.EventArgs)
        changeeditmode(DesignerModeToolStripMenuItem.Checked)
    End Sub
    ' Width of the widget library panel while editing.
    Private editwidth As Integer = 200
    ''' <summary>
    ''' Sets the editing flag and updates the menu check, so callers outside the menu can switch
    ''' modes. In edit mode the library panel opens to editwidth and gr gets its right-click menu;
    ''' otherwise the panel collapses to 0 and the menu is removed. gr.bestsize runs after the
    ''' splitter change.
    ''' </summary>
    Public Sub changeeditmode(ByVal ns As Boolean)
        extd.editing = ns
        DesignerModeToolStripMenuItem.Checked = ns
        If (extd.editing) Then
            If (gr IsNot Nothing) Then gr.ContextMenuStrip = gr.rightclick
            SplitContainer1.SplitterDistance = editwidth
        Else
            If (gr IsNot Nothing) Then gr.ContextMenuStrip = Nothing
            SplitContainer1.SplitterDistance = 0
        End If
        If (gr IsNot Nothing) Then gr.bestsize()
    End Sub

    Private Sub fullscreen_c(ByVal sender As Object, ByVal e As System.EventArgs)
        fullscreen()
    End Sub

    ''' <summary>
    ''' If the selected tab is tagged "gr", the window is only maximized. Otherwise the form is
    ''' hidden, editing is turned off, and gr is moved into a screen-sized FullScreen dialog;
    ''' ShowDialog blocks until that dialog closes. The second Try moves gr back to the original
    ''' tab, restores the editing flag and clears inmsg. It runs even if the first block failed.
    ''' </summary>
    Public Sub fullscreen()
        Dim oldeditmode As Boolean
        Dim tp As TabPage = vpTabs.SelectedTab

        Try
            If tp.Tag = "gr" Then
                Me.WindowState = FormWindowState.Maximized
                Return
            End If
            ' Set before hiding so the resulting deactivation is ignored.
            inmsg = True
            Me.Visible = False
            oldeditmode = extd.editing
            extd.editing = False
            vfs = New FullScreen
            vfs.Size = My.Computer.Screen.Bounds.Size
            vfs.Height = vfs.Height
            gr.Parent = vfs
            gr.resizeP(vfs.Size, True)
            extd.bigr = True
            vfs.ShowDialog(Me)
        Catch ex As Exception
            extd.msg(str1861 + ex.Message)
        End Try
        ' Runs after the full-screen dialog closes or after a failure above.
        Try
            If gr IsNot Nothing Then
                gr.Parent = tp
                gr.resizeP(tp.Size, True)
            End If
            vfs = Nothing
            extd.editing = oldeditmode
            inmsg = False
            mf.Visible = True
        Catch ex As Exception
        End Try
    End Sub

    Private Sub streammode(ByVal sender As Object, e As System.EventArgs)
        inmsg = True
        stream.ShowDialog(Me)
        inmsg = False
    End Sub

    Private Sub labclock(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Each time the event fires, the label's tooltip is set to the current time.
        DirectCast(sender, ToolStripStatusLabel).ToolTipText = Now.ToLocalTime.ToLongTimeString
    End Sub

    Private Sub tgljbe(ByVal sender As Object, e As System.EventArgs)
        ' Toggles I/O: stops it when connected and starts it otherwise.
        If (extd.connected) Then
            pio.sstopio(0)
        Else
            pio.startIO(0)
        End If
    End Sub

    Private Sub openprefs(ByVal sender As Object, e As System.EventArgs)
        Try
            inmsg = True
            Dim pwi As New PreferencesC
            pwi.ShowDialog(Me)
            ' Applies the edited settings after the dialog closes.
            doSettings()
            inmsg = False
        Catch ex As Exception
            extd.errmsg(ex, "Error updating preferences, probably not all the features will work properly")
        End Try
    End Sub

    Private Sub updateplugs(ByVal sender As Object, e As System.EventArgs)
        Plugins.downloadnew()
    End Sub

    Private Sub Plugdial(sender As Object, e As EventArgs)
        Dim p As New Plugins
        p.ShowDialog(Me)
    End Sub

    Private Sub updatesite(ByVal sender As Object, e As System.EventArgs)
        getURL("http://www.vpsupport.example/osw3/index.html?vpline=vmon")
    End Sub

    Private Sub dontest(ByVal sender As Object, e As System.EventArgs)
        fileio.doSavedial(False)
    End Sub

    Private Sub savedial_c(ByVal sender As Object, e As System.EventArgs)
        fileio.doSavedial(True)
    End Sub

    ''' <summary>
    ''' Returns False only in edit mode with gr present, which lets the caller run the widget
    ''' clipboard logic; otherwise it routes the command and returns True. The codes map as 768 cut,
    ''' 769 copy, 770 paste and 772 undo for text boxes. A basetab receives the raw code through
    ''' dooperation.
    ''' </summary>
    Private Function passToFocused(ByVal cmd As Integer) As Boolean
        If extd.editing And gr IsNot Nothing Then Return False
        Dim ctl As Control = Me.ActiveControl
        Dim tab As basetab
        ' Descends through nested ContainerControls by ActiveControl to the innermost focused
        ' control. It stops at a basetab, at a control with no children, or at one that is not a
        ' container.
        Do While (ctl IsNot Nothing AndAlso ctl.Controls.Count > 0)
            If TypeOf (ctl) Is basetab Then Exit Do
            Dim cc As ContainerControl = TryCast(ctl, ContainerControl)
            If cc Is Nothing Then Exit Do
            ctl = cc.ActiveControl
        Loop

        Dim tb As TextBox = TryCast(ctl, TextBox)

        If tb IsNot Nothing Then
            Select Case (cmd)
                Case 769
                    tb.Copy()
                Case 768
                    tb.Cut()
                Case 772
                    If tb.CanUndo Then tb.Undo()
                Case 770
                    tb.Paste()
            End Select
        End If
        Dim rtb As RichTextBox = TryCast(ctl, RichTextBox)


        If rtb IsNot Nothing Then
            Select Case (cmd)
                Case 769
                    rtb.Copy()
                Case 768
                    rtb.Cut()
                Case 772
                    If rtb.CanUndo Then rtb.Undo()
                Case 770
                    rtb.Paste()
            End Select
        End If

        tab = TryCast(ctl, fentanor.basetab)
        If (tab IsNot Nothing) Then
            tab.dooperation(cmd)
        End If
        Return True

    End Function

    Private Sub CUT(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Serializes extd.curctrl into a new document and keeps the result in extd.copiedctrl,
        ' which paste reads.
        If passToFocused(768) Then Return

        Dim x As xmldocument2 = New xmldocument2

        extd.copiedctrl = extd.curctrl.toXML(x)
    End Sub

    Private Sub copy(ByVal sender As Object, ByVal e As System.EventArgs)
        ' In edit mode this stores the same XML snapshot as CUT.
        If passToFocused(769) Then Return
        Dim x As xmldocument2 = New xmldocument2
        extd.copiedctrl = extd.curctrl.toXML(x)
    End Sub

    Private Sub paste(ByVal sender As Object, ByVal e As System.EventArgs)
        If passToFocused(770) Then Return

        ' Pastes the stored widget XML if there is one; otherwise it pastes an image from the
        ' system clipboard.
        If extd.copiedctrl IsNot Nothing Then

            gr.NewXML(extd.copiedctrl)
        Else
            gr.NewImage(My.Computer.Clipboard.GetImage, String.Empty)
        End If
    End Sub

    Private Sub undo(ByVal sender As Object, ByVal e As System.EventArgs)
        If passToFocused(772) Then Return
        ' Does nothing without a stored snapshot. Otherwise it reloads the snapshot, clears the
        ' selection and calls gr.fromcfg.
        If extd.undoX Is Nothing Then Return
        Try
            gr.loadwidget(extd.undoX)
            extd.curctrl = Nothing
            gr.fromcfg()
        Catch ex As Exception
            extd.errmsg(ex, "Error doing undo.  Please try again or go back before the problem")
        End Try
    End Sub

    Private Sub closetab(ByVal sender As Object, ByVal e As System.EventArgs)
        ' For the tab tagged "gr", the command goes to that tab's basetab through doMenu; any
        ' other tab is disposed and the view is reset by firstView.
        If vpTabs.SelectedTab.Tag = "gr" Then
            doMenu(str4)
            Return
        End If
        vpTabs.SelectedTab.Dispose()
        firstView()
    End Sub

    Private Sub nottab(ByVal sender As Object, ByVal e As System.EventArgs)
        firstView()
        ' Returns to the first view at a fixed 823 by 742 window size before restartclean.
        mf.Size = New System.Drawing.Size(823, 742)
        restartclean()
    End Sub

    Private Sub doMenu(ByVal s As String)
        ' Expects the "gr" tab at index 1 with a basetab as its first child, and selects that tab
        ' before forwarding the menu string.
        vpTabs.SelectedIndex = 1
        CType(vpTabs.TabPages(1).Controls(0), basetab).doMenu(s)
    End Sub
    Private Sub newtabdaba(ByVal sender As Object, ByVal e As System.EventArgs)

        If vpTabs.SelectedTab.Tag = "gr" Then
            doMenu(str5)
            Return
        End If
        Dim nt As New newtab
        If (nt.ShowDialog(Me) <> DialogResult.OK) Then Return
        ' The new file path comes from formatting str6 with the entered folder name and combining
        ' it with extd.visdir. gr's content is saved there, added as a tab, and selected as the
        ' last tab.
        Dim cf As String = pcmb(extd.visdir, String.Format(str6, nt.widgetDir.Text))
        If gr Is Nothing Then
            extd.msg(str7)
            Return
        End If
        gr.save(cf)
        Globals.addTab(cf)
        vpTabs.SelectedIndex = vpTabs.TabCount - 1
    End Sub

    Private Sub savfile(ByVal sender As Object, ByVal e As System.EventArgs)
        If vpTabs.SelectedTab.Tag = "gr" Then
            doMenu(str8)
            Return
        End If
        If Not extd.allow(4) Then extd.msg(str9)
        ' Saves only when gr exists and has a file name; the string comparison is true for any
        ' non-empty name.
        If gr IsNot Nothing AndAlso gr.grfile > String.Empty Then gr.save(gr.grfile)
    End Sub
    Private Sub savasfile(ByVal sender As Object, e As System.EventArgs)
        doMenu(str10)
    End Sub

    Private Sub saveFile1(sender As Object, e As EventArgs)
        ' Same steps as savfile.
        If vpTabs.SelectedTab.Tag = "gr" Then
            doMenu(str8)
            Return
        End If
        If Not extd.allow(4) Then extd.msg(str9)
        If gr IsNot Nothing AndAlso gr.grfile > String.Empty Then gr.save(gr.grfile)
    End Sub

    Private Sub dorun(sender As Object, e As EventArgs)
        ' Fetches the run object from extd by ab.runnam and sends it command 22; the RAM and SRAM
        ' loaders send 20 and 21.
        DirectCast(extd.obj(ab.runnam), doer).dothis(22, Nothing)
    End Sub

    Public Sub LoadRam_Click(sender As Object, e As EventArgs)
        DirectCast(extd.obj(ab.runnam), doer).dothis(20, Nothing)
    End Sub

    Private Sub LoadSRAM_Click(sender As Object, e As EventArgs)
        DirectCast(extd.obj(ab.runnam), doer).dothis(21, Nothing)
    End Sub

#Region "receive events"
    Private Sub serverxxx_click(sender As Object, e As EventArgs)

        ' Starts I/O with argument 0, the same call tgljbe makes when disconnected.
        pio.startIO(0)
    End Sub
    Private Sub clientxxx_click(sender As Object, e As EventArgs)
        pio.sstopio(0)
    End Sub

#End Region

    Private Sub openchem(sender As Object, e As EventArgs)
        ' One editor instance is reused across calls, with chn reset to 0 before it is shown.
        If chm Is Nothing Then
            chm = New ChEdit
        End If
        chm.chn = 0
        chm.Show()
        chm.Focus()
    End Sub

    Public Sub poke(ByVal item As String, ByVal valu As String) Implements fentanor.ExtData.mform.poke
    End Sub

    Public Function request(ByVal item As String) As String Implements fentanor.ExtData.mform.request
        ' Always returns an empty string.
        Return String.Empty
    End Function

    Public Function setv(ByVal varp As Integer, ByVal v As Double) As Boolean Implements fentanor.ExtData.mform.setv
    End Function

    Public Sub dostream(ByVal pstart As Integer, ByVal b() As Byte, ByVal et As Integer) Implements fentanor.ExtData.mform.dostream
    End Sub

    Public Sub getframe(ByVal pstart As Integer, ByVal b() As Byte, ByVal et As Integer) Implements fentanor.ExtData.mform.getframe
    End Sub

    Public Sub startprop(ByVal i As Object) Implements fentanor.ExtData.mform.startprop
    End Sub

    Public Sub doeeprom(ByVal s As String) Implements fentanor.ExtData.mform.doeeprom
    End Sub

    Public Function loadfw() As Integer Implements fentanor.ExtData.mform.loadfw
    End Function

    Private Sub propRevision(ByVal sender As Object, e As System.EventArgs)
        ' Shows the port dialog and disposes the Propellent object afterwards.
        Dim pd As New Propellent(mf.Handle, True, String.Empty)
        pd.ShowEditPortDialog()
        pd.Dispose()
    End Sub

End Class
