' Connects the form to the device link. It shows the stored config block, applies vertical scales
' and trigger and timing registers through com.Send, and turns incoming packets into extd.qsdata.
' doeeprom fills mpscope.cfg and the calibration curves, and sets extd.hasdac, which loadfw later
' reads to rebuild the prevent and reql lists. dothis maps numeric codes 10–13 to frame update,
' per-channel vertical setup and firmware reload. setv checks and stores channel settings, then
' runs those same update paths.
Imports System.Threading
Imports fentanor

Partial Public Class propscope
    Inherits System.Windows.Forms.Form
    Implements ExtData.mform

    ''' <summary>
    ''' Fills the info dialog in three parts. It shows a hex dump of config bytes 0–127 at 16 per
    ''' line, then the printable characters of bytes 128–143, then 23 Int32 values read at offsets
    ''' 20, 24, …, 108. cfg must hold at least 144 bytes or indexing throws.
    ''' </summary>
    Private Sub ExternalCardInfoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExternalCardInfoToolStripMenuItem.Click
        Dim dlg As New psInfo
        Dim l As Integer
        l = cfg.Length
        Dim ss As String
        Dim i As Integer
        ss = String.Empty
        For i = 0 To 127
            ss = ss & String.Format("{0:x2}", cfg(i))
            If i Mod 16 = 15 Then ss = ss & vbCrLf
        Next
        dlg.eepromT.Text = ss
        ss = String.Empty
        For i = 128 To 128 + 15
            ' Control bytes, including zero padding, are dropped, so an unused name area gives an
            ' empty string.
            If cfg(i) > 31 Then
                ss = ss & Chr(cfg(i))
            End If
        Next
        dlg.cardt.Text = ss
        For i = 0 To 127
            ss = ss & String.Format("{0:x2}", cfg(i))
            If i Mod 16 = 15 Then ss = ss & vbCrLf
        Next
        ss = String.Empty
        For i = 20 To 108 Step 4
            Dim val As Integer
            ' BitConverter uses the machine byte order, and {0:d4} pads to four digits, e.g. 7
            ' shows as "0007".
            val = BitConverter.ToInt32(cfg, i)
            ss = ss & String.Format("{0:d4} :  {1}", val, vbCrLf)
        Next
        dlg.calit.Text = ss
        dlg.ShowDialog(Me)
    End Sub
    Sub initverts()
        setvert(0, My.Settings.pvert1)	'fd
        setvert(1, My.Settings.pvert2)	   'fd
        extd.framegraph.timescale = My.Settings.ptime
    End Sub
    ''' <summary>
    ''' varp selects graph channel 0 or 1. The saved gain is copied into extd.ch(8) or ch(9) before
    ''' the ratio is taken. divider / gain becomes the key into vertExt, e.g. "0.5" with gain 2
    ''' gives 0.25. Val returns 0 for text that is not a number. Any error is traced with the input
    ''' string.
    ''' </summary>
    Public Sub setvert(ByVal varp As Integer, ByVal vPerDiv As String)	'fd
        Try
            Dim g As graphV = extd.framegraph
            ' Returns quietly when the graph has fewer channels than varp.
            If g.ch.Count <= varp Then Exit Sub
            If varp = 0 Then extd.ch(8).pgain = My.Settings.pgain1
            If varp = 1 Then extd.ch(9).pgain = My.Settings.pgain2
            Dim divider As Double = Val(vPerDiv)
            Dim index As Double = divider / g.ch.Item(varp).ext.pgain
            extd.data("vert" & varp.ToString) = divider
            g.grmode = 1
            g.ch.Item(varp).cntPdiv = divider
            g.ch.Item(varp).cntmid = 0
            delay = 2
            extd.bigr = True
            npacket = 5

            vertExt(index).adjust(divider, g.ch.Item(varp).ext, varp, g.ch.Item(varp).ext.pgain)
            extd.updateFrame()
        Catch ex As Exception
            Tracer(ex.Message & ",  setvert " & vPerDiv, 1)
        End Try
    End Sub
    ''' <summary>
    ''' The gains take effect on the next setvert call, which reads them back from the settings.
    ''' </summary>
    Public Sub changegain(ByVal p1 As Double, ByVal p2 As Double)
        My.Settings.pgain1 = p1
        My.Settings.pgain2 = p2
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' Skips the 36-byte packet header and copies qslen - 36 bytes unchanged. getframe calls this
    ''' when the count field is negative.
    ''' </summary>
    Public Sub dostream(ByVal pstart As Integer, ByVal b() As Byte, ByVal et As Integer) Implements ExtData.mform.dostream	  'fd
        Dim o As Integer = 36
        pstart += o
        Buffer.BlockCopy(b, pstart, extd.qsdata, 0, extd.qslen - o)
    End Sub
    ''' <summary>
    ''' Reads four Int32 counters from the packet's last 16 bytes and a step da from offset 20. It
    ''' rebuilds qsdata from four interleaved 4-byte lanes, starting at header offset 36 with a
    ''' stride of 16. The lanes are reordered so the one whose counter maps to slot 0 comes first.
    ''' Any exception is swallowed, and qsdata keeps whatever was already copied.
    ''' </summary>
    Public Sub getframe(ByVal pstart As Integer, ByVal b() As Byte, ByVal et As Integer) Implements ExtData.mform.getframe	   'fd
        Try
            Dim akt(3), rev(3), bxx(3) As Integer
            Dim remainder, mb, da, v, i, bufp As Integer
            Dim slotBase, ip As Integer
            ip = pstart + extd.qslen - 16
            akt(0) = BitConverter.ToInt32(b, ip)
            akt(1) = BitConverter.ToInt32(b, ip + 4)
            akt(2) = BitConverter.ToInt32(b, ip + 8)
            akt(3) = BitConverter.ToInt32(b, ip + 12)
            mb = Math.Max(Math.Max(Math.Max(akt(0), akt(1)), akt(2)), akt(3))
            da = BitConverter.ToInt32(b, pstart + 20)
            ' The packet is used only when da equals the smaller of the last two counter gaps.
            ' Otherwise the frame is dropped without notice.
            v = Math.Min(Math.Abs(akt(3) - akt(2)), Math.Abs(akt(2) - akt(1)))
            If da < 0 Then
                dostream(pstart, b, et)
                Exit Sub
            End If
            If da <> v Then Exit Sub
            ' Each counter becomes a slot number (akt - remainder - 38*da) / da. E.g. da=10,
            ' akt=[385,395,405,375] gives remainder 5 and slots [0,1,2,-1].
            remainder = akt(0) Mod da
            slotBase = 38 * da
            For i = 0 To 3
                akt(i) = (akt(i) - remainder - slotBase) \ da
                rev(i) = i
            Next
            ' Each negative slot gets 4 added, and its rev entry also gets 4, which points that
            ' lane 16 bytes later at the next group. Scanning restarts from 0 after each change.
            ' In the example, slots become [0,1,2,3] and rev becomes [0,1,2,7].
            i = 0
            Do Until i > 3
                If akt(i) < 0 Then
                    akt(i) += 4
                    rev(i) += 4
                    i = 0
                Else
                    i += 1
                End If
            Loop
            ' bxx(i) is the byte offset of the lane whose slot is i. In the example, bxx(3) =
            ' pstart + 36 + 28.
            For i = 0 To 3
                ip = 0
                Do While ip < 4
                    If akt(ip) = i Then
                        bxx(i) = pstart + 36 + 4 * rev(ip)
                        Exit Do
                    End If
                    ip += 1
                Loop
            Next
            ' Each pass copies one word from each lane, 16 bytes in all. E.g. qslen=1056 gives i =
            ' 0..244, that is 62 passes and 992 bytes.
            For i = 0 To (extd.qslen - 32) \ 4 - 10 Step 4
                Buffer.BlockCopy(b, bxx(0), extd.qsdata, bufp, 4)
                bxx(0) += 16
                bufp += 4
                Buffer.BlockCopy(b, bxx(1), extd.qsdata, bufp, 4)
                bxx(1) += 16
                bufp += 4
                Buffer.BlockCopy(b, bxx(2), extd.qsdata, bufp, 4)
                bxx(2) += 16
                bufp += 4
                Buffer.BlockCopy(b, bxx(3), extd.qsdata, bufp, 4)
                bxx(3) += 16
                bufp += 4
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The argument is ignored. It switches to view 0 and reloads the firmware.
    ''' </summary>
    Public Sub startprop(ByVal i As Object) Implements ExtData.mform.startprop
        switchTo(0)
        loadfw()
    End Sub
    ''' <summary>
    ''' Builds one config word and sends it to varptr + boff*4. Channel 1's mode bit and iocfg are
    ''' added, then doubled, then channel 0's are added. 128 is added when ch(7) is on, plus 64,
    ''' plus exttrigger &lt;&lt; 16 masked. E.g. vmode1=1, iocfg 2 and 1, vmode0=0 gives (1+2)*2+1 =
    ''' 7.
    ''' </summary>
    Private Sub updatecpuRegs()
        Dim regval As Integer
        Try
            Dim hi As Integer = CInt(extd.data("exttrigger")) << 16
            Dim ratio As Double
            Try
                If CDbl(extd.data("vmode1")) = 1 Then regval += 1
                ratio = CDbl(extd.data("vert1")) / extd.ch(9).pgain
                regval += vertExt(ratio).iocfg
                regval *= 2
                If CDbl(extd.data("vmode0")) = 1 Then regval += 1
                ratio = CDbl(extd.data("vert0")) / extd.ch(8).pgain
                regval += vertExt(ratio).iocfg
            Catch
            End Try
            Dim boff As Integer = extd.lookup("", False).boffset
            If extd.ch(7).editValue = 1 Then regval += 128
            regval += 64 + (hi And &H7FFFFF00)
            com.Send(extd.varptr + (boff << 2), regval, False)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets shared references, the title from the assembly info and two icons from embedded
    ''' resources. A failure there reports and closes the form. The redraw thread is a background
    ''' thread, so it does not keep the process running at exit.
    ''' </summary>
    Private Sub propscope_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            mf = Me
            gtabs = psTabs
            permi = 15
            extd.mtitle = String.Format("{0} {1}.{2}.{3}", My.Application.Info.ProductName, My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
            redL = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("vplib.Red.ico"))
            greenL = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("vplib.Green.ico"))
            mf.Text = extd.mtitle
        Catch ex As Exception
            extd.errmsg(ex, "Loading KB9 PropGUI")
            Close()
        End Try

        ' A saved width of -1 means maximized. Otherwise each coordinate is clamped to 0..1000,
        ' e.g. (-50, 1200) becomes (0, 1000).
        If My.Settings.winsize.Width = -1 Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.Size = My.Settings.winsize
            Me.Location = New Point(Math.Min(1000, Math.Max(My.Settings.winloc.X, 0)), Math.Min(1000, Math.Max(0, My.Settings.winloc.Y)))
        End If

        vlib.Visible = True
        vlib.Dock = DockStyle.Fill
        SplitContainer1.Panel1.Controls.Add(vlib)

        redrawThread = New Thread(AddressOf PicRedraw)
        redrawThread.Priority = ThreadPriority.BelowNormal
        redrawThread.IsBackground = True
        redrawThread.Start()
    End Sub
    ''' <summary>
    ''' Writes registers first, then the trigger words. These sit in consecutive Int32 slots around
    ''' qsptr: control at -4, then pm1, pv1, pv2, pm2, pa4 and count at 0..20. Only the final Send
    ''' passes True.
    ''' </summary>
    Public Sub doupdateframe()
        Try
            updatecpuRegs()
            Dim pa4, pcnt, pv1, pv2, pm1, pm2, pctl As Integer
            pctl = extd.qsptr - 4
            pm1 = extd.qsptr
            pv1 = extd.qsptr + 4
            pv2 = extd.qsptr + 8
            pm2 = extd.qsptr + 12
            pa4 = extd.qsptr + 16
            pcnt = extd.qsptr + 20

            With extd.framegraph
                ' Keeps the time offset within ten divisions.
                If extd.framegraph.timeoffset > .timeDiv * 10 Then
                    .timeoffset = .timeDiv * 10
                End If
                ' timeScreen is passed ByRef, so a zero screen time is written back as 0.1.
                updateFrameHz(.timeScreen)
            End With
            Dim x As Double
            Try

                If extd.frametrigger.isactive Then
                    With extd.frametrigger
                        ' The external trigger tests bit 25. Compare 0 puts the mask in pv1,
                        ' compare 1 puts it in pv2, and any other value leaves both 0.
                        If .ext Then
                            Dim vmask As Integer = 1 << 25
                            Dim m, p As Integer
                            If .compare = 0 Then
                                p = vmask
                                m = 0
                            ElseIf .compare = 1 Then
                                p = 0
                                m = vmask
                            End If
                            com.Send(pv1, p, False)
                            com.Send(pv2, m, False)
                            com.Send(pa4, 4, False)
                            com.Send(pm1, vmask, False)
                        ' For type-3 channels the value goes through extch.lookup into a field. P1
                        ' uses 8 bits at bit 16, vanddac uses 10 bits at bit 10, and any other
                        ' name uses 10 bits at bit 0. pa4 carries 5 + compare with the field mask
                        ' moved up 8 bits, e.g. vanddac gives &HFFC0000 + 5. Mode 0 writes 0 to
                        ' pm2.
                        ElseIf .ch.ext.type = 3 Then
                            Dim shift, dmask, val As Integer
                            If .ch.ext.name = "P1" Then
                                shift = 16
                                dmask = &HFF << shift
                            ElseIf .ch.ext.name = "vanddac" Then
                                shift = 10
                                dmask = &H3FF << shift
                            Else
                                dmask = &H3FF
                            End If
                            val = extch.lookup(.ch.ext.newmap, .value)
                            com.Send(pm2, If(.mode = 0, 0, val << shift), False)
                            com.Send(pa4, 5 + .compare + (dmask << 8), False)
                            com.Send(pm1, 0, False)
                        Else
                            com.Send(pv1, .v1, False)
                            com.Send(pv2, .v2, False)
                            com.Send(pa4, 4, False)
                            com.Send(pm1, .mask, False)
                        End If
                        ' Maps the horizontal position to 2..-2: horz 0 gives 2, 16384 gives 1,
                        ' 32768 gives 0.
                        x = 2 * (1 - .horz / 32768.0)
                    End With
                    Dim denc As Integer
                    With extd.framegraph
                        ' The base value comes from the first band that timeScreen falls below,
                        ' and x*timeScreen*propclk is then added. E.g. timeScreen 0.002 falls in
                        ' the <0.0021 band for 1000. With x=1 and a propclk of 1,000,000 the sum
                        ' is 3000.
                        Select Case .timeScreen
                            Case < 5.1E-7
                                denc = 3981
                            Case < 1.1E-6
                                denc = 3879
                            Case < 2.1E-6
                                denc = 3680
                            Case < 5.1E-6
                                denc = 3075
                            Case < 1.1E-5
                                denc = 2075
                            Case < 2.1E-5
                                denc = 80
                            Case < 5.1E-5
                                denc = 250
                            Case < 0.00011
                                denc = 500
                            Case < 0.00021
                                denc = 0
                            Case < 0.00051
                                denc = 600
                            Case < 0.0011
                                denc = 0
                            Case < 0.0021
                                denc = 1000
                            Case < 0.0051
                                denc = 1900
                            Case < 0.011
                                denc = 3000
                            Case < 0.021
                                denc = 7000
                            Case < 0.051
                                denc = 15000
                            Case < 0.11
                                denc = 30000
                            Case < 0.21
                                denc = 50000
                            Case < 0.51
                                denc = 100000
                            Case Else
                                denc = 0
                        End Select
                        denc += CInt(x * .timeScreen * extd.propclk)
                        com.Send(pctl, denc, False)
                    End With
                Else
                    ' With no active trigger, or after any error in the trigger setup, the trigger
                    ' words are cleared.
                    com.Send(-1, 0, False)
                    com.Send(pa4, 0, False)
                End If
            Catch
                com.Send(-1, 0, False)
                com.Send(pa4, 0, False)
            End Try
            ' Sent last, after updateFrameHz has recomputed framects.
            com.Send(pcnt, extd.framects, False)
            com.Send(-1, 3, True)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Aims for 512 samples per screen by setting framects = propclk / (512 / timeScreen). E.g.
    ''' propclk 80,000,000 and 0.001 s gives about 156. Counts of 4 or less become 4 and counts up
    ''' to 8 become 16. Counts of 160000 or more switch to a negative count, which selects the
    ''' frames-per-second mode.
    ''' </summary>
    Sub updateFrameHz(ByRef timeScreen As Double)
        Dim ofc As Integer
        Dim ffreq As Double
        Dim osamp As Double
        ofc = extd.framects

        If timeScreen = 0 Then timeScreen = 0.1
        ffreq = 512.0F / timeScreen
        extd.framects = extd.propclk / ffreq

        Select Case extd.framects
            Case <= 4 : extd.framects = 4 : ffreq = extd.propclk / 4
            Case <= 8 : extd.framects = 16 : ffreq = extd.propclk / 16
            Case >= 160000
                extd.framects = -timeScreen * 2 / extd.framesamples * extd.propclk
        End Select
        If extd.framects > 0 Then
            'this mode measures actual cycles and uses the screen time for the actual copyback time
            If ofc < 0 Then extd.framegraph.timeoffset = 0
            extd.timeFrame = (CDbl(extd.framesamples) * extd.framects / extd.propclk)

        Else
            'other mode measures frames per second uses the screen time for the fps calculation
            osamp = extd.framesamples / ffreq

            ' timeoffset is moved only when the computed frame time actually changes.
            If osamp <> extd.timeFrame Then
                extd.timeFrame = osamp
                extd.framegraph.timeoffset = timeScreen
            End If
        End If
    End Sub
    ''' <summary>
    ''' Treats each character of s as one byte. A DAC is taken as present when characters 0x80–0x8F
    ''' hold any printable character. cfg is resized to the string length and the calibration curves
    ''' for both channels are built from fixed offsets. s must have at least 144 characters.
    ''' </summary>
    Public Sub doeeprom(ByVal s As String) Implements ExtData.mform.doeeprom
        Dim last As Integer
        Dim i As Integer
        last = Len(s) - 1
        Dim pdat As String = String.Empty
        For i = &H80 To &H80 + 15
            If Asc(s.Chars(i)) > 31 Then
                pdat = pdat & s.Chars(i)
            End If
        Next
        extd.hasdac = pdat > String.Empty

        ReDim mpscope.cfg(last)
        With mpscope
            For i = 0 To last
                .cfg(i) = Asc(s.Chars(i))
            Next
            ccurvel(1, 0).init(.cfg, 4.1, &H30, &H3C, &H60)
            ccurvel(1, 1).init(.cfg, 4.1, &H18, &H24, &H68)
            ccurvel(1, 2).init(.cfg, 0.88, &H48, &H54, &H68)
            ccurvel(1, 3).mul(1)
            ccurvel(0, 0).init(.cfg, 4.1, &H34, &H40, &H64)
            ccurvel(0, 1).init(.cfg, 4.1, &H1C, &H28, &H6C)
            ccurvel(0, 2).init(.cfg, 0.88, &H4C, &H58, &H6C)
            ccurvel(0, 3).mul(0)
        End With
    End Sub
    ''' <summary>
    ''' Both members do nothing: poke stores nothing and request always returns an empty string.
    ''' </summary>
    Public Sub poke(ByVal item As String, ByVal valu As String) Implements ExtData.mform.poke
    End Sub
    Public Function request(ByVal item As String) As String Implements ExtData.mform.request
        Return String.Empty
    End Function
#Region "properties"
    ''' <summary>
    ''' Channel 3 is the center and channel 4 the width. The span center ± width/2 must fit in
    ''' -1.5..1.5 or 0..4.7. It returns False only for a negative width or an out-of-range span, and
    ''' returns True after any exception.
    ''' </summary>
    Public Function setv(ByVal varp As Integer, ByVal v As Double) As Boolean Implements ExtData.mform.setv
        Try
            If varp = 3 Or varp = 4 Then
                Dim oldp As Double = extd.ch(3).editValue
                Dim pdef As Double = extd.ch(4).editValue
                If varp = 3 Then oldp = v Else pdef = v
                If pdef < 0 Then
                    extd.msg("Requested threshold range is negative")
                    Return False
                End If
                If oldp - pdef / 2 >= -1.5 And oldp + pdef / 2 <= 1.5 Then
                ElseIf oldp - pdef / 2 >= 0 And oldp + pdef / 2 <= 4.7 Then
                Else
                    ' A width change that does not fit moves the center to width/2, so the span
                    ' starts at 0. E.g. width 4 gives center 2 and span 0..4, which is then sent
                    ' to ch(3). A center change is checked unchanged, so it is rejected.
                    If varp = 4 Then oldp = pdef / 2
                    If oldp - pdef / 2 >= -1.5 And oldp + pdef / 2 <= 1.5 Or oldp - pdef / 2 >= 0 And oldp + pdef / 2 <= 4.7 Then
                        extd.sendStrToCh(extd.ch(3), oldp.ToString)
                    Else
                        extd.msg("Requested Range outside limits")
                        Return False
                    End If
                End If
                If varp = 3 Then extd.ch(3).editValue = v Else extd.ch(4).editValue = v
                dothis(12)
            ElseIf varp = 7 Then
                ' Turning ch(7) on forces vmode1 to 3, unless it is already 2.
                If v = 1 AndAlso CInt(extd.data("vmode1")) <> 2 Then
                    extd.data("vmode1") = 3
                    extd.ch(9).acdcMode = 2
                    extd.ch(10).acdcMode = 2
                End If
                extd.ch(7).editValue = v
                extd.updateFrame()
            ElseIf varp = 100 Or varp = 101 Then
                varp = varp - 100
                extd.data("vmode" & varp.ToString) = Val(v)
                extd.ch(8 + varp).acdcMode = If(v = 2, 2, 0)
                extd.updateFrame()
            ElseIf varp = 102 Then
                varp = 1
                If v < 2 And extd.ch(7).editValue = 1 Then extd.sendStrToCh(extd.ch(7), "0")
                If v = 2 Then
                    If oldch2 Is Nothing Then
                        extd.framegraph.ch.Item(1).ext = extd.ch(10)		'frd
                        extd.ch(10).acdcMode = 0
                    End If
                Else
                    extd.framegraph.ch.Item(1).ext = extd.ch(9)
                End If
                extd.data("vmode" & varp.ToString) = v
                extd.ch(8 + varp).acdcMode = If(v = 3, 2, 0)
                dothis(12)
                extd.updateFrame()
            End If
        Catch ex As Exception
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Only code 13 returns a value, the result of loadfw. Other codes return 0.
    ''' </summary>
    Public Function dothis(ByVal x As Integer) As Integer Implements ExtData.mform.dothis
        Select Case x
            Case 10
                doupdateframe()
            Case 11
                setvert(0, extd.data("vert0").ToString)
            Case 12
                setvert(1, extd.data("vert1").ToString)
            Case 13
                switchTo(0)
                Return loadfw()
        End Select
    End Function
    ''' <summary>
    ''' Drops the cached config, disconnects, and loads kb9_prop.binary from the firmware folder,
    ''' returning 0 on failure. The lists are then rebuilt from hasdac: with a DAC, vmode0 is
    ''' required; without one, Filter and FiltSelect are blocked.
    ''' </summary>
    Public Function loadfw() As Integer Implements ExtData.mform.loadfw
        extd.cfgcurrent = Nothing
        extd.disconnectProp()
        If Not extd.loadmsg(extd.loadProp(pcmb(extd.firmdir, "kb9_prop.binary"), 0, False, True, "Props"), True) Then
            Return 0
        End If

        prevent.Clear()
        reql.Clear()
        If extd.hasdac Then
            reql.Add("vmode0")
        Else
            prevent.Add("Filter")
            prevent.Add("FiltSelect")
        End If

        findViews()
        switchTo(0)

        Return 1
    End Function
#End Region


End Class
