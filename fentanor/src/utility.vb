' Gathers utility members of ExtData: helpers that open text in Notepad or a target through the
' shell, shorten long paths for display, and create nested XML elements along a slash path, plus
' overridable stubs for naming, messages and docs. compileParseItem turns compiler output into a
' CompileErr. load reads regex rules from an XML file, check runs every rule against one line of
' output, and tostr fills the error from a match's groups. Once an error message is set, later
' matches leave it alone.
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions
Partial Public Class ExtData
    Public Overridable Function selDir() As String
        Return ""
    End Function
    Public Overridable Sub tracer(ByVal s As String, Optional ByVal se As Integer = 0)

    End Sub
    Public Overridable Sub sendDefaults()

    End Sub

    ''' <summary>
    ''' Writes s to a fresh temp file and opens that file in Notepad. The temp file is not removed
    ''' here.
    ''' </summary>
    Public Sub showfile(ByVal s As String)
        Dim na$ = My.Computer.FileSystem.GetTempFileName

        My.Computer.FileSystem.WriteAllText(na, s, True)
        opennotepad(na)

    End Sub
    Public Sub opennotepad(ByVal webaddress As String)
        Try
            ' Any failure to start Notepad is swallowed, so the caller gets no sign that nothing
            ' opened.
            System.Diagnostics.Process.Start("notepad", webaddress)
        Catch ex As Exception
        End Try


    End Sub
    Public Sub openurl(ByVal webaddress As String)
        Try
            ' Process.Start on a bare string lets the shell pick the program. If that fails,
            ' Notepad is tried, and that second call is outside the Try, so its own failure
            ' propagates.
            System.Diagnostics.Process.Start(webaddress)
        Catch ex As Exception
            System.Diagnostics.Process.Start("notepad", webaddress)
        End Try
    End Sub

    Public Sub dbg(ByVal t As String)

        Console.Out.WriteLine(t)
    End Sub
    Public Overridable Function initfirm(ByVal sdir As String, ByVal ext As String) As Boolean

    End Function
    ''' <summary>
    '''  move to common
    ''' </summary>
    '''
    Public Overridable Function makeFileShort(ByVal bd As String, ByVal f As String) As String
        Return ""
    End Function

    ''' <summary>
    ''' Keeps the first three characters and the tail that starts at the first '\' near the cut
    ''' point. For example, "C:\projects\scope\firmware\main.spin" (36 characters) with nchars 20
    ''' searches from index 20, finds '\' at 26 and returns "C:\..\main.spin". nchars must be at
    ''' least 4, or the search starts past the end and throws.
    ''' </summary>
    Public Function makeFileShort(ByVal s As String, ByVal nchars As Integer) As String
        If s.Length > nchars Then
            Dim at = s.Length - nchars + 4
            at = s.IndexOf("\", at)
            If at > 0 Then
                s = s.Substring(0, 3) & ".." & s.Substring(at, Math.Max(s.Length - at, 0))
            Else
                ' With no '\' after the cut point, only the last nchars characters are kept.
                Return s.Substring(Math.Max(0, s.Length - nchars))
            End If
        End If

        Return s


    End Function

    ''' <summary>
    ''' Walks the path one name at a time, reusing the first existing child of each name or
    ''' appending a new element. An empty or slash-only path returns parent itself.
    ''' </summary>
    Public Function makeXPath(ByVal doc As XmlDocument, ByVal parent As XmlNode, ByVal xpath As String) As XmlElement
        Dim child As XmlNode
        ' Grab the next node name in the xpath; or return parent if empty
        Dim parts As String() = xpath.Trim("/".ToCharArray()).Split("/".ToCharArray())
        Dim nextName As String = parts(0)
        If String.IsNullOrEmpty(nextName) Then Return parent
        ' Get or create the child node
        child = parent.SelectSingleNode(nextName)
        ' AppendChild returns the node it appended, so child is valid either way.
        If child Is Nothing Then child = parent.AppendChild(doc.CreateElement(nextName))
        ' Rejoin the remainder of the array as an xpath expression and recurse
        Dim rest As String = xpath.Substring(Math.Min(xpath.Length, nextName.Length + (If(xpath.Chars(0) = "/"c, 2, 1))))
        Return makeXPath(doc, child, rest)
    End Function
    ''' <summary>
    '''  get full name from short name using current directory;
    '''  called for application to run.
    ''' </summary>
    '''
    Public Overridable Function makeFileLong(ByVal bd As String, ByVal inp As String) As String
        Return ""
    End Function
    Public Overridable Function newfirmdir(ByVal s As String) As Integer

    End Function
    Public Overridable Function fullfn(ByVal s As String) As String
        Return ""

    End Function
    Public Overridable Function justfn(ByVal s As String) As String
        Return ""
    End Function
    Public Overridable Sub addUndo()

    End Sub
    Public Overridable Sub updateFrame()

    End Sub
    Public Overridable Sub reset()

    End Sub
    Public Overridable Sub msg(ByVal m As String)

    End Sub
    Public Overridable Function errmsg(ByVal ex As Exception, ByVal exp As String) As Boolean

    End Function
    Public Overridable Function loadmsg(ByVal le As LoadResult, Optional ByVal handlecompile As Boolean = True) As Boolean


    End Function
    Public Overridable Function getSpinDocs(ByVal f As String, ByRef docs As String) As CompileErr

    End Function

End Class

''' <summary>
''' Describes one rule for reading compiler output: a regex plus the numbers of the groups holding
''' message parts, the file and the line. A number of -1 means the rule does not supply that part.
''' </summary>
Public Class compileParseItem
    ''' <summary>
    ''' description of message
    ''' </summary>
    '''
    Public desc As String
    ''' <summary>
    ''' regular expression to perform match
    ''' </summary>
    '''
    Public reg As String
    ''' <summary>
    ''' up to 3 groups to build error message
    ''' </summary>
    '''
    Public msg1 As Integer
    Public msg2 As Integer
    Public msg3 As Integer
    Public file As Integer
    Public line As Integer
    ''' <summary>
    ''' 0-ecl, 1-error, 2-warning, 3-info
    ''' </summary>
    '''
    Public type As Integer

    ''' <summary>
    ''' Every rule is tried in list order on the same line. Because tostr returns once Error is
    ''' non-empty, the first rule whose match yields a non-empty message decides the result, and a
    ''' CompileErr that already holds an error is never overwritten.
    ''' </summary>
    Public Shared Sub check(ByVal S As String, ByVal cpl As List(Of compileParseItem), ByRef r As ExtData.CompileErr)
        Dim m As Match
        For Each c As compileParseItem In cpl

            m = Regex.Match(S, c.reg)
            If m.Success Then
                c.tostr(m, r)

            End If
        Next
        Return

    End Sub

    ''' <summary>
    ''' Each child element of the root "regex" element becomes one rule. Elements that getxml
    ''' rejects are dropped, so the list keeps only complete rules in file order.
    ''' </summary>
    Public Shared Sub load(ByVal fn As String, ByVal cpl As List(Of compileParseItem))
        Dim item As compileParseItem
        Dim doc As New XmlDocument
        doc.Load(fn)
        For Each xe As XmlElement In doc.SelectSingleNode("/regex").ChildNodes
            item = New compileParseItem
            If item.getxml(xe, doc) Then
                cpl.Add(item)
            End If
        Next
        Return

    End Sub
    ''' <summary>
    ''' The description and regex text are required. Each numeric part is optional and read from its
    ''' "int" attribute, for example &lt;LINE int="2"/&gt; sets line to 2, while an absent element
    ''' gives -1. Any exception returns False and leaves the fields partly set.
    ''' </summary>
    Public Function getxml(ByVal x As XmlElement, ByVal xdoc As XmlDocument) As Boolean
        Try
            desc = x.SelectSingleNode("DESCRIPTION/str").ChildNodes(0).Value
            reg = x.SelectSingleNode("REGEX/str").ChildNodes(0).Value
            Dim xn = x.SelectSingleNode("TYPE")
            type = If(xn Is Nothing, -1, vali(xn.Attributes("int").Value))
            xn = x.SelectSingleNode("LINE")
            line = If(xn Is Nothing, -1, vali(xn.Attributes("int").Value))
            xn = x.SelectSingleNode("MSG1")
            msg1 = If(xn Is Nothing, -1, vali(xn.Attributes("int").Value))
            xn = x.SelectSingleNode("MSG2")
            msg2 = If(xn Is Nothing, -1, vali(xn.Attributes("int").Value))
            xn = x.SelectSingleNode("MSG3")
            msg3 = If(xn Is Nothing, -1, vali(xn.Attributes("int").Value))
            xn = x.SelectSingleNode("FILENAME")
            file = If(xn Is Nothing, -1, vali(xn.Attributes("int").Value))
            Return True
        Catch ex As Exception

        End Try
        Return False

    End Function
    ''' <summary>
    '''if msg3==-1, then no groups; re.result is msg
    '''if msg2==-1, then no label prefix on results
    ''' </summary>
    '''
    Public Sub tostr(ByVal m As Match, ByRef r As ExtData.CompileErr)
        ' Groups msg1, msg2 and msg3 are concatenated in that order, and -1 skips one. The line
        ' group is 1-based and stored zero-based, so "12" becomes 11. An empty or zero line gives
        ' 0.
        If r.Error > "" Then Return
        Dim message$ = ""
        ' A group number beyond the match's groups yields an unsuccessful group with empty Value,
        ' so a wrong number adds no text rather than throwing.
        message &= If(msg1 = -1, "", m.Groups(msg1).Value)
        message &= If(msg2 = -1, "", m.Groups(msg2).Value)
        message &= If(msg3 = -1, "", m.Groups(msg3).Value)
        ' A file number of -1 leaves ScrFile as it was, so a CompileErr reused across calls keeps
        ' an earlier file name.
        If file > -1 Then
            r.ScrFile = m.Groups(file).Value
        End If
        If line > -1 Then
            r.ScrStart = CUInt(Math.Max(0, Val(m.Groups(line).Value) - 1))
            r.ScrCount = 0
        End If
        ' Error is set even when message is empty, and an empty Error still passes the guard
        ' above, so a later rule can then fill the record.
        r.Error = message
    End Sub
End Class
