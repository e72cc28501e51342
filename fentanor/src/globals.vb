' Shared helpers for a widget-based program: they parse a compact text syntax
' (name(key=value,...), name[label], comma lists that keep nested brackets intact), turn colors
' and fonts into strings and back, create widgets from a type-name registry, and define exceptions
' that carry XML or widget context. splitparens does the bracket-aware splitting that unparens,
' parsedetail and parsenamedetail rely on. Module state is shared: extd.curxml feeds
' getxmlfromline and xmlEx, widgetl must be filled before newvisc runs, and dobrush must run
' before mbrush is read.
Imports System.Xml
Imports System.IO

Public Module globals
Class conv
''' <summary>
''' Every value is ARGB with alpha FF. str2color tries Color.FromName first, so these entries only
''' matter for names the framework does not recognize.
''' </summary>
Enum colore
    black = &HFF000000
    red = &HFFFF0000
    green = &HFF00FF00
    blue = &HFF0000FF
    white = &HFFFFFFFF
    gray = &HFF777777
    yellow = &HFFFFFF00
    cyan = &HFF00FFFF
    purple = &HFFFF00FF
    taupe = &HFFF7F7F7
End Enum
Public Shared Function color2str(c As Color) As String
    ' Gives lowercase hex of the ARGB value. For example, red becomes "ffff0000", which str2color
    ' parses back through Int32.Parse HexNumber to -65536 and so to red again.
    color2str = Convert.ToString(c.ToArgb, 16).ToLower
End Function
Public Shared Function str2color(value As String) As Color
    Dim col As Color
    col = Color.FromName(value)
    ' A name FromName does not recognize gives a color with alpha 0, so alpha 255 means the name
    ' was recognized.
    If col.A = 255 Then
        Return col
    End If
    If value = "" Then Return Color.Black
    Try
        If [Enum].IsDefined(GetType(conv.colore), value) Then
            Return Color.FromArgb(CInt([Enum].Parse(GetType(conv.colore), value)))
        Else
            Return Color.FromArgb(Int32.Parse(value, System.Globalization.NumberStyles.HexNumber))
        End If
    Catch ex As Exception
        ' A failure from the enum lookup or the hex parse is rethrown as one message that names
        ' the bad input.
        Throw New Exception("Bad color: " & value)
    End Try
End Function
End Class

Public extd As ExtData
Public clicksz As Size
''' <summary>
''' Returns a header followed by the 1-based line of the current XML file. cst is advanced by the
''' header length, so the caller's offset points at the line text, and clen is the length of that
''' text. With no current file it returns "" and leaves cst and clen untouched.
''' </summary>
Public Function getxmlfromline(line As Integer, ByRef cst As Integer, ByRef clen As Integer) As String
    If extd.curxml IsNot Nothing Then
        Dim b As String
        Dim sr As New System.IO.StreamReader(extd.curxml)
        getxmlfromline = String.Format("XML from ({0}:{1}):{2}", extd.curxml, line, vbCrLf)
        cst += getxmlfromline.Length
        ' Only CRLF breaks lines, and a line number past the end throws IndexOutOfRange.
        b = Split(sr.ReadToEnd, vbCrLf)(line - 1)
        clen = b.Length
        getxmlfromline &= b
        sr.Dispose()
    Else
        getxmlfromline = ""
    End If
End Function
Public emptystringarray() As String = {}
''' <summary>
''' Has 40 entries that cycle through 8 base colors by i Mod 8, so index 9 is Blue.
''' </summary>
Public mcolors() As Color = Enumerable.Range(0, 40).Select(Function(i) {Color.Red, Color.Blue, Color.Green, Color.Purple, Color.DarkOrange, Color.Teal, Color.Brown, Color.Black}(i Mod 8)).ToArray
Public mbrush() As Brush
Public Sub dobrush()
    ' Builds one brush per entry of mcolors, so mbrush has to be rebuilt whenever mcolors changes.
    ReDim mbrush(UBound(mcolors))
    For r As Integer = 0 To UBound(mcolors)
        mbrush(r) = New SolidBrush(mcolors(r))
    Next
End Sub

Class vpex
    Inherits Exception
    Sub New(s As String)
        MyBase.New(s, Nothing)
    End Sub
    Sub New(s As String, ex As Exception)
        MyBase.New(s, ex)
    End Sub
End Class

