' Draws an oscilloscope-style view of the graph's traces and handles its mouse input. _doMove
' hit-tests the pointer and returns a mode number in a moveres, which then comes back as
' extd.curmode. That number selects what _doclick, _dopostclick and _doDrag do: pick a trace,
' rescale it, move its offset, pan, or set the trigger level. drawGraph plots each visible trace
' with its zero and limit lines, the trigger marker, status labels and a cursor readout. doPersist
' fades and redraws an off-screen copy of the selected trace's past positions, which _updateRect
' rebuilds.
Option Strict On
Imports System, System.Drawing, System.Math
Imports fentanor
Imports fentanor.globals


Public Class dsoV : Inherits baseGraphV
    Private cursorFrozen As Boolean
    Private cursorPos As Point
    ''' <summary>
    ''' Scale-up and scale-down button areas, indexed by trace number (0 to 10). _doMove tests the
    ''' pointer against them to return modes 30+n and 40+n.
    ''' </summary>
    Public scalechD(10) As Rectangle
    Public scalechU(10) As Rectangle
    ''' <summary>
    ''' Name-label areas shown for traces that are mostly off screen. drawGraph sets them, and gives
    ''' a width of 0 when no label is drawn, so _doMove's Contains test fails for that trace.
    ''' </summary>
    Public rescue(10) As Rectangle

    Public dragXStart As Integer
    Public dragVStart As Double
    Public dragTraceCh, dragCX, dragCY As Integer
    Public dragTraceStart As Integer
    Sub New()
        MyBase.New(row, col, dsotdn, True, True)
    End Sub
    ''' <summary>
    ''' Sets the trigger's operating mode and comparison before the base class reads the element.
    ''' </summary>
    Public Overrides Sub _fromXML(ByVal elem As xmlelement2)
        mygraph.tr.opMode = 2
        mygraph.tr.compare = 0
        MyBase._fromXML(elem)
    End Sub

    ''' <summary>
    ''' Returns a moveres whose last argument becomes the hover mode: 20 outside the grid, 21 near
    ''' the trigger line, 30+n or 40+n on a scale button, 10+n on a name label, n for the nearest
    ''' trace, and 100 when nothing in the grid is hit. Modes below 100 get the hand cursor. Returns
    ''' Nothing when the base class handled the point or the point is outside scrR.
    ''' </summary>
    Public Overrides Function _doMove(ByVal p As Point) As moveres
        Dim trnum As Integer
        Dim tnc As Integer
        Dim tn As Integer
        Dim ht As Double
        Dim t As graphCh

        Dim c2 As Integer
        Dim traceY As Double
        Dim res As moveres


        res = MyBase._doMove(p)
        If res IsNot Nothing Then
            Return res
        End If
        If Not (scrR.Contains(p)) Then Return Nothing  'bail if mouse is outside region
        If Not grid.Contains(p) Then  ' Trigger Line, Trace scale selection
            tn = 20
            With mygraph
                If .tr.runMode > 0 Then
                    ' In frame mode the trigger value is already on the screen scale; otherwise it
                    ' is first passed through the trigger channel's div. The pointer counts as on
                    ' the trigger line within 10 px of it.
                    ht = valToScrY(.tr.source, If(extd.mode = vpMode.amFrame, .tr.value, .tr.ch.ext.div(.tr.value)))
                    If Math.Abs(p.Y - ht) < 10 Then   ' Trigger Line
                        tn = 21
                    End If
                End If
            End With
            Return New moveres(Cursors.Hand, Me, tn)
        Else  ' if we're in the grid area, we're on a trace
            ' tnc starts larger than any pixel distance, so the first visible trace wins unless a
            ' scale button is hit; tn stays 100 when nothing is hit.
            tnc = 21150
            tn = 100
            For Each t In mygraph.ch ' check trace-specific buttons
                With t
                    ' A hit button takes the hover the way a name label does, with tnc 0.
                    If scalechU(trnum).Contains(p) Then
                        ' The trace's index, not its distance, sets the mode, so scale-up for
                        ' trace 2 gives 32.
                        tn = 30 + trnum
                        tnc = 0
                    End If
                    If scalechD(trnum).Contains(p) Then
                        tn = 40 + trnum
                        tnc = 0
                    End If
                End With
                trnum += 1
            Next
            trnum = 0
            For Each trace As graphCh In mygraph.ch
                If trace.ext.acdcMode <> 2 Then
                    With trace
                        ' Screen Y of this trace at the pointer column. Samples are 2 px apart, so
                        ' a pointer 41 px into the grid reads sample 20.
                        traceY = vscroffset(trnum) - .forx((p.X - grid.X) \ 2) * vscrscale(trnum)
                        If rescue(trnum).Contains(p) Then ' if the names is hovered, it gets highest priority.  
                            tn = 10 + trnum
                            tnc = 0
                        ElseIf Math.Abs(traceY - p.Y) < tnc Then ' otherwise, curve with lowest distance to cursor 
                            tn = trnum
                            tnc = CInt(Math.Abs(traceY - p.Y))
                        End If
                    End With
                End If
                trnum += 1
            Next
            If tn < 100 Then
                Return New moveres(Cursors.Hand, Me, tn)
            Else
                Return New moveres(Cursors.Default, Me, tn)
            End If
        End If
    End Function
    ''' <summary>
    ''' Modes 0 to 9 select that trace and redraw. Modes 30 to 39 double trace n's scale and 40 to
    ''' 49 halve it, both setting grmode to 1. Modes 20 and 21 do nothing here, because their work
    ''' happens in _dopostclick.
    ''' </summary>
    Public Overrides Sub _doclick(ByVal p As Point)
        ' Each click toggles cursorFrozen. While it is set, drawGraph keeps the cursor readout at the last
        ' hovered position.
        cursorFrozen = Not (cursorFrozen)
        Select Case extd.curmode
            Case Is < 0
                MyBase._doclick(p)
            Case Is < 10
                ' The index is checked against the channel count, because the mode can refer to a
                ' trace number that no longer exists.
                If extd.curmode >= 0 And extd.curmode < mygraph.ch.Count Then
                    mygraph.selch = mygraph.ch(extd.curmode)
                    mygraph.selchn = extd.curmode
                    mygraph.regraph()
                End If
            Case 20, 21 ' trace intensity && trigger level
            Case Is < 40
                mygraph.changeTraceScale(extd.curmode - 30, 2)
                mygraph.grmode = 1
            Case Is < 50
                mygraph.changeTraceScale(extd.curmode - 40, 1 / 2)
                mygraph.grmode = 1
        End Select
    End Sub

    ''' <summary>
    ''' For the trigger modes, converts the click's Y back to a value on the trigger source's scale.
    ''' Outside frame mode, that value is mapped with the channel's mul, the inverse direction of
    ''' the div used when drawing the line.
    ''' </summary>
    Public Overrides Sub _dopostclick(ByVal p As Point)
        Dim d As Double
        Select Case extd.curmode
            Case 20, 21
                d = scrYToVal(mygraph.tr.source, p.Y)
                If extd.mode <> vpMode.amFrame Then
                    d = mygraph.tr.ch.ext.mul(d)
                End If
                mygraph.tr.doDSOClick(d)
        End Select
    End Sub

    ''' <summary>
    ''' Dragging in empty grid (mode 100) pans horizontally. Dragging a trace moves it vertically
    ''' and pans too. Dragging the trigger line turns the vertical pixel change into a value change.
    ''' </summary>
    Public Overrides Function _doDrag(ByVal cp As Point, ByVal curP As Point, ByVal difs As Size) As Cursor
        Dim d As Double

        Select Case extd.curmode
            Case Is < 0
                Return MyBase._doDrag(cp, curP, difs)
            Case 100
                mygraph.moveScroll(difs.Width)
                mygraph.regraph()
                Return Cursors.Hand
            Case Is < 10
                changeTraceOffset(extd.curmode, difs.Height) ' move trace position
                mygraph.moveScroll(difs.Width)
                mygraph.regraph()
                Return Cursors.Hand
            Case Is < 20
                ' Turns a label mode into the trace number, so the following drag events of this
                ' gesture take the Is < 10 branch and move the trace.
                extd.curmode -= 10  ' should be 0-9
                setTraceOffset(extd.curmode, cp)
            Case 21 ' trigger level 
                If difs.Height <> 0 Then
                    ' Only the vertical delta counts, scaled to the source's units. The view is
                    ' then queued in extd.updatel for refresh.
                    d = scaleScrToVal(mygraph.tr.source, difs.Height)
                    If extd.mode <> vpMode.amFrame Then
                        d = mygraph.tr.ch.ext.mul(d)
                    End If
                    mygraph.tr.doDSODrag(d)
                    extd.updatel.Add(Me)
                    mygraph.regraph()
                End If
                Return Cursors.NoMoveVert
        End Select
        Return Cursors.Hand
    End Function

    ''' <summary>
    ''' Off-screen image of the grid area for persistence, with raw byte access through
    ''' persistBytes. Both are rebuilt by _updateRect.
    ''' </summary>
    Private persistBytes As BitmapBytesRGB24
    Dim persistBmp As Bitmap
    Dim persistGfx As Drawing.Graphics

    ''' <summary>
    ''' After the base layout, a persistence bitmap the size of the grid is created, but only when
    ''' persist is above 0. It is seeded with the first part image, and then the graph is
    ''' recomputed.
    ''' </summary>
    Public Overrides Function _updateRect(ByVal clip As Rectangle, Optional ByVal recurse As Boolean = True) As Boolean
        MyBase._updateRect(clip, recurse)
        If mygraph.persist > 0 Then
            persistBmp = New Bitmap(grid.Width, grid.Height)
            persistBytes = New BitmapBytesRGB24(persistBmp)
            persistGfx = Drawing.Graphics.FromImage(persistBmp)
            persistGfx.DrawImageUnscaled(parts(0), 0, 0)
        End If
        mygraph.regraph()
    End Function
    ''' <summary>
    ''' Fades and redraws the persistence image. The selected trace's current path darkens the
    ''' second and third byte of one pixel per column. Then every pixel's second and third byte grow
    ''' back by sb toward the value of its first byte.
    ''' </summary>
    Public Sub doPersist(ByVal gfx As Drawing.Graphics, ByVal sb As Integer)
        Dim stride As Integer
        Dim i, x, y As Integer
        Dim c As Byte
        Dim b As Integer

        ' When persist is 0, _updateRect creates no bitmap, so persistBytes is still Nothing after
        ' this.
        If persistBmp Is Nothing Then
            _updateRect(extd.scrr)
        End If
        Try
            ' Each row is walked with the bitmap's padding after it, matching the step at the end of
            ' each row below.
            stride = persistBytes.RowSizeBytes
            With mygraph.selch
                persistBytes.LockBitmap()
                For x = 0 To grid.Width - 1
                    ' Grid row of the selected trace at column x, where samples sit 2 px apart,
                    ' clamped to 0..grid.Height - 1.
                    y = CInt(Math.Min(grid.Height - 1, Math.Max(0, vscroffset(mygraph.selchn) - grid.Top - .forx(x \ 2) * vscrscale(mygraph.selchn))))
                    ' Byte offset of pixel (x, y) at 3 bytes per pixel. For example, y = 2, stride
                    ' = 1200 and x = 10 give 2430.
                    i = y * stride + x * 3
                    b = persistBytes.ImageBytes(i + 1)
                    ' Subtracts 128, stopping at 0. Byte i is left as it is, so it serves as the
                    ' level that the pixel recovers toward below.
                    b = CByte(Math.Max(0, b - 128))
                    persistBytes.ImageBytes(i + 1) = CByte(b)
                    persistBytes.ImageBytes(i + 2) = CByte(b)
                Next
                i = 0
                For y = 0 To grid.Height - 1
                    For x = 0 To grid.Width - 1
                        b = persistBytes.ImageBytes(i + 1)
                        c = persistBytes.ImageBytes(i)
                        ' The test keeps b + sb below c, which is at most 255, so CByte cannot
                        ' overflow. For example, with c = 255 and sb = 16, a marked value of 127
                        ' climbs 143, 159 and so on, and stops at 239.
                        If b + sb < c Then
                            persistBytes.ImageBytes(i + 1) = CByte(b + sb)
                            persistBytes.ImageBytes(i + 2) = CByte(b + sb)
                        End If
                        i += 3
                    Next
                    i += stride - grid.Width * 3
                Next
            End With
        Catch ex As Exception
            errTrace(ex)
        End Try
        ' Unlocks and draws even after an error, so the bitmap is never left locked. The image is
        ' stretched into the grid rectangle.
        persistBytes.UnlockBitmap()
        gfx.DrawImage(persistBmp, grid)
    End Sub
    ''' <summary>
    ''' Any exception thrown in here is caught and ends drawing for this call without a report.
    ''' </summary>
    Public Overrides Sub drawGraph(ByVal gfx As System.Drawing.Graphics)
        Dim yy, tn As Integer
        Dim pen As New Pen(Color.CadetBlue, 2)
        Dim LL As Integer = grid.Left
        Dim ly As Integer
        Dim traceY As Double
        Dim yp As Double
        Try
            For trnum = 0 To mygraph.numch - 1
                Dim trace As graphCh = mygraph.ch(trnum)
                Dim off, mb As Integer
                off = 0
                mb = 0
                If trace.ext.acdcMode <> 2 Then       ' if we are not in DC-only mode
                    pen.Color = mcolors(trnum)
                    If mygraph.xl >= 1 Then          ' plot data 
                        Dim xn As Integer = mygraph.xl
                        ' The X coordinates are rebuilt only when the point count or the left
                        ' scroll position changes. Each sample gets 2 px, starting at 2 * leftx +
                        ' grid.Left.
                        If UBound(pts) <> xn Or pts(0).X <> 2 * mygraph.leftx + grid.Left Then
                            ReDim pts(xn)  ' assume grid width does not change 
                            For ly = 0 To xn
                                pts(ly).X = 2 * mygraph.leftx + 2 * ly + grid.Left ' requires trig offset of zero.   
                            Next
                        End If
                        For ly = 0 To xn - 1
                            traceY = (vscroffset(trnum) - trace.forx(ly + mygraph.leftx) * vscrscale(trnum))
                            ' Samples that are NaN or above the grid are pinned 2 px above it, and
                            ' samples below the grid are pinned 2 px below it. Each of these is
                            ' counted as off screen.
                            If Double.IsNaN(traceY) Or traceY < grid.Top Then
                                pts(ly).Y = grid.Top - 2
                                off += 1
                            ElseIf traceY > grid.Bottom Then
                                pts(ly).Y = grid.Bottom + 2
                                mb += 1
                            Else
                                pts(ly).Y = CInt(traceY)
                            End If
                        Next
                        ' After the loop ly equals xn, so the extra last point copies the one
                        ' before it.
                        pts(ly).Y = pts(ly - 1).Y
                        ' A label is drawn when fewer than 50 samples are inside the grid. For
                        ' example, with xl = 300, off = 260 and mb = 0, 260 > 250, and since more
                        ' samples are above than below, the name goes at the top. LL moves right
                        ' so that labels do not overlap.
                        If off + mb > mygraph.xl - 50 Then
                            If mb < off Then
                                rescue(trnum).Y = grid.Top
                            Else
                                rescue(trnum).Y = grid.Bottom - fontP.Height
                            End If
                            rescue(trnum).X = LL
                            rescue(trnum).Height = fontP.Height
                            rescue(trnum).Width = drawst(gfx, trace.ext.name, rescue(trnum).Location, trnum)
                            LL += rescue(trnum).Width
                        Else
                            rescue(trnum).Width = 0
                        End If
                        gfx.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        gfx.DrawLines(pen, pts)
                        gfx.SmoothingMode = Drawing2D.SmoothingMode.Default
                    End If
                    ' Dash-dot line at the trace's zero offset, drawn only when it lies strictly
                    ' inside the grid.
                    If vscroffset(trnum) > grid.Top And vscroffset(trnum) < grid.Bottom Then
                        yy = CInt(vscroffset(trnum))
                        pen.DashStyle = Drawing2D.DashStyle.DashDot
                        gfx.DrawLine(pen, grid.Left, yy, grid.Right, yy)
                        pen.DashStyle = Drawing2D.DashStyle.Solid
                    End If
                    ' When vmax is positive, dotted lines are drawn at the vmin and vmax levels,
                    ' each only when inside the grid. DashStyle is reset because the pen is reused
                    ' for the next trace.
                    If trace.ext.vmax > 0 Then
                        tn = CInt(vscroffset(trnum) - trace.ext.vmin * vscrscale(trnum))
                        pen.DashPattern = New Single() {1, 5}
                        If tn > grid.Top And tn < grid.Bottom Then
                            gfx.DrawLine(pen, grid.Left, tn, grid.Right, tn)
                        End If
                        tn = CInt(vscroffset(trnum) - trace.ext.vmax * vscrscale(trnum))
                        If tn > grid.Top And tn < grid.Bottom Then
                            gfx.DrawLine(pen, grid.Left, tn, grid.Right, tn)
                        End If
                        pen.DashStyle = Drawing2D.DashStyle.Solid
                    End If
                End If
            Next
            drawtrigger(gfx)
            Dim sx As String
            Dim vr As New Rectangle
            vr.Y = scrR.Bottom - fontP.Height
            ' Clipping and trigger-status labels sit on the bottom line of scrR, at 15% and 70% of
            ' the grid width.
            If extd.clipped > 0 Then
                sx = "Clipping!"
                vr.X = CInt(grid.Left + grid.Width * 0.15)
                vr.Size = gfx.MeasureString(sx, fontP).ToSize()
                gfx.FillRectangle(Brushes.Red, vr)
                gfx.DrawString(sx, fontP, Brushes.White, vr.Location)
                vr.X += vr.Width
            End If
            If extd.trigstatus > 0 Then
                vr.X = CInt(grid.Left + grid.Width * 0.7)
                ' Indexed directly by trigstatus, so only 1 to 4 have text. Status 2 gets a red
                ' background.
                Dim tso() As String = New String() {"", "Ready", "Wait", "Auto", "Funct"}
                sx = tso(extd.trigstatus)
                If extd.trigstatus = 2 Then
                    vr.Size = gfx.MeasureString(sx, fontP).ToSize()
                    gfx.FillRectangle(Brushes.Red, vr)
                    gfx.DrawString(sx, fontP, Brushes.White, vr.Location)
                Else
                    gfx.DrawString(sx, fontP, br, vr.Location)
                End If
            End If
            ' The readout draws while the view is hovered or frozen, and only with snap on and the
            ' cursor inside the grid. It shows the time at the cursor and each trace's value
            ' there.
            If extd.hovctrl Is Me Or cursorFrozen Then
                ' cursorPos follows the mouse only while hovering and not frozen by a click.
                If extd.hovctrl Is Me And Not (cursorFrozen) Then
                    cursorPos = extd.curpos
                End If
                If mygraph.snap AndAlso grid.Contains(cursorPos) Then
                    Dim pen2 As New Pen(Color.Black)
                    pen2.DashStyle = Drawing2D.DashStyle.Dash
                    Dim s As New Text.StringBuilder("Cursor: ")
                    Dim xpos As Integer = (cursorPos.X - grid.X)
                    s.Append(extd.sciString(xtoSec(cursorPos.X), " ", extd.getunit(mygraph.timeDiv)))
                    For trnum = 0 To mygraph.numch - 1      ' display values for all traces
                        Dim t As graphCh = mygraph.ch(trnum)
                        ' xpos \ 2 is the sample index. A trace too short for it is left out of
                        ' the readout.
                        If xpos >= 0 And xpos \ 2 < UBound(t.forx) Then
                            s.AppendFormat("{0}: {1} ", t.ext.name, t.ext.inbase(t.forx(xpos \ 2), False))
                            If trnum < mygraph.numch - 1 Then
                                s.Append(", ")
                            End If
                        End If
                    Next
                    If yp > grid.Top And yp < grid.Bottom Then
                        yy = CInt(yp)
                    Else
                        yy = cursorPos.Y
                    End If
                    gfx.DrawString(s.ToString, fontP, br, grid.Left + 50, grid.Top)
                    gfx.DrawLine(pen2, cursorPos.X, grid.Y, cursorPos.X, grid.Bottom)
                End If
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Draws the trigger marker image at the left edge and, when showtrig is set, the trigger time
    ''' and level lines. The trigger channel must be on this graph.
    ''' </summary>
    Public Sub drawtrigger(ByVal gfx As System.Drawing.Graphics)
        If mygraph.tr.runMode <= 0 Then Return
        With mygraph.tr
            Dim fXP As Integer
            Dim ty, ArrowPos As Integer
            Dim XX As Integer
            Try
                XX = scrR.X
                If mygraph.lookupint(.ch.ext.name) = -1 Then Return
                If extd.mode = vpMode.amFrame Then
                    ty = CInt(valToScrY(.source, .value))
                Else
                    ty = CInt(valToScrY(.source, .ch.ext.div(.value)))
                End If
                ' fXP is half the marker image's height, so ty - fXP centres the marker on the
                ' level. The marker is then clamped to stay within the grid.
                fXP = parts(0).Height \ 2
                ArrowPos = Math.Max(Math.Min(grid.Bottom - fXP, ty - fXP), grid.Top)
                If Not (.ext) Then
                    If .compare = 0 Then
                        gfx.DrawImage(parts(0), XX, ArrowPos)
                    Else
                        gfx.DrawImage(parts(1), XX, ArrowPos)
                    End If
                End If

                Dim i, j, k, l, m, n As Integer
                If extd.showtrig Then   ' display triggering
                    j = grid.Width * 2 ' horizontal length
                    ' The result packs two values. The upper 16 bits give the trigger position and
                    ' the lower 16 bits a scroll shift, each a fraction of 32768. For example, a
                    ' width of 400, l = 16384 and m = 16384 give 400 - 200, so the line is 200 px
                    ' into the grid.
                    k = CInt(mygraph.gettrigtimeoffsetpix(0, 1))
                    l = k >> 16
                    m = k And &HFFFF
                    i = (m * (j - grid.Width)) >> 15  ' calculate with snap values clipped at edge of screen 
                    XX = Math.Min(grid.Right, Math.Max(grid.Left, ((l * j) >> 15) + grid.Left - i))
                    n = Math.Min(grid.Bottom, Math.Max(grid.Top, ty))
                    Dim pen As New Pen(If(.source = 0, Color.Blue, Color.Red), 1)
                    gfx.DrawLine(pen, XX, grid.Top, XX, grid.Bottom)
                    If Not (.ext) Then
                        gfx.DrawLine(pen, grid.Left, n, grid.Right, n)
                    End If
                End If
            Catch
                ' On any error the trigger falls back to compare 0, value 0 and opMode 2, then
                ' calls fromVar(False).
                .compare = 0
                .value = 0
                .opMode = 2
                .fromVar(False)
            End Try
        End With
    End Sub

End Class
