' Runs the main window's life cycle: startup, a background redraw loop, adding plug-in tabs with
' menu merging, keyboard routing and shutdown. Load wires up the shared globals and the first
' viewport, restores the window geometry and arms a one-shot timer whose handler checks
' registration, fills fentanor.globals.extd.obj and starts PicRedraw on its own thread. PicRedraw
' polls shared flags in fentanor.globals.extd until extd.running is cleared. FormClosing lets each
' object in extd.obj veto the close, then clears running, waits for the redraw thread and saves
' settings.
Imports System.Threading

Partial Public Class m1
    Inherits System.Windows.Forms.Form
    Implements fentanor.ExtData.mform
    Friend WithEvents sep10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RamdiskMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FwVer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sep16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents trigmsg As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlabel As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepTags As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents utags As System.Windows.Forms.ToolStripLabel
    Friend WithEvents msFirmware As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msRamdisk As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msLoadDefault As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sep17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HashRam As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sep18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents msEnableFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents msDynFilter As System.Windows.Forms.ToolStripMenuItem

    Private Sub init_main(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            fentanor.globals.extd.mainform = Me
            mf = Me
            mfvp = Me
            gtabs = vpTabs
            AddHandler vpTabs.Resize, AddressOf TabPage_Resize
            Globals.permi = 15
            fentanor.globals.extd.mtitle = String.Format(My.Resources.FStr_fwviewer42, My.Application.Info.ProductName, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
            'note this is reversed
            redL = System.Drawing.Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(My.Resources.FStr_greenLED))
            greenL = System.Drawing.Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(My.Resources.FStr_redLED))
            ' Turning the cross-thread check off is what lets PicRedraw, on its background thread,
            ' set tlabel and trigmsg text directly without an InvalidOperationException.
            Control.CheckForIllegalCrossThreadCalls = False
            'init the first view viewport
            wel = New WelViewPort(vpTabs.Size, 1)
            vpTabs.Controls.Add(wel)
            mf.Text = fentanor.globals.extd.mtitle
            vpTabs.Tag = My.Resources.FStr_tabcontroldesc
            wel.Dock = DockStyle.Fill
        Catch ex As Exception
            fentanor.globals.extd.errmsg(ex, My.Resources.FStr_Fatal_Error_Cannot_initialize_visulink__lateDot)
            Me.Close()
        End Try
        ' A width of -1 is the marker FormClosing stores when the window was maximized.
        If My.Settings.winsize.Width = -1 Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.Size = My.Settings.winsize
            ' Each axis of the saved position is clamped to 0..1000, so a saved X of -200 becomes
            ' 0 and 1500 becomes 1000.
            Me.Location = New Point(Math.Min(1000, Math.Max(My.Settings.winloc.X, 0)), Math.Min(1000, Math.Max(0, My.Settings.winloc.Y)))
        End If
        vlib.Visible = True
        vlib.Dock = DockStyle.Fill
        SplitContainer1.Panel1.Controls.Add(vlib)
        ' A 1 ms WinForms timer defers runonce until Load has returned and the message loop is
        ' running, so the registration dialog opens over a shown form.
        Dim tm As New System.Windows.Forms.Timer()
        AddHandler tm.Tick, AddressOf runonce
        tm.Interval = 1
        tm.Enabled = True
    End Sub

    Public Sub runonce(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The timer is disabled first so runonce executes only once.
        CType(sender, System.Windows.Forms.Timer).Enabled = False
        If DateTime.Now() < New DateTime(2010, 5, 1) Then
            Me.Close()
        End If
        ' Registration is checked again after the dialog, and the form closes if the user still
        ' has not registered or chosen evaluation.
        If Not Register.evalOrRegistered Then
            Dim rf As New Reg
            rf.ShowDialog(Me)
            If Not Register.evalOrRegistered Then
                Me.Close()
                Exit Sub
            End If
        End If

        If fentanor.globals.extd.mode = 0 Then
            fentanor.globals.extd.obj("AC") = New OpenCVBgnd(fentanor.globals.extd.allow(2))
        End If


        ' Entries in extd.obj are later treated as doers by FormClosing, which asks each one
        ' whether closing may go ahead.
        fentanor.globals.extd.obj("gen") = New generator
        fentanor.globals.extd.obj("extra") = New extra
        Globals.redrawThread = New Thread(AddressOf PicRedraw)
        ' As a background thread it cannot keep the process alive after the form closes.
        Globals.redrawThread.Priority = ThreadPriority.BelowNormal
        Globals.redrawThread.IsBackground = True
        Globals.redrawThread.Start()
    End Sub

    Public Sub PicRedraw() Implements fentanor.ExtData.mform.PicRedraw
        Try
            'things only done once at entry
            Try
                Tracer("starting draw " & Now().ToString, 1)
                ' This setup runs once on the redraw thread before the loop; any failure closes
                ' the form.
                gettypes()
                restartclean()

                If Not wel Is Nothing Then
                    tabmargin = vpTabs.Size - wel.Size
                End If

            Catch ex As Exception
                fentanor.globals.extd.errmsg(ex, My.Resources.FStr_Fatal__not_initialization__lateDot)
                Me.Close()
            End Try
            If doedit Then
                Me.gotoedit()
                doedit = False
            Else
                ' In mode 0 the selected tab's first control must be a basetab, and enterTab
                ' activates it.
                If fentanor.globals.extd.mode = 0 Then 'this needs to be cleared on closedown and editor restart   
                    CType(vpTabs.SelectedTab.Controls(0), fentanor.basetab).enterTab()
                End If
            End If

            'draw window loops until the run flag directs quitting
            While fentanor.globals.extd.running

                Try
                    fentanor.globals.extd.bigr = True
                    Dim oinp As Boolean
                    fentanor.globals.extd.mspaint = 0
                    fentanor.globals.extd.numpaint = 0

                    ' One outer pass is 20 paint ticks, so status text and doAC refresh only after
                    ' at least 20 sleeps of 20 ms or more, that is at least 400 ms.
                    For rep = 1 To 20
                        Dim startpaint = Environment.TickCount
                        If Not (gr Is Nothing) And fentanor.globals.extd.draw Then
                            Try
                                If Not oinp Then
                                    Tracer(My.Resources.FStr_VIEWStart, 0)
                                    oinp = True
                                End If
                                If fentanor.globals.dosync Then
                                    ' A pending sync waits until at least one value has arrived
                                    ' (nowintidx > 0); dosync stays set until then.
                                    If fentanor.globals.extd.nowintidx > 0 Then

                                        fentanor.globals.extd.sendDefaults()
                                        fentanor.globals.dosync = False
                                        Tracer(My.Resources.FStr_SYNCHRONIZED, 0)
                                        fentanor.globals.extd.singleshot = False
                                    End If


                                End If

                                ' gr is repainted only when npacket shows new data since the last
                                ' refresh, and the count is reset.
                                If npacket > 0 Then
                                    gr.Refresh()
                                    npacket = 0
                                End If
                            Catch ex As Exception
                                Tracer(ex.Message, 0)
                            End Try
                        End If
                        Dim elapsed = Environment.TickCount - startpaint
                        ' Sleep aims at a 40 ms tick and is clamped to 20..50 ms: a 5 ms paint
                        ' sleeps 35, a 30 ms paint gets 10, which is raised to 20.
                        Dim sleept = 40 - elapsed
                        sleept = Math.Min(50, sleept)
                        sleept = Math.Max(20, sleept)
                        System.Threading.Thread.Sleep(sleept)
                    Next

                    If fentanor.globals.extd.samplehz > 0 AndAlso fentanor.globals.extd.intspacket > 0 Then


                        Dim seconds As Integer
                        ' Once wrapped, the buffer is full and maxInts gives its span. With 120000
                        ' values, intspacket 100 and samplehz 60, integer division gives 1200 \ 60
                        ' = 20 seconds.
                        If fentanor.globals.extd.wrapped Then
                            seconds = fentanor.globals.extd.maxInts \ fentanor.globals.extd.intspacket \ fentanor.globals.extd.samplehz
                        Else
                            seconds = fentanor.globals.extd.nowintidx \ fentanor.globals.extd.intspacket \ fentanor.globals.extd.samplehz
                        End If
                        Dim tspan = New TimeSpan(0, 0, seconds)
                        ' Floor(TotalHours) is used so runs of a day or more show total hours
                        ' instead of wrapping at 24.
                        tlabel.Text = String.Format(My.Resources.timestamp, Math.Floor(tspan.TotalHours), tspan.Minutes, tspan.Seconds)
                    End If
                    fentanor.globals.extd.doAC()
                    If fentanor.globals.extd.frametriggered Then
                        ' triggot is consumed here and reset to 0, so the triggered text shows
                        ' once per detected trigger.
                        If fentanor.globals.extd.triggot > 0 Then
                            trigmsg.Text = My.Resources.trigB
                            fentanor.globals.extd.triggot = 0
                        Else
                            trigmsg.Text = My.Resources.trigUn

                        End If
                    Else
                        trigmsg.Text = String.Empty
                    End If
                Catch ex As Exception
                    ' An error inside a pass resets to the first view and reports it, but the loop
                    ' keeps running.
                    firstView()
                    fentanor.globals.extd.errmsg(ex, My.Resources.FStr_Error_during_scroll__lateDot)
                End Try
            End While

        Catch ex As Exception

            fentanor.globals.extd.errmsg(ex, My.Resources.FStr_Error_during_startup__lateDot)
        End Try

    End Sub

    Public Sub gotoedit()
        fentanor.globals.extd.selfile = My.Settings.spinFname
        fentanor.globals.extd.firmdir = IO.Path.GetDirectoryName(fentanor.globals.extd.selfile)
        fentanor.globals.extd.newfirmdir(fentanor.globals.extd.firmdir)
        ' gotoedit is called from the redraw thread, so switchTo(1) is marshalled onto the UI
        ' thread through Invoke.
        mf.Invoke(New doUIThread(AddressOf switchTo), 1)
    End Sub

    Public Sub NewTabControl()
        ntab = New fentanor.ExtData.TPage
        ' stype must name a basetab type with a parameterless constructor, since Activator creates
        ' it without arguments.
        nctrl = CType(Activator.CreateInstance(stype), fentanor.basetab)
        donewtab()
    End Sub

    Public Sub donewtab()
        ' A static counter keeps its value across calls, so generated names for unnamed submenu
        ' items stay distinct across all tabs.
        Static itemidx As Integer
        With nctrl
            ' An unlicensed control is neither attached nor shown, and no menus are merged.
            If .licensed() Then
                .Parent = ntab
                .regButtons(New ToolStripItem() {tsButton1, tsButton2, tsButton3, trigmsg, tlabel, tsButton6})
                .Dock = DockStyle.Fill
                vpTabs.Controls.Add(ntab)
                Dim menus = nctrl.getMenu()
                For Each key As String In menus.Keys
                    For Each mitem As ToolStripMenuItem In menus(key)
                        ' When a top-level menu with this key already exists, the tab's submenu
                        ' items are merged into it. Otherwise the whole item is inserted before
                        ' the last top-level item under the key name, so a later item with the
                        ' same key merges into it.
                        If MenuStrip1.Items.ContainsKey(key) Then
                            Dim newitems As New List(Of ToolStripItem)
                            Dim parentitem = CType(MenuStrip1.Items(key), ToolStripMenuItem)
                            For Each subitem As ToolStripItem In mitem.DropDownItems
                                If subitem.Name = String.Empty Then
                                    subitem.Name = "" & CStr(itemidx)
                                End If
                                ' A same-named item already in the menu is removed, so the newest
                                ' tab's version replaces it instead of appearing twice.
                                If parentitem.DropDownItems.ContainsKey(subitem.Name) Then
                                    parentitem.DropDownItems.RemoveByKey(subitem.Name)
                                End If
                                newitems.Add(subitem)
                                itemidx += 1
                            Next
                            ' Items are collected first and added afterwards, because a
                            ' ToolStripItem belongs to one collection at a time, and moving it
                            ' during the loop would change mitem.DropDownItems while it is being
                            ' enumerated.
                            parentitem.DropDownItems.AddRange(newitems.ToArray())
                        Else
                            mitem.Name = key
                            MenuStrip1.Items.Insert(MenuStrip1.Items.Count - 1, mitem)
                        End If
                    Next
                Next
            End If
        End With
    End Sub

    Public Function dothis(ByVal x As Integer) As Integer Implements fentanor.ExtData.mform.dothis
        ' x packs a command in its thousands and an argument below: 1005 gives command 1,
        ' switchTo(5). Other commands do nothing, and the function returns 0 in every case because
        ' no value is assigned.
        Dim cmd = x \ 1000
        If cmd = 1 Then
            switchTo(x Mod 1000)
        End If
    End Function

    Private Sub TabControl1_Selected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs)
        switchTo(vpTabs.SelectedIndex)
    End Sub

    Private Sub m1_DragDrop(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.DragDrop
        ' The Tag test is the same marker FormClosing uses to pick the pages whose first control
        ' is a basetab.
        If CStr(vpTabs.SelectedTab.Tag) = My.Resources.FStr_tabcontroldesc Then
            CType(vpTabs.SelectedTab.Controls(0), fentanor.basetab).enterTab()
        End If
    End Sub

    Private Sub m1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Only the manresiz flag is raised; no layout work happens in this event.
        manresiz = True
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Try
            If gr IsNot Nothing Then


                Dim ctl = Me.ActiveControl

                ' Walks down nested container controls to reach the control that actually holds
                ' focus.
                While Not (ctl Is Nothing) AndAlso ctl.[GetType]().IsSubclassOf(GetType(ContainerControl))
                    ctl = DirectCast(ctl, ContainerControl).ActiveControl
                End While

                If TypeOf ctl Is TextBox Then
                    Select Case keyData

                        Case Keys.[Return]
                            Dim te As TextBox = DirectCast(ctl, TextBox)
                            ' Enter in a single-line box moves focus to the next control and is
                            ' consumed, while multiline boxes that accept returns keep it.
                            If te.Multiline AndAlso te.AcceptsReturn Then
                                Return False
                            Else
                                Dim frm As Form = Me.FindForm
                                frm.SelectNextControl(frm.ActiveControl, True, True, True, True)
                                frm.ActiveControl.Focus()
                                Return True
                            End If
                    End Select
                ElseIf TypeOf ctl Is RichTextBox Then

                Else

                    Select Case keyData


                        Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
                            Dim keyd = keyData
                            If My.Computer.Keyboard.ShiftKeyDown Then
                                keyd = keyd - (Keys.Shift Or Keys.ShiftKey) + Keys.ShiftKey
                            End If
                            ' Arrows and Delete are consumed only in editing mode, where they move
                            ' or delete widgets in gr; otherwise they reach the base handler.
                            If fentanor.globals.extd.editing Then
                                gr.movekey(keyd)
                                Return True
                            End If
                        Case Keys.Delete
                            If fentanor.globals.extd.editing Then
                                gr.deleteWidgets()
                                Return True
                            End If

                    End Select
                End If


            End If


            Return MyBase.ProcessCmdKey(msg, keyData)
        Catch ex As Exception
            ' After an error is reported the function returns False, leaving the key unhandled.
            fentanor.globals.extd.errmsg(ex, My.Resources.FStr_process_key_fail)
        End Try
    End Function

    Private Sub m1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            For Each dr As fentanor.ExtData.doer In fentanor.globals.extd.obj.Values
                ' Any registered object answering 1 to command 0 cancels the close before anything
                ' is stopped.
                If dr.dothis(0, Nothing) = 1 Then
                    e.Cancel = True
                    Return
                End If
            Next
            fentanor.globals.extd.running = False
            ' Clearing running ends the redraw loop only after its current 20-tick pass, which
            ' lasts at least 400 ms, so Join allows up to 1 s.
            Globals.redrawThread.Join(1000)
            If Me.WindowState = FormWindowState.Maximized Then
                ' (-1, -1) is the marker init_main reads to reopen the window maximized.
                My.Settings.winsize = New Size(-1, -1)
            Else
                My.Settings.winsize = Me.Size
            End If
            If stream.StreamThread IsNot Nothing Then
                stream.StreamThread.Abort()
                stream.StreamThread.Join()
            End If
            My.Settings.spinFname = fentanor.globals.extd.justfn(fentanor.globals.extd.selfile)
            My.Settings.winloc = Me.Location
            My.Settings.Save()
            pio.doStopIO()
            Tracer("", 0)
            If mf IsNot Nothing Then
                For Each tp As TabPage In vpTabs.TabPages
                    If CStr(tp.Tag) = My.Resources.FStr_tabcontroldesc Then
                        Try
                            ' Each tab is closed on its own, so one failing closeTab does not stop
                            ' the rest.
                            CType(tp.Controls(0), fentanor.basetab).closeTab()
                        Catch ex As Exception
                        End Try
                    End If
                Next
            End If
            If Not Register.amIregistered Then
                Dim nagForm As New Ng
                nagForm.ShowDialog(Me)
            End If
            traceit = 0
        Catch ex As Exception
        End Try
    End Sub

End Class
