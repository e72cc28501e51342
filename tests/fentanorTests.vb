Imports System.IO
Imports System.Xml

Public Class fentanorTests
    Public Sub New()
        If extd Is Nothing Then vplib.Globals.init()
    End Sub

    <Fact>
    Public Sub ColoursAndFontsReadBackFromText()
        Assert.Equal(Color.Blue.ToArgb, conv.str2color(conv.color2str(Color.Blue)).ToArgb)
        Assert.Equal(Color.FromArgb(&HFFF7F7F7).ToArgb, conv.str2color("taupe").ToArgb)
        Assert.Throws(Of Exception)(Function() conv.str2color("nocolour"))
        Dim f As Font = str2font("Arial_12+b+i")
        Assert.True(f.Bold And f.Italic)
        Assert.Equal(12.0F, f.Size)
    End Sub

    <Fact>
    Public Sub ConfigStoreKeepsSections()
        Dim ed As New ExtData
        ed.cfglist("view") = New List(Of String) From {"a=1", "b=(2,3)", "c"}
        Assert.Equal("a=1,b=(2,3),c", ed.cfgstring("view"))
        ed.cfgstring("port") = "COM3"
        Assert.Equal("COM3", ed("port"))
        Assert.Throws(Of KeyNotFoundException)(Function() ed.cfgstring("none"))
    End Sub

    <Fact>
    Public Sub BracketsSplitOnlyAtTheTopLevel()
        Assert.Equal(New String() {"a=1", "b=(2,3)", "c[1,2]"}, splitparens("a=1,b=(2,3),c[1,2]").ToArray)
        Assert.Empty(unparens(""))
        Dim n As String = ""
        Assert.Equal("3", parsenamedetail("box(w=3,h=4)", n)("w"))
        Assert.Equal("box", n)
        Assert.Throws(Of Exception)(Function() parsedetail("w3"))
    End Sub

    <Fact>
    Public Sub RelativePathsClimbToTheSharedFolder()
        Dim s As Char = Path.DirectorySeparatorChar
        Dim ed As New ExtData
        Assert.Equal(String.Join(s, {"..", "c", "d.txt"}), ed.GetRelativePath(s & String.Join(s, {"a", "b"}), s & String.Join(s, {"a", "c", "d.txt"})))
    End Sub

    <Fact>
    Public Sub CompilerMessagesGiveFileLineAndText()
        Dim fn As String = Path.GetTempFileName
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
        File.WriteAllText(Path.Combine(d, "blink.spin"), String.Join(vbCrLf, {"'' a", "'' b", "'' * Blink demo *", "'' AppletImage=blink.png", "PUB main"}))
        extd.firmdir = d
        extd.findApplets()
        Assert.Equal(2, extd.firmwareL.Count)
        Assert.Equal("Blink demo", extd.firmwareL(0).Description)
        Assert.Equal("plain.spin", extd.firmwareL(1).Name)
    End Sub
End Class
