' Draws a graph widget with a time axis, per-channel value axes, two pairs of measurement cursors
' and a drag-to-zoom rectangle, and turns mouse moves, clicks and drags into cursor and zoom
' edits. Every channel maps a value to a screen row as vscroffset(n) - value * vscrscale(n), and
' updatescr refreshes these arrays from the channel settings before each grid paint. The grid
' rectangle is shared state: _updateRect resets it to scrR, drawTimeX shrinks its height to leave
' room for labels, and drawChY sets its left edge and width. Cursor positions are kept as
' fractions of grid, so they follow any resize.
Imports System.Drawing.Imaging
Imports System.Math
Imports System.Drawing.Drawing2D
Imports fentanor.globals

Public Class baseGraphV : Inherits wc

    ''' <summary>
    ''' logx and realtime are set by the host through setLog/setrealtime and by _frcfg; realtime
    ''' switches the time-axis label to wall-clock time in drawTimeX.
    ''' </summary>
    Public logx, realtime As Boolean
    Public pts(1) As Drawing.Point
    ''' <summary>
    ''' Per-channel screen mapping: row = vscroffset(n) - value * vscrscale(n), with scale in pixels
    ''' per count. Both arrays hold 21 entries, so channel indexes 0 to 20 are valid.
    ''' </summary>
    Public vscroffset(20), vscrscale(20) As Double
    ''' <summary>
    ''' Picks how drawSeries steps from one gridline value to the next: by a fixed amount, by a
    ''' fixed factor, or along a 1-2-5 sequence.
    ''' </summary>
    Public Enum seriesMode
        linear
        exponential
        onetwofive
    End Enum
    Public cursx(2), cursy(2) As Integer
    ''' <summary>
    ''' Plot area in pixels. It starts as scrR in _updateRect, and each paint then trims it for tick
    ''' labels.
    ''' </summary>
    Public grid As Rectangle

    ''' <summary>
    ''' Hook that subclasses override to draw the traces. _PaintImgF calls it before the cursors are
    ''' drawn.
    ''' </summary>
    Public Overridable Sub drawGraph(ByVal gfx As Graphics)
    End Sub


#Region "Host-device communication"
    ''' <summary>
    ''' Returns logx in the form modeRet picks for md; varp is not read.
    ''' </summary>
    Public Function getLog(ByVal varp As Integer, ByVal md As Integer) As Object
        Return modeRet(md, logx)
    End Function

    ''' <summary>
    ''' logx becomes true only for the exact string "1". Any other value clears it.
    ''' </summary>
    Public Function setLog(ByVal varp As Integer, ByVal v As String) As Boolean
        logx = v = "1"
    End Function

    Public Function getrealtime(ByVal varp As Integer, ByVal md As Integer) As Object
        Return modeRet(md, realtime)
    End Function

    Public Function setrealtime(ByVal varp As Integer, ByVal v As String) As Boolean
        realtime = v = "1"
    End Function

    ''' <summary>
    ''' Makes sure a config entry exists for name, then writes only the settings that differ from
    ''' their defaults. The return value lists every key _frcfg understands, with its type,
    ''' including font and timescale, which are not written here.
    ''' </summary>
    Public Overrides Function _tocfg(ByVal name As String) As String
        If extd.cfg.ContainsKey(name) = False Then
            extd(name) = ""
        End If
        With extd.cfg(name)
            If logx Then .Item("logx") = "true"
            If realtime Then .Item("realtime") = "true"
            If bgndfn <> "white" Then .Item("bgnd") = bgndfn
        End With
        Return "logx=bool,realtime=bool,bgnd=color,font=font,timescale"
    End Function

    ''' <summary>
    ''' The base class applies its own keys first, and unknown keys are ignored. Boolean keys are
    ''' true only for the exact lowercase string "true". A new background calls dopics, and
    ''' timescale is applied only when a graph is attached.
    ''' </summary>
    Public Overrides Sub _frcfg(ByVal s As Dictionary(Of String, String))
        MyBase._frcfg(s)
        If s Is Nothing Then Return
        For Each kv As KeyValuePair(Of String, String) In s
            Select Case kv.Key
                Case "logx"
                    logx = (kv.Value = "true")
                Case "realtime"
                    realtime = kv.Value = "true"
                Case "bgnd"
                    bgndfn = kv.Value
                    dopics()
                Case "font"
                    fontP = str2font(kv.Value)
                Case "timescale"
                    If mygraph IsNot Nothing Then
                        mygraph.timescale = extd.str2val(kv.Value)
                    End If
            End Select

        Next
    End Sub


