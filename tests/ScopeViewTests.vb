Imports System.IO

''' <summary>
''' The scope view through its own classes: a widget tree from a view file, a frame drawn through
''' graphV and dsoV, the frame trigger and the cursor readouts. The registry keys are the widgets'
''' own type texts, registered as gettypes does (the real keys are hidden strings).
''' </summary>
Public Class ScopeViewTests
    ' The dso's parts are its two trigger arrows (rise, fall).
    Shared ReadOnly arrows As String = String.Join(",", {"up", "dn"}.Select(Function(n) arrow(n)))
    Shared ReadOnly view As String = "<cboxes nam=""v"" rect=""0,0,400,300""><graphV nam=""g1"" rect=""10,10,380,200"" view=""ch1"" timescale=""1ms"">" &
        "<row nam=""d1"" rect=""0,0,380,200"" parts=""" & arrows & """/><verticalbar nam=""b1"" rect=""0,0,10,50"" pts=""0 0,10 50"" var=""timescale""/>" &
        "<verticalbar nam=""b2"" rect=""20,0,10,50"" pts=""0 0,10 50"" var=""AltChop""/></graphV></cboxes>"

    Public Sub New()
        If extd Is Nothing Then vplib.Globals.init()
        If extd.visdir Is Nothing Then extd.visdir = Path.GetTempPath
        For Each t As Type In {GetType(cBoxesV), GetType(graphV), GetType(dsoV), GetType(verticalbarV)}
            widgetl(CType(Activator.CreateInstance(t), wc).type) = t
        Next
    End Sub

    Private Shared Function arrow(ByVal n As String) As String
        Dim fn As String = Path.Combine(Path.GetTempPath, "scopetest_" & n & ".png")
        Using b As New Bitmap(10, 20)
            b.Save(fn, Imaging.ImageFormat.Png)
        End Using
        Return fn
    End Function

    Friend Shared Function load(ByVal xml As String) As WidgetBgnd
        Dim fn As String = Path.GetTempFileName
        File.WriteAllText(fn, xml)
        Dim wb As New WidgetBgnd
        wb.init(fn)
        wb.resizeP(New Size(800, 600), True)
        wb.fromcfg()
        Return wb
    End Function

    ''' <summary>
    ''' Channels as a config leaves them: a frame array and a 10-bit channel decoded from it.
    ''' </summary>
    Private Shared Function frameView(ByVal trig As String, Optional ByVal xml As String = Nothing) As WidgetBgnd
        extd.array.Clear()
        extd.array.Add(New ExtData.extArray With {.type = 1, .len = 8, .data = extd.vals})
        extd.array.Add(New ExtData.extArray With {.type = 2, .len = extd.smallFrame, .boffset = 0, .data = extd.qsdata})
        extd.varlen = 8 : extd.qslen = extd.smallFrame : extd.framesamples = 360 : extd.timeFrame = 0.01
        extd.channelList = New List(Of String) From {"adc", "ch1(decode=adc[0..9])"}
        ' A square wave of period 120 samples between 200 and 800, rising first at sample 60.
        For k As Integer = 0 To extd.framesamples
            extd.qsdata(k) = If((k \ 60) Mod 2 = 1, 800, 200)
        Next
        extd.cfg("g1") = New Dictionary(Of String, String) From {{"view", "[ch1(offset=500,scale=100),adc(offset=500,scale=100)]"},
                                                                {"trigger", trig}, {"timescale", "1ms"}, {"ymode", "manual"}}
        Dim wb As WidgetBgnd = load(If(xml, view))
        extd.cfg.Remove("g1")
        Return wb
    End Function

    <Fact>
    Public Sub ViewLoadsBindsLaysOutAndSurvivesSaving()
        Dim wb As WidgetBgnd = load(view)
        Dim g As graphV = CType(wb.widgets.gChild(0), graphV)
        Dim d As dsoV = CType(g.gChild(0), dsoV)
        Dim b1 As wc = g.gChild(1), b2 As wc = g.gChild(2)
        ' Design 400x300 on 800x600: everything doubles.
        Assert.Equal(New Rectangle(20, 20, 760, 400), g.scrR)
        Assert.Equal(g.scrR, d.grid)
        Assert.Equal(New Point(40, 120), b1.scrP(1))
        Assert.Same(d, g.plots(0))
        ' var binds to the graph's handler and to the view's own.
        Assert.Equal(0.001, CDbl(b1.getFunc(b1.vvarp, 2)), 9)
        b1.setFunc(b1.varp, "0.002")
        Assert.Equal(0.002, g.timescale, 9)
        b2.setFunc(b2.varp, "chopped")
        Assert.Equal(1, CInt(b2.getFunc(b2.vvarp, 1)))
        ' Saved and loaded again: the same file and the same layout.
        Dim f1 As String = Path.GetTempFileName, f2 As String = Path.GetTempFileName
        wb.save(f1)
        Dim wb2 As WidgetBgnd = load(File.ReadAllText(f1))
        wb2.save(f2)
        Assert.Equal(File.ReadAllText(f1), File.ReadAllText(f2))
        Assert.Contains("timescale=""1ms""", File.ReadAllText(f1))
        Assert.Contains("view=""ch1""", File.ReadAllText(f1))
        Assert.Equal(b1.scrP(1), wb2.widgets.gChild(0).gChild(1).scrP(1))
    End Sub

    <Fact>
    Public Sub FrameIsTriggeredDrawnAndMeasuredByCursors()
        Dim wb As WidgetBgnd = frameView("ch1>500")
        Dim g As graphV = CType(wb.widgets.gChild(0), graphV)
        Dim d As dsoV = CType(g.gChild(0), dsoV)
        Assert.Same(g, extd.framegraph)
        Assert.Same(g.tr, extd.frametrigger)
        Dim sc As Double
        Using bmp As New Bitmap(800, 600), gr As Graphics = Graphics.FromImage(bmp)
            ' Two frames, as the redraw loop paints them: the first lays out the axes.
            For n As Integer = 1 To 2
                gr.Clear(Color.White)
                wb.widgets._Paintimg(gr)
                wb.widgets._PaintImgF(gr)
            Next
            ' The trace starts at the first rise: sample 60.
            Assert.Equal(60, g.tr.trFrame)
            sc = extd.framesamples / (g.numpts + 1)
            Assert.Equal(CInt((extd.framesamples - 60) / sc), g.rightx)
            For Each i As Integer In {0, 5, CInt(70 / sc), g.rightx - 2}
                Dim expect As Integer = extd.qsdata(CInt(Math.Floor(60 + i * sc)))
                Assert.Equal(expect, g.ch(0).forx(i), 0)
                ' The dso draws it in trace 0's colour at its place.
                Dim p As Color = bmp.GetPixel(d.grid.Left + 2 * i + 1, CInt(d.valToScrY(0, expect)))
                Assert.True(p.R > 150 And p.G < 120 And p.B < 120, p.ToString)
            Next
        End Using
        ' Cursors on two rises and on the two levels read one period and the step.
        Dim rise2 As Integer = CInt(Math.Ceiling(120 / sc))
        Dim gw As Integer = d.grid.Width, gh As Integer = d.grid.Height
        g.selch = g.ch(0) : g.selchn = 0
        g.curshow(0) = True : g.curshow(1) = True
        g.curx(0) = 0 : g.curx(1) = 2 * rise2 / gw
        g.cury(0) = (d.valToScrY(0, 800) - d.grid.Y) / gh : g.cury(1) = (d.valToScrY(0, 200) - d.grid.Y) / gh
        d.calcCursors()
        Dim f As Double = extd.framesamples / extd.timeFrame / 120
        Assert.InRange(Val(g.curxs(3)), f * 0.98, f * 1.02)
        Assert.Equal(600, Val(g.curys(2)), 1 / d.vscrscale(0))
        ' The readout table: a header row, then one row a label from the sixth on (time, level).
        Dim cv As New CursorsV With {.mygraph = g, .labelstr = "name,on,t0,t1,dt,time,level"}
        cv.parselabel(0)
        cv._updateRect(Rectangle.Empty)
        Assert.Equal(3 * cv.fontP.Height, cv.scrR.Height)
    End Sub

    <Fact>
    Public Sub TriggerTextReadsBackAndScaleButtonsReachTheirTrace()
        Dim wb As WidgetBgnd = frameView("ch1[3]r")
        Dim g As graphV = CType(wb.widgets.gChild(0), graphV)
        For Each s As String In {"ch1[3]r", "ch1[xxxx10rf]", "ch1(mode=rs232,bit=3,baud=9600)", "adc<300!"}
            g.tr.cfgstr = s
            Assert.Equal(s, g.tr.cfgstr.Replace("xxxxxxxxxxxxxxxxxxxxxxxx", ""))
        Next
        Assert.Equal(9600, CInt(g.findFunc("Baud").g(0, 1)) * -1)
        ' Codes 30+n and 40+n scale trace n; a code past the last trace selects nothing.
        Dim d As dsoV = CType(g.gChild(0), dsoV)
        Dim before As Double = g.ch(1).cntPdiv
        extd.curmode = 31 : d._doclick(Point.Empty)
        Assert.True(g.ch(1).cntPdiv > before)
        extd.curmode = 40 : d._doclick(Point.Empty)
        Assert.True(g.ch(0).cntPdiv < 100)
        extd.curmode = 2 : d._doclick(Point.Empty)
        Assert.Same(g.ch(0), g.selch)
        ' Hovering trace 1's scale buttons gives 31 and 41.
        d.scalechU(1) = New Rectangle(d.grid.Left + 100, d.grid.Top + 10, 10, 10)
        d.scalechD(1) = New Rectangle(d.grid.Left + 100, d.grid.Top + 30, 10, 10)
        Assert.Equal(31, d._doMove(New Point(d.grid.Left + 105, d.grid.Top + 15)).code)
        Assert.Equal(41, d._doMove(New Point(d.grid.Left + 105, d.grid.Top + 35)).code)
    End Sub

    <Fact>
    Public Sub LimitLinesAndPersistenceLandOnTheTrace()
        ' Limit lines sit at the values vmin and vmax of the trace.
        Dim wb As WidgetBgnd = frameView("")
        Dim g As graphV = CType(wb.widgets.gChild(0), graphV)
        Dim d As dsoV = CType(g.gChild(0), dsoV)
        g.ch(0).ext.vmin = 300 : g.ch(0).ext.vmax = 700
        Using bmp As New Bitmap(800, 600), gr As Graphics = Graphics.FromImage(bmp)
            wb.widgets._Paintimg(gr)
            gr.Clear(Color.White)
            d.drawGraph(gr)
            For Each v As Double In {300, 700}
                Dim y As Integer = CInt(d.valToScrY(0, v)), n As Integer = 0
                For x As Integer = d.grid.Left To d.grid.Right - 1
                    For r As Integer = y - 1 To y + 1
                        If bmp.GetPixel(x, r).ToArgb <> Color.White.ToArgb Then n += 1
                    Next
                Next
                Assert.True(n > 150, v & ": " & n)
            Next
        End Using
        ' Persistence marks the selected trace on a white seed: one mark a sample, 2 px apart,
        ' in its grid row; samples below the grid mark the last row.
        Dim seed As String = Path.Combine(Path.GetTempPath, "scopetest_seed.png")
        Using b As New Bitmap(800, 600), gb As Graphics = Graphics.FromImage(b)
            gb.Clear(Color.White)
            b.Save(seed, Imaging.ImageFormat.Png)
        End Using
        wb = frameView("ch1>500", view.Replace(arrows, seed & "," & arrow("dn")))
        g = CType(wb.widgets.gChild(0), graphV)
        d = CType(g.gChild(0), dsoV)
        Using bmp As New Bitmap(800, 600), gr As Graphics = Graphics.FromImage(bmp)
            For n As Integer = 1 To 2
                wb.widgets._Paintimg(gr)
                wb.widgets._PaintImgF(gr)
            Next
            g.selch = g.ch(0) : g.selchn = 0 : g.persist = 1
            g.ch(0).cntmid = 1200
            d.updatescr()
            gr.Clear(Color.White)
            d.doPersist(gr, 16)
            Dim low As Integer = 0
            For Each i As Integer In {0, 5, 40, 70, 100}
                Dim y As Double = d.valToScrY(0, g.ch(0).forx(i))
                If y >= d.grid.Bottom Then low += 1
                Dim p As Color = bmp.GetPixel(d.grid.Left + 2 * i, CInt(Math.Min(d.grid.Bottom - 1, y)))
                Assert.True(p.B > 200 And p.R < 200 And p.G < 200, i & ": " & p.ToString)
            Next
            Assert.True(low > 0)
        End Using
    End Sub

    <Fact>
    Public Sub TerminalClearsAndPlacesTheCaretOnTextLines()
        Dim t As New textV
        t._fromXML(Nothing)
        t.tt.Size = New Size(100, 200)
        t.tt.CreateControl()
        Dim feed = Sub(s As String)
                       For Each c As Char In s
                           extd.terminalIn(extd.termIdx) = CByte(AscW(c))
                           extd.termIdx = (extd.termIdx + 1) Mod 1000
                       Next
                       t._PaintF(Nothing)
                   End Sub
        extd.termIdx = 0
        feed("abc")
        Assert.Equal("abc", t.tt.Text)
        ' Clear, then new text: only the new text shows.
        For Each mi As MenuItem In t.tt.ContextMenu.MenuItems
            If mi.Text = "Clear" Then mi.PerformClick()
        Next
        Assert.Equal("", t.tt.Text)
        feed("de")
        Assert.Equal("de", t.tt.Text)
        ' A line wider than the box, a second line, then column 3 of row 1.
        t.tt.Text = New String("w"c, 60) & vbCrLf & "second"
        feed(ChrW(2) & ChrW(3) & ChrW(1) & "X")
        Assert.Equal("secXond", t.tt.Lines(1))
        Assert.Equal(New String("w"c, 60), t.tt.Lines(0))
    End Sub

    <Fact>
    Public Sub ValueListHoverStopsAtItsLastRow()
        frameView("")
        Dim key As String = StringTable.GetString(1354173305)
        Dim x As New extra
        x.overview.Add(0)
        extd.obj(key) = x
        Dim v As New viewvalV
        extd.obj.Remove(key)
        v.scrR = New Rectangle(0, 0, 300, 200)
        v.scrP = {New Point(0, 0), New Point(100, 0), New Point(150, 0), New Point(250, 0)}
        v._updateRect(v.scrR)
        Dim h As Integer = v.fontP.Height
        Assert.True(extd.ch.Count > 1)
        Assert.Equal(100, v._doMove(New Point(120, h + 1)).code)
        Assert.Null(v._doMove(New Point(120, 2 * h + 1)))
    End Sub

    <Fact>
    Public Sub EditorLooksUpAfterAnEntryIsRemoved()
        frameView("")
        Dim old As Object = extd.editor
        Try
            Dim ed As New editorV
            For Each n As String In {"adc", "ch1"}
                Dim c As New editCh
                c.parse(n)
                ed.ch.Add(c) : ed.numch += 1
            Next
            ed.rmEdit(0)
            Assert.Equal(0, ed.lookup("ch1"))
            Dim ex As Exception = Assert.Throws(Of Exception)(Function() ed.lookup("adc"))
            Assert.Contains("adc", ex.Message)
        Finally
            extd.editor = old
        End Try
    End Sub

    <Fact>
    Public Sub TabPaintsWithAPageIndexPastItsPages()
        Dim tv As New tabV
        tv.gChild = New List(Of wc) From {New tabPageV, New tabPageV}
        Dim page As Integer = 1
        tv.getFunc = Function(vp As Integer, md As Integer) page
        Using bmp As New Bitmap(100, 100), gr As Graphics = Graphics.FromImage(bmp)
            tv._PaintImgF(gr)
            page = 5
            tv._Paintimg(gr)
            Assert.Null(Record.Exception(Sub() tv._PaintImgF(gr)))
            ' Hovering it still reports the tab.
            tv.scrR = New Rectangle(0, 0, 100, 100)
            tv.labelstr = "" : tv.parselabel(0)
            Assert.Same(tv, tv._doMove(New Point(50, 50)).target)
        End Using
    End Sub

    <Fact>
    Public Sub LogicViewDrawsMoreBitChangesThanItsFirstBuffer()
        Dim wb As WidgetBgnd = frameView("")
        Dim g As graphV = CType(wb.widgets.gChild(0), graphV)
        g.numbits = 32
        Dim l As New lsaV With {.mygraph = g, .grid = New Rectangle(0, 0, 1700, 400)}
        g.selch = g.ch(0) : g.leftx = 0 : g.rightx = 800
        g.selch.ext.bitStr = "[0]"
        ReDim g.selch.forx(800)
        For i As Integer = 0 To 800 : g.selch.forx(i) = i Mod 2 : Next
        Using bmp As New Bitmap(1700, 400), gr As Graphics = Graphics.FromImage(bmp)
            l.drawGraph(gr)
        End Using
        ' Bit 0 changes at each of points 1 to 800: a start point, two points a change, an end.
        Assert.Equal(2 * 800 + 2, l.lpts.Length)
        Assert.Equal(2 * 800, l.lpts(2 * 800 + 1).X)
    End Sub
End Class
