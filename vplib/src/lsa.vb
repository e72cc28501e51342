' Provides the two controls of the lsa view of the selected channel. lsaV draws each bit of the
' channel's per-column values as its own stepped trace, stacked top to bottom, plus a trigger
' line, status text and a cursor readout. lsa_vertV draws the bit legend beside it through
' tr.legendLSA and maps the pointer to a bit row. Both split their height into numbits*2+1 equal
' slots, one margin slot and then two per bit, so their rows line up. lsa_vertV's _doclick and
' _PaintF read the hovered row back from extd.hovmode.
Imports System.Drawing
Imports System.Windows.Forms
Imports fentanor
Imports fentanor.globals


Public Class lsa_vertV : Inherits wc
    ' used as a sub control of lsa
    ' draw cursor
    Sub New()
        MyBase.New(StringTable.GetString(1354195692), StringTable.GetString(1354202245), StringTable.GetString(1354202257), False, False)
    End Sub

#Region "move"

    Public Overrides Function _doMove(ByVal p As Drawing.Point) As moveres
        Dim r As moveres = MyBase._doMove(p)
        If r IsNot Nothing Then Return r
        If scrR.Contains(p) Then
            If mygraph.selch Is Nothing Then Return Nothing
            ' Slot height; rows start one slot down and are two slots apart. E.g. height 210 with
            ' 10 bits gives slot 10 and rows from Y+10 every 20 px; p.Y = Y+55 gives CInt(45/20) =
            ' 2, and the result is clamped to 0..numbits-1 so the margins map to the first and
            ' last bit.
            Dim maxv As Double = scrR.Height / (mygraph.selch.ext.numbits * 2 + 1)
            Dim startV As Double = scrR.Y + maxv
            maxv *= 2

            ' The bit index is returned as the hover mode.
            Return New moveres(Cursors.Hand, Me, Math.Min(mygraph.selch.ext.numbits - 1, Math.Max(0, CInt((p.Y - startV) / maxv))))
        End If
        Return Nothing
    End Function

    Public Overrides Sub _doclick(ByVal p As Point)
        Dim b As Integer = extd.hovmode
        ' Hover modes 0 to mygraph.numbits go to tr.doLSAClick as a bit index; others fall back to
        ' base click handling.
        If b >= 0 AndAlso b <= mygraph.numbits Then
            mygraph.tr.doLSAClick(extd.hovmode)
        Else
            MyBase._doclick(p)
        End If
    End Sub

#End Region

#Region "paint"

    Public Overrides Sub _PaintF(ByVal gfx As Graphics)
        ' draw curpos and selected value
        If mygraph Is Nothing Then Exit Sub
        If mygraph.numch < 1 Then Exit Sub
        If extd.hovctrl IsNot Me Then Exit Sub  ' ignore while mv
        Dim maxv As Double = scrR.Height / (mygraph.selch.ext.numbits * 2 + 1)
        Dim startV As Double = scrR.Y + maxv
        maxv *= 2
        ' Same slot layout as _doMove; the top of the 12 px circle is placed at the start of the
        ' hovered bit's row, 20 px in.
        startV += extd.hovmode * maxv
        gfx.DrawEllipse(Pens.White, scrR.X + 20, CInt(startV), 12, 12)
    End Sub

    Public Overrides Sub _Paint(ByVal gfx As Graphics)
        If mygraph.numch < 1 Then Exit Sub
        mygraph.tr.legendLSA(gfx, fontP, scrR, mygraph.selch)
    End Sub
#End Region
End Class

Public Class lsaV : Inherits baseGraphV
    ' super fast drawing lsa

    Sub New()
        MyBase.New(StringTable.GetString(1354195749), StringTable.GetString(1354192121), StringTable.GetString(1354189853), True, True)
    End Sub

    Public Overrides Function _doMove(ByVal p As Drawing.Point) As moveres
        Dim r As moveres = MyBase._doMove(p)
        If r IsNot Nothing Then Return r
        If scrR.Contains(p) Then Return New moveres(Cursors.Default, Me, 1)
        Return Nothing
    End Function

    ''' <summary>
    ''' While fixedLSA is set, drawGraph stops copying extd.curpos into mp and keeps drawing the
    ''' cursor line even when another control is hovered.
    ''' </summary>
    Public Overrides Sub _doclick(ByVal p As Drawing.Point)
        ' toggles mp as cursor that is not moved but clicked
        fixedLSA = Not fixedLSA
    End Sub

    Public Overrides Function _doDrag(ByVal cp As System.Drawing.Point, ByVal curP As System.Drawing.Point, ByVal difs As System.Drawing.Size) As System.Windows.Forms.Cursor
        ' In cursor mode 1 the horizontal drag distance scrolls the graph, which is then
        ' regraphed; other modes drag as the base does.
        If extd.curmode = 1 Then
            mygraph.moveScroll(difs.Width)
            mygraph.regraph()
            Return Cursors.Hand
        Else
            Return MyBase._doDrag(cp, curP, difs)
        End If
    End Function

