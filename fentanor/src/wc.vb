Imports System.Math
Imports fentanor.globals

''' <summary>
''' Base of every widget in a view. relR and relP are in the parent's design units, relative to
''' the parent's origin (points relative to the widget's own corner); _ToScreen maps them to scrR
''' and scrP with scrScale, and FromScreen/PtFromScreen map back. The tree is loaded from and saved
''' to XML by fromXML/toXML, and its settings go to extd.cfg under the widget's name.
''' </summary>
Public Class wc
    ''' <summary>
    ''' Signature of getFunc: varp is the value from varp or vvarp (a channel index, or 0 for a
    ''' registered handler), and md is the result mode that modeRet uses.
    ''' </summary>
    Public Delegate Function doGet(ByVal varp As Integer, ByVal md As Integer) As Object
    Public Delegate Function doSet(ByVal varp As Integer, ByVal v As String) As Boolean

    Public type, group, actionHelp As String
    Public fertile As Boolean
    Public act As List(Of var2action)
    Public name, varname, labelstr, ptsStr, templatexml, textboxfmt As String
    Public parent As wc
    Public gChild As List(Of wc)
    Public mygraph As graphV
    Public myplot As baseGraphV
    Public scrR As Rectangle
    Public relR As RectangleF
    Public scrP() As Point
    Public relP() As PointF
    Public npts As Integer
    ''' <summary>
    ''' Screen pixels per design unit. The root computes it from its clip and relR in _ToScreen, and
    ''' every other widget copies its parent's, so the whole tree shares one scale.
    ''' </summary>
    Public scrScale As New PointF(1, 1)
    Public fontP, fontr As Font
    Public colorP As Color = Color.Black
    Public color2 As Color = Color.Gray
    Public bgndcol As Color = Color.White
    Public bgndfn As String = "white"
    Public br As Brush = Brushes.Black
    Public align As New StringFormat
    ''' <summary>
    ''' labels(0 To nlabels): nlabels is the last index, -1 with no labels.
    ''' </summary>
    Public labels() As String = {}
    Public nlabels As Integer = -1
    Public labv() As Double = {}
    Public parts() As Image = {}
    Public partsfn() As String = {}
    ''' <summary>
    ''' The number of image slots. dopics resizes parts to nparts, and _Paint draws nothing while it
    ''' is 0.
    ''' </summary>
    Public nparts As Integer
    Public cfg() As String
    Public value As Integer
    ''' <summary>
    ''' These hold a channel index into extd.ch when bound by name, 0 when bound to a registered
    ''' handler, and -1 when unbound. With -1, readV returns 0 and send returns False.
    ''' </summary>
    Public varp, vvarp As Integer
    Public getFunc As doGet
    Public setFunc As doSet
    Public minV As Double = 0
    Public maxV As Double = 100
    Public xmlline As Integer

    ''' <summary>
    ''' act is only created here when newAct is set; otherwise addFunc creates it on the first
    ''' registration. getFunc and setFunc start on the channel functions until bindvar rebinds them.
    ''' </summary>
    Public Sub New(Optional ByVal _type As String = "", Optional ByVal _group As String = "", Optional ByVal _myact As String = "", Optional ByVal _fertile As Boolean = False, Optional ByVal newAct As Boolean = False)
        type = _type
        group = _group
        actionHelp = _myact
        fertile = _fertile
        If newAct Then act = New List(Of var2action)
        gChild = New List(Of wc)
        fontr = str2font("")
        fontP = fontr
        getFunc = AddressOf readV
        setFunc = AddressOf send
        varp = -1 : vvarp = -1
        ' Empty arrays give UBound -1, so the point loops in dopoints, PtFromScreen and
        ' _doMoveCtrl run zero times until points are loaded.
        ReDim scrP(-1) : ReDim relP(-1)
    End Sub

#Region "functions"
    ''' <summary>
    ''' md 1 gives an Integer (True is 1), 2 a Double and 3 the text.
    ''' </summary>
    Public Function modeRet(ByVal md As Integer, ByVal v As Object) As Object
        ' Booleans are mapped first because VB's CInt(True) and CDbl(True) give -1. This way True
        ' reads as 1 or 1.0 in every mode, and as "1" in text mode.
        If TypeOf v Is Boolean Then v = If(CBool(v), 1, 0)
        Select Case md
            Case 1
                ' CInt rounds half to even, so a Double of 2.5 returns 2 and 3.5 returns 4.
                Return CInt(v)
            Case 2
                Return CDbl(v)
            Case Else
                Return CStr(v)
        End Select
    End Function
    Public Sub addFunc(ByVal n As String, ByVal desc As String, ByVal g As doGet, ByVal s As doSet)
        If act Is Nothing Then act = New List(Of var2action)
        act.Add(New var2action(n, desc, g, s))
    End Sub
    ''' <summary>
    ''' The handler registered under n by this widget, its graph or its parents, else Nothing.
    ''' </summary>
    Public Function findFunc(ByVal n As String) As var2action
        ' The search walks from this widget to the root. At each level it checks the widget's own
        ' act, then its graph's act. extd.act is only tried after the root, and the first name
        ' match wins, so a deeper registration shadows the same name higher up.
        Dim w As wc = Me
        Do While w IsNot Nothing
            If w.act IsNot Nothing Then
                For Each a As var2action In w.act
                    If a.name = n Then Return a
                Next
            End If
            ' The mygraph IsNot w check avoids scanning the same list twice when a widget is its
            ' own graph.
            If w.mygraph IsNot Nothing AndAlso w.mygraph IsNot w AndAlso w.mygraph.act IsNot Nothing Then
                For Each a As var2action In w.mygraph.act
                    If a.name = n Then Return a
                Next
            End If
            w = w.parent
        Loop
        If extd IsNot Nothing AndAlso extd.act IsNot Nothing Then
            For Each a As var2action In extd.act
                If a.name = n Then Return a
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Binds getFunc/setFunc to varname: a registered handler, else the channel of that name.
    ''' </summary>
    Public Sub bindvar()
        ' With no varname, the constructor's default binding is kept, with varp -1.
        If varname = "" Then Exit Sub
        Dim a As var2action = findFunc(varname)
        If a IsNot Nothing Then
            getFunc = a.g : setFunc = a.s
            ' A handler is called with index 0, so the handler, not the channel list, decides what
            ' the value means.
            varp = 0 : vvarp = 0
        Else
            getFunc = AddressOf readV : setFunc = AddressOf send
            ' readV and send check this index against extd.ch on every call. Any lookup result
            ' outside that list behaves as unbound.
            varp = extd.lookupInt(varname)
            vvarp = varp
        End If
    End Sub
    Public Function readV(ByVal vp As Integer, ByVal md As Integer) As Object
        ' An unbound or out-of-range index reads as zero in the requested mode, for example md 3
        ' gives "0".
        If vp < 0 OrElse vp >= extd.ch.Count Then Return modeRet(md, 0)
        Return modeRet(md, extd.getVal(extd.ch(vp)))
    End Function
    Public Function send(ByVal vp As Integer, ByVal v As String) As Boolean
        If vp < 0 OrElse vp >= extd.ch.Count Then Return False
        extd.sendStrToCh(extd.ch(vp), v)
        Return True
    End Function
#End Region

#Region "tree"
    ''' <summary>
    ''' The child inherits this widget's graph and plot only when it has none of its own.
    ''' </summary>
    Public Sub addchild(ByVal w As wc)
        If gChild Is Nothing Then gChild = New List(Of wc)
        w.parent = Me
        If w.mygraph Is Nothing Then w.mygraph = mygraph
        If w.myplot Is Nothing Then w.myplot = myplot
        gChild.Add(w)
    End Sub
    Public Overridable Sub _del()
        If gChild IsNot Nothing Then
            ' Children are removed depth-first from a snapshot, so an override that takes entries
            ' out of gChild does not break the enumeration.
            For Each c As wc In gChild.ToArray
                c._del()
            Next
        End If
        ' The widget is taken off the update and control lists, and the hover reference is cleared
        ' so no deleted widget stays hovered.
        extd.updatel.Remove(Me)
        extd.ctrll.Remove(Me)
        If extd.hovctrl Is Me Then extd.hovctrl = Nothing
    End Sub
    Public Overridable Sub _layout()
    End Sub
    ''' <summary>
    ''' Adds every fertile widget whose rectangle holds p, outermost first.
    ''' </summary>
    Public Sub findcontainer(ByVal l As List(Of wc), ByVal p As Point)
        ' The root counts as containing every point whatever its rectangle. Because the parent
        ' adds itself before recursing, the list ends up ordered from outermost to innermost.
        If fertile AndAlso (parent Is Nothing OrElse scrR.Contains(p)) Then l.Add(Me)
        If gChild Is Nothing Then Exit Sub
        For Each c As wc In gChild
            c.findcontainer(l, p)
        Next
    End Sub
#End Region

#Region "layout"
    ''' <summary>
    ''' Example: a root with relR 800×600 and clip 1600×900 gets scale (2, 1.5) and scrR equal to
    ''' the clip. A child with relR (10,20,100,50) under a root at (0,0) then lands at scrR
    ''' (20,30,200,75).
    ''' </summary>
    Public Overridable Sub _ToScreen(ByVal clip As Rectangle, Optional ByVal recurse As Boolean = True)
        Try
            If parent Is Nothing Then
                If relR.Width > 0 AndAlso relR.Height > 0 Then
                    scrScale = New PointF(CSng(clip.Width / relR.Width), CSng(clip.Height / relR.Height))
                Else
                    scrScale = New PointF(1, 1)
                End If
                scrR = clip
            Else
                ' Children do not rescale. Their relR is in the same design units as the root's,
                ' offset from the parent's screen corner.
                scrScale = parent.scrScale
                scrR = New Rectangle(parent.scrR.X + CInt(relR.X * scrScale.X), parent.scrR.Y + CInt(relR.Y * scrScale.Y), CInt(relR.Width * scrScale.X), CInt(relR.Height * scrScale.Y))
            End If
            dopoints()
            dopics()
            ' The smaller factor is used so text fits on both axes; with scale (2, 1.5) the font
            ' grows by 1.5.
            fontP = scalefont(fontr, Min(scrScale.X, scrScale.Y))
            If recurse AndAlso gChild IsNot Nothing Then
                For Each c As wc In gChild
                    ' The same clip is passed down. A child is placed from parent.scrR, so the
                    ' clip only matters to the root and to _updateRect.
                    c._ToScreen(clip, True)
                Next
            End If
            ' The rectangle update runs after the children are placed, so an override can rely on
            ' their final scrR.
            _updateRect(clip, recurse)
        Catch ex As vpex
            ' vpex passes through unchanged. Any other failure is wrapped in wdgtex together with
            ' this widget, so the caller can tell which widget failed.
            Throw
        Catch ex As Exception
            Throw New wdgtex(ex.Message, Me, ex)
        End Try
    End Sub
    Public Overridable Function _updateRect(ByVal clip As Rectangle, Optional ByVal recurse As Boolean = True) As Boolean
        Return clip.IntersectsWith(scrR)
    End Function
    ''' <summary>
    ''' scrP from relP, relative to the widget's corner.
    ''' </summary>
    Public Sub dopoints()
        ' scrP is sized to match relP. An empty relP gives UBound -1 and an empty scrP.
        ReDim Preserve scrP(UBound(relP))
        For i As Integer = 0 To UBound(relP)
            ' Example: scrR at (100,50), scale 2 and relP (5,3) give the screen point (110,56).
            scrP(i) = New Point(scrR.X + CInt(relP(i).X * scrScale.X), scrR.Y + CInt(relP(i).Y * scrScale.Y))
        Next
    End Sub
    Public Sub PtFromScreen()
        ' The Min keeps the loop inside both arrays if their lengths differ.
        For i As Integer = 0 To Min(UBound(relP), UBound(scrP))
            ' This inverts dopoints. Because dopoints rounds with CInt, a round trip can change
            ' fractional design values slightly.
            relP(i) = New PointF(CSng((scrP(i).X - scrR.X) / scrScale.X), CSng((scrP(i).Y - scrR.Y) / scrScale.Y))
        Next
        ' The pts text is kept in step so toXML and later reads see the edited points.
        ptsStr = pts2str()
    End Sub
    ''' <summary>
    ''' relR from scrR; with recurse the children are placed again under the new rectangle.
    ''' </summary>
    Public Sub FromScreen(ByVal recurse As Boolean)
        Dim o As Point = If(parent Is Nothing, Point.Empty, parent.scrR.Location)
        ' Example: parent scrR.X 100, own scrR.X 140 and scale 2 give relR.X 20; a width of 60
        ' pixels gives 30 units.
        relR = New RectangleF(CSng((scrR.X - o.X) / scrScale.X), CSng((scrR.Y - o.Y) / scrScale.Y), CSng(scrR.Width / scrScale.X), CSng(scrR.Height / scrScale.Y))
        dopoints()
        If recurse AndAlso gChild IsNot Nothing Then
            For Each c As wc In gChild
                ' This widget's new scrR is passed as the clip. The children are placed from their
                ' parent's scrR either way.
                c._ToScreen(scrR, True)
            Next
        End If
        extd.bigr = True
    End Sub
    Public Sub recalc()
        If parent IsNot Nothing Then
            ' A non-root widget is re-placed against its parent's rectangle; the root reuses its
            ' current scrR as the clip, which keeps its scale.
            _ToScreen(parent.scrR, True)
        Else
            _ToScreen(scrR, True)
        End If
        extd.bigr = True
    End Sub
    Public Overridable Function getSizes() As Size()
        Return New Size() {scrR.Size}
    End Function
    ''' <summary>
    ''' parts from partsfn (files under the view folder, cached) and the background colour.
    ''' </summary>
    Public Sub dopics()
        ' nparts 0 gives ReDim parts(-1), an empty array. Preserve keeps images already loaded in
        ' the slots that remain.
        ReDim Preserve parts(nparts - 1)
        For i As Integer = 0 To Min(nparts, partsfn.Length) - 1
            ' An empty file name leaves its slot Nothing, which _Paint skips.
            If partsfn(i) = "" Then Continue For
            Dim fn As String = pcmb(extd.visdir, partsfn(i))
            If extd.picCache Is Nothing Then extd.picCache = New Dictionary(Of String, Image)
            ' The cache is keyed by full path, so each file is loaded once and the Image is shared
            ' by every widget that names it. A file that does not exist leaves the slot unchanged.
            If Not extd.picCache.ContainsKey(fn) Then
                If Not IO.File.Exists(fn) Then Continue For
                extd.picCache(fn) = Image.FromFile(fn)
            End If
            parts(i) = extd.picCache(fn)
        Next
        Try
            ' An unreadable background name falls back to white instead of failing the layout.
            bgndcol = conv.str2color(bgndfn)
        Catch ex As Exception
            bgndcol = Color.White
        End Try
        ' The brush is rebuilt on each call so it follows colorP after fromXML or a config change.
        br = New SolidBrush(colorP)
    End Sub
#End Region

#Region "config"
    ''' <summary>
    ''' Writes the children's settings; the returned text lists the keys a widget accepts.
    ''' </summary>
    Public Overridable Function _tocfg(ByVal name As String) As String
        ' The base widget only forwards to its children and drops their return values.
        If gChild IsNot Nothing Then
            For Each c As wc In gChild
                c._tocfg(name)
            Next
        End If
        Return Nothing
    End Function
    Public Overridable Sub _frcfg(ByVal s As Dictionary(Of String, String))
    End Sub
    ''' <summary>
    ''' Applies each widget's section of extd.cfg (a plot reads its graph's section) down the tree.
    ''' </summary>
    Public Sub layoutwithcfg()
        Dim key As String = name
        If key = "" AndAlso mygraph IsNot Nothing Then key = mygraph.name
        ' A widget with no name uses its graph's section. Without a matching section _frcfg gets
        ' Nothing, so overrides must accept it.
        If key IsNot Nothing AndAlso extd.cfg.ContainsKey(key) Then _frcfg(extd.cfg(key)) Else _frcfg(Nothing)
        If gChild Is Nothing Then Exit Sub
        ' The loop runs over a snapshot in case _frcfg changes gChild.
        For Each c As wc In gChild.ToArray
            c.layoutwithcfg()
        Next
    End Sub
#End Region

#Region "xml"
    Public Overridable Sub _fromXML(ByVal elem As xmlelement2)
    End Sub
    Public Overridable Sub _toXML(ByVal obj As xmlelement2)
    End Sub
    Public Sub value2XML(ByVal obj As xmlelement2, ByVal n As String, ByVal v As String)
        ' In VB, Nothing compares as "", so empty and missing values are never written as
        ' attributes.
        If v > "" Then obj.SetAttribute(n, v)
    End Sub
    Private Function pts2str() As String
        Dim l As New List(Of String)
        For Each p As PointF In relP
            ' The invariant culture always writes "." as the decimal mark, and Val in fromXML
            ' reads only ".". Together they keep the pts text portable.
            l.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1}", p.X, p.Y))
        Next
        Return Join(l.ToArray, ",")
    End Function
    ''' <summary>
    ''' Reads the common attributes, then the widget's own (_fromXML), then builds the children.
    ''' </summary>
    Public Sub fromXML(ByVal elem As xmlelement2, ByVal a As Object, ByVal b As Object, ByVal f As Boolean)
        Dim s As String
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        ' The element's source line is kept for getxml.
        xmlline = elem.line
        name = elem.GetAttribute("nam")
        s = elem.GetAttribute("rect")
        If s > "" Then
            Dim r() As String = s.Split(","c)
            ' rect must hold four comma-separated numbers, x,y,width,height, in design units.
            relR = New RectangleF(CSng(Val(r(0))), CSng(Val(r(1))), CSng(Val(r(2))), CSng(Val(r(3))))
        End If
        ptsStr = elem.GetAttribute("pts")
        Dim pl As New List(Of PointF)
        If ptsStr > "" Then
            ' pts is a comma-separated list of "x y" pairs, the same format pts2str writes.
            For Each p As String In ptsStr.Split(","c)
                Dim xy() As String = p.Trim.Split(" "c)
                pl.Add(New PointF(CSng(Val(xy(0))), CSng(Val(xy(1)))))
            Next
        End If
        relP = pl.ToArray
        npts = relP.Length
        s = elem.GetAttribute("font")
        If s > "" Then fontr = str2font(s)
        fontP = fontr
        s = elem.GetAttribute("color")
        If s > "" Then colorP = conv.str2color(s)
        s = elem.GetAttribute("color2")
        If s > "" Then color2 = conv.str2color(s)
        s = elem.GetAttribute("bgnd")
        If s > "" Then bgndfn = s
        s = elem.GetAttribute("align")
        ' The alignment is stored as its integer value, matching what toXML writes.
        If s > "" Then align.Alignment = CType(vali(s), StringAlignment)
        s = elem.GetAttribute("parts")
        If s > "" Then
            partsfn = s.Split(","c)
            nparts = partsfn.Length
        End If
        s = elem.GetAttribute("cfg")
        If s > "" Then cfg = s.Split(","c)
        s = elem.GetAttribute("min")
        ' min and max use the invariant culture, matching toXML's output.
        If s > "" Then minV = Double.Parse(s, inv)
        s = elem.GetAttribute("max")
        If s > "" Then maxV = Double.Parse(s, inv)
        labelstr = elem.GetAttribute("labels")
        parselabel(0)
        varname = elem.GetAttribute("var")
        ' A widget that arrives without a graph or plot picks up its parent's.
        If parent IsNot Nothing AndAlso mygraph Is Nothing Then mygraph = parent.mygraph
        If parent IsNot Nothing AndAlso myplot Is Nothing Then myplot = parent.myplot
        ' The order matters. Images and colours are ready before _fromXML runs, and bindvar comes
        ' after it, so handlers that _fromXML registers with addFunc are found by findFunc.
        ' _layout sees the finished settings.
        dopics()
        _fromXML(elem)
        bindvar()
        _layout()
        ' Elements nested inside a non-fertile widget are ignored.
        If Not fertile Then Exit Sub
        For Each x As Xml.XmlNode In elem.ChildNodes
            Dim xe As xmlelement2 = TryCast(x, xmlelement2)
            ' Text and comment nodes are skipped; only elements become widgets.
            If xe Is Nothing Then Continue For
            Dim c As wc = newvisc(Me, xe.Name)
            ' The child is given this widget's graph and plot before its own fromXML runs, so its
            ' inheritance check finds them set.
            c.mygraph = mygraph
            c.myplot = myplot
            c.fromXML(xe, a, b, f)
        Next
    End Sub
    ''' <summary>
    ''' The element is named after the type and is not attached to the document.
    ''' </summary>
    Public Function toXML(ByVal doc As xmldocument2) As xmlelement2
        Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        ' The element is created under the widget's type name, which is what fromXML's caller
        ' hands to newvisc when reading the tree back.
        Dim e As xmlelement2 = CType(doc.CreateElement(type), xmlelement2)
        value2XML(e, "nam", name)
        ' A relR of all zeros counts as empty and writes no rect.
        If Not relR.IsEmpty Then value2XML(e, "rect", String.Format(inv, "{0},{1},{2},{3}", relR.X, relR.Y, relR.Width, relR.Height))
        If relP.Length > 0 Then value2XML(e, "pts", pts2str())
        value2XML(e, "font", font2str(fontr))
        ' Values equal to the field defaults are left out. fromXML keeps those same defaults when
        ' an attribute is absent, so a save-and-load round trip restores them.
        If colorP <> Color.Black Then value2XML(e, "color", conv.color2str(colorP))
        If color2 <> Color.Gray Then value2XML(e, "color2", conv.color2str(color2))
        If bgndfn <> "white" Then value2XML(e, "bgnd", bgndfn)
        If align.Alignment <> StringAlignment.Near Then value2XML(e, "align", CInt(align.Alignment).ToString)
        If nparts > 0 Then value2XML(e, "parts", Join(partsfn, ","))
        If cfg IsNot Nothing Then value2XML(e, "cfg", Join(cfg, ","))
        If minV <> 0 Then value2XML(e, "min", minV.ToString(inv))
        If maxV <> 100 Then value2XML(e, "max", maxV.ToString(inv))
        value2XML(e, "labels", labelstr)
        value2XML(e, "var", varname)
        _toXML(e)
        ' Children are written only for fertile widgets, mirroring fromXML, which reads children
        ' only for them.
        If fertile AndAlso gChild IsNot Nothing Then
            For Each c As wc In gChild
                e.AppendChild(c.toXML(doc))
            Next
        End If
        Return e
    End Function
    ''' <summary>
    ''' The source line of the view file this widget came from.
    ''' </summary>
    Public Function getxml(ByRef cst As Integer, ByRef clen As Integer) As String
        ' A widget not built from a view file has xmlline 0 and yields no text.
        If xmlline < 1 Then Return ""
        Return getxmlfromline(xmlline, cst, clen)
    End Function
    ''' <summary>
    ''' labelstr "a,b,c" gives labels a, b, c; "text=value" items also give labv.
    ''' </summary>
    Public Sub parselabel(ByVal n As Integer)
        If labelstr = "" Then
            labels = New String() {}
            labv = New Double() {}
            nlabels = -1
            Exit Sub
        End If
        Dim l As List(Of String) = splitparens(labelstr)
        ReDim labels(l.Count - 1)
        ReDim labv(l.Count - 1)
        For i As Integer = 0 To l.Count - 1
            Dim v As String = ""
            labels(i) = parsenamewparenvalue(l(i), v)
            ' An item without a value gets its index. For example "low,mid=5,high" is meant to
            ' give labv 0, 5, 2.
            labv(i) = If(v = "", i, Val(v))
        Next
        nlabels = l.Count - 1
    End Sub