Class xmlEx
    Inherits vpex
    Public file As String
    Public line As Integer
    Public pos As Integer
    Sub New(s As String, _line As Integer, _pos As Integer, Optional ex As Exception = Nothing)
        MyBase.New(s, ex)
        ' Takes the file that is current when the exception is built, not the one current when it
        ' is caught.
        file = extd.curxml
        line = _line
        pos = _pos
    End Sub
End Class

Class wdgtex
    Inherits vpex
    Public wdgt As wc
    Sub New(s As String, w As wc, Optional ex As Exception = Nothing)
        MyBase.New(s, ex)
        wdgt = w
    End Sub
End Class

Class vpcfgex
    Inherits vpex
    Public name As String
    Public detail As String
    Sub New(s As String, n As String, d As String, Optional ex As Exception = Nothing)
        MyBase.New(s, ex)
        name = n
        detail = d
    End Sub
End Class

Public dosync As Boolean

Public Function pcmb(s As String, s2 As String) As String
    pcmb = Path.Combine(s, s2)
End Function

Public Function vali(s As String) As Integer
    ' Val reads the leading number and gives 0 when there is none, so "12abc" gives 12. CInt then
    ' rounds half to even, so "2.5" gives 2.
    vali = CInt(Val(s))
End Function

Public Function vali2(s As String, idx As Integer) As Integer
    ' Takes the idx-th comma field, and an index past the last field throws.
    vali2 = CInt(Val(s.Split(","c)(idx)))
End Function

''' <summary>
''' Splits only at commas outside () and [], so "a(b,c),d" gives "a(b,c)" and "d". A stray closing
''' bracket drives the depth below zero, and later commas then stop splitting.
''' </summary>
Public Function splitparens(s As String) As List(Of String)
    If s = "" Then Return New List(Of String)
    Dim l As New List(Of String)
    Dim count As Integer
    Dim start As Integer
    Dim sublen As Integer
    Dim n As Integer
    For n = 0 To Len(s) - 1
        Select Case s.Chars(n)
            Case "("c, "["c
                count += 1
            Case ")"c, "]"c
                count -= 1
            Case ","c
                If count = 0 Then
                    sublen = n - start
                    l.Add(s.Substring(start, sublen))
                    start = n + 1
                End If
        End Select
    Next
    ' After the loop n equals Len(s), so this adds the last piece, which is empty for input ending
    ' in a comma ("a," gives "a" and "").
    l.Add(s.Substring(start, n - start))
    Return l
End Function
Public Function unparens(s As String) As String()
    ' This shared empty array is returned to every caller.
    If s = "" Then Return emptystringarray
    If (s.Chars(0) = "("c) Or (s.Chars(0) = "["c) Then
        ' Removes the first and last characters without checking that the last one is a closing
        ' bracket, so "(x,y)" gives "x" and "y".
        s = s.Substring(1, Len(s) - 2)
    End If
    Return splitparens(s).ToArray
End Function
Public Function parsenamevalue(s As String, ByRef v As String) As String
    If s = "" Then
        v = ""
        Return ""
    End If
    ' Splits at the first '=', so "a=b=c" gives the name "a" and the value "b=c".
    Dim p As Integer = s.IndexOf("=")
    If p = -1 Then Throw New Exception("Missing '='")
    v = s.Substring(p + 1)
    Return s.Substring(0, p)
