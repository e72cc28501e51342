Imports System.IO
Imports System.Threading

''' <summary>
''' MExtData's own jobs: channels built from a config, AC coupling, the scale steps, defaults sent
''' to the board, and a command-line build step's output.
''' </summary>
Public Class coreTests
    Implements IDisposable

    Private ReadOnly oldCom As PData, oldQslen As Integer, oldVarlen As Integer, oldTvlen As Integer

    Public Sub New()
        If extd Is Nothing Then vplib.Globals.init()
        oldCom = com : oldQslen = extd.qslen : oldVarlen = extd.varlen : oldTvlen = extd.tvlen
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        com = oldCom : extd.qslen = oldQslen : extd.varlen = oldVarlen : extd.tvlen = oldTvlen
        extd.array.Clear()
    End Sub

    ''' <summary>
    ''' Arrays as a config block leaves them, then the channel list from the config's names.
    ''' </summary>
    Private Shared Sub channels(ByVal varlen As Integer, ByVal arrays() As ExtData.extArray, ByVal ParamArray names() As String)
        extd.array.Clear()
        extd.array.AddRange(arrays)
        extd.varlen = varlen : extd.tvlen = 0
        extd.qslen = If(arrays.Any(Function(a) a.type = 2), extd.smallFrame, 0)
        extd.channelList = New List(Of String)(names)
    End Sub

    <Fact>
    Public Sub ChannelListFromConfig()
        ' An unused array (boffset -1) ahead of the frame array: the generated channel is the frame.
        channels(8, {New ExtData.extArray With {.type = 1, .len = 8}, New ExtData.extArray With {.type = 2, .len = extd.smallFrame, .boffset = 0, .data = extd.qsdata}})
        Dim f As extch = extd.ch(0)
        Assert.Equal("frame", f.name)
        Assert.True(f.isframe)
        Assert.Equal(2, f.type)
        Assert.Equal(16, f.base)

        ' A two-word string channel takes the place of one filler; the other filler stays.
        channels(16, {}, "s(string=8)", "b")
        Assert.Equal({"s", "b", "var1"}, extd.ch.Select(Function(c) c.name).ToArray)
        Assert.Equal({0, 2, 3}, extd.ch.Select(Function(c) c.boffset).ToArray)
        Assert.Equal(-1, extd.ch(0).base)
    End Sub

    <Fact>
    Public Sub ACCouplingTakesTheFrameMean()
        ' A word channel and the frame, both AC-coupled, the word channel first.
        channels(8, {New ExtData.extArray With {.type = 1, .len = 1, .boffset = 0}, New ExtData.extArray With {.type = 2, .len = extd.smallFrame, .boffset = 1, .data = extd.qsdata}},
                 "v(acdc=ac)", "f(acdc=ac)")
        Dim v As extch = extd.lookup("v"), f As extch = extd.lookup("f")
        Assert.Equal(0, v.type)
        Assert.True(f.isframe)
        extd.changeBufferSize("4")
        extd.wirePacketLen = 8 : extd.connectbaud = 0
        extd.nowintidx = 4000
        For k As Integer = 0 To extd.qsdata.Length - 1 : extd.qsdata(k) = k : Next
        For k As Integer = 0 To extd.maxInts : extd.vals(k) = 7 : Next
        extd.doAC()
        ' The frame's offset takes off the mean of 100 samples spread evenly over the frame.
        Dim spacing As Integer = extd.qslen \ 4 \ 100
        Dim mean As Double = Enumerable.Range(1, 100).Average(Function(j) extd.qsdata(spacing * j))
        Assert.Equal(-mean, f.offset, 9)
        Assert.Equal(-7.0, v.offset, 9)
    End Sub

    <Fact>
    Public Sub NiceScaleRoundsUpToOneTwoFive()
        Dim off As Integer, steps() As Double = {1, 2, 5}
        For Each r As Double In {2.5, 25, 0.25, 2.1, 1.5, 7, 0.37}
            Dim s As Double = extd.niceScale(r, off)
            Assert.True(s >= r, String.Format("{0} scaled to {1}", r, s))
            ' One step down is below r, and the step matches off (0: 1 or 10, 1: 2, 2: 5).
            Dim m As Double = s / Math.Pow(10, Math.Floor(Math.Log10(s) + 0.000000001))
            Assert.Equal(steps(off), m, 9)
            Assert.True(s / If(off = 2, 2.5, 2) < r)
        Next
    End Sub

    <Fact>
    Public Sub SendDefaultsKeepsNegativeValues()
        com = New PData
        channels(8, {}, "k(default=-5)", "m(sync=-3)")
        extd.sendDefaults()
        Assert.Equal(-5.0, extd.lookup("k").editValue, 9)
        Assert.Equal(0, extd.lookup("k").setVal)
        Assert.Equal(-3.0, extd.lookup("m").editValue, 9)
    End Sub

    <Fact>
    Public Sub CommandLineStepWithMuchOnItsErrorStream()
        ' The step writes 200 lines of 1000 characters to its error stream before any output;
        ' timeout ends it after 60 s should it stall.
        Dim script As String = "head -c 200000 /dev/zero | tr '\0' x | fold -w 1000 >&2; echo built"
        Dim tb As TextBox = Nothing, ok As Boolean
        Dim t As New Thread(Sub()
                                tb = New TextBox
                                ok = extd.callDos(New Dictionary(Of String, String), "/usr/bin/timeout", Path.GetTempPath,
                                                  "60 /bin/sh -c """ & script & """", tb, New ExtData.CompileErr, New List(Of compileParseItem))
                            End Sub)
        t.IsBackground = True
        t.Start()
        Assert.True(t.Join(30000), "the command line step did not finish")
        Assert.True(ok)
        Dim lines() As String = tb.Text.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Contains("built", lines)
        Assert.Equal(200, lines.Count(Function(l) l = New String("x"c, 1000)))
    End Sub
End Class
