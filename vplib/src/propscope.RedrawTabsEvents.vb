' Holds the scope form's channel calibration helper, its background redraw loop, tab and menu
' merging, keyboard routing, and its form and menu event handlers. PicRedraw loops while
' extd.running is set, repainting gr whenever newpacket has counted new packets, and updates
' extd.trigstatus after each batch of passes. FormClosing clears extd.running and waits up to one
' second on Globals.redrawThread before stopping IO and saving settings. The Activated and
' Deactivate handlers work as a pair through wasConnected and inmsg, and the modal dialog handlers
' set inmsg around ShowDialog so that those two handlers skip reconnecting or stopping IO.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Math
Imports System.Collections.Generic
Imports fentanor
Imports fentanor.ExtData
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Partial Public Class propscope
    Inherits System.Windows.Forms.Form
    Implements fentanor.ExtData.mform

#Region "Widget interface"
    Partial Public Class adc2val
        ''' <summary>
        ''' Shared, so all instances see the same value.
        ''' </summary>
        Public Shared hcfg As Integer
        Public iocfg As Integer
        Public calib As Integer
        Public vertres As Double
        Public vmax As Double
        Public voff As Double
        ''' <summary>
        ''' Expects at least five fields, in the order vertres, iocfg, vmax, voff, calib; Val reads
        ''' the leading number of each field.
        ''' </summary>
        Sub New(ByVal s() As String)
            vertres = Val(s(0))
            iocfg = vali(s(1))
            vmax = Val(s(2))
            voff = Val(s(3))
            calib = vali(s(4))
        End Sub
        ''' <summary>
        ''' Fills the channel's lookup tables: a 256-entry voltage map for the channel named
        ''' "Vsense", otherwise a 1024-entry map taken from the calibration curve, with every value
        ''' scaled by pgain.
        ''' </summary>
        Sub adjust(ByVal dialVperDiv As Double, ByVal ch As fentanor.extch, ByVal chi As Integer, ByVal pgain As Double)
            Dim i As Integer
            Dim m2 As Double
            Dim m3 As Double
            With ch
                If .name = "Vsense" Then
                    ReDim .map(255)
                    ReDim .newmap(255)
                    ' Reads edit values from channels 3 and 4, then checks that the span m3 ± m2/2
                    ' fits one of two ranges to choose the map.
                    m3 = extd.ch(3).editValue
                    m2 = extd.ch(4).editValue
                    .offset = 0
                    .vmax = 0
                    ' For example, m3=2.5 and m2=4 gives 0.5..4.5, which fits 0..5, so map(255) =
                    ' 4.9*pgain. If neither range fits, map stays all zeros from the ReDim.
                    If m3 - m2 / 2 >= 0 And m3 + m2 / 2 <= 5 Then
                        For i = 0 To 255
                            .map(i) = i / 255 * 4.9 * pgain
                        Next
                    ElseIf m3 - m2 / 2 >= -1.5 And m3 + m2 / 2 <= 1.5 Then
                        ' For the ±1.5 range with pgain 1, map(0) = -1.498 and map(255) =
                        ' 2.98-1.498 = 1.482.
                        For i = 0 To 255
                            .map(i) = (i / 255 * 2.98 - 1.498) * pgain
                        Next
                    End If
                    For i = 0 To 255
                        .newmap(i) = .map(i)
                    Next
                Else
                    .offset = voff * pgain
                    ' Worked example: vmax=5, pgain=1, dialVperDiv=0.5 gives 5/(1024*0.5) ≈
                    ' 0.00977 per count.
                    .scal = vmax * pgain / (1024 * dialVperDiv)
                    ReDim .newmap(1023)
                    For i = 0 To 1023
                        ' The calibration curve is chosen by channel index chi and by the calib
                        ' value read in the constructor, and must hold at least 1024 points.
                        .newmap(i) = Globals.ccurvel(chi, calib).map(i) * pgain
                    Next
                End If
            End With
        End Sub
    End Class

    ''' <summary>
    ''' Runs until extd.running is cleared. Each outer iteration runs 20 paced passes that repaint
    ''' gr when packets have arrived, then recomputes trigger status.
    ''' </summary>
    Sub PicRedraw() Implements fentanor.ExtData.mform.PicRedraw
        Dim gogograph As Boolean
        ' These entries sit in extd.obj, and FormClosing calls dothis(0, Nothing) on every one of
        ' its values.
        extd.obj("gen") = New generator()
        extd.obj("extra") = New extra
        Try
            Try
                Globals.Tracer("starting prop " + Now.ToString, 1)
                Globals.gettypes()
                Globals.restartclean()
            Catch ex As Exception
                extd.errmsg(ex, "while starting prop:")
                ' Execution continues after this catch even when Close was requested.
                Me.Close()
            End Try
            Cursor = Cursors.Default
            ' startprop runs on the UI thread through Invoke; the argument 5 is passed to it.
            Invoke(New Globals.doUIThread(AddressOf startprop), 5)

            While extd.running
                Try
                    extd.bigr = True
                    extd.mspaint = 0
                    extd.numpaint = 0
                    Dim sleepMs As Integer
                    Dim elapsed As Integer
                    Dim passStart As Integer
                    ' This loop is scheduled to run once per 40 ms.
                    For ii = 1 To 20
                        passStart = Environment.TickCount
                        ' Uses And, not AndAlso, so extd.draw is read even when gr is Nothing.
                        If Not gr Is Nothing And extd.draw Then
                            Try
                                If Not gogograph Then
                                    Globals.Tracer("gogograph is on, initial multiChartchanged", 0)
                                    gogograph = True
                                End If
                                ' dosync is handled once: defaults are sent only after data has
                                ' begun arriving (nowintidx > 0), and then the flag is cleared.
                                If dosync AndAlso extd.nowintidx > 0 Then
                                    extd.sendDefaults()
                                    dosync = False
                                    Globals.Tracer("dosync is on, setclock=false", 0)
                                    extd.singleshot = False
                                End If
                                ' npacket is raised by newpacket; after gr.Refresh it is reset, so
                                ' bursts of packets between passes give one repaint.
                                If npacket > 0 Then
                                    gr.Refresh()
                                    npacket = 0
                                End If
                            Catch ex1 As Exception
                                Globals.Tracer(ex1.Message, 0)
                            End Try
                        End If
                        elapsed = Environment.TickCount - passStart
                        ' Sleep fills the rest of a 40 ms slot, clamped to 20..50 ms. A 15 ms pass
                        ' sleeps 25 ms and a 30 ms pass still sleeps 20, so the 20 passes take at
                        ' least 400 ms. The 50 ms cap only applies when elapsed is negative.
                        sleepMs = 40 - elapsed
                        sleepMs = Min(50, sleepMs)
                        sleepMs = Max(20, sleepMs)
                        Thread.Sleep(sleepMs)
                    Next

                    ' Guarding both divisors against zero keeps the integer divisions below from
                    ' throwing.
                    If extd.samplehz > 0 AndAlso extd.intspacket > 0 Then
                        Dim pipesecs As Integer
                        If extd.wrapped Then
                            ' Whole seconds of data held: with a wrapped buffer the full maxInts
                            ' counts, otherwise only nowintidx. For example, 100000 \ 10 \ 100 =
                            ' 100 seconds.
                            pipesecs = extd.maxInts \ extd.intspacket \ extd.samplehz
                        Else
                            pipesecs = extd.nowintidx \ extd.intspacket \ extd.samplehz
                        End If
                        Dim tt As New TimeSpan(0, 0, pipesecs)
                    End If
                    extd.doAC()
                    ' Trigger states: 4 means no frame yet, 3 means a trigger within the last 500
                    ' ms, 2 means running live, 1 means idle, and 0 means not frame-triggered.
                    If extd.frametriggered Then
                        If extd.framects < 0 Then
                            ' dt not triggered yet, stop moving
                            extd.trigstatus = 4
                        ElseIf (passStart - extd.triggot) < 500 Then
                            ' recently got a trigger, ok to collect more
                            extd.trigstatus = 3
                        ElseIf extd.connected And Not extd.singleshot Then
                            extd.trigstatus = 2
                        Else
                            ' npacket is set to 1 only on the change into state 1, which forces
                            ' one repaint on the next pass instead of one every cycle.
                            If Not extd.trigstatus = 1 Then
                                extd.trigstatus = 1
                                npacket = 1
                            End If
                        End If
                    Else
                        extd.trigstatus = 0
                    End If
                Catch ex As Exception
                    ' A failing cycle is reported and the loop carries on while extd.running stays
                    ' set.
                    Globals.firstView()
                    extd.errmsg(ex, "error in cpu timer: ")
                End Try
            End While

        Catch ex As Exception
            extd.errmsg(ex, "Error in propscope.imageredraw")
        End Try
    End Sub
