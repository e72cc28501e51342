' Builds tab pages of parameter controls from the control descriptors of the OpenCVBgnd object
' stored in extd.obj under NMcvb, and writes each user edit back into that object's cfg table.
' makemodes tags every text box and scroll bar with its mode number and cfg indices, so the Leave
' and Scroll handlers can route values to cfg from the tag alone. After each write the handlers
' clear samecfg, or samesrc for the source, on the shared object. Switching tabs sets cvmode to
' the tab index, and the colour swatches preset bars and boxes through colorz.
Imports fentanor

Public Class physxCV

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region " Non Generated Code"

    Sub ColorsClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ColorDialog1.ShowDialog()
    End Sub

    ''' <summary>
    ''' Adds one tab for mode pcnt, titled by the text of ll before its first colon; ll must contain
    ''' a colon, since otherwise IndexOf gives -1 and Substring throws before the loop. Rows stack
    ''' downward by inc per descriptor, with labels at x and editors at btf. Every editor's Tag
    ''' starts with pcnt and a colon, which is how the handlers find the cfg row, and any failure is
    ''' rethrown with the tab title and the rest of ll.
    ''' </summary>
    Private Sub makemodes(ByVal pcnt As Integer, ByVal ll As String)

        Dim twcolors() As Drawing.Color = {Color.Red, Color.Yellow, _
                                        Color.Green, Color.Aqua, _
                                        Color.Blue, Color.Purple, _
                                        Color.White, Color.Black}
        Dim ti As Integer = ll.IndexOf(":")
        Dim tp As TabPage = New TabPage(ll.Substring(0, ti))
        ll = ll.Substring(ti + 1)
        Dim nop As String = pcnt.ToString & ":"
        Dim y As Integer = 5, x As Integer = 5
        Dim xf As Integer
        Dim btf As Integer = 110 'width of left area
        Dim wf1 As Integer = 80 'width of params field
        Dim wf2 As Integer = 80
        Dim inc As Integer = 25 'height of param units
        For Each ctll As ctrlList In CType(extd.obj(NMcvb), OpenCVBgnd).ctrll(pcnt)
            Try
                Dim lab As Label = New Label
                lab.Text = ctll.name
                lab.Left = x
                lab.Top = y
                tp.Controls.Add(lab)
                Select Case ctll.type
                    Case "text"
                        Dim tb As TextBox = New TextBox
                        tb.Left = btf : tb.Top = y
                        tb.Text = ctll.def
                        tb.Tag = nop & ctll.idx
                        AddHandler tb.Leave, AddressOf valu_Leave
                        tp.Controls.Add(tb)
                        ' colorz matches this Name against "txt" and "txt1" to fill in hue ranges.
                        tb.Name = ctll.ext

                    Case "file"
                        ' File rows place the text box on the next line, indented, with the browse
                        ' button at btf.
                        y += inc
                        Dim tb As TextBox = New TextBox
                        tb.Left = x + 20 : tb.Top = y
                        tb.Text = ctll.def
                        ' The extra "file" field makes valu_Leave store the text with a "txt:"
                        ' prefix at index ctll.idx.
                        tb.Tag = nop & "file:" & ctll.idx
                        tb.Width = 80
                        tp.Controls.Add(tb)
                        AddHandler tb.Leave, AddressOf valu_Leave
                        Dim bb As Button = New Button
                        bb.Left = btf : bb.Top = y
                        bb.Text = "..."
                        bb.AutoSize = True
                        ' The button keeps its text box so brow_Click can update it.
                        bb.Tag = tb
                        tp.Controls.Add(bb)
                        AddHandler bb.Click, AddressOf brow_Click

                    Case "hbar"
                        Dim hsb As New HScrollBar
                        hsb.Left = btf : hsb.Top = y
                        ' def has the form value!minimum!maximum.
                        Dim aa() As String = Split(ctll.def, "!")
                        hsb.Minimum = vali(aa(1))
                        ' A scroll bar can only be moved by the user up to Maximum - LargeChange +
                        ' 1, so padding by LargeChange - 1 makes the given maximum reachable; with
                        ' max 255 and LargeChange 10, Maximum becomes 264.
                        hsb.Maximum = vali(aa(2)) + hsb.LargeChange - 1
                        hsb.Value = vali(aa(0))
                        hsb.Tag = nop & ctll.idx
                        tp.Controls.Add(hsb)
                        AddHandler hsb.Scroll, AddressOf hbar_Scroll

                        ' This value label must be added immediately after the bar, because
                        ' hbar_Scroll updates the control at the next index.
                        Dim lb As Label = New Label
                        lb.Text = hsb.Value.ToString
                        lb.Left = hsb.Right + 5 : lb.Top = y
                        tp.Controls.Add(lb)

                    Case "colorT"
                        y += inc
                        xf = x
                        ' Eight swatches, one per twcolors entry, spaced 25 pixels apart; each
                        ' takes ctll.idx as its Name so colorz knows which cfg indices the bars
                        ' hold, and the second one starts out selected.
                        For ii As Integer = 0 To 7
                            Dim it As PictureBox = New PictureBox
                            it.Name = ctll.idx
                            it.Left = xf : it.Top = y
                            it.Size = New Size(24, 20)
                            it.Tag = "col:" & ii.ToString
                            it.BackColor = twcolors(ii)
                            AddHandler it.Click, AddressOf pict_Click
                            tp.Controls.Add(it)
                            xf += 25
                            If ii = 1 Then it.BorderStyle = BorderStyle.Fixed3D
                        Next
                End Select
                y += inc
            Catch ex As Exception
                Throw New Exception(String.Format("Parse of >{0}< >{1}< failed", tp.Text, ll), ex)
            End Try
        Next
        Tabs.TabPages.Add(tp)
    End Sub

    Private Sub physxCV_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The other handlers cast this entry without checking that it exists.
        If Not extd.obj.ContainsKey(NMcvb) Then Return
    End Sub

    Private Sub tilt_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(extd.obj(NMcvb), OpenCVBgnd).samecfg = False
    End Sub

    Private Sub TabsSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tabs.SelectedIndexChanged
        Dim cb As OpenCVBgnd = CType(extd.obj(NMcvb), OpenCVBgnd)
        ' The tab index serves as the mode number; reselecting the current tab leaves samecfg
        ' unchanged.
        If cb.cvmode = Tabs.SelectedIndex Then Return
        cb.cvmode = Tabs.SelectedIndex
        cb.samecfg = False
        cb = Nothing
    End Sub

    Private Sub Tabs_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub srcrad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles srcFileR.Click
        ' A Tag of 1 selects the "<frm>" source; any other value uses the path typed in srcFT.
        Dim srcmode As Integer = CInt(CType(sender, RadioButton).Tag)
        Dim src As String
        Select Case srcmode
            Case 1 : src = "<frm>"
            Case Else : src = srcFT.Text

        End Select
        Dim cb As OpenCVBgnd = CType(extd.obj(NMcvb), OpenCVBgnd)
        If cb.source = src Then Return
        cb.source = src
        cb.samesrc = False
        cb = Nothing
    End Sub

    Private Sub brow_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tp As TextBox = CType(CType(sender, Button).Tag, TextBox)
        Dim ps As String = getFile(extd.plugindir, tp.Text, String.Empty, True)
        tp.Text = ps
        ' Setting Text from code does not raise Leave, so the handler is called directly to store
        ' the path.
        valu_Leave(tp, Nothing)
    End Sub

    ''' <summary>
    ''' Applies a preset HSV range to the selected tab. nm lists cfg indices separated by
    ''' whitespace; a bar whose tag index is the k-th entry gets the k-th of w, s, v, h2, w2, v2,
    ''' and hbar_Scroll stores it and refreshes its label. Boxes named txt and txt1 instead get
    ''' "hue,s,v", with the hue widened by y and wrapped into 0–179: for red (y 10, w 170, h2 10),
    ''' txt gets 160,120,50 and txt1 gets 20,255,255.
    ''' </summary>
    Private Sub colorz(ByVal y As Integer, ByVal w As Integer, ByVal s As Integer, ByVal v As Integer, _
                            ByVal h2 As Integer, ByVal w2 As Integer, ByVal v2 As Integer, ByVal nm As String)
        Dim ar() As Integer = {w, s, v, h2, w2, v2}
        For Each ctl As Control In Tabs.SelectedTab.Controls
            If TypeOf ctl Is ScrollBar Then
                Dim ts As String = CStr(ctl.Tag)
                Dim tk As Integer = vali(ts.Split(":"c)(1))
                Dim cnt As Integer = 0
                For Each tn As String In nm.Split()
                    If Val(tn) = tk Then CType(ctl, ScrollBar).Value = ar(cnt) : hbar_Scroll(ctl, Nothing) : Exit For
                    cnt += 1
                Next
            ElseIf ctl.Name = "txt" Then
                Dim tt As TextBox = CType(ctl, TextBox)
                tt.Text = String.Format("{0},{1},{2}", (w + 180 - y) Mod 180, s, v)
                valu_Leave(tt, Nothing)
            ElseIf ctl.Name = "txt1" Then
                Dim tt As TextBox = CType(ctl, TextBox)
                tt.Text = String.Format("{0},{1},{2}", (h2 + 180 + y) Mod 180, w2, v2)
                valu_Leave(tt, Nothing)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Filled by the RGB-to-HSV branch of pict_Click; h ends on a 0–179 scale.
    ''' </summary>
    Public v As Integer, s As Integer, h As Integer
    ''' <summary>
    ''' Makes the clicked swatch the only bordered one and applies its preset. Swatches 0–5 give hue
    ''' bands 30 apart, widened by tround, while 6 gives low saturation with high value and 7 gives
    ''' low value.
    ''' </summary>
    Private Sub pict_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'RGB to HSV
        Dim tround As Integer = 10
        Dim pb As PictureBox = CType(sender, PictureBox)
        For Each ctl As Control In Tabs.SelectedTab.Controls
            If TypeOf ctl Is PictureBox Then CType(ctl, PictureBox).BorderStyle = BorderStyle.None
        Next

        Select Case Val(pb.Tag.ToString.Split(":"c)(1))
            Case 0 : colorz(tround, 170, 120, 50, 10, 255, 255, pb.Name)
            Case 1 : colorz(tround, 20, 120, 50, 40, 255, 255, pb.Name)
            Case 2 : colorz(tround, 50, 120, 50, 80, 255, 255, pb.Name)
            Case 3 : colorz(tround, 80, 120, 50, 110, 255, 255, pb.Name)
            Case 4 : colorz(tround, 110, 120, 50, 140, 255, 255, pb.Name)
            Case 5 : colorz(tround, 140, 120, 50, 170, 255, 255, pb.Name)
            Case 6 : colorz(tround, 0, 0, 200, 180, 20, 255, pb.Name)
            Case 7 : colorz(tround, 0, 0, 0, 180, 120, 120, pb.Name)
            Case Else
                ' Any other tag computes HSV from the back colour. For yellow (255,255,0): v is
                ' 255, min is 0 and s is 255; R equals v, so h = 60*255/255 = 60, which is halved
                ' to 30.
                Dim ccl As Color = pb.BackColor
                Dim R As Integer = ccl.R : Dim G As Integer = ccl.G : Dim B As Integer = ccl.B
                If R > G And R > B Then v = R Else If G > B Then v = G Else v = B

                Dim min As Integer
                If R < G And R < B Then min = R Else If G < B Then min = G Else min = B

                If v <> 0 Then
                    ' This division is done in floating point and rounded when stored in the
                    ' Integer.
                    s = (v - min) / v * 255
                    If v - min <> 0 Then
                        If R = v Then
                            h = 60 * (G - B) / (v - min)
                        ElseIf G = v Then
                            h = 60 * (2 + (B - R) / (v - min))
                        Else
                            h = 60 * (4 + (R - G) / (v - min))
                        End If
                        If h < 0 Then h += 360
                    Else : h = -1
                    End If
                Else
                    s = 0 : h = -1
                End If
                ' Halving maps 0–359 degrees onto 0–179; the -1 for an undefined hue truncates to
                ' 0.
                h \= 2
        End Select
        pb.BorderStyle = BorderStyle.Fixed3D
    End Sub

    ''' <summary>
    ''' Stores the bar's value as text in cfg at the row and index from its "pcnt:idx" tag, clears
    ''' samecfg, and then refreshes the label that makemodes placed right after the bar. colorz
    ''' calls this handler directly, passing Nothing for e.
    ''' </summary>
    Private Sub hbar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        Dim hbb As HScrollBar = CType(sender, HScrollBar)
        Dim ts As String = CStr(hbb.Tag)
        Dim cfg2 As Integer = vali(ts)
        Dim cfg3 As Integer = vali(Split(ts, ":")(1))
        Dim ccfg As OpenCVBgnd = CType(extd.obj(NMcvb), OpenCVBgnd)
        ccfg.cfg(cfg2)(cfg3) = hbb.Value.ToString
        ccfg.samecfg = False
        ccfg = Nothing
        cfg2 = hbb.Parent.Controls.IndexOf(hbb)
        hbb.Parent.Controls(cfg2 + 1).Text = hbb.Value.ToString
    End Sub

    ''' <summary>
    ''' srcFT holds the source path: leaving it sets source, selects the file radio and clears
    ''' samesrc. Other boxes use their tag. "pcnt:file:idx" stores "txt:" plus the text. "pcnt:i j
    ''' ..." pairs whitespace-separated indices with whitespace-separated values in order and stops
    ''' when the values run out, so tag 2:3 4 with text 5 7 sets cfg(2)(3)=5 and cfg(2)(4)=7.
    ''' </summary>
    Private Sub valu_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tb As TextBox = CType(sender, TextBox)
        Dim ts As String = CStr(tb.Tag)
        Dim idx As Integer, i As Integer
        If tb Is srcFT Then
            Dim ccfg As OpenCVBgnd = CType(extd.obj(NMcvb), OpenCVBgnd)
            ccfg.source = tb.Text
            srcFileR.Select()
            ccfg.samesrc = False
            ccfg = Nothing
        Else
            Dim tabIdx As Integer = vali(ts)
            Dim key As String
            Try
                ' A tag with no colon has no second field, so indexing throws and the box is
                ' ignored.
                key = Split(ts, ":")(1)
            Catch
                Return
            End Try

            If key = "file" Then
                Dim fieldIdx As Integer = vali(Split(ts, ":")(2))
                CType(extd.obj(NMcvb), OpenCVBgnd).cfg(tabIdx)(fieldIdx) = "txt:" & tb.Text
            Else
                Dim ar As String() = key.Split()
                Dim vals As String() = tb.Text.Split()
                For Each vl As String In ar
                    ' Repeated spaces in the tag give empty entries, which are skipped without
                    ' using up a value.
                    If vl = String.Empty Then Continue For
                    idx = vali(vl)
                    If i > UBound(vals) Then Exit For
                    CType(extd.obj(NMcvb), OpenCVBgnd).cfg(tabIdx)(idx) = vals(i)
                    i += 1
                Next
            End If
            CType(extd.obj(NMcvb), OpenCVBgnd).samecfg = False
        End If
    End Sub
#End Region

End Class
