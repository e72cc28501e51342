Imports System.IO
Imports System.Configuration

''' <summary>
''' File > Save, Edit > Copy and View > Stream through fileio's own writers and readers.
''' </summary>
Public Class fileioTests
    Implements IDisposable

    ''' <summary>
    ''' The mode, the bufferL setting and the main form are saved here and put back in Dispose.
    ''' </summary>
    Private ReadOnly oldmode As Integer, oldbuf As Object, oldmf As Form

    Public Sub New()
        If extd Is Nothing Then vplib.Globals.init()
        ' running is cleared because errmsg reports only while running; the tests read results
        ' from extd instead.
        oldmode = extd.mode : oldbuf = settings("bufferL") : oldmf = vplib.Globals.mf
        ' errmsg reports only while running; the tests read the outcome from extd instead.
        extd.running = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' running and infile are set to fixed values rather than saved ones, and the main form is
        ' disposed only if a test replaced it.
        extd.mode = oldmode : extd.running = True : extd.infile = False
        settings("bufferL") = oldbuf
        If vplib.Globals.mf IsNot oldmf Then vplib.Globals.mf.Dispose() : vplib.Globals.mf = oldmf
    End Sub

    Private Shared ReadOnly Property settings() As ApplicationSettingsBase
        Get
            ' The settings object is reached by reflection: the type is looked up by name in
            ' fileio's assembly and its shared Default property is read.
            Return CType(GetType(fileio).Assembly.GetType("vplib.My.MySettings").GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        End Get
    End Property

    ''' <summary>
    ''' Channels from a config's variable words and names, the buffer sized by the settings, and
    ''' npk packets received. Returns a copy of the buffer.
    ''' </summary>
    Private Function loadData(ByVal varlen As Integer, ByVal npk As Integer, ByVal ParamArray names() As String) As Integer()
        settings("bufferL") = "4"
        extd.array.Clear()
        extd.qslen = 0 : extd.tvlen = 0 : extd.varlen = varlen
        extd.channelList = New List(Of String)(names)
        ' doSettings applies the four-unit buffer. changePacketSize then sizes packets from an
        ' 8-byte wire packet, 2000000 baud and a 0.01 time frame.
        vplib.Globals.doSettings()
        extd.wirePacketLen = 8 : extd.connectbaud = 2000000 : extd.timeFrame = 0.01
        extd.changePacketSize()
        For i As Integer = 0 To extd.maxInts
            ' Each word gets (i*37) mod 1001 - 500, which lies in -500..500 and varies from word
            ' to word, so a value read from the wrong word shows up: i=0 gives -500 and i=14 gives
            ' 18.
            extd.vals(i) = (i * 37) Mod 1001 - 500
        Next
        extd.nowintidx = npk * extd.intspacket
        ' A copy is returned because reading a file back overwrites extd.vals.
        Return CType(extd.vals.Clone, Integer())
    End Function

    Private Function showGraph(ByVal view As String) As graphV
        Dim g As New graphV
        g.numpts = 500 : g.viewS = view : g.timescale = 0.001
        ' This graph is left as the only one in allgraphs, so the writers see just its channels.
        extd.allgraphs.Clear() : extd.allgraphs.Add(g)
        Return g
    End Function

    <Fact>
    Public Sub SavedTextDataAndItsAppendsReadBack()
        ' Mode 2: mode 0 writes a config that needs the main form's tabs, and mode 1 writes the
        ' frame and reads back through the propscope form. opencsv titles the main window.
        extd.mode = 2
        vplib.Globals.mf = New Form
        ' sampleI is taken as the save step, so only every inc-th packet becomes a row. With
        ' inc=1, the first save writes packets 0..2 (npk=3), and the append writes packets 3 and 4
        ' (more=2).
        Dim inc As Integer = CInt(settings("sampleI"))
        For Each t As Tuple(Of String, String) In {Tuple.Create(",", "[var1,var2,var3]"), Tuple.Create(vbTab, "[var2]")}
            Dim npk As Integer = 2 * inc + 1, more As Integer = inc + 1
            Dim orig() As Integer = loadData(12, npk)
            Dim g As graphV = showGraph(t.Item2)
            ' Each shown channel's word position within its 3-word packet, used to find the
            ' expected value in orig.
            Dim offs() As Integer = g.ch.Select(Function(c) c.ext.boffset).ToArray
            Dim f As String = Path.GetTempFileName
            extd.savealll = 0
            ' savealll starts at 0 so the first save covers everything; the second call, with
            ' False, appends only packets newer than savealll and leaves savealll equal to
            ' nowintidx.
            fileio.savecsv(f, t.Item1, True, True)
            ' The stream's append: the packets that came in since.
            extd.nowintidx += more * 3
            fileio.savecsv(f, t.Item1, True, False)
            Assert.Equal(extd.nowintidx, extd.savealll)
            Dim pk As New List(Of Integer)
            For k As Integer = 0 To npk - 1 Step inc : pk.Add(k) : Next
            For k As Integer = 0 To more - 1 Step inc : pk.Add(npk + k) : Next

            ' Rows read back are laid out 3 words apart, whatever the number of saved channels,
            ' with channel j at word j of row r.
            fileio.opencsv(f, t.Item1)
            Assert.True(extd.infile)
            Assert.Equal(pk.Count * 3, extd.nowintidx)
            For r As Integer = 0 To pk.Count - 1
                For j As Integer = 0 To offs.Length - 1
                    Assert.Equal(orig(pk(r) * 3 + offs(j)), extd.vals(r * 3 + j))
                Next
            Next
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub SavedMatDataReadsBackChannelByChannel()
        ' Three names on two packet words: the third channel is an edit channel, so the packet
        ' stride (2) differs from the channel count (3).
        Dim orig() As Integer = loadData(8, 50, "a", "b", "c")
        Dim offs() As Integer = extd.ch.Select(Function(c) c.boffset).ToArray
        ' The expected row count is one more than the packet count, so 50 packets give 51 rows.
        Dim rows As Integer = extd.nowintidx \ extd.intspacket + 1
        Dim f As String = Path.GetTempFileName
        fileio.savemat(f, True)
        fileio.openmat(f)
        Assert.Equal(3, extd.numCh)
        Assert.Equal(rows * 3, extd.nowintidx)
        For c As Integer = 0 To 2
            Assert.Equal({"a", "b", "c"}(c), extd.ch(c).name)
            For k As Integer = 0 To rows - 1
                ' The source packets are 2 words apart, while the read-back rows hold one word per
                ' channel, 3 apart.
                Assert.Equal(orig(offs(c) + k * 2), extd.vals(c + k * 3))
            Next
        Next

        ' A file from another program may keep a channel as double (type 0) or integer (type 20).
        Using w As New BinaryWriter(File.Create(f))
            ' Each hand-written Level 4 entry has type, 3 rows, 1 column, no imaginary part and
            ' name length 2 (one letter plus terminator), then the name and 3 values as double,
            ' single or Int32.
            For Each c As Tuple(Of String, Integer) In {Tuple.Create("d", 0), Tuple.Create("s", 10), Tuple.Create("n", 20)}
                For Each x As Integer In {c.Item2, 3, 1, 0, 2} : w.Write(x) : Next
                w.Write(c.Item1.ToCharArray) : w.Write(CByte(0))
                For k As Integer = 1 To 3
                    If c.Item2 = 0 Then w.Write(k + 0.25) Else If c.Item2 = 10 Then w.Write(CSng(-k)) Else w.Write(k * 2)
                Next
            Next
        End Using
        fileio.openmat(f)
        Assert.Equal(3, extd.numCh)
        Assert.Equal({"d", "s", "n"}, {extd.ch(0).name, extd.ch(1).name, extd.ch(2).name})
        For k As Integer = 1 To 3
            ' Values come back times 1000 and interleaved per row: 1.25 gives 1250, -1 gives -1000
            ' and 2 gives 2000.
            Assert.Equal({CInt((k + 0.25) * 1000), -k * 1000, k * 2000}, {extd.vals((k - 1) * 3), extd.vals((k - 1) * 3 + 1), extd.vals((k - 1) * 3 + 2)})
        Next
        File.Delete(f)
    End Sub

    <Fact>
    Public Sub BadFilesLoadNothing()
        loadData(12, 10)
        Dim f As String = Path.GetTempFileName
        ' Level 4 headers (type, rows, columns, imaginary, name length) each wrong in one word.
        For Each h() As Integer In {New Integer() {10, 1, 2, 0, 2}, New Integer() {10, 1, 1, 1, 2}, New Integer() {10, 1, 1, 0, 1000}}
            Using w As New BinaryWriter(File.Create(f))
                For Each x As Integer In h : w.Write(x) : Next
                w.Write("x"c) : w.Write(CByte(0)) : w.Write(1.0F)
            End Using
            ' -7 marks the buffer, so an unchanged value shows openmat left the data alone.
            extd.vals(0) = -7
            fileio.openmat(f)
            Assert.Equal(0, extd.numCh)
            Assert.Equal(-7, extd.vals(0))
        Next
        ' A config line without a colon stops opencsv before any data is read.
        extd.mode = 2
        vplib.Globals.mf = New Form
        File.WriteAllLines(f, {"no colon here", "date,time", "sample,time,var1", "samples,s,", "0,0,5"})
        ' infile is cleared first, so only a load that got past the header could set it.
        extd.infile = False
        fileio.opencsv(f, ",")
        Assert.False(extd.infile)
        File.Delete(f)
    End Sub

    <Fact>
    Public Sub ScreenDataCopiedAndSavedAsShown()
        loadData(12, 3000)
        Dim g As graphV = showGraph("[var1,var3]")
        Dim p As New baseGraphV
        p.grid = New Rectangle(0, 0, 400, 100)
        g.mygraph = g : g.plots.Add(p)
        extd.infile = True

        ' getdata gives one tab-separated line per x from leftx to rightx inclusive: a row count
        ' from 0, then each shown channel, with var3 in the third column.
        Dim lines() As String = fileio.getdata().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(g.rightx - g.leftx + 1, lines.Length)
        For r As Integer = 0 To lines.Length - 1
            Dim cols() As String = lines(r).Split(vbTab)
            Assert.Equal(3, cols.Length)
            Assert.Equal(r, CInt(cols(0)))
            Assert.Equal(g.ch(1).forx(g.leftx + r), Val(cols(2)))
        Next

        Dim f As String = Path.GetTempFileName
        ' With False, only the shown data is saved: 2 channels and xl rows, each value times 1000
        ' through CInt.
        fileio.savemat(f, False)
        fileio.openmat(f)
        Assert.Equal(2, extd.numCh)
        For k As Integer = 0 To g.xl - 1
            Assert.Equal(CInt(g.ch(1).forx(g.leftx + k) * 1000), extd.vals(1 + k * 2))
        Next
        File.Delete(f)
    End Sub

    <Fact>
    Public Sub PictureOfTheTabIsFramed()
        Dim tc As New TabControl With {.Size = New Size(300, 200)}
        Dim tp As New TabPage
        Dim pn As New Panel With {.BackColor = Color.Red, .Bounds = New Rectangle(20, 30, 50, 40)}
        tp.Controls.Add(pn) : tc.TabPages.Add(tp)
        vplib.Globals.gtabs = tc
        Dim b As Bitmap = vplib.Globals.makepic()
        ' The picture adds 3 pixels on every side: the WhiteSmoke corner, a black line at x=2, and
        ' the panel shifted by 3. The red pixel is read at the panel's centre (25, 20 into it).
        Assert.Equal(New Size(tp.ClientSize.Width + 6, tp.ClientSize.Height + 6), b.Size)
        Assert.Equal(Color.WhiteSmoke.ToArgb, b.GetPixel(0, 0).ToArgb)
        Assert.Equal(Color.Black.ToArgb, b.GetPixel(2, b.Height \ 2).ToArgb)
        Assert.Equal(Color.Red.ToArgb, b.GetPixel(pn.Left + 3 + 25, pn.Top + 3 + 20).ToArgb)
        ' gtabs is cleared before the control is disposed, so later tests do not reach a disposed
        ' control.
        vplib.Globals.gtabs = Nothing
        tc.Dispose()
    End Sub
End Class
