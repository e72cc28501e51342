''' <summary>
''' Holds one graph trigger's settings and finds where captured data meets them. The cfgstr setter,
''' the click handlers and the funchandler setters change the source channel, operating mode,
''' comparison and run mode, and each then calls fromVar, which rebuilds mask, v1 and v2 for bit
''' comparisons and refreshes extd.frametriggered. getValTrigger scans the packed sample stream
''' backwards from a position, while getFrameTrigger scans decoded frame samples forwards; both
''' reset trigOK on a hit and increment it on a miss. cfgstr and statstr turn the state back into
''' text, and legendLSA draws bit labels with drawb glyphs for the active trigger.
''' </summary>
Public Class Trigger
    Public ch As graphCh
    ''' <summary>
    ''' Compared with runModeE; any value above zero (continuous or singleshot) counts as active
    ''' throughout the class.
    ''' </summary>
    Public runMode As Integer
    Public mode As Integer 'trigger mode(auto/norm)
    ''' <summary>
    ''' When True the trigger uses the input written as "EXT", and source is held at 0.
    ''' </summary>
    Public ext As Boolean
    Public opMode As Integer 'trigger mode (single bit/multibit/value)
    Public mask As Integer 'bitmask to be applied before comparing to...
    Public v2 As Integer 'these values
    ''' <summary>
    ''' In the bit scans v1 must equal the masked earlier sample and v2 the masked later one, so
    ''' v1=0 with v2 equal to the mask is a rising edge.
    ''' </summary>
    Public v1 As Integer
    ''' <summary>
    ''' Level for value comparisons, in the same raw units as the samples it is tested against; auto
    ''' mode overwrites it with an average.
    ''' </summary>
    Public value As Double
    Public compare As Integer = compareE.bitF
    ''' <summary>
    ''' Index order follows compareE: '&gt;' rise, '&lt;' fall, '=' equal, '}' greater, '{' less,
    ''' '!' different.
    ''' </summary>
    Public compareValueC() As Char = "><=}{!___".ToCharArray
    ''' <summary>
    ''' Indexed by compare minus 7, so bitX, bitR and bitF map to 'x', 'r' and 'f'; doLSAClick also
    ''' steps through these characters in order.
    ''' </summary>
    Public compareBitC() As Char = "xrf10".ToCharArray
    Public bit As Integer
    Public baud As Integer
    Public source As Integer
    ''' <summary>
    ''' Element 0 is bit 31 and element 31 is bit 0, so a pattern written between brackets reads
    ''' most significant bit first.
    ''' </summary>
    Dim bitpattern(31) As Char
    ''' <summary>
    ''' Count of scans in a row that found no trigger.
    ''' </summary>
    Public trigOK As Integer
    Public lastTrigX As Long
    Public mygraph As graphV
    Public trFrame As Long
    ''' <summary>
    ''' Stream position of the last hit in getValTrigger, handed back whenever a scan misses or
    ''' fails.
    ''' </summary>
    Public trStream As Long

    Sub New(ByVal m As graphV)
        mygraph = m
        ' Every bit starts as 'x', so a new pattern ignores all bits until some are set.
        For a = 0 To 31
            bitpattern(a) = "x"c
        Next
    End Sub

    Function isactive() As Boolean
        Return runMode > 0
    End Function

    Sub clear()
        runMode = runModeE.off
    End Sub

    ''' <summary>
    ''' Horizontal trigger position where 32768 spans 20 time divisions, so the default 16384
    ''' (&amp;H4000) sits 10 divisions in.
    ''' </summary>
    Public horzv As Integer = &H4000

    Public Property horz() As Integer
        Get
            Return horzv
        End Get
        Set(ByVal value As Integer)
            horzv = value
        End Set
    End Property

    Sub sethorz(ByVal i As Integer)
        ' Divides mygraph.gettimeoffset(0, 2) by timeDiv, adds i divisions and rescales; with a
        ' zero offset and i=2 this gives 2*32768/20 = 3276.8, stored as 3277.
        horz = (mygraph.gettimeoffset(0, 2) / mygraph.timeDiv + i) * 32768 / 20
    End Sub

    Function gethorzstr() As String
        Dim d As Double = horzv
        ' Reverses the sethorz scaling; 16384 gives 10 divisions, which with a timeDiv of 0.001 is
        ' 0.01 s.
        d = d / 32768 * 20
        d = d * mygraph.timeDiv
        Return String.Format("{0} {1}", vbCrLf, extd.sciString(d, "{0:G3}{1}s", 3))
    End Function

    ''' <summary>
    ''' Shared by all triggers and kept in extd.data under "exttrigger" as an integer.
    ''' </summary>
    Public Shared Property extval() As Double
        Get
            ' Maps the stored integer onto volts: 0 reads as -10.5 and 32767 as 9.5.
            Return CInt(extd.data("exttrigger")) / 32767 * 20 - 10.5
        End Get
        Set(ByVal value As Double)
            ' Clamps to -10..10 before scaling; setting 0 stores 10.5/20*32767 = 17202.675,
            ' rounded to 17203, which reads back as about 0.0002.
            Dim v As Integer = (10.5 + Math.Min(10, Math.Max(-10, value))) / 20 * 32767
            extd.data.Item("exttrigger") = v
        End Set
    End Property

    ''' <summary>
    ''' Same layout as cfgstr but for display: the level is not passed through div, singleshot is
    ''' marked with "." and in amFrame mode the trigger time follows on a new line instead of "+t".
    ''' </summary>
    Function statstr() As String 'for the status label on the graph screen
        Dim s As String = ""
        If runMode > 0 Then
            Try
                If ext Then
                    s = String.Format("{0}{1}{2:F3}", "EXT", compareValueC(compare), extval)
                Else
                    With ch.ext
                        Select Case opMode
                            Case opModeE.singlebit
                                ' Subtracting 7 turns bitR or bitF into the 'r' or 'f' index; bit
                                ' 3 rising shows as "name[3]r".
                                s = String.Format("{0}[{1}]{2}", .name, bit, compareBitC(compare - 7))
                            Case opModeE.multibit
                                s = .name & "[" & New String(bitpattern) & "]"
                            Case opModeE.value
                                ' In auto mode the word "auto" replaces the level, since the scans
                                ' recompute it.
                                s = String.Format("{0}{1}{2}", .name, compareValueC(compare), If(mode = modeE.auto, "auto", .tostrn(value)))
                            Case opModeE.rs232
                                s = String.Format("{0}(mode=rs232,bit={1},baud={2})", .name, bit, baud)
                        End Select
                    End With
                End If
                s = s + If(runMode = runModeE.singleshot, ".", "")
                If extd.mode = vpMode.amFrame Then s += gethorzstr()
                Return s
            Catch ex As Exception
                ' Errors are only traced and the empty string is returned.
                extd.tracer("trigger getcfg:" & ex.Message, 1)
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Getter and setter share one text form: channel name, then a compare symbol and level, a
    ''' bracketed bit pattern, "[bit]" plus an edge character, or a parenthesised name=value list;
    ''' then "+t&lt;horz&gt;" in amFrame mode and "!" for singleshot.
    ''' </summary>
    Public Property cfgstr() As String 'get the configuration of the trigger
        Get
            Dim s As String = ""
            If runMode > 0 Then
                Try
                    If ext Then
                        s = String.Format("{0}{1}{2:F3}", "EXT", compareValueC(compare), extval)
                    Else
                        With ch.ext
                            Select Case opMode
                                Case opModeE.singlebit
                                    s = String.Format("{0}[{1}]{2}", .name, bit, compareBitC(compare - 7))
                                Case opModeE.multibit
                                    s = .name & "[" & New String(bitpattern) & "]"
                                Case opModeE.value
                                    ' Outside amFrame the level goes through ch.ext.div before
                                    ' formatting, and the setter reads it back with unsciU against
                                    ' the same channel.
                                    s = String.Format("{0}{1}{2}", .name, compareValueC(compare), If(mode = modeE.auto, "auto", .tostrn(If(extd.mode = vpMode.amFrame, value, ch.ext.div(value)))))
                                Case opModeE.rs232
                                    s = String.Format("{0}(mode=rs232,bit={1},baud={2})", .name, bit, baud)
                            End Select
                        End With
                    End If
                    ' Only amFrame mode writes the horizontal position, as a plain integer that
                    ' the setter's "+t(\d+)" pattern accepts.
                    If extd.mode = vpMode.amFrame Then s = s + "+t" & horz
                    Return s & If(runMode = runModeE.singleshot, "!", "")
                Catch ex As Exception
                    extd.tracer("trigger getcfg:" & ex.Message, 1)
                End Try
            End If
            Return ""
        End Get
        Set(ByVal value As String)
            Dim gutsStart As Integer
            Dim channame As String
            value = value.Trim
            ' All spaces are dropped, so "A > 1" and "A>1" parse the same.
            value = value.Replace(" ", "")
            ' An empty string switches the trigger off and nothing else changes.
            If value = "" Then
                runMode = runModeE.off
                Exit Property
            Else
                ' A trailing "!" selects singleshot and is stripped before the rest is parsed.
                runMode = If(value.EndsWith("!"), runModeE.singleshot, runModeE.continuous)
                value = If(runMode = runModeE.singleshot, value.Substring(0, Len(value) - 1), value) 'trim off "!"
            End If
            'parse off +t<number>
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(value, "(.*)\+t(\d+)")
            ' The greedy (.*) takes everything before the last "+t"; "A>2+t3277" leaves "A>2" and
            ' sets horz to 3277.
            If m.Success Then
                value = m.Groups(1).Value
                horz = globals.vali(m.Groups(2).Value)
            End If

            ' Finds the first character that is not a letter or digit; in "A>2" that is '>' at
            ' index 1, and if there is none the loop ends with gutsStart equal to the length.
            For gutsStart = 0 To Len(value) - 1
                If Not Char.IsLetterOrDigit(value(gutsStart)) Then Exit For
            Next
            If gutsStart >= Len(value) Then
                Throw New Exception("Illegal trigger configuration: " & value)
            End If
            Try
                channame = value.Substring(0, gutsStart)
                ext = False
                ' "EXT" is matched case-sensitively and needs no channel lookup.
                If channame = "EXT" Then
                    ext = True
                    source = 0
                Else
                    source = mygraph.lookupint(channame)
                End If
                ' lookupint's -1 for an unknown name, like any lookup or indexing error, becomes
                ' one "channel not found" message.
                If source = -1 Then
                    Throw New Exception
                End If
                ch = mygraph.ch(source)
            Catch ex As Exception
                Throw New Exception("Trigger channel not found:'" & value.Substring(0, gutsStart) & "'")
            End Try

            ' A compare symbol right after the name selects value mode; otherwise compare is -1
            ' and the bracket and parenthesis forms are tried.
            compare = Array.IndexOf(compareValueC, value(gutsStart))
            Dim l As Integer = Len(value)
            If compare > -1 Then 'compare is on value
                opMode = opModeE.value
                mode = If(value.Substring(gutsStart + 1).StartsWith("auto"), modeE.auto, modeE.normal)
                ' amFrame levels are parsed with unsci; other modes parse in the channel's units
                ' through unsciU.
                If extd.mode = vpMode.amFrame Then
                    Me.value = extd.unsci(value.Substring(gutsStart + 1))
                Else
                    Me.value = extd.unsciU(value.Substring(gutsStart + 1), ch.ext)
                End If
            ElseIf value(gutsStart) = "[" And value(l - 1) = "]" Then 'bitmask mode
                opMode = opModeE.multibit
                bitpattern = value.Substring(gutsStart + 1, Len(value) - gutsStart - 2).PadLeft(32, "x"c).ToCharArray
            ElseIf value(gutsStart) = "[" And value(l - 2) = "]" Then 'bit mode
                opMode = opModeE.singlebit
                bit = vali(value.Substring(gutsStart + 1))
                ' For "D[3]r" IndexOf gives 1 and adding 7 yields 8, bitR.
                compare = Array.IndexOf(compareBitC, value(l - 1))
                If compare = -1 Then
                    Throw New Exception("Trigger compare for singlebit mode must be one of:rf was " & value.Chars(l - 1))
                Else
                    compare = compare + 7
                End If
            ElseIf value(gutsStart) = "(" Then 'serial/uart mode
                opMode = opModeE.rs232
                ' Takes the text between the opening parenthesis and the last character, so
                ' "(mode=rs232,bit=2,baud=9600)" yields three name=value pairs.
                Dim s As String = value.Substring(gutsStart + 1, l - gutsStart - 2)
                Dim st() As String = s.Split(",")
                For Each s In st
                    Dim n() As String = s.Split("=")
                    If UBound(n) <> 1 Then Throw New Exception("Trigger configuration must include 'name=value' pairs, was: " & s)
                    Select Case n(0)
                        ' The mode key is accepted but its value is not read.
                        Case "mode"
                        Case "bit"
                            bit = vali(n(1))
                        Case "baud"
                            baud = vali(n(1))
                        Case Else
                            Throw New Exception("Trigger configuration problem: " & s)
                    End Select
                Next
            Else
                Throw New Exception("Illegal trigger configuation: " & value)
            End If
            fromVar(True)
        End Set
    End Property

    ''' <summary>
    ''' Derives the compare masks from opMode, bit, bitpattern and compare, then sets
    ''' extd.frametriggered from the channel type and calls extd.updateFrame; every setter in this
    ''' class ends by calling it.
    ''' </summary>
    Sub fromVar(Optional ByVal turnOn As Boolean = False)

        ' A source at or beyond the graph's channel count leaves everything as it was.
        If source >= mygraph.numch Then Exit Sub

        ch = mygraph.ch(source)
        Dim m As Integer
        With ch.ext
            Select Case opMode
                Case opModeE.singlebit : If bit < 0 Or bit > 31 Then Throw New Exception("Bit out of range (legal=0-31): " & Str(bit))
                    ' For bit 3, m = 8 and only that bit takes part in the comparison.
                    m = 1 << bit
                    mask = m
                    Select Case compare
                        Case compareE.bitF
                            ' Falling: the earlier sample must have the bit set (v1) and the later
                            ' one clear (v2).
                            v1 = m : v2 = 0
                        Case compareE.bitR
                            v1 = 0 : v2 = m
                        Case compareE.bitX
                            mask = 0
                        Case Else
                            ' Any other code falls back to a falling edge.
                            v1 = m : v2 = 0 : compare = compareE.bitF
                    End Select
                Case opModeE.multibit
                    Dim b As Integer = 1
                    Dim bitval As Integer = (0)
                    Dim bitvalOff As Integer = 0
                    Dim cmask As Integer = 0
                    ' Walks from element 31 (bit 0) to element 0 (bit 31) while b doubles,
                    ' building cmask for the bits that count, bitval for the earlier sample and
                    ' bitvalOff for the later one.
                    For bb As Integer = 31 To 0 Step -1
                        cmask = cmask + b
                        Select Case bitpattern(bb)
                            ' '1' needs the bit set in both samples, 'r' only in the later one,
                            ' 'f' only in the earlier one and '0' in neither; 'x' takes the bit
                            ' out of the mask.
                            Case "1"c : bitval += b : bitvalOff += b
                            Case "r"c : bitvalOff += b
                            Case "f"c : bitval += b
                            Case "x"c : cmask = cmask - b
                            Case "0"c
                            Case Else : Throw New Exception("Bad character in bitpattern (legal=01rfx): " & bitpattern(bb))
                        End Select
                        b = b << 1
                    Next
                    ' For a pattern ending in "1x0", mask is 5 and both v1 and v2 are 4; a pattern
                    ' of only 'x' tests nothing and turns the trigger off.
                    mask = cmask
                    If cmask = 0 Then runMode = runModeE.off
                    v1 = bitval
                    v2 = bitvalOff
                    compare = compareE.bitP
                Case opModeE.value
                Case opModeE.rs232
            End Select


            ' A decoded channel is judged by the channel it decodes: frame triggering applies only
            ' when that channel, or this one, is a frequency channel.
            If .type = chType.decCh Then
                extd.frametriggered = .decCh.type = chType.freqCh
            Else
                extd.frametriggered = .type = chType.freqCh
            End If
            extd.updateFrame()
            ' The flag survives only while the trigger runs, and is cleared after updateFrame has
            ' seen it.
            If extd.frametriggered Then
                extd.frametriggered = extd.frametriggered And runMode > 0
            End If
        End With
    End Sub

    ''' <summary>
    ''' b is a display row, mapped to a channel bit through bitMap before the range check.
    ''' </summary>
    Sub doLSAClick(ByVal b As Integer)
        confirmAmFrame()
        b = mygraph.ch(source).ext.bitMap(b)
        If b < 0 Or b > 31 Then Throw New Exception("Bit must be >0 and <32")
        ' Leaving value or rs232 mode switches to single bit with bit -1, so the click counts as a
        ' newly chosen bit.
        If Not (opMode = opModeE.singlebit Or opMode = opModeE.multibit) Then
            opMode = opModeE.singlebit : bit = -1
        End If
        Select Case opMode
            Case opModeE.singlebit 'singlebit mode
                ' Repeated clicks on one bit go off, rising, falling, off; clicking another bit
                ' restarts at rising, and turning on places the trigger one division past the time
                ' offset.
                If runMode = runModeE.off Then
                    runMode = runModeE.continuous
                    sethorz(1)
                    bit = b
                    compare = compareE.bitR
                ElseIf bit <> b Then
                    bit = b
                    compare = compareE.bitR
                ElseIf compare = compareE.bitR Then
                    compare = compareE.bitF
                Else
                    ' Switching off refreshes without turnOn and returns before the final
                    ' fromVar(True).
                    runMode = runModeE.off
                    fromVar()
                    Return
                End If
            Case opModeE.multibit 'multibit mode
                ' Steps the bit's character along compareBitC: x, r, f, 1, 0, x. 'f' is index 2,
                ' plus 8 is 10, minus 7 gives index 3, '1'; '0' is index 4, 12 exceeds 11, becomes
                ' 7 and gives index 0, 'x'.
                Dim bt As Integer = Array.IndexOf(compareBitC, bitpattern(31 - b))
                If bt = -1 Then Throw New Exception("Illegal char in bitpattern: " & bitpattern(31 - b))
                bt = bt + 8
                If bt > 11 Then bt = 7
                bitpattern(31 - b) = compareBitC(bt - 7)
                If runMode = runModeE.off Then
                    runMode = runModeE.continuous
                End If
        End Select
        fromVar(True)
    End Sub

    ''' <summary>
    ''' In amFrame mode only the trigger held in extd.frametrigger is used; a click on another
    ''' trigger turns the old one off, takes its place and starts this one from off so the click
    ''' handler then turns it on.
    ''' </summary>
    Sub confirmAmFrame()
        If mygraph Is Nothing Then Exit Sub
        If extd.framegraph Is Nothing Then Exit Sub
        If extd.frametrigger Is Me Then Exit Sub
        If extd.mode <> vpMode.amFrame Then Exit Sub
        extd.frametrigger.runMode = runModeE.off
        extd.frametrigger = Me
        runMode = runModeE.off
    End Sub

    ''' <summary>
    ''' Off becomes a rising normal-mode trigger at the clicked level, two divisions past the time
    ''' offset; rising becomes falling, and falling turns off.
    ''' </summary>
    Sub doDSOClick(ByVal val As Double)
        confirmAmFrame()
        If runMode = runModeE.off Then
            opMode = opModeE.value
            compare = compareE.rise
            mode = modeE.normal
            value = val
            runMode = runModeE.continuous
            sethorz(2)
            fromVar(True)
        ElseIf opMode <> opModeE.value Then
            Throw New Exception("Was expecting trigger to be in value mode")
        Else
            If compare = compareE.rise Then
                compare = compareE.fall
            Else
                runMode = runModeE.off
                ' Clearing extd.singleshot on switch-off lets a later singleshot arm again.
                extd.singleshot = False
            End If
            fromVar()
        End If
    End Sub

    ''' <summary>
    ''' Moves the level by -v and forces normal mode so auto averaging does not replace the dragged
    ''' level.
    ''' </summary>
    Sub doDSODrag(ByVal v As Double)
        value = value - v
        Me.mode = modeE.normal
        fromVar()
    End Sub


    ''' <summary>
    ''' Scans backwards from x in steps of xs and leaves in x the earlier sample of the first match;
    ''' on a miss or error x becomes trStream, and when off it becomes trStream at once.
    ''' </summary>
    Sub getValTrigger(ByRef x As Long, ByVal xs As Long, ByVal numpts As Integer)
        If runMode = runModeE.off Then x = trStream : Exit Sub

        Dim i As Integer
        Dim val3 As Integer
        Dim val As Integer
        Dim sum As Long, t As Long, t2 As Long

        Try
            With ch.ext
                ' Only level comparisons get an auto level: the mean of numpts samples taken every
                ' 2*xs going back from x.
                If mode = modeE.auto AndAlso compare < compareE.bitP Then
                    'first do autoscale on the trigger level
                    value = 0
                    t = x : t2 = xs * 2
                    sum = 0
                    For i = 1 To numpts
                        ' Position x is divided by cconv to a packet number, scaled by intspacket
                        ' and offset by the channel's boffset to read this channel's word.
                        sum += extd.vals(CInt(t \ extd.cconv) * extd.intspacket + .boffset)
                        t -= t2
                    Next
                    value = sum / numpts
                End If
                ' Keeps x from going below zero: x=1000, xs=10, numpts=500 gives min(100,500)-1 =
                ' 99, so edge scans read 990 down to 0.
                numpts = CInt(Math.Min(x \ xs, numpts)) - 1
                If numpts < 0 Then x = 0 : Exit Sub
                Select Case compare
                    Case compareE.bitP, compareE.bitF, compareE.bitR
                        ' Because x moves backwards, val holds the later sample and val3 the one
                        ' xs earlier; the bit test needs earlier and mask equal to v1, later and
                        ' mask equal to v2.
                        val = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset) : x -= xs
                        For i = 0 To numpts
                            val3 = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset)
                            If (val3 And mask) = v1 And (val And mask) = v2 Then
                                GoTo tstop
                            Else
                                val = val3 : x -= xs
                            End If
                        Next
                    Case compareE.rise
                        val = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset) : x -= xs
                        For i = 0 To numpts
                            val3 = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset)
                            ' Rising means the earlier sample is below the level and the later one
                            ' at or above it; level 100, earlier 90, later 110 is a hit with x
                            ' left on the earlier sample.
                            If val3 < value And val >= value Then
                                GoTo tstop
                            Else
                                val = val3 : x -= xs
                            End If
                        Next
                    Case compareE.fall
                        val = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset) : x -= xs
                        For i = 0 To numpts
                            val3 = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset)
                            If val3 > value And val <= value Then
                                GoTo tstop
                            Else
                                val = val3 : x -= xs
                            End If
                        Next
                    Case compareE.equal
                        ' Plain level comparisons test each sample alone, starting at x itself.
                        For i = 0 To numpts
                            val3 = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset)
                            If val3 = value Then
                                GoTo tstop
                            Else : x -= xs
                            End If
                        Next
                    Case compareE.greater
                        For i = 0 To numpts
                            val3 = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset)
                            If val3 > value Then
                                GoTo tstop
                            Else : x -= xs
                            End If
                        Next
                    Case compareE.less
                        For i = 0 To numpts
                            val3 = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset)
                            If val3 < value Then
                                GoTo tstop
                            Else : x -= xs
                            End If
                        Next
                    Case compareE.different
                        For i = 0 To numpts
                            val3 = extd.vals(CInt(x \ extd.cconv) * extd.intspacket + .boffset)
                            If val3 <> value Then
                                GoTo tstop
                            Else : x -= xs
                            End If
                        Next
                End Select
                trigOK += 1
                x = trStream
                Exit Sub