End Function
''' <summary>
''' Like parsenamevalue, except an '=' inside parentheses is skipped, so "f(x=1)=2" gives "f(x=1)"
''' and "2". Square brackets are not counted, and input with no '=' comes back whole with v set to
''' "".
''' </summary>
Public Function parsenamewparenvalue(s As String, ByRef v As String) As String
    Dim count As Integer
    v = ""
    For n As Integer = 0 To Len(s) - 1
        Select Case s.Chars(n)
            Case "("c
                count += 1
            Case ")"c
                count -= 1
            Case "="c
                If count = 0 Then
                    v = s.Substring(n + 1)
                    Return s.Substring(0, n)
                End If
        End Select
    Next
    Return s
End Function
Public Function parsedetail(s As String) As Dictionary(Of String, String)
    Dim res As New Dictionary(Of String, String)
    If s = "" Then Return New Dictionary(Of String, String)
    For Each a As String In splitparens(s)
        Dim p As Integer = a.IndexOf("=")
        If p = -1 Then Throw New Exception("Missing '='")
        ' A repeated key keeps the last value. For example, "a=1,b=(2,3)" gives a→"1" and
        ' b→"(2,3)".
        res(a.Substring(0, p)) = a.Substring(p + 1, Len(a) - (p + 1))
    Next
    Return res
End Function
Public Function parsedetail2(s As List(Of String)) As Dictionary(Of String, String)
    Dim res As New Dictionary(Of String, String)
    If s.Count = 0 Then Return New Dictionary(Of String, String)
    For Each a As String In s
        Dim p As Integer = a.IndexOf("=")
        If p = -1 Then Throw New Exception("Missing '='")
        res(a.Substring(0, p)) = a.Substring(p + 1, Len(a) - (p + 1))
    Next
    Return res
End Function
''' <summary>
''' "btn[OK]" gives n="btn" and {label: "OK"}, while "box(w=3,h=4)" gives n="box" and
''' parsedetail("w=3,h=4"). Any other ending returns Nothing rather than an empty dictionary. The
''' name stops at the first opening bracket, and l-p leaves out the final closing bracket.
''' </summary>
Public Function parsenamedetail(s As String, ByRef n As String) As Dictionary(Of String, String)
    If s = "" Then
        n = ""
        Return New Dictionary(Of String, String)
    End If
    Dim p As Integer
    Dim c As Char
    Dim l As Integer = Len(s) - 1
    c = s.Chars(l)
    Select Case c
        Case "]"c
            Dim v As String
            p = s.IndexOf("[")
            If p = -1 Then Throw New Exception("Missing '['")
            n = s.Substring(0, p)
            p += 1
            v = s.Substring(p, l - p)
            Dim h As New Dictionary(Of String, String)
            h.Add("label", v)
            Return h
        Case ")"c
            Dim v As String
            p = s.IndexOf("(")
            If p = -1 Then Throw New Exception("Missing '('")
            n = s.Substring(0, p)
            p = p + 1
            v = s.Substring(p, l - p)
            Return parsedetail(v)
        Case Else
            n = s
            Return Nothing
    End Select
End Function

Public Function scalefont(fr As Font, s As Double) As Font
    If s = 0 Then s = 1
    scalefont = New Font(fr.FontFamily, CSng(s * fr.Size), fr.Style)
End Function
Public Function font2str(f As Font) As String
    If f Is Nothing Then Return ""
    font2str = String.Format("{0}_{1}", f.Name, f.Size)
    If f.Italic Then font2str += "+i"
    If f.Bold Then font2str += "+b"
    If f.Underline Then font2str += "+u"
    ' Plain Arial 10 is written as "", which str2font reads back as Arial_10.
    If font2str = "Arial_10" Then Return ""
End Function
Public Function str2font(value As String) As Font
    Dim v(2) As String
    If value = "" Then value = "Arial_10"
    Dim ar() As String = value.Split("_"c)
    Try
        ' The first part is the size and the rest are style flags. Val reads only the leading
        ' number, so "12+b" gives size 12. The flag values match FontStyle: Bold=1, Italic=2,
        ' Underline=4.
        v = ar(1).Split("+"c)
        Dim style As Integer
        For Each ms As String In v
            If ms = "i" Then style += 2
            If ms = "b" Then style += 1
            If ms = "u" Then style += 4
        Next
        Return New Font(ar(0), CSng(Val(ar(1))), CType(style, FontStyle))
    Catch ex As Exception
        ' Any failure, including a value with no '_', is reported as a missing font.
        Throw New Exception("Required font not found, please install the font:" & value & ex.Message)
    End Try
End Function

Public Function newvisc(par As wc, astr As String) As wc
    Try
        ' Any failure here, such as a name not in widgetl, an error in the constructor or an error
        ' in addchild, is reported as an unknown type.
        Dim vt As Type = widgetl(astr)
        Dim v As wc = CType(Activator.CreateInstance(vt), wc)
        v.parent = par
        If par IsNot Nothing Then par.addchild(v)
        Return v
    Catch ex As Exception
        Throw New Exception("Could not find type for: " & astr)
    End Try
End Function

Public widgetl As New Dictionary(Of String, Type)

Public Function getcolor(inc As Color) As Color
    Dim r As DialogResult
    Dim cd As New ColorDialog
    cd.Color = inc
    r = cd.ShowDialog()
    If r = DialogResult.OK Then
        Return cd.Color
    End If
    ' Cancelling the dialog returns the color that was passed in.
    Return inc
End Function
End Module
