''' <summary>
''' Describes one data channel and how its raw values become display values. div maps raw to display
''' through a lookup map, a linear scale and offset, or an inverse form, and mul undoes it. fstr
''' converts between that formula as text and the scal, offset and reference fields, and setScale
''' refreshes those fields from the current values of referenced channels. parse routes f, bits and
''' decode through the fstr, bitStr and decodeS setters, and ToString writes back only values that
''' differ from their defaults.
''' </summary>
Public Class extch
    Public name As String
    Public unit As String = ""
    ''' <summary>
    ''' Format handed to extd.sciString; the unit key rebuilds it with the unit text appended.
    ''' </summary>
    Public units As String = "{0:G5}{1}"
    Public gcfgs As String
    Public ecfgs As String
    Public pgain As Double = 1
    Public base As Integer
    Public newmap() As Double
    Public map() As Double
    Public vmax As Double
    Public vmin As Double
    Public enum couplinge
        dc
        ac
        off
        first
    End Enum
    ''' <summary>
    ''' Holds a couplinge value; ToString writes its name only when above zero, so dc is never
    ''' written.
    ''' </summary>
    Public acdcMode As Integer
    Public bitName() As String
    Public bitgroup() As String
    Public numbitgroups As Integer
    Public numbits As Integer
    ''' <summary>
    ''' Scale reference modes: 0 multiplies by the referenced value, 1 by its negative, 2 divides by
    ''' it and 3 divides by its negative; replofmode 0 adds the offset reference and 1 subtracts it.
    ''' </summary>
    Public replscmode As Integer
    Public replofmode As Integer
    ''' <summary>
    ''' End index, exclusive, of each group's bits in bitMap, followed by one extra entry equal to
    ''' the total bit count.
    ''' </summary>
    Public bitgroupsep() As Integer
    Public bitmask() As Integer
    Public bitMap() As Integer '#/Name
    Public offset As Double
    Public minv As Double = Double.NaN
    Public maxv As Double = Double.NaN
    Public scal As Double = 1
    Public enum typeE
        data
        control
        frame
        decode
    End Enum
    Public decV1 As Integer
    Public decV2 As Integer
    Public decMode As Integer
    Public decShift As Integer
    Public decAnd As Integer
    Public decCh As extch
    Public boffset As Integer
    Public type As Integer
    Public array As Integer = -1
    Public blength As Integer = 4
    Public ranged As Boolean
    Public inv As Boolean
    Public islog As Boolean
    Public isframe As Boolean
    Public defaultValue As Double
    Public copyV As Double
    Public editValue As Double
    Public replOffset As extch
    Public replScale As extch
    ''' <summary>
    ''' 0 when neither is set, 1 after a default key, 2 after a sync key.
    ''' </summary>
    Public setVal As Integer
    ''' <summary>
    ''' Offset as parsed from the formula; setDC and the fstr getter copy it back into offset after
    ''' setScale has replaced it.
    ''' </summary>
    Public origOffset As Double
    ''' <summary>
    ''' Only dc coupling restores the parsed offset; other modes keep the current offset and just
    ''' record the mode.
    ''' </summary>
    Public Sub setDC(ByVal b As Integer)
        Select Case b
            Case couplinge.dc
                offset = origOffset
        End Select
        acdcMode = b
    End Sub
    Public Function tostr(ByVal v As Double) As String
        Return extd.sciString(div(v), units, 3)
    End Function
    Public Function tostrn(ByVal v As Double) As String
        Return extd.sciString(v, units, 3)
    End Function
    Public Sub New()
        ' Default layout; ToString leaves bits out while bitStr still reads back as this string.
        bitStr = "[all[0..31]]"
    End Sub
    ''' <summary>
    ''' Inverse of div: with scal 2 and offset 1, div(3) gives 7 and mul(7) gives 3 back; with a map
    ''' it returns the index of the first table entry not below v.
    ''' </summary>
    Public Function mul(ByVal v As Double) As Double
        If map IsNot Nothing Then Return lookup(map, v)
        If inv Then Return scal / (v - offset)
        Return (v - offset) / scal
    End Function
    ''' <summary>
    ''' Binary search over an ascending table for the lowest index whose entry is at least v; values
    ''' above every entry give the last index. For m = {0, 10, 20} and v = 15, mid 1 moves st to 2
    ''' and the loop stops there. An empty table returns -1.
    ''' </summary>
    Public Shared Function lookup(ByVal m() As Double, ByVal v As Double) As Integer
        Dim st As Integer = 0
        Dim ed As Integer = m.Length - 1
        Dim mid As Integer
        While (ed > st)
            mid = (ed + st) \ 2
            If (v > m(mid)) Then
                st = mid + 1
            Else
                ed = mid
            End If
        End While
        Return ed
    End Function
    Public Function div(ByVal v As Double) As Double
        ' The table is indexed by the raw value, rounded to an integer.
        If map IsNot Nothing Then Return map(v)
        ' Inverse form: with scal 5 and offset 1, a raw 2 shows as 3.5.
        If inv Then Return scal / v + offset
        Return v * scal + offset
    End Function
    ''' <summary>
    ''' Shift and mask come from calcdecode: for bits 4..7, 0xABCD becomes 0xABC and then 0xC.
    ''' </summary>
    Public Function decode(ByVal v As Integer) As Integer
        Return (v >> decShift) And decAnd
    End Function
    Public Function inbase(ByVal dofull As Boolean) As String
        Return inbase(div(extd.getVal(Me)), dofull)
    End Function
    Public Function inbase(ByVal v As Double, ByVal dofull As Boolean) As String
        Select Case base
            Case 16
                Return String.Format("${0:X}", CInt(v))
            Case 10
                ' Rounds up to two decimals, so 1.231 shows as 1.24 followed by the unit.
                Return String.Format("{0}{1}", (Math.Ceiling(v * 100)) / 100, unit)
            ' Bases -2 and -3 give four significant digits through sciString for full text,
            ' otherwise three.
            Case -3, -2
                If dofull Then
                    Return extd.sciString(v, units, 4)
                Else
                    Return String.Format("{0:G3}{1}", CDec(v), unit)
                End If
            Case 2
                Dim s As String = Convert.ToString(CInt(v), 2)
                Return "%" + s.PadLeft(32, "0")
            Case -1
                ' buf has blength + 1 bytes, so the last stays zero and the scan below always
                ' stops by blength; each value slot in extd.vals is taken as 4 bytes wide.
                Dim buf(blength) As Byte
                Buffer.BlockCopy(extd.vals, (extd.nowintidx + boffset) * 4, buf, 0, blength)
                Dim sencoding As Text.ASCIIEncoding = New Text.ASCIIEncoding()
                Dim ii As Integer
                For ii = 0 To blength
                    If (buf(ii) = 0) Then Exit For
                Next
                Return sencoding.GetString(buf, 0, ii)
            Case Else
                ' Any other base, e.g. 8, gives the digits after a b8: prefix, so 15 shows as
                ' b8:17.
                Return "b" + CStr(base) + ":" + Convert.ToString(CInt(v), base)
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the formula text from the current fields: scal 2 with offset -1 gives 2*x-1, scal 5
    ''' inverse gives 5/x, and scale 1 with no offset gives an empty string.
    ''' </summary>
    Public Property fstr() As String
        Get
            Dim m As String
            Dim o As String
            ' Reading the property puts the parsed offset back, discarding any offset setScale
            ' stored; ToString reads it too.
            offset = origOffset
            m = ""
            o = ""
            If replScale IsNot Nothing Then
                Select Case replscmode
                    Case 0, 2, 3
                        m = "{" + replScale.name + "}"
                    Case 1
                        m = "-{" + replScale.name + "}"
                End Select
            Else
                If scal <> 1 Then
                    ' Written in invariant culture so the setter's Val, which expects a period,
                    ' reads it back.
                    m = scal.ToString(Globalization.CultureInfo.InvariantCulture)
                Else
                    m = "1"
                End If
            End If
            If replOffset IsNot Nothing Then
                Select Case replofmode
                    Case 0
                        o = "+{" + replOffset.name + "}"
                    Case 1
                        o = "-{" + replOffset.name + "}"
                End Select
            Else
                If offset > 0 Then
                    o = "+" + offset.ToString(Globalization.CultureInfo.InvariantCulture)
                ElseIf offset < 0 Then
                    o = offset.ToString(Globalization.CultureInfo.InvariantCulture)
                Else
                    o = ""
                End If
            End If
            If inv Then
                Return String.Format("{0}/x{1}", m, o)
            Else
                If m = "1" And o = "" Then Return ""
                If m = "1" Then Return String.Format("x{0}", o)
                ' Only the x/{name} forms set modes 2 and 3; a numeric x/2 was stored as scal 0.5
                ' and comes back as 0.5*x.
                If replscmode = 2 Then Return String.Format("x/{0}{1}", m, o)
                If replscmode = 3 Then Return String.Format("-x/{0}{1}", m, o)
                Return String.Format("{0}*x{1}", m, o)
            End If
        End Get
        Set(ByVal value As String)
            ' The setter resets every field, strips spaces, then tries the patterns in a fixed
            ' order, replacing each match with a space so later, looser patterns can't take it
            ' again; a remaining {name} becomes the offset reference and the first remaining
            ' number the offset. For 2*x-1 the number*x pattern takes 2 and leaves -1 as offset.
            Dim decn As System.Text.RegularExpressions.Match
            Dim numberexp, access, numbergroup As String
            inv = False
            scal = 1
            offset = 0
            replscmode = 0
            replofmode = 0
            replOffset = Nothing
            replScale = Nothing
            value = value.Replace(" ", "")
            numberexp = "([+-]?([0-9]*\.)?[0-9]+([eE][+-]?[0-9]+)?)"
            access = "{([^}]+)}"
            numbergroup = "(([0-9]*\.)?[0-9]+)"
            replscmode = 0
            replofmode = 0

            decn = Text.RegularExpressions.Regex.Match(value, numberexp + "\/x")
            If (decn.Success) Then
                scal = Val(decn.Groups(1).Value)
                inv = True
                value = value.Replace(decn.Groups(1).ToString() + "/x", " ")
            End If
            ' A leading minus before the reference selects the negated mode 1.
            decn = Text.RegularExpressions.Regex.Match(value, "(-?)" + access + "\/x")
            If (decn.Success) Then
                replScale = extd.lookup(decn.Groups(2).Value, True)
                inv = True
                value = value.Replace(decn.Groups(1).Value + "{" + decn.Groups(2).ToString() + "}/x", " ")
                If decn.Groups(1).Value = "-" Then replscmode = 1
            End If
            ' The divisor is unsigned; x/4 stores scal 0.25 and -x/4 stores -0.25.
            decn = Text.RegularExpressions.Regex.Match(value, "(-?)x\/" + numbergroup)
            If (decn.Success) Then
                scal = 1 / Val(decn.Groups(2).Value)
                value = value.Replace(decn.Groups(1).Value + "x/" + decn.Groups(2).ToString(), " ")
                If decn.Groups(1).Value = "-" Then scal = -scal
            End If
            decn = Text.RegularExpressions.Regex.Match(value, "(-?)x\/" + access)
            If (decn.Success) Then
                replScale = extd.lookup(decn.Groups(2).Value, True)
                replscmode = 2
                value = value.Replace(decn.Groups(1).Value + "x/{" + decn.Groups(2).ToString() + "}", " ")
                If decn.Groups(1).Value = "-" Then
                    replscmode = 3
                End If
            End If

            decn = Text.RegularExpressions.Regex.Match(value, numberexp + "\*x")
            If (decn.Success) Then
                scal = Val(decn.Groups(1).Value)
                value = value.Replace(decn.Groups(1).ToString() + "*x", " ")
            End If
            decn = Text.RegularExpressions.Regex.Match(value, "(-?)" + access + "\*x")
            If (decn.Success) Then
                replScale = extd.lookup(decn.Groups(2).Value, True)
                value = value.Replace(decn.Groups(1).Value + "{" + decn.Groups(2).Value + "}*x", " ")
                If decn.Groups(1).Value = "-" Then replscmode = 1
            End If

            ' Scale references were already removed, so in {g}*x+{o} only {o} is left here and
            ' becomes the offset reference with mode 0.
            decn = Text.RegularExpressions.Regex.Match(value, "(-?)" + access)
            If (decn.Success) Then
                replOffset = extd.lookup(decn.Groups(2).Value, True)
                value = value.Replace(decn.Groups(1).Value + "{" + decn.Groups(2).ToString() + "}", " ")
                If decn.Groups(1).Value = "-" Then replofmode = 1
            End If

            decn = Text.RegularExpressions.Regex.Match(value, numberexp)
            If (decn.Success) Then
                ' The number keeps its sign, so +3 gives 3 and -1.5 gives -1.5.
                offset = Val(decn.Groups(1).Value)
            End If
            origOffset = offset
        End Set

    End Property

    ''' <summary>
    ''' Refreshes scal and offset from the current values of the referenced channels, each scaled by
    ''' that channel's own div; with mode 2 and a reference reading 4, scal becomes 0.25. mul and
    ''' div use whatever this last stored.
    ''' </summary>
    Public Sub setScale()
        Dim ret As Double
        If (replScale IsNot Nothing) Then
            ret = replScale.div(extd.getVal(replScale))
            Select Case replscmode
                Case 0
                    scal = ret
                Case 1
                    scal = -ret
                Case 2
                    scal = 1 / ret
                Case 3
                    scal = -1 / ret
            End Select
        End If
        If (replOffset IsNot Nothing) Then
            ret = replOffset.div(extd.getVal(replOffset))
            If replofmode = 1 Then
                offset = -ret
            Else
                offset = ret
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes name(key=value,...) holding only keys that differ from their defaults, or the bare
    ''' name when none do; reading fstr here also resets offset.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim lst As List(Of String)
        lst = New List(Of String)
        If bitStr <> "[all[0..31]]" Then lst.Add("bits=" + bitStr)
        If type = typeE.decode Then lst.Add("decode=" + decodeS)
        If unit <> "" Then lst.Add("unit=" + unit)
        If fstr <> "" Then lst.Add("f=" + fstr)
        If type = typeE.frame And base <> 16 Then lst.Add("base=" + CStr(base))
        If Not isframe And base <> 10 Then lst.Add("base=" + CStr(base))
        If Not Double.IsNaN(minv) Then lst.Add("min=" + minv.ToString(Globalization.CultureInfo.InvariantCulture))
        If Not double.IsNaN(maxv) Then lst.Add("max=" + maxv.ToString(Globalization.CultureInfo.InvariantCulture))
        If islog Then lst.Add("mode=log")
        If acdcMode > 0 Then lst.Add("acdc=" + [Enum].GetName(GetType(extch.couplinge), acdcMode))
        If lst.Count > 0 Then
            Return String.Format("{0}({1})", name, Join(lst.ToArray, ","))
        Else
            Return name
        End If
    End Function
    Public Sub parse(ByVal value As String)
        Dim section As String
        Dim dic As Dictionary(Of String, String)
        section = "sytax"
        Try
            ' gcfgs, ecfgs and ranged are reset on every parse, but minv and maxv keep any earlier
            ' values unless given again.
            dic = parsenamedetail(value, name)
            gcfgs = name
            ecfgs = name
            ranged = False
            If dic IsNot Nothing Then
                For Each kvp As KeyValuePair(Of String, String) In dic
                    section = kvp.Key
                    Select Case kvp.Key
                        Case "acdc"
                            ' Takes a couplinge name such as ac, stored as 1; an unknown name
                            ' throws and is reported as an acdc problem.
                            acdcMode = [Enum].Parse(GetType(extch.couplinge), kvp.Value)
                        Case "f"
                            fstr = kvp.Value
                        Case "string"
                            blength = vali(kvp.Value)
                        Case "unit"
                            unit = kvp.Value
                            units = "{0:G3}{1}" + unit
                        Case "decode"
                            decodeS = kvp.Value
                        Case "default"
                            setVal = 1
                            defaultValue = Val(kvp.Value)
                        Case "sync"
                            setVal = 2
                            editValue = Val(kvp.Value)
                        Case "bits"
                            bitStr = kvp.Value
                        Case "base"
                            base = vali(kvp.Value)
                        Case "mode"
                            islog = kvp.Value = "log"
                        Case "min"
                            minv = Val(kvp.Value)
                            ranged = True
                        Case "max"
                            maxv = Val(kvp.Value)
                            ranged = True
                        Case Else
                            Throw New Exception("Bad channel property")
                    End Select
                Next
            End If
        Catch ex As Exception
            Throw New Exception("Problem with: " + section, ex)
        End Try
        ' Checked after the try, so this error is not wrapped; equal limits such as min=5,max=5
        ' are rejected.
        If Not [Double].IsNaN(minv) AndAlso Not [Double].IsNaN(maxv) AndAlso minv >= maxv Then Throw New Exception("Min must be less than max")
    End Sub
    Public Property decodeS() As String
        Get
            ' Needs decCh, which only the setter assigns; ToString reads it only for decode
            ' channels.
            Return String.Format("{0}[{1}..{2}]", decCh.name, decV1, decV2)
        End Get
        Set(ByVal value As String)
            Dim groups As System.Text.RegularExpressions.Match
            groups = Text.RegularExpressions.Regex.Match(value, "(.+)\[(\d+)..(\d+)\]")
            If Not groups.Success Then Throw New Exception("Invalid syntax")
            decCh = extd.lookup(groups.Groups(1).Value, True)
            If decCh.isframe Then isframe = True
            decMode = 1
            type = typeE.decode
            decV1 = vali(groups.Groups(2).Value)
            decV2 = vali(groups.Groups(3).Value)
            calcdecode()
        End Set
    End Property
    Public Sub calcdecode()
        ' Bits decV1 to decV2 inclusive must span 1 to 32 bits, so [7..4] is rejected.
        Dim slen As Integer = decV2 - decV1 + 1
        If slen < 1 Or slen > 32 Then Throw New Exception("Illegal start/end")
        Dim andv As Integer = 0
        decShift = decV1
        ' andv collects bits slen to 31 and Not keeps the low slen bits: for bits 4..7, slen 4
        ' gives decAnd 0xF and decShift 4; a 32-bit span gives decAnd -1, all bits.
        While (slen < 32)
            andv += (1 << slen)
            slen += 1
        End While
        decAnd = Not andv
    End Sub

    ''' <summary>
    ''' Formats bits st to e-1 and advances st to e for the next group. If any bit has a name, or the
    ''' bit numbers are not consecutive, each bit is listed as number plus name. Otherwise the group
    ''' is shortened to first..last.
    ''' </summary>
    Private Function getbitnames(ByRef st As Integer, ByVal e As Integer) As String
        Dim lst As List(Of String)
        Dim i As Integer
        Dim ret As String
        Dim named, gap As Boolean
        lst = New List(Of String)
        For i = st To e - 1
            ' A name counts only when it doesn't start with a digit, since addBit stores range
            ' bits with their number as name.
            If bitName(i) > "" AndAlso Not Char.IsDigit(bitName(i), 0) Then
                lst.Add(String.Format("{0}{1}", bitMap(i), bitName(i)))
                named = True
            Else
                lst.Add(String.Format("{0}", bitMap(i)))
            End If
            If i > st AndAlso bitMap(i) <> bitMap(i - 1) + 1 Then gap = True
        Next
        If named Or gap Then
            ' i equals e here, so the next group starts where this one ended.
            st = i
            Return Join(lst.ToArray, ",")
        Else
            ret = String.Format("{0}..{1}", bitMap(st), bitMap(e - 1))
            st = i
            Return ret
        End If
    End Function
    ''' <summary>
    ''' gs runs across groups through getbitnames, so groups are written in the order bitgroupsep
    ''' lists them. For items lo[0..3] and 7ready the setter gives bitMap 0,1,2,3,7 and bitgroupsep
    ''' 4,5,5, and this getter writes [lo[0..3],7ready].
    ''' </summary>
    Public Property bitStr() As String
        Get
            Dim info As List(Of String)
            Dim gs As Integer
            Dim i As Integer
            info = New List(Of String)
            For i = 0 To numbitgroups - 1
                If bitgroup(i) > "" Then
                    info.Add(String.Format("{0}[{1}]", bitgroup(i), getbitnames(gs, bitgroupsep(i))))
                Else
                    info.Add(getbitnames(gs, bitgroupsep(i)))
                End If
            Next
            If info.Count = 0 Then Return ""
            Return String.Format("[{0}]", Join(info.ToArray(), ","))
        End Get
        Set(ByVal value As String)
            Dim names, group As System.Collections.Generic.List(Of String)
            Dim bitlist, groupmap As System.Collections.Generic.List(Of Integer)
            Dim id As Integer
            Dim gb As String

            names = New List(Of String)
            group = New List(Of String)
            bitlist = New List(Of Integer)
            groupmap = New List(Of Integer)
            Dim i As Integer

            Dim spl As String()
            Dim sp As String
            Dim gc As System.Text.RegularExpressions.Match
            id = 0
            spl = unparens(value)
            For Each sp In spl
                ' An item starting with a digit is a one-item unnamed group; others must read
                ' name[list].
                If Char.IsDigit(sp(0)) Then
                    id += addBit(sp, bitlist, names)
                    groupmap.Add(id)
                    group.Add("")
                Else
                    gc = Text.RegularExpressions.Regex.Match(sp, "(.+)\[(.+)\]")
                    If gc.Success Then
                        For Each gb In Split(gc.Groups(2).Value, ",")
                            id += addBit(gb, bitlist, names)
                        Next
                        groupmap.Add(id)
                        group.Add(gc.Groups(1).Value)
                    Else
                        Throw New Exception("Bad bit group configuration at: " + sp)
                    End If
                End If
            Next
            groupmap.Add(id)
            numbits = bitlist.Count
            bitName = names.ToArray
            bitMap = bitlist.ToArray
            ReDim bitmask(numbits - 1)
            For i = 0 To numbits - 1
                bitmask(i) = 1 << bitMap(i)
            Next
            numbitgroups = group.Count
            bitgroupsep = groupmap.ToArray
            bitgroup = group.ToArray
        End Set
    End Property

    ''' <summary>
    ''' Appends bits to map and nam and returns how many were added: a..b adds each bit named by its
    ''' number, a number followed by text adds one named bit, and a plain number adds one unnamed
    ''' bit.
    ''' </summary>
    Private Function addBit(ByVal value As String, ByRef map As System.Collections.Generic.List(Of Integer), ByRef nam As System.Collections.Generic.List(Of String)) As Integer
        Dim m As System.Text.RegularExpressions.Match
        Dim i, st, ed As Integer
        m = Text.RegularExpressions.Regex.Match(value, "(\d+)\.\.(\d+)")
        If m.Success Then
            st = vali(m.Groups(1).Value)
            ed = vali(m.Groups(2).Value)
            For i = st To ed
                map.Add(i)
                nam.Add(i.ToString())
            Next
            Return ed - st + 1
        End If
        m = Text.RegularExpressions.Regex.Match(value, "(\d+)(\D.+)")
        If m.Success Then
            map.Add(vali(m.Groups(1).Value))
            nam.Add(m.Groups(2).Value)
            Return 1
        End If
        map.Add(vali(value))
        nam.Add("")
        Return 1
    End Function
End Class
