' Connects the application to a device on a serial link. It writes settings into device memory as
' 32-bit words through com.Send, reads channel values back from the sample buffers vals, qsdata
' and fzdata, and turns configuration text into channels. It also runs external compilers and
' loaders and shows error dialogs. Data moves in one direction: the cfgstr setter parses
' configuration lines into cfg, then assigns channelList, which gives each extch a word offset.
' sendDefaults, sendStrToCh, doAC and getVal then use those offsets with extd.varptr or nowintidx.
' Most state is shared through extd and the imported globals. changeBufferSize sets maxInts, which
' changePacketSize reads to derive its wrap indexes, and makefirmware needs the userdir and appdir
' that initfirm assigns first.
Imports System.IO
Imports fentanor
Imports fentanor.globals
Imports vplib.globals

Public Class MExtData
    Inherits ExtData
    ''' <summary>
    ''' Windows API import. The Auto modifier lets the runtime pick the ANSI or Unicode entry point.
    ''' setdll uses it to add the plug-in folder to the process DLL search path.
    ''' </summary>
    Public Declare Auto Function SetDllDirectory Lib "kernel32.dll" Alias "SetDllDirectory" (ByVal lpFileName As String) As Boolean
    Sub New()
        dobrush()
    End Sub
    ''' <summary>
    ''' Looks the setting up by name and returns it as Object, so callers must cast the result
    ''' themselves.
    ''' </summary>
    Public Overrides Function getmy(ByVal s As String) As Object
        Return My.Settings(s)
    End Function
    ''' <summary>
    ''' Tests bit b of permi. For example, permi = 5 (binary 101) allows b = 0 and b = 2 but not b =
    ''' 1. VB masks an Integer shift count to five bits, so b = 32 tests bit 0 again.
    ''' </summary>
    Public Overrides Function allow(ByVal b As Integer) As Boolean
        Return (permi And (1 << b)) <> 0
    End Function
    ''' <summary>
    ''' Changes the port setting in memory only; unlike newfirmdir, no My.Settings.Save call follows
    ''' here.
    ''' </summary>
    Public Overrides Sub changeport(ByVal p As String)
        My.Settings.port = p
    End Sub
    Public Overrides Sub sendDefaults()
        Dim sent As Integer
        For Each c As extch In extd.ch
            With c
                Select Case .setVal
                    Case 1
                        ' boffset counts 32-bit words and is shifted by 2 to a byte address.
                        ' setVal 1 sends the default once and clears the flag, setVal 2 resends
                        ' the edited value on every call, and setVal 0 only reads back. editValue
                        ' becomes div of the integer that was sent, negative ones included.
                        sent = CType(.mul(.defaultValue), Integer)
                        send(extd.varptr + (.boffset << 2), sent, True)
                        .editValue = .div(sent)
                        .setVal = 0
                    Case 2
                        sent = CType(.mul(.editValue), Integer)
                        send(extd.varptr + (.boffset << 2), sent, True)
                        .editValue = .div(sent)
                    Case 0
                        .editValue = .div(getVal(c))
                End Select
            End With
        Next
    End Sub
    ''' <summary>
    ''' Falls back to firmdir when no file is selected; VB treats Nothing as equal to String.Empty,
    ''' so a null selfile also lands there. If GetDirectoryName throws, for example on a malformed
    ''' path, the result is an empty string.
    ''' </summary>
    Public Overrides Function selDir() As String
        Try
            If extd.selfile = String.Empty Then Return extd.firmdir
            Return Path.GetDirectoryName(extd.selfile)
        Catch
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' A NaN bound means no limit on that side. The maximum is tested first, so with maxv 10 and
    ''' minv NaN an input of 12 becomes 10 and 3 passes through.
    ''' </summary>
    Private Function limitValue(ByVal a As extch, ByVal b As Double) As Double
        If Not Double.IsNaN(a.maxv) AndAlso b > a.maxv Then Return a.maxv
        If Not Double.IsNaN(a.minv) AndAlso b < a.minv Then Return a.minv
        Return b
    End Function
    ''' <summary>
    ''' Chooses the target address first: varptr plus four bytes per boffset word for plain
    ''' channels, or the array's propPtr for array channels. The raw text is recorded in changed
    ''' before any send, even when a type 2 or 3 channel returns early without sending.
    ''' </summary>
    Public Overrides Sub sendStrToCh(ByVal c As extch, ByVal str As String)
        Dim var As Integer
        If c.array = -1 Then
            var = extd.varptr + (c.boffset << 2)
        Else
            var = extd.array(c.array).propPtr
        End If
        changed.Item(c.name) = str
        ' base -1 sends the text as characters, base -2 sends the clamped and scaled value as
        ' single-precision bits, and any other base sends it as a rounded scaled integer.
        If c.base = -1 Then
            send(var, str)
        ElseIf c.base = -2 Then
            Dim b() As Byte = System.BitConverter.GetBytes(CType(c.mul(limitValue(c, str2val(str))), Single))
            ' With len 4 and terminate False, the byte-array send loops once (i = 0 to 1 step 4)
            ' and writes exactly one word at var, with no trailing zero word.
            send(var, b, 4, False).ToString()
        Else
            Dim val As Double = limitValue(c, str2val(str))
            Select Case c.type
                Case 2, 3
                    Return
                Case 1
                    ' For a type 1 channel, editValue keeps the clamped value before mul is
                    ' applied, matching how sendDefaults reads editValue back.
                    c.editValue = val
            End Select
            send(var, c.mul(val))
        End If
    End Sub
    ''' <summary>
    ''' The result is CUInt of val. A negative val makes that conversion throw after com.Send has
    ''' already run, and the Catch then returns 0, so a 0 result does not by itself mean nothing was
    ''' sent.
    ''' </summary>
    Public Overrides Function send(ByVal cfg As Integer, ByVal val As Double, Optional ByVal flush As Boolean = True) As UInteger
        Try
            com.Send(cfg, CType(val, Integer), flush)
            Return CUInt(val)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Overrides Function send(ByVal cfg As Integer, ByVal val As Integer, Optional ByVal flush As Boolean = True) As UInteger
        Try
            com.Send(cfg, val, flush)
            Return CUInt(val)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' ASCII encoding turns characters outside ASCII into '?'. UBound, the last index, is passed as
    ''' len, and terminate is True. Thus "abcde" sends "abcd" at cfg and "e" with three zero bytes
    ''' at cfg+4, "abcd" sends its word plus an all-zero word at cfg+4, and an empty string sends a
    ''' single zero word at cfg.
    ''' </summary>
    Public Overrides Function send(ByVal cfg As Integer, ByVal val As String, Optional ByVal flush As Boolean = True) As String
        Try
            Dim enc As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
            Dim bytes() As Byte = enc.GetBytes(val)
            send(cfg, bytes, UBound(bytes), True)
            Return val
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Writes the bytes as little-endian Int32 words at consecutive 4-byte addresses. len is
    ''' treated as the last index when terminate is True but as a count on the float path, and the
    ''' result is always 0.
    ''' </summary>
    Public Overrides Function send(ByVal cfg As Integer, ByVal b() As Byte, ByVal len As Integer, ByVal terminate As Boolean, Optional ByVal flush As Boolean = True) As UInteger
        Try
            Dim i As Integer
            Dim i0 As Integer
            Dim b0(4) As Byte
            Dim curint As Integer
            'send all full 4-byte strings
            For i = 0 To len - 3 Step 4
                curint = System.BitConverter.ToInt32(b, i)
                com.Send(cfg + i, curint, flush)
            Next
            ' After the For loop, i sits one step past its last iteration, so i0 is the index of
            ' the first byte not yet sent. At most three bytes remain, and b0 pads them with
            ' zeros.
            i0 = i
            'send partially full 4-byte strings (w/extra zeros)
            If terminate Then
                For i = i0 To len
                    b0(i - i0) = b(i)
                Next
                curint = System.BitConverter.ToInt32(b0, 0)
                com.Send(cfg + i0, curint, flush)
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' For each channel whose acdcMode is 1, the code averages 100 recent samples and subtracts div
    ''' of that average from the channel's offset, which moves its zero to the current level. After
    ''' that, replScale and replOffset can overwrite scal and offset from other channels' live
    ''' values. Any exception ends the whole pass silently.
    ''' </summary>
    Public Overrides Sub doAC()
        Try
            Dim total As Double
            Dim nsample As Integer = 100
            Dim j, len, pktlen, cstart As Integer
            For Each c As extch In extd.ch
                With c
                    c.setScale()
                    If .acdcMode = 1 Then
                        cstart = nowintidx + .boffset
                        pktlen = extd.wirePacketLen
                        ' This is the stride through qsdata for frame samples. For qslen 1440
                        ' there are 360 ints, so the stride is 3 and j = 1..100 reads indices 3 to
                        ' 300.
                        len = qslen \ 4 \ nsample
                        ' Spreads the samples out on fast links. With pktlen 8 and connectbaud
                        ' 115200, 800 < 115200, so the backward step becomes 80 ints.
                        If pktlen * nsample < connectbaud Then pktlen = pktlen * 10

                        ' If walking back 100 steps would go below zero, the start moves forward
                        ' by that span so that every index stays non-negative. The samples read
                        ' then lie ahead of nowintidx in the buffer.
                        If cstart - (nsample * pktlen) < 0 Then
                            cstart += (pktlen * nsample)
                        End If
                        Select Case .type
                            Case 1
                                ' For an edit channel the average is simply editValue, because the
                                ' total is editValue times nsample.
                                total = .editValue * nsample
                            Case 0
                                For j = 1 To nsample
                                    cstart -= pktlen
                                    total += vals(cstart)
                                Next
                                ' The sum collected above is replaced by the single current
                                ' sample, and nsample becomes 1, so a type 0 channel's offset
                                ' shift uses only its latest value.
                                cstart = nowintidx + .boffset
                                total = vals(cstart)
                                nsample = 1
                            Case 3
                                If .isframe Then
                                    For j = 1 To nsample
                                        total += c.decode(qsdata(len * j))
                                    Next
                                Else
                                    For j = 1 To nsample
                                        cstart -= pktlen
                                        total += c.decode(vals(cstart))
                                    Next
                                End If
                            Case 2
                                For j = 1 To nsample
                                    total += qsdata(len * j)
                                Next
                        End Select
                        .offset -= .div(total / nsample)
                        ' total and nsample are reset because they are shared across loop
                        ' iterations; the next channel would otherwise start with this channel's
                        ' sum or with nsample 1.
                        total = 0.0#
                        nsample = 100
                    End If

                    If .replScale IsNot Nothing Then
                        .scal = .replScale.div(getVal(.replScale))
                    End If

                    If .replOffset IsNot Nothing Then
                        .offset = .replOffset.div(getVal(.replOffset))
                    End If
                End With
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reinterprets the 32 bits as an IEEE single rather than converting numerically;
    ''' &amp;H3F800000 gives 1.0.
    ''' </summary>
    Public Overrides Function fromfloat(ByVal i As Integer) As Double
        Dim b() As Byte = System.BitConverter.GetBytes(i)
        Return System.BitConverter.ToSingle(b, 0)
    End Function

    ''' <summary>
    ''' Removes the base folder prefix, ignoring case under the current culture. With bd "C:\a", the
    ''' path "c:\A\b.spin" becomes "\b.spin"; the leading backslash stays when bd lacks a trailing
    ''' one, and makeFileLong relies on it.
    ''' </summary>
    Public Overrides Function makeFileShort(ByVal bd As String, ByVal f As String) As String
        If f.StartsWith(bd, System.StringComparison.CurrentCultureIgnoreCase) Then
            Return f.Substring(Len(bd))
        Else
            Return f
        End If
    End Function
    ''' <summary>
    ''' Only text starting with "\" is treated as relative to bd, so "\b.spin" becomes
    ''' Path.Combine(bd, "b.spin"). Nothing and the empty string both compare equal to Nothing in
    ''' VB, become "\", and end up returning bd itself.
    ''' </summary>
    Public Overrides Function makeFileLong(ByVal bd As String, ByVal inp As String) As String
        If inp = Nothing Then inp = "\"
        If inp(0) <> "\" Then Return inp
        inp = inp.Substring(1)
        Return Path.Combine(bd, inp)
    End Function
    ''' <summary>
    ''' A folder that does not exist is replaced by the first list entry, and a default name is
    ''' added first if the list is empty. A case-insensitive match saves only the index. Otherwise
    ''' the folder is appended, the whole list is saved joined by "|", and after the loop i already
    ''' equals the count before the Add.
    ''' </summary>
    Public Overrides Function newfirmdir(ByVal s As String) As Integer
        If Not Directory.Exists(s) Then
            If firmdirlong.Count = 0 Then firmdirlong.Add("Parallax")
            s = firmdirlong(0)
        End If
        extd.firmdir = s
        Dim i As Integer
        For i = 0 To firmdirlong.Count - 1
            If s.ToLower = firmdirlong(i).ToLower Then
                My.Settings.firmwaren = i
                My.Settings.Save()
                Return i   'exists, change reference
            End If
        Next
        extd.firmdirlong.Add(s)
        My.Settings.otherfirmware = Join(extd.firmdirlong.ToArray, "|")
        My.Settings.firmwaren = i
        My.Settings.Save()
        Return i
    End Function
    ''' <summary>
    ''' "true" and "false" match in any case. "$FF" is read as hex (255) and "%101" as binary (5),
    ''' both as unsigned 32-bit values. Everything else goes through unsci. An empty string throws
    ''' at s(0); the error is traced, and the function then ends with its default 0. A null s throws
    ''' before the Try.
    ''' </summary>
    Public Overrides Function str2val(ByVal s As String) As Double
        Dim t As String = s.ToLower
        Try
            If t = "true" Then Return 1.0#
            If t = "false" Then Return 0.0#
            If s(0) = "$" Then Return Convert.ToUInt32(s.Substring(1), 16) 'Hex
            If s(0) = "%" Then Return Convert.ToUInt32(s.Substring(1), 2) 'Binary
            Return unsci(s)
        Catch ex As Exception
            errTrace(ex)
        End Try
    End Function
    Public Overrides Function fullfn(ByVal s As String) As String
        Return pcmb(firmdir, s) & ".spin"
    End Function
    ''' <summary>
    ''' The last backslash is stripped before the last dot is searched for, so dots in folder names
    ''' do not count: "C:\x.y\a.b.spin" gives "a.b".
    ''' </summary>
    Public Overrides Function justfn(ByVal s As String) As String
        Dim a As Integer
        If s = String.Empty Then Return String.Empty
        Try
            a = s.LastIndexOf("\")
            If a > -1 Then s = s.Substring(a + 1)
            a = s.LastIndexOf(".")
            If a > -1 Then s = s.Substring(0, a)
        Catch
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Keeps a single snapshot of the widget XML; each call replaces the previous one, and reset
    ''' reloads whichever snapshot is current.
    ''' </summary>
    Public Overrides Sub addUndo()
        undoX = New xmldocument2()
        undoX.AppendChild(gr.widgets.toXML(undoX))
    End Sub
    ''' <summary>
    ''' Does nothing unless the link is connected and a frame buffer exists, and a scope form, when
    ''' present, takes over completely. Otherwise the trigger settings go to fixed word offsets from
    ''' qsptr: +4 and +8 for the two levels, +0 for the mask, +16 for the enable flag and +20 for
    ''' the frame count. Only the final call passes True for flush.
    ''' </summary>
    Public Overrides Sub updateFrame()
        If Not connected Then Return
        If qslen = 0 Then Return
        If mpscope IsNot Nothing Then
            mpscope.doupdateframe()
            Return
        End If
        If framegraph Is Nothing Then
            Globals.com.Send(extd.qsptr, 0, False)
            Globals.com.Send(-1, 3, True)
        Else
            With framegraph
                If .tr.isactive Then
                    Globals.com.Send(extd.qsptr + 4, .tr.v1, False)
                    Globals.com.Send(extd.qsptr + 8, .tr.v2, False)
                    Globals.com.Send(extd.qsptr, .tr.mask, False)
                    Globals.com.Send(extd.qsptr + 16, 1, False)
                Else
                    Globals.com.Send(extd.qsptr, 0, False)
                    Globals.com.Send(extd.qsptr + 16, 0, False)
                    Globals.com.Send(-1, 0, False)
                End If
                updateFrameHz(.timeScreen)
                Globals.com.Send(extd.qsptr + 20, extd.framects, False)
                Globals.com.Send(-1, 3, True)
            End With
        End If
    End Sub
    ''' <summary>
    ''' timeScreen is ByRef, so a 0 in the caller is raised to 0.1 there too. Frequency is 180 /
    ''' timeScreen. If propclk were 80,000,000 and timeScreen 0.001, frequency would be 180,000,
    ''' framects 444 (not snapped), and timeFrame 360/180000 = 0.002 s for a small frame.
    ''' </summary>
    Public Sub updateFrameHz(ByRef timeScreen As Double)
        If timeScreen = 0.0# Then timeScreen = 0.1
        Dim frequency As Long = CType(180.0# / timeScreen, Int64)
        extd.framects = CType((extd.propclk / frequency), Integer)
        'must be 1/4 of some y*2^n (up till 1/8, can only be 1/4,1/2,1)
        Select Case extd.qslen
            Case extd.smallFrame
                ' Small counts are snapped to the few allowed values, and frequency is recomputed
                ' from them. Counts that are not snapped keep the frequency derived from
                ' timeScreen.
                Select Case extd.framects
                    Case Is < 4
                        extd.framects = 0
                        frequency = extd.propclk \ 4
                    Case Is < 17
                        extd.framects = 1
                        frequency = extd.propclk \ 16
                End Select
            Case extd.largeFrame
                Select Case extd.framects
                    Case Is < 2
                        extd.framects = 0
                        frequency = extd.propclk
                    Case Is < 3
                        extd.framects = 2
                        frequency = extd.propclk \ 2
                    Case Is <= 4
                        extd.framects = 4
                        frequency = extd.propclk \ 4
                End Select
            Case Else
                Throw New Exception("Invalid QSLEN")
        End Select
        extd.timeFrame = extd.framesamples / frequency
    End Sub
    Public Overrides Sub reset()
        ' Returns when addUndo has never run; otherwise it reloads the saved widget XML and then
        ' calls fromcfg.
        If undoX Is Nothing Then Return
        Dim i As Integer = gtabs.TabIndex
        gr.loadwidget(extd.undoX) : gr.fromcfg()
    End Sub
    ''' <summary>
    ''' inmsg is True only while the modal box is open; the text is traced at level 0 afterwards.
    ''' </summary>
    Public Overrides Sub msg(ByVal str As String)
        inmsg = True
        MessageBox.Show(mf, str, "Message", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        inmsg = False
        tracer(str, 0)
    End Sub
    Public Overrides Sub tracer(ByVal s As String, Optional ByVal se As Integer = 0)
        Globals.Tracer(s, se)
    End Sub
    ''' <summary>
    ''' Returns False at once when extd.running is off. Otherwise it disconnects first. If errTrace
    ''' returns True, it clears inerr and returns True without showing anything. inerr blocks a
    ''' nested call while a dialog is being built. The text offsets li, lf/le, ls/lt and e3/e2 mark
    ''' the message, the XML excerpt, the config line and a red highlight for later formatting.
    ''' </summary>
    Public Overrides Function errmsg(ByVal ex As Exception, ByVal exp As String) As Boolean
        If Not extd.running Then Return False
        Dim e As ErrMsg, li As Integer, le As Integer, lf As Integer, ls As Integer, lt As Integer, e2 As Integer, e3 As Integer
        Dim showDialog As Boolean = True
        disconnectProp()
        If errTrace(ex) Then inerr = False : Return True
        If inerr Then Return False
        inerr = True
        inmsg = True
        If ex Is Nothing Then ex = New Exception(String.Empty)
        e = New ErrMsg
        e.t.Text = ex.Message & vbCrLf
        e.other = getTrace()
        li = Len(ex.Message)
        Try
            If TypeOf ex Is xmlEx Then
                Dim ex2 As xmlEx = CType(ex, xmlEx)
                e.Text = "XML Error"
                lf = e.t.TextLength
                e.t.Text += getxmlfromline(ex2.line, lf, le)
                ' The XML position is offset by lf, where the excerpt starts in the text; ten
                ' characters from there are coloured red.
                If ex2.pos > 0 Then e3 = ex2.pos + lf : e2 = 10
            ElseIf TypeOf ex Is vpcfgex Then
                ' Configuration errors go to the simpler UserErrMsg dialog instead of the full
                ' report dialog.
                showDialog = False
                Dim ex2 As vpcfgex = CType(ex, vpcfgex)
                e.Text = "Configuration Error"
                If ex2.name > String.Empty Then
                    e.t.Text += "Current Config:" & vbCrLf
                    ls = e.t.TextLength
                    Dim tmp As String = ex2.name & "=" & extd.cfgstring(ex2.name)
                    lt = Len(tmp) : e.t.Text = e.t.Text & tmp & vbCrLf
                    If ex2.detail > String.Empty And ex2.detail <> "NIL" Then
                        ' Find returns the first occurrence anywhere in the text, so the
                        ' highlighted span is the first match of the detail string.
                        e3 = e.t.Find(ex2.detail)
                        e2 = Len(ex2.detail)
                    End If
                End If
            ElseIf TypeOf ex Is wdgtex Then
                Dim ex2 As wdgtex = CType(ex, wdgtex)
                e.Text = "Widget Error"
                If ex2.wdgt IsNot Nothing Then
                    e.t.Text &= String.Format("Error Widget Found(?): {0} <{1}>{2}", ex2.wdgt.name, ex2.wdgt.type, vbCrLf)
                    lf = e.t.TextLength : e.t.Text &= ex2.wdgt.getxml(lf, le) & " "
                End If
                If ex2.wdgt IsNot Nothing AndAlso extd.cfg IsNot Nothing AndAlso extd.cfg.ContainsKey(ex2.wdgt.name) Then
                    e.t.Text &= "Failure in Configuration File: "
                    Dim tmp As String = ex2.wdgt.name & " - " & extd.cfgstring(ex2.wdgt.name) & vbCrLf
                    ls = e.t.TextLength : lt = Len(tmp) : e.t.Text &= tmp & " "
                End If
            Else
                e.Text = "Runtime Error"
                e.t.Text &= exp
            End If
            If ex.InnerException IsNot Nothing Then
                e.t.Text &= vbCrLf & "Inner Exceptions:" & vbCrLf
                ' After this loop ex refers to the innermost exception, so the stack trace
                ' appended below and the message in the Catch both come from that exception.
                Do While ex.InnerException IsNot Nothing
                    ex = ex.InnerException : e.t.Text &= vbTab & ex.Message
                Loop
            End If
            Console.Out.WriteLine(e.t.Text)
            e.other &= vbCrLf & ex.StackTrace
            e.t.Select(0, li)
            e.t.SelectionFont = New Font("Courier New", 12, FontStyle.Bold)
            If lt > 0 Then
                e.t.Select(ls, lt)
                e.t.SelectionFont = New Font("Courier New", 8)
                e.t.SelectionIndent = 30
                ' Selecting the character just after the appended newline resets the indent, so
                ' the indent does not carry into later text.
                e.t.Select(ls + lt + 1, 1)
                e.t.SelectionIndent = 0
            End If
            If le > 0 Then
                e.t.Select(lf, le)
                e.t.SelectionFont = New Font("Courier New", 8)
                e.t.SelectionIndent = 30
                e.t.Select(lf + le + 1, 1)
                e.t.SelectionIndent = 0
            End If
            If e2 > 0 Then e.t.Select(e3, e2) : e.t.SelectionColor = Color.Red
            e.t.DeselectAll()
            If showDialog Then
                e.ShowDialog(mf)
                ' When the user ticks the box, the dialog text, the trace with the stack, and the
                ' user's comment are posted form-urlencoded as the parlen, other and issue fields.
                ' UrlEncode output is ASCII, so the ASCII encoding keeps every byte. The response
                ' is not read.
                If e.sendC.Checked Then
                    Dim wc As New System.Net.WebClient
                    wc.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
                    Dim parlen As String = e.t.Text
                    Dim url As String = "http://bugreports.example/bugmail.php"
                    Dim byteArray() As Byte = System.Text.Encoding.ASCII.GetBytes("parlen=" _
                                                                                  & System.Web.HttpUtility.UrlEncode(parlen) _
                                                                                  & "&other=" & System.Web.HttpUtility.UrlEncode(e.other) _
                                                                                  & "&issue=" & System.Web.HttpUtility.UrlEncode(e.commentT.Text))
                    Dim response() As Byte = wc.UploadData("http://bugreports.example/bugmail.php", "POST", byteArray)
                End If
            Else
                Dim se As New UserErrMsg
                se.Text = e.Text
                se.t.Text = e.t.Text
                se.ShowDialog(mf)
                ' Copying the result onto e lets the Abort and OK checks below treat both dialogs
                ' the same way.
                e.DialogResult = se.DialogResult
            End If
            If e.DialogResult = Windows.Forms.DialogResult.Abort Then mf.Close()
        Catch ex2 As Exception
            msg("Another Error Message encountered: " & ex.Message & vbCrLf & ex2.Message)
        End Try
        inerr = False
        inmsg = False
        ' Runs after inerr and inmsg are cleared, so any error raised by restartclean can be
        ' reported again.
        If e.DialogResult = Windows.Forms.DialogResult.OK Then restartclean()
        Return False
    End Function
    ''' <summary>
    ''' Expands and sets each entry of setd in this process's own environment, where it stays after
    ''' the call. Accessing StartInfo.EnvironmentVariables afterwards copies the current
    ''' environment, so the child sees the new values. UseShellExecute must be False for the
    ''' redirection to work. The command line is echoed to tb before start, and a start failure
    ''' shows a message and returns False.
    ''' </summary>
    Public Overrides Function callDos(ByVal setd As Dictionary(Of String, String), ByVal app As String, ByVal workingdir As String, ByVal arg As String, ByVal tb As TextBox, ByVal r As CompileErr, ByVal cdd As List(Of compileParseItem)) As Boolean
        Dim Proc As New Process
        For Each k As String In setd.Keys
            Dim ntext As String = Environment.ExpandEnvironmentVariables(setd.Item(k))
            Environment.SetEnvironmentVariable(k, ntext)
        Next
        With Proc.StartInfo
            .FileName = app
            Dim pathvar As String = .EnvironmentVariables("PATH")
            .UseShellExecute = False
            .WorkingDirectory = workingdir
            .CreateNoWindow = True
            .RedirectStandardError = True
            .RedirectStandardOutput = True
            .Arguments = arg
            tb.AppendText(.FileName & " " & .Arguments & vbCrLf)
            Try
                Proc.Start()
            Catch ex As Exception
                extd.msg("Unable to start command line App: " & .FileName)
                Return False
            End Try
        End With

        ' The error stream is read in the background, so neither pipe can fill up and stall the
        ' process. The loop ends only after the process has exited and the output is drained; the
        ' error lines follow the output lines. The exit code is not checked; errors reach r only
        ' through compileParseItem.check.
        Dim errText As Threading.Tasks.Task(Of String) = Proc.StandardError.ReadToEndAsync()
        Do Until Proc.HasExited And Proc.StandardOutput.EndOfStream
            If Proc.StandardOutput.EndOfStream = False Then
                writeToTextBox(tb, Proc.StandardOutput.ReadLine, r, cdd)
            End If
        Loop
        ' CRLF is listed first, so it splits as one break rather than two. The resulting empty
        ' pieces are dropped by writeToTextBox.
        For Each l As String In errText.Result.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.None)
            writeToTextBox(tb, l, r, cdd)
        Next
        Return True
    End Function
    ''' <summary>
    ''' Skips Nothing and empty lines; in VB, Nothing equals String.Empty, so the non-short-circuit
    ''' Or never dereferences null. Otherwise it moves the caret to the end, appends, scrolls into
    ''' view and passes the line to compileParseItem.check, which may fill r.
    ''' </summary>
    Private Sub writeToTextBox(ByVal tb As TextBox, ByVal line As String, ByRef r As CompileErr, ByVal cdd As List(Of compileParseItem))
        If (line Is Nothing) Or line = String.Empty Then Return
        With tb
            .SuspendLayout()
            .SelectionStart = .TextLength
            .AppendText(line & vbCrLf)
            .SelectionStart = .TextLength
            .ScrollToCaret()
            .ResumeLayout()
        End With
        compileParseItem.check(line, cdd, r)
    End Sub
    ''' <summary>
    ''' On success the image is saved to a uniquely named temp file, read back whole, returned
    ''' through img as Base64, and the file is deleted. On failure img is left untouched, and the
    ''' result carries the CompileErr, Fail and a tip.
    ''' </summary>
    Public Overrides Function compileToImage(ByVal fname As String, ByRef img As String) As LoadResult
        Dim p As New Propellent(mf.Handle, True, String.Empty)
        Dim r As New LoadResult
        Dim ce As CompileErr = p.CompileSource(fname, True)
        Dim tfn As String = Path.GetTempPath & Guid.NewGuid.ToString & ".binary"
        If ce.Error = String.Empty Then
            p.SaveImage(True, tfn, False)
            Dim fs As New System.IO.FileStream(tfn, IO.FileMode.Open)
            ' VB array bounds are inclusive, so Length - 1 as the upper bound gives exactly Length
            ' bytes.
            Dim b(fs.Length - 1) As Byte
            fs.Read(b, 0, fs.Length)
            fs.Close()
            img = System.Convert.ToBase64String(b)
            File.Delete(tfn)
        Else
            r.tip = New System.Text.StringBuilder("compilation failed.")
            r.Compile = ce
            r.Fail = True
        End If
        p.Dispose()
        Return r
    End Function
    ''' <summary>
    ''' Runs pio.doload under a StatusC with the arguments doload reads from st.arg: file, load
    ''' mode (1 = EEPROM), debug flag, port and whether to connect and configure afterwards.
    ''' </summary>
    Public Overrides Function loadProp(ByVal fname As String, ByVal mode As Integer, ByVal hdbg As Boolean, ByVal doconnect As Boolean, Optional ByVal port As String = "Auto") As LoadResult
        st = New StatusC("Loading", 0, AddressOf pio.doload)
        st.arg(StringTable.GetString(1354193215)) = fname
        st.arg(StringTable.GetString(1354193099)) = mode
        st.arg(StringTable.GetString(1354193114)) = hdbg
        st.arg(StringTable.GetString(1354193109)) = port
        st.arg(StringTable.GetString(1354180632)) = doconnect
        st.ShowDialog(mf)
        Return pio.lresult
    End Function
    ''' <summary>
    ''' Creates a fresh compiler instance per call and disposes it after a single compile.
    ''' </summary>
    Public Overrides Function compile(ByVal fname As String) As CompileErr
        Dim p As New Propellent(mf.Handle, True, String.Empty)
        Dim ce As CompileErr = p.CompileSource(fname, True)
        p.Dispose()
        Return ce
    End Function
    ''' <summary>
    ''' Compiles f1 and writes the image to f2. The caller receives the compile result and must
    ''' check ce.Error itself.
    ''' </summary>
    Public Overrides Function saveimage(ByVal f1 As String, ByVal f2 As String) As CompileErr
        Dim p As New Propellent(mf.Handle, True, String.Empty)
        Dim ce As CompileErr = p.CompileSource(f1, True)
        p.SaveImage(True, f2, False)
        p.Dispose()
        Return ce
    End Function
    ''' <summary>
    ''' Returns True when nothing failed. A stored exception is handed to errmsg. A load message
    ''' takes priority over a compile error. In mode 0 a compile error opens the bug view in the
    ''' editor and returns False without a message box. With handlecompile False, compile errors
    ''' return True untouched. Every path that shows a box also stops IO and sets draw.
    ''' </summary>
    Public Overrides Function loadmsg(ByVal le As LoadResult, Optional ByVal handlecompile As Boolean = True) As Boolean
        If Not le.Fail Then Return True
        Dim modename As String = If(extd.mode = 1, "VPP", "entire application")
        ' Adds a generic hint when no tip is present, so the box never shows an empty hint.
        If le.tip.ToString = String.Empty Then
            le.tip.AppendLine("There was a problem with the " & modename & ". Please check common problem list.")
        End If
        If le.Exception IsNot Nothing Then
            errmsg(le.Exception, le.Load) : Return False
        End If
        Dim title As String, r As String
        If le.Load > String.Empty Then
            title = "Loading Error on " & modename
            If extd.mode = 1 Then
                r = "Loading Source Into EEPROM Failed"
            Else
                r = String.Format("Load Error: {0}{1}{2}{3}", vbCrLf, le.Load, le.log, le.tip)
            End If
        ElseIf le.Compile.Error > String.Empty Then
            If Not handlecompile Then Return True
            Select Case extd.mode
                Case 0
                    extd.mainform.dothis(1001)
                    CType(extd.obj("spin"), ExtData.doer).dothis(ExtData.does.showbug, le.Compile)
                    Return False
                Case Else
                    title = "Compilation Error"
                    r = "Failed to build propeller application"
            End Select
        Else
            r = String.Format("Load Error: {0}{1}{2}{3}", vbCrLf, le.Load, le.log, le.tip)
            title = "Loading Error on " & modename
        End If
        ' Placeholder {1} is the title and {0} a newline, so the box reads "Error <title>:"
        ' followed by the body on the next line.
        r = String.Format("Error {1}: {0}{2}", vbCrLf, title, r)
        MsgBox(r, MsgBoxStyle.OkOnly, title)
        updatestatbar(title, Nothing)
        pio.doStopIO()
        extd.draw = True
        Return False
    End Function
    ''' <summary>
    ''' Tries up to four times. The first attempt that does not throw returns at once. If the docs
    ''' compile returns Nothing, a plain compile supplies the error and docs is left unchanged.
    ''' After four exceptions, the last exception's message is returned.
    ''' </summary>
    Public Overrides Function getSpinDocs(ByVal fname As String, ByRef docs As String) As CompileErr
        Dim p As New Propellent(mf.Handle, True, String.Empty)
        Dim sb As Object, ret As New CompileErr
        For i As Integer = 0 To 3
            Try
                sb = p.CompileSourceDocs(fname)
                If sb Is Nothing Then
                    ret = Me.compile(fname)
                Else
                    ret.Error = String.Empty
                    docs = CType(sb, System.Text.StringBuilder).ToString
                End If
                Return ret
            Catch ex As Exception
                ret.Error = ex.Message
            End Try
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Starts IO on the UI thread through Invoke with the argument 1. With wait set, it polls every
    ''' 20 ms for up to 101 rounds, about two seconds, while running and dosync stay True, then
    ''' reports connected.
    ''' </summary>
    Public Overrides Function connectProp(Optional ByVal wait As Boolean = False) As Boolean
        mf.Invoke(New Globals.doUIThread(AddressOf pio.startIO), 1)
        For i As Integer = 0 To 100
            If Not wait Then Exit For
            If Not running Then Exit For
            If Not dosync Then Exit For
            System.Threading.Thread.Sleep(20)
        Next
        Return connected
    End Function
    Public Overrides Function disconnectProp() As Boolean
        pio.sstopio(0)
    End Function
    Public Overrides Function getmem(ByVal b() As Byte) As Boolean

    End Function
    ''' <summary>
    ''' Reads byte n of fzdata in little-endian order: n = 6 takes word 1, bits 16 to 23. VB shifts
    ''' bind tighter than And, so each case masks after shifting, which also removes sign bits from
    ''' &gt;&gt;.
    ''' </summary>
    Public Overrides Function fbyte(ByVal n As Integer) As Integer
        Dim i As Integer = n >> 2
        Select Case n And 3
            Case 0
                Return CType(fzdata(i) And &HFF, Integer)
            Case 1
                Return CType(fzdata(i) >> 8 And &HFF, Integer)
            Case 2
                Return CType(fzdata(i) >> 16 And &HFF, Integer)
            Case 3
                Return CType(fzdata(i) >> 24 And &HFF, Integer)
            Case Else
                Return 0
        End Select
    End Function
    ''' <summary>
    ''' Patches one byte of the word and writes the word back, matching fbyte's order: n = 6 with v
    ''' = &amp;HAB makes fbyte(6) return &amp;HAB. v is stored into a Byte, so a value outside 0 to
    ''' 255 throws OverflowException.
    ''' </summary>
    Public Overrides Sub setfbyte(ByVal n As Integer, ByVal v As Integer)
        Dim b(4) As Byte
        Dim i As Integer = Math.Floor(n / 4)
        b = System.BitConverter.GetBytes(fzdata(i))
        b(n And 3) = v
        fzdata(i) = System.BitConverter.ToInt32(b, 0)
    End Sub
    ''' <summary>
    ''' Both branches agree except for type 0. base -2 channels hold float bits, so the raw int is
    ''' reinterpreted through fromfloat. Type 1 returns the rounded scaled edit value, type 3
    ''' recursively decodes the value of decCh, type 2 returns qsdata(0), and any other type gives
    ''' 0.
    ''' </summary>
    Public Overrides Function getVal(ByVal ch As extch) As Double
        If ch.base = -2 Then
            Select Case ch.type
                Case 1
                    Return CType(ch.mul(ch.editValue), Integer)
                Case 0
                    Return fromfloat(vals(nowintidx + ch.boffset))
                Case 3
                    Return ch.decode(getVal(ch.decCh))
                Case 2
                    Return qsdata(0)
            End Select
        Else
            Select Case ch.type
                Case 1
                    Return CType(ch.mul(ch.editValue), Integer)
                Case 0
                    Return vals(nowintidx + ch.boffset)
                Case 3
                    Return ch.decode(getVal(ch.decCh))
                Case 2
                    Return qsdata(0)
            End Select
        End If
        Return 0.0#
    End Function
    ''' <summary>
    ''' "/" divides as Double, and the Integer result rounds half to even. Once the buffer has
    ''' wrapped, the count comes from the aligned capacity, for example 5,000,000 / 8 - 2 = 624,998.
    ''' </summary>
    Public Overrides Function numSamples() As Integer
        If wrapped Then Return maxalignedbidx / intspacket - 2
        Return nowcidx / cconv - 2
    End Function
    ''' <summary>
    ''' "max" and the default "Auto" give 5000000 ints; otherwise the number is multiplied by
    ''' 25000, so "4" gives 100000. The array gets one extra element because VB bounds are inclusive.
    ''' </summary>
    Public Overrides Sub changeBufferSize(ByVal ns As String)
        Try
            If ns = "max" OrElse ns = "Auto" Then
                extd.maxInts = 5000000
            Else
                extd.maxInts = vali(ns) * 25000
            End If
            ' Allocating a new array drops all stored samples. The write indexes are reset by
            ' changePacketSize, which also derives maxalignedbidx from maxInts.
            extd.vals = New Integer(extd.maxInts) {}
        Catch ex As Exception
            Throw New vpex("Invalid data buffer size", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the folders from sdir and the documents folder, and points DLL loading at the plug-in
    ''' folder unless mono is set. It upgrades settings once and marks freshinstall, then rebuilds
    ''' the folder list. The saved index is clamped into range, so 7 with three entries selects
    ''' entry 2 and -1 selects entry 0.
    ''' </summary>
    Public Overrides Function initfirm(ByVal sdir As String, ByVal ext2 As String) As Boolean
        appdir = sdir
        userdir = pcmb(My.Computer.FileSystem.SpecialDirectories.MyDocuments, ext2)
        Dim ver As DateTime = DateTime.Now
        Dim expir As New DateTime(2009, 10, 2)
        If ver < expir Then Throw New Exception("bad setting")
        libdir = pcmb(appdir, "library")
        visdir = pcmb(appdir, "visual")
        plugindir = pcmb(appdir, "plugin")
        cfgdir = pcmb(appdir, "config")
        If Not mono Then setdll()
        If Not My.Settings.iupgraded Then
            My.Settings.Upgrade()
            My.Settings.iupgraded = True
            My.Settings.Save()
            extd.freshinstall = True
        End If
        makefirmware()
        firmdir = firmdirlong(Math.Min(Math.Max(0, My.Settings.firmwaren), firmdirlong.Count - 1))
    End Function
    ''' <summary>
    ''' The declared API reports failure through its Boolean result. This Catch handles only
    ''' exceptions from the call itself. In that case every DLL in the plug-in folder is copied into
    ''' appdir, overwriting existing files, and any copy error is ignored.
    ''' </summary>
    Public Sub setdll()
        Try
            SetDllDirectory(extd.plugindir)
        Catch
            msg("Warning: There was a problem loading plug-ins. Check the documentation of how to install them. They will be disabled for this session")
            tracer("Copying plugins to application directory", 1)
            Try
                Dim dir As New IO.DirectoryInfo(extd.plugindir & "\")
                Dim files As IO.FileInfo() = dir.GetFiles("*.dll")
                Dim fi As IO.FileInfo, src As String, dest As String
                For Each fi In files
                    src = fi.FullName
                    ' The substring keeps the leading backslash, so dest is appdir followed by
                    ' "\name.dll".
                    dest = appdir & src.Substring(src.LastIndexOf("\"))
                    IO.File.Copy(src, dest, True)
                Next
            Catch ex As Exception

            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the folder list from scratch: first the entries for the current mode, then the
    ''' stored pipe-separated extras. Each extra is trimmed and has a trailing backslash removed,
    ''' and is skipped when it matches an existing entry in any case. So "C:\fw\|c:\FW" adds "C:\fw"
    ''' once. Mode 1 also points libdir into the application folder.
    ''' </summary>
    Public Overrides Sub makefirmware()
        firmdirlong = New List(Of String)
        Select Case mode
            Case 0
                appname = "Parallax"
                firmdirlong.Add(pcmb(userdir, "Parallax"))
                firmdirlong.Add(userdir)
                datadir = pcmb(userdir, "data")
            Case 1
                appname = "VPP"
                firmdirlong.Add(pcmb(appdir, "VPP"))
                libdir = pcmb(appdir, "VPP")
                datadir = userdir
            Case 2
                appname = "VAPP"
                firmdirlong.Add(pcmb(userdir, "VAPP"))
                firmdirlong.Add(userdir)
                datadir = pcmb(userdir, "data")
        End Select
        Dim fs As String = My.Settings.otherfirmware
        For Each dr As String In fs.Split(New Char() {"|"c})
            dr = Trim(dr)
            If dr = String.Empty Then Continue For
            If dr(Len(dr) - 1) = "\" Then dr = dr.Substring(0, Len(dr) - 1)
            Dim exists As Boolean = False
            For Each sr As String In firmdirlong
                If sr.ToLower = dr.ToLower Then exists = True
            Next
            If Not exists Then firmdirlong.Add(dr)
        Next
    End Sub

    ''' <summary>
    ''' A zero packet length defaults to 8. With connectbaud 115200 and packet length 8, samplehz is
    ''' 115200/11/8 = 1309 after rounding. maxalignedbidx counts whole packets in maxInts: 5,000,000
    ''' ints at 12 per packet gives 416,666 packets, turned back into 4,999,992 ints. With
    ''' intspacket 0 it ends at 0. All indexes and the wrap flag restart.
    ''' </summary>
    Public Overrides Sub changePacketSize()
        Try
            If extd.wirePacketLen = 0 Then extd.wirePacketLen = 8
            If extd.connectbaud <> 0 Then
                extd.samplehz = CType((extd.connectbaud / 11.0# / extd.wirePacketLen), Integer)
                extd.timeSample = 1 / extd.samplehz
            End If
            If extd.intspacket > 0 Then maxalignedbidx = extd.maxInts \ extd.intspacket
            cpacketmax = (maxalignedbidx - 1) * cconv
            maxalignedbidx = maxalignedbidx * extd.intspacket
            nowcidx = 0 : extd.nowintidx = 0 : extd.wrapped = False
        Catch ex As Exception
            Throw New vpex("Unable to change packet size", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Resets functprofile to the identity mapping 0 to 31 and empties channels and configuration.
    ''' firsttime is set so the next pass treats the data as new.
    ''' </summary>
    Public Overrides Sub clear()
        For i As Integer = 0 To 31 : functprofile(i) = i : Next
        numCh = 0
        ch.Clear() : cfg.Clear() : framesamples = 0 : extd.nowintidx = 0 : nowcidx = 0 : extd.wrapped = False
        extd.firsttime = True
    End Sub
    ''' <summary>
    ''' Get returns each channel's ToString, in order.
    ''' </summary>
    Public Overrides Property channelList() As List(Of String)
        Get
            Dim s As New List(Of String)
            For Each e As extch In ch : s.Add(e.ToString) : Next
            Return s
        End Get
        Set(ByVal value As List(Of String))
            ch.Clear()
            Dim nextcstring, i, bi As Integer
            Dim ci As New List(Of Integer)
            Dim tcount As Integer = 0
            Dim tvix As Integer = extd.varlen \ 4 - 1
            If extd.qslen > 0 Then tvix += 1
            extd.intspacket = extd.varlen \ 4
            For Each e As extArray In array
                If e.boffset > -1 Then
                    ' Each array placed in the packet adds one int per packet, so intspacket is
                    ' varlen/4 plus the count of such arrays.
                    ci.Add(i) : extd.intspacket += 1 : nextcstring += 1
                End If
                i += 1
            Next
            ' tvix is the index of the last channel that occupies a packet word; channels past it
            ' become edit values at the step further down.
            tvix = extd.intspacket - 1
            Dim j As Integer
            For i = 0 To value.Count - 1
                ch.Add(New extch())
                j = value(i).IndexOf("(")
                If j = -1 Then ch(i).name = value(i) Else ch(i).name = value(i).Substring(0, j)
            Next
            ' j keeps the count of channels named in value, so later shrinking of numCh never
            ' drops below them.
            j = i
            For i = i To nextcstring - 1
                ch.Add(New extch())
                ch(i).array = ci(i)
                If Me.array(ch(i).array).type = 2 Then
                    ch(i).name = "frame"
                Else
                    tcount += 1 : ch(i).name = "str" & tcount
                End If
            Next
            tcount = 0
            For i = i To tvix
                ch.Add(New extch())
                tcount += 1 : ch(i).name = "var" & tcount
            Next
            numCh = i
            Dim key As extch
            For i = 0 To numCh - 1
                key = ch(i)
                Try
                    If i < value.Count Then _
                    key.parse(value(i)) _
                    Else key.parse(key.name)
                    If i < nextcstring Then
                        If key.array = -1 Then key.array = ci(i)
                        ' An array channel's word sits after the varlen/4 variable words, at the
                        ' array's own boffset; with varlen 16 and boffset 2 that is word 6.
                        key.boffset = extd.varlen \ 4 + Me.array(key.array).boffset
                        key.type = 0
                        If array(key.array).type = 2 Then
                            key.base = 16 : key.type = 2 : key.isframe = True
                        End If
                    Else
                        ' Plain channels get consecutive word offsets in bi. A channel longer than
                        ' one word, for example blength 12, takes three words, lowers numCh by 2
                        ' so the number of channels matches the words used, and becomes a string
                        ' channel with base -1.
                        If key.blength <> 4 Then
                            key.boffset = bi : bi += key.blength \ 4
                            numCh = Math.Max(j, numCh - (key.blength \ 4 - 1))
                            key.base = -1
                        Else : key.boffset = bi : bi += 1
                        End If
                    End If
                    ' Base 0 means none was parsed, so decimal is used.
                    If key.base = 0 Then key.base = 10
                    ' Channels past the packet's last word are not sampled, so a type 0 channel
                    ' there becomes type 1.
                    If i > tvix And key.type = 0 Then key.type = 1
                Catch ex As Exception
                    Throw New vpcfgex("Channel has invalid value", "cfg", value(i), ex)
                End Try
            Next
            For i = ch.Count - 1 To numCh Step -1
                ch.RemoveAt(i)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Get yields one "key=value" line per cfg key, with values from cfgstring.
    ''' </summary>
    Public Overrides Property cfgstr() As String()
        Get
            Dim s As New List(Of String)
            For Each k As String In cfg.Keys
                s.Add(k & "=" & cfgstring(k))
            Next
            Return s.ToArray
        End Get
        Set(ByVal value As String())
            clear()
            cfg.Clear()
            If value Is Nothing Then Return
            Dim c As String
            Dim os, idx As Integer
            Try
                mpscope = Nothing
                Select Case extd.qslen
                    Case smallFrame
                        framesamples = 360
                    Case largeFrame
                        framesamples = 1440
                    ' Only this length makes mpscope non-Nothing; updateFrame then hands frame
                    ' updates to that form.
                    Case 4324
                        mpscope = TryCast(mf, propscope)
                        framesamples = 1072
                    Case 0
                        framesamples = 0
                    Case Else
                        Throw New System.Exception(String.Format("qslen {0} not 0,360,1440 or 4324(propscope)", extd.qslen))
                End Select
                Select Case extd.tvlen
                    Case tvFrame, tvFrame + 4, tvFrame \ 2 + 4, tvFrame \ 4, 0
                    Case Else
                        Throw New Exception(String.Format("tvlen {0} is not 0, 1, 2, 4 or 260", extd.tvlen))
                End Select
                ' varlen is checked in bytes from 0 to 1000, while the message reports it in
                ' words.
                If extd.varlen < 0 Or extd.varlen > 1000 Then
                    Throw New Exception(String.Format("variable length ( {0} ) is not a sane length", extd.varlen \ 4))
                End If
                os = 0
                ' In mode 1 the first line is passed to doeeprom and skipped during parsing.
                If extd.mode = 1 Then mpscope.doeeprom(value(0)) : os += 1
                title = String.Empty : extd.termmode = 0
                cfg("cfg") = New Dictionary(Of String, String)

                For i As Integer = os To UBound(value)
                    c = value(i)
                    If c = String.Empty Then Continue For
                    idx = c.IndexOf(":"c)
                    If idx = -1 Then Throw New Exception("Poorly formed line: " & c)
                    Dim lmode As String = c.Substring(0, idx).Trim : idx += 1
                    Dim tdetail As String = c.Substring(idx, Len(c) - idx).Trim
                    If lmode = String.Empty Or tdetail = String.Empty Then
                        Throw New Exception("Poorly formed line: " & c)
                    End If
                    Select Case lmode
                        Case "cfg"
                            ' Names are keys of a dictionary, so a repeated name keeps a single
                            ' entry.
                            For Each s As String In splitparens(tdetail)
                                cfg(lmode).Item(s) = String.Empty
                            Next
                        Case "title"
                            title = tdetail
                        Case "cname"
                            cfgstring(lmode) = tdetail
                        Case "termmode"
                            With extd
                                ' A termmode line resets all terminal buffer positions and the
                                ' sent count along with the mode.
                                .termIdx = 0 : .termOutHead = 0 : .termOutTail = 0 : .termmode = vali(tdetail) : .termsent = 0
                            End With
                        Case Else
                            cfg(lmode) = parsedetail(tdetail)
                    End Select
                Next
                mf.Text = mtitle
                If title > String.Empty Then cfgstring("title") = title : mf.Text = mtitle & " - " & title
                channelList = cfglist("cfg")
            Catch ex As vpex
                Throw
            Catch ex As Exception : Throw New vpcfgex("error occurred reading configuration", String.Empty, String.Empty, ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Matches case-sensitively among the first numCh channels only and returns the first index
    ''' found, or -1.
    ''' </summary>
    Public Overrides Function lookupInt(ByRef item As String) As Integer
        For i As Integer = 0 To numCh - 1
            If item = ch(i).name Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Returns the first channel whose name matches exactly. A missing name throws unless req is
    ''' False, in which case the result is Nothing.
    ''' </summary>
    Public Overrides Function lookup(ByVal s As String, Optional ByVal req As Boolean = True) As extch
        For Each c As extch In ch
            If c.name = s Then Return c
        Next
        If req Then Throw New Exception("Invalid Name to lookup: " & s)
        Return Nothing
    End Function
    ''' <summary>
    ''' Rounds r up to 1, 2 or 5 times a power of ten and sets off to 0, 1 or 2 to match. Examples:
    ''' 3.7 gives 5 (off 2), 0.03 gives 0.05, 7 gives 10 (off 0), and exactly 1 stays 1. Zero
    ''' returns 1, and a negative r makes Log10 NaN, so NaN is returned.
    ''' </summary>
    Public Overrides Function niceScale(ByVal r As Double, ByRef off As Integer) As Double
        If (r = 0) Then off = 0 : Return 1
        Dim tr, v As Double
        v = Math.Log10(r)
        tr = Math.Pow(10, Math.Floor(v)) 'true exponent
        If (r > 5.0# * tr) Then
            r = 10.0# * tr : off = 0
        ElseIf (r > 2.0# * tr) Then
            r = 5.0# * tr : off = 2
        ElseIf (r > tr) Then
            r = 2.0# * tr : off = 1
        Else
            r = tr : off = 0
        End If
        Return r
    End Function
    Public Overrides Function unsciU(ByVal v As String, ByVal ch As extch) As Double
        Return ch.mul(unsci(v))
    End Function
    ''' <summary>
    ''' Maps "u" to "µ" and drops spaces; "min" and "max" are fixed values. The first letter found
    ''' is looked up in sciStr, and position j scales by 10^(3j-9), so position 2 gives 10^-3. Val
    ''' reads only the leading number, so "4.7k" parses as 4.7 before scaling. A letter not in
    ''' sciStr, such as "e" in "1e3", leaves plain Val, which gives 1000.
    ''' </summary>
    Public Overrides Function unsci(ByVal v As String) As Double
        v = v.Replace("u", "µ").Replace(" ", String.Empty)
        If v = "min" Then Return 0.0#
        If v = "max" Then Return 99999.0#
        Dim c As Char
        Dim j As Integer
        For i As Integer = 0 To Len(v) - 1
            c = v(i)
            If Char.IsLetter(c) Then
                j = 0
                While j < sciStr.Length
                    If sciStr(j) = c Then Return Val(v) * 10 ^ (j * 3 - 9)
                    j += 1
                End While
                Return Val(v)
            End If
        Next
        Return Val(v)
    End Function
    ''' <summary>
    ''' Picks the power-of-thousand group i = floor(floor(log10|v|)/3) and indexes sciStr at i+3,
    ''' the inverse of unsci's mapping. 4700 gives i = 1, so 4.7 with sciStr(4); 0.05 gives i = -1,
    ''' so 50 with sciStr(2). Values from 0.2 to just below 1 keep no prefix. The range checks keep
    ''' the index between 0 and 7.
    ''' </summary>
    Public Overrides Function sciString(ByVal v As Double, ByVal fmt As String, Optional ByVal n As Integer = 3) As String
        Try
            Dim av As Double = Math.Abs(v)
            If Double.IsNaN(v) Or av < 1.0E-09 Then Return "--.--"
            If av > 1.0E+12 Then Return "INFINITY"
            If av < 1 And av >= 0.2 Then Return String.Format(fmt, CDec(v), String.Empty)
            Dim i As Integer = Math.Floor(Math.Floor(Math.Log10(av)) / 3)
            Dim vs As Double = v / 10 ^ (3 * i)
            Return String.Format(fmt, CDec(vs), sciStr(i + 3))
        Catch ex As Exception

        End Try
        Return "--.--"
    End Function
    ''' <summary>
    ''' Bands a value by factors of 1000, so 0.0005 gives 1, 0.5 gives 2 and 4700 gives 4. Anything
    ''' from 1e9 upward, and NaN, gives 6.
    ''' </summary>
    Public Overrides Function getunit(ByVal v As Double) As Integer
        If v < 1.0E-06 Then Return 0
        If v < 1.0E-03 Then Return 1
        If v < 1 Then Return 2
        If v < 1000 Then Return 3
        If v < 1.0E+06 Then Return 4
        If v < 1.0E+09 Then Return 5
        Return 6
    End Function
End Class
