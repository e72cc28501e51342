Imports System.IO
Imports System.Reflection

''' <summary>
''' Board I/O: the device's byte stream through PCom's own receive handler and PData's decoders,
''' and the stop command through PropIO.
''' </summary>
Public Class commsTests
    Implements IDisposable

    ''' <summary>
    ''' PCom with the serial line replaced by a byte queue: Feed runs PCom's receive handler on the
    ''' given bytes; flushed records and Close are logged.
    ''' </summary>
    Private Class FedPort : Inherits PCom
        Private pending As New List(Of Byte)
        Public log As New List(Of String)
        Public Sub Feed(ByVal bytes As IEnumerable(Of Byte))
            pending.AddRange(bytes)
            GetType(PCom).GetMethod("SerialDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Me, New Object() {Nothing, Nothing})
        End Sub
        Public Overrides Function Read(ByVal buffer() As Byte, ByRef offset As Integer) As Integer
            Dim n As Integer = pending.Count
            pending.CopyTo(0, buffer, offset, n)
            pending.Clear()
            Return n
        End Function
        Public Overrides Sub Flush()
            log.Add(BitConverter.ToString(bout, 0, BOEnd))
            MyBase.Flush()
        End Sub
        Public Overrides Sub Close()
            log.Add("close")
        End Sub
        Public Overrides Sub Open(ByVal portN As String, ByVal baud As Integer)
            log.Add("open " & portN)
        End Sub
    End Class

    Private ReadOnly oldCom As PData, oldMf As Form
    Private p As New FedPort

    Public Sub New()
        If extd Is Nothing Then vplib.Globals.init()
        oldCom = com : oldMf = mf
        com = p
        pio = New PropIO
        ' The status bar and title are the main window's; a plain form stands in for it here.
        If mf Is Nothing Then mf = New Form
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        com = oldCom : mf = oldMf
        extd.mode = 0
    End Sub

    Private Shared Function Mark(ByVal code As Byte) As Byte()
        Return {&HE1, &HE1, &HE1, &HE1, &HE1, &HE1, &HE1, code}
    End Function

    ''' <summary>
    ''' The device's framing of clean bytes: four literal E1 go out as marker E7; with fill, a 1A
    ''' filler goes before every 1020th clean byte.
    ''' </summary>
    Private Shared Function Wire(ByVal clean() As Byte, ByVal fill As Boolean) As List(Of Byte)
        Dim o As New List(Of Byte)
        Dim i As Integer
        While i < clean.Length
            If fill AndAlso i > 0 AndAlso i Mod 1020 = 0 Then o.Add(&H1A)
            If i + 3 < clean.Length AndAlso clean(i) = &HE1 AndAlso clean(i + 1) = &HE1 AndAlso clean(i + 2) = &HE1 AndAlso clean(i + 3) = &HE1 Then
                o.AddRange(Mark(&HE7)) : i += 4
            Else
                o.Add(clean(i)) : i += 1
            End If
        End While
        Return o
    End Function

    ''' <summary>
    ''' Config block: conduit state 6 with array j of types(j) and counts(j) longs, dbptr four E1
    ''' bytes, the clock, then each entry as its length plus one (UInt16) and its characters.
    ''' </summary>
    Private Shared Function Block(ByVal types() As Integer, ByVal counts() As Integer, ByVal propclk As Integer, ByVal ParamArray entries() As String) As Byte()
        Dim m As New MemoryStream
        Dim w As New BinaryWriter(m)
        Dim word As Integer = 6
        For j As Integer = 0 To types.Length - 1 : word = word Or (types(j) << (8 + 3 * j)) : Next
        w.Write(word)
        For j As Integer = 0 To 7
            w.Write(&H1000 * (j + 1)) : w.Write(If(j < counts.Length, counts(j), 0))
        Next
        w.Write(&HE1E1E1E1) : w.Write(propclk)
        For Each e As String In entries
            w.Write(CUShort(e.Length + 1)) : w.Write(System.Text.Encoding.ASCII.GetBytes(e))
        Next
        Return m.ToArray
    End Function

    ''' <summary>
    ''' The reply to command 4: marker E5 and the block, repeated past 4200 bytes, then one more
    ''' marker. With other, the copies alternate between block and other.
    ''' </summary>
    Private Shared Function ConfigReply(ByVal blk() As Byte, Optional ByVal other() As Byte = Nothing) As List(Of Byte)
        Dim o As New List(Of Byte)
        Dim n As Integer
        Do
            o.AddRange(Mark(&HE5))
            o.AddRange(Wire(If(other IsNot Nothing AndAlso n Mod 2 = 1, other, blk), False))
            n += 1
        Loop Until o.Count > 4200
        o.AddRange(Mark(&HE5))
        Return o
    End Function

    ''' <summary>
    ''' One packet k for arrays frame (366 longs), variables (4) and extra (1): frame word 8 is the
    ''' frame counter k+1, words 9 and 10 are 1000+k and 2000+k; the variables are 100+k, &amp;H1A,
    ''' four E1 bytes and 300+k; the extra long is 400+k.
    ''' </summary>
    Private Shared Function Packet(ByVal k As Integer) As Integer()
        Dim w(366 + 4 + 1 - 1) As Integer
        For i As Integer = 0 To 365 : w(i) = i : Next
        w(8) = k + 1 : w(9) = 1000 + k : w(10) = 2000 + k
        w(366) = 100 + k : w(367) = &H1A : w(368) = &HE1E1E1E1 : w(369) = 300 + k
        w(370) = 400 + k
        Return w
    End Function

    Private Shared Function Segment(ByVal start As Byte, ByVal ParamArray pk()() As Integer) As List(Of Byte)
        Dim clean As New List(Of Byte)
        For Each w As Integer() In pk
            For Each v As Integer In w : clean.AddRange(BitConverter.GetBytes(v)) : Next
        Next
        Dim o As New List(Of Byte)(Mark(start))
        o.Add(1)
        o.AddRange(Wire(clean.ToArray, True))
        Return o
    End Function

    Private Sub FeedInChunks(ByVal bytes As List(Of Byte), ByVal size As Integer)
        For i As Integer = 0 To bytes.Count - 1 Step size
            p.Feed(bytes.GetRange(i, Math.Min(size, bytes.Count - i)))
        Next
    End Sub

    <Fact>
    Public Sub ConfigReplyAndPacketStreamDecodeIntoChannels()
        ' The buffer setting's default (doSettings reads it from My.Settings).
        extd.changeBufferSize("Auto")
        Dim blk() As Byte = Block({2, 1, 5}, {366, 4, 1}, 80000000, "title: t" & vbCrLf & "cfg: frame,ex,a,b,c,d", "cname: c")
        p.iomode = PData.iom.ReadCfg
        p.Feed(ConfigReply(blk))
        Assert.Equal({"title: t", "cfg: frame,ex,a,b,c,d", "cname: c"}, p.cfg)
        Assert.Equal(6, pio.conduitstate)
        Assert.Equal({2, 1, 5}, extd.array.Select(Function(a) a.type).ToArray)
        Assert.Equal({&H1000, &H2000, &H3000}, extd.array.Select(Function(a) a.propPtr).ToArray)
        Assert.Equal(1464 + 16 + 4, extd.wirePacketLen)
        Assert.Equal(&HE1E1E1E1, extd.dbptr)
        Assert.Equal(80000000, extd.propclk)
        Assert.Equal(&H2000, extd.varptr)

        ' What docfg and finishcfg do with the config.
        extd.cfgstr = p.cfg
        extd.changePacketSize()
        Dim names() As String = {"a", "b", "c", "d"}
        Assert.Equal(6, extd.numCh)
        Assert.True(extd.lookup("frame").isframe)

        ' Junk before the start marker is dropped; chunks split markers and escapes.
        p.iomode = PData.iom.ReadData
        Dim s As List(Of Byte) = Segment(&HE2, Packet(0), Packet(1))
        s.InsertRange(0, {5, 6, 7})
        s.AddRange(Segment(&H1A, Packet(2), Packet(3)).Take(900))
        s.AddRange(Segment(&H1A, Packet(4)))
        s.AddRange(Mark(&H1A)) : s.Add(2)
        s.AddRange(New Byte(15) {})
        FeedInChunks(s, 701)
        ' Packets 2 and 3 were cut short, so their segment (900 bytes up to the next marker) is bad.
        Assert.Equal(1, pio.rxBadSync)
        Dim last() As Integer = Packet(4)
        For i As Integer = 0 To 3
            Assert.Equal(CDbl(last(366 + i)), extd.getVal(extd.lookup(names(i))))
        Next
        Assert.Equal(CDbl(last(370)), extd.getVal(extd.lookup("ex")))
        Assert.Equal(last(9), extd.qsdata(0))
        Assert.Equal(last(10), extd.vals(extd.nowintidx + 4))
        ' The two packets of the first segment went one row apart, before packet 4.
        Assert.Equal(Packet(1)(366), extd.vals(extd.nowintidx - extd.intspacket))
        Assert.Equal(Packet(0)(369), extd.vals(extd.nowintidx - 2 * extd.intspacket + 3))

        ' Single shot on a frame trigger: a new frame stops the board, and the rest of that packet
        ' still decodes.
        extd.framegraph = New graphV
        extd.framegraph.tr.runMode = Trigger.runModeE.singleshot
        extd.frametriggered = True
        s = Segment(&H1A, Packet(5), Packet(6))
        s.AddRange(Mark(&H1A)) : s.Add(2)
        s.AddRange(New Byte(15) {})
        FeedInChunks(s, 701)
        extd.frametriggered = False : extd.framegraph = Nothing
        Assert.Contains("close", p.log)
        last = Packet(6)
        For i As Integer = 0 To 3
            Assert.Equal(CDbl(last(366 + i)), extd.getVal(extd.lookup(names(i))))
        Next
        Assert.Equal(CDbl(last(370)), extd.getVal(extd.lookup("ex")))
        Assert.Equal(Packet(5)(366), extd.vals(extd.nowintidx - extd.intspacket))
    End Sub

    <Fact>
    Public Sub StreamGoesOnAfterTheLineFilledWhileNothingRead()
        ' The board stand-in on a pseudo-terminal (test.sh preloads the serial shim); PCom opens it as Connect does.
        Dim link As String = Path.Combine(Path.GetTempPath(), "ttyTEST" & Process.GetCurrentProcess.Id)
        Dim board As Process = Process.Start("mono", String.Format("""{0}"" --link {1}", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/bin/board.exe"), link))
        Dim port As New PCom
        Try
            While Not File.Exists(link) : Threading.Thread.Sleep(50) : End While
            com = port
            port.Open(link, 1000000)
            port.iomode = PData.iom.doNothing
            port.Send(-1, 2, True)
            ' The board streams until the line is full, while nothing reads it.
            Threading.Thread.Sleep(1000)
            port.iomode = PData.iom.ReadData
            Threading.Thread.Sleep(500)
            Dim got As Long = pio.bytesRcv
            Threading.Thread.Sleep(500)
            Assert.True(pio.bytesRcv > got)
        Finally
            port.Close()
            board.Kill()
            File.Delete(link)
        End Try
    End Sub

    <Fact>
    Public Sub MemoryReplyIsCopiedFromAfterItsLengthWord()
        ' The request, command 1, goes out to the board (no board answers here, so nothing is shown).
        extd.running = False : extd.memptr = &H100 : extd.connected = True
        Try
            pio.getMem()
            Assert.Contains(BitConverter.ToString(New Byte() {0, 0, 0, 1, 0, 0, 0, &HFF}), p.log)
        Finally
            extd.running = True : extd.memptr = 0 : extd.connected = False
        End Try
        ' Reply to command 1: a length word counting itself, then the memory; three copies behind
        ' E4 markers, after some bytes still coming from before.
        extd.changeBufferSize("Auto")
        Dim mem(99) As Byte
        For i As Integer = 0 To 99 : mem(i) = CByte((i * 7 + 3) Mod 256) : Next
        Dim s As New List(Of Byte)({5, 6, 7})
        For k As Integer = 0 To 2
            s.AddRange(Mark(&HE4)) : s.AddRange(BitConverter.GetBytes(104)) : s.AddRange(mem)
        Next
        p.iomode = PData.iom.ReadMem
        p.Feed(s)
        Assert.Equal(PData.iom.doNothing, CType(p.iomode, PData.iom))
        Assert.Equal(100, pio.memlen)
        Dim got(99) As Byte
        Buffer.BlockCopy(extd.vals, 0, got, 0, 100)
        Assert.Equal(mem, got)
    End Sub

    <Fact>
    Public Sub ConnectInMode0ReportsTheConnection()
        Dim settings As Configuration.ApplicationSettingsBase = CType(GetType(PCom).Assembly.GetType("vplib.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        Dim oldport As Object = settings("port"), oldbaud As Object = settings("baud"), oldtabs As TabControl = vplib.Globals.gtabs
        Dim oldgraphs As New List(Of graphV)(extd.allgraphs)
        ' The board answers with the config already applied, so nothing is reconfigured.
        extd.mode = 0 : extd.connected = False
        settings("port") = "ttyT"
        p.cfg = {"cfg: a"} : extd.cfgcurrent = p.cfg : pio.conduitstate = 7
        vplib.Globals.gtabs = New TabControl
        vplib.Globals.gtabs.TabPages.Add(New TabPage) : vplib.Globals.gtabs.TabPages.Add(New TabPage)
        vplib.Globals.gtabs.SelectedIndex = 1
        extd.allgraphs.Clear()
        Try
            Assert.True(pio.startIO(0))
            Assert.True(extd.connected)
            Assert.Contains("open ttyT", p.log)
        Finally
            settings("port") = oldport : settings("baud") = oldbaud : vplib.Globals.gtabs = oldtabs
            extd.allgraphs.AddRange(oldgraphs)
            extd.connected = False : extd.loaded = False : extd.cfgcurrent = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub ConfigNeedsThreeEqualCopiesAndSaneCounts()
        Dim blk() As Byte = Block({2, 1}, {1081, 4}, 80000000, "cfg: a")
        p.iomode = PData.iom.ReadCfg
        ' Copies of two lengths never give three equally spaced markers.
        p.Feed(ConfigReply(blk, Block({2, 1}, {1081, 4}, 80000000, "cfg: ab")))
        Assert.Null(p.cfg)
        ' A count outside 0 to inMax\4 longs fails the parse.
        p.Feed(ConfigReply(Block({2, 1}, {1081, -1}, 80000000, "cfg: a")))
        Assert.Null(p.cfg)
        ' Nothing is scanned until more than 4000 bytes have come.
        Dim reply As List(Of Byte) = ConfigReply(blk)
        p.Feed(reply.Take(4000))
        Assert.Null(p.cfg)
        p.Feed(reply.Skip(4000))
        Assert.Equal({"cfg: a"}, p.cfg)
        ' In mode 1 the first entry is the EEPROM image, kept whole.
        extd.mode = 1
        Dim eeprom As String = "card" & vbCrLf & New String("e"c, 150)
        p.iomode = PData.iom.ReadCfg : p.cfg = Nothing
        p.Feed(ConfigReply(Block({2, 1}, {1081, 4}, 80000000, eeprom, "title: t" & vbCrLf & "cfg: a")))
        Assert.Equal({eeprom, "title: t", "cfg: a"}, p.cfg)
    End Sub

    <Fact>
    Public Sub CalibrationCurveJoinsTheEepromCodes()
        Dim e(159) As Byte
        Dim c As New ccurve
        ' An unprogrammed card gives the nominal line: code 512 is 0 V, code 0 is -full scale.
        c.init(e, 4.1, &H30, &H3C, &H60)
        Assert.Equal(0.0, c.map(512))
        Assert.Equal(-4.1, c.map(0), 9)
        BitConverter.GetBytes(900).CopyTo(e, &H30)
        BitConverter.GetBytes(100).CopyTo(e, &H3C)
        BitConverter.GetBytes(600).CopyTo(e, &H60)
        c.init(e, 4.1, &H30, &H3C, &H60)
        Assert.Equal(4.1, c.map(900), 9)
        Assert.Equal(0.0, c.map(600))
        Assert.Equal(-4.1, c.map(100), 9)
        Assert.Equal(-4.1 / 2, c.map(350), 9)
    End Sub

    <Fact>
    Public Sub StopSendsCommand7BeforeClosing()
        extd.connected = True
        pio.doStopIO()
        ' Record: 00, address 0 (two bytes), value 7 (Int32 LE), FF.
        Dim rec() As Byte = {0, 0, 0, 7, 0, 0, 0, &HFF}
        Assert.Equal({BitConverter.ToString(rec), "close"}, p.log.ToArray)
        Assert.False(extd.connected)
    End Sub
End Class
