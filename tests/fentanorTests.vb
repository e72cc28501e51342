Imports System.IO
Imports System.Xml

''' <summary>
''' Tests of channel, trigger, view and config text as parsed and written back, with helpers for
''' colours, fonts, brackets, paths, compiler messages and applets. Each test replaces the shared
''' extd channel list through setChannels, so a test sees only the channels it declares.
''' </summary>
Public Class fentanorTests
    Public Sub New()
        If extd Is Nothing Then vplib.Globals.init()
    End Sub

    ''' <summary>
    ''' Clearing the arrays and zeroing varlen and qslen leaves no packet words or frame, so extd.ch
    ''' holds only the channels built from the names passed here.
    ''' </summary>
    Private Sub setChannels(ByVal ParamArray defs() As String)
        extd.array.Clear()
        extd.varlen = 0 : extd.qslen = 0
        extd.channelList = New List(Of String)(defs)
    End Sub

    <Fact>
    Public Sub ChannelDefinitionsWriteBackWhatTheyRead()
        ' A bit-field channel with unit, linear function and range; a decode channel over bits
        ' 4..7 of adc; and a bare name. Each must write back exactly the text it was read from.
        setChannels("adc(bits=[lo[0..3]],unit=V,f=2*x-1,min=0,max=10)", "hi(decode=adc[4..7])", "plain")
        Assert.Equal(3, extd.numCh)
        Assert.Equal("adc(bits=[lo[0..3]],unit=V,f=2*x-1,min=0,max=10)", extd.ch(0).ToString)
        Assert.Equal("hi(decode=adc[4..7])", extd.ch(1).ToString)
        ' Bits 4..7 of &HAB are &HA, the high nibble.
        Assert.Equal(&HA, extd.ch(1).decode(&HAB))
        ' With f=2*x-1, div(3) gives 2*3-1 = 5 and mul(5) gives (5+1)/2 = 3, so the two undo each
        ' other.
        Assert.Equal(5.0, extd.ch(0).div(3))
        Assert.Equal(3.0, extd.ch(0).mul(5))
        Dim g As New graphCh
        g.parse("adc(offset=2,scale=0.5)")
        ' The graph channel resolves its name to the very extch object in extd.ch, not a copy.
        Assert.Same(extd.ch(0), g.ext)
        Assert.Equal("adc(offset=2,scale=0.5)", g.ToString)
        Dim e As New editCh
        e.parse("adc(mode=[textbox,scroller],view=hi,sync=2.5,label=[a,b])")
        Assert.Equal("adc(mode=[textbox,scroller],view=hi,sync=2.5,label=[a,b])", e.ToString)
        ' Unnamed bits that are not consecutive stay a list.
        setChannels("adc(bits=[g[1,3],5..6])")
        ' Bit 1 and bit 3 are not neighbours, so g[1,3] is written as a list, while 5..6 keeps its
        ' range form.
        Assert.Equal("adc(bits=[g[1,3],5..6])", extd.ch(0).ToString)
        ' A very small scale is written in exponent form and read back.
        Dim c As New extch
        ' Parsing, writing and parsing again must keep scal and offset to 12 places.
        c.parse("x(f=0.00001*x+0.5)")
        c.parse(c.ToString)
        Assert.Equal(0.00001, c.scal, 12)
        Assert.Equal(0.5, c.offset, 12)
        ' Under a comma-decimal culture the texts still read back.
        Dim old As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            setChannels("adc(f=0.5*x-0.25,min=0.5,max=10.5)", "b(f=x+0.5)")
            Assert.Equal("adc(f=0.5*x-0.25,min=0.5,max=10.5)", extd.ch(0).ToString)
            Assert.Equal("b(f=x+0.5)", extd.ch(1).ToString)
            ' g is parsed again in place, and its text shows only the new settings.
            g.parse("adc(offset=2.5,scale=0.5)")
            Assert.Equal("adc(offset=2.5,scale=0.5)", g.ToString)
            e = New editCh
            e.parse("adc(sync=2.5)")
            Assert.Equal("adc(sync=2.5)", e.ToString)
            ' A second parse on the same editCh drops the earlier sync value, because the text
            ' read back shows only default.
            e.parse("adc(default=1.5)")
            Assert.Equal("adc(default=1.5)", e.ToString)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = old
        End Try
    End Sub

    <Fact>
    Public Sub BadChannelDefinitionsNameTheirPart()
        ' Only adc exists, so the decode below names a real channel and fails on its bit range
        ' 7..40 alone; each message names the key at fault.
        setChannels("adc")
        Dim c As New extch
        Assert.Equal("Problem with: colour", Assert.Throws(Of Exception)(Sub() c.parse("x(colour=red)")).Message)
        Assert.Equal("Min must be less than max", Assert.Throws(Of Exception)(Sub() c.parse("x(min=5,max=1)")).Message)
        Assert.Equal("Problem with: decode", Assert.Throws(Of Exception)(Sub() c.parse("x(decode=adc[7..40])")).Message)
        ' A zero scale and an unknown channel name are both refused.
        Assert.Throws(Of Exception)(Sub() Call New graphCh().parse("adc(scale=0)"))
        Assert.Throws(Of Exception)(Sub() Call New editCh().parse("nosuch(mode=textbox)"))
    End Sub

    <Fact>
    Public Sub TriggerSettingsReadBackFromTheirText()
        setChannels("adc", "bits")
        Dim gr As New graphV
        gr.numpts = 500
        gr.viewS = "[adc,bits]"
        With gr.tr
            ' Each trigger text is set, read, set from that reading and read again. The second
            ' reading must match the first, so the text is stable after one pass even if it
            ' differs from what was typed.
            For Each t As String In {"adc>1.5", "bits[3]r!", "bits[1x0r]", "adc(mode=rs232,bit=1,baud=9600)"}
                .cfgstr = t
                Dim back As String = .cfgstr
                .cfgstr = back
                Assert.Equal(back, .cfgstr)
            Next
            ' Bit 3 gives mask 8 (1 << 3), and the trailing ! selects single-shot run mode.
            .cfgstr = "bits[3]r!"
            Assert.Equal(Trigger.runModeE.singleshot, .runMode)
            Assert.Equal(8, .mask)
            .cfgstr = "bits[r1]"
            Assert.Equal(3, .mask)
            Assert.Equal(1, .v1)
            Assert.Equal(3, .v2)
            ' An unknown letter, an unknown channel and a channel with no condition all throw,
            ' while an empty text switches the trigger off.
            Assert.Throws(Of Exception)(Sub() .cfgstr = "bits[3]q")
            .cfgstr = ""
            Assert.False(.isactive)
            Assert.Throws(Of Exception)(Sub() .cfgstr = "nosuch>1")
            Assert.Throws(Of Exception)(Sub() .cfgstr = "adc")
        End With
        Dim old As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            ' The cursor text is set from its own reading under a comma-decimal culture. The
            ' second value reads as 0.75, and the text keeps points and three places.
            gr.cursS = "[on,0.250,0.750,off,0.200,0.800]"
            gr.cursS = gr.cursS
            Assert.Equal(0.75, gr.curx(1), 9)
            Assert.Equal("[on,0.250,0.750,off,0.200,0.800]", gr.cursS)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = old
        End Try
    End Sub

    <Fact>
    Public Sub AutoRangeWithoutLimitsSpansZeroToHundred()
        setChannels("adc")
        Dim gr As New graphV
        gr.viewS = "adc"
        ' With no min or max on adc, grmode 2 maps 0..100 onto the 400-pixel grid, with 0 at the
        ' bottom (y 400) and 100 at the top (y 0).
        gr.grmode = 2
        Dim p As New baseGraphV With {.mygraph = gr, .grid = New Rectangle(0, 0, 400, 400)}
        p.updatescr()
        Assert.Equal(400.0, p.valToScrY(0, 0), 9)
        Assert.Equal(0.0, p.valToScrY(0, 100), 9)
        extd.ch(0).maxv = 50
        ' updatescr must run again after maxv changes, otherwise the old 0..100 range would stay
        ' in use.
        p.updatescr()
        Assert.Equal(0.0, p.valToScrY(0, 50), 9)
        Assert.Equal(400.0, p.valToScrY(0, 0), 9)
    End Sub

    <Fact>
    Public Sub RemovedChannelLeavesTheView()
        setChannels("adc", "bits")
        Dim gr As New graphV
        gr.mygraph = gr
        gr.viewS = "[adc,bits]"
        ' Removing adc leaves one channel, and a one-channel view is written without brackets.
        gr.rmView(extd.ch(0))
        Assert.Equal(1, gr.numch)
        Assert.Equal("bits", gr.viewS)
        ' toggle(0, 0) puts adc back, after bits.
        gr.toggle(0, 0)
        Assert.Equal("[bits,adc]", gr.viewS)
        gr.viewS = "adc"
        gr.rmView(extd.ch(0))
        ' Removing the only channel leaves an empty view text.
        Assert.Equal("", gr.viewS)
    End Sub

    <Fact>
    Public Sub ColoursAndFontsReadBackFromText()
        ' Colours are compared by ARGB. The name taupe must give opaque F7F7F7, and an unknown
        ' name throws.
        Assert.Equal(Color.Blue.ToArgb, conv.str2color(conv.color2str(Color.Blue)).ToArgb)
        Assert.Equal(Color.FromArgb(&HFFF7F7F7).ToArgb, conv.str2color("taupe").ToArgb)
        Assert.Throws(Of Exception)(Function() conv.str2color("nocolour"))
        ' Font text is name_size followed by +b and +i for bold and italic.
        Dim f As Font = str2font("Arial_12+b+i")
        Assert.True(f.Bold And f.Italic)
        Assert.Equal(12.0F, f.Size)
    End Sub

    <Fact>
    Public Sub ConfigStoreKeepsSections()
        Dim ed As New ExtData
        ' The list joins with commas, and b=(2,3) stays whole. cfgstring and the default indexer
        ' read and write the same sections, and a missing section throws KeyNotFoundException.
        ed.cfglist("view") = New List(Of String) From {"a=1", "b=(2,3)", "c"}
        Assert.Equal("a=1,b=(2,3),c", ed.cfgstring("view"))
        ed.cfgstring("port") = "COM3"
        Assert.Equal("COM3", ed("port"))
        Assert.Throws(Of KeyNotFoundException)(Function() ed.cfgstring("none"))
    End Sub

    <Fact>
    Public Sub BracketsSplitOnlyAtTheTopLevel()
        ' Commas inside () or [] do not split.
        Assert.Equal(New String() {"a=1", "b=(2,3)", "c[1,2]"}, splitparens("a=1,b=(2,3),c[1,2]").ToArray)
        Assert.Empty(unparens(""))
        Dim n As String = ""
        ' parsenamedetail returns the key=value details and passes the part before the brackets
        ' back through n; text with no = throws in parsedetail.
        Assert.Equal("3", parsenamedetail("box(w=3,h=4)", n)("w"))
        Assert.Equal("box", n)
        Assert.Throws(Of Exception)(Function() parsedetail("w3"))
    End Sub

    <Fact>
    Public Sub RelativePathsClimbToTheSharedFolder()
        Dim s As Char = Path.DirectorySeparatorChar
        Dim ed As New ExtData
        ' From a/b to a/c/d.txt the path climbs one level to a, giving ../c/d.txt with the
        ' platform separator.
        Assert.Equal(String.Join(s, {"..", "c", "d.txt"}), ed.GetRelativePath(s & String.Join(s, {"a", "b"}), s & String.Join(s, {"a", "c", "d.txt"})))
    End Sub

    <Fact>
    Public Sub CompilerMessagesGiveFileLineAndText()
        Dim fn As String = Path.GetTempFileName
        ' One <e> entry maps regex groups 1, 2 and 3 to file, line and message. The <bad/> element
        ' adds nothing, so cpl holds a single item.
        File.WriteAllText(fn, "<regex><e><DESCRIPTION><str>err</str></DESCRIPTION><REGEX><str>(\w+\.c):(\d+): error: (.*)</str></REGEX>" &
                          "<FILENAME int=""1""/><LINE int=""2""/><MSG1 int=""3""/></e><bad/></regex>")
        Dim cpl As New List(Of compileParseItem)
        compileParseItem.load(fn, cpl)
        Assert.Single(cpl)
        Dim r As ExtData.CompileErr
        compileParseItem.check("main.c:12: error: missing ;", cpl, r)
        Assert.Equal("main.c", r.ScrFile)
        Assert.Equal(11UI, r.ScrStart)
        Assert.Equal("missing ;", r.Error)
    End Sub

    <Fact>
    Public Sub AppletsTaggedFirstAndUntaggedAfter()
        Dim d As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName)
        Directory.CreateDirectory(d)
        File.WriteAllText(Path.Combine(d, "plain.spin"), "x")
        ' Only blink.spin carries a starred description line, so it is listed first with the stars
        ' and spaces removed; plain.spin follows.
        File.WriteAllText(Path.Combine(d, "blink.spin"), String.Join(vbCrLf, {"'' a", "'' b", "'' * Blink demo *", "'' AppletImage=blink.png", "PUB main"}))
        extd.firmdir = d
        extd.findApplets()
        Assert.Equal(2, extd.firmwareL.Count)
        Assert.Equal("Blink demo", extd.firmwareL(0).Description)
        Assert.Equal("plain.spin", extd.firmwareL(1).Name)
    End Sub
End Class