#End Region
#Region "Tab support"
    Public Sub NewTabControl()
        ntab = New TPage()
        ' stype must have a parameterless constructor for Activator.CreateInstance.
        nctrl = Activator.CreateInstance(stype)
        donewtab()


    End Sub
    ''' <summary>
    ''' Adds nctrl to ntab and merges its menus into MenuStrip1, but only when the control reports
    ''' .licensed; otherwise the tab page is never added to psTabs.
    ''' </summary>
    Public Sub donewtab()
        With nctrl
            If .licensed Then
                .Parent = ntab
                Dim allmenus As Dictionary(Of String, List(Of ToolStripMenuItem)) = nctrl.getMenu
                For Each mname As String In allmenus.Keys
                    For Each m As ToolStripMenuItem In allmenus(mname)
                        ' only copy in new menu items for now, not adding on to old ones
                        If MenuStrip1.Items.ContainsKey(mname) Then
                            Dim newit As New List(Of ToolStripItem)
                            Dim prev As ToolStripMenuItem
                            prev = CType(MenuStrip1.Items(mname), ToolStripMenuItem)
                            For Each item As ToolStripItem In m.DropDownItems
                                If Not prev.DropDownItems.ContainsKey(item.Name) Then
                                    newit.Add(item)
                                End If
                            Next
                            prev.DropDownItems.AddRange(newit.ToArray)
                            Continue For
                        End If
                        m.Name = mname
                        ' Inserting at Count-1 puts each new menu before the strip's current last
                        ' item, so that item stays at the end.
                        MenuStrip1.Items.Insert(MenuStrip1.Items.Count - 1, m)
                    Next
                Next
                .Dock = DockStyle.Fill
                psTabs.Controls.Add(ntab)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Tab selection is forwarded by index to Globals.switchTo.
    ''' </summary>
    Private Sub tabc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles psTabs.Selected
        Globals.switchTo(psTabs.SelectedIndex)
    End Sub
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Try
            If gr IsNot Nothing Then
                ' find the first actual control, not the tabcontrol
                Dim ctrl As Control = ActiveControl
                ' Walks down through nested ContainerControls to the innermost focused control.
                ' IsSubclassOf excludes ContainerControl itself.
                While (ctrl IsNot Nothing AndAlso ctrl.GetType.IsSubclassOf(GetType(ContainerControl)))
                    ctrl = CType(ctrl, ContainerControl).ActiveControl
                End While
                If TypeOf ctrl Is TextBox Then
                    ' In a TextBox only Enter is handled here; every other key goes to the base
                    ' class.
                    If keyData <> Keys.Enter Then
                        GoTo 90
                    End If
                    Dim tb As TextBox = CType(ctrl, TextBox)
                    ' Returning False leaves Enter unhandled, so a multiline box that accepts
                    ' returns gets its newline.
                    If tb.Multiline AndAlso tb.AcceptsReturn Then
                        Return False
                    Else
                        Dim parent As Form = FindForm()
                        ' A single-line TextBox treats Enter like Tab: focus moves to the next tab
                        ' stop, wrapping around, and the key is consumed.
                        parent.SelectNextControl(parent.ActiveControl, True, True, True, True)
                        parent.ActiveControl.Focus()
                        Return True
                    End If
                ElseIf TypeOf ctrl Is RichTextBox Then
                    GoTo 90
                Else
                    Select Case keyData

                        ' Matches only bare arrow keys, since keyData carries modifier bits;
                        ' arrows combined with a modifier fall through to the base class.
                        Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
                            Dim kcode As Keys = keyData
                            If My.Computer.Keyboard.ShiftKeyDown Then
                                kcode = keyData - (Keys.Shift + Keys.ShiftKey) + Keys.ShiftKey
                            End If
                            ' Arrow and Delete keys act on widgets only in edit mode; otherwise
                            ' they fall through to label 90 and normal handling.
                            If extd.editing Then
                                gr.movekey(kcode)
                                Return True
                            End If
                        Case Keys.Delete
                            If extd.editing Then
                                gr.deleteWidgets()
                                Return True
                            End If
                    End Select
                End If
            End If
90:
            ' Also reached whenever gr is Nothing. If an exception is caught, the function returns
            ' its default value False.
            Return MyBase.ProcessCmdKey(msg, keyData)
        Catch ex As Exception
            extd.errmsg(ex, "in processcmdkey")
        End Try
    End Function
    ''' <summary>
    ''' Only counts packets; the redraw loop reads and resets npacket, and x is not used.
    ''' </summary>
    Sub newpacket(ByVal x As Integer) Implements fentanor.ExtData.mform.newpacket
        npacket = npacket + 1
    End Sub
