' Builds and runs an options form for the plugin object stored in extd.obj under OCVname, cast to
' OpenCVBgnd. On load it creates one tab for each cfgLayout entry after the first, filling it with
' labels, text boxes, file finders, scroll bars and colour swatches as listed in ctrll, then
' restores the source choice and the selected tab. Edits are written straight back into that
' object's cfg, source or cvmode, and samecfg or samesrc is cleared to flag the change. Control
' tags carry the addresses the handlers parse back: "tab,field" for plain fields, "tab,path,field"
' for paths, the target TextBox for finder buttons, and "color:n" for swatches.
Imports System.Windows.Forms
Imports fentanor.globals

Partial Public Class OpenCV

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub showColors(ByVal sender As Object, ByVal e As System.EventArgs)
        ColorDialog1.ShowDialog()
    End Sub

    ''' <summary>
    ''' Lays out one tab from the entries in ctrll(tab), one row per entry, wiring each control to
    ''' the handler that writes its value back into cfg(tab).
    ''' </summary>
    Private Sub newTab(ByVal tab As Int32, ByVal ttitle As String)
        Dim lab As System.Windows.Forms.Label
        Dim colors() As System.Drawing.Color = {Color.Red, Color.Yellow, Color.Green, Color.Aqua, _
            Color.Blue, Color.Purple, Color.White, Color.Black}

        ' The layout text must contain a comma; the part before it becomes the tab caption, and
        ' the rest is kept only for the error message below.
        Dim firstComma As Int32 = ttitle.IndexOf(",")
        Dim tpage As New System.Windows.Forms.TabPage(ttitle.Substring(0, firstComma))
        ttitle = ttitle.Substring(firstComma + 1)
        ' Every field tag starts with the tab number, so the handlers can find cfg(tab) again.
        Dim prefx As String = tab.ToString & ","

        ' descrpos is the current row's top; it moves down by yinc after each entry, and "path"
        ' and "color" entries use an extra row below their label.
        Dim descrpos As Int32 = 5
        Dim fldpos As Int32 = 5

        Dim fldx As Int32 = 110
        Dim descrOffset As Int32 = 80
        Dim fldWidth As Int32 = 80

        Dim yinc As Int32 = 25

        With tpage.Controls()
            For Each pval In CType(extd.obj(OCVname), OpenCVBgnd).ctrll(tab)
                Try
                    lab = New System.Windows.Forms.Label()
                    lab.Text = pval.name
                    lab.Left = fldpos
                    lab.Top = descrpos
                    .Add(lab)

                    Select Case pval.type
                        Case "file"
                            Dim fieldT As New System.Windows.Forms.TextBox()
                            fieldT.Left = fldx
                            fieldT.Top = descrpos
                            fieldT.Text = pval.def
                            ' pval.idx may hold several whitespace-separated field ids; cfgChanged
                            ' pairs them with the typed words.
                            fieldT.Tag = prefx & pval.idx
                            AddHandler fieldT.Leave, AddressOf cfgChanged
                            .Add(fieldT)
                            ' srcRegion finds the "cboxTREE" and "cboxSHADOW" boxes through this
                            ' name.
                            fieldT.Name = pval.ext
                        Case "path"
                            descrpos += yinc

                            Dim fieldT As New System.Windows.Forms.TextBox()
                            fieldT.Left = fldpos + 20
                            fieldT.Top = descrpos
                            fieldT.Text = pval.def
                            ' The "path" marker makes cfgChanged store the value with a "range:"
                            ' prefix.
                            fieldT.Tag = prefx & "path," & pval.idx
                            fieldT.Width = 80
                            .Add(fieldT)
                            AddHandler fieldT.Leave, AddressOf cfgChanged

                            Dim b As New System.Windows.Forms.Button()

                            b.Left = fldx
                            b.Top = descrpos
                            b.Text = "find..."
                            b.AutoSize = True
                            ' fgetter reads the text box to fill from the button's Tag.
                            b.Tag = fieldT
                            .Add(b)
                            AddHandler b.Click, AddressOf fgetter

                        Case "range"
                            Dim bar As New System.Windows.Forms.HScrollBar()

                            bar.Left = fldx
                            bar.Top = descrpos
                            ' The default has the form "value,min,max", so "40,0,255" starts the
                            ' bar at 40 with a range of 0 to 255.
                            Dim bounds() = Split(pval.def, ",")
                            bar.Minimum = vali(bounds(1))
                            ' A scroll bar's Value can only reach Maximum - LargeChange + 1 by
                            ' scrolling, so LargeChange - 1 is added to make the stated maximum
                            ' reachable.
                            bar.Maximum = vali(bounds(2)) + bar.LargeChange - 1
                            bar.Value = vali(bounds(0))
                            bar.Tag = prefx & pval.idx
                            .Add(bar)
                            AddHandler bar.Scroll, AddressOf psetchanged

                            ' This label must be added directly after the bar; psetchanged updates
                            ' the control at the bar's index + 1.
                            lab = New System.Windows.Forms.Label()
                            lab.Text = bar.Value.ToString
                            lab.Left = bar.Right + 5
                            lab.Top = descrpos
                            .Add(lab)

                        Case "color"
                            Dim x As Int32
                            descrpos += yinc
                            x = fldpos
                            For j = 0 To 7
                                Dim lbl As New System.Windows.Forms.PictureBox()
                                ' The swatch's Name holds the field id list that srcRegion matches
                                ' against the scroll bars.
                                lbl.Name = pval.idx
                                lbl.Left = x : lbl.Top = descrpos
                                lbl.Size = New System.Drawing.Size(24, 20)
                                ' The swatch number 0 to 7 picks a preset hue band in ccolor.
                                lbl.Tag = "color:" & j.ToString
                                lbl.BackColor = colors(j)
                                AddHandler lbl.Click, AddressOf ccolor
                                .Add(lbl)

                                x += 25
                                ' The second swatch starts out marked as the selected one.
                                If j = 1 Then lbl.BorderStyle = BorderStyle.Fixed3D

                            Next
                    End Select

                    descrpos += yinc
                Catch ex As Exception
                    ' Any bad setting aborts the whole tab. The message carries the tab title and
                    ' the rest of the layout text, with the inner exception.
                    Throw New Exception(String.Format("invalid setting {0}/{1}", tpage.Text, ttitle), ex)
                End Try

            Next
        End With

        Tabs.TabPages.Add(tpage)
    End Sub
    ''' <summary>
    ''' Runs on form load: it stops with a message if the plugin is not licensed, and otherwise
    ''' builds the tabs and restores the saved state.
    ''' </summary>
    Private Sub coptions(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not CType(extd.obj(OCVname), OpenCVBgnd).licensed Then
            extd.msg("This plugin is under commerical license and can only be used by customers after purchase.")
            Return
        End If
        Dim i As Int32
        Dim cvcfg As String

        With CType(extd.obj(OCVname), OpenCVBgnd)
            For Each cvcfg In .cfgLayout
                ' Entry 0 gets no tab, so tab number i lines up with ctrll(i) and cfg(i).
                If i > 0 Then
                    newTab(i, cvcfg)
                End If
                i += 1
            Next
            srcFT.Text = String.Empty
            ' source is either "true color", "file:" followed by the camera text, or a bare file
            ' path; srcchanged writes the same three forms.
            If .source = "true color" Then
                srcPropR.Checked = True
            ElseIf .source.StartsWith("file:") Then
                camT.Text = .source.Substring(5)
                srcWebR.Checked = True
                srcchanged(srcWebR, Nothing)
            Else
                srcFileR.Checked = True
                srcFT.Text = CType(extd.obj(OCVname), OpenCVBgnd).source
            End If

            AddHandler srcFB.Click, AddressOf fgetter
            AddHandler srcFT.Leave, AddressOf cfgChanged
            ' The source finder button uses the same fgetter path as the generated "path" fields.
            srcFB.Tag = srcFT

            ' Setting the index raises Tabs_Selected, which returns early when cvmode already
            ' matches.
            Tabs.SelectedIndex = .cvmode
        End With
    End Sub

    Private Sub markChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not extd.obj.ContainsKey(OCVname) Then Return
        CType(extd.obj(OCVname), OpenCVBgnd).samecfg = False
    End Sub

    Private Sub Tabs_Selected(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Tabs.SelectedIndexChanged
        If Not extd.obj.ContainsKey(OCVname) Then Return
        With CType(extd.obj(OCVname), OpenCVBgnd)
            ' Only a real change of tab clears samecfg.
            If .cvmode = Tabs.SelectedIndex Then Return
            .cvmode = Tabs.SelectedIndex
            .samecfg = False
        End With
    End Sub

    ''' <summary>
    ''' Leaving the camera box switches the source to that option and saves it.
    ''' </summary>
    Private Sub camT_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles camT.Leave
        srcWebR.Checked = True
        srcchanged(srcWebR, e)
    End Sub

    Private Sub srcchanged(sender As Object, e As EventArgs) Handles srcFileR.Click, srcPropR.Click, srcWebR.Click
        If Not extd.obj.ContainsKey(OCVname) Then Return
        ' The radio button's Tag selects the mode: 0 is the camera text with a "file:" prefix, 1
        ' is "true color", and any other value is the file path.
        Dim srcmode = CInt(CType(sender, System.Windows.Forms.RadioButton).Tag)
        Dim src As String
        Select Case srcmode
            Case 0 : src = "file:" & camT.Text
            Case 1 : src = "true color"
            Case Else : src = srcFT.Text
        End Select
        With CType(extd.obj(OCVname), OpenCVBgnd)
            ' Leaves samesrc untouched when the source string has not changed.
            If .source = src Then Return
            .source = src
            .samesrc = False
        End With
    End Sub

    Private Sub fgetter(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim fname As String
        Dim target As System.Windows.Forms.TextBox = CType(sender, System.Windows.Forms.Button).Tag

        ' The current text is passed as the starting value, and the result replaces it even when
        ' it is unchanged.
        fname = Globals.getFile(extd.plugindir, target.Text, String.Empty, True)
        target.Text = fname
        ' Saves the chosen value the same way leaving the text box would.
        cfgChanged(target, Nothing)
    End Sub

    ''' <summary>
    ''' Applies a preset hue range to the selected tab. Scroll bars whose field id appears in sname
    ''' take the value at that position in the list (y1, h1, h2, x2, y2, h3), and the two named text
    ''' boxes get hue triples.
    ''' </summary>
    Private Sub srcRegion(x1 As Int32, y1 As Int32, h1 As Int32, h2 As Int32, x2 As Int32, y2 As Int32, h3 As Int32, sname As String)
        Dim hvals(5) As Int32
        hvals(0) = y1
        hvals(1) = h1
        hvals(2) = h2
        hvals(3) = x2
        hvals(4) = y2
        hvals(5) = h3

        Dim ctl As System.Windows.Forms.Control
        For Each ctl In Tabs.SelectedTab.Controls
            If TypeOf ctl Is System.Windows.Forms.ScrollBar Then
                Dim ctltag As String = ctl.Tag
                ' The field id is the second token of the scroll bar's "tab,field" tag.
                Dim cid As Int32 = vali(ctltag.Split(","c)(1))
                Dim i = 0
                ' sname "2 3 4" sends y1 to field 2, h1 to field 3 and h2 to field 4.
                For Each t In sname.Split()
                    If Val(t) = cid Then
                        CType(ctl, ScrollBar).Value = hvals(i)
                        psetchanged(ctl, Nothing)
                        Exit For
                    End If
                    i += 1
                Next
            ElseIf ctl.Name = "cboxTREE" Then

                Dim tb As TextBox = CType(ctl, TextBox)
                ' With swatch 0's values (x1 = 10, y1 = 170), the hue is (170 + 180 - 10) Mod 180
                ' = 160, giving "(160, 120, 50)"; adding 180 before Mod keeps the result from
                ' going negative.
                tb.Text = String.Format("({0}, {1}, {2})", (y1 + 180 - x1) Mod 180, h1, h2)
                cfgChanged(tb, Nothing)
            ElseIf ctl.Name = "cboxSHADOW" Then
                Dim tb As TextBox = CType(ctl, TextBox)
                tb.Text = String.Format("({0}, {1}, {2})", (x2 + 180 + x1) Mod 180, y2, h3)
                cfgChanged(tb, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' h, s and v are filled only by the RGB-to-HSV branch of ccolor, with h halved to a 0 to 179
    ''' scale and s and v scaled 0 to 255.
    ''' </summary>
    Public h As Int32
    Public s As Int32
    Public v As Int32
    ''' <summary>
    ''' Handles a swatch click by removing the borders from every picture box on the tab, applying
    ''' that swatch's preset range, and marking the clicked swatch.
    ''' </summary>
    Private Sub ccolor(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pbox As System.Windows.Forms.PictureBox = sender
        Dim sval As Int32 = 10
        Dim ctl As System.Windows.Forms.Control
        For Each ctl In Tabs.SelectedTab.Controls
            If TypeOf ctl Is System.Windows.Forms.PictureBox Then
                CType(ctl, Windows.Forms.PictureBox).BorderStyle = BorderStyle.None
            End If
        Next

        ' The swatch number comes from the "color:n" tag, not from the form's cvmode.
        Dim cvmode = Val(pbox.Tag.ToString.Split(":"c)(1))
        If cvmode = 0 Then
            ' Swatch 0 spans hues 170 to 10 across the 180 wrap, which is how the swatch-0 hue of
            ' 160 is reached.
            srcRegion(sval, 170, 120, 50, 10, 255, 255, pbox.Name)
        ElseIf cvmode = 1 Then
            srcRegion(sval, 20, 120, 50, 40, 255, 255, pbox.Name)
        ElseIf cvmode = 2 Then
            srcRegion(sval, 50, 120, 50, 80, 255, 255, pbox.Name)
        ElseIf cvmode = 3 Then
            srcRegion(sval, 80, 120, 50, 110, 255, 255, pbox.Name)
        ElseIf cvmode = 4 Then
            srcRegion(sval, 110, 120, 50, 140, 255, 255, pbox.Name)
        ElseIf cvmode = 5 Then
            srcRegion(sval, 140, 120, 50, 170, 255, 255, pbox.Name)
        ElseIf cvmode = 6 Then
            ' Swatches 6 and 7 use a full hue span and set the saturation and value limits
            ' instead.
            srcRegion(sval, 0, 0, 200, 180, 20, 255, pbox.Name)
        ElseIf cvmode = 7 Then
            srcRegion(sval, 0, 0, 0, 180, 120, 120, pbox.Name)
        Else
            ' Any other swatch number converts the swatch's BackColor from RGB to HSV.
            Dim c As Color = pbox.BackColor

            Dim h1, r, g, b As Int32
            r = c.R : g = c.G : b = c.B

            ' Ties fall through to the later channels; pure white picks b for both the maximum and
            ' the minimum.
            If r > g And r > b Then
                v = r
            ElseIf g > b Then
                v = g
            Else
                v = b
            End If
            If r < g And r < b Then
                h1 = r
            ElseIf g < b Then
                h1 = g
            Else
                h1 = b
            End If

            ' A grey colour (max equals min) or black has no hue and gets h = -1, which the
            ' halving below turns into 0 because \ truncates.
            If v <> 0 Then
                s = (v - h1) / v * 255
                If v - h1 <> 0 Then
                    If r = v Then
                        h = 60 * (g - b) / (v - h1)
                    Else
                        If g = v Then
                            h = 60 * (2 + (b - r) / (v - h1))
                        Else
                            h = 60 * (4 + (r - g) / (v - h1))
                        End If
                    End If
                    If h < 0 Then h += 360

                Else : h = -1

                End If
            Else : s = 0 : h = -1

            End If

            ' For yellow (255, 255, 0), v = 255, the minimum is 0, and the g = v branch gives 60 *
            ' (2 + (0 - 255) / 255) = 60, so h becomes 30 and s becomes 255.
            h = h \ 2
        End If
        pbox.BorderStyle = BorderStyle.Fixed3D

    End Sub
    ''' <summary>
    ''' Stores a scroll bar's value under its "tab,field" tag and refreshes the value label beside
    ''' it; srcRegion calls it with e as Nothing.
    ''' </summary>
    Private Sub psetchanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        If Not extd.obj.ContainsKey(OCVname) Then Return

        Dim target As System.Windows.Forms.HScrollBar = sender
        Dim toks As String = target.Tag
        ' vali is applied to the whole tag for the tab index and to the second token for the field
        ' index.
        Dim tabIdx As Int32 = vali(toks)
        Dim fieldIdx As Int32 = vali(Split(toks, ",")(1))

        With CType(extd.obj(OCVname), OpenCVBgnd)
            .cfg(tabIdx)(fieldIdx) = target.Value.ToString
            .samecfg = False
        End With

        ' This relies on newTab adding the value label right after the bar.
        Dim idx As Int32 = target.Parent.Controls.IndexOf(target)
        target.Parent.Controls(idx + 1).Text = target.Value.ToString
    End Sub

    ''' <summary>
    ''' Saves a text box's value: the source file box goes to source, and every other box goes to
    ''' cfg at the position given by its tag.
    ''' </summary>
    Private Sub cfgChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not extd.obj.ContainsKey(OCVname) Then Return

        Dim txtTarget As System.Windows.Forms.TextBox = sender
        Dim toks As String = txtTarget.Tag
        Dim tabIdx As Int32

        Dim tk As String
        Dim ids() As String
        Dim fieldIdx As Int32
        Dim i As Int32

        ' Editing the file path also selects the file radio button and clears samesrc.
        If txtTarget Is srcFT Then
            With CType(extd.obj(OCVname), OpenCVBgnd)
                .source = txtTarget.Text
                srcFileR.Select()

                .samesrc = False
            End With
        Else
            tabIdx = vali(toks)
            Dim key As String
            Try
                ' A tag without a second token throws on the index, and the edit is then ignored.
                key = Split(toks, ",")(1)
            Catch
                Return
            End Try

            Select Case key
                Case "path"
                    fieldIdx = vali(Split(toks, ",")(2))
                    ' The third tag token is the field id for "path" fields.
                    CType(extd.obj(OCVname), OpenCVBgnd).cfg(tabIdx)(fieldIdx) = "range:" & txtTarget.Text

                Case Else
                    ' Field ids and typed words pair up by position, both split on whitespace. Ids
                    ' "3 4" with text "a b" set cfg(tabIdx)(3) = "a" and cfg(tabIdx)(4) = "b". Remaining
                    ' ids are skipped once the words run out.
                    ids = key.Split
                    Dim words() As String = txtTarget.Text.Split
                    For Each tk In ids
                        ' Empty ids from repeated spaces are skipped without using up a word, so
                        ' ids "3  4" still pair with words 0 and 1.
                        If tk = String.Empty Then Continue For
                        fieldIdx = vali(tk)
                        If i > UBound(words) Then Exit For

                        CType(extd.obj(OCVname), OpenCVBgnd).cfg(tabIdx)(fieldIdx) = words(i)
                        i += 1
                    Next

            End Select

            ' Both the "path" and the list cases clear samecfg, even when the stored value did not
            ' change.
            CType(extd.obj(OCVname), OpenCVBgnd).samecfg = False
        End If
    End Sub

End Class
