' Shows a set of channel traces against time and keeps the readouts, cursors and scales that go
' with them. The channel views live in ch. Each paint runs initLoop, which refreshes the
' time-derived values, picks the pixel window leftx..rightx and fills each channel's forx array,
' from a captured frame or from the live sample stream. doStats then turns forx into the
' measurements in meas, and in autoscale mode doPrettify eases each channel's scale toward its
' signal. Settings travel as text: _tocfg writes them and _frcfg reads them back, and the XML
' defaults come from _fromXML. Widgets reach get/set handler pairs by name; the constructor
' registers them, and varp selects the channel or cursor.
Imports System.Math
''' <summary>
''' Children in gChild are painted and updated through the overrides below; plots and regraphL hold
''' the ones this class drives directly.
''' </summary>
Public Class graphV
    Inherits wc
    'width,height drawing area including readout and annotations
    'these variables give the "graph"
    Public Enum graphe
        ''' <summary>
        ''' autoscale is value 0, so _tocfg writes ymode only for manual or ranged, and _frcfg works
        ''' the mode out when ymode is absent.
        ''' </summary>
        autoscale
        manual
        ranged
    End Enum

    ''' <summary>
    ''' plots(0) supplies the grid width that sets numpts and does the cursor calculation in _Paint;
    ''' _frcfg hands the configuration to every plot.
    ''' </summary>
    Public plots As List(Of baseGraphV)
    ''' <summary>
    ''' regraph appends these widgets to extd.updatel, so every setter that changes scale or offset
    ''' and calls regraph repaints them.
    ''' </summary>
    Public regraphL As List(Of wc) 'set of items to redraw when graph is redone - typically pictures

    ''' <summary>
    ''' Index of selch within ch; the viewS setter and toggle set the two together.
    ''' </summary>
    Public selchn As Integer 'selected channel for hilight and selected for config

    ''' <summary>
    ''' In frame mode timeoff stores the offset here, scaled so that 32768 is one full screen of ten
    ''' divisions; with timeDiv 1ms, an offset of 5ms is stored as 16384.
    ''' </summary>
    Public timeoffper As Integer ' holds time offset as a percentage of the graph in DSO mode
    ''' <summary>
    ''' Two cursors, index 0 and 1, as fractions of the plot; cursinbounds clamps each coordinate to
    ''' 0..1.
    ''' </summary>
    Public curx(), cury() As Double
    Public snap As Boolean
    ''' <summary>
    ''' meas has 14 entries: seven measurements each for the first two channels, filled by doStats.
    ''' </summary>
    Public curys(), curxs(), meas() As String
    ''' <summary>
    ''' Comma-separated channel names from the XML view attribute; autoinit uses them, and _toXML
    ''' writes them back unchanged.
    ''' </summary>
    Public defview As String
    Public deftime As String
    ''' <summary>
    ''' Visibility of cursor 0 and cursor 1; cursS writes these as on/off.
    ''' </summary>
    Public curshow() As Boolean
    Public curscol() As Color
    Public persist As Double 'seconds persistance 0 = infinite
    Public compare As Double 'seconds ago -- set to show waveform as it was then
    Public cursorX As Integer
    ''' <summary>
    ''' Set in initLoop to half the plot grid width; timePixel is timeScreen divided by this.
    ''' </summary>
    Public numpts As Integer 'how many actual points
    Public to1 As Integer
    ''' <summary>
    ''' _fromXML sets 32 when the attribute is absent, and _toXML omits it at 32.
    ''' </summary>
    Public numbits As Integer 'number of bits [2,3,4,8,12,16,32]
    ''' <summary>
    ''' grmode holds a graphe value; maxp sets the highest index each channel's forx array must
    ''' accept.
    ''' </summary>
    Public grmode, tabv, maxp, screenStartPixel As Integer
    Public zoom As Rectangle 'in scope coordinates
    ''' <summary>
    ''' 0 means no cursor. setcursorpos stores 1 or 2 for a cursor position, and setcursormode
    ''' stores mode+2, so modes start at 3 and never collide with positions.
    ''' </summary>
    Public cursorpos As Integer
    ''' <summary>
    ''' Seconds per plotted point, timeScreen / numpts; with 1ms per division and numpts 400 it is
    ''' 25µs.
    ''' </summary>
    Public timePixel As Double
    ''' <summary>
    ''' timeScreen is ten divisions of timeDiv; numScreens is how many screens of mygraph fit in
    ''' extd.timeFrame.
    ''' </summary>
    Public numScreens, timeScreen, timeOff2 As Double
    ''' <summary>
    ''' The timescale setter sets this true when the trigger is active or a frame channel is shown.
    ''' </summary>
    Public timefromleft As Boolean 'fixed point a pixel zero
    Public timeDiv As Double
    Public atNow As Boolean
    ''' <summary>
    ''' timeoff converted to sample cycles (timeoff / extd.timeSample * extd.cconv); initLoop adds
    ''' it to nowcidx when placing the stream window.
    ''' </summary>
    Public Coffset As Long 'offset in cycles
    Public timeDivStr As String
    ''' <summary>
    ''' Sample cycles stepped per plotted point, computed in the timescale setter and never below 1
    ''' when that calculation succeeds.
    ''' </summary>
    Public cpacketsperpixel As Long
    Public valueForCursor As Boolean
    Public updateINARate, getData As Boolean
    Public EnableGraphButton, AutoCheckActiveTrace, BinaryMode As Boolean
    Public hasframe As Boolean
    ''' <summary>
    ''' ch(0) decides whether initLoop reads a frame or the stream, and ch(tr.source) feeds the
    ''' frame trigger.
    ''' </summary>
    Public ch As List(Of graphCh)
    Public selch As graphCh
    ''' <summary>
    ''' leftx..rightx is the inclusive range of forx indices filled this pass; xl = rightx - leftx
    ''' is the count doStats scans from leftx.
    ''' </summary>
    Public numch, leftx, rightx, xl As Integer
    ''' <summary>
    ''' Stream cycle index that maps to pixel leftx; fillArrayStream starts reading here.
    ''' </summary>
    Public leftcidx As Long
    ''' <summary>
    ''' When above 0, an index into extd.allgraphs whose timescale _Paint copies before drawing, so
    ''' graphs can share a time base.
    ''' </summary>
    Public gettime As Integer ' time source
    Public tr As Trigger
    ''' <summary>
    ''' Creates the lists and cursor arrays (ReDim x(1) gives two elements, one per cursor) and
    ''' registers the named handlers. Trigger handlers go straight to tr's own methods.
    ''' </summary>
    Public Sub New()
        MyBase.New("graphV", "Graph", "Graph of channels against time", True, True)
        plots = New List(Of baseGraphV)
        regraphL = New List(Of wc)
        ch = New List(Of graphCh)
        ReDim curx(1), cury(1), curshow(1), curys(2), curxs(3), meas(13)
        curscol = New Color() {Color.Red, Color.Blue}
        tr = New Trigger(Me)
        ' The handlers that widgets bind to by name (wc.bindvar), the trigger's with the graph's.
        addFunc("doreset", "restore the view last saved for undo", Nothing, AddressOf doreset)
        addFunc("cursormode", "cursor mode", AddressOf getcursormode, AddressOf setcursormode)
        addFunc("persist", "persistence in seconds", AddressOf getpersist, AddressOf setpersist)
        addFunc("compare", "show the waveform as it was seconds ago", AddressOf getcompare, AddressOf setcompare)
        addFunc("coupling", "channel coupling", AddressOf getcoupling, AddressOf setcoupling)
        addFunc("cursorpos", "cursor to place", AddressOf getcursorpos, AddressOf setcursorpos)
        addFunc("vert", "volts per division", AddressOf getvert, AddressOf setvert)
        addFunc("cursorcol", "cursor colour", Nothing, AddressOf setcursorcol)
        addFunc("cursor", "show the cursors", AddressOf getcursor, AddressOf setcursor)
        addFunc("snapplot", "show the readout at the pointer", AddressOf getsnapplot, AddressOf setsnapplot)
        addFunc("tab", "tab shown", AddressOf gettab, AddressOf settab)
        addFunc("autoscale", "autoscale", AddressOf getautoscale, AddressOf setautoscale)
        addFunc("timescale", "time per division", AddressOf gettimescale, AddressOf settimescale)
        addFunc("timeoffsetpix", "time offset in points", AddressOf gettimeoffsetpix, AddressOf settimeoffsetpix)
        addFunc("trigtimeoffsetpix", "trigger level and time offset", AddressOf gettrigtimeoffsetpix, AddressOf settrigtimeoffsetpix)
        addFunc("timeoffset", "time offset", AddressOf gettimeoffset, AddressOf settimeoffset)
        addFunc("mode", "trigger level auto or normal", AddressOf tr.getmode, AddressOf tr.setmode)
        addFunc("opmode", "trigger on a bit, a pattern, a level or serial", AddressOf tr.getopmode, AddressOf tr.setopmode)
        addFunc("runmode", "trigger off, continuous or single shot", AddressOf tr.getrunmode, AddressOf tr.setrunmode)
        addFunc("takestep", "arm one more single shot", Nothing, AddressOf tr.takestep)
        addFunc("Edge", "trigger compare", AddressOf tr.getEdge, AddressOf tr.setEdge)
        addFunc("Source", "trigger channel", AddressOf tr.getSource, AddressOf tr.setSource)
        addFunc("ExtLevel", "external trigger level", AddressOf tr.getExtLevel, AddressOf tr.setExtLevel)
        addFunc("Bit", "serial trigger bit", AddressOf tr.getBit, AddressOf tr.setBit)
        addFunc("Baud", "serial trigger baud rate", AddressOf tr.getBaud, AddressOf tr.setBaud)
    End Sub
    ''' <summary>
    ''' Pulls both cursors back inside the plot by clamping each coordinate to 0..1.
    ''' </summary>
    Public Sub cursinbounds()
        For i As Integer = 0 To 1
            If curx(i) < 0 Then curx(i) = 0
            If curx(i) > 1 Then curx(i) = 1
            If cury(i) < 0 Then cury(i) = 0
            If cury(i) > 1 Then cury(i) = 1
        Next
    End Sub
    ''' <summary>
    ''' The getter writes each channel's autoscale form in autoscale mode and its full ToString form
    ''' otherwise. One channel is returned bare; several are comma-joined in brackets, e.g. "[a,b]".
    ''' No channels gives "".
    ''' </summary>
    Public Property viewS() As String
        Get
            If numch = 0 Then Return ""
            Dim sl As New List(Of String)
            Dim chap As graphCh
            If grmode = graphe.autoscale Then
                For Each chap In ch
                    sl.Add(chap.autocfgs)
                Next
            Else
                For Each chap In ch
                    sl.Add(chap.ToString())
                Next
            End If
            If numch = 1 Then Return sl(0)
            Return String.Format("[{0}]", String.Join(",", sl.ToArray()))
        End Get
        Set(ByVal value As String)
            ' The setter discards all current channels first, so an empty value leaves no channels
            ' and no selection.
            numch = 0
            selch = Nothing
            ch.Clear()
            If value = "" Then Exit Property
            Dim chap As graphCh
            Dim ss As String
            Dim i As Integer
            ' Each element from unparens becomes one graphCh, parsed in order, and the first one
            ' becomes the selected channel.
            Dim sa() As String = unparens(value)
            For i = 0 To sa.Length - 1
                ss = sa(i)
                chap = New graphCh
                chap.parse(ss)
                ch.Add(chap)
                numch = numch + 1
            Next
            If numch > 0 Then
                selch = ch(0)
                selchn = 0
            End If
        End Set
    End Property
    ''' <summary>
    ''' Recomputes hasframe: true when at least one shown channel's source is a frame.
    ''' </summary>
    Public Sub checkhasframe()
        hasframe = False
        Dim gc As graphCh
        For Each gc In ch
            If gc.ext.isframe Then hasframe = True
        Next
    End Sub
    ''' <summary>
    ''' Shows or hides extd channel c. If it is shown, its current settings are saved to gcfgs and
    ''' it is removed; otherwise it is added from gcfgs, so a toggled channel comes back as it was.
    ''' nsel = 1 makes the new channel replace every existing one.
    ''' </summary>
    Public Sub toggle(ByVal c As Integer, ByVal nsel As Integer)
        Dim i As Integer
        For i = 0 To numch - 1
            If ch(i).ext Is extd.ch(c) Then
                ' Dropping the selection here lets the check below move it to ch(0) after the
                ' removal.
                If selch Is ch(i) Then selch = Nothing
                extd.ch(c).gcfgs = ch(i).ToString()
                ch.RemoveAt(i)
                numch -= 1
                If (selch Is Nothing) And (numch > 0) Then
                    selch = ch(0)
                    selchn = 0
                End If
                checkhasframe()
                ' Both paths refresh hasframe and redraw the children before returning.
                _updateRect(extd.scrr, True)
                Exit Sub
            End If
        Next
        ' not found
        If nsel = 1 Then
            ch.Clear()
            numch = 0
            selch = Nothing
        End If
        Dim newch As New graphCh
        newch.parse(extd.ch(c).gcfgs)
        ch.Add(newch)
        numch += 1
        ' Only the first channel decides whether this graph becomes extd.framegraph.
        If ch(0).ext.isframe Then
            extd.framegraph = Me
        End If
        If selch Is Nothing Then
            selch = newch
            selchn = numch - 1
        End If
        checkhasframe()
        _updateRect(extd.scrr, True)
    End Sub
    ''' <summary>
    ''' Asks every plot to refresh its screen mapping.
    ''' </summary>
    Public Sub recenter1()
        Dim g As baseGraphV
        For Each g In Me.plots
            g.updatescr()
        Next
    End Sub
    ''' <summary>
    ''' Queues the redraw list rather than drawing now; the actual repaint happens where
    ''' extd.updatel is processed.
    ''' </summary>
    Public Sub regraph()
        extd.updatel.AddRange(regraphL)
    End Sub
    ''' <summary>
    ''' Returns the position in ch of the first channel whose source name equals s, or -1 when none
    ''' matches.
    ''' </summary>
    Public Function lookupint(ByVal s As String) As Integer
        Dim i As Integer
        For i = 0 To ch.Count - 1
            If ch(i).ext.name = s Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Returns "" when both cursors are hidden or no channel is selected. Otherwise gives
    ''' "[show0,x0,x1,show1,y0,y1]" with three decimals in the invariant culture, e.g.
    ''' "[on,0.250,0.750,off,0.100,0.900]".
    ''' </summary>
    Public Property cursS() As String
        Get
            Dim os() As String = {"off", "on"}
            Try
                If Not ((curshow(0)) Or (curshow(1))) Then
                    Return ""
                End If
                If selch IsNot Nothing Then
                    ' A VB True converts to -1, so os(-curshow(i)) picks "on" for True and "off"
                    ' for False.
                    Return String.Format(Globalization.CultureInfo.InvariantCulture, "[{0},{1:f3},{2:f3},{3},{4:f3},{5:f3}]", os(-curshow(0)), curx(0), curx(1), os(-curshow(1)), cury(0), cury(1))
                End If
            Catch ex As Exception
                Throw New wdgtex("Cursor", Me, ex)
            End Try
            Return ""
        End Get
        Set(ByVal value As String)
            ' Without a selected channel both cursors are hidden and the value is ignored, so in
            ' _frcfg the cursors only take effect if the view entry was applied before them.
            If selch Is Nothing Then
                curshow(0) = False
                curshow(1) = False
                Exit Property
            End If
            Try
                Dim sa() As String
                ' Empty text stands for both cursors off.
                If value = "" Then value = "[off,200,800,off,200,800]"
                ' Strips the first and last characters (the brackets) and splits on commas. Fewer
                ' than six fields makes the indexing throw, which is rethrown as wdgtex; Val reads
                ' '.' decimals whatever the culture.
                value = value.Substring(1, Len(value) - 2)
                sa = value.Split(","c)
                curshow(0) = (sa(0) = "on")
                curshow(1) = (sa(3) = "on")
                curx(0) = Val(sa(1))
                curx(1) = Val(sa(2))
                cury(0) = Val(sa(4))
                cury(1) = Val(sa(5))
            Catch ex As Exception
                Throw New wdgtex("Bad cursor", Me, ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Passes clip on to each child only when recurse is set; it never returns True.
    ''' </summary>
    Public Overrides Function _updateRect(ByVal clip As Rectangle, Optional ByVal recurse As Boolean = True) As Boolean
        Dim c As wc
        If Not recurse Then Exit Function
        For Each c In gChild
            c._updateRect(clip, recurse)
        Next
    End Function

    ''' <summary>
    ''' Removes the first channel view shown from source c. Each remaining channel is then rescaled
    ''' by 1, which recomputes stats, snaps its per-division value and recentres it.
    ''' </summary>
    Public Sub rmView(ByVal c As extch)
        Dim gc As graphCh
        For Each gc In Me.ch
            If gc.ext Is c Then
                Me.ch.Remove(gc)
                numch -= 1
                Exit For
            End If
        Next
        For i As Integer = 0 To Me.ch.Count - 1
            Me.changeTraceScale(i, 1)
        Next
    End Sub

    Public Overrides Sub _toXML(ByVal obj As xmlelement2)
        ' 32 bits is the default, so it is not written. The view and time scale are the ones the
        ' file gave (_fromXML); the current ones go to the configuration (_tocfg).
        If numbits <> 32 Then value2XML(obj, "numbits", numbits.ToString())
        ' gettime is written only when it is positive.
        If gettime > 0 Then value2XML(obj, "gettime", gettime.ToString())
        value2XML(obj, "view", defview)
        value2XML(obj, "timescale", deftime)
    End Sub
    ''' <summary>
    ''' Runs only when the XML gave a view and no channels are shown yet. It appends each extd
    ''' channel named in the comma list, in extd order, then switches to autoscale.
    ''' </summary>
    Public Sub autoinit()
        If (defview = "") Or (viewS > "") Then Exit Sub
        Dim sa() As String = defview.Split(","c)
        For i As Integer = 0 To extd.numCh - 1
            If Array.IndexOf(sa, extd.ch(i).name) > -1 Then
                ' nsel 0 appends rather than replacing, so every named channel stays.
                toggle(i, 0)
            End If
        Next
        grmode = graphe.autoscale
    End Sub
    ''' <summary>
    ''' Registers this graph as mygraph and in extd.allgraphs (where gettime indexes) and reads the
    ''' XML defaults before the base class reads the rest.
    ''' </summary>
    Public Overrides Sub _fromXML(ByVal elem As xmlelement2)
        mygraph = Me
        extd.allgraphs.Add(Me)
        numch = 0
        atNow = True
        gettime = vali(elem.GetAttribute("gettime"))
        defview = elem.GetAttribute("view")
        Dim ts As String = elem.GetAttribute("timescale")
        deftime = ts
        ' The timeStr setter throws when the text parses to zero, so a bad attribute stops
        ' loading; "10ms" is used when none is given.
        If ts > "" Then
            timeStr = ts
        Else
            timeStr = "10ms"
        End If
        Dim nb As String = elem.GetAttribute("numbits")
        If nb > "" Then
            numbits = vali(nb)
        Else
            numbits = 32
        End If
        MyBase._fromXML(elem)
    End Sub
    ''' <summary>
    ''' Ignores the passed name and uses Me.name, building a fresh extd.cfg entry. The base class
    ''' fills it first. Each graph value is then added only when it differs from its default: view,
    ''' trigger, tab, timescale (always), timeoffset, cursors and ymode. It returns Nothing.
    ''' </summary>
    Public Overrides Function _tocfg(ByVal name As String) As String
        name = Me.name
        If name Is Nothing Then Return Nothing
        'this is called by ExtData.write to make persistant part of class
        Dim ts As String
        extd.cfg(name) = New Dictionary(Of String, String)
        MyBase._tocfg(name)
        With extd.cfg(name)
            If viewS > "" Then
                .Item("view") = viewS
            End If
            ts = tr.cfgstr
            If ts > "" Then
                .Item("trigger") = tr.cfgstr
            End If
            If tabv > 0 Then
                .Item("tab") = tabv.ToString()
            End If
            .Item("timescale") = timeStr
            ' The offset is skipped when it is zero or when extd.ignoreoffset is set.
            If extd.ignoreoffset = False And timeoffset <> 0 Then
                .Item("timeoffset") = timeoffS
            End If
            If cursS > "" Then
                .Item("cursors") = cursS
            End If
            If grmode > 0 Then
                .Item("ymode") = [Enum].GetName(GetType(graphe), grmode)
            End If
        End With
        Return Nothing
    End Function
    ''' <summary>
    ''' Clears view, trigger, offset and cursors first, so keys missing from s fall back to
    ''' defaults. It then applies each key, handles the frame trigger, configures the plots, settles
    ''' the y mode and finally lets the trigger read its variables. k records the key in progress
    ''' for the error message.
    ''' </summary>
    Public Overrides Sub _frcfg(ByVal s As Dictionary(Of String, String))
        'init the widget
        If s Is Nothing Then Exit Sub
        Dim k As String = "init"
        Dim remode As Boolean
        Try
            viewS = ""
            tr.cfgstr = ""
            timeoffS = ""
            cursS = ""
            For Each kvp As KeyValuePair(Of String, String) In s
                k = kvp.Key
                Select Case kvp.Key
                    Case "tab"
                        tabv = vali(kvp.Value)
                    Case "view"
                        viewS = kvp.Value
                    Case "trigger"
                        tr.cfgstr = kvp.Value
                    Case "timescale"
                        timeStr = kvp.Value
                    Case "timeoffset"
                        timeoffS = kvp.Value
                    Case "cursors"
                        cursS = kvp.Value
                    Case "ymode"
                        ' Enum.Parse throws on an unknown mode name, which is reported against the
                        ' "ymode" key.
                        grmode = [Enum].Parse(GetType(graphe), kvp.Value)
                        remode = True
                End Select
            Next
            ' Among graphs whose first channel is a frame, the first one claims extd.frametrigger.
            ' A later graph takes it over only if its own trigger is active, and the previous
            ' trigger is cleared first.
            If ch.Count > 0 Then
                checkhasframe()
                If ch(0).ext.isframe Then
                    extd.framegraph = Me
                    If extd.frametrigger Is Nothing Then
                        extd.frametrigger = tr
                    ElseIf tr.isactive() Then
                        extd.frametrigger.clear()
                        extd.frametrigger = tr
                    End If
                End If
            End If
            For Each g As baseGraphV In plots
                g._frcfg(s)
            Next
            ' With no ymode key, the mode is ranged only if there is at least one channel and
            ' every channel's source is ranged; for example two channels with one unranged give
            ' autoscale.
            If Not remode Then
                grmode = graphe.ranged
                If numch = 0 Then
                    grmode = graphe.autoscale
                End If
                For Each gc As graphCh In ch
                    If Not gc.ext.ranged Then
                        grmode = graphe.autoscale
                    End If
                Next
            End If
            tr.fromVar(False)
        Catch ex As Exception
            Throw New vpcfgex("Problem configuring graph", name, k, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Fills the trace arrays through initLoop, ignoring its result, then lets every child paint
    ''' through _PaintImgF.
    ''' </summary>
    Public Overrides Sub _PaintF(ByVal tgfx As Graphics)
        Dim o As wc
        initLoop()
        For Each o In gChild
            o._PaintImgF(tgfx)
        Next
    End Sub
    ''' <summary>
    ''' Copies the shared timescale when gettime is set, then refills the arrays. When that succeeds
    ''' it runs the stats, and autoscales if the delay has passed and the mode is not frame. Cursors
    ''' are calculated on plots(0) before the children draw.
    ''' </summary>
    Public Overrides Sub _Paint(ByVal tgfx As Graphics)
        Dim o As wc
        'needs to draw plots, annotations, positioned item 
        If gettime > 0 Then
            timescale = extd.allgraphs(gettime).timescale
        End If
        If initLoop() Then
            doStats()
            If (grmode = graphe.autoscale) AndAlso (Now() > extd.nextAutoScale) AndAlso (extd.mode <> vpMode.amFrame) Then doPrettify()
        End If
        If plots.Count > 0 Then
            plots(0).calcCursors()
        End If
        For Each o In gChild
            o._Paintimg(tgfx)
        Next
    End Sub
    ''' <summary>
    ''' Handler for "doreset"; the value is ignored and the call returns False.
    ''' </summary>
    Public Function doreset(ByVal varp As Integer, ByVal v As String) As Boolean
        extd.reset()
    End Function
    ''' <summary>
    ''' CInt throws on non-numeric text. A mode above 0 is stored as mode+2 and returns True, e.g.
    ''' mode 1 becomes 3; anything else clears cursorpos and returns False.
    ''' </summary>
    Public Function setcursormode(ByVal varp As Integer, ByVal v As String) As Boolean
        Dim i As Integer = CInt(v)
        If i > 0 Then
            cursorpos = i + 2
            Return True
        End If
        cursorpos = 0
    End Function
    ''' <summary>
    ''' Undoes the +2 offset: cursorpos 3 reports mode 1, while 0, 1 and 2 (no cursor or a cursor
    ''' position) report mode 0.
    ''' </summary>
    Public Function getcursormode(ByVal varp As Integer, ByVal md As Integer)
        Select Case cursorpos
            Case Is <= 2
                Return modeRet(md, 0)
            Case Else
                Return modeRet(md, cursorpos - 2)
        End Select
    End Function
    ''' <summary>
    ''' Val gives 0 for text that does not start with a number, which the field comment treats as
    ''' infinite persistence.
    ''' </summary>
    Public Function setpersist(ByVal varp As Integer, ByVal v As String) As Boolean
        persist = Val(v)
    End Function
    Public Function getpersist(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, persist)
    End Function
    Public Function setcompare(ByVal varp As Integer, ByVal v As String) As Boolean
        compare = Val(v)
    End Function
    Public Function getcompare(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, compare)
    End Function
    ''' <summary>
    ''' In vpmode 1 the value goes to the main form as variable 100+varp, and only while connected.
    ''' Otherwise varp must be a shown channel index, and out-of-range indices are ignored.
    ''' </summary>
    Public Function setcoupling(ByVal varp As Integer, ByVal v As String) As Boolean
        'coupling is now ac,dc,center
        Select Case extd.vpmode
            Case 1
                If extd.connected Then
                    extd.mainform.setv(100 + varp, Val(v))
                End If
            Case Else
                If varp < numch Then
                    ch(varp).ext.setDC(v)
                End If
        End Select
    End Function
    Public Function getcoupling(ByVal varp As Integer, ByVal md As Integer)
        Select Case extd.vpmode
            Case 1
                ' varp 2 reads the same "vmode1" entry as varp 1, while 0 reads "vmode0".
                Return modeRet(md, CDbl(extd.data("vmode" & If(varp = 2, 1, varp).ToString)))
            Case Else
                If varp < numch Then
                    Return modeRet(md, ch(varp).ext.acdcMode)
                Else
                    Return modeRet(md, 0)
                End If
        End Select
    End Function
    ''' <summary>
    ''' "0" clears the cursor position; any other value selects cursor varp, stored as varp+1 so it
    ''' can be told apart from 0.
    ''' </summary>
    Public Function setcursorpos(ByVal varp As Integer, ByVal v As String) As Boolean
        If v = "0" Then
            cursorpos = 0
            Return True
        End If
        cursorpos = varp + 1
    End Function
    ''' <summary>
    ''' In vpmode 1 it reports extd.data("vert"+varp); otherwise the channel's counts per division,
    ''' or 0 for an index past the shown channels.
    ''' </summary>
    Public Function getvert(ByVal varp As Integer, ByVal md As Integer)
        Select Case extd.vpmode
            Case 1
                Return modeRet(md, CDbl(extd.data("vert" & varp.ToString)))
            Case Else
                If numch > varp Then
                    Return modeRet(md, ch(varp).cntPdiv)
                Else
                    Return modeRet(md, 0)
                End If
        End Select
    End Function
    ''' <summary>
    ''' In vpmode 1 the value is stored and main-form action varp+11 runs. Otherwise the channel
    ''' scale is set, and the graph leaves autoscale for manual so doPrettify does not overwrite it,
    ''' then redraws.
    ''' </summary>
    Public Function setvert(ByVal varp As Integer, ByVal vPerDiv As String) As Boolean
        Select Case extd.vpmode
            Case 1
                extd.data("vert" & varp.ToString) = Val(vPerDiv)
                extd.mainform.dothis(varp + 11)
            Case Else
                If numch > varp Then
                    ch(varp).cntPdiv = Val(vPerDiv)
                End If
                grmode = graphe.manual
                regraph()
        End Select
    End Function
    Public Function getcursorpos(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, cursorpos = (1 + varp))
    End Function
    ''' <summary>
    ''' The value text is not used; getcolor starts from the cursor's current colour.
    ''' </summary>
    Public Function setcursorcol(ByVal varp As Integer, ByVal v As String) As Boolean
        curscol(varp) = getcolor(curscol(varp))
    End Function
    Public Function getcursor(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, curshow(varp))
    End Function
    ''' <summary>
    ''' Only "1" shows the cursor; any other text hides it.
    ''' </summary>
    Public Function setcursor(ByVal varp As Integer, ByVal v As String) As Boolean
        curshow(varp) = (v = "1")
    End Function
    Public Function getsnapplot(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, snap)
    End Function
    Public Function setsnapplot(ByVal varp As Integer, ByVal v As String) As Boolean
        snap = "1" = v
    End Function
    Public Function gettab(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, tabv)
    End Function
    Public Function settab(ByVal varp As Integer, ByVal v As String) As Boolean
        tabv = vali(v)
    End Function
    Public Function getautoscale(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, grmode = graphe.autoscale)
    End Function
    ''' <summary>
    ''' "1" selects autoscale. Any other value leaves autoscale for manual but keeps ranged as it
    ''' is, e.g. ranged with "0" stays ranged.
    ''' </summary>
    Public Function setautoscale(ByVal varp As Integer, ByVal v As String) As Boolean
        If v = "1" Then
            grmode = graphe.autoscale
            Return True
        End If
        If grmode = graphe.autoscale Then grmode = graphe.manual
        Return True
    End Function
    Public Function gettimescale(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, timescale)
    End Function
    ''' <summary>
    ''' When a frame graph exists its timescale is set instead of this one's, which may be another
    ''' graph. The frame is refreshed if this graph shows a frame channel.
    ''' </summary>
    Public Function settimescale(ByVal varp As Integer, ByVal v As String) As Boolean
        If Not (extd.framegraph Is Nothing) Then
            extd.framegraph.timescale = Val(v)
        Else
            timescale = Val(v)
        End If
        If hasframe Then extd.updateFrame()
        regraph()
    End Function
    ''' <summary>
    ''' Time offset in points: the numeric md=2 result of gettimeoffset divided by timePixel, e.g.
    ''' 1ms at 10µs per point gives 100.
    ''' </summary>
    Public Function gettimeoffsetpix(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, CDbl(gettimeoffset(varp, 2)) / timePixel)
    End Function
    ''' <summary>
    ''' Converts points back to seconds before setting, so settimeoffset does the redraw.
    ''' </summary>
    Public Function settimeoffsetpix(ByVal varp As Integer, ByVal v As String) As Boolean
        settimeoffset(varp, (Val(v) * timePixel).ToString())
    End Function
    ''' <summary>
    ''' Packs two values in one integer. The high 16 bits hold the trigger's horz value in frame
    ''' mode (0 otherwise). The low bits hold the offset scaled so 32768 is ten divisions. With
    ''' timeDiv 1ms, offset 2.5ms and horz 100 it gives toff 8192 and 100&lt;&lt;16 + 8192 =
    ''' 6561792.
    ''' </summary>
    Public Function gettrigtimeoffsetpix(ByVal varp As Integer, ByVal md As Integer)
        Dim offset As Integer
        Dim toff As Integer = CInt(CDbl(gettimeoffset(varp, 2)) / timeDiv * 32768.0 / 10.0)
        Dim trv As Integer = If(extd.mode = vpMode.amFrame, tr.horz, 0)
        offset = (trv << 16) + toff
        Return modeRet(md, offset)
    End Function
    ''' <summary>
    ''' Unpacks the value built by gettrigtimeoffsetpix. 6561792 gives trv 100 and toff 8192, which
    ''' at 1ms per division sets an offset of 2.5ms; the low field covers 0..65535, up to two
    ''' screens.
    ''' </summary>
    Public Function settrigtimeoffsetpix(ByVal varp As Integer, ByVal v As String) As Boolean
        'trigger relative
        Dim vv As Integer = vali(v)
        Dim trv As Integer
        Dim toff As Integer
        trv = vv >> 16
        toff = vv And 65535
        tr.horz = trv
        Dim pixo = toff * timeDiv / 32768.0 * 10.0
        settimeoffset(varp, pixo.ToString())
    End Function
    Public Function gettimeoffset(ByVal varp As Integer, ByVal md As Integer)
        Return modeRet(md, timeoffset)
    End Function
    ''' <summary>
    ''' Val parses the text (0 when not numeric) and the graph is queued for redraw.
    ''' </summary>
    Public Function settimeoffset(ByVal varp As Integer, ByVal v As String) As Boolean
        timeoffset = (Val(v))
        regraph()
    End Function
    ''' <summary>
    ''' Engineering-notation text such as "2.5ms"; the setter does not queue a redraw.
    ''' </summary>
    Public Property timeoffS() As String
        Get
            Return extd.sciString(timeoffset, "{0:G3}{1}s", 3)
        End Get
        Set(ByVal value As String)
            timeoffset = extd.unsci(value)
        End Set
    End Property
    ''' <summary>
    ''' In frame mode the offset is held in timeoffper and rounded by CInt. With timeDiv 1ms,
    ''' setting 1.00001ms stores 3277, which reads back as about 1.00006ms. In other modes timeOff2
    ''' keeps the exact value.
    ''' </summary>
    Public Property timeoff() As Double
        Get
            If extd.mode <> vpMode.amFrame Then Return timeOff2
            Return timeoffper * timeDiv / 32768.0 * 10.0
        End Get
        Set(ByVal value As Double)
            If extd.mode = vpMode.amFrame Then
                timeoffper = CInt(value / timeDiv * 32768.0 / 10.0) 'percentage of graph
            Else
                timeOff2 = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Setting recomputes Coffset from the value read back through timeoff, so frame-mode rounding
    ''' carries into the cycle offset.
    ''' </summary>
    Public Property timeoffset() As Double
        Get
            Return timeoff
        End Get
        Set(ByVal value As Double)
            timeoff = value
            Coffset = CLng(timeoff / extd.timeSample * extd.cconv)
        End Set
    End Property
    ''' <summary>
    ''' Parses with extd.unsci and rejects a result of zero, leaving timescale already set to 0 when
    ''' it throws.
    ''' </summary>
    Public Property timeStr() As String
        Get
            Return extd.sciString(timescale, "{0:G3}{1}s", 3)
        End Get
        Set(ByVal sv As String)
            timescale = extd.unsci(sv)
            If timescale = 0 Then
                Throw New Exception("Bad timescale: " & sv)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Setting replaces a negative value with 1 and then derives timeScreen (ten divisions),
    ''' timePixel and numScreens from it. It also derives cpacketsperpixel, timeDivStr and, outside
    ''' frame mode, Coffset. With 1ms per division and numpts 400, timePixel is 25µs.
    ''' </summary>
    Public Property timescale() As Double
        Get
            Return timeDiv
        End Get
        Set(ByVal nval As Double)
            If nval < 0 Then nval = 1
            timeDiv = nval
            timeScreen = 10 * nval
            timePixel = timeScreen / CDbl(numpts)
            If Not (mygraph Is Nothing) Then
                If mygraph.timeScreen <> 0 Then
                    numScreens = extd.timeFrame / mygraph.timeScreen
                End If
            End If
            Try
                ' Conversion errors are swallowed, leaving cpacketsperpixel at its previous value.
                cpacketsperpixel = CLng(Max(timePixel * extd.cconv / extd.timeSample, 1.0)) 'pre-run this for speed
            Catch ex As Exception
            End Try
            timeDivStr = extd.sciString(nval, "{0:G3}{1}s", 3)
            If extd.mode <> vpMode.amFrame Then
                timeoffset = timeoff
            End If
            ' The trigger state and hasframe are sampled here, so timefromleft only updates when
            ' the timescale is set again.
            timefromleft = tr.isactive() Or hasframe
        End Set
    End Property
    ''' <summary>
    ''' Refreshes the stats, multiplies channel c's per-division value by scale, snaps it with
    ''' niceScale (at least 1) and centres the trace on its average.
    ''' </summary>
    Public Sub changeTraceScale(ByVal c As Integer, ByVal scale As Double)
        Dim i As Integer
        Try
            doStats()
            With ch(c)
                .cntPdiv = Max(1, extd.niceScale((.cntPdiv * scale), i))
                .cntmid = .avg
            End With
        Catch ex As Exception
            Throw New wdgtex("Change scale", Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Swaps channel row with newRow, wrapping newRow past either end; with three channels, move(2,
    ''' 3) swaps 2 with 0.
    ''' </summary>
    Public Sub move(ByVal row As Integer, ByVal newRow As Integer) ' move one position to the right
        If newRow < 0 Then
            newRow = ch.Count - 1
        End If
        If newRow >= ch.Count Then
            newRow = 0
        End If
        Dim ctmp As graphCh = ch(row)
        ch(row) = ch(newRow)
        ch(newRow) = ctmp
    End Sub
    Public Sub doPrettify()
        'If we have an offset then the range must cover 0 (that is 0 must be on the graph)... that
        'offset may itself be lerped... from one end or the other... to prevent jitter from
        'getting beat against boundaries I use a moving average (boundary a couple pixels either way) 
        Dim cnt, i, chcount As Integer
        Dim ma, mi, av As Double
        Dim g As graphCh
        Try
            ' chcount adds 2 for each channel not in CENTER coupling, and each channel's range is
            ' multiplied by it. More traces therefore get smaller spans, e.g. two such channels
            ' scale each range by 4.
            For Each g In ch
                If g.ext.acdcMode <> AUTODC.CENTER Then
                    chcount += 2
                End If
            Next
            For Each gch As graphCh In ch
                With gch
                    mi = .min
                    ma = .max
                    av = .avg
                    ' Forces the span to include zero: an all-negative trace gets max 0, and an
                    ' all-positive one gets min 0.
                    If ma < 0 Then
                        ma = 0
                        av = mi / 2
                    End If
                    If mi > 0 Then
                        mi = 0
                        av = ma / 2
                    End If
                    ' Exponential smoothing with weight 0.2 on the new value. One channel with
                    ' span 2 and lrng 0 moves lrng to 0.8 after one pass, heading toward 4, so the
                    ' scale settles over several passes instead of jumping.
                    .lavg = (.lavg * 0.8) + (.avg * 0.2)
                    .lrng = (.lrng * 0.8) + (0.2 * ((ma - mi) * chcount))
                    Try
                        ' The smoothed span is snapped by niceScale and divided across ten
                        ' divisions.
                        .cntPdiv = extd.niceScale(.lrng, i) / 10
                        .cntmid = .lavg
                    Catch ex As Exception
                        Throw New wdgtex("Prettify", Me, ex)
                    End Try
                    cnt += 1
                End With
            Next
        Catch
        End Try
        extd.nextAutoScale = Now().AddSeconds(extd.autoscaledelay)
    End Sub
    ''' <summary>
    ''' Counts whole cycles from xd to xl with hysteresis: the state turns high above top and low
    ''' below bot. With startbot it counts falling crossings, otherwise rising ones, so the first
    ''' crossing found is the half-cycle back to the start state. cnt is the span from the start to
    ''' the last counted crossing, with sum and sum2 holding values and squares over it. xd is left
    ''' at xl, so the caller's scan ends.
    ''' </summary>
    Public Function getcycles(ByVal startbot As Boolean, ByRef xd As Integer, ByVal top As Double, ByVal bot As Double, ByVal chn As graphCh, ByRef sum As Double, ByRef sum2 As Double, ByRef cnt As Integer, ByRef cyc As Integer) As Boolean
        Dim sp As Integer = xd
        Dim devstate As Boolean = Not startbot
        Dim sumsq, sum3, v As Double
        sum = 0
        sum3 = 0
        cyc = 0
        While xd < xl
            v = chn.forx(xd + leftx)
            sum3 += v
            sumsq += v ^ 2
            If devstate Then
                'semi-hysteresis
                If v < bot Then
                    devstate = False
                    If startbot Then
                        cnt = xd - sp
                        sum += sum3
                        sum2 += sumsq
                        ' Example: a square wave of 0 and 10, top 9, bot 1, starting low at xd 0,
                        ' rising at 5 and falling at 10, gives cnt 10 and cyc 1 at the falling
                        ' edge.
                        cyc += 1
                        sum3 = 0
                        sumsq = 0
                    End If
                End If
            ElseIf v > top Then
                devstate = True
                If Not startbot Then
                    cnt = xd - sp
                    sum += sum3
                    sum2 += sumsq
                    cyc += 1
                    sum3 = 0
                    sumsq = 0
                End If
            End If
            xd += 1
        End While
    End Function

    ''' <summary>
    ''' For each channel it scans forx from leftx over xl points and finds min and max. It places
    ''' thresholds at 10% and 90% of that range and hands the first sample outside the band to
    ''' getcycles. The first two channels fill meas with max, min, peak-to-peak, cycle mean, period,
    ''' frequency and RMS. It also sets extd.clipped.
    ''' </summary>
    Public Sub doStats()
        Dim netavg, v As Double
        Dim mest, cnt, cyc, c, clipped, i As Integer
        Try
            For c = 0 To ch.Count - 1
                Dim gch As graphCh = ch(c)
                Dim avg, sum1 As Double
                avg = 0
                sum1 = 0
                cnt = 0
                cyc = 0
                ' With fewer than two points min, max and average are zeroed.
                If xl < 2 Then
                    gch.min = 0
                    gch.max = 0
                    gch.avg = 0

                Else
                    'avoid overshoot for min/max
                    'first get a good idea we are in bounds
                    Dim ma, mi, fa As Double
                    ma = Double.MaxValue
                    mi = -Double.MaxValue
                    ' The extreme seeds above are replaced by the first point before the scan.
                    ma = gch.forx(0 + leftx)
                    mi = ma
                    fa = ma
                    For i = 0 To xl - 1
                        v = gch.forx(i + leftx)
                        ma = Max(ma, v)
                        mi = Min(mi, v)
                    Next
                    gch.min = mi
                    gch.max = ma
                    ' Thresholds sit at 10% and 90% of the range; for min 0 and max 10 they are 1
                    ' and 9.
                    ma = mi + (ma - mi) * 0.9 'ampl
                    mi = gch.min + (gch.max - gch.min) * 0.1 'ampl
                    i = 0
                    ' Skips the leading samples below the low threshold, then those above the high
                    ' one, so counting begins partway through a swing.
                    While gch.forx(i + leftx) < mi
                        If i >= xl - 1 Then Exit While
                        i += 1
                    End While
                    While gch.forx(i + leftx) > ma
                        If i >= xl - 1 Then Exit While
                        i += 1
                    End While
                    While i < xl - 1
                        v = gch.forx(i + leftx)
                        If v < mi Then
                            getcycles(True, i, ma, mi, ch(c), sum1, avg, cnt, cyc)
                        ElseIf v > ma Then
                            getcycles(False, i, ma, mi, ch(c), sum1, avg, cnt, cyc)
                        End If
                        i += 1
                    End While
                End If
                Dim chap As extch = gch.ext
                ' mest advances by 7 per channel, so only channels 0 and 1 write into the 14 meas
                ' entries.
                If (mest <= 7) Then
                    If gch.ext.acdcMode = AUTODC.CENTER Then
                        mygraph.meas(mest + 0) = ""
                        mygraph.meas(mest + 1) = ""
                        mygraph.meas(mest + 2) = ""
                        mygraph.meas(mest + 3) = ""
                        mygraph.meas(mest + 4) = ""
                        mygraph.meas(mest + 5) = ""
                        mygraph.meas(mest + 6) = ""
                    Else
                        ' In frame mode, a non-DAC trace whose max or min equals its source limits
                        ' flags clipping as 100.
                        If (extd.mode = vpMode.amFrame) AndAlso (gch.ext.name <> "DAC") AndAlso ((gch.max = gch.ext.vmax) Or (gch.min = gch.ext.vmin)) Then clipped = 100
                        mygraph.meas(mest + 0) = chap.tostrn(gch.max)
                        mygraph.meas(mest + 1) = chap.tostrn(gch.min)
                        mygraph.meas(mest + 2) = chap.tostrn(gch.max - gch.min)
                        If cnt <> 0 Then
                            ' Period is the counted span in seconds per cycle. 200 points at 25µs
                            ' over 4 cycles gives 1.25ms and 800Hz; the mean and RMS use the sums
                            ' over those same cnt points.
                            netavg = 1.0 * timePixel * cnt / cyc
                            mygraph.meas(mest + 3) = chap.tostrn(sum1 / cnt)
                            mygraph.meas(mest + 4) = extd.sciString(netavg, "{0:G3}{1}s", 3)
                            mygraph.meas(mest + 5) = extd.sciString(1 / netavg, "{0:G3}{1}Hz", 3)
                            ' avg was passed as getcycles' sum2, so it holds the sum of squares
                            ' and this is the RMS.
                            mygraph.meas(mest + 6) = chap.tostrn(Sqrt(avg / cnt))
                        Else
                            mygraph.meas(mest + 3) = "-"
                            mygraph.meas(mest + 4) = "-"
                            mygraph.meas(mest + 5) = "-"
                            mygraph.meas(mest + 6) = "-"
                        End If
                    End If
                    mest += 7
                End If
            Next
            extd.clipped = clipped
        Catch ex As Exception
            Throw New wdgtex("Do Stats", Me, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False when nothing can be drawn (no channels, no plots, or the stream has no packet
    ''' layout yet); otherwise it fills the arrays and returns True. Assigning timescale to itself
    ''' reruns its setter so the derived values follow the current extd rates.
    ''' </summary>
    Public Function initLoop() As Boolean
        Dim maxcycles As Double
        Dim ts As TimeSpan
        If numch = 0 Then Return False
        If plots.Count = 0 Then Return False
        timescale = timescale
        ' Outside frame mode a single shot keeps the arrays filled last time, which stay on
        ' screen.
        If (extd.mode <> vpMode.amFrame) AndAlso (extd.singleshot) Then
            Return True 'dont redraw!
        End If
        Dim snag As Long
        Try
            ' One plotted point per two grid pixels.
            If plots(0).grid.Width \ 2 <> numpts Then
                numpts = plots(0).grid.Width \ 2
            End If

            ' Grows every forx array so indices up to maxp fit.
            For Each gch As graphCh In mygraph.ch
                If UBound(gch.forx) < maxp Then
                    ReDim gch.forx(maxp)
                End If
            Next

            If (ch.Count > 0) AndAlso (ch(0).ext.isframe) Then
                'displaying a frame
                Dim sc, fidx As Double
                ' sc is frame samples per point for the shown time. 4000 samples over 400 points
                ' is 10, halved to 5 when the screen shows half the frame.
                sc = extd.framesamples / CDbl(numpts + 1)
                sc *= timeScreen / extd.timeFrame
                fidx = tr.getFrameTrigger(ch(tr.source), sc)
                If extd.timeFrame = 0 Then
                    leftx = 0
                    xl = 0
                    rightx = 0
                    Return True
                End If
                Try
                    ' A positive offset gives a negative leftx, which instead starts reading later
                    ' in the frame. At numpts 400, an offset of a quarter screen gives leftx -100
                    ' and fidx advances by 100*sc.
                    leftx = CInt(-timeoffset / timeScreen * numpts)
                    If leftx < 0 Then  'bug 0 index = screen start
                        fidx = fidx - leftx * sc
                        leftx = 0
                    End If
                    ' An offset that pushes the start past the right edge leaves nothing to draw.
                    If leftx >= numpts Then
                        leftx = 0
                        xl = 0
                        rightx = 0
                        Return True
                    End If
                    ' rightx stops where the frame's samples run out.
                    rightx = Min(numpts, CInt((extd.framesamples - fidx) / sc))
                    ' A start before the frame's first sample leaves those leading points unfilled
                    ' by moving leftx right.
                    If fidx < 0 Then
                        leftx = leftx - CInt(fidx / sc)
                        fidx = 0
                    End If
                    If rightx <= leftx Then
                        rightx = leftx
                        xl = 0
                        Return True
                    End If
                    xl = rightx - leftx
                Catch ex As Exception
                    rightx = 0
                    leftx = 0
                    xl = 0
                    Return True
                End Try
                For Each g As graphCh In ch
                    fillArrayFrame(g, sc, fidx)
                Next
                Return True
            Else

                ' Milliseconds since the last stream redraw, plus one.
                ts = Now() - extd.grlastgraphed
                maxcycles = ts.TotalMilliseconds + 1
                Dim snap As Long
                If (extd.intspacket = 0) Or (cpacketsperpixel = 0) Then ' when connected disconnected dont try to display
                    Return False 'next widget
                End If
                snap = 0
                extd.grlastgraphed = Now()
                ' When the elapsed time exceeds a screen's width, or input comes from a file, the
                ' display jumps straight to the input position. Otherwise it advances by whole
                ' points to scroll smoothly.
                If timeScreen * 1000.0 < maxcycles OrElse extd.infile Then 'go from input idx
                    extd.nowcidx = CLng(extd.nowintidx / extd.intspacket * extd.cconv)
                Else
                    ' snag is the packet gap between input and display positions. A gap over half
                    ' the buffer is taken as wrap-around and measured with the buffer length
                    ' added.
                    snag = CLng(extd.nowintidx / extd.intspacket - (extd.nowcidx / extd.cconv))
                    If Abs(snag) > extd.maxalignedbidx / extd.intspacket / 2 Then
                        snag = CLng((extd.nowintidx + extd.maxalignedbidx) / extd.intspacket - (extd.nowcidx / extd.cconv))
                    End If
                    If snag <> 0 Then
                        ' snap is the gap in points minus one. A gap of 10 packets with cconv 4
                        ' and 8 cycles per point advances 4 points, 32 cycles, wrapping at
                        ' cpacketmax.
                        snap = CLng((snag * extd.cconv) / cpacketsperpixel - 1)
                    End If
                    If snap > 0 Then
                        extd.nowcidx += (snap * cpacketsperpixel)
                    End If
                    If extd.nowcidx > (extd.cpacketmax) Then
                        extd.nowcidx -= extd.cpacketmax
                    End If
                End If
                leftx = 0

                ' leftcidx is numpts points back from the display position, shifted by the time
                ' offset; with a trigger active, getValTrigger is consulted and Coffset is added
                ' again.
                If tr.isactive() Then
                    leftcidx = extd.nowcidx + Coffset - (numpts * cpacketsperpixel)
                    tr.getValTrigger(leftcidx, cpacketsperpixel, numpts)
                    leftcidx += Coffset
                Else
                    leftcidx = extd.nowcidx + Coffset - (numpts * cpacketsperpixel)
                End If

                ' For a start before cycle 0 in a wrapped buffer the position wraps to the end. If
                ' still negative, the buffer is shorter than a screen and drawing starts partway
                ' across.
                If (leftcidx < 0) Then
                    If extd.wrapped Then
                        leftcidx += extd.cpacketmax
                        If leftcidx < 0 Then
                            leftx = numpts - (extd.cpacketmax \ cpacketsperpixel)
                            leftcidx += (leftx + 1) * cpacketsperpixel 'should be positive
                        End If
                    Else
                        ' Unwrapped: the missing time becomes blank leading points. leftcidx -80
                        ' with 8 cycles per point gives leftx 10 and moves leftcidx to 8.
                        leftx = CInt(Min((-leftcidx) \ cpacketsperpixel, numpts))
                        leftcidx += (leftx + 1) * cpacketsperpixel
                        If leftcidx < 0 Then leftcidx = 0
                    End If
                End If

                If extd.wrapped Then
                    rightx = numpts
                Else
                    ' Unwrapped data stops at the display position, so rightx covers only the
                    ' points that exist.
                    rightx = Min(leftx + CInt((extd.nowcidx - leftcidx) \ cpacketsperpixel), numpts)
                End If
                For Each gch As graphCh In ch
                    fillArrayStream(gch, leftcidx)
                Next
                xl = rightx - leftx
                ' xl is kept at least 1.
                If xl <= 0 Then xl = 1
            End If

        Catch ex As Exception
            Throw New wdgtex("Init graph", Me, ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Shifts the offset by px times half a point's time, matching numpts being half the grid
    ''' width. In frame mode it clamps between 0 and one full screen.
    ''' </summary>
    Public Sub moveScroll(ByVal px As Integer)
        If px = 0 Then Exit Sub
        timeoffset = timeoffset - px * timePixel / 2
        If extd.mode = vpMode.amFrame Then
            If timeoffset < 0 Then timeoffset = 0
            If timeoffset > (timeDiv * 10) Then timeoffset = timeDiv * 10
        End If
    End Sub

    ''' <summary>
    ''' Fills vs(0..nn), nn+1 values. Frame channels step through the frame in nn equal strides and
    ''' return twice timeFrame. Decode and data channels read back nn points from nowcidx (clamped
    ''' at 0) and return twice nn*timePixel. Other types get idx in every slot and return 1.0.
    ''' </summary>
    Public Function getSamples(ByVal ch As extch, ByVal vs() As Double, ByVal nn As Integer) As Double
        Dim vscalefactor As Double = 1.0 'for xyscope
        Dim fa, avg As Double
        Dim savg, sdivnn As Double
        Dim samples As Long
        Dim idx As Integer
        Dim kk As Integer
        fa = 0
        savg = 0
        sdivnn = extd.framesamples / nn
        With ch
            If .type = extch.typeE.frame Then
                For kk = 0 To nn
                    vs(kk) = .div(extd.qsdata(Floor(fa)))
                    fa += sdivnn
                Next
                Return extd.timeFrame * 2
            ElseIf ch.isframe Then
                For kk = 0 To nn
                    idx = extd.qsdata(Floor(fa))
                    vs(kk) = ch.div(ch.decode(idx))
                    fa += sdivnn
                Next
                Return extd.timeFrame * 2
            ElseIf ch.type = extch.typeE.decode Then

                samples = Max(0, extd.nowcidx - (nn * cpacketsperpixel))

                For kk = 0 To nn
                    ' The stream index is packet number times values per packet plus the channel
                    ' offset; samples 100, cconv 4, intspacket 6 and boffset 2 read vals(152).
                    idx = extd.vals(CInt(samples \ extd.cconv) * extd.intspacket + .decCh.boffset)
                    vs(kk) = ch.div(ch.decode(idx))
                    samples += cpacketsperpixel
                    If samples > extd.cpacketmax Then samples = samples - extd.cpacketmax
                Next
                Return nn * timePixel * 2
            ElseIf ch.type = extch.typeE.data Then
                'digital - just use sampleing
                samples = Max(0, extd.nowcidx - (nn * cpacketsperpixel))

                For kk = 0 To nn
                    vs(kk) = .div(extd.vals(CInt(samples \ extd.cconv) * extd.intspacket + .boffset))
                    samples += cpacketsperpixel
                    If samples > extd.cpacketmax Then samples = samples - extd.cpacketmax
                Next
                Return nn * timePixel * 2
            Else
                avg = 0 'rely on stream devices for performance
                savg = 0
                For kk = 0 To nn
                    vs(kk) = idx
                Next
            End If
        End With
        Return vscalefactor
    End Function
    ''' <summary>
    ''' Fills forx(leftx..rightx) from the captured frame, starting at sample fidx and stepping skip
    ''' samples per point. Raw frame channels take the sample at the index below; other frame
    ''' channels interpolate; everything else repeats its current value.
    ''' </summary>
    Public Sub fillArrayFrame(ByVal ch As graphCh, ByVal skip As Double, ByVal fidx As Double)
        Dim startfidx As Double = fidx
        Dim val, iidx, ifidx, midval As Double
        Try
            With ch
                If .ext.type = extch.typeE.frame Then
                    For i As Integer = leftx To rightx
                        If fidx > extd.framesamples Then
                            Exit For
                        End If
                        .forx(i) = .ext.div(extd.qsdata(CInt(Floor(fidx))))
                        fidx += skip
                    Next
                ElseIf ch.ext.isframe Then
                    For i As Integer = leftx To rightx
                        ' Stops one sample early so iidx+1 stays inside the frame.
                        If fidx + 1 > extd.framesamples Then
                            Exit For
                        End If
                        iidx = CInt(Floor(fidx))
                        ifidx = fidx - iidx
                        ' Linear interpolation: at fidx 10.25 the value is 0.75 of sample 10 plus
                        ' 0.25 of sample 11.
                        val = ch.ext.decode(extd.qsdata(iidx)) * (1 - ifidx) + ifidx * ch.ext.decode(extd.qsdata(iidx + 1))
                        .forx(i) = ch.ext.div(val) 'qsd=int-encoded value
                        fidx += skip
                    Next
                    ' For coupling "first" the value at the middle point is read once and
                    ' subtracted from every filled point, so the trace centres on that point.
                    If .ext.acdcMode = extch.couplinge.first Then
                        midval = .forx((leftx + rightx) \ 2)
                        fidx = startfidx
                        For i As Integer = leftx To rightx
                            If fidx > extd.framesamples Then
                                Exit For
                            End If
                            .forx(i) = .forx(i) - midval
                            fidx += skip
                        Next
                    End If
                Else
                    val = extd.getVal(.ext)
                    For i As Integer = leftx To rightx
                        .forx(i) = val
                    Next
                End If
            End With
        Catch ex As Exception
            Throw New wdgtex("Problem filling array", Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills forx(leftx..rightx) from the stream starting at cycle lidx. Each point reads one value
    ''' and advances cpacketsperpixel cycles, wrapping at cpacketmax; control channels repeat their
    ''' current value, and types not listed leave forx unchanged.
    ''' </summary>
    Public Sub fillArrayStream(ByVal ch As graphCh, ByVal lidx As Long)
        Dim val As Double
        Dim i As Integer ' point were at in graph
        'direct from data stream
        Try
            With ch
                Select Case (.ext.type)
                    Case extch.typeE.data, extch.typeE.frame
                        ' A base of -2 passes each raw value through extd.fromfloat before
                        ' scaling.
                        If .ext.base = -2 Then
                            For i = leftx To rightx
                                .forx(i) = .ext.div(extd.fromfloat(extd.vals(CInt(lidx \ extd.cconv) * extd.intspacket + .ext.boffset)))
                                lidx += cpacketsperpixel
                                If lidx > extd.cpacketmax Then
                                    lidx -= extd.cpacketmax
                                End If
                            Next
                        Else
                            For i = leftx To rightx
                                .forx(i) = .ext.div(extd.vals(CInt(lidx \ extd.cconv) * extd.intspacket + .ext.boffset))
                                lidx += cpacketsperpixel
                                If lidx > extd.cpacketmax Then
                                    lidx -= extd.cpacketmax
                                End If
                            Next
                        End If
                    Case extch.typeE.control
                        val = extd.getVal(.ext)
                        For i = leftx To rightx
                            .forx(i) = val
                        Next

                    Case extch.typeE.decode
                        For i = leftx To rightx
                            ' Decode channels read the raw word at their decode source's offset,
                            ' then decode and scale it.
                            val = extd.vals(CInt(lidx \ extd.cconv) * extd.intspacket + .ext.decCh.boffset)
                            .forx(i) = .ext.div(.ext.decode(CInt(val)))
                            lidx += cpacketsperpixel
                            If lidx > extd.cpacketmax Then
                                lidx -= extd.cpacketmax
                            End If
                        Next
                End Select

            End With
        Catch ex As Exception
            Throw New wdgtex("Problem filling array2", Me, ex)
        End Try

    End Sub
End Class