tstop:
                trStream = x
                trigOK = 0
                ' A singleshot trigger raises extd.singleshot on its hit; the run-mode setters
                ' clear it to rearm.
                If runMode = runModeE.singleshot And Not extd.singleshot Then
                    extd.singleshot = True
                End If
            End With
        Catch ex As Exception
            x = trStream
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first decoded frame index meeting the level comparison, or 0 when ch is not the
    ''' graph trigger's channel, the trigger is off, the mode is amFrame or the comparison is on
    ''' bits.
    ''' </summary>
    Function getFrameTrigger(ByVal ch As graphCh, ByVal skip As Double) As Long
        If ch IsNot mygraph.tr.ch OrElse runMode = runModeE.off Then Return 0
        Dim c, dp As Integer
        Dim tx As Integer
        Dim val As Integer, val2 As Integer
        Dim fs As Integer

        With ch.ext

            Dim avg As Long, ac As Integer
            If mode = modeE.auto AndAlso compare < compareE.bitP Then
                avg = 0
                ' Averages decoded samples 0 to framesamples-50; in amFrame mode the average,
                ' through div, becomes the level and the scan is skipped.
                For tx = 0 To extd.framesamples - 50
                    val = .decode(extd.qsdata(tx))
                    avg += val
                    ac = ac + 1
                Next
                Dim davg As Double = avg / ac
                If extd.mode = vpMode.amFrame Then
                    Me.value = .div(davg)
                    Return 0
                ElseIf Math.Abs(davg - value) > 0.01 Then
                    value = davg
                    extd.updateFrame()
                End If
            End If

            c = 0
            If extd.mode = vpMode.amFrame Then Return 0
            tx = 0
            fs = extd.framesamples
            Select Case compare
                Case compareE.bitP, compareE.bitF, compareE.bitR
                    Return 0
                Case compareE.rise
                    val = .decode(extd.qsdata(tx))
                    ' Scanning forwards, val is the earlier sample and val2 the later, so rising
                    ' needs val at or below the level and val2 above it.
                    For c = tx + 1 To fs
                        val2 = .decode(extd.qsdata(c))
                        If val2 > value And val <= value Then
                            GoTo tstop
                        End If
                        val = val2
                    Next
                Case compareE.fall
                    val = .decode(extd.qsdata(tx))
                    For c = tx + 1 To fs
                        val2 = .decode(extd.qsdata(c))
                        If val2 < value And val >= value Then
                            GoTo tstop
                        End If
                        val = val2
                    Next
                Case compareE.equal
                    For c = tx + 1 To fs
                        val2 = .decode(extd.qsdata(c))
                        If val2 = value Then
                            GoTo tstop
                        End If
                    Next
                Case compareE.greater
                    For c = tx + 1 To fs
                        val2 = .decode(extd.qsdata(c))
                        If val2 > value Then
                            GoTo tstop
                        End If
                    Next
                Case compareE.less
                    For c = tx + 1 To fs
                        val2 = .decode(extd.qsdata(c))
                        If val2 < value Then
                            GoTo tstop
                        End If
                    Next
                Case compareE.different
                    For c = tx + 1 To fs
                        val2 = .decode(extd.qsdata(c))
                        If val2 <> value Then
                            GoTo tstop
                        End If
                    Next
            End Select
            ' A loop that finishes without a hit leaves c at fs+1, which is returned.
            trigOK += 1
            Return c
tstop:
            c -= dp
            trigOK = 0
            ' The hit index is kept in trFrame as well as returned.
            trFrame = c
            Return c
        End With
    End Function

    ''' <summary>
    ''' Draws a 15-pixel-wide glyph at (x, y): a low-to-high step for 'r', high-to-low for 'f', a
    ''' top line for '1', a bottom line for '0' and nothing for 'x'.
    ''' </summary>
    Sub drawb(ByVal g As Graphics, ByVal c As Char, ByVal br As Brush, ByVal x As Integer, ByVal y As Integer)
        Dim h As Integer = 10
        Dim lm As Integer = 5
        Dim x2 As Integer = x + lm
        Dim x3 As Integer = x2 + lm
        Dim x4 As Integer = x3 + lm
        ' Screen y grows downward, so y is the high level and y2, 10 pixels lower, the low level.
        Dim y2 As Integer = y + h
        Select Case c
            Case "x"c : Return
            Case "r"c
                Dim p(3) As Point
                p(0).X = x : p(1).X = x2 : p(2).X = x3 : p(3).X = x4
                p(0).Y = y2 : p(1).Y = y2 : p(2).Y = y : p(3).Y = y
                g.DrawLines(Pens.Black, p)
            Case "f"c
                Dim p(3) As Point
                p(0).X = x : p(1).X = x2 : p(2).X = x3 : p(3).X = x4
                p(0).Y = y : p(1).Y = y : p(2).Y = y2 : p(3).Y = y2
                g.DrawLines(Pens.Black, p)
            Case "1"c
                Dim p(1) As Point
                p(0).X = x : p(1).X = x4
                p(0).Y = y : p(1).Y = y
                g.DrawLines(Pens.Black, p)
            Case "0"c
                Dim p(1) As Point
                p(0).X = x : p(1).X = x4
                p(0).Y = y2 : p(1).Y = y2
                g.DrawLines(Pens.Black, p)
        End Select
    End Sub

    ''' <summary>
    ''' Draws group names as vertical text, each bit's name right-aligned at x3, then trigger glyphs
    ''' beside the rows the trigger uses.
    ''' </summary>
    Sub legendLSA(ByRef g As Graphics, ByRef nf As Font, ByVal grid As Rectangle, ByVal lch As graphCh)
        Try
            With lch.ext
                Dim x As Integer = grid.X
                Dim x2 As Integer = x + nf.Height
                Dim x3 As Integer = x2 + nf.Height * 2
                ' Splits the height into numbits*2+1 bands; rows start one band down and are two
                ' bands apart, so a height of 210 with 10 bits puts labels at Y+10, Y+30 and so
                ' on.
                Dim y1 As Double = grid.Height / (.numbits * 2 + 1)
                Dim y As Double = grid.Y + y1
                y1 = y1 * 2
                Dim sf As New StringFormat
                Dim sf2 As New StringFormat
                sf.FormatFlags = StringFormatFlags.DirectionVertical
                sf2.Alignment = StringAlignment.Far
                Dim outps As String
                Dim yo As Double = y
                Dim a As Integer = 0
                For bg As Integer = 0 To .numbitgroups - 1
                    g.DrawString(.bitgroup(bg), nf, mbrush(bg), x, CInt(yo), sf)
                    ' a carries on between groups and bitgroupsep(bg) is where group bg stops, so
                    ' each group prints its own run of bits.
                    For a = a To .bitgroupsep(bg) - 1
                        outps = .bitName(a)
                        ' Unnamed bits are labelled with their bit number.
                        If outps = "" Then outps = .bitMap(a).ToString
                        g.DrawString(outps, nf, mbrush(bg), x3, CInt(yo), sf2)
                        yo += y1
                    Next
                Next

                If runMode = runModeE.off Then Exit Sub

                If opMode = opModeE.singlebit Or opMode = opModeE.rs232 Then
                    ' Rows follow bitMap order, so the trigger bit's row is its position in
                    ' bitMap.
                    Dim i As Integer = Array.IndexOf(.bitMap, bit)
                    drawb(g, compareBitC(compare - 7), Brushes.Black, x3, CInt(y + (i * y1)))
                ElseIf opMode = opModeE.multibit Then
                    For j As Integer = 0 To .numbits - 1
                        ' bitpattern is indexed from bit 31, hence 31 minus the channel bit.
                        Dim c As Char = bitpattern(31 - .bitMap(j))
                        If c <> "x" Then
                            drawb(g, c, Brushes.Black, x3, CInt(y + j * y1))
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            Throw New vpex("Legend LSA", ex)
        End Try
    End Sub
#Region "funchandlers"
    ''' <summary>
    ''' The get handlers pass the current field and md to mygraph.modeRet; the set handlers parse
    ''' the text, store it and call fromVar so the masks stay in step.
    ''' </summary>
    Function getmode(ByVal varp As Integer, ByVal md As Integer) As Object
        Return mygraph.modeRet(md, mode)
    End Function

    Function setmode(ByVal varp As Integer, ByVal v As String) As Boolean
        mode = globals.vali(v)
        fromVar()
    End Function

    Function getopmode(ByVal varp As Integer, ByVal md As Integer) As Object
        Return mygraph.modeRet(md, opMode)
    End Function

    Function setopmode(ByVal varp As Integer, ByVal v As String) As Boolean
        opMode = vali(v)
        fromVar()
    End Function

    Function getrunmode(ByVal varp As Integer, ByVal md As Integer) As Object
        Return mygraph.modeRet(md, runMode)
    End Function

    Function setrunmode(ByVal varp As Integer, ByVal v As String) As Boolean
        ' Turning on from off places the trigger two divisions past the time offset; clearing
        ' extd.singleshot rearms a singleshot capture.
        If runMode = runModeE.off Then sethorz(2)
        runMode = globals.vali(v)
        extd.singleshot = False
        fromVar()
    End Function

    Function takestep(ByVal varp As Integer, ByVal v As String) As Boolean
        runMode = runModeE.singleshot
        extd.singleshot = False
        fromVar()
    End Function

    Function getEdge(ByVal varp As Integer, ByVal md As Integer) As Object
        Return mygraph.modeRet(md, compare)
    End Function

    Function setEdge(ByVal varp As Integer, ByVal v As String) As Boolean
        compare = vali(v)
        fromVar()
    End Function

    Function getSource(ByVal varp As Integer, ByVal md As Integer) As Object
        ' In amFrame mode the external input is reported as source 2, which setSource maps back.
        If extd.mode = vpMode.amFrame And ext Then
            Return mygraph.modeRet(md, 2)
        ElseIf varp = 0 Then
            Return mygraph.modeRet(md, source)
        Else
            ' varp picks one bit of source: varp 2 gives s = 2.
            Dim s As Integer = 1 << (varp - 1)
            Return mygraph.modeRet(md, source And s)
        End If
    End Function

    Function setSource(ByVal varp As Integer, ByVal vs As String) As Boolean
        Dim v As Integer = vali(vs)
        ext = False
        ' In amFrame mode 2 means the external input, stored as ext with source 0.
        If extd.mode = vpMode.amFrame And v = 2 Then
            v = 0
            ext = True
        End If
        ' Values at or above numch are not stored.
        If v < mygraph.numch Then
            source = v
            fromVar()
        End If
    End Function

    Function getExtLevel(ByVal varp As Integer, ByVal md As Integer) As Object
        ' Rounds the level to two decimals: 1.234 becomes 123, then 1.23.
        Return mygraph.modeRet(md, CInt(extval * 100) / 100)
    End Function

    Function setExtLevel(ByVal varp As Integer, ByVal vs As String) As Boolean
        ' Val reads the leading number of the text, then the main form is asked to update.
        Trigger.extval = Val(vs)
        extd.mainform.dothis(ExtData.does.doupdate)
    End Function

    Function getBit(ByVal varp As Integer, ByVal md As Integer) As Object
        Return mygraph.modeRet(md, -bit)
    End Function

    Function setBit(ByVal varp As Integer, ByVal v As String) As Boolean
        bit = vali(v)
        fromVar()
    End Function

    Function getBaud(ByVal varp As Integer, ByVal md As Integer) As Object
        Return mygraph.modeRet(md, -baud)
    End Function

    Function setBaud(ByVal varp As Integer, ByVal v As String) As Boolean
        baud = vali(v)
        fromVar()
    End Function
#End Region
    ''' <summary>
    ''' Order matters: codes 0 to 5 index compareValueC, bitX to bitF are compareBitC indexes plus
    ''' 7, and "compare &lt; bitP" marks a level comparison.
    ''' </summary>
    Enum compareE
        rise = 0
        fall
        equal
        greater
        less
        different
        bitP
        bitX
        bitR
        bitF
        bit0
        bit1
    End Enum
    Enum modeE
        auto = 0
        normal
    End Enum
    Enum opModeE ' as opmode
        singlebit = 0
        multibit = 1
        value = 2
        rs232 = 3
    End Enum
    ''' <summary>
    ''' off must stay 0, since activity is tested as runMode &gt; 0.
    ''' </summary>
    Enum runModeE
        off = 0
        continuous = 1
        singleshot = 2
    End Enum
End Class