#End Region
#Region "Events"
    Private Sub propscope_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim t As TabPage
        Try
            ' Order matters here: the redraw loop is stopped and joined (up to 1000 ms) before IO
            ' stops and the settings are read.
            extd.running = False
            Globals.redrawThread.Join(1000)
            pio.doStopIO()
            If Me.WindowState = FormWindowState.Maximized Then
                ' Size(-1, -1) is stored in place of a real size when the window is maximized.
                My.Settings.winsize = New Size(-1, -1)
            Else
                My.Settings.winsize = Me.Size
            End If
            If Globals.stream.StreamThread IsNot Nothing Then
                Globals.stream.StreamThread.Abort()
                Globals.stream.StreamThread.Join()
            End If
            If Not gr Is Nothing Then
                ' Runs before extd.cfgstr is joined with "|" into the saved settings.
                gr.widgets._tocfg("")
            End If
            My.Settings.cfgstr = Join(extd.cfgstr, "|")
            My.Settings.spinFname = extd.justfn(extd.selfile)
            My.Settings.winloc = Me.Location
            My.Settings.pvert1 = extd.data("vert0").ToString
            My.Settings.pvert2 = extd.data("vert1").ToString
            My.Settings.ptime = extd.framegraph.timescale
            My.Settings.Save()
            Globals.Tracer("start close", 0)
            If Not mf Is Nothing Then
                For Each t In psTabs.TabPages
                    ' Tabs tagged "1" hold a basetab as their first control. Failures while
                    ' closing one are ignored, so the other tabs still close.
                    If CStr(t.Tag) = "1" Then
                        Try
                            CType(t.Controls(0), basetab).closeTab()
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
            ' Each value in extd.obj is treated as a doer, and a non-doer value would throw here.
            ' Any exception ends the handler silently.
            For Each d As doer In extd.obj.Values
                d.dothis(0, Nothing)
            Next
            traceit = 0
        Catch ex As Exception
        End Try
    End Sub
    Private Sub propscope_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        extd.inactive = False
        extd.indrag = Nothing
        ToolTip.Active = True
        ' On the first activation only the flags above are reset; the activate notice, restore and
        ' reconnect are skipped.
        If extd.firsttime Then Exit Sub

        Globals.sendactivate(does.activate)
        If Me.WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        End If
        ' Returning from one of this form's own modal dialogs only clears inmsg; it does not
        ' reconnect.
        If inmsg Then
            inmsg = False
            Exit Sub
        End If
        If Not My.Settings.disconnectInactiveC Then Exit Sub
        ' Reconnects only when Deactivate recorded an active connection and the
        ' disconnectInactiveC setting is on.
        If wasConnected Then
            extd.connectProp(False)
        End If
    End Sub
    Private Sub propscope_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' The deactivated notice is sent before the inmsg check, so it goes out even when focus
        ' moves to one of this form's dialogs.
        Invoke(New Globals.doUIThread(AddressOf Globals.sendactivate), does.deactivated)
        If inmsg Then Exit Sub
        ToolTip.Active = False
        extd.inactive = True
        If Not My.Settings.disconnectInactiveC Then Exit Sub
        ' Recorded so that Activated can restore the connection later.
        wasConnected = extd.connected
        pio.doStopIO()
    End Sub
    Private Sub propscope_Load1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' 2000 ms between UpdateFrame ticks.
            UpdateFrame.Interval = 2000
        Catch ex As Exception
        End Try
    End Sub


    Private Sub tabc_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim files() As String = e.Data.GetData(DataFormats.FileDrop)
        ' Only names ending in ".vpp" (case-sensitive) are added. Each file has its own Try, so
        ' one failure does not stop the rest.
        For Each fname As String In files
            Try
                If fname.EndsWith(".vpp") Then
                    Plugins.addNewComp(fname)
                End If
            Catch ex As Exception
                extd.errmsg(ex, "adding component ")
            End Try
        Next

    End Sub
    Private Sub tabc_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
            ' Marks the selected tab with a 3D border while a file drag is over the form;
            ' DragLeave removes it.
            psTabs.TabPages(psTabs.SelectedIndex).BorderStyle = BorderStyle.Fixed3D
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub tabc_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DragLeave
        psTabs.TabPages(psTabs.SelectedIndex).BorderStyle = BorderStyle.None
    End Sub
    Private Sub dopic(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem.Click
        Try
            ' Pending window messages are processed before the image is built and placed on the
            ' clipboard.
            Application.DoEvents()
            My.Computer.Clipboard.SetImage(Globals.makepic)
        Catch ex As Exception
            extd.errmsg(ex, "pic to clipboard")
        End Try
    End Sub
    Private Sub doData(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyDataToolStripMenuItem.Click
        Try
            Application.DoEvents()
            My.Computer.Clipboard.SetText(fileio.getdata)
        Catch ex As Exception
            extd.errmsg(ex, "copy data to clipboard")
        End Try
    End Sub
    Private Sub doComports(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IdentifyT.Click
        ' The connection is dropped before probing. ComPort -1 is the result when no device is
        ' found.
        extd.disconnectProp()
        Dim prop As New Propellent(mf.Handle, True, "")
        Dim vs As Propellent.PropellerVersion = prop.GetPropVersion
        If vs.ComPort = -1 Then
            MsgBox("No propeller found.  If you think there is one try unplugging it then plugin back in")
        Else
            MsgBox("Propeller found on Comport " & vs.ComPort)
        End If
        prop.Dispose()
    End Sub
    Private Sub doAbout(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim ab As New About
        ab.ShowDialog(Me)
    End Sub
    Private Sub doV2help(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem1.Click
        Dim htmlloc As String = "http://www.vendor.example/help.php?ver={0}"
        Dim vn As String
        ' Major.Minor.Build, for example 2.1.45, is placed into {0}.
        vn = String.Format("{0}.{1}.{2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
        Globals.getURL(String.Format(htmlloc, vn))
    End Sub
    Private Sub doV2introvideo(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpManualPDFToolStripMenuItem.Click
        Help.ShowHelp(Me, "http://www.vendor.example/bestpracticesLogger.html")
    End Sub
    Private Sub doclose(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
    Private Sub doStatusC2scope(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sc As New StatusC2
        ' inmsg brackets the modal dialog, so the Activated and Deactivate handlers skip their
        ' reconnect and stop logic.
        Globals.inmsg = True
        sc.ShowDialog(Me)
        Globals.inmsg = False
    End Sub
    Private Sub doFullScreen(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FullScreenToolStripMenuItem.Click
        fullscreen()
    End Sub
    Public Sub fullscreen()
        Dim hold As TabPage = psTabs.SelectedTab
        ' Tabs tagged "1" are only maximized. Other tabs move gr into a modal FullScreen dialog
        ' sized to the primary screen.
        If CStr(hold.Tag) = "1" Then
            WindowState = FormWindowState.Maximized
            Exit Sub
        End If
        inmsg = True
        Visible = False
        ' Editing is switched off during full screen and restored afterwards from bs.
        Dim bs As Boolean = extd.editing
        extd.editing = False
        Try

            vfs = New FullScreen()
            vfs.Size = Screen.PrimaryScreen.Bounds.Size
            vfs.Height = vfs.Height
            gr.Parent = vfs
            gr.resizeP(vfs.Size, True)
            extd.bigr = True
            vfs.ShowDialog(Me)
        Catch ex As Exception
            extd.errmsg(ex, "full screen")
        End Try
        ' Runs after the Try, so gr returns to the held tab and is resized even if showing the
        ' dialog failed.
        gr.Parent = hold
        gr.resizeP(hold.Size, True)

        vfs = Nothing
        extd.editing = bs
        inmsg = False
        mf.Visible = True
    End Sub

    Private Sub doStream(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StreamToolStripMenuItem.Click
        inmsg = True
        stream.ShowDialog(Me)
        inmsg = False

    End Sub
    Private Sub Labtime_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RLabel.MouseHover
        ' The tooltip shows the current time each time the mouse hovers over the label.
        CType(sender, ToolStripStatusLabel).ToolTipText = Now.ToLocalTime.ToLongTimeString
    End Sub
    Private Sub dotoggleconnect2scope(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Toggles the connection: stops IO when connected, starts it otherwise.
        If extd.connected Then
            pio.sstopio(0)
        Else
            pio.startIO(0)
        End If
    End Sub
    Private Sub doPreferencesC(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim prefs As PreferencesC
        Try
            inmsg = True
            prefs = New PreferencesC
            prefs.ShowDialog(Me)
            ' The view is refreshed after the preferences dialog closes.
            firstView()
            inmsg = False
        Catch ex As Exception
            extd.errmsg(ex, "preferencesC")
        End Try
    End Sub
    Private Sub dodlFWC2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddToolStripMenuItem.Click
        Plugins.downloadnew()
    End Sub
    Private Sub doPluginManagerC2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManageToolStripMenuItem.Click
        Dim p As New Plugins
        p.ShowDialog()
    End Sub
    Private Sub doGroupMgr(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdatesToolStripMenuItem.Click
        Try
            Dim vn As String
            vn = String.Format("{0}.{1}.{2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
            Globals.getURL("http://www.vendor.example/groups.php?ver=" & vn)
        Catch ex As Exception
            extd.errmsg(ex, "group mgr")
        End Try

    End Sub
    Private Sub doSaveDial(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveItem.Click
        fileio.doSavedial(False)
    End Sub
    ''' <summary>
    ''' Returns False without sending anything while widgets are being edited. Otherwise it sends
    ''' message a, with zero parameters, to the focused window.
    ''' </summary>
    Private Function sendtofocus(ByVal a As Integer) As Boolean
        If extd.editing And Not gr Is Nothing Then
            Return False
        End If
        Dim focus As IntPtr = GetFocus()
        SendMessage(focus, a, IntPtr.Zero, IntPtr.Zero)
        Return True
    End Function
    Private Sub doCloseTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Tabs tagged "1" handle closing themselves through their basetab menu command; other tabs
        ' are disposed and the view is refreshed.
        If CStr(psTabs.SelectedTab.Tag) = "1" Then
            CType(psTabs.SelectedTab.Controls(0), basetab).doMenu(My.Resources.mnuCloseTab)
            Exit Sub
        End If
        psTabs.SelectedTab.Dispose()
        firstView()
    End Sub
    Private Sub doResetMainGraphC(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestartToolStripMenuItem.Click
        extd.freshinstall = True
        ' Resets the main form to 823x742 and marks a fresh install before restarting and
        ' reloading firmware.
        mf.Size = New Size(823, 742)
        Globals.restartclean()
        loadfw()
    End Sub
    Private Sub doNewTabC(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nt As newtab
        Dim dststr As String
        If CStr(psTabs.SelectedTab.Tag) = "1" Then
            CType(psTabs.SelectedTab.Controls(0), basetab).doMenu(My.Resources.newTabC)
            Exit Sub
        End If
        nt = New newtab
        If nt.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        ' The new tab file is named after the dialog text; for example "motor" becomes motor.vpz
        ' in extd.visdir.
        dststr = pcmb(extd.visdir, String.Format("{0}.vpz", nt.widgetDir.Text))
        If gr Is Nothing Then
            extd.msg("No graph window to save away")
            Exit Sub
        End If
        gr.save(dststr)
        Globals.addTab(dststr)
        ' Switches to the last tab index after adding.
        switchTo(psTabs.TabCount - 1)
    End Sub

    Private Sub dostartscope(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectM.Click
        pio.startIO(0)
    End Sub
    Private Sub doReloadC2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadFirmwareToolStripMenuItem.Click
        loadfw()
    End Sub

    Private Sub dostopscope(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopM.Click
        pio.sstopio(0)
    End Sub

    Private Sub doPrintscope(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripMenuItem.Click
        If gr IsNot Nothing Then
            gr.doPrint(0, "")
        End If
    End Sub
    Private Sub doprobeC(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManageToolStripMenuItem1.Click
        Dim p As manageprobes
        p = New manageprobes
        p.ShowDialog()
        ' Vertical settings are rebuilt after the probe dialog closes, then the widgets are
        ' redrawn to extd.scrr.
        initverts()
        gr.widgets._ToScreen(extd.scrr, True)
    End Sub
    Private Sub doPortPreferences(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PortPreferencesToolStripMenuItem.Click
        Dim prop As New Propellent(mf.Handle, True, "")
        prop.ShowEditPortDialog()
        prop.Dispose()
    End Sub
    Private Sub doCheckGroup1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Channel1ToolStripMenuItem.Click, Channel2ToolStripMenuItem.Click, ExternalToolStripMenuItem.Click
        ' Each group below works like radio buttons: all items are cleared, and then the clicked
        ' sender is checked.
        Channel1ToolStripMenuItem.Checked = False
        Channel2ToolStripMenuItem.Checked = False
        ExternalToolStripMenuItem.Checked = False
        CType(sender, ToolStripMenuItem).Checked = True
        ' The choice goes to the frame trigger: source 0, 1 or 2 (external).
        extd.framegraph.tr.setSource(0, System.Array.IndexOf({Channel1ToolStripMenuItem, Channel2ToolStripMenuItem, ExternalToolStripMenuItem}, sender).ToString)
    End Sub
    Private Sub doCheckGroup2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click, ToolStripMenuItem3.Click, ToolStripMenuItem4.Click
        ToolStripMenuItem2.Checked = False
        ToolStripMenuItem3.Checked = False
        ToolStripMenuItem4.Checked = False
        ' This group only updates the check marks; no trigger setting is sent.
        CType(sender, ToolStripMenuItem).Checked = True
    End Sub
    Private Sub doCheckGroup3(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RiseToolStripMenuItem.Click, FallToolStripMenuItem.Click
        RiseToolStripMenuItem.Checked = False
        FallToolStripMenuItem.Checked = False
        CType(sender, ToolStripMenuItem).Checked = True
        ' Fall sends "1" and Rise sends "0".
        extd.framegraph.tr.setEdge(0, If(sender Is FallToolStripMenuItem, "1", "0"))
    End Sub
    Private Sub doCheckGroup4(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutomaticToolStripMenuItem.Click, ManualToolStripMenuItem.Click
        AutomaticToolStripMenuItem.Checked = False
        ManualToolStripMenuItem.Checked = False
        CType(sender, ToolStripMenuItem).Checked = True
        ' Manual sends "1" and Automatic sends "0".
        extd.framegraph.tr.setmode(0, If(sender Is ManualToolStripMenuItem, "1", "0"))
    End Sub
    Private Sub doCheckGroup5(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContinuousToolStripMenuItem.Click, StoppedToolStripMenuItem.Click, SingleShotToolStripMenuItem.Click
        ContinuousToolStripMenuItem.Checked = False
        StoppedToolStripMenuItem.Checked = False
        SingleShotToolStripMenuItem.Checked = False
        CType(sender, ToolStripMenuItem).Checked = True
        ' Single shot takes one step and does not change the run mode; Continuous sends run mode
        ' "1" and Stopped sends "0".
        If sender Is SingleShotToolStripMenuItem Then extd.framegraph.tr.takestep(0, "") Else extd.framegraph.tr.setrunmode(0, If(sender Is ContinuousToolStripMenuItem, "1", "0"))
    End Sub
    Private Sub doCheckGroup6(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HorizontalToolStripMenuItem.Click, VerticalToolStripMenuItem.Click, BothToolStripMenuItem.Click, NoneToolStripMenuItem.Click
        HorizontalToolStripMenuItem.Checked = False
        VerticalToolStripMenuItem.Checked = False
        BothToolStripMenuItem.Checked = False
        ' BothToolStripMenuItem checks items 1 and 2 and stays unchecked itself; NoneToolStripMenuItem leaves items 1
        ' to 3 unchecked.
        If sender Is BothToolStripMenuItem Then
            HorizontalToolStripMenuItem.Checked = True
            VerticalToolStripMenuItem.Checked = True
        ElseIf sender IsNot NoneToolStripMenuItem Then
            CType(sender, ToolStripMenuItem).Checked = True
        End If
        ' Vertical cursors are the time lines (curshow 0), horizontal ones the level lines.
        extd.framegraph.setcursor(0, If(VerticalToolStripMenuItem.Checked, "1", "0"))
        ' For example, Horizontal alone gives setcursor(0, "0") and setcursor(1, "1"); Both gives
        ' "1" to each; None gives "0" to each.
        extd.framegraph.setcursor(1, If(HorizontalToolStripMenuItem.Checked, "1", "0"))
    End Sub
#End Region
End Class
