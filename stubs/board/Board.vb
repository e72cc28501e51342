' Stand-in for the oscilloscope board and its firmware. It talks the host's serial protocol
' (vplib/src: PData.Send/decodeInput/ioreadcfg/doPacket, PCom, PropIO; getframe and doeeprom
' in propscope.DeviceIO.vb) over a pseudo-terminal, and samples a test signal instead of real inputs.
'   mono board.exe [--link /tmp/ttyBOARD] [--signal sine|square|triangle] [--freq HZ] [--amp CODE] [--baud N]
' Every command and write from the host is logged to stdout.
Imports System.Text

Module Board
  ' Hub memory layout that the config reply reports: the frame array (type 2) is array 0, the
  ' variables array (type 1) array 1. Host writes land in hub memory, so the frame registers the
  ' host sets at qsptr-4..qsptr+20 and the variables it sets come back in every packet.
  Const QSPTR As Integer = &H1000, QSN As Integer = 1081, QSLEN As Integer = QSN * 4
  Const VARPTR As Integer = &H2200, VARN As Integer = 16, VARLEN As Integer = VARN * 4
  Const DBPTR As Integer = &H7000, PROPCLK As Integer = 80000000
  ' Sample words from frame offset 36 up to the four core counters in the last 16 bytes.
  Const SAMPLES As Integer = (QSLEN - 36 - 16) \ 4, ROLLSAMPLES As Integer = (QSLEN - 36) \ 4
  Const MB As Byte = &HE1
  Private ReadOnly regNames() As String = {"trigger position", "m1", "v1", "v2", "m2", "mode", "framects"}

  Private hub(65539) As Byte
  Private signal As String = "sine", freq As Double = 1000, amp As Integer = 400, baud As Integer = 1000000
  Private hubLock As New Object
  Private cfgWanted, streaming, restart As Boolean
  Private clock As Stopwatch = Stopwatch.StartNew
  Private due, frameAt, streamT As Double
  Private frameCount, seq As Integer

  Sub Main(ByVal args() As String)
    Dim link As String = "/tmp/ttyBOARD"
    If args.Length Mod 2 = 1 Then Usage()
    For i As Integer = 0 To args.Length - 2 Step 2
      Select Case args(i)
        Case "--link" : link = args(i + 1)
        Case "--signal" : signal = args(i + 1)
        Case "--freq" : freq = Val(args(i + 1))
        Case "--amp" : amp = CInt(args(i + 1))
        Case "--baud" : baud = CInt(args(i + 1))
        Case Else : Usage()
      End Select
    Next
    If Array.IndexOf({"sine", "square", "triangle"}, signal) < 0 Then Usage()
    ' Sample spacing until the host writes one.
    SetLong(QSPTR + 20, 1000)
    frameAt = -1
    Console.WriteLine(Pty.OpenPty(link))
    Console.WriteLine("linked at {0}; {1} {2} Hz, amplitude {3} codes, {4} baud", link, signal, freq, amp, baud)
    AddHandler Console.CancelKeyPress, Sub() Pty.RemoveLink(link)
    Dim listener As New Thread(AddressOf Listen)
    listener.IsBackground = True
    listener.Start()
    While True
      If cfgWanted Then cfgWanted = False : SendConfig()
      If streaming Then SendSegment() Else Thread.Sleep(5)
    End While
  End Sub

  Sub Usage()
    Console.Error.WriteLine("usage: board.exe [--link PATH] [--signal sine|square|triangle] [--freq HZ] [--amp CODE] [--baud N]")
    Environment.Exit(2)
  End Sub

  ''' <summary>
  ''' Reads the host's 8-byte records: 00, address low, address high, Int32 value, FF.
  ''' </summary>
  Sub Listen()
    Dim buf(4095) As Byte
    Dim rec As New List(Of Byte)
    While True
      Dim n As Integer = Pty.Read(buf)
      If n <= 0 Then Thread.Sleep(10) : Continue While
      For i As Integer = 0 To n - 1 : rec.Add(buf(i)) : Next
      While rec.Count >= 8
        If rec(0) <> 0 OrElse rec(7) <> &HFF Then
          Console.WriteLine("skipped byte {0:X2}", rec(0))
          rec.RemoveAt(0)
          Continue While
        End If
        Dim addr As Integer = rec(1) Or (CInt(rec(2)) << 8)
        Dim v As Integer = BitConverter.ToInt32(rec.GetRange(3, 4).ToArray, 0)
        rec.RemoveRange(0, 8)
        If addr = 0 Then Command(v) Else Poke(addr, v)
      End While
    End While
  End Sub

  Sub Command(ByVal c As Integer)
    Dim what As String = "unknown"
    Select Case c
      Case 0 : what = "trigger off"
      Case 1 : what = "memory read (not answered)"
      Case 2 : what = "start streaming" : streaming = True : restart = True
      Case 3 : what = "apply frame registers"
      Case 4 : what = "config request" : cfgWanted = True
      Case 7 : what = "stop streaming" : streaming = False
    End Select
    Console.WriteLine("cmd {0}: {1}", c, what)
  End Sub

  Sub Poke(ByVal addr As Integer, ByVal v As Integer)
    SyncLock hubLock
      SetLong(addr, v)
    End SyncLock
    Dim k As Integer = addr - QSPTR + 4
    Dim what As String = ""
    If k Mod 4 = 0 AndAlso k >= 0 AndAlso k \ 4 < regNames.Length Then what = "qsptr" & (k - 4).ToString("+0;-0") & " " & regNames(k \ 4)
    If addr >= VARPTR AndAlso addr < VARPTR + VARLEN Then what = "var " & (addr - VARPTR) \ 4
    Console.WriteLine("write {0:X4} ({1}) = {2}", addr, what, v)
  End Sub

  ''' <summary>
  ''' Repeats marker E5 + config block past 4200 bytes, then one more marker, so that the host
  ''' finds three equally spaced markers in the first 4000 bytes it scans.
  ''' </summary>
  Sub SendConfig()
    Dim block() As Byte = ConfigBlock()
    Dim out As New List(Of Byte)
    Do
      out.AddRange(Marker(&HE5))
      out.AddRange(Escape(block, 0, block.Length))
    Loop Until out.Count > 4200
    out.AddRange(Marker(&HE5))
    Send(out)
    Console.WriteLine("config sent: block {0} bytes, {1} bytes in all", block.Length, out.Count)
  End Sub

  Function ConfigBlock() As Byte()
    Dim m As New MemoryStream
    Dim w As New BinaryWriter(m)
    ' Conduit state 6; array j's type sits in bits 8+3j..10+3j.
    w.Write(6 Or (2 << 8) Or (1 << 11))
    w.Write(QSPTR) : w.Write(QSN)
    w.Write(VARPTR) : w.Write(VARN)
    For j As Integer = 2 To 7 : w.Write(0) : w.Write(0) : Next
    w.Write(DBPTR) : w.Write(PROPCLK)
    Entry(w, Eeprom())
    ' The frame channel comes first; channel 1 (var word 0) holds the hardware setting that the
    ' host writes and the packets echo; the mode-1 code uses channels 3, 4, 7, 8, 9 and 10.
    Entry(w, Encoding.ASCII.GetBytes(String.Join(vbCrLf, {
      String.Format("title: board stand-in, {0} {1} Hz", signal, freq),
      "cfg: adc,hwcfg,trig,vcenter,vwidth,P1(decode=adc[16..23]),status,dacon,ch1(decode=adc[0..9]),vanddac(decode=adc[10..19]),Vsense(decode=adc[12..19])"})))
    Return m.ToArray
  End Function

  ''' <summary>
  ''' An entry is its length plus one (UInt16, low byte first) and then its characters.
  ''' </summary>
  Sub Entry(ByVal w As BinaryWriter, ByVal s() As Byte)
    w.Write(CUShort(s.Length + 1))
    w.Write(s)
  End Sub

  ''' <summary>
  ''' The EEPROM block doeeprom reads: Int32 calibration codes at 0x18-0x6C, as ccurve.init takes
  ''' them (each range's code at +full scale at its first offset, 892; at -full scale 12 bytes on,
  ''' 132; at 0 V in the four shared words from 0x60, 512), and the card name at 0x80.
  ''' </summary>
  Function Eeprom() As Byte()
    Dim e(159) As Byte
    For Each off As Integer In {&H18, &H1C, &H30, &H34, &H48, &H4C}
      BitConverter.GetBytes(892).CopyTo(e, off)
      BitConverter.GetBytes(132).CopyTo(e, off + 12)
    Next
    For off As Integer = &H60 To &H6C Step 4
      BitConverter.GetBytes(512).CopyTo(e, off)
    Next
    Encoding.ASCII.GetBytes("board stand-in").CopyTo(e, &H80)
    Return e
  End Function

  ''' <summary>
  ''' One segment: the packet, with a 0x1A filler before every 1020th clean byte, closed by marker
  ''' 1A and a sequence byte. The first segment after command 2 is opened by marker E2.
  ''' </summary>
  Sub SendSegment()
    Dim pkt() As Byte
    SyncLock hubLock
      pkt = Packet()
    End SyncLock
    Dim out As New List(Of Byte)
    If restart Then
      restart = False
      out.AddRange(Marker(&HE2))
      out.Add(CByte(seq And &H7F))
    End If
    For c As Integer = 0 To pkt.Length - 1 Step 1020
      If c > 0 Then out.Add(&H1A)
      out.AddRange(Escape(pkt, c, Math.Min(1020, pkt.Length - c)))
    Next
    seq += 1
    out.AddRange(Marker(&H1A))
    out.Add(CByte(seq And &H7F))
    Send(out)
  End Sub

  ''' <summary>
  ''' The frame array and the variables array as they stand in hub memory, after a new frame is
  ''' sampled when the last one is older than its own span. Frame offset 20 is the sample spacing
  ''' in clocks that the host wrote (negative: roll mode, 1072 words in a row), 32 the frame
  ''' counter, 36 on the sample words, the last 16 bytes the four cores' start counters.
  ''' </summary>
  Function Packet() As Byte()
    Dim da As Integer = GetLong(QSPTR + 20)
    Dim dt As Double = Math.Abs(da) / PROPCLK
    Dim now As Double = clock.Elapsed.TotalSeconds
    If da < 0 Then
      Fill(streamT, dt, ROLLSAMPLES)
      streamT += ROLLSAMPLES * dt
      frameCount += 1
    ElseIf da > 0 AndAlso now - frameAt >= SAMPLES * dt Then
      frameAt = now
      ' With a trigger mode set, a frame starts at the start of a signal period.
      If GetLong(QSPTR + 16) <> 0 AndAlso freq > 0 Then now = Math.Ceiling(now * freq) / freq
      Fill(now, dt, SAMPLES)
      For k As Integer = 0 To 3
        SetLong(QSPTR + QSLEN - 16 + 4 * k, (38 + k) * da)
      Next
      frameCount += 1
    End If
    SetLong(QSPTR + 32, frameCount)
    Dim p(QSLEN + VARLEN - 1) As Byte
    Array.Copy(hub, QSPTR, p, 0, QSLEN)
    Array.Copy(hub, VARPTR, p, QSLEN, VARLEN)
    Return p
  End Function

  ''' <summary>
  ''' Sample word: channel 1's 10-bit code in bits 0-9, channel 2's (the signal a quarter period
  ''' later) in bits 10-19.
  ''' </summary>
  Sub Fill(ByVal t0 As Double, ByVal dt As Double, ByVal n As Integer)
    Dim quarter As Double = If(freq > 0, 0.25 / freq, 0)
    For k As Integer = 0 To n - 1
      Dim t As Double = t0 + k * dt
      SetLong(QSPTR + 36 + 4 * k, Code(t) Or (Code(t + quarter) << 10))
    Next
  End Sub

  Function Code(ByVal t As Double) As Integer
    Dim ph As Double = t * freq - Math.Floor(t * freq)
    Dim y As Double
    Select Case signal
      Case "square" : y = If(ph < 0.5, 1, -1)
      Case "triangle" : y = 4 * Math.Abs((ph + 0.75) Mod 1 - 0.5) - 1
      Case Else : y = Math.Sin(2 * Math.PI * ph)
    End Select
    Return Math.Max(0, Math.Min(1023, CInt(512 + amp * y)))
  End Function

  Function Marker(ByVal code As Byte) As Byte()
    Return {MB, MB, MB, MB, MB, MB, MB, code}
  End Function

  ''' <summary>
  ''' Every four literal E1 bytes go out as marker E7, so seven E1 never appear in a row.
  ''' </summary>
  Function Escape(ByVal d() As Byte, ByVal start As Integer, ByVal count As Integer) As List(Of Byte)
    Dim o As New List(Of Byte)
    Dim run As Integer
    For i As Integer = start To start + count - 1
      If d(i) = MB Then
        run += 1
        If run = 4 Then o.AddRange(Marker(&HE7)) : run = 0
      Else
        For k As Integer = 1 To run : o.Add(MB) : Next
        run = 0
        o.Add(d(i))
      End If
    Next
    For k As Integer = 1 To run : o.Add(MB) : Next
    Return o
  End Function

  ''' <summary>
  ''' Writes and then waits as long as the bytes take at the baud rate (11 bit times a byte).
  ''' </summary>
  Sub Send(ByVal out As List(Of Byte))
    Pty.Write(out.ToArray, out.Count)
    due = Math.Max(due, clock.Elapsed.TotalSeconds) + out.Count * 11.0 / baud
    Dim wait As Double = due - clock.Elapsed.TotalSeconds
    If wait > 0 Then Thread.Sleep(CInt(wait * 1000))
  End Sub

  Sub SetLong(ByVal addr As Integer, ByVal v As Integer)
    BitConverter.GetBytes(v).CopyTo(hub, addr)
  End Sub

  Function GetLong(ByVal addr As Integer) As Integer
    Return BitConverter.ToInt32(hub, addr)
  End Function
End Module