#End Region


    ''' <summary>
    ''' Registers the realtime and logx host functions. Channel scales 0 to 19 start at 1, so the
    ''' value/screen conversions do not divide by zero before updatescr first runs; the offsets
    ''' start at 0.
    ''' </summary>
    Public Sub New(Optional ByVal _type As String = "graph", Optional ByVal _group As String = "Graph", Optional ByVal _myact As String = "Click, drag and move cursor to manipulate graph", Optional ByVal _fertile As Boolean = True, Optional ByVal newAct As Boolean = True)
        MyBase.New(_type, _group, _myact, _fertile, newAct)
        addFunc("realtime", "enable/disable realtime x axis", New doGet(AddressOf getrealtime), New doSet(AddressOf setrealtime))
        addFunc("logx", "enable/disable logarithmic x axis", New doGet(AddressOf getLog), New doSet(AddressOf setLog))
        For chn As Integer = 0 To 19
            vscrscale(chn) = 1
        Next

    End Sub

    ''' <summary>
    ''' Traces come first so the cursors lie on top. Cursors are drawn only by the graph's first
    ''' plot, so a graph with several plots shows them once.
    ''' </summary>
    Public Overrides Sub _PaintImgF(ByVal g As Graphics)
        Dim clip0 As RectangleF = g.ClipBounds
        drawGraph(g)
        If mygraph.plots(0) Is Me Then drawCursors(g)

    End Sub

    ''' <summary>
    ''' Scales are refreshed before the grid is drawn, because the axis drawing reads vscroffset and
    ''' vscrscale. Grid drawing is clipped to scrR and the old clip is restored before the base
    ''' paint.
    ''' </summary>
    Public Overrides Sub _Paint(ByVal g As Graphics)
        Dim clip0 As RectangleF = g.ClipBounds
        updatescr()

        g.SetClip(Me.scrR)
        _doGrid(g)
        g.SetClip(clip0)

        MyBase._Paint(g)
    End Sub

    ''' <summary>
    ''' Resets grid to the full widget area. maxp grows to at least half the width because the time
    ''' axis spends 2 pixels per point; an 800 px wide widget gets maxp of at least 400.
    ''' </summary>
    Public Overrides Function _updateRect(ByVal clip As Rectangle, Optional ByVal recurse As Boolean = True) As Boolean
        grid = scrR
        mygraph.maxp = Math.Max(scrR.Width \ 2, mygraph.maxp)
        MyBase._updateRect(clip, recurse)
    End Function

    Public Sub updatescr()
        ' A zero-height grid would give every channel a scale of 0, and the later value/screen
        ' conversions divide by that scale.
        If grid.Height = 0 Then
            Throw New vpex("Height must be non-zero", Nothing)
        End If
        Dim minv, maxv As Double
        Dim chn As Integer
        Dim divs As Double
        Dim nvis, firstmid As Integer
        Dim gridoff As Double
        Dim visidx As Integer
        Dim frac As Double
        With mygraph
            If .grmode = graphV.graphe.ranged Then
                For Each trace As graphCh In mygraph.ch
                    ' Auto range: ten divisions span minv to maxv, and the offset puts minv on the
                    ' bottom row. With a 400 px grid, minv 0 and maxv 100, cntPdiv is 10 and the
                    ' scale is 4 px per count. A limit that is NaN is taken as 0 for minv and 100
                    ' for maxv.
                    maxv = If(Double.IsNaN(trace.ext.maxv), 100, trace.ext.maxv)
                    minv = If(Double.IsNaN(trace.ext.minv), 0, trace.ext.minv)
                    trace.cntPdiv = (maxv - minv) / 10
                    ' Happens when minv equals maxv, for example both 5. The scale on the next
                    ' line would otherwise divide by zero.
                    If trace.cntPdiv = 0 Then
                        Throw New vpex("Count/Div must be non-zero", Nothing)
                    End If
                    vscrscale(chn) = grid.Height / trace.cntPdiv / 10
                    vscroffset(chn) = grid.Bottom + minv * vscrscale(chn)
                    chn += 1
                Next
            Else
                ' Counts the channels whose coupling is not off, so the midlines below can be
                ' spread evenly over the height.
                For f As Integer = 0 To .numch - 1
                    If .ch(f).ext.acdcMode <> extch.couplinge.off Then
                        nvis += 1
                    End If
                Next
                For Each trace As graphCh In mygraph.ch
                    If trace.cntPdiv = 0 Then
                        Throw New vpex("Count/Fullscreen must be non-zero", Nothing)
                    End If
                    vscrscale(chn) = grid.Height / trace.cntPdiv / 10
                    If .grmode = graphV.graphe.ranged Then
                        trace.midy = (grid.Top + grid.Bottom) \ 2
                    Else
                        ' Visible channel k gets its midline (k+1)/(nvis+1) of the way down. With
                        ' a 400 px grid and 3 visible channels, the midlines sit 100, 200 and 300
                        ' px below the top. A hidden channel shares the index of the next visible
                        ' one.
                        trace.midy = grid.Y + CInt(grid.Height * (1 + visidx) / Math.Max(1, nvis + 1))
                    End If
                    ' Later channels snap their offset to the gridlines of channel 0. divs is the
                    ' whole number of divisions in cntmid, frac is the fractional division taken
                    ' from channel 0, and gridoff is the whole divisions between the two midlines.
                    ' Trace with 40 px divisions, firstmid 100, frac 0.5, midy 200 and cntmid 3 at
                    ' 1 count/div: gridoff 2, divs 3, offset 100 + 5.5 * 40 = 320.
                    If chn > 0 Then
                        divs = Math.Floor(trace.cntmid / trace.cntPdiv)
                        gridoff = Math.Floor((trace.midy - firstmid) / (grid.Height / 10))
                        vscroffset(chn) = firstmid + (divs + frac + gridoff) * grid.Height / 10
                    Else
                        firstmid = trace.midy
                        ' Keeps only the fractional part of channel 0's midline in divisions. Fix
                        ' truncates toward zero, so a negative cntmid gives a negative fraction.
                        frac = trace.cntmid / trace.cntPdiv
                        frac -= Fix(frac)
                        ' Puts value cntmid exactly on channel 0's midline: valToScrY(cntmid)
                        ' gives firstmid.
                        vscroffset(chn) = firstmid + trace.cntmid * vscrscale(chn)
                    End If
                    chn += 1
                    If trace.ext.acdcMode <> extch.couplinge.off Then
                        visidx += 1
                    End If
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Finds the gridline value at or below screen row scr, its row and the parity of its division
    ''' index. Trace with offset 400, scale 4, scr 390 and step 1: minval 2.5, divs 2, label value 2
    ''' at row 392, parity 0.
    ''' </summary>
    Public Function getmin(ByRef cn1 As Integer, ByVal scr As Integer, ByRef curlabelval As Double, ByRef curlabelpos As Double, ByVal stepsize As Double) As Integer
        Dim minval As Double = (vscroffset(cn1) - scr) / vscrscale(cn1)
        Dim parity As Integer
        Dim divs As Double = Math.Floor(minval / stepsize)
        parity = CInt(Math.Abs(divs) Mod 2)
        curlabelval = divs * stepsize
        curlabelpos = vscroffset(cn1) - curlabelval * vscrscale(cn1)
        Return parity
    End Function

    ''' <summary>
    ''' Screen row of the channel's average value, using the same mapping as valToScrY.
    ''' </summary>
    Public Function getAvgY(ByVal n As Integer) As Double
        Return vscroffset(n) - mygraph.ch(n).avg * vscrscale(n)
    End Function

    ''' <summary>
    ''' Inverse of valToScrY. With offset 400 and scale 4, row 300 gives 25 and value 25 gives row
    ''' 300.
    ''' </summary>
    Public Function scrYToVal(ByVal n As Integer, ByVal scry As Double) As Double
        Return (vscroffset(n) - scry) / vscrscale(n)
    End Function

    Public Function valToScrY(ByVal n As Integer, ByVal val As Double) As Double
        Return vscroffset(n) - val * vscrscale(n)
    End Function

    ''' <summary>
    ''' Scales a length only, with no offset. CInt rounds to the nearest integer, with halves going
    ''' to the even number.
    ''' </summary>
    Public Function scaleValtoScr(ByVal n As Integer, ByVal val As Integer) As Integer
        Return CInt(val * vscrscale(n))
    End Function

    Public Function scaleScrToVal(ByVal n As Integer, ByVal scrh As Integer) As Double
        Return scrh / vscrscale(n)
    End Function

    ''' <summary>
    ''' Moves channel c so that its sample under p.X passes through p.Y. The sample index is halved
    ''' because the time axis uses 2 px per point. cntmid is then derived back from the new offset,
    ''' and manual mode makes updatescr keep it instead of auto-ranging.
    ''' </summary>
    Public Sub setTraceOffset(ByVal c As Integer, ByVal p As Point)
        Dim v As Double
        With mygraph.ch(c)
            v = .forx((p.X - grid.X) \ 2)
            vscroffset(c) = p.Y + v * vscrscale(c)
            .cntmid = (vscroffset(c) - .midy) / vscrscale(c)
            mygraph.grmode = graphV.graphe.manual
        End With
    End Sub

    ''' <summary>
    ''' Drag shift: dPix pixels move the midline value by dPix / scale counts, so at 4 px per count
    ''' a 20 px drag adds 5. Any failure, such as a bad channel index, is rethrown as a wdgtex
    ''' naming this widget.
    ''' </summary>
    Public Sub changeTraceOffset(ByRef c As Integer, ByVal dPix As Double)
        Try
            mygraph.grmode = graphV.graphe.manual
            With mygraph.ch(c)
                .cntmid += dPix / vscrscale(c)
            End With
        Catch ex As Exception
            Throw New wdgtex("Change Offset", Me, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gridlines are a tenth of the width apart, one timeDiv each, starting at the first multiple
    ''' of timeDiv at or after the left-edge time toff. When time runs from the left, a yellow dot
    ''' marks time zero, drawn at the trigger level if that is on screen and at mid-height
    ''' otherwise.
    ''' </summary>
    Public Sub drawTimeX(ByVal g As Graphics)
        Dim lbl As String
        Dim pos, val, toff As Double
        Dim scrh As Integer = scrR.Height
        Dim parity As Integer
        Dim divs As Double
        Dim s, fmt As String
        Dim tdiv, pdiv As Double
        Dim sz As SizeF
        Dim w As Integer = grid.Width
        tdiv = mygraph.timeDiv
        ' A zero division size would make the division count below infinite.
        If tdiv = 0 Then Return
        pdiv = w / 10
        Dim x As Integer
        Dim trigx As Double
        Dim y, i As Integer
        If mygraph.timefromleft Then
            toff = mygraph.timeoff
            ' Time zero lies toff seconds before the left edge, at 2 px per point, which is 2 *
            ' toff / timePixel pixels.
            trigx = grid.X - 2 * toff / mygraph.timePixel
            If trigx > grid.X And trigx < grid.Right Then
                If mygraph.tr IsNot Nothing AndAlso mygraph.tr.source < mygraph.numch Then
                    Dim trigy As Double = valToScrY(mygraph.tr.source, mygraph.tr.value)
                    Dim ty As Integer
                    If trigy >= grid.Y And trigy <= grid.Bottom Then
                        ty = CInt(trigy)
                    Else
                        ty = grid.Y + grid.Height \ 2
                    End If
                    g.FillEllipse(Brushes.Yellow, CInt(trigx) - 5, ty - 5, 10, 10)
                End If
            End If
        Else
            ' Right-anchored axis: timeoff is the time at the right edge, so the left edge lies
            ' one screen of time earlier.
            toff = mygraph.timeoff - mygraph.timeScreen
        End If
        ' Tick labels go only on even multiples of tdiv. For toff 0.35 and tdiv 0.1, divs is 3 and
        ' parity 1, so labels land on i = 1, 3 and so on, which are 0.4, 0.6 and onward. The line
        ' at 0.3 has a negative pos and is skipped.
        divs = Math.Floor(toff / tdiv)
        parity = CInt(Math.Abs(divs) Mod 2)
        val = divs * tdiv
        pos = (val - toff) / mygraph.timePixel * 2
        fmt = "{0}{1}"
        ' getunits rescales val and tdiv by reference into the chosen unit, so the tick loop below
        ' prints scaled numbers. In realtime mode the label carries the wall-clock time of the
        ' first gridline, and the ticks then count up from 0.
        If realtime Then
            Dim t As DateTime = extd.starttime
            t = t.AddSeconds(extd.nowintidx / extd.intspacket / extd.samplehz + val)
            lbl = getunits(val, tdiv, fmt, Format(t, "M/d/yy H:mm:ss.ff"), "s")
            val = 0
        Else
            lbl = getunits(val, tdiv, fmt, "Time", "s")
        End If
        ' Leaves two text rows below the grid: one for tick values and one for the axis label.
        ' Later channel-axis drawing in the same paint uses this reduced height.
        grid.Height = scrR.Height - fontP.Height * 2
        y = grid.Bottom
        For i = 0 To 10
            If pos > 0 Then
                x = CInt(pos) + grid.Left
                If i Mod 2 = parity Then
                    s = Math.Round(val, 3).ToString()
                    sz = g.MeasureString(s, fontP, New Size(1000, 1000))
                    g.DrawString(s, fontP, Brushes.Black, x - sz.Width / 2, y)
                ElseIf i = 5 + parity Then
                    sz = g.MeasureString(lbl, fontP, New Size(1000, 1000))
                    g.DrawString(lbl, fontP, Brushes.Black, x - sz.Width / 2, y + sz.Height)
                End If
                g.DrawLine(Pens.Gray, x, grid.Top, x, grid.Bottom)
            End If
            val += tdiv
            pos += pdiv
        Next
    End Sub

    ''' <summary>
    ''' Picks an SI prefix from the largest magnitude over base to base + 12 steps, then rescales
    ''' base and stp by reference. When the scaled step is too small for that magnitude, the prefix
    ''' comes from the step instead. A whole offset (a multiple of mult) is moved into the label,
    ''' and tick values show only the remainder. In the ElseIf test, And binds tighter than Or.
    ''' </summary>
    Public Function getunits(ByRef base As Double, ByRef stp As Double, ByRef sfmt As String, ByVal label As String, ByVal UnitStr As String) As String
        Dim top, maxabs, whole As Double
        Dim unit As Integer
        Dim scale, mult, maxscaled As Double
        Dim base0 As Double = base
        ' Twelve steps cover the up to 13 gridlines that the callers draw.
        top = base + 12 * stp
        maxabs = Math.Max(Math.Abs(base), Math.Abs(top))
        unit = extd.getunit(maxabs)
        scale = extd.scival(unit)
        base = base / scale
        maxscaled = maxabs / scale
        Dim res As String
        Dim stpscaled As Double = stp / scale
        If stpscaled >= 1 Then
            stp = stp / scale
            res = String.Format("{0} ({1}{2})", label, extd.sciStr(unit), UnitStr)
        ElseIf stpscaled >= 0.1 And maxscaled < 100 Or stpscaled >= 0.01 And maxscaled < 10 Then
            stp = stp / scale
            res = String.Format("{0} ({1}{2})", label, extd.sciStr(unit), UnitStr)
        Else
            Dim sunit As Integer = extd.getunit(stp * 10)
            stp = stp / extd.scival(sunit)
            mult = extd.scival(sunit)
            Select Case stp
                Case Is >= 1
                    mult *= 1000
                Case Is >= 0.1
                    mult *= 10
            End Select
            ' For positive ranges the offset is base truncated to a multiple of mult and labelled
            ' with "+". Otherwise the top of the range is truncated instead.
            If base0 > 0 Then
                whole = base0 / mult
                whole = Fix(whole)
                whole *= mult
                base = base0 - whole
                whole /= extd.scival(sunit)
                base = base / extd.scival(sunit)
                If whole = 0 Then
                    res = String.Format("{0} ({1}{2})", label, extd.sciStr(sunit), UnitStr)
                Else
                    res = String.Format("{0} (+{1:0,0}{2}{3})", label, whole, extd.sciStr(sunit), UnitStr)
                End If
            Else
                whole = top / mult
                whole = Fix(whole)
                whole *= mult
                base = base0 - whole
                whole /= extd.scival(sunit)
                base = base / extd.scival(sunit)
                If whole = 0 Then
                    res = String.Format("{0} ({1}{2})", label, extd.sciStr(sunit), UnitStr)
                Else
                    res = String.Format("{0} ({1:0,0}{2}{3})", label, whole, extd.sciStr(sunit), UnitStr)
                End If
            End If
        End If
        ' Removes the empty brackets left when both prefix and unit are empty.
        Return res.Replace("()", "")
    End Function

    ''' <summary>
    ''' Labels the value axis: cn1 on the left and, if visible, cn2 on the right, with one text
    ''' margin on each labelled side. If cn1's coupling is off and cn2 is visible, cn2 takes the
    ''' left side. Gridlines follow cn1 from the first division at or below the bottom, one tenth of
    ''' the height apart.
    ''' </summary>
    Public Sub drawChY(ByVal g As Graphics, ByVal cn1 As Integer, Optional ByVal cn2 As Integer = -1)
        Dim ch1, ch2 As graphCh
        Dim lbl1, lbl2 As String
        Dim val1, val2 As Double
        Dim show1 As Boolean
        Dim margin As Integer
        Dim minval As Double
        Dim parity1, parity2 As Integer
        Dim divs As Double
        Dim n As Integer
        Dim br1, br2 As Brush
        Dim s As String
        Dim sf As New StringFormat()
        ch2 = Nothing
        lbl2 = ""
        sf.LineAlignment = StringAlignment.Far
        Dim fmt As String = ""
        margin = fontP.Height * 2
        br2 = Nothing
        ch1 = mygraph.ch(cn1)
        show1 = Not (ch1.ext.acdcMode = extch.couplinge.off)
        Dim stp2 As Double = 0
        Dim stp1, pdiv As Double
        Dim sz As SizeF
        Dim xr As Integer
        If cn2 > -1 Then
            ch2 = mygraph.ch(cn2)
            If ch2.ext.acdcMode = extch.couplinge.off Then
                ch2 = Nothing
            Else
                br2 = mbrush(cn2)
                grid.Width = scrR.Width - 2 * margin
                grid.X = scrR.Left + margin
                xr = grid.Right
                stp2 = ch2.cntPdiv
                val2 = scrYToVal(cn2, grid.Bottom)
                lbl2 = getunits(val2, stp2, fmt, ch2.ext.name, ch2.ext.unit)
                minval = (vscroffset(cn2) - grid.Bottom) / vscrscale(cn2)
                divs = Math.Floor(minval / stp2)
                parity2 = CInt(Math.Abs(divs) Mod 2)
                ' After getunits, stp2 is one division in display units. Dividing by the raw
                ' counts per division gives the factor that converts raw cn2 values into those
                ' units for the right-hand labels.
                stp2 /= ch2.cntPdiv
                If Not show1 Then
                    ch1 = ch2
                    ch2 = Nothing
                    show1 = True
                    cn1 = cn2
                End If
            End If
        End If
        If ch2 Is Nothing Then
            br2 = Nothing
            grid.Width = scrR.Width - margin
            grid.X = scrR.Left + margin
        End If
        Dim y As Double
        With ch1
            br1 = mbrush(cn1)
            stp1 = .cntPdiv
            pdiv = grid.Height / 10
            ' Same search as getmin: the floor puts the first line at or below grid.Bottom, so it
            ' is drawn only if it falls exactly on the bottom.
            minval = (vscroffset(cn1) - grid.Bottom) / vscrscale(cn1)
            divs = Math.Floor(minval / stp1)
            parity1 = CInt(Math.Abs(divs) Mod 2)
            val1 = divs * stp1
            y = vscroffset(cn1) - val1 * vscrscale(cn1)
            fmt = "{0}{1}"
            lbl1 = getunits(val1, stp1, fmt, .ext.name, .ext.unit)
            If show1 Then
                g.DrawString(lbl1, fontP, br1, scrR.Left, scrR.Bottom, sf)
            End If
            If ch2 IsNot Nothing Then
                sf.Alignment = StringAlignment.Far
                g.DrawString(lbl2, fontP, br2, scrR.Right, scrR.Bottom, sf)
            End If
            ' Thirteen passes cover ten divisions plus partial ones at each end. Lines below the
            ' bottom are skipped, and lines above the top are still drawn.
            For n = 0 To 12
                If y <= grid.Bottom Then
                    If show1 And n Mod 2 = parity1 Then
                        s = Math.Round(val1, 3).ToString()
                        sz = g.MeasureString(s, fontP, New Size(1000, 1000))
                        g.DrawString(s, fontP, br1, scrR.Left, CInt(y - sz.Height / 2))
                    End If
                    If ch2 IsNot Nothing And n Mod 2 = parity2 Then
                        ' Right-hand labels are read at the same rows as cn1's gridlines, so they
                        ' fall on cn1's grid whatever cn2's offset is.
                        val2 = scrYToVal(cn2, y) * stp2
                        s = Math.Round(val2, 3).ToString()
                        sz = g.MeasureString(s, fontP, New Size(1000, 1000))
                        g.DrawString(s, fontP, br2, grid.Right, CInt(y - sz.Height / 2))
                    End If
                    g.DrawLine(Pens.Gray, grid.Left, CInt(y), grid.Right, CInt(y))
                End If
                val1 += stp1
                y -= pdiv
            Next
        End With
    End Sub

    ''' <summary>
    ''' Draws a channel's values along the horizontal axis. getxfactors supplies the value-to-x
    ''' mapping centred on the grid. Ticks alternate with labels by parity, and the axis label sits
    ''' on an unlabelled line near the middle, at the bottom of the widget. Like drawTimeX, it first
    ''' reserves two text rows under the grid.
    ''' </summary>
    Public Sub drawChX(ByVal g As Graphics, ByVal cn1 As Integer)
        Dim lbl As String
        Dim val, minval As Double
        Dim parity As Integer
        Dim divs As Double
        Dim n As Integer
        Dim br As Brush
        Dim s As String
        Dim sf As New StringFormat()
        sf.LineAlignment = StringAlignment.Far
        Dim fmt As String = ""
        grid.Height = scrR.Height - fontP.Height * 2
        grid.Y = scrR.Top
        Dim stp, pdiv As Double
        Dim sz As SizeF
        Dim x As Double
        Dim xoff As Double = 0
        Dim xscale As Double = 0
        With mygraph.ch(cn1)
            getxfactors(xoff, xscale, grid.Width, grid.Left + grid.Width \ 2, mygraph.ch(cn1))
            br = mbrush(cn1)
            stp = .cntPdiv
            If stp = 0 Then Return
            pdiv = grid.Width / 10
            minval = (vscroffset(cn1) - grid.Bottom) / vscrscale(cn1)
            divs = Math.Floor(minval / stp)
            parity = CInt(Math.Abs(divs) Mod 2)
            val = divs * stp
            x = val * xscale + xoff
            fmt = "{0}{1}"
            lbl = getunits(val, stp, fmt, .ext.name, .ext.unit)
            For n = 0 To 12
                If x > grid.Left Then
                    If n Mod 2 = parity Then
                        s = String.Format("{0}", Math.Round(val, 1))
                        sz = g.MeasureString(s, fontP, New Size(1000, 1000))
                        g.DrawString(s, fontP, br, CInt(x - sz.Width / 2), grid.Bottom)
                    Else
                        sz = g.MeasureString(lbl, fontP, New Size(1000, 1000))
                        If n = 5 + parity Then
                            g.DrawString(lbl, fontP, br, CInt(x - sz.Width / 2), scrR.Bottom - sz.Height)
                        End If
                    End If
                    g.DrawLine(Pens.Gray, CInt(x), grid.Top, CInt(x), grid.Bottom)
                End If
                val += stp
                x += pdiv
            Next
        End With
    End Sub

    ''' <summary>
    ''' Draws labelled gridlines: horizontal lines spread down the height when doHorz is set,
    ''' vertical lines across the width otherwise. steps = -1 asks for a count: the 1-2-5 sequence
    ''' runs from the nice value of start until it reaches the nice value of start + range, for at
    ''' most 10 steps. On return, range holds last/start in 1-2-5 mode and last - start in the other
    ''' modes, and the last value is returned.
    ''' </summary>
    Public Function drawSeries(ByVal g As Graphics, ByRef gd As GridS, ByVal start As Double, ByRef steps As Integer, ByVal stepsize As Double, ByVal mode As Integer, ByVal unit As String, ByVal doHorz As Boolean, ByRef range As Double) As Double
        Dim size As Integer = If(doHorz, gd.bottom - gd.top, gd.right - gd.left)
        Dim pos() As Integer
        Dim vals() As Double
        Dim i As Integer
        Dim phase As Integer = 0
        Dim pen As Pen
        Dim s As String
        Dim w, p As Integer
        Dim top, v As Double
        If steps = -1 Then
            top = extd.niceScale(range + start, phase)
            v = extd.niceScale(start, phase)
            For i = 1 To 10
                ' In the 1-2-5 cycle, phase 0 from 1 gives 2 (x2), 5 (x2.5), 10 (x2).
                Select Case (i + phase) Mod 3
                    Case 0, 1
                        v *= 2
                    Case 2
                        v *= 2.5
                End Select
                If v >= top Then Exit For
            Next
            steps = i
        End If
        ReDim vals(steps)
        ReDim pos(steps)
        pen = Pens.Gray
        Select Case mode
            Case seriesMode.onetwofive
                vals(0) = extd.niceScale(start, phase)
                For i = 1 To steps
                    Select Case (i + phase) Mod 3
                        Case 0, 1
                            vals(i) = vals(i - 1) * 2
                        Case 2
                            vals(i) = vals(i - 1) * 2.5
                    End Select
                Next
                Try
                    ' Log spacing: a value sits at ln(v/start)/ln(last/start) of size, so 1, 2, 5,
                    ' 10 from start 1 fall at 0, 30%, 70% and 100%. A start of zero or below, or a
                    ' zero range, produces a NaN or infinity that CInt cannot convert, and the
                    ' resulting exception is wrapped in a vpex.
                    range = Math.Log(vals(steps)) - Math.Log(start)
                    For i = 0 To steps
                        pos(i) = CInt((Math.Log(vals(i)) - Math.Log(start)) / range * size)
                    Next
                Catch ex As Exception
                    Throw New vpex("BaseGraph", ex)
                End Try
                range = Math.Exp(range)
            Case seriesMode.linear
                vals(0) = start
                For i = 1 To steps
                    vals(i) = vals(i - 1) + stepsize
                Next
                range = vals(steps) - start
                For i = 0 To steps
                    ' Even spacing: start 0, step 2, 5 steps over 100 px gives values 0 to 10 at
                    ' 0, 20, 40, 60, 80 and 100 px.
                    pos(i) = i * size \ steps
                Next
            Case seriesMode.exponential
                vals(0) = start
                For i = 1 To steps
                    vals(i) = vals(i - 1) * stepsize
                Next
                range = vals(steps) - start
                ' pos(0) keeps its zero default, which matches vals(0) - start = 0.
                For i = 1 To steps
                    pos(i) = CInt((vals(i) - start) / range * size)
                Next
        End Select
        For i = 0 To steps
            s = extd.sciString(vals(i), unit, 3)
            If doHorz Then
                p = pos(i) + gd.top
                g.DrawLine(pen, gd.left, p, gd.right, p)
                g.DrawString(s, fontP, Brushes.Black, gd.htext, p - fontP.Height \ 2)
            Else
                p = pos(i) + gd.left
                g.DrawLine(pen, p, gd.top, p, gd.bottom)
                w = CInt(g.MeasureString(s, fontP, 1000).Width)
                g.DrawString(s, fontP, Brushes.Black, p - w \ 2, gd.vtext)
            End If
        Next
        Return vals(steps)
    End Function

    Public Overridable Sub _doGrid(ByVal g As Graphics)
        ' The time axis runs first because it sets the grid height that the value axes use. Only
        ' channels 0 and 1 get value labels.
        drawTimeX(g)
        Select Case mygraph.numch
            Case 0
            Case 1
                drawChY(g, 0)
            Case Else
                drawChY(g, 0, 1)
        End Select


    End Sub

    ''' <summary>
    ''' Inverse of the time axis at 2 px per point, measured from the left edge or the right edge.
    ''' With timePixel 0.001, timeoff 0 and time from the left, 100 px right of grid.X gives 0.05 s.
    ''' </summary>
    Public Function xtoSec(ByVal x As Integer) As Double
        With mygraph
            If .timefromleft Then
                Return .timeoff + (x - grid.X) * .timePixel / 2
            End If
            Return .timeoff + (x - grid.Right) * .timePixel / 2
        End With
    End Function

    ''' <summary>
    ''' Registers this widget as a plot of its graph, and in the graph's regraph list, before the
    ''' base class reads the element.
    ''' </summary>
    Public Overrides Sub _fromXML(ByVal elem As xmlelement2)
        myplot = Me
        mygraph.plots.Add(Me)
        mygraph.regraphL.Add(Me)
        MyBase._fromXML(elem)
    End Sub

    ''' <summary>
    ''' Applies the dragged zoom rectangle, first normalising negative sizes from a drag up or left.
    ''' The selected channel gets the rectangle's centre as its midline, and counts per division
    ''' that make the rectangle's height fill ten divisions. The time scale shrinks by the
    ''' rectangle's share of the width, so 100 px of an 800 px grid turns 1 into 0.125. An undo
    ''' point is recorded before any change.
    ''' </summary>
    Public Sub doZoom()
        Dim r As Rectangle = mygraph.zoom
        If r.Width < 0 Then
            r.X += r.Width
            r.Width = -r.Width
        End If
        If r.Height < 0 Then
            r.Y += r.Height
            r.Height = -r.Height
        End If
        If mygraph.selch Is Nothing Then Return
        Dim toff, tscale As Double
        With mygraph
            extd.addUndo()
            .selch.cntmid = scrYToVal(.selchn, (r.Top + r.Bottom) \ 2)
            .selch.cntPdiv = scaleScrToVal(.selchn, r.Height) / 10
            tscale = r.Width / grid.Width * .timescale
            ' With an active trigger the zoom keeps the rectangle's left edge time, otherwise its
            ' right edge time.
            If .tr.isactive() Then
                toff = xtoSec(r.Left)
            Else
                toff = xtoSec(r.Right)
            End If
            .timescale = tscale
            .timeoffset = toff
            .grmode = graphV.graphe.manual
        End With
    End Sub

    ''' <summary>
    ''' After the base class, and inside the grid only, a move returns a negative mode code that
    ''' comes back as extd.curmode. In modes 1 to 3 it returns that mode. In mode 4, zoom.X = 0
    ''' means no rectangle has been started; otherwise the zoom is applied and cleared. Then it
    ''' hit-tests cursor lines within 5 px, setting bits 1024/2048 for x cursors 0/1 and 4096/8192
    ''' for y cursors 0/1.
    ''' </summary>
    Public Overrides Function _doMove(ByVal p As Point) As moveres
        Dim code As Integer
        Dim res As moveres = MyBase._doMove(p)
        If res IsNot Nothing Then Return res
        If Not grid.Contains(p) Then Return Nothing
        Select Case mygraph.cursorpos
            Case 1, 2
                Return New moveres(Cursors.Cross, Me, -mygraph.cursorpos)
            Case 3
                Return New moveres(Cursors.Hand, Me, -3)
            Case 4
                If mygraph.zoom.X = 0 Then
                    Return New moveres(Cursors.SizeAll, Me, -4)
                End If
                doZoom()
                mygraph.zoom.X = 0
        End Select
        code = 0
        Dim onx, ony As Boolean
        For i As Integer = 0 To 1
            If mygraph.curshow(0) AndAlso Math.Abs(cxi(mygraph.curx(i)) - p.X) < 5 Then
                code -= (i + 1) * 1024
                onx = True
            End If
            If mygraph.curshow(1) AndAlso Math.Abs(cyi(mygraph.cury(i)) - p.Y) < 5 Then
                code -= (i + 1) * 4096
                ony = True
            End If
        Next
        If onx And ony Then
            Return New moveres(Cursors.NoMove2D, Me, code)
        End If
        If onx And Not ony Then
            Return New moveres(Cursors.NoMoveHoriz, Me, code)
        End If
        If Not onx And ony Then
            Return New moveres(Cursors.NoMoveVert, Me, code)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Cursor positions are fractions of the grid. With grid X 50 and width 400, pixel 150 gives
    ''' 0.25, and cxi(0.25) gives 150 back.
    ''' </summary>
    Private Function cx(ByVal x As Integer) As Double
        Return (x - grid.X) / grid.Width
    End Function

    Private Function cy(ByVal y As Integer) As Double
        Return (y - grid.Y) / grid.Height
    End Function

    Private Function cxi(ByVal x As Double) As Integer
        Return CInt(x * grid.Width + grid.X)
    End Function

    Private Function cyi(ByVal y As Double) As Integer
        Return CInt(y * grid.Height + grid.Y)
    End Function

    ''' <summary>
    ''' curmode is the negated move code. Modes 1 and 2 place cursor 0 or 1 at the click on both
    ''' axes, show both cursor pairs and leave placement mode.
    ''' </summary>
    Public Overrides Sub _doclick(ByVal p As Point)
        Select Case -extd.curmode
            Case 1, 2
                mygraph.curx(-extd.curmode - 1) = cx(p.X)
                mygraph.cury(-extd.curmode - 1) = cy(p.Y)
                mygraph.curshow(0) = True
                mygraph.curshow(1) = True
                mygraph.cursorpos = 0
            Case 3
            Case 4
        End Select
    End Sub

    Public Overrides Function _doDrag(ByVal cp As Point, ByVal curP As Point, ByVal difs2 As Size) As Cursor
        Dim delta As SizeF
        Dim moved As Boolean = False
        ' The drag is converted to grid fractions to match the cursor storage. An axis is frozen
        ' when the drag starts outside the grid on that axis.
        delta = New SizeF(CSng(difs2.Width / grid.Width), CSng(difs2.Height / grid.Height))
        If cp.X > grid.Right Or cp.X < grid.Left Then
            delta.Width = 0
        End If
        If cp.Y > grid.Bottom Or cp.Y < grid.Top Then
            delta.Height = 0
        End If
        Select Case -extd.curmode
            Case 1, 2
                _doclick(cp)
                Return Cursors.Cross
            Case 3
                mygraph.curx(0) += delta.Width
                mygraph.curx(1) += delta.Width
                mygraph.cury(0) += delta.Height
                mygraph.cury(1) += delta.Height
                mygraph.cursinbounds()
                extd.bigr = True
                Return Cursors.Hand
            Case 4
                With mygraph
                    If .zoom.X = 0 Then
                        .zoom.Location = cp
                        .zoom.Width = 0
                        .zoom.Height = 0
                    End If
                    .zoom.Size += difs2
                End With
                extd.bigr = True
                Return Cursors.SizeAll
            Case Else
                ' A hit on both x cursors sets bits 1024 and 2048 together; ElseIf then moves only
                ' cursor 0, and the same holds for the y bits.
                If (-extd.curmode And 1024) > 0 Then
                    mygraph.curx(0) += delta.Width
                    moved = True
                ElseIf (-extd.curmode And 2048) > 0 Then
                    mygraph.curx(1) += delta.Width
                    moved = True
                End If
                If (-extd.curmode And 4096) > 0 Then
                    mygraph.cury(0) += delta.Height
                    moved = True
                ElseIf (-extd.curmode And 8192) > 0 Then
                    mygraph.cury(1) += delta.Height
                    moved = True
                End If
                extd.bigr = True
                mygraph.cursinbounds()
                Return Cursors.Hand
        End Select
    End Function

    ''' <summary>
    ''' Cursors are dotted 2 px lines: the first of each pair uses curscol(0) and the second
    ''' curscol(1). While zooming, the rectangle is normalised the same way as in doZoom and
    ''' outlined in silver.
    ''' </summary>
    Public Sub drawCursors(ByVal gfx As Graphics)
        Dim pos As Integer
        Dim pen As Pen
        Dim r As Rectangle
        With mygraph
            pen = New Pen(.curscol(0), 2)
            pen.DashStyle = DashStyle.Dot
            If .curshow(0) Then
                pos = cxi(.curx(0))
                gfx.DrawLine(pen, pos, grid.Top, pos, grid.Bottom)
                pen.Color = .curscol(1)
                pos = cxi(.curx(1))
                gfx.DrawLine(pen, pos, grid.Top, pos, grid.Bottom)
            End If
            If .curshow(1) Then
                pen.Color = .curscol(0)
                pos = cyi(.cury(0))
                gfx.DrawLine(pen, grid.Left, pos, grid.Right, pos)
                pen.Color = .curscol(1)
                pos = cyi(.cury(1))
                gfx.DrawLine(pen, grid.Left, pos, grid.Right, pos)
            End If
            If .cursorpos = 4 And .zoom.X > 0 Then
                r = .zoom
                If r.Width < 0 Then
                    r.X += r.Width
                    r.Width = -r.Width
                End If
                If r.Height < 0 Then
                    r.Y += r.Height
                    r.Height = -r.Height
                End If
                pen.Color = Color.Silver
                gfx.DrawRectangle(pen, r)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Fills the readout strings, and only for the graph's first plot. The y readouts use the
    ''' selected channel's scale. The x readouts give both times and their gap, plus 1/gap as a
    ''' frequency when the gap is not zero; otherwise curxs(3) keeps its previous text.
    ''' </summary>
    Public Sub calcCursors()
        Dim y0, y1, t0, t1, dt As Double
        With mygraph
            If .plots(0) IsNot Me Then Return
            If .curshow(1) And Not (.selch Is Nothing) Then
                With mygraph
                    y0 = scrYToVal(.selchn, cyi(.cury(0)))
                    y1 = scrYToVal(.selchn, cyi(.cury(1)))
                    .curys(0) = .selch.ext.tostrn(y0)
                    .curys(1) = .selch.ext.tostrn(y1)
                    .curys(2) = .selch.ext.tostrn(Math.Abs(y0 - y1))
                End With
            End If
            If .curshow(0) Then
                t0 = xtoSec(cxi(.curx(0)))
                t1 = xtoSec(cxi(.curx(1)))
                dt = Math.Abs(t1 - t0)
                With mygraph
                    .curxs(0) = extd.sciString(t0, "{0:G3}{1}s", 3)
                    .curxs(1) = extd.sciString(t1, "{0:G3}{1}s", 3)
                    .curxs(2) = extd.sciString(dt, "{0:G3}{1}s", 3)
                    If dt <> 0 Then
                        .curxs(3) = extd.sciString(1 / dt, "{0:G3}{1}Hz", 3)
                    End If
                End With
            End If
        End With
    End Sub

End Class