#Region "draw"

    ''' <summary>
    ''' Polyline for one bit, reallocated in drawGraph to exactly that bit's point count.
    ''' </summary>
    Public lpts() As Point
    ''' <summary>
    ''' Per bit (0 to 32), the doubled x of each sample where that bit changes; drawGraph widens it
    ''' to one entry per point shown.
    ''' </summary>
    Private lbs(32, 702) As Integer

    Private Sub setp(ByVal i As Integer, ByVal xb As Integer, ByVal xc As Integer, ByVal xd As Integer, ByVal tscy As Double, ByVal ny As Integer)
        lpts(i).X = xb
        lpts(i).Y = ny + (2 * xd - xc) * tscy
    End Sub

    Public Overrides Sub drawGraph(ByVal gfx As Drawing.Graphics)
        If mygraph.numch < 1 Then Exit Sub

        ' ch.ext.numbits=21 > ch.forx value has 21 bits
        '                   > lsa is andamento (andamento) of each bit of every sample in the buffer
        '                   > lsa is 21 superimposed graphs
        ' One graph per bit, bit's value is vertically shifted

        Dim npts(mygraph.numbits) As Integer

        '' GDI realtime drawing
        Dim ic, ip As Integer
        Dim ipx As Integer
        Dim nY, inc As Double

        Dim i As Integer

        Dim pb As Integer
        Dim b, db, lb As Integer


        Dim rg As graphV = Me.mygraph

        ' prepare arrayx
        If UBound(lbs, 2) < rg.rightx - rg.leftx Then ReDim lbs(32, rg.rightx - rg.leftx)
        ' XOR with the previous column marks toggled bits, e.g. 0101 then 0110 gives 0011, so bits
        ' 0 and 1 changed; pb starts at 0, so a bit already 1 at leftx counts as a change there.
        For xa = rg.leftx To rg.rightx
            b = rg.selch.forx(xa)
            db = b Xor pb
            pb = b
            For lb = 0 To rg.selch.ext.numbits - 1
                If (db And rg.selch.ext.bitmask(lb)) > 0 Then
                    ' changed at this point
                    lbs(lb, npts(lb)) = xa * 2
                    npts(lb) += 1
                End If

            Next
        Next

        ' draw
        Dim y As Integer
        ' allocate point array

        inc = grid.Height / (rg.selch.ext.numbits * 2 + 1)
        ' inc is one slot; bit 0's baseline is one slot down and each later bit sits two slots
        ' lower, matching lsa_vertV.
        nY = grid.Y + inc
        Dim g As Integer = 0

        For i = 0 To rg.selch.ext.numbits - 1

            ' A change at leftx means the bit starts at 1, so the trace begins high (y 0) and
            ' skips that change, needing npts*2 points. Otherwise it begins low (y inc) and every
            ' change adds a pair, giving npts*2+2 points: start, pairs, end.
            If (npts(i) > 0) And (lbs(i, 0) = rg.leftx * 2) Then ' centered on left
                y = 0
                ipx = 1

                ReDim lpts(npts(i) * 2 - 1)

            Else
                ' draw first point at right height

                y = inc
                ipx = 0

                ReDim lpts(npts(i) * 2 + 1)
            End If

            lpts(0).X = (rg.leftx * 2) + grid.X
            lpts(0).Y = nY + y

            ip = 1


            For ic = ipx To npts(i) - 1

                ' Each change is a vertical step: one point at the old level and one at the same x
                ' on the other level, with y flipping between 0 and inc.
                lpts(ip).X = grid.X + lbs(i, ic)
                lpts(ip).Y = nY + y
                lpts(ip + 1).X = lpts(ip).X
                y = inc - y
                lpts(ip + 1).Y = nY + y

                ip += 2

            Next

            ' The last point carries the final level out to rightx.
            lpts(ip).X = grid.X + ((rg.rightx) * 2)
            lpts(ip).Y = nY + y

            '  draw
            gfx.DrawLines(New Pen(mcolors(g), 1), lpts)

            ' next color at the end of each bit group
            If i + 1 = rg.selch.ext.bitgroupsep(g) Then
                ' bitgroupsep(g) is the bit count that ends group g; e.g. a value of 8 makes bits
                ' 8 onward use mcolors(1).
                g += 1
            End If
            ' FLOAT OFFSET Y
            nY += (inc * 2)
        Next

        rg = Nothing


        ''''' lsa trigger
        drawtrigger(gfx)

        ''''' drawing the cursor center
        If extd.hovctrl Is Me Or fixedLSA Then


            ' When unfixed, mp tracks the pointer; when fixed, it keeps the last tracked position.
            If extd.hovctrl Is Me And fixedLSA = False Then
                ' set the point to be drawn
                mp = extd.curpos
            End If

            ' The column index is bx\2 because x was doubled when points were stored; the text
            ' shows the time at mp.X, the channel name and that column's value.
            If mygraph.snap AndAlso grid.Contains(mp) Then

                Dim bx As Integer = mp.X - grid.X
                Dim tp As New Pen(Color.Gray)
                tp.DashStyle = Drawing2D.DashStyle.Dot

                With mygraph.selch
                    Dim s As String = String.Format(StringTable.GetString(1354195775), _
                                                    extd.sciString(xtoSec(mp.X), StringTable.GetString(1354202335), extd.getunit(mygraph.timeDiv)), _
                                                    .ext.name, _
                                                    CInt(.forx(bx \ 2)))
                    gfx.DrawString(s, fontP, br, grid.Left + 50, grid.Top)
                    gfx.DrawLine(tp, mp.X, grid.Y, mp.X, grid.Bottom)
                End With


            End If
        End If
    End Sub

    Private fixedLSA As Boolean
    Public mp As Point

    '  draw in the lsa an icon to indicate trigger position
    Public Sub drawtrigger(ByVal gfx As Graphics)
        If mygraph.tr.runMode > 0 Then
            With mygraph.tr
                ' fix gfx for lsa position
                Dim tscX, tPos As Integer
                If extd.showtrig Then

                    tscX = grid.Width * 2
                    tPos = mygraph.gettrigtimeoffsetpix(0, 1)
                    ' The offset packs two 16-bit parts, each a fraction over 2^15: p2 of tscX
                    ' (twice the grid width) and p3 of tscX minus the width. E.g. with width 400
                    ' and both parts 16384, 400 - 200 + 4 gives left+204, which is then clamped
                    ' into the grid.
                    Dim p2 As Integer = tPos >> 16
                    Dim p3 As Integer = tPos And &HFFFF
                    Dim p4 As Integer = (p3 * (tscX - grid.Width)) >> 15

                    Dim Gx = Math.Min(grid.Right, Math.Max(grid.Left, ((p2 * tscX) >> 15) + grid.Left - p4 + grid.Width \ 100))

                    Dim ptp As New Pen(Color.Blue, 1)

                    gfx.DrawLine(ptp, Gx, grid.Top, Gx, grid.Bottom)

                End If
            End With
        End If
    End Sub
#End Region

    Public Overrides Sub _doGrid(ByVal gfx As Drawing.Graphics)
        drawTimeX(gfx)

        ' Status 0 shows nothing; status 2 is drawn in white on a red box sized to the text.
        If extd.trigstatus > 0 Then
            Dim r As New Rectangle

            ' The text sits 70% of the way across the grid, one font height above the bottom.
            r.X = grid.Left + grid.Width * 0.7
            r.Y = scrR.Bottom - fontP.Height

            Dim rx As String() = New String() {StringTable.GetString(1354202481), StringTable.GetString(1354202379), StringTable.GetString(1354202392), StringTable.GetString(1354202415), StringTable.GetString(1354195654)}
            Dim d As String = rx(extd.trigstatus)
            If extd.trigstatus = 2 Then
                ' is th lsa using a little red rect 
                r.Size = gfx.MeasureString(d, fontP).ToSize

                gfx.FillRectangle(Brushes.Red, r)
                gfx.DrawString(d, fontP, Brushes.White, r.Location)
            Else
                gfx.DrawString(d, fontP, br, r.Location)
            End If
        End If
    End Sub


End Class
