' Hosts a widget tree loaded from an XML view file, paints it and turns mouse, keyboard and
' context-menu input into selection, dragging and editing of those widgets. Most state is shared
' through extd: mouse moves record the hovered widget (hovctrl, hovmode), mouse down turns it into
' the selection (ctrll, curctrl) and starts a drag (indrag), further moves apply incremental drag
' deltas, and mouse up ends the drag and fires the post-click. Painting keeps an off-screen bitmap
' of the whole tree that is redrawn only when extd.bigr is set or widgets are queued in
' extd.updatel, then the live overlays are drawn over it. Menu handlers act on every selected
' widget, usually taking values from curctrl and then calling FromScreen to bring relative
' coordinates back in line with screen coordinates.
Imports fentanor
Imports System.Xml
Imports System.IO
Public Class WidgetBgnd
    Inherits UserControl

    Public Event Done()

    Public Sub New()
        InitializeComponent()
        If Not extd.editing Then
            Me.ContextMenuStrip = Nothing
        End If
        ' AllPaintingInWmPaint together with the empty OnPaintBackground below skips the separate
        ' background erase, so the cached bitmap is drawn without a flash of background in
        ' between.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.DoubleBuffered = True
        Me.Dock = DockStyle.Fill
        AddHandler Me.MouseMove, AddressOf tpMouseMoveO
        AddHandler Me.MouseUp, AddressOf tpmouseup
        AddHandler Me.MouseDown, AddressOf tpMouseDownO
        ' One timer serves all hints: every mouse move restarts it, so tmr_Tick only runs after
        ' the pointer has rested for the interval set there.
        AddHandler tttimer.Tick, AddressOf tmr_Tick
    End Sub

    ''' <summary>
    ''' Left empty on purpose; OnPaint covers the whole client area with the cached bitmap, so
    ''' erasing first would only cause flicker.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)

    End Sub
    Public Overrides Sub Refresh()
        ' Queues a normal WM_PAINT instead of painting at once, so several Refresh calls in a row
        ' merge into one OnPaint.
        Invalidate()
    End Sub


    Private bgimage As Image             'here we save the backgound image every time unselected to increase performacne
    ''' <summary>
    ''' dragPos stays at the mouse-down point for the whole drag, while dragstep moves to each new
    ''' position, so that e.Location minus dragstep is the step since the previous move event.
    ''' </summary>
    Public dragPos, dragstep As Point
    Public grfile As String
    Private framecnt As Integer = 0
    Private globgpicname As List(Of String)
    Public WithEvents widgets As wc

    Dim xattr As xmlelement2
    Public mattr As xmlelement2
    Dim tmstrtdrag As Date
    Dim tpdownx, tpx As Integer
    Dim tpscreen As Point
    Dim npx As Integer
    Dim vper As Integer = 15
    Dim lastpos As Point
    Dim lastw As wc
    Public ps As Size                       'preferred size for form (to allow for designing
    Dim skipmove As Boolean = False
    Private gbuff As Graphics
    ''' <summary>
    ''' Sizes the main form so the tab area, less its margin, matches the design size ps while
    ''' keeping the form's frame overhead. Example: ps 800x600, tab area 700x500, form 760x580 gives
    ''' a form of 860x680.
    ''' </summary>
    Public Sub bestsize()
        Dim d As Size = gtabs.Size - tabmargin
        mf.Size = New Size(ps.Width + mf.Width - d.Width, ps.Height + mf.Height - d.Height)
        doBigR()
    End Sub

    Private Sub tmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            ' Gets the pointer in client coordinates because the hint is placed inside this
            ' control.
            Dim tp As Point = PointToClient(Cursor.Position)
            If extd.hovctrl Is Nothing Then Exit Try
            If Not My.Settings.showHints Then Exit Try
            tooltip.Text = extd.hovctrl.gettooltip(tp.X, tp.Y)
            If tooltip.Text = String.Empty Then Exit Try
            tpx = tp.X
            ' The hint's width is measured with wrapping at 1000 pixels, plus 4 pixels of padding.
            Dim boffset As Integer = CInt(globalgfx.MeasureString(tooltip.Text, tooltip.Font, 1000).Width) + 4

            ' Shifts the hint left only when it would pass the right edge. Example: control width
            ' 500, pointer X 450, hint width 100: 450+100 > 500, so the offset is 500-450-100 =
            ' -50 and the hint spans X 400 to 500. The Y offset of one cursor height keeps it
            ' below the pointer.
            boffset = If(tp.X + boffset > Me.Width, Me.Width - tp.X - boffset, 0)
            tp.Offset(boffset, Cursor.Size.Height)
            tooltip.Location = tp

            tooltip.Visible = True
        Catch ex As Exception


        End Try

    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)


        Try
            ' extd.draw is switched off while widgets are being removed (see deleteWidgets), so
            ' painting is skipped then.
            If Not extd.draw Then Exit Sub

            If Not bgimage Is Nothing Then
                ' A cached bitmap of the wrong size is dropped together with its Graphics, and a
                ' new one matching the current client size is made below.
                If Not bgimage.Width = Me.Width Or Not bgimage.Height = Me.Height Then
                    bgimage.Dispose()
                    gbuff.Dispose()
                    bgimage = Nothing
                End If
            End If


            If bgimage Is Nothing Then
                bgimage = New Bitmap(Me.Width, Me.Height)
                gbuff = Graphics.FromImage(bgimage)

            End If

            ' bigr asks for a full redraw of the tree into the cache; it is cleared here, so one
            ' request gives exactly one full redraw.
            If extd.bigr Then
                widgets._Paintimg(gbuff)
                extd.bigr = False
            End If


            If extd.updatel.Count > 0 Then
                ' Runs over a copy of the queue so that changes to updatel while widgets paint
                ' cannot break the loop; the queue is emptied afterwards.
                For Each c As wc In extd.updatel.ToArray
                    c._Paintimg(gbuff)
                Next
                extd.updatel.Clear()
            End If

            Dim p As Graphics = e.Graphics
            p.DrawImage(bgimage, 0, 0)
            ' The cached static image goes down first and the _PaintImgF layer of the tree is
            ' drawn straight to the screen over it on every paint.
            widgets._PaintImgF(p)

            ' In edit mode the selected widgets are painted again on top of the cache, together
            ' with their selection markers, so these follow a drag on every frame.
            If (extd.editing AndAlso extd.ctrll.Count > 0) Then

                For Each c As wc In extd.ctrll
                    c._Paintimg(p)
                    c._PaintImgF(p)
                    c.drawActive(p)

                Next
            End If

            extd.numpaint += 1

        Catch ex As Exception
            extd.errmsg(ex, "paintB")
            Tracer("onpt " + ex.Message, 0)
        End Try



    End Sub


    Public Function setformfile(ByVal varp As Integer, ByVal v As String) As Boolean
        ' The generator editor is created once and kept in mpscope.geneditD, so later calls show
        ' and focus the same window.
        If mpscope.geneditD Is Nothing Then mpscope.geneditD = New genEdit(DirectCast(extd.obj("gen"), generator))
        extd.sendStrToCh(extd.lookup("[dbuser].[file]", True), "addfile.vmg")
        mpscope.geneditD.Show()
        mpscope.geneditD.Focus()
    End Function
    Public Function doPrint(ByVal varp As Integer, ByVal v As String) As Boolean
        Try
            Dim pr As New System.Drawing.Printing.PrintDocument()
            AddHandler pr.PrintPage, AddressOf printpage
            Dim p As New MyPrintPreviewDialogWithPrinterSelect()
            p.Document = pr
            p.ShowDialog()
        Catch ex As Exception
            extd.errmsg(ex, "prping")
        End Try
    End Function
    Private Sub printpage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim im As Image = makepic()
        Dim w, h As Integer

        Dim pr As Rectangle = e.MarginBounds
        ' Fits the picture inside the margins at its own aspect ratio, matching whichever side is
        ' the tighter limit. Example: image 800x400 and margins 600x800: 2 > 0.75, so w = 600 and
        ' h = 600*400\800 = 300.
        If (im.Width / im.Height > pr.Width / pr.Height) Then
            w = pr.Width
            h = (CInt(w * im.Height) \ im.Width)
        Else
            h = pr.Height
            w = (CInt(h * im.Width) \ im.Height)
        End If

        e.Graphics.DrawImage(im, pr.Left, pr.Top, w, h)

    End Sub
    Function getMainSwitch(ByVal varp As Integer, ByVal md As Integer) As Object
        Return widgets.modeRet(md, extd.connected)
    End Function
    Public Function setMainSwitch(ByVal varp As Integer, ByVal v As String) As Boolean
        ' Any value other than "disconnect" connects.
        If v = "disconnect" Then extd.disconnectProp() Else extd.connectProp(False)
    End Function

    Public Function getAltChop(ByVal varp As Integer, ByVal md As Integer) As Object
        Return widgets.modeRet(md, extd.altchop)
    End Function
    Public Function setAltChop(ByVal varp As Integer, ByVal v As String) As Boolean
        ' altchop is True only for the exact string "chopped"; any other value clears it.
        extd.altchop = v = "chopped"
    End Function
    ' events
    Private Sub tpMouseDownO(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Moves keyboard focus within the form before the click is handled.
        Dim ff As Form = FindForm()
        ff.SelectNextControl(ff.ActiveControl, True, True, True, True)
        ff.ActiveControl.Focus()

        Try

            If Not extd.hovctrl Is Nothing Then
                ' Ctrl-click adds the hovered widget to the selection once, with no duplicates; a
                ' plain click replaces the whole selection with it.
                If My.Computer.Keyboard.CtrlKeyDown Then
                    If extd.ctrll.IndexOf(extd.hovctrl) = -1 Then
                        extd.ctrll.Add(extd.hovctrl)
                    End If
                Else
                    extd.ctrll.Clear()
                    extd.ctrll.Add(extd.hovctrl)
                End If
                extd.curctrl = extd.hovctrl
                ' The hover mode becomes the drag mode that tpMouseMoveO uses to choose between
                ' move, resize, point edit or the widget's own drag.
                extd.curmode = extd.hovmode
                extd.curctrl.recalc()
                If extd.editing Then
                    ' The undo entry is recorded before any drag step changes the widget.
                    extd.addUndo()
                End If
                dragPos = e.Location
                dragstep = e.Location
                tpscreen = Me.PointToScreen(e.Location)
                ' npx counts drag move events; tpmouseup fires the post-click only if fewer than
                ' two arrived, so a click with little movement still counts as a click.
                npx = 0

                extd.indrag = extd.curctrl
            Else
                extd.ctrll.Clear()
                extd.curctrl = Nothing
                extd.indrag = Nothing
            End If


            If Not extd.curctrl Is Nothing Then
                Parent.Focus()

                extd.curctrl._doclick(e.Location)
                extd.bigr = True
            ElseIf TypeOf Me.Parent Is FullScreen Then
                RaiseEvent Done()
            End If
            ' Updates the hover state at the click point straight away. This call returns early
            ' when the position equals the last one seen by tpMouseMoveO.
            tpMouseMoveO(sender, e)
        Catch ex As Exception

            extd.errmsg(ex, "onmtp down")
            extd.indrag = Nothing
            extd.curctrl = Nothing
        End Try
    End Sub


    Private Sub tpmouseup(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Tracer("tpmouseup", 0)
            ' The right button ends any drag. Outside edit mode it opens the property dialog; in
            ' edit mode it sets up the context menu items.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                extd.indrag = Nothing
                If Not extd.editing Then
                    cprop()
                    Exit Try
                End If

                Dim mult As Boolean = extd.ctrll.Count > 1
                Dim sing As Boolean = extd.ctrll.Count > 0
                For Each ts As ToolStripMenuItem In rightclick.Items
                    Select Case ts.Text
                        ' Align, Match and Space need at least two selected widgets; every other
                        ' item needs one.
                        Case "Align", "Match", "Space"
                            ts.Enabled = mult
                        Case "Set Parent To"
                            ts.Enabled = sing
                            ' The Set Parent To submenu is rebuilt on each right-click from the
                            ' containers under the first selected widget.
                            If sing Then dosetparent(ts)

                        Case Else
                            ts.Enabled = sing
                    End Select
                Next
                Exit Try
            End If
            dobigr()
            extd.indrag = Nothing

            ' The post-click only runs for clicks with fewer than two drag move events (see npx).
            If Not extd.curctrl Is Nothing AndAlso (npx < 2) Then
                extd.curctrl._dopostclick(e.Location)
                tpMouseMoveO(sender, e)
            End If

            vlib.updateProp()

        Catch ex As Exception
            extd.errmsg(ex, "mup")
            extd.indrag = Nothing
            extd.curctrl = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The last pointer position seen, used to drop repeated move events at the same spot.
    ''' </summary>
    Dim ox, oy As Integer
    Private Sub tpMouseMoveO(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If extd.inactive Then Exit Sub
        If e.X = ox And e.Y = oy Then Exit Sub
        ox = e.X
        oy = e.Y
        ' npacket is counted for every distinct pointer position, before the try block.
        npacket += 1

        Try

            ' At the X column where the last hint appeared, the handler returns without hiding the
            ' hint or restarting the timer.
            If e.X = tpx Then Exit Sub

            extd.curpos = e.Location
            tttimer.Stop()
            tttimer.Interval = 700
            tttimer.Start()
            tooltip.Visible = False

            If Not extd.indrag Is Nothing Then
                npx += 1
                If extd.curctrl Is Nothing Then Exit Try

                ' The step is measured from dragstep, the previous event, not from the drag start,
                ' so each case below adds an increment.
                Dim cdiff As Size = New Size(e.X - dragstep.X, e.Y - dragstep.Y)
                For Each c As wc In extd.ctrll

                    Select Case extd.curmode
                        ' This mode code is listed with no action, so selected widgets stay where
                        ' they are.
                        Case -16386
                        Case -16389
                            c.scrR.Location += cdiff
                            c.FromScreen(False)
                        Case -16385
                            c.scrR.Size += cdiff
                            c.FromScreen(False)
                        ' Codes of -16390 and below pick a point by index: -16392 moves point 2 of
                        ' each selected widget by the step and recomputes its relative points.
                        Case Is <= -16390
                            c.scrP(-16390 - extd.curmode).Offset(CType(cdiff, Point))
                            c.PtFromScreen()
                        Case Else
                            ' Any other mode leaves the drag to the widget itself, which also
                            ' returns the cursor shape to show.
                            Cursor = c._doDrag(e.Location, dragPos, cdiff)
                    End Select
                Next
                dragstep = e.Location
                Exit Try
            End If

            Dim mr As moveres = Nothing

            ' The current widget gets the first chance to claim the pointer, so its handles win
            ' over widgets underneath; otherwise the whole tree is asked.
            If Not extd.curctrl Is Nothing Then
                mr = extd.curctrl._doMove(e.Location)
                If mr Is Nothing Then mr = widgets._doMove(e.Location)
            Else
                mr = widgets._doMove(e.Location)
            End If


            If Not mr Is Nothing Then
                extd.hovctrl = mr.target
                extd.hovmode = mr.code
                Cursor = mr.pointer
            Else
                extd.hovctrl = Nothing : extd.hovmode = 0
                Cursor = Cursors.Default
            End If

        Catch ex As Exception
            Tracer("MOve" + ex.Message, 0)
        End Try

        ' Runs after the try block, so it also runs after Exit Try and after a caught error, but
        ' not after the early Exit Sub returns.
        If extd.mode = vpMode.amFrame Then extd.showtrig = (TypeOf extd.hovctrl Is scrollerV AndAlso extd.hovmode = 1) OrElse (TypeOf extd.hovctrl Is dsoV AndAlso (extd.hovmode = 20 Or extd.hovmode = 21))

    End Sub


    Public Sub save(ByVal fname As String)

        Try
            ' Clears the current widget before the tree is written out.
            extd.curctrl = Nothing

            Dim domt As New xmldocument2
            domt.AppendChild(widgets.toXML(domt))
            domt.Save(fname)
        Catch ex As Exception
            extd.errmsg(ex, "Issue with save")
        End Try

    End Sub
    Public Sub init(ByRef fname As String)
        extd.curctrl = Nothing
        grfile = fname
        Dim xml As New xmldocument2

            extd.allgraphs.Clear()
            extd.curxml = fname
            ' An empty name starts a blank view with only the allwidgets root.
            If fname > String.Empty Then
                Try
                    xml.Loadstream(New StreamReader(fname, System.Text.Encoding.UTF8))
                Catch ex As XmlException
                    Dim ms As String = ex.Message
                    ' Cuts the message at its last "Line" so the location text is left out; line
                    ' and position are passed on separately in the xmlEx.
                    ms = ms.Substring(0, ms.LastIndexOf("Line", ms.Length - 2))


                Throw New fentanor.globals.xmlEx(ms, ex.LineNumber, ex.LinePosition, Nothing)
                End Try

            Else
                xml.AppendChild(xml.CreateElement("allwidgets"))
            End If


            loadwidget(xml)

    End Sub
    ''' <summary>
    ''' Builds the widget tree from a view document whose root element holds all widgets; the
    ''' root's rectangle is the design size (ps).
    ''' </summary>
    Public Sub loadwidget(ByVal xml As xmldocument2)
        Dim root As xmlelement2 = CType(xml.DocumentElement, xmlelement2)
        ' Deletes the old tree before the new one is built.
        If widgets IsNot Nothing Then widgets._del()
        widgets = newvisc(Nothing, root.Name)
        ' The view's own handlers, found by the widgets below through their parent chain.
        widgets.addFunc("MainSwitch", "connect or disconnect", AddressOf getMainSwitch, AddressOf setMainSwitch)
        widgets.addFunc("AltChop", "alternate or chopped channels", AddressOf getAltChop, AddressOf setAltChop)
        widgets.addFunc("formfile", "open the function generator", Nothing, AddressOf setformfile)
        widgets.addFunc("doPrint", "print the view", Nothing, AddressOf doPrint)
        widgets.fromXML(root, Nothing, Nothing, True)
        ' ps keeps its old value when the root has no rectangle.
        If Not widgets.relR.IsEmpty Then ps = Size.Round(widgets.relR.Size)
        extd.bigr = True
    End Sub
    ''' <summary>
    ''' Lays the widgets out again over a client area of size s.
    ''' </summary>
    Public Sub resizeP(ByVal s As Size, ByVal recurse As Boolean)
        ' Every widget lays itself out against extd.scrr, so it is set before the tree is checked
        ' or laid out.
        extd.scrr = New Rectangle(Point.Empty, s)
        If widgets Is Nothing Then Exit Sub
        widgets._ToScreen(extd.scrr, recurse)
        extd.bigr = True
        Refresh()
    End Sub

    Private Sub oncprop(ByVal p As Properties)
        If extd.curctrl Is Nothing Then Exit Sub
        For Each ppp As String In p.cfg
            ' Each cfg entry holds a key and a value joined by "~" and is written into the cfg
            ' table of the dialog's name before the current widget reloads it.
            Dim cfgl() As String = Split(ppp, "~")
            extd.cfg(p.nam)(cfgl(0)) = cfgl(1)
        Next
        extd.curctrl._frcfg(extd.cfg(p.nam))
    End Sub

    Private Sub cprop()
        If extd.curctrl Is Nothing Then Exit Sub

        Dim cwc As wc = extd.curctrl
        Dim nn As String = String.Empty
        If cwc.mygraph Is Nothing Then
            Exit Sub
        End If
        ' Stops when the widget returns no config name for its graph.
        Dim cname As String = cwc._tocfg(DirectCast(cwc.mygraph, wc).name)

        If cname Is Nothing Then Exit Sub
        cwc.mygraph._tocfg(DirectCast(cwc.mygraph, wc).name)
        Dim pr As PropDial = New PropDial(DirectCast(cwc.mygraph, wc).name, cname)
        ' Changes return through the save event, which oncprop applies to extd.curctrl, not to the
        ' widget the dialog was opened for.
        AddHandler pr.p.save, AddressOf oncprop
        pr.p.done()
        pr.ShowDialog()
        cwc = Nothing
    End Sub
    Public Function dofocus(ByVal w As wc) As Boolean
        ' Searches depth first and focuses the text box of the first textV found; it returns True
        ' so callers stop at that first match.
        If TypeOf w Is textV Then
            DirectCast(w, textV).tt.Select()
            Return True
        Else
            If Not w.gChild Is Nothing Then
                For Each c As wc In w.gChild
                    If dofocus(c) Then Return True

                Next
            End If
            Return False
        End If
    End Function
    Public Sub focusText()
        dofocus(widgets)
    End Sub


    Public Sub fromcfg()
        ' Hover, selection and frame references are cleared before the layout is rebuilt from cfg.
        extd.curctrl = Nothing
        extd.hovctrl = Nothing
        extd.framegraph = Nothing
        extd.frametrigger = Nothing
        widgets.layoutwithcfg()
        widgets._ToScreen(extd.scrr, True)
        Tracer("~reset from cfg", 0)
    End Sub

    Public Sub NewXML(x As xmlelement2)


        ' The new widget becomes the only selected one and is placed at relative (100, 100)
        ' whatever position the XML held.
        extd.curctrl = newvisc(widgets, x.Name)
        extd.ctrll.Clear()
        extd.ctrll.Add(extd.curctrl)
        Dim tp As New Point(100, 100)

        With extd.curctrl
            .fromXML(x, Nothing, Nothing, True)
            .relR.Location = tp
            ._ToScreen(extd.scrr, True)
            .recalc()

        End With
        npacket += 1

    End Sub


    Public Sub NewImage(ByVal addI As Image, ByVal name As String)
        Try
            If addI Is Nothing Then Exit Sub

            ' An image with no name is saved as a GIF under visdir\Image with a time-stamped name;
            ' partsfn keeps only the path relative to visdir.
            If name = String.Empty Then
                Try
                    Dim dirn As String = pcmb(extd.visdir, "Image")
                    If Not Directory.Exists(dirn) Then Directory.CreateDirectory(dirn)
                    name = pcmb("Image", String.Format("imp{0}.gif", Format(Now, "MMddyyHH_mmss")))
                    addI.Save(pcmb(extd.visdir, name), Drawing.Imaging.ImageFormat.Gif)
                Catch ex As Exception
                    extd.errmsg(ex, "try save in image directory")
                    Exit Sub

                End Try
            End If

            extd.curctrl = newvisc(widgets, "allwidgets")
            extd.ctrll.Clear()

            With extd.curctrl
                .nparts = 1
                ReDim .partsfn(0)
                ReDim .parts(0)
                .partsfn(0) = name
                ' The new widget starts at (10, 10) with the image's own pixel size.
                .relR = New Rectangle(10, 10, addI.Width, addI.Height)
                ._ToScreen(extd.scrr, True)
            End With
            npacket += 1
        Catch ex As Exception
            extd.errmsg(ex, "img")
        End Try
    End Sub



    Public Sub AddToDefault()
        Dim dom As xmldocument2 = loadDefaults()
        Dim x As xmlelement2 = getTypeList(dom)

        ' An existing default with the same nam is removed first, so each name has one entry in
        ' its type list.
        For Each xo As xmlelement2 In x.ChildNodes
            If xo.GetAttribute("nam") = extd.curctrl.name Then
                x.RemoveChild(xo)
                Exit For
            End If
        Next


        Dim xn As xmlelement2 = extd.curctrl.toXML(dom)
        x.AppendChild(xn)

        dom.Save(pcmb(extd.visdir, "dfstr.xml"))
        ' The library is reloaded so later widgets pick up the saved default.
        vlib.initlib()
    End Sub

    Public Sub setDefault()
        Dim dom As xmldocument2 = loadDefaults()
        Dim ss As xmlelement2 = getTypeList(dom, False)
        If ss Is Nothing Then Exit Sub
        For Each x As xmlelement2 In ss.ChildNodes
            If x.GetAttribute("nam") = extd.curctrl.name Then
                ' Builds a new widget from the stored default, then removes the current widget
                ' from its parent and deletes it, and makes the new one current.
                Dim cW As wc = newvisc(extd.curctrl.parent, x.Name)
                cW.fromXML(x, Nothing, Nothing, True)
                extd.curctrl.parent.gChild.Remove(extd.curctrl)
                extd.curctrl._del()
                extd.curctrl = cW
                extd.curctrl.recalc()
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Finds the type element whose nam matches the current widget's type; when none exists it
    ''' appends a new one if create is True, otherwise it returns Nothing.
    ''' </summary>
    Public Function getTypeList(ByVal dom As xmldocument2, Optional create As Boolean = True) As xmlelement2
        ' Takes the first allwidgets element in dfstr.xml as the list of types.
        Dim xm As xmlelement2 = dom.GetElementsByTagName("allwidgets").Item(0)

        For Each xchild As xmlelement2 In xm.ChildNodes
            If xchild.GetAttribute("nam") = extd.curctrl.type Then
                Return xchild
            End If
        Next
        If create Then
            Dim typeEl As xmlelement2 = dom.CreateElement("type")
            typeEl.SetAttribute("nam", extd.curctrl.type)
            xm.AppendChild(typeEl)
            Return typeEl
        End If
        Return Nothing
    End Function

    Private Function loadDefaults() As xmldocument2
        Dim dom As New xmldocument2
        dom.Loadfile(pcmb(extd.visdir, "dfstr.xml"))
        Return dom

    End Function


    Private Sub onclickp(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim t1 As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        Dim newParent As wc = DirectCast(t1.Tag, wc), rc As Rectangle
        For Each w As wc In extd.ctrll
            With w
                ' The screen rectangle is saved and restored around the move, so the widget stays
                ' in place on screen and FromScreen works out its position relative to the new
                ' parent.
                rc = .scrR
                .parent.gChild.Remove(w)
                newParent.addchild(w)
                .scrR = rc
                .FromScreen(True)
            End With
        Next
    End Sub
    Private Sub dosetparent(ByVal t As ToolStripMenuItem)
        t.DropDownItems.Clear()
        Dim first As wc = extd.ctrll(0)
        Dim tt As New List(Of wc)
        widgets.findcontainer(tt, first.scrR.Location)

        For Each t1 As wc In tt
            ' The widget cannot be made its own parent; its current parent is shown checked.
            If t1 Is first Then Continue For
            Dim tm As New ToolStripMenuItem(String.Format("{0} {1}", t1.type, t1.name))
            tm.Tag = t1
            tm.Width = 100


            If first.parent Is t1 Then
                tm.Checked = True
            End If
            AddHandler tm.Click, AddressOf onclickp
            t.DropDownItems.Add(tm)
        Next
    End Sub

    Private Sub onal(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlignToolStripMenuItem.Click
        If extd.curctrl Is Nothing Then Exit Sub
        Dim x, y As Integer

        ' Snap targets begin with the current widget's X and Y. Each selected widget snaps to the
        ' nearest existing target less than 15 pixels away; otherwise its own value becomes a new
        ' target. Example: targets {100}, a widget at X 108 snaps to 100, one at X 200 adds 200.
        Dim retx As New List(Of Integer), rety As New List(Of Integer)
        Dim ds As Integer
        retx.Add(extd.curctrl.scrR.X) : rety.Add(extd.curctrl.scrR.Y)
        Dim dsl As Integer = 15

        For Each t0 As wc In extd.ctrll
            ' 1000 is a start value for the search, larger than any distance that could snap.
            ds = 1000
            For Each t1 As Integer In retx
                x = Math.Abs(t1 - t0.scrR.X)
                If x < ds Then
                    ds = x
                    y = t1

                End If
            Next
            If ds < dsl Then
                t0.scrR.X = y
            Else
                retx.Add(t0.scrR.X)
            End If
            ds = 1000
            For Each t1 As Integer In rety
                x = Math.Abs(t1 - t0.scrR.Y)
                If x < ds Then
                    ds = x
                    y = t1

                End If
            Next
            If ds < dsl Then
                t0.scrR.Y = y
            Else
                rety.Add(t0.scrR.Y)
            End If
            t0.FromScreen(True)
        Next
    End Sub

    Private Sub todef(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetAsDefaultToolStripMenuItem.Click
        gr.AddToDefault()
    End Sub

    Private Sub fromdef(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RevertToDefaultToolStripMenuItem.Click
        gr.setDefault()
        vlib.read()
    End Sub

    Private Sub ondel(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        deleteWidgets()
    End Sub
    Public Sub deleteWidgets()
        ' Painting is off while widgets are removed so OnPaint cannot meet a half-removed tree;
        ' the selection is copied first because it is cleared before the loop.
        extd.draw = False
        extd.curctrl = Nothing
        Dim dell As New List(Of wc)
        dell.AddRange(extd.ctrll)
        extd.ctrll.Clear()
        For Each win As wc In dell

            ' Widgets with no parent, such as the root, are left in place.
            If win.parent Is Nothing Then Continue For
            win.parent.gChild.Remove(win)
            win._del()


        Next
        extd.draw = True
        extd.bigr = True
        npacket += 1
    End Sub

    Private Sub fontmat(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FontToolStripMenuItem.Click
        For Each a As wc In extd.ctrll
            ' Each Match item copies one property from the current widget to every selected
            ' widget.
            a.fontP = extd.curctrl.fontP
        Next
    End Sub

    Private Sub colormat(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColorToolStripMenuItem.Click
        For Each a As wc In extd.ctrll
            a.colorP = extd.curctrl.colorP
        Next
    End Sub

    Private Sub ptmat(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PointsToolStripMenuItem.Click
        For Each a As wc In extd.ctrll
            a.ptsStr = extd.curctrl.ptsStr
        Next
    End Sub

    Private Sub labelstr(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelsToolStripMenuItem.Click
        For Each a As wc In extd.ctrll
            a.labelstr = extd.curctrl.labelstr
            ' The label string is parsed again after it is copied.
            a.parselabel(0)
        Next
    End Sub

    Private Sub sizematch(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SizeToolStripMenuItem.Click
        For Each a As wc In extd.ctrll
            a.scrR.Size = extd.curctrl.scrR.Size
            a.FromScreen(True)
        Next
    End Sub

    Private Sub spacematch(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpaceToolStripMenuItem.Click
        Dim gapX, gapY As Integer, ox, oy As Integer

        Try

            ' Finds the largest gap on each axis between widgets next to each other in selection
            ' order. Example: X values 10, 40, 100 give gaps 30 and 60, so gapX is 60.
            For Each w As wc In extd.ctrll

                If Not w Is extd.ctrll(0) Then

                    Dim dx As Integer = Math.Abs(w.scrR.X - ox), dy As Integer = Math.Abs(w.scrR.Y - oy)

                    If dx > gapX Then gapX = dx
                    If dy > gapY Then gapY = dy
                End If


                ox = w.scrR.X : oy = w.scrR.Y
            Next

            ' When the X gap is the larger, each widget after the first is placed one gapX after
            ' the one before it: X values 10, 40, 100 become 10, 70, 130.
            If gapX > gapY Then
                For Each w As wc In extd.ctrll

                    If Not w Is extd.ctrll(0) Then w.scrR.X = ox + gapX

                    ox = w.scrR.X

                    w.FromScreen(True)
                Next
            Else
                For Each w As wc In extd.ctrll
                    If Not w Is extd.ctrll(0) Then w.scrR.Y = ox + gapY
                    ox = w.scrR.Y
                    w.FromScreen(True)
                Next
            End If
        Catch ex As Exception
            extd.errmsg(ex, "spacematch")
        End Try
    End Sub



    Private Sub scalepts(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScalePointsToolStripMenuItem.Click
        Dim x, y As Single
        Dim tw As wc = extd.curctrl
        x = 0.2F

        y = 0.2F
        ' Scales every relative point to one fifth about the origin, then lays the widget out
        ' again.
        For i As Integer = 0 To tw.npts - 1
            tw.relP(i).X = tw.relP(i).X * x
            tw.relP(i).Y = tw.relP(i).Y * y
        Next

        tw._ToScreen(extd.scrr, True)
        tw = Nothing
    End Sub

    Public Sub movekey(ByVal s As Keys)

        For Each sCtrl As wc In extd.ctrll

            ' With Shift the arrow keys resize each selected widget by one pixel; without Shift
            ' they move it by one pixel.
            If My.Computer.Keyboard.ShiftKeyDown Then
                Select Case s
                    Case Keys.Up
                        sCtrl.scrR.Height -= 1
                    Case Keys.Down
                        sCtrl.scrR.Height += 1
                    Case Keys.Left
                        sCtrl.scrR.Width -= 1
                    Case Keys.Right
                        sCtrl.scrR.Width += 1
                End Select

            Else
                Select Case s
                    Case Keys.Up
                        sCtrl.scrR.Y -= 1
                    Case Keys.Down
                        sCtrl.scrR.Y += 1
                    Case Keys.Left
                        sCtrl.scrR.X -= 1
                    Case Keys.Right
                        sCtrl.scrR.X += 1
                End Select
            End If

            ' Brings the relative position back in line with the changed screen rectangle and asks
            ' for a full redraw.
            sCtrl.FromScreen(True)
            dobigr()
        Next
    End Sub

End Class
