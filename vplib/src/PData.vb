' Sends command frames and decodes a marker-framed byte stream for subclasses that supply Open,
' Read, Flush and the other port calls. Outgoing commands are built into bout by Send, SendO or
' tbyte and written by the subclass's Flush. Incoming bytes land in b, where a marker is seven
' mbyte bytes followed by a code byte from ioe. recvMdMdM scans a finished read for equally spaced
' markers and passes the payload to ioreadcfg, which builds the array layout in extd, or to ioMem.
' In streaming mode recvSync feeds decodeInput, which strips markers in place, tracks sync and
' hands whole packets to doPacket for splitting by that layout.
Imports System.Windows.Forms
Imports fentanor
Public Class PData

  Dim bufferSize As Integer = 6500
  Dim rdat(bufferSize) As Byte
  Dim timer As Integer

  Protected seenT As Integer
  Public inMode As Integer
  Public iomode As Integer
  Dim scopeTimer, cthunder, cxthunder As Integer
  Public ioMod As Integer
  Private oldIDX As Integer
  ''' <summary>
  ''' Chooses what the subclass's receive handler does with arriving bytes; Open sets KeepClear,
  ''' ioMem sets doNothing and ioreadcfg sets com.iomode back to KeepClear.
  ''' </summary>
  Public Enum iom
    KeepClear
    ReadCfg
    ReadData
    ReadMem
    doNothing
  End Enum
  ''' <summary>
  ''' Code bytes that follow seven mbyte bytes in the stream; a marker with mesc stands for four
  ''' literal mbyte bytes in the data, and decodeInput also accepts the code &amp;HE9.
  ''' </summary>
  Public Enum ioe As Byte
    mstart = &HE2
    mcont = &H1A
    mmem = &HE4
    mcfg = &HE5
    mErr = &HE6
    mesc = &HE7
    mall = &HE8
  End Enum
  Public Const mbyte As Byte = &HE1
  Protected readbyte As Integer
  Protected tmpread As Integer
  Protected oldA As Integer
  Protected marker As Integer
  Protected next26 As Integer
  Protected inMax As Integer = 400000
  Protected outMax As Integer = 33000
  Public cfg() As String
  Public Delegate Function doFunc(ByVal pStart As Integer, ByVal pend As Integer) As Boolean
  Protected sync As Boolean
  ''' <summary>
  ''' b holds inMax received bytes and bout holds outMax bytes waiting for Flush; both are shared by
  ''' the subclass's handlers and the decoders here.
  ''' </summary>
  Protected b(inMax - 1) As Byte
  Protected bout(outMax - 1) As Byte
  Public atmarker As Integer
  Public BEnd As Integer
  Public BOEnd As Integer
  Public BClean As Integer
  Public Overridable Sub Open(ByVal portN As String, ByVal baud As Integer)
  End Sub
  Public Overridable Function [Read](ByVal buffer() As Byte, ByRef offset As Integer) As Integer
  End Function
  Public Overridable Sub Flush()
  End Sub
  Public Overridable Sub FlushIn()
  End Sub
  Public Overridable Sub Close()
  End Sub
  Public Overridable Sub Clear()
  End Sub
  ''' <summary>
  ''' Queues a 7-byte frame of 0, one address byte, four bytes of sI in BitConverter order and
  ''' &amp;HFF; e.g. bp 5, sI 258 on a little-endian machine gives 00 05 02 01 00 00 FF. A bp
  ''' outside 0-255 or fewer than 10 free bytes drops the command silently.
  ''' </summary>
  Public Sub SendO(ByVal bp As Integer, ByVal sI As Integer, Optional ByVal doflush As Boolean = False)
    Dim valueBytes(4) As Byte
    If bp < 0 Or bp > 255 Then
      Exit Sub
    End If
    If BOEnd > outMax - 10 Then
      Exit Sub
    End If
    valueBytes = BitConverter.GetBytes(sI)
    bout(BOEnd) = 0
    bout(BOEnd + 1) = CByte(bp)
    bout(BOEnd + 2) = valueBytes(0)
    bout(BOEnd + 3) = valueBytes(1)
    bout(BOEnd + 4) = valueBytes(2)
    bout(BOEnd + 5) = valueBytes(3)
    bout(BOEnd + 6) = &HFF
    BOEnd = BOEnd + 7
    If doflush Then Flush()
  End Sub
  ''' <summary>
  ''' Same framing with a two-byte address, eight bytes in all; bp -1 becomes address 0, so
  ''' havecfg's Send(-1, 4) queues 00 00 00 04 00 00 00 FF on a little-endian machine.
  ''' </summary>
  Public Sub [Send](ByVal bp As Integer, ByVal sI As Integer, Optional ByVal doflush As Boolean = False)
    Dim addrBytes(4), valueBytes(4) As Byte
    valueBytes = BitConverter.GetBytes(sI)
    If bp = -1 Then bp = 0
    addrBytes = BitConverter.GetBytes(bp)
    bout(BOEnd) = 0
    bout(BOEnd + 1) = addrBytes(0)
    bout(BOEnd + 2) = addrBytes(1)
    bout(BOEnd + 3) = valueBytes(0)
    bout(BOEnd + 4) = valueBytes(1)
    bout(BOEnd + 5) = valueBytes(2)
    bout(BOEnd + 6) = valueBytes(3)
    bout(BOEnd + 7) = &HFF
    BOEnd = BOEnd + 8
    If doflush Then Flush()
  End Sub
  ''' <summary>
  ''' Compacts b in place from index 0, copying plain bytes down to lastloc and replacing mesc
  ''' markers with four mbyte bytes, while recording the compacted position of each mk marker. When
  ''' three are seen with equal gaps, f receives the first payload; markers at 0, 120 and 240 give
  ''' f(0, 119) on the already compacted bytes. A true result ends the scan, while unequal gaps, a
  ''' false result or an mErr marker restart the count.
  ''' </summary>
  Protected Sub recvMdMdM(ByVal mk As Byte, ByVal f As doFunc)
    Dim lastloc As Integer
    Dim locfound As Integer
    Dim locs(3) As Integer

    Dim i As Integer
    locfound = 0
    For i = 0 To readbyte - 8
      If b(i) = mbyte AndAlso b(i + 1) = mbyte AndAlso b(i + 2) = mbyte AndAlso b(i + 3) = mbyte AndAlso
        b(i + 4) = mbyte AndAlso b(i + 5) = mbyte AndAlso b(i + 6) = mbyte AndAlso b(i + 7) <> mbyte Then
        Select Case b(i + 7)
          Case mk
            locs(locfound) = lastloc
            locfound = locfound + 1
            If locfound = 3 Then
              If locs(1) - locs(0) = locs(2) - locs(1) Then
                If f(locs(0), locs(1) - 1) Then
                  Exit Sub
                Else
                  Tracer("f false", 1)
                  locfound = 0
                End If
              Else
                Tracer(String.Format("spacing error {0}, {1} ", locs(1) - locs(0), locs(2) - locs(1)), 1)
                locfound = 0
              End If
            End If
          Case ioe.mesc
            b(lastloc) = b(i)
            b(lastloc + 1) = b(i)
            b(lastloc + 2) = b(i)
            b(lastloc + 3) = b(i)
            lastloc = lastloc + 4
            Tracer("at Esc", 0)
          Case ioe.mErr
            Tracer("At error at " + CStr(lastloc), 1)
            locfound = 0
          Case Else
            Tracer("mystery byte after e1 " + CStr(b(i + 7)), 1)
        End Select
        ' Together with the loop's own step this moves past all eight marker bytes.
        i = i + 7
      Else
        b(lastloc) = b(i)
        lastloc = lastloc + 1
      End If
    Next
    pio.bytesRcv += readbyte
  End Sub
  ''' <summary>
  ''' Parses a configuration reply starting at b(p). It holds a config word whose low byte goes to
  ''' pio.conduitstate, eight (pointer, int count) pairs, then dbptr and propclk words, then
  ''' strings. Each non-empty array becomes an extArray appended to extd.array in wire order, which
  ''' doPacket later walks. wirePacketLen is the sum of their byte lengths.
  ''' </summary>
  Protected Function ioreadcfg(ByVal p As Integer, ByVal pend As Integer) As Boolean
    Dim extraN As Integer
    Dim totalLen As Integer
    Try
      Dim config As Integer = BitConverter.ToInt32(b, p)
      p = p + 4
      pio.conduitstate = config And 255
      extd.array.Clear()
      extd.tvlen = 0
      extd.varlen = 0
      extd.qslen = 0
      extd.fzlen = 0
      For j As Integer = 0 To 7
        Dim ptr As Integer = BitConverter.ToInt32(b, p)
        Dim N As Integer = BitConverter.ToInt32(b, p + 4) 'ints
        p = p + 8
        ' A negative count, or one needing more bytes than b holds, ends parsing with False,
        ' leaving extd partly reset and cfg unchanged.
        If N < 0 OrElse N > inMax \ 4 Then Exit Function
        If N = 0 Then Continue For
        Dim len As Integer = N * 4
        totalLen += len
        ' Each array's type is a 3-bit field; for j = 2 it is bits 14 to 16 of config.
        Dim arrType As Integer = (config >> (8 + j * 3)) And 7
        Dim ea As New ExtData.extArray
        ea.len = len
        ea.propPtr = ptr
        ea.type = arrType
        Select Case arrType
          Case 0
            extd.tvlen = len
            ea.data = extd.tvdata
          Case 1
            extd.varlen = len
            extd.varptr = ptr
            ea.data = extd.vals
          Case 2
            extd.qslen = len
            extd.qsptr = ptr
            ea.data = extd.qsdata
            ' Types 2 and 5 to 7 each take the next extraN slot, and doPacket uses boffset to put
            ' one word per packet at that slot after the varlen bytes of the vals row.
            ea.boffset = extraN
            extraN += 1
          Case 3
            extd.fzlen = len
            extd.fzptr = ptr
            ea.data = extd.fzdata
          Case 4
            extd.dbptr = ptr + len - 4
          Case Else
            ReDim ea.data(N - 1)
            ea.boffset = extraN
            extraN += 1
        End Select
        extd.array.Add(ea)
      Next
      extd.dbptr = BitConverter.ToInt32(b, p)
      p = p + 4
      extd.propclk = BitConverter.ToInt32(b, p)
      p = p + 4
      extd.wirePacketLen = totalLen

      Dim conf As New List(Of String)
      ' Each string starts with a two-byte little-endian length L followed by L-1 characters, and
      ' the next string starts L+1 bytes on; e.g. L = 6 reads five characters and moves p forward
      ' 7.
      While p < pend
        Dim tmp As Integer = b(p)
        Dim idx As Integer = b(p + 1) * 256
        Dim slen As Integer = b(p + 1) * 256 + b(p) - 1
        p = p + 1
        Dim entry As String = ""
        For p = p + 1 To p + slen
          entry = entry + Chr(b(p))
        Next
        ' In extd.mode 1 the first string is kept whole, and every other string is split into
        ' lines on CRLF.
        If extd.mode = 1 AndAlso conf.Count = 0 Then
          conf.Add(entry)
          Continue While
        End If
        For Each lin As String In Split(entry, vbCrLf)
          conf.Add(lin)
        Next
      End While
      cfg = conf.ToArray
      ' Parsing succeeded, so the receive side returns to discarding input and BClean restarts at
      ' 0 for the next decodeInput run.
      com.iomode = iom.KeepClear
      extd.termPropIdx = 0
      BClean = 0

      ioreadcfg = True
    Catch ex As Exception
      errTrace(ex)
      Exit Function
    End Try
  End Function
  Protected Sub recvSync()
    pio.packetN += 1
    ' The subclass placed the new bytes at the old BEnd, so growing BEnd makes them part of the
    ' raw region that decodeInput cleans.
    BEnd += readbyte
    If readbyte > pio.packetMax Then pio.packetMax = readbyte
    pio.bytesRcv += readbyte
    decodeInput()
  End Sub
  ''' <summary>
  ''' Works on b in place, where 0 to BClean-1 holds cleaned bytes with markers removed and escapes
  ''' expanded, and BClean to BEnd-1 holds raw bytes not yet examined. readAt marks how much of the
  ''' clean region doPacket has used. Cleaning stops 9 bytes before BEnd, so a marker cut by a read
  ''' boundary is finished on a later call.
  ''' </summary>
  Public Sub decodeInput()
    Dim readAt, cleanAt, lastReadAt, remainB As Integer
    pio.decodeN += 1
    If BEnd > pio.decodeMax Then pio.decodeMax = BEnd
    lastReadAt = BEnd - 9
    cleanAt = BClean
    readAt = 0
    While cleanAt < lastReadAt
      If b(cleanAt) = mbyte AndAlso b(cleanAt + 1) = mbyte AndAlso b(cleanAt + 2) = mbyte AndAlso b(cleanAt + 3) = mbyte AndAlso
         b(cleanAt + 4) = mbyte AndAlso b(cleanAt + 5) = mbyte AndAlso b(cleanAt + 6) = mbyte AndAlso b(cleanAt + 7) <> mbyte Then
        If sync Then
          Select Case b(cleanAt + 7)
            Case ioe.mstart
              pio.rxStartSync += 1
              cleanAt += 1
              marker = BClean
              next26 = marker + 1020
              ' The end passed here lies before the start, so no packet is decoded and readAt
              ' becomes BClean, dropping the clean bytes before this marker.
              readAt = doPacket(BClean, BClean - 20, 1)
            Case ioe.mcont
              cleanAt += 1
              ' The clean bytes since the last marker must be whole packets; with wirePacketLen
              ' 100, 300 bytes decode as three packets, while 250 counts as bad sync and is
              ' dropped.
              If (BClean - marker) Mod extd.wirePacketLen > 0 Then
                pio.rxBadSync += 1
                readAt = BClean
              Else
                pio.rxContSync += 1
                readAt = doPacket(marker, BClean, 1)
              End If
              marker = BClean
              next26 = marker + 1020
            Case ioe.mesc
              b(BClean) = b(cleanAt)
              b(BClean + 1) = b(cleanAt)
              b(BClean + 2) = b(cleanAt)
              b(BClean + 3) = b(cleanAt)
              BClean += 4
              pio.rxEsc += 1
            Case ioe.mErr
              pio.rxErr += 1
            Case ioe.mcfg
              pio.rxMism += 1
            Case ioe.mall
              ' Copies 32 blocks of 1024 bytes from just past the marker into extd.allmem,
              ' stepping 1025 so one byte between blocks is skipped, then drops sync.
              Dim src As Integer = marker + 1
              For blk As Integer = 0 To 31
                Buffer.BlockCopy(b, src, extd.allmem, remainB, 1024)
                src += 1025
                remainB += 1024
              Next
              extd.newmem = True
              marker = BClean
              sync = False
              cleanAt += 7
            Case &HE9
              pio.rxStartSync += 1
              cleanAt += 1
              marker = BClean
            Case Else
              pio.rxMism += 1
          End Select
        Else
          Select Case b(cleanAt + 7)
            Case ioe.mall
            Case ioe.mstart, ioe.mcont
              pio.rxStartSync += 1
              cleanAt += 1
              sync = True
              marker = BClean
              next26 = marker + 1020
            Case ioe.mesc
              pio.rxEsc += 1
              b(BClean) = b(cleanAt)
              b(BClean + 1) = b(cleanAt)
              b(BClean + 2) = b(cleanAt)
              b(BClean + 3) = b(cleanAt)
              BClean += 4
              pio.rxEsc += 1
            Case ioe.mErr
              pio.rxErr += 1
            Case ioe.mcfg
            Case Else
              Tracer("mystery byte after e1 " & CStr(b(cleanAt + 7)), 1)
              pio.rxMism += 1

          End Select
        End If
        cleanAt += 8
      ElseIf b(cleanAt) = ioe.mcont Then
        ' Each 1020 clean bytes after a marker, an mcont byte found exactly at that point is
        ' dropped and counted in rx26 instead of being kept as data.
        If BClean = next26 Then
          cleanAt += 1
          next26 += 1020
          pio.rx26 += 1
        Else
          b(BClean) = b(cleanAt)
          BClean += 1
          cleanAt += 1
        End If
      Else
        b(BClean) = b(cleanAt)
        BClean += 1
        cleanAt += 1
      End If
    End While
    ' Unless in sync every clean byte is dropped; otherwise the unused bytes from readAt slide to
    ' the front and marker and next26 shift with them. Raw bytes not yet examined then move up
    ' behind them: BClean 500, readAt 400, cleanAt 900 and BEnd 905 give BClean 100 and BEnd 105.
    If Not sync Then readAt = BClean
    Array.ConstrainedCopy(b, readAt, b, 0, BClean - readAt)
    BClean -= readAt
    next26 -= readAt
    marker -= readAt
    Dim lenToKeep As Integer = BEnd - cleanAt
    If lenToKeep > 0 Then
      Array.ConstrainedCopy(b, cleanAt, b, BClean, BEnd - cleanAt)
      BEnd = BClean + BEnd - cleanAt
    End If
  End Sub
  ''' <summary>
  ''' Reads five stack words into extd.stack and a sixth into extd.here, and advances codeP by 24
  ''' bytes even when the copy fails; with spinrun set, each stack entry from 1 to 32 adds 65536 to
  ''' its functprofile slot.
  ''' </summary>
  Private Sub doStack(ByRef codeP As Integer)
    Try
      Buffer.BlockCopy(b, codeP, extd.stack, 0, 5 * 4)
      Dim funcPos As Integer = BitConverter.ToInt32(b, codeP + 5 * 4)
      extd.here = funcPos
      For j As Integer = 0 To 4
        Dim f As Integer = extd.stack(j)
        If extd.spinrun AndAlso f > 0 AndAlso f < 33 Then
          extd.functprofile(f) += 65536L
        End If
      Next
    Catch ex As Exception
      Tracer(ex.Message, 0)
    End Try
    codeP += 6 * 4
  End Sub
  Private Sub dotv(ByRef codeP As Integer)
    ' The varlen bytes go to this packet's row in extd.vals, which starts at nowintidx ints.
    copy(codeP, extd.vals, extd.nowintidx * 4, extd.varlen)
    If extd.termmode = 1 Then
      Dim tptr As Byte = b(codeP)
      Dim tval As Byte = b(codeP + 1)
      Dim tsent As Byte = b(codeP + 3)
      ' A changed first byte means a new value, so the second byte is stored in the 1000-entry
      ' ring terminalIn.
      If tptr <> extd.termPropIdx Then
        extd.termPropIdx = tptr
        extd.terminalIn(extd.termIdx) = tval
        extd.termIdx = (extd.termIdx + 1) Mod 1000
      End If
      If extd.termOutTail <> extd.termOutHead Then
        ' The next queued byte from the 16-entry terminalOut ring is sent once the fourth byte
        ' matches termsent, or once timer exceeds 10; with termsent 7 and byte 65 it sends 8 +
        ' 16640 = 16648.
        If tsent = extd.termsent Or timer > 10 Then
          extd.termsent = (extd.termsent + 1) Mod 256
          Dim w As Integer = extd.terminalOut(extd.termOutHead) << 8 'tx on
          extd.send(extd.varptr + 4, extd.termsent + w, True)
          extd.termOutHead = (extd.termOutHead + 1) Mod 16
          timer = 0
        Else
          timer += 1
        End If
      End If
    End If
    codeP += extd.varlen
  End Sub
  ''' <summary>
  ''' Decodes each whole packet of wirePacketLen bytes between pstart and pend and returns the first
  ''' byte not used. Before each packet nowintidx moves one row of intspacket ints forward, except
  ''' on the firsttime packet, and wraps to 0 when the following row would reach maxInts. Each array
  ''' in extd.array then consumes its bytes in the order ioreadcfg listed them.
  ''' </summary>
  Protected Function doPacket(ByVal pstart As Integer, ByVal pend As Integer, ByVal mode As Integer) As Integer
    Do While pstart + extd.wirePacketLen <= pend
      Dim nowT As Integer = extd.nowintidx + extd.intspacket
      If nowT + extd.intspacket >= extd.maxInts Then
        extd.wrapped = True
        extd.nowintidx = 0
      ElseIf extd.firsttime Then
        extd.firsttime = False
      Else
        extd.nowintidx = nowT
      End If
      For arrIdx As Integer = 0 To extd.array.Count - 1
        Dim ar As ExtData.extArray = extd.array(arrIdx)
        Select Case ar.type
          Case 0, 3
            Call copy(pstart, ar.data, 0, ar.len)
            pstart += ar.len
          Case 1
            Call dotv(pstart)
          Case 2
            If extd.mode = 1 Then
              dosc2(pstart, arrIdx)
            Else
              Call dosc(pstart, arrIdx)
            End If
          Case 4
            Call doStack(pstart)
          Case Else
            Call copy(pstart, ar.data, 0, ar.len)
            ' The array's first word is also stored in this packet's row, in the slot at boffset
            ' after the varlen bytes.
            Call copy(pstart, extd.vals, (extd.nowintidx * 4) + extd.varlen + ar.boffset * 4, 4)
            pstart += ar.len
        End Select
      Next
    Loop
    npacket += 1
    Return pstart
  End Function
  ''' <summary>
  ''' Offsets 32 and 40 in the block hold the frame id and the word stored per packet. A new frame
  ''' id, once mpscope.delay has counted down and while singleshot is unset, goes to
  ''' mpscope.getframe, and the byte just after the block goes to hwadjust. When the run mode is
  ''' single shot, singleshot is latched, so later frames are skipped.
  ''' </summary>
  Private Sub dosc2(ByRef pos As Integer, ByVal arrIdx As Integer)
    Dim rc, mark, triggerIdx As Integer
    rc = 32
    triggerIdx = 36
    mark = 40
    If extd.qslen > 0 Then
      Dim frameId As Integer = BitConverter.ToInt32(b, rc + pos)
      If frameId <> oldA Then
        oldA = frameId
        scopeTimer = 0
        seenT = 0
        If mpscope.delay > 0 Then
          mpscope.delay -= 1
        ElseIf Not extd.singleshot Then
          If extd.framegraph.tr.runMode = Trigger.runModeE.singleshot Then extd.singleshot = True
          mpscope.getframe(pos, b, frameId)
          Dim clockMode As Integer = b(pos + extd.qslen) 'clockmode
          propscope.adc2val.hwadjust(clockMode)
          extd.triggot = Environment.TickCount
        End If
      ElseIf scopeTimer > 10 Then
        seenT += 1
        scopeTimer = 0
      End If
      copy((pos + mark), extd.vals, (extd.nowintidx * 4) + extd.varlen + (extd.array(arrIdx).boffset * 4), 4)
      pos += extd.qslen
    End If
  End Sub
  Private Sub dosc(ByRef pos As Integer, ByVal arrIdx As Integer)
    Dim rc, mark, triggerIdx As Integer
    rc = 32
    triggerIdx = 36
    mark = 40
    If extd.qslen > 0 Then
      Dim frameId As Integer = BitConverter.ToInt32(b, rc + pos)
      If frameId <> oldA Then
        oldA = frameId
        extd.triggot += 1
        scopeTimer = 0
        seenT = 0
        ' On a new frame id, qslen-40 bytes from offset 36 are copied into qsdata; in single-shot
        ' mode with frametriggered set, doStopIO runs and the per-packet slot copy is skipped.
        copy((pos + triggerIdx), extd.qsdata, 0, extd.qslen - mark)
        If extd.frametriggered AndAlso extd.framegraph.tr.runMode = Trigger.runModeE.singleshot Then
          pio.doStopIO()
          pos += extd.qslen
          Exit Sub
        End If
      End If
    ElseIf scopeTimer > 10 Then
      seenT += 1
      scopeTimer = 0
    End If
    copy((pos + mark), extd.vals, (extd.nowintidx * 4) + extd.varlen + (extd.array(arrIdx).boffset * 4), 4)
    pos += extd.qslen
  End Sub
  Protected Function ioMem(ByVal p As Integer, ByVal pend As Integer) As Boolean
    Try
      ' The first word counts its own four bytes. For example, a 104-byte reply holds 100 bytes of
      ' memory. pend is the reply's last byte.
      pio.memlen = BitConverter.ToInt32(b, p) - 4
      If pio.memlen + 4 <> (pend - p + 1) Then
        Tracer(String.Format("Mem len was {0} MemReply len {1} ", pio.memlen, pend - p + 1), 1)
        Exit Function
      End If
      ' The memory bytes go to the start of extd.vals, and doNothing makes the receive handler
      ' ignore later bytes.
      copy(p + 4, extd.vals, 0, pio.memlen)
      Tracer(String.Format("memlen {0}", pio.memlen), 0)
      iomode = iom.doNothing
      ioMem = True
    Catch ex As Exception
      errTrace(ex)
      Exit Function
    End Try
  End Function
  Public Function havecfg(ByVal timeout As Integer) As Boolean
    Dim i As Integer
    Try
      ' Repeats the read request about every 150 ms, processing pending window messages between
      ' tries; e.g. timeout 3000 gives 21 tries. A nonzero st.quit returns False without the
      ' message below.
      For i = 0 To timeout \ 150
        com.Send(-1, 4, True)
        Application.DoEvents()
        Threading.Thread.Sleep(150)
        If st.quit > 0 Then Exit Function
        If cfg IsNot Nothing Then Return True
      Next
    Catch ex As Exception
      errTrace(ex)
    End Try
    saddL("The spin clock did not respond to the read request.", 0)
    Tracer("node not responsive", 0)
    Return False
  End Function
  ''' <summary>
  ''' Offsets and count are in bytes on both sides, so int indices into dst must be multiplied by 4
  ''' by the caller.
  ''' </summary>
  Public Sub copy(ByVal srcOffset As Integer, ByVal dst As Integer(), ByVal dstOffset As Integer, ByVal count As Integer)
    System.Buffer.BlockCopy(b, srcOffset, dst, dstOffset, count)
  End Sub
  ''' <summary>
  ''' Appends one unframed byte; once bout is full the byte is dropped.
  ''' </summary>
  Public Sub tbyte(ByVal b As Integer)
    If BOEnd >= outMax Then Exit Sub
    bout(BOEnd) = CByte(b)
    BOEnd += 1
  End Sub
End Class