#End Region

#Region "paint"
    ''' <summary>
    ''' The cached layer: the image of the current part, if any.
    ''' </summary>
    Public Overridable Sub _Paint(ByVal g As Graphics)
        If nparts > 0 AndAlso parts.Length > 0 Then
            ' value is clamped into range: with 3 parts, value 7 shows parts(2) and -1 shows
            ' parts(0).
            Dim im As Image = parts(Max(0, Min(value, parts.Length - 1)))
            If im IsNot Nothing Then g.DrawImage(im, scrR)
        End If
    End Sub
    Public Overridable Sub _PaintF(ByVal g As Graphics)
    End Sub
    Public Overridable Sub _Paintimg(ByVal g As Graphics)
        _Paint(g)
        If gChild Is Nothing Then Exit Sub
        For Each c As wc In gChild
            c._Paintimg(g)
        Next
    End Sub
    Public Overridable Sub _PaintImgF(ByVal g As Graphics)
        _PaintF(g)
        If gChild Is Nothing Then Exit Sub
        For Each c As wc In gChild
            c._PaintImgF(g)
        Next
    End Sub
    ''' <summary>
    ''' Draws s beside the widget, above it when b is set.
    ''' </summary>
    Public Sub labelpos(ByVal g As Graphics, ByVal s As String, ByVal b As Boolean)
        If s = "" Then Exit Sub
        Dim sz As SizeF = g.MeasureString(s, fontP)
        If b Then
            ' With b set, the text's box ends at the widget's top edge.
            g.DrawString(s, fontP, br, scrR.X, scrR.Y - sz.Height)
        Else
            ' Otherwise the text ends at the left edge and is centred vertically. Example: a
            ' height of 40 and text height 14 put it at scrR.Y + 13.
            g.DrawString(s, fontP, br, scrR.X - sz.Width, scrR.Y + (scrR.Height - sz.Height) / 2)
        End If
    End Sub
    ''' <summary>
    ''' Draws s at p in trace n's colour and returns its width.
    ''' </summary>
    Public Function drawst(ByVal g As Graphics, ByVal s As String, ByVal p As Point, ByVal n As Integer) As Integer
        ' The Mod wraps trace numbers past the palette, so with 4 brushes trace 5 uses brush 1.
        g.DrawString(s, fontP, mbrush(n Mod mbrush.Length), p)
        Return CInt(g.MeasureString(s, fontP).Width)
    End Function
    ''' <summary>
    ''' x = value * xscale + xoff puts ch's centre value at xmid with 10 divisions across w.
    ''' </summary>
    Public Sub getxfactors(ByRef xoff As Double, ByRef xscale As Double, ByVal w As Integer, ByVal xmid As Integer, ByVal ch As graphCh)
        ' Example: w 500 and cntPdiv 2 give 25 pixels per unit. With cntmid 4 and xmid 250, xoff
        ' is 150, and a value of 4 maps to 250.
        xscale = w / (10 * ch.cntPdiv)
        xoff = xmid - ch.cntmid * xscale
    End Sub
    ''' <summary>
    ''' Edit handles: the frame, the size grip and one square a point.
    ''' </summary>
    Public Sub drawActive(ByVal g As Graphics)
        Using p As New Pen(Color.Blue)
            p.DashStyle = Drawing2D.DashStyle.Dash
            g.DrawRectangle(p, scrR)
        End Using
        ' The 8×8 grip is centred on the bottom-right corner, matching the ±4 test in _doMoveCtrl.
        g.FillRectangle(Brushes.Blue, scrR.Right - 4, scrR.Bottom - 4, 8, 8)
        For Each pt As Point In scrP
            g.FillRectangle(Brushes.Red, pt.X - 3, pt.Y - 3, 6, 6)
        Next
    End Sub
#End Region

#Region "mouse"
    ''' <summary>
    ''' Edit hit test: -16390-n a point handle, -16385 the size grip, -16389 the body.
    ''' </summary>
    Public Function _doMoveCtrl(ByVal p As Point) As moveres
        For i As Integer = 0 To UBound(scrP)
            ' Point handles are tested before the grip and the body, so they win where they
            ' overlap. Point 2 gives -16392.
            If Abs(p.X - scrP(i).X) <= 4 AndAlso Abs(p.Y - scrP(i).Y) <= 4 Then Return New moveres(Cursors.Cross, Me, -16390 - i)
        Next
        If Abs(p.X - scrR.Right) <= 4 AndAlso Abs(p.Y - scrR.Bottom) <= 4 Then Return New moveres(Cursors.SizeNWSE, Me, -16385)
        If scrR.Contains(p) Then Return New moveres(Cursors.SizeAll, Me, -16389)
        Return Nothing
    End Function
    ''' <summary>
    ''' The deepest child hit first; in edit mode this widget's handles after its children.
    ''' </summary>
    Public Overridable Function _doMove(ByVal p As Point) As moveres
        If gChild IsNot Nothing Then
            ' Children are tried in reverse, so the last one painted, which sits on top, gets the
            ' hit first.
            For i As Integer = gChild.Count - 1 To 0 Step -1
                Dim mr As moveres = gChild(i)._doMove(p)
                If mr IsNot Nothing Then Return mr
            Next
        End If
        ' The root never reports edit handles, and outside edit mode a widget without a hit child
        ' returns Nothing.
        If extd.editing AndAlso parent IsNot Nothing Then Return _doMoveCtrl(p)
        Return Nothing
    End Function
    Public Overridable Sub _doclick(ByVal p As Point)
    End Sub
    Public Overridable Sub _dopostclick(ByVal p As Point)
    End Sub
    Public Overridable Function _doDrag(ByVal cp As Point, ByVal curP As Point, ByVal difs2 As Size) As Cursor
        Return Cursors.Default
    End Function
    Public Overridable Function gettooltip(ByVal x As Integer, ByVal y As Integer) As String
        Return actionHelp
    End Function
#End Region
End Class

''' <summary>
''' One get/set pair registered by addFunc under the name a widget binds to.
''' </summary>
Public Class var2action
    ''' <summary>
    ''' desc is stored alongside the handler; findFunc matches on name only.
    ''' </summary>
    Public name, desc As String
    Public g As wc.doGet
    Public s As wc.doSet
    Sub New(ByVal n As String, ByVal d As String, ByVal gf As wc.doGet, ByVal sf As wc.doSet)
        name = n : desc = d : g = gf : s = sf
    End Sub
End Class
